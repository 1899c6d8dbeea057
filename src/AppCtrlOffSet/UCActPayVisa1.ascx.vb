Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports ToolsFun

Namespace Global.AppCtrlOffSet
    ''' <summary>
    ''' The vouchers (actPayVisa1) of the selected entry; in add and edit each row can be changed
    ''' and one empty row takes a new voucher.
    ''' </summary>
    Public Class UCActPayVisa1
        Inherits UCActPayBase

        Protected WithEvents RPVisa As Repeater

        '該次付款已有換開(acvExchNo)的憑證
        Public ReadOnly Property bolExchNoFlag As Boolean
            Get
                Return Val(MsDbFun.GetDbTable("Select Count(*) From actPayVisa1 Where " & GetKeyWhere(True) & _
                    " And COALESCE(acvExchNo,'')<>''", GetKeyParams()).Rows(0).Item(0)) > 0
            End Get
        End Property

        '付款金額(actPay.acpMoney)減去其所有憑證金額 <= 0(或無付款資料)時為 "0",否則 "1"
        Public ReadOnly Property strVisaMoneyLeftFlag As String
            Get
                Dim objDt As DataTable = MsDbFun.GetDbTable("Select COALESCE(P.acpMoney,0)-COALESCE((Select Sum(V.acvMoney) From actPayVisa1 V " & _
                    " Where V.acmYear=P.acmYear And V.acmNo=P.acmNo And V.acpPayYear=P.acpPayYear And V.acpPayNo=P.acpPayNo),0) As acvMoneyLeft " & _
                    " From actPay P Where " & GetKeyWhere(False), GetKeyParams())
                If objDt.Rows.Count > 0 AndAlso Val(objDt.Rows(0).Item("acvMoneyLeft") & "") > 0 Then Return "1"
                Return "0"
            End Get
        End Property

        Protected Overrides Sub LoadData()
            Dim objDt As DataTable = MsDbFun.GetDbTable("Select acvNo1, acvMoney, acvMemo, acvExchNo From actPayVisa1 Where " & _
                GetKeyWhere(True) & " Order By acvNo1", GetKeyParams())
            If bolEditable Then objDt.Rows.Add(objDt.NewRow()) '新增憑證的空白列
            RPVisa.DataSource = objDt
            RPVisa.DataBind()
        End Sub

        ''' <summary>
        ''' Replaces the entry's vouchers with the rows shown (a row with no money is dropped),
        ''' numbered from 1, in the caller's transaction. The exchange number goes with its row;
        ''' the pass flag and budget kind are set again by the page after this (AutoPassVisa,
        ''' UpdateAcvBgtKindSetByActPayVisa1).
        ''' </summary>
        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            parSqlCm = GetSaveCm(parSqlCm, parTrans)
            ExecSql(parSqlCm, "Delete From actPayVisa1 Where " & GetKeyWhere(True))
            Dim intNo As Integer = 0
            For Each objItem As RepeaterItem In RPVisa.Items
                Dim strMoney As String = Trim(CType(objItem.FindControl("TBAcvMoney"), TextBox).Text)
                If strMoney = "" Then Continue For
                intNo += 1
                ExecSql(parSqlCm, "Insert Into actPayVisa1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvNo1, acvMoney, acvMemo, acvExchNo) " & _
                    " Values (@acmYear, @acmNo, @acpPayYear, @acpPayNo, @acpPayNo1, @acvNo1, @acvMoney, @acvMemo, @acvExchNo)", _
                    New SqlParameter("@acvNo1", intNo), New SqlParameter("@acvMoney", CDbl(Replace(strMoney, ",", ""))), _
                    New SqlParameter("@acvMemo", CType(objItem.FindControl("TBAcvMemo"), TextBox).Text), _
                    New SqlParameter("@acvExchNo", CType(objItem.FindControl("LBAcvExchNo"), Label).Text))
            Next
        End Sub
    End Class
End Namespace
