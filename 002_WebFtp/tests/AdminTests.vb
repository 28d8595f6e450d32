Imports System.IO
Imports System.Text.RegularExpressions
Imports WebFtp

''' <summary>
''' The back office (Admin.aspx) through the served site, then the rules beneath it. Each test puts
''' back what it changes, since the site is shared.
''' </summary>
Public Class AdminTests
    ''' <summary>
    ''' The refusal text that Message reads after a failed sign-in, compared by equality, so it must
    ''' match the site's wording character for character.
    ''' </summary>
    Private Const Refused As String = "驗證失敗，無法登入，請重新輸入帳號密碼!!"
    ''' <summary>
    ''' The range message for a port that is not a whole number; the settings port and the site port
    ''' both answer with it, so two tests share it.
    ''' </summary>
    Private Const NotAPort As String = "值需為 1~65535 範圍間的整數值"

    ''' <summary>The text of AppHelper.Msgbox on the last page, shown by ucCopyright.</summary>
    Private Shared Function Message(ByVal b As Browser) As String
        ' Message captures what follows the &nbsp; after the opening tag of the systemMsg element,
        ' lazily up to the first " <img". On a page with no message the group is empty, so Message
        ' gives "" rather than failing.
        Return Regex.Match(b.Html, "id='systemMsg'[^>]*>&nbsp;(.*?) <img").Groups(1).Value
    End Function

    Private Shared Function SignedIn(ByVal b As Browser) As Boolean
        ' The signed-in view is told apart by the Panel1 id; the login form lacks it, as the
        ' refused sign-in below shows.
        Return b.Html.Contains("id=""Panel1""")
    End Function

    ''' <summary>
    ''' Each call makes a new Browser with its own cookies, so every helper gives a separate
    ''' session. The empty default password is the one that signs in while no Password row is
    ''' stored.
    ''' </summary>
    Private Shared Function Admin(Optional ByVal password As String = "") As Browser
        Dim b As New Browser()
        ' SignIn ends on a fresh GET of Admin.aspx, so Fields already holds the first view's
        ' inputs for the next Post.
        b.SignIn("Admin.aspx", password)
        Return b
    End Function

    <Fact>
    Public Sub SignInRefusesAWrongUserAndTheMenuOpensEachView()
        Dim b As New Browser()
        ' Post reads the form action and the hidden fields from the last page, so a GET must come
        ' first.
        b.Get("Admin.aspx")
        b.Post("UcLogin1$btnLogin", Browser.Form("UcLogin1$txtUsername", "guest", "UcLogin1$txtPassword", ""))
        Assert.Equal(Refused, Message(b))
        Assert.False(SignedIn(b))
        b.SignIn("Admin.aspx")
        Assert.True(SignedIn(b))
        ' Each entry is a button name and an id prefix that the opened view must contain, split on
        ' the space.
        For Each view In {"btn02 UcTitle1_", "btn03 UcMessage1_", "btn04 UcLogViewer1_", "btn01 UcConfig1_"}
            b.PostBack(view.Split(" "c)(0))
            Assert.Contains(view.Split(" "c)(1), b.Html)
        Next
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndShownAgainAndNonNumbersAreRefused()
        Dim b = Admin()
        Dim changes = Browser.Form("UcConfig1$ddlShowIpAddr", "False", "UcConfig1$txtM_Port", "2121", "UcConfig1$ddlM_PASV", "False",
                           "UcConfig1$ddlM_MsgLevel", "1", "UcConfig1$txtMaxSize", "8192", "UcConfig1$txtAllowEdit", "txt,log",
                           "UcConfig1$txtUsername", "boss")
        ' The current values of the same keys are kept for the Finally block; b.Fields throws if a
        ' key is not on the page.
        Dim old = changes.ToDictionary(Function(p) p.Key, Function(p) b.Fields(p.Key))
        Try
            ' Only the bad port is changed; every other field goes back with the value the page
            ' showed.
            b.Post("UcConfig1$btnSave", Browser.Form("UcConfig1$txtM_Port", "p21"))
            Assert.Equal(NotAPort, Message(b))
            b.Post("UcConfig1$btnSave", Browser.Form("UcConfig1$txtMaxSize", "4MB"))
            Assert.Equal("值需為 1~102400 範圍間的整數值", Message(b))
            b.Post("UcConfig1$btnSave", changes)
            ' AllowAny is saved by its own auto post-back and not by btnSave, so it is set,
            ' checked and restored apart from the other settings.
            b.PostBack("UcConfig1$rbAllowAny", Browser.Form("UcConfig1$rbAllowAny", "False"))
            ' A fresh GET shows that the values come back from storage and not from the posted
            ' form.
            b.Get("Admin.aspx")
            For Each pair In changes
                Assert.Equal(pair.Value, b.Fields(pair.Key))
            Next
            Assert.Equal("False", b.Fields("UcConfig1$rbAllowAny"))
            ' The saved size is also written into web.config as maxRequestLength.
            Assert.Contains("maxRequestLength=""8192""", File.ReadAllText(Path.Combine(Browser.SiteDir, "web.config")))
        Finally
            ' A fresh page gives the form's hidden fields, so the old values post back onto a
            ' current form.
            b.Get("Admin.aspx")
            b.Post("UcConfig1$btnSave", old)
            b.PostBack("UcConfig1$rbAllowAny", Browser.Form("UcConfig1$rbAllowAny", "True"))
        End Try
    End Sub

    <Fact>
    Public Sub AWebConfigThatCannotBeSavedShowsWhy()
        Dim b = Admin(), webConfig = Path.Combine(Browser.SiteDir, "web.config")
        ' chattr +i marks web.config immutable, so the save cannot write it. WaitForExit makes
        ' sure the flag is set before the post.
        Diagnostics.Process.Start("chattr", "+i " & webConfig).WaitForExit()
        Try
            b.Post("UcConfig1$btnSave", Browser.Form("UcConfig1$txtMaxSize", "2048"))
            Assert.Contains("web.config", Message(b))
        Finally
            Diagnostics.Process.Start("chattr", "-i " & webConfig).WaitForExit()
            ' Config runs inside the test process, so UseSite first points it at the served copy's
            ' folder; then any MaxSize row is dropped so the default applies again.
            Browser.UseSite()
            Config.Delete("MaxSize")
        End Try
    End Sub

    <Fact>
    Public Sub ANewPasswordIsStoredHashedAndThenNeededToSignIn()
        Dim b = Admin()
        Try
            b.Post("UcConfig1$btnSave", Browser.Form("UcConfig1$txtPassword", "s3cret"))
            ' After the save, the box shows 40 upper-case hex digits, not the plain text.
            Assert.Matches("^[0-9A-F]{40}$", b.Fields("UcConfig1$txtPassword"))
            ' A second browser has no session, so the stored password is what decides its sign-in.
            Dim other As New Browser()
            other.Get("Admin.aspx")
            other.Post("UcLogin1$btnLogin", Browser.Form("UcLogin1$txtUsername", "admin", "UcLogin1$txtPassword", ""))
            Assert.Equal(Refused, Message(other))
            other.SignIn("Admin.aspx", "s3cret")
            Assert.True(SignedIn(other))
        Finally
            ' The page stores the hash of an empty password; the row goes, to leave no password.
            b.Get("Admin.aspx")
            b.Post("UcConfig1$btnSave", Browser.Form("UcConfig1$txtPassword", ""))
            Browser.UseSite()
            Config.Delete("Password")
        End Try
        ' With the row gone, the empty password signs in again, which proves the cleanup worked.
        Assert.True(SignedIn(Admin()))
    End Sub

    ''' <summary>The row of the grid that shows this site name, or -1, and its field prefix.</summary>
    Private Shared Function SiteRow(ByVal b As Browser, ByVal name As String, ByRef prefix As String) As Integer
        ' Every row has an editable site-name box. Group 1 is its name up to and including the
        ' last $, which, followed by another box's suffix, names that box in the same row.
        Dim rows = Regex.Matches(b.Html, "<input[^>]*name=""([^""]*\$)txEditSiteName""[^>]*>").Cast(Of Match)().ToList()
        ' The closing quote is part of the match, so a row named "Admin test 2" does not match
        ' "Admin test". Worked case: if the second box holds the name, i is 1 and prefix is that
        ' box's name without txEditSiteName.
        Dim i = rows.FindIndex(Function(m) m.Value.Contains("value=""" & name & """"))
        If i >= 0 Then prefix = rows(i).Groups(1).Value
        Return i
    End Function

    <Fact>
    Public Sub ASiteIsAddedUpdatedAndDeleted()
        Dim b = Admin(), prefix = ""
        ' With the address given, "p21" fails the port check.
        b.Post("UcConfig1$btnAdd", Browser.Form("UcConfig1$txSiteUrl", "ftp.example", "UcConfig1$txSitePort", "p21"))
        Assert.Equal(NotAPort, Message(b))
        ' With a valid port and an empty address, the address message is shown.
        b.Post("UcConfig1$btnAdd", Browser.Form("UcConfig1$txSiteUrl", "", "UcConfig1$txSitePort", "21"))
        Assert.Equal("請設定站台位址", Message(b))
        b.Post("UcConfig1$btnAdd", Browser.Form("UcConfig1$txSiteName", "Admin test", "UcConfig1$txSiteUrl", "ftp.example", "UcConfig1$txSitePort", "2121"))
        Assert.Equal("新增成功!!", Message(b))
        Try
            Dim row = SiteRow(b, "Admin test", prefix)
            Assert.Equal("ftp.example", b.Fields(prefix & "txEditSiteUrl"))
            ' The Select command with the row's index posts the edited boxes, and the page answers
            ' with the update message. The test relies on the grid's row index matching the
            ' input's position that SiteRow returned.
            b.PostBack("UcConfig1$GridView1", Browser.Form("__EVENTARGUMENT", "Select$" & row, prefix & "txEditSiteUrl", "ftp2.example", prefix & "txEditSitePort", "2200"))
            Assert.Equal("更新成功!!", Message(b))
            ' The row is found again after reloading, so the asserts read stored values.
            b.Get("Admin.aspx")
            row = SiteRow(b, "Admin test", prefix)
            Assert.Equal("ftp2.example", b.Fields(prefix & "txEditSiteUrl"))
            Assert.Equal("2200", b.Fields(prefix & "txEditSitePort"))
            b.PostBack("UcConfig1$GridView1", Browser.Form("__EVENTARGUMENT", "Delete$" & row))
            Assert.Equal("刪除成功!!", Message(b))
            ' SiteRow gives -1 on the page the delete leaves.
            Assert.Equal(-1, SiteRow(b, "Admin test", prefix))
        Finally
            b.Get("Admin.aspx")
            ' The row is looked up again because the index may have shifted. Deleting only when it
            ' is found leaves no test site behind if an assert failed midway.
            Dim row = SiteRow(b, "Admin test", prefix)
            If row >= 0 Then b.PostBack("UcConfig1$GridView1", Browser.Form("__EVENTARGUMENT", "Delete$" & row))
        End Try
    End Sub

    ''' <summary>ucTitle or ucMessage: both texts saved to App_Data and shown again.</summary>
    Private Shared Sub BothTextsAreSavedAndShownAgain(ByVal button As String, ByVal kind As String)
        ' For kind "Title", uc is "UcTitle1$", tw is "UcTitle1$twTitle" and en is
        ' "UcTitle1$enTitle".
        Dim uc = "Uc" & kind & "1$", tw = uc & "tw" & kind, en = uc & "en" & kind
        Dim b = Admin()
        ' The two boxes exist only once the view is open, so the button is clicked before Fields
        ' is read.
        b.PostBack(button)
        Dim old = Browser.Form(tw, b.Fields(tw), en, b.Fields(en))
        Try
            b.Post(uc & "btnSave", Browser.Form(tw, "測試" & kind, en, "Test " & kind))
            Assert.Equal("修改成功!!", Message(b))
            Dim data = Path.Combine(Browser.SiteDir, "App_Data")
            ' The tw box is saved to App_Data/tw.<kind>.txt and the en box to App_Data/<kind>.txt;
            ' for Title these are tw.Title.txt and Title.txt.
            Assert.Equal("測試" & kind, File.ReadAllText(Path.Combine(data, "tw." & kind & ".txt")))
            Assert.Equal("Test " & kind, File.ReadAllText(Path.Combine(data, kind & ".txt")))
            b.Get("Admin.aspx")
            b.PostBack(button)
            Assert.Equal("測試" & kind, b.Fields(tw))
            Assert.Equal("Test " & kind, b.Fields(en))
        Finally
            ' The page is still this view, so the old texts post back through the same form.
            b.Post(uc & "btnSave", old)
        End Try
    End Sub

    <Fact>
    Public Sub PortalTitlesAreSavedAndShownAgain()
        BothTextsAreSavedAndShownAgain("btn02", "Title")
    End Sub

    <Fact>
    Public Sub PortalMessagesAreSavedAndShownAgain()
        BothTextsAreSavedAndShownAgain("btn03", "Message")
    End Sub

    <Fact>
    Public Sub ConfigGivesItsDefaultsUntilAValueIsSavedAndOnceItIsDeleted()
        ' Config runs in-process, so it is pointed at the served copy first.
        Browser.UseSite()
        Try
            Config.Delete("m_Port")
            ' With no row stored, GetValue gives the built-in defaults: "21" for the port and
            ' "admin" for the user name.
            Assert.Equal("21", Config.GetValue("m_Port"))
            Assert.Equal("admin", Config.GetValue("Username"))
            Config.Modify("m_Port", "2121")
            Assert.Equal("2121", Config.GetValue("m_Port"))
            ' The update binds the value before the key, by position.
            Config.Modify("m_Port", "2222")
            ' A read that fails throws and leaves no default in the cache.
            Dim data = Path.Combine(Browser.SiteDir, "App_Data", "Info.dat"), saved = File.ReadAllBytes(data)
            ' The store is overwritten with bytes it cannot read; the saved bytes are written back
            ' in the Finally block whatever the assert does.
            File.WriteAllText(data, "unreadable")
            Try
                Assert.ThrowsAny(Of Exception)(Function() Config.GetValue("m_Port"))
            Finally
                File.WriteAllBytes(data, saved)
            End Try
            ' The value from before the failed read comes back, which shows that the failure
            ' cached no default.
            Assert.Equal("2222", Config.GetValue("m_Port"))
            ' Delete drops the cached value.
            Config.Delete("m_Port")
            Assert.Equal("21", Config.GetValue("m_Port"))
        Finally
            ' Deleting again leaves the default in place for other tests, even if an assert above
            ' failed.
            Config.Delete("m_Port")
        End Try
    End Sub

    <Fact>
    Public Sub OnlyAWholeEntryOfAllowEditMakesAFileEditable()
        Browser.UseSite()
        ' The default list is the starting point; the checks below run against it.
        Assert.Equal("txt,htm,html", Config.GetValue("AllowEdit"))
        ' The match is on the whole last extension, ignoring case: ".TXT" of notes.tar.TXT is
        ' accepted; "ht", a prefix of htm, and "xhtml", which contains html, are not; a name with
        ' no extension is not.
        Assert.True(ConfigHelper.IsAllowEdit("index.htm"))
        Assert.True(ConfigHelper.IsAllowEdit("notes.tar.TXT"))
        Assert.False(ConfigHelper.IsAllowEdit("index.ht"))
        Assert.False(ConfigHelper.IsAllowEdit("index.xhtml"))
        Assert.False(ConfigHelper.IsAllowEdit("README"))
    End Sub

    ''' <summary>
    ''' A bare subclass gives the test a DAL instance on which to call ToSQL.
    ''' </summary>
    Private Class SqlText
        Inherits DAL
    End Class

    <Fact>
    Public Sub ToSqlWritesNullNumbersAndQuotedText()
        Dim sql As New SqlText()
        ' Empty text becomes the SQL word Null, text doubles its single quotes inside quotes, a
        ' number passes through, and text that is not a number throws.
        Assert.Equal("Null", sql.ToSQL("", DAL.sType.Number))
        Assert.Equal("'it''s'", sql.ToSQL("it's", DAL.sType.CString))
        Assert.Equal("12.5", sql.ToSQL("12.5", DAL.sType.Number))
        Assert.Throws(Of InvalidCastException)(Function() sql.ToSQL("12a", DAL.sType.Number))
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' Under de-DE the comma is the decimal mark, so "1,5" reads as 1.5 and is still
            ' written with a dot. The thread's culture is restored so that later tests on the same
            ' thread are not affected.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Assert.Equal("1.5", sql.ToSQL("1,5", DAL.sType.Number))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class
