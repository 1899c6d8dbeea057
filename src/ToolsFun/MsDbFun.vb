Imports System.Configuration
Imports System.Data.SqlClient

Namespace Global.ToolsFun
    ''' <summary>
    ''' Connections and queries on the accounting database, whose connection string is the
    ''' "DBConn" entry of Web.config.
    ''' </summary>
    Public Module MsDbFun

        Public Function NewConn() As SqlConnection
            Return New SqlConnection(ConfigurationManager.ConnectionStrings("DBConn").ConnectionString)
        End Function

        ''' <summary>
        ''' Runs the query on the given connection and transaction, or on a connection of its own
        ''' when none is given. parTimeout -1 keeps the command's default timeout.
        ''' </summary>
        Public Function GetDbTable(ByVal parSql As String, Optional ByVal parParams As SqlParameter() = Nothing, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing, Optional ByVal parTimeout As Integer = -1) As DataTable
            Dim cn As SqlConnection = parCn
            If cn Is Nothing AndAlso Not parTrans Is Nothing Then cn = parTrans.Connection
            Dim bolSelfConn As Boolean = cn Is Nothing
            If bolSelfConn Then cn = NewConn()
            Try
                If cn.State <> ConnectionState.Open Then cn.Open()
                Using cm As New SqlCommand(parSql, cn, parTrans)
                    If parTimeout >= 0 Then cm.CommandTimeout = parTimeout
                    If Not parParams Is Nothing Then cm.Parameters.AddRange(parParams)
                    Dim dt As New DataTable
                    Using da As New SqlDataAdapter(cm)
                        da.Fill(dt)
                    End Using
                    cm.Parameters.Clear()
                    Return dt
                End Using
            Finally
                If bolSelfConn Then CloseConn(cn)
            End Try
        End Function

        Public Sub CloseConn(ByVal parCn As SqlConnection)
            If parCn Is Nothing Then Exit Sub
            parCn.Close()
            parCn.Dispose()
        End Sub

    End Module
End Namespace
