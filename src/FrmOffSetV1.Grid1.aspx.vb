Imports DB.Base.BIZ, DB.BasicData.DAT, DB.OffSet.DAT, DB.BasicData.DAT.DQL


Imports System.Web.UI.WebControls
Imports ComponentArt.Web.UI
Imports DB.LSBAct.DAT
Imports DB.AttItems.DAT

Partial Public Class FrmOffSetV1
    Inherits System.Web.UI.Page

#Region "Grid1_方法"

    ''' <summary>
    ''' Produces the secretary checkbox values to save, through ByRef arguments. When checked with
    ''' an empty tooltip, the current user and time are used. Otherwise the tooltip is read as
    ''' "user｜date", the format ShowActPay1Data writes for the pass checkboxes. Unchecked gives "0"
    ''' and empty strings.
    ''' </summary>
    Private Sub SetCBStatus(ByRef parFlag As String, ByRef parUserName As String, ByRef parDateTime As String)
        If CBSecrearyFlag.Checked Then
            parFlag = IIf(CBSecrearyFlag.Checked, "1", "0")
            If CBSecrearyFlag.ToolTip = "" Then
                parUserName = strLoginUserName
                ' Date.Now becomes text through the implicit conversion to the String argument.
                parDateTime = Date.Now
            Else
                ' IndexOf must be above 0. A tooltip with no separator, or one starting with it,
                ' is taken whole as the user name with an empty date.
                If CBSecrearyFlag.ToolTip.IndexOf("｜") > 0 Then
                    Dim words As String() = CBSecrearyFlag.ToolTip.Split(New Char() {"｜"c})
                    parUserName = words(0)
                    parDateTime = words(1)

                Else
                    parUserName = CBSecrearyFlag.ToolTip
                    parDateTime = ""
                End If
            End If
        Else
            parFlag = "0"
            parUserName = ""
            parDateTime = ""
        End If
    End Sub

    ''' <summary>
    ''' Fills the detail inputs from actPay1. Rows are sorted by acpPayNo1 descending and only the
    ''' first row is read, since i stays 0. The inputs are filled only when that row's acpPayNo1
    ''' equals DDLAcpPayNo1's value; every other case clears them through TxtClear(False).
    ''' </summary>
    Private Sub ShowActPay1Data(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, Optional ByVal parAcmNo1 As Integer = 0, Optional ByVal parSqlCm As SqlClient.SqlCommand = Nothing, Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing, Optional ByVal parCn As SqlClient.SqlConnection = Nothing)
        Dim dt As DataTable
        Dim i As Integer
        Dim tbTemp1 As TextBox
        dt = DQL.GetActPay1DT(parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNo, parAcpPayNo1, 0, Nothing, Nothing, Nothing, Nothing, 0, 0, "1", Nothing, " P1.acpPayNo1 Desc ", Nothing, Nothing, Nothing)

        If dt.Rows.Count > 0 Then
            If (Val(dt.Rows(i)!acpPayNo1 & "") = Val(DDLAcpPayNo1.SelectedValue & "")) Then

                tbTemp1 = FindControl("TBAcpGroupNo")
                If Not tbTemp1 Is Nothing Then tbTemp1.Text = dt.Rows(i)!acpGroupNo & ""
                TBAcpMarkDate.Text = BaseBiz.WDateToCDate(dt.Rows(i)!acpMarkDate & "")
                tbTemp1 = FindControl("TBAcpMemo")
                If Not tbTemp1 Is Nothing Then tbTemp1.Text = dt.Rows(i)!acpMemo & ""
                tbTemp1 = FindControl("TBAcpSubMemo")
                If Not tbTemp1 Is Nothing Then tbTemp1.Text = dt.Rows(i)!acpSubMemo & ""

                CBAccPassFlag.Checked = IIf(dt.Rows(i)!acpPassFlag & "" = "1", True, False)
                ' Stores who passed the record and when, joined by the full-width bar that
                ' SetCBStatus splits on.
                CBAccPassFlag.ToolTip = dt.Rows(i)!acpPassUser & "｜" & dt.Rows(i)!acpPassDate

                tbTemp1 = FindControl("TBAcpPassDate")
                If Not tbTemp1 Is Nothing Then tbTemp1.Text = BaseBiz.WDateToCDate(dt.Rows(i)!acpPassDate & "")
                tbTemp1 = FindControl("TBAcpPassMemo")
                If Not tbTemp1 Is Nothing Then tbTemp1.Text = dt.Rows(i)!acpPassMemo & ""

                tbTemp1 = FindControl("TBAcpMoney")
                If Not tbTemp1 Is Nothing Then tbTemp1.Text = Format(Val(dt.Rows(i)!acpMoney & ""), "#,0")

                CBAcpUnitPassFlag.Checked = IIf(dt.Rows(i)!acpUnitPassFlag & "" = "1", True, False)
                CBAcpUnitPassFlag.ToolTip = dt.Rows(i)!acpUnitPassUser & "｜" & dt.Rows(i)!acpUnitPassDate
            Else
                TxtClear(False)
            End If
        Else
            TxtClear(False)
        End If

    End Sub
#End Region

#Region "Grid1_載入資料與綁訂"
    ''' <summary>
    ''' Builds the extra where text for the grid query and calls GetActPayDT2. A default word number
    ''' overrides the sort-panel filters. intHisListFlag 9 limits the list to the login user's
    ''' records, and 2 limits it to the team code. The pass-state dropdown compares the lowest or
    ''' highest flag among each payment's actPay1 details.
    ''' </summary>
    Private Function LoadGrid1Data(Optional ByVal parAcmNo As Integer = 0, Optional ByVal parAcmNo1 As Integer = 0, _
                                      Optional ByVal parAcpPayYear As Integer = 0, Optional ByVal parAcpPayNo As Integer = 0, _
                                      Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parSMonth As Integer = 0, _
                                      Optional ByVal parEMonth As Integer = 0, Optional ByVal parWorkUnitNo As String = Nothing, Optional ByVal parBgtUnitNo As String = Nothing, _
                                      Optional ByVal parField As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing) As DataTable

        Dim dt As DataTable
        Dim strWhereTxt As String = ""
        ' With a fixed target word number, the dropdowns are reset and the unit and month
        ' arguments dropped, so earlier filters cannot hide the target.
        If strDefAcmWordNum <> Nothing Then
            DDLSortDep.SelectedIndex = -1
            DDLSortMonth.SelectedIndex = -1
            DDLSortPassFlag.SelectedIndex = DDLSortPassFlag.Items.Count - 1
            parWorkUnitNo = Nothing
            parBgtUnitNo = Nothing
            parSMonth = 0
            parEMonth = 0
        End If

        If intHisListFlag = 9 Then
            If strDefUserNo <> Nothing Then
                ' Values are inserted as SQL literals with single quotes doubled; the employee
                ' number is used when set, otherwise the user name as a Unicode literal.
                strWhereTxt &= " And M.acmEmpNo='" & Replace(strDefUserNo, "'", "''") & "'"
            Else
                strWhereTxt &= " And M.acmWorkUserNo=N'" & Replace(strDefUserName, "'", "''") & "'"
            End If
        End If

        If intHisListFlag = 2 Then
            strWhereTxt &= " And M.acmTeaCode='" & Replace(strDefTeamNo, "'", "''") & "'"
        End If

        If strModFlag = "2" Then

            ' In mode 2, strShowNotUnitPass "0" hides masters whose unit pass flag is not "1".
            If strShowNotUnitPass = "0" Then
                strWhereTxt &= "  And IsNull(M.acmUnitPassFlag,'0')='1' "
            End If

        End If
        ' Every listed payment must be marked ready or already accounting-passed.
        strWhereTxt &= " And (IsNull(P.acpReadyFlag,'0')='1' Or IsNull(P.acpPassFlag,'0')='1' ) "
        ' Modes 2 and 3 test acpPassFlag; other modes test acpUnitPassFlag. "0" lists payments
        ' with at least one unpassed detail (minimum '0'), and "1" those with at least one passed
        ' detail (maximum '1'). "2" lists those whose subquery gives null, as with no actPay1
        ' rows, or whose minimum is '2'. Any other value adds no pass filter.
        Select Case DDLSortPassFlag.SelectedValue
            Case "0"
                If strModFlag = "2" OrElse strModFlag = "3" Then
                    strWhereTxt &= " And (Select Min(IsNull(acpPassFlag,'0')) From actPay1 PD Where PD.acmYear=P.acmYear And PD.acmNo=P.acmNo And PD.acpPayYear=P.acpPayYear And PD.acpPayNo=P.acpPayNo )='0'  "
                Else
                    strWhereTxt &= " And (Select Min(IsNull(acpUnitPassFlag,'0')) From actPay1 PD Where PD.acmYear=P.acmYear And PD.acmNo=P.acmNo And PD.acpPayYear=P.acpPayYear And PD.acpPayNo=P.acpPayNo )='0'  "
                End If
            Case "1"
                If strModFlag = "2" OrElse strModFlag = "3" Then
                    strWhereTxt &= " And (Select Max(IsNull(acpPassFlag,'0')) From actPay1 PD Where PD.acmYear=P.acmYear And PD.acmNo=P.acmNo And PD.acpPayYear=P.acpPayYear And PD.acpPayNo=P.acpPayNo )='1'  "
                Else
                    strWhereTxt &= " And (Select Max(IsNull(acpUnitPassFlag,'0')) From actPay1 PD Where PD.acmYear=P.acmYear And PD.acmNo=P.acmNo And PD.acpPayYear=P.acpPayYear And PD.acpPayNo=P.acpPayNo)='1'  "
                End If
            Case "2"
                If strModFlag = "2" OrElse strModFlag = "3" Then
                    strWhereTxt &= " And IsNull((Select Min(IsNull(acpPassFlag,'0')) From actPay1 PD Where PD.acmYear=P.acmYear And PD.acmNo=P.acmNo And PD.acpPayYear=P.acpPayYear And PD.acpPayNo=P.acpPayNo),'2')='2'"
                Else
                    strWhereTxt &= " And IsNull((Select Min(IsNull(acpUnitPassFlag,'0')) From actPay1 PD Where PD.acmYear=P.acmYear And PD.acmNo=P.acmNo And PD.acpPayYear=P.acpPayYear And PD.acpPayNo=P.acpPayNo), '2')='2'"
                End If
        End Select
        ' Adds the word number kept after a save as an Or alternative.
        If strLoadAddMe <> "" Then
            strWhereTxt &= " Or M.acmWordNum='" & Replace(strLoadAddMe, "'", "''") & "'" & vbCrLf
        End If
        '呼叫端傳入的 parWhereTxt 是查詢視窗的欄位(TBFindSql),由 GetActPayDT2 以參數組成條件
        Dim strFindTxt As String = parWhereTxt
        ' From here parWhereTxt holds the page-built conditions, while the caller's text travels
        ' separately as strFindTxt.
        parWhereTxt = strWhereTxt

        If strDefAcmWordNum <> Nothing Then
            parWhereTxt &= " And M.acmWordNum='" & Replace(strDefAcmWordNum, "'", "''") & "'"
        End If

        ' intDefAcmNo1 and intDefAcpPayNo narrow the list to one payment; a null acmNo1 counts as
        ' 0.
        If intDefAcmNo1 > 0 Then
            parWhereTxt &= " And IsNull(M1.acmNo1,0)=" & intDefAcmNo1
        End If


        If intDefAcpPayNo > 0 Then
            parWhereTxt &= " And P.acpPayYear=" & intDefYear & " And P.acpPayNo=" & intDefAcpPayNo
        End If

        ' Any default target clears the field strDefKidNumNot, which then stays cleared for later
        ' loads as well.
        If strDefAcmWordNum <> Nothing Or intDefAcmNo1 > 0 Or intDefAcpPayNo > 0 Then
            strDefKidNumNot = Nothing
        End If

        dt = DQL.GetActPayDT2(intDefYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNo, 0, 0, parWorkUnitNo, _
                                  parBgtUnitNo, parAcmWordNum, strDefKidNum, strDefKidNumNot, parSMonth, parEMonth, "1", _
                                  parWhereTxt, parOrderTxt, Nothing, Nothing, Nothing, strFindTxt)


        Return dt
    End Function

    ''' <summary>
    ''' Loads the rows for the grid's current filters and sort, and sets them as DataSource along
    ''' with the record count. It does not call DataBind itself; it sets BindFlag to True.
    ''' </summary>
    Private Sub BindGrid1Data(Optional ByVal parAcmNo As Integer = 0, Optional ByVal parAcmNo1 As Integer = 0, _
                                      Optional ByVal parAcpPayYear As Integer = 0, Optional ByVal parAcpPayNo As Integer = 0, _
                                      Optional ByVal parAcmWordNum As String = Nothing, Optional ByVal parSMonth As Integer = 0, _
                                      Optional ByVal parEMonth As Integer = 0, Optional ByVal parWorkUnitNo As String = Nothing, Optional ByVal parBgtUnitNo As String = Nothing, _
                                      Optional ByVal parField As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)

        Dim dt As DataTable
        Dim strOrderTxt As String = Nothing '只採用 DataGrid1_SortCommand 寫入的排序(欄位的 SortExpression 加 ASC 或 DESC)
        ' Only a TBOrderTxt value equal to some column's SortExpression plus " ASC" or " DESC" is
        ' passed on. Any other value leaves strOrderTxt as Nothing.
        For Each objCol As DataGridColumn In DataGrid1.Columns
            If objCol.SortExpression <> "" AndAlso (TBOrderTxt.Value = objCol.SortExpression & " ASC" Or TBOrderTxt.Value = objCol.SortExpression & " DESC") Then strOrderTxt = TBOrderTxt.Value
        Next

        If strLoadSortDepFlag = 0 Then
            ' A parEMonth of 0 falls back to the month dropdown. strLoadSortDepFlag picks whether
            ' the department value filters by work unit (0) or by budget unit.
            dt = LoadGrid1Data(parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNo, _
                                     parAcmWordNum, parSMonth, IIf(parEMonth <> 0, parEMonth, Server.HtmlEncode(DDLSortMonth.SelectedValue)), _
                                     Server.HtmlEncode(DDLSortDep.SelectedValue), Nothing, parField, TBFindSql.Value, strOrderTxt)
        Else
            dt = LoadGrid1Data(parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNo, _
                                    parAcmWordNum, parSMonth, IIf(parEMonth <> 0, parEMonth, Server.HtmlEncode(DDLSortMonth.SelectedValue)), _
                                    Nothing, Server.HtmlEncode(DDLSortDep.SelectedValue), parField, TBFindSql.Value, strOrderTxt)
        End If
        DataGrid1.DataSource = dt
        ' Counts every returned row, not just the current page.
        LBRecordCnt.Text = dt.Rows.Count
        BindFlag = True
    End Sub
#End Region

#Region "Grid1_顯示"
    Private Sub DataGrid1_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemCreated
        If e.Item.ItemType = ListItemType.Pager Then
            ' The pager row's single cell is stretched to span 15 columns.
            CType(e.Item.Controls(0), TableCell).Attributes.Add("colspan", 15)
        End If
    End Sub

    Protected Sub DataGrid1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemDataBound
        Dim LBTemp As Label

        ' Only data rows are touched; the mark date label is reformatted through WDateToCDate.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
            LBTemp = e.Item.FindControl("LBdgAcmMarkDate")
            If Not LBTemp Is Nothing Then LBTemp.Text = BaseBiz.WDateToCDate(LBTemp.Text)
        End If
    End Sub

    ''' <summary>
    ''' While adding, editing or searching, a row click is undone by restoring the index saved by
    ''' GetCurrentIndex, so the record being worked on stays selected.
    ''' </summary>
    Protected Sub DataGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.SelectedIndexChanged
        If ViewState("strWorkStatus") = "add" Or ViewState("strWorkStatus") = "edit" Or ViewState("strWorkStatus") = "search" Then
            DataGrid1.SelectedIndex = ViewState("intRecNo")
        End If
    End Sub

    ''' <summary>
    ''' Paging is ignored during add, edit or search. Otherwise the grid is rebound first so
    ''' PageCount reflects the new data, then the requested page is clamped. For example, with 3
    ''' pages a request for page 5 shows page 2, the last.
    ''' </summary>
    Protected Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged

        If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" AndAlso ViewState("strWorkStatus") <> "search" Then
            BindGrid1Data()
            DataGrid1.DataBind()
            If DataGrid1.PageCount - 1 >= e.NewPageIndex Then
                DataGrid1.CurrentPageIndex = e.NewPageIndex
            Else
                DataGrid1.CurrentPageIndex = DataGrid1.PageCount - 1
            End If
        End If
    End Sub
