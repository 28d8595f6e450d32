' Edits two UTF-8 text files in App_Data, tw.Message.txt and Message.txt, through the twMessage
' and enMessage text boxes. Load attaches a client-side word counter to each box. Save overwrites
' both files. PreRender reloads both boxes from the files on every request, so after a save they
' show what was written, and a missing file makes the page fail.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text


Public Class ucMessage
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each box passes its own counter id, twmsg or enmsg, to the client showWordCount
        ' function.
        twMessage.Attributes.Add("onkeyup", "showWordCount(this,'twmsg')")
        enMessage.Attributes.Add("onkeyup", "showWordCount(this,'enmsg')")
    End Sub
    ''' <summary>
    ''' Overwrites both files as UTF-8 on every save. Both are opened, and so emptied, before either
    ''' is written.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Using tw = New StreamWriter(Server.MapPath("App_Data/tw.Message.txt"), False, System.Text.Encoding.UTF8)
                Using en = New StreamWriter(Server.MapPath("App_Data/Message.txt"), False, System.Text.Encoding.UTF8)
                    tw.Write(twMessage.Text)
                    en.Write(enMessage.Text)
                End Using
            End Using

            AppHelper.Msgbox("修改成功!!", True)
        Catch ex As Exception
            AppHelper.Msgbox(ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the save handler, so the boxes always show the stored text, and any unsaved edits
    ''' are lost on other postbacks.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Using tw = New StreamReader(Server.MapPath("App_Data/tw.Message.txt"), System.Text.Encoding.UTF8)
            Using en = New StreamReader(Server.MapPath("App_Data/Message.txt"), System.Text.Encoding.UTF8)
                twMessage.Text = tw.ReadToEnd()
                enMessage.Text = en.ReadToEnd()
            End Using
        End Using

    End Sub
End Class
