Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc

Namespace SQLDumper.Dumper.Database
    ''' <summary>
    ''' Holds one of three ADO.NET commands. The constructor used fixes the provider, and
    ''' ExecuteReader wraps that command's reader in a DBReader.
    ''' </summary>
    Public Class DBCommand
        Private _sqlcommand As SqlCommand
        Private _oledbcommand As OleDbCommand
        Private _odbccommand As OdbcCommand

        Private _Provider As Types.Providers

        Public Sub New(ByVal Connection As SqlConnection, ByVal CommandText As String)
            _sqlcommand = New SqlCommand(CommandText, Connection)
            _Provider = Types.Providers.SQLClient
        End Sub

        Public Sub New(ByVal Connection As OleDbConnection, ByVal CommandText As String)
            _oledbcommand = New OleDbCommand(CommandText, Connection)
            _Provider = Types.Providers.OLEDB
        End Sub

        Public Sub New(ByVal Connection As OdbcConnection, ByVal CommandText As String)
            _odbccommand = New OdbcCommand(CommandText, Connection)
            _Provider = Types.Providers.ODBC
        End Sub

        ''' <summary>
        ''' No command is set here, so ExecuteReader gives an empty DBReader.
        ''' </summary>
        Sub New()
            _Provider = CType(-1, Types.Providers)
        End Sub

        Public Function ExecuteReader() As DBReader
            Select Case _Provider
                Case Types.Providers.SQLClient
                    Return New DBReader(_sqlcommand.ExecuteReader())
                Case Types.Providers.OLEDB
                    Return New DBReader(_oledbcommand.ExecuteReader())
                Case Types.Providers.ODBC
                    Return New DBReader(_odbccommand.ExecuteReader())
            End Select
            Return New DBReader
        End Function
    End Class
End Namespace
