Imports System.Linq
Imports System.Text.RegularExpressions

''' <summary>FrmSearchPay1 in the session year: the current one, as Web.config leaves Default_Year empty.</summary>
<Collection("db")>
Public Class SearchTests
    ''' <summary>
    ''' Current Taiwan-reckoned year, Gregorian less 1911.
    ''' </summary>
    Private ReadOnly intYear As Integer = Date.Today.Year - 1911

    ''' <summary>
    ''' Runs before each test. It rewrites the basic tables with rows for this year, rows for last
    ''' year and an ended department, so the lists show which rows are kept.
    ''' </summary>
    Public Sub New()
        For Each strTable As String In {"basDep", "basAccKind", "basBgtSource", "basBizName", "depPlan", "depPlanOutlay"}
            SiteClient.Sql("Delete From " & strTable)
        Next
        ' 1 January of the current year, in Gregorian terms.
        Dim datStart As New Date(intYear + 1911, 1, 1)
        ' The inserts are positional. S9's later dates fall before datStart, and the lists below
        ' leave it out.
        SiteClient.Sql("Insert Into basDep Values ('S1','會計室',1,@p0,Null), ('S2','總務處',1,@p0,Null), ('S9','裁撤單位',1,@p1,@p2)", datStart, datStart.AddYears(-1), datStart.AddDays(-1))
        SiteClient.Sql("Insert Into basAccKind Values ('S1','普通基金')")
        ' S2 differs by its last column (2) and S3 by its year; only S1 shows in the list.
        SiteClient.Sql("Insert Into basBgtSource Values (@p0,'S1','中央補助',1), (@p0,'S2','細目',2), (@p1,'S3','去年來源',1)", intYear, intYear - 1)
        SiteClient.Sql("Insert Into basBizName Values (@p0,'S1','教學'), (@p1,'S3','去年業務')", intYear, intYear - 1)
        ' Plans P1 and P2 belong to departments S1 and S2, and outlay O1 sits under P1 while O2
        ' sits under P2.
        SiteClient.Sql("Insert Into depPlan Values (1,@p0,'S1','P1','教學計畫',1,@p1,Null), (1,@p0,'S2','P2','行政計畫',1,@p1,Null)", intYear, datStart)
        SiteClient.Sql("Insert Into depPlanOutlay Values (1,'S1','P1','O1','業務費',@p0,Null), (1,'S2','P2','O2','設備費',@p0,Null)", datStart)
    End Sub

    Private Shared Function Items(ByVal c As SiteClient, ByVal strId As String) As String
        Dim strList As String = Regex.Match(c.Html, "<select\b[^>]*\bid=""" & strId & """.*?</select>", RegexOptions.Singleline).Value
        ' Option values are joined by "," in page order; the blank first option makes each result
        ' start with a comma.
        Return Join(Regex.Matches(strList, "<option\b[^>]*\bvalue=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray(), ",")
    End Function

    <Fact>
    Public Sub ListsHoldTheYearsBasicData()
        Dim c As New SiteClient
        c.GetPage("/OffSet/FrmSearchPay1.aspx")
        Assert.Equal(",S1,S2", Items(c, "DDLWorkDep"))
        Assert.Equal(",S1,S2", Items(c, "DDLBgtDep"))
        Assert.Equal(",S1", Items(c, "DDLAccKind"))
        ' Values take the form year:code, here the current year with S1 only.
        Assert.Equal("," & intYear & ":S1", Items(c, "DDLBgtSource"))
        Assert.Equal("," & intYear & ":S1", Items(c, "DDLWorkUnit"))
        ' Plan and outlay values are 1:code, where the leading 1 is the first column inserted for
        ' each row.
        Assert.Equal(",1:P1,1:P2", Items(c, "DDLPlan"))
        Assert.Equal(",1:O1,1:O2", Items(c, "DDLOul"))
    End Sub

    <Fact>
    Public Sub BudgetDepartmentNarrowsThePlansAndThePlanTheOutlays()
        Dim c As New SiteClient
        c.GetPage("/OffSet/FrmSearchPay1.aspx")
        ' Choosing S2 leaves only its plan P2, and choosing P2 then leaves only O2.
        c.PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", "DDLBgtDep"}, {"DDLBgtDep", "S2"}})
        Assert.Equal(",1:P2", Items(c, "DDLPlan"))
        c.PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", "DDLPlan"}, {"DDLPlan", "1:P2"}})
        Assert.Equal(",1:O2", Items(c, "DDLOul"))
    End Sub

    <Fact>
    Public Sub SearchListsOnlyTheMatchingPayments()
        For Each strTable As String In {"actMain", "actMain1", "actPay"}
            SiteClient.Sql("Delete From " & strTable)
        Next
        For i As Integer = 1 To 3
            ' Payments 1 and 2 get budget department S1 and payment 3 gets S2. Payment 2 gets
            ' outlay O2, so only payment 1 has both S1 and O1.
            SiteClient.Sql("Insert Into actMain (acmYear, acmNo, acmWordNum, acmEmpNo, acmTeaCode, acmBgtDepCode) Values (@p0, @p1, @p2, 'A001', '01', @p3)", intYear, i, "SQ0" & i, IIf(i = 3, "S2", "S1"))
            SiteClient.Sql("Insert Into actMain1 (acmYear, acmNo, acmNo1, acmCodeVer, acmOutlayCode) Values (@p0, @p1, 1, 1, @p2)", intYear, i, IIf(i = 2, "O2", "O1"))
            SiteClient.Sql("Insert Into actPay (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpWorkMonth, acpMoney, acpReadyFlag) Values (@p0, @p1, 1, @p0, 1, @p2, 100, '1')", intYear, i, Date.Today.Month)
        Next
        Dim c As New SiteClient
        c.GetPage("/OffSet/FrmOffSetV1.aspx")
        ' BtnOK's fields with 預算單位 S1 and 用途別 1:O1 chosen
        c.PostBack(New Dictionary(Of String, String) From {{"TBFindSql", "&DDLBgtDep=S1&DDLOul=1%3AO1"}, {"BtnSearch", c.ValueOf("BtnSearch")}})
        Assert.Equal("1", c.ValueOf("LBRecordCnt"))
        Assert.Contains("SQ01", c.Html)
    End Sub

End Class
