' Reads document headers from the company database by type, year, series and number, looks up a
' place code by municipality or foreign state, and runs two maintenance statements on the DBPRC
' database. Each method builds one SQL text and sends it through OpenRecordset or Execute. Any
' exception is rethrown as an NTSException built by GestError, which also receives that SQL. The
' two header readers choose the table by document type letter: the first group reads testmag, the
' second reads testord, and "!" reads testoff with an extra version filter. Results come back
' through ByRef parameters, while the Boolean return reports the outcome.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Common
Imports Microsoft.VisualBasic

Imports SytaVan.CLN__STD

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Returns only the valuta and scorpo values of one header. For example, strTipork "!" with
    ''' lVers 2 reads testoff filtered by td_vers = 2, while "R" reads testord and ignores lVers.
    ''' </summary>
    Public Overridable Function RitornaDatiDocPerPDF(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumero As Integer, ByVal lVers As Integer, ByRef dttOut As DataTable) As Boolean

        Dim strSQL As String = ""

        Try

            Select Case strTipork

                Case "A", "B", "C", "D", "E", "F", "I", "N", "P", "S", "£"
                    strSQL = "SELECT tm_valuta AS valuta, tm_scorpo AS scorpo " & _
                             "FROM testmag WHERE codditt = " & CStrSQL(strDitta) & _
                                        " AND tm_tipork = " & CStrSQL(strTipork) & _
                                        " AND tm_anno = " & nAnno & _
                                        " AND tm_serie = " & CStrSQL(strSerie) & _
                                        " AND tm_numdoc = " & lNumero
                Case "R", "Q", "V", "#", "!"
                    strSQL = "SELECT td_valuta AS valuta, td_scorpo AS scorpo " & _
                             "FROM " & IIf(strTipork = "!", "testoff", "testord").ToString & _
                             " WHERE codditt = " & CStrSQL(strDitta) & _
                                " AND td_tipork = " & CStrSQL(strTipork) & _
                                " AND td_anno = " & nAnno & _
                                " AND td_serie = " & CStrSQL(strSerie) & _
                                " AND td_numord = " & lNumero & _
                                IIf(strTipork = "!", " AND td_vers = " & lVers, "").ToString
            End Select

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

            ' When no header matches, the table is cleared and disposed before False is returned,
            ' so callers must check the result before reading dttOut.
            If dttOut.Rows.Count = 0 Then
                dttOut.Clear()
                dttOut.Dispose()
                Return False
            End If

            Return True

        Catch Err As Exception

            ' Every failure is rethrown as NTSException built by GestError, which also receives
            ' the SQL text.
            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    ''' <summary>
    ''' Uses the same routing by type letter as RitornaDatiDocPerPDF but returns a wider row with
    ''' shared aliases (tipork, anno, serie, numero, conto, agente, destin). Callers can therefore
    ''' read a row from either table source by the same column names.
    ''' </summary>
    Public Overridable Function RitornaDataTablePerPDF(ByVal strDitta As String, ByVal strTipork As String, _
                                                         ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumero As Integer, _
                                                         ByVal lVers As Integer, ByRef dttOut As DataTable) As Boolean

        Dim strSQL As String = ""

        Try

            Select Case strTipork

                Case "A", "B", "C", "D", "E", "F", "I", "N", "P", "S", "£"
                    ' le_codlead and td_vers are constant 0 here, so this row has the same columns
                    ' as the order branch.
                    strSQL = "SELECT tm_tipork as tipork, tm_anno as anno, tm_serie as serie, tm_numdoc as numero, tm_conto as conto, tm_valuta as valuta, tm_scorpo as scorpo, tm_codagen as agente, tm_coddest AS destin, 0 as le_codlead, 0 as td_vers " & _
                             "FROM testmag WHERE codditt = " & CStrSQL(strDitta) & _
                                        " AND tm_tipork = " & CStrSQL(strTipork) & _
                                        " AND tm_anno = " & nAnno & _
                                        " AND tm_serie = " & CStrSQL(strSerie) & _
                                        " AND tm_numdoc = " & lNumero
                Case "R", "Q", "V", "#", "!"
                    ' Only "!" takes td_codlead and td_vers from the row; the other order types
                    ' get 0 for both, as the testmag branch does.
                    strSQL = "SELECT td_tipork as tipork, td_anno as anno, td_serie as serie, td_numord as numero, td_conto as conto, td_valuta as valuta, td_scorpo as scorpo, td_codagen as agente, td_coddest AS destin, " & _
                             IIf(strTipork = "!", "td_codlead", "0").ToString() & " as le_codlead, " & IIf(strTipork = "!", "td_vers", "0").ToString() & " as td_vers " & _
                             "FROM " & IIf(strTipork = "!", "testoff", "testord").ToString() & _
                             " WHERE codditt = " & CStrSQL(strDitta) & _
                                " AND td_tipork = " & CStrSQL(strTipork) & _
                                " AND td_anno = " & nAnno & _
                                " AND td_serie = " & CStrSQL(strSerie) & _
                                " AND td_numord = " & lNumero & _
                                IIf(strTipork = "!", " AND td_vers = " & lVers, "").ToString
            End Select

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

            ' The empty case is handled as in RitornaDatiDocPerPDF: the table is cleared and
            ' disposed, then False is returned.
            If dttOut.Rows.Count = 0 Then
                dttOut.Clear()
                dttOut.Dispose()
                Return False
            End If

            Return True

        Catch Err As Exception

            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    ''' <summary>
    ''' Reads every TABAEXT column for the company's rows with tb_tipork 'A'. It returns True even
    ''' when no row is found, unlike the two header readers.
    ''' </summary>
    Public Overridable Function GetDescrEstensioniArticoli(ByVal strDitta As String, ByRef dttOut As DataTable) As Boolean

        Dim strSQL As String = ""

        Try

            strSQL = "SELECT * FROM TABAEXT WHERE codditt = " & CStrSQL(strDitta) & " AND tb_tipork = 'A'"

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

            Return True

        Catch Err As Exception

            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    ''' <summary>
    ''' For stato "I" or empty, reads co_codcom4 from comuni by municipality code, or by name when
    ''' that code is empty. Any other stato reads tb_codpercf from tabstat, and the name, code and
    ''' province are ignored.
    ''' </summary>
    Public Overridable Function GetComunePerCodfisc(ByVal strCodcomu As String, ByVal strComune As String, ByVal strProv As String, ByVal strStato As String, ByRef strOut As String) As Boolean

        Dim strSQL As String = ""
        Dim dttComune As New DataTable

        Try

            If strStato = "I" Or strStato = "" Then
                If Len(strCodcomu) > 0 Then
                    strSQL = "SELECT co_codcom4 FROM comuni WHERE co_codcomu = " & CStrSQL(strCodcomu)
                Else
                    strSQL = "SELECT co_codcom4 FROM comuni WHERE co_denom = " & CStrSQL(strComune)
                End If
                ' The province filter is appended to whichever comuni query was chosen. For
                ' example, name 'X' with province 'Y' gives co_denom = 'X' AND co_prov = 'Y'.
                If strProv <> "" Then
                    strSQL = strSQL & " AND co_prov = " & CStrSQL(strProv)
                End If
            Else
                strSQL = "SELECT tb_codpercf FROM tabstat WHERE tb_codstat = " & CStrSQL(strStato)
            End If
            dttComune = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
            ' Only the first column of the first row is used. When no row matches, strOut keeps
            ' the value the caller passed in, and True is still returned.
            If dttComune.Rows.Count > 0 Then
                strOut = dttComune.Rows(0).Item(0).ToString
            End If
            dttComune.Clear()

            Return True

        Catch Err As Exception

            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    Public Overridable Function AggiornaDataUltimoAccessoOperatori() As Boolean

        Dim strSQL As String = ""

        Try

            ' The UPDATE has no WHERE clause, so every row in operat gets the same fixed OpDatulac
            ' value.
            strSQL = "UPDATE operat SET OpDatulac = " & CDataOraSQL(New DateTime(2099, 12, 31))
            Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)

            Return True

        Catch Err As Exception

            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    Public Overridable Function CancellaOpzioniRegistroGestionePassword() As Boolean

        Dim strSQL As String = ""

        Try

            ' Removes only these five named properties stored under liv1 'OPZIONI' and liv2 '.';
            ' other properties under the same keys stay.
            strSQL = "DELETE FROM REGPROP " & _
                      " WHERE rp_liv1 = 'OPZIONI' " & _
                           "   AND rp_liv2 = '.' " & _
                           "   AND rp_nomprop IN ('GestScadPwd', 'MinLungPwd', 'PwdComplessa', 'PwdComplessaSuCambioPwd', 'GGScadPwd') "

            Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)

            Return True

        Catch Err As Exception

            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

End Class
