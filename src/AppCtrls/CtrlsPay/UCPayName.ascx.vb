Imports System.Data.SqlClient

Namespace Global.AppCtrls
    ''' <summary>
    ''' The payee of the selected entry.
    ''' </summary>
    Public Class UCPayName
        Inherits System.Web.UI.UserControl

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Throw New NotImplementedException()
        End Sub

        Public Sub CancelData()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
