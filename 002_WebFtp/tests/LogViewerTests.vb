Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The log viewer, the fifth view of Admin.aspx. Each test starts on an empty App_Data/Logs of the
''' served site and puts the folder back as it was when it ends.
''' </summary>
Public Class LogViewerTests
    Implements IDisposable
    ''' <summary>
    ''' Points at the served site's log folder, not at a copy.
    ''' </summary>
    Private ReadOnly Logs As String = Path.Combine(Browser.SiteDir, "App_Data", "Logs")
    Private ReadOnly Saved As Dictionary(Of String, Byte())
    Private ReadOnly View As New Browser()

    Public Sub New()
        ' The files are kept as path-to-bytes and then deleted, so each test starts on an empty
        ' folder. xUnit builds one instance per test, so this runs before each test.
        Saved = Directory.GetFiles(Logs).ToDictionary(Function(f) f, Function(f) File.ReadAllBytes(f))
        For Each f In Saved.Keys : File.Delete(f) : Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Everything the test created, such as a new System.log or an archive, is removed before
        ' the saved files are written back.
        For Each f In Directory.GetFiles(Logs) : File.Delete(f) : Next
        For Each pair In Saved : File.WriteAllBytes(pair.Key, pair.Value) : Next
    End Sub

    ''' <summary>
    ''' Writes the row that the portal login writes (Default.aspx.vb's cmdLogin_Click), through the
    ''' same Logger call; the portal page itself stays behind the licence check here.
    ''' </summary>
    Private Shared Sub Login(ByVal site As String, ByVal user As String, ByVal address As String)
        Browser.UseSite()
        ' Each call adds one row to the served copy's System.log; the tests count on exactly one
        ' row per call.
        Call New Logger(site, user, address).SaveLog()
    End Sub

    ''' <summary>Signs in, opens the log viewer and chooses the named log.</summary>
    Private Sub Open(ByVal log As String)
        View.SignIn("Admin.aspx")
        View.PostBack("btn04")
        ' The option's value is found from its shown text and is HTML-decoded before posting,
        ' because the regex takes the raw attribute.
        Dim value = Regex.Match(View.Html, "<option[^>]*value=""([^""]*)"">" & Regex.Escape(log) & "<").Groups(1).Value
        ' The drop-down posts back as its own target, with its field set to the chosen value.
        View.PostBack("UcLogViewer1$LogDbDropdownlist1", New Dictionary(Of String, String) From {{"UcLogViewer1$LogDbDropdownlist1", Net.WebUtility.HtmlDecode(value)}})
    End Sub

    Private Function Count() As Integer
        ' The count sits in a span inside the record-count text. If it is missing, the group is ""
        ' and CInt throws.
        Return CInt(Regex.Match(View.Html, "共<span>(\d+)</span>筆紀錄").Groups(1).Value)
    End Function

    ''' <summary>The Num column of the grid's rows on the page shown.</summary>
    Private Function Nums() As String
        ' Only rows whose first cell holds digits are kept, so the header row is skipped. The
        ' result is the Num values joined by commas, as in "11,12".
        Return String.Join(",", Regex.Matches(View.Html, "<tr[^>]*>\s*<td>(\d+)</td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
    End Function

    ''' <summary>Filters as a footer drop-down does: changevalue sets the field and submits.</summary>
    Private Function Filter(ByVal field As String, ByVal value As String) As String
        Assert.Contains(field, View.Fields.Keys)
        ' An empty button name posts the form as the footer script's submit does, with the one
        ' field changed.
        View.Post("", New Dictionary(Of String, String) From {{field, value}})
        Return Nums()
    End Function

    <Fact>
    Public Sub ViewerShowsSizeRangeAndCountAndPagesTheLog()
        ' Twelve rows at the default page size give ten on page one and two on page two.
        For i = 1 To 12 : Login("ftp.example:21", "user" & i, "127.0.0.1") : Next
        Open("System.log")
        Dim today = Date.Today.ToString("yyyy-MM-dd")
        Assert.Contains(String.Format("<td>{0}</td>", AppHelper.DisplayFileSize(New FileInfo(Path.Combine(Logs, "System.log")).Length)), View.Html)
        ' The range runs from the first row's date to the last; all rows are written today.
        Assert.Contains(String.Format("紀錄區間 : {0}~{0}", today), View.Html)
        Assert.Equal(12, Count())
        Assert.Equal("1,2,3,4,5,6,7,8,9,10", Nums())

        ' The page-2 link is found by its text "2", and its __doPostBack target is posted back.
        Dim pageTwo = Regex.Match(View.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">2</a>").Groups(1).Value
        View.PostBack(pageTwo)
        Assert.Equal("11,12", Nums())

        View.PostBack("UcLogViewer1$ddlPageSize", New Dictionary(Of String, String) From {{"UcLogViewer1$ddlPageSize", "20"}})
        ' A page size of 20 shows all twelve rows on one page.
        Assert.Equal(12, Nums().Split(","c).Length)
    End Sub

    <Fact>
    Public Sub FooterFiltersChooseRowsByEachFieldAndNoMatchShowsAllWithANotice()
        ' The first and third rows share the user; the second and third share the site and the
        ' address.
        Login("a.example:21", "o'neil", "10.0.0.1")
        Login("b.example:21", "bob", "10.0.0.2")
        Login("b.example:21", "o'neil", "10.0.0.2")
        Open("System.log")
        Assert.Contains("changevalue(&#39;username&#39;,this.value)", View.Html)

        ' A user name with an apostrophe still matches, and the option stays selected with its
        ' HTML-encoded value.
        Assert.Equal("1,3", Filter("username", "o'neil"))
        Assert.Contains("<option selected=""selected"" value=""o&#39;neil"">", View.Html)
        Assert.Equal("2,3", Filter("SiteUrl", "b.example:21"))
        Assert.Equal("1", Filter("IpAddress", "10.0.0.1"))
        ' The first non-empty option of the date list; all three rows share that day.
        Dim day = Regex.Match(View.Html, "ddlCreateDate[^>]*>\s*<option value="""">\s*</option>\s*<option value=""([^""]*)""").Groups(1).Value
        Assert.Equal("1,2,3", Filter("CreateDate", day))
        Assert.DoesNotContain("查不到符合此條件的Log!!", View.Html)

        ' No row has both this user and this address, so the grid falls back to every row and
        ' shows the no-match notice.
        View.Post("", New Dictionary(Of String, String) From {{"username", "bob"}, {"IpAddress", "10.0.0.1"}})
        Assert.Equal("1,2,3", Nums())
        Assert.Contains("查不到符合此條件的Log!!", View.Html)
    End Sub

    <Fact>
    Public Sub ExportSendsTheFilteredRowsAsAnXlsTable()
        Login("a.example:21", "ann", "10.0.0.1")
        Login("a.example:21", "bob", "10.0.0.2")
        Login("a.example:21", "ann", "10.0.0.3")
        Open("System.log")
        View.Post("UcLogViewer1$btnExport", New Dictionary(Of String, String) From {{"username", "ann"}})
        Assert.Equal("text/vnd.ms-excel", View.ContentType)
        Assert.Equal("attachment;filename=System.log.xls", View.ContentDisposition)
        Assert.StartsWith("<Table border=1><TR><TD>Num</TD>", View.Html)
        ' Three TR tags: the header and the two rows of the filtered user.
        Assert.Equal(3, Regex.Matches(View.Html, "<TR>").Count)
        Assert.Contains("<TD>10.0.0.3</TD>", View.Html)
        Assert.DoesNotContain("10.0.0.2", View.Html)
    End Sub

    <Fact>
    Public Sub ArchiveRenamesSystemLogCompactedAndTheNextLoginStartsANewOne()
        For i = 1 To 3 : Login("a.example:21", "user" & i, "10.0.0.1") : Next
        Open("System.log")
        View.Post("UcLogViewer1$btnSaveDB")
        Assert.Contains("封存完成 !", View.Html)
        Assert.False(File.Exists(Path.Combine(Logs, "System.log")))
        ' After archiving only one .log file is left, renamed WebLog.<14 digits>Arc.log.
        Dim archive = Path.GetFileName(Directory.GetFiles(Logs, "*.log").Single())
        Assert.Matches("^WebLog\.\d{14}Arc\.log$", archive)

        ' A second archive finds no System.log and says so; the list offers the archive only.
        View.Post("UcLogViewer1$btnSaveDB")
        Assert.Contains("沒有 Log 檔可以封存 !", View.Html)
        Assert.Contains(">" & archive & "</option>", View.Html)
        Assert.DoesNotContain(">System.log</option>", View.Html)

        ' The next login starts a new System.log with one row, while the archive keeps its three.
        Login("a.example:21", "next", "10.0.0.1")
        Open(archive)
        Assert.Equal(3, Count())
        Open("System.log")
        Assert.Equal(1, Count())
    End Sub

    <Fact>
    Public Sub CompactKeepsEveryRow()
        For i = 1 To 4 : Login("a.example:21", "user" & i, "10.0.0.1") : Next
        Open("System.log")
        View.Post("UcLogViewer1$btnCompact")
        Assert.Contains("壓縮完成 !", View.Html)
        Open("System.log")
        ' Compacting keeps all four rows and their numbers.
        Assert.Equal(4, Count())
        Assert.Equal("1,2,3,4", Nums())
    End Sub

    <Fact>
    Public Sub DisplayFileSizeShowsTheLargestUnitTheSizeExceeds()
        ' A size moves to the next unit only when it exceeds 1024 of the current one: 1024 stays
        ' "1024 bytes ", 1025 becomes "1 KB ", and 1536 gives "1.5 KB ". Each result ends in a
        ' space.
        Assert.Equal("1.5 KB ", AppHelper.DisplayFileSize(1536))
        Assert.Equal("0 bytes ", AppHelper.DisplayFileSize(0))
        Assert.Equal("1024 bytes ", AppHelper.DisplayFileSize(1024))
        Assert.Equal("1 KB ", AppHelper.DisplayFileSize(1025))
        Assert.Equal("1024 KB ", AppHelper.DisplayFileSize(1048576))
        Assert.Equal("1 MB ", AppHelper.DisplayFileSize(1048577))
        Assert.Equal("1024 MB ", AppHelper.DisplayFileSize(1073741824))
        Assert.Equal("1 GB ", AppHelper.DisplayFileSize(1073741825))
        Assert.Equal("1024 GB ", AppHelper.DisplayFileSize(1099511627776))
        Assert.Equal("1 TB ", AppHelper.DisplayFileSize(1099511627777))
    End Sub
End Class
