' Exposes remotable entry points: the class derives from MarshalByRefObject, and most methods pass
' their arguments unchanged to oLbBase and return its result. Every method catches any exception
' and rethrows it as an NTSException built by CLN__STD.GestError with oApp.InfoError, so callers
' only ever see that one exception type. Two methods do their own work. ParseSqlUnicode rewrites
' SQL text so that string literals holding non-ASCII characters get an N prefix when the target
' database is flagged as Unicode. RitornaConfigurazioneEmailDef reads the best-matching emaildef
' row through OpenRecordset.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.Common


Partial Public Class CLD__BASE
	Inherits System.MarshalByRefObject

    ''' <summary>
    ''' Hands the job number, both instance ids, every cost and revenue total, the company code and
    ''' the connection to oLbBase.RicalcolaCommessa, and returns its Boolean as is.
    ''' </summary>
    Public Overridable Function RicalcolaCommessa(ByVal lInstidTTTasks0 As Integer, ByVal lComm As Integer, ByVal lInstidTTprevent As Integer, ByVal dCostototalecommessa As Decimal, ByVal dPrezzototalecommessa As Decimal, ByVal dPrezzoconcordatocommessa As Decimal, ByVal dCostoeffettivocommessa As Decimal, ByVal dCostorimanentecommessa As Decimal, ByVal dCostoprogrammatocommessa As Decimal, ByVal dCostodifferenzecommessa As Decimal, ByVal dCostototaleeffettivocommessa As Decimal, ByVal dCostototalerimanentecommessa As Decimal, ByVal dCostototaleprogrammatocommessa As Decimal, ByVal dCostototaledifferenzecommessa As Decimal, ByVal dCostoindirettototalecommessa As Decimal, ByVal dCostoindirettoeffettivocommessa As Decimal, ByVal dCostoindirettoprogrammatocommessa As Decimal, ByVal dRicavodefinitivoprevistocommessa As Decimal, ByVal dRicavodefinitivoeffettivocommessa As Decimal, ByVal dRicavodefinitivorimanentecommessa As Decimal, ByVal dRicavodefinitivodifferenzecommessa As Decimal, ByVal dRicavoaccontoprevistocommessa As Decimal, ByVal dRicavoaccontoeffettivocommessa As Decimal, ByVal dRicavoaccontorimanentecommessa As Decimal, ByVal dRicavoaccontodifferenzecommessa As Decimal, ByVal strDitta As String, ByRef dbConn As DbConnection) As Boolean
        Try
            Return oLbBase.RicalcolaCommessa(lInstidTTTasks0, lComm, lInstidTTprevent, dCostototalecommessa, dPrezzototalecommessa, dPrezzoconcordatocommessa, dCostoeffettivocommessa, dCostorimanentecommessa, dCostoprogrammatocommessa, dCostodifferenzecommessa, dCostototaleeffettivocommessa, dCostototalerimanentecommessa, dCostototaleprogrammatocommessa, dCostototaledifferenzecommessa, dCostoindirettototalecommessa, dCostoindirettoeffettivocommessa, dCostoindirettoprogrammatocommessa, dRicavodefinitivoprevistocommessa, dRicavodefinitivoeffettivocommessa, dRicavodefinitivorimanentecommessa, dRicavodefinitivodifferenzecommessa, dRicavoaccontoprevistocommessa, dRicavoaccontoeffettivocommessa, dRicavoaccontorimanentecommessa, dRicavoaccontodifferenzecommessa, strDitta, dbConn)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
    ''' <summary>
    ''' This overload takes no connection and forwards Nothing in its place. The overload below
    ''' passes the caller's connection instead.
    ''' </summary>
    Public Overridable Function AggiornaPadri(ByVal lInstidTTTasks0 As Integer, ByVal lComm As Integer, ByVal lInstidTTprevent As Integer, ByVal strDitta As String) As Boolean
        Try
            Return oLbBase.AggiornaPadri(lInstidTTTasks0, lComm, lInstidTTprevent, strDitta, Nothing)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
    Public Overridable Function AggiornaPadri(ByVal lInstidTTTasks0 As Integer, ByVal lComm As Integer, ByVal lInstidTTprevent As Integer, ByVal strDitta As String, ByRef dbConn As DbConnection) As Boolean
        Try
            Return oLbBase.AggiornaPadri(lInstidTTTasks0, lComm, lInstidTTprevent, strDitta, dbConn)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Returns strIn unchanged unless the SQLUnicode flag is set; the flag comes from oApp.DbAp
    ''' when bArcproc is True and from oApp.Db otherwise. When the flag is set, each character above
    ''' code 127 is found. The scan then walks left to the opening quote of the enclosing literal
    ''' and inserts an N before that quote if none is there yet.
    ''' </summary>
    Public Function ParseSqlUnicode(ByVal strIn As String, ByVal bArcproc As Boolean) As String
        ParseSqlUnicode = strIn

        Dim I As Integer
        Dim nPrimoApici As Integer
        Dim nUltimoApici As Integer
        Dim nInizioPrimaPassata As Integer
        Try

            Dim bSQLUnicode As Boolean
            If bArcproc Then
                bSQLUnicode = oApp.DbAp.SQLUnicode
            Else
                bSQLUnicode = oApp.Db.SQLUnicode
            End If
            If Not bSQLUnicode Then Exit Function

            nInizioPrimaPassata = 0
            nPrimoApici = 0
            I = -1
            nUltimoApici = -1
            ' Inserting an N shifts the rest of the string right by one, so the For loop restarts
            ' through ConfermaUnicode at I + 1, where the current character now sits. That
            ' position equals nUltimoApici + 1, so the character counts as a continuation and is
            ' not prefixed again.
            Do
                For I = nInizioPrimaPassata To strIn.Length - 1
                    If AscW(strIn.Chars(I)) > 127 Then
                        ' A character directly after the last one handled belongs to the same run
                        ' of non-ASCII text, so it needs no backward scan.
                        If I = (nUltimoApici + 1) Then
                            nUltimoApici = I 'Sono già in una serie di dati continui da mettere unicode
                        Else
                            nUltimoApici = I
                            nPrimoApici = I - 1
                            ' Walks left to the nearest quote. A quote preceded by another quote
                            ' is an escaped '' inside the literal, so the scan jumps over the pair
                            ' and keeps going. Example: in = 'l''à' the scan from à first meets
                            ' the second quote of '', skips both quotes, and stops at the quote
                            ' that opens the literal.
                            Do
                                Do While strIn.Chars(nPrimoApici) <> "'"c
                                    nPrimoApici = nPrimoApici - 1
                                Loop
                                If nPrimoApici > 0 AndAlso strIn.Chars(nPrimoApici - 1) = "'"c Then
                                    nPrimoApici = nPrimoApici - 2
                                Else
                                    Exit Do
                                End If
                            Loop

                            ' A literal that already starts with N, including one prefixed earlier
                            ' in this same call, is left alone and the loop moves on. Example: in
                            ' 'àbè' the N is added for à; when è is reached, its backward scan
                            ' finds N before the quote, so nothing more changes.
                            If strIn.Chars(nPrimoApici - 1) <> "N"c Then
                                strIn = strIn.Substring(0, nPrimoApici) & "N" & strIn.Substring(nPrimoApici)
                                nInizioPrimaPassata = I + 1
                                GoTo ConfermaUnicode
                            End If
                        End If
                    Else

                    End If
                Next
                ' Reached only after a full pass finds nothing left to prefix, so the rewritten
                ' text is returned.
                ParseSqlUnicode = strIn
                Exit Function
