Partial Public Class _error
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Page.Session("error") IsNot Nothing Then
            'Create the Exception Object from the Session.
            Dim ex As Exception = CType(Me.Page.Session("error"), Exception)
            lblError.Text = ex.Message


            'Call the displayMessage to get the Custom message for the Exception.
            DisplayMessage(ex)
        Else
            'Display something else here if no Exception.
            DisplayMessage(Nothing)
        End If


    End Sub


    Private Sub DisplayMessage(ByVal ex As Exception)
        'Check the specific type of Exception and display a Custom message for it.
        If TypeOf ex Is NonCriticalException Then
            DisplayNonCriticalException()
        ElseIf TypeOf ex Is SytaZo.Net.FTP.FtpGeneralException Then
            DisplayProtocolException(CType(ex, SytaZo.Net.FTP.FtpGeneralException))
        ElseIf TypeOf ex Is InvalidOperationException Then
            DisplayInvalidOperationException()
        ElseIf TypeOf ex Is System.Net.Sockets.SocketException Then
            DisplaySocketException()
        Else
            DisplayUnknownException()
        End If
    End Sub


    Private Sub DisplayInvalidOperationException()
        lblError.Text = AppHelper.GetString("DisplayInvalidOperationException")
    End Sub

    Private Sub DisplayProtocolException(ByVal ex As SytaZo.Net.FTP.FtpGeneralException)
        lblError.Text = String.Format(AppHelper.GetString("DisplayProtocolException"), ex.Message)
    End Sub

    Private Sub DisplayNonCriticalException()
        lblError.Text = AppHelper.GetString("DisplayNonCriticalException")
    End Sub

    Private Sub DisplayUnknownException()
        lblError.Text = AppHelper.GetString("DisplayUnknownException")

    End Sub

    Private Sub DisplaySocketException()
        lblError.Text = AppHelper.GetString("DisplaySocketException")
    End Sub


End Class
