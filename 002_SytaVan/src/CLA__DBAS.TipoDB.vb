Option Strict Off
Option Explicit On

Partial Public Class CLA__DBAS

    ''' <summary>
    ''' Tipo di database di destinazione passato a CLN__STD.ParseSql (1 = SQLite).
    ''' </summary>
    Public Enum TipoDB
        SQLite = 1
    End Enum

End Class
