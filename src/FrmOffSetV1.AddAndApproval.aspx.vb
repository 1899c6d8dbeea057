' Adds a payment record to actPay1 for the row selected in DataGrid1, and syncs its accounting and
' unit-supervisor approval flags. UpdateAddData reads the record keys from the selected row's
' labels and the form's text boxes. GetMaxPayNo1 then puts the next pay number at the top of
' DDLAcpPayNo1. The insert, every embedded control's SaveData and the follow-up flag updates all
' run in one transaction. After the commit, strModFlag decides whether AccPassProcess or
' DepPassProcess runs. The two checkbox handlers run those same processes on their own postbacks.
' DDLAcpPayNo1.SelectedValue is the shared pay-number key that the insert, both approval processes
' and the budget update all read.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports ToolsFun
Imports ToolsFun.WebDateFun
Imports DB.BaseSql.DAT
Imports DB.OffSet.DAT.DML
Imports DB.OffSet.DAT.DQL
Imports DB.OffSet.DAT.CarryOverFun
Imports DB.BaseSql.DAT.BaseFun
Imports DB.BaseSql.DAT.BasePayMDL
Imports DB.ActComFun.DAT
Imports DB.ActComFun.DAT.CoreFun

Partial Public Class FrmOffSetV1
    Inherits System.Web.UI.Page

