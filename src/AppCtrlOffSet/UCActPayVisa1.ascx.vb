Imports System.Data.SqlClient

Namespace Global.AppCtrlOffSet
    ''' <summary>
    ''' The vouchers (actPayVisa1) of the selected entry.
    ''' </summary>
    Public Class UCActPayVisa1
        Inherits System.Web.UI.UserControl

        Public bolExchNoFlag As Boolean
        Public strVisaMoneyLeftFlag As String

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Throw New NotImplementedException()
        End Sub

        Public Sub CancelData()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
