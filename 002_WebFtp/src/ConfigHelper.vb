''' <summary>
''' Turns the rows from MySites.GetSites into site objects for display, and decides from the
''' comma-separated AllowEdit setting whether a file's extension may be edited; site is a read-only
''' holder for one row's key, name, url and port.
''' </summary>
Public Class ConfigHelper
    Public Shared ReadOnly Property Sites() As ArrayList
        Get
            Dim rs As New ArrayList
            Dim table As DataTable = MySites.GetSites()
            For i As Integer = 0 To table.Rows.Count - 1
                With table.Rows(i)
                    Dim key As String = .Item("Num")
                    ' When a row has no Sitename, its Siteurl is used as the display name too;
                    ' Siteport is converted implicitly to Integer by the constructor.
                    If .Item("Sitename") <> "" Then
                        rs.Add(New site(key, .Item("Sitename"), .Item("Siteurl"), .Item("Siteport")))
                    Else
                        rs.Add(New site(key, .Item("Siteurl"), .Item("Siteurl"), .Item("Siteport")))
                    End If
                End With
            Next
            Return rs
        End Get
    End Property

    Public Shared Function IsAllowEdit(ByVal filename As String) As Boolean
        Dim AllowEdit As String = Config.GetValue("AllowEdit").ToLower
        ' An empty setting or a name with no dot disallows editing; only the text after the last
        ' dot counts as the extension.
        If AllowEdit = "" OrElse filename.IndexOf(".") = -1 Then Return False
        Dim ext As String = filename.Substring(filename.LastIndexOf(".") + 1).ToLower
        ' Commas on both sides force a whole-entry match: with "txt,htm,html", "a.htm" looks for
        ' ",htm," in ",txt,htm,html," and finds it, while "a.ht" looks for ",ht," and does not.
        ' Spaces in the setting are not trimmed.
        Return (String.Format(",{0},", AllowEdit).IndexOf(String.Format(",{0},", ext)) > -1)
    End Function
End Class

Public Class site
    Private _key, _name, _url As String, _port As Integer
    Public Sub New(ByVal key As String, ByVal name As String, ByVal url As String, ByVal port As Integer)
        _key = key : _name = name : _url = url : _port = port
    End Sub
    Public ReadOnly Property key() As String
        Get
            Return _key
        End Get
    End Property
    Public ReadOnly Property name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property url() As String
        Get
            Return _url
        End Get
    End Property
    Public ReadOnly Property port() As Integer
        Get
            Return _port
        End Get
    End Property
    Public ReadOnly Property urlwithport() As String
        Get
            ' For example, url "host" and port 21 give "host:21".
            Return String.Format("{0}:{1}", _url, _port)
        End Get
    End Property
End Class
