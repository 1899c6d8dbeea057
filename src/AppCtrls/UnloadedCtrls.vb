Imports System.Data.SqlClient

' FrmOffSetV1 declares these panels (objCtrl3, objCtrl5, objCtrl7) but loads none of them, so
' each stays Nothing and every call on it is guarded. They have no markup.
Namespace Global.AppCtrls
    Public Class UCPayDtlProd
        Inherits System.Web.UI.UserControl

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Throw New NotImplementedException()
        End Sub

        Public Sub CancelData()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class UCActPayProd
        Inherits System.Web.UI.UserControl

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace

Namespace Global.AppCtrlGrpItem
    Public Class CtrlPayGrpItemData
        Inherits System.Web.UI.UserControl

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Throw New NotImplementedException()
        End Sub

        Public Sub CancelData()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
