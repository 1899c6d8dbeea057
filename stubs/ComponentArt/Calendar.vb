' Stand-in for the commercial ComponentArt.Web.UI.Calendar control, which no package registry
' serves. FrmOffSetV1 declares UCDate and UCPassDate of this type and calls no member on them,
' so this is a plain web control that renders nothing of its own.
Namespace Global.ComponentArt.Web.UI
    Public Class Calendar
        Inherits System.Web.UI.WebControls.WebControl
    End Class
End Namespace
