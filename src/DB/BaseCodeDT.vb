Imports DB.BasicData.DAT

Namespace Global.DB.LSBAct.DAT
    ''' <summary>
    ''' The plans of the budget departments (depPlan) and their outlays (depPlanOutlay), alias A,
    ''' filtered as in BasicDataDT. Without a select list, column 0 is the code version and the
    ''' code joined by the separator (1:01), column 1 the name (after the code with parShowCode).
    ''' </summary>
    Public Module BaseCodeDT

        Public Function GetDepPlanDT(ByVal parCodeVer As String, ByVal parYear As Integer, ByVal parBgtDepCode As String, ByVal parPlanCode As String, ByVal parDate As String, ByVal parWhereTxt As String, ByVal parSeparator As String, ByVal parShowCode As Boolean, ByVal parPlanLevel As Integer, ByVal parOrderTxt As String, ByVal parSelectTxt As String, ByVal parDistinct As Boolean, ByVal parShowAll As Boolean) As DataTable
            Return GetListDT(SelectTxt(parSelectTxt, parDistinct, "A.plnCode", "A.plnName", parSeparator, parShowCode) & " From depPlan A Where 1=1", parWhereTxt, parOrderTxt, parSeparator,
                             "A.codCodeVer=@", parCodeVer, "A.plnYear=@", parYear, "A.depCode=@", parBgtDepCode, "A.plnCode=@", parPlanCode,
                             "A.plnLevel<=@", IIf(parPlanLevel > 0, parPlanLevel, Nothing), DateCond, IIf(parShowAll, Nothing, parDate))
        End Function

        Public Function GetDepPlanOutlayDT(ByVal parSelectTxt As String, ByVal parCodeVer As String, ByVal parBgtDepCode As String, ByVal parOutlayCode As String, ByVal parPlanCode As String, ByVal parDate As String, ByVal parWhereTxt As String, ByVal parSeparator As String, ByVal parShowCode As Boolean, ByVal parOrderTxt As String, ByVal parDistinct As Boolean, ByVal parShowAll As Boolean) As DataTable
            ' Works the same way, without year or level. DateCond is pair index 8 here, so both
            ' its placeholders become @c8 and share the one date.
            Return GetListDT(SelectTxt(parSelectTxt, parDistinct, "A.oulOutlayCode", "A.oulOutlayName", parSeparator, parShowCode) & " From depPlanOutlay A Where 1=1", parWhereTxt, parOrderTxt, parSeparator,
                             "A.codCodeVer=@", parCodeVer, "A.depCode=@", parBgtDepCode, "A.oulOutlayCode=@", parOutlayCode, "A.plnCode=@", parPlanCode,
                             DateCond, IIf(parShowAll, Nothing, parDate))
        End Function

        ''' <summary>
        ''' Both "@" turn into the same parameter, so one date is checked against start and end.
        ''' With 2024/01/01, a row starting 2023/07/01 with no end date is in use.
        ''' </summary>
        Private Const DateCond As String = "A.codSDate<=@ And (A.codEDate Is Null Or A.codEDate>=@)"

        Private Function SelectTxt(ByVal parSelectTxt As String, ByVal parDistinct As Boolean, ByVal parCodeCol As String, ByVal parNameCol As String, ByVal parSeparator As String, ByVal parShowCode As Boolean) As String
            ' In VB an empty string equals Nothing, so "" also takes the default list. With a
            ' separator the code version goes before the code, and GetListDT adds @Sep because the
            ' text names it. Distinct is put before a given list too.
            If parSelectTxt = Nothing Then parSelectTxt = CodePrefix("A.codCodeVer", parSeparator) & parCodeCol & ", " & IIf(parShowCode, parCodeCol & "+'   '+", "") & parNameCol
            Return IIf(parDistinct, "Distinct ", "") & parSelectTxt
        End Function

    End Module
End Namespace
