Imports System.Text.RegularExpressions

<Collection("db")>
Public Class PanelsTests
    ''' <summary>
    ''' Current Taiwan-reckoned year, Gregorian less 1911.
    ''' </summary>
    Private ReadOnly intYear As Integer = Date.Today.Year - 1911
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own client and session.
    ''' </summary>
    Private ReadOnly c As New SiteClient

    ''' <summary>
    ''' Runs before each test: clears the payment tables and writes one ready payment, P001, of 1000
    ''' marked on 5 March, with no entries.
    ''' </summary>
    Public Sub New()
        For Each strTable As String In {"actMain", "actMain1", "actPay", "actPay1", "actPayVisa1", "actPayName"}
            SiteClient.Sql("Delete From " & strTable)
        Next
        SiteClient.Sql("Insert Into actMain (acmYear, acmNo, acmWordNum) Values (@p0, 1, 'P001')", intYear)
        SiteClient.Sql("Insert Into actMain1 (acmYear, acmNo, acmNo1) Values (@p0, 1, 1)", intYear)
        SiteClient.Sql("Insert Into actPay (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpWorkMonth, acpMarkDate, acpMoney, acpMemo, acpReadyFlag) " &
                       "Values (@p0, 1, 1, @p0, 1, 3, @p1, 1000, '付款說明', '1')", intYear, New Date(Date.Today.Year, 3, 5))
    End Sub

    ''' <summary>The posted names of a panel's field, one per row.</summary>
    Private Function Names(ByVal strId As String) As String()
        ' Panel controls repeat per row, with names ending in "$" plus the id. The names come back
        ' in page order, so Last() is the bottom row and (0) the top one.
        Return (From m As Match In Regex.Matches(c.Html, "name=""([^""]*\$" & strId & ")""") Select m.Groups(1).Value).ToArray()
    End Function

    Private Function Disabled(ByVal strButton As String) As Boolean
        ' True when the named input's tag carries disabled after its name.
        Return Regex.IsMatch(c.Html, "<input[^>]*name=""" & strButton & """[^>]*disabled")
    End Function

    <Fact>
    Public Sub VouchersAndPayeeAreSavedWithANewEntryAndReloadedByCancel()
        c.GetPage("/OffSet/FrmOffSetV1.aspx")
        Assert.Contains(">" & intYear & "/03/05<", c.Html) ' UCActPay1 shows the payment
        c.PostBack(New Dictionary(Of String, String) From {{"BtnAdd", "新增"}})
        ' The last TBAcvMoney row is the blank one for a new voucher; the voucher and payee are
        ' saved with the new entry, numbered 1.
        c.PostBack(New Dictionary(Of String, String) From {{"TBAcpMoney", "400"}, {Names("TBAcvMoney").Last(), "400"},
                   {Names("TBAcvMemo").Last(), "發票"}, {Names("TBApnName")(0), "張三"}, {"BtnSave", "存檔"}})
        Dim dt As DataTable = SiteClient.Sql("Select acpPayNo1, acvNo1, acvMoney, acvMemo From actPayVisa1")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("1,1,400,發票", String.Join(",", CInt(dt.Rows(0)(0)), dt.Rows(0)(1), CDec(dt.Rows(0)(2)).ToString("0"), dt.Rows(0)(3)))
        Assert.Equal("張三", SiteClient.Sql("Select apnName From actPayName Where acpPayNo1=1").Rows(0)(0))

        c.PostBack(New Dictionary(Of String, String) From {{"BtnEdit", "修改"}})
        ' Cancel after edit discards 999 and 李四 and reloads the saved voucher and payee.
        c.PostBack(New Dictionary(Of String, String) From {{Names("TBAcvMoney")(0), "999"}, {Names("TBApnName")(0), "李四"}, {"BtnCancel", "取消"}})
        ' Only the saved voucher row remains, showing 400.00 with two decimals.
        Assert.Equal(1, Names("TBAcvMoney").Length)
        Assert.Contains("value=""400.00"" name=""" & Names("TBAcvMoney")(0) & """", c.Html)
        Assert.Contains("value=""張三"" name=""" & Names("TBApnName")(0) & """", c.Html)
    End Sub

    <Fact>
    Public Sub ExchangedVoucherBarsDeleteAndSpentPaymentBarsAdd()
        SiteClient.Sql("Insert Into actPay1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acpMoney, acpPassFlag) Values (@p0, 1, @p0, 1, 1, 1000, '0')", intYear)
        ' A voucher with exchange number E1 covers the whole 1000.
        SiteClient.Sql("Insert Into actPayVisa1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvNo1, acvMoney, acvExchNo) Values (@p0, 1, @p0, 1, 1, 1, 1000, 'E1')", intYear)
        c.GetPage("/OffSet/FrmOffSetV1.aspx")
        Assert.True(Disabled("BtnDelete"))
        Assert.True(Disabled("BtnAdd"))

        ' With no exchange number and only 600 of 1000 on vouchers, both buttons are enabled
        ' again.
        SiteClient.Sql("Update actPayVisa1 Set acvExchNo=NULL, acvMoney=600")
        c.GetPage("/OffSet/FrmOffSetV1.aspx")
        Assert.False(Disabled("BtnDelete"))
        Assert.False(Disabled("BtnAdd"))
    End Sub

End Class