ConfermaUnicode:
            Loop

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Forwards the dataset, state, NetPro database name, error-text holder and connection to
    ''' oLbBase and returns its result.
    ''' </summary>
    Public Overridable Function SalvaOrdineAggNetPro(ByRef ds As System.Data.DataSet, ByVal strState As String, ByVal strNetProDB As String, ByRef strErr As String, ByRef dbConn As DbConnection) As Boolean

        Try
            Return oLbBase.SalvaOrdineAggNetPro(ds, strState, strNetProDB, strErr, dbConn)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Passes the dataset, the connection and the four order DataTables through to oLbBase,
    ''' returning its Boolean.
    ''' </summary>
    Public Overridable Function SalvaOrdineAggNetPro_CaricaOrDaMovmag(ByRef ds As System.Data.DataSet, ByRef dbConn As DbConnection, ByRef dttOrd As System.Data.DataTable, ByRef dttOrdImp As System.Data.DataTable, ByRef dttOrdAtt As System.Data.DataTable, ByRef dttOrdAss As System.Data.DataTable) As Boolean

        Try
            Return oLbBase.SalvaOrdineAggNetPro_CaricaOrDaMovmag(ds, dbConn, dttOrd, dttOrdImp, dttOrdAtt, dttOrdAss)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Forwards the dataset, state, NetPro database name and connection to oLbBase and returns its
    ''' result.
    ''' </summary>
    Public Overridable Function DeleteDocAggNetPro(ByRef ds As System.Data.DataSet, ByVal strState As String, ByVal strNetProDB As String, ByRef dbConn As DbConnection) As Boolean
        Try
            Return oLbBase.DeleteDocAggNetPro(ds, strState, strNetProDB, dbConn)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Forwards the order key (company, type, year, series, number and row) to oLbBase and returns
    ''' the Boolean it reports.
    ''' </summary>
    Public Overridable Function GetStatusEXEOrdineNetpro(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumord As Integer, ByVal nRiga As Integer) As Boolean
        Try
            Return oLbBase.GetStatusEXEOrdineNetpro(strDitta, strTipork, nAnno, strSerie, lNumord, nRiga)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function NetProCallSocket(ByVal strDitta As String, ByVal strOperaz As String, ByVal strBatch As String) As Boolean
        Try
            Return oLbBase.NetProCallSocket(strDitta, strOperaz, strBatch)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Reads at most one emaildef row from the DBAZI database for strTipoRk. The row may have the
    ''' generic type 'E' or strTipo, and the wildcard series '*' or strSerie. The ORDER BY puts an
    ''' exact series ahead of '*', and within that puts strTipo ahead of 'E', so the series match
    ''' outranks the type match. Example: if the rows (E,*), (strTipo,*) and (E,strSerie) exist,
    ''' (E,strSerie) is returned.
    ''' </summary>
    Public Overridable Function RitornaConfigurazioneEmailDef(ByVal strTipo As String, ByVal strTipoRk As String, ByVal strSerie As String) As DataTable
        Dim strSQL As String = ""
        Try
            strSQL = "SELECT TOP 1 * FROM emaildef " & _
                     " WHERE em_tipo IN ('E', " & CLN__STD.CStrSQL(strTipo) & ")" & _
                     "   AND em_tipork = " & CLN__STD.CStrSQL(strTipoRk) & _
                     "   AND em_serie IN ('*', " & CLN__STD.CStrSQL(strSerie) & ") " & _
                     "ORDER BY CASE WHEN em_serie = '*' THEN 1 ELSE 0 END, CASE WHEN em_tipo = 'E' THEN 1 ELSE 0 END "
            Return Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
        Catch ex As Exception
            ' The query text is passed to GestError along with the exception, unlike the other
            ' methods, which pass an empty string.
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Forwards the company code and account number to oLbBase and returns its answer unchanged.
    ''' </summary>
    Public Overridable Function IsSoggettoconDichiarazioni(ByVal strDitta As String, ByVal lConto As Integer) As Boolean
        Try
            Return oLbBase.IsSoggettoconDichiarazioni(strDitta, lConto)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

End Class
