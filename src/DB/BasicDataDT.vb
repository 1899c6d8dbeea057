Namespace Global.DB.BasicData.DAT
    ''' <summary>
    ''' The basic data lists: departments, account kinds, budget sources, work units. Each table
    ''' has the code in its first column and the name in its second.
    ''' </summary>
    Public Module BasicDataDT

        Public Function GetDepDT(ByVal parDepCode As String, ByVal parDepName As String, ByVal parDepKind As String, ByVal parDate As String, ByVal parLevel As Integer, ByVal parShowAll As Boolean, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAccKindDT(ByVal parCode As String, ByVal parName As String, ByVal parKind As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBgtSourceDT(ByVal parCode As String, ByVal parYear As String, ByVal parName As String, ByVal parKind As String, ByVal parLevel As Integer, ByVal parUpCode As String, ByVal parSeparator As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBizNameDT(ByVal parCode As String, ByVal parYear As String, ByVal parName As String, ByVal parKind As String, ByVal parUpCode As String, ByVal parSeparator As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Module
End Namespace
