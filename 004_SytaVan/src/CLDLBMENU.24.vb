' Builds the filter part of a generic query from the rows of the DWFILT table, writing the pieces
' into named entries of the dttPar table instead of returning them. QueryGenericaWhere walks the
' filters sorted by dimension code and looks each dimension up in TABDIME for the current
' scenario. Measures of group 5 become aggregate conditions in strStringaHaving, and every other
' dimension becomes a condition in strWHERE2. Filters on article classification levels also add a
' LEFT JOIN to the article join strings. Consecutive filters on the same dimension are merged into
' one parenthesised group, which depends on the sort order and on the shared iCurrentDimension
' state.
Imports System.Data.OleDb
Imports SytaVan.CLN__STD

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

#Region " Classi "
    ''' <summary>
    ''' Returns True once every filter row has been turned into SQL text. The real output is what it
    ''' leaves in dttPar: strWHERE2, strStringaHaving, and the join strings
    ''' (strSQLANAGRA/strSQLONANAGRA or strSQLARTICO/strSQLONARTICO). Any exception leaves as
    ''' NTSException.
    ''' </summary>
    Public Overridable Function QueryGenericaWhere(ByVal dsAggiorna As DataSet, ByRef dttPar As DataTable) As Boolean

        Dim drFilt() As DataRow
        Dim drDime() As DataRow

        Dim iLoop As Integer
        ' Dimension code of the previous filter row. It starts at 0, so the first real dimension
        ' code always opens a new group. Each row compares its own code with this value to decide
        ' whether to extend the previous group or start a new one.
        Dim iCurrentDimension As Integer
        ' tb_gruppo of the current dimension: 5 routes the condition into HAVING, any other value
        ' into WHERE.
        Dim iGruppoDim As Integer
        ' Set when a WHERE condition continues the previous dimension's group, so that group is
        ' closed, with its NULL alternatives, after the condition is built.
        Dim bOkRowDim As Boolean
        Dim strWHERE As String = ""
        Dim strData As String = ""
        Dim strNULL As String = ""
        Dim strStringaCondNulla As String = ""
        Dim strCond As String = ""
        Dim strCampo As String = ""
        Dim strStringaWhereHaving As String = ""

        Try

            ''pulisco stringa where2 e aggiungi "AND ("
            ScrividttPar(dttPar, "strWHERE2", "")

            ''Costruisco la Query generica
            strWHERE = ""
            iCurrentDimension = 0
            bOkRowDim = False

            ' The having text starts as the bare keyword. Later steps compare it with exactly "
            ' HAVING " to know that no condition has been added yet, so this value must match
            ' those comparisons character for character.
            ScrividttPar(dttPar, "strStringaHaving", " HAVING ")


            ''se esiste filtro per cod di liv1 forzo inutilmente il nome sulla join
            drFilt = dsAggiorna.Tables("DWFILT").Select("", "fi_coddimd")

            ' Rows are sorted by fi_coddimd, so filters on the same dimension arrive one after
            ' another. The grouping logic below compares each row only with the previous one and
            ' relies on this order.
            For iLoop = 0 To drFilt.Length - 1
                ' A level 1 classification filter needs its view joined. Scenarios 9 and 10 extend
                ' the ANAGRA strings and every other scenario extends the ARTICO strings. An
                ' opening parenthesis goes in front of the FROM text, and the LEFT JOIN appended
                ' to the ON text ends with the matching closing one. The Contains test keeps the
                ' join from being added twice when several filters use the same level. Both tests
                ' read the ON text before it changes, so they fire together.
                If NTSCStr(drFilt(iLoop).Item("fi_alias")) = "Classificazione_art_liv1" Then
                    Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                        Case 9, 10
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla1") Then
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla1") Then
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla1 ON artico.ar_codart = busvw_artico_cla1.ar_codart AND artico.codditt = busvw_artico_cla1.codditt)")
                            End If
                        Case Else
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla1") Then
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla1") Then
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla1 ON artico.ar_codart = busvw_artico_cla1.ar_codart AND artico.codditt = busvw_artico_cla1.codditt)")
                            End If
                    End Select
                End If
                ' Same join handling as level 1, here for busvw_artico_cla2.
                If NTSCStr(drFilt(iLoop).Item("fi_alias")) = "Classificazione_art_liv2" Then
                    Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                        Case 9, 10
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla2") Then
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla2") Then
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla2 ON artico.ar_codart = busvw_artico_cla2.ar_codart AND artico.codditt = busvw_artico_cla2.codditt)")
                            End If
                        Case Else
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla2") Then
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla2") Then
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla2 ON artico.ar_codart = busvw_artico_cla2.ar_codart AND artico.codditt = busvw_artico_cla2.codditt)")
                            End If
                    End Select
                End If
                ' Same join handling, for busvw_artico_cla3.
                If NTSCStr(drFilt(iLoop).Item("fi_alias")) = "Classificazione_art_liv3" Then
                    Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                        Case 9, 10
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla3") Then
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla3") Then
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla3 ON artico.ar_codart = busvw_artico_cla3.ar_codart AND artico.codditt = busvw_artico_cla3.codditt)")
                            End If
                        Case Else
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla3") Then
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla3") Then
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla3 ON artico.ar_codart = busvw_artico_cla3.ar_codart AND artico.codditt = busvw_artico_cla3.codditt)")
                            End If
                    End Select
                End If
                ' Same join handling, for busvw_artico_cla4.
                If NTSCStr(drFilt(iLoop).Item("fi_alias")) = "Classificazione_art_liv4" Then
                    Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                        Case 9, 10
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla4") Then
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla4") Then
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla4 ON artico.ar_codart = busvw_artico_cla4.ar_codart AND artico.codditt = busvw_artico_cla4.codditt)")
                            End If
                        Case Else
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla4") Then
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla4") Then
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla4 ON artico.ar_codart = busvw_artico_cla4.ar_codart AND artico.codditt = busvw_artico_cla4.codditt)")
                            End If
                    End Select
                End If
                ' Same join handling, for busvw_artico_cla5.
                If NTSCStr(drFilt(iLoop).Item("fi_alias")) = "Classificazione_art_liv5" Then
                    Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                        Case 9, 10
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla5") Then
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONANAGRA").Contains("busvw_artico_cla5") Then
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla5 ON artico.ar_codart = busvw_artico_cla5.ar_codart AND artico.codditt = busvw_artico_cla5.codditt)")
                            End If
                        Case Else
                            '   Se c'è una clausola ON metterla tra parentesi
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla5") Then
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                            End If
                            If Not LeggidttPar(dttPar, "strSQLONARTICO").Contains("busvw_artico_cla5") Then
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla5 ON artico.ar_codart = busvw_artico_cla5.ar_codart AND artico.codditt = busvw_artico_cla5.codditt)")
                            End If
                    End Select
                End If

                ' With fi_not = S, the stored operator is replaced by its logical opposite. The
                ' match is on the exact spaced text, so " > " becomes " <= " and " Compreso "
                ' becomes a NOT BETWEEN.
                If NTSCStr(drFilt(iLoop).Item("fi_not")) = "S" Then 'if fi_not = "S"
                    Select Case NTSCStr(drFilt(iLoop).Item("fi_tipocond"))

                        Case " = " : strCond = " <> "
                        Case " <> " : strCond = " = "
                        Case " > " : strCond = " <= "
                        Case " < " : strCond = " >= "
                        Case " >= " : strCond = " < "
                        Case " <= " : strCond = " > "
                        Case " Like " : strCond = " Not Like "
                        Case " Compreso " : strCond = " Not Between"
                    End Select
                Else
                    ' Without negation, Compreso means a range and becomes BETWEEN. Plain
                    ' comparison operators and LIKE pass through with their original spacing. Any
                    ' other value raises ArgumentException, which the Catch below wraps.
                    If Trim(NTSCStr(drFilt(iLoop).Item("fi_tipocond"))) = "Compreso" Then
                        strCond = "Between"
                    Else
                        Select Case Trim(NTSCStr(drFilt(iLoop).Item("fi_tipocond"))).ToUpper
                            Case "=", "<>", ">", "<", ">=", "<=", "LIKE"
                                strCond = NTSCStr(drFilt(iLoop).Item("fi_tipocond"))
                            Case Else
                                Throw New ArgumentException("fi_tipocond: " & NTSCStr(drFilt(iLoop).Item("fi_tipocond")))
                        End Select
                    End If
                End If

                'recupeo informaziono del cmpo (se è raggruppamento o normale)
                drDime = dsAggiorna.Tables("TABDIME").Select("tb_coddimd = " & NTSCStr(drFilt(iLoop).Item("fi_coddimd")) & " AND tb_scenario = " & LeggidttPar(dttPar, "nTipoScenario"))
                ' The dimension row is looked up by dimension code and current scenario. If none
                ' exists, the filter adds nothing to WHERE or HAVING, although a classification
                ' join may already have been added above.
                If drDime.Length > 0 Then
                    iGruppoDim = NTSCInt(drDime(0).Item("tb_gruppo"))

                    'se non sono nel gruppo Data(misure da data magazzino)
                    If iGruppoDim = 5 Then
                        ' Group 5 conditions compare the SUM of the dimension field and go into
                        ' HAVING. strNULL is cleared so the NULL part appended when the term is
                        ' stored stays empty for them.
                        strNULL = ""
                        ' A repeated dimension is joined with OR, so any listed value matches.
                        ' "<>" uses AND instead, so every listed value is excluded. For example,
                        ' two "= " filters with 10 and 20 give ( SUM (f) = 10 OR SUM (f) = 20 ).
                        If iCurrentDimension = NTSCInt(drFilt(iLoop).Item("fi_coddimd")) Then
                            If LeggidttPar(dttPar, "strStringaHaving") = " HAVING " Then
                                strWHERE = " ( SUM ("
                            Else
                                ' To extend the previous group, the last two characters (the ") "
                                ' of the " ) " that closed it) are cut off, so the new OR/AND term
                                ' lands inside the same parenthesis. That parenthesis is closed
                                ' again when this condition is appended. For example, " HAVING  (
                                ' SUM (f) = 10 ) " becomes " HAVING  ( SUM (f) = 10 ".
                                ScrividttPar(dttPar, "strStringaHaving", Left(LeggidttPar(dttPar, "strStringaHaving"), Len(LeggidttPar(dttPar, "strStringaHaving")) - 2))
                                If Trim(strCond) <> "<>" Then
                                    strWHERE = " OR SUM ("
                                Else
                                    strWHERE = " AND SUM ("
                                End If
                            End If

                        Else
                            ' A new dimension opens its own parenthesis. Only the first condition
                            ' after the bare HAVING keyword omits the leading AND.
                            If LeggidttPar(dttPar, "strStringaHaving") = " HAVING " Then
                                strWHERE = " ( SUM ("
                            Else
                                strWHERE = " AND ( SUM ("
                            End If
                        End If

                        ' LIKE values have single quotes doubled and are wrapped in % on both
                        ' sides unless bLikeNonOttimistico is set, so ab becomes '%ab%'.
                        If Trim(strCond) = "Like" Or Trim(strCond) = "Not Like" Then
                            strStringaWhereHaving = strWHERE & NTSCStr(drDime(0).Item("tb_fieldname")) _
                                                    & ") " & strCond & " '" _
                                                    & NTSCStr(IIf(LeggidttPar(dttPar, "bLikeNonOttimistico") = False, "%", "")) _
                                                    & Replace(NTSCStr(drFilt(iLoop).Item("fi_val1")), "'", "''") _
                                                    & NTSCStr(IIf(LeggidttPar(dttPar, "bLikeNonOttimistico") = False, "%", "")) & "'"
                        Else

                            ' Other operators format the value by tb_tipo: N through CDblSQL; D
                            ' converted with ConvertiInData and then CDataSQL; anything else
                            ' through CStrSQL.
                            If NTSCStr(drDime(0).Item("tb_tipo")) = "N" Then
                                strStringaWhereHaving = strWHERE & NTSCStr(drDime(0).Item("tb_fieldname")) & ") " & strCond & " " & CDblSQL(NTSCStr(drFilt(iLoop).Item("fi_val1")))
                            Else
                                If NTSCStr(drDime(0).Item("tb_tipo")) = "D" Then
                                    strData = ConvertiInData(dttPar, NTSCStr(drFilt(iLoop).Item("fi_val1")), "")
                                    strStringaWhereHaving = strWHERE & NTSCStr(drDime(0).Item("tb_fieldname")) & ") " & strCond & " " & CDataSQL(strData)
                                Else
                                    strStringaWhereHaving = strWHERE & NTSCStr(drDime(0).Item("tb_fieldname")) & ") " & strCond & " " & CStrSQL(NTSCStr(drFilt(iLoop).Item("fi_val1")))
                                End If
                            End If

                            ' A range appends the upper bound from fi_val2, formatted the same
                            ' way, giving SUM (f) BETWEEN v1 AND v2.
                            If Trim(strCond) = "Between" Or Trim(strCond) = "Not Between" Then
                                If NTSCStr(drDime(0).Item("tb_tipo")) = "N" Then
                                    strStringaWhereHaving = strStringaWhereHaving & " AND " & CDblSQL(NTSCStr(drFilt(iLoop).Item("fi_val2")))
                                Else
                                    If NTSCStr(drDime(0).Item("tb_tipo")) = "D" Then
                                        strData = ConvertiInData(dttPar, NTSCStr(drFilt(iLoop).Item("fi_val2")), "")
                                        strStringaWhereHaving = strStringaWhereHaving & " AND " & CDataSQL(strData)
                                    Else
                                        strStringaWhereHaving = strStringaWhereHaving & " AND " & CStrSQL(NTSCStr(drFilt(iLoop).Item("fi_val2")))
                                    End If
                                End If
                            End If
                        End If


                        ' Recorded so the next row can tell whether it continues this dimension.
                        iCurrentDimension = NTSCInt(drFilt(iLoop).Item("fi_coddimd"))

                        ''non sono nel gruppo solo data 
                    Else
                        ' On the WHERE side, a repeat of the previous dimension reopens its group
                        ' by removing the final ") " and joins with OR, or with AND when the
                        ' operator is <>. For example, with field f and values A then B, " AND (f
                        ' = 'A' ) " is cut to " AND (f = 'A' ", and the second row adds " OR f =
                        ' 'B' ) ".
                        If iCurrentDimension = NTSCInt(drFilt(iLoop).Item("fi_coddimd")) Then
                            If Len(LeggidttPar(dttPar, "strWHERE2")) > 0 Then
                                ScrividttPar(dttPar, "strWHERE2", Left(LeggidttPar(dttPar, "strWHERE2"), Len(LeggidttPar(dttPar, "strWHERE2")) - 2))
                            End If
                            If Trim(strCond) = "<>" Then
                                strWHERE = " AND "
                            Else
                                strWHERE = " OR "
                            End If
                        Else
                            ' A new dimension first closes any earlier text that does not already
                            ' end in ")". It then opens its own group with " AND (", so different
                            ' dimensions are always ANDed together.
                            If Not (Trim(Right(LeggidttPar(dttPar, "strWHERE2"), 3)) = ")") Then
                                If Not (LeggidttPar(dttPar, "strWHERE2") = "") Then
                                    AccodadttPar(dttPar, "strWHERE2", " ) ")
                                End If
                            End If
                            strWHERE = " AND ("
                        End If

            'Fine condizioni where gruppo per ognuna condiz. da applicare in in rapporto alla dimens e gruppo
                        If Trim(strCond) = "Like" Or Trim(strCond) = "Not Like" Then
                            strCampo = NTSCStr(drDime(0).Item("tb_fieldname"))

                            ' For a string dimension with both a description field and a combo
                            ' state, xx_valcombo chooses what LIKE searches. C keeps the code
                            ' field, D switches to the description field, and any other non-empty
                            ' value searches both. In that last case strCampo already holds "(code
                            ' LIKE '%v%' OR desc", and the common step below completes it with the
                            ' description test.
                            If (NTSCStr(drDime(0).Item("tb_tipo")) = "S" And Not drDime(0).Item("tb_fieldnamd").Equals(DBNull.Value) And Not drDime(0).Item("xx_valcombo").Equals(DBNull.Value)) Then
                                ''02/04/2012  gestione caso in cui si vuole cercare sia a valore che a descrizione con like
                                '  Nuovo stato del combo xx_valcombo(E = Codice/Descrizione)
                                If Not NTSCStr(drDime(0).Item("tb_fieldnamd")).Trim = "" And Not NTSCStr(drDime(0).Item("xx_valcombo")).Trim = "" Then
                                    If NTSCStr(drDime(0).Item("xx_valcombo")).ToUpper <> "C" Then

                                        'Nuovo stato del combo xx_valcombo(D = Descrizione)
                                        If NTSCStr(drDime(0).Item("xx_valcombo")).ToUpper = "D" Then
                                            strCampo = NTSCStr(drDime(0).Item("tb_fieldnamd"))
                                        Else
                                            strCampo = "(" & strCampo & " " & strCond & " '" _
                                                        & NTSCStr(IIf(LeggidttPar(dttPar, "bLikeNonOttimistico") = False, "%", "")) _
                                                        & Replace(NTSCStr(drFilt(iLoop).Item("fi_val1")), "'", "''") _
                                                        & NTSCStr(IIf(LeggidttPar(dttPar, "bLikeNonOttimistico") = False, "%", "")) & "' OR "
                                            strCampo = strCampo & NTSCStr(drDime(0).Item("tb_fieldnamd"))
                                        End If
                                    End If
                                End If
                            End If

                            ' Builds the LIKE term on strCampo. With both fields and value ab,
                            ' this yields roughly " AND ((code Like '%ab%' OR desc Like '%ab%'".
                            strStringaCondNulla = strWHERE & strCampo & " " & strCond & " '" _
                                        & NTSCStr(IIf(LeggidttPar(dttPar, "bLikeNonOttimistico") = False, "%", "")) _
                                        & Replace(NTSCStr(drFilt(iLoop).Item("fi_val1")), "'", "''") _
                                        & NTSCStr(IIf(LeggidttPar(dttPar, "bLikeNonOttimistico") = False, "%", "")) & "'"

                            ' States E and F close the extra parenthesis opened inside strCampo.
                            If NTSCStr(drDime(0).Item("xx_valcombo")).ToUpper = "E" Or NTSCStr(drDime(0).Item("xx_valcombo")).ToUpper = "F" Then
                                strStringaCondNulla = strStringaCondNulla & ") "
                            End If
                        Else
                            ' Non-LIKE conditions format fi_val1 by tb_tipo as in the HAVING
                            ' branch, but without SUM. For BETWEEN ranges they add fi_val2 as the
                            ' upper bound.
                            If NTSCStr(drDime(0).Item("tb_tipo")) = "N" Then
                                strStringaCondNulla = strWHERE & NTSCStr(drDime(0).Item("tb_fieldname")) & " " & strCond & " " & CDblSQL(NTSCStr(drFilt(iLoop).Item("fi_val1")))
                            Else
                                If NTSCStr(drDime(0).Item("tb_tipo")) = "D" Then
                                    strData = ConvertiInData(dttPar, NTSCStr(drFilt(iLoop).Item("fi_val1")), "")
                                    strStringaCondNulla = strWHERE & NTSCStr(drDime(0).Item("tb_fieldname")) & " " & strCond & " " & CDataSQL(strData)
                                Else
                                    strStringaCondNulla = strWHERE & NTSCStr(drDime(0).Item("tb_fieldname")) & " " & strCond & " " & CStrSQL(NTSCStr(drFilt(iLoop).Item("fi_val1")))
                                End If
                            End If

                            If Trim(strCond) = "Between" Or Trim(strCond) = "Not Between" Then
                                If NTSCStr(drDime(0).Item("tb_tipo")) = "N" Then
                                    strStringaCondNulla = strStringaCondNulla & " AND " & CDblSQL(NTSCStr(drFilt(iLoop).Item("fi_val2")))
                                Else
                                    If NTSCStr(drDime(0).Item("tb_tipo")) = "D" Then
                                        strData = ConvertiInData(dttPar, NTSCStr(drFilt(iLoop).Item("fi_val2")), "")
                                        strStringaCondNulla = strStringaCondNulla & " AND " & CDataSQL(strData)
                                    Else
                                        strStringaCondNulla = strStringaCondNulla & " AND " & CStrSQL(NTSCStr(drFilt(iLoop).Item("fi_val2")))
                                    End If
                                End If
                            End If
                        End If

                        ' A repeated dimension leaves the group open and sets bOkRowDim so the
                        ' group is closed below. A first occurrence closes its group at once, so a
                        ' single filter yields a complete " AND (...) " term.
                        If iCurrentDimension = NTSCInt(drFilt(iLoop).Item("fi_coddimd")) Then
                            bOkRowDim = True
                        Else
                            strStringaCondNulla = strStringaCondNulla & " ) "
                        End If

                        iCurrentDimension = NTSCInt(drFilt(iLoop).Item("fi_coddimd"))

                        'Condizioni per assegnare o no il vero null alla stringa dei val null 
                        'la false(N) è stata messa per inserire Prov per Prodotto 
                        'se false(N) il valore nullo non viene inserito

                        If NTSCStr(drFilt(iLoop).Item("fi_null")) = "S" Then
                            ' With fi_null = S, NULL and empty-string values of the field also
                            ' satisfy the group, through OR terms added before the closing
                            ' parenthesis.
                            strNULL = " OR (" & NTSCStr(drDime(0).Item("tb_fieldname")) & " IS NULL" _
                                        & ") OR (" & NTSCStr(drDime(0).Item("tb_fieldname")) & " = '' ) "
                        Else
                            strNULL = ""
                        End If
                    End If

                    'se è l'ultima condizione che analizzo e se è stata precedentemente aperta una parentesi
                    If bOkRowDim Then
                        'Modificati 05/02/2008
                        If iGruppoDim = 5 Then
                            strStringaCondNulla = strStringaCondNulla & " ) "
                        Else
                            ' On the WHERE side, the NULL alternatives are placed inside the group
                            ' being closed, so they are ORed with the listed values rather than
                            ' ANDed with other dimensions.
                            strStringaCondNulla = strStringaCondNulla & strNULL & " ) "
                        End If
                        ' Cleared so the next row starts with no pending close.
                        bOkRowDim = False
                    Else
                        If iGruppoDim = 5 Then
                            strStringaCondNulla = strStringaCondNulla & strNULL
                        End If
                    End If

                    ' Each row feeds only one of the two texts: group 5 appends its HAVING term
                    ' closed with " ) ", and every other group appends its WHERE term.
                    If iGruppoDim = 5 Then
                        AccodadttPar(dttPar, "strStringaHaving", strStringaWhereHaving & strNULL & " ) ")
                    Else
                        AccodadttPar(dttPar, "strWHERE2", strStringaCondNulla)
                    End If
                End If
            Next

            ' Reached after all rows. With no filter rows, strWHERE2 stays empty and
            ' strStringaHaving stays " HAVING ".
            Return True
        Catch ex As Exception
            ' Every error, including the ArgumentException for an unknown operator, goes through
            ' GestError and is rethrown as NTSException.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

End Class
