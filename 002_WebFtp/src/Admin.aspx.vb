' An admin page that switches between five views holding user controls, depending on whether the
' user is signed in. The four link buttons share one click handler that picks a view by index. The
' PreRender handler runs after that click handling, so it has the final say: anonymous users are
' held on the first view and signed-in users are moved off it.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Admin
    Inherits System.Web.UI.Page

    '注意: 以下預留位置宣告為 Web Form 設計工具之必要項。
    '請勿移動或刪除。
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm


    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents btn01 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn02 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn03 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn04 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHome As System.Web.UI.WebControls.HyperLink
    Protected WithEvents MultiView1 As System.Web.UI.WebControls.MultiView
    Protected WithEvents View1 As System.Web.UI.WebControls.View
    Protected WithEvents UcLogin1 As WebFtp.ucLogin
    Protected WithEvents View2 As System.Web.UI.WebControls.View
    Protected WithEvents UcConfig1 As WebFtp.ucConfig
    Protected WithEvents View3 As System.Web.UI.WebControls.View
    Protected WithEvents UcTitle1 As WebFtp.ucTitle
    Protected WithEvents View4 As System.Web.UI.WebControls.View
    Protected WithEvents UcMessage1 As WebFtp.ucMessage
    Protected WithEvents View5 As System.Web.UI.WebControls.View
    Protected WithEvents UcLogViewer1 As WebFtp.ucLogViewer
    Protected WithEvents UcCopyright1 As WebFtp.ucCopyright

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Each button's CommandArgument must hold a numeric view index, so "2" selects View3, while a
    ''' non-numeric argument makes CInt throw.
    ''' </summary>
    Protected Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn01.Click, btn02.Click, btn03.Click, btn04.Click
        Dim lbtn As LinkButton = CType(sender, LinkButton)
        Me.MultiView1.ActiveViewIndex = CInt(lbtn.CommandArgument)
    End Sub

    Private Sub Admin_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Me.Panel1.Visible = Me.User.Identity.IsAuthenticated
        ' Signed-in users left on view index 0, which is the login view, are moved to view index 1
        ' so they never stay on the login form.
        If Me.User.Identity.IsAuthenticated = False Then
            Me.MultiView1.ActiveViewIndex = 0
        ElseIf Me.MultiView1.ActiveViewIndex = 0 And Me.Panel1.Visible = True Then
            Me.MultiView1.ActiveViewIndex = 1
        End If
    End Sub
End Class
