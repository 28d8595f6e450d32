Imports System.Linq
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Partial Public Class register
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Captured when the page instance is created; LinkButton1_PreRender reads its "msg" item, so
    ''' that text comes from whatever ran earlier in the same request and stored it under that key.
    ''' </summary>
    Dim curr As HttpContext = HttpContext.Current

    ''' <summary>
    ''' Runs on every request, postbacks included, so the entry boxes always follow the radio list's
    ''' current selection. Index 1 puts a fixed serial in litFreeSn and hides the five boxes. Any
    ''' other index clears litFreeSn and shows them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If rblVersion.SelectedIndex = 1 Then
            litFreeSn.Text = "00000-00000-00000-00000-00000"

            TextBox1.Visible = False
            TextBox2.Visible = False
            TextBox3.Visible = False
            TextBox4.Visible = False
            TextBox5.Visible = False

        Else
            litFreeSn.Text = ""

            TextBox1.Visible = True
            TextBox2.Visible = True
            TextBox3.Visible = True
            TextBox4.Visible = True
            TextBox5.Visible = True

            ' Only index 0 probes the remote service. If HelloWorld throws, the exception is
            ' swallowed and a message is shown instead, so the page still loads.
            If rblVersion.SelectedIndex = 0 Then
                Try
                    Dim ftp As New valnetec.FtpPortal
                    ftp.HelloWorld()
                Catch ex As Exception
                    Dim msg As New StringBuilder("系統偵測到您目前無法正常連線註冊主機，您可能無法透過快速註冊的方式來進行啟用。<br />")
                    msg.Append("1.請檢查您是否安裝了防毒軟體，某些防毒軟體會影響部份網路連線能力，建議您暫時關閉或移除防毒軟體或是更換其它防毒軟體。<br />")
                    msg.Append("2.請檢查您網路是否正常連線。<br />")
                    msg.Append("3.請檢查您是否有透過proxy來上網，建議您暫時直接上網，不透過proxy來連線。<br />")
                    msg.Append("4.若您檢查過以上項目仍然無法註冊，您可以改用手動註冊，請點擊手動註冊按鈕，切換至手動註冊。")
                    AppHelper.Msgbox(msg.ToString(), False)
                End Try
            End If
        End If
        ' Added on every load, whether the boxes are visible or not.
        AddAttributes(TextBox1)
        AddAttributes(TextBox2)
        AddAttributes(TextBox3)
        AddAttributes(TextBox4)
        AddAttributes(TextBox5)

    End Sub

    ''' <summary>
    ''' Uppercases on each keystroke through a client script function. The click handlers uppercase
    ''' again on the server, so the keystroke handler is not the only safeguard.
    ''' </summary>
    Sub AddAttributes(ByVal txt As TextBox)
        txt.Attributes.Add("onkeyup", "ToUpper(this);")
    End Sub

    Protected Sub btnFstReg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFstReg.Click

        Dim sn As String
        ' Index 1 reuses the literal filled in Page_Load, which runs before click events.
        If rblVersion.SelectedIndex = 1 Then
            sn = litFreeSn.Text
        Else
            ' Five parts joined by four dashes. Five boxes of 5 characters give 5*5+4 = 29, which
            ' is the length checked below.
            sn = String.Format("{0}-{1}-{2}-{3}-{4}", TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text).ToUpper()
        End If

        ' Only the length is checked, not the characters. Empty boxes give "----" (length 4),
        ' which is rejected here.
        If sn.Length = 29 Then
            ' A non-empty element 0 is stored as the registration data, and a non-empty element 1
            ' is shown as a message. The button is disabled after any attempt of the right length,
            ' even when element 0 is empty.
            Dim retArr As String() = AppHelper.RegisterServer(sn)
            If retArr(0) <> "" Then
                AppHelper.UpdateRegData(sn, AppHelper.GetHostHash(), retArr(0))
            End If
            If retArr(1) <> "" Then
                AppHelper.Msgbox(retArr(1), False)
            End If
            btnFstReg.Enabled = False
            If retArr(0) <> "" Then
                litLinkToDefault.Visible = True
            End If
        Else
            AppHelper.Msgbox("請填入正確序號!!", False)
        End If
    End Sub

    Protected Sub btnStnReg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStnReg.Click
        Dim sn As String
        If rblVersion.SelectedIndex = 1 Then
            sn = litFreeSn.Text
        Else
            sn = String.Format("{0}-{1}-{2}-{3}-{4}", TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text).ToUpper()
        End If

        ' The expected code is the uppercase SHA1 hex of the serial, the host hash and "FtpPortal"
        ' concatenated. Both sides are uppercased, so the entered code matches regardless of case.
        Dim licenseKey As String = FormsAuthentication.HashPasswordForStoringInConfigFile(String.Format("{0}{1}{2}", sn, AppHelper.GetHostHash(), "FtpPortal"), "SHA1").ToUpper()

        ' On a match, the entered code itself is stored as the registration value, and the input
        ' box and button are hidden or disabled so the registration cannot be repeated.
        If txtHash2.Text.ToUpper() = licenseKey Then
            AppHelper.UpdateRegData(sn, AppHelper.GetHostHash(), txtHash2.Text.ToUpper())
            litLinkToDefault.Visible = True
            txtHash2.Visible = False
            btnStnReg.Enabled = False
        Else
            AppHelper.Msgbox("請檢查序號及授權碼是否正確!!", False)
        End If
    End Sub

    ''' <summary>
    ''' The clicked tab gets register_tab_this and the other gets register_tab_other. The second
    ''' handler mirrors this.
    ''' </summary>
    Protected Sub LinkButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkButton1.Click
        LinkButton1.CssClass = "register_tab_this"
        LinkButton2.CssClass = "register_tab_other"
    End Sub
    Protected Sub LinkButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkButton2.Click
        LinkButton1.CssClass = "register_tab_other"
        LinkButton2.CssClass = "register_tab_this"
    End Sub

    Private Sub LinkButton1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkButton1.PreRender
        litMsg.Text = curr.Items("msg")
    End Sub

    ''' <summary>
    ''' Runs after the click handlers, so the view shown depends on whether the user is
    ''' authenticated in this request.
    ''' </summary>
    Private Sub register_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If User.Identity.IsAuthenticated Then
            MultiView1.ActiveViewIndex = 1
        Else
            MultiView1.ActiveViewIndex = 0
        End If
        LnkAddAtt(LinkButton1, LinkButton2)
        LnkAddAtt(LinkButton2, LinkButton1)
        ' Filled only on the first request, not on postbacks.
        If Not IsPostBack Then
            litHash1.Text = AppHelper.GetHostHash()
        End If
    End Sub

    ''' <summary>
    ''' Passes the other tab's client ID, so the script can update both tabs on hover.
    ''' </summary>
    Public Sub LnkAddAtt(ByVal lnk As LinkButton, ByVal lnk2 As LinkButton)
        lnk.Attributes.Add("onmouseover", String.Format("changeClass(this,'register_tab_mover',document.getElementById('{0}'));", lnk2.ClientID))
    End Sub
End Class
