Namespace Global.ToolsFun
    Public Module WebDateFun

        ''' <summary>
        ''' A Taiwan-calendar date text (113/12/15) to the Gregorian date text (2024/12/15); an
        ''' empty text stays empty.
        ''' </summary>
        Public Function StrToDate(ByVal parCDate As String) As String
            If Trim(parCDate & "") = "" Then Return ""
            Dim words As String() = Trim(parCDate).Split("/"c)
            Return Format(New Date(Val(words(0)) + 1911, Val(words(1)), Val(words(2))), "yyyy/MM/dd")
        End Function

    End Module
End Namespace
