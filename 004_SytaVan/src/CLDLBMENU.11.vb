' Works out the commission for one of up to two agents on a document line, using the input and
' output slots of the NTSCondCommerciali object. CercaCondCommerciali_TrovaDati loads every
' candidate perprov row for both agents once. The level methods E, F and G then filter that table
' in memory, take the first row of each sorted selection and copy it into the agent's output slot
' through ImpostaValoriRitorno. They hand control to one another until a level matches or G ends
' the chain. lPos picks the agent slot: 0 is the first agent and any other value is the second.
' RelScPr works separately and derives the percentage from discount bands instead of perprov rows.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports SytaVan.CLN__STD


Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Article level, marked "E". It runs only when article commissions are enabled and the line
    ''' has a non-blank article. It accepts rows for the current agent or for agent 0 that name this
    ''' article, with zero class and zero account. When a row matches, this level's values overwrite
    ''' the agent's output slot.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_EseguiE(ByVal oCondCommerciali As NTSCondCommerciali, ByVal lPos As Integer, ByVal strTipo As String, ByVal dttProvvigioni As DataTable) As Boolean
        Dim strSQL As String = ""
        Dim strProvvigione As String = ""
        Dim lCodageCorrente As Integer
        Dim drwProv() As DataRow

        Try

            With oCondCommerciali

                'ricerca provvigione ARTICOLO
                lCodageCorrente = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)
                If oApp.oGvar.strTrattaPrE <> "N" And .Input.strCodart <> " " Then
                    ' The sort puts an agent-specific row ahead of an agent-0 row, then a
                    ' promotion row ahead of promotion 0, then the newest validity start first.
                    ' Only drwProv(0) is used, so any other matches are ignored.
                    drwProv = dttProvvigioni.Select("(per_codcage = " & CStr(lCodageCorrente) & " OR per_codcage = 0) AND per_codart = " & CStrSQL(.Input.strCodart) & " AND per_clprar = 0 " & _
                                                    " AND per_clpran = 0 " & _
                                                    " AND per_conto = 0", "per_codcage DESC, per_codtpro DESC, per_datagg DESC")

                    If drwProv.Length > 0 Then
                        CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(oCondCommerciali, lPos, drwProv(0), "E")
                        strProvvigione = "E"
                    End If
                End If

                ' If the caller asked for the article level only, the search stops here even when
                ' nothing was found, and the output slot keeps whatever it held before.
                If .Input.strTipoval = "E" Then Return True

                If strProvvigione = "E" Then Return True

                ' The chain always ends at G, so the calls cannot loop. With strTipo "C" the order
                ' is E then G, which skips F. Otherwise the order is E, then F, then G.
                If strTipo = "C" Then Return CercaCondCommerciali_CercaProvvigioni_EseguiG(oCondCommerciali, lPos, strTipo, dttProvvigioni)

                Return CercaCondCommerciali_CercaProvvigioni_EseguiF(oCondCommerciali, lPos, strTipo, dttProvvigioni)

            End With

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Account/destination level, marked "F". It needs F commissions to be enabled and a non-zero
    ''' account. It accepts generic-article rows for this account whose destination is 0 or the
    ''' line's destination.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_EseguiF(ByVal oCondCommerciali As NTSCondCommerciali, ByVal lPos As Integer, ByVal strTipo As String, ByVal dttProvvigioni As DataTable) As Boolean
        Dim strSQL As String = ""
        Dim strProvvigione As String = ""
        Dim lCodageCorrente As Integer
        Dim drwProv() As DataRow

        Try

            With oCondCommerciali

                'ricerca provvigione CONTO - DESTINAZIONE
                'ARTICOLO = " "
                lCodageCorrente = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)
                If oApp.oGvar.strTrattaPrF <> "N" And .Input.lConto <> 0 Then
                    ' Adding per_coddest DESC after agent and promotion makes a row for the exact
                    ' destination win over the destination-0 row. For example, with lDestdiv 3, a
                    ' row with coddest 3 sorts ahead of one with coddest 0.
                    drwProv = dttProvvigioni.Select("(per_codcage = " & CStr(lCodageCorrente) & " OR per_codcage = 0) AND per_codart = ' ' " & _
                                                    " AND per_clprar = 0 " & _
                                                    " AND per_clpran = 0 " & _
                                                    " AND per_conto = " & CStr(.Input.lConto) & _
                                                    " AND (per_coddest = 0 OR per_coddest = " & CStr(.Input.lDestdiv) & ")", _
                                                    " per_codcage DESC, per_codtpro DESC, per_coddest DESC, per_datagg DESC")

                    If drwProv.Length > 0 Then
                        CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(oCondCommerciali, lPos, drwProv(0), "F")
                        strProvvigione = "F"
                    End If
                End If

                ' As in E, an explicit request for level "F" ends the search here whether or not a
                ' row matched.
                If .Input.strTipoval = "F" Then Return True

                If strProvvigione = "F" Then Return True

                ' With strTipo "C", F comes first and falls back to E, and E then goes to G.
                ' Without "C", F falls through directly to G.
                If strTipo = "C" Then Return CercaCondCommerciali_CercaProvvigioni_EseguiE(oCondCommerciali, lPos, strTipo, dttProvvigioni)

                Return CercaCondCommerciali_CercaProvvigioni_EseguiG(oCondCommerciali, lPos, strTipo, dttProvvigioni)

            End With

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Agent level, marked "G", and the last step of every chain. It uses only fully generic rows:
    ''' blank article, zero class and zero account. It does not test a global enable flag.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_EseguiG(ByVal oCondCommerciali As NTSCondCommerciali, ByVal lPos As Integer, ByVal strTipo As String, ByVal dttProvvigioni As DataTable) As Boolean
        Dim strSQL As String = ""
        Dim strProvvigione As String = ""
        Dim lCodageCorrente As Integer
        Dim drwProv() As DataRow

        Try

            With oCondCommerciali

                'ricerca provvigione AGENTE

                lCodageCorrente = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)
                ' Like the other levels, this one also accepts agent-0 rows, and the sort makes
                ' a row for this exact agent win over the generic one.
                drwProv = dttProvvigioni.Select("(per_codcage = " & CStr(lCodageCorrente) & " OR per_codcage = 0) AND per_codart = ' ' " & _
                                                    " AND per_clprar = 0 " & _
                                                    " AND per_clpran = 0 " & _
                                                    " AND per_conto = 0 ", _
                                                    "per_codcage DESC, per_codtpro DESC, per_datagg DESC")
                If drwProv.Length > 0 Then
                    CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(oCondCommerciali, lPos, drwProv(0), "G")
                    strProvvigione = "G"
                End If

            End With

            ' It returns True even when no row matched. In that case the agent's output slot keeps
            ' the values it had before this call.
            Return True

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Works out the commission from discount-to-commission bands. It reads the configured key
    ''' type, finds the band table row and gets a reference price. It then measures the discount of
    ''' the net line price against that reference and picks the band that contains it. Every exit,
    ''' including errors and the early returns, reaches the Finally block. That block writes
    ''' dPerProv and strError into the agent's output slot, and dPerProv is 0 on every failure path.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_RelScPr(ByVal oCondCommerciali As NTSCondCommerciali, ByVal lPos As Integer, ByVal strSQLUM As String) As Boolean

        Dim strSQL As String = ""
        Dim strError As String = ""
        Dim tabscpr As DataTable
        Dim tabLis As DataTable
        Dim dtrRow As DataRow
        Dim dPrNetto As Decimal
        Dim bTrovato As Boolean
        Dim dPercSco As Decimal
        Dim dScoInFascia As Decimal
        Dim dPerProv As Decimal
        Dim dPripa As Decimal
        Dim lLisScpr As Integer
        Dim strOpzScPr As String
        Dim iRec As Integer

        Dim lCodageCorrente As Integer = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)
        Dim dPrezzoRif As Decimal
        Dim strCodScpr As String = ""

        Try

            With oCondCommerciali
                ' The option decides how the tb_codscpr key is built. When the setting is absent,
                ' the class-of-article scheme is used.
                strOpzScPr = GetSettingBusDitt(.Input.strDitta, "Bsveboll", "OPZIONI", ".", "Opzscpr", "ClasseArticolo", "strDipDoc", "ClasseArticolo")
                ' prezzo netto di tutti gli sconti di riga e di testata
                dPrNetto = (.Input.dPrezzo * (100 - .Input.dSconto1) / 100) * (100 - .Input.dSconto2) / 100 * (100 - .Input.dSconto3) / 100 * (100 - .Input.dSconto4) / 100 * (100 - .Input.dSconto5) / 100 * (100 - .Input.dSconto6) / 100 * (100 - .Input.dScontT1) / 100 * (100 - .Input.dScontT2) / 100

                ' The key is concatenated from numbers without quotes, so each case below produces
                ' a numeric literal in the query.
                strSQL = "SELECT * FROM tabscpr WHERE tb_codscpr = "

                Select Case strOpzScPr
                    '  1) Codice Agente
                    Case "CodiceAgente"
                        strSQL = strSQL & CStr(lCodageCorrente)
                        strCodScpr = NTSCStr(lCodageCorrente)

                    Case "ClasseArticolo"
                        strSQL = strSQL & CStr(.Input.nClprar)
                        strCodScpr = NTSCStr(.Input.nClprar)

                    Case "AgenteClasseArticolo", "AgenteClasseArticoloAAAACC"
                        ' The agent code is followed by the article class padded to two digits.
                        ' For example, agent 12 with class 3 gives key 1203. The other cases pad
                        ' to one or three digits, or append the promotion code padded to three
                        ' digits.
                        strSQL = strSQL & NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("00")
                        strCodScpr = NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("00")

                    Case "AgenteClasseArticoloAAAC", "AgenteClasseArticoloAAAAC"
                        strSQL = strSQL & NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("0")
                        strCodScpr = NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("0")

                    Case "AgenteClasseArticoloACCC", "AgenteClasseArticoloAAAACCC"
                        strSQL = strSQL & NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("000")
                        strCodScpr = NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("000")

                    Case "AgentePromozioneAAAAPPP"
                        strSQL = strSQL & CStr(lCodageCorrente) & .Input.nCodpromo.ToString("000")
                        strCodScpr = lCodageCorrente.ToString & .Input.nCodpromo.ToString("000")

                    Case "AgenteClassePromozioneAAACCCPPP"
                        strSQL = strSQL & NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("000") & .Input.nCodpromo.ToString("000")
                        strCodScpr = NTSCStr(lCodageCorrente) & .Input.nClprar.ToString("000") & .Input.nCodpromo.ToString("000")

                    Case Else
                        strError = oApp.Tr(Me, 129110401076875000, "Opzione di registro 'Bsveboll\Opzioni\Opzscpr' con valore '|" & strOpzScPr & "|' non ammesso. Provvigioni per l'agente |" & CStr(lCodageCorrente) & "| non rilevate.")
                        ' An unknown option value is not raised as an exception. The message goes
                        ' to strError, and the Finally block stores it with a 0 percentage.
                        Return True
                End Select

                strSQL = strSQL & " AND codditt = " & CStrSQL(.Input.strDitta)

                ' Only the first matching band row is used. If there is none, the Else branch at
                ' the end sets an error message that depends on the key scheme.
                tabscpr = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

                If tabscpr.Rows.Count > 0 Then
                    lLisScpr = NTSCInt(tabscpr.Rows(0).Item("tb_lisscpr"))

                    ' When this global flag is set, the line's own price is the reference and no
                    ' lookup is done.
                    If oApp.oGvar.bProvvRelazScontiNoListino Then
                        dPrezzoRif = .Input.dPrezzo
                    Else
                        If lLisScpr > 0 Then
                            ' Legge prezzo articolo in lista
                            Dim dQuant As Decimal = Math.Abs(.Input.dQuant)

                            ' The query takes the newest generic list price for the table's price
                            ' list. The row's validity dates must cover the document date and its
                            ' quantity band must contain the absolute line quantity, so negative
                            ' quantities match the same bands as positive ones.
                            strSQL = "SELECT TOP 1 lc_prezzo" & _
                                                 " FROM listini " & _
                                                 " WHERE lc_codart = " & CStrSQL(.Input.strCodart) & _
                                                 "   AND lc_conto = 0 " & _
                                                 "   AND lc_coddest = 0 " & _
                                                 "   AND lc_codvalu = 0 " & _
                                                 "   AND lc_codtpro = 0 " & _
                                                 "   AND lc_listino = " & CStr(lLisScpr) & _
                                                 "   AND lc_datagg <= " & CDataSQL(.Input.dtDatdoc) & _
                                                 "   AND lc_datscad >= " & CDataSQL(.Input.dtDatdoc) & _
                                                 "   AND lc_daquant <= " & CDblSQL(dQuant) & _
                                                 "   AND lc_aquant >= " & CDblSQL(dQuant) & _
                                                 "   AND codditt = " & CStrSQL(.Input.strDitta)

                            ' With per-unit pricing, the unit must match exactly. Otherwise a row
                            ' for the primary unit or a blank unit is accepted.
                            If oCondCommerciali.Input.bPrezziPerUnmis Then
                                strSQL = strSQL & " AND lc_unmis = " & CStrSQL(.Input.strUnmis)
                            Else
                                strSQL = strSQL & " AND lc_unmis IN (" & CStrSQL(.Input.strUmp) & ", ' ')"
                            End If
                            strSQL = strSQL & " ORDER BY lc_datagg DESC"

                            tabLis = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
                            If tabLis.Rows.Count > 0 Then
                                dPrezzoRif = NTSCDec(tabLis.Rows(0).Item("lc_prezzo"))
                            Else
                                ' With no list price, the commission cannot be derived, so the
                                ' method stops with 0 and a message.
                                strError = oApp.Tr(Me, 130553515575513231, "Impossibile trovare il prezzo di listino per calcolare la provvigione di un agente gestito a fasce di sconti.")
                                dPerProv = 0
                                Return True
                            End If
                        Else
                            ' Senza listini si usa l'ultimo costo di acquisto
                            If oCondCommerciali.Input.bPrezziPerUnmis Then
                                ' The last purchase cost is assumed to be in the primary unit. It
                                ' is not used as the reference when prices are per unit of
                                ' measure.
                                strError = oApp.Tr(Me, 131236900656928065, "Impossibile calcolare la percentuale di sconto quando si confronta il prezzo per unità di misura secondaria con l'ultimo costo di acquisto.")
                                dPerProv = 0
                                Return True
                            Else
                                strSQL = "SELECT apx_ultcos" & _
                                                " FROM ARTPROX " & _
                                                " WHERE apx_codart = " & CStrSQL(oCondCommerciali.Input.strCodart) & _
                                                "   AND codditt = " & CStrSQL(oCondCommerciali.Input.strDitta)
                                ' If no ARTPROX row exists for the article and company, the method
                                ' stops with 0 and an error message.
                                tabLis = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
                                If tabLis.Rows.Count > 0 Then
                                    dPrezzoRif = NTSCDec(tabLis.Rows(0).Item("apx_ultcos"))
                                Else
                                    strError = oApp.Tr(Me, 130553515625092377, "Impossibile trovare l'ultimo costo di acquisto per calcolare la provvigione di un agente gestito a fasce di sconti.")
                                    dPerProv = 0
                                    Return True
                                End If
                            End If
                        End If

                    End If

                    ' The discount is the percentage by which the net price is below the
                    ' reference, rounded to 2 places. dPrNetto applies the six line discounts and
                    ' the two header discounts one after another. For example, price 100 with
                    ' discounts of 10 and 5 gives 100 × 0.90 × 0.95 = 85.5. Against a reference of
                    ' 100, that is a 14.5% discount. A reference of 0 counts as a 0% discount.
                    If dPrezzoRif <> 0 Then dPercSco = ArrDbl(100 - ((100 * dPrNetto) / dPrezzoRif), 2) Else dPercSco = 0

                    bTrovato = False
                    dtrRow = tabscpr.Rows(0)
                    ' The table has twelve bands, numbered 1 to 12. Both bounds are inclusive and
                    ' the first match wins, so a value that sits on a shared boundary goes to the
                    ' lower-numbered band.
                    For iRec = 1 To 12
                        If (NTSCDec(dtrRow.Item("tb_dasco_" & CStr(iRec))) <= dPercSco And _
                           NTSCDec(dtrRow.Item("tb_asco_" & CStr(iRec))) >= dPercSco) Then
                            dPerProv = NTSCDec(dtrRow.Item("tb_pprov_" & CStr(iRec)))
                            dPripa = NTSCDec(dtrRow.Item("tb_pripa_" & CStr(iRec)))

                            ' With a non-zero tb_pripa and a positive band width, the rate falls
                            ' in a straight line across the band. It is pprov + pripa at the lower
                            ' bound and pprov at the upper bound. For example, in band 10–20 with
                            ' pprov 5 and pripa 2, a discount of 14.5 gives 5 + 2 − (4.5 × 2 / 10)
                            ' = 6.1.
                            If dPripa <> 0 And NTSCDec(dtrRow.Item("tb_asco_" & CStr(iRec))) - NTSCDec(dtrRow.Item("tb_dasco_" & CStr(iRec))) > 0 Then
                                dScoInFascia = dPercSco - NTSCDec(dtrRow.Item("tb_dasco_" & CStr(iRec)))
                                dPerProv = ArrDbl(dPerProv + dPripa - ((dScoInFascia * dPripa) / (NTSCDec(dtrRow.Item("tb_asco_" & CStr(iRec))) - NTSCDec(dtrRow.Item("tb_dasco_" & CStr(iRec))))), 2)
                            End If
                            bTrovato = True
                            Exit For
                        End If
                    Next

                    ' A discount that lies outside every band, including a negative one when the
                    ' net price is above the reference, gives a 0 commission and a message.
                    If Not bTrovato Then
                        strError = oApp.Tr(Me, 127792178488750000, "La percentuale di sconto netta applicata (|" & _
                                                          dPercSco.ToString(oApp.FormatSconti) & _
                                                          "| %) non rientra in una delle fasce di sconto per il calcolo della " & _
                                                          "provvigione (codice tabella relazione sconti-provvigioni |" & _
                                                          strCodScpr & "|).")
                        dPerProv = 0
                        Return True
                    End If
                Else
                    ' When the band row is missing, dPerProv stays at its default of 0. Every
                    ' combined scheme shares the "agent - article class" message.
                    Select Case strOpzScPr
                        Case "CodiceAgente"
                            strError = oApp.Tr(Me, 127792178841250000, "Codice tabella relazione sconti-provvigioni |" & _
                                                        strCodScpr & _
                                                        "| non trovato: codice agente.")
                        Case "ClasseArticolo"
                            strError = oApp.Tr(Me, 127792178875156250, "Codice tabella relazione sconti-provvigioni |" & _
                                                        strCodScpr & _
                                                        "| non trovato: classe provvigione articolo.")
                        Case Else
                            strError = oApp.Tr(Me, 127792178903593750, "Codice tabella relazione sconti-provvigioni |" & _
                                                        strCodScpr & _
                                                        "| non trovato: combinazione codice agente - classe provvigione articolo.")
                    End Select
                End If
            End With

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))
        Finally
            ' This block runs after every Return and also when an exception is rethrown. That
            ' makes it the single place where this method fills the output slot, and it overwrites
            ' any earlier values.
            With oCondCommerciali
                If lPos = 0 Then
                    .OutputProvvAgente1.dProvv = dPerProv
                    .OutputProvvAgente1.strError = strError
                Else
                    .OutputProvvAgente2.dProvv = dPerProv
                    .OutputProvvAgente2.strError = strError
                End If
            End With
        End Try
    End Function

    ''' <summary>
    ''' Loads in one query every perprov row that any level method might select, for agent 0 and
    ''' both agents. For each of account, destination, article and both classes, it accepts the
    ''' generic value or the line's value. It keeps only rows whose validity dates include the
    ''' document date. The E, F and G methods then filter this table in memory.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_TrovaDati(ByVal oCondCommerciali As NTSCondCommerciali) As DataTable
        Dim strSQL As String = ""


        Try

            With oCondCommerciali

                strSQL = "SELECT perprov.* FROM perprov " & _
                         " WHERE per_codcage IN (0, " & CStr(.Input.nCodage1) & ", " & CStr(.Input.nCodage2) & ")" & _
                         "   AND per_conto IN (0, " & CStr(.Input.lConto) & ")" & _
                         "   AND per_coddest IN (0, " & CStr(.Input.lDestdiv) & ")" & _
                         "   AND per_codart IN (' ', " & CStrSQL(.Input.strCodart) & ")" & _
                         "   AND per_clprar IN (0, " & CStr(.Input.nClprar) & ")" & _
                         "   AND per_clpran IN (0, " & CStr(.Input.nClpran) & ")" & _
                         "   AND per_datagg <= " & CDataSQL(.Input.dtDatdoc) & _
                         "   AND per_datscad >= " & CDataSQL(.Input.dtDatdoc) & _
                         "    AND codditt = " & CStrSQL(.Input.strDitta)


                ' In this promotion mode, the filter depends on the setting read below for retail
                ' lines and on the line's bConspromo flag.
                If oApp.oGvar.bPromozionicomeRel10 Then
                    If Not .Input.bRetail Or (.Input.bRetail And GetSettingBus("BSREGSRE", "OPZIONI", ".", "Applica_anche_prom_come_Rel10", "0", ".", "0")) Then
                        If Not .Input.bConspromo Then
                            strSQL = strSQL & " AND per_codtpro = 0"
                        Else
                            ' When bConspromo is set and a promotion is given, only that
                            ' promotion's rows are loaded and promotion-0 rows are left out. When
                            ' bConspromo is set and the promotion is 0, no promotion filter is
                            ' added at all.
                            If .Input.nCodpromo > 0 Then
                                strSQL = strSQL & " AND per_codtpro = " & .Input.nCodpromo
                            End If
                        End If
                    Else
                        strSQL = strSQL & " AND per_codtpro = 0"
                    End If
                Else
                    ' In the other mode, a line with a promotion loads both that promotion's rows
                    ' and the promotion-0 rows. The per_codtpro DESC sort in the level methods
                    ' then prefers the promotion row.
                    If .Input.nCodpromo > 0 Then
                        strSQL = strSQL & " AND per_codtpro IN (" & .Input.nCodpromo & ", 0)"
                    Else
                        strSQL = strSQL & " AND per_codtpro = 0"
                    End If
                End If


            End With

            ' The table is returned unsorted. Each level method applies its own filter and sort
            ' order.
            Return OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Maps the agent slot to an agent code: 0 gives nCodage1, and any other value gives nCodage2.
    ''' The same mapping picks the output slot elsewhere, so both must be read with the same lPos.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(ByVal oCondCommerciali As NTSCondCommerciali, ByVal lPos As Integer) As Integer


        Try

            With oCondCommerciali
                If lPos = 0 Then
                    Return .Input.nCodage1
                Else
                    Return .Input.nCodage2
                End If
            End With

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Copies the chosen perprov row into the output slot for lPos. It copies the percentage, the
    ''' value amount and the promotion code, and records strTipo as the level letter that matched.
    ''' It replaces any values that an earlier level left there.
    ''' </summary>
    Public Overridable Sub CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(ByVal oCondCommerciali As NTSCondCommerciali, ByVal lPos As Integer, ByVal dtrProv As DataRow, ByVal strTipo As String)

        Try

            With oCondCommerciali

                If lPos = 0 Then
                    .OutputProvvAgente1.dProvv = NTSCDec(dtrProv.Item("per_provv"))
                    .OutputProvvAgente1.dVprovv = NTSCDec(dtrProv.Item("per_vprovv"))
                    .OutputProvvAgente1.nPromo = NTSCInt(dtrProv.Item("per_codtpro"))
                    .OutputProvvAgente1.strTipoval = strTipo
                Else
                    .OutputProvvAgente2.dProvv = NTSCDec(dtrProv.Item("per_provv"))
                    .OutputProvvAgente2.dVprovv = NTSCDec(dtrProv.Item("per_vprovv"))
                    .OutputProvvAgente2.nPromo = NTSCInt(dtrProv.Item("per_codtpro"))
                    .OutputProvvAgente2.strTipoval = strTipo

                End If

            End With
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
        End Try
    End Sub

End Class
