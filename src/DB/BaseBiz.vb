Namespace Global.DB.Base.BIZ
    Public Module BaseBiz

        ''' <summary>
        ''' A Gregorian date, or its text, to the Taiwan-calendar text: 2024/12/15 gives
        ''' 113/12/15. An empty value stays empty.
        ''' </summary>
        Public Function WDateToCDate(ByVal parDate As Object) As String
            If IsDBNull(parDate) OrElse Trim(parDate & "") = "" Then Return ""
            Dim d As Date = CDate(parDate)
            Return (d.Year - 1911) & "/" & Format(d, "MM/dd")
        End Function

    End Module
End Namespace
