Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Drives the served test site as a browser does: GET a page, then POST its form back with the
''' hidden fields, the fields the test sets and the cookies. The site's address is WEBFTP_URL, its
''' served folder WEBFTP_SITE.
''' </summary>
Public Class Browser
    Public Shared ReadOnly Site As String = Environment.GetEnvironmentVariable("WEBFTP_URL")
    Public Shared ReadOnly SiteDir As String = Environment.GetEnvironmentVariable("WEBFTP_SITE")
    Public ReadOnly Cookies As New CookieContainer()
    Public Language As String = "en-US"
    ''' <summary>The last page's body, address and form fields (name to value).</summary>
    Public Html As String
    Public Url As Uri
    Public Fields As New Dictionary(Of String, String)

    Public Function [Get](ByVal path As String) As String
        Return Send(New Uri(New Uri(Site), path), Nothing)
    End Function

    ''' <summary>
    ''' Posts the last page's form back: changes set (or, with Nothing, remove) fields first, then
    ''' the button is added by name, as a click sends it. An empty button posts no button.
    ''' </summary>
    Public Function Post(ByVal button As String, Optional ByVal changes As Dictionary(Of String, String) = Nothing) As String
        Dim form As New Dictionary(Of String, String)(Fields)
        If changes IsNot Nothing Then
            For Each pair In changes
                If pair.Value Is Nothing Then form.Remove(pair.Key) Else form(pair.Key) = pair.Value
            Next
        End If
        If button <> "" Then form(button) = "x"
        Dim body = String.Join("&", form.Select(Function(p) Uri.EscapeDataString(p.Key) & "=" & Uri.EscapeDataString(p.Value)))
        Dim action = Regex.Match(Html, "<form[^>]*action=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
        Return Send(New Uri(Url, WebUtility.HtmlDecode(action)), body)
    End Function

    ''' <summary>Posts back as a link button or an auto-post-back control does.</summary>
    Public Function PostBack(ByVal target As String, Optional ByVal changes As Dictionary(Of String, String) = Nothing) As String
        Dim all As New Dictionary(Of String, String) From {{"__EVENTTARGET", target}, {"__EVENTARGUMENT", ""}}
        If changes IsNot Nothing Then
            For Each pair In changes
                all(pair.Key) = pair.Value
            Next
        End If
        Return Post("", all)
    End Function

    Private Function Send(ByVal address As Uri, ByVal body As String) As String
        Dim request = CType(WebRequest.Create(address), HttpWebRequest)
        request.CookieContainer = Cookies
        request.Headers("Accept-Language") = Language
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes = Encoding.UTF8.GetBytes(body)
            Using stream = request.GetRequestStream()
                stream.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            Url = response.ResponseUri
            ContentType = response.ContentType
            ContentDisposition = response.Headers("Content-Disposition")
            Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                Html = reader.ReadToEnd()
            End Using
        End Using
        ReadFields()
        Return Html
    End Function

    Public ContentType As String
    Public ContentDisposition As String

    Private Sub ReadFields()
        Fields = New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attribute(input.Value, "name"), type = Attribute(input.Value, "type").ToLower()
            If name = "" OrElse type = "submit" OrElse type = "image" OrElse type = "button" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not input.Value.Contains("checked") Then Continue For
            Fields(name) = If((type = "checkbox") AndAlso Attribute(input.Value, "value") = "", "on", Attribute(input.Value, "value"))
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Fields(Attribute(area.Groups(1).Value, "name")) = WebUtility.HtmlDecode(area.Groups(2).Value.TrimStart(ChrW(13), ChrW(10)))
        Next
        For Each sel As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim options = Regex.Matches(sel.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase).Cast(Of Match)().ToList()
            Dim chosen = options.FirstOrDefault(Function(o) o.Value.Contains("selected"))
            If chosen Is Nothing Then chosen = options.FirstOrDefault()
            If chosen IsNot Nothing Then Fields(Attribute(sel.Groups(1).Value, "name")) = Attribute(chosen.Value, "value")
        Next
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value)
    End Function

    ''' <summary>Form fields from name, value pairs; a value of Nothing removes the field.</summary>
    Public Shared Function Form(ByVal ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    ''' <summary>The site's own code called in the test process reads the served copy's folder.</summary>
    Public Shared Sub UseSite()
        AppDomain.CurrentDomain.SetData(".appPath", SiteDir & "/")
    End Sub

    ''' <summary>Signs in on a page that holds ucLogin as UcLogin1, then loads the page again.</summary>
    Public Function SignIn(ByVal path As String, Optional ByVal password As String = "") As String
        [Get](path)
        Post("UcLogin1$btnLogin", Form("UcLogin1$txtUsername", "admin", "UcLogin1$txtPassword", password))
        Return [Get](path)
    End Function

    ''' <summary>The text of the element with this id, tags removed.</summary>
    Public Function Text(ByVal id As String) As String
        Dim m = Regex.Match(Html, "<(\w+)[^>]*\sid=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        Return WebUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "<[^>]*>", "")).Trim()
    End Function
End Class
