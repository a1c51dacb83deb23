' Shared helpers for a data layer and its user interface. GetStrBit turns two decimal masks into
' one 60-character flag string, with one 'S' or 'N' per bit. CheckCellaShort sets a null proposed
' value to zero for Int16 columns. AddDirSep makes sure a path ends with a separator, and reports
' any error to a log file or a message box.
Option Strict Off
Option explicit On

Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Security.Cryptography


Imports System
Imports System.IO
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors
Imports DevExpress.LookAndFeel
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Management
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksums

Partial Public Class CLN__STD


    Public Shared Function GetStrBit(ByVal lModuli As Decimal, ByVal lModuliExt As Decimal) As String
        Dim lTmp As Decimal
        Dim strBit As String = ""
        Dim strBitExt As String = ""

        ' Each pass takes off the lowest bit, least significant first. Halving and then flooring
        ' gives a different value only when the number is odd, so odd gives 'S'. For example, 6
        ' gives "N", then "S", and the leftover 1 adds "S", so the result is "NSS".
        While CLng(lModuli) >= 2
            lTmp = (lModuli / 2)
            lModuli = Int(lModuli / 2)
            If lModuli <> lTmp Then
                strBit = strBit & "S"
            Else
                strBit = strBit & "N"
            End If
        End While
        If CLng(lModuli) = 1 Then
            strBit = strBit & "S"
        Else
            strBit = strBit & "N"
        End If
        ' Pads with 'N' and cuts to exactly 30 flags, so the low 30 bits of each mask fill fixed
        ' positions.
        strBit = Left(strBit.PadRight(30, "N"c), 30)

        ' Works the same way as the first mask, and fills positions 31 to 60 of the result.
        While CLng(lModuliExt) >= 2
            lTmp = (lModuliExt / 2)
            lModuliExt = Int(lModuliExt / 2)
            If lModuliExt <> lTmp Then
                strBitExt = strBitExt & "S"
            Else
                strBitExt = strBitExt & "N"
            End If
        End While
        If CLng(lModuliExt) = 1 Then
            strBitExt = strBitExt & "S"
        Else
            strBitExt = strBitExt & "N"
        End If
        strBitExt = Left(strBitExt.PadRight(30, "N"c), 30)

        Return strBit + strBitExt
    End Function

    ''' <summary>
    ''' Sets strErr to empty and always returns True. A DBNull in an Int16 column becomes 0 before
    ''' it is stored.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function CheckCellaShort(ByRef oColumn As DataColumnChangeEventArgs, ByRef strErr As String) As Boolean
        strErr = ""
        If oColumn.Column.DataType.ToString = "System.Int16" Then
            If oColumn.ProposedValue.Equals(DBNull.Value) Then
                oColumn.ProposedValue = 0
                Return True
            End If
        End If
        Return True
    End Function

    Public Shared Sub AddDirSep(ByRef strPathName As String)
        Try
            ' Appends strSep unless the trimmed path already ends with "/" or strSep. Trailing
            ' spaces are removed only when the separator is added.
            If (Right(Trim(strPathName), Len("/")) <> "/") And (Right(Trim(strPathName), Len(strSep)) <> strSep) Then
                strPathName = RTrim(strPathName) + strSep
            End If
        Catch ex As Exception
            ' When a batch log file exists for this process, the error goes to the log instead of
            ' a message box.
            If File.Exists(Dir + "\BusNetBatch_" & System.Diagnostics.Process.GetCurrentProcess.Id.ToString & ".log") Then
                WriteMsgBoxToLog("Error in AddDirSep" & vbCrLf & "Error: " & ex.Message)
            Else
                MsgBox("Error in AddDirSep" & vbCrLf & "Error: " & ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
            End If
        End Try
    End Sub

End Class
