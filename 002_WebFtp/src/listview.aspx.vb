Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports SytaZo.Net

''' <summary>
''' Lists the folder that the FTP login kept in the session lands in.
''' </summary>
Public Class listview
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents gvFiles As System.Web.UI.WebControls.GridView

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("server") Is Nothing Then Response.Redirect("Default.aspx", True)

        Dim files As New DataTable
        files.Columns.Add("icon") : files.Columns.Add("name") : files.Columns.Add("size")
        Try
            Dim request As FtpWebRequest = WebRequest.Create(String.Format("ftp://{0}:{1}/", Session("server"), Session("m_Port")))
            request.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            request.Credentials = New NetworkCredential(CStr(Session("user")), CStr(Session("pass")))
            request.UsePassive = Session("pasv")
            Using reader As New StreamReader(request.GetResponse().GetResponseStream())
                Dim line As String = reader.ReadLine()
                Do While line IsNot Nothing
                    ' A Unix listing line: type and rights, links, owner, group, size, date in three parts, name.
                    Dim m As Match = Regex.Match(line, "^(.)\S*\s+\S+\s+\S+\s+\S+\s+(\d+)\s+\S+\s+\S+\s+\S+ (.+)$")
                    If m.Success Then
                        Dim name As String = m.Groups(3).Value
                        If m.Groups(1).Value = "d" Then
                            files.Rows.Add(FileHelper.SetFolderIcon(name, Server.MapPath(".")), name, "")
                        Else
                            files.Rows.Add(FileHelper.SetIcon(name, Server.MapPath(".")), name, FileHelper.BytesToText(m.Groups(2).Value))
                        End If
                    End If
                    line = reader.ReadLine()
                Loop
            End Using
        Catch ex As Exception
            ' Error.aspx tells errors by type: the framework wraps the socket error and the server's
            ' error reply in a WebException, and Mono gives a failed connect by its status alone.
            Dim web As WebException = TryCast(ex, WebException)
            Session("error") = ex
            If TypeOf ex.InnerException Is Sockets.SocketException Then
                Session("error") = ex.InnerException
            ElseIf web IsNot Nothing AndAlso web.Status = WebExceptionStatus.ConnectFailure Then
                Session("error") = New Sockets.SocketException(Sockets.SocketError.SocketError)
            ElseIf web IsNot Nothing AndAlso web.Status = WebExceptionStatus.ProtocolError Then
                Session("error") = New FTP.FtpGeneralException(CType(web.Response, FtpWebResponse).StatusDescription)
            End If
            Response.Redirect("Error.aspx", True)
        End Try

        gvFiles.Columns(1).HeaderText = AppHelper.GetString("FileName")
        gvFiles.Columns(2).HeaderText = AppHelper.GetString("FileSize")
        gvFiles.DataSource = files
        gvFiles.DataBind()
    End Sub
End Class
