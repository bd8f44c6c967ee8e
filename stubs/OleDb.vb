' Stand-in for the Access database and its OLE DB provider, which can't be had here (Mono's
' System.Data.OleDb is not implemented): only the members that the module and its callers use,
' handing the work on to SQLite through Mono.Data.Sqlite. The connection string is SQLite's
' ("Data Source=<file>"); unnamed ? parameters bind in the order they were added, as in OLE DB.

Public Class OleDbConnection
    Friend ReadOnly Connection As SqliteConnection

    Public Sub New(ByVal connectionString As String)
        Connection = New SqliteConnection(connectionString)
    End Sub

    Public Sub Open()
        Connection.Open()
    End Sub
End Class

Public Class OleDbCommand
    Private ReadOnly Command As SqliteCommand
    Public ReadOnly Parameters As OleDbParameterCollection

    Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
        Command = New SqliteCommand(sql, connection.Connection)
        Parameters = New OleDbParameterCollection(Command.Parameters)
    End Sub

    Public Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(Command.ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return Command.ExecuteNonQuery()
    End Function
End Class

Public Class OleDbParameterCollection
    Private ReadOnly Parameters As SqliteParameterCollection

    Friend Sub New(ByVal parameters As SqliteParameterCollection)
        Me.Parameters = parameters
    End Sub

    Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
        Parameters.AddWithValue(name, value)
    End Sub
End Class

Public Class OleDbDataReader
    Private ReadOnly Reader As SqliteDataReader

    Friend Sub New(ByVal reader As SqliteDataReader)
        Me.Reader = reader
    End Sub

    Public Function Read() As Boolean
        Return Reader.Read()
    End Function

    Public Sub Close()
        Reader.Close()
    End Sub

    Default Public ReadOnly Property Item(ByVal columnName As String) As Object
        Get
            Return Reader(columnName)
        End Get
    End Property
End Class
