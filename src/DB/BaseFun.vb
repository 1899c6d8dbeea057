Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.BaseSql.DAT
    Public Module BaseFun

        ''' <summary>
        ''' Where the caller has no command, transaction and connection (all Nothing), opens a
        ''' connection, begins a transaction, makes a command on it and returns True: the caller
        ''' then commits or rolls back and disposes them. Otherwise leaves them as they are and
        ''' returns False.
        ''' </summary>
        Public Function ChecMSDbCon(ByRef parSqlCm As SqlCommand, ByRef parTrans As SqlTransaction, ByRef parCn As SqlConnection) As Boolean
            If Not (parSqlCm Is Nothing AndAlso parTrans Is Nothing AndAlso parCn Is Nothing) Then Return False
            parCn = MsDbFun.NewConn()
            parCn.Open()
            parTrans = parCn.BeginTransaction()
            parSqlCm = parCn.CreateCommand()
            parSqlCm.Transaction = parTrans
            Return True
        End Function

    End Module
End Namespace
