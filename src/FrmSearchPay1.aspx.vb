' Fills the drop-down filters of a payment search page for the session's default year, and
' refreshes the dependent lists when the budget department or plan changes. Page_Load reads the
' year from session on every request and builds a cut-off date from it. On first load it fills
' every list. Changing the budget department reloads the plans, and changing the plan reloads the
' outlays.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports ToolsFun
Imports DB.SystemData.DAT
Imports DB.BasicData.DAT
Imports DB.OffSet.DAT

Public Class FrmSearchPay1
    Inherits System.Web.UI.Page

    Dim intDefYear, intDefMonth As Integer
    Dim strDefDepNo, strDefUserNo, strDefUserName, strDefDepName, strDefRankNo As String
    Dim BindFlag As Boolean = False
    Dim strAddYear, strAddNo As String
    Dim strLoginDepName, strLoginUserName, strLoginDepNo, strLoginUserNo As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ''為了取得科目時能取得在帳上且沒有刪除的科目
        intDefYear = Session("Default_Year")

        Dim StrDate As String
        ' The year is stored offset by 1911, so 113 gives 2024. In 2024 the date is today,
        ' unpadded, such as "2024/5/7"; in any other year it is "2024/12/31".
        If intDefYear + 1911 = Date.Today.Year Then
            StrDate = CStr(intDefYear + 1911) + "/" + Today.Month.ToString() + "/" + Today.Day.ToString()
        Else
            StrDate = CStr(intDefYear + 1911) + "/12/31"
        End If

        If Not IsPostBack Then
            WebDDListFun.SetItems(DDLWorkDep, BasicDataDT.GetDepDT(Nothing, Nothing, Nothing, StrDate, 0, False, Nothing, Nothing), "......", Nothing, False, True)
            WebDDListFun.SetItems(DDLBgtDep, BasicDataDT.GetDepDT(Nothing, Nothing, Nothing, StrDate, 0, False, Nothing, Nothing), "......", Nothing, False, True)
            WebDDListFun.SetItems(DDLAccKind, BasicDataDT.GetAccKindDT(Nothing, Nothing, Nothing, Nothing, Nothing), "......", Nothing, False, True)
            WebDDListFun.SetItems(DDLBgtSource, BasicDataDT.GetBgtSourceDT(Nothing, CStr(intDefYear), Nothing, Nothing, 1, Nothing, ":", Nothing, Nothing), "......", Nothing, False, True)
            WebDDListFun.SetItems(DDLWorkUnit, BasicDataDT.GetBizNameDT("", CStr(intDefYear), Nothing, Nothing, Nothing, ":", Nothing, Nothing), "......", Nothing, False, True)
            ' The plans are filtered by whatever department DDLBgtDep holds just after being
            ' filled above. This call passes 2 where the department change handler passes 1.
            WebDDListFun.SetItems(DDLPlan, DB.LSBAct.DAT.BaseCodeDT.GetDepPlanDT(Nothing, intDefYear, DDLBgtDep.SelectedValue, Nothing, StrDate, Nothing, ":", False, 2, Nothing, Nothing, False, False), "......", Nothing, False, True)

            Dim Strval As String() = DDLOul.SelectedValue.Split(":")
            Dim StrCodeVer As String
            Dim StrOul As String
            If UBound(Strval) = 1 Then
                StrCodeVer = Val(Strval(0))
                StrOul = Strval(1)
            End If
            ' The select text builds Code as version, ':' and outlay code, which matches the split
            ' above, and Name as the code, spaces and the outlay name.
            WebDDListFun.SetItems(DDLOul, DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", StrCodeVer, DDLBgtDep.SelectedValue, StrOul, Nothing, StrDate, Nothing, ":", True, Nothing, Nothing, Nothing), "......", Nothing, False, False)
        End If
    End Sub

    Protected Sub DDLBgtDep_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLBgtDep.SelectedIndexChanged
        Dim StrDate As String
        ' intDefYear is set in Page_Load, which runs before change events. As there, only the
        ' current year uses today's date; any other year uses 31 December.
        StrDate = IIf(intDefYear + 1911 = Date.Today.Year, CStr(intDefYear + 1911) + "/" + Today.Month.ToString() + "/" + Today.Day.ToString(), CStr(intDefYear + 1911) + "/12/31")
        ' Only the plan list is rebuilt here; the outlay list keeps its items until the plan
        ' changes.
        WebDDListFun.SetItems(DDLPlan, DB.LSBAct.DAT.BaseCodeDT.GetDepPlanDT(Nothing, intDefYear, DDLBgtDep.SelectedValue, Nothing, StrDate, Nothing, ":", False, 1, Nothing, Nothing, False, False), "......", Nothing, False, True)
    End Sub

    Protected Sub DDLPlan_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLPlan.SelectedIndexChanged
        Dim StrDate As String
        StrDate = IIf(intDefYear + 1911 = Date.Today.Year, CStr(intDefYear + 1911) + "/" + Today.Month.ToString() + "/" + Today.Day.ToString(), CStr(intDefYear + 1911) + "/12/31")

        ' The outlay list is filtered by the outlay selected before the change and by DDLBgtDep;
        ' the newly chosen plan value itself is not passed.
        Dim Strval As String() = DDLOul.SelectedValue.Split(":")
        Dim StrCodeVer As String
        Dim StrOul As String
        If UBound(Strval) = 1 Then
            StrCodeVer = Val(Strval(0))
            StrOul = Strval(1)
        End If
        WebDDListFun.SetItems(DDLOul, DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", StrCodeVer, DDLBgtDep.SelectedValue, StrOul, Nothing, StrDate, Nothing, ":", True, Nothing, Nothing, Nothing), "......", Nothing, False, False)

    End Sub

End Class
