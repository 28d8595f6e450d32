' Shows a log picked in LogDbDropdownlist1 as a paged grid and lets the user archive, compact or
' export it. On every request, PreRender builds a Logger from the application path and the
' selected item's text, filters its DataView with FormatRowFilter, binds the grid, and then fills
' the footer filter dropdowns through FillFilterList. The dropdown's value is used as the log's
' file path, and its text is used as the Logger's log name. Export reuses FormatRowFilter, so it
' writes the same rows the filter selects. Compact_MDB does the compaction for both the archive
' button and the compact button.
Imports System.Data
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Text

Public Class ucLogViewer
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Each posted field that is not empty adds "And field='value' " with single quotes doubled. A
    ''' missing field gives Nothing, which VB compares equal to "", so it is skipped. Example:
    ''' SiteUrl "a'b" and username "x" give " SiteUrl='a''b' And username='x' ". No posted fields
    ''' gives "", which means no filtering.
    ''' </summary>
    Function FormatRowFilter() As String
        Dim value As String
        Dim filter As String = ""
        value = Request.Form.Item("SiteUrl")
        If value <> "" Then filter &= String.Format("And SiteUrl='{0}' ", value.Replace("'", "''"))
        value = Request.Form.Item("username")
        If value <> "" Then filter &= String.Format("And username='{0}' ", value.Replace("'", "''"))
        value = Request.Form.Item("IpAddress")
        If value <> "" Then filter &= String.Format("And IpAddress='{0}' ", value.Replace("'", "''"))
        value = Request.Form.Item("CreateDate")
        If value <> "" Then filter &= String.Format("And CreateDate='#{0}#' ", value.Replace("'", "''"))

        ' Removes the first "And" and leaves the leading space in place.
        If filter <> "" Then filter = filter.Substring(3)
        Return filter
    End Function
    ''' <summary>
    ''' Zero maps to an empty string, so a zero size shows as blank instead of a formatted size.
    ''' </summary>
    Function FormatSize(ByVal size As Long) As String
        If size = 0 Then Return ""
        Return AppHelper.DisplayFileSize(size)
    End Function
    ''' <summary>
    ''' Runs after the click and paging handlers, so the grid binds with any new page index and with
    ''' the state of files those handlers changed. It exits without binding when no log is chosen or
    ''' the file is missing.
    ''' </summary>
    Private Sub LogViewer_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If LogDbDropdownlist1.SelectedValue = "" Then Exit Sub
        Dim f = New FileInfo(LogDbDropdownlist1.SelectedValue)
        If Not f.Exists Then Exit Sub

        litSize.Text = AppHelper.DisplayFileSize(f.Length)
        Dim ds As DataView
        Dim log = New Logger(Web.HttpRuntime.AppDomainAppPath, LogDbDropdownlist1.SelectedItem.Text)
        litLogRange.Text = log.GetLogRange
        ds = log.GetLogView
        ' When the filter matches nothing, it is cleared, so the whole log shows alongside the
        ' message instead of an empty grid.
        ds.RowFilter = FormatRowFilter()
        If ds.Count = 0 Then
            ds.RowFilter = ""
            AppHelper.Msgbox("查不到符合此條件的Log!!", True)
        End If

        ' The page size comes from ddlPageSize's string value, which is converted implicitly to
        ' Integer.
        MyGridView1.PageSize = ddlPageSize.SelectedValue
        MyGridView1.DataSource = ds
        MyGridView1.DataBind()
        ' FillFilterList finds its dropdowns in the footer row, so they are filled only when the
        ' grid produced one.
        If MyGridView1.FooterRow IsNot Nothing Then
            FillFilterList(log, "SiteUrl")
            FillFilterList(log, "username")
            FillFilterList(log, "IpAddress")
            FillFilterList(log, "CreateDate")
        End If

        ' The count is taken after any reset, so it reports all rows when the filter matched none.
        If ds IsNot Nothing Then litRowCount.Text = String.Format("共<span>{0}</span>筆紀錄", ds.Count)
    End Sub
    ''' <summary>
    ''' Fills the footer dropdown named "ddl" plus key with a blank entry followed by every distinct
    ''' value of that column. The posted value for the key is reselected, so the current filter
    ''' stays shown after a round trip. A posted value that is not in the list makes SelectedValue
    ''' throw.
    ''' </summary>
    Sub FillFilterList(ByRef log As Logger, ByVal key As String)
        Dim values As DataView = log.GetLogView(String.Format("distinct {0}", key), "")
        Dim list As DropDownList = CType(MyGridView1.FooterRow.FindControl(String.Format("ddl{0}", key)), DropDownList)
        list.Items.Add("") '空
        Dim i As Integer
        For i = 0 To values.Count - 1
            list.Items.Add(New ListItem(values(i)(0), values(i)(0)))
        Next
        ' The client changevalue function receives the column name and the chosen value.
        list.Attributes.Add("onchange", String.Format("changevalue('{0}',this.value)", key))

        Dim defaultValue As String = Request.Form.Item(key)
        If defaultValue <> "" Then
            list.SelectedValue = defaultValue
        End If
    End Sub
    ''' <summary>
    ''' Only records the new index; the rebind in PreRender applies it.
    ''' </summary>
    Private Sub MyGridView_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles MyGridView1.PageIndexChanging
        Dim grid As MyGridView = CType(sender, MyGridView)
        grid.PageIndex = e.NewPageIndex
    End Sub

    ''' <summary>
    ''' Returns early with a message when App_Data\Logs\System.log is absent. The path returned by
    ''' SaveAndCreateNewLog is what gets compacted.
    ''' </summary>
    Protected Sub btnSaveDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveDB.Click
        If Not System.IO.File.Exists(Web.HttpRuntime.AppDomainAppPath & "App_Data\Logs\System.log") Then
            AppHelper.Msgbox("沒有 Log 檔可以封存 !", True)
            Exit Sub
        End If
        Dim log = New Logger(Web.HttpRuntime.AppDomainAppPath, "System.log")
        If Compact_MDB(log.SaveAndCreateNewLog()) Then
            AppHelper.Msgbox("封存完成 !", True)
        End If
    End Sub
    Protected Sub btnCompact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCompact.Click
        If Compact_MDB(LogDbDropdownlist1.SelectedValue) Then
            AppHelper.Msgbox("壓縮完成 !", True)
        End If
    End Sub

    ''' <summary>
    ''' Compacts a Jet database into a new temporary file through late-bound JRO, then swaps it in
    ''' under the original name. Returns True only when every step succeeds. On any exception it
    ''' shows the message and returns the default False.
    ''' </summary>
    Private Function Compact_MDB(ByVal strFile As String) As Boolean
        Try
            Dim oJRO As Object, vArgs() As Object

            Dim strFormat As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}"
            ' GetTempFileName creates the .tmp file, so changing the extension gives a path that
            ' does not exist yet, which CompactDatabase needs as its target. The .tmp file goes
            ' once the compacted copy is in place.
            Dim tmpFile As String = Path.GetTempFileName
            Dim tmpDataFile As String = tmpFile.Replace(".tmp", ".log")

            vArgs = New Object() {String.Format(strFormat, strFile), _
                          String.Format(strFormat, tmpDataFile)}
            oJRO = CreateObject("JRO.JetEngine")
            oJRO.GetType.InvokeMember("CompactDatabase", System.Reflection.BindingFlags.InvokeMethod, Nothing, oJRO, vArgs)

            ' The original must go first, because File.Move fails when the target already exists.
            File.Delete(strFile)
            File.Move(tmpDataFile, strFile)
            File.Delete(tmpFile)

            If System.Runtime.InteropServices.Marshal.IsComObject(oJRO) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oJRO)
            oJRO = Nothing
            Compact_MDB = True
        Catch ex As Exception
            AppHelper.Msgbox(ex.Message, False)
        End Try
    End Function
    Private Sub MyGridView_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles MyGridView1.RowCreated
        ' RowIndex counts data rows from zero, so the second, fourth and later alternate rows get
        ' the even class.
        If e.Row.RowType = DataControlRowType.DataRow AndAlso e.Row.RowIndex Mod 2 = 1 Then
            e.Row.Attributes.Add("class", "log_tr_even")
        End If
    End Sub

    ''' <summary>
    ''' Unlike PreRender, this does not clear a filter that matches nothing, so such an export holds
    ''' only the header row. Cell values are HTML-encoded.
    ''' </summary>
    Protected Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim log As New Logger(Web.HttpRuntime.AppDomainAppPath, LogDbDropdownlist1.SelectedItem.Text)
        Dim ds = log.GetLogView

        ds.RowFilter = FormatRowFilter()

        Dim sb As New System.Text.StringBuilder()
        sb.Append("<Table border=1>")
        sb.Append("<TR><TD>Num</TD><TD>時間</TD><TD>站台</TD><TD>帳號</TD><TD>來源</TD></TR>")
        For i = 0 To ds.Count - 1
            sb.Append("<TR>")
            sb.AppendFormat("<TD>{0}</TD>", Server.HtmlEncode(Convert.ToString(ds(i).Item("Num"))))
            sb.AppendFormat("<TD>{0}</TD>", Server.HtmlEncode(Convert.ToString(ds(i).Item("CreateTime"))))
            sb.AppendFormat("<TD>{0}</TD>", Server.HtmlEncode(Convert.ToString(ds(i).Item("SiteUrl"))))
            sb.AppendFormat("<TD>{0}</TD>", Server.HtmlEncode(Convert.ToString(ds(i).Item("username"))))
            sb.AppendFormat("<TD>{0}</TD>", Server.HtmlEncode(Convert.ToString(ds(i).Item("IpAddress"))))
            sb.Append("</TR>")
        Next
        sb.Append("</Table>")

        ' The download is named after the selected file with ".xls" added. Response.End stops the
        ' rest of the page, so only the table is sent.
        Dim f = New FileInfo(LogDbDropdownlist1.SelectedValue)
        Response.Clear()
        Response.Buffer = True
        Response.AddHeader("Content-Disposition", "attachment;filename=" & f.Name & ".xls")
        Response.ContentType = "text/vnd.ms-excel"
        Response.Write(sb.ToString())
        Response.End()
    End Sub

End Class
