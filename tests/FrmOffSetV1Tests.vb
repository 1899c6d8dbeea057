Imports System.Text.RegularExpressions

''' <summary>FrmOffSetV1's list, entries and approvals, through the started site.</summary>
<Collection("db")>
Public Class FrmOffSetV1Tests
    ''' <summary>
    ''' Current Taiwan-reckoned year (Gregorian less 1911); every row Pays writes is filed under it.
    ''' </summary>
    Private Shared ReadOnly Y As Integer = Date.Today.Year - 1911

    ''' <summary>
    ''' Empties the tables, then makes ready payment Wn (acmNo n, month n, department "D" and n Mod 2,
    ''' 10000) for each flags text, with one entry n (amount 100n) per character, approved where "1".
    ''' </summary>
    Private Shared Sub Pays(ByVal ParamArray parFlags() As String)
        ' The six tables are emptied each time, so every test starts from only the rows it writes.
        For Each strTable As String In {"actMain", "actMain1", "actPay", "actPay1", "actPayVisa1", "actPayName"}
            SiteClient.Sql("Delete From " & strTable)
        Next
        For n As Integer = 1 To parFlags.Length
            ' & binds looser than Mod, so the department is "D" followed by n Mod 2: payments 1, 2
            ' and 3 get D1, D0 and D1.
            SiteClient.Sql("Insert Into actMain (acmYear, acmNo, acmWordNum, acmWorkDepCode, acmUnitPassFlag) Values (@p0, @p1, @p2, @p3, '1')", Y, n, "W" & n, "D" & n Mod 2)
            ' Each payment is pay number 1 of its own acmNo, worked in month n and marked on day 5
            ' of that month, so more than twelve flag texts would make New Date throw.
            SiteClient.Sql("Insert Into actPay (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpWorkMonth, acpMarkDate, acpMoney, acpMemo, acpReadyFlag)" &
                           " Values (@p0, @p1, 0, @p0, 1, @p1, @p2, 10000, @p3, '1')", Y, n, New Date(Y + 1911, n, 5), "付款" & n)
            ' Character i of the flags text becomes entry i's acpPassFlag: "10" gives entry 1 of
            ' 100, approved, and entry 2 of 200, not approved.
            For i As Integer = 1 To parFlags(n - 1).Length
                SiteClient.Sql("Insert Into actPay1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acpMoney, acpMemo, acpPassFlag, acpMarkDate) Values (@p0, @p1, @p0, 1, @p2, @p3, @p4, @p5, @p6)",
                               Y, n, i, 100 * i, "沖" & i, parFlags(n - 1).Substring(i - 1, 1), New Date(Y + 1911, n, 5))
            Next
        Next
    End Sub

    ''' <summary>
    ''' An empty ModFlag opens the page in its default mode; the approval tests pass other values.
    ''' </summary>
    Private Shared Function Open(Optional ByVal parMode As String = "") As SiteClient
        Dim c As New SiteClient
        c.GetPage("/OffSet/FrmOffSetV1.aspx?ModFlag=" & parMode)
        Return c
    End Function

    ''' <summary>Posts the page back with name, value pairs; a value Nothing unticks that box.</summary>
    Private Shared Sub Post(ByVal c As SiteClient, ByVal ParamArray parPairs() As String)
        Dim d As New Dictionary(Of String, String), lstUncheck As New List(Of String)
        ' Arguments come in name, value order, so their count must be even.
        For i As Integer = 0 To parPairs.Length - 1 Step 2
            ' Nothing removes the field, which is how an unticked box is absent from a real post;
            ' any other value overwrites what the page holds.
            If parPairs(i + 1) Is Nothing Then lstUncheck.Add(parPairs(i)) Else d(parPairs(i)) = parPairs(i + 1)
        Next
        c.PostBack(d, lstUncheck.ToArray())
    End Sub

    ''' <summary>The event target of the n-th script link with that text (選取, a header, a page number).</summary>
    Private Shared Function Link(ByVal c As SiteClient, ByVal parText As String, Optional ByVal n As Integer = 0) As String
        ' Returns the target of the encoded __doPostBack('target','') anchor whose text is exactly
        ' parText. parText goes into the pattern unescaped, and n counts from zero, so n = 1 is
        ' the second such link.
        Return Regex.Matches(c.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & parText & "<")(n).Groups(1).Value
    End Function

    Private Shared Function Words(ByVal c As SiteClient) As String
        ' Word numbers of the listed rows in page order, e.g. "W1,W3"; the result is empty when
        ' the grid shows no rows.
        Return String.Join(",", From m As Match In Regex.Matches(c.Html, "LBdgAcmWordNum[^>]*>([^<]*)<") Select m.Groups(1).Value)
    End Function

    Private Shared Function Entries(ByVal c As SiteClient) As String
        Dim strList As String = Regex.Match(c.Html, "id=""DDLAcpPayNo1"">(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Each option's text is prefixed with "*" where it carries selected, so "*第 1 次,第 2 次"
        ' means the first entry is chosen.
        Return String.Join(",", From m As Match In Regex.Matches(strList, "<option( selected)?[^>]*>([^<]*)<") Select If(m.Groups(1).Success, "*", "") & m.Groups(2).Value)
    End Function

    ''' <summary>The first column of a query's rows, joined by ",".</summary>
    Private Shared Function Col(ByVal parSql As String) As String
        ' & "" turns DBNull into empty text, so nulls show as blanks in the joined result.
        Return String.Join(",", From r As DataRow In SiteClient.Sql(parSql).Rows Select r(0) & "")
    End Function

    Private Shared Function Entry(ByVal parNo As Integer, ByVal parPayNo1 As Integer) As DataRow
        ' Rows(0) throws when the entry is missing, so a lost row fails the test that reads it.
        Return SiteClient.Sql("Select * From actPay1 Where acmNo=@p0 And acpPayNo1=@p1", parNo, parPayNo1).Rows(0)
    End Function

    <Fact>
    Public Sub OpenListsReadyPaymentsAndShowsTheFirstRow()
        Pays("10", "")
        ' Clearing acpReadyFlag on payment 2 keeps it off the list, leaving only W1.
        SiteClient.Sql("Update actPay Set acpReadyFlag='0' Where acmNo=2")
        Dim c As SiteClient = Open()
        Assert.Equal("W1", Words(c))
        Assert.Equal("1", c.ValueOf("LBRecordCnt"))
        Assert.Equal(Y & "/01/05", c.ValueOf("DataGrid1_ctl02_LBdgAcmMarkDate_0"))
        ' The two entries from "10" are listed with the first one selected, followed by the 未轉正
        ' option.
        Assert.Equal("*第 1 次,第 2 次,未轉正", Entries(c))
        ' This is the amount of selected entry 1, which Pays set to 100 × 1.
        Assert.Equal("100", c.ValueOf("TBAcpMoney"))
    End Sub

    <Fact>
    Public Sub FilterListsAgain()
        Pays("1", "", "0")
        ' The row is deleted first so the insert cannot collide with an existing D1, and the
        ' department list can offer D1.
        SiteClient.Sql("Delete From basDep Where depCode='D1'")
        SiteClient.Sql("Insert Into basDep (depCode, depName) Values ('D1', 'D1')")
        Dim c As SiteClient = Open()
        ' Payments 1 and 3 are in D1 (n Mod 2 = 1), and payment 2 is in D0.
        Post(c, "__EVENTTARGET", "DDLSortDep", "DDLSortDep", "D1")
        Assert.Equal("W1,W3", Words(c))
        ' Month 1 narrows the list to payment 1; the department choice is still posted from the
        ' page.
        Post(c, "__EVENTTARGET", "DDLSortMonth", "DDLSortMonth", "1")
        Assert.Equal("W1", Words(c))
        ' With month and department reset, pass-flag value 2 keeps only W2, the one payment
        ' without entries.
        Post(c, "__EVENTTARGET", "DDLSortPassFlag", "DDLSortPassFlag", "2", "DDLSortMonth", "0", "DDLSortDep", "")
        Assert.Equal("W2", Words(c))
    End Sub

    <Fact>
    Public Sub SearchListsTheMatchingRowsWithAllSortLists()
        Pays("", "", "")
        Dim c As SiteClient = Open()
        Post(c, "__EVENTTARGET", "DDLSortMonth", "DDLSortMonth", "1")
        ' TBFindSql carries the search fields as a query-string fragment. Memo 付款3 matches payment
        ' 3, and the month 1 chosen earlier no longer applies.
        Post(c, "TBFindSql", "&TBMemo=" & Uri.EscapeDataString("付款3"), "BtnSearch", "查詢")
        Assert.Equal("W3", Words(c))
        Assert.Contains("<option selected=""selected"" value=""0"">全年", c.Html)
    End Sub

    <Fact>
    Public Sub HeaderSortsThenReverses()
        Pays("", "", "")
        ' Amounts become 9, 8 and 7 for payments 1, 2 and 3, the reverse of their order.
        SiteClient.Sql("Update actPay Set acpMoney=10-acmNo")
        Dim c As SiteClient = Open()
        ' The first click on 金額 sorts by amount ascending: 7, 8, 9 gives W3, W2, W1, and the
        ' header then reads 金額▲.
        Post(c, "__EVENTTARGET", Link(c, "金額"))
        Assert.Equal("W3,W2,W1", Words(c))
        ' A second click reverses the sort to descending, and the arrow becomes ▼.
        Post(c, "__EVENTTARGET", Link(c, "金額▲"))
        Assert.Equal("W1,W2,W3", Words(c))
        Assert.Contains("金額▼", c.Html)
    End Sub

    <Fact>
    Public Sub PagerMovesThroughTheList()
        ' Twelve payments span months 1 to 12. Page 2 holds two rows, so a page holds ten; W8 and
        ' W9 coming last fits word numbers ordered as text (W1, W10, W11, W12, W2 …).
        Pays("", "", "", "", "", "", "", "", "", "", "", "")
        Dim c As SiteClient = Open()
        Post(c, "__EVENTTARGET", Link(c, "2"))
        Assert.Equal("W8,W9", Words(c))
        ' Changing page also loads the first row of the new page into the edit fields.
        Assert.Equal("W8", c.ValueOf("TBAcmWordNum"))
    End Sub

    <Fact>
    Public Sub SelectARowThenPickAnEntry()
        Pays("1", "00")
        ' Payment 2 is marked approved, so selecting it must leave BtnAdd disabled.
        SiteClient.Sql("Update actPay Set acpPassFlag='1' Where acmNo=2")
        Dim c As SiteClient = Open()
        ' n = 1 picks the second 選取 link, the row of W2.
        Post(c, "__EVENTTARGET", Link(c, "選取", 1))
        Assert.Equal("W2", c.ValueOf("TBAcmWordNum"))
        Assert.Contains("name=""BtnAdd"" value=""新增"" disabled=""disabled""", c.Html)
        Assert.Equal("*第 1 次,第 2 次,未轉正", Entries(c))
        ' Choosing entry 2 fills the fields from it: 100 × 2 and memo 沖2.
        Post(c, "__EVENTTARGET", "DDLAcpPayNo1", "DDLAcpPayNo1", "2")
        Assert.Equal("200", c.ValueOf("TBAcpMoney"))
        Assert.Equal("沖2", c.ValueOf("TBAcpMemo"))
    End Sub

    <Fact>
    Public Sub AddRefusesAnEmptyAmountThenSavesTheNextEntry()
        Pays("1")
        Dim c As SiteClient = Open()
        ' Add starts a blank entry whose memo is copied from the payment's memo.
        Post(c, "BtnAdd", "新增")
        Assert.Equal("付款1", c.ValueOf("TBAcpMemo"))
        ' An empty amount is refused with an alert and nothing is written; actPay1 still holds
        ' only entry 1.
        Post(c, "TBAcpMoney", "", "BtnSave", "存檔")
        Assert.Contains("alert('請輸入沖銷金額(數字)。')", c.Html)
        Assert.Equal("1", Col("Select acpPayNo1 From actPay1"))
        ' Thousands separators are accepted: "1,500" is stored as 1500 under the next number, 2,
        ' and shown back formatted the same way.
        Post(c, "TBAcpMoney", "1,500", "BtnSave", "存檔")
        Assert.Equal(1500D, CDec(Entry(1, 2)("acpMoney")))
        Assert.Equal("付款1", Entry(1, 2)("acpMemo"))
        Assert.Equal("第 1 次,*第 2 次,未轉正", Entries(c))
        Assert.Equal("1,500", c.ValueOf("TBAcpMoney"))
    End Sub

    <Fact>
    Public Sub EditSavesTheChosenEntry()
        Pays("00")
        Dim c As SiteClient = Open()
        ' Entry 2 is chosen before 修改 so the edit targets it rather than the default first entry.
        Post(c, "__EVENTTARGET", "DDLAcpPayNo1", "DDLAcpPayNo1", "2")
        Post(c, "BtnEdit", "修改")
        Post(c, "TBAcpMoney", "250", "TBAcpMemo", "改", "TBAcpGroupNo", "G1", "BtnSave", "存檔")
        Assert.Equal(250D, CDec(Entry(1, 2)("acpMoney")))
        Assert.Equal("改|G1", Entry(1, 2)("acpMemo") & "|" & Entry(1, 2)("acpGroupNo"))
        ' Entry 1 is untouched, so only the chosen entry was updated.
        Assert.Equal(100D, CDec(Entry(1, 1)("acpMoney")))
        Assert.Equal("第 1 次,*第 2 次,未轉正", Entries(c))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheEntryWithItsVouchersAndPayee()
        Pays("00")
        ' A voucher and a payee are hung on entry 2 to show that deleting the entry removes them
        ' too.
        SiteClient.Sql("Insert Into actPayVisa1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvNo1, acvMoney) Values (@p0, 1, @p0, 1, 2, 1, 50)", Y)
        SiteClient.Sql("Insert Into actPayName (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, apnName) Values (@p0, 1, @p0, 1, 2, 'A')", Y)
        Dim c As SiteClient = Open()
        Post(c, "__EVENTTARGET", "DDLAcpPayNo1", "DDLAcpPayNo1", "2")
        Post(c, "BtnDelete", "刪除")
        Assert.Equal("1", Col("Select acpPayNo1 From actPay1"))
        Assert.Equal("", Col("Select acvNo1 From actPayVisa1") & Col("Select apnName From actPayName"))
        Assert.Equal("*第 1 次,未轉正", Entries(c))
    End Sub

    <Fact>
    Public Sub CancelLeavesAddWithNothingSaved()
        Pays("0")
        Dim c As SiteClient = Open()
        Post(c, "BtnAdd", "新增")
        ' Cancel drops the typed 999: no row is added, BtnAdd is enabled again (no disabled
        ' attribute comes before id), and the fields reload entry 1's 100.
        Post(c, "TBAcpMoney", "999", "BtnCancel", "取消")
        Assert.Equal("1", Col("Select acpPayNo1 From actPay1"))
        Assert.Matches("name=""BtnAdd"" value=""新增"" id=", c.Html)
        Assert.Equal("100", c.ValueOf("TBAcpMoney"))
    End Sub

    <Fact>
    Public Sub AccountingApprovalSetsAndClearsTheEntry()
        Pays("0")
        SiteClient.Sql("Insert Into actPayVisa1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvNo1, acvMoney) Values (@p0, 1, @p0, 1, 1, 1, 50)", Y)
        ' ModFlag 2 opens the page with the accounting approval box.
        Dim c As SiteClient = Open("2")
        ' Ticking the box posts back at once. The entry gets flag 1, today's date and the user,
        ' and its voucher and the payment are flagged too.
        Post(c, "__EVENTTARGET", "CBAccPassFlag", "CBAccPassFlag", "on")
        Dim dr As DataRow = Entry(1, 1)
        Assert.Equal("1|" & Date.Today, dr("acpPassFlag") & "|" & dr("acpPassDate"))
        Assert.NotEqual("", dr("acpPassUser") & "")
        Assert.Equal("1|1", Col("Select acvPassFlag From actPayVisa1") & "|" & Col("Select acpPassFlag From actPay"))
        ' Nothing drops CBAccPassFlag from the post, as unticking does, which clears the flag on
        ' both the entry and the payment.
        Post(c, "__EVENTTARGET", "CBAccPassFlag", "CBAccPassFlag", Nothing)
        Assert.Equal("0|0", Entry(1, 1)("acpPassFlag") & "|" & Col("Select acpPassFlag From actPay"))
    End Sub

    <Fact>
    Public Sub UnitApprovalSetsTheEntry()
        Pays("00")
        ' ModFlag 5 shows the unit approval box.
        Dim c As SiteClient = Open("5")
        Post(c, "__EVENTTARGET", "DDLAcpPayNo1", "DDLAcpPayNo1", "2")
        Post(c, "__EVENTTARGET", "CBAcpUnitPassFlag", "CBAcpUnitPassFlag", "on")
        Assert.Equal("1|" & Date.Today, Entry(1, 2)("acpUnitPassFlag") & "|" & Entry(1, 2)("acpUnitPassDate"))
        ' Entry 1's flag is still null, read as empty, so only the chosen entry was approved.
        Assert.Equal("", Entry(1, 1)("acpUnitPassFlag") & "")
        Assert.Equal("第 1 次,*第 2 次,未轉正", Entries(c))
    End Sub

    <Fact>
    Public Sub EditAndDeleteOnAnEmptyListAreRefused()
        ' With no arguments the tables are emptied and no payments are written, so the list is
        ' empty.
        Pays()
        Dim c As SiteClient = Open()
        Post(c, "BtnEdit", "修改")
        Assert.Contains("alert('請點選一筆資料。')", c.Html)
        Post(c, "BtnDelete", "刪除")
        Assert.Contains("alert('無資料可刪除')", c.Html)
    End Sub

End Class
