' Builds price and commercial-condition data for articles from the company database.
' CercaPrezzo_ArtProx takes one artprox row, either from a DataSet the caller loaded earlier or
' from a fresh query. It picks a value by a cost-type code, then converts that value to the
' requested unit and currency. The CercaCondCommerciali_ helpers find the billing account, build
' the promotion SQL fragment, and preload DataSets of listini, artprox, stock totals and warehouse
' movements, all filtered by company, by the caller's strWhereArtico and optionally by a listsar
' join. CercaCondCommerciali_PreparaDatatableArtprox asks OpenRecordset for a table named ARTPROX,
' the same name CercaPrezzo_ArtProx selects from when it is given a DataSet.
Imports System.Data.Common
Partial Public Class CLDLBMENU
    Inherits CLD__BASE


    ''' <summary>
    ''' Overload for callers with no preloaded data: it forwards Nothing as the DataSet, so the full
    ''' version always reads artprox from the database.
    ''' </summary>
    Overridable Function CercaPrezzo_ArtProx(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal strUnmisin As String, ByVal strConfez2 As String, ByVal strUnMis2 As String _
                                             , ByVal dQtacon2 As Decimal, ByVal dConver As Decimal, ByVal dArperqta As Decimal, ByVal nCodvalu As Integer, ByVal dtDatdoc As Date, ByVal strTipoCosto As String, ByRef dPrezzo As Decimal) As Boolean

        Try
            Return CercaPrezzo_ArtProx(strDitta, strCodart, nFase, strUnmisin, strConfez2, strUnMis2, dQtacon2, dConver, dArperqta, nCodvalu, dtDatdoc, strTipoCosto, dPrezzo, Nothing)

        Catch ex As Exception

            ' Any failure, including one raised by the called overload, comes back wrapped in
            ' NTSException by GestError; no SQL text is passed here.
            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Returns True on every path that does not throw; the price itself comes back in the ByRef
    ''' dPrezzo. dPrezzo is never reset at the start, so if no row matches or strTipoCosto is none
    ''' of U, A or M, the caller's incoming value passes on to the unit and currency conversions.
    ''' </summary>
    Overridable Function CercaPrezzo_ArtProx(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal strUnmisin As String, ByVal strConfez2 As String, ByVal strUnMis2 As String _
                                              , ByVal dQtacon2 As Decimal, ByVal dConver As Decimal, ByVal dArperqta As Decimal, ByVal nCodvalu As Integer, ByVal dtDatdoc As Date, ByVal strTipoCosto As String, ByRef dPrezzo As Decimal, ByVal dttTableInMem As DataSet) As Boolean

        Dim strWhere As String = ""
        Dim dCambio As Decimal
        Dim rwPrezzo As DataRow = Nothing
        Dim Sql As String = ""

        Try
            Dim Result As Object = Nothing
            ' The array order must match the parameter order: after a custom function runs,
            ' element 12 is read back as dPrezzo, so inserting an element before it would return
            ' the wrong value.
            Dim oL As New ArrayList(New Object() {strDitta, strCodart, nFase, strUnmisin, strConfez2, strUnMis2, dQtacon2, dConver, dArperqta,
                                                 nCodvalu, dtDatdoc, strTipoCosto, dPrezzo, dttTableInMem})
            ' When a custom class supplies this method, its result and its dPrezzo replace the
            ' standard lookup entirely, and nothing below runs.
            If CLN__STD.CheckInvokeCustomFunction(Me.CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), oL, Result) Then    ' Chiamo la funzione custom, se esiste.
                dPrezzo = CLN__STD.NTSCDec(oL(12))
                Return CType(Result, Boolean)
            End If

            ' The same filter text serves both as a DataTable.Select expression and as an SQL
            ' WHERE clause, so it may only use syntax both accept.
            strWhere = " codditt = " & CLN__STD.CStrSQL(strDitta) & " AND apx_codart = " & CLN__STD.CStrSQL(strCodart) & " AND apx_fase = " & nFase

            If dttTableInMem IsNot Nothing Then
                ' Only the first matching row is used; with duplicates for the same company,
                ' article and nFase, any others are ignored. A DataSet without an ARTPROX table
                ' makes Tables return Nothing, and the Select call then throws.
                Dim dRows As DataRow() = dttTableInMem.Tables("ARTPROX").Select(strWhere)
                If dRows.Length > 0 Then rwPrezzo = dRows(0)
            Else
                ' The query reads only the six columns used below and names the result table
                ' LISTINI; the in-memory path instead reads the full row set that
                ' CercaCondCommerciali_PreparaDatatableArtprox loaded.
                Sql = "SELECT apx_ultcos, apx_peucos, apx_qtalif, apx_vqtalif, apx_giaini, apx_vgiaini FROM artprox " _
                                          & "WHERE " & strWhere
                Dim iDs As DataSet = OpenRecordset(Sql, CLE__APP.DBTIPO.DBAZI, "LISTINI")
                If iDs.Tables("LISTINI").Rows.Count > 0 Then rwPrezzo = iDs.Tables("LISTINI").Rows(0)
            End If

            ' With no matching row, dPrezzo keeps whatever the caller passed in.
            If rwPrezzo IsNot Nothing Then
                ' The three codes are tested one after another rather than with Else, but a single
                ' string can match only one of them, so at most one branch sets the price.
                If strTipoCosto = "U" Then
                    dPrezzo = CLN__STD.ArrDbl(CLN__STD.NTSCDec(rwPrezzo.Item("apx_ultcos")), TrovaNdecSuPrzUn(0))
                End If
                If strTipoCosto = "A" Then
                    dPrezzo = CLN__STD.ArrDbl(CLN__STD.NTSCDec(rwPrezzo.Item("apx_peucos")), TrovaNdecSuPrzUn(0))
                End If
                If strTipoCosto = "M" Then
                    ' Code M divides apx_vqtalif by apx_qtalif and scales by dArperqta; for
                    ' example 500 / 100 * 1 gives 5. A zero apx_qtalif skips the division, leaving
                    ' dPrezzo unchanged.
                    If CLN__STD.NTSCDec(rwPrezzo.Item("apx_qtalif")) <> 0 Then dPrezzo = CLN__STD.ArrDbl(CLN__STD.NTSCDec(rwPrezzo.Item("apx_vqtalif")) / CLN__STD.NTSCDec(rwPrezzo.Item("apx_qtalif")) * dArperqta, TrovaNdecSuPrzUn(0))
                End If
                ' Fallback for any code: if the price is still 0 and apx_giaini is non-zero,
                ' apx_vgiaini / apx_giaini * dArperqta is used instead. For example 300 / 60 * 1
                ' gives 5.
                If dPrezzo = 0 And CLN__STD.NTSCDec(rwPrezzo.Item("apx_giaini")) <> 0 Then
                    dPrezzo = CLN__STD.ArrDbl(CLN__STD.NTSCDec(rwPrezzo.Item("apx_vgiaini")) / CLN__STD.NTSCDec(rwPrezzo.Item("apx_giaini")) * dArperqta, TrovaNdecSuPrzUn(0))
                End If
            End If

            'conversione all'unita di misura dell'articolo
            If dPrezzo <> 0 And strUnmisin.Trim() <> "" Then
                ' strUnmisin is matched against strConfez2 first, so when both names are equal
                ' only the multiplication runs.
                Select Case strUnmisin
                    Case strConfez2
                        ' For example, a price of 2 with dQtacon2 = 12 becomes 24.
                        dPrezzo = CLN__STD.ArrDbl(dPrezzo * dQtacon2, TrovaNdecSuPrzUn(0))
                    Case strUnMis2
                        ' For example, a price of 24 with dConver = 12 becomes 2; a dConver of 0
                        ' makes the Decimal division throw, and the Catch below wraps that error.
                        dPrezzo = CLN__STD.ArrDbl(dPrezzo / dConver, TrovaNdecSuPrzUn(0))
                End Select

            End If

            'Conversione del prezzo in valuta delta ditta
            If dPrezzo <> 0 And nCodvalu <> 0 Then
                ' The rate is looked up for the document date passed as a short date string, so
                ' the culture's date format reaches CercaCambioDiOggi.
                dCambio = CercaCambioDiOggi(nCodvalu, dtDatdoc.ToShortDateString)
                If dCambio <> 0 Then
                    dPrezzo = ConvImpEur(True, dPrezzo, nCodvalu, dtDatdoc, dCambio)
                Else
                    ' With no rate found, the price is set to 0 rather than left in the other
                    ' currency, and the function still returns True.
                    dPrezzo = 0
                End If
            End If

            Return True

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, Sql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Returns the account to use for commercial conditions. When bRilevaScontiDaContoFatt is on
    ''' and lConto &gt; 0, a positive an_contfatt on that account replaces it; for example lConto
    ''' 1001 with an_contfatt 2005 returns 2005. In every other case, including no anagra row or
    ''' an_contfatt of 0, lConto itself is returned.
    ''' </summary>
    Overridable Function CercaCondCommerciali_ContoFatturazione(ByVal oCondCommerciali As NTSCondCommerciali) As Integer
        Dim strSQL As String = ""
        Dim rs As DataTable
        Try
            With oCondCommerciali
                If oApp.oGvar.bRilevaScontiDaContoFatt And .Input.lConto > 0 Then
                    strSQL = "SELECT an_contfatt FROM anagra WHERE codditt = " & CLN__STD.CStrSQL(.Input.strDitta) &
                        " AND an_conto = " & .Input.lConto
                    rs = OpenRecordset(strSQL)
                    If rs.Rows.Count > 0 Then
                        If CLN__STD.NTSCInt(rs.Rows(0)("an_contfatt")) > 0 Then
                            Return CLN__STD.NTSCInt(rs.Rows(0)("an_contfatt"))
                        End If
                    End If
                End If
            End With
        Catch ex As Exception

            ' Errors are wrapped with the anagra query text; the fallback Return after this block
            ' is reached only when no exception occurs.
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))

        End Try
        'Lasciamolo qui perchè usato in più punti
        'Cerco se il cliente è legato ad un conto fatturazione
        Return oCondCommerciali.Input.lConto

    End Function

    ''' <summary>
    ''' Returns an SQL fragment beginning with " AND " that filters the promotion column
    ''' &lt;strPrefix&gt;_codtpro; the caller appends it to its own WHERE clause. An empty strPrefix
    ''' yields a bare _codtpro column name.
    ''' </summary>
    Overridable Function CercaCondCommerciali_QueryPromozioni(ByVal oCondCommerciali As NTSCondCommerciali,
                                                              ByVal strPrefix As String) As String
        'metto questa condizione che per il momento non vado a togliere, sarebbe importante levarla, però
        'per adesso non lo facciamo
        Dim strSql As String = ""
        Try
            With oCondCommerciali

                ' With bPromozionicomeRel10 on, rows match a single promotion value; with it off,
                ' they match either the requested promotion or 0.
                If oApp.oGvar.bPromozionicomeRel10 Then

                    ' Retail input applies the promotion rule only if the BSREGSRE setting
                    ' Applica_anche_prom_come_Rel10 is true; otherwise it falls to the
                    ' no-promotion filter below.
                    If Not .Input.bRetail OrElse (.Input.bRetail AndAlso CBool(GetSettingBus("BSREGSRE", "OPZIONI", ".", "Applica_anche_prom_come_Rel10", "0", ".", "0"))) Then
                        If Not .Input.bConspromo Then
                            strSql &= " AND " & strPrefix & "_codtpro = 0" 'è così perchè deve essere quella presente a quella precedente, cioè no promo
                        Else
                            ' With bConspromo set but nCodpromo 0 or less, no promotion filter is
                            ' added at all, so every promotion value matches.
                            If .Input.nCodpromo > 0 Then
                                strSql &= " AND " & strPrefix & "_codtpro = " & .Input.nCodpromo
                            End If
                        End If
                    Else
                        strSql &= " AND " & strPrefix & "_codtpro = 0" 'è così perchè deve essere quella presente a quella precedente, cioè no promo
                    End If

                Else
                    ' For example, strPrefix "lc" with nCodpromo 3 gives " AND (lc_codtpro = 3 OR
                    ' lc_codtpro = 0)".
                    strSql &= " AND (" & strPrefix & "_codtpro = " & .Input.nCodpromo & " OR " & strPrefix & "_codtpro = 0)"
                End If

            End With

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSql, oApp.InfoError))

        End Try

        Return strSql

    End Function

    ''' <summary>
    ''' Loads into dsTableInMem, as table LISTINI, every busvw_listini row whose keys are 0 or the
    ''' input's values and whose date and quantity ranges contain the document date and quantity. It
    ''' then gives that table a multi-column primary key. This method always returns True or throws.
    ''' </summary>
    Overridable Function CercaCondCommerciali_PreparaDatatableListini(ByVal oCondCommerciali As NTSCondCommerciali, ByRef dsTableInMem As DataSet) As Boolean
        Dim strSql As String = ""
        Try
            With oCondCommerciali

                strSql = "SELECT DISTINCT lc_progr, lc_codart, lc_conto, lc_coddest, lc_codvalu, lc_codtpro, lc_listino, lc_datagg, lc_tipo, lc_prezzo, lc_datscad, " &
" lc_daquant, lc_aquant, lc_perqta, lc_unmis, lc_note, lc_netto, lc_fase, lc_ultagg, lc_codlavo " &
"FROM busvw_listini " &
" INNER JOIN artico ON artico.codditt = busvw_listini.codditt AND artico.ar_codart = busvw_listini.ar_codart "

                ' A non-zero lListaSel limits articles to those in that listsar list; DISTINCT in
                ' the subquery keeps repeated list rows from duplicating listino rows.
                If .Input.lListaSel <> 0 Then
                    strSql = strSql & " INNER JOIN (SELECT DISTINCT codditt, lsa_codlsar, lsa_codart" &
                                      " FROM listsar " &
                                      "              WHERE codditt = " & CLN__STD.CStrSQL(.Input.strDitta) &
                                      "                AND lsa_codlsar = " & .Input.lListaSel &
                                      ") AS listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                End If

                ' lc_listino, lc_conto and lc_codvalu accept 0 as well as the input value, while
                ' lc_coddest, lc_codlavo and lc_codcas must match exactly.
                strSql = strSql &
                       " WHERE busvw_listini.codditt = " & CLN__STD.CStrSQL(.Input.strDitta) &
                       " AND lc_listino IN (0, " & .Input.nListino &
                       ") AND lc_conto IN (0, " & .Input.lConto &
                       ") AND lc_coddest = " & .Input.lDestdiv &
                       " AND lc_codlavo = " & .Input.nCodlavo &
                       " AND lc_codvalu IN (0, " & .Input.nCodvalu &
                       ") AND " & CLN__STD.CDataSQL(.Input.dtDatdoc) & " BETWEEN lc_datagg AND lc_datscad " &
                       " AND " & CLN__STD.CDblSQL(.Input.dQuant) & " BETWEEN lc_daquant AND lc_aquant " &
                       " AND lc_codcas = " & CLN__STD.CStrSQL(.Input.strCodCas) &
                       .Input.strWhereArtico.Replace("ar_", "artico.ar_")

                ' The Replace above also rewrites names already written as artico.ar_ into
                ' artico.artico.ar_; this line turns them back. For example " AND artico.ar_codart
                ' = 'X'" ends up as artico.ar_codart.
                strSql = strSql.Replace("artico.artico.", "artico.")

                dsTableInMem = OpenRecordset(strSql, CLE__APP.DBTIPO.DBAZI, "LISTINI")

                'aggiunto la chiave primaria nella datatable LISTINI
                With dsTableInMem.Tables("LISTINI")
                    ' The key spans eleven columns and ends with lc_progr. Rows that repeat all of
                    ' them make setting PrimaryKey throw, and the Catch wraps that error.
                    .PrimaryKey = New DataColumn() {.Columns("lc_codart"), .Columns("lc_conto"), .Columns("lc_coddest"),
                                                         .Columns("lc_listino"), .Columns("lc_codvalu"), .Columns("lc_codtpro"),
                                                         .Columns("lc_fase"), .Columns("lc_codlavo"), .Columns("lc_datagg"),
                                                         .Columns("lc_daquant"), .Columns("lc_progr")}
                End With

                Return True

            End With

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Loads artprox rows for the company and the caller's article filter as table ARTPROX, the
    ''' table CercaPrezzo_ArtProx reads when given a DataSet.
    ''' </summary>
    Overridable Function CercaCondCommerciali_PreparaDatatableArtprox(ByVal oCondCommerciali As NTSCondCommerciali, ByRef dsTableInMem As DataSet) As Boolean
        Dim strSql As String = ""
        Try
            With oCondCommerciali

                strSql = "SELECT artprox.* FROM artprox" &
                         " INNER JOIN artico ON artico.codditt = artprox.codditt" &
                                              " AND ar_codart = apx_codart "

                ' Unlike the listini query, this join to listsar adds no lsa_codlsar condition.
                If .Input.lListaSel <> 0 Then
                    strSql = strSql & " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                End If

                strSql = strSql _
                         & " WHERE artprox.codditt = " & CLN__STD.CStrSQL(.Input.strDitta) _
                         & .Input.strWhereArtico

                ' The caller's DataSet is passed in rather than replaced, and the return value of
                ' OpenRecordset is not used; the method returns True unless it throws.
                OpenRecordset(strSql, CLE__APP.DBTIPO.DBAZI, "ARTPROX", dsTableInMem)
                Return True

            End With

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Runs three queries in turn: per-article and phase stock totals (ARTPRO), movements after the
    ''' document date (snaMovm), and incoming movements with their values (snaFifo). Each result is
    ''' assigned to dsTableInMem.
    ''' </summary>
    Overridable Function CercaCondCommerciali_PreparaDatatablePrezzoFifo(ByVal oCondCommerciali As NTSCondCommerciali, ByRef dsTableInMem As DataSet) As Boolean
        Dim strSql As String = ""
        Try
            With oCondCommerciali

                ' ap_esist is summed over every artpro row joined to tabmaga, grouped by article
                ' and phase.
                strSql = "SELECT ap_codart, ap_fase, Sum(artpro.ap_esist) AS somma" &
