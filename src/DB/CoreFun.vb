Namespace Global.DB.ActComFun.DAT
    Public Module CoreFun

        ''' <summary>
        ''' The year, month and Gregorian date of an entry's mark date.
        ''' </summary>
        Public Sub GetAcmWorkDate(ByVal parAcmYear As Integer, ByVal parMarkDate As String, ByRef parYear As Integer, ByRef parMonth As Integer, ByRef parWorkDate As String)
            Throw New NotImplementedException()
        End Sub

    End Module
End Namespace
