' Stand-in for System.Data.OleDb over the Access (Jet/ACE) engine, which Mono does not implement and
' this machine does not have: the three classes the program calls, compiled into the program (a type
' declared in its own source wins over System.Data's) and handing the work to SQLite through
' Mono.Data.Sqlite. The database file named by Data Source is a SQLite file.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Connection As SqliteConnection

        ''' <summary>Takes an OLE DB connection string; only its Data Source is used.</summary>
        Public Sub New(strConnectionString As String)
            Dim objOleDb As New Common.DbConnectionStringBuilder() With {.ConnectionString = strConnectionString}
            Dim objSqlite As New SqliteConnectionStringBuilder() With {.DataSource = CStr(objOleDb("Data Source")), .FailIfMissing = True}
            Connection = New SqliteConnection(objSqlite.ConnectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String = ""

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(New SqliteCommand(CommandText, Connection.Connection).ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using objCommand As New SqliteCommand(CommandText, Connection.Connection)
                Return objCommand.ExecuteNonQuery()
            End Using
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly mReader As SqliteDataReader

        Friend Sub New(objReader As SqliteDataReader)
            mReader = objReader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return mReader.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(strName As String) As Object
            Get
                Return mReader(strName)
            End Get
        End Property

        Public Function Read() As Boolean
            Return mReader.Read()
        End Function

        Public Sub Close()
            mReader.Close()
        End Sub
    End Class

End Namespace
