<%@ Control Language="C#" AutoEventWireup="false" Inherits="AppCtrls.UCPayName" %>
<table border="1" cellspacing="0">
    <tr>
        <th>受款人</th><td><asp:TextBox ID="TBApnName" runat="server" Width="200px" /></td>
        <th>統一編號/身分證號</th><td><asp:TextBox ID="TBApnIdNo" runat="server" Width="120px" /></td>
    </tr>
</table>
