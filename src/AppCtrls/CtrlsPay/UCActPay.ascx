<%@ Control Language="C#" AutoEventWireup="false" Inherits="AppCtrlOffSet.UCActPay1" %>
<table border="1" cellspacing="0">
    <tr>
        <th>字號</th><td><asp:Label ID="LBAcmWordNum" runat="server" /></td>
        <th>付款次</th><td><asp:Label ID="LBAcpPayNo" runat="server" /></td>
        <th>日期</th><td><asp:Label ID="LBAcpMarkDate" runat="server" /></td>
        <th>金額</th><td><asp:Label ID="LBAcpMoney" runat="server" /></td>
    </tr>
    <tr><th>說明</th><td colspan="7"><asp:Label ID="LBAcpMemo" runat="server" /></td></tr>
</table>
