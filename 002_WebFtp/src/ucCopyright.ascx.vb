Imports System.Web.UI.WebControls


''' <summary>
''' Shows, on every render, the text stored under the "msg" item of the current request.
''' </summary>
Public Class ucCopyright
    Inherits System.Web.UI.UserControl

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        msg.Text = System.Web.HttpContext.Current.Items("msg")
    End Sub

End Class