" FROM tabmaga " &
" INNER JOIN ARTPRO ON tabmaga.tb_codmaga = ARTPRO.ap_magaz and tabmaga.codditt = artpro.codditt " &
" INNER JOIN artico ON artico.codditt = artpro.codditt AND ar_codart = ap_codart "

                If .Input.lListaSel <> 0 Then
                    strSql = strSql & " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                End If

                strSql = strSql _
                         & " WHERE artpro.codditt = " & CLN__STD.CStrSQL(.Input.strDitta) _
                         & .Input.strWhereArtico _
                         & "GROUP BY ap_codart, ap_fase"

                ' strWhereArtico is appended straight before "GROUP BY" with no space added, so
                ' the fragment must end in a way that keeps the SQL valid.
                dsTableInMem = OpenRecordset(strSql, CLE__APP.DBTIPO.DBAZI, "ARTPRO")

                'se mi trovo ad una data precedente all'ultimo inventario 
                'devo togliere al totale esistenze le movimentazioni effetuate rispetto a 
                'questa data precedente 
                If .Input.dtDatdoc <> Nothing Then

                    ' Only runs when dtDatdoc is set (Nothing is Date.MinValue for a Date). It
                    ' sums mm_quant * km_carscar per article and phase for movements dated after
                    ' dtDatdoc.
                    strSql = "SELECT km_codart, km_fase, Sum(mm_quant*km_carscar) AS diff " &
                            " FROM tabmaga INNER JOIN (movmag INNER JOIN keymag ON (movmag.mm_riga = keymag.km_riga)" &
                                                                               " AND (movmag.mm_tipork = keymag.km_tipork)" &
                                                                               " AND (movmag.mm_serie = keymag.km_serie)" &
                                                                               " AND (movmag.mm_anno = keymag.km_anno)" &
                                                                               " AND (movmag.mm_numdoc = keymag.km_numdoc)" &
                                                                               " AND  (movmag.codditt = keymag.codditt)" &
                                                      ") ON tabmaga.tb_codmaga = keymag.km_magaz and tabmaga.codditt = keymag.codditt " &
                            " INNER JOIN artico ON artico.codditt = movmag.codditt AND ar_codart = mm_codart "

                    If .Input.lListaSel <> 0 Then
                        strSql = strSql & " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                    End If

                    ' The date goes through ToString here, so its text depends on the current
                    ' culture before CDataSQL formats it.
                    strSql = strSql _
                            & " WHERE km_aammgg > " & CLN__STD.CDataSQL(.Input.dtDatdoc.ToString()) _
                            & " AND keymag.codditt = " & CLN__STD.CStrSQL(.Input.strDitta) _
                            & .Input.strWhereArtico _
                            & "GROUP BY km_codart, km_fase"

                    dsTableInMem = OpenRecordset(strSql, CLE__APP.DBTIPO.DBAZI, "snaMovm")

                End If

                'questa query mi serve per calcolare il valore ripartito
                strSql = " SELECT keymag.km_magaz, keymag.km_carscar, keymag.km_aammgg, movmag.mm_codart, km_codart, km_fase, movmag.mm_quant, " &
                            " movmag.mm_perqta, "
                ' The valore column is built from global options. With both on, it is "mm_numpex +
                ' mm_valore + mm_numpac"; with neither, just mm_valore.
                If oApp.oGvar.bUltSpeseInValoriFifo Then
                    strSql = strSql & " movmag.mm_numpex + "
                End If
                If oApp.oGvar.bOneriAccInValoriFifo Then
                    strSql = strSql & " movmag.mm_valore + movmag.mm_numpac as valore "
                Else
                    strSql = strSql & " movmag.mm_valore as valore "
                End If

                strSql = strSql &
                    " FROM (movmag INNER JOIN keymag ON (movmag.mm_riga = keymag.km_riga) AND " &
                                                     " (movmag.mm_tipork = keymag.km_tipork) And " &
                                                     " (movmag.mm_serie = keymag.km_serie) AND " &
                                                     " (movmag.mm_anno = keymag.km_anno) AND" &
                                                     " (movmag.mm_numdoc = keymag.km_numdoc) AND " &
                                                     " (movmag.codditt = keymag.codditt)" &
                                        ") INNER JOIN tabcaum on keymag.km_causale = tabcaum.tb_codcaum " &
                    " INNER JOIN artico ON artico.codditt = keymag.codditt AND ar_codart = km_codart "

                If .Input.lListaSel <> 0 Then
                    strSql = strSql & " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                End If

                ' Only movements with km_carscar > 0 are kept, and only under causali where both
                ' tb_valoriz and tb_vvaloriz are non-zero.
                strSql = strSql _
                       & " WHERE tabcaum.tb_valoriz <> 0 " _
                       & " and tabcaum.tb_vvaloriz <> 0 " _
                       & " and keymag.codditt = " & CLN__STD.CStrSQL(.Input.strDitta) _
                       & " AND keymag.km_carscar > 0 " _
                       & .Input.strWhereArtico

                If .Input.dtDatdoc <> Nothing Then
                    strSql = strSql _
                            & " AND km_aammgg <= " & CLN__STD.CDataSQL(.Input.dtDatdoc)
                End If

                ' Rows come newest first, by date, then document number, then line.
                strSql = strSql _
                       & " ORDER BY keymag.km_aammgg DESC, keymag.km_numdoc DESC, keymag.km_riga DESC "

                dsTableInMem = OpenRecordset(strSql, CLE__APP.DBTIPO.DBAZI, "snaFifo")

                Return True

            End With

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Builds two DataSets: per-article and phase stock totals (MAGAPRO), and movement quantity and
    ''' value sums per article, phase and date (ARTPROX). Both are filtered by the warehouse choice
    ''' in nCostoMedioPondTipoMagaz. The method always returns True or throws.
    ''' </summary>
    Overridable Function CercaCondCommerciali_PreparaDatatableCostoMedioPond(ByVal oCondCommerciali As NTSCondCommerciali, ByRef dsTableInMem As DataSet) As Boolean
        Dim strSql As String = ""
        Dim rs As DataTable
        Dim dtCalcola As Date
        'faccio in modo che dlla global mi prendo già il magazzino del costo
        Dim nSelectMagaz As Integer = oApp.oGvar.nCostoMedioPondTipoMagaz
        Try
            With oCondCommerciali
                'Porto nella variabile (dtCalcola) la data con la quale devo 
                'caclolare il costo medio ponderato. 
                ' - se l'opzione è spenta: poniamo la data la piu vecchia possibile

                If oApp.oGvar.bCostoMedioPondNoStorico Then


                    ' With bCostoMedioPondNoStorico on, the starting date comes from
                    ' tabanaz.tb_dtulap. If no row exists, dtCalcola keeps Date's default value.
                    strSql = "SELECT tb_dtulap FROM tabanaz WHERE codditt = " & CLN__STD.CStrSQL(.Input.strDitta)
                    rs = OpenRecordset(strSql)
                    If rs.Rows.Count > 0 Then
                        dtCalcola = CLN__STD.NTSCDate(rs.Rows(0)("tb_dtulap"))
                    End If
                    rs.Clear()
                Else
                    ' This value is used only when the option is on, because the date filter below
                    ' is added only then.
                    dtCalcola = New Date(1900, 1, 1)
                End If

                strSql = "SELECT ap_codart, ap_fase, Sum(artpro.ap_esist) AS somma" &
                  " FROM tabmaga " &
                  " INNER JOIN artpro ON tabmaga.codditt = artpro.codditt AND tabmaga.tb_codmaga = artpro.ap_magaz" &
                  " INNER JOIN artico ON artico.codditt = artpro.codditt AND ar_codart = ap_codart "

                If .Input.lListaSel <> 0 Then
                    strSql = strSql & " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                End If

                strSql = strSql _
                       & " WHERE artpro.codditt = " & CLN__STD.CStrSQL(.Input.strDitta) _
                       & .Input.strWhereArtico

                ' The warehouse choice works as follows: -1 keeps tb_flclavo ' ' or 'F', -2 keeps
                ' 'C' or 'X', a positive value keeps that single warehouse, and 0 or any other
                ' negative value adds no filter.
                If nSelectMagaz = -1 Then
                    strSql = strSql & " AND (tabmaga.tb_flclavo =' ' OR tabmaga.tb_flclavo ='F')"
                ElseIf nSelectMagaz = -2 Then
                    strSql = strSql & " AND (tabmaga.tb_flclavo ='C' OR tabmaga.tb_flclavo ='X')"
                ElseIf nSelectMagaz > 0 Then
                    strSql = strSql & " and artpro.ap_magaz = " & nSelectMagaz
                End If

                strSql = strSql _
                           & " GROUP BY ap_codart, ap_fase"

                ' This result is assigned to dsTableInMem and is then replaced by the movement
                ' query result assigned below.
                dsTableInMem = OpenRecordset(strSql, CLE__APP.DBTIPO.DBAZI, "MAGAPRO")

                'questa query mi serve per calcolare il costo medio ponderato
                strSql = "SELECT km_codart, km_fase, keymag.km_aammgg, Sum(movmag.mm_quant * tabcaum.tb_valoriz) AS Quant, " &
                                        " Sum(movmag.mm_valore * tabcaum.tb_valoriz) AS Valore " &
                            "FROM tabmaga INNER JOIN (tabcaum INNER JOIN (movmag INNER JOIN keymag ON " &
                                                                         " (movmag.codditt = keymag.codditt) AND" &
                                                                         " (movmag.mm_riga = keymag.km_riga) AND " &
                                                                         " (movmag.mm_tipork = keymag.km_tipork) AND" &
                                                                         " (movmag.mm_serie = keymag.km_serie) AND " &
                                                                         " (movmag.mm_anno = keymag.km_anno) AND" &
                                                                         " (movmag.mm_numdoc = keymag.km_numdoc))" &
                                " ON  tabcaum.tb_codcaum = keymag.km_causale) " &
                            "ON tabmaga.codditt = keymag.codditt AND " &
                                " tabmaga.tb_codmaga = keymag.km_magaz " &
                            " INNER JOIN artico ON artico.codditt = keymag.codditt AND ar_codart = km_codart "

                If .Input.lListaSel <> 0 Then
                    strSql = strSql & " INNER JOIN listsar ON artico.codditt = listsar.codditt AND artico.ar_codart = listsar.lsa_codart "
                End If

                ' Each quantity and value is multiplied by tabcaum.tb_valoriz before summing.
                ' Causali with tb_valoriz or tb_vvaloriz equal to 0 are left out.
                strSql = strSql &
                               " WHERE keymag.codditt = " & CLN__STD.CStrSQL(.Input.strDitta) &
                               " AND tabcaum.tb_valoriz <> 0" &
                               " AND tabcaum.tb_vvaloriz <> 0 " &
                               .Input.strWhereArtico

                ' The same warehouse rule as the stock query, applied here to keymag.km_magaz
                ' instead of artpro.ap_magaz.
                If nSelectMagaz = -1 Then
                    strSql = strSql & " AND (tabmaga.tb_flclavo = ' ' OR tabmaga.tb_flclavo = 'F') "
                ElseIf nSelectMagaz = -2 Then
                    strSql = strSql & " AND (tabmaga.tb_flclavo = 'C' OR tabmaga.tb_flclavo = 'X') "
                ElseIf nSelectMagaz > 0 Then
                    strSql = strSql & " AND keymag.km_magaz = " & nSelectMagaz & " "
                End If

                ' Only movements strictly after dtCalcola are counted. For example, a tb_dtulap of
                ' 31/12 keeps movements from 1/1 onwards.
                If oApp.oGvar.bCostoMedioPondNoStorico Then

                    strSql = strSql & "AND keymag.km_aammgg > " & CLN__STD.CDataSQL(dtCalcola.ToShortDateString)

                End If



                ' Grouping by date gives one row per article, phase and day, with the newest day
                ' first.
                strSql = strSql & " GROUP BY keymag.km_codart, keymag.km_fase, keymag.km_aammgg " _
                                & " ORDER BY keymag.km_aammgg DESC "

                dsTableInMem = OpenRecordset(strSql, CLE__APP.DBTIPO.DBAZI, "ARTPROX")

                Return True

            End With

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSql, oApp.InfoError))

        End Try

    End Function

End Class
