' Edits two UTF-8 title files in App_Data, tw.Title.txt and Title.txt, through the twTitle and
' enTitle boxes. A save overwrites both files. PreRender rereads them on every request, after any
' save, so the boxes show the stored titles, and a missing file makes the page fail.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text

Public Class ucTitle
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Uses the same counter ids, twmsg and enmsg, as the message editor, so the client
        ' showWordCount function updates the elements with those ids.
        twTitle.Attributes.Add("onkeyup", "showWordCount(this,'twmsg')")
        enTitle.Attributes.Add("onkeyup", "showWordCount(this,'enmsg')")
    End Sub
    ''' <summary>
    ''' Overwrites both title files as UTF-8 on every save. Both are opened, and so emptied, before
    ''' either is written.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Using tw = New StreamWriter(Server.MapPath("App_Data/tw.Title.txt"), False, System.Text.Encoding.UTF8)
                Using en = New StreamWriter(Server.MapPath("App_Data/Title.txt"), False, System.Text.Encoding.UTF8)
                    tw.Write(twTitle.Text)
                    en.Write(enTitle.Text)
                End Using
            End Using

            AppHelper.Msgbox("修改成功!!", True)
        Catch ex As Exception
            AppHelper.Msgbox(ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces anything typed but not saved with the file contents on every postback.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Using tw = New StreamReader(Server.MapPath("App_Data/tw.Title.txt"), System.Text.Encoding.UTF8)
            Using en = New StreamReader(Server.MapPath("App_Data/Title.txt"), System.Text.Encoding.UTF8)
                twTitle.Text = tw.ReadToEnd()
                enTitle.Text = en.ReadToEnd()
            End Using
        End Using

    End Sub
End Class
