' Reads quantities and price-list data from the company database (DBAZI) for articles, and routes
' price lookups through an optional custom-function hook. Every query is built by string
' concatenation and run with OpenRecordset. Any exception is rethrown as an NTSException built by
' GestError, which receives the SQL text when there is one. The three PreparaDatatable methods
' share the same rules: strWhereArtico is appended straight after the company condition, and
' joining listsar when lListaSel is nonzero limits the rows to articles that have listsar rows.
' TrovaEsistDaXproTC first resolves a size to a column suffix, then runs one of two queries. The
' CercaPrezzo overloads chain from the short signature through the hook to a wider overload.
Imports System.Data.Common
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__CLASS
Imports SytaVan.CLE__APP

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

#Region " Servizi "

    ''' <summary>
    ''' Returns Esist for one size of an article in one warehouse and fills dOrdin, dImpeg and
    ''' dPrenot by reference. The size string picks a two-digit column suffix. The article's
    ''' commessa, lotto, fase and location filters choose between a plain read of artprotc and a SUM
    ''' over lotcpro.
    ''' </summary>
    Public Overridable Function TrovaEsistDaXproTC(ByVal strDitta As String, ByVal strCodart As String, ByVal nCodmaga As Integer, _
                                                 ByVal strTaglia As String, Optional ByVal lCommeca As Integer = 0, Optional ByVal lLotto As Integer = 0, Optional ByVal nFase As Integer = 0, Optional ByVal strUbicaz As String = " ", _
                                                 Optional ByRef dOrdin As Decimal = 0, Optional ByRef dImpeg As Decimal = 0, Optional ByRef dPrenot As Decimal = 0) As Decimal
        Dim sSql As String = "", dcEsist As Decimal = 0, strIndiceTaglia As String = ""
        Dim oDs As DataSet, dTArtico As New DataTable, dTtaglia As New DataTable
        Dim i As Integer

        Try
            ' The outputs are reset first, so an early return for an unknown article leaves them
            ' at zero rather than holding the caller's values.
            dOrdin = 0
            dImpeg = 0
            dPrenot = 0

            ' The single space is the "no location filter" marker tested below, so an empty string
            ' is folded into it.
            If strUbicaz = "" Then strUbicaz = " "

            ValCodiceDb(strCodart, strDitta, "ARTICO", "S", "", dTArtico, "", "", "")
            ' An unknown article returns 0 before any quantity query is run.
            If dTArtico.Rows.Count = 0 Then Return 0

            ' Loads the TABTAGL row named by the article's ar_codtagl. The loop below reads
            ' Rows(0) directly, so this lookup must return a row.
            ValCodiceDb(NTSCStr(dTArtico.Rows(0)("ar_codtagl")), strDitta, "TABTAGL", "N", "", dTtaglia, "", "", "")

            ' Scans tb_dest01 to tb_dest24 in order and keeps the first match. For example, if
            ' strTaglia equals tb_dest07, the suffix is "07" and the query reads apt_esist07,
            ' apt_ordin07 and so on. If nothing matches, the suffix stays empty and the column
            ' names are built without it.
            For i = 1 To 24
                If NTSCStr(dTtaglia.Rows(0)("tb_dest" & i.ToString("00"))) = strTaglia Then
                    strIndiceTaglia = i.ToString("00")
                    Exit For
                End If
            Next


            ' With every filter at its default, the four size columns are read directly from
            ' artprotc, and only the first returned row is used.
            If lCommeca = 0 And lLotto = 0 And nFase = 0 And strUbicaz = " " Then
                sSql = "SELECT apt_esist" & strIndiceTaglia & " as Esist, apt_ordin" & strIndiceTaglia & " as Ordin, " & _
                    " apt_impeg" & strIndiceTaglia & " as Impegn, apt_prenot" & strIndiceTaglia & " as Prenot" & _
                    " FROM artprotc WHERE codditt = " & CStrSQL(strDitta) & " AND apt_codart = " & CStrSQL(strCodart) & " AND apt_magaz = " & nCodmaga.ToString
            Else
                ' With any filter set, the same four columns are summed over lotcpro, and an AND
                ' clause is added for each filter that is nonzero or not blank. For example,
                ' lLotto = 5 and nFase = 2 append " AND lp_lotto = 5 AND lp_fase = 2".
                sSql = "SELECT Sum(apt_esist" & strIndiceTaglia & ") As Esist, Sum(apt_ordin" & strIndiceTaglia & ") As Ordin, " & _
                    " Sum(apt_impeg" & strIndiceTaglia & ") As Impegn, Sum(apt_prenot" & strIndiceTaglia & ") As Prenot" & _
                    " FROM lotcpro WHERE codditt = " & CStrSQL(strDitta) & " AND apt_codart = " & CStrSQL(strCodart) & " AND apt_magaz = " & nCodmaga.ToString

                If lCommeca <> 0 Then
                    sSql = sSql & " AND lp_commeca = " & lCommeca.ToString
                End If
                If lLotto <> 0 Then
                    sSql = sSql & " AND lp_lotto = " & lLotto.ToString
                End If
                If nFase <> 0 Then
                    sSql = sSql & " AND lp_fase = " & nFase.ToString
                End If
                If strUbicaz <> " " Then
                    sSql = sSql & " AND lp_ubicaz = " & CStrSQL(strUbicaz)
                End If
            End If


            ' Both branches alias their columns to Esist, Ordin, Impegn and Prenot, so the reading
            ' code that follows serves either query.
            oDs = OpenRecordset(sSql, CLE__APP.DBTIPO.DBAZI, "ARTPRO")
            If oDs.Tables("ARTPRO").Rows.Count > 0 Then
                ' Each value goes through NTSCDec and then ArrDbl with oApp.NDecQta. When no row
                ' comes back, all four values keep their zero from the start of the method.
                dcEsist = ArrDbl(NTSCDec(oDs.Tables("ARTPRO").Rows(0)("Esist")), oApp.NDecQta)
                dOrdin = ArrDbl(NTSCDec(oDs.Tables("ARTPRO").Rows(0)("Ordin")), oApp.NDecQta)
                dImpeg = ArrDbl(NTSCDec(oDs.Tables("ARTPRO").Rows(0)("Impegn")), oApp.NDecQta)
                dPrenot = ArrDbl(NTSCDec(oDs.Tables("ARTPRO").Rows(0)("Prenot")), oApp.NDecQta)
            End If

            Return dcEsist

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Short overload: the trailing outputs are optional, with defaults such as dAquant 9999999999
    ''' and nPerqta and dPerqta of 1. It forwards everything to the full overload with bNoPrelist =
    ''' False.
    ''' </summary>
    Public Overridable Function CercaPrezzo(ByVal strDitta As String, ByVal strCodart As String, ByVal nCodlavo As Integer, _
                                            ByVal lConto As Integer, ByVal nListino As Integer, ByVal strUnmisin As String, ByVal nFase As Integer, _
                                            ByVal strTipoval As String, ByVal bConspromo As Boolean, ByVal nCodpromoin As Integer, _
                                            ByVal lLottoin As Integer, ByVal dtDatdoc As Date, ByVal nCodvalu As Integer, _
                                            ByVal dQuant As Decimal, ByRef dPrezzo As Decimal, ByRef dPrelist As Decimal, _
                                            ByRef nCodpromo As Integer, ByRef strPrzNet As String, ByRef strTipoOut As String, _
                                            Optional ByRef nPerqta As Integer = 1, Optional ByRef dDaQuant As Decimal = 0, _
                                            Optional ByRef dAquant As Decimal = 9999999999D, Optional ByRef dPerqta As Decimal = 1, _
                                            Optional ByRef strUnmisout As String = "", Optional ByRef strTipovalout As String = "", _
                                            Optional ByRef strCodCas As String = " ", Optional ByRef strErr As String = Nothing, _
                                            Optional ByRef dtDatAggOut As Date = Nothing, Optional ByRef dtAdata As Date = Nothing, _
                                            Optional ByRef lProgr As Integer = 0) As Boolean
        Try
            Return CercaPrezzo(strDitta, strCodart, nCodlavo, lConto, nListino, strUnmisin, nFase, strTipoval, bConspromo, _
                               nCodpromoin, lLottoin, dtDatdoc, nCodvalu, dQuant, dPrezzo, dPrelist, nCodpromo, strPrzNet, _
                               strTipoOut, nPerqta, dDaQuant, dAquant, dPerqta, strUnmisout, strTipovalout, strCodCas, strErr, _
                               dtDatAggOut, dtAdata, lProgr, False)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Packs all 31 arguments into an ArrayList and offers them to CheckInvokeCustomFunction
    ''' together with CustomClass. If the hook handles the call, the outputs are read back from that
    ''' list. Otherwise the call continues to the CercaPrezzo overload that takes three extra
    ''' arguments.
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
                                            ByRef lProgr As Integer, ByVal bNoPrelist As Boolean) As Boolean

        Try
            Dim Results As Object = Nothing
            ' The list follows parameter order exactly: index 14 is dPrezzo and index 29 is
            ' lProgr. Adding or reordering parameters means updating the read-back indices below.
            Dim args As New ArrayList(New Object() {strDitta, strCodart, nCodlavo, lConto, nListino, strUnmisin, nFase, strTipoval, _
                                                    bConspromo, nCodpromoin, lLottoin, dtDatdoc, nCodvalu, dQuant, dPrezzo, dPrelist, _
                                                    nCodpromo, strPrzNet, strTipoOut, nPerqta, dDaQuant, dAquant, dPerqta, _
                                                    strUnmisout, strTipovalout, strCodCas, strErr, dtDatAggOut, dtAdata, lProgr, bNoPrelist})
            ' When the hook returns True, its Results value becomes the Boolean result. The list
            ' entries it may have changed replace the caller's by-reference values.
            If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod, args, Results) = True Then
                ' Only indices 14 to 29, the by-reference outputs, are copied back. The inputs at
                ' 0 to 13 and bNoPrelist at 30 are ignored even if the hook changed them.
                dPrezzo = NTSCDec(args(14))
                dPrelist = NTSCDec(args(15))
                nCodpromo = NTSCInt(args(16))
                strPrzNet = NTSCStr(args(17))
                strTipoOut = NTSCStr(args(18))
                nPerqta = NTSCInt(args(19))
                dDaQuant = NTSCDec(args(20))
                dAquant = NTSCDec(args(21))
                dPerqta = NTSCDec(args(22))
                strUnmisout = NTSCStr(args(23))
                strTipovalout = NTSCStr(args(24))
                strCodCas = NTSCStr(args(25))
                strErr = NTSCStr(args(26))
                ' The two dates use CType instead of an NTSC helper, so the hook must leave values
                ' at indices 27 and 28 that convert to Date.
                dtDatAggOut = CType(args(27), Date)
                dtAdata = CType(args(28), Date)
                lProgr = NTSCInt((args(29)))
                Return CBool(Results)
            End If
            ' When the hook does not handle the call, the wider overload is called with 0, an
            ' empty string and Nothing as its three extra arguments. Its result is returned
            ' unchanged.
            Return (CercaPrezzo(strDitta, strCodart, nCodlavo, lConto, nListino, strUnmisin, nFase, strTipoval, bConspromo, _
                                nCodpromoin, lLottoin, dtDatdoc, nCodvalu, dQuant, dPrezzo, dPrelist, nCodpromo, strPrzNet, _
                                strTipoOut, nPerqta, dDaQuant, dAquant, dPerqta, strUnmisout, strTipovalout, strCodCas, strErr, _
                                dtDatAggOut, dtAdata, lProgr, bNoPrelist, 0, "", Nothing))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Loads into table LISTINI the price rows valid for one document date and absolute quantity,
    ''' replacing dsTableInMem with the dataset that OpenRecordset returns. It then sets a composite
    ''' primary key so callers can look rows up by key.
    ''' </summary>
    Public Overridable Function PreparaDatatableListini(ByVal strDitta As String, ByVal nListino As Integer, _
                                                        ByVal lConto As Integer, ByVal nCodlavo As Integer, _
                                                        ByVal dtDatdoc As Date, ByVal dQuantabs As Decimal, _
                                                        ByVal strCodcas As String, ByVal lListaSel As Integer, _
                                                        ByVal nCodvalu As Integer, ByVal strWhereArtico As String, _
                                                        ByRef dsTableInMem As DataSet) As Boolean
        Dim sSql As String = ""
        Try

            sSql = "SELECT DISTINCT lc_progr, lc_codart, lc_conto, lc_coddest, lc_codvalu, lc_codtpro, lc_listino, lc_datagg, lc_tipo, lc_prezzo, lc_datscad, " & _
                   " lc_daquant, lc_aquant, lc_perqta, lc_unmis, lc_note, lc_netto, lc_fase, lc_ultagg, lc_codlavo FROM busvw_listini " & _
                   " INNER JOIN artico ON artico.codditt = busvw_listini.codditt AND artico.ar_codart = busvw_listini.ar_codart "
            If lListaSel <> 0 Then
                sSql &= " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
            End If
            ' The 0 in each IN list lets generic rows match alongside specific ones. For example,
            ' nListino = 3 accepts lc_listino 0 and 3. BETWEEN includes both ends, so a row whose
            ' lc_datscad equals the document date still qualifies. lc_codlavo and lc_codcas must
            ' match exactly.
            sSql &= " WHERE busvw_listini.codditt = " & CStrSQL(strDitta) & " AND lc_listino IN (0, " & nListino & ")" & _
                        " AND lc_conto IN (0, " & lConto & ")" & _
                        " AND lc_codlavo = " & nCodlavo.ToString & " AND lc_codvalu IN (0, " & nCodvalu & ") AND " & _
                        CDataSQL(dtDatdoc.ToShortDateString()) & " BETWEEN lc_datagg AND lc_datscad " & _
                        " AND " & CDblSQL(dQuantabs) & " BETWEEN lc_daquant AND lc_aquant " & _
                        " AND lc_codcas = " & CStrSQL(strCodcas) & _
                        strWhereArtico.Replace("ar_codart", "artico.ar_codart")

            ' The fragment's ar_codart is qualified with artico because the join references
            ' ar_codart in both tables. This Replace undoes the double prefix when the fragment
            ' already said artico.ar_codart: "artico.ar_codart" becomes "artico.artico.ar_codart"
            ' and then "artico.ar_codart" again.
            sSql = sSql.Replace("artico.artico.", "artico.")

            dsTableInMem = OpenRecordset(sSql, CLE__APP.DBTIPO.DBAZI, "LISTINI")

            With dsTableInMem.Tables("LISTINI")
                ' The key has eleven columns. DISTINCT only drops rows identical in every selected
                ' column, so two rows sharing these eleven values make the key assignment throw,
                ' and that error goes to the handler below.
                .PrimaryKey = New DataColumn() {.Columns("lc_progr"), _
                                                .Columns("lc_codart"), _
                                                .Columns("lc_conto"), _
                                                .Columns("lc_coddest"), _
                                                .Columns("lc_listino"), _
                                                .Columns("lc_codvalu"), _
                                                .Columns("lc_codtpro"), _
                                                .Columns("lc_fase"), _
                                                .Columns("lc_codlavo"), _
                                                .Columns("lc_datagg"), _
                                                .Columns("lc_daquant")}
            End With

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Loads every artprox column for the company's articles that pass strWhereArtico into table
    ''' ARTPROX. It passes dsTableInMem to OpenRecordset instead of assigning a returned dataset, as
    ''' the other two methods do.
    ''' </summary>
    Public Overridable Function PreparaDatatableArtprox(ByVal strDitta As String, ByVal lListaSel As Integer, _
                                                        ByVal strWhereArtico As String, _
                                                        ByRef dsTableInMem As DataSet) As Boolean
        Dim sSql As String = ""
        Try
            sSql = "SELECT artprox.* FROM artprox" & _
                   " INNER JOIN artico ON artico.codditt = artprox.codditt AND ar_codart = apx_codart "
            If lListaSel <> 0 Then
                sSql &= " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
            End If
            ' strWhereArtico is appended directly, so it must be empty or begin with a space and
            ' AND.
            sSql &= " WHERE artprox.codditt = " & CStrSQL(strDitta) & strWhereArtico

            OpenRecordset(sSql, CLE__APP.DBTIPO.DBAZI, "ARTPROX", dsTableInMem)

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Runs up to three queries. The first gives ap_esist totals per article and fase across the
    ''' warehouses joined with tabmaga. If dtData is set, the second gives movement totals after
    ''' that date. The third lists incoming movements up to that date, newest first. Each result is
    ''' assigned to dsTableInMem.
    ''' </summary>
    Public Overridable Function PreparaDatatablePrezzoFifo(ByVal strDitta As String, ByVal lListaSel As Integer, _
                                                        ByVal strWhereArtico As String, ByVal dtData As String, _
                                                        ByRef dsTableInMem As DataSet) As Boolean
        Dim sSql As String = ""
        Try
            sSql = "SELECT ap_codart, ap_fase, Sum(artpro.ap_esist) AS somma" & _
                    " FROM tabmaga " & _
                    " INNER JOIN ARTPRO ON tabmaga.tb_codmaga = ARTPRO.ap_magaz and tabmaga.codditt = artpro.codditt " & _
                    " INNER JOIN artico ON artico.codditt = artpro.codditt AND ar_codart = ap_codart "
            If lListaSel <> 0 Then
                sSql &= " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
            End If
            sSql &= " WHERE artpro.codditt = " & CStrSQL(strDitta) & strWhereArtico & "GROUP BY ap_codart, ap_fase"

            dsTableInMem = OpenRecordset(sSql, CLE__APP.DBTIPO.DBAZI, "ARTPRO")

            If dtData <> "" Then
                ' Each mm_quant is weighted by its km_carscar, so rows (10, 1) and (4, -1) for the
                ' same article and fase give a diff of 6.
                sSql = "SELECT km_codart, km_fase, Sum(mm_quant*km_carscar) AS diff " & _
                        " FROM tabmaga INNER JOIN (movmag INNER JOIN keymag ON (movmag.mm_riga = keymag.km_riga) AND (movmag.mm_tipork = keymag.km_tipork) AND (movmag.mm_serie = keymag.km_serie) AND (movmag.mm_anno = keymag.km_anno) AND (movmag.mm_numdoc = keymag.km_numdoc) AND " & _
                        " (movmag.codditt = keymag.codditt)) ON tabmaga.tb_codmaga = keymag.km_magaz and tabmaga.codditt = keymag.codditt " & _
                        " INNER JOIN artico ON artico.codditt = movmag.codditt AND ar_codart = mm_codart "
                If lListaSel <> 0 Then
                    sSql &= " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                End If

                ' This query takes dates strictly after dtData, while the snaFifo query below
                ' takes dates up to and including it. Each movement date therefore falls in
                ' exactly one of the two sets.
                sSql &= " WHERE km_aammgg > " & CDataSQL(dtData) & _
                        " AND keymag.codditt = " & CStrSQL(strDitta) & strWhereArtico & "GROUP BY km_codart, km_fase"

                dsTableInMem = OpenRecordset(sSql, CLE__APP.DBTIPO.DBAZI, "snaMovm")
            End If


            sSql = " SELECT keymag.km_magaz, keymag.km_carscar, keymag.km_aammgg, movmag.mm_codart, km_codart, km_fase, movmag.mm_quant, " & _
                    " movmag.mm_perqta, "
            ' valore always starts from mm_valore. mm_numpex is added when bUltSpeseInValoriFifo
            ' is set, and mm_numpac when bOneriAccInValoriFifo is set. The optional "+" is always
            ' followed by a column, so the expression stays complete.
            If oApp.oGvar.bUltSpeseInValoriFifo Then
                sSql &= " movmag.mm_numpex + "
            End If
            If oApp.oGvar.bOneriAccInValoriFifo Then
                sSql &= " movmag.mm_valore + movmag.mm_numpac as valore "
            Else
                sSql &= " movmag.mm_valore as valore "
            End If
            sSql &= " FROM (movmag INNER JOIN keymag ON (movmag.mm_riga = keymag.km_riga) AND " & _
                    " (movmag.mm_tipork = keymag.km_tipork) And " & _
                    " (movmag.mm_serie = keymag.km_serie) AND " & _
                    " (movmag.mm_anno = keymag.km_anno) AND (movmag.mm_numdoc = keymag.km_numdoc) AND " & _
                    " (movmag.codditt = keymag.codditt))" & _
                    " INNER JOIN tabcaum on keymag.km_causale = tabcaum.tb_codcaum " & _
                    " INNER JOIN artico ON artico.codditt = keymag.codditt AND ar_codart = km_codart "
            If lListaSel <> 0 Then
                sSql &= " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
            End If
            ' Only movements whose causal has both tb_valoriz and tb_vvaloriz nonzero count, and
            ' only those with km_carscar greater than zero.
            sSql &= " WHERE tabcaum.tb_valoriz <> 0 " & _
                    " and tabcaum.tb_vvaloriz <> 0 " & _
                    " and keymag.codditt = " & CStrSQL(strDitta) & _
                    " AND keymag.km_carscar > 0 " & _
                    strWhereArtico
            ' With an empty dtData there is no upper date bound, and the snaMovm query above is
            ' not run.
            If dtData <> "" Then
                sSql &= " AND km_aammgg <= " & CDataSQL(dtData)
            End If
            ' Newest first by date, with document number and then row, both descending, breaking
            ' ties on the same date.
            sSql &= " ORDER BY keymag.km_aammgg DESC, keymag.km_numdoc DESC, keymag.km_riga DESC "

            dsTableInMem = OpenRecordset(sSql, CLE__APP.DBTIPO.DBAZI, "snaFifo")

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError, "", False))
        End Try
    End Function

#End Region

End Class
