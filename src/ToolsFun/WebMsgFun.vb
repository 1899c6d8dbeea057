Imports System.Web
Imports System.Web.UI

Namespace Global.ToolsFun
    Public Module WebMsgFun

        ''' <summary>
        ''' Shows the message to the user as an alert when the current page renders.
        ''' </summary>
        Public Sub Show(ByVal parMsg As String)
            Dim objPage As Page = TryCast(HttpContext.Current.Handler, Page)
            If objPage Is Nothing Then Exit Sub
            objPage.ClientScript.RegisterStartupScript(GetType(WebMsgFun), "WebMsgFun" & Guid.NewGuid().ToString("N"),
                "alert('" & HttpUtility.JavaScriptStringEncode(parMsg & "") & "');", True)
        End Sub

    End Module
End Namespace
