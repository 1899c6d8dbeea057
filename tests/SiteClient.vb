Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports ToolsFun

''' <summary>
''' A browser for the tests: one session's cookies, GET a page, post it back with its hidden
''' fields and the named fields changed, as the page's own form would.
''' </summary>
Public Class SiteClient
    ''' <summary>
    ''' SITE_URL overrides the default local address; the value is shared by every client.
    ''' </summary>
    Public Shared BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' Each client has one container, so all its requests carry the same session cookie.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer
    Public Url As String
    Public Html As String

    ''' <summary>
    ''' Url is set before sending so a later PostBack resolves the form's action against it.
    ''' </summary>
    Public Function GetPage(ByVal path As String) As String
        Url = BaseUrl & path
        Return Send(Url, Nothing)
    End Function

    ''' <summary>
    ''' Posts the current page back: every input and selected option as the form holds it, then
    ''' the given fields over them. A button goes in as a field with its own value; a control
    ''' that posts by script goes in as __EVENTTARGET.
    ''' </summary>
    Public Function PostBack(ByVal fields As Dictionary(Of String, String), Optional ByVal uncheck As String() = Nothing) As String
        ' The form is rebuilt from Html on each call, so a PostBack always posts the page last
        ' received.
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim tag As String = m.Value
            Dim name As String = Attr(tag, "name"), type As String = LCase(Attr(tag, "type"))
            ' Buttons are left out, so only the one named in fields counts as clicked, as a
            ' browser sends just the pressed button.
            If name = "" OrElse type = "submit" OrElse type = "button" OrElse type = "image" Then Continue For
            ' Unticked boxes and unchosen radios are omitted, as a browser omits them.
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(tag, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            If Regex.IsMatch(tag, "\bdisabled\b", RegexOptions.IgnoreCase) Then Continue For
            ' A checkbox with no value posts "on"; other values are decoded from their HTML
            ' escapes.
            form(name) = If(type = "checkbox" AndAlso Attr(tag, "value") = "", "on", WebUtility.HtmlDecode(Attr(tag, "value")))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name As String = Attr(m.Groups(1).Value, "name")
            If name = "" OrElse Regex.IsMatch(m.Groups(1).Value, "\bdisabled\b", RegexOptions.IgnoreCase) Then Continue For
            Dim opts As MatchCollection = Regex.Matches(m.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            If opts.Count = 0 Then Continue For
            ' When no option is marked selected, the first one is posted; when several are, the
            ' last one wins.
            Dim chosen As String = opts(0).Value
            For Each o As Match In opts
                If Regex.IsMatch(o.Value, "\bselected\b", RegexOptions.IgnoreCase) Then chosen = o.Value
            Next
            form(name) = WebUtility.HtmlDecode(Attr(chosen, "value"))
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            form(Attr(m.Groups(1).Value, "name")) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' Removal comes before fields are applied, so a name given in both ends up with the value
        ' from fields.
        If Not uncheck Is Nothing Then
            For Each name As String In uncheck
                form.Remove(name)
            Next
        End If
        ' An empty __EVENTTARGET means no script postback unless fields names a control.
        If Not form.ContainsKey("__EVENTTARGET") Then form("__EVENTTARGET") = ""
        For Each kv In fields
            form(kv.Key) = kv.Value
        Next
        Dim body As New StringBuilder
        For Each kv In form
            ' Keys and values are percent-encoded and joined with &, as
            ' application/x-www-form-urlencoded expects.
            If body.Length > 0 Then body.Append("&")
            body.Append(Uri.EscapeDataString(kv.Key)).Append("=").Append(Uri.EscapeDataString(kv.Value))
        Next
        ' A relative action resolves against the current Url, and an empty one gives that Url
        ' itself.
        Dim action As String = Regex.Match(Html, "<form\b[^>]*action=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
        Return Send(New Uri(New Uri(Url), WebUtility.HtmlDecode(action)).ToString(), body.ToString())
    End Function

    ''' <summary>The text of the control with that id (a text box's value, a label's text).</summary>
    Public Function ValueOf(ByVal id As String) As String
        ' Inputs are tried first, then the inner text of a span or textarea; an id found in
        ' neither gives "".
        Dim m As Match = Regex.Match(Html, "<input\b[^>]*\bid=""" & id & """[^>]*>", RegexOptions.IgnoreCase)
        If m.Success Then Return WebUtility.HtmlDecode(Attr(m.Value, "value"))
        m = Regex.Match(Html, "<(span|textarea)\b[^>]*\bid=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return WebUtility.HtmlDecode(m.Groups(2).Value)
    End Function

    Private Function Send(ByVal target As String, ByVal body As String) As String
        Dim req As HttpWebRequest = CType(WebRequest.Create(target), HttpWebRequest)
        req.CookieContainer = cookies
        req.AllowAutoRedirect = True
        ' A body makes the request a POST; Nothing keeps it a GET.
        If body IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            Using s = req.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Try
            Using resp = req.GetResponse(), r As New IO.StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                ' Url follows redirects, so the next PostBack resolves against the page actually
                ' shown.
                Url = resp.ResponseUri.ToString()
                Html = r.ReadToEnd()
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Using r As New IO.StreamReader(ex.Response.GetResponseStream())
                Throw New Exception("HTTP error from " & target & ": " & r.ReadToEnd())
            End Using
        End Try
        Return Html
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        ' Returns the double-quoted value of the first matching attribute, or "" when there is
        ' none.
        Return Regex.Match(tag, "\b" & name & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
    End Function

    ''' <summary>Runs a statement on the test database through the program's own connection.</summary>
    Public Shared Function Sql(ByVal text As String, ParamArray values As Object()) As DataTable
        Dim ps As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            ' Values bind to @p0, @p1 … in argument order, and Nothing becomes DBNull.
            ps.Add(New SqlParameter("@p" & i, If(values(i), DBNull.Value)))
        Next
        Return MsDbFun.GetDbTable(text, ps.ToArray())
    End Function
End Class
