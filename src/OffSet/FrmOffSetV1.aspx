<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.OffSet.Web.FrmOffSetV1" %>
<%@ Register TagPrefix="ComponentArt" Namespace="ComponentArt.Web.UI" Assembly="UIOffSetWeb" %>
<!DOCTYPE html>
<html>
<head runat="server">
<meta charset="utf-8" />
<title>預付款沖銷作業</title>
</head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="TBFindSql" runat="server" />
<input type="hidden" id="TBOrderTxt" runat="server" />
<input type="hidden" id="TBModFlag" runat="server" />
<input type="hidden" id="TBPrintVal" runat="server" />
<input type="hidden" id="TBPayDtlData" runat="server" />
<h3><asp:Label ID="Label1" runat="server" Text="預付款沖銷作業" /></h3>
<div>
    單位 <asp:DropDownList ID="DDLSortDep" runat="server" AutoPostBack="true" />
    月份 <asp:DropDownList ID="DDLSortMonth" runat="server" AutoPostBack="true" />
    審核 <asp:DropDownList ID="DDLSortPassFlag" runat="server" AutoPostBack="true" />
    查詢條件 <asp:TextBox ID="TBSearchSql" runat="server" Width="300px" />
    <input type="button" id="BtnFind" value="條件..." onclick="window.open('FrmSearchPay1.aspx', 'FrmSearchPay1', 'width=520,height=560,resizable=yes');" />
    <asp:Button ID="BtnSearch" runat="server" Text="查詢" />
    共 <asp:Label ID="LBRecordCnt" runat="server" /> 筆
</div>
<asp:DataGrid ID="DataGrid1" runat="server" AllowPaging="true" AllowSorting="true" AutoGenerateColumns="false" PageSize="10" CellPadding="3" BorderWidth="1">
    <HeaderStyle BackColor="#DDEEFF" />
    <SelectedItemStyle BackColor="#FFE8C0" />
    <PagerStyle Mode="NumericPages" />
    <Columns>
        <asp:ButtonColumn ButtonType="LinkButton" CommandName="Select" Text="選取" />
        <asp:TemplateColumn HeaderText="字號" SortExpression="M.acmWordNum">
            <ItemTemplate><asp:Label ID="LBdgAcmWordNum" runat="server" Text='<%# Eval("acmWordNum") %>' ToolTip='<%# Eval("acmNo") %>' /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="分號">
            <ItemTemplate><asp:Label ID="LBdgAcmNo1" runat="server" Text='<%# Eval("acmNo1") %>' /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="付款次" SortExpression="P.acpPayNo">
            <ItemTemplate><asp:Label ID="LBdgAcpPayNo" runat="server" Text='<%# Eval("acpPayNo") %>' ToolTip='<%# Eval("acpPayYear") %>' /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="登帳日期" SortExpression="P.acpMarkDate">
            <ItemTemplate><asp:Label ID="LBdgAcmMarkDate" runat="server" Text='<%# Eval("acpMarkDate", "{0:yyyy/MM/dd}") %>' /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn HeaderText="月份" DataField="acpWorkMonth" SortExpression="P.acpWorkMonth" />
        <asp:BoundColumn HeaderText="金額" DataField="acpMoney" DataFormatString="{0:#,0}" SortExpression="P.acpMoney" />
        <asp:BoundColumn HeaderText="付款說明" DataField="acpMemo" />
        <asp:BoundColumn HeaderText="承辦單位" DataField="acmWorkDepCode" SortExpression="M.acmWorkDepCode" />
        <asp:BoundColumn HeaderText="預算單位" DataField="acmBgtDepCode" SortExpression="M.acmBgtDepCode" />
        <asp:BoundColumn HeaderText="會計審核" DataField="acpPassFlag" SortExpression="P.acpPassFlag" />
        <asp:BoundColumn HeaderText="承辦人" DataField="acmWorkUserNo" SortExpression="M.acmWorkUserNo" />
        <asp:BoundColumn HeaderText="類別" DataField="acmKidNum" />
        <asp:BoundColumn HeaderText="主管審核" DataField="acmUnitPassFlag" />
        <asp:BoundColumn HeaderText="備妥" DataField="acpReadyFlag" />
    </Columns>
