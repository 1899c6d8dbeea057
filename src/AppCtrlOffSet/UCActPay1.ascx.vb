Namespace Global.AppCtrlOffSet
    ''' <summary>
    ''' The selected payment's own panel (actPay), loaded from ~/AppCtrls/CtrlsPay/UCActPay.ascx.
    ''' </summary>
    Public Class UCActPay1
        Inherits System.Web.UI.UserControl
    End Class
End Namespace
