' Stand-in for Oracle's ODP.NET managed driver (Oracle.ManagedDataAccess.Client), which is not served
' here: the classes and members the program calls, each handing its work to a PostgreSQL server
' through Npgsql. The dictionary views the program reads are made by oracle-dictionary.sql.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace Global.Oracle.ManagedDataAccess.Client

    ''' <summary>
    ''' "User Id=…;Password=…; Data Source=host:port/name;" names the PostgreSQL login, host, port
    ''' and database; host/name takes port 5432. Other keys, such as DBA Privilege, are passed over.
    ''' </summary>
    Public Class OracleConnection
        Implements IDisposable

        Public Property ConnectionString As String = ""
        Friend Connection As NpgsqlConnection

        Public Sub Open()
            Dim builder As New NpgsqlConnectionStringBuilder()
            For Each part As String In ConnectionString.Split(";"c)
                Dim pos As Integer = part.IndexOf("="c)
                If pos < 0 Then Continue For
                Dim value As String = part.Substring(pos + 1).Trim()
                Select Case part.Substring(0, pos).Trim().ToUpperInvariant()
                    Case "USER ID"
                        builder.Username = value
                    Case "PASSWORD"
                        builder.Password = value
                    Case "DATA SOURCE"
                        Dim source As Match = Regex.Match(value, "^([^:/]+)(?::(\d+))?/(.+)$")
                        If Not source.Success Then
                            Throw New OracleException("Data Source is not host:port/name: " & value, Nothing)
                        End If
                        builder.Host = source.Groups(1).Value
                        builder.Port = If(source.Groups(2).Success, CInt(source.Groups(2).Value), 5432)
                        builder.Database = source.Groups(3).Value
                End Select
            Next
            Close()
            Connection = New NpgsqlConnection(builder.ConnectionString)
            Try
                Connection.Open()
            Catch ex As NpgsqlException
                Connection = Nothing
                Throw New OracleException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            If Connection IsNot Nothing Then Connection.Dispose()
            Connection = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ''' <summary>
    ''' Runs the SQL as written, but for the two Oracle forms PostgreSQL lacks: the outer-join mark
    ''' "(+)" is dropped, and ANALYZE TABLE name COMPUTE STATISTICS runs as ANALYZE name.
    ''' Parameters bind to :name in the SQL.
    ''' </summary>
    Public Class OracleCommand
        Implements IDisposable

        Public Property Connection As OracleConnection
        Public Property CommandText As String = ""
        Public Property CommandTimeout As Integer = 0
        Public Property BindByName As Boolean = False
        ' PostgreSQL has no LONG columns: every value is fetched whole, whatever this says.
        Public Property InitialLONGFetchSize As Integer = 0
        Public ReadOnly Property Parameters As New Dictionary(Of String, Object)

        Private Function Execute(Of T)(run As Func(Of NpgsqlCommand, T)) As T
            Dim sql As String = CommandText.Replace("(+)", "")
            sql = Regex.Replace(sql, "^\s*ANALYZE\s+TABLE\s+(.+?)\s+COMPUTE\s+STATISTICS\s*$", "ANALYZE $1",
                                RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim command As New NpgsqlCommand(sql, Connection.Connection)
            command.CommandTimeout = CommandTimeout
            For Each parameter As KeyValuePair(Of String, Object) In Parameters
                command.Parameters.AddWithValue(parameter.Key, If(parameter.Value, DBNull.Value))
            Next
            Try
                Return run(command)
            Catch ex As NpgsqlException
                Throw New OracleException(ex.Message, ex)
            End Try
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return Execute(Function(command) New OracleDataReader(command.ExecuteReader()))
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Execute(Function(command) command.ExecuteNonQuery())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OracleDataReader
        Implements IDisposable

        Friend ReadOnly Reader As NpgsqlDataReader

        Friend Sub New(reader As NpgsqlDataReader)
            Me.Reader = reader
        End Sub

        ''' <summary>The column's value by name, in any case; DBNull for NULL.</summary>
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return Reader.GetValue(Reader.GetOrdinal(name))
            End Get
        End Property

        Public Function Read() As Boolean
            Try
                Return Reader.Read()
            Catch ex As NpgsqlException
                Throw New OracleException(ex.Message, ex)
            End Try
        End Function

        Public Function IsDBNull(index As Integer) As Boolean
            Return Reader.IsDBNull(index)
        End Function

        Public Sub Close()
            Reader.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Reader.Dispose()
        End Sub
    End Class

    Public Class OracleDataAdapter
        Public Property SelectCommand As OracleCommand

        Public Sub New(sql As String, connection As OracleConnection)
            SelectCommand = New OracleCommand With {.CommandText = sql, .Connection = connection}
        End Sub

        Public Function Fill(table As DataTable) As Integer
            Dim before As Integer = table.Rows.Count
            Using reader As OracleDataReader = SelectCommand.ExecuteReader()
                table.Load(reader.Reader)
            End Using
            Return table.Rows.Count - before
        End Function
    End Class

    ''' <summary>A failure from PostgreSQL or the network; Errors holds its message.</summary>
    Public Class OracleException
        Inherits System.Data.Common.DbException

        Public ReadOnly Property Errors As New OracleErrorCollection

        Friend Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
            Errors.Add(New OracleError(message))
        End Sub
    End Class

    Public Class OracleErrorCollection
        Inherits Collection(Of OracleError)
    End Class

    Public Class OracleError
        Public ReadOnly Property Message As String

        Friend Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

End Namespace
