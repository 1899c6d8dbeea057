<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.OffSet.Web.FrmSearchPay1" %>
<!DOCTYPE html>
<html>
<head runat="server">
<meta charset="utf-8" />
<title>付款資料查詢</title>
<script type="text/javascript">
// Each filled field goes to the opener's TBFindSql as name=value, as in a query string (FrmOffSetV1's
// list turns each into one condition with its value as a parameter: FindWhere in DB/OffSetDQL.vb),
// what was asked to its TBSearchSql; then its search runs.
var arrFields = ["DDLWorkDep", "DDLBgtDep", "DDLPlan", "DDLOul", "DDLAccKind", "DDLBgtSource", "DDLWorkUnit",
    "DDLMonth", "DDLPayKind", "TBStaff", "TBMemo", "TBMoney", "TBAcvMemo", "TBacvMoney"];

function BtnOK_onclick() {
    var strFind = "", strShow = "";
    for (var i = 0; i < arrFields.length; i++) {
        var objField = document.getElementById(arrFields[i]), strVal = objField.value.replace(/^\s+|\s+$/g, "");
        if (strVal == "") continue;
        strFind += "&" + arrFields[i] + "=" + encodeURIComponent(strVal);
        strShow += objField.parentNode.parentNode.cells[0].innerText + "：" + (objField.options ? objField.options[objField.selectedIndex].text : strVal) + "　";
    }
    var objOpener = window.opener.document;
    objOpener.getElementById("TBFindSql").value = strFind;
    objOpener.getElementById("TBSearchSql").value = strShow;
    objOpener.getElementById("BtnSearch").click();
    window.close();
}
</script>
</head>
<body>
<form id="form1" runat="server">
<table>
<tr><td>承辦單位</td><td><asp:DropDownList ID="DDLWorkDep" runat="server" /></td></tr>
<tr><td>預算單位</td><td><asp:DropDownList ID="DDLBgtDep" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>計畫</td><td><asp:DropDownList ID="DDLPlan" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>用途別</td><td><asp:DropDownList ID="DDLOul" runat="server" /></td></tr>
<tr><td>帳別</td><td><asp:DropDownList ID="DDLAccKind" runat="server" /></td></tr>
<tr><td>預算來源</td><td><asp:DropDownList ID="DDLBgtSource" runat="server" /></td></tr>
<tr><td>業務別</td><td><asp:DropDownList ID="DDLWorkUnit" runat="server" /></td></tr>
<tr><td>月份</td><td><asp:DropDownList ID="DDLMonth" runat="server"><asp:ListItem Value="">......</asp:ListItem>
<asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
<asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem>
<asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td>付款方式</td><td><asp:DropDownList ID="DDLPayKind" runat="server"><asp:ListItem Value="">......</asp:ListItem>
<asp:ListItem Value="1">匯款</asp:ListItem><asp:ListItem Value="2">支票</asp:ListItem><asp:ListItem Value="3">現金</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td>經辦人</td><td><asp:TextBox ID="TBStaff" runat="server" /></td></tr>
<tr><td>摘要</td><td><asp:TextBox ID="TBMemo" runat="server" /></td></tr>
<tr><td>金額</td><td><asp:TextBox ID="TBMoney" runat="server" /></td></tr>
<tr><td>憑證摘要</td><td><asp:TextBox ID="TBAcvMemo" runat="server" /></td></tr>
<tr><td>憑證金額</td><td><asp:TextBox ID="TBacvMoney" runat="server" /></td></tr>
</table>
<input type="button" id="BtnOK" runat="server" value="確定" onclick="BtnOK_onclick();" />
</form>
</body>
</html>
