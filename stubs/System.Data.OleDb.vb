' Stand-in for System.Data.OleDb, which Mono lacks: the OLE DB calls of the page, run on SQLite.
Namespace System.Data.OleDb
    Public Class OleDbConnection
        Friend Connection As Mono.Data.Sqlite.SqliteConnection

        Public Sub New(connectionString As String)
            ' The whole string goes to SQLite unchanged, unlike the real OleDbConnection, which
            ' picks its OLE DB provider from the Provider keyword.
            Connection = New Mono.Data.Sqlite.SqliteConnection(connectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Dispose()
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Private Command As Mono.Data.Sqlite.SqliteCommand
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Sub New(cmdText As String, connection As OleDbConnection)
            Command = New Mono.Data.Sqlite.SqliteCommand(cmdText, connection.Connection)
            Parameters.Items = Command.Parameters
        End Sub

        Public Function ExecuteScalar() As Object
            Return Command.ExecuteScalar()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader With {.Source = Command.ExecuteReader()}
        End Function

        Public Sub Dispose()
            Command.Dispose()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend Items As Mono.Data.Sqlite.SqliteParameterCollection

        ' OLE DB parameters are positional: only a parameter without a name is bound to the next "?".
        Public Sub AddWithValue(parameterName As String, value As Object)
            Items.AddWithValue(Nothing, value)
        End Sub
    End Class

    Public Class OleDbDataReader
        Friend Source As Mono.Data.Sqlite.SqliteDataReader

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Source.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Return Source.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return Source(name)
            End Get
        End Property

        Public Sub Dispose()
            Source.Dispose()
        End Sub
    End Class
End Namespace
