' Stand-in for JRO.JetEngine, the COM object that compacts Jet databases, which this platform does
' not have: the member that ucLogViewer's Compact_MDB calls. CreateObject("JRO.JetEngine") finds it
' by its ProgId. The Jet files are SQLite files here (see OleDb.vb).
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

<ProgId("JRO.JetEngine")>
Public Class JetEngine
    ''' <summary>
    ''' Writes a compacted copy of the database named in the first connection string to the new
    ''' file named in the second; the source is left as it was.
    ''' </summary>
    Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal DestConnection As String)
        Dim source As New OleDbConnection(SourceConnection)
        Dim target As String = New SqliteConnectionStringBuilder(New OleDbConnection(DestConnection).Inner.ConnectionString).DataSource
        Dim command As New OleDbCommand("VACUUM INTO @target", source)
        command.Parameters.AddWithValue("@target", target)
        source.Open()
        Try
            command.ExecuteNonQuery()
        Finally
            source.Close()
        End Try
    End Sub
End Class
