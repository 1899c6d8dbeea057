Imports System.Configuration

''' <summary>
''' Stand-in for the larger system's sign-in page: that page fills the session with the year and
''' the login user. Here every new session gets those values from Web.config's appSettings.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        For Each strKey As String In New String() {"LoginUserNo", "LoginUserName", "LoginDepNo", "LoginDepName", _
                                                   "LoginTeamNo", "LoginTeamName", "LoginUserLevel"}
            Session(strKey) = ConfigurationManager.AppSettings(strKey)
        Next
        Dim strYear As String = ConfigurationManager.AppSettings("Default_Year")
        Session("Default_Year") = If(strYear = "", Date.Today.Year - 1911, CInt(strYear))
    End Sub
End Class
