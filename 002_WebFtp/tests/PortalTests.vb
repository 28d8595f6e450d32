Imports System.IO
Imports System.Net.Sockets
Imports Mono.Data.Sqlite

' The portal pages behind the licence check: a test sets the edition, Dispose removes it.
Public Class PortalTests
    Implements IDisposable

    ''' <summary>
    ''' The folder that the local FTP server serves; files written here show up in the listing.
    ''' </summary>
    Private Shared ReadOnly FtpDir As String = Environment.GetEnvironmentVariable("WEBFTP_FTP")
    ''' <summary>
    ''' Host and port in the one "host:port" form the server box takes; the port part is split off
    ''' where a site is added.
    ''' </summary>
    Private Shared ReadOnly FtpServer As String = "127.0.0.1:" & Environment.GetEnvironmentVariable("WEBFTP_FTP_PORT")

    Private Shared Sub SetEdition(ByVal v As String)
        ' The edition is site-wide, so any new browser can set it; Dispose clears it after every
        ' test.
        Call New Browser().Get("Edition.aspx?v=" & v)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetEdition("")
    End Sub

    Private Shared Function Login(ByVal b As Browser, ByVal fields As Dictionary(Of String, String)) As String
        ' The login form is loaded first so that the post carries its hidden fields; fields not
        ' passed keep the page's own values.
        b.Get("Default.aspx")
        Return b.Post("cmdLogin", fields)
    End Function

    Private Shared Function AppData(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(Browser.SiteDir, "App_Data", name))
    End Function

    Private Shared Function LastLogRow() As String
        Using con As New SqliteConnection("Data Source=" & Path.Combine(Browser.SiteDir, "App_Data", "Logs", "System.log"))
            con.Open()
            ' Reads the served log file directly and returns the newest row by Num as site, user
            ' and address joined by single spaces.
            Return New SqliteCommand("Select SiteUrl || ' ' || username || ' ' || IpAddress From SystemLog Order By Num Desc Limit 1", con).ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub TitleAndMessageFollowTheEditionAndTheLanguageButtons()
        Dim b As New Browser()
        b.Get("Default.aspx")
        ' With no edition set, the portal sends the visitor to the register page.
        Assert.Equal("/register.aspx", b.Url.AbsolutePath)

        SetEdition("2")
        b.Get("Default.aspx")
        Assert.Equal(AppData("Title.txt"), b.Text("MyTitle"))
        Assert.Equal(AppData("Message.txt"), b.Text("Message"))
        Assert.Contains("lang_en_c.gif", b.Html)
        ' An image button is clicked by posting its .x and .y coordinates, as a browser does.
        b.Post("", Browser.Form("btnTraditionalChinese.x", "1", "btnTraditionalChinese.y", "1"))
        b.Get("Default.aspx")
        Assert.Equal(AppData("tw.Title.txt"), b.Text("MyTitle"))
        Assert.Equal(AppData("tw.Message.txt"), b.Text("Message"))
        Assert.Contains("lang_ch_c.gif", b.Html)

        SetEdition("1")
        b.Get("Default.aspx")
        ' Edition 1 replaces the saved message with the edition's own text in the chosen language.
        Assert.Contains("個人版", b.Text("Message"))
        b.Post("", Browser.Form("btnEnglish.x", "1", "btnEnglish.y", "1"))
        b.Get("Default.aspx")
        Assert.Contains("Free version", b.Text("Message"))
    End Sub

    <Fact>
    Public Sub ServerBoxFollowsAllowAnyAndTheSites()
        Dim admin As New Browser(), b As New Browser()
        admin.SignIn("Admin.aspx")
        SetEdition("2")
        Try
            ' The site uses the local FTP server's port so that the login below can succeed.
            admin.Post("UcConfig1$btnAdd", Browser.Form("UcConfig1$txSiteName", "local", "UcConfig1$txSiteUrl", "127.0.0.1", "UcConfig1$txSitePort", FtpServer.Split(":"c)(1)))
            b.Get("Default.aspx")
            ' While AllowAny is on, the server is a free text box and no list is shown.
            Assert.Contains("name=""txtServer""", b.Html)
            Assert.DoesNotContain("ddlServer", b.Html)

            ' The target names the second radio of rbAllowAny, the one that turns it off.
            admin.PostBack("UcConfig1$rbAllowAny$1", Browser.Form("UcConfig1$rbAllowAny", "False"))
            ' With one site and AllowAny off, the login needs no server field and reaches the
            ' listing.
            Login(b, Browser.Form("txtUser", "webftp", "txtPass", "webftp"))
            Assert.Equal("/listview.aspx", b.Url.AbsolutePath)
            b.Get("Default.aspx")
            Assert.DoesNotContain("txtServer", b.Html)
            Assert.DoesNotContain("ddlServer", b.Html)

            admin.Post("UcConfig1$btnAdd", Browser.Form("UcConfig1$txSiteName", "other", "UcConfig1$txSiteUrl", "127.0.0.2", "UcConfig1$txSitePort", "21"))
            b.Get("Default.aspx")
            ' With two sites, the list shows them in the order they were added.
            Assert.Matches("<select name=""ddlServer""[^>]*>\s*<option[^>]*>local</option>\s*<option[^>]*>other</option>\s*</select>", b.Html)
        Finally
            admin.Get("Admin.aspx")
            ' Row 0 is deleted while the page still offers Delete$0, which removes every site in
            ' the grid, not only this test's.
            While admin.Html.Contains("Delete$0")
                admin.PostBack("UcConfig1$GridView1", Browser.Form("__EVENTARGUMENT", "Delete$0"))
            End While
            admin.PostBack("UcConfig1$rbAllowAny$0", Browser.Form("UcConfig1$rbAllowAny", "True"))
        End Try
    End Sub

    <Fact>
    Public Sub RememberMeFillsTheFormOnTheNextVisit()
        SetEdition("2")
        Dim b As New Browser()
        ' A Nothing value drops cbPASV from the post, as an unchecked box is left out. The login
        ' to port 1 fails, but the remembered values are still kept.
        Login(b, Browser.Form("txtServer", "127.0.0.1:1", "txtUser", "joe", "txtPass", "pw", "cbPASV", Nothing, "chkCookie", "on"))
        b.Get("Default.aspx")
        ' The next visit fills the server without its port, the user, and the unchecked PASV box.
        Assert.Equal("127.0.0.1", b.Fields("txtServer"))
        Assert.Equal("joe", b.Fields("txtUser"))
        Assert.False(b.Fields.ContainsKey("cbPASV"))
        Assert.True(b.Fields.ContainsKey("chkCookie"))

        ' Logging in without the remember box clears what was kept: the user comes back empty and
        ' PASV is checked again.
        b.Post("cmdLogin", Browser.Form("txtServer", "127.0.0.1:1", "chkCookie", Nothing))
        b.Get("Default.aspx")
        Assert.Equal("", b.Fields("txtUser"))
        Assert.True(b.Fields.ContainsKey("cbPASV"))
    End Sub

    <Fact>
    Public Sub AddressLineFollowsShowIpAddr()
        Dim admin As New Browser(), b As New Browser()
        admin.SignIn("Admin.aspx")
        ' An empty size box leaves MaxSize, and so web.config, as they are.
        Dim save = Sub(show As String) admin.Post("UcConfig1$btnSave", Browser.Form("UcConfig1$ddlShowIpAddr", show, "UcConfig1$txtMaxSize", ""))
        SetEdition("2")
        Try
            b.Get("Default.aspx")
            ' The browser runs on the same machine, so the address shown is the loopback address.
            Assert.Contains("You come from：<dd> 127.0.0.1", b.Html)
            save("False")
            b.Get("Default.aspx")
            Assert.DoesNotContain("You come from", b.Html)
        Finally
            save("True")
        End Try
    End Sub

    <Fact>
    Public Sub LoginListsTheFtpFolderWithIconsAndSizesAndLogsIt()
        Dim b As New Browser()
        SetEdition("2")
        b.Get("listview.aspx")
        ' Without a session server, listview redirects to Default.aspx.
        Assert.Equal("/Default.aspx", b.Url.AbsolutePath)

        ' 1536 zero bytes are listed as "1.50 KB", the three-byte file as "3 Bytes", and the
        ' folder with no size.
        File.WriteAllBytes(Path.Combine(FtpDir, "notes.txt"), New Byte(1535) {})
        File.WriteAllText(Path.Combine(FtpDir, "a.gif"), "abc")
        Directory.CreateDirectory(Path.Combine(FtpDir, "photos"))
        Dim icons = Path.Combine(Browser.SiteDir, "icons")
        Directory.CreateDirectory(icons)
        ' Only txt.gif is present, so notes.txt gets its own icon, a.gif falls back to
        ' fileicon.gif, and the folder shows foldericon.gif.
        File.WriteAllText(Path.Combine(icons, "txt.gif"), "")
        Try
            Login(b, Browser.Form("txtServer", FtpServer, "txtUser", "webftp", "txtPass", "webftp"))
            Assert.Equal("/listview.aspx", b.Url.AbsolutePath)
            Assert.Contains("<td><img src='icons/txt.gif'></td><td>notes.txt</td><td>1.50 KB</td>", b.Html)
            Assert.Contains("<td><img src='icons/fileicon.gif'></td><td>a.gif</td><td>3 Bytes</td>", b.Html)
            Assert.Contains("<td><img src='icons/foldericon.gif'></td><td>photos</td><td>&nbsp;</td>", b.Html)
            Assert.Equal(FtpServer & " webftp 127.0.0.1", LastLogRow())

            ' A wrong password draws a 530 reply, which listview turns into an FTP error carrying
            ' the server's status text.
            Login(b, Browser.Form("txtServer", FtpServer, "txtUser", "webftp", "txtPass", "wrong"))
            Assert.Equal("/Error.aspx", b.Url.AbsolutePath)
            Assert.StartsWith("The FTP server refused the request: 530", b.Text("lblError"))
        Finally
            Directory.Delete(icons, True)
        End Try
    End Sub

    <Fact>
    Public Sub LoginToAPortWhereNothingListensEndsOnTheSocketMessage()
        ' Port 0 lets the system choose a free port; stopping the listener leaves nothing
        ' listening there.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        SetEdition("1")
        Dim b As New Browser()
        ' Only the server is given, so the login goes out as anonymous, as the log row shows.
        Login(b, Browser.Form("txtServer", "127.0.0.1:" & port))
        Assert.Equal("/Error.aspx", b.Url.AbsolutePath)
        ' listview turns a failed connect into a socket error, which Error.aspx shows as its reach
        ' message.
        Assert.Equal("The FTP server could not be reached. Please check the address and port.", b.Text("lblError"))
        Assert.Equal("127.0.0.1:" & port & " anonymous 127.0.0.1", LastLogRow())
    End Sub

    <Fact>
    Public Sub GetStringTakesTheFirstBrowserLanguageWithAFileThenKeepsItInTheCookie()
        ' fr-FR has no language file but zh-TW does, so the first listed language that has a file
        ' is used.
        Dim b As New Browser() With {.Language = "fr-FR,zh-TW;q=0.8"}
        b.Get("Error.aspx")
        Assert.Equal("發生未知的錯誤，請重新登入。", b.Text("lblError"))
        b.Language = "en-US"
        ' The chosen language is kept in the cookie, so changing the header to en-US changes
        ' nothing.
        b.Get("Error.aspx")
        Assert.Equal("發生未知的錯誤，請重新登入。", b.Text("lblError"))

        Dim other As New Browser() With {.Language = "fr"}
        other.Get("Error.aspx")
        ' With no listed language that has a file, the English text is used.
        Assert.Equal("An unknown error has occurred. Please sign in again.", other.Text("lblError"))

        ' A cookie that names a language with no file gives way to the browser's language.
        Dim stale As New Browser() With {.Language = "zh-TW"}
        stale.Cookies.Add(New Uri(Browser.Site), New Net.Cookie("DefaultLanguage", "fr"))
        stale.Get("Error.aspx")
        Assert.Equal("發生未知的錯誤，請重新登入。", stale.Text("lblError"))
    End Sub

    <Fact>
    Public Sub GetStringGivesAMissingKeyBackAsItIs()
        Dim file = Path.Combine(Browser.SiteDir, "Language", "xx-yy.txt"), text = ""
        ' The file holds only a Login key, so any other key is missing from this table.
        IO.File.WriteAllText(file, "Login=x" & vbLf)
        Try
            ' The language table is cached until its folder changes: wait for the new file.
            For i = 1 To 20
                ' The header is upper case while the file name is lower case, so the name is
                ' matched without regard to case.
                Dim b As New Browser() With {.Language = "XX-YY"}
                b.Get("Error.aspx")
                text = b.Text("lblError")
                If text <> "An unknown error has occurred. Please sign in again." Then Exit For
                ' Retries for up to 20 times 250 ms, about five seconds, while the old cached
                ' table still answers.
                Threading.Thread.Sleep(250)
            Next
            ' The missing key comes back as its own name.
            Assert.Equal("DisplayUnknownException", text)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
