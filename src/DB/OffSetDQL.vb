Imports System.Data.SqlClient

Namespace Global.DB.OffSet.DAT
    ''' <summary>
    ''' Queries of the payments (actPay, alias P) and their entries (actPay1, alias P1).
    ''' </summary>
    Public Module DQL

        Public Function GetActPayDT2(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcpPayMonth As Integer, ByVal parWorkDepCode As String, ByVal parBgtDepCode As String, ByVal parAcmWordNum As String, ByVal parAcmKidNum As String, ByVal parAcmKidNumNot As String, ByVal parSMonth As Integer, ByVal parEMonth As Integer, ByVal parAcvPrePayFlag As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetActPay1DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcpPayMonth As Integer, ByVal parWorkDepCode As String, ByVal parBgtDepCode As String, ByVal parAcmWordNum As String, ByVal parAcmKidNum As String, ByVal parSMonth As Integer, ByVal parEMonth As Integer, ByVal parAcvPrePayFlag As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAllPayNo1ValDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection) As DataTable
            Throw New NotImplementedException()
        End Function

    End Module
End Namespace
