''' <summary>
''' Test fixture served only in the test copy of the site: Restart.aspx ends the application, so
''' that the next request starts it again (Mono stops reloading on file changes once the site has
''' saved its web.config).
''' </summary>
Public Class Restart
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        System.Web.HttpRuntime.UnloadAppDomain()
    End Sub
End Class
