Imports System
Imports System.Resources
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Partial Public Class _Default
    Inherits System.Web.UI.Page

    Protected WithEvents Login As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Runs its setup only on the first GET, not on postbacks. It picks the banner text by edition
    ''' and language cookie, chooses how the server is entered from the number of configured sites,
    ''' and then pre-fills the form from the saved login cookie.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '將程式碼放在此以初使化網頁
        If Not Me.Page.IsPostBack Then

            AppHelper.GetString("")

            ' The language cookie's value is lowercased and compared with "zh-tw". Any other value
            ' falls through to the English texts, both here and in Page_PreRender.
            Dim cook As HttpCookie = Request.Cookies("DefaultLanguage")

            ' The Enterprise edition reads its title and message from files under App_Data, with
            ' "tw."-prefixed files for Traditional Chinese. Encoding.Default is the server's ANSI
            ' code page, so the files must be saved in that encoding.
            If AppHelper.GetVersion = AppHelper.mfVersion.Enterprise Then                  '0=ENT

                Select Case cook.Value.ToLower
                    Case "zh-tw"
                        MyTitle.Text = System.IO.File.ReadAllText(Server.MapPath("App_Data/tw.Title.txt"), System.Text.Encoding.Default)
                        Message.Text = System.IO.File.ReadAllText(Server.MapPath("App_Data/tw.Message.txt"), System.Text.Encoding.Default)
                    Case Else
                        MyTitle.Text = System.IO.File.ReadAllText(Server.MapPath("App_Data/Title.txt"), System.Text.Encoding.Default)
                        Message.Text = System.IO.File.ReadAllText(Server.MapPath("App_Data/Message.txt"), System.Text.Encoding.Default)
                End Select

            Else


                ' The personal edition uses fixed strings. Any other edition redirects to
                ' register.aspx, and the True argument ends the response so the rest of Page_Load
                ' does not run.
                If AppHelper.GetVersion = AppHelper.mfVersion.OnePersonal Then  '1=personal

                    Select Case cook.Value.ToLower
                        Case "zh-tw"
                            MyTitle.Text = "Zendefen FTP Portal 2.0 "
                            Message.Text = "歡迎使用 Zendefen FTP Portal 2.0 個人版，個人版僅供非商業用途使用，若欲使用於商業用途請購買企業版授權。<a href=""register.aspx"">升級企業版...</a>"
                        Case Else
                            MyTitle.Text = "Zendefen FTP Portal 2.0"
                            Message.Text = "Welcome to the Zendefen FTP Portal 2.0 Free version. This version is  for non-commercial use only. For commercial use, you must get a <a href=""register.aspx"">commercial License</a>"
                    End Select

                Else
                    Response.Redirect("register.aspx", True)


                End If
            End If


            ' There are three layouts. With no sites, or AllowAny set, only the free text box
            ' shows. With exactly one site, every server control is hidden. With more than one,
            ' the dropdown is bound to each site's name for display and its key for value.
            Dim sites As ArrayList = ConfigHelper.Sites
            If sites.Count = 0 OrElse Config.GetValue("AllowAny") Then
                ddlServer.Visible = False
            ElseIf sites.Count = 1 Then
                ddlServer.Visible = False
                txtServer.Visible = False
                Literal1.Visible = False
                ' The hidden text box still posts this url-with-port. cmdLogin_Click sees the
                ' dropdown is not visible, reads the text box and splits off the port at the
                ' colon.
                txtServer.Text = CType(sites(0), site).urlwithport
            Else
                txtServer.Visible = False
                ddlServer.DataTextField = "name"
                ddlServer.DataValueField = "key"
                ddlServer.DataSource = sites
                ddlServer.DataBind()
            End If

            If Me.Page.Request.Cookies("SytaZo_FtpClient") IsNot Nothing Then
                ' The saved server is applied differently per layout. Free text gets the raw
                ' value, and the dropdown selects the item whose key matches. The single-site
                ' layout ignores the cookie, so its configured address is kept.
                If sites.Count = 0 Or Config.GetValue("AllowAny") Then
                    txtServer.Text = Me.Page.Request.Cookies("SytaZo_FtpClient").Item("server")
                ElseIf sites.Count > 1 Then
                    Dim li As ListItem
                    For Each li In ddlServer.Items
                        If li.Value = Me.Page.Request.Cookies("SytaZo_FtpClient").Item("server") Then
                            li.Selected = True
                        End If
                    Next
                End If

                txtUser.Text = Me.Page.Request.Cookies("SytaZo_FtpClient").Item("user")
                ' The password is written as the input's value attribute rather than through Text.
                txtPass.Attributes.Add("value", Me.Page.Request.Cookies("SytaZo_FtpClient").Item("pass"))

                ' These flags were saved as "True"/"False" strings and are converted back to
                ' Boolean on assignment. A missing pasv entry falls back to the configured m_PASV
                ' default.
                If Me.Page.Request.Cookies("SytaZo_FtpClient").Item("Anonymous") IsNot Nothing Then
                    cbAnonymous.Checked = Me.Page.Request.Cookies("SytaZo_FtpClient").Item("Anonymous")
                End If
                If Me.Page.Request.Cookies("SytaZo_FtpClient").Item("pasv") Is Nothing Then
                    cbPASV.Checked = Config.GetValue("m_PASV")
                Else
                    cbPASV.Checked = Me.Page.Request.Cookies("SytaZo_FtpClient").Item("pasv")
                End If

                ' A saved cookie means the user chose to be remembered, so the box starts ticked
                ' and the next login rewrites the cookie.
                chkCookie.Checked = True
            Else
                cbPASV.Checked = Config.GetValue("m_PASV")
            End If

        End If


    End Sub

    Protected WithEvents btnEnglish As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnTraditionalChinese As System.Web.UI.WebControls.ImageButton
    Protected WithEvents MyTitle As System.Web.UI.WebControls.Label
    Protected WithEvents Message As System.Web.UI.WebControls.Label
    Protected WithEvents Literal1 As System.Web.UI.WebControls.Literal
    Protected WithEvents ddlServer As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtServer As System.Web.UI.WebControls.TextBox
    Protected WithEvents cbPASV As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtUser As System.Web.UI.WebControls.TextBox
    Protected WithEvents cbAnonymous As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkCookie As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmdLogin As System.Web.UI.WebControls.Button

    Protected WithEvents IpInfo As System.Web.UI.WebControls.Literal
    Protected WithEvents UcCopyright1 As WebFtp.ucCopyright

    ''' <summary>
    ''' Resolves server and port, then saves or expires the remember-me cookie. It hands the
    ''' connection details to the next page through session, writes a log entry and redirects to
    ''' listview.aspx. Any exception is shown through AppHelper.Msgbox and the user stays on this
    ''' page.
    ''' </summary>
    Protected Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click
        Dim intPort As Integer
        Dim strSiteUrl As String
        Try
            intPort = Config.GetValue("m_Port")

            ' Blank credentials become an anonymous login with a placeholder e-mail style
            ' password.
            If Trim(txtUser.Text) = "" And Trim(txtPass.Text = "") Then
                txtUser.Text = "anonymous"
                txtPass.Text = "IE40user@"
            End If

            ' In dropdown mode the selected key is resolved to a site, whose url and port replace
            ' the text box and the configured default port.
            If ddlServer.Visible Then
                Dim mySite As site = MySites.GetSite(ddlServer.SelectedValue)
                txtServer.Text = mySite.url
                intPort = mySite.port
            End If

            ' The cookie keeps the server (the site key in dropdown mode, otherwise only the part
            ' before any colon), user, PASV and anonymous flags for one month. The password is not
            ' added.
            If chkCookie.Checked Then
                Dim MyCookie As New System.Web.HttpCookie("SytaZo_FtpClient")
                Dim serveradr() As String

                If ddlServer.Visible Then
                    MyCookie.Values.Add("server", ddlServer.SelectedValue)
                ElseIf txtServer.Text.IndexOf(":") > 0 Then
                    serveradr = txtServer.Text.Split(":")
                    MyCookie.Values.Add("server", serveradr(0))
                Else
                    MyCookie.Values.Add("server", txtServer.Text)
                End If

                MyCookie.Values.Add("user", txtUser.Text)
                MyCookie.Values.Add("pasv", cbPASV.Checked)
                MyCookie.Values.Add("Anonymous", cbAnonymous.Checked)

                MyCookie.Expires = Date.Today.AddMonths(1)

                Me.Page.Response.Cookies.Add(MyCookie)
            Else
                ' Setting an expiry a month in the past makes the browser drop the stored cookie.
                If Me.Page.Response.Cookies("SytaZo_FtpClient") IsNot Nothing Then
                    Me.Page.Response.Cookies("SytaZo_FtpClient").Expires = Date.Now.AddMonths(-1)
                End If
            End If
            strSiteUrl = ""
            ' An entry like "host:2121" stores server "host" and m_Port "2121" as a string.
            ' Without a colon, the integer port from config or the site is used. A colon at
            ' position 0 is not treated as a separator, and parts after a second colon are
            ' ignored.
            If (txtServer.Text.IndexOf(":")) > 0 Then
                Dim serverInfo() As String = txtServer.Text.Split(":")
                Me.Page.Session.Add("server", serverInfo(0))
                Me.Page.Session.Add("m_Port", serverInfo(1))
                strSiteUrl = String.Format("{0}:{1}", serverInfo(0), serverInfo(1))
            Else
                Me.Page.Session.Add("server", txtServer.Text)
                Me.Page.Session.Add("m_Port", intPort)
                strSiteUrl = String.Format("{0}:{1}", txtServer.Text, intPort)
            End If

            Me.Page.Session.Add("user", txtUser.Text)
            Me.Page.Session.Add("pass", txtPass.Text)
            Me.Page.Session.Add("pasv", cbPASV.Checked)
            ' Records the target "server:port", the user name and the client address.
            Dim logFile As New Logger(strSiteUrl, txtUser.Text, Request.UserHostAddress)

            logFile.SaveLog()


            Response.Redirect("listview.aspx")

        Catch ex As Exception
            'Handle Exception
            AppHelper.Msgbox(ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, so captions and language buttons always match the
    ''' current language cookie.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Slot {1} holds the localized label and slot {0} the client address. The whole line is
        ' shown only when ShowIpAddr is set.
        Me.IpInfo.Text = String.Format("<dt>{1}：<dd> {0}", Request.UserHostAddress, AppHelper.GetString("YouComeFrom"))
        Me.IpInfo.Visible = Config.GetValue("ShowIpAddr")

        Me.Literal1.Text = AppHelper.GetString("ServerLocate")
        Me.cmdLogin.Text = AppHelper.GetString("Login")
        Me.chkCookie.Text = AppHelper.GetString("RememberMe")
        Me.txtServer.ToolTip = AppHelper.GetString("ServerInfo")

        ' Hovering swaps the "_a" image for "_b". The active language instead gets its "_c" image
        ' and is disabled, so only the other language can be clicked.
        Me.btnTraditionalChinese.Attributes.Add("onmouseover", "this.src='images/lang_ch_b.gif';")
        Me.btnTraditionalChinese.Attributes.Add("onmouseout", "this.src='images/lang_ch_a.gif';")
        Me.btnEnglish.Attributes.Add("onmouseover", "this.src='images/lang_en_b.gif';")
        Me.btnEnglish.Attributes.Add("onmouseout", "this.src='images/lang_en_a.gif';")


        Dim cook As HttpCookie = Request.Cookies("DefaultLanguage")
        If cook.Value.ToLower = "zh-tw" Then
            Me.btnTraditionalChinese.ImageUrl = "images/lang_ch_c.gif"
            Me.btnTraditionalChinese.Enabled = False
            Me.btnEnglish.Enabled = True
        Else
            Me.btnEnglish.ImageUrl = "images/lang_en_c.gif"
            Me.btnEnglish.Enabled = False
            Me.btnTraditionalChinese.Enabled = True
        End If

        ' Pressing Enter in any of the three boxes clicks the login button on the client and
        ' suppresses the browser's default submit. The script refers to the button by the name
        ' cmdLogin.
        Me.txtServer.Attributes.Add("onkeypress", "if(event.keyCode==13){cmdLogin.click();return false;}")
        Me.txtUser.Attributes.Add("onkeypress", "if(event.keyCode==13){cmdLogin.click();return false;}")
        Me.txtPass.Attributes.Add("onkeypress", "if(event.keyCode==13){cmdLogin.click();return false;}")

    End Sub


    Protected Sub btnTraditionalChinese_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnTraditionalChinese.Click
        SetDefaultLanguage("zh-tw")
    End Sub
    Protected Sub btnEnglish_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnEnglish.Click
        SetDefaultLanguage("en-us")
    End Sub

    ''' <summary>
    ''' Creates or updates the language cookie without an expiry, so it lasts only for the browser
    ''' session. The registered script then reloads the page with a plain GET, so Page_Load reruns
    ''' its first-visit branch and rereads the texts in the new language.
    ''' </summary>
    Public Sub SetDefaultLanguage(ByVal lang As String)
        Dim cook As HttpCookie = Request.Cookies("DefaultLanguage")
        If cook Is Nothing Then
            cook = New HttpCookie("DefaultLanguage", lang)
        Else
            cook.Value = lang
        End If
        Response.Cookies.Add(cook)

        Me.ClientScript.RegisterClientScriptBlock(Type.GetType("System.String"), "Reload", "<script>location=location;</script>")

    End Sub


End Class
