' Stand-in for System.Data.OleDb, which Mono does not implement: the classes and members that
' DAL.vb and Logger.vb call, in the global namespace, where VB finds them before the import. The
' Data Source of a Jet connection string names an SQLite file, parameters bind by position, as
' OLE DB binds them, and a DELETE may leave out FROM, as Jet allows.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class OleDbConnection
    Friend ReadOnly Inner As SqliteConnection

    Public Sub New(ByVal connectionString As String)
        Dim source As String = Regex.Match(connectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
        Inner = New SqliteConnection("Data Source=" & source.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Sub

    Public ReadOnly Property State() As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property

    Public Sub Open()
        Inner.Open()
    End Sub

    Public Sub Close()
        Inner.Close()
    End Sub
End Class

Public Class OleDbTransaction
    Public ReadOnly Property Connection() As OleDbConnection
End Class

Public Class OleDbCommand
    Friend ReadOnly Inner As SqliteCommand
    Private ReadOnly _parameters As OleDbParameterCollection

    Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
        sql = Regex.Replace(sql, "^\s*Delete\s+(?!From\b)", "Delete From ", RegexOptions.IgnoreCase)
        ' Every named marker becomes a positional one: the n-th marker takes the n-th value added.
        Inner = New SqliteCommand(Regex.Replace(sql, "@\w+", "?"), connection.Inner)
        _parameters = New OleDbParameterCollection(Inner)
    End Sub

    Public Property Transaction() As OleDbTransaction

    Public ReadOnly Property Parameters() As OleDbParameterCollection
        Get
            Return _parameters
        End Get
    End Property

    Public Function ExecuteNonQuery() As Integer
        Return Inner.ExecuteNonQuery()
    End Function

    Public Function ExecuteScalar() As Object
        Return Inner.ExecuteScalar()
    End Function

    Public Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(Inner.ExecuteReader())
    End Function

    Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
        Return New OleDbDataReader(Inner.ExecuteReader(behavior))
    End Function
End Class

Public Class OleDbParameterCollection
    Private ReadOnly command As SqliteCommand

    Friend Sub New(ByVal command As SqliteCommand)
        Me.command = command
    End Sub

    ''' <summary>
    ''' The name is not bound: the value takes the next position.
    ''' </summary>
    Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
        Dim parameter As New SqliteParameter()
        parameter.Value = value
        command.Parameters.Add(parameter)
    End Sub
End Class

Public Class OleDbDataReader
    Private ReadOnly Inner As SqliteDataReader

    Friend Sub New(ByVal reader As SqliteDataReader)
        Inner = reader
    End Sub

    Public Function Read() As Boolean
        Return Inner.Read()
    End Function

    Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return Inner.GetValue(ordinal)
        End Get
    End Property

    Public Sub Close()
        Inner.Close()
    End Sub
End Class

Public Class OleDbDataAdapter
    Private ReadOnly command As OleDbCommand

    Public Sub New(ByVal command As OleDbCommand)
        Me.command = command
    End Sub

    Public Function Fill(ByVal table As DataTable) As Integer
        Return New SqliteDataAdapter(command.Inner).Fill(table)
    End Function
End Class
