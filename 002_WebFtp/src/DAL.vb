' Wraps OleDb calls on the connection string strConn, which derived classes set. Most overloads
' open their own connection and close it before returning; reader overloads pass closing to the
' reader, and overloads given a connection or transaction leave it open for the caller. Parameters
' arrive as an ArrayList of {name, value} arrays added in list order, and OleDb binds them by
' position, so the list order must match the order of placeholders in the SQL. Error handling
' differs from overload to overload.
Imports System.Data.OleDb
Imports System.Threading
Imports System.Web
Public MustInherit Class DAL
    Public Enum sType
        Number = 0
        CString = 1
    End Enum
    Protected strConn As String
    Public Function ExecuteGetTable(ByVal sql As String) As DataTable
        Dim adp As OleDbDataAdapter, dt As New DataTable
        Dim cnn As New OleDbConnection(strConn)
        Try
            Dim cmd As New OleDbCommand(sql, cnn)
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            adp = New OleDbDataAdapter(cmd)
            adp.Fill(dt)
        Catch ex As Exception
            HttpContext.Current.Response.write(ex.message)
        Finally
            cnn.Close()
        End Try
        Return dt
    End Function

    Public Function ExecuteGetTable(ByVal sql As String, ByVal parm As ArrayList) As DataTable
        Dim cnn As New OleDbConnection(strConn)
        Dim cmd As New OleDbCommand(sql, cnn)
        For i As Integer = 0 To parm.Count - 1
            cmd.Parameters.AddWithValue(parm(i)(0), parm(i)(1))
        Next
        ' The open is outside the Try, so a failed open throws before anything needs closing; a
        ' Fill error propagates after the connection is closed.
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Dim dt As New DataTable
        Dim adp As New OleDbDataAdapter(cmd)
        Try
            adp.Fill(dt)
        Finally
            cnn.Close()
        End Try
        Return dt
    End Function

    Public Function ExecuteReader(ByVal sql As String) As OleDbDataReader
        Dim cnn As New OleDbConnection(strConn)
        Dim cmd As New OleDbCommand(sql, cnn)
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        ' CloseConnection ties the connection's life to the reader, so the caller must close the
        ' reader to free the connection.
        Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    Public Function ExecuteReader(ByVal sql As String, ByVal parm As ArrayList) As OleDbDataReader
        Dim cnn As New OleDbConnection(strConn)
        Dim cmd As New OleDbCommand(sql, cnn)
        For i As Integer = 0 To parm.Count - 1
            cmd.Parameters.AddWithValue(parm(i)(0), parm(i)(1))
        Next
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    ''' <summary>
    ''' The caller owns cn: it is opened here if it is closed, but neither this method nor closing
    ''' the reader closes it.
    ''' </summary>
    Public Function ExecuteReader(ByRef cn As OleDbConnection, ByVal sql As String, ByVal parm As ArrayList) As OleDbDataReader
        Dim cmd As New OleDbCommand(sql, cn)
        For i As Integer = 0 To parm.Count - 1
            cmd.Parameters.AddWithValue(parm(i)(0), parm(i)(1))
        Next
        If cn.State = ConnectionState.Closed Then cn.Open()
        Return cmd.ExecuteReader
    End Function

    Public Function ExecuteNonQuery(ByVal sql As String) As Integer
        Dim cnn As New OleDbConnection(strConn)
        Dim cmd As New OleDbCommand(sql, cnn)
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Try
            Return cmd.ExecuteNonQuery
        Finally
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Does not open cn, so the caller must pass a connection that is already open.
    ''' </summary>
    Public Function ExecuteNonQuery(ByRef cn As OleDbConnection, ByVal sql As String, ByVal parm As ArrayList) As Integer
        Dim cmd As New OleDbCommand(sql, cn)
        For i As Integer = 0 To parm.Count - 1
            cmd.Parameters.AddWithValue(parm(i)(0), parm(i)(1))
        Next
        Return cmd.ExecuteNonQuery
    End Function

    ''' <summary>
    ''' wait is a pause in milliseconds after the command. Without a transaction, errors are
    ''' swallowed and 0 is returned; with one, the error is rethrown so the caller can roll back,
    ''' and the transaction's connection stays open.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As String, ByVal parm As ArrayList, Optional ByVal wait As Integer = 1, Optional ByVal transaction As OleDbTransaction = Nothing) As Integer
        Dim cnn As OleDbConnection
        If transaction Is Nothing Then cnn = New OleDbConnection(strConn) Else cnn = transaction.Connection
        Dim cmd As New OleDbCommand(sql, cnn)
        If Not transaction Is Nothing Then cmd.Transaction = transaction
        For i As Integer = 0 To parm.Count - 1
            cmd.Parameters.AddWithValue(parm(i)(0), parm(i)(1))
        Next
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Dim rows As Integer
        Try
            rows = cmd.ExecuteNonQuery
        Catch ex As Exception
            If Not transaction Is Nothing Then Throw ex
        End Try
        If transaction Is Nothing Then cnn.Close()
        Thread.Sleep(wait)
        Return rows
    End Function

    Public Function ExecuteScalar(ByVal sql As String, ByVal parm As ArrayList) As Object
        Dim cnn As New OleDbConnection(strConn)
        Try
            Dim cmd As New OleDbCommand(sql, cnn)
            For i As Integer = 0 To parm.Count - 1
                cmd.Parameters.AddWithValue(parm(i)(0), parm(i)(1))
            Next
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            ' Returns the first column of the first row, or Nothing when there are no rows.
            Return cmd.ExecuteScalar
        Finally
            cnn.Close()
        End Try
    End Function

    Public Function ExecuteScalar(ByVal sql As String) As Object
        Dim cnn As New OleDbConnection(strConn)
        Dim cmd As New OleDbCommand(sql, cnn)
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Try
            Return cmd.ExecuteScalar
        Finally
            cnn.Close()
        End Try
    End Function


    ''' <summary>
    ''' Builds SQL literals: "" becomes unquoted Null. Numbers go through CDbl under the current
    ''' culture and commas become dots, so "3,5" in a comma-decimal culture gives "3.5". Text
    ''' doubles quotes, so it's becomes 'it''s'. Non-numeric input with Number throws.
    ''' </summary>
    Public Function ToSQL(ByVal Value As String, ByVal sT As sType) As String
        Select Case Value
            Case ""
                ToSQL = "Null"
            Case Else
                If sT = sType.Number Then
                    ToSQL = Replace(CDbl(Value), ",", ".")
                Else
                    ToSQL = "'" & Replace(Value, "'", "''") & "'"
                End If
        End Select
    End Function
End Class
