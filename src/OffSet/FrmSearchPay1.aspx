<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.OffSet.Web.FrmSearchPay1" %>
<!DOCTYPE html>
<html>
<head runat="server">
<meta charset="utf-8" />
<title>付款資料查詢</title>
<script type="text/javascript">
// Each filled field: one condition on FrmOffSetV1's list (aliases M, M1, P of GetActPayDT2).
// {0} is the value, quotes doubled; {1} and {2} its parts before and after ":" (version:code, year:code).
var strVisa = "Exists (Select V.acvNo1 From actPayVisa1 V Where V.acmYear=P.acmYear And V.acmNo=P.acmNo And V.acpPayYear=P.acpPayYear And V.acpPayNo=P.acpPayNo And ";
var arrConds = [["DDLWorkDep", "M.acmWorkDepCode='{0}'"], ["DDLBgtDep", "M.acmBgtDepCode='{0}'"],
    ["DDLPlan", "(M1.acmCodeVer='{1}' And M1.acmPlanCode='{2}')"], ["DDLOul", "(M1.acmCodeVer='{1}' And M1.acmOutlayCode='{2}')"],
    ["DDLAccKind", "M.acmAccKind='{0}'"], ["DDLBgtSource", "M.acmBgtSource='{2}'"], ["DDLWorkUnit", "M.acmBizCode='{2}'"],
    ["DDLMonth", "P.acpWorkMonth='{0}'"], ["DDLPayKind", "P.acpPayKind='{0}'"],
    ["TBStaff", "(M.acmEmpNo='{0}' Or M.acmWorkUserNo=N'{0}')"], ["TBMemo", "P.acpMemo Like N'%{0}%'"], ["TBMoney", "P.acpMoney='{0}'"],
    ["TBAcvMemo", strVisa + "V.acvMemo Like N'%{0}%')"], ["TBacvMoney", strVisa + "V.acvMoney='{0}')"]];

// The where text goes to the opener's TBFindSql, what was asked to its TBSearchSql; then its search runs.
function BtnOK_onclick() {
    var strWhere = "", strShow = "";
    for (var i = 0; i < arrConds.length; i++) {
        var objField = document.getElementById(arrConds[i][0]), strVal = objField.value.replace(/^\s+|\s+$/g, "");
        if (strVal == "") continue;
        var strQuoted = strVal.replace(/'/g, "''"), arrParts = strQuoted.split(":");
        strWhere += " And " + arrConds[i][1].replace(/\{0\}/g, strQuoted).replace(/\{1\}/g, arrParts[0]).replace(/\{2\}/g, arrParts[arrParts.length - 1]);
        strShow += objField.parentNode.parentNode.cells[0].innerText + "：" + (objField.options ? objField.options[objField.selectedIndex].text : strVal) + "　";
    }
    var objOpener = window.opener.document;
    objOpener.getElementById("TBFindSql").value = strWhere;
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
