Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ToolsFun
Imports DB.BasicData.DAT
Imports DB.OffSet.DAT

Partial Public Class FrmOffSetV1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads, lists, edits and deletes the offset entries (actPay1) of the payment selected in
    ''' DataGrid1. Load reads the login and mode from the session and the query string, fills the
    ''' filter lists and binds the grid. PreRender then picks the row to show and hands its keys to
    ''' the panels. UpdateEditData and UpdateDeleteData each run their statements inside one
    ''' transaction, then call UpdateAcmReadyFlag to recompute the parent payment's flag on a
    ''' separate connection. Every statement filters with PayKeyWhere, whose parameters GetKeyParams
    ''' reads from the grid's selected row, so the selection must still point at the right payment
    ''' when saving.
    ''' </summary>
    Private Const PayKeyWhere As String = " acmYear=@acmYear And acmNo=@acmNo And acpPayYear=@acpPayYear And acpPayNo=@acpPayNo"

    Private Sub FrmOffSetV1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing session value becomes "", and Val("") gives 0, so the year is then 0.
        intDefYear = Val(Session("Default_Year") & "")
        strLoginUserNo = Session("LoginUserNo") & ""
        strLoginUserName = Session("LoginUserName") & ""
        strLoginDepNo = Session("LoginDepNo") & ""
        strLoginDepName = Session("LoginDepName") & ""
        strDefTeamNo = Session("LoginTeamNo") & ""
        strDefTeamName = Session("LoginTeamName") & ""
        strDefUserLevel = Session("LoginUserLevel") & ""

        ' The mode comes from the query string only on the first request and is kept in the hidden
        ' field TBModFlag, so later postbacks keep it.
        If Not IsPostBack Then TBModFlag.Value = Request.QueryString("ModFlag") & ""
        strModFlag = TBModFlag.Value
        ' Mode "2" clears both show flags, while "3" and "5" clear only strShowFlag. Any other
        ' mode leaves both as they were.
        Select Case strModFlag
            Case "2" '會計:審核勾選與審核日期
                strShowFlag = ""
                strShowByPassFlag = ""
            Case "3", "5" '秘書、單位主管:審核勾選
                strShowFlag = ""
        End Select

        If Not IsPostBack Then
            WebDDListFun.SetItems(DDLSortDep, BasicDataDT.GetDepDT(Nothing, Nothing, Nothing, Nothing, 0, True, Nothing, Nothing), "全部單位", Nothing, False, True)
            ' The value "0" means the whole year, and 1 to 12 mean "up to that month".
            DDLSortMonth.Items.Add(New ListItem("全年", "0"))
            For i As Integer = 1 To 12
                DDLSortMonth.Items.Add(New ListItem("至" & i & "月", i))
            Next
            DDLSortPassFlag.Items.Add(New ListItem("有未審核", "0"))
            DDLSortPassFlag.Items.Add(New ListItem("有已審核", "1"))
            DDLSortPassFlag.Items.Add(New ListItem("尚無沖銷", "2"))
            DDLSortPassFlag.Items.Add(New ListItem("全部", "9"))
            ' The last item, "9", is selected by default.
            DDLSortPassFlag.SelectedIndex = DDLSortPassFlag.Items.Count - 1
            BindGrid1Data()
            BtnSaveStatus()
        End If
    End Sub

    Private Sub DDLSort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLSortDep.SelectedIndexChanged, DDLSortMonth.SelectedIndexChanged, DDLSortPassFlag.SelectedIndexChanged
        ' The grid selection is cleared before rebinding so that it does not point at a row of the
        ' old, differently filtered list.
        ClearGrid1Index()
        BindGrid1Data()
    End Sub

    ''' <summary>
    ''' After the events: binds the list when an event asked for it (BindFlag), shows the
    ''' just-added entry or the selected row, hands the keys to the panels (their own PreRender
    ''' runs after this one) and sets the buttons. In add and edit the input stays as it is.
    ''' </summary>
    Private Sub FrmOffSetV1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' This is read before the "search" status is cleared below, so it reflects the state the
        ' events left.
        Dim bolEditing As Boolean = ViewState("strWorkStatus") = "add" OrElse ViewState("strWorkStatus") = "edit"
        If BindFlag Then
            DataGrid1.DataBind()
            If ViewState("strWorkStatus") = "search" Then ViewState("strWorkStatus") = "" '查詢結果可再點選、換頁
        End If
        CheckGrid1IndexValide()
        ' With no rows, the detail area is cleared and nothing is selected to show.
        If DataGrid1.Items.Count = 0 Then ClearMasterData()

        If Not bolEditing Then
            '審核勾選後仍顯示原選的沖銷次數
            If Request.Form(postEventSourceID) = CBAccPassFlag.UniqueID OrElse Request.Form(postEventSourceID) = CBAcpUnitPassFlag.UniqueID Then bolDDLPayNoFlag = True
            ' A just-added entry takes precedence over the grid's selected row.
            If intAddAcmNo > 0 Then
                MoveToCurrentData(intAddAcmNo, intAddAcmNo1, intAddAcpPayYear, intAddAcpPayNo)
                ' If the new entry's number is not in the list, the list and the details stay as
                ' MoveToCurrentData left them.
                Dim objItem As ListItem = DDLAcpPayNo1.Items.FindByValue(intAddAcpPayNo1) '顯示剛新增的沖銷次數
                If Not objItem Is Nothing Then
                    DDLAcpPayNo1.SelectedIndex = DDLAcpPayNo1.Items.IndexOf(objItem)
                    ShowActPay1Data(intDefYear, intAddAcmNo, intAddAcpPayYear, intAddAcpPayNo, intAddAcpPayNo1)
                End If
            ElseIf DataGrid1.Items.Count > 0 Then
                Dim intKeys As Integer() = GetSelKeys()
                GetCurrentData(intDefYear, intKeys(0), intKeys(1), intKeys(2), intKeys(3))
            End If
        End If
        ' This runs in every state. A Nothing status becomes "", which leaves the panels' own
        ' status unchanged.
        SetAllCtrlVariable(ViewState("strWorkStatus") & "", 1)
        If Not bolEditing Then CheckBtnFun()
    End Sub

    ''' <summary>The selected row's acmNo, acmNo1, acpPayYear and acpPayNo; all 0 with no row selected.</summary>
    Private Function GetSelKeys() As Integer()
        ' Four elements, all 0 until a valid row is read.
        Dim intKeys(3) As Integer
        ' SelectedIndex can be beyond Items after a rebind with fewer rows, so it is
        ' bounds-checked.
        If DataGrid1.SelectedIndex > -1 AndAlso DataGrid1.SelectedIndex < DataGrid1.Items.Count Then
            With DataGrid1.Items(DataGrid1.SelectedIndex)
                ' acmNo and acpPayYear come from the labels' ToolTips, and acmNo1 and acpPayNo
                ' from their Text. Val turns non-numeric text into 0.
                intKeys(0) = Val(CType(.FindControl("LBdgAcmWordNum"), Label).ToolTip)
                intKeys(1) = Val(CType(.FindControl("LBdgAcmNo1"), Label).Text)
                intKeys(2) = Val(CType(.FindControl("LBdgAcpPayNo"), Label).ToolTip)
                intKeys(3) = Val(CType(.FindControl("LBdgAcpPayNo"), Label).Text)
            End With
        End If
        Return intKeys
    End Function

    ''' <summary>The selected payment's keys as parameters and, with parEntryFlag, the entry chosen in DDLAcpPayNo1 (@acpPayNo1).</summary>
    Private Function GetKeyParams(ByVal parEntryFlag As Boolean) As SqlParameter()
        Dim intKeys As Integer() = GetSelKeys()
        ' acmYear always comes from intDefYear, not from the grid, and acmNo1 is not part of
        ' PayKeyWhere.
        Dim objParams As New List(Of SqlParameter) From {New SqlParameter("@acmYear", intDefYear), New SqlParameter("@acmNo", intKeys(0)),
            New SqlParameter("@acpPayYear", intKeys(2)), New SqlParameter("@acpPayNo", intKeys(3))}
        ' With no entry chosen, Val("") makes @acpPayNo1 equal to 0.
        If parEntryFlag Then objParams.Add(New SqlParameter("@acpPayNo1", CInt(Val(DDLAcpPayNo1.SelectedValue))))
        Return objParams.ToArray()
    End Function

    ''' <summary>
    ''' Hands the panels the selected row's keys and the entry chosen in DDLAcpPayNo1, and the
    ''' work status ("add"/"edit": editable) when one is given.
    ''' </summary>
    Private Sub SetAllCtrlVariable(ByVal parWorkStatus As String, ByVal parKind As Integer)
        Dim intKeys As Integer() = GetSelKeys()
        For Each objCtrl As AppCtrlOffSet.UCActPayBase In New AppCtrlOffSet.UCActPayBase() {objCtrl1, objCtrl2, objCtrl4}
            If objCtrl Is Nothing Then Continue For
            objCtrl.intAcmYear = intDefYear
            objCtrl.intAcmNo = intKeys(0)
            objCtrl.intAcmNo1 = intKeys(1)
            objCtrl.intAcpPayYear = intKeys(2)
            objCtrl.intAcpPayNo = intKeys(3)
            ' Every panel gets the same entry, the one chosen in DDLAcpPayNo1.
            objCtrl.intAcpPayNo1 = CInt(Val(DDLAcpPayNo1.SelectedValue))
            If parWorkStatus <> "" Then objCtrl.strWorkStatus = parWorkStatus
        Next
    End Sub

    Private Function CheckAllInputData() As String
        ' Thousands separators are stripped first, so "1,234.5" passes as "1234.5".
        If Not IsNumeric(Replace(TBAcpMoney.Text, ",", "")) Then Return "請輸入沖銷金額(數字)。"
        Dim strWords As String() = Trim(TBAcpMarkDate.Text).Split("/"c)
        ' The Taiwan year is shifted by 1911 before the check. For example, "115/01/05" is tested
        ' as "2026/01/05", and "115/02/30" fails. Exactly three parts are required.
        If strWords.Length <> 3 OrElse Not IsNumeric(strWords(0)) OrElse Not IsDate(Val(strWords(0)) + 1911 & "/" & strWords(1) & "/" & strWords(2)) Then
            Return "登帳日期請輸入民國日期,例如 115/01/05。"
        End If
        Return "OK"
    End Function

    ''' <summary>
    ''' Saves the entry chosen in DDLAcpPayNo1 and the panels' data in one transaction, then syncs
    ''' the approval like UpdateAddData. Returns "Y", or "N" after showing the error.
    ''' </summary>
    Private Function UpdateEditData() As String
        ' The connection is opened and the transaction begun before the Try, so a failure to
        ' connect is not caught here and reaches the caller.
        Dim SqlCn As SqlConnection = MsDbFun.NewConn()
        SqlCn.Open()
        Dim SqlTran As SqlTransaction = SqlCn.BeginTransaction()
        Dim SqlCm As SqlCommand = SqlCn.CreateCommand()
        SqlCm.Transaction = SqlTran
        Try
            SqlCm.CommandText = "Update actPay1 Set acpMarkDate=@acpMarkDate, acpMoney=@acpMoney, acpMemo=@acpMemo, acpSubMemo=@acpSubMemo, acpGroupNo=@acpGroupNo," &
                " acpPassFlag=@acpPassFlag, acpModifyUser=@acpModifyUser, acpModifyDate=@acpModifyDate Where" & PayKeyWhere & " And acpPayNo1=@acpPayNo1"
            SqlCm.Parameters.AddRange(GetKeyParams(True))
            ' StrToDate gives Gregorian text that CDate parses. A malformed date throws here and
            ' is rolled back in the Catch.
            SqlCm.Parameters.AddWithValue("@acpMarkDate", CDate(StrToDate(TBAcpMarkDate.Text)))
            SqlCm.Parameters.AddWithValue("@acpMoney", CDbl(Replace(TBAcpMoney.Text, ",", "")))
            SqlCm.Parameters.AddWithValue("@acpMemo", TBAcpMemo.Text)
            SqlCm.Parameters.AddWithValue("@acpSubMemo", TBAcpSubMemo.Text)
            SqlCm.Parameters.AddWithValue("@acpGroupNo", TBAcpGroupNo.Text)
            SqlCm.Parameters.AddWithValue("@acpPassFlag", IIf(CBAccPassFlag.Checked, "1", "0"))
            SqlCm.Parameters.AddWithValue("@acpModifyUser", strLoginUserName)
            SqlCm.Parameters.AddWithValue("@acpModifyDate", Now())
            SqlCm.ExecuteNonQuery()
            ' The parameters are cleared so the command object holds no stale values once the
            ' panels take over the transaction.
            SqlCm.Parameters.Clear()

            ' The panels write through the same transaction, so their data and the entry commit or
            ' roll back together.
            If Not objCtrl2 Is Nothing Then objCtrl2.SaveData(, SqlTran)
            If Not objCtrl4 Is Nothing Then objCtrl4.SaveData(, SqlTran)
            Dim intKeys As Integer() = GetSelKeys()
            UpdateAcvBgtKindSetByActPayVisa1(intDefYear, intKeys(0), intKeys(2), intKeys(3), CInt(Val(DDLAcpPayNo1.SelectedValue)), SqlCn, SqlTran)
            SqlTran.Commit()

            ' The approval steps run after Commit, outside the transaction, so their changes are
            ' not undone if a later step fails.
            If strModFlag = "2" Then
                AccPassProcess()
            ElseIf strModFlag = "5" Then
                DepPassProcess()
            End If
            ' This runs after Commit on its own connection, so it sees the saved flag.
            UpdateAcmReadyFlag()
            bolDDLPayNoFlag = True '存檔後仍顯示所修改的沖銷次數
            Return "Y"
        Catch ex As Exception
            ToolsFun.WebMsgFun.Show(ex.Message)
            ' After Commit the transaction's Connection is Nothing, so the Rollback is skipped for
            ' failures that happen after the commit.
            If Not SqlTran.Connection Is Nothing Then SqlTran.Rollback()
            Return "N"
        Finally
            SqlCm.Dispose()
            MsDbFun.CloseConn(SqlCn)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the entry chosen in DDLAcpPayNo1 with its vouchers and payee in one transaction.
    ''' Returns "Y", or "N" after showing the error.
    ''' </summary>
    Private Function UpdateDeleteData() As String
        Dim SqlCn As SqlConnection = MsDbFun.NewConn()
        SqlCn.Open()
        Dim SqlTran As SqlTransaction = SqlCn.BeginTransaction()
        Dim SqlCm As SqlCommand = SqlCn.CreateCommand()
        SqlCm.Transaction = SqlTran
        Try
            ' The parameters are added once and reused by all three deletes.
            SqlCm.Parameters.AddRange(GetKeyParams(True))
            ' The same entry key removes rows from the three tables in the order listed, within
            ' one transaction.
            For Each strTable As String In New String() {"actPayVisa1", "actPayName", "actPay1"}
                SqlCm.CommandText = "Delete From " & strTable & " Where" & PayKeyWhere & " And acpPayNo1=@acpPayNo1"
                SqlCm.ExecuteNonQuery()
            Next
            SqlTran.Commit()
            UpdateAcmReadyFlag()
            Return "Y"
        Catch ex As Exception
            ToolsFun.WebMsgFun.Show(ex.Message)
            If Not SqlTran.Connection Is Nothing Then SqlTran.Rollback()
            Return "N"
        Finally
            SqlCm.Dispose()
            MsDbFun.CloseConn(SqlCn)
        End Try
    End Function

    ''' <summary>
    ''' Min over the '0'/'1' strings gives '1' only when every entry is approved. For example, flags
    ''' 1, 1, 0 give '0'. A NULL flag counts as '0', and with no entries the subquery is NULL, so
    ''' IsNull makes the flag '0'.
    ''' </summary>
    Private Sub UpdateAcmReadyFlag()
        '付款(actPay)的沖銷全部經會計審核時 acpPassFlag 為 "1",否則(含尚無沖銷)為 "0"
        Using SqlCn As SqlConnection = MsDbFun.NewConn(), SqlCm As New SqlCommand("Update actPay Set acpPassFlag=IsNull((Select Min(IsNull(PD.acpPassFlag,'0')) From actPay1 PD" &
                " Where PD.acmYear=actPay.acmYear And PD.acmNo=actPay.acmNo And PD.acpPayYear=actPay.acpPayYear And PD.acpPayNo=actPay.acpPayNo),'0') Where" & PayKeyWhere, SqlCn)
            SqlCn.Open()
            ' False leaves out @acpPayNo1 because the update covers the whole payment, not one
            ' entry.
            SqlCm.Parameters.AddRange(GetKeyParams(False))
            SqlCm.ExecuteNonQuery()
        End Using
    End Sub

    Private Function GetCtrlVal(ByVal parID As String) As String
        ' An ID that is missing, or whose control has no Text, gives "".
        Dim objCtrl As ITextControl = TryCast(FindControl(parID), ITextControl)
        If objCtrl Is Nothing Then Return ""
        Return objCtrl.Text
    End Function

End Class
