Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports DB.Base.BIZ
Imports ToolsFun

Namespace Global.AppCtrlOffSet
    ''' <summary>
    ''' The keys FrmOffSetV1's SetAllCtrlVariable hands its panels, kept in ViewState so that
    ''' SaveData and CancelData on a later postback still know them.
    ''' </summary>
    Public MustInherit Class UCActPayBase
        Inherits System.Web.UI.UserControl

        '讀取並顯示目前關鍵值的資料
        Protected MustOverride Sub LoadData()

        ''' <summary>
        ''' Loads first, then records the key it loaded for, so the next PreRender can tell whether
        ''' the shown data still matches the current keys and work status.
        ''' </summary>
        Private Sub ShowData()
            LoadData()
            ViewState("strLoadKey") = GetLoadKey()
        End Sub

        ''' <summary>
        ''' A read-only panel reloads on every request. An editable one reloads only when the key
        ''' differs from the one saved at its last load, so input posted back survives. On the first
        ''' render ViewState holds no key, which never equals a built one, so the data always loads
        ''' once.
        ''' </summary>
        Private Sub UCActPayBase_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            '輸入中且資料未換,保留使用者輸入
            If Not bolEditable OrElse ViewState("strLoadKey") <> GetLoadKey() Then ShowData()
        End Sub

        '放棄輸入,重新讀取資料庫
        Public Sub CancelData()
            ' Reloads now and saves the key. In add or edit, the PreRender that follows then finds
            ' the same key and keeps these database values.
            ShowData()
        End Sub

        Public Property intAcmYear As Integer
            Get
                ' Each key reads 0 until the page sets it, and ViewState brings it back on later
                ' postbacks.
                Return If(ViewState("intAcmYear"), 0)
            End Get
            Set(ByVal value As Integer)
                ViewState("intAcmYear") = value
            End Set
        End Property

        Public Property intAcmNo As Integer
            Get
                Return If(ViewState("intAcmNo"), 0)
            End Get
            Set(ByVal value As Integer)
                ViewState("intAcmNo") = value
            End Set
        End Property

        Public Property intAcmNo1 As Integer
            Get
                Return If(ViewState("intAcmNo1"), 0)
            End Get
            Set(ByVal value As Integer)
                ViewState("intAcmNo1") = value
            End Set
        End Property

        Public Property intAcpPayYear As Integer
            Get
                Return If(ViewState("intAcpPayYear"), 0)
            End Get
            Set(ByVal value As Integer)
                ViewState("intAcpPayYear") = value
            End Set
        End Property

        Public Property intAcpPayNo As Integer
            Get
                Return If(ViewState("intAcpPayNo"), 0)
            End Get
            Set(ByVal value As Integer)
                ViewState("intAcpPayNo") = value
            End Set
        End Property

        Public Property intAcpPayNo1 As Integer
            Get
                Return If(ViewState("intAcpPayNo1"), 0)
            End Get
            Set(ByVal value As Integer)
                ViewState("intAcpPayNo1") = value
            End Set
        End Property

        'add:新增 edit:編輯 可輸入,其他唯讀
        Public Property strWorkStatus As String
            Get
                ' Nothing until set, which bolEditable treats as read-only.
                Return ViewState("strWorkStatus")
            End Get
            Set(ByVal value As String)
                ViewState("strWorkStatus") = value
            End Set
        End Property

        Protected ReadOnly Property bolEditable As Boolean
            Get
                Return strWorkStatus = "add" OrElse strWorkStatus = "edit"
            End Get
        End Property

        '目前顯示資料的關鍵值與狀態,變了就重新讀取
        Protected Function GetLoadKey() As String
            ' Example: year 2024, main 15, pay year 2024, pay 3, entry 1, status "edit" gives
            ' "2024,15,2024,3,1,edit". Changing any of these, including the status, forces a
            ' reload.
            Return String.Join(",", intAcmYear, intAcmNo, intAcpPayYear, intAcpPayNo, intAcpPayNo1, strWorkStatus)
        End Function

        '付款(actPay)的條件, parEntryFlag 加上該次付款(acpPayNo1)
        Protected Function GetKeyWhere(ByVal parEntryFlag As Boolean) As String
            ' Assigning to the function name sets the return value. With False the filter stops at
            ' the payment, so every entry of it matches.
            GetKeyWhere = " acmYear=@acmYear And acmNo=@acmNo And acpPayYear=@acpPayYear And acpPayNo=@acpPayNo "
            If parEntryFlag Then GetKeyWhere += " And acpPayNo1=@acpPayNo1 "
        End Function

        Protected Function GetKeyParams() As SqlParameter()
            ' Every key is passed each time, even when the statement does not name it:
            ' GetKeyWhere(False) leaves @acpPayNo1 unused, and only UCActPay1's LoadData names
            ' @acmNo1.
            Return New SqlParameter() {New SqlParameter("@acmYear", intAcmYear), New SqlParameter("@acmNo", intAcmNo), _
                New SqlParameter("@acpPayYear", intAcpPayYear), New SqlParameter("@acpPayNo", intAcpPayNo), _
                New SqlParameter("@acpPayNo1", intAcpPayNo1), New SqlParameter("@acmNo1", intAcmNo1)}
        End Function

        '在呼叫端的交易中執行
        Protected Sub ExecSql(ByVal parSqlCm As SqlCommand, ByVal parSql As String, ByVal ParamArray parParams() As SqlParameter)
            ' One command runs several statements in a single SaveData. The previous statement's
            ' parameters are cleared before the keys and this statement's own are added, and
            ' cleared again afterwards.
            parSqlCm.CommandText = parSql
            parSqlCm.Parameters.Clear()
            parSqlCm.Parameters.AddRange(GetKeyParams())
            parSqlCm.Parameters.AddRange(parParams)
            parSqlCm.ExecuteNonQuery()
            parSqlCm.Parameters.Clear()
        End Sub

        '有傳入 SqlCommand 就用它,否則在交易的連線上建立
        Protected Function GetSaveCm(ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction) As SqlCommand
            ' parTrans must be given when no command is: a Nothing command with a Nothing
            ' transaction throws here. A passed command is also set to parTrans, so every
            ' statement of the save joins that transaction.
            If parSqlCm Is Nothing Then parSqlCm = parTrans.Connection.CreateCommand()
            parSqlCm.Transaction = parTrans
            Return parSqlCm
        End Function
    End Class

    ''' <summary>
    ''' The selected payment's own panel (actPay), loaded from ~/AppCtrls/CtrlsPay/UCActPay.ascx.
    ''' </summary>
    Public Class UCActPay1
        Inherits UCActPayBase

        Protected WithEvents LBAcmWordNum, LBAcpPayNo, LBAcpMarkDate, LBAcpMoney, LBAcpMemo As Label

        Protected Overrides Sub LoadData()
            ' The left join keeps the payment when its main record is missing; the word number is
            ' then empty.
            Dim strSql As String = " Select M.acmWordNum, P.acpPayNo, P.acpMarkDate, P.acpMoney, P.acpMemo " & vbCrLf &
                "       From actPay P Left Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf &
                "       Where P.acmYear=@acmYear And P.acmNo=@acmNo And P.acpPayYear=@acpPayYear And P.acpPayNo=@acpPayNo"
            ' Only a positive intAcmNo1 narrows the rows. A NULL acmNo1 counts as 0, so it never
            ' matches.
            If intAcmNo1 > 0 Then strSql += " And COALESCE(P.acmNo1,0)=@acmNo1"
            Dim objDt As DataTable = MsDbFun.GetDbTable(strSql, GetKeyParams())
            ' Cleared first, so when no row matches the labels go blank instead of keeping the
            ' last payment's values.
            LBAcmWordNum.Text = "" : LBAcpPayNo.Text = "" : LBAcpMarkDate.Text = "" : LBAcpMoney.Text = "" : LBAcpMemo.Text = ""
            If objDt.Rows.Count > 0 Then
                With objDt.Rows(0)
                    LBAcmWordNum.Text = .Item("acmWordNum") & ""
                    LBAcpPayNo.Text = .Item("acpPayNo") & ""
                    ' The mark date is shown in the Taiwan calendar, and is empty when NULL.
                    LBAcpMarkDate.Text = WDateToCDate(.Item("acpMarkDate"))
                    LBAcpMoney.Text = .Item("acpMoney") & ""
                    LBAcpMemo.Text = .Item("acpMemo") & ""
                End With
            End If
        End Sub
    End Class
End Namespace
