' Wraps one of three ADO.NET connection kinds (SQL Server client, OLE DB or ODBC) behind a single
' object, with Provider choosing which connection field the methods use. Provider must be set
' before Open, CloseConnection and CreateCommand, since each of them branches on it. Open reports
' failures through ExceptionMessage instead of throwing. CreateCommand then passes the connection
' for the chosen provider on to a DBCommand.
Imports System.Data.Odbc
Imports System.Data.OleDb

Namespace SQLDumper.Dumper.Database
    Public Class DBConnection
        ''' <summary>
        ''' Only the field that matches Provider is read or set by the methods below.
        ''' </summary>
        Private _sql_conn As SqlClient.SqlConnection
        Private _odbc_conn As OdbcConnection
        Private _oledb_conn As OleDbConnection
        Private _ex As Exception
        Private _connected As Boolean = False

        Public ReadOnly Property FullServerVersion() As String
            Get
                ' Reads only the SQL client connection, so it needs Provider SQLClient and a
                ' successful Open; otherwise _sql_conn is Nothing.
                Return "SQL Server " & _sql_conn.ServerVersion & ", at [" & _sql_conn.WorkstationId & "]"
            End Get
        End Property

        Public ReadOnly Property ServerVersion() As Integer
            Get
                ' Takes the first two characters of the version string as the major number; for
                ' example, "10.50.1600" gives "10" and then 10.
                Return CInt(_sql_conn.ServerVersion.Substring(0, 2))
            End Get
        End Property

        ''' <summary>
        ''' Open sets this on failure and never clears it on success, so it can still hold the
        ''' message of an earlier failed attempt.
        ''' </summary>
        Public ExceptionMessage As String

        Private _Provider As Types.Providers
        Private _conn_string As String
        Public ReadOnly Property ConnectionString() As String
            Get
                Return _conn_string
            End Get
        End Property

        Public Property Provider() As Types.Providers
            Get
                Return _Provider
            End Get
            Set(ByVal value As Types.Providers)
                _Provider = value
            End Set
        End Property

        Public ReadOnly Property Connected() As Boolean
            Get
                Return _connected
            End Get
        End Property

        Sub New()

        End Sub

        ''' <summary>
        ''' An empty argument reopens with the string kept from an earlier call. A connection still
        ''' open is closed first. Failures are not thrown: the message goes to ExceptionMessage and
        ''' the connection field is set back to Nothing.
        ''' </summary>
        Public Sub Open(Optional ByVal connection_string As String = "")
            If connection_string.Length > 0 Then _conn_string = connection_string
            ' Runs before the new connection is built, so the old connection for the current
            ' Provider is closed and _connected starts out False. It stays False if the Open below
            ' throws.
            CloseConnection()
            Select Case Provider
                Case Types.Providers.SQLClient
                    _sql_conn = New SqlClient.SqlConnection(_conn_string)
                    Try
                        _sql_conn.Open()
                        ' Reached only when Open returns without throwing.
                        _connected = True
                    Catch ex As Exception
                        ExceptionMessage = ex.Message
                        _sql_conn.Dispose()
                        _sql_conn = Nothing
                    End Try
                Case Types.Providers.OLEDB
                    _oledb_conn = New OleDbConnection(_conn_string)
                    Try
                        _oledb_conn.Open()
                        _connected = True
                    Catch ex As Exception
                        ExceptionMessage = ex.Message
                        _oledb_conn.Dispose()
                        _oledb_conn = Nothing
                    End Try
                Case Types.Providers.ODBC
                    _odbc_conn = New OdbcConnection(_conn_string)
                    Try
                        _odbc_conn.Open()
                        _connected = True
                    Catch ex As Exception
                        ExceptionMessage = ex.Message
                        _odbc_conn.Dispose()
                        _odbc_conn = Nothing
                    End Try
            End Select

        End Sub

        Public Sub CloseConnection()
            ' Each field is checked for Nothing before Close, so calling this twice, or before any
            ' Open, does not fail.
            Select Case Provider
                Case Types.Providers.SQLClient
                    If Not IsNothing(_sql_conn) Then _sql_conn.Close()
                    _sql_conn = Nothing
                    _connected = False
                Case Types.Providers.OLEDB
                    If Not IsNothing(_oledb_conn) Then _oledb_conn.Close()
                    _oledb_conn = Nothing
                    _connected = False
                Case Types.Providers.ODBC
                    If Not IsNothing(_odbc_conn) Then _odbc_conn.Close()
                    _odbc_conn = Nothing
                    _connected = False
            End Select
        End Sub

        ''' <summary>
        ''' The DBCommand gets the connection field for the current Provider, which is Nothing if
        ''' Open has not succeeded. A Provider value that matches no case falls through to a
        ''' parameterless DBCommand.
        ''' </summary>
        Public Function CreateCommand(Optional ByVal CommandText As String = "") As DBCommand
            Select Case Provider
                Case Types.Providers.SQLClient
                    Return New DBCommand(_sql_conn, CommandText)
                Case Types.Providers.OLEDB
                    Return New DBCommand(_oledb_conn, CommandText)
                Case Types.Providers.ODBC
                    Return New DBCommand(_odbc_conn, CommandText)
            End Select
            Return New DBCommand
        End Function
    End Class
End Namespace
