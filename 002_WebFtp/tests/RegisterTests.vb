Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Registration (register.aspx) against the licence-service stand-in of the test site, which
''' answers HelloWorld and refuses every registration.
''' </summary>
Public Class RegisterTests
    Private Const Serial As String = "WF123-ABCDE-FGHIJ-KLMNO-PQRST"

    ''' <summary>The served site's Info.dat, through the program's own data layer.</summary>
    Private Shared Function SiteData() As MyDAL
        Browser.UseSite()
        Return New MyDAL()
    End Function

    Private Shared Function SignedIn() As Browser
        Dim browser As New Browser()
        ' Each call signs in with a fresh Browser, so no test shares session or form state with
        ' another, and the page is already register.aspx afterwards.
        browser.SignIn("register.aspx")
        Return browser
    End Function

    Private Shared Function Boxes(ByVal serial As String) As Dictionary(Of String, String)
        ' The five dash-separated groups fill TextBox1 to TextBox5. A shorter last group still
        ' fills all five, so "WF123-ABCDE-FGHIJ-KLMNO-PQR" sets TextBox5 to "PQR". Fewer than five
        ' groups would throw in parts(i).
        Dim parts = serial.Split("-"c)
        Return Enumerable.Range(0, 5).ToDictionary(Function(i) "TextBox" & (i + 1), Function(i) parts(i))
    End Function

    Private Shared Function TabClass(ByVal browser As Browser, ByVal id As String) As String
        ' Reads the class attribute of the anchor with that id. When no anchor matches,
        ' Groups(1).Value is "", so a missing tab fails the equality checks.
        Return Regex.Match(browser.Html, "<a id=""" & id & """ class=""([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub SignedInPageShowsThisHostsHashAndItsTabsSwitch()
        ' Without signing in, the page shows the login form and no registration button.
        Dim anonymous As New Browser()
        anonymous.Get("register.aspx")
        Assert.Contains("UcLogin1$txtUsername", anonymous.Html)
        Assert.DoesNotContain("btnFstReg", anonymous.Html)

        Dim browser = SignedIn()
        Assert.Matches("Hash1：[0-9A-F]{40}<", browser.Html)
        Assert.DoesNotContain("systemMsg", browser.Html)
        ' Posting back either tab link gives that link register_tab_this and the other
        ' register_tab_other. The second round checks that the switch also goes back.
        browser.PostBack("LinkButton2")
        Assert.Equal("register_tab_other", TabClass(browser, "LinkButton1"))
        Assert.Equal("register_tab_this", TabClass(browser, "LinkButton2"))
        browser.PostBack("LinkButton1")
        Assert.Equal("register_tab_this", TabClass(browser, "LinkButton1"))
        Assert.Equal("register_tab_other", TabClass(browser, "LinkButton2"))
    End Sub

    <Fact>
    Public Sub OnlineRegistrationOfASerialOrOfTheFreeEditionShowsTheServicesRefusal()
        Dim browser = SignedIn()
        ' The serial goes in lowercase but is expected in upper case in the refusal, so the page
        ' reports it upper-cased.
        browser.Post("btnFstReg", Boxes(Serial.ToLower()))
        Assert.Contains("序號 " & Serial & " 註冊失敗", browser.Html)
        ' After a refusal, the online button comes back disabled and nothing on the page leads to
        ' Default.aspx.
        Assert.Matches("<input [^>]*name=""btnFstReg""[^>]*disabled", browser.Html)
        Assert.DoesNotContain("Default.aspx", browser.Html)

        Dim free = SignedIn()
        ' The second edition item, value "00", drops the serial boxes. btnFstReg is then posted
        ' with no fields, and the page reports the refusal for the fixed serial.
        free.PostBack("rblVersion$1", New Dictionary(Of String, String) From {{"rblVersion", "00"}})
        Assert.DoesNotContain("TextBox1", free.Html)
        free.Post("btnFstReg")
        Assert.Contains("序號 00000-00000-00000-00000-00000 註冊失敗", free.Html)
        ' A refusal stores nothing, and Default.aspx sends a user who is still unregistered back
        ' to register.aspx.
        Assert.Equal(0, SiteData().ExecuteGetTable("Select * from RegData").Rows.Count)
        free.Get("Default.aspx")
        Assert.EndsWith("/register.aspx", free.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ShortSerialAndWrongAuthorisationCodeAreRefused()
        Dim browser = SignedIn()
        browser.Post("btnFstReg", Boxes("WF123-ABCDE-FGHIJ-KLMNO-PQR"))
        Assert.Contains("請填入正確序號!!", browser.Html)
        Dim manual = Boxes(Serial)
        ' A 40-character code that does not belong to the serial is refused by the manual button,
        ' and RegData stays empty.
        manual("txtHash2") = New String("A"c, 40)
        browser.Post("btnStnReg", manual)
        Assert.Contains("請檢查序號及授權碼是否正確!!", browser.Html)
        Assert.Equal(0, SiteData().ExecuteGetTable("Select * from RegData").Rows.Count)
    End Sub

    ''' <summary>RegData as the daily check at a restart of the site leaves one stored row.</summary>
    Private Shared Function RegDataAfterDailyCheck(ByVal serialNo As String, ByVal hash1 As String) As DataTable
        Dim stamp = Path.Combine(Browser.SiteDir, "App_Data", "TimeStamp.txt")
        Dim data = SiteData()
        ' A first request starts the application so that Info.dat and RegData exist before the
        ' insert.
        Call New Browser().Get("Error.aspx")
        Dim params As New ArrayList From {New Object() {"@sn", serialNo}, New Object() {"@Hash1", hash1}, New Object() {"@Hash2", "stored"}}
        data.ExecuteNonQuery("Insert into RegData(SerialNo,Hash1,Hash2) values(@sn,@Hash1,@Hash2)", params, 1, Nothing)
        Try
            ' Deleting the stamp and then waiting for it to reappear is how the loop knows the
            ' restarted application has run its daily check.
            File.Delete(stamp)
            Call New Browser().Get("Restart.aspx")
            ' Up to 60 requests, half a second apart, give the restart about 30 seconds.
            For i = 1 To 60
                Call New Browser().Get("Error.aspx")
                If File.Exists(stamp) Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Assert.True(File.Exists(stamp))
            Return data.ExecuteGetTable("Select Hash2 from RegData")
        Finally
            ' RegData is cleared whether or not the check succeeded, so later tests that expect an
            ' empty table are unaffected.
            data.ExecuteNonQuery("Delete from RegData")
        End Try
    End Function

    <Fact>
    Public Sub DailyCheckAtApplicationStartStoresTheServicesAnswer()
        ' Hash2 was inserted as "stored". Reading "" afterwards shows that the check wrote the
        ' service's answer over it.
        Assert.Equal("", RegDataAfterDailyCheck(Serial, "").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DailyCheckAtApplicationStartDropsAFreeRegistrationOfAnotherHost()
        ' A free registration whose Hash1 is not this host's is deleted rather than updated.
        Assert.Equal(0, RegDataAfterDailyCheck("00000-00000-00000-00000-00000", "another-host").Rows.Count)
    End Sub
End Class
