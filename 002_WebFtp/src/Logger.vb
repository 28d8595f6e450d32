Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web

''' <summary>
''' Drop-down that fills itself during Init with every file matching *.log in the App_Data\Logs
''' folder: the item text is the bare file name and the value is the full path. MapPath(".")
''' resolves against the current request's folder, not the application root. Directory.GetFiles
''' throws if that folder does not exist.
''' </summary>
Public Class LogDbDropdownlist
    Inherits DropDownList
    Private Sub LogDbDropdownlist_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Dim sLogsDB, sFileName, sShortName As String
        sLogsDB = HttpContext.Current.Server.MapPath(".") & "\App_Data\Logs"
        For Each sFileName In Directory.GetFiles(sLogsDB, "*.log")
            sShortName = Path.GetFileName(sFileName)
            Items.Add(New ListItem(sShortName, sFileName))
        Next
    End Sub
End Class
''' <summary>
''' Records site, user and IP rows in the SystemLog table of a database file under App_Data\Logs,
''' and can read, filter or archive that table. strConn is not declared here; it comes from DAL and
''' is set by MyNew before any query runs.
''' </summary>
Public Class Logger
    Inherits DAL
    Dim SiteUrl, Username, IpAddress As String
    Dim strLogin As String = ""
    Dim strPassword As String = ""
    Dim FullDBPath As String
    ''' <summary>
    ''' Constructor used for writing entries: it keeps the three values that SaveLog inserts and
    ''' binds to System.log under the application root.
    ''' </summary>
    Public Sub New(ByVal SiteUrl As String, ByVal Username As String, ByVal IpAddress As String)
        Me.SiteUrl = SiteUrl
        Me.Username = Username
        Me.IpAddress = IpAddress
        MyNew(HttpRuntime.AppDomainAppPath, "System.log")
    End Sub
    Public Sub New(ByVal sDBPath As String, ByVal DbName As String)
        MyNew(sDBPath, DbName)
    End Sub
    ''' <summary>
    ''' MyNew appends App_Data\Logs\ directly to sDBPath, so sDBPath must already end with a path
    ''' separator.
    ''' </summary>
    Public Sub MyNew(ByVal sDBPath As String, ByVal DbName As String)
        FullDBPath = sDBPath & "App_Data\Logs\" & DbName
        If Not IO.File.Exists(FullDBPath) Then
            ' When the log file is missing, the WebFtp assembly's embedded resource
            ' WebFtp._System.log is copied byte for byte to create it. If that resource is absent,
            ' no file is created but the connection string is still set.
            Dim nAsm As Reflection.Assembly = _
               Reflection.Assembly.Load("WebFtp")
            Dim resStream As Stream = _
               nAsm.GetManifestResourceStream("WebFtp._System.log")
            If Not resStream Is Nothing Then
                Dim b(resStream.Length - 1) As Byte
                resStream.Read(b, 0, b.Length)
                resStream.Close()
                Dim outStream As IO.Stream = IO.File.Create(FullDBPath)
                outStream.Write(b, 0, b.Length)
                outStream.Close()
            End If
        End If
        ' The login and password fields are empty strings, so the database is opened without
        ' credentials.
        strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
             FullDBPath & ";Jet OLEDB:Database Password=" & strPassword & _
              ";User ID=" & strLogin
    End Sub
    ''' <summary>
    ''' Renames the current log file to a timestamped archive name in the same folder and returns
    ''' the archive's full path. A later Logger for the same name then recreates the file from the
    ''' embedded template.
    ''' </summary>
    Public Function SaveAndCreateNewLog() As String
        Dim NewName As String
        Dim fmt As String

        fmt = "WebLog.{0}{1}{2}{3}{4}{5}Arc.log"
        ' Each part after the year is zero-padded by taking Right(2) of "0" plus the number, e.g.
        ' month 3 gives "03" and 11 gives "011", which becomes "11".
        NewName = String.Format(fmt, Year(Now), Right(String.Format("0{0}", Month(Now)), 2), Right(String.Format("0{0}", Day(Now)), 2), Right(String.Format("0{0}", Hour(Now)), 2), Right(String.Format("0{0}", Minute(Now)), 2), Right(String.Format("0{0}", Second(Now)), 2))
        ' RenameFile takes only a new file name, so the file stays in its folder; it throws if an
        ' archive with the same second-resolution name already exists.
        My.Computer.FileSystem.RenameFile(FullDBPath, NewName)
        ' Rebuilds the archive path from the text of FullDBPath before its last backslash plus the
        ' new name.
        Return String.Format("{0}\{1}", FullDBPath.Remove(FullDBPath.LastIndexOf("\")), NewName)
    End Function
    ''' <summary>
    ''' Reads the earliest and latest CreateDate in one row, formatted as short dates in the current
    ''' culture. On an empty table the aggregates come back null, so the dates format as empty text.
    ''' </summary>
    Public Function GetLogRange() As String
        Dim sRange As String = ""
        Dim rdr As OleDbDataReader = ExecuteReader("Select Min(CreateDate),Max(CreateDate) from SystemLog")
        If rdr.Read Then
            sRange = String.Format("紀錄區間 : {0:d}~{1:d}", rdr(0), rdr(1))
        End If
        rdr.Close()
        Return sRange
    End Function
    Public Function GetLogView() As DataView
        Return ExecuteGetTable("Select * from SystemLog Order by Num").DefaultView
    End Function
    ''' <summary>
    ''' column is used as the select list, and WhereAndSort is appended as-is after the table name
    ''' for any WHERE or ORDER BY clause.
    ''' </summary>
    Public Function GetLogView(ByVal column As String, Optional ByVal WhereAndSort As String = "") As DataView
        Return ExecuteGetTable(String.Format("Select {0} from SystemLog {1}", column, WhereAndSort)).DefaultView
    End Function
    Public Sub SaveLog()
        ExecDatabase()
    End Sub
    ''' <summary>
    ''' Opens its own connection, inserts one SystemLog row from the constructor's values, and
    ''' closes the connection in Finally. Exceptions are caught and not rethrown, so SaveLog gives
    ''' callers no sign of failure.
    ''' </summary>
    Function ExecDatabase() As Integer
        Dim Num As Integer = 0
        Dim con As New OleDbConnection(strConn)
        Try
            Dim sSql As String
            Dim al As ArrayList
            sSql = "Insert into SystemLog([SiteUrl],[username],[IpAddress]) values(@SiteUrl,@username,@IpAddress)"
            al = New ArrayList
            con.Open()
            ' Each parameter is passed as a two-element array of name and value.
            al.Add(New Object(1) {"@SiteUrl", SiteUrl})
            al.Add(New Object(1) {"@username", Username})
            al.Add(New Object(1) {"@IpAddress", IpAddress})
            ExecuteNonQuery(con, sSql, al)
        Catch ex As Exception
        Finally
            con.Close()
            con = Nothing
        End Try
        Return Num
    End Function
End Class
