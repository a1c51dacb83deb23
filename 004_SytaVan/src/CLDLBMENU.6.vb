' Builds in-memory stock and movement tables for the weighted average cost, and looks up a single
' price or cost for an article from price lists, base-currency lists or cost routines.
' PreparaDatatableCostoMedioPond fills a DataSet with two tables, MAGAPRO and ARTPROX, that
' callers can keep for later work. Each CercaPrezzo_ method takes an optional dsTableInMem holding
' a LISTINI table; when it is given, rows are filtered with DataTable.Select instead of querying
' the listini table. Results come back through ByRef parameters, so callers can chain the methods
' and skip later steps once dPrezzo is non-zero. Any exception is wrapped in an NTSException built
' by GestError, with the SQL text when there is one.
Imports SytaVan.CLN__STD

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Replaces dsTableInMem with a new DataSet, so any DataSet passed in is discarded. MAGAPRO
    ''' holds the summed ap_esist per article and phase. ARTPROX holds, per article, phase and
    ''' km_aammgg, the sums of mm_quant and mm_valore, each multiplied by the causal's tb_valoriz.
    ''' strWhereArtico is appended as-is after each WHERE, so it must be empty or begin with " AND".
    ''' Returns True or throws; it never returns False.
    ''' </summary>
    Public Overridable Function PreparaDatatableCostoMedioPond(ByVal strDitta As String, ByVal lListaSel As Integer, _
                                                            ByVal strWhereArtico As String, ByRef dsTableInMem As DataSet) As Boolean

        Dim strSQL As String = ""
        ' Warehouse selector from the global settings: -1 keeps warehouses with tb_flclavo blank
        ' or 'F', -2 keeps 'C' or 'X', a positive value keeps that one warehouse, and 0 or any
        ' other negative number adds no warehouse filter.
        Dim nMagazzino As Integer

        ' Cut-off date for the movement query. If the tabanaz query returns no rows, it stays at
        ' the Date default value.
        Dim dtUltimaDAmmGG As Date

        Dim tbTabanaz As DataTable
        nMagazzino = oApp.oGvar.nCostoMedioPondTipoMagaz

        Try

            ' The stored tb_dtulap date matters only when this flag is on. When it is off, the
            ' 1900 date is assigned but never used, because the date filter further down is added
            ' under the same flag.
            If oApp.oGvar.bCostoMedioPondNoStorico Then
                'leggo la data in cui è stata aggiornato il costo medio pond. per l'ultima volta
                strSQL = "SELECT tb_dtulap FROM tabanaz " & _
                         "WHERE codditt = " & CStrSQL(strDitta)
                tbTabanaz = OpenRecordset(strSQL)

                If tbTabanaz.Rows.Count > 0 Then
                    dtUltimaDAmmGG = NTSCDate(tbTabanaz.Rows(0).Item("tb_dtulap"))
                End If
                ' The rows are cleared once the date has been read, since the table has no other
                ' use.
                tbTabanaz.Clear()
            Else
                dtUltimaDAmmGG = NTSCDate(IntSetDate("01/01/1900"))
            End If


            'creo tabella movimenti fase 0 non valorizzati movimenti con aa/mm/gg alta posto
            strSQL = "SELECT ap_codart, ap_fase, Sum(artpro.ap_esist) AS somma FROM tabmaga " & _
                            " INNER JOIN artpro ON tabmaga.codditt = artpro.codditt AND tabmaga.tb_codmaga = artpro.ap_magaz" & _
                                " INNER JOIN artico ON artico.codditt = artpro.codditt AND ar_codart = ap_codart "

            ' A non-zero lListaSel only adds the join to listsar, so that strWhereArtico can refer
            ' to its columns. The value itself is not used in the SQL.
            If lListaSel <> 0 Then
                strSQL = strSQL & _
                        " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
            End If

            ' The warehouse filter below goes on artpro.ap_magaz here and on keymag.km_magaz in
            ' the second query, so both tables are limited to the same warehouses.
            strSQL = strSQL & " WHERE artpro.codditt = " & CStrSQL(strDitta) & strWhereArtico

            'possono essere scelti vari tipi di filtro: 
            '-lavoro clavoro x (con valore)  <0
            '-magazzino >0

            If nMagazzino = -1 Then  'solo senza lavoro
                strSQL = strSQL & " AND (tabmaga.tb_flclavo =' ' OR tabmaga.tb_flclavo ='F')"

            ElseIf nMagazzino = -2 Then  'solo conto lavorazione
                strSQL = strSQL & " AND (tabmaga.tb_flclavo ='C' OR tabmaga.tb_flclavo ='X')"

            ElseIf nMagazzino > 0 Then  'solo il magazzino scelto
                strSQL = strSQL & " and artpro.ap_magaz = " & nMagazzino

            End If


            ' Grouping by article and phase gives one MAGAPRO row per pair, summed over every
            ' warehouse that passed the filter.
            strSQL = strSQL & " GROUP BY ap_codart, ap_fase"
            'Creo dataset con risultato della query
            dsTableInMem = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "MAGAPRO", Nothing, Nothing)

            'creo tabella movimenti di tutte le fasi valorizzati
            strSQL = "SELECT km_codart, km_fase, keymag.km_aammgg, Sum(movmag.mm_quant * tabcaum.tb_valoriz) AS Quant, " & _
                        " Sum(movmag.mm_valore * tabcaum.tb_valoriz) AS Valore FROM tabmaga INNER JOIN " & _
                                "(tabcaum INNER JOIN (movmag INNER JOIN keymag ON " & _
                                " (movmag.codditt = keymag.codditt) AND (movmag.mm_riga = keymag.km_riga) AND " & _
                                " (movmag.mm_tipork = keymag.km_tipork) AND (movmag.mm_serie = keymag.km_serie) AND " & _
                                " (movmag.mm_anno = keymag.km_anno) AND (movmag.mm_numdoc = keymag.km_numdoc)) ON " & _
                                " tabcaum.tb_codcaum = keymag.km_causale) ON tabmaga.codditt = keymag.codditt AND " & _
                                " tabmaga.tb_codmaga = keymag.km_magaz " & _
                       " INNER JOIN artico ON artico.codditt = keymag.codditt AND ar_codart = km_codart "

            If lListaSel <> 0 Then
                strSQL = strSQL & " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
            End If

            ' Only movements whose causal has non-zero tb_valoriz and tb_vvaloriz are summed.
            ' tb_valoriz also acts as the sign: a causal with -1 subtracts its quantity and value.
            strSQL = strSQL & " WHERE keymag.codditt = " & CStrSQL(strDitta) & " AND tabcaum.tb_valoriz <> 0 AND tabcaum.tb_vvaloriz <> 0 " & strWhereArtico


            'possono essere scelti vari tipi di filtro: 
            '-lavoro clavoro x (con valore)  <0
            '-magazzino >0

            If nMagazzino = -1 Then  'solo senza lavoro
                strSQL = strSQL & " AND (tabmaga.tb_flclavo = ' ' OR tabmaga.tb_flclavo = 'F') "

            ElseIf nMagazzino = -2 Then  'solo conto lavorazione
                strSQL = strSQL & " AND (tabmaga.tb_flclavo = 'C' OR tabmaga.tb_flclavo = 'X') "

            ElseIf nMagazzino > 0 Then  'solo il magazzino scelto
                strSQL = strSQL & " AND keymag.km_magaz = " & nMagazzino & " "

            End If

            'filtro sui movimenti dopo la data conv. al nuivo Prog.aziend.
            If oApp.oGvar.bCostoMedioPondNoStorico Then
                ' The comparison is strictly greater, so movements dated exactly on tb_dtulap are
                ' left out.
                strSQL = strSQL & "AND keymag.km_aammgg > " & CDataSQL(dtUltimaDAmmGG.ToShortDateString)
            End If

            strSQL = strSQL & " GROUP BY keymag.km_codart, keymag.km_fase, keymag.km_aammgg  "

            ' Newest dates come first, so a reader of ARTPROX that scans from the top meets the
            ' latest movement days first. Merge then adds ARTPROX beside MAGAPRO in the same
            ' DataSet.
            strSQL = strSQL & " ORDER BY keymag.km_aammgg DESC "

            'Creo dataset con risultato della query
            dsTableInMem.Merge(OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTPROX", Nothing, Nothing))

            Return True

        Catch ex As Exception
            ' The SQL being built when the error happened is passed to GestError together with the
            ' exception.
            Throw New NTSException(GestError(ex, Me, strSQL))
        End Try

    End Function


    ''' <summary>
    ''' Looks up a price in list nListino with no account, currency 0 and promo code 0. It runs only
    ''' when bNoPrelist is False and nListino is positive; otherwise it returns True and leaves
    ''' every output untouched. When a row is found it sets dPrelist, lProgr and strTipoOut, and
    ''' sets nPerqta to 2 only for a limited quantity band. nPerqta is never set to 1 here.
    ''' </summary>
    Public Overridable Function CercaPrezzo_PreList(ByVal strDitta As String, ByVal dsTableInMem As DataSet, ByVal bNoPrelist As Boolean, ByVal nListino As Integer, _
                                            ByVal strCoda As String, ByVal nCodlavo As Integer, ByVal nFase As Integer, ByVal dtDatdoc As Date, _
                                            ByVal dQuantabs As Decimal, ByVal strCodCas As String, ByVal strSQLUM As String, _
                                            ByRef nPerqta As Integer, ByRef dPrelist As Decimal, ByRef lProgr As Integer, ByRef strTipoOut As String) As Boolean

        Dim strSQL As String = ""
        Dim dr As DataRow = Nothing
        Dim row() As DataRow
        Dim strOrderBy As String
        Dim tbTabelle As DataTable

        Try

            If bNoPrelist = False Then

                If nListino > 0 Then
                    'stavolta prendo il prezzo sul listino + recente con qta più alta 
                    strOrderBy = "lc_datagg DESC, lc_daquant"

                    'cerco il primo record in cui datdoc SIA compreso tra lc_datagg e lc_datscad SIA prezzo+alto
                    'se nella query trovo un progr > del precedente questo al posto del vecchio
                    If Not dsTableInMem Is Nothing Then
                        tbTabelle = dsTableInMem.Tables("LISTINI")
                        ' The in-memory filter uses only article, list, account 0, currency 0,
                        ' promo 0, phase and the strSQLUM clause. Document date, quantity,
                        ' lc_codlavo, lc_codcas and company are not checked on this path, so the
                        ' first row after sorting is taken as is.
                        row = tbTabelle.Select(" lc_codart = " & CStrSQL(strCoda) & " AND lc_conto = 0 AND lc_listino = " & nListino.ToString & " AND lc_codvalu = 0 AND lc_codtpro = 0 AND lc_fase = " & nFase.ToString & strSQLUM, strOrderBy)
                        If row.Length > 0 Then
                            dr = row(0)
                        End If

                    Else

                        ' The database path adds the checks the in-memory path leaves out:
                        ' dtDatdoc must fall between lc_datagg and lc_datscad, and dQuantabs must
                        ' fall between lc_daquant and lc_aquant. It also filters on lc_codlavo,
                        ' lc_codcas and company. TOP 1 with the ordering picks the newest
                        ' lc_datagg, then the smallest lc_daquant.
                        strSQL = "SELECT TOP 1 lc_progr, lc_prezzo, lc_daquant, lc_aquant, lc_tipo FROM listini " & _
                                    "WHERE lc_codart = " & CStrSQL(strCoda) & " " & _
                                    "AND lc_conto = 0 " & _
                                    "AND lc_codlavo = " & nCodlavo.ToString & " " & _
                                    "AND lc_listino = " & nListino.ToString & " " & _
                                    "AND lc_codvalu = 0 " & _
                                    "AND lc_codtpro = 0 " & _
                                    "AND " & CDataSQL(dtDatdoc.ToShortDateString) & " BETWEEN lc_datagg AND lc_datscad  " & _
                                    "AND " & CDblSQL(dQuantabs) & " BETWEEN lc_daquant AND lc_aquant  " & _
                                    "AND lc_fase = " & nFase.ToString & " " & _
                                    "AND lc_codcas = " & CStrSQL(strCodCas) & " " & _
                                    "AND codditt = " & CStrSQL(strDitta) & strSQLUM & " " & _
                                    "ORDER BY " & strOrderBy
                        Dim dsPreList As DataSet = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "LISTINI", Nothing, Nothing)


                        If dsPreList.Tables("LISTINI").Rows.Count > 0 Then
                            dr = dsPreList.Tables("LISTINI").Rows(0)
                        End If
                    End If

                    If Not dr Is Nothing Then

                        ' A band of 0 to 99999999.99 stands for "any quantity". For example,
                        ' lc_daquant 0 with lc_aquant 99999999.99 leaves nPerqta as it was, while
                        ' lc_daquant 10 sets it to 2.
                        If Not (NTSCDec(dr("lc_daquant")) = 0 And NTSCDec(dr("lc_aquant")) = 99999999.99D) Then
                            nPerqta = 2
                        End If

                        dPrelist = NTSCDec(dr("lc_prezzo"))
                        lProgr = NTSCInt(dr("lc_progr"))
                        strTipoOut = NTSCStr(dr("lc_tipo"))

                    End If
                End If

            End If 'bnoprez
            ' Returns True whether or not a price was found, so callers must check dPrelist.
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL))
        End Try

    End Function

    ''' <summary>
    ''' Looks up a sales price for account lConto or list nListino in currency nCodvalu. Rows are
    ''' sorted so that account-specific rows come first, then promo rows, then the newest lc_datagg,
    ''' then the smallest lc_daquant. strTipoval "G" keeps only general list rows, "S" keeps only
    ''' account rows, and any other value takes the best row overall. When a price is found it
    ''' returns False through Exit Function rather than True. It returns True when no price is
    ''' found, unless strTipoval is "S". A negative nListino skips everything and returns True.
    ''' </summary>
    Public Overridable Function CercaPrezzo_Listino(ByVal strDitta As String, ByVal dsTableInMem As DataSet, ByVal bRetail As Boolean, _
                                            ByVal nListino As Integer, ByVal strCoda As String, ByVal nCodlavo As Integer, _
                                            ByVal lConto As Integer, ByVal nCodvalu As Integer, ByVal dtDatDoc As Date, _
                                            ByVal dQuantAbs As Decimal, ByVal nFase As Integer, ByVal strCodCas As String, _
                                            ByVal bConspromo As Boolean, ByVal nCodpromoin As Integer, ByVal strSQLUM As String, _
                                            ByVal strTipoval As String, _
                                            ByRef dPrezzo As Decimal, ByRef nCodpromo As Integer, _
                                            ByRef strPrzNet As String, ByRef strTipovalout As String, _
                                            ByRef nPerQta As Integer, _
                                            ByRef dDaQuant As Decimal, ByRef dAquant As Decimal, _
                                            ByRef dPerqta As Decimal, _
                                            ByRef strUnmisout As String, _
                                            ByRef dtDatAggOut As Date, ByRef dtAdata As Date, ByRef lProgr As Integer, ByRef strTipoOut As String) As Boolean

        Dim strSQL As String = ""
        Dim strWhere As String
        Dim row() As DataRow = Nothing
        ' Created empty up front so that the Rows.Count check below works even when the in-memory
        ' Select matches nothing.
        Dim tbTabelle As New DataTable
        Dim strOrderBy As String
        Dim dr As DataRow

        Try

            If nListino >= 0 Then

                ' A row qualifies either when it belongs to account lConto with list 0, or when it
                ' is a general row (account 0) of list nListino. With lConto 0, only the second
                ' form can add rows.
                strWhere = " lc_codart = " & CStrSQL(strCoda) & _
                         " AND ((lc_conto = " & lConto & " AND lc_listino = 0 )" & _
                          "        OR        (lc_conto = 0 AND lc_listino = " & nListino & "))" & _
                         "  AND lc_codvalu = " & nCodvalu & _
                         " AND lc_fase = " & nFase
                If oApp.oGvar.bPromozionicomeRel10 = True Then
                    ' With the release-10 promo mode on: non-retail calls, or retail calls with
                    ' the Applica_anche_prom_come_Rel10 setting on, honour bConspromo. Retail
                    ' calls without that setting are limited to promo code 0. If bConspromo is
                    ' True but nCodpromoin is 0 or less, no lc_codtpro condition is added, so rows
                    ' with every promo code compete.
                    If bRetail = False Or (bRetail = True And GetSettingBus("BSREGSRE", "OPZIONI", ".", "Applica_anche_prom_come_Rel10", "0", ".", "0") = True) Then
                        If bConspromo = False Then 'espresso con check
                            strWhere = strWhere & " AND lc_codtpro = 0"						    'oppure senza sconto codice = 0
                        Else
                            If nCodpromoin > 0 Then  'espresso con codice
                                strWhere = strWhere & " AND lc_codtpro = " & nCodpromoin      '    oppure solo quel codice di sconto
                            End If
                        End If
                    Else
                        strWhere = strWhere & " AND lc_codtpro = 0"
                    End If
                Else
                    'comportamento standard x N-Store, se è applicata una promoz. la uso senza rich. check in ANAGR/promo, x quel prezzo
                    strWhere = strWhere & " AND (lc_codtpro = " & nCodpromoin & " OR lc_codtpro = 0)"
                End If

                strWhere = strWhere & strSQLUM


                'cerco il primo record in cui datdoc SIA compreso tra lc_datagg e lc_datscad SIA prezzo+alto, 
                'se nella query trovo un progr > del precedente questo al posto del vecchio
                'stavolta prendo il prezzo sul listino + recente con qta più alta 
                strOrderBy = "lc_conto DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant"

                ' As in CercaPrezzo_PreList, the in-memory path does not check date, quantity,
                ' lc_codcas, lc_codlavo or company. Those checks exist only in the SQL branch.
                If Not dsTableInMem Is Nothing Then

                    row = dsTableInMem.Tables("LISTINI").Select(strWhere, strOrderBy)
                    If row.Length > 0 Then
                        ' Clone copies the LISTINI schema without rows, and the matches are copied
                        ' in. This gives both paths a DataTable with the same columns for the
                        ' tipo-based Select below.
                        tbTabelle = dsTableInMem.Tables("LISTINI").Clone
                        For Each dr In row
                            tbTabelle.Rows.Add(dr.ItemArray)
                        Next
                    End If

                Else

                    strSQL = "SELECT lc_prezzo, lc_codtpro, lc_daquant, lc_aquant, lc_perqta, lc_unmis, lc_netto, lc_conto, lc_datagg, lc_datscad, lc_progr, lc_tipo FROM listini " & _
                                "WHERE " & strWhere & " " & _
                                "AND codditt = " & CStrSQL(strDitta) & " " & _
                                "AND " & CDataSQL(dtDatDoc.ToShortDateString) & " BETWEEN lc_datagg AND lc_datscad  " & _
                                "AND " & CDblSQL(dQuantAbs) & " BETWEEN lc_daquant AND lc_aquant  " & _
                                "AND lc_codcas = " & CStrSQL(strCodCas) & " " & _
                                "AND lc_codlavo = " & nCodlavo & " " & _
                                "ORDER BY " & strOrderBy

                    ' The SQL ORDER BY here is not relied on, because the Select calls below sort
                    ' the rows again.
                    tbTabelle = OpenRecordset(strSQL)


                End If


                If tbTabelle.Rows.Count > 0 Then
                    ' Because account rows sort first (conto DESC), a general "G" price is
                    ' reachable only through this filter when an account row also matches.
                    If strTipoval = "G" Then
                        row = tbTabelle.Select("lc_conto = 0", "lc_conto DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                    Else
                        If strTipoval = "S" Then
                            row = tbTabelle.Select("lc_conto <> 0", "lc_conto DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                        Else
                            If oApp.oGvar.bCercaPrezzoSoloPrezziDiversiDa0 = True Then
                                row = tbTabelle.Select("lc_prezzo <> 0", "lc_conto DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                            Else
                                row = tbTabelle.Select(Nothing, "lc_conto DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                            End If

                        End If
                    End If
                    ' The check for Nothing and for length covers the case where the last Select
                    ' returned an empty array.
                    If Not row Is Nothing AndAlso row.Length > 0 Then

                        ' The price is passed through ArrDbl with the decimal count that
                        ' TrovaNdecSuPrzUn gives for the lookup currency nCodvalu.
                        dPrezzo = ArrDbl(NTSCDec(row(0)("lc_prezzo")), TrovaNdecSuPrzUn(nCodvalu))
                        nCodpromo = NTSCInt(row(0)("lc_codtpro"))
                        strPrzNet = row(0)("lc_netto").ToString

                        ' strTipovalout reports which kind of row won: "S" for an account-specific
                        ' row and "G" for a general list row.
                        If NTSCInt(row(0)("lc_conto")) <> 0 Then
                            strTipovalout = "S"
                        Else
                            strTipovalout = "G"
                        End If

                        ' A band of 0 to 99999999.99 gives nPerQta 1; any narrower band, for
                        ' example 5 to 20, gives 2. dDaQuant and dAquant return the band itself.
                        If Not (NTSCDec(row(0)("lc_daquant")) = 0 And NTSCDec(row(0)("lc_aquant")) = 99999999.99D) Then
                            nPerQta = 2
                        Else
                            nPerQta = 1
                        End If
                        dDaQuant = NTSCDec(row(0)("lc_daquant"))
                        dAquant = NTSCDec(row(0)("lc_aquant"))
                        dPerqta = NTSCDec(row(0)("lc_perqta"))
                        strUnmisout = row(0)("lc_unmis").ToString
                        dtDatAggOut = NTSCDate(row(0)("lc_datagg"))
                        dtAdata = NTSCDate(row(0)("lc_datscad"))

                        lProgr = NTSCInt(row(0)("lc_progr"))

                        strTipoOut = NTSCStr(row(0)("lc_tipo"))

                    End If

                End If

                ' dPrezzo is ByRef, so a non-zero value passed in by the caller also ends the
                ' function here, even when no row was found.
                If dPrezzo <> 0 Then Exit Function

                ' With strTipoval "S", the function returns False even when no price was found.
                If strTipoval = "S" Then Exit Function

            End If

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL))
        End Try

    End Function


    ''' <summary>
    ''' Works out a cost instead of a list price, chosen by a non-positive nListino. With nListino 0
    ''' and dPrezzo still 0, it uses mode "U" of CercaPrezzo_ArtProx; -1 uses "A" and -2 uses "M".
    ''' -3 uses CercaPrezzoFifo and -4 uses CercaCostoMedioPond. A positive nListino does nothing
    ''' and returns True. strErr is handed only to CercaPrezzoFifo.
    ''' </summary>
    Public Overridable Function CercaPrezzo_Costi(ByVal strDitta As String, ByVal dsTableInMem As DataSet, ByVal nListino As Integer, ByVal strCodart As String, ByVal nFase As Integer, _
                                                ByVal strUnmisin As String, _
                                                ByVal strConfez2 As String, ByVal strUnMis2 As String, ByVal dQtacon2 As Decimal, _
                                                ByVal dConver As Decimal, ByVal dArperqta As Decimal, ByVal nCodvalu As Integer, ByVal dtDatdoc As Date, ByVal dQuant As Decimal, ByRef dPrezzo As Decimal, ByRef strErr As String) As Boolean

        ' Holds the day's exchange rate; it is read only when both the cost and nCodvalu are
        ' non-zero.
        Dim dCambio As Decimal = 0
        Dim dCostofifo As Decimal = 0
        Try

            'calcolo il costo ultimo preso da artic di F0 NON di FX
            If dPrezzo = 0 And nListino = 0 Then
                ' dPrezzo, this method's ByRef result, is handed to CercaPrezzo_ArtProx together
                ' with the unit-of-measure data and dsTableInMem, so the article, unit and
                ' currency handling happens there.
                CercaPrezzo_ArtProx(strDitta, strCodart, nFase, strUnmisin, strConfez2, strUnMis2, dQtacon2, dConver, dArperqta, nCodvalu, dtDatdoc, "U", dPrezzo, dsTableInMem)
            End If

            'calcolo il costo medio pond preso da artproX totalizzando tutte le fasi 
            If nListino = -1 Then
                ' The branches are separate If blocks, but each tests a different nListino value,
                ' so at most one of them runs.
                CercaPrezzo_ArtProx(strDitta, strCodart, nFase, strUnmisin, strConfez2, strUnMis2, dQtacon2, dConver, dArperqta, nCodvalu, dtDatdoc, "A", dPrezzo, dsTableInMem)
            End If

            'calcolo il costo medio pond preso da artproX totalizzando tutte le fasi 
            If nListino = -2 Then
                CercaPrezzo_ArtProx(strDitta, strCodart, nFase, strUnmisin, strConfez2, strUnMis2, dQtacon2, dConver, dArperqta, nCodvalu, dtDatdoc, "M", dPrezzo, dsTableInMem)
            End If

            'calcolo costo fifo ultimo movimernto caricato con valore a seconda delle parametrizzazioni per questo calcolo strErr è la variabile passata per rilevare errori
            If nListino = -3 Then

                ' The FIFO cost is looked up with its first optional numeric arguments set to 0.
                ' dCostofifo is passed in, but its value is not used afterwards in this method.
                dPrezzo = CercaPrezzoFifo(strDitta, strCodart, 0, 0, dtDatdoc.ToShortDateString, dQuant, 0, dCostofifo, strErr)
                ' Rounded with the decimal count for currency 0 before any unit or currency
                ' conversion.
                dPrezzo = ArrDbl(dPrezzo, TrovaNdecSuPrzUn(0))

                'solo se prezzo >0 e unita' di misura presenti
                If dPrezzo <> 0 And Trim$(strUnmisin) <> "" Then
                    'Se l'unita' di vendita e' in confezioni esterne trova il prezzo cod.fornitore
                    Select Case strUnmisin
                        ' Select Case compares strUnmisin with each value in turn, so if
                        ' strConfez2 and strUnMis2 are equal, only the multiplication applies.
                        ' Example: a cost of 2.50 with dQtacon2 6 gives 15.00 per package.
                        Case strConfez2  'umsec
                            dPrezzo = ArrDbl(dPrezzo * dQtacon2, TrovaNdecSuPrzUn(0))
                        Case strUnMis2  'umpri
                            ' Divides by dConver; for example, 2.50 with dConver 1000 gives 0.0025
                            ' before rounding. A dConver of 0 raises a Decimal division error,
                            ' which the Catch below wraps.
                            dPrezzo = ArrDbl(dPrezzo / dConver, TrovaNdecSuPrzUn(0))
                    End Select
                End If
                ' A cost in a foreign currency is converted with ConvImpEur using the rate from
                ' CercaCambioDiOggi for the document date.
                If dPrezzo <> 0 And nCodvalu <> 0 Then
                    dCambio = CercaCambioDiOggi(nCodvalu, dtDatdoc.ToShortDateString)
                    If dCambio <> 0 Then
                        dPrezzo = ConvImpEur(True, dPrezzo, nCodvalu, dtDatdoc, dCambio)
                    Else
                        ' If no rate exists for nCodvalu, the cost is set to 0 instead of being
                        ' left unconverted.
                        dPrezzo = 0
                    End If
                End If

            End If

            'calcolo il costo medio pond preso da costmp sulla fase 0 soltanto
            If nListino = -4 Then

                'calcola il costo medio pond. e mette in dPrezzo
                dPrezzo = CercaCostoMedioPond(strDitta, strCodart, nFase, oApp.oGvar.nCostoMedioPondTipoMagaz, dArperqta)

                ' The cost returned by CercaCostoMedioPond, which receives the warehouse selector
                ' from the global settings and dArperqta, is rounded, unit-converted and
                ' currency-converted in the same way as the FIFO branch above.
                dPrezzo = ArrDbl(dPrezzo, TrovaNdecSuPrzUn(0))

                'solo se prezzo >0 e unita' di misura presenti
                If dPrezzo <> 0 And Trim$(strUnmisin) <> "" Then
                    'Se l'unita' di vendita e' in confezioni esterne trova il prezzo cod.fornitore
                    Select Case strUnmisin
                        Case strConfez2  'umsec
                            dPrezzo = ArrDbl(dPrezzo * dQtacon2, TrovaNdecSuPrzUn(0))
                        Case strUnMis2  'umpri
                            dPrezzo = ArrDbl(dPrezzo / dConver, TrovaNdecSuPrzUn(0))
                    End Select
                End If
                ' Same rule as the FIFO branch: a missing exchange rate sets the cost to 0.
                If dPrezzo <> 0 And nCodvalu <> 0 Then
                    dCambio = CercaCambioDiOggi(nCodvalu, dtDatdoc.ToShortDateString)
                    If dCambio <> 0 Then
                        dPrezzo = ConvImpEur(True, dPrezzo, nCodvalu, dtDatdoc, dCambio)
                    Else
                        dPrezzo = 0
                    End If
                End If

            End If
            ' Returns True in every branch, so callers must check dPrezzo for a result.
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me))
        End Try

    End Function

    ''' <summary>
    ''' Looks up a price in a foreign currency. It runs only when no price has been found yet,
    ''' nListino is positive and nCodValu is positive. It reads the base-currency row (lc_codvalu 0)
    ''' of list nListino with no account, then converts the price to nCodValu. Otherwise it returns
    ''' True and leaves the outputs unchanged. The promo filter follows the release-10 and
    ''' bConspromo rules of CercaPrezzo_Listino, except that retail calls get no special case here.
    ''' </summary>
    Public Overridable Function CercaPrezzo_Valuta(ByVal strDitta As String, ByVal dsTableInMem As DataSet, ByVal nListino As Integer, ByVal nCodValu As Integer, _
                                            ByVal strCoda As String, ByVal nCodlavo As Integer, ByVal dtDatDoc As Date, ByVal dQuantabs As Decimal, _
                                            ByVal nFase As Integer, ByVal strCodCas As String, ByVal bConspromo As Boolean, ByVal nCodpromoin As Integer, _
                                            ByVal strSQLUM As String, _
                                            ByRef dPrezzo As Decimal, ByRef nCodpromo As Integer, _
                                            ByRef strPrzNet As String, ByRef nPerqta As Integer, _
                                            ByRef dDaQuant As Decimal, ByRef dAquant As Decimal, _
                                            ByRef dPerqta As Decimal, _
                                            ByRef strUnmisout As String, _
                                            ByRef dtDatAggOut As Date, ByRef dtAdata As Date, _
                                            ByRef lProgr As Integer, _
                                            ByRef strTipoOut As String) As Boolean

        Dim dCambio As Decimal

        Dim row As DataRow = Nothing
        Dim dsPreList As DataSet
        Dim rows() As DataRow
        Dim strOrderBy As String
        Dim strSQL As String = ""
        Dim strWhere As String

        Try

            'CERCO PREZZO X QUESTO ARTICOLO IN QUESTA DATA
            'nel listino richiesto, e se non trovo nulla cerco fra il prezzo d'acquisto

            'SE cerco nel listino vendita e non lo trovo torno fuori (lc_perqta non c'è)
            'se invece non lo cerco nel listino di vendita e ne deduco il prezzo di acquisto, il  
            'campo lc_perqta c'è e mi serve sotto nel calcolo della quantità prevista e prevista verificata

            If dPrezzo = 0 And nListino > 0 And nCodValu > 0 Then

                ' lc_codvalu is fixed at 0, so the source price is always the base-currency one,
                ' whatever nCodValu is.
                strWhere = " lc_codart = " & CStrSQL(strCoda) & _
                         " AND (lc_conto = 0) AND (lc_listino = " & nListino & ")" & _
                         " AND lc_codvalu = 0 AND lc_fase = " & nFase
                If oApp.oGvar.bPromozionicomeRel10 = True Then
                    If bConspromo = False Then 'espresso con check
                        strWhere = strWhere & " AND lc_codtpro = 0"						    'oppure senza sconto codice = 0
                    Else
                        If nCodpromoin > 0 Then  'espresso con codice
                            strWhere = strWhere & " AND lc_codtpro = " & nCodpromoin        '    oppure solo quel codice di sconto
                        End If
                    End If
                Else
                    'comportamento standard x N-Store, se è applicata una promoz. la uso senza rich. check in ANAGR/promo, x quel prezzo
                    strWhere = strWhere & " AND (lc_codtpro = " & nCodpromoin & " OR lc_codtpro = 0)"
                End If

                strWhere = strWhere & strSQLUM

                'cerco il primo record in cui datdoc SIA compreso tra lc_datagg e lc_datscad SIA prezzo+alto,
                'se nella query trovo un progr > del precedente questo al posto del vecchio
                'stavolta prendo il prezzo sul listino + recente con qta più alta 
                strOrderBy = " lc_codtpro DESC, lc_datagg DESC, lc_daquant"

                If Not dsTableInMem Is Nothing Then

                    ' The in-memory path does not check date, quantity, lc_codlavo, lc_codcas or
                    ' company, while the SQL branch below does.
                    rows = dsTableInMem.Tables("LISTINI").Select(strWhere, strOrderBy)

                    If rows.Length > 0 Then
                        row = rows(0)
                    End If

                Else

                    strSQL = "SELECT TOP 1 lc_prezzo, lc_codtpro, lc_daquant, lc_aquant, lc_perqta, lc_unmis, lc_fase, lc_netto, lc_datagg, lc_datscad, lc_progr, lc_tipo " & _
                        "FROM listini WHERE " & strWhere & " " & _
                        "AND codditt = " & CStrSQL(strDitta) & " " & _
                        "AND lc_datagg <= " & CDataSQL(dtDatDoc.ToShortDateString) & " " & _
                        "AND lc_datscad >= " & CDataSQL(dtDatDoc.ToShortDateString) & " " & _
                        "AND lc_daquant <= " & CDblSQL(dQuantabs.ToString) & " " & _
                        "AND lc_aquant >= " & CDblSQL(dQuantabs.ToString) & " " & _
                        "AND lc_codlavo = " & nCodlavo & " " & _
                        "AND lc_codcas = " & CStrSQL(strCodCas) & " " & _
                        "ORDER BY " & strOrderBy

                    dsPreList = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "LISTINI", Nothing, Nothing)


                    If dsPreList.Tables("LISTINI").Rows.Count > 0 Then
                        row = dsPreList.Tables("LISTINI").Rows(0)
                    End If

                End If



                If Not row Is Nothing Then
                    ' Rounded with the decimals of the base currency while the amount is still the
                    ' base-currency list price.
                    dPrezzo = ArrDbl(NTSCDec(row("lc_prezzo")), TrovaNdecSuPrzUn(0))
                    nCodpromo = NTSCInt(row("lc_codtpro"))
                    strPrzNet = row("lc_netto").ToString

                    ' nPerQta works as in CercaPrezzo_Listino: 1 for the full 0 to 99999999.99
                    ' band, 2 for any narrower band.
                    If Not (NTSCDec(row("lc_daquant")) = 0 And NTSCDec(row("lc_aquant")) = 99999999.99D) Then
                        nPerQta = 2
                    Else
                        nPerQta = 1
                    End If
                    dDaQuant = NTSCDec(row("lc_daquant"))
                    dAquant = NTSCDec(row("lc_aquant"))
                    dPerqta = NTSCDec(row("lc_perqta"))
                    strUnmisout = row("lc_unmis").ToString
                    dtDatAggOut = NTSCDate(row("lc_datagg"))
                    dtAdata = NTSCDate(row("lc_datscad"))
                    lProgr = NTSCInt(row("lc_progr"))
                    strTipoOut = NTSCStr(row("lc_tipo"))
                End If

                ' The base-currency price is converted to nCodValu with the day's rate. For
                ' example, a price found with no rate for that date becomes 0, and the caller sees
                ' no price.
                If dPrezzo <> 0 And nCodValu <> 0 Then
                    dCambio = CercaCambioDiOggi(nCodValu, dtDatDoc.ToShortDateString)
                    If dCambio <> 0 Then
                        dPrezzo = ConvImpEur(True, dPrezzo, nCodValu, dtDatDoc, dCambio)
                    Else
                        dPrezzo = 0
                    End If
                End If

            End If
            ' Returns True whether or not a price was found or converted, so dPrezzo is the only
            ' signal of success.
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL))
        End Try

    End Function

End Class
