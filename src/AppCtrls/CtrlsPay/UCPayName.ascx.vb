Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports ToolsFun

Namespace Global.AppCtrls
    ''' <summary>
    ''' The payee (actPayName) of the selected entry; editable in add and edit.
    ''' </summary>
    Public Class UCPayName
        Inherits AppCtrlOffSet.UCActPayBase

        Protected WithEvents TBApnName, TBApnIdNo As TextBox

        Protected Overrides Sub LoadData()
            ' The payee belongs to one entry, so the filter includes acpPayNo1. The boxes are
            ' cleared first, so a missing row shows blanks.
            Dim objDt As DataTable = MsDbFun.GetDbTable("Select apnName, apnIdNo From actPayName Where " & GetKeyWhere(True), GetKeyParams())
            TBApnName.Text = "" : TBApnIdNo.Text = ""
            If objDt.Rows.Count > 0 Then
                TBApnName.Text = objDt.Rows(0).Item("apnName") & ""
                TBApnIdNo.Text = objDt.Rows(0).Item("apnIdNo") & ""
            End If
        End Sub

        ''' <summary>
        ''' Runs on every request, so a status set by the page takes effect on the same render.
        ''' </summary>
        Private Sub UCPayName_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            TBApnName.Enabled = bolEditable
            TBApnIdNo.Enabled = bolEditable
        End Sub

        '以畫面上的受款人取代該次付款的受款人,在呼叫端的交易中
        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            parSqlCm = GetSaveCm(parSqlCm, parTrans)
            ' Deleting first means the insert replaces any earlier payee row of the entry.
            ExecSql(parSqlCm, "Delete From actPayName Where " & GetKeyWhere(True))
            ' With both boxes blank the entry is left with no payee. One filled box is enough to
            ' insert.
            If Trim(TBApnName.Text) = "" AndAlso Trim(TBApnIdNo.Text) = "" Then Exit Sub
            ' The text is stored as typed, without trimming.
            ExecSql(parSqlCm, "Insert Into actPayName (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, apnName, apnIdNo) " & _
                " Values (@acmYear, @acmNo, @acpPayYear, @acpPayNo, @acpPayNo1, @apnName, @apnIdNo)", _
                New SqlParameter("@apnName", TBApnName.Text), New SqlParameter("@apnIdNo", TBApnIdNo.Text))
        End Sub
    End Class
End Namespace
