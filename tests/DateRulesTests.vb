Imports DB.Base.BIZ
Imports ToolsFun

Public Class DateRulesTests

    <Fact>
    Public Sub WDateToCDateGivesTheTaiwanYear()
        ' The year is the Gregorian one less 1911, so 2024 gives 113, and a text date such as
        ' 2024/1/5 gets its month and day padded to two digits.
        Assert.Equal("113/12/15", BaseBiz.WDateToCDate(New Date(2024, 12, 15)))
        Assert.Equal("113/01/05", BaseBiz.WDateToCDate("2024/1/5"))
        Assert.Equal("", BaseBiz.WDateToCDate(""))
        Assert.Equal("", BaseBiz.WDateToCDate(DBNull.Value))
    End Sub

    <Fact>
    Public Sub StrToDateGivesTheGregorianDateAndRoundTrips()
        Assert.Equal("2024/12/15", WebDateFun.StrToDate("113/12/15"))
        Assert.Equal("", WebDateFun.StrToDate(" "))
        ' Round trip: 99/2/28 reads as 2010/02/28 and comes back as 99/02/28, with the two-digit
        ' year left unpadded.
        Assert.Equal("99/02/28", BaseBiz.WDateToCDate(WebDateFun.StrToDate("99/2/28")))
    End Sub

End Class
