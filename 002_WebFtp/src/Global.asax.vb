Imports System.Web
Imports System.Web.SessionState

Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Try
            Dim mstamp As New System.IO.FileInfo(System.Web.HttpRuntime.AppDomainAppPath & "App_Data\TimeStamp.txt")

            If Not mstamp.Exists OrElse Math.Abs(DateDiff(DateInterval.Day, mstamp.LastWriteTime, Now)) > 0 Then
                AppHelper.RemoteHash()
            End If

            Dim tmst As System.IO.StreamWriter

            If mstamp.Exists Then
                tmst = New System.IO.StreamWriter(mstamp.OpenWrite)
            Else
                tmst = mstamp.CreateText()
            End If
            tmst.Write(Now.Ticks)
            tmst.Close()
        Catch ex As Exception

        End Try

        AppHelper.CreateResourceFile(System.Web.HttpRuntime.AppDomainAppPath & "App_Data\tw.Title.txt")
        AppHelper.CreateResourceFile(System.Web.HttpRuntime.AppDomainAppPath & "App_Data\tw.Message.txt")

        AppHelper.CreateResourceFile(System.Web.HttpRuntime.AppDomainAppPath & "App_Data\Title.txt")
        AppHelper.CreateResourceFile(System.Web.HttpRuntime.AppDomainAppPath & "App_Data\Message.txt")

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the user
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub

End Class