#Region "副程式定義,設定網頁上之控制變數資料"

    ''' <summary>
    ''' Returns "Y" after the commit and sync, or "N" after showing the error and rolling back
    ''' what is not yet committed.
    ''' Without a declared type, the result is an Object.
    ''' </summary>
    Private Function UpdateAddData()
        ' Everything up to the commit uses this one connection and transaction, including
        ' GetMaxPayNo1's lookup and each SaveData call. A failure anywhere before the commit
        ' therefore undoes all of it.
        Dim SqlCn As SqlConnection = MsDbFun.NewConn()
        SqlCn.Open()
        Dim SqlCm As SqlClient.SqlCommand = SqlCn.CreateCommand()
        SqlCm.CommandType = CommandType.Text
        Dim SqlTran As SqlClient.SqlTransaction = SqlCn.BeginTransaction()
        SqlCm.Connection = SqlCn
        SqlCm.Transaction = SqlTran


        Try
            Dim strWorkDate As String
            Dim intYear, intMonth As Integer
            GetAcmWorkDate(intDefYear, TBAcpMarkDate.Text, intYear, intMonth, strWorkDate)
            ' With intDefYear 112, intYear 4 and intMonth 7, the string is "2023/4/7"; its parts
            ' are not zero-padded.
            Dim strAcpDate As String = intDefYear + 1911 & "/" & intYear & "/" & intMonth

            Dim LBCtrl As Label
            Dim TBCtrl As TextBox

            Dim intAcmNo, intAcmNo1, intAcpPayYear, intAcpPayNo As Integer
            Dim strAcmWordNum As String
            Dim strAcpPassDate, strAcpPassNo, strAcpPassBat, strAcpMemo, strAcpSubMemo As String


            ' With no selected row, these keys keep their Integer default of 0, including
            ' intAcpPayYear. The intDefYear fallback applies only when the label is missing from
            ' a selected row.
            If DataGrid1.SelectedIndex > -1 Then
                If DataGrid1.SelectedIndex < DataGrid1.Items.Count Then

                    LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
                    If Not LBCtrl Is Nothing Then
                        ' Val reads only the leading number, so ToolTip "15" gives 15 and an empty
                        ' ToolTip gives 0 without throwing.
                        intAcmNo = Val(LBCtrl.ToolTip)
                        strAcmWordNum = LBCtrl.Text
                    Else
                        intAcmNo = 0
                        strAcmWordNum = ""
                    End If

                    LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmNo1")
                    If Not LBCtrl Is Nothing Then
                        intAcmNo1 = Val(LBCtrl.Text)
                    Else
                        intAcmNo1 = 0
                    End If

                    LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcpPayNo")
                    If Not LBCtrl Is Nothing Then
                        intAcpPayNo = Val(LBCtrl.Text)
                        intAcpPayYear = Val(LBCtrl.ToolTip)
                    Else
                        intAcpPayNo = 0
                        intAcpPayYear = intDefYear
                    End If

                End If
            End If

            ' When a text box is missing, its string stays Nothing and is passed on unchanged.
            TBCtrl = Page.FindControl("TBAcpPassDate")
            If Not TBCtrl Is Nothing Then
                strAcpPassDate = TBCtrl.Text
            End If

            TBCtrl = Page.FindControl("TBAcpGroupNo")
            If Not TBCtrl Is Nothing Then
                strAcpPassNo = TBCtrl.Text
            End If

            TBCtrl = Page.FindControl("TBAcpPassBatch")
            If Not TBCtrl Is Nothing Then
                strAcpPassBat = TBCtrl.Text
            End If

            TBCtrl = Page.FindControl("TBAcpMemo")
            If Not TBCtrl Is Nothing Then
                strAcpMemo = TBCtrl.Text
            End If

            TBCtrl = Page.FindControl("TBAcpSubMemo")
            If Not TBCtrl Is Nothing Then
                strAcpSubMemo = TBCtrl.Text
            End If


            ' This must run before InsertActPay1Data. It puts the next pay number at the top of
            ' DDLAcpPayNo1 and selects it, and that SelectedValue is what the insert stores. The
            ' lookup runs in the insert's transaction.
            GetMaxPayNo1(SqlTran)

            ' The amount has its commas removed before CDbl, so "12,500" becomes 12500. A blank or
            ' non-numeric amount throws here, and the Catch returns "N" before anything is
            ' committed.
            InsertActPay1Data(intDefYear, intAcmNo, intAcpPayYear, intAcpPayNo, DDLAcpPayNo1.SelectedValue, intDefYear, intYear, intMonth, strAcpDate, strWorkDate, _
                    strDefTeamNo, strLoginDepNo, vbNullString, strLoginUserName, CDbl(Replace(TBAcpMoney.Text, ",", "")), strAcpMemo, strAcpPassNo, vbNullString, _
                    strLoginUserName, Now(), strLoginUserName, _
                    IIf(CBAccPassFlag.Checked, "1", "0"), Date.Today.Date, 0, Now(), strLoginUserName, CInt(Val(strAcpPassBat)), _
                    GetCtrlVal("TBAcpPassMemo"), SqlCm, SqlTran, SqlCn, strAcpSubMemo)

            ' Clears any parameters the insert left on the shared command before UpdateMyFinalFlag
            ' reuses it.
            SqlCm.Parameters.Clear()
            SetAllCtrlVariable(Nothing, 1)

            '供各app control 進行資料存檔
            If Not objCtrl2 Is Nothing Then
                ' Each embedded control that exists saves inside the same transaction, in the
                ' order 2 through 7. If any of them throws, the insert is rolled back as well.
                objCtrl2.SaveData(, SqlTran)
            End If

            If Not objCtrl3 Is Nothing Then
                objCtrl3.SaveData(, SqlTran)
            End If

            If Not objCtrl4 Is Nothing Then
                objCtrl4.SaveData(, SqlTran)
            End If

            If Not objCtrl5 Is Nothing Then
                objCtrl5.SaveData(, SqlTran)
            End If

            If Not objCtrl6 Is Nothing Then
                objCtrl6.SaveData(, SqlTran)
            End If
            If Not objCtrl7 Is Nothing Then
                objCtrl7.SaveData(, SqlTran)
            End If

            ' Reads the same DDLAcpPayNo1.SelectedValue the insert stored, so the budget update
            ' and the new row share one pay-number key.
            UpdateAcvBgtKindSetByActPayVisa1(intDefYear, intAcmNo, intAcpPayYear, intAcpPayNo, DDLAcpPayNo1.SelectedValue, SqlCn, SqlTran)
            UpdateMyFinalFlag(intDefYear, strAcmWordNum, IIf(CBAccPassFlag.Checked, "1", "0"), strAcpPassDate, vbNullString, 12, SqlCm, SqlCn, SqlTran)

            ' After Commit, SqlTran.Connection is Nothing. An exception from the steps below
            ' therefore skips the Rollback in the Catch but still returns "N".
            SqlTran.Commit()
            ' No connection is passed to either process; DepPassProcess always opens its own, so
            ' it commits separately from the insert. Their own Catch blocks show errors rather
            ' than raising them here. Mode "3" syncs nothing.
            If strModFlag = "2" Then
                AccPassProcess() '會計審核資料同步關鍵值設定檔 ACTPAyVisa1與actPay1資料表更新
            ElseIf strModFlag = "3" Then
            ElseIf strModFlag = "5" Then
                DepPassProcess() '單位主管審核資料同步關鍵值設定檔 ACTPAyVisa1與actPay1資料表更新
            End If

            UpdateAcmReadyFlag()

            Return "Y"

        Catch ex As Exception
            ToolsFun.WebMsgFun.Show(ex.Message)
            If Not SqlTran.Connection Is Nothing Then SqlTran.Rollback()
            Return "N"
        Finally

            SqlCm.Dispose()
            SqlCn.Close()
            SqlCn.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Reads the same three labels as UpdateAddData. With no valid selection, every key stays 0,
    ''' including the pay year.
    ''' </summary>
    Private Sub GetMaxPayNo1(Optional ByRef parTrans As SqlTransaction = Nothing)
        Dim LBCtrl As Label
        Dim intAcmNo, intAcmNo1, intPayYear, intPayNo As Integer
        Dim strAcmWordNum As String
        If DataGrid1.SelectedIndex > -1 Then
            If DataGrid1.SelectedIndex < DataGrid1.Items.Count Then

                LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
                If Not LBCtrl Is Nothing Then
                    intAcmNo = Val(LBCtrl.ToolTip)
                    strAcmWordNum = LBCtrl.Text
                Else
                    intAcmNo = 0
                    strAcmWordNum = ""
                End If

                LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmNo1")
                If Not LBCtrl Is Nothing Then
                    intAcmNo1 = Val(LBCtrl.Text)
                Else
                    intAcmNo1 = 0
                End If


                LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcpPayNo")
                If Not LBCtrl Is Nothing Then
                    intPayNo = Val(LBCtrl.Text)
                    intPayYear = Val(LBCtrl.ToolTip)
                Else
                    intPayNo = 0
                    intPayYear = intDefYear

                End If

            End If
        End If

        ' The transaction is passed in without a connection, so the lookup can see the caller's
        ' uncommitted rows in the same transaction.
        Dim objDt As DataTable = GetMaxAcpPayNo1DT(intDefYear, intAcmNo, intPayYear, intPayNo, , parTrans)
        Dim objLi1 As New ListItem

        If objDt.Rows.Count > 0 Then
            ' An aggregate query without GROUP BY returns one row even when nothing matches. With
            ' no matching rows, the value is 1 and the text is "第1次".
            objLi1.Value = Val(objDt.Rows(0).Item("acpPayNo1"))
            objLi1.Text = "第" & Val(objDt.Rows(0).Item("P1Counter")) & "次"
            ' The new item is inserted at index 0 rather than replacing the list, so any items
            ' loaded earlier by SetAllPayNoData stay below it.
            DDLAcpPayNo1.Items.Insert(0, objLi1)
            DDLAcpPayNo1.SelectedIndex = 0
        End If

    End Sub


    Private Function GetMaxAcpPayNo1DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByRef parSqlCm As Data.SqlClient.SqlCommand = Nothing, Optional ByRef parTrans As SqlTransaction = Nothing, Optional ByVal parCn As SqlConnection = Nothing) As DataTable
        ' If the existing acpPayNo1 values are 1, 2 and 5, the query returns acpPayNo1 6 and
        ' P1Counter 4. The number comes from the maximum and the label from the count, so the two
        ' can differ after gaps. Only Integer parameters are concatenated into the text.
        Dim strSql As String = "SELECT (ISNULL(MAX(acpPayNo1),0)+1) As acpPayNo1 , (Count(acpPayNo1) +1) As P1Counter " & _
        " FROM actPay1  " & vbCrLf & _
        "   WHERE  acmYear = " & parAcmYear & " And acmNo= " & parAcmNo & " And acpPayYear=" & parAcpPayYear & " And acpPayNo =" & parAcpPayNo
        Return MsDbFun.GetDbTable(strSql, Nothing, parCn, parTrans, -1)
    End Function

    Private Sub SetAllPayNoData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByVal parSqlCm As Data.SqlClient.SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing, Optional ByVal parCn As SqlConnection = Nothing)
        ' Rebuilds DDLAcpPayNo1 from the stored pay numbers. Rows 1 and 2 give "第 1 次", "第 2 次"
        ' and then "未轉正" with value "0".
        DDLAcpPayNo1.Items.Clear()
        Dim objDt2 As DataTable = GetAllPayNo1ValDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, intDefAcpPayNo1, parSqlCm, parTrans, parCn)
        Dim objLi1 As ListItem

        If objDt2.Rows.Count > 0 Then
            DDLAcpPayNo1.Items.Clear()
            For i As Integer = 0 To objDt2.Rows.Count - 1
                objLi1 = New ListItem
                objLi1.Text = "第 " & objDt2.Rows(i).Item(0) & " 次"
                objLi1.Value = objDt2.Rows(i).Item(0)
                DDLAcpPayNo1.Items.Add(objLi1)

                ' "未轉正" is appended once, after the last row. It is therefore always the final
                ' item, and when no rows exist it is the only item.
                If i = objDt2.Rows.Count - 1 Then
                    objLi1 = New ListItem
                    objLi1.Text = "未轉正"
                    objLi1.Value = "0"
                    DDLAcpPayNo1.Items.Add(objLi1)
                End If
            Next
        Else
            DDLAcpPayNo1.Items.Clear()
            objLi1 = New ListItem
            objLi1.Text = "未轉正"
            objLi1.Value = "0"
            DDLAcpPayNo1.Items.Add(objLi1)

        End If

    End Sub
    Protected Sub DDLAcpPayNo1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLAcpPayNo1.SelectedIndexChanged
        ' Only records that the user picked a pay number; nothing is reloaded or saved here.
        bolDDLPayNoFlag = True


    End Sub
#End Region

    Private Function ChkAccStatus() As String

        ' Returns the constant "OK" on every call.
        Return "OK"
    End Function

    Protected Sub CBAccPassFlag_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBAccPassFlag.CheckedChanged
        ' Syncs only while the page is neither adding nor editing.
        If Me.ViewState("strWorkStatus") <> "add" AndAlso Me.ViewState("strWorkStatus") <> "edit" Then
            ' The form value equals this checkbox's UniqueID only when the checkbox itself raised
            ' the postback. A checked state that changed during another control's postback
            ' therefore does not trigger the sync.
            If CBAccPassFlag.Enabled AndAlso Request.Form(postEventSourceID) = CBAccPassFlag.UniqueID Then
                '會計審核資料同步至關鍵資料檔
                AccPassProcess()
                UpdateAcmReadyFlag()
            End If
        End If


    End Sub

    Private Sub AccPassProcess(Optional ByVal parSqlCm As SqlClient.SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
        ' The result decides ownership. When true, this method commits, rolls back and disposes
        ' the objects; otherwise the caller's objects are used and left to the caller.
        Dim blnSelfConn As Boolean = BaseFun.ChecMSDbCon(parSqlCm, parSqlTrans, parCn)
        Dim strAcpPassDate, strAcmWordNum, strAcpPassMemo As String
        Dim intAcmNo, intAcmNo1 As Integer
        Dim intAcpPassBat As Integer
        Dim dblAcpPassMoney As Double

        Dim LBCtrl As Label
        Dim TBCtrl As TextBox

        TBCtrl = Page.FindControl("TBAcpPassDate")
        If Not TBCtrl Is Nothing Then
            strAcpPassDate = TBCtrl.Text
        End If

        TBCtrl = Page.FindControl("TBAcpPassBat")
        If Not TBCtrl Is Nothing Then
            ' Appending "" keeps Val working on empty text, so a blank batch becomes 0.
            intAcpPassBat = Val(TBCtrl.Text & "")
        End If

        TBCtrl = Page.FindControl("TBAcpPassMemo")
        If Not TBCtrl Is Nothing Then
            strAcpPassMemo = TBCtrl.Text
        End If

        TBCtrl = Page.FindControl("TBAcpPassMoney")
        If Not TBCtrl Is Nothing Then
            dblAcpPassMoney = Val(Replace(TBCtrl.Text, ",", ""))
        End If

        Try
            ' With SelectedIndex at -1, Items(-1) throws inside the Try, which leads to a rollback
            ' or a rethrow.
            LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
            If Not LBCtrl Is Nothing Then
                strAcmWordNum = LBCtrl.Text
                ' Unlike Val, this implicit conversion from the ToolTip throws on non-numeric
                ' text.
                intAcmNo = LBCtrl.ToolTip
            End If

            LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcpPayNo")
            Dim intAcpPayNo As Integer
            Dim intAcpPayYear As Integer
            If Not LBCtrl Is Nothing Then
                intAcpPayNo = LBCtrl.Text
                intAcpPayYear = LBCtrl.ToolTip
            End If

            LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmNo1")
            If Not LBCtrl Is Nothing Then
                intAcmNo1 = Val(LBCtrl.Text)
            Else
                intAcmNo1 = 0
            End If

            ' When checked, a blank date becomes today's date, and a typed date is normalized by
            ' StrToDate, falling back to today if that yields "". When unchecked, the date is
            ' cleared to "".
            If CBAccPassFlag.Checked Then
                If Trim(strAcpPassDate) <> "" Then
                    strAcpPassDate = StrToDate(strAcpPassDate)
                End If

                If strAcpPassDate = "" Then
                    strAcpPassDate = Date.Today.Date
                End If
            Else
                strAcpPassDate = ""

            End If


            ' The pay-number key is the dropdown's current value. After UpdateAddData, that is the
            ' number just inserted; with "未轉正" selected, it is 0.
            UpdateAccPassFlag("actPay1", intDefYear, intAcmNo, intAcpPayYear, intAcpPayNo, IIf(CBAccPassFlag.Checked, "1", "0"), strAcpPassDate, dblAcpPassMoney, intAcpPassBat, strAcpPassMemo, strLoginUserName, , CInt(Val(DDLAcpPayNo1.SelectedValue)), parCn, parSqlCm, parSqlTrans)

            UpdateMyFinalFlag(intDefYear, strAcmWordNum, IIf(CBAccPassFlag.Checked, "1", "0"), strAcpPassDate, vbNullString, "12", parSqlCm, parCn, parSqlTrans)

            AutoPassVisa(intDefYear, TBAcmWordNum.Text, TBAcmWordNum.ToolTip, intAcmNo1, intAcpPayNo, CInt(Val(DDLAcpPayNo1.SelectedValue)), strAcpPassDate, parSqlCm, parCn, parSqlTrans)
            ' Commits only a transaction this method opened itself.
            If blnSelfConn Then parSqlTrans.Commit()
        Catch ex As Exception
            If blnSelfConn Then
                parSqlTrans.Rollback()
                ToolsFun.WebMsgFun.Show(ex.Message)
            Else
                ' Rethrows so that a caller-supplied transaction can be rolled back by its owner.
                Throw ex
            End If
        Finally
            ' Caller-supplied objects are not disposed here.
            If blnSelfConn Then
                parSqlTrans.Dispose()
                parSqlCm.Dispose()
                parCn.Close()
                parCn.Dispose()
            End If
        End Try

    End Sub


    Protected Sub CBAcpUnitPassFlag_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBAcpUnitPassFlag.CheckedChanged
        If Me.ViewState("strWorkStatus") <> "add" AndAlso Me.ViewState("strWorkStatus") <> "edit" Then
            If CBAcpUnitPassFlag.Enabled AndAlso Request.Form(postEventSourceID) = CBAcpUnitPassFlag.UniqueID Then
                '單位主管放行資料同步至關鍵資料檔
                DepPassProcess()
                UpdateAcmReadyFlag()
            End If
        End If
    End Sub

    Private Sub DepPassProcess(Optional ByVal parSqlCm As SqlClient.SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
        ' Opens a new connection and transaction on every call, and commits or rolls back before
        ' returning.
        Dim SqlCn As SqlConnection = MsDbFun.NewConn()
        SqlCn.Open()
        Dim SqlCm As SqlClient.SqlCommand = SqlCn.CreateCommand()
        SqlCm.CommandType = CommandType.Text
        Dim SqlTran As SqlClient.SqlTransaction = SqlCn.BeginTransaction()
        SqlCm.Connection = SqlCn
        SqlCm.Transaction = SqlTran
        Dim intAcpPayNo, intAcpPayYear, intAcmNo As Integer
        Try
            Dim intAcmNo1 As Integer
            Dim strAcpUnitPassMemo As String = ""
            Dim LBCtrl As Label
            LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcpPayNo")
            If Not LBCtrl Is Nothing Then
                ' These implicit conversions throw on non-numeric label text, which rolls the
                ' transaction back.
                intAcpPayNo = LBCtrl.Text
                intAcpPayYear = LBCtrl.ToolTip
            End If

            LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmNo1")
            If Not LBCtrl Is Nothing Then
                intAcmNo1 = LBCtrl.Text
            End If

            LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
            If Not LBCtrl Is Nothing Then
                intAcmNo = LBCtrl.ToolTip
            End If


            Dim strAcpUnitPassDate As String = ""
            If CBAcpUnitPassFlag.Checked Then
                ' The date starts as "", so a checked box always records today's date and an
                ' unchecked one records "".
                If strAcpUnitPassDate = "" Then
                    strAcpUnitPassDate = Date.Today.Date
                End If
            Else
                strAcpUnitPassDate = ""
            End If

            ' The pay-number key comes from DDLAcpPayNo1, as in AccPassProcess, and the memo is
            ' always "".
            UpdateAcpUnitPassFlag("actPay1", intDefYear, intAcmNo, IIf(CBAcpUnitPassFlag.Checked, "1", "0"), strAcpUnitPassDate, strLoginUserName, -1, -1, -1, intAcpPayYear, intAcpPayNo, CInt(Val(DDLAcpPayNo1.SelectedValue)), strAcpUnitPassMemo, SqlCn, SqlCm, SqlTran)

            SqlTran.Commit()

        Catch ex As Exception
            ToolsFun.WebMsgFun.Show(ex.Message)
            SqlTran.Rollback()

        Finally
            SqlCm.Dispose()
            ' Runs whether the update committed or rolled back.
            MsDbFun.CloseConn(SqlCn)

        End Try


    End Sub

End Class
