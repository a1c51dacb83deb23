Option Strict Off
Option Explicit On

Imports System.Data.Common

Partial Public Class CLDLBMENU
	Inherits CLD__BASE
	
    ''' <summary>
    ''' Routine che cerca se per lo scontrino x lo sconto indicato esiste una descrizione formata dal tipo
    ''' di promozione e le date promozionali.
    ''' </summary>
    ''' <param name="dtrSconti"></param>
    ''' <param name="dScontoTrovato"></param>
    ''' <param name="strTipo"></param>
    ''' <param name="strDescrSconto"></param>
    ''' <remarks></remarks>
    Public Overridable Sub CercaCondCommerciali_CercaSconti_DescrCalcolo(ByVal dtrSconti As DataRow, _
                                                                         ByVal dScontoTrovato As Decimal, _
                                                                         ByVal strTipo As String, _
                                                                         ByRef strDescrSconto As String)

        '-----------------------
        ' CORPO ROUTINE
        Try

            '-----------------------
            'Cerco la descrizione da appendere:

            'Se lo sconto trovato e' uno sconto ammisibile che puo' essere preso in considerazione
            If dScontoTrovato = 0 Then Exit Sub

            'devo aggiungere al messaggio che sto ... vabbe'
            If strDescrSconto <> "" Then
                ' Zero discounts have already returned, so " + " is only placed between two
                ' nonzero discounts. For example, "10% ..." followed by a 5 gives "10% ... + 5%
                ' ...".
                strDescrSconto = strDescrSconto & " + "
            End If

            'appendo lo sconto trovato
            strDescrSconto = strDescrSconto & dScontoTrovato & "% "


            'Adesso mostrero' QUALE tipo e' e con data promozionale (se c'e')
            Select Case strTipo
                ' Letters other than A to F append no label, leaving "n% " with its trailing
                ' space.
                Case "A"
                    strDescrSconto = strDescrSconto + oApp.Tr(Me, 130552477135018609, "specifico cliente\articolo")
                Case "B"
                    strDescrSconto = strDescrSconto + oApp.Tr(Me, 130552477713640424, "per articolo\classe conto")
                Case "C"
                    strDescrSconto = strDescrSconto + oApp.Tr(Me, 130552478441922597, "per cliente\classe articolo")
                Case "D"
                    strDescrSconto = strDescrSconto + oApp.Tr(Me, 130552478504124046, "per classe articolo\classe conto")
                Case "E"
                    strDescrSconto = strDescrSconto + oApp.Tr(Me, 130552478524195235, "generico per l'articolo")
                Case "F"
                    strDescrSconto = strDescrSconto + oApp.Tr(Me, 130552478548208935, "generico per il cliente")
            End Select


            'Controllo se c'e' lo sconto da Quant. a Quant.
            If Not (CLN__STD.NTSCDec(dtrSconti("so_daquant")) = 0 And CLN__STD.NTSCDec(dtrSconti("so_aquant")) = 9999999999D) Then
                ' The band 0 to 9999999999 means no quantity band and is not shown. Any other pair
                ' is appended, even when only one end differs, e.g. 10 to 9999999999.
                strDescrSconto = strDescrSconto & oApp.Tr(Me, 130552479781462907, ", per lo scaglione di quantità da |" & CLN__STD.NTSCDec(dtrSconti("so_daquant")) & "| a |" & CLN__STD.NTSCDec(dtrSconti("so_aquant")) & "|")
            End If


            'Se su alcune promozioni, prevedo delle date speciali, per gli sconti previsti
            'in codesta promo
            If CLN__STD.NTSCInt(dtrSconti("so_codtpro")) <> 0 Then
                '-----------------------
                strDescrSconto = strDescrSconto & oApp.Tr(Me, 130552483947946121, ", sulla promozione |" & CLN__STD.NTSCInt(dtrSconti("so_codtpro")) & "|")
                '-----------------------
            End If


        Catch ex As Exception
            ' Any failure, including a missing so_daquant, so_aquant or so_codtpro column in
            ' dtrSconti, is rethrown as NTSException. strDescrSconto may then already hold part of
            ' the new text.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError))
        End Try

    End Sub


    ''' <summary>
    ''' Routine che cerca le provvigioni da applicare ai documenti, quindi al momento della registrazione
    ''' del documento.
    ''' </summary>
    ''' <param name="oCondCommerciali"></param>
    ''' <remarks></remarks>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni(ByVal oCondCommerciali As NTSCondCommerciali) As Boolean


        Dim sSQL As String = ""

        '---------------------------------
        ' salva delle variabili da ritornare
        Dim oBackInput As NTSCondCommerciali.DatiInput
        ' Saved before any change to Input, so that the Finally block can assign it back.
        oBackInput = oCondCommerciali.Input
        ' salva delle variabili da ritornare
        '---------------------------------
        Dim strGesAge() As String

        Dim dttProvvigioni As DataTable
        Dim dtrDati As DataTable


        ' Used both as the index into strGesAge and to choose OutputProvvAgente1 (0) or
        ' OutputProvvAgente2 (1).
        Dim nCiclo As Integer    'indica l'index
        'dell'array strGesagte() "agente" corrente.


        'Default function error
        CercaCondCommerciali_CercaProvvigioni = False


        Try


            '-----------------------

            'Non ho un codice promozione...
            If oCondCommerciali.Input.nCodpromo = -1 Then
                ' -1 means no promotion code was passed. It becomes 0 and the search runs as
                ' retail. Finally restores the caller's value.
                oCondCommerciali.Input.nCodpromo = 0
                oCondCommerciali.Input.bRetail = True
            End If


            '-----------------------
            'PULISCO LE VARIABILI DI OUTPUT

            'OutputProvvAgente1
            With oCondCommerciali
                .OutputProvvAgente1.strError = ""
                .OutputProvvAgente1.dProvv = 0
                .OutputProvvAgente1.dVprovv = 0
                ' A single blank, not an empty string, marks "nothing found" for this agent. The
                ' checks after the rule chain compare against " ", so this reset value and those
                ' tests must stay in step.
                .OutputProvvAgente1.strTipoval = " "
                .OutputProvvAgente1.nPromo = 0
                .OutputProvvAgente1.strDescrCalcolo = ""
            End With
            'OutputProvvAgente2
            With oCondCommerciali
                .OutputProvvAgente2.strError = ""
                .OutputProvvAgente2.dProvv = 0
                .OutputProvvAgente2.dVprovv = 0
                .OutputProvvAgente2.strTipoval = " "
                .OutputProvvAgente2.nPromo = 0
                .OutputProvvAgente2.strDescrCalcolo = ""
            End With
            '-----------------------

            'Solo se il codice Agente 1 o il codice Agente 2 e' diverso da zero
            'posso procedere alla ricerca delle provvigioni....
            With oCondCommerciali

                'Se agente 1 e 2 sono entrambi a zero... esco
                If .Input.nCodage1 = 0 And .Input.nCodage2 = 0 Then Return True

                'Se non devo Gestire le "provvigioni" perché tipo condizioni L, esco
                If oApp.oGvar.strGestioneProvv = "N" Then Return True


                ' Discounts disabled in the configuration are set to 0 for the duration of the
                ' search, so anything reading Input during it sees them as 0.
                If oApp.oGvar.bIgnoraScontR1CercaProvv Then .Input.dSconto1 = 0
                If oApp.oGvar.bIgnoraScontR2CercaProvv Then .Input.dSconto2 = 0
                If oApp.oGvar.bIgnoraScontR3CercaProvv Then .Input.dSconto3 = 0
                If oApp.oGvar.bIgnoraScontR4CercaProvv Then .Input.dSconto4 = 0
                If oApp.oGvar.bIgnoraScontR5CercaProvv Then .Input.dSconto5 = 0
                If oApp.oGvar.bIgnoraScontR6CercaProvv Then .Input.dSconto6 = 0

                If oApp.oGvar.bIgnoraScontT1CercaProvv Then .Input.dScontT1 = 0
                If oApp.oGvar.bIgnoraScontT2CercaProvv Then .Input.dScontT2 = 0

            End With

            ' Must run before CercaGestioneAgente, TrovaDati and the per-agent filters, because it
            ' may replace nCodage1/nCodage2 with tb_agetipodir and all of those read the replaced
            ' codes. Two agents sharing one tb_agetipodir therefore use the same tb_tiptab and the
            ' same rules.
            CercaCondCommerciali_CercaAgenteTipo(oCondCommerciali)

            'Se passo l'articolo devo recuperare il figlio effettivo (ricavato da quello passato
            'in input). Questo serve per la gestione delle provv. senza "variante", in
            'quanto in testata al documento viene salvato il sottoconto.
            If oCondCommerciali.Input.strCodart <> "" Then


                '-----------------------
                sSQL = "SELECT " & _
                            "ar_gesvar, " & _
                            "ar_prevar, " & _
                            "ar_codroot, " & _
                            "ar_codvar1, " & _
                            "ar_unmis " & _
                       "FROM artico " & _
                       " WHERE ar_codart = " & CLN__STD.CStrSQL(oCondCommerciali.Input.strCodart) & _
                       "   AND codditt = " & CLN__STD.CStrSQL(oCondCommerciali.Input.strDitta) & _
                       " "
                dtrDati = OpenRecordset(sSQL)
                '-----------------------

                'Controllo se ho ricevuto un risultato positivo
                If dtrDati.Rows.Count <> 0 Then

                    ' Only articles with ar_gesvar "S" change. With ar_prevar "N" the root code is
                    ' used; with "1" the root plus the first variant code is used, e.g. root "ABC"
                    ' and variant "01" give "ABC01". Any other ar_prevar, or an article not found,
                    ' keeps the code as passed.
                    If CLN__STD.NTSCStr(dtrDati.Rows(0).Item("ar_gesvar")) = "S" Then
                        Select Case CLN__STD.NTSCStr(dtrDati.Rows(0).Item("ar_prevar"))
                            Case "N"
                                oCondCommerciali.Input.strCodart = CLN__STD.NTSCStr(dtrDati.Rows(0).Item("ar_codroot"))

                            Case "1"
                                oCondCommerciali.Input.strCodart = CLN__STD.NTSCStr(dtrDati.Rows(0).Item("ar_codroot")) & _
                                                                   CLN__STD.NTSCStr(dtrDati.Rows(0).Item("ar_codvar1"))

                        End Select

                    End If

                End If

            End If


            ' Ricavo il tipo gestione delle provv per ogni agente
            strGesAge = CercaCondCommerciali_CercaGestioneAgente(oCondCommerciali)


            ' Ricavo le provv per entrambi gli agenti (sola ricerca uno schiocco)
            dttProvvigioni = CercaCondCommerciali_TrovaDati(oCondCommerciali)

            'per ogni Agente
            For nCiclo = 0 To 1

                'Se con un codice_agente vale 0 passo all'agente successivo
                If (nCiclo = 0 And oCondCommerciali.Input.nCodage1 = 0) _
                        Or (nCiclo = 1 And oCondCommerciali.Input.nCodage2 = 0) _
                Then Continue For

                'Se devo trattare le provvigioni in alternativa alle promozioni...
                If strGesAge(nCiclo) = "T" And Not oApp.oGvar.bScPrconDerogaCliArt Then

                    ' Without the deroga option, a "T" agent never enters the rule chain and uses
                    ' RelScPr alone. Its Boolean result is not checked here, unlike in the
                    ' fallback path below.
                    CercaCondCommerciali_CercaProvvigioni_RelScPr(oCondCommerciali, nCiclo, "")

                    Continue For
                    '-----------------------
                End If

                Select Case oCondCommerciali.Input.strTipoval

                    ' The requested strTipoval picks the first level tried. Any value other than B
                    ' to G, including "A" and blank, starts at type A. Each level returns as soon
                    ' as strTipoval equals its own letter, so any letter limits the search to that
                    ' single level. dttProvvigioni holds rows for both agents, and each level
                    ' filters it by agent in memory.
                    Case "B"
                        CercaCondCommerciali_CercaProvvigioni_EseguiB(oCondCommerciali, _
                                                                                 nCiclo, strGesAge(nCiclo), dttProvvigioni)

                    Case "C"
                        CercaCondCommerciali_CercaProvvigioni_EseguiC(oCondCommerciali, _
                                                                                   nCiclo, strGesAge(nCiclo), dttProvvigioni)

                    Case "D"
                        CercaCondCommerciali_CercaProvvigioni_EseguiD(oCondCommerciali, _
                                                                                   nCiclo, strGesAge(nCiclo), dttProvvigioni)

                    Case "E"
                        CercaCondCommerciali_CercaProvvigioni_EseguiE(oCondCommerciali, _
                                                                                nCiclo, strGesAge(nCiclo), dttProvvigioni)

                    Case "F"
                        CercaCondCommerciali_CercaProvvigioni_EseguiF(oCondCommerciali, _
                                                                                         nCiclo, strGesAge(nCiclo), dttProvvigioni)

                    Case "G"
                        CercaCondCommerciali_CercaProvvigioni_EseguiG(oCondCommerciali, _
                                                                                   nCiclo, strGesAge(nCiclo), dttProvvigioni)
                    Case Else
                        CercaCondCommerciali_CercaProvvigioni_EseguiA(oCondCommerciali, _
                                                                                   nCiclo, strGesAge(nCiclo), dttProvvigioni)

                End Select

                'Se devo trattare le provvigioni in alternativa alle promozioni...
                If strGesAge(nCiclo) = "T" And oApp.oGvar.bScPrconDerogaCliArt Then
                    'Controllo il PR row trovato
                    If nCiclo = 0 Then
                        ' RelScPr is used for agent 1 only as a fallback, when the chain left
                        ' strTipoval at the blank set by the reset. A False result ends the whole
                        ' search with False, and agent 2 is not processed.
                        If oCondCommerciali.OutputProvvAgente1.strTipoval = " " Then
                            If Not CercaCondCommerciali_CercaProvvigioni_RelScPr(oCondCommerciali, nCiclo, "") Then Return False
                        End If
                    Else
                        ' Same fallback for agent 2. A False result here also makes the function
                        ' return False.
                        If oCondCommerciali.OutputProvvAgente2.strTipoval = " " Then
                            If Not CercaCondCommerciali_CercaProvvigioni_RelScPr(oCondCommerciali, nCiclo, "") Then Return False
                        End If
                    End If
                End If

            Next nCiclo

            ' Reached only when no RelScPr fallback returned False. The two early exits above also
            ' return True, with the outputs reset but nothing searched.
            CercaCondCommerciali_CercaProvvigioni = True

        Catch ex As Exception
            ' GestError receives the last SQL built. sSQL starts as "", so a failure before the
            ' article query reports no SQL text.
            Throw New NTSException(CLN__STD.GestError(ex, Me, sSQL, oApp.InfoError))
        Finally
            '---------------------------------
            ' salva delle variabili da ritornare
            With oCondCommerciali
                ' Runs on every exit, including the Return True lines inside the With blocks and
                ' any exception. Input is assigned back from the value saved at entry, after the
                ' steps below have forced nCodpromo, zeroed discounts, replaced agent codes and
                ' replaced the article code.
                .Input = oBackInput
            End With
            ' salva delle variabili da ritornare
            '---------------------------------
        End Try

    End Function

    ''' <summary>
    ''' Ridefinisce i tipi di agenti in "tabcage.tb_agetipodir" percho' tramite questo campo si e' in grado 
    ''' di assegnare lo stesso "oGvarAge" ai due differenti agenti.
    ''' </summary>
    ''' <param name="oCondCommerciali"></param>
    ''' <remarks></remarks>
    Public Overridable Function CercaCondCommerciali_CercaAgenteTipo(ByVal oCondCommerciali As NTSCondCommerciali) As Boolean

        Dim sSQL As String = ""
        Dim dttAgeTipodir As DataTable
        Dim dtrAgente1() As DataRow
        Dim dtrAgente2() As DataRow

        Try


            'Leggo i tipi agenti per gli agenti
            With oCondCommerciali

                ' The IN list always holds both codes, even when one is 0. The Select calls below
                ' pick each agent's row, and a zero agent is skipped.
                sSQL = "SELECT " & _
                            "tb_codcage, " & _
                            "tb_agetipodir " & _
                        "FROM tabcage " & _
                        " WHERE codditt = " & CLN__STD.CStrSQL(.Input.strDitta) & _
                        "   AND tb_codcage IN (" & .Input.nCodage1 & ", " & .Input.nCodage2 & ")"
                dttAgeTipodir = OpenRecordset(sSQL)

                'Se ho trovato i dati degli agenti
                If dttAgeTipodir.Rows.Count > 0 Then
                    'Cerco se l'agente 1 deve essere mascherato
                    If .Input.nCodage1 <> 0 Then
                        ' The code is replaced only when tb_agetipodir is positive. An agent with
                        ' no tabcage row, or with 0 or a negative value, keeps its own code.
                        dtrAgente1 = dttAgeTipodir.Select("tb_codcage = " & .Input.nCodage1)
                        If dtrAgente1.Length > 0 AndAlso CLN__STD.NTSCInt(dtrAgente1(0).Item("tb_agetipodir")) > 0 Then
                            .Input.nCodage1 = CLN__STD.NTSCInt(dtrAgente1(0).Item("tb_agetipodir"))
                        End If
                    End If

                    'Cerco se l'agente 2 deve essere mascherato
                    If .Input.nCodage2 <> 0 Then
                        ' Agent 2 is looked up with its own code, unaffected by any replacement
                        ' already made for agent 1.
                        dtrAgente2 = dttAgeTipodir.Select("tb_codcage = " & .Input.nCodage2)
                        If dtrAgente2.Length > 0 AndAlso CLN__STD.NTSCInt(dtrAgente2(0).Item("tb_agetipodir")) > 0 Then
                            .Input.nCodage2 = CLN__STD.NTSCInt(dtrAgente2(0).Item("tb_agetipodir"))
                        End If
                    End If
                End If

            End With


        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Ricavo i tipi gestioni delle provvigioni per gli agenti.
    ''' </summary>
    ''' <param name="oCondCommerciali"></param>
    ''' <remarks>Array (0 = Agente1; 1 = Agente2)</remarks>
    Public Overridable Function CercaCondCommerciali_CercaGestioneAgente(ByVal oCondCommerciali As NTSCondCommerciali) As String()

        Dim sSQL As String = ""
        Dim dttAgeTipodir As DataTable
        Dim dtrAgente1() As DataRow
        Dim dtrAgente2() As DataRow
        ' The array has three slots, but only 0 (agent 1) and 1 (agent 2) are filled. An agent
        ' with code 0 or no tabcage row leaves its slot Nothing. Nothing matches neither "T" nor
        ' "C", so that agent follows the default chain.
        Dim strTipTab(2) As String

        Try

            'Leggo i tipi agenti per gli agenti
            With oCondCommerciali

                'Filtro sui vari agenti che mi interessano (Agente1 e Agente2)
                sSQL = "SELECT " & _
                            "tb_codcage, " & _
                            "tb_tiptab " & _
                        "FROM tabcage " & _
                        " WHERE tb_codcage IN (" & .Input.nCodage1 & ", " & .Input.nCodage2 & ") " & _
                        "   AND codditt = " & CLN__STD.CStrSQL(.Input.strDitta)
                dttAgeTipodir = OpenRecordset(sSQL)

                'Se ho trovato i dati degli agenti
                If dttAgeTipodir.Rows.Count > 0 Then

                    'Cerco se la gestione provv. dell'agente 1 solo se ho figura 1 valida
                    If .Input.nCodage1 <> 0 Then
                        dtrAgente1 = dttAgeTipodir.Select("tb_codcage = " & .Input.nCodage1)
                        If dtrAgente1.Length > 0 Then
                            strTipTab(0) = CLN__STD.NTSCStr(dtrAgente1(0).Item("tb_tiptab"))
                        End If
                    End If

                    'Cerco se la gestione provv. dell'agente 2 solo se ho figura 1 valida
                    If .Input.nCodage2 <> 0 Then
                        dtrAgente2 = dttAgeTipodir.Select("tb_codcage = " & .Input.nCodage2)
                        If dtrAgente2.Length > 0 Then
                            strTipTab(1) = CLN__STD.NTSCStr(dtrAgente2(0).Item("tb_tiptab"))
                        End If
                    End If

                End If

            End With


        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, sSQL, oApp.InfoError))
        End Try

        ' Outside the Try: when the query fails the Catch rethrows, so the array is returned only
        ' after a completed lookup.
        Return strTipTab

    End Function
	
	
    ''' <summary>
    ''' SW OFF sono nel Tipo A.
    ''' </summary>
    ''' <param name="oCondCommerciali"></param>
    ''' <param name="lPos"></param>
    ''' <param name="strTipo"></param>
    ''' <param name="dttProvvigioni"></param>
    ''' <remarks></remarks>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_EseguiA(ByVal oCondCommerciali As NTSCondCommerciali, _
                    ByVal lPos As Integer, _
                    ByVal strTipo As String, _
                    ByVal dttProvvigioni As DataTable) As Boolean


        Dim dtrDati() As DataRow
        Dim nCodage As Integer
        Dim sSQL As String = ""
        Dim strRitPer As String = ""


        Try

            ' imposto l'agente corrente
            nCodage = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)


            With oCondCommerciali

                'Se il profilo applicativo indica che devo trattare tipo A
                If oApp.oGvar.strTrattaPrA <> "N" _
                    And .Input.lConto <> 0 _
                    And .Input.strCodart.Trim <> "" Then

                    'Cerco 
                    dtrDati = dttProvvigioni.Select("(per_codcage = " & nCodage & " OR per_codcage = 0) " & _
                                                    " AND per_codart = " & CLN__STD.CStrSQL(.Input.strCodart) & _
                                                        " AND per_conto = " & .Input.lConto & _
                                                        " AND (per_coddest = 0 OR per_coddest = " & .Input.lDestdiv & ")" & _
                                                        " AND per_datagg <= " & CLN__STD.CDataSQL(.Input.dtDatdoc) & _
                                                        " AND per_datscad >= " & CLN__STD.CDataSQL(.Input.dtDatdoc) & _
                                                        " AND codditt = " & CLN__STD.CStrSQL(.Input.strDitta) & _
                                                    "", "per_codcage DESC, per_codtpro DESC, per_coddest DESC, per_datagg DESC")

                    ' Row 0 wins because of the sort. A positive agent code sorts before the
                    ' generic code 0, then a nonzero per_codtpro before none, then a specific
                    ' destination before 0, then the latest per_datagg. Because agent comes first,
                    ' for agent 7 a row (agent 7, dest 0) beats a row (agent 0, dest 5). Type A
                    ' alone also requires per_datagg <= document date <= per_datscad.
                    If dtrDati.Length > 0 Then
                        CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(oCondCommerciali, lPos, dtrDati(0), "A")
                        strRitPer = "A"
                    End If

                End If

                ' When type A was requested, the search ends here even without a match, and the
                ' outputs stay as reset.
                If .Input.strTipoval = "A" Then Return True


                'se ho trovato dati non continuo la ricerca 'tanto piu' specifica (come il tipo D)
                If strRitPer = "A" Then Return True

                '-----------------------

                If strTipo = "C" Then
                    ' The fallback order depends on the agent's gestione. With "C" the chain is A,
                    ' C, B, D, F; with anything else it is A, B, C, D, E. A level calls the next
                    ' one only when it matched nothing and was not the requested type. The result
                    ' is then the result of the deeper level.
                    CercaCondCommerciali_CercaProvvigioni_EseguiA = CercaCondCommerciali_CercaProvvigioni_EseguiC(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                Else
                    CercaCondCommerciali_CercaProvvigioni_EseguiA = CercaCondCommerciali_CercaProvvigioni_EseguiB(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, sSQL, oApp.InfoError))
        End Try


    End Function
	
    ''' <summary>
    ''' SW Sono nel tipo B o nel tipo A se strTipo 'C OFF.
    ''' </summary>
    ''' <param name="oCondCommerciali"></param>
    ''' <param name="lPos"></param>
    ''' <param name="strTipo"></param>
    ''' <remarks></remarks>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_EseguiB(ByVal oCondCommerciali As NTSCondCommerciali, _
                            ByVal lPos As Integer, _
                            ByVal strTipo As String, _
                            ByVal dttProvvigioni As DataTable) As Boolean

        Dim dtrDati() As DataRow
        Dim nCodage As Integer
        Dim sSQL As String = ""
        Dim strRitPer As String = ""


        Try

            ' imposto l'agente corrente
            nCodage = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)


            With oCondCommerciali

                'Se il profilo applicativo indica che devo trattare tipo B
                If oApp.oGvar.strTrattaPrB <> "N" _
                    And .Input.nClpran <> 0 _
                    And .Input.strCodart.Trim <> "" Then

                    'Cerco
                    dtrDati = dttProvvigioni.Select("(per_codcage = " & nCodage & " OR per_codcage = 0)" & _
                                                    " AND per_codart = " & CLN__STD.CStrSQL(.Input.strCodart) & _
                                                    " AND per_clpran = " & .Input.nClpran & _
                                                    " AND per_conto = 0 " & _
                                                    "", "per_codcage DESC, per_codtpro DESC, per_datagg DESC")

                    ' per_conto = 0 keeps customer-specific rows out of type B. Destination is
                    ' neither filtered nor sorted at this level.
                    If dtrDati.Length > 0 Then
                        CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(oCondCommerciali, lPos, dtrDati(0), "B")
                        strRitPer = "B"
                    End If

                End If


                If .Input.strTipoval = "B" Then Return True


                'se ho trovato dati non continuo la ricerca 'tanto piu' specifica (come il tipo D)
                If strRitPer = "B" Then Return True

                '-----------------------

                If strTipo = "C" Then
                    CercaCondCommerciali_CercaProvvigioni_EseguiB = CercaCondCommerciali_CercaProvvigioni_EseguiD(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                Else
                    CercaCondCommerciali_CercaProvvigioni_EseguiB = CercaCondCommerciali_CercaProvvigioni_EseguiC(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                End If
            End With

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, sSQL, oApp.InfoError))
        End Try

    End Function
	
	
    ''' <summary>
    ''' Routine che ricava la provvigione da utilizzare con il Tipo C.
    ''' </summary>
    ''' <param name="oCondCommerciali"></param>
    ''' <param name="lPos"></param>
    ''' <param name="strTipo"></param>
    ''' <param name="dttProvvigioni"></param>
    ''' <remarks></remarks>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_EseguiC(ByVal oCondCommerciali As NTSCondCommerciali, _
                    ByVal lPos As Integer, _
                    ByVal strTipo As String, _
                    ByVal dttProvvigioni As DataTable) As Boolean

        Dim dtrDati() As DataRow
        Dim nCodage As Integer
        Dim sSQL As String = ""
        Dim strRitPer As String = ""


        Try

            ' imposto l'agente corrente
            nCodage = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)


            With oCondCommerciali

                'Se il profilo applicativo indica che devo trattare tipo C
                If oApp.oGvar.strTrattaPrC <> "N" And .Input.nClprar <> 0 And .Input.lConto <> 0 Then

                    'Cerco
                    dtrDati = dttProvvigioni.Select("(per_codcage = " & nCodage & " OR per_codcage = 0)" & _
                                                    " AND per_codart = ' ' " & _
                                                        " AND per_clprar = " & .Input.nClprar & _
                                                        " AND per_conto = " & .Input.lConto & _
                                                        " AND (per_coddest = 0 OR per_coddest = " & .Input.lDestdiv & ")" & _
                                                    "", " per_codcage DESC, per_codtpro DESC, per_coddest DESC, per_datagg DESC")


                    ' Only rows with a blank per_codart qualify, so article-specific rows never
                    ' match as type C. As in type A, a row for the document's destination outranks
                    ' one with per_coddest 0.
                    If dtrDati.Length > 0 Then
                        CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(oCondCommerciali, lPos, dtrDati(0), "C")
                        strRitPer = "C"
                    End If

                End If


                If .Input.strTipoval = "C" Then Return True


                'se ho trovato dati non continuo la ricerca 'tanto piu' specifica (come il tipo D)
                If strRitPer = "C" Then Return True

                '-----------------------

                If strTipo = "C" Then
                    CercaCondCommerciali_CercaProvvigioni_EseguiC = CercaCondCommerciali_CercaProvvigioni_EseguiB(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                Else
                    CercaCondCommerciali_CercaProvvigioni_EseguiC = CercaCondCommerciali_CercaProvvigioni_EseguiD(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, sSQL, oApp.InfoError))
        End Try

    End Function
	
    ''' <summary>
    ''' Routine che ricerco la provvigione da usare con il Tipo D.
    ''' </summary>
    ''' <param name="oCondCommerciali"></param>
    ''' <param name="lPos"></param>
    ''' <param name="strTipo"></param>
    ''' <param name="dttProvvigioni"></param>
    ''' <remarks></remarks>
    Public Overridable Function CercaCondCommerciali_CercaProvvigioni_EseguiD(ByVal oCondCommerciali As NTSCondCommerciali, _
                    ByVal lPos As Integer, _
                    ByVal strTipo As String, _
                    ByVal dttProvvigioni As DataTable) As Boolean

        Dim dtrDati() As DataRow
        Dim nCodage As Integer
        Dim sSQL As String = ""
        Dim strRitPer As String = ""


        Try

            ' imposto l'agente corrente
            nCodage = CercaCondCommerciali_CercaProvvigioni_RitornaAgenteCorrente(oCondCommerciali, lPos)


            With oCondCommerciali


                'Se il profilo applicativo indica che devo trattare tipo D
                If oApp.oGvar.strTrattaPrD <> "N" And .Input.nClprar <> 0 And .Input.nClpran <> 0 Then

                    'Cerco
                    dtrDati = dttProvvigioni.Select("(per_codcage = " & nCodage & " OR per_codcage = 0)" & _
                                                    " AND per_codart = ' ' " & _
                                                        " AND per_clprar = " & .Input.nClprar & _
                                                        " AND per_clpran = " & .Input.nClpran & _
                                                        " AND per_conto = 0" & _
                                                        "", "per_codcage DESC, per_codtpro DESC, per_datagg DESC")


                    ' Type D needs a blank per_codart and per_conto 0, so only class-to-class rows
                    ' match, with no article and no customer.
                    If dtrDati.Length > 0 Then
                        CercaCondCommerciali_CercaProvvigioni_ImpostaValoriRitorno(oCondCommerciali, lPos, dtrDati(0), "D")
                        strRitPer = "D"
                    End If

                End If


                If .Input.strTipoval = "D" Then Return True


                'se ho trovato dati non continuo la ricerca 'tanto piu' specifica (come il tipo D)
                If strRitPer = "D" Then Return True

                '-----------------------

                If strTipo = "C" Then
                    CercaCondCommerciali_CercaProvvigioni_EseguiD = CercaCondCommerciali_CercaProvvigioni_EseguiF(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                Else
                    CercaCondCommerciali_CercaProvvigioni_EseguiD = CercaCondCommerciali_CercaProvvigioni_EseguiE(oCondCommerciali, _
                                                                                 lPos, strTipo, dttProvvigioni)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, sSQL, oApp.InfoError))
        End Try

    End Function



End Class
