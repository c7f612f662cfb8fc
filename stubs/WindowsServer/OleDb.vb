' Stands in for System.Data.OleDb talking to SQL Server (provider SQLNCLI11), which this server
' does not have: the same calls run the SQL on SQLite through Mono.Data.Sqlite. The classes are in
' the global namespace so that they win VB's name lookup over Imports System.Data.OleDb.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class OleDbConnection
    Implements IDisposable

    Friend ReadOnly Connection As SqliteConnection

    ' Drops the OLE DB "Provider=...;" and keeps the rest. SQLite expands |DataDirectory| itself.
    Public Sub New(connectionString As String)
        Connection = New SqliteConnection(Regex.Replace(connectionString, "Provider=[^;]*;", "", RegexOptions.IgnoreCase) & WriteAheadLog)
    End Sub

    Public Sub Open()
        Connection.Open()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
    End Sub

End Class

Public Class OleDbCommand
    Implements IDisposable

    Friend ReadOnly Command As SqliteCommand
    Public ReadOnly Property Parameters As OleDbParameterCollection

    Public Sub New(sql As String, connection As OleDbConnection)
        Command = New SqliteCommand(ToSqlite(sql), connection.Connection)
        Parameters = New OleDbParameterCollection(Command)
    End Sub

    Public Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(Command.ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return Command.ExecuteNonQuery()
    End Function

    Public Function ExecuteScalar() As Object
        Return Command.ExecuteScalar()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Command.Dispose()
    End Sub

End Class

Public Class OleDbParameterCollection

    Private ReadOnly Command As SqliteCommand

    Friend Sub New(command As SqliteCommand)
        Me.Command = command
    End Sub

    ' OLE DB binds ? by position and ignores the name, so the parameter is added without one
    ' (SQLite would replace an earlier parameter of the same name).
    Public Sub AddWithValue(name As String, value As Object)
        Command.Parameters.Add(New SqliteParameter With {.Value = value})
    End Sub

End Class

Public Class OleDbDataReader
    Implements IDisposable

    Private ReadOnly Reader As SqliteDataReader

    Friend Sub New(reader As SqliteDataReader)
        Me.Reader = reader
    End Sub

    Public ReadOnly Property HasRows As Boolean
        Get
            Return Reader.HasRows
        End Get
    End Property

    Public Function Read() As Boolean
        Return Reader.Read()
    End Function

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return Reader(name)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Reader.Dispose()
    End Sub

End Class

' Fills a DataTable from a command: Fill(dataTable) comes from DbDataAdapter.
Public Class OleDbDataAdapter
    Inherits DbDataAdapter

    Public Sub New(selectCommand As OleDbCommand)
        Me.SelectCommand = selectCommand.Command
    End Sub

End Class
