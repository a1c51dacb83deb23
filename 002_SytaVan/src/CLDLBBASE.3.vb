Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports SytaVan.CLE__APP

Partial Public Class CLDLBBASE
    Inherits MarshalByRefObject

#Region " Activity log (actlog, archivio procedura) "
    ''' <summary>
    ''' Records a program operation in the activity log. The database name comes from the session
    ''' and the machine name from Environment. The write itself is done by ScriviRigaActLog.
    ''' </summary>
    Public Overridable Function ScriviActLog(ByVal strDitta As String, ByVal strNomprog As String, ByVal strNomogglog As String, ByVal strNomtab As String,
                                             ByVal strSqlwhere As String, ByVal strTipoop As String, ByVal strTipoogg As String, ByVal strDesogglog As String,
                                             ByVal fLocale As Boolean) As Boolean
        Try
            ' The counter is raised before the insert, so the first row written inside a
            ' transaction carries 1 and the next carries 2. Outside a transaction the row gets the
            ' counter's current value unchanged.
            If oCld.IsInTrans Then lProgrTransActLog += 1
            Return ScriviRigaActLog(oApp.Db.Nome, strDitta, strNomprog, strNomogglog, strNomtab, strSqlwhere, strTipoop, strTipoogg, strDesogglog, Environment.MachineName)
        Catch ex As Exception
            ' Any failure goes to GestError and is rethrown as NTSException. Every Try block in
            ' this class follows this pattern, so callers only have to handle that one exception
            ' type.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Accessi e uscite (strTipo: LIN, LOU, LFU, LCA, LCD, EXE ...).</summary>
    Public Overridable Function ScriviActLogAccesso(ByVal strDatabase As String, ByVal strDitta As String, ByVal strDescrizione As String, ByVal strTipo As String, ByVal strNomePC As String) As Boolean
        Try
            ' Access and exit events have no program, object, table or where clause. strTipo goes
            ' into al_tipoop and the description into al_desogglog. The database and PC name come
            ' from the caller, not from the current session.
            Return ScriviRigaActLog(strDatabase, strDitta, "", "", "", "", strTipo, "", strDescrizione, strNomePC)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Private Function ScriviRigaActLog(ByVal strDatabase As String, ByVal strDitta As String, ByVal strNomprog As String, ByVal strNomogglog As String, ByVal strNomtab As String,
                                      ByVal strSqlwhere As String, ByVal strTipoop As String, ByVal strTipoogg As String, ByVal strDesogglog As String, ByVal strNomePC As String) As Boolean
        oCld.ExecutePar("INSERT INTO actlog (al_data, al_opnome, al_database, al_codditt, al_nomprog, al_nomogglog, al_nomtab, al_sqlwhere, " &
                        "al_tipoop, al_tipoogg, al_desogglog, al_nomepc, al_progtrans) VALUES (" & SegnaPar(13) & ")", DBTIPO.DBPRC,
                        oCld.ParData(Now, DBTIPO.DBPRC, True), Blank(oApp.User.Nome), Blank(strDatabase), Blank(strDitta), Blank(strNomprog), Blank(strNomogglog),
                        Blank(strNomtab), Blank(strSqlwhere), Blank(strTipoop), Blank(strTipoogg), Blank(strDesogglog), Blank(strNomePC), lProgrTransActLog)
        ' True only means the insert did not throw. The affected row count is not examined.
        Return True
    End Function

    ''' <summary>Data di ultimo aggiornamento della tabella per la ditta, tra le opzioni di registro.</summary>
    Public Overridable Function ScriviDataUltAgg(ByVal strDitta As String, ByVal strTabella As String, ByVal strDataUltAgg As String, ByRef dbConn As DbConnection) As Boolean
        ' With levels DATAULTAGG / table / "." the deepest level that is not "." is 2. FlagDip
        ' then reads the second character of each flag string: "NN." gives N for user and document
        ' type, and "NS." gives S for company. A newly created directory therefore keeps one value
        ' per company.
        Return SaveSettingBusDitt(strDitta, "DATAULTAGG", strTabella.ToUpper, ".", "DataUltAgg", strDataUltAgg, " ", "NN.", "NS.", "NN.")
    End Function

    ''' <summary>
    ''' Segnala alle sessioni con la cache (oApp.DSShared) che strTabella e' cambiata: aggiorna
    ''' l'opzione Recent/DBCacheDateUpd che il loro timer confronta (CLE__MENU.timerDSCache_Elapsed).
    ''' </summary>
    Public Overridable Function DBCacheAggDBCacheDate(ByVal strTabella As String) As Boolean
        ' When the shared cache is on, only tables listed in strDSShared raise the signal. Both
        ' sides are upper-cased, spaces are removed and the names are wrapped in commas, so "ART"
        ' cannot match inside "ARTICO". Example: list "tabciva, tabvalu" becomes
        ' ",TABCIVA,TABVALU,", which contains ",TABVALU,". A table not in the list returns True
        ' without writing anything.
        If oApp.bDSShared AndAlso ("," & oApp.strDSShared.Replace(" ", "").ToUpper & ",").IndexOf("," & strTabella.Trim.ToUpper & ",") = -1 Then Return True
        ' Flags "NNN" make a newly created RECENT directory independent of user, company and
        ' document type. All sessions then read the same value. The value is Now formatted by
        ' ToString in the current culture.
        Return SaveSettingBusDitt(oApp.Ditta, "RECENT", ".", ".", "DBCacheDateUpd", Now.ToString, " ", "NNN", "NNN", "NNN")
    End Function
#End Region

#Region " Valute e IVA (cambi, tabvalu, tabciva, liqiva: database azienda) "
    ''' <summary>Cambio della valuta valido alla data (l'ultimo registrato fino a quella data); 0 se manca.</summary>
    Public Overridable Function CercaCambioDiOggi(ByVal nCodVal As Integer, ByVal dtDataValidita As String) As Decimal
        Dim dttCambi As DataTable = Nothing
        Try
            ' Sorting cb_data in descending order and taking the first row gives the most recent
            ' rate on or before the date. Example: with rates stored on days 1 and 15 of a month,
            ' a request for day 10 returns the day-1 rate.
            dttCambi = oCld.OpenRecordsetPar("SELECT cb_cambio FROM cambi WHERE cb_codvalu = @p0 AND cb_data <= @p1 ORDER BY cb_data DESC", DBTIPO.DBAZI,
                                             nCodVal, oCld.ParData(NTSCDate(dtDataValidita), DBTIPO.DBAZI, False))
            ' The 0 returned when no rate exists is treated as a cancel by ConvImpValuta and
            ' ConvImpEur.
            If dttCambi.Rows.Count = 0 Then Return 0
            Return NTSCDec(dttCambi.Rows(0)("cb_cambio"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Insert-or-update of the rate for an exact currency and date. A missing row is inserted. An
    ''' existing row is overwritten only when bSovrascrivi is True; otherwise it stays as it is and
    ''' no error is raised.
    ''' </summary>
    Public Overridable Sub AggiornaCambio(ByVal nCodVal As Integer, ByVal dtDataValidita As String, ByVal dCambio As Decimal, ByVal bSovrascrivi As Boolean)
        Dim oData As Object = Nothing
        Try
            ' The date parameter is built once and reused by both the lookup and the write, so
            ' they compare against the same cb_data value.
            oData = oCld.ParData(NTSCDate(dtDataValidita), DBTIPO.DBAZI, False)
            If oCld.OpenRecordsetPar("SELECT cb_cambio FROM cambi WHERE cb_codvalu = @p0 AND cb_data = @p1", DBTIPO.DBAZI, nCodVal, oData).Rows.Count = 0 Then
                oCld.ExecutePar("INSERT INTO cambi (cb_codvalu, cb_data, cb_cambio) VALUES (@p0, @p1, @p2)", DBTIPO.DBAZI, nCodVal, oData, dCambio)
            ElseIf bSovrascrivi Then
                oCld.ExecutePar("UPDATE cambi SET cb_cambio = @p2 WHERE cb_codvalu = @p0 AND cb_data = @p1", DBTIPO.DBAZI, nCodVal, oData, dCambio)
            End If
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Sub

    ''' <summary>Aliquota in percentuale (22 per il 22%) del codice IVA; 0 per il codice 0 o inesistente.</summary>
    Public Overridable Function AliquotaIva(ByVal nCodiceIva As Integer) As Decimal
        Dim dttCiva As DataTable = Nothing
        Try
            ' Code 0 returns immediately without a query.
            If nCodiceIva = 0 Then Return 0
            dttCiva = oCld.OpenRecordsetPar("SELECT tb_aliq FROM tabciva WHERE tb_codciva = @p0", DBTIPO.DBAZI, nCodiceIva)
            If dttCiva.Rows.Count = 0 Then Return 0
            Return NTSCDec(dttCiva.Rows(0)("tb_aliq"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' VAT = taxable amount × rate / 100, rounded by ArrDbl to nDec decimals. Example: 100 at 22%
    ''' with nDec 2 gives 22.00. An unknown code gives 0.
    ''' </summary>
    Public Overridable Function CalcolaIva(ByVal dImponibile As Decimal, ByVal CodiceIva As Integer, ByVal nDec As Integer) As Decimal
        Return ArrDbl(dImponibile * AliquotaIva(CodiceIva) / 100, nDec)
    End Function

    ''' <summary>Separa un importo IVA compresa in imponibile e imposta (nDec -1: decimali della valuta di conto).</summary>
    Public Overridable Sub Scorporo(ByVal dIvaInclusa As Decimal, ByVal nCodiceIva As Integer, ByRef dImponibile As Decimal, ByRef dImposta As Decimal, ByVal nDec As Integer)
        ' -1 means the accounting currency's amount decimals, taken from TrovaNdec(0).
        If nDec = -1 Then nDec = TrovaNdec(0)
        ' Only the taxable amount is rounded. The tax is taken by difference, so taxable plus tax
        ' always equals the input. Example: 10 at 22% gives 10 × 100 / 122 = 8.1967, rounded to
        ' 8.20, and tax 1.80.
        dImponibile = ArrDbl(dIvaInclusa * 100 / (100 + AliquotaIva(nCodiceIva)), nDec)
        dImposta = dIvaInclusa - dImponibile
    End Sub

    ''' <summary>Importo in valuta di conto convertito nella valuta nCodVal (cambio = unita' di valuta per unita' di conto).</summary>
    Public Overridable Function ConvImpValuta(ByVal strDitta As String, ByVal bPrzun As Boolean, ByVal dImpval As Decimal, ByVal nCodVal As Integer,
                                              ByVal dtDataValidita As Date, ByVal dCambiout As Decimal, ByRef bCancel As Boolean) As Decimal
        ' Currency 0 is the accounting currency and is returned unchanged. A rate passed as
        ' non-zero is used as given; 0 triggers the date lookup. dCambiout is ByVal here, so a
        ' rate found by the lookup does not reach the caller.
        bCancel = False
        If nCodVal = 0 Then Return dImpval
        If dCambiout = 0 Then dCambiout = CercaCambioDiOggi(nCodVal, dtDataValidita.ToShortDateString)
        ' With no rate available the method returns 0 and sets bCancel, so the caller can stop
        ' instead of using a zero amount.
        If dCambiout = 0 Then
            bCancel = True
            Return 0
        End If
        ' The method multiplies because the rate is units of the currency per unit of the
        ' accounting currency. Example: 100 at rate 1.1 gives 110. It is rounded to that
        ' currency's price decimals when bPrzun is True, otherwise to its amount decimals.
        Return ArrDbl(dImpval * dCambiout, CInt(IIf(bPrzun, TrovaNdecSuPrzUn(nCodVal), TrovaNdec(nCodVal))))
    End Function

    ''' <summary>Importo nella valuta nCodVal convertito nella valuta di conto; dCambiout 0 = cambio della data, restituito.</summary>
    Public Overridable Function ConvImpEur(ByVal bPrzun As Boolean, ByVal dImportoin As Decimal, ByVal nCodVal As Integer, ByVal dtDataValidita As Date,
                                           ByRef dCambiout As Decimal, ByRef bCancel As Boolean) As Decimal
        ' Unlike ConvImpValuta, dCambiout is ByRef, so a rate found by the lookup is handed back
        ' to the caller for reuse.
        bCancel = False
        If nCodVal = 0 Then Return dImportoin
        If dCambiout = 0 Then dCambiout = CercaCambioDiOggi(nCodVal, dtDataValidita.ToShortDateString)
        ' Cancelling here also avoids dividing by a zero rate.
        If dCambiout = 0 Then
            bCancel = True
            Return 0
        End If
        ' The method divides because the input is in the foreign currency. Example: 110 at rate
        ' 1.1 gives 100, rounded to the accounting currency's decimals.
        Return ArrDbl(dImportoin / dCambiout, CInt(IIf(bPrzun, TrovaNdecSuPrzUn(0), TrovaNdec(0))))
    End Function

    ''' <summary>
    ''' Le liquidazioni IVA della ditta (liqiva) dal periodo della data di registrazione in poi non valgono piu' (lq_valida 'N'): una
    ''' registrazione cambiata o cancellata va liquidata di nuovo. lq_periodo e' l'ultimo mese del periodo liquidato.
    ''' </summary>
    Public Overridable Function InvalidaLiqIVA(ByVal strDitta As String, ByVal strDatreg As String, ByVal dbConn As DbConnection) As Boolean
        ' Only the year and month of the registration date take part in the filter.
        Dim dtDatreg As Date = NTSCDate(strDatreg)
        Try
            ' A liquidation is invalidated if it belongs to a later year, or to the same year with
            ' a period not before the registration month. Example: a registration in May of year Y
            ' invalidates period 6 of Y and every period of Y+1, while period 3 of Y stays valid.
            ' The update runs on the caller's connection.
            oCld.ExecuteParConn("UPDATE liqiva SET lq_valida = 'N' WHERE codditt = @p0 AND (lq_anno > @p1 OR (lq_anno = @p1 AND lq_periodo >= @p2))", DBTIPO.DBAZI, dbConn,
                                strDitta, dtDatreg.Year, dtDatreg.Month)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Decimali degli importi della valuta (0 = valuta di conto).</summary>
    Public Overridable Function TrovaNdec(ByVal nCodvaluta As Integer) As Integer
        ' Both decimal lookups send currency 0 straight to the accounting-currency settings. Any
        ' other code goes through NdecValuta with the column name and a session default.
        If nCodvaluta = 0 Then Return oApp.NDecImporti
        Return NdecValuta(nCodvaluta, "tb_ndecimp", oApp.NDecImpVal)
    End Function

    ''' <summary>Decimali dei prezzi unitari della valuta (0 = valuta di conto).</summary>
    Public Overridable Function TrovaNdecSuPrzUn(ByVal nCodvalu As Integer) As Integer
        ' Same scheme as TrovaNdec, but with price decimals.
        If nCodvalu = 0 Then Return oApp.NDecPrzUn
        Return NdecValuta(nCodvalu, "tb_ndecprz", oApp.NDecPrzUnVal)
    End Function

    'Con l'opzione NdecDaTabvalu i decimali vengono dalla tabella valute, altrimenti (o se la valuta manca) da nDefault
    Private Function NdecValuta(ByVal nCodvalu As Integer, ByVal strCampo As String, ByVal nDefault As Integer) As Integer
        Dim dttValu As DataTable = Nothing
        Try
            ' With the option off, no query is run and the default is used for every currency.
            If Not oApp.NdecDaTabvalu Then Return nDefault
            ' strCampo is placed directly into the SQL text. The callers pass only the column
            ' names tb_ndecimp and tb_ndecprz.
            dttValu = oCld.OpenRecordsetPar("SELECT " & strCampo & " FROM tabvalu WHERE tb_codvalu = @p0", DBTIPO.DBAZI, nCodvalu)
            If dttValu.Rows.Count = 0 Then Return nDefault
            Return NTSCInt(dttValu.Rows(0)(strCampo))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region " Ricerche "
    Public Overridable Function GetEmailBusUser(ByVal strDitta As String, ByVal strUser As String) As String
        Dim dttOp As DataTable = Nothing
        Try
            ' The operator is matched by name only. The empty string returned when no operator is
            ' found is the same result as an operator with no address.
            dttOp = oCld.OpenRecordsetPar("SELECT OpSumail FROM operat WHERE OpNome = @p0", DBTIPO.DBPRC, strUser)
            If dttOp.Rows.Count = 0 Then Return ""
            ' DataRow column names are case-insensitive, so "opsumail" finds the OpSumail column.
            Return NTSCStr(dttOp.Rows(0)("opsumail"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Conto cliente/fornitore (an_tipo strTipoconto) per anagrafica generale, partita IVA o codice fiscale, in quest'ordine; 0 se non trovato.</summary>
    Public Overridable Function TrovaContoCFDaPivaCodfisAnagen(ByVal strDitta As String, ByVal strTipoconto As String, ByVal strPiva As String, ByVal strCodfisc As String, ByVal lCodAnagen As Integer) As Integer
        Dim lConto As Integer = 0
        Try
            ' The searches run in order, and each one runs only while the account is still 0.
            ' Blank VAT numbers and fiscal codes are skipped, so they never match records with
            ' blank fields. Example: if the registry code finds nothing and a VAT number is given,
            ' the VAT number decides.
            If lCodAnagen <> 0 Then lConto = ContoAnagra(strDitta, strTipoconto, "an_codanag", lCodAnagen)
            If lConto = 0 And NTSCStr(strPiva).Trim <> "" Then lConto = ContoAnagra(strDitta, strTipoconto, "an_pariva", strPiva)
            If lConto = 0 And NTSCStr(strCodfisc).Trim <> "" Then lConto = ContoAnagra(strDitta, strTipoconto, "an_codfis", strCodfisc)
            Return lConto
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Shared lookup for the three search keys. The column name is concatenated into the SQL, while
    ''' the value stays a parameter. When several records match, the lowest an_conto wins.
    ''' </summary>
    Private Function ContoAnagra(ByVal strDitta As String, ByVal strTipoconto As String, ByVal strCampo As String, ByVal oValore As Object) As Integer
        Dim dttAnagra As DataTable = oCld.OpenRecordsetPar("SELECT an_conto FROM anagra WHERE codditt = @p0 AND an_tipo = @p1 AND " & strCampo & " = @p2 ORDER BY an_conto",
                                                           DBTIPO.DBAZI, strDitta, strTipoconto, oValore)
        If dttAnagra.Rows.Count = 0 Then Return 0
        Return NTSCInt(dttAnagra.Rows(0)("an_conto"))
    End Function

    ''' <summary>Conto con il codice di controllo nCodcovg (an_codcontr); 0 se non trovato.</summary>
    Public Overridable Function TrovaContoDaCodcontr(ByVal strCodditt As String, ByVal nCodcovg As Integer) As Integer
        Dim dttAnagra As DataTable = Nothing
        Try
            ' Ordering by an_conto makes the lowest account win when several share the code.
            dttAnagra = oCld.OpenRecordsetPar("SELECT an_conto FROM anagra WHERE codditt = @p0 AND an_codcontr = @p1 ORDER BY an_conto", DBTIPO.DBAZI, strCodditt, nCodcovg)
            If dttAnagra.Rows.Count = 0 Then Return 0
            Return NTSCInt(dttAnagra.Rows(0)("an_conto"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Il conto se indicato, altrimenti quello del codice di controllo.</summary>
    Public Overridable Function TrovaContoDaContrEConto(ByVal strCodditt As String, ByVal nCodcovg As Integer, ByVal lConto As Integer) As Integer
        ' An explicit account always takes precedence. Control code 0 means no fallback and no
        ' query.
        If lConto <> 0 Then Return lConto
        If nCodcovg = 0 Then Return 0
        Return TrovaContoDaCodcontr(strCodditt, nCodcovg)
    End Function

    Public Overridable Function RitornaTipoConto(ByVal lConto As Integer, ByVal strDitta As String) As String
        Dim dttAnagra As DataTable = Nothing
        Try
            ' Returns "" for an unknown account, and CercaLeadDaConto relies on that to reject the
            ' type filter.
            dttAnagra = oCld.OpenRecordsetPar("SELECT an_tipo FROM anagra WHERE codditt = @p0 AND an_conto = @p1", DBTIPO.DBAZI, strDitta, lConto)
            If dttAnagra.Rows.Count = 0 Then Return ""
            Return NTSCStr(dttAnagra.Rows(0)("an_tipo"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Lead legato al conto lConto e alla sua destinazione lCoddest1 (leads.le_conto, le_coddest); 0 se non c'e' o se la ditta
    ''' non ha il CRM (modulo esteso 32 o supplementare 8, come CLE__MENU.IsCrmUser). Con strTipoconto il conto deve essere di quel tipo.
    ''' </summary>
    Public Overridable Function CercaLeadDaConto(ByVal strDitta As String, ByVal strTipoconto As String, ByVal lConto As Integer, ByVal lCoddest1 As Integer, ByVal lModuliDittaDitt As Integer, ByVal lModuliExtDittaDitt As Integer) As Integer
        ' Passes 0 for the supplementary modules, so in this overload only bit 32 of the extended
        ' modules enables the search.
        Return CercaLeadDaConto(strDitta, strTipoconto, lConto, lCoddest1, lModuliDittaDitt, lModuliExtDittaDitt, 0)
    End Function

    Public Overridable Function CercaLeadDaConto(ByVal strDitta As String, ByVal strTipoconto As String, ByVal lConto As Integer, ByVal lCoddest1 As Integer, ByVal lModuliDittaDitt As Integer, ByVal lModuliExtDittaDitt As Integer, ByVal lModuliSupDittaDitt As Integer) As Integer
        Dim dttLead As DataTable = Nothing
        Try
            ' The CRM is present if bit 32 of the extended modules or bit 8 of the supplementary
            ' modules is set. Example: extended 33 contains 32, so the search proceeds. Extended
            ' 16 with supplementary 0 returns 0 without any query.
            If (lModuliExtDittaDitt And 32) = 0 And (lModuliSupDittaDitt And 8) = 0 Then Return 0
            ' The type filter applies only when strTipoconto is not blank. A missing account
            ' yields "", which never equals a non-blank type, so the result is 0.
            If NTSCStr(strTipoconto).Trim <> "" AndAlso RitornaTipoConto(lConto, strDitta) <> strTipoconto Then Return 0
            ' When the account and destination have several leads, the lowest le_codlead is
            ' returned.
            dttLead = oCld.OpenRecordsetPar("SELECT le_codlead FROM leads WHERE codditt = @p0 AND le_conto = @p1 AND le_coddest = @p2 ORDER BY le_codlead", DBTIPO.DBAZI,
                                            strDitta, lConto, lCoddest1)
            If dttLead.Rows.Count = 0 Then Return 0
            Return NTSCInt(dttLead.Rows(0)("le_codlead"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Esercizio contabile (tabella esercizi) che contiene dtDate.</summary>
    Public Overridable Function EscompFromDate(ByVal strDitta As String, ByVal dtDate As Date, ByRef nEscomp As Integer, ByRef dttEscomp As DataTable) As Boolean
        Try
            ' @p1 is used for both bounds, so a year matches when its start is not after the date
            ' and its end is not before it. Every matching year is returned in dttEscomp, ordered
            ' by es_escomp.
            dttEscomp = oCld.OpenRecordsetPar("SELECT * FROM esercizi WHERE codditt = @p0 AND es_dtinizio <= @p1 AND es_dtfine >= @p1 ORDER BY es_escomp", DBTIPO.DBAZI,
                                              strDitta, oCld.ParData(dtDate, DBTIPO.DBAZI, False))
            ' nEscomp is reset only after the query succeeds. On a miss the caller gets 0 and
            ' False.
            nEscomp = 0
            If dttEscomp.Rows.Count = 0 Then Return False
            ' With overlapping years, the lowest es_escomp is the one reported.
            nEscomp = NTSCInt(dttEscomp.Rows(0)("es_escomp"))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Vero se dtData cade in un esercizio della ditta (nell'esercizio nAnno, se diverso da -1).</summary>
    Public Overridable Function DataInEsercizio(ByVal strDitta As String, ByVal dtData As DateTime, ByVal nAnno As Integer) As Boolean
        Dim dttEsco As DataTable = Nothing
        Dim nEscomp As Integer = 0
        Try
            If Not EscompFromDate(strDitta, dtData, nEscomp, dttEsco) Then Return False
            ' -1 accepts any year. Otherwise Select searches every returned row, not just the
            ' first. Example: a date that falls in both year 10 and year 11 is accepted with nAnno
            ' 11.
            Return nAnno = -1 OrElse dttEsco.Select("es_escomp = " & nAnno.ToString).Length > 0
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function CaricaUmMis(ByVal strDitta As String, ByRef dttOut As DataTable) As Boolean
        Try
            ' All units of measure of the company, ordered by code. The result is always True
            ' unless the query throws.
            dttOut = oCld.OpenRecordsetPar("SELECT * FROM tabumis WHERE codditt = @p0 ORDER BY tb_codumis", DBTIPO.DBAZI, strDitta)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Riga di release del database azienda.</summary>
    Public Overridable Function GetBusRelease(ByRef dttOut As DataTable) As Boolean
        Try
            ' Only the row whose rel_sw is the literal "Business" is returned.
            dttOut = oCld.OpenRecordsetPar("SELECT * FROM release WHERE rel_sw = @p0", DBTIPO.DBAZI, "Business")
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Prossimo numero del registro cronologico della ditta per l'anno di strData (numeratore 'RC').</summary>
    Public Overridable Function LegAggRegcDitt(ByVal strCodditt As String, ByVal strData As String, ByRef dbConn As DbConnection) As Integer
        ' The year of strData is used as lCodl, so the register numbering restarts every year.
        Dim nAnno As Integer = NTSCDate(strData).Year
        Dim strMsg As String = ""
        ' LegNuma with bCrea True creates a missing numerator row at 0 and proposes 1.
        Dim lNum As Integer = LegNuma(strCodditt, "RC", " ", nAnno, True, dbConn)
        ' bControlla True moves past a number already written meanwhile. The explanatory message
        ' is discarded.
        Return AggNuma(strCodditt, "RC", " ", nAnno, lNum, True, False, strMsg, dbConn)
    End Function
#End Region

#Region " Agenda (cract, database azienda) "
    ''' <summary>
    ''' Le attivita' del CRM (cract, con il tipo tabtaco) previste (ca_dataprev) da strDataStart a strDataEnd che strBusUser ha
    ''' inserito, ha in carico o lavora (cractopp), negli stati chiesti: da eseguire 'D', eseguite 'E', annullate 'A'; in ordine di
    ''' data e ora previste. bDaAgenda (l'utente non e' del CRM) non cambia le righe lette.
    ''' </summary>
    Public Overridable Function GetDataAgendaSTD(ByVal strDitta As String, ByVal strDataStart As String, ByVal strDataEnd As String, ByVal strBusUser As String, ByVal bDaAgenda As Boolean,
                                                 ByRef bDaeseguire As Boolean, ByRef bEseguito As Boolean, ByRef bAnnullato As Boolean, ByRef dttOut As DataTable) As Boolean
        Try
            ' The end date is moved one day forward and compared with <, so the whole end day is
            ' included whatever time ca_dataprev carries. An unchecked status passes "" into the
            ' IN list and matches nothing, so with all three flags False no rows come back. @p6 is
            ' used three times for the same user.
            dttOut = oCld.OpenRecordsetPar("SELECT cract.*, tb_destaco, tb_color FROM cract LEFT JOIN tabtaco ON cract.codditt = tabtaco.codditt AND ca_codtaco = tb_codtaco " &
                                           "WHERE cract.codditt = @p0 AND ca_dataprev >= @p1 AND ca_dataprev < @p2 AND ca_status IN (@p3, @p4, @p5) " &
                                           "AND (ca_opnome = @p6 OR ca_opnomeinc = @p6 OR EXISTS (SELECT cap_codcrac FROM cractopp " &
                                           "WHERE cractopp.codditt = cract.codditt AND cap_codcrac = ca_codcrac AND cap_opcrmincpr = @p6)) ORDER BY ca_dataprev, ca_oraprev",
                                           DBTIPO.DBAZI, strDitta, oCld.ParData(NTSCDate(strDataStart), DBTIPO.DBAZI, False), oCld.ParData(NTSCDate(strDataEnd).AddDays(1), DBTIPO.DBAZI, False),
                                           If(bDaeseguire, "D", ""), If(bEseguito, "E", ""), If(bAnnullato, "A", ""), strBusUser)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region " Blocchi dei documenti in modifica (doclock, database azienda) "
    'Un blocco e' della sessione che lo ha preso, riconosciuta dalla data/ora dtControllaConcorrenzaOggettiDataLock
    Private Const SQLLOCKDOC As String = "codditt = @p0 AND dk_tipork = @p2 AND dk_anno = @p3 AND dk_serie = @p4 AND dk_numdoc = @p5 AND dk_vers = @p6"

    Public Overridable Function DocumentLockAdd(ByVal strDitta As String, ByVal dtControllaConcorrenzaOggettiDataLock As Date, ByVal strTipork As String, ByVal nAnno As Integer,
                                                ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lVers As Integer) As Boolean
        ' The parameter is built once, so the DELETE and the INSERT compare against an identical
        ' value.
        Dim oData As Object = oCld.ParData(dtControllaConcorrenzaOggettiDataLock, DBTIPO.DBAZI, True)
        Try
            oCld.ExecutePar("DELETE FROM doclock WHERE " & SQLLOCKDOC & " AND dk_datalock = @p1", DBTIPO.DBAZI, strDitta, oData, strTipork, nAnno, Blank(strSerie), lNumdoc, lVers)
            ' The eight values follow the column order. The series goes through Blank, exactly as
            ' in the where clauses, so an empty series matches its stored blank.
            oCld.ExecutePar("INSERT INTO doclock (codditt, dk_datalock, dk_tipork, dk_anno, dk_serie, dk_numdoc, dk_vers, dk_opnome) VALUES (" & SegnaPar(8) & ")",
                            DBTIPO.DBAZI, strDitta, oData, strTipork, nAnno, Blank(strSerie), lNumdoc, lVers, Blank(oApp.User.Nome))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Falso (con il messaggio) se il documento e' bloccato da un'altra sessione.</summary>
    Public Overridable Function DocumentLockCheck(ByVal strDitta As String, ByVal dtControllaConcorrenzaOggettiDataLock As Date, ByVal strTipork As String, ByVal nAnno As Integer,
                                                  ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lVers As Integer, ByRef strMsgOut As String) As Boolean
        Dim dttLock As DataTable = Nothing
        Try
            strMsgOut = ""
            ' A row with a different dk_datalock belongs to another session. This session's own
            ' lock does not count as a conflict.
            dttLock = oCld.OpenRecordsetPar("SELECT dk_opnome FROM doclock WHERE " & SQLLOCKDOC & " AND dk_datalock <> @p1", DBTIPO.DBAZI,
                                            strDitta, oCld.ParData(dtControllaConcorrenzaOggettiDataLock, DBTIPO.DBAZI, True), strTipork, nAnno, Blank(strSerie), lNumdoc, lVers)
            If dttLock.Rows.Count = 0 Then Return True
            ' The parts between "|" are the variable values: document key and operator. The series
            ' appears as passed, not blank-normalized.
            strMsgOut = "Il documento |" & strTipork & " " & nAnno.ToString & "/" & strSerie & "/" & lNumdoc.ToString & "| e' in modifica da parte dell'operatore |" &
                        NTSCStr(dttLock.Rows(0)("dk_opnome")).Trim & "|"
            Return False
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function DocumentLockRemove(ByVal strDitta As String, ByVal dtControllaConcorrenzaOggettiDataLock As Date) As Boolean
        Try
            ' Removes every document lock of this session in the company in one statement,
            ' whatever the documents.
            oCld.ExecutePar("DELETE FROM doclock WHERE codditt = @p0 AND dk_datalock = @p1", DBTIPO.DBAZI, strDitta, oCld.ParData(dtControllaConcorrenzaOggettiDataLock, DBTIPO.DBAZI, True))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region " Lotti (analotti, database azienda) "
    'Con anaditac.ac_lotti2 = 'S' l'ID del lotto (alo_lotto) non e' il codice del lotto ma un progressivo della
    'ditta, dal numeratore TABNUMA 'LX'; alo_lottox e' il codice scritto sull'etichetta
    Public Overridable Function LottoxCreaID(ByVal strDitta As String, ByRef lId As Integer, ByRef dbConn As DbConnection) As Boolean
        Try
            ' bCrea True creates the 'LX' numerator on first use, so the first ID is 1. lCodl 0
            ' gives one sequence per company rather than per year.
            lId = LegNuma(strDitta, "LX", " ", 0, True, dbConn)
            ' bControlla True means an ID already taken since the read is skipped. The read and
            ' the write share the caller's connection.
            lId = AggNuma(strDitta, "LX", " ", 0, lId, True, False, "", dbConn)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>L'ID del lotto strLottox dell'articolo; falso (lId 0) se l'articolo non ha quel lotto.</summary>
    Public Overridable Function LottoxGetID(ByVal strDitta As String, ByVal strCodart As String, ByVal strLottox As String, ByRef lId As Integer, ByRef dbConn As DbConnection) As Boolean
        Dim dttLotto As DataTable = Nothing
        Try
            lId = 0
            ' The lookup runs on the caller's connection, so it can see lots written earlier on
            ' that same connection.
            dttLotto = oCld.OpenRecordsetParConn("SELECT alo_lotto FROM analotti WHERE codditt = @p0 AND alo_codart = @p1 AND alo_lottox = @p2", DBTIPO.DBAZI, dbConn,
                                                 strDitta, strCodart, strLottox)
            If dttLotto.Rows.Count = 0 Then Return False
            lId = NTSCInt(dttLotto.Rows(0)("alo_lotto"))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Falso se il codice lotto e' gia' di un altro articolo della ditta, che torna in strCodartOut.</summary>
    Public Overridable Function LottoxCheckLottoUnivoco(ByVal strDitta As String, ByVal strCodart As String, ByVal strLottox As String, ByRef strCodartOut As String) As Boolean
        Dim dttLotto As DataTable = Nothing
        Try
            strCodartOut = ""
            ' Rows of the same article are excluded, and the lowest other article code is
            ' reported. True means no other article uses this lot code.
            dttLotto = oCld.OpenRecordsetPar("SELECT alo_codart FROM analotti WHERE codditt = @p0 AND alo_lottox = @p1 AND alo_codart <> @p2 ORDER BY alo_codart",
                                             DBTIPO.DBAZI, strDitta, strLottox, strCodart)
            If dttLotto.Rows.Count = 0 Then Return True
            strCodartOut = NTSCStr(dttLotto.Rows(0)("alo_codart"))
            Return False
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

End Class
