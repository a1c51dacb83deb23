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
        ' The absolute quantity goes to the prelist, list and currency searches, so a quantity of
        ' -5 finds the same quantity bands as 5. Only the cost search receives the signed dQuant.
        Dim dQuantabs As Decimal = Math.Abs(dQuant)

        Try
            ' lDestdiv: i listini letti qui non distinguono la destinazione (lc_coddest)
            If nCodpromoin = -1 Then
                ' -1 is turned into 0 so the searches see no promotion code. bRetail keeps the
                ' retail information, and only the list search receives it.
                nCodpromoin = 0
                bRetail = True
            End If
            ' Both price outputs are cleared before any search runs. A search that finds nothing
            ' therefore leaves 0 instead of the value the caller passed in.
            dPrezzo = 0
            dPrelist = 0

            ' The prelist search always runs first and its return value is not tested. It fills
            ' dPrelist and may also fill nPerqta, lProgr and strTipoOut before the list search
            ' receives them.
            CercaPrezzo_PreList(strDitta, dsTableInMem, bNoPrelist, nListino, strCodart, nCodlavo, nFase, dtDatdoc, dQuantabs, strCodCas, strSQLUM, _
                                nPerqta, dPrelist, lProgr, strTipoOut)

            ' False: prezzo trovato, o cercato solo fra i prezzi speciali del cliente (strTipoval "S")
            If Not CercaPrezzo_Listino(strDitta, dsTableInMem, bRetail, nListino, strCodart, nCodlavo, lConto, nCodvalu, dtDatdoc, dQuantabs, nFase, strCodCas, _
                                       bConspromo, nCodpromoin, strSQLUM, strTipoval, dPrezzo, nCodpromo, strPrzNet, strTipovalout, nPerqta, _
                                       dDaQuant, dAquant, dPerqta, strUnmisout, dtDatAggOut, dtAdata, lProgr, strTipoOut) Then Return True

            ' Cost lists are searched only when the list number is zero or negative. They need the
            ' article record because the cost conversion uses the second unit of measure, its
            ' pack, its conversion factor and the per-quantity divisor.
            If nListino <= 0 Then
                ValCodiceDb(strCodart, strDitta, "ARTICO", "S", "", dttArtico, "", "", "")
                ' If the article is not found, the cost step is skipped and dPrezzo keeps whatever
                ' the list search left in it.
                If dttArtico.Rows.Count > 0 Then
                    With dttArtico.Rows(0)
                        CercaPrezzo_Costi(strDitta, dsTableInMem, nListino, strCodart, nFase, strUnmisin, NTSCStr(.Item("ar_confez2")), NTSCStr(.Item("ar_unmis2")), _
                                          NTSCDec(.Item("ar_qtacon2")), NTSCDec(.Item("ar_conver")), NTSCDec(.Item("ar_perqta")), nCodvalu, dtDatdoc, dQuant, dPrezzo, strErr)
                    End With
                End If
            End If

            ' The currency search runs on every path that reaches here, including after the cost
            ' search. It is passed the price found so far.
            CercaPrezzo_Valuta(strDitta, dsTableInMem, nListino, nCodvalu, strCodart, nCodlavo, dtDatdoc, dQuantabs, nFase, strCodCas, bConspromo, nCodpromoin, strSQLUM, _
                               dPrezzo, nCodpromo, strPrzNet, nPerqta, dDaQuant, dAquant, dPerqta, strUnmisout, dtDatAggOut, dtAdata, lProgr, strTipoOut)

            ' Every path without an error returns True. The price and its details come back only
            ' through the ByRef arguments.
            Return True
        Catch ex As Exception
            ' Failures from any of the sub-searches are rethrown wrapped in NTSException, so
            ' callers never receive False.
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
        ' This filter is used only on the in-memory tables snaMovm and snaFifo, whose columns
        ' carry the keymag names.
        Dim strWhereArt As String = "km_codart = " & CStrSQL(strCodart) & " AND km_fase = " & nFase
        Dim strFiltroMaga As String = ""
        Dim strMsg As String
        Dim lstPar As New List(Of Object)(New Object() {strDitta, strCodart, nFase})
        ' lstParData copies lstPar after the store parameter has been added, so the date parameter
        ' follows it. The existence query uses lstPar, while the movement queries use lstParData.
        Dim lstParData As New List(Of Object)
        Dim strParData As String = ""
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
            ' If a custom implementation handles the call, its ByRef results come back in Params
            ' items 7 and 8. Its return value is used and the standard calculation is skipped.
            If CheckInvokeCustomFunction(CustomClass, Me, MethodInfo.GetCurrentMethod(), Params, ret_value) Then
                dValoretot = NTSCDec(Params(7))
                strErr = NTSCStr(Params(8))
                Return NTSCDec(ret_value)
            End If

            ' dValoretot must start at 0 because the withdrawal loop adds to it.
            dValoretot = 0
            ' Parametri delle query: @p0 ditta, @p1 articolo, @p2 fase, poi il magazzino (se > 0) e la data
            If nCodmaga = -1 Then
                strFiltroMaga = " AND (tabmaga.tb_flclavo = ' ' OR tabmaga.tb_flclavo = 'F')"
            ElseIf nCodmaga = -2 Then
                strFiltroMaga = " AND (tabmaga.tb_flclavo = 'C' OR tabmaga.tb_flclavo = 'X')"
            ElseIf nCodmaga > 0 Then
                strFiltroMaga = " AND tabmaga.tb_codmaga = " & Par(lstPar, nCodmaga)
            End If
            lstParData.AddRange(lstPar)
            ' With an empty date, strParData stays empty and every date condition below is
            ' skipped.
            If dtData <> "" Then strParData = Par(lstParData, NTSCDate(dtData))

            ' Esistenza attuale, poi riportata alla data togliendo i movimenti successivi
            If Not dsTableInMem Is Nothing AndAlso dsTableInMem.Tables.Contains("ARTPRO") Then
                ' The in-memory ARTPRO table is expected to hold an already summed row with column
                ' somma. No store filter is applied to it or to snaMovm, so those tables must
                ' already match nCodmaga.
                rsTemp = dsTableInMem.Tables("ARTPRO").Select("ap_codart = " & CStrSQL(strCodart) & " AND ap_fase = " & nFase)
                If rsTemp.Length > 0 Then dEsist = NTSCDec(rsTemp(0)("somma"))
            Else
                sqlstr = "SELECT Sum(artpro.ap_esist) AS somma FROM tabmaga INNER JOIN artpro ON tabmaga.codditt = artpro.codditt AND tabmaga.tb_codmaga = artpro.ap_magaz" & _
                         " WHERE artpro.codditt = @p0 AND artpro.ap_codart = @p1 AND artpro.ap_fase = @p2" & strFiltroMaga
                dttTmp = OpenRecordsetPar(sqlstr, CLE__APP.DBTIPO.DBAZI, lstPar.ToArray)
                If dttTmp.Rows.Count > 0 Then dEsist = NTSCDec(dttTmp.Rows(0)("somma"))
            End If
            If dtData <> "" Then
                If Not dsTableInMem Is Nothing AndAlso dsTableInMem.Tables.Contains("snaMovm") Then
                    rsTemp = dsTableInMem.Tables("snaMovm").Select(strWhereArt)
                    If rsTemp.Length > 0 Then dEsist -= NTSCDec(rsTemp(0)("diff"))
                Else
                    ' km_carscar gives the sign of each movement, so diff is the net change after
                    ' the date. Example: current existence 100, later loads of 30 and unloads of
                    ' 10, so diff is 20 and existence at the date is 80.
                    sqlstr = "SELECT Sum(movmag.mm_quant * keymag.km_carscar) AS diff" & _
                             " FROM tabmaga INNER JOIN (movmag INNER JOIN keymag ON movmag.codditt = keymag.codditt AND movmag.mm_tipork = keymag.km_tipork" & _
                             " AND movmag.mm_anno = keymag.km_anno AND movmag.mm_serie = keymag.km_serie AND movmag.mm_numdoc = keymag.km_numdoc AND movmag.mm_riga = keymag.km_riga)" & _
                             " ON tabmaga.codditt = keymag.codditt AND tabmaga.tb_codmaga = keymag.km_magaz" & _
                             " WHERE keymag.codditt = @p0 AND keymag.km_codart = @p1 AND keymag.km_fase = @p2 AND keymag.km_aammgg > " & strParData & strFiltroMaga
                    dttTmp = OpenRecordsetPar(sqlstr, CLE__APP.DBTIPO.DBAZI, lstParData.ToArray)
                    If dttTmp.Rows.Count > 0 Then dEsist -= NTSCDec(dttTmp.Rows(0)("diff"))
                End If
            End If
            ' Rounding to the quantity decimals keeps the later comparisons with zero free of tiny
            ' residues.
            dEsist = ArrDbl(dEsist, oApp.NDecQta)

            ' Carichi valorizzati fino alla data, dal piu' recente
            If Not dsTableInMem Is Nothing AndAlso dsTableInMem.Tables.Contains("snaFifo") Then
                ' Rows from snaFifo are used as they are. They must already be loads limited to
                ' the date and sorted newest first, because only the store filter is applied here.
                rsTemp = dsTableInMem.Tables("snaFifo").Select(strWhereArt & IIf(nCodmaga > 0, " AND km_magaz = " & nCodmaga, "").ToString)
            Else
                sqlstr = "SELECT movmag.mm_quant, "
                ' The application flags decide whether extra expenses and accessory charges are
                ' added to a load's value.
                If oApp.oGvar.bUltSpeseInValoriFifo Then sqlstr &= " movmag.mm_numpex + "
                If oApp.oGvar.bOneriAccInValoriFifo Then
                    sqlstr &= " movmag.mm_valore + movmag.mm_numpac AS valore"
                Else
                    sqlstr &= " movmag.mm_valore AS valore"
                End If
                ' Only loads (km_carscar > 0) are read, and only with causals whose two valuation
                ' flags are both nonzero.
                sqlstr &= " FROM tabmaga INNER JOIN ((movmag INNER JOIN keymag ON movmag.codditt = keymag.codditt AND movmag.mm_tipork = keymag.km_tipork" & _
                          " AND movmag.mm_anno = keymag.km_anno AND movmag.mm_serie = keymag.km_serie AND movmag.mm_numdoc = keymag.km_numdoc AND movmag.mm_riga = keymag.km_riga)" & _
                          " INNER JOIN tabcaum ON keymag.km_causale = tabcaum.tb_codcaum) ON tabmaga.codditt = keymag.codditt AND tabmaga.tb_codmaga = keymag.km_magaz" & _
                          " WHERE tabcaum.tb_valoriz <> 0 AND tabcaum.tb_vvaloriz <> 0 AND keymag.codditt = @p0" & _
                          " AND keymag.km_codart = @p1 AND keymag.km_fase = @p2 AND keymag.km_carscar > 0" & strFiltroMaga
                If dtData <> "" Then sqlstr &= " AND keymag.km_aammgg <= " & strParData
                ' Newest first, with document number and row as tie-breakers. The layer loop below
                ' depends on this order.
                sqlstr &= " ORDER BY keymag.km_aammgg DESC, keymag.km_numdoc DESC, keymag.km_riga DESC"
                ' Select with no filter returns every row as an array, so both branches yield a
                ' DataRow array.
                rsTemp = OpenRecordsetPar(sqlstr, CLE__APP.DBTIPO.DBAZI, lstParData.ToArray).Select
            End If

            ' Senza esistenza: costo dell'ultimo carico
            If dEsist <= 0 Then
                ' With no existence, the newest load with a nonzero quantity sets the cost.
                ' Example: value 50 over 10 units gives 5, and dQta 3 gives dValoretot 15.
                For i = 0 To rsTemp.Length - 1
                    If NTSCDec(rsTemp(i)("mm_quant")) <> 0 Then
                        dValoretot = ArrDbl(NTSCDec(rsTemp(i)("valore")) / NTSCDec(rsTemp(i)("mm_quant")) * dQta, TrovaNdecSuPrzUn(0))
                        Return ArrDbl(NTSCDec(rsTemp(i)("valore")) / NTSCDec(rsTemp(i)("mm_quant")), TrovaNdecSuPrzUn(0))
                    End If
                Next
                ' If there is no usable load, the result is 0 and dValoretot stays 0.
                Return 0
            End If

            ' Strati dell'esistenza: i carichi piu' recenti fino a coprirla (l'ultimo anche in parte)
            dResiduo = dEsist
            i = 0
            ' Loads are walked newest first until the existence is covered, skipping quantities of
            ' zero or less. Example: existence 25 with loads 10@2 (newest) and 20@3 gives layers
            ' 10@2 and 15@3, so the last layer is the oldest.
            While dResiduo > 0 And i < rsTemp.Length
                dQtaCarico = NTSCDec(rsTemp(i)("mm_quant"))
                If dQtaCarico > 0 Then
                    lstCosto.Add(NTSCDec(rsTemp(i)("valore")) / dQtaCarico)
                    lstQta.Add(Math.Min(dQtaCarico, dResiduo))
                    dResiduo = ArrDbl(dResiduo - Math.Min(dQtaCarico, dResiduo), oApp.NDecQta)
                End If
                i += 1
            End While

            ' Loads that cover less than the existence make the cost undefined. The method throws
            ' when strErr is Nothing; otherwise it puts the message in strErr and returns 0.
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
            ' The withdrawal consumes layers from the oldest. In the example, 18 units take
            ' 15×3=45 and then 3×2=6, giving dValoretot 51 and a unit cost of 51/18, rounded.
            For i = lstQta.Count - 1 To 0 Step -1
                If dResiduo <= 0 Then Exit For
                dPrelievo = Math.Min(lstQta(i), dResiduo)
                dValoretot += dPrelievo * lstCosto(i)
                dResiduo -= dPrelievo
            Next
            ' The divisor uses the same cap as the withdrawal. A request larger than the existence
            ' is priced only over the existing quantity, and dValoretot itself is not rounded.
            dPrelievo = Math.Min(dQta, dEsist)
            Return ArrDbl(dValoretot / dPrelievo, TrovaNdecSuPrzUn(0))

        Catch ex As Exception
            ' The last SQL text built is passed to the error handler.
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
        Dim dtDatscad As Date
        Dim strQuery As String = ""
        Dim strChiave As String
        Dim aChiave() As Object
        Try
            Dim oRet As Object = Nothing
            ' A custom implementation, if present, replaces the whole method, and its result is
            ' returned as is.
            If CheckInvokeCustomFunction(CustomClass, Me, MethodBase.GetCurrentMethod, New ArrayList(New Object() {strDitta, strCodart, nFase, lConto, nClscan, nClscar, nCodtpro, dDaQuant, dAquant, dtDatAgg, dtDatscadPromo, strUnmis, dScont1, dScont2, dScont3, dScont4, dScont5, dScont6, bUpdateexistingrk, lCoddest, dbConn}), oRet) Then Return CBool(oRet)

            ' Without a customer the destination is forced to 0, so generic discounts are always
            ' keyed with destination 0.
            If lConto = 0 Then lCoddest = 0

            ' La fase non fa parte della chiave degli sconti (la tabella non la registra).
            ' Chiave: @p0-@p7, data inizio @p8; i valori seguono da @p9.
            aChiave = New Object() {strDitta, strCodart, lConto, lCoddest, nClscan, nClscar, nCodtpro, dDaQuant, dtDatAgg}
            ' The same WHERE string is reused by the lookup, the update, the next-start search and
            ' the closing update, so all of them work on the same key.
            strChiave = " WHERE codditt = @p0 AND so_codart = @p1 AND so_conto = @p2 AND so_coddest = @p3" _
                      & " AND so_clscan = @p4 AND so_clscar = @p5 AND so_codtpro = @p6 AND so_daquant = @p7"

            strQuery = "SELECT so_scont1 FROM sconti" & strChiave & " AND so_datagg = @p8"
            rsData = OpenRecordsetParConn(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn, aChiave)
            ' An existing row with the same key and start date is either left untouched or has
            ' only its six discounts updated. Its expiry, upper quantity and unit of measure are
            ' kept.
            If rsData.Rows.Count > 0 Then
                rsData.Clear()
                If Not bUpdateexistingrk Then Return True
                strQuery = "UPDATE sconti SET so_scont1 = @p9, so_scont2 = @p10, so_scont3 = @p11, so_scont4 = @p12, so_scont5 = @p13, so_scont6 = @p14" _
                         & strChiave & " AND so_datagg = @p8"
                ExecuteParConn(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn, aChiave.Concat(New Object() {dScont1, dScont2, dScont3, dScont4, dScont5, dScont6}).ToArray)
                ' The customer timestamp is touched only for a positive account and only when a
                ' row is updated or inserted.
                If lConto > 0 Then UpdateTimeStampConto(strDitta, lConto, dbConn)
                Return True
            End If
            rsData.Clear()

            If lConto > 0 Then UpdateTimeStampConto(strDitta, lConto, dbConn)

            ' The nearest later start for the same key sets the expiry. Example: if the next start
            ' is day 10, the new row expires on day 9.
            strQuery = "SELECT TOP 1 so_datagg FROM sconti" & strChiave & " AND so_datagg > @p8 ORDER BY so_datagg ASC"
            rsData = OpenRecordsetParConn(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn, aChiave)
            If rsData.Rows.Count > 0 Then
                dtDatscad = DateAdd("d", -1, NTSCDate(rsData.Rows(0).Item("so_datagg")))
            Else
                ' Without a later start, the row gets the fixed far-off expiry written in the
                ' code, which leaves it open.
                dtDatscad = NTSCDate(IntSetDate("31/12/2099"))
            End If
            ' For a promotion type above 0 the promotion's expiry always wins, even when a later
            ' start exists.
            If nCodtpro > 0 Then dtDatscad = dtDatscadPromo
            rsData.Clear()

            strQuery = "INSERT INTO sconti (codditt, so_codart, so_conto, so_coddest, so_clscan, so_clscar, so_codtpro, so_daquant, so_datagg, so_datscad, " _
                     & "so_aquant, so_unmis, so_scont1, so_scont2, so_scont3, so_scont4, so_scont5, so_scont6) VALUES " _
                     & "(@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17)"
            ' Parameters: key and start date @p0–@p8, then expiry @p9, upper quantity, unit of
            ' measure and the six discounts @p12–@p17.
            ExecuteParConn(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn, aChiave.Concat(New Object() {dtDatscad, dAquant, strUnmis, dScont1, dScont2, dScont3, dScont4, dScont5, dScont6}).ToArray)

            ' Gli sconti precedenti ancora validi alla data scadono il giorno prima
            strQuery = "UPDATE sconti SET so_datscad = @p9" & strChiave & " AND so_datagg < @p8 AND so_datscad >= @p8"
            ' @p9 is the day before the new start. Earlier rows of the same key that are still
            ' valid on that start date are closed there. Example: an open row from day 1 and a new
            ' start on day 10 give the earlier row an expiry of day 9.
            ExecuteParConn(strQuery, CLE__APP.DBTIPO.DBAZI, dbConn, aChiave.Concat(New Object() {DateAdd("d", -1, dtDatAgg)}).ToArray)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
        Finally
            ' rsData is cleared here on every exit, including the early returns and the error
            ' path.
            rsData.Clear()
        End Try
    End Function

End Class
