Imports System.Data.Common
Imports System.Reflection

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Ricerca completa del prezzo: prelistino, listino cliente/generale, costi (listini 0 e
    ''' negativi), listino in valuta. strSQLUM filtra i listini per unita' di misura (" AND ...",
    ''' "" per nessun filtro); dsTableInMem, se passato, contiene i listini gia' letti (LISTINI,
    ''' ARTPROX). nCodpromoin -1: nessun codice promozione, ricerca retail. Ritorna True, o
    ''' solleva l'errore.
    ''' </summary>
    Public Overridable Function CercaPrezzo(ByVal strDitta As String, ByVal strCodart As String, ByVal nCodlavo As Integer, _
                                            ByVal lConto As Integer, ByVal nListino As Integer, ByVal strUnmisin As String, ByVal nFase As Integer, _
                                            ByVal strTipoval As String, ByVal bConspromo As Boolean, ByVal nCodpromoin As Integer, _
                                            ByVal lLottoin As Integer, ByVal dtDatdoc As Date, ByVal nCodvalu As Integer, _
                                            ByVal dQuant As Decimal, ByRef dPrezzo As Decimal, ByRef dPrelist As Decimal, _
                                            ByRef nCodpromo As Integer, ByRef strPrzNet As String, ByRef strTipoOut As String, _
                                            ByRef nPerqta As Integer, ByRef dDaQuant As Decimal, _
                                            ByRef dAquant As Decimal, ByRef dPerqta As Decimal, _
                                            ByRef strUnmisout As String, ByRef strTipovalout As String, _
                                            ByRef strCodCas As String, ByRef strErr As String, _
                                            ByRef dtDatAggOut As Date, ByRef dtAdata As Date, _
                                            ByRef lProgr As Integer, ByVal bNoPrelist As Boolean, _
                                            ByVal lDestdiv As Integer, ByVal strSQLUM As String, ByVal dsTableInMem As DataSet) As Boolean
        Dim dttArtico As New DataTable
        Dim bRetail As Boolean = False
        Dim dQuantabs As Decimal = Math.Abs(dQuant)

        Try
            ' lDestdiv: i listini letti qui non distinguono la destinazione (lc_coddest)
            If nCodpromoin = -1 Then
                nCodpromoin = 0
                bRetail = True
            End If
            dPrezzo = 0
            dPrelist = 0

            CercaPrezzo_PreList(strDitta, dsTableInMem, bNoPrelist, nListino, strCodart, nCodlavo, nFase, dtDatdoc, dQuantabs, strCodCas, strSQLUM, _
                                nPerqta, dPrelist, lProgr, strTipoOut)

            ' False: prezzo trovato, o cercato solo fra i prezzi speciali del cliente (strTipoval "S")
            If Not CercaPrezzo_Listino(strDitta, dsTableInMem, bRetail, nListino, strCodart, nCodlavo, lConto, nCodvalu, dtDatdoc, dQuantabs, nFase, strCodCas, _
                                       bConspromo, nCodpromoin, strSQLUM, strTipoval, dPrezzo, nCodpromo, strPrzNet, strTipovalout, nPerqta, _
                                       dDaQuant, dAquant, dPerqta, strUnmisout, dtDatAggOut, dtAdata, lProgr, strTipoOut) Then Return True

            If nListino <= 0 Then
                ValCodiceDb(strCodart, strDitta, "ARTICO", "S", "", dttArtico, "", "", "")
                If dttArtico.Rows.Count > 0 Then
                    With dttArtico.Rows(0)
                        CercaPrezzo_Costi(strDitta, dsTableInMem, nListino, strCodart, nFase, strUnmisin, NTSCStr(.Item("ar_confez2")), NTSCStr(.Item("ar_unmis2")), _
                                          NTSCDec(.Item("ar_qtacon2")), NTSCDec(.Item("ar_conver")), NTSCDec(.Item("ar_perqta")), nCodvalu, dtDatdoc, dQuant, dPrezzo, strErr)
                    End With
                End If
            End If

            CercaPrezzo_Valuta(strDitta, dsTableInMem, nListino, nCodvalu, strCodart, nCodlavo, dtDatdoc, dQuantabs, nFase, strCodCas, bConspromo, nCodpromoin, strSQLUM, _
                               dPrezzo, nCodpromo, strPrzNet, nPerqta, dDaQuant, dAquant, dPerqta, strUnmisout, dtDatAggOut, dtAdata, lProgr, strTipoOut)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Costo FIFO: l'esistenza alla data dtData e' fatta dei carichi valorizzati piu' recenti; un
    ''' prelievo di dQta consuma per primi i piu' vecchi di questi. Ritorna il costo unitario del
    ''' prelievo (dQta 0: del prossimo pezzo in uscita) e in dValoretot il valore del prelievo.
    ''' Senza esistenza ritorna il costo dell'ultimo carico. nCodmaga come in CercaCostoMedioPond
    ''' (0 tutti, -1 merce propria, -2 merce altrui, > 0 un magazzino). Si considera l'esistenza
    ''' (nConsEsPrenImp 0). dsTableInMem: tabelle ARTPRO, snaMovm e snaFifo di
    ''' PreparaDatatablePrezzoFifo; quelle che mancano sono lette dal database.
    ''' </summary>
    Public Overridable Function CercaPrezzoFifo(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal nCodmaga As Integer, _
                                                ByVal dtData As String, ByVal dQta As Decimal, ByVal nConsEsPrenImp As Integer, ByRef dValoretot As Decimal, _
                                                ByRef strErr As String, ByVal dsTableInMem As DataSet) As Decimal
        Dim sqlstr As String = ""
        Dim strWhereArt As String = "km_codart = " & CStrSQL(strCodart) & " AND km_fase = " & nFase
        Dim strFiltroMaga As String = ""
        Dim strMsg As String
        Dim dttTmp As DataTable
        Dim rsTemp() As DataRow
        Dim lstQta As New List(Of Decimal)
        Dim lstCosto As New List(Of Decimal)
        Dim dEsist As Decimal = 0
        Dim dResiduo As Decimal
        Dim dQtaCarico As Decimal
        Dim dPrelievo As Decimal
        Dim i As Integer

        Try
            Dim Params As New ArrayList(New Object() {strDitta, strCodart, nFase, nCodmaga, dtData, dQta, nConsEsPrenImp, dValoretot, strErr, dsTableInMem}) : Dim ret_value As Object = Nothing
            If CheckInvokeCustomFunction(CustomClass, Me, MethodInfo.GetCurrentMethod(), Params, ret_value) Then
                dValoretot = NTSCDec(Params(7))
                strErr = NTSCStr(Params(8))
                Return NTSCDec(ret_value)
            End If

            dValoretot = 0
            If nCodmaga = -1 Then
                strFiltroMaga = " AND (tabmaga.tb_flclavo = ' ' OR tabmaga.tb_flclavo = 'F')"
            ElseIf nCodmaga = -2 Then
                strFiltroMaga = " AND (tabmaga.tb_flclavo = 'C' OR tabmaga.tb_flclavo = 'X')"
            ElseIf nCodmaga > 0 Then
                strFiltroMaga = " AND tabmaga.tb_codmaga = " & nCodmaga
            End If

            ' Esistenza attuale, poi riportata alla data togliendo i movimenti successivi
            If Not dsTableInMem Is Nothing AndAlso dsTableInMem.Tables.Contains("ARTPRO") Then
                rsTemp = dsTableInMem.Tables("ARTPRO").Select("ap_codart = " & CStrSQL(strCodart) & " AND ap_fase = " & nFase)
                If rsTemp.Length > 0 Then dEsist = NTSCDec(rsTemp(0)("somma"))
            Else
                sqlstr = "SELECT Sum(artpro.ap_esist) AS somma FROM tabmaga INNER JOIN artpro ON tabmaga.codditt = artpro.codditt AND tabmaga.tb_codmaga = artpro.ap_magaz" & _
                         " WHERE artpro.codditt = " & CStrSQL(strDitta) & " AND artpro.ap_codart = " & CStrSQL(strCodart) & " AND artpro.ap_fase = " & nFase & strFiltroMaga
                dttTmp = OpenRecordset(sqlstr, CLE__APP.DBTIPO.DBAZI)
                If dttTmp.Rows.Count > 0 Then dEsist = NTSCDec(dttTmp.Rows(0)("somma"))
            End If
            If dtData <> "" Then
                If Not dsTableInMem Is Nothing AndAlso dsTableInMem.Tables.Contains("snaMovm") Then
                    rsTemp = dsTableInMem.Tables("snaMovm").Select(strWhereArt)
                    If rsTemp.Length > 0 Then dEsist -= NTSCDec(rsTemp(0)("diff"))
                Else
                    sqlstr = "SELECT Sum(movmag.mm_quant * keymag.km_carscar) AS diff" & _
                             " FROM tabmaga INNER JOIN (movmag INNER JOIN keymag ON movmag.codditt = keymag.codditt AND movmag.mm_tipork = keymag.km_tipork" & _
                             " AND movmag.mm_anno = keymag.km_anno AND movmag.mm_serie = keymag.km_serie AND movmag.mm_numdoc = keymag.km_numdoc AND movmag.mm_riga = keymag.km_riga)" & _
                             " ON tabmaga.codditt = keymag.codditt AND tabmaga.tb_codmaga = keymag.km_magaz" & _
                             " WHERE keymag.codditt = " & CStrSQL(strDitta) & " AND " & strWhereArt & " AND keymag.km_aammgg > " & CDataSQL(dtData) & strFiltroMaga
                    dttTmp = OpenRecordset(sqlstr, CLE__APP.DBTIPO.DBAZI)
                    If dttTmp.Rows.Count > 0 Then dEsist -= NTSCDec(dttTmp.Rows(0)("diff"))
                End If
            End If
            dEsist = ArrDbl(dEsist, oApp.NDecQta)

            ' Carichi valorizzati fino alla data, dal piu' recente
            If Not dsTableInMem Is Nothing AndAlso dsTableInMem.Tables.Contains("snaFifo") Then
                rsTemp = dsTableInMem.Tables("snaFifo").Select(strWhereArt & IIf(nCodmaga > 0, " AND km_magaz = " & nCodmaga, "").ToString)
            Else
                sqlstr = "SELECT movmag.mm_quant, "
                If oApp.oGvar.bUltSpeseInValoriFifo Then sqlstr &= " movmag.mm_numpex + "
                If oApp.oGvar.bOneriAccInValoriFifo Then
                    sqlstr &= " movmag.mm_valore + movmag.mm_numpac AS valore"
                Else
                    sqlstr &= " movmag.mm_valore AS valore"
                End If
                sqlstr &= " FROM tabmaga INNER JOIN ((movmag INNER JOIN keymag ON movmag.codditt = keymag.codditt AND movmag.mm_tipork = keymag.km_tipork" & _
                          " AND movmag.mm_anno = keymag.km_anno AND movmag.mm_serie = keymag.km_serie AND movmag.mm_numdoc = keymag.km_numdoc AND movmag.mm_riga = keymag.km_riga)" & _
                          " INNER JOIN tabcaum ON keymag.km_causale = tabcaum.tb_codcaum) ON tabmaga.codditt = keymag.codditt AND tabmaga.tb_codmaga = keymag.km_magaz" & _
                          " WHERE tabcaum.tb_valoriz <> 0 AND tabcaum.tb_vvaloriz <> 0 AND keymag.codditt = " & CStrSQL(strDitta) & _
                          " AND " & strWhereArt & " AND keymag.km_carscar > 0" & strFiltroMaga
                If dtData <> "" Then sqlstr &= " AND keymag.km_aammgg <= " & CDataSQL(dtData)
                sqlstr &= " ORDER BY keymag.km_aammgg DESC, keymag.km_numdoc DESC, keymag.km_riga DESC"
                rsTemp = OpenRecordset(sqlstr, CLE__APP.DBTIPO.DBAZI).Select
            End If

            ' Senza esistenza: costo dell'ultimo carico
            If dEsist <= 0 Then
                For i = 0 To rsTemp.Length - 1
                    If NTSCDec(rsTemp(i)("mm_quant")) <> 0 Then
                        dValoretot = ArrDbl(NTSCDec(rsTemp(i)("valore")) / NTSCDec(rsTemp(i)("mm_quant")) * dQta, TrovaNdecSuPrzUn(0))
                        Return ArrDbl(NTSCDec(rsTemp(i)("valore")) / NTSCDec(rsTemp(i)("mm_quant")), TrovaNdecSuPrzUn(0))
                    End If
                Next
                Return 0
            End If

            ' Strati dell'esistenza: i carichi piu' recenti fino a coprirla (l'ultimo anche in parte)
            dResiduo = dEsist
            i = 0
            While dResiduo > 0 And i < rsTemp.Length
                dQtaCarico = NTSCDec(rsTemp(i)("mm_quant"))
                If dQtaCarico > 0 Then
                    lstCosto.Add(NTSCDec(rsTemp(i)("valore")) / dQtaCarico)
                    lstQta.Add(Math.Min(dQtaCarico, dResiduo))
                    dResiduo = ArrDbl(dResiduo - Math.Min(dQtaCarico, dResiduo), oApp.NDecQta)
                End If
                i += 1
            End While

            If dResiduo > 0 Then
                strMsg = oApp.Tr(Me, 0, "Calcolo del costo FIFO (articolo |" & UCase(strCodart) & "|): impossibile rilevare i carichi valorizzanti relativi a |" & _
                                 Format(dEsist, oApp.FormatQta) & "| quantità (carichi rilevati solo su |" & Format(ArrDbl(dEsist - dResiduo, oApp.NDecQta), oApp.FormatQta) & "| quantità).")
                If strErr Is Nothing Then Throw New NTSException(strMsg)
                strErr = strMsg
                Return 0
            End If

            ' Prelievo dallo strato piu' vecchio
            If dQta <= 0 Then Return ArrDbl(lstCosto(lstCosto.Count - 1), TrovaNdecSuPrzUn(0))
            dResiduo = Math.Min(dQta, dEsist)
            For i = lstQta.Count - 1 To 0 Step -1
                If dResiduo <= 0 Then Exit For
                dPrelievo = Math.Min(lstQta(i), dResiduo)
                dValoretot += dPrelievo * lstCosto(i)
                dResiduo -= dPrelievo
            Next
            dPrelievo = Math.Min(dQta, dEsist)
            Return ArrDbl(dValoretot / dPrelievo, TrovaNdecSuPrzUn(0))

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sqlstr, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Scrive uno sconto (tabella sconti) con la chiave ditta, articolo, cliente, destinazione,
    ''' classi sconto cliente/articolo, tipo promozione, quantita' iniziale e data inizio. Come in
    ''' ScriviProvvig: la scadenza e' il giorno prima del successivo inizio (o quella della promozione,
    ''' o aperta) e gli sconti precedenti ancora validi alla data si chiudono il giorno prima.
    ''' </summary>
    Public Overridable Function ScriviSconto(ByVal strDitta As String, _
                                             ByVal strCodart As String, _
                                             ByVal nFase As Integer, ByVal lConto As Integer, _
                                             ByVal nClscan As Integer, ByVal nClscar As Integer, ByVal nCodtpro As Integer, _
                                             ByVal dDaQuant As Decimal, ByVal dAquant As Decimal, ByVal dtDatAgg As Date, ByVal dtDatscadPromo As Date, ByVal strUnmis As String, _
                                             ByVal dScont1 As Decimal, ByVal dScont2 As Decimal, ByVal dScont3 As Decimal, ByVal dScont4 As Decimal, ByVal dScont5 As Decimal, _
                                             ByVal dScont6 As Decimal, ByVal bUpdateexistingrk As Boolean, ByVal lCoddest As Integer, Optional ByVal dbConn As DbConnection = Nothing) As Boolean
        Dim rsData As New DataTable
        Dim strDatscad As String = ""
        Dim strQuery As String = ""
        Dim strChiave As String
        Try
            Dim oRet As Object = Nothing
            If CheckInvokeCustomFunction(CustomClass, Me, MethodBase.GetCurrentMethod, New ArrayList(New Object() {strDitta, strCodart, nFase, lConto, nClscan, nClscar, nCodtpro, dDaQuant, dAquant, dtDatAgg, dtDatscadPromo, strUnmis, dScont1, dScont2, dScont3, dScont4, dScont5, dScont6, bUpdateexistingrk, lCoddest, dbConn}), oRet) Then Return CBool(oRet)

            If lConto = 0 Then lCoddest = 0

            ' La fase non fa parte della chiave degli sconti (la tabella non la registra)
            strChiave = " WHERE codditt = " & CStrSQL(strDitta) _
                      & " AND so_codart = " & CStrSQL(strCodart) _
                      & " AND so_conto = " & lConto _
                      & " AND so_coddest = " & lCoddest _
                      & " AND so_clscan = " & nClscan _
                      & " AND so_clscar = " & nClscar _
                      & " AND so_codtpro = " & nCodtpro _
                      & " AND so_daquant = " & CDblSQL(dDaQuant)

            strQuery = "SELECT so_scont1 FROM sconti" & strChiave & " AND so_datagg = " & CDataSQL(dtDatAgg)
            rsData = OpenRecordset(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn)
            If rsData.Rows.Count > 0 Then
                rsData.Clear()
                If Not bUpdateexistingrk Then Return True
                strQuery = "UPDATE sconti SET so_scont1 = " & CDblSQL(dScont1) & ", so_scont2 = " & CDblSQL(dScont2) & ", so_scont3 = " & CDblSQL(dScont3) _
                         & ", so_scont4 = " & CDblSQL(dScont4) & ", so_scont5 = " & CDblSQL(dScont5) & ", so_scont6 = " & CDblSQL(dScont6) _
                         & strChiave & " AND so_datagg = " & CDataSQL(dtDatAgg)
                Execute(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn)
                If lConto > 0 Then UpdateTimeStampConto(strDitta, lConto, dbConn)
                Return True
            End If
            rsData.Clear()

            If lConto > 0 Then UpdateTimeStampConto(strDitta, lConto, dbConn)

            strQuery = "SELECT TOP 1 so_datagg FROM sconti" & strChiave & " AND so_datagg > " & CDataSQL(dtDatAgg) & " ORDER BY so_datagg ASC"
            rsData = OpenRecordset(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn)
            If rsData.Rows.Count > 0 Then
                strDatscad = DateAdd("d", -1, NTSCDate(rsData.Rows(0).Item("so_datagg"))).ToShortDateString
            Else
                strDatscad = IntSetDate("31/12/2099")
            End If
            If nCodtpro > 0 Then strDatscad = dtDatscadPromo.ToShortDateString
            rsData.Clear()

            strQuery = "INSERT INTO sconti (codditt, so_codart, so_conto, so_coddest, so_clscan, so_clscar, so_codtpro, so_datagg, so_datscad, " _
                     & "so_daquant, so_aquant, so_unmis, so_scont1, so_scont2, so_scont3, so_scont4, so_scont5, so_scont6) VALUES (" _
                     & CStrSQL(strDitta) & ", " & CStrSQL(strCodart) & ", " & lConto & ", " & lCoddest & ", " & nClscan & ", " & nClscar & ", " & nCodtpro _
                     & ", " & CDataSQL(dtDatAgg) & ", " & CDataSQL(strDatscad) & ", " & CDblSQL(dDaQuant) & ", " & CDblSQL(dAquant) & ", " & CStrSQL(strUnmis) _
                     & ", " & CDblSQL(dScont1) & ", " & CDblSQL(dScont2) & ", " & CDblSQL(dScont3) & ", " & CDblSQL(dScont4) & ", " & CDblSQL(dScont5) & ", " & CDblSQL(dScont6) & ")"
            Execute(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn)

            strDatscad = DateAdd("d", -1, NTSCDate(dtDatAgg)).ToShortDateString
            strQuery = "UPDATE sconti SET so_datscad = " & CDataSQL(strDatscad) & strChiave _
                     & " AND so_datagg < " & CDataSQL(NTSCDate(dtDatAgg)) & " AND so_datscad >= " & CDataSQL(NTSCDate(dtDatAgg))
            Execute(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
        Finally
            rsData.Clear()
        End Try
    End Function

End Class
