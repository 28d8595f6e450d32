' Points DAL at the Jet database App_Data\Info.dat under the application root; the constructor
' throws when CreateResourceFile reports failure.
Imports System.Web
Imports AppHelper
Public Class MyDAL
    Inherits DAL
    Private strLogin As String = ""
    Private strPassword As String = ""
    Sub New()
        Dim strData As String = BuildPath(HttpRuntime.AppDomainAppPath) & "App_Data\Info.dat"
        If Not CreateResourceFile(strData) Then
            Throw New Exception("找不到資料檔!!")
        End If
        strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strData & ";Jet OLEDB:Database Password=" & strPassword & ";User ID=" & strLogin
    End Sub
End Class
