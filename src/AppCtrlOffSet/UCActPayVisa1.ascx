<%@ Control Language="C#" AutoEventWireup="false" Inherits="AppCtrlOffSet.UCActPayVisa1" %>
<table border="1" cellspacing="0">
    <tr><th>憑證序號</th><th>金額</th><th>說明</th><th>換開號碼</th></tr>
    <asp:Repeater ID="RPVisa" runat="server">
        <ItemTemplate>
            <tr>
                <td><%# Eval("acvNo1") %></td>
                <td><asp:TextBox ID="TBAcvMoney" runat="server" Width="90px" Text='<%# Eval("acvMoney") %>' Enabled='<%# bolEditable %>' /></td>
                <td><asp:TextBox ID="TBAcvMemo" runat="server" Width="200px" Text='<%# Eval("acvMemo") %>' Enabled='<%# bolEditable %>' /></td>
                <td><asp:Label ID="LBAcvExchNo" runat="server" Text='<%# Eval("acvExchNo") %>' /></td>
            </tr>
        </ItemTemplate>
    </asp:Repeater>
</table>
