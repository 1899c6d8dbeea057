Imports System.Data.SqlClient

Namespace Global.DB.OffSet.DAT
    ''' <summary>
    ''' Writes to the payments' entries (actPay1), their vouchers (actPayVisa1) and the main
    ''' records, always on the caller's connection and transaction.
    ''' </summary>
    Public Module DML

        Public Sub InsertActPay1Data(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcpYear As Integer, ByVal parAcpWorkYear As Integer, ByVal parAcpWorkMonth As Integer, ByVal parAcpDate As String, ByVal parAcpWorkDate As String,
                                     ByVal parTeamNo As String, ByVal parDepNo As String, ByVal parEmpNo As String, ByVal parWorkUser As String, ByVal parAcpMoney As Double, ByVal parAcpMemo As String, ByVal parAcpGroupNo As String, ByVal parAcpReMark As String,
                                     ByVal parCreateUser As String, ByVal parCreateDate As Date, ByVal parModifyUser As String,
                                     ByVal parAcpPassFlag As String, ByVal parAcpPassDate As Date, ByVal parAcpPassMoney As Double, ByVal parModifyDate As Date, ByVal parAcpPassUser As String, ByVal parAcpPassBat As Integer,
                                     ByVal parAcpPassMemo As String, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection, ByVal parAcpSubMemo As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub UpdateAccPassFlag(ByVal parTable As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parPassFlag As String, ByVal parPassDate As String, ByVal parPassMoney As Double, ByVal parPassBat As Integer, ByVal parPassMemo As String, ByVal parPassUser As String, Optional ByVal parAcmNo1 As Integer = -1, Optional ByVal parAcpPayNo1 As Integer = -1, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Throw New NotImplementedException()
        End Sub

        Public Sub UpdateAcpUnitPassFlag(ByVal parTable As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parPassFlag As String, ByVal parPassDate As String, ByVal parPassUser As String, ByVal parAcmNo1 As Integer, ByVal parAcvNo As Integer, ByVal parAcvNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parPassMemo As String, ByVal parCn As SqlConnection, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction)
            Throw New NotImplementedException()
        End Sub

        Public Sub UpdateMyFinalFlag(ByVal parAcmYear As Integer, ByVal parAcmWordNum As String, ByVal parFlag As String, ByVal parPassDate As String, ByVal parPassUser As String, ByVal parStage As Integer, ByVal parSqlCm As SqlCommand, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            Throw New NotImplementedException()
        End Sub

        Public Sub AutoPassVisa(ByVal parAcmYear As Integer, ByVal parAcmWordNum As String, ByVal parAcmNo As String, ByVal parAcmNo1 As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parPassDate As String, ByVal parSqlCm As SqlCommand, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            Throw New NotImplementedException()
        End Sub

        Public Sub UpdateAcvBgtKindSetByActPayVisa1(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            Throw New NotImplementedException()
        End Sub

    End Module
End Namespace
