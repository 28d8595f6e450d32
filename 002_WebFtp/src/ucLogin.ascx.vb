''' <summary>
''' Compares the typed username case-insensitively with the stored one, then rebuilds the salted
''' SHA1 hash that ucConfig stores and compares it with the stored password, also accepting any
''' input when that password is empty. On success it sets a non-persistent forms authentication
''' cookie and writes script that reloads the page.
''' </summary>
Public Class ucLogin
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        If Config.GetValue("Username").ToLower = txtUsername.Text.ToLower Then
            If Config.GetValue("Password") = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(String.Format("{0}{1}{2}", System.Web.HttpRuntime.BinDirectory.ToLower, txtPassword.Text, "FtpPortal"), "SHA1") OrElse Config.GetValue("Password") = "" Then
                System.Web.Security.FormsAuthentication.SetAuthCookie(txtUsername.Text, False)
                Response.Write("<script>location=location;</script>")
            Else
                AppHelper.Msgbox("驗證失敗，無法登入，請重新輸入帳號密碼!!", True)
            End If
        Else
            AppHelper.Msgbox("驗證失敗，無法登入，請重新輸入帳號密碼!!", True)
        End If
    End Sub
End Class
