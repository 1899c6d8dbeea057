Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports ComponentArt.Web.UI
Imports DB.Base.BIZ
Imports ToolsFun
Imports System.DateTime
Partial Public Class FrmOffSetV1
    Inherits System.Web.UI.Page



    '---清空所有輸入資料----------------------------------
    Private Sub TxtClear(Optional ByVal parReSetFlag As Boolean = False)
        ' Resets the payment-detail inputs. With parReSetFlag True it also sets defaults for a new
        ' entry: today's date, the last item of the pay-number dropdown, and the pass checkboxes
        ' preset from the auto-pass settings. Controls reached through FindControl are skipped
        ' when absent.
        TBAcpMoney.Text = 0
        TBAcpMemo.Text = ""
        TBAcpMarkDate.Text = ""
        CBAccPassFlag.ToolTip = ""
        CBAccPassFlag.Checked = False
        If parReSetFlag Then
            TBAcpMarkDate.Text = WDateToCDate(DateTime.Today.Date)
            DDLAcpPayNo1.SelectedIndex = DDLAcpPayNo1.Items.Count - 1
            ' The FindControl block below runs afterwards. Whenever it finds CBAccPassFlag, it
            ' sets the final state from parReSetFlag and strAutoAccPass alone, replacing the value
            ' chosen here.
            If strModFlag = "2" OrElse strAutoAccPass = "1" Then
                CBAccPassFlag.Checked = True  '帳務單審核
            End If
        End If

        Dim objCtrl As CheckBox = FindControl("CBEPayment")
        If Not objCtrl Is Nothing Then
            objCtrl.Checked = False
        End If

        objCtrl = FindControl("CBAccPassFlag")
        If Not objCtrl Is Nothing Then
            If parReSetFlag AndAlso strAutoAccPass = "1" Then
                objCtrl.Checked = True
            Else
                objCtrl.Checked = False
            End If
            objCtrl.ToolTip = ""
        End If
        ' The unit pass checkbox follows strAutoDepPass the same way: it is checked only on a
        ' reset with the setting "1".
        objCtrl = FindControl("CBAcpUnitPassFlag")
        If Not objCtrl Is Nothing Then
            If parReSetFlag AndAlso strAutoDepPass = "1" Then
                objCtrl.Checked = True
            Else
                objCtrl.Checked = False
            End If
            objCtrl.ToolTip = ""
        End If
        Dim TBCtrl As TextBox = FindControl("TBAcpMemo")
        If Not TBCtrl Is Nothing Then
            TBCtrl.Text = ""
        End If
        TBCtrl = FindControl("TBAcpSubMemo")
        If Not TBCtrl Is Nothing Then
            TBCtrl.Text = ""
        End If
        TBCtrl = FindControl("TBAcpGroupNo")
        If Not TBCtrl Is Nothing Then
            TBCtrl.Text = ""
        End If
        TBCtrl = FindControl("TBAcpPassDate")
        If Not TBCtrl Is Nothing Then
            TBCtrl.Text = ""
        End If
        TBCtrl = FindControl("TBAcpPassMemo")
        If Not TBCtrl Is Nothing Then
            TBCtrl.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Empties the master header fields and the pay-number dropdown, then clears the detail inputs
    ''' without applying new-entry defaults.
    ''' </summary>
    Private Sub ClearMasterData() '空白主檔資料
        TBAcmWordNum.Text = "" : TBAcmMarkDate.Text = "" : TBAcmMoney.Text = ""
        ' With no items, SelectedValue is empty. CheckBtnFun reads that as 0 and disables Edit,
        ' Delete and the pass checkboxes.
        DDLAcpPayNo1.Items.Clear()
        TxtClear(False)
    End Sub



    '****************************************************************************
    '查詢付款說明
    'ACP.acpPayMemo付款紀錄說明
    Private Function GetAcpMemo(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByVal parAcmNo1 As Integer = 0, Optional ByVal parSqlCn As SqlConnection = Nothing) As DataTable
        ' Returns acpMemo and acpSubMemo of one actPay record, keyed by year, master number, pay
        ' year and pay number, which are concatenated into the SQL text as integers. A parAcmNo1
        ' of 0 or less leaves acmNo1 out of the filter, and a null acmNo1 in the table compares as
        ' 0.
        Dim strSql As String = " Select  " & vbCrLf &
            "           acpMemo, acpSubMemo " & vbCrLf &
            "       From actPay " & vbCrLf &
            "       Where acmYear=" & parAcmYear & " And acmNo=" & parAcmNo &
            " And acpPayYear=" & parAcpPayYear & " And acpPayNo=" & parAcpPayNo
        If parAcmNo1 > 0 Then strSql += " And IsNull(acmNo1,0)=" & parAcmNo1
        GetAcpMemo = MsDbFun.GetDbTable(strSql, Nothing, parSqlCn, Nothing, -1)
    End Function

    '新增資料
    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        ' The status must be in ViewState before DisableGrid1LinkBtn and SetAllCtrlVariable run,
        ' since both depend on it; "add" disables the grid's select links.
        ViewState("strWorkStatus") = "add" 'add:新增狀態
        TxtClear(True)
        Dim objCtrl As Label
        Dim TBCtrl As TextBox
        Dim intAcmNo As Integer = 0
        Dim intAcmNo1 As Integer = 0
        Dim intAcpPayNo As Integer = 0
        Dim intAcpPayYear As Integer = 0
        Dim strAcmWordNum As String

        ' The new detail takes its keys from the selected grid row: acmNo from the word-number
        ' label's tooltip, acmNo1 from its label text, and pay number and pay year from the
        ' pay-number label's text and tooltip. With no valid selection all keys stay 0.
        If DataGrid1.SelectedIndex > -1 AndAlso DataGrid1.SelectedIndex < DataGrid1.Items.Count Then
            objCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
            If Not objCtrl Is Nothing Then
                intAcmNo = Val(objCtrl.ToolTip)
                strAcmWordNum = objCtrl.Text
            Else
                intAcmNo = 0
                strAcmWordNum = ""
            End If
            objCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmNo1")
            If Not objCtrl Is Nothing Then
                intAcmNo1 = Val(objCtrl.Text)
            Else
                intAcmNo1 = 0
            End If


            objCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcpPayNo")
            If Not objCtrl Is Nothing Then
                intAcpPayNo = Val(objCtrl.Text)
                intAcpPayYear = Val(objCtrl.ToolTip)
            Else
                intAcpPayNo = 0
                intAcpPayYear = intDefYear
            End If
        End If

        ' Prefills the memo fields from the existing payment record so a new detail starts with
        ' the same wording. With no matching row, the empty values set by TxtClear stay.
        Dim dtAcpMemo As DataTable = GetAcpMemo(intDefYear, intAcmNo, intAcpPayYear, intAcpPayNo, intAcmNo1, Nothing)
        If dtAcpMemo.Rows.Count > 0 Then
            TBCtrl = FindControl("TBAcpMemo")
            If Not TBCtrl Is Nothing Then
                TBCtrl.Text = dtAcpMemo.Rows(0)("acpMemo") & ""
            End If
            TBCtrl = FindControl("TBAcpSubMemo")
            If Not TBCtrl Is Nothing Then
                TBCtrl.Text = dtAcpMemo.Rows(0)("acpSubMemo") & ""
            End If
        End If

        ' GetCurrentIndex stores the page and row that DataGrid1_SelectedIndexChanged restores
        ' while adding; BtnAddStatus then switches buttons and inputs to the editing layout.
        Me.GetCurrentIndex()
        Me.DisableGrid1LinkBtn()
        Me.BtnAddStatus()
        LoadDDLData()
        SetAllCtrlVariable(ViewState("strWorkStatus"), 1)
    End Sub

    '編輯
    Private Sub BtnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEdit.Click
        ' Runs while strWorkStatus still holds the previous state, so the select links keep the
        ' state they had before editing starts.
        Me.DisableGrid1LinkBtn()

        If DataGrid1.Items.Count > 0 Then
            ' The out-of-range test covers -1 (nothing chosen) and an index left over from a page
            ' that had more rows.
            If DataGrid1.SelectedIndex < 0 Or DataGrid1.SelectedIndex > DataGrid1.Items.Count - 1 Then
                WebMsgFun.Show("請點選一筆資料。")
            Else
                ' ChkAccStatus returns "OK" when the record may be changed. Any other text is
                ' shown to the user and editing does not start.
                Dim strPassFlag As String = ChkAccStatus()
                If strPassFlag <> "OK" Then
                    WebMsgFun.Show(strPassFlag)
                Else
                    ViewState("strWorkStatus") = "edit" 'edit:編輯狀態
                    Me.BtnAddStatus()
                    LoadDDLData()
                    SetAllCtrlVariable(ViewState("strWorkStatus"), 1)
                End If
            End If
        Else
            WebMsgFun.Show("請點選一筆資料。")
        End If
    End Sub
    '離開
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles BtnCancel.Click
        ' "cancel" is outside add, edit and search, so the following DisableGrid1LinkBtn
        ' re-enables the grid's select links.
        ViewState("strWorkStatus") = "cancel" 'cancel:取消狀態
        Me.DisableGrid1LinkBtn()

        ' Rebuilds the grid source from the current filters and sort. Browse layout is restored
        ' before the child controls discard their pending changes.
        BindGrid1Data(0, 0, 0, 0, Nothing, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.BtnSaveStatus()

        If Not objCtrl2 Is Nothing Then '付款憑證
            objCtrl2.CancelData()
        End If
        If Not objCtrl3 Is Nothing Then '部門別分攤
            objCtrl3.CancelData()
        End If
        If Not objCtrl4 Is Nothing Then '應付帳款對象/支領人
            objCtrl4.CancelData()
        End If
        If Not objCtrl5 Is Nothing Then '付款科目
            objCtrl5.CancelData()
        End If
    End Sub

    '存檔
    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Me.DisableGrid1LinkBtn()

        ' CheckAllInputData returns "OK" or a message to show; nothing is written unless it is
        ' "OK".
        Dim myErrMsg As String = CheckAllInputData()
        If myErrMsg = "OK" Then
            If ViewState("strWorkStatus") = "edit" Then
                ' A result of "N" ends the handler before strWorkStatus changes, so the page stays
                ' in edit mode with the user's input intact.
                If UpdateEditData() = "N" Then Exit Sub
                If DataGrid1.SelectedIndex > -1 AndAlso DataGrid1.SelectedIndex < DataGrid1.Items.Count Then
                    Dim objCtrl As Label = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
                    If Not objCtrl Is Nothing Then
                        ' strLoadAddMe makes LoadGrid1Data add an Or condition on this word
                        ' number, so the saved record can be listed even when the current filters
                        ' would leave it out.
                        strLoadAddMe = objCtrl.Text
                    End If
                End If
            ElseIf ViewState("strWorkStatus") = "add" Then
                ' As with edit, "N" stops here and keeps the page in add mode.
                If UpdateAddData() = "N" Then Exit Sub
                If DataGrid1.SelectedIndex > -1 AndAlso DataGrid1.SelectedIndex < DataGrid1.Items.Count Then
                    Dim LBCtrl As Label = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
                    If Not LBCtrl Is Nothing Then
                        strLoadAddMe = LBCtrl.Text
                        ' These intAdd* fields keep the keys of the row the new detail was added
                        ' under. Together with the default year and the pay number chosen in
                        ' DDLAcpPayNo1, they identify the new record.
                        intAddAcmNo = CInt(LBCtrl.ToolTip)
                    End If
                    LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmNo1")
                    If Not LBCtrl Is Nothing Then
                        intAddAcmNo1 = Val(LBCtrl.Text)
                    End If
                    LBCtrl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcpPayNo")
                    If Not LBCtrl Is Nothing Then
                        intAddAcpPayNo = Val(LBCtrl.Text)
                        intAddAcpPayYear = Val(LBCtrl.ToolTip)
                    End If
                End If
                intAddAcmYear = intDefYear
                intAddAcpPayNo1 = Val(DDLAcpPayNo1.SelectedValue)
                ' Resets to the first page with no selection before the rebind below.
                ClearGrid1Index()
            End If
            ' Leaving the "save" status re-enables the select links, paging and row selection.
            ViewState("strWorkStatus") = "save" 'save:存檔狀態
            BindGrid1Data(0, 0, 0, 0, Nothing, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.BtnSaveStatus()
        Else
            WebMsgFun.Show(myErrMsg)
        End If
    End Sub

    '刪除
    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        If DataGrid1.Items.Count > 0 Then
            Dim strPassFlag As String = ChkAccStatus()
            If strPassFlag <> "OK" Then
                WebMsgFun.Show(strPassFlag)
            Else
                ViewState("strWorkStatus") = "Delete" 'Delete:刪除狀態
                UpdateDeleteData()
                ' Deleting the only row shown on a later page would leave that page empty, so the
                ' grid steps back one page first. For example, on page 3 with one row, the rebind
                ' shows page 2.
                If DataGrid1.CurrentPageIndex <> 0 And DataGrid1.Items.Count = 1 Then DataGrid1.CurrentPageIndex -= 1
                BindGrid1Data(0, 0, 0, 0, Nothing, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Clearing the status after the rebind returns the page to browse mode.
                ViewState("strWorkStatus") = ""
            End If
        Else
            WebMsgFun.Show("無資料可刪除")
        End If
    End Sub
    '查詢
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click

        ' A custom filter from the search dialog takes priority. Department and month go to their
        ' first item, and the pass-state filter goes to its last item.
        If TBFindSql.Value <> "" Then '有自訂篩選資料則不考慮內定篩選資料
            DDLSortDep.SelectedIndex = 0
            DDLSortMonth.SelectedIndex = 0
            DDLSortPassFlag.SelectedIndex = DDLSortPassFlag.Items.Count - 1
        End If
        ViewState("strWorkStatus") = "search"
        ' Starts at the first page with no selection, since the result set may differ.
        ClearGrid1Index()
        BindGrid1Data(0, 0, 0, 0, Nothing, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Decides which of Add, Edit and Delete are enabled. In mode 2 with user level 2 or lower, all
    ''' three are on. Otherwise an accounting-passed record blocks Edit and Delete, and Delete is
    ''' also off when the voucher control reports bolExchNoFlag. Add needs a selected row whose
    ''' eleventh cell is 0 or empty, and a strVisaMoneyLeftFlag other than "0".
    ''' </summary>
    Private Sub CheckBtnFun() '檢查主檔btn

        If If(strModFlag, "") = "2" AndAlso strDefUserLevel <= 2 Then
            '會計或總務完全權限
            BtnAdd.Enabled = True
            BtnEdit.Enabled = True
            BtnDelete.Enabled = True
        Else


            If CBAccPassFlag.Checked AndAlso If(strModFlag, "") <> "2" Then
                BtnEdit.Enabled = False
                BtnDelete.Enabled = False
            Else
                BtnEdit.Enabled = True
                If objCtrl2.bolExchNoFlag Then
                    BtnDelete.Enabled = False
                Else
                    BtnDelete.Enabled = True
                End If
            End If

            If DataGrid1.SelectedIndex >= 0 And DataGrid1.SelectedIndex < DataGrid1.Items.Count Then
                BtnAdd.Enabled = True
                If Val(DataGrid1.Items(DataGrid1.SelectedIndex).Cells(10).Text) > 0 Then
                    BtnAdd.Enabled = False
                End If
            Else
                BtnAdd.Enabled = False
                BtnEdit.Enabled = False
                BtnDelete.Enabled = False
            End If

            If objCtrl2.strVisaMoneyLeftFlag = "0" Then
                BtnAdd.Enabled = False
            End If
        End If

        ' This check comes last and overrides the settings above. With no pay detail chosen (value
        ' 0 or empty), Edit, Delete and both pass checkboxes are off. Otherwise mode 2 enables the
        ' accounting pass, mode 5 only the unit pass, and other modes neither.
        If Val(DDLAcpPayNo1.SelectedValue) = 0 Then
            CBAccPassFlag.Enabled = False
            CBAcpUnitPassFlag.Enabled = False
            BtnEdit.Enabled = False
            BtnDelete.Enabled = False
        Else
            If If(strModFlag, "") = "2" Then 'ACC執行status
                CBAccPassFlag.Enabled = True
            ElseIf If(strModFlag, "") = "5" Then  'ACC執行status DEP審核
                CBAccPassFlag.Enabled = False
                CBAcpUnitPassFlag.Enabled = True
            Else
                CBAccPassFlag.Enabled = False
                CBAcpUnitPassFlag.Enabled = False
            End If
        End If
    End Sub

    Private Sub LoadDDLData() '下拉選單資料內容
        If strModFlag = "2" Then
        Else
        End If

    End Sub

    Private Sub GetCurrentData(ByVal parAcmYear As Integer, Optional ByVal parAcmNoPrv As Integer = 0, Optional ByVal parAcmNo1 As Integer = -1, Optional ByVal parAcpPayYear As Integer = 0, Optional ByVal parAcpPayNo As Integer = 0, Optional ByVal parAcpPayNo1 As Integer = 0, Optional ByVal parAcpPayMonth As Integer = 0, Optional ByVal parWorkDepCode As String = Nothing, Optional ByVal parBgtDepCode As String = Nothing, Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parAcmKidNum As String = Nothing, Optional ByVal parSMonth As Integer = 0, Optional ByVal parEMonth As Integer = 0, Optional ByVal parAcvPrePayFlag As String = "1", Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)
        Dim dt As DataTable
        dt = DB.OffSet.DAT.DQL.GetActPayDT2(intDefYear, parAcmNoPrv, parAcmNo1, parAcpPayYear, parAcpPayNo, parAcpPayNo1, parAcpPayMonth, parWorkDepCode, parBgtDepCode, parAcmWordNum, strDefKidNum, strDefKidNumNot, parSMonth, parEMonth, "1", parWhereTxt, parOrderTxt, Nothing, Nothing, Nothing)
        With dt
            If .Rows.Count > 0 Then
                '有資料
                ShowGridSelectData(.Rows(0))
            Else
                DDLAcpPayNo1.Items.Clear()
            End If
            ' The table is disposed after ShowGridSelectData has copied what it needs into the
            ' controls.
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Reloads the grid rows with the sort-panel filters and search text, then looks for one
    ''' record. It matches by full key when parAcmNo &gt; 0, otherwise by word-number text, and
    ''' binds the grid on the page that holds the match.
    ''' </summary>
    Private Sub MoveToCurrentData(Optional ByVal parAcmNo As Integer = 0, Optional ByVal parAcmNo1 As Integer = 0, Optional ByVal parAcpPayYear As Integer = 0, Optional ByVal parAcpPayNo As Integer = 0, Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)
        '----------------------------------------------------------------
        Dim dt As DataTable
        ' A strLoadSortDepFlag of 0 sends the department dropdown as the work unit; any other
        ' value sends it as the budget unit. The month dropdown becomes the end month.
        If strLoadSortDepFlag = 0 Then
            dt = Me.LoadGrid1Data(0, 0, 0, 0, Nothing, 0, Server.HtmlEncode(DDLSortMonth.SelectedValue), Server.HtmlEncode(DDLSortDep.SelectedValue), Nothing, Nothing, TBFindSql.Value, Nothing)
        Else
            dt = Me.LoadGrid1Data(0, 0, 0, 0, Nothing, 0, Server.HtmlEncode(DDLSortMonth.SelectedValue), Nothing, Server.HtmlEncode(DDLSortDep.SelectedValue), Nothing, TBFindSql.Value, Nothing)
        End If
        Dim myArr() As String
        ' The split pieces drive the extra checks below. For example, "A12-3" gives two pieces, so
        ' UBound(myArr) is 1.
        If parAcmWordNum <> Nothing Then myArr = parAcmWordNum.Split("-"c)
        Dim intI As Integer
        With dt
            If .Rows.Count > 0 Then
                '有資料
                For intI = 0 To .Rows.Count - 1
                    If parAcmNo > 0 Then
                        If .Rows(intI)("acmYear") = intDefYear AndAlso _
                                .Rows(intI)("acmNo") = parAcmNo AndAlso .Rows(intI)("acmNo1") = parAcmNo1 AndAlso _
                                .Rows(intI)("acpPayYear") = parAcpPayYear AndAlso .Rows(intI)("acpPayNo") = parAcpPayNo Then
                            DataGrid1.DataSource = dt
                            ' The row position becomes a page and an in-page index. For example,
                            ' with PageSize 10, row 23 is page 2, selected index 3.
                            DataGrid1.SelectedIndex = intI Mod DataGrid1.PageSize
                            DataGrid1.CurrentPageIndex = intI \ DataGrid1.PageSize
                            DataGrid1.DataBind()
                            Me.ShowGridSelectData(.Rows(intI))
                            Exit For
                        End If
                    ElseIf parAcmWordNum <> Nothing Then
                        Dim strNewAcmWordNum As String
                        ' With strM1StageFlag "1", each row is compared as word
                        ' number-acmNo1-acpPayNo; otherwise as word number-acpPayNo. The match is
                        ' on a prefix, so further pieces are checked as numbers. For example,
                        ' "A12-3" is a prefix of both "A12-3-5" and "A12-35-1", and only the row
                        ' whose acmNo1 equals 3 passes.
                        If strM1StageFlag = "1" Then
                            strNewAcmWordNum = .Rows(intI)("acmWordNum") & "-" & Val(.Rows(intI)("acmNo1") & "") & "-" & Val(.Rows(intI)("acpPayNo") & "")
                            If Left(strNewAcmWordNum, Len(parAcmWordNum)) = parAcmWordNum Then
                                ' With a single piece, the first row whose composite text starts
                                ' with it is taken.
                                If UBound(myArr) = 0 Then
                                Else
                                    If UBound(myArr) = 2 AndAlso Val(.Rows(intI)("acpPayNo") & "") = myArr(2) Then
                                    ElseIf UBound(myArr) = 1 AndAlso Val(.Rows(intI)("acmNo1") & "") = myArr(1) Then
                                    Else
                                        GoTo nextStep
                                    End If
                                End If
                                DataGrid1.DataSource = dt
                                DataGrid1.SelectedIndex = intI Mod DataGrid1.PageSize
                                DataGrid1.CurrentPageIndex = intI \ DataGrid1.PageSize
                                DataGrid1.DataBind()
                                Me.ShowGridSelectData(.Rows(intI))
                                Exit For
                            End If
                        Else
                            strNewAcmWordNum = .Rows(intI)("acmWordNum") & "-" & Val(.Rows(intI)("acpPayNo") & "")
                            If Left(strNewAcmWordNum, Len(parAcmWordNum)) = parAcmWordNum Then
                                If UBound(myArr) = 0 Then
                                Else
                                    If UBound(myArr) = 1 AndAlso Val(.Rows(intI)("acpPayNo") & "") = myArr(1) Then
                                    Else
                                        GoTo nextStep
                                    End If
                                End If
                                DataGrid1.DataSource = dt
                                DataGrid1.SelectedIndex = intI Mod DataGrid1.PageSize
                                DataGrid1.CurrentPageIndex = intI \ DataGrid1.PageSize
                                DataGrid1.DataBind()
                                Me.ShowGridSelectData(.Rows(intI))
                                Exit For
                            End If
                        End If
                    End If
' Reached only when the row did not match. On the last row it tells the user that the filters hide
' the requested record.
nextStep:
                    If intI = .Rows.Count - 1 Then
                        WebMsgFun.Show("資料被過濾掉，無法移動到該筆資料。")
                    End If
                Next
            End If
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Copies a grid row into the header fields, then refreshes the pay-number dropdown and the
    ''' detail inputs. The keys for the detail lookup come from the labels of the grid's selected
    ''' item, not from parRow, so DataGrid1.SelectedIndex must already point at the row being shown.
    ''' </summary>
    Private Sub ShowGridSelectData(ByVal parRow As DataRow)
        Dim objCtrl As CheckBox
        objCtrl = FindControl("CBDocFlag")
        If Not objCtrl Is Nothing Then
            objCtrl.Checked = IIf(parRow("acmProdLevelKind") & "" = "1", True, False)
        End If
        CBSeparateFlag.Checked = IIf(parRow("acmProdKind") & "" = "1", True, False)
        TBAcmWordNum.Text = parRow("acmWordNum") & ""
        TBAcmWordNum.ToolTip = parRow("acmNo") & ""
        ' acpMarkDate goes through WDateToCDate for display. Money gets thousands separators; for
        ' example, 12345 becomes "12,345".
        TBAcmMarkDate.Text = WDateToCDate(parRow("acpMarkDate"))
        TBAcmMoney.Text = Format(Val(parRow("acpMoney") & ""), "#,0")

        Dim intAcmNo As Integer
        Dim intAcmNo1 As Integer
        Dim intAcpPayNo As Integer
        Dim intAcpPayYear As Integer
        Dim strAcmWordNum As String
        Dim objLbl As Label
        If DataGrid1.SelectedIndex > -1 AndAlso DataGrid1.SelectedIndex < DataGrid1.Items.Count Then
            objLbl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmWordNum")
            If Not objLbl Is Nothing Then
                intAcmNo = Val(objLbl.ToolTip)
                strAcmWordNum = objLbl.Text
            Else
                intAcmNo = 0
                strAcmWordNum = ""
            End If
            objLbl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcmNo1")
            If Not objLbl Is Nothing Then
                intAcmNo1 = Val(objLbl.Text)
            Else
                intAcmNo1 = 0
            End If

            objLbl = DataGrid1.Items(DataGrid1.SelectedIndex).FindControl("LBdgAcpPayNo")
            If Not objLbl Is Nothing Then
                intAcpPayNo = Val(objLbl.Text)
                intAcpPayYear = Val(objLbl.ToolTip)
            Else
                intAcpPayNo = 0
                intAcpPayYear = intDefYear
            End If
        End If

        ' bolDDLPayNoFlag lets a caller keep the dropdown unchanged for one call. It is reset
        ' right after, so the next call rebuilds the list.
        If Not bolDDLPayNoFlag Then
            Me.SetAllPayNoData(intDefYear, parRow("acmNo") & "", intAcpPayYear, intAcpPayNo, Nothing, Nothing, Nothing)
        End If
        bolDDLPayNoFlag = False

        ' Must follow SetAllPayNoData, because the pay detail number is read from the rebuilt
        ' dropdown.
        Me.ShowActPay1Data(intDefYear, intAcmNo, intAcpPayYear, intAcpPayNo, DDLAcpPayNo1.SelectedValue, 0, Nothing, Nothing, Nothing)

    End Sub

End Class
