Imports System.Web.UI.WebControls
Imports System.Data

Public Class ucConfig
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Created with the control, this data access object serves every database call here: reading
    ''' the Config table when saving, and the insert, delete and update statements on Sites.
    ''' </summary>
    Dim db As New MyDAL

    ''' <summary>
    ''' PreRender runs after the postback event handlers, so the fields always show what is stored
    ''' after any save. The site grid is re-bound on every request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        rbAllowAny.SelectedValue = Config.GetValue("AllowAny")
        ddlShowIpAddr.SelectedValue = Config.GetValue("ShowIpAddr")
        txtM_Port.Text = Config.GetValue("m_Port")
        ddlM_PASV.SelectedValue = Config.GetValue("m_PASV")
        ddlM_MsgLevel.SelectedValue = Config.GetValue("m_MsgLevel")

        txtMaxSize.Text = Config.GetValue("MaxSize")
        txtAllowEdit.Text = Config.GetValue("AllowEdit")

        txtUsername.Text = Config.GetValue("Username")
        ' The stored password is written as the field's value attribute rather than through Text.
        ' After a save, that stored value is the hash built in btnSave_Click.
        txtPassword.Attributes.Add("value", Config.GetValue("Password"))

        ' The new-site port is filled with the default port only on the first load, so a port the
        ' user typed survives postbacks.
        If Not IsPostBack Then
            txSitePort.Text = Config.GetValue("m_Port")
        End If

        Dim dv As DataView = MySites.GetSites.DefaultView
        GridView1.DataSource = dv
        GridView1.DataBind()

        ' The add-site panel appears only when there are no sites. For example, 0 rows makes it
        ' visible and 1 or more rows hides it.
        AddNewInfo.Visible = (dv.Count = 0)
    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            ' This builds a key/value lookup of the stored settings from the first two columns of
            ' Config. A duplicate key makes Hashtable.Add throw, which the Catch below reports.
            Dim dt As DataTable = db.ExecuteGetTable("Select * from Config")

            Dim stored As New Hashtable
            For i As Integer = 0 To dt.Rows.Count - 1
                stored.Add(dt.Rows(i).Item(0), dt.Rows(i).Item(1))
            Next

            ' Each setting is written only when it differs from the stored value, so untouched
            ' fields cause no writes.
            If ddlShowIpAddr.SelectedValue <> stored("ShowIpAddr") Then
                Config.Modify("ShowIpAddr", ddlShowIpAddr.SelectedValue)
            End If

            Dim number As Integer
            If txtM_Port.Text <> stored("m_Port") Then
                ' An out-of-range value such as "0" or "70000" shows a message and is skipped. The
                ' settings after it are still checked and saved.
                If Integer.TryParse(txtM_Port.Text, number) AndAlso number >= 1 AndAlso number <= 65535 Then
                    Config.Modify("m_Port", txtM_Port.Text)
                Else
                    AppHelper.Msgbox("值需為 1~65535 範圍間的整數值", True)
                End If
            End If

            If ddlM_PASV.SelectedValue <> stored("m_PASV") Then
                Config.Modify("m_PASV", ddlM_PASV.SelectedValue)
            End If

            If ddlM_MsgLevel.SelectedValue <> stored("m_MsgLevel") Then
                Config.Modify("m_MsgLevel", ddlM_MsgLevel.SelectedValue)
            End If

            If txtMaxSize.Text <> stored("MaxSize") Then
                If Integer.TryParse(txtMaxSize.Text, number) AndAlso number >= 1 AndAlso number <= 102400 Then
                    Config.Modify("MaxSize", txtMaxSize.Text)
                    ' MaxSize, accepted only from 1 to 102400, is both stored and passed on as the
                    ' maximum request length.
                    Config.ModifyMaxRequestLength(CInt(txtMaxSize.Text))
                Else
                    AppHelper.Msgbox("值需為 1~102400 範圍間的整數值", True)
                End If
            End If

            If txtAllowEdit.Text <> stored("AllowEdit") Then
                Config.Modify("AllowEdit", txtAllowEdit.Text)
            End If

            If txtUsername.Text <> stored("Username") Then
                Config.Modify("Username", txtUsername.Text)
            End If

            If txtPassword.Text <> stored("Password") Then
                ' The hash is SHA1 over the lowercased bin directory, the password and
                ' "FtpPortal", the same string ucLogin rebuilds. An unchanged field posts back the
                ' stored hash, which matches and is skipped.
                Config.Modify("Password", System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(String.Format("{0}{1}{2}", System.Web.HttpRuntime.BinDirectory.ToLower, txtPassword.Text, "FtpPortal"), "SHA1"))
            End If

        Catch ex As Exception
            ' Any failure during the save, including a bad Config read, is shown as a message.
            ' Settings written before the failure stay written.
            AppHelper.Msgbox(ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' AllowAny is saved as soon as its selection changes, independently of btnSave.
    ''' </summary>
    Protected Sub rbAllowAny_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAllowAny.SelectedIndexChanged
        Config.Modify("AllowAny", rbAllowAny.SelectedValue)
    End Sub

    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim number As Integer
        ' Port must parse as an integer from 1 to 65535. For example, "abc" and "0" are both
        ' rejected before any database call.
        If Not (Integer.TryParse(txSitePort.Text, number) AndAlso number >= 1 AndAlso number <= 65535) Then
            AppHelper.Msgbox("值需為 1~65535 範圍間的整數值", True)
            Exit Sub
        End If

        If txSiteUrl.Text = "" Then
            AppHelper.Msgbox("請設定站台位址", True)
            Exit Sub
        End If

        Dim args As New ArrayList
        args.Add(New Object() {"SiteName", txSiteName.Text})
        args.Add(New Object() {"SiteUrl", txSiteUrl.Text})
        args.Add(New Object() {"SitePort", txSitePort.Text})

        ' The arguments are name/value pairs matching the @ parameters. A result of 0 rows is
        ' reported as failure.
        Dim rows As Integer = db.ExecuteNonQuery("Insert into Sites(SiteName,SiteUrl,SitePort) values(@SiteName,@SiteUrl,@SitePort)", args, 1, Nothing)
        If rows > 0 Then
            ' The "Sites" cache entry is removed after every successful insert, delete or update.
            Web.HttpRuntime.Cache.Remove("Sites")
            AppHelper.Msgbox("新增成功!!", True)
            txSiteName.Text = ""
            txSiteUrl.Text = ""
        Else
            AppHelper.Msgbox("新增失敗!!", True)
        End If

    End Sub

    Private Sub GridView1_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowCreated
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' This expects the last cell's first control to be the delete button. Returning false
            ' from the confirm dialog stops the postback, so RowDeleting never fires.
            Dim btDel As Web.UI.WebControls.Button = CType(e.Row.Cells(e.Row.Cells.Count - 1).Controls(0), Button)
            btDel.Attributes.Add("onclick", "if (!confirm('確定刪除嗎?')) return false;")
        End If
    End Sub

    Private Sub GridView1_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles GridView1.RowDeleting
        Dim args As New ArrayList
        ' The row's data key supplies the Num used in the WHERE clause.
        args.Add(New Object() {"Num", GridView1.DataKeys(e.RowIndex).Value})

        Dim rows As Integer = db.ExecuteNonQuery("Delete from Sites Where Num=@Num", args, 1, Nothing)
        If rows > 0 Then
            Web.HttpRuntime.Cache.Remove("Sites")
            AppHelper.Msgbox("刪除成功!!", True)
        Else
            AppHelper.Msgbox("刪除失敗!!", True)
        End If
    End Sub

    ''' <summary>
    ''' The select command acts as "save row": values are read from the edit text boxes in the newly
    ''' selected row and written back by Num.
    ''' </summary>
    Private Sub GridView1_SelectedIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSelectEventArgs) Handles GridView1.SelectedIndexChanging
        GridView1.SelectedIndex = e.NewSelectedIndex

        Dim args As New ArrayList

        args.Add(New Object() {"SiteName", CType(GridView1.SelectedRow.FindControl("txEditSiteName"), TextBox).Text})
        args.Add(New Object() {"SiteUrl", CType(GridView1.SelectedRow.FindControl("txEditSiteUrl"), TextBox).Text})
        args.Add(New Object() {"SitePort", CType(GridView1.SelectedRow.FindControl("txEditSitePort"), TextBox).Text})
        args.Add(New Object() {"Num", GridView1.DataKeys(e.NewSelectedIndex).Value})

        Dim rows As Integer = db.ExecuteNonQuery("Update Sites Set SiteName=@SiteName,SiteUrl=@SiteUrl,SitePort=@SitePort Where Num=@Num", args, 1, Nothing)
        If rows > 0 Then
            Web.HttpRuntime.Cache.Remove("Sites")
            AppHelper.Msgbox("更新成功!!", True)
        Else
            AppHelper.Msgbox("更新失敗!!", True)
        End If

    End Sub

End Class
