Imports System.Data.SqlClient

' Plain stand-ins for panels of the larger system. FrmOffSetV1 declares them (objCtrl3,
' objCtrl5, objCtrl7) but loads none of them, so each stays Nothing and every call on it is
' guarded. They have no markup and no fields, so they hold no data of their own: SaveData has
' nothing to write and CancelData nothing to drop.
Namespace Global.AppCtrls
    Public Class UCPayDtlProd
        Inherits System.Web.UI.UserControl

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            '無輸入欄位,無資料可存(見檔頭)
        End Sub

        Public Sub CancelData()
            '無輸入欄位,無資料可重讀(見檔頭)
        End Sub
    End Class

    Public Class UCActPayProd
        Inherits System.Web.UI.UserControl

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            '無輸入欄位,無資料可存(見檔頭)
        End Sub
    End Class
End Namespace

Namespace Global.AppCtrlGrpItem
    Public Class CtrlPayGrpItemData
        Inherits System.Web.UI.UserControl

        Public Sub SaveData(Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            '無輸入欄位,無資料可存(見檔頭)
        End Sub

        Public Sub CancelData()
            '無輸入欄位,無資料可重讀(見檔頭)
        End Sub
    End Class
End Namespace
