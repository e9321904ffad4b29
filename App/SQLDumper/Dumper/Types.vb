' Declares integer-backed enums for data providers, SQL value kinds, authentication methods,
' output encodings and column constraints. Each member has an explicit value, so its number stays
' fixed, which matters where a value is matched against a combo-box index.
Namespace SQLDumper.Dumper
Public Class Types

    Public Enum Providers As Integer
        SQLClient = 0
        OLEDB = 1
        ODBC = 2
    End Enum

    Public Enum SQL As Integer
        sqlInt = 0
        sqlString = 1
        sqlStringUnicode = 2
        sqlDateTime = 3
        sqlBinary = 4
        sqlBoolean = 5
        sqlGUID = 6
    End Enum

    ''' <summary>
    ''' These values match cmb_auth_method indices.
    ''' </summary>
    Public Enum AuthenticationMethod As Integer
        SQLServer = 0
        Windows = 1
    End Enum

    ''' <summary>
    ''' Compared with cmbEncoding.SelectedIndex in GetCurrentEncoding, so these values must follow
    ''' that combo's item order; Other makes the form take the encoding name from txtEncoding.
    ''' </summary>
    Public Enum EncodingTypes As Integer
        ANSIDefault = 0
        Unicode = 1
        UTF8 = 2
        ASCII = 3
        Other = 4
    End Enum

    Public Enum COLUMN_CONSTRAINT_TYPE As Integer
        PRIMARY_KEY = 0
        FOREIGN_KEY = 1
        CHECK = 2
        UNIQUE = 3
        NONE = 4
    End Enum

End Class
End Namespace
