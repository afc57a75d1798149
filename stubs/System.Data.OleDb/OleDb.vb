' Stand-in for OleDb and the Jet database engine: only the members the page calls, each handed
' on to SQLite through Mono.Data.Sqlite.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Connection As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Connection = New SqliteConnection(connectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly Command As SqliteCommand
        Public ReadOnly Parameters As OleDbParameterCollection

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            Command = New SqliteCommand(connection.Connection)
            Parameters = New OleDbParameterCollection(Command)
            CommandText = sql
        End Sub

        ''' <summary>Jet's @@IDENTITY becomes SQLite's last inserted row id on this connection.</summary>
        Public Property CommandText() As String
            Get
                Return Command.CommandText
            End Get
            Set(ByVal value As String)
                Command.CommandText = Text.RegularExpressions.Regex.Replace(value, "@@IDENTITY", "last_insert_rowid()", Text.RegularExpressions.RegexOptions.IgnoreCase)
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Command.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return Command.ExecuteScalar()
        End Function

        ''' <summary>The open reader, which data binding enumerates.</summary>
        Public Function ExecuteReader() As IEnumerable
            Return Command.ExecuteReader()
        End Function
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly Command As SqliteCommand

        Friend Sub New(ByVal command As SqliteCommand)
            Me.Command = command
        End Sub

        Public Sub Add(ByVal name As String, ByVal value As Object)
            ' Real OleDb binds parameters by position and ignores their names, but SQLite binds
            ' them by name here, so each name must match a placeholder in the SQL.
            Command.Parameters.AddWithValue(name, value)
        End Sub
    End Class

End Namespace