</asp:DataGrid>
<table>
    <tr>
        <td>字號</td><td><asp:TextBox ID="TBAcmWordNum" runat="server" ReadOnly="true" /></td>
        <td>付款日期</td><td><asp:TextBox ID="TBAcmMarkDate" runat="server" ReadOnly="true" /></td>
        <td>付款金額</td><td><asp:TextBox ID="TBAcmMoney" runat="server" ReadOnly="true" /></td>
    </tr>
    <tr>
        <td>沖銷次數</td><td><asp:DropDownList ID="DDLAcpPayNo1" runat="server" AutoPostBack="true" /></td>
        <td>登帳日期</td><td><asp:TextBox ID="TBAcpMarkDate" runat="server" Width="90px" /><ComponentArt:Calendar ID="UCDate" runat="server" /></td>
        <td>沖銷金額</td><td><asp:TextBox ID="TBAcpMoney" runat="server" /></td>
    </tr>
    <tr>
        <td>說明</td><td colspan="3"><asp:TextBox ID="TBAcpMemo" runat="server" Width="360px" /><input type="button" id="BtnPhrase" runat="server" value="片語" /></td>
        <td>傳票組號</td><td><asp:TextBox ID="TBAcpGroupNo" runat="server" /></td>
    </tr>
    <tr>
        <td>附註</td><td colspan="5"><asp:TextBox ID="TBAcpSubMemo" runat="server" Width="360px" /><input type="button" id="BtnSubPhrase" runat="server" value="片語" /></td>
    </tr>
    <tr>
        <td colspan="6">
            <asp:CheckBox ID="CBAllowanceFlag" runat="server" Text="津貼" />
            <asp:CheckBox ID="CBDocFlag" runat="server" Text="單據" />
            <asp:CheckBox ID="CBSeparateFlag" runat="server" Text="分開" />
        </td>
    </tr>
    <tr style="<%= strShowFlag %>">
        <td colspan="6">
            <asp:CheckBox ID="CBAcpUnitPassFlag" runat="server" Text="單位主管審核" />
            <asp:CheckBox ID="CBSecrearyFlag" runat="server" Text="秘書審核" />
            <asp:CheckBox ID="CBAccPassFlag" runat="server" Text="會計審核" />
        </td>
    </tr>
</table>
<div style="<%= strShowByPassFlag %>">
    <table id="TablePass" runat="server">
        <tr><td><asp:Label ID="LBPassDate" runat="server" Text="審核日期" /></td>
            <td><asp:TextBox ID="TBAcpPassDate" runat="server" Width="90px" /><ComponentArt:Calendar ID="UCPassDate" runat="server" /></td></tr>
    </table>
</div>
<div>
    <asp:Button ID="BtnAdd" runat="server" Text="新增" />
    <asp:Button ID="BtnEdit" runat="server" Text="修改" />
    <asp:Button ID="BtnDelete" runat="server" Text="刪除" />
    <asp:Button ID="BtnSave" runat="server" Text="存檔" />
    <asp:Button ID="BtnCancel" runat="server" Text="取消" />
    <input type="button" id="BtnPrint" runat="server" value="列印" />
    <input type="button" id="BtnPayDtlData" runat="server" value="付款明細" />
</div>
<asp:PlaceHolder ID="PlaceHolder1" runat="server" />
<asp:PlaceHolder ID="PlaceHolder2" runat="server" />
<asp:PlaceHolder ID="PlaceHolder4" runat="server" />
<div style="<%= strShowProdData %>">
    <asp:PlaceHolder ID="PlaceHolder3" runat="server" />
    <asp:PlaceHolder ID="PlaceHolder7" runat="server" />
</div>
</form>
</body>
</html>
