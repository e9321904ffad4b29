' Presents a data reader from any of the three providers through one set of members. Each
' constructor overload stores its reader and records the matching provider, and every method then
' forwards to that one reader. A reader built with the parameterless constructor has no reader
' stored and matches no case. In that case Read and HasRows give False, FieldCount gives 0, both
' Item functions give a new plain Object, and Close does nothing.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc

Namespace SQLDumper.Dumper.Database
    Public Class DBReader
        Private _sqldatareader As SqlDataReader
        Private _oledbdatareader As OleDbDataReader
        Private _odbcdatareader As OdbcDataReader

        Private _Provider As Types.Providers

        ''' <summary>
        ''' Setting _Provider here keeps the provider tied to the reader type, so it never has to be
        ''' set separately.
        ''' </summary>
        Public Sub New(ByVal DataReader As SqlDataReader)
            _sqldatareader = DataReader
            _Provider = Types.Providers.SQLClient
        End Sub

        Public Sub New(ByVal DataReader As OleDbDataReader)
            _oledbdatareader = DataReader
            _Provider = Types.Providers.OLEDB
        End Sub

        Public Sub New(ByVal DataReader As OdbcDataReader)
            _odbcdatareader = DataReader
            _Provider = Types.Providers.ODBC
        End Sub

        Sub New()

        End Sub

        ''' <summary>
        ''' Moves to the next row and returns False once no rows are left. It must be called, and
        ''' must return True, before Item can read a row.
        ''' </summary>
        Public Function Read() As Boolean
            Select Case _Provider
                Case Types.Providers.SQLClient
                    Return _sqldatareader.Read()
                Case Types.Providers.OLEDB
                    Return _oledbdatareader.Read()
                Case Types.Providers.ODBC
                    Return _odbcdatareader.Read()
            End Select
        End Function

        ''' <summary>
        ''' Column ordinal counted from zero, valid from 0 to FieldCount - 1 for the current row.
        ''' </summary>
        Public Function Item(ByVal i As Integer) As Object
            Select Case _Provider
                Case Types.Providers.SQLClient
                    Return _sqldatareader.Item(i)
                Case Types.Providers.OLEDB
                    Return _oledbdatareader.Item(i)
                Case Types.Providers.ODBC
                    Return _odbcdatareader.Item(i)
            End Select
            Return New Object
        End Function

        ''' <summary>
        ''' Looks the column up by name in the current row rather than by position.
        ''' </summary>
        Public Function Item(ByVal name As String) As Object
            Select Case _Provider
                Case Types.Providers.SQLClient
                    Return _sqldatareader.Item(name)
                Case Types.Providers.OLEDB
                    Return _oledbdatareader.Item(name)
                Case Types.Providers.ODBC
                    Return _odbcdatareader.Item(name)
            End Select
            Return New Object
        End Function

        ''' <summary>
        ''' Tells whether the result has any row, without moving the position that Read advances.
        ''' </summary>
        Public Function HasRows() As Boolean
            Select Case _Provider
                Case Types.Providers.SQLClient
                    Return _sqldatareader.HasRows
                Case Types.Providers.OLEDB
                    Return _oledbdatareader.HasRows
                Case Types.Providers.ODBC
                    Return _odbcdatareader.HasRows
            End Select
        End Function

        ''' <summary>
        ''' Number of columns in the current result, which gives the upper bound for the ordinal
        ''' form of Item.
        ''' </summary>
        Public Function FieldCount() As Integer
            Select Case _Provider
                Case Types.Providers.SQLClient
                    Return _sqldatareader.FieldCount
                Case Types.Providers.OLEDB
                    Return _oledbdatareader.FieldCount
                Case Types.Providers.ODBC
                    Return _odbcdatareader.FieldCount
            End Select
        End Function

        ''' <summary>
        ''' Closes only the wrapped reader for the stored provider.
        ''' </summary>
        Public Sub Close()
            Select Case _Provider
                Case Types.Providers.SQLClient
                    _sqldatareader.Close()
                Case Types.Providers.OLEDB
                    _oledbdatareader.Close()
                Case Types.Providers.ODBC
                    _odbcdatareader.Close()
            End Select
        End Sub

    End Class
End Namespace