#End Region

#Region "Grid1_排序"
    ''' <summary>
    ''' Clicking the column already sorted ascending switches it to descending; any other click
    ''' sorts the clicked column ascending. For example, "acmNo ASC" plus a click on acmNo gives
    ''' "acmNo DESC" with ▼.
    ''' </summary>
    Private Sub DataGrid1_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DataGrid1.SortCommand
        Dim i As Integer
        Dim tmpSortTxt As String, tmpUpDown As String

        If TBOrderTxt.Value = "" Then
            tmpSortTxt = e.SortExpression & " ASC"
            tmpUpDown = "▲"
        Else
            'e.SortExpression排序欄位
            'TBOrderTxt.Value原排序資訊
            If TBOrderTxt.Value.IndexOf(e.SortExpression) >= 0 Then
                ' The test uses > 0 because position 0 holds the column name.
                If TBOrderTxt.Value.IndexOf("ASC") > 0 Then
                    tmpSortTxt = e.SortExpression & " DESC"
                    tmpUpDown = "▼"
                Else
                    tmpSortTxt = e.SortExpression & " ASC"
                    tmpUpDown = "▲"
                End If
            Else
                tmpSortTxt = e.SortExpression & " ASC"
                tmpUpDown = "▲"
            End If
        End If

        ' Arrows are stripped from every header and added back to the clicked column only, so one
        ' header at a time shows the direction.
        For i = 0 To DataGrid1.Columns.Count - 1
            DataGrid1.Columns(i).HeaderText = Replace(DataGrid1.Columns(i).HeaderText, "▼", "")
            DataGrid1.Columns(i).HeaderText = Replace(DataGrid1.Columns(i).HeaderText, "▲", "")
            If DataGrid1.Columns(i).SortExpression = e.SortExpression Then
                DataGrid1.Columns(i).HeaderText += tmpUpDown
            End If
        Next
        ' TBOrderTxt keeps the sort across postbacks, and BindGrid1Data checks it against the
        ' columns.
        TBOrderTxt.Value = tmpSortTxt
        BindGrid1Data()
    End Sub
#End Region

#Region "Grid1_索引"
    Private Sub GetCurrentIndex()
        ' Saves the page and row so DataGrid1_SelectedIndexChanged can restore the row during add,
        ' edit or search.
        ViewState("intPageNo") = DataGrid1.CurrentPageIndex
        ViewState("intRecNo") = DataGrid1.SelectedIndex
    End Sub

    Private Sub ClearGrid1Index()
        DataGrid1.CurrentPageIndex = 0
        DataGrid1.SelectedIndex = -1
    End Sub

    Private Sub DisableGrid1LinkBtn()
        Dim i As Integer
        With DataGrid1
            ' Each row's first cell must hold the select LinkButton as its first control. The
            ' links are enabled only outside add, edit and search.
            For i = 0 To .Items.Count - 1
                If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" AndAlso ViewState("strWorkStatus") <> "search" Then
                    CType(.Items(i).Cells(0).Controls(0), LinkButton).Enabled = True
                Else
                    CType(.Items(i).Cells(0).Controls(0), LinkButton).Enabled = False
                End If
            Next
        End With
    End Sub

    Private Sub DisableGrid1Caption(ByVal parStatus As Boolean, Optional ByVal parBColIndex As Integer = 1)
        Dim i As Integer
        With DataGrid1
            With .Controls(0).Controls(1)
                ' Disables the LinkButtons in the cells of the grid table's second row, starting
                ' at parBColIndex. A cell without a LinkButton as its first control throws and is
                ' skipped by the empty Catch.
                For i = parBColIndex To .Controls.Count - 1
                    Try
                        CType(.Controls(i).Controls(0), LinkButton).Enabled = False
                    Catch ex As System.Exception
                    End Try
                Next
            End With
        End With
    End Sub

    Private Sub CheckGrid1IndexValide()
        ' Clamps the selected index to the rows on the page. For example, with 5 items, 7 becomes
        ' 4 and -1 becomes 0; on an empty grid, an index above -1 becomes -1.
        If DataGrid1.SelectedIndex > DataGrid1.Items.Count - 1 Then
            DataGrid1.SelectedIndex = DataGrid1.Items.Count - 1
        ElseIf DataGrid1.SelectedIndex < 0 Then
            DataGrid1.SelectedIndex = 0
        End If
    End Sub
#End Region

#Region "控制顯示"
    ''' <summary>
    ''' Switches the page to the editing layout: only Save and Cancel stay active, and the filters
    ''' and search are locked. Which pass checkbox is editable depends on strModFlag: 2 for the
    ''' accounting pass, 3 for the secretary flag, 5 for the unit pass. AutoPostBack is turned off
    ''' so ticking a checkbox does not post back before Save.
    ''' </summary>
    Private Sub BtnAddStatus()
        Dim cbTemp1, cbTemp2, cbTemp3 As CheckBox
        Dim tbTemp1 As TextBox
        BtnAdd.Enabled = False
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False
        BtnSave.Enabled = True
        BtnCancel.Enabled = True
        BtnSearch.Enabled = False
        BtnPrint.Disabled = True

        '以上為預設值設定
        cbTemp1 = FindControl("CBAccPassFlag")
        cbTemp2 = FindControl("CBSecrearyFlag")
        cbTemp3 = FindControl("CBAcpUnitPassFlag")
        If Not cbTemp1 Is Nothing Then cbTemp1.AutoPostBack = False
        If Not cbTemp2 Is Nothing Then cbTemp2.AutoPostBack = False
        If Not cbTemp3 Is Nothing Then cbTemp3.AutoPostBack = False

        '科摸組審核勾選
        If strAutoUnitPass = "1" Then
            ' strAutoUnitPass "1" pre-ticks the unit pass checkbox.
            If Not cbTemp3 Is Nothing Then cbTemp3.Checked = True
        End If


        If strModFlag = "2" Then


            If Not cbTemp1 Is Nothing Then
                cbTemp1.Enabled = True
                ' In mode 2, strAutoPassByModify "1" pre-ticks the accounting pass.
                If strAutoPassByModify = "1" Then cbTemp1.Checked = True
            End If

            If Not cbTemp2 Is Nothing Then cbTemp2.Enabled = False
            If Not cbTemp3 Is Nothing Then cbTemp3.Enabled = False
        ElseIf strModFlag = "3" Then
            If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
            If Not cbTemp2 Is Nothing Then cbTemp2.Enabled = True
            If Not cbTemp3 Is Nothing Then cbTemp3.Enabled = False
        ElseIf strModFlag = "5" Then '科員改狀態
            If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
            If Not cbTemp2 Is Nothing Then cbTemp2.Enabled = False
            If Not cbTemp3 Is Nothing Then cbTemp3.Enabled = True
        Else
            If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
            If Not cbTemp2 Is Nothing Then cbTemp2.Enabled = False
            If Not cbTemp3 Is Nothing Then cbTemp3.Enabled = False
        End If
        cbTemp1 = FindControl("CBAllowanceFlag")
        If Not cbTemp1 Is Nothing Then
            cbTemp1.Enabled = True
        End If
        cbTemp1 = FindControl("CBDocFlag")
        If Not cbTemp1 Is Nothing Then
            cbTemp1.Enabled = True
        End If

        cbTemp1 = FindControl("CBSeparateFlag")
        If Not cbTemp1 Is Nothing Then
            cbTemp1.Enabled = True
        End If

        cbTemp1 = FindControl("CBEPayment")
        If Not cbTemp1 Is Nothing Then
            cbTemp1.Enabled = True

        End If

        ' The pay detail dropdown is locked so the detail being edited cannot change under the
        ' form.
        DDLAcpPayNo1.Enabled = False

        tbTemp1 = FindControl("TBAcpGroupNo")
        If Not tbTemp1 Is Nothing Then
            tbTemp1.Enabled = True
        End If

        DDLSortMonth.Enabled = False
        DDLSortDep.Enabled = False
        DDLSortPassFlag.Enabled = False
        BtnPhrase.Disabled = False
        ' The mark date is editable in mode 2, or when strEnableMarkDate is "1".
        If strEnableMarkDate = "1" OrElse strModFlag = "2" Then
            TBAcpMarkDate.Enabled = True
        Else
            TBAcpMarkDate.Enabled = False
        End If
        tbTemp1 = FindControl("TBAcpMemo")
        If Not tbTemp1 Is Nothing Then
            tbTemp1.Enabled = True
        End If
        tbTemp1 = FindControl("TBAcpSubMemo")
        If Not tbTemp1 Is Nothing Then
            tbTemp1.Enabled = True
        End If
        TBSearchSql.Enabled = False
        ' Links from the third cell of that row onward are disabled while editing.
        DisableGrid1Caption(False, 2)
        ' Records the position after the layout is set, so a row click during editing returns to
        ' this row.
        GetCurrentIndex()
    End Sub

    ''' <summary>
    ''' Returns the page to browse layout after a save or cancel. The editing inputs are locked and
    ''' the filters and search reopen. In modes 2, 3 and 5 the matching pass checkbox is enabled
    ''' with AutoPostBack on, so ticking it posts back at once.
    ''' </summary>
    Private Sub BtnSaveStatus()
        BtnAdd.Enabled = True
        BtnEdit.Enabled = True
        BtnDelete.Enabled = True
        BtnSave.Enabled = False
        BtnCancel.Enabled = False
        BtnSearch.Enabled = True
        BtnPrint.Disabled = False
        '以上為預設值設定

        Dim cbTemp1, cbTemp2, cbTemp3 As CheckBox
        Dim tbTemp1 As TextBox
        cbTemp1 = FindControl("CBAccPassFlag")
        cbTemp2 = FindControl("CBSecrearyFlag")
        cbTemp3 = FindControl("CBAcpUnitPassFlag")
        If Not cbTemp1 Is Nothing Then cbTemp1.AutoPostBack = False
        If Not cbTemp2 Is Nothing Then cbTemp2.AutoPostBack = False
        If Not cbTemp3 Is Nothing Then cbTemp3.AutoPostBack = False

        If strModFlag = "2" Then
            If Not cbTemp1 Is Nothing Then
                cbTemp1.Enabled = True
                cbTemp1.AutoPostBack = True
            End If

            If Not cbTemp2 Is Nothing Then cbTemp2.Enabled = False
            If Not cbTemp3 Is Nothing Then cbTemp3.Enabled = False
        ElseIf strModFlag = "3" Then
            If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
            If Not cbTemp2 Is Nothing Then
                cbTemp2.Enabled = True
                cbTemp2.AutoPostBack = True
            End If
            If Not cbTemp3 Is Nothing Then cbTemp3.Enabled = False
        ElseIf strModFlag = "5" Then
            If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
            If Not cbTemp2 Is Nothing Then cbTemp2.Enabled = False
            If Not cbTemp3 Is Nothing Then
                cbTemp3.Enabled = True
                cbTemp3.AutoPostBack = True
            End If
        Else
            If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
            If Not cbTemp2 Is Nothing Then cbTemp2.Enabled = False
            If Not cbTemp3 Is Nothing Then cbTemp3.Enabled = False
        End If


        cbTemp1 = FindControl("CBAllowanceFlag")
        If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
        cbTemp1 = FindControl("CBDocFlag")
        If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
        cbTemp1 = FindControl("CBSeparateFlag")
        If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False
        cbTemp1 = FindControl("CBEPayment")
        If Not cbTemp1 Is Nothing Then cbTemp1.Enabled = False

        ' The pay detail dropdown is usable again for choosing which detail to view.
        DDLAcpPayNo1.Enabled = True

        tbTemp1 = FindControl("TBAcpGroupNo")
        If Not tbTemp1 Is Nothing Then tbTemp1.Enabled = False
        tbTemp1 = FindControl("TBAcpMemo")
        If Not tbTemp1 Is Nothing Then tbTemp1.Enabled = False
        tbTemp1 = FindControl("TBAcpSubMemo")
        If Not tbTemp1 Is Nothing Then tbTemp1.Enabled = False
        TBAcpMarkDate.Enabled = False
        DDLSortMonth.Enabled = True
        DDLSortDep.Enabled = True
        DDLSortPassFlag.Enabled = True
        BtnPhrase.Disabled = True
        TBSearchSql.Enabled = True
    End Sub
#End Region

End Class
