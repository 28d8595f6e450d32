Imports System.IO

Public Class StartTests
    <Fact>
    Public Sub FirstRequestCreatesTheAppDataFiles()
        Dim browser As New Browser()
        ' The first request starts the application, which writes every App_Data file checked
        ' below.
        browser.Get("Error.aspx")
        Dim data = Path.Combine(Browser.SiteDir, "App_Data")
        Assert.Equal("Web FTP Portal", File.ReadAllText(Path.Combine(data, "Title.txt")))
        Assert.Contains("FTP", File.ReadAllText(Path.Combine(data, "tw.Message.txt")))
        Assert.True(File.Exists(Path.Combine(data, "Message.txt")))
        Assert.True(File.Exists(Path.Combine(data, "tw.Title.txt")))
        Assert.True(File.Exists(Path.Combine(data, "Info.dat")))
        ' The file holds a tick count, and the Date built from it must fall within the last hour.
        Dim stamp = New Date(CLng(File.ReadAllText(Path.Combine(data, "TimeStamp.txt"))))
        Assert.InRange(stamp, Now.AddHours(-1), Now)
    End Sub

    <Fact>
    Public Sub ErrorPageWithNoErrorShowsTheUnknownErrorInTheBrowsersLanguage()
        Dim english As New Browser()
        english.Get("Error.aspx")
        Assert.Equal("An unknown error has occurred. Please sign in again.", english.Text("lblError"))

        ' With Language set to zh-TW, the same page shows its message in Chinese; with no language
        ' set, it is in English.
        Dim chinese As New Browser() With {.Language = "zh-TW,zh;q=0.9"}
        chinese.Get("Error.aspx")
        Assert.Equal("發生未知的錯誤，請重新登入。", chinese.Text("lblError"))
    End Sub
End Class
