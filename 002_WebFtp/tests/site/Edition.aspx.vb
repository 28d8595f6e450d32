''' <summary>
''' Test fixture served only in the test copy of the site: Edition.aspx?v=N puts edition N into the
''' cache that AppHelper.GetVersion reads first; with no v it only removes the entry.
''' </summary>
Public Class Edition
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Mono's cache fails to replace an entry in place, so the old one goes first.
        Cache.Remove("mfVersion")
        If Request("v") <> "" Then Cache.Insert("mfVersion", CType(CInt(Request("v")), WebFtp.AppHelper.mfVersion))
    End Sub
End Class
