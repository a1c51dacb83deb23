' Supplies the data side of the analysis menu. It maps a numeric scenario type to a three-letter
' code and turns typed date expressions into short date strings. It also tests whether a field
' already appears in the saved group-by or order-by text, and reads the metadata tables for
' dimensions, custom analyses, selections, filters, calculated fields, visible columns, per-user
' parameters, print layouts, extension tables and saved history. Each reader builds a SQL string
' filtered by company code, opens it on the company database through OpenRecordset and returns the
' DataSet through its ByRef parameter. The readers return True or rethrow as NTSException with the
' SQL text, while ConvertiInData and TestEsistenza log errors and return an empty string. The
' parameter table dttPar is read through LeggidttPar and appended to through AccodadttPar.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Reflection
Imports SytaVan.CLN__STD

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    '------------------------------------------------------------------------------------------------------------
    Public Overridable Function Analisi(ByVal nTipoScenario As Integer) As String
        Dim strAnalisi As String = ""

        ' Each known scenario number returns its fixed three-letter code; for example
        ' nTipoScenario = 3 gives "OPP" and 14 gives "FLF". Scenario 6, zero, negative numbers and
        ' anything above 14 fall to Case Else and give an empty string, so callers must read "" as
        ' an unrecognised scenario.
        Try

            'In base al tipo di scenario, affibbio un codice identificativo per effettuare determinati controlli
            Select Case nTipoScenario
                Case 1
                    Return "VEN" 'Vendite
                Case 2
                    Return "LEA" 'Leads
                Case 3
                    Return "OPP" 'Opportunità
                Case 4
                    Return "CRA" 'Customer Request Analysis
                Case 5
                    Return "OFF" 'Offerte
                Case 7
                    Return "COA"  'Contenitore outlook Appuntamenti
                Case 8
                    Return "COG"  'Contenitore outlook Giornale
                Case 9
                    Return "CS1"  'Contenitore statistiche
                Case 10
                    Return "MOF" 'MOF
                Case 11
                    Return "SCA" 'Scaglioni MOF
                Case 12
                    Return "CAE" 'Catricole
                Case 13
                    Return "CAT" 'Catricole
                Case 14
                    Return "FLF" 'FollowUP


                Case Else
                    Return ""

            End Select

        Catch ex As Exception
            ' A failure is wrapped as NTSException with the message built by GestError, so the
            ' caller gets an exception here rather than an empty string.
            Throw New NTSException(CLN__STD.GestError(ex, Me, strAnalisi, oApp.InfoError))
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------
    Public Overridable Function ConvertiInData(ByRef dttPar As DataTable, _
                                                ByVal strData As String, _
                                                ByRef strErrore As String) As String
        ' Three input forms are accepted: a keyword meaning today, a single token returned as
        ' typed, or "<number> <unit>" taken as an offset from the current date. The result is
        ' always a string in the current culture's short date format, or the raw input for the
        ' single-token case. dttPar is ByRef, but strData is ByVal, so trimming it does not change
        ' the caller's value.
        Try

            ' Trimming first keeps outer spaces from producing extra tokens in the split below.
            ' Inner spaces are not collapsed, so "5  giorni" with two spaces gives an empty second
            ' token and reaches Case Else.
            strData = strData.Trim
            Dim arrSoloData() As String

            ' Both sides are lowercased, so "OGGI" and "Today" match as well. The Tr calls add the
            ' translated forms of the Italian keywords. Because Or is used rather than OrElse,
            ' every Tr lookup runs on each call, even after a match.
            If strData.ToLower = "data odierna" _
                Or strData.ToLower = "oggi" _
                Or strData.ToLower = "today" _
                Or strData.ToLower = "now" _
                Or strData.ToLower = oApp.Tr(Me, 129223786674775598, "data odierna").ToLower _
                Or strData.ToLower = oApp.Tr(Me, 129223786568213098, "oggi").ToLower Then

                ' Only the date part is returned; the time of day from Now is dropped by
                ' ToShortDateString.
                Return Now.ToShortDateString

            Else
                'VERIFICO SE IL VALORE E' UNA DATA ASSOLUTA
                arrSoloData = strData.Split(" "c)
                ' A value with no inner space, such as a date typed in full, is returned exactly
                ' as given and is not checked here, so an invalid date string passes through
                ' unchanged.
                If arrSoloData.Length = 1 Then
                    Return strData
                Else
                    ' Only the second token is read as the unit, and any tokens after it are
                    ' ignored. For example, "-3 mesi" splits into "-3" and "mesi", matches the
                    ' month case and returns today minus three months.
                    Select Case arrSoloData(1).ToLower


                        Case "giorni", _
                                "giorno", _
                                "g", _
                                "day", _
                                "days", _
                                "d", _
                                oApp.Tr(Me, 129223783990556848, "giorni").ToLower, _
                                oApp.Tr(Me, 129223784107275598, "giorno").ToLower
                            ' The first token is converted with NTSCInt and added as days. For
                            ' example, "10 giorni" gives today plus ten days and "-1 d" gives
                            ' yesterday.
                            Return Now.AddDays(CLN__STD.NTSCInt(arrSoloData(0))).ToShortDateString

                        Case "mese", _
                                "mesi", _
                                "month", _
                                "months", _
                                "m", _
                                oApp.Tr(Me, 129223784378681848, "mese").ToLower, _
                                oApp.Tr(Me, 129223784395244348, "mesi").ToLower
                            ' AddMonths keeps the day of month where possible and clamps it to the
                            ' last day of shorter months, as the .NET DateTime rules define.
                            Return Now.AddMonths(CLN__STD.NTSCInt(arrSoloData(0))).ToShortDateString

                        ' Single-letter "a" and "y" mean years; "m" is already taken by the month
                        ' case above, so it never reaches this one.
                        Case "anno", _
                             "anni", _
                             "a", _
                             "year", _
                             "years", _
                             "y", _
                             oApp.Tr(Me, 129223784387119348, "anno").ToLower, _
                             oApp.Tr(Me, 129223784402744348, "anni").ToLower
                            Return Now.AddYears(CLN__STD.NTSCInt(arrSoloData(0))).ToShortDateString

                        Case Else
                            ' Where the error text goes depends on dttPar. With no parameter table
                            ' it goes to the ByRef strErrore through Tr. Otherwise it is appended,
                            ' untranslated and followed by a newline, to the "strErr" entry of
                            ' dttPar, so several failures can build up there.
                            If dttPar Is Nothing Then
                                strErrore = oApp.Tr(Me, 129228798831185876, "Non è stato possibile tradurre la data '|" & strData & "|'")

                            Else
                                AccodadttPar(dttPar, "strErr", "Non è stato possibile tradurre la data '|" & strData & "|'" & vbNewLine)
                            End If
                            ' Even an untranslatable unit returns today's date. The only sign of
                            ' failure is the message written to strErrore or to strErr in dttPar,
                            ' so callers must check those.
                            Return Now.ToShortDateString

                    End Select
                End If

            End If

        Catch ex As Exception
            Dim strMessaggioBox As String
            ' The exception is passed to GestError together with the error log file; nothing is
            ' rethrown, and the caller sees only the empty string returned below.
            strMessaggioBox = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Return ""
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------
    Public Overridable Function TestEsistenza(ByVal dttPar As DataTable, ByVal strStringa As String) As String

        ' The two-argument form always checks against the order-by text by forwarding "OB" to the
        ' three-argument overload.
        Try
            '(dttPar As Datatable ) funzione di lettura del datatable dei filtri, groupby e orderby
            Return TestEsistenza(dttPar, "OB", strStringa)

        Catch ex As Exception
            Dim strMessaggioBox As String
            strMessaggioBox = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Return ""
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------
    Public Overridable Function TestEsistenza(ByVal dttPar As DataTable, ByVal strTipo As String, ByVal strStringa As String) As String
        Dim args As ArrayList
        Dim returnValue As Object

        Try

            returnValue = Nothing
            ' The arguments are packed in parameter order so that a custom override receives the
            ' same values this method received.
            args = New ArrayList(New Object() {dttPar, strTipo, strStringa})

            ' When CheckInvokeCustomFunction reports that a custom function handled the call, its
            ' returnValue, converted with NTSCStr, replaces all the built-in logic below.
            If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, MethodBase.GetCurrentMethod, args, returnValue) Then
                Return CLN__STD.NTSCStr(returnValue)
            End If

            ' The test is case-sensitive: only "GB" and "OB" are recognised, and any other value,
            ' including "gb", returns an empty string.
            If strTipo = "GB" Then

                'Testo o il gruppo di appartenenza:
                If LeggidttPar(dttPar, "strStringaGroupby") = "" _
                    Then Return strStringa

                ' InStr is a plain substring test, so a match anywhere in the stored text counts
                ' as present. For example, with stored text "tb_a, tb_b" and strStringa "tb_b",
                ' the result is "". With strStringa "tb_c" the result is "tb_c", so callers can
                ' append the result directly and avoid adding the same field twice.
                If InStr(LeggidttPar(dttPar, "strStringaGroupby"), _
                           strStringa) > 0 Then
                    Return ""
                Else
                    Return strStringa
                End If

            ElseIf strTipo = "OB" Then

                'Testo o il gruppo di appartenenza:
                If LeggidttPar(dttPar, "strStringaOrderby") _
                    = "" Then Return strStringa

                ' This follows the same rule as the group-by branch, but checks the stored
                ' order-by text. When that text is empty, strStringa was already returned above,
                ' so the first field is always accepted.
                If InStr(LeggidttPar(dttPar, "strStringaOrderby"), _
                           strStringa) > 0 Then
                    Return ""
                Else
                    Return strStringa
                End If

            Else : Return ""

            End If

        Catch ex As Exception
            Dim strMessaggioBox As String
            strMessaggioBox = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Return ""
        End Try

    End Function

    ' ------------------------------------------------------------
    ' TABDIME: Metadati dimensioni
    ' ------------------------------------------------------------

    Public Overridable Function GetTabdime(ByVal nTipoScenario As Integer, _
                                           ByRef ds As DataSet) As Boolean
        ' strCondLimFriendly stays empty outside FRIENDLY mode, so the query then returns every
        ' dimension of the scenario.
        Dim strSQL As String = ""
        Dim strCondLimFriendly As String = ""

        Try
            ' In FRIENDLY mode with scenario 1, only the listed pairs are returned, and each must
            ' match both the dimension code and the exact alias. For example, a row with
            ' tb_coddimd = 101 but a different alias is excluded.
            If FRIENDLY And nTipoScenario = 1 Then
                strCondLimFriendly = " AND " + _
                                     "((tb_coddimd = 403 AND tb_alias = 'Quantita_ordinata') OR " + _
                                     "(tb_coddimd = 402 AND tb_alias = 'Colli_ordinati') OR " + _
                                     "(tb_coddimd = 405 AND tb_alias = 'Quantita_fatt') OR " + _
                                     "(tb_coddimd = 404 AND tb_alias = 'Colli_fatt') OR " + _
                                     "(tb_coddimd = 401 AND tb_alias = 'Quantita_cons') OR " + _
                                     "(tb_coddimd = 400 AND tb_alias = 'Colli_cons') OR " + _
                                     "(tb_coddimd = 409 AND tb_alias = 'Valore_ordinato') OR " + _
                                     "(tb_coddimd = 410 AND tb_alias = 'Valore_ord_val') OR " + _
                                     "(tb_coddimd = 406 AND tb_alias = 'Valore_cons') OR " + _
                                     "(tb_coddimd = 412 AND tb_alias = 'Valore_fatturato') OR " + _
                                     "(tb_coddimd = 413 AND tb_alias = 'Valore_fatt_val') OR " + _
                                     "(tb_coddimd = 418 AND tb_alias = 'Costo_fatturato') OR " + _
                                     "(tb_coddimd = 417 AND tb_alias = 'Costo_consegnato') OR " + _
                                     "(tb_coddimd = 440 AND tb_alias = 'Quantita_ordinata_acq') OR " + _
                                     "(tb_coddimd = 439 AND tb_alias = 'Colli_ordinati_acq') OR " + _
                                     "(tb_coddimd = 438 AND tb_alias = 'Quantita_cons_acq') OR " + _
                                     "(tb_coddimd = 437 AND tb_alias = 'Colli_cons_acq') OR " + _
                                     "(tb_coddimd = 443 AND tb_alias = 'Quantita_fatt_acq') OR " + _
                                     "(tb_coddimd = 441 AND tb_alias = 'Colli_fatt_acq') OR " + _
                                     "(tb_coddimd = 447 AND tb_alias = 'Valore_ordinato_acq') OR " + _
                                     "(tb_coddimd = 444 AND tb_alias = 'Valore_cons_acq') OR " + _
                                     "(tb_coddimd = 450 AND tb_alias = 'Valore_fatturato_acq') OR " + _
                                     "(tb_coddimd = 448 AND tb_alias = 'Valore_ord_val_acq') OR " + _
                                     "(tb_coddimd = 451 AND tb_alias = 'Valore_fatt_val_acq') OR " + _
                                     "(tb_coddimd = 101 AND tb_alias = 'Prodotto') OR " + _
                                     "(tb_coddimd = 102 AND tb_alias = 'Gruppo_prod') OR " + _
                                     "(tb_coddimd = 103 AND tb_alias = 'Sottogruppo_prod') OR " + _
                                     "(tb_coddimd = 104 AND tb_alias = 'Famiglia_prod') OR " + _
                                     "(tb_coddimd = 111 AND tb_alias = 'Fornitore_prod') OR " + _
                                     "(tb_coddimd = 112 AND tb_alias = 'Fornitore2_prod') OR " + _
                                     "(tb_coddimd = 113 AND tb_alias = 'Tipo_prod') OR " + _
                                     "(tb_coddimd = 1 AND tb_alias = 'Cliente_forn') OR " + _
                                     "(tb_coddimd = 2 AND tb_alias = 'Citta') OR " + _
                                     "(tb_coddimd = 3 AND tb_alias = 'Zona') OR " + _
                                     "(tb_coddimd = 5 AND tb_alias = 'Provincia') OR " + _
                                     "(tb_coddimd = 6 AND tb_alias = 'Cap') OR " + _
                                     "(tb_coddimd = 7 AND tb_alias = 'Stato') OR " + _
                                     "(tb_coddimd = 201 AND tb_alias = 'Tipo_record') OR " + _
                                     "(tb_coddimd = 202 AND tb_alias = 'Serie_doc') OR " + _
                                     "(tb_coddimd = 203 AND tb_alias = 'Numero_doc') OR " + _
                                     "(tb_coddimd = 204 AND tb_alias = 'Riga_doc') OR " + _
                                     "(tb_coddimd = 205 AND tb_alias = 'Tipo_bf') OR " + _
                                     "(tb_coddimd = 206 AND tb_alias = 'Unita_mis_conf') OR " + _
                                     "(tb_coddimd = 207 AND tb_alias = 'Valuta') OR " + _
                                     "(tb_coddimd = 208 AND tb_alias = 'Agente_doc') OR " + _
                                     "(tb_coddimd = 210 AND tb_alias = 'Causale') OR " + _
                                     "(tb_coddimd = 211 AND tb_alias = 'Magazzino') OR " + _
                                     "(tb_coddimd = 212 AND tb_alias = 'Descr_articolo') OR " + _
                                     "(tb_coddimd = 213 AND tb_alias = 'Pagamento') OR " + _
                                     "(tb_coddimd = 217 AND tb_alias = 'Destinazione_merce') OR " + _
                                     "(tb_coddimd = 218 AND tb_alias = 'Destinazione_merce2') OR " + _
                                     "(tb_coddimd = 221 AND tb_alias = 'Unita_mis_prin') OR " + _
                                     "(tb_coddimd = 232 AND tb_alias = 'Stampa_riga') OR " + _
                                     "(tb_coddimd = 226 AND tb_alias = 'Promozione') OR " + _
                                     "(tb_coddimd = 301 AND tb_alias = 'Anno') OR " + _
                                     "(tb_coddimd = 302 AND tb_alias = 'Mese') OR " + _
                                     "(tb_coddimd = 303 AND tb_alias = 'Giorno') OR " + _
                                     "(tb_coddimd = 304 AND tb_alias = 'Data') OR " + _
                                     "(tb_coddimd = 305 AND tb_alias = 'Semestre') OR " + _
                                     "(tb_coddimd = 306 AND tb_alias = 'Quadrimestre') OR " + _
                                     "(tb_coddimd = 307 AND tb_alias = 'Trimestre') OR " + _
                                     "(tb_coddimd = 308 AND tb_alias = 'Settimana') OR " + _
                                     "(tb_coddimd = 309 AND tb_alias = 'Giorno_sett') OR " + _
                                     "(tb_coddimd = 311 AND tb_alias = 'Anno_ord') OR " + _
                                     "(tb_coddimd = 312 AND tb_alias = 'Mese_ord') OR " + _
                                     "(tb_coddimd = 313 AND tb_alias = 'Giorno_ord') OR " + _
                                     "(tb_coddimd = 314 AND tb_alias = 'Data_ord') OR " + _
                                     "(tb_coddimd = 315 AND tb_alias = 'Semestre_ord') OR " + _
                                     "(tb_coddimd = 316 AND tb_alias = 'Quadrim_ord') OR " + _
                                     "(tb_coddimd = 317 AND tb_alias = 'Trimestre_ord') OR " + _
                                     "(tb_coddimd = 318 AND tb_alias = 'Settimana_ord') OR " + _
                                     "(tb_coddimd = 319 AND tb_alias = 'Gg_sett_ord'))"
            Else
                'gli unici filtri prodotto sono quelli delle analisi vendite
                If FRIENDLY And Not nTipoScenario = 1 Then strCondLimFriendly = " AND 1=2"
            End If

            ' The extra literal columns are working fields with fixed defaults: not selected
            ' ('N'), no order (''), a single-space combo value, detail visible ('S') and not
            ' hidden ('N'). Rows come back sorted by dimension code.
            strSQL = "SELECT TABDIME.*, " +
                        "'N' as xx_selez, '' as xx_order, ' ' as xx_valcombo, " +
                        "'S' as xx_visdet, 'N' as xx_nascondi " +
                            "FROM TABDIME WHERE tb_scenario = " & nTipoScenario & strCondLimFriendly +
                                " ORDER BY tb_coddimd"

            ' The query runs on the company database, and the result is tagged "TABDIME"; the
            ' DataSet reaches the caller only through the ByRef ds.
            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TABDIME")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function


    ' ------------------------------------------------------------
    ' TABDWIM: Metadati delle analisi personalizzate
    ' ------------------------------------------------------------

    Public Overridable Function GetTabdwim(ByVal strDitta As String, _
                                        ByVal lCoddwim As Integer, _
                                        ByVal nTipoScenario As Integer, _
                                        ByVal bSoloCod As Boolean, _
                                        ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""
        Dim strSelect As String = ""

        Try

            ' With bSoloCod set, only the tb_coddwim column is read; otherwise every column of
            ' tabdwim is read.
            If bSoloCod Then
                strSelect = "tb_coddwim"
            Else
                strSelect = "tabdwim.*"
            End If

            ' The company code goes through CStrSQL, while the analysis code is concatenated as an
            ' integer.
            strSQL = "SELECT " + strSelect + " FROM tabdwim " +
                     "WHERE codditt = " & CStrSQL(strDitta) & " AND " + _
                            "tb_coddwim = " & lCoddwim

            ' A scenario of 0 adds no scenario condition, so the analysis is found whatever its
            ' tb_dwscenario.
            If nTipoScenario <> 0 Then
                strSQL += " AND tb_dwscenario = " & nTipoScenario
            End If

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TABDWIM")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function


    ' ------------------------------------------------------------
    ' DWSELECT: SELECT DELLE ANALISI
    ' ------------------------------------------------------------

    Public Overridable Function GetDwselect(ByVal strDitta As String, _
                                            ByVal lCoddwim As Integer, _
                                            ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' Returns every selection row stored for one analysis of one company, in no order set
            ' by this query.
            strSQL = "SELECT dwselect.* FROM dwselect " +
                     "WHERE codditt = " & CStrSQL(strDitta) & " AND " + _
                            "ds_coddwim = " & lCoddwim

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWSELECT")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ' ------------------------------------------------------------
    ' CARICA I FILTRI
    ' ------------------------------------------------------------
    Public Overridable Function CaricaFiltri(ByVal strDitta As String, _
                                             ByVal lCoddwim As Integer, _
                                             ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' The filter rows gain two empty working columns, xx_valore and xx_alias. Sorting by
            ' dimension and then by fi_progr keeps the filters of one dimension together and in
            ' their stored sequence.
            strSQL = "SELECT DWFILT.*, '' as xx_valore, '' as xx_alias " + _
                    "FROM DWFILT " + _
                     "WHERE codditt = " & CStrSQL(strDitta) & " AND " + _
                            "fi_coddwim = " & lCoddwim & _
                     " ORDER BY fi_coddimd, fi_progr"

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWFILT")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ' ------------------------------------------------------------
    ' CARICA I FILTRI calcolati
    ' ------------------------------------------------------------
    Public Overridable Function CaricaCalc(ByVal strDitta As String, _
                                             ByVal lCoddwim As Integer, _
                                             ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' xx_tipocalcolo is added empty as a working column. The sort is on cc_coddwim, which
            ' is fixed by the WHERE clause, so the order among the returned rows is left to the
            ' database.
            strSQL = "SELECT DWCAMCAL.*, '' as xx_tipocalcolo " + _
                    "FROM DWCAMCAL " + _
                     "WHERE codditt = " & CStrSQL(strDitta) & " AND " + _
                            "cc_coddwim = " & lCoddwim & _
                     " ORDER BY cc_coddwim"

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWCAMCAL")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ' ------------------------------------------------------------
    ' DWSELVIS: COLONNE VISIBILI
    ' ------------------------------------------------------------

    Public Overridable Function GetDwselvis(ByVal strDitta As String, _
                                            ByVal lCoddwim As Integer, _
                                            ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' Visible columns for one analysis are returned sorted by dimension code.
            strSQL = "SELECT DWSELVIS.* FROM DWSELVIS " + _
                     "WHERE codditt = " & CStrSQL(strDitta) & " AND " + _
                            "dsv_coddwim = " & lCoddwim & _
                     " ORDER BY dsv_coddimd"

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWSELVIS")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ' ------------------------------------------------------------
    ' DWCRUS: PARAMETRI DI ESECUZIONE PER UTENTE
    ' ------------------------------------------------------------

    Public Overridable Function GetDwcrus(ByVal strDitta As String, _
                                        ByVal lCoddwim As Integer, _
                                        ByVal bNonApplicaFiltro As Boolean, _
                                        ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try

            ' Unlike the other readers, the filter on the analysis code is optional here.
            strSQL = "SELECT dwcrus.* FROM dwcrus WHERE dwcrus.codditt = " & CStrSQL(strDitta)
            ' With bNonApplicaFiltro True, the rows of every analysis of the company are returned.
            ' Otherwise the analysis code is converted with NTSCStr and then passed through
            ' CStrSQL, so it is compared as a string literal rather than as a number.
            If Not bNonApplicaFiltro Then strSQL += " AND dd_coddwim = " & CStrSQL(NTSCStr(lCoddwim))
            ' The sort puts each analysis's rows together and orders them by alias within it.
            strSQL += " ORDER BY dwcrus.codditt, dd_coddwim, dd_alias"

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWCRUS")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ' ------------------------------------------------------------
    ' DWLAYOUTE: LAYOUT DI STAMPA
    ' ------------------------------------------------------------

    Public Overridable Function GetDwlayoute(ByVal strDitta As String, _
                                             ByVal lCoddwim As Integer, _
                                             ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' Reads the print layout rows of one analysis, keyed by company and dl_coddwim.
            strSQL = "SELECT dwlayoute.* FROM dwlayoute" + _
                     " WHERE codditt = " & CStrSQL(strDitta) & _
                        " AND dl_coddwim = " & lCoddwim

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWLAYOUTE")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function


    ' ------------------------------------------------------------
    ' TABAEXT: TABELLE U1-U4,
    '          NOME MASTER LIST
    '          NOME SCENARIO
    ' ------------------------------------------------------------

    Public Overridable Function GetTabaext(ByVal strDitta As String, _
                                            ByVal strTipo As String, _
                                            ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' strTipo selects the record type in tb_tipork, so one method serves every kind of row
            ' held in tabaext.
            strSQL = "SELECT tabaext.* FROM tabaext" + _
                     " WHERE codditt = " & CStrSQL(strDitta) & _
                        " AND tb_tipork = " & CStrSQL(strTipo)

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TABAEXT")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function


    ' ------------------------------------------------------------
    ' DWIMSTO: STORICO DELLE ANALISI CARICATE
    ' ------------------------------------------------------------

    Public Overridable Function GetDwimsto(ByVal strDitta As String, _
                                            ByVal lCoddwim As Integer, _
                                            ByVal strDataoraStoricoCarica As String, _
                                            ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' A history header is identified by company, analysis code and the date-time string
            ' converted by CDataOraSQL. The same strDataoraStoricoCarica given to GetDwselsto
            ' finds the selections saved with this header.
            strSQL = "SELECT dwimsto.* FROM dwimsto" + _
                     " WHERE codditt = " & CStrSQL(strDitta) & _
                     " AND tb_coddwim = " & lCoddwim & _
                     " AND tb_dataora = " & CDataOraSQL(strDataoraStoricoCarica)

            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWIMSTO")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function


    ' ------------------------------------------------------------
    ' DWSELSTO: STORICO DELLE SELECT DELLE ANALISI CARICATE
    ' ------------------------------------------------------------

    Public Overridable Function GetDwselsto(ByVal strDitta As String, _
                                            ByVal lCoddwim As Integer, _
                                            ByVal strDataoraStoricoCarica As String, _
                                            ByRef ds As DataSet) As Boolean
        Dim strSQL As String = ""

        Try
            ' Uses the same key as GetDwimsto on the ds_ columns, so the two calls together
            ' rebuild one saved analysis together with its selections.
            strSQL = "SELECT dwselsto.* FROM dwselsto" + _
                     " WHERE codditt = " & CStrSQL(strDitta) & _
                     " AND ds_coddwim = " & lCoddwim & _
                     " AND ds_dataora = " & CDataOraSQL(strDataoraStoricoCarica)

            ' The result is tagged "DWSELSTO" and returned through the ByRef ds. Any failure is
            ' rethrown with the SQL text, as in the other readers.
            ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DWSELSTO")

            Return True

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try


    End Function


End Class
