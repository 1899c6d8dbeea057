Imports System.Data.SqlClient
Imports System.Linq
Imports ToolsFun
Imports DB.BaseSql.DAT
Imports DB.OffSet.DAT
Imports DB.ActComFun.DAT

''' <summary>
''' Integration tests for the payment data layer, run against a live database in the xUnit "db"
''' collection, so they run one at a time. xUnit builds a new instance for each test, so the
''' constructor reseeds three payments before every test. Small helpers turn query results into
''' comma-joined strings and run work inside one committed-or-rolled-back transaction. The tests
''' cover list filtering, inserting and counting entries, setting and clearing approvals on entries
''' and their vouchers, and rollback of a failed transaction.
''' </summary>
<Collection("db")>
Public Class DataLayerTests

    Public Sub New()
        ' Child tables are emptied together with actMain so no rows are left over from an earlier
        ' test.
        For Each strTable As String In {"actMain", "actMain1", "actPay", "actPay1", "actPayVisa1"}
            SiteClient.Sql("Delete From " & strTable)
        Next
        For i As Integer = 1 To 3
            ' Seeded rows are A001 (D1, work month 3, ready), A002 (D2, month 6, ready) and A003
            ' (D1, month 9, not ready); the month assertions below depend on these values.
            SiteClient.Sql("Insert Into actMain (acmYear, acmNo, acmWordNum, acmWorkDepCode) Values (113, @p0, @p1, @p2)", i, "A00" & i, IIf(i = 2, "D2", "D1"))
            SiteClient.Sql("Insert Into actMain1 (acmYear, acmNo, acmNo1) Values (113, @p0, 1)", i)
            SiteClient.Sql("Insert Into actPay (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpWorkMonth, acpMoney, acpReadyFlag) Values (113, @p0, 1, 113, 1, @p1, 1000, @p2)", i, i * 3, IIf(i = 3, "0", "1"))
        Next
    End Sub

    Private Shared Function Col(ByVal dt As DataTable, ByVal strCol As String) As String
        ' Values come back in row order, so the assertions also check ordering; an empty table
        ' gives "".
        Return Join(dt.Rows.Cast(Of DataRow).Select(Function(r) r(strCol).ToString()).ToArray(), ",")
    End Function

    Private Shared Function D(ByVal objDate As Object) As String
        ' A DBNull date becomes "", so a cleared date compares equal to an empty expected string.
        Return If(IsDBNull(objDate), "", Format(objDate, "yyyy/MM/dd"))
    End Function

    Private Shared Function List(ByVal intSMonth As Integer, ByVal intEMonth As Integer, ByVal strDep As String, ByVal strWhere As String, Optional ByVal strOrder As String = Nothing) As String
        ' Year 113 and status "1" are fixed. The assertions show that 0 for either month leaves
        ' that bound open.
        Return Col(DQL.GetActPayDT2(113, 0, 0, 0, 0, 0, 0, strDep, Nothing, Nothing, Nothing, Nothing, intSMonth, intEMonth, "1", strWhere, strOrder, Nothing, Nothing, Nothing), "acmWordNum")
    End Function

    ''' <summary>Entry intPayNo1 of payment 113-1, as UpdateAddData inserts it.</summary>
    Private Shared Sub InsertEntry(ByVal intPayNo1 As Integer, ByVal strMarkDate As String, ByVal cm As SqlCommand, ByVal tr As SqlTransaction, ByVal cn As SqlConnection)
        Dim strWorkDate As String = "", intYear, intMonth As Integer
        ' The work year and month come from the mark date. For "112/12/05" the assertion in the
        ' second test expects 112 and 12.
        CoreFun.GetAcmWorkDate(113, strMarkDate, intYear, intMonth, strWorkDate)
        ' acpDate is built as 113+1911, then the work year and month, so "112/12/05" gives
        ' "2024/112/12".
        DML.InsertActPay1Data(113, 1, 113, 1, intPayNo1, 113, intYear, intMonth, 113 + 1911 & "/" & intYear & "/" & intMonth, strWorkDate, "T1", "D1", vbNullString, "王小明", 1234, "付款", "G1", vbNullString,
                              "王小明", Now(), "王小明", "0", Date.Today.Date, 0, Now(), "王小明", 0, "", cm, tr, cn, "細項")
    End Sub

    Private Shared Sub InTrans(ByVal objWork As Action(Of SqlCommand, SqlTransaction, SqlConnection))
        Dim cm As SqlCommand = Nothing, tr As SqlTransaction = Nothing, cn As SqlConnection = Nothing
        BaseFun.ChecMSDbCon(cm, tr, cn)
        Try
            objWork(cm, tr, cn)
            ' Commit happens only if all the work ran. Any exception rolls back and is rethrown,
            ' and the connection is closed either way.
            tr.Commit()
        Catch
            tr.Rollback()
            Throw
        Finally
            MsDbFun.CloseConn(cn)
        End Try
    End Sub

    <Fact>
    Public Sub PaymentsListFiltersByMonthDepartmentWordNumberAndWhereText()
        Assert.Equal("A001,A002,A003", List(0, 0, Nothing, Nothing))
        ' The upper bound 6 keeps months 3 and 6 and drops A003 at month 9.
        Assert.Equal("A001,A002", List(0, 6, Nothing, Nothing))
        Assert.Equal("A002,A003", List(4, 0, Nothing, Nothing))
        ' Filtering on D1 leaves A001 and A003, and the order string sorts them in reverse.
        Assert.Equal("A003,A001", List(0, 0, "D1", Nothing, "acmWordNum DESC"))
        ' LoadGrid1Data's ready rule, with its " Or" for the record just saved
        Dim strReady As String = " And (IsNull(P.acpReadyFlag,'0')='1' Or IsNull(P.acpPassFlag,'0')='1' ) "
        ' A003 is in D1 but its ready flag is "0", so the ready rule drops it.
        Assert.Equal("A001", List(0, 0, "D1", strReady))
        ' A003 appears even though it is D1 and not ready, so the appended Or also gets past the
        ' department filter.
        Assert.Equal("A002,A003", List(0, 0, "D2", strReady & " Or M.acmWordNum='A003'" & vbCrLf))
        Dim dt As DataTable = DQL.GetActPayDT2(113, 0, 0, 0, 0, 0, 0, Nothing, Nothing, "A002", Nothing, Nothing, 0, 0, "1", Nothing, Nothing, Nothing, Nothing, Nothing)
        Assert.Equal("2|1|113|1|1000", Join({Col(dt, "acmNo"), Col(dt, "acmNo1"), Col(dt, "acpPayYear"), Col(dt, "acpPayNo"), Val(Col(dt, "acpMoney"))}, "|"))
    End Sub

    <Fact>
    Public Sub InsertedEntryIsReadBackAndCounted()
        InTrans(Sub(cm, tr, cn)
                    InsertEntry(1, "112/12/05", cm, tr, cn)
                    InsertEntry(2, "113/01/20", cm, tr, cn)
                End Sub)
        ' Both entries belong to payment 113-1. The descending order string lists the newer entry
        ' first.
        Assert.Equal("2,1", Col(DQL.GetActPay1DT(113, 1, 0, 113, 1, 0, 0, Nothing, Nothing, Nothing, Nothing, 0, 0, "1", Nothing, " P1.acpPayNo1 Desc ", Nothing, Nothing, Nothing), "acpPayNo1"))
        Dim row As DataRow = DQL.GetActPay1DT(113, 1, 0, 113, 1, 1, 0, Nothing, Nothing, Nothing, Nothing, 0, 0, "1", Nothing, Nothing, Nothing, Nothing, Nothing).Rows(0)
        ' The mark date "112/12/05" is stored as 2023/12/05, and the pass flag starts as "0".
        Assert.Equal("1234|付款|細項|G1|0|2023/12/05", Join({Val(row("acpMoney")), row("acpMemo"), row("acpSubMemo"), row("acpGroupNo"), row("acpPassFlag"), D(row("acpMarkDate"))}, "|"))
        Dim dt As DataTable = SiteClient.Sql("Select acpWorkYear, acpWorkMonth, acpDate From actPay1 Where acpPayNo1=1")
        Assert.Equal("112|12|2024/112/12", Join(dt.Rows(0).ItemArray, "|"))
        Assert.Equal("1,2", Col(DQL.GetAllPayNo1ValDT(113, 1, 113, 1, 0, Nothing, Nothing, Nothing), "acpPayNo1"))
        ' GetMaxAcpPayNo1DT's SQL (FrmOffSetV1.AddAndApproval.aspx.vb)
        Dim strSql As String = "SELECT (ISNULL(MAX(acpPayNo1),0)+1) As acpPayNo1 , (Count(acpPayNo1) +1) As P1Counter " & _
        " FROM actPay1  " & vbCrLf & _
        "   WHERE  acmYear = " & 113 & " And acmNo= " & 1 & " And acpPayYear=" & 113 & " And acpPayNo =" & 1
        dt = MsDbFun.GetDbTable(strSql, Nothing, Nothing, Nothing, -1)
        ' Two entries exist, so both MAX+1 and COUNT+1 give 3.
        Assert.Equal("3|3", Val(dt.Rows(0)("acpPayNo1")) & "|" & Val(dt.Rows(0)("P1Counter")))
    End Sub

    <Fact>
    Public Sub ApprovalIsSetAndClearedWithDateAndUserAndTheVouchersFollow()
        InTrans(Sub(cm, tr, cn)
                    InsertEntry(1, "113/03/01", cm, tr, cn)
                    InsertEntry(2, "113/03/02", cm, tr, cn)
                End Sub)
        ' Entry 1 gets vouchers 1 and 2, and entry 2 gets voucher 1, so the test can check which
        ' vouchers follow entry 1.
        For Each strKeys As String In {"1,1", "1,2", "2,1"}
            SiteClient.Sql("Insert Into actPayVisa1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvNo1) Values (113, 1, 113, 1, " & strKeys & ")")
        Next
        ' AccPassProcess approves entry 1 (its date as StrToDate gives it), then clears it
        For Each strDate As String In {"2024/12/15", ""}
            ' An empty date means clearing, so the flag becomes "0".
            Dim strFlag As String = IIf(strDate = "", "0", "1")
            InTrans(Sub(cm, tr, cn)
                        DML.UpdateAccPassFlag("actPay1", 113, 1, 113, 1, strFlag, strDate, 1234, 7, "審", "會計甲", , 1, cn, cm, tr)
                        DML.UpdateMyFinalFlag(113, "A001", strFlag, strDate, vbNullString, "12", cm, cn, tr)
                        DML.AutoPassVisa(113, "A001", "1", 1, 1, 1, strDate, cm, cn, tr)
                    End Sub)
            Dim dt As DataTable = SiteClient.Sql("Select acpPassFlag, acpPassDate, acpPassUser, acpPassBat, (Select acmFinalFlag From actMain Where acmNo=1) As F From actPay1 Order By acpPayNo1")
            ' The user and batch 7 are expected in both rounds, so clearing resets only the flag
            ' and date.
            Assert.Equal(strFlag & "|" & strDate & "|會計甲|7|" & strFlag, Join({dt.Rows(0)(0), D(dt.Rows(0)(1)), dt.Rows(0)(2), dt.Rows(0)(3), dt.Rows(0)(4)}, "|"))
            Assert.Equal("0", dt.Rows(1)(0))
            dt = SiteClient.Sql("Select acvPassFlag, acvPassDate From actPayVisa1 Order By acpPayNo1, acvNo1")
            ' Entry 1's two vouchers take the flag. Entry 2's voucher stays null, which shows as
            ' the trailing empty value.
            Assert.Equal(strFlag & "," & strFlag & ",", Col(dt, "acvPassFlag"))
            ' Row 1 is entry 1's second voucher.
            Assert.Equal(strDate, D(dt.Rows(1)(1)))
        Next
        ' DepPassProcess on entry 2 (today's date as the zh-TW page writes it), then cleared
        For Each strDate As String In {"2024/12/16", ""}
            ' Runs outside InTrans with Nothing for the command, connection and transaction, and
            ' targets entry 2.
            DML.UpdateAcpUnitPassFlag("actPay1", 113, 1, IIf(strDate = "", "0", "1"), strDate, "主管乙", -1, -1, -1, 113, 1, 2, "", Nothing, Nothing, Nothing)
            Dim dt As DataTable = SiteClient.Sql("Select acpUnitPassFlag, acpUnitPassDate, acpUnitPassUser From actPay1 Order By acpPayNo1")
            Assert.Equal(IIf(strDate = "", "0", "1") & "|" & strDate & "|主管乙", Join({dt.Rows(1)(0), D(dt.Rows(1)(1)), dt.Rows(1)(2)}, "|"))
            ' Entry 1's unit-pass columns stay null, so the update touched only entry 2.
            Assert.True(dt.Rows(0).ItemArray.All(Function(v) IsDBNull(v)))
        Next
    End Sub

    <Fact>
    Public Sub FailureInTheCallersTransactionLeavesNothing()
        Assert.ThrowsAny(Of Exception)(Sub() InTrans(Sub(cm, tr, cn)
                                                         InsertEntry(1, "113/03/01", cm, tr, cn)
                                                         DML.UpdateMyFinalFlag(113, "A001", "1", "", vbNullString, 12, cm, cn, tr)
                                                         ' Repeats entry 1's key after the final-flag update,
                                                         ' and the test expects this step to make the work
                                                         ' throw.
                                                         InsertEntry(1, "113/03/01", cm, tr, cn)
                                                     End Sub))
        ' The rollback must undo both the first insert and the final-flag update.
        Assert.Equal(0, SiteClient.Sql("Select acpPayNo1 From actPay1").Rows.Count)
        Assert.True(IsDBNull(SiteClient.Sql("Select acmFinalFlag From actMain Where acmNo=1").Rows(0)(0)))
    End Sub
End Class
