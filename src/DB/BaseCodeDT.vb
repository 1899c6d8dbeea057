Namespace Global.DB.LSBAct.DAT
    ''' <summary>
    ''' The budget plans of a department and their outlays.
    ''' </summary>
    Public Module BaseCodeDT

        Public Function GetDepPlanDT(ByVal parCodeVer As String, ByVal parYear As Integer, ByVal parBgtDepCode As String, ByVal parPlanCode As String, ByVal parDate As String, ByVal parWhereTxt As String, ByVal parSeparator As String, ByVal parShowCode As Boolean, ByVal parPlanLevel As Integer, ByVal parOrderTxt As String, ByVal parSelectTxt As String, ByVal parDistinct As Boolean, ByVal parShowAll As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDepPlanOutlayDT(ByVal parSelectTxt As String, ByVal parCodeVer As String, ByVal parBgtDepCode As String, ByVal parOutlayCode As String, ByVal parPlanCode As String, ByVal parDate As String, ByVal parWhereTxt As String, ByVal parSeparator As String, ByVal parDistinct As Boolean, ByVal parOrderTxt As String, ByVal parSqlCm As Object, ByVal parCn As Object) As DataTable
            Throw New NotImplementedException()
        End Function

    End Module
End Namespace
