' Looks up a sale or cost price for one article and writes it, with its quantity band, promotion,
' unit and validity dates, into the OutputPrezzo part of an NTSCondCommerciali object whose Input
' part holds the search keys. Each list lookup reads price-list rows either from a caller-supplied
' in-memory LISTINI table or from the listini table through a SQL query, orders them with fixed
' sort keys and copies the first row's fields out. The methods read and write the same
' OutputPrezzo fields, and CercaCondCommerciali_Costi and CercaCondCommerciali_Valuta only search
' while dPrezzo is still zero, so they depend on earlier lookups having left it zero. Negative
' list numbers select cost methods instead of a list, and prices from some of those methods or in
' a foreign currency pass through conversion by unit of measure and exchange rate.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__CLDP_STD
Imports SytaVan.CLN__SQL
Imports SytaVan.CLE__CLDP_SQL

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Fills dPrelist, lProgr and strTipo from the first generic row of list Input.nListino and
    ''' leaves dPrezzo untouched; nothing is searched when bNoPrelist is set or nListino is zero or
    ''' negative, and the function returns True unless an exception is raised.
    ''' </summary>
    Overridable Function CercaCondCommerciali_PreList(ByVal oCondCommerciali As NTSCondCommerciali, ByVal dtrArtico As DataRow, _
                                                    ByVal strSQLUM As String, Optional ByVal dsTableInMem As DataSet = Nothing) As Boolean

        Dim strOrder As String
        Dim strSQL As String = ""
        Dim dsLst As DataSet
        Dim drListino As DataRow = Nothing
        Dim i As Integer

        Try

            With oCondCommerciali
                '-------------------------------------------------------------------------------
                '--- Se chiamata arrivata dalla variabile di ricerca listini off salto la ricerca ---
                '-------------------------------------------------------------------------------
                If Not .Input.bNoPrelist Then

                    'RICERCA PRELISTINO (solo se chiesto espressamente tramite input)
                    '----------------------------------------------------------------
                    If .Input.nListino > 0 Then
                        ' Newest validity start first, then lowest starting quantity, so row 0 is
                        ' the most recent row whose band begins lowest.
                        strOrder = "lc_datagg DESC, lc_daquant"

                        ' With an in-memory table the filter matches only article, list number,
                        ' fase and the strSQLUM fragment, with zero customer, destination,
                        ' currency and promotion; the date, quantity, lc_codlavo, lc_codcas and
                        ' codditt conditions of the SQL branch are not applied here.
                        If Not dsTableInMem Is Nothing Then
                            Dim tbListini As DataTable = dsTableInMem.Tables("LISTINI")
                            Dim drRow() As DataRow
                            drRow = tbListini.Select(" lc_codart = " & CStrSQL(.Input.strCodart) & " AND lc_conto = 0 AND lc_coddest = 0 AND lc_listino = " & .Input.nListino & " AND lc_codvalu = 0 AND lc_codtpro = 0 AND lc_fase = " & .Input.nFase & strSQLUM, strOrder)
                            If drRow.Length > 0 Then drListino = drRow(0)
                        Else
                            ' TOP 1 with the same ORDER BY returns only the first ordered row;
                            ' strSQLUM is appended as raw text, so it must be a fragment that
                            ' starts with its own AND operator or contain nothing.
                            strSQL = "SELECT TOP 1 lc_progr, lc_prezzo, lc_daquant, lc_aquant, lc_tipo FROM listini" & _
                                    " WHERE lc_codart = " & CStrSQL(.Input.strCodart) & " AND lc_conto = 0 AND lc_coddest = 0 AND lc_codlavo = " & .Input.nCodlavo & " AND lc_listino = " & .Input.nListino & " AND lc_codvalu = 0 AND lc_codtpro = 0 AND " & _
                                    CDataSQL(.Input.dtDatdoc) & " BETWEEN lc_datagg AND lc_datscad  AND " & CDblSQL(.Input.dQuant) & " BETWEEN lc_daquant AND lc_aquant  AND lc_fase = " & .Input.nFase & " AND lc_codcas = " & CStrSQL(.Input.strCodCas) & " AND codditt = " & CStrSQL(.Input.strDitta) & strSQLUM & _
                                    " ORDER BY " & strOrder

                            ' The result comes back as a DataSet whose table is named LISTINI, and
                            ' only its first row is used.
                            dsLst = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "LISTINI", Nothing, Nothing)
                            If dsLst.Tables("LISTINI").Rows.Count > 0 Then drListino = dsLst.Tables("LISTINI").Rows(0)
                        End If

                        If Not drListino Is Nothing Then
                            ' A row whose range is exactly 0 to 9999999999 leaves i at 0; any
                            ' other band gives i = 1, which counts as True when an Integer is
                            ' tested by If, and only then is nPerqta set to 2, otherwise nPerqta
                            ' keeps its previous value.
                            If NTSCDec(drListino("lc_daquant")) = 0 AndAlso NTSCDec(drListino("lc_aquant")) = 9999999999D Then
                                i = 0
                            Else
                                i = 1
                            End If

                            If i Then oCondCommerciali.OutputPrezzo.nPerqta = 2

                            oCondCommerciali.OutputPrezzo.dPrelist = NTSCDec(drListino("lc_prezzo"))
                            oCondCommerciali.OutputPrezzo.lProgr = NTSCInt(drListino("lc_progr"))
                            oCondCommerciali.OutputPrezzo.strTipo = NTSCStr(drListino("lc_tipo"))
                        End If
                    End If
                End If

            End With

            ' Reached on every path that raises no exception, including the ones that skip the
            ' search.
            CercaCondCommerciali_PreList = True

        Catch ex As Exception
            ' strSQL is passed to the error report so a failing query can be seen; on the
            ' in-memory branch no query text has been built.
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Looks for the selling price of Input.strCodart among customer rows (lc_conto = lConto,
    ''' destination 0 or lDestdiv, list 0) and generic rows of list nListino, picks one according to
    ''' Input.strTipoval and two global options, and copies price, promotion, net flag, band, unit
    ''' and validity dates into OutputPrezzo.
    ''' </summary>
    Overridable Function CercaCondCommerciali_Listino(ByVal oCondCommerciali As NTSCondCommerciali, ByVal dtrArtico As DataRow, _
                                                    ByVal strSQLUM As String, Optional ByVal dsTableInMem As DataSet = Nothing) As Boolean

        Dim strWhere As String, strOrder As String

        Dim strSQL As String = ""
        Dim dtListini As New DataTable
        Dim drListino() As DataRow = Nothing
        Dim i As Integer

        Try

            With oCondCommerciali
                '=========================================================
                'se il codice del listino viene specificato in input esce
                '=========================================================
                If .Input.nListino >= 0 Then

                    ' The promotion condition comes from CercaCondCommerciali_QueryPromozioni with
                    ' the lc prefix and is concatenated like strSQLUM, so it must also start with
                    ' its own AND.
                    strWhere = " lc_codart = " & CStrSQL(.Input.strCodart) & _
                     " AND ((lc_conto = " & .Input.lConto & " AND (lc_coddest = 0 OR lc_coddest = " & .Input.lDestdiv & ") AND lc_listino = 0 ) " & _
                     "       OR " & _
                     "       (lc_conto = 0 AND lc_coddest = 0 AND lc_listino = " & .Input.nListino & "))" & _
                     "  AND lc_codvalu = " & .Input.nCodvalu & _
                     " AND lc_fase = " & .Input.nFase & CercaCondCommerciali_QueryPromozioni(oCondCommerciali, "lc") & _
                     strSQLUM

                    ' Customer rows sort before generic ones, a specific destination before
                    ' destination 0 and promoted rows before unpromoted ones, then newest start
                    ' date and lowest starting quantity.
                    strOrder = "lc_conto DESC, lc_coddest DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant"

                    If Not dsTableInMem Is Nothing Then
                        Dim drRow() As DataRow
                        drRow = dsTableInMem.Tables("LISTINI").Select(strWhere, strOrder)
                        If drRow.Length > 0 Then
                            ' Clone copies only the schema, so each matched row's values are added
                            ' to dtListini through ItemArray before that row can be deleted.
                            dtListini = dsTableInMem.Tables("LISTINI").Clone
                            For Each oRow As DataRow In drRow
                                dtListini.Rows.Add(oRow.ItemArray)
                                'NOTE PER AVERE IL VALORE DI COLLEGAMENTO SU CLIENTE CON PRODOTTO CHE NON GESTISCE VARIANTE ma che collega
                                If NTSCStr(dtrArtico("ar_gesvar")) = "N" Or NTSCStr(dtrArtico("ar_gesvar")) = "S" And NTSCStr(dtrArtico("ar_prevar")) = "S" Then
                                    oRow.Delete()
                                End If
                            Next
                            ' AcceptChanges makes the deletions final on the caller's DataSet, so
                            ' those rows are gone for any later lookup that receives the same
                            ' dsTableInMem.
                            dsTableInMem.AcceptChanges()
                        End If
                    Else
                        ' The SQL branch adds the company, document-date and quantity windows and
                        ' the lc_codcas and lc_codlavo conditions that the in-memory Select does
                        ' not apply.
                        strSQL = "SELECT lc_prezzo, lc_codtpro, lc_daquant, lc_aquant, lc_perqta, lc_unmis, lc_netto," & _
                                " lc_conto, lc_coddest, lc_datagg, lc_datscad, lc_progr, lc_tipo FROM listini" & _
                                " WHERE " & strWhere & _
                                " AND codditt = " & CStrSQL(.Input.strDitta) & _
                                " AND " & CDataSQL(.Input.dtDatdoc) & " BETWEEN lc_datagg AND lc_datscad " & _
                                " AND " & CDblSQL(.Input.dQuant) & " BETWEEN lc_daquant AND lc_aquant " & _
                                " AND lc_codcas = " & CStrSQL(.Input.strCodCas) & _
                                " AND lc_codlavo = " & .Input.nCodlavo & _
                                " ORDER BY " & strOrder

                        ' dtListini starts as an empty table, so the Rows.Count test below also
                        ' works when the in-memory branch matched nothing.
                        dtListini = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
                    End If

                    'FINE LETTURA PREZZI DA ARTICOLO
                    'INIZIO TRATTAMENTO PER LA RICERCA
                    'in base al tipo valutazione cerco  
                    '------------------------------------------------------

                    If dtListini.Rows.Count > 0 Then
                        'PER TIPO RICERCA INSIEME AD ARTICOLO
                        'PER AVERE IL PRIMO TROVATO CLIENTI CON DESTIANZIONE
                        '------------------------------------------------------------
                        If .Input.strTipoval = "G" Then
                            drListino = dtListini.Select("lc_conto = 0", _
                                                         "lc_conto DESC, lc_coddest DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                        ElseIf .Input.strTipoval = "S" Then
                            drListino = dtListini.Select("lc_conto <> 0", _
                                                         "lc_conto DESC, lc_coddest DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                        Else
                            'QUESTA PARTE CHIAMA SOLO DA PRIMO LISTINO TROVATO CON PREZZO 
                            'DIVERSO DA 0
                            If oApp.oGvar.bCercaPrezzoSoloPrezziDiversiDa0 Then
                                If oApp.oGvar.bPrimaPrezzoGenerico Then
                                    'PER AVERE IL PRIMO TROVATO PRODOTTO SENZA CLIENTE 
                                    '-------------------------------------------------
                                    drListino = dtListini.Select("lc_prezzo <> 0", _
                                                                 "lc_conto, lc_coddest, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                                Else
                                    'PER AVERE IL PRIMO TROVATO CLIENTI CON DESTIANZIONE
                                    '-------------------------------------------------
                                    drListino = dtListini.Select("lc_prezzo <> 0", _
                                                                 "lc_conto DESC, lc_coddest DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                                End If
                            Else
                                If oApp.oGvar.bPrimaPrezzoGenerico Then
                                    'PER AVERE IL PRIMO TROVATO PRODOTTO SENZA CLIENTE 
                                    '-------------------------------------------------
                                    drListino = dtListini.Select(Nothing, _
                                                                 "lc_conto, lc_coddest, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                                Else
                                    'PER AVERE IL PRIMO TROVATO CLIENTI CON DESTIANZIONE
                                    '-------------------------------------------------
                                    drListino = dtListini.Select(Nothing, _
                                                                 "lc_conto DESC, lc_coddest DESC, lc_codtpro DESC, lc_datagg DESC, lc_daquant")
                                End If
                            End If
                        End If

                        ' Select returns an empty array when nothing matches, so the length check
                        ' leaves OutputPrezzo unchanged in that case.
                        If Not drListino Is Nothing AndAlso drListino.Length > 0 Then
                            With oCondCommerciali
                                ' Rounded to the number of price decimals found for the input
                                ' currency.
                                .OutputPrezzo.dPrezzo = ArrDbl(NTSCDec(drListino(0).Item("lc_prezzo")), TrovaNdecSuPrzUn(oCondCommerciali.Input.nCodvalu))
                                .OutputPrezzo.nCodpromo = NTSCInt(drListino(0).Item("lc_codtpro"))
                                .OutputPrezzo.strPrzNet = drListino(0).Item("lc_netto").ToString
                                ' The reported type follows the chosen row, so it can be G even
                                ' when the input type was neither G nor S.
                                If NTSCInt(drListino(0).Item("lc_conto")) = 0 Then
                                    .OutputPrezzo.strTipoval = "G"
                                Else
                                    .OutputPrezzo.strTipoval = "S"
                                End If

                                ' Same band test as in the prelist lookup, but here both outcomes
                                ' set nPerqta: 1 for the open 0 to 9999999999 range and 2 for any
                                ' other.
                                If NTSCDec(drListino(0).Item("lc_daquant")) = 0 AndAlso NTSCDec(drListino(0).Item("lc_aquant")) = 9999999999D Then
                                    i = 0
                                Else
                                    i = 1
                                End If
                                If i Then
                                    .OutputPrezzo.nPerqta = 2
                                Else
                                    .OutputPrezzo.nPerqta = 1
                                End If

                                .OutputPrezzo.dDaQuant = NTSCDec(drListino(0).Item("lc_daquant"))
                                .OutputPrezzo.dAquant = NTSCDec(drListino(0).Item("lc_aquant"))
                                .OutputPrezzo.dPerqta = NTSCDec(drListino(0).Item("lc_perqta"))
                                .OutputPrezzo.strUnmis = drListino(0).Item("lc_unmis").ToString
                                .OutputPrezzo.dtDatAgg = NTSCDate(drListino(0).Item("lc_datagg"))
                                .OutputPrezzo.dtAData = NTSCDate(drListino(0).Item("lc_datscad"))
                                .OutputPrezzo.lProgr = NTSCInt(drListino(0).Item("lc_progr"))
                                .OutputPrezzo.strTipo = NTSCStr(drListino(0).Item("lc_tipo"))

                            End With
                        End If
                    End If

                    ' Exit Try jumps past the final assignment, so the function returns its
                    ' default False when a nonzero price was found or strTipoval is S; True comes
                    ' back only when no price was set and the type is not S, or when nListino is
                    ' negative.
                    If oCondCommerciali.OutputPrezzo.dPrezzo <> 0 Then Exit Try

                    If oCondCommerciali.Input.strTipoval = "S" Then Exit Try
                End If
                '=========================================================
                'fine ricerca tramite listino è stato specificato
                '=========================================================

            End With

            CercaCondCommerciali_Listino = True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Handles no list and negative list numbers: 0 with no price yet calls CercaPrezzo_ArtProx in
    ''' mode U, -1 in mode A, -2 in mode M, -3 takes a FIFO price for Input.dQuant and -4 a weighted
    ''' average cost; only the last two are passed through CercaCondCommerciali_ConvertiPrezzo.
    ''' </summary>
    Overridable Function CercaCondCommerciali_Costi(ByVal oCondCommerciali As NTSCondCommerciali, ByVal dtrArtico As DataRow, _
    ByVal strSQLUM As String, Optional ByVal dsTableInMem As DataSet = Nothing) As Boolean

        Dim dValoretot As Decimal

        Try

            With oCondCommerciali
                'esco subito se non è da cercare né preliastino né listini
                '----------------------------------------------------------
                If .OutputPrezzo.dPrezzo = 0 AndAlso .Input.nListino = 0 Then
                    ' The article's second packaging and second unit, their quantities, ar_conver
                    ' and ar_perqta are read from dtrArtico, which must contain these columns, and
                    ' are handed over with the unit, currency and document date from Input.
                    CercaPrezzo_ArtProx(.Input.strDitta, NTSCStr(dtrArtico("ar_codart")), .Input.nFase, .Input.strUnmis, NTSCStr(dtrArtico("ar_confez2")), NTSCStr(dtrArtico("ar_unmis2")), NTSCDec(dtrArtico("ar_qtacon2")), NTSCDec(dtrArtico("ar_conver")), NTSCDec(dtrArtico("ar_perqta")), .Input.nCodvalu, .Input.dtDatdoc, "U", .OutputPrezzo.dPrezzo, dsTableInMem)

                End If

                ' The tests are separate Ifs, but nListino holds a single value, so at most one
                ' negative branch runs and list 0 can only reach the first call.
                If .Input.nListino = -1 Then
                    CercaPrezzo_ArtProx(.Input.strDitta, NTSCStr(dtrArtico("ar_codart")), .Input.nFase, .Input.strUnmis, NTSCStr(dtrArtico("ar_confez2")), NTSCStr(dtrArtico("ar_unmis2")), NTSCDec(dtrArtico("ar_qtacon2")), NTSCDec(dtrArtico("ar_conver")), NTSCDec(dtrArtico("ar_perqta")), .Input.nCodvalu, .Input.dtDatdoc, "A", .OutputPrezzo.dPrezzo, dsTableInMem)
                End If

                If .Input.nListino = -2 Then
                    CercaPrezzo_ArtProx(.Input.strDitta, NTSCStr(dtrArtico("ar_codart")), .Input.nFase, .Input.strUnmis, NTSCStr(dtrArtico("ar_confez2")), NTSCStr(dtrArtico("ar_unmis2")), NTSCDec(dtrArtico("ar_qtacon2")), NTSCDec(dtrArtico("ar_conver")), NTSCDec(dtrArtico("ar_perqta")), .Input.nCodvalu, .Input.dtDatdoc, "M", .OutputPrezzo.dPrezzo, dsTableInMem)
                End If

                If .Input.nListino = -3 Then
                    ' The document date goes as short date text, and OutputPrezzo.strErr is handed
                    ' over alongside the quantity and the article code.
                    .OutputPrezzo.dPrezzo = CercaPrezzoFifo(.Input.strDitta, NTSCStr(dtrArtico("ar_codart")), 0, 0, .Input.dtDatdoc.ToShortDateString, .Input.dQuant, 0, dValoretot, .OutputPrezzo.strErr)
                    CercaCondCommerciali_ConvertiPrezzo(oCondCommerciali, dtrArtico)
                End If

                If .Input.nListino = -4 Then
                    ' The warehouse type used for the average comes from the global
                    ' nCostoMedioPondTipoMagaz option rather than from Input.
                    .OutputPrezzo.dPrezzo = CercaCostoMedioPond(.Input.strDitta, NTSCStr(dtrArtico("ar_codart")), .Input.nFase, oApp.oGvar.nCostoMedioPondTipoMagaz, NTSCDec(dtrArtico("ar_perqta")), Nothing, .OutputPrezzo.strErr)
                    CercaCondCommerciali_ConvertiPrezzo(oCondCommerciali, dtrArtico)
                End If

            End With


            CercaCondCommerciali_Costi = True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function


    ''' <summary>
    ''' Falls back to the generic base-currency row (lc_codvalu = 0) of list nListino when a
    ''' currency code is given and no price has been found yet, then converts that price with the
    ''' exchange rate for the document date.
    ''' </summary>
    Overridable Function CercaCondCommerciali_Valuta(ByVal oCondCommerciali As NTSCondCommerciali, ByVal dtrArtico As DataRow, _
                    ByVal strSQLUM As String, Optional ByVal dsTableInMem As DataSet = Nothing) As Boolean
        '-- Se il tipo valutazione non è noto si riparte dal listino, iniziando ovviamente da quello base --'
        Dim dblCambio As Decimal
        Dim strWhere As String, strOrder As String

        Dim strSQL As String = ""
        Dim dsLst As DataSet
        Dim drListino As DataRow = Nothing
        Dim i As Integer


        Try

            With oCondCommerciali
                '--FASE DI LETTURA DA LISTINO ------------------------------------------------------------------------------------------------
                '--Solo se è ancora a zero e c'è una ditta ricerco il prezzo dal listino aziendale (considerare eventuale presenza promozioni)
                If .OutputPrezzo.dPrezzo = 0 And .Input.nListino > 0 And .Input.nCodvalu > 0 Then
                    strWhere = " lc_codart = " & CStrSQL(.Input.strCodart) & " AND lc_conto = 0 AND lc_coddest = 0 AND lc_listino = " & .Input.nListino & " AND lc_codvalu = 0 AND lc_fase = " & .Input.nFase
                    '--In presenza delle promo se non è chiesto di agnorarle e se hanno detto quali cercare per forza --'
                    If oApp.oGvar.bPromozionicomeRel10 Then
                        If Not .Input.bConspromo Then
                            strWhere = strWhere & " AND lc_codtpro = 0"
                        ElseIf .Input.nCodpromo > 0 Then
                            strWhere = strWhere & " AND lc_codtpro = " & .Input.nCodpromo
                        End If
                    Else
                        strWhere = strWhere & " AND (lc_codtpro = " & .Input.nCodpromo & " OR lc_codtpro = 0)"
                    End If
                    strWhere = strWhere & strSQLUM
                    ' lc_codtpro DESC puts promoted rows first: with nCodpromo 5, rows with
                    ' promotion 5 and 0 both match and the promotion 5 row is taken.
                    strOrder = " lc_codtpro DESC, lc_datagg DESC, lc_daquant"
                    If Not dsTableInMem Is Nothing Then
                        Dim drRow() As DataRow
                        drRow = dsTableInMem.Tables("LISTINI").Select(strWhere, strOrder)
                        If drRow.Length > 0 Then drListino = drRow(0)
                    Else
                        ' Same criteria as the in-memory Select plus company, document-date and
                        ' quantity windows, lc_codlavo and lc_codcas; TOP 1 returns only the first
                        ' ordered row.
                        strSQL = "SELECT TOP 1 lc_prezzo, lc_codtpro, lc_daquant, lc_aquant, lc_perqta, " & _
                                "            lc_unmis, lc_fase, lc_netto, lc_datagg, lc_datscad, lc_progr, lc_tipo FROM listini" & _
                                " WHERE " & strWhere & _
                                "   AND codditt = " & CStrSQL(.Input.strDitta) & _
                                "   AND lc_datagg <= " & CDataSQL(.Input.dtDatdoc) & _
                                "   AND lc_datscad >= " & CDataSQL(.Input.dtDatdoc) & _
                                "   AND lc_daquant <= " & CDblSQL(.Input.dQuant) & _
                                "   AND lc_aquant >= " & CDblSQL(.Input.dQuant) & _
                                "   AND lc_codlavo = " & .Input.nCodlavo & _
                                "   AND lc_codcas = " & CStrSQL(.Input.strCodCas) & _
                                " ORDER BY " & strOrder

                        dsLst = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "LISTINI", Nothing, Nothing)
                        If dsLst.Tables("LISTINI").Rows.Count > 0 Then drListino = dsLst.Tables("LISTINI").Rows(0)

                    End If

                    '--Imposto in output il prezzo, la promo trovata e se ci sono proprietà --'
                    If Not drListino Is Nothing Then
                        '--I prezzi sono in percento e quindi bisogna prevedere il giusto numero di decimali --'
                        .OutputPrezzo.dPrezzo = ArrDbl(NTSCDec(drListino("lc_prezzo")), TrovaNdecSuPrzUn(.Input.nCodvalu))
                        '--Memorizzo comunque la promozione per ritornarla al client --'
                        .OutputPrezzo.nCodpromo = NTSCInt(drListino("lc_codtpro"))

                        '--Se su listino è attivo prezzo netto vuol dire che non devo risontare le spese indicate su articolo --'
                        '----------------------------------------------------------------------------------------------
                        .OutputPrezzo.strPrzNet = drListino("lc_netto").ToString


                        ' Band test as in CercaCondCommerciali_Listino: nPerqta becomes 1 for the
                        ' open 0 to 9999999999 range and 2 for any other.
                        If NTSCDec(drListino("lc_daquant")) = 0 And NTSCDec(drListino("lc_aquant")) = 9999999999D Then
                            i = 0
                        Else
                            i = 1
                        End If
                        If i Then .OutputPrezzo.nPerqta = 2 Else .OutputPrezzo.nPerqta = 1
                        .OutputPrezzo.dDaQuant = NTSCDec(drListino("lc_daquant"))
                        .OutputPrezzo.dAquant = NTSCDec(drListino("lc_aquant"))

                        .OutputPrezzo.dPerqta = NTSCDec(drListino("lc_perqta"))

                        .OutputPrezzo.strUnmis = drListino("lc_unmis").ToString
                        .OutputPrezzo.dtDatAgg = NTSCDate(drListino("lc_datagg"))
                        .OutputPrezzo.dtAData = NTSCDate(drListino("lc_datscad"))
                        .OutputPrezzo.lProgr = NTSCInt(drListino("lc_progr"))
                        .OutputPrezzo.strTipo = NTSCStr(drListino("lc_tipo"))

                    End If

                    '--Presentempte ho trovato il prezzo a listino in valuta, quindi lo trovo in aziendale e lo riporto --'
                    '--Solo se vi è definita una valuta diversa dalla base del sistema --'
                    If .OutputPrezzo.dPrezzo <> 0 And .Input.nCodvalu <> 0 Then
                        ' The rate is looked up for the document date; a zero rate sets the price
                        ' back to zero instead of leaving an unconverted value.
                        dblCambio = CercaCambioDiOggi(.Input.nCodvalu, .Input.dtDatdoc.ToShortDateString)
                        If dblCambio <> 0 Then
                            .OutputPrezzo.dPrezzo = ConvImpEur(True, .OutputPrezzo.dPrezzo, .Input.nCodvalu, .Input.dtDatdoc, dblCambio, False)
                        Else
                            .OutputPrezzo.dPrezzo = 0
                        End If
                    End If
                End If
            End With


            ' Returns True whether or not a price was found, so callers read OutputPrezzo.dPrezzo
            ' to tell.
            CercaCondCommerciali_Valuta = True

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function


    ''' <summary>
    ''' Turns a cost price into the requested unit and currency for CercaCondCommerciali_Costi:
    ''' rounds it to the base currency's price decimals, rescales it for the second packaging or
    ''' second unit, then converts it with the document-date exchange rate, zeroing it when no rate
    ''' is found.
    ''' </summary>
    Overridable Sub CercaCondCommerciali_ConvertiPrezzo(ByVal oCondCommerciali As NTSCondCommerciali, ByVal dtrArtico As DataRow)

        Dim dblCambio As Decimal

        Try

            With oCondCommerciali

                ' Every step rounds with the base-currency decimals, so the price keeps that
                ' precision before and after unit scaling.
                .OutputPrezzo.dPrezzo = ArrDbl(.OutputPrezzo.dPrezzo, TrovaNdecSuPrzUn(0))

                '--Combinando le promo possono esserci casi di 0,00 euro sia di ooutput che di input --'
                If .OutputPrezzo.dPrezzo <> 0 And .Input.strUnmis.Trim <> "" Then
                    ' Select Case takes the first matching Case, so if ar_confez2 and ar_unmis2
                    ' hold the same code the packaging multiplication wins, and a unit matching
                    ' neither leaves the price as is; price 2.00 with ar_confez2 CT, ar_qtacon2 12
                    ' and input CT gives 24.00, while ar_unmis2 KG with ar_conver 4 and input KG
                    ' gives 0.50.
                    Select Case .Input.strUnmis

                        Case NTSCStr(dtrArtico("ar_confez2"))
                            .OutputPrezzo.dPrezzo = ArrDbl(.OutputPrezzo.dPrezzo * NTSCDec(dtrArtico("ar_qtacon2")), TrovaNdecSuPrzUn(0))

                        Case NTSCStr(dtrArtico("ar_unmis2"))
                            .OutputPrezzo.dPrezzo = ArrDbl(.OutputPrezzo.dPrezzo / NTSCDec(dtrArtico("ar_conver")), TrovaNdecSuPrzUn(0))

                    End Select
                End If

                ' Currency conversion runs after unit scaling and only for a nonzero currency
                ' code; a zero rate returns 0 so the caller sees no price.
                If .OutputPrezzo.dPrezzo <> 0 And .Input.nCodvalu <> 0 Then
                    dblCambio = CercaCambioDiOggi(.Input.nCodvalu, .Input.dtDatdoc.ToShortDateString)
                    If dblCambio <> 0 Then
                        .OutputPrezzo.dPrezzo = ConvImpEur(True, .OutputPrezzo.dPrezzo, .Input.nCodvalu, .Input.dtDatdoc, dblCambio, False)
                    Else
                        .OutputPrezzo.dPrezzo = 0
                    End If
                End If
            End With

        Catch ex As Exception
            ' Errors are rewrapped as NTSException through GestError, as in the other lookups,
            ' with no query text to report.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Sub


End Class 'CLDLBMENU
