' Turns a day/month/year string, optionally followed by hour, minute and second, into a DateTime,
' and reports any failure as an NTSException.
#Region "Imports"

Imports BusinessLogicLayer
Imports DataLayer

Imports System.Data.SqlClient

Imports SytaVan.CLN__STD
Imports SytaVan.CLN__STD.CustomTypesGrid
#End Region

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Controllo Contabile Esterno"

#Region "GctlCreaControlloExt_TraduciData"
    Public Function GctlCreaControlloExt_TraduciData(ByVal strData As String) As DateTime
        Try
            ' Splitting on all four separators gives three parts for a date alone and six for
            ' dd/MM/yyyy HH.mm.ss.
            Dim vctData As String() = strData.Split(New Char() {"/"c, " "c, "."c, ":"c})
            If vctData.Length = 3 Then
                Return New DateTime(vctData(2), vctData(1), vctData(0))
            Else
                ' Any count other than three is read as six parts, and fewer parts make the
                ' indexing fail into the Catch.
                Return New DateTime(vctData(2), vctData(1), vctData(0), vctData(3), vctData(4), vctData(5))
            End If
        Catch SysErr As Exception
            Throw New NTSException(GestError(SysErr, Me, "Errore durante la conversione del valore minimo\massimo delle date dei campi personalizzati." & vbNewLine & _
                                  "Assicurarsi che nel file .XML il formato della data sia dd/MM/yyyy HH.mm.ss", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#End Region

End Class
