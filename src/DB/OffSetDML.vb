Imports System.Data.SqlClient
Imports System.Linq
Imports ToolsFun
Imports DB.BaseSql.DAT

Namespace Global.DB.OffSet.DAT
    ''' <summary>
    ''' Writes to the payments' entries (actPay1), their vouchers (actPayVisa1) and the main
    ''' records, on the caller's connection and transaction (their own when given none).
    ''' </summary>
    Public Module DML

        ''' <summary>
        ''' One new entry. parAcpDate is the caller's period text; parAcpWorkDate, the Gregorian
        ''' date of the mark date, is stored as acpMarkDate.
        ''' </summary>
        Public Sub InsertActPay1Data(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcpYear As Integer, ByVal parAcpWorkYear As Integer, ByVal parAcpWorkMonth As Integer, ByVal parAcpDate As String, ByVal parAcpWorkDate As String,
                                     ByVal parTeamNo As String, ByVal parDepNo As String, ByVal parEmpNo As String, ByVal parWorkUser As String, ByVal parAcpMoney As Double, ByVal parAcpMemo As String, ByVal parAcpGroupNo As String, ByVal parAcpReMark As String,
                                     ByVal parCreateUser As String, ByVal parCreateDate As Date, ByVal parModifyUser As String,
                                     ByVal parAcpPassFlag As String, ByVal parAcpPassDate As Date, ByVal parAcpPassMoney As Double, ByVal parModifyDate As Date, ByVal parAcpPassUser As String, ByVal parAcpPassBat As Integer,
                                     ByVal parAcpPassMemo As String, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection, ByVal parAcpSubMemo As String)
            Dim objParams As New List(Of SqlParameter) From {
                NewParam("@acpYear", parAcpYear), NewParam("@acpWorkYear", parAcpWorkYear), NewParam("@acpWorkMonth", parAcpWorkMonth), NewParam("@acpDate", parAcpDate),
                DateParam("@acpMarkDate", parAcpWorkDate), NewParam("@acpTeamNo", parTeamNo), NewParam("@acpDepNo", parDepNo), NewParam("@acpEmpNo", parEmpNo),
                NewParam("@acpWorkUser", parWorkUser), NewParam("@acpMoney", parAcpMoney), NewParam("@acpMemo", parAcpMemo), NewParam("@acpSubMemo", parAcpSubMemo),
                NewParam("@acpGroupNo", parAcpGroupNo), NewParam("@acpReMark", parAcpReMark), NewParam("@acpCreateUser", parCreateUser), DateParam("@acpCreateDate", parCreateDate),
                NewParam("@acpModifyUser", parModifyUser), DateParam("@acpModifyDate", parModifyDate), NewParam("@acpPassFlag", parAcpPassFlag), DateParam("@acpPassDate", parAcpPassDate),
                NewParam("@acpPassUser", parAcpPassUser), NewParam("@acpPassMoney", parAcpPassMoney), NewParam("@acpPassBat", parAcpPassBat), NewParam("@acpPassMemo", parAcpPassMemo)}
            objParams.AddRange(KeyParams(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1))
            Dim strNames As String() = objParams.Select(Function(p) p.ParameterName).ToArray()
            ExecSql("Insert Into actPay1 (" & Replace(Join(strNames, ","), "@", "") & ") Values (" & Join(strNames, ",") & ")", objParams, parSqlCm, parTrans, parCn)
        End Sub

        ''' <summary>
        ''' The accounting approval of one entry in parTable: flag, date (empty: none), user, money,
        ''' batch and memo. actPay1 has no acmNo1, so parAcmNo1 is not read.
        ''' </summary>
        Public Sub UpdateAccPassFlag(ByVal parTable As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parPassFlag As String, ByVal parPassDate As String, ByVal parPassMoney As Double, ByVal parPassBat As Integer, ByVal parPassMemo As String, ByVal parPassUser As String, Optional ByVal parAcmNo1 As Integer = -1, Optional ByVal parAcpPayNo1 As Integer = -1, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Dim objParams As New List(Of SqlParameter) From {NewParam("@flag", parPassFlag), DateParam("@date", parPassDate), NewParam("@user", parPassUser),
                NewParam("@money", parPassMoney), NewParam("@bat", parPassBat), NewParam("@memo", parPassMemo)}
            objParams.AddRange(KeyParams(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1))
            ExecSql("Update " & parTable & " Set acpPassFlag=@flag, acpPassDate=@date, acpPassUser=@user, acpPassMoney=@money, acpPassBat=@bat, acpPassMemo=@memo Where " & KeyWhere, objParams, parSqlCm, parTrans, parCn)
        End Sub

        ''' <summary>
        ''' The unit supervisor's approval of one entry in parTable: flag, date (empty: none), user
        ''' and memo. actPay1 has no acmNo1 or voucher numbers, so parAcmNo1, parAcvNo and
        ''' parAcvNo1 (-1 from the page) are not read.
        ''' </summary>
        Public Sub UpdateAcpUnitPassFlag(ByVal parTable As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parPassFlag As String, ByVal parPassDate As String, ByVal parPassUser As String, ByVal parAcmNo1 As Integer, ByVal parAcvNo As Integer, ByVal parAcvNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parPassMemo As String, ByVal parCn As SqlConnection, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction)
            Dim objParams As New List(Of SqlParameter) From {NewParam("@flag", parPassFlag), DateParam("@date", parPassDate), NewParam("@user", parPassUser), NewParam("@memo", parPassMemo)}
            objParams.AddRange(KeyParams(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1))
            ExecSql("Update " & parTable & " Set acpUnitPassFlag=@flag, acpUnitPassDate=@date, acpUnitPassUser=@user, acpUnitPassMemo=@memo Where " & KeyWhere, objParams, parSqlCm, parTrans, parCn)
        End Sub

        ' The main record's final flag: "1" when closed at the given stage (12: an entry's accounting approval), "0" when reopened, with date and user.
        Public Sub UpdateMyFinalFlag(ByVal parAcmYear As Integer, ByVal parAcmWordNum As String, ByVal parFlag As String, ByVal parPassDate As String, ByVal parPassUser As String, ByVal parStage As Integer, ByVal parSqlCm As SqlCommand, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            ExecSql("Update actMain Set acmFinalFlag=@flag, acmFinalStage=@stage, acmFinalDate=@date, acmFinalUser=@user Where acmYear=@acmYear And acmWordNum=@acmWordNum",
                    {NewParam("@flag", parFlag), NewParam("@stage", parStage), DateParam("@date", parPassDate), NewParam("@user", parPassUser), NewParam("@acmYear", parAcmYear), NewParam("@acmWordNum", parAcmWordNum)},
                    parSqlCm, parTrans, parCn)
        End Sub

        ''' <summary>
        ''' The entry's vouchers follow its accounting approval: approved ("1") on the pass date, or
        ''' cleared ("0", no date) when the date is empty. parAcmNo is the main record's number as
        ''' text; the word number and acmNo1 are not read.
        ''' </summary>
        Public Sub AutoPassVisa(ByVal parAcmYear As Integer, ByVal parAcmWordNum As String, ByVal parAcmNo As String, ByVal parAcmNo1 As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parPassDate As String, ByVal parSqlCm As SqlCommand, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            ExecSql("Update actPayVisa1 Set acvPassFlag=@flag, acvPassDate=@date Where acmYear=@acmYear And acmNo=@acmNo And acpPayNo=@acpPayNo And acpPayNo1=@acpPayNo1",
                    {NewParam("@flag", IIf(Trim(parPassDate & "") = "", "0", "1")), DateParam("@date", parPassDate), NewParam("@acmYear", parAcmYear),
                     NewParam("@acmNo", CInt(Val(parAcmNo))), NewParam("@acpPayNo", parAcpPayNo), NewParam("@acpPayNo1", parAcpPayNo1)},
                    parSqlCm, parTrans, parCn)
        End Sub

        ''' <summary>
        ''' The entry's vouchers take the budget kind of their main record.
        ''' </summary>
        Public Sub UpdateAcvBgtKindSetByActPayVisa1(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            ExecSql("Update actPayVisa1 Set acvBgtKind=(Select M.acmBgtKind From actMain M Where M.acmYear=actPayVisa1.acmYear And M.acmNo=actPayVisa1.acmNo) Where " & KeyWhere,
                    KeyParams(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1), Nothing, parTrans, parCn)
        End Sub

        Private Const KeyWhere As String = "acmYear=@acmYear And acmNo=@acmNo And acpPayYear=@acpPayYear And acpPayNo=@acpPayNo And acpPayNo1=@acpPayNo1"

        Private Function KeyParams(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer) As SqlParameter()
            Return {NewParam("@acmYear", parAcmYear), NewParam("@acmNo", parAcmNo), NewParam("@acpPayYear", parAcpPayYear), NewParam("@acpPayNo", parAcpPayNo), NewParam("@acpPayNo1", parAcpPayNo1)}
        End Function

        Private Function NewParam(ByVal parName As String, ByVal parValue As Object) As SqlParameter
            Return New SqlParameter(parName, If(parValue, DBNull.Value))
        End Function

        ''' <summary>A date parameter: a Date, a Gregorian or Taiwan-calendar (113/12/15) text, or NULL for an empty text.</summary>
        Private Function DateParam(ByVal parName As String, ByVal parDate As Object) As SqlParameter
            Dim objParam As New SqlParameter(parName, SqlDbType.DateTime)
            Dim strDate As String = Trim(parDate & "")
            If TypeOf parDate Is Date Then
                objParam.Value = parDate
            ElseIf strDate = "" Then
                objParam.Value = DBNull.Value
            Else
                If strDate.IndexOf("/") < 4 Then strDate = WebDateFun.StrToDate(strDate)
                objParam.Value = CDate(strDate)
            End If
            Return objParam
        End Function

        ''' <summary>
        ''' Runs the statement on the caller's command, or a command on the caller's connection and
        ''' transaction; with none of them, in a transaction of its own, committed here.
        ''' </summary>
        Private Sub ExecSql(ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter), ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection)
            Dim bolSelfConn As Boolean = BaseFun.ChecMSDbCon(parSqlCm, parTrans, parCn)
            Dim objCm As SqlCommand = parSqlCm
            If objCm Is Nothing Then objCm = New SqlCommand("", If(parCn, parTrans.Connection), parTrans)
            Try
                objCm.CommandText = parSql
                objCm.Parameters.Clear()
                objCm.Parameters.AddRange(parParams.ToArray())
                objCm.ExecuteNonQuery()
                If bolSelfConn Then parTrans.Commit()
            Catch
                If bolSelfConn Then parTrans.Rollback()
                Throw
            Finally
                If Not objCm Is parSqlCm Then objCm.Dispose()
                If bolSelfConn Then
                    parTrans.Dispose()
                    parSqlCm.Dispose()
                    MsDbFun.CloseConn(parCn)
                End If
            End Try
        End Sub

    End Module
End Namespace
