' Turns the dimension rows of a DataSet into SQL Server query fragments and keeps them as named
' text entries in the parameter table dttPar, which is read through LeggidttPar and written
' through ScrividttPar and AccodadttPar. The scenario number in nTipoScenario picks three things:
' the starting FROM text, the column expressions, and the chain each LEFT JOIN is added to. For
' every chosen dimension the code first extends the select list, GROUP BY and ORDER BY texts. It
' then adds any join tied to the alias and calls the hook RidefinisciQuery_. After the loop come
' the scenario 1 movement joins, the RidefinisciQueryAggiungiJoin hook and the trimming of
' trailing separators.
Option Strict Off
Option Explicit On

Imports SytaVan.CLN__STD
Imports SytaVan.CLN_DATI
Imports System.Data.SqlClient
Imports MSScriptControl
Imports SytaVan.CLN_UTIL

Partial Public Class CLDLBMENU
	Inherits CLD__BASE

    ''' <summary>
    ''' Returns True when the select list in strStringa ends up non-empty and False otherwise; every
    ''' other result is left as text entries in dttPar. dsAggiorna must contain the table TABDIME,
    ''' and also DWSELECT as soon as a combo dimension is met. dttPar is expected to hold
    ''' nTipoScenario and bCellDblClick, plus strDitta and lCoddwim for combo dimensions. Existing
    ''' entries such as strStringa or strSQLONANAGRA are extended, not cleared, so the caller
    ''' decides what they hold on entry. Any exception raised inside is rethrown as an NTSException.
    ''' </summary>
    Public Overridable Function QueryGenerica(ByVal dsAggiorna As DataSet, ByRef dttPar As DataTable) As Boolean
        ' Per-call guards. BLotti stops the analotti join from being added twice when both Lotto
        ' and Lotto_alfanum are chosen. bSCAnaext stops the anagca join from repeating for the
        ' three cost-account aliases that share it.
        Dim BLotti As Boolean, bSCAnaext As Boolean
        ' Holds tb_tipo of the current row. S and D take the string form of the
        ' code-plus-description expressions and N and Q the numeric form. Any other value adds no
        ' select column in the E, F and last display modes, only the ORDER BY entry.
        Dim sTipoDimensione As String
        ' DatiTabdime holds the chosen TABDIME rows in display order. DatiDWSELECT holds the
        ' DWSELECT rows that tell a combo dimension how to show its value, and only the first of
        ' them is ever read.
        Dim IndexTabdime As Integer, DatiDWSELECT() As DataRow, DatiTabdime() As DataRow, TabdimeRow As DataRow
        ' Stays empty and is only handed to GestError in the Catch block.
        Dim sNomeFunzione As String = ""

        Try
            ' Both guards are reset at the start of every call, so duplicates are only suppressed
            ' within one call. This differs from bCractOpp further down, which lives in dttPar.
            BLotti = False
            bSCAnaext = False

            '********* TABELLA DATI *****
            If LeggidttPar(dttPar, "bCellDblClick") = "-1" Then
                ' A double-click request, marked by the text "-1", takes every dimension of the
                ' scenario whatever its selection flag. Group 5 is excluded either way. Sorting by
                ' xx_order and then tb_coddimd fixes the order of the select columns and of the
                ' GROUP BY and ORDER BY entries, since each row appends its text in turn. The
                ' scenario value is pasted into the filter as text, so it must be a number for the
                ' filter expression to parse.
                DatiTabdime = dsAggiorna.Tables("TABDIME").Select("tb_scenario = " & LeggidttPar(dttPar, "nTipoScenario") & " AND tb_gruppo <> 5", "xx_order, tb_coddimd") '
            Else
                ' Same filter as the double-click case plus the selection flag; a row whose
                ' xx_selez is anything other than exactly 'S' is left out.
                DatiTabdime = dsAggiorna.Tables("TABDIME").Select("xx_selez = 'S' AND tb_scenario = " & LeggidttPar(dttPar, "nTipoScenario") & " AND tb_gruppo <> 5", "xx_order, tb_coddimd") '
            End If

            ' With no matching dimension the whole build below is skipped and strStringa keeps
            ' what it held on entry. In that case the method only succeeds if that entry was
            ' already non-empty or RidefinisciQueryAggiungiJoin fills it.
            If DatiTabdime.Length > 0 Then
                'Se ci sono delle dimensioni
                'QUERY INIZIALE A SECONDA DEL TIPO DI SCENARIO
                Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                    ' Sets the start of the FROM text for the main table chain. The number of
                    ' leading '(' depends on the scenario: two for 1, 3, 4, 5, 8 and 11, three for
                    ' 14, four for 7, five for 12, six for 9, and seven for 10 and 13. Each join
                    ' in the loop brings its own '(' and ')', so these leading brackets are not
                    ' closed by the loop.
                    Case 1 '' 1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 6=PersReparti, 7=PrimaNota/SC, 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                        ' Scenario 1 also resets strSQLARTICO to ' artico ', the start of a second
                        ' chain that receives product lookups. Scenarios 3, 7, 12 and 13 do the
                        ' same, while the other listed scenarios leave strSQLARTICO as dttPar
                        ' already held it.
                        ScrividttPar(dttPar, "strSQLANAGRA", "((dwarehe ")
                        ScrividttPar(dttPar, "strSQLARTICO", " artico ")
                    ' Scenario 2 starts from dwarehe with no leading bracket and leaves
                    ' strSQLARTICO untouched.
                    Case 2
                        ScrividttPar(dttPar, "strSQLANAGRA", "dwarehe ")
                    Case 3
                        ScrividttPar(dttPar, "strSQLANAGRA", "((dwarehe ")
                        ScrividttPar(dttPar, "strSQLARTICO", " artico ")
                    ' Scenarios 4 and 5 share the same start and, like 2, 8, 9, 10, 11 and 14, do
                    ' not reset the artico chain.
                    Case 4, 5
                        ScrividttPar(dttPar, "strSQLANAGRA", "((dwarehe ")
                    ' Scenario 7 opens four brackets and starts the artico chain.
                    Case 7
                        ScrividttPar(dttPar, "strSQLANAGRA", "((((dwarehe ")
                        ScrividttPar(dttPar, "strSQLARTICO", " artico ")
                    Case 8
                        ScrividttPar(dttPar, "strSQLANAGRA", "((dwarehe ")
                    Case 9
                        ' Scenario 9 opens six brackets; it sets no artico start, which fits the
                        ' product lookups below being routed to the main chain for 9 and 10.
                        ScrividttPar(dttPar, "strSQLANAGRA", "((((((dwarehe ")
                    Case 10
                        ' Scenario 10 opens seven brackets and, like 9, routes product lookups to
                        ' the main chain.
                        ScrividttPar(dttPar, "strSQLANAGRA", "(((((((dwarehe ")
                    Case 11
                        ScrividttPar(dttPar, "strSQLANAGRA", "((dwarehe ")
                    Case 12
                        ' Scenario 12 opens five brackets and starts the artico chain. Scenario 13
                        ' below opens seven.
                        ScrividttPar(dttPar, "strSQLANAGRA", "(((((dwarehe ")
                        ScrividttPar(dttPar, "strSQLARTICO", " artico ")
                    Case 13
                        ScrividttPar(dttPar, "strSQLANAGRA", "(((((((dwarehe ")
                        ScrividttPar(dttPar, "strSQLARTICO", " artico ")
                    Case 14
                        ScrividttPar(dttPar, "strSQLANAGRA", "(((dwarehe ")
                    ' Any scenario not listed, such as 6 or a value above 14, gets its initial
                    ' FROM text from RidefinisciQueryGenericaInizioFrom, which receives only
                    ' dttPar.
                    Case Else
                        RidefinisciQueryGenericaInizioFrom(dttPar)
                End Select

                ' TabdimeRow and DatiTabdime(IndexTabdime) are the same row; both names are used
                ' below.
                For IndexTabdime = 0 To DatiTabdime.Length - 1
                    TabdimeRow = DatiTabdime(IndexTabdime)
                    'Aggiorno la data table con il decodtec e l'alias
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "ID_documento" Then 'se la dimensione e' id documento 
                        ' The ID aliases below each build one text key by concatenating several
                        ' code columns. Which columns take part depends on the scenario. For a
                        ' scenario with no matching Case nothing is appended at all, so that
                        ' dimension yields no column, no GROUP BY entry and no ORDER BY entry.
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga
                            Case 1, 7, 12
                                ' Key for scenarios 1, 7 and 12: document type, then the year as
                                ' char(4), the series, and the number as char(9). SQL Server pads
                                ' a char cast on the right with spaces. With series 'A' and number
                                ' 15, the number part reads '15' followed by seven spaces, so
                                ' every part keeps a fixed width. The trailing ' , ' is the
                                ' separator that the final adjustment strips from the last entry.
                                AccodadttPar(dttPar, "strStringa", "( dw_tipork + cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                ' The GROUP BY and ORDER BY entries repeat the same expression
                                ' without the alias. Each is passed through TestEsistenza with the
                                ' tag 'GB' or 'OB', and the value it returns is what gets
                                ' appended.
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( dw_tipork + cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( dw_tipork + cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                            Case 5
                                ' Scenario 5 leaves out the document type and adds the row number
                                ' as char(9), which gives one key per document row rather than per
                                ' document.
                                AccodadttPar(dttPar, "strStringa", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9)) + cast(dw_riga as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9)) + cast(dw_riga as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9)) + cast(dw_riga as char(9))) , "))
                            Case 8
                                ' Scenario 8 uses year, series and number only, with neither
                                ' document type nor row.
                                AccodadttPar(dttPar, "strStringa", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                            Case 11
                                ' Scenario 11 builds the key from the unqualified scaden-style
                                ' columns sc_alfdoc and sc_numdoc (number as char(9)). Scenario 14
                                ' below uses the same columns qualified with scaden.
                                AccodadttPar(dttPar, "strStringa", "( sc_alfdoc + cast(sc_numdoc as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( sc_alfdoc + cast(sc_numdoc as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( sc_alfdoc + cast(sc_numdoc as char(9))) , "))
                            Case 14
                                AccodadttPar(dttPar, "strStringa", "( scaden.sc_alfdoc + cast(scaden.sc_numdoc as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( scaden.sc_alfdoc + cast(scaden.sc_numdoc as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( scaden.sc_alfdoc + cast(scaden.sc_numdoc as char(9))) , "))
                        End Select
                    ElseIf NTSCStr(TabdimeRow.Item("tb_alias")) = "ID_partita" Then
                        'se la dimensione e' id partita_ apertura 
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 6=PersReparti, 7=PrimaNota/SC, 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                            ' The item key exists only for scenarios 8, 11 and 14; in any other
                            ' scenario this alias adds nothing.
                            Case 8 '' 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                                ' Scenario 8 builds the item key from pn_annpar as char(4), the
                                ' letter part pn_alfpar and pn_numpar as char(9).
                                AccodadttPar(dttPar, "strStringa", "( cast(pn_annpar as char(4)) + pn_alfpar + cast(pn_numpar as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(pn_annpar as char(4)) + pn_alfpar + cast(pn_numpar as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(pn_annpar as char(4)) + pn_alfpar + cast(pn_numpar as char(9))) , "))
                            Case 11 'documento
                                ' Scenarios 11 and 14 build the key from dw_annotco, dw_serie and
                                ' dw_numdoc; the two Case branches hold identical text.
                                AccodadttPar(dttPar, "strStringa", "( cast(dw_annotco as char(4)) + dw_serie + cast(dw_numdoc as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(dw_annotco as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(dw_annotco as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                            Case 14 'scadenza
                                AccodadttPar(dttPar, "strStringa", "( cast(dw_annotco as char(4)) + dw_serie + cast(dw_numdoc as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(dw_annotco as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(dw_annotco as char(4)) + dw_serie + cast(dw_numdoc as char(9))) , "))
                        End Select
                    ElseIf NTSCStr(TabdimeRow.Item("tb_alias")) = "ID_protoc" Then 'id protocollo

                        ' The protocol key likewise exists only for scenarios 8, 11 and 14.
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 6=PersReparti, 7=PrimaNota/SC, 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                            Case 8 '8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                                ' Protocol key for scenario 8: the register number as char(3), the
                                ' protocol letters, and the protocol number as char(9).
                                AccodadttPar(dttPar, "strStringa", "( cast(pn_nregiva as char(3)) + pn_alfpro + cast(pn_numpro as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(pn_nregiva as char(3)) + pn_alfpro + cast(pn_numpro as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(pn_nregiva as char(3)) + pn_alfpro + cast(pn_numpro as char(9))) , "))
                            ' Scenario 11 uses only the protocol letters and number from sc_alfpro
                            ' and sc_numprot. Scenario 14 uses the same columns qualified with
                            ' scaden.
                            Case 11
                                AccodadttPar(dttPar, "strStringa", "( sc_alfpro + cast(sc_numprot as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( sc_alfpro + cast(sc_numprot as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( sc_alfpro + cast(sc_numprot as char(9))) , "))
                            Case 14
                                AccodadttPar(dttPar, "strStringa", "( scaden.sc_alfpro + cast(scaden.sc_numprot as char(9))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( scaden.sc_alfpro + cast(scaden.sc_numprot as char(9))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( scaden.sc_alfpro + cast(scaden.sc_numprot as char(9))) , "))
                        End Select
                    ElseIf NTSCStr(TabdimeRow.Item("tb_alias")) = "ID_riga_off" Then 'se id_riga_off (solo per alcuni scenari)
                        ' Only scenario 10 produces a value for this alias.
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 10=Scad/SC
                            Case 10
                                ' The key is the document key plus dw_rigaoff as char(5).
                                AccodadttPar(dttPar, "strStringa", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9)) + cast(dw_rigaoff as char(5))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9)) + cast(dw_rigaoff as char(5))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9)) + cast(dw_rigaoff as char(5))) , "))
                        End Select
                    ElseIf NTSCStr(TabdimeRow.Item("tb_alias")) = "ID_off" Then 'se id_off 
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga
                            ' Scenarios 5 and 10 share this key, which ends with dw_riga as
                            ' char(3). The ID_documento key of scenario 5 uses char(9) for the
                            ' same column, so the two columns differ in width for the same row.
                            Case 5, 10 'sc off
                                'corretto: aggiunta rigaric
                                AccodadttPar(dttPar, "strStringa", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))+ cast(dw_riga as char(3))) as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))+ cast(dw_riga as char(3))) , "))
                                AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", "( cast(dw_anno as char(4)) + dw_serie + cast(dw_numdoc as char(9))+ cast(dw_riga as char(3))) , "))
                        End Select
                    ElseIf NTSCStr(TabdimeRow.Item("tb_alias")) = "Lotto_alfanum" Then 'se lotto alfanum
                        ' Shows code and description together. A NULL code gives '***'. Otherwise
                        ' the code is cast to CHAR with no length, which SQL Server treats as 30
                        ' characters padded with spaces, followed by ' - ' and the description,
                        ' with '***' in place of a NULL description.
                        AccodadttPar(dttPar, "strStringa", " CASE WHEN " & NTSCStr(TabdimeRow.Item("tb_fieldname")) & " IS NULL THEN '***' ELSE CAST(" & NTSCStr(TabdimeRow.Item("tb_fieldname")) & " AS CHAR) + ' - ' + ISNULL(" & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & ", '***')  END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                        ' Both the code and the description column go into GROUP BY, because the
                        ' select expression uses both and SQL Server requires every non-aggregated
                        ' column to be grouped.
                        AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " , "))
                        AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                        ' Orders by code and then description, in a single entry.
                        AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " , " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                    Else 'se qualsiasi altro caso

                        ' Any other alias is grouped by its raw column, except the linked CG
                        ' account of scenario 12. Its select expressions use two columns, from
                        ' priana2 and priana2b, so both are grouped. tb_scenario is read as text
                        ' here and compared with the number 12, which Option Strict Off allows
                        ' through implicit conversion.
                        If NTSCStr(TabdimeRow.Item("tb_scenario")) = 12 And NTSCStr(TabdimeRow.Item("tb_alias")) = "ContoCGcoll" Then
                            '------ caso particolare CONTO CG COLLEGATO
                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "priana2.pa2_contocg,priana2b.pa2_contocg, "))
                        Else

                            ' This grouping on tb_fieldname is added before the display mode is
                            ' known. It is therefore present even when a combo row later finds no
                            ' DWSELECT row and adds no column.
                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " , "))
                        End If


                        'se cella non e' di tipo combo, la metto nel campo alias : metto il valore
                        If Trim(NTSCStr(TabdimeRow.Item("tb_flcombo"))) = "N" Then
                            'ESCE QUI SOLO SE NON L'HA RICOSTRUITO IL CASE DELLA COLONNA A PROSITO IN QUERYGENERICAANAGRA
                            If NTSCStr(TabdimeRow.Item("tb_fieldname")) = "anaext.ax_combo1" Or NTSCStr(TabdimeRow.Item("tb_fieldname")) = "anaext.ax_combo2" Or NTSCStr(TabdimeRow.Item("tb_fieldname")) = "anaext.ax_combo3" Then
                                ' For the three anaext combo columns the select text is built by
                                ' ComponiCaseAnaext and then read back from the dttPar entry
                                ' strTmpAnaext.
                                ComponiCaseAnaext(dttPar, NTSCStr(TabdimeRow.Item("tb_fieldname")), NTSCStr(TabdimeRow.Item("tb_alias")))
                                AccodadttPar(dttPar, "strStringa", LeggidttPar(dttPar, "strTmpAnaext"))
                            ElseIf NTSCStr(TabdimeRow.Item("tb_fieldname")) = "artico.ar_xcombo1" Or NTSCStr(TabdimeRow.Item("tb_fieldname")) = "artico.ar_xcombo2" Or NTSCStr(TabdimeRow.Item("tb_fieldname")) = "artico.ar_xcombo3" Then
                                ' The artico combo columns use ComponiCaseArtiext, yet the text
                                ' appended afterwards is still read from strTmpAnaext. That helper
                                ' is therefore expected to leave its result under the same key.
                                ComponiCaseArtiext(dttPar, NTSCStr(TabdimeRow.Item("tb_fieldname")), NTSCStr(TabdimeRow.Item("tb_alias")))
                                AccodadttPar(dttPar, "strStringa", LeggidttPar(dttPar, "strTmpAnaext"))
                            Else
                                ' Plain case: the column is selected as it is under its alias, for
                                ' example 'anagra.an_zona as Zona , '.
                                AccodadttPar(dttPar, "strStringa", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                            End If
                            ' In all three non-combo cases the ORDER BY entry uses the code
                            ' column.
                            AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " , "))
                        Else 'se cella e' di tipo combo nella tabdime dim (caso classificazione custom: metto la join alla tabdimen)

                            'cerco nella DWSELECT come deve mostrare la combo: codice oppure descrizione oppure entrambi oppure decodificato
                            DatiDWSELECT = dsAggiorna.Tables("DWSELECT").Select("codditt = " & CStrSQL(LeggidttPar(dttPar, "strDitta")) & " AND ds_coddwim = " & NTSCStr(LeggidttPar(dttPar, "lCoddwim")) & " AND ds_coddimd = " & NTSCStr(TabdimeRow.Item("tb_coddimd"))) '
                            ' The lookup filters on the company code (quoted by CStrSQL), the
                            ' analysis code lCoddwim and the dimension code. When no row matches,
                            ' the dimension keeps only its GROUP BY entry, with no select column
                            ' and no ORDER BY entry. Only the first matching row is read.
                            If DatiDWSELECT.Length > 0 Then
                                ' ds_valcombo chooses the display: C for code, D for description,
                                ' E for code then description, F for description then code. Any
                                ' other value takes the last branch.
                                If Trim(NTSCStr(DatiDWSELECT(0).Item("ds_valcombo"))) = "C" Then 'visualizza il codice
                                    'Condizione caso particolare conto cg collegato
                                    If NTSCInt(TabdimeRow.Item("tb_scenario")) = 12 And NTSCStr(TabdimeRow.Item("tb_alias")) = "ContoCGcoll" Then
                                        ' The linked CG account shown as code is '***' when both
                                        ' accounts are zero. Otherwise it is the priana2 account
                                        ' if non-zero, else the priana2b one, padded to nine
                                        ' digits. STR gives a right-aligned text of width 10, so
                                        ' 1234 becomes '      1234'. Trimming leaves '1234',
                                        ' prefixing nine zeros gives '0000000001234', and
                                        ' RIGHT(...,9) keeps '000001234'.
                                        AccodadttPar(dttPar, "strStringa", " CASE WHEN priana2.pa2_contocg = 0 AND priana2b.pa2_contocg = 0 THEN '***' ELSE CASE WHEN priana2.pa2_contocg <> 0 THEN RIGHT('000000000' + LTRIM(RTRIM(STR(priana2.pa2_contocg))), 9) ELSE RIGHT('000000000' + LTRIM(RTRIM(STR(priana2b.pa2_contocg))), 9) END END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                    Else
                                        ' Other dimensions in code mode select the code column,
                                        ' which is already grouped, and order by it.
                                        AccodadttPar(dttPar, "strStringa", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                    End If
                                    AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " , "))
                                ElseIf Trim(NTSCStr(DatiDWSELECT(0).Item("ds_valcombo"))) = "D" Then 'visualizza la descrizione
                                    If NTSCInt(TabdimeRow.Item("tb_scenario")) = 12 And NTSCStr(TabdimeRow.Item("tb_alias")) = "ContoCGcoll" Then
                                        ' The linked account description comes from anagraCG or
                                        ' anagraCG2, with the same preference for the non-zero
                                        ' priana2 account as the code. Both description columns
                                        ' are grouped. These two table names are provided by the
                                        ' joins added for contocgcoll later in the same pass.
                                        AccodadttPar(dttPar, "strStringa", " CASE WHEN priana2.pa2_contocg = 0 AND priana2b.pa2_contocg = 0 THEN '***' ELSE CASE WHEN priana2.pa2_contocg <> 0 THEN anagraCG.an_descr1 ELSE anagraCG2.an_descr1 END END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                        'test group con campo case when
                                        AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "anagraCG.an_descr1,anagraCG2.an_descr1 , "))
                                    Else
                                        ' Ordinary description mode: the description column
                                        ' appears under the dimension alias.
                                        AccodadttPar(dttPar, "strStringa", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " as " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                        AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                    End If
                                    ' Ordering uses the description column even in the
                                    ' linked-account case, where tb_fieldnamd is whatever the
                                    ' TABDIME row holds.
                                    AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                ElseIf Trim(NTSCStr(DatiDWSELECT(0).Item("ds_valcombo"))) = "E" Then 'codice  + descrizione
                                    '(se la query e' u stringa: agguno le graffe perche il bo sopprime le antici e ingloba in un' unica stringa; se e' numerico le tolgo)
                                    sTipoDimensione = NTSCStr(TabdimeRow.Item("tb_tipo"))
                                    ' For S and D types the code is cast to CHAR, 30 characters in
                                    ' SQL Server, before it is joined to the description.
                                    If sTipoDimensione = "S" Or sTipoDimensione = "D" Then
                                        ' The NULL test is on the description, so a code with no
                                        ' description shows '***' rather than a bare code.
                                        AccodadttPar(dttPar, "strStringa", " CASE WHEN " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " IS NULL THEN '***' ELSE CAST(" & NTSCStr(TabdimeRow.Item("tb_fieldname")) & " AS CHAR) + ' - ' + " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & "  END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                        AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                    ElseIf sTipoDimensione = "N" Or sTipoDimensione = "Q" Then
                                        'Condizione caso particolare conto cg collegato
                                        If NTSCInt(TabdimeRow.Item("tb_scenario")) = 12 And NTSCStr(TabdimeRow.Item("tb_alias")) = "ContoCGcoll" Then
                                            ' Numeric linked account: the padded nine-digit code,
                                            ' ' - ', then the description, for example '000001234
                                            ' - ' followed by the account name. The result is
                                            ' '***' when both account columns are zero.
                                            AccodadttPar(dttPar, "strStringa", " CASE WHEN priana2.pa2_contocg = 0 AND priana2b.pa2_contocg = 0 THEN '***' ELSE CASE WHEN priana2.pa2_contocg <> 0 THEN RIGHT('000000000' + LTRIM(RTRIM(STR(priana2.pa2_contocg))), 9) + ' - ' + anagraCG.an_descr1 ELSE RIGHT('000000000' + LTRIM(RTRIM(STR(priana2b.pa2_contocg))), 9) + ' - ' + anagraCG2.an_descr1 END END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "anagraCG.an_descr1,anagraCG2.an_descr1 , "))
                                        Else
                                            ' Other numeric dimensions get their select text from
                                            ' StringaNumerica, which receives dttPar, the TABDIME
                                            ' row and the first DWSELECT row. Only the GROUP BY
                                            ' entry on the description is added here.
                                            StringaNumerica(dttPar, DatiTabdime(IndexTabdime), DatiDWSELECT(0))
                                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                        End If
                                    End If 'solo per stringa e numerico
                                    ' E mode orders by code and then description, for every type.
                                    AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", NTSCStr(TabdimeRow.Item("tb_fieldname")) & " , " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                ElseIf Trim(NTSCStr(DatiDWSELECT(0).Item("ds_valcombo"))) = "F" Then 'descrizione + codice
                                    '(se la query e' u stringa: agguno le graffe perche il bo sopprime le antici e ingloba in un' unica stringa; se e' numerico le tolgo)
                                    sTipoDimensione = NTSCStr(TabdimeRow.Item("tb_tipo"))
                                    ' F mode mirrors E with the order reversed: description first,
                                    ' then ' - ', then the code.
                                    If sTipoDimensione = "S" Or sTipoDimensione = "D" Then
                                        ' For S and D types the code is still cast to CHAR, so it
                                        ' ends with the space padding of the fixed-length cast.
                                        AccodadttPar(dttPar, "strStringa", " CASE WHEN " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " IS NULL THEN '***' ELSE " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " + ' - ' + CAST(" & NTSCStr(TabdimeRow.Item("tb_fieldname")) & " AS CHAR) END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                        AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                    ElseIf sTipoDimensione = "N" Or sTipoDimensione = "Q" Then
                                        'Condizione caso particolare conto cg collegato
                                        If NTSCInt(TabdimeRow.Item("tb_scenario")) = 12 And NTSCStr(TabdimeRow.Item("tb_alias")) = "ContoCGcoll" Then
                                            ' The linked account in F mode shows the description
                                            ' first, then the nine-digit code taken from whichever
                                            ' of priana2 and priana2b is non-zero.
                                            AccodadttPar(dttPar, "strStringa", " CASE WHEN priana2.pa2_contocg = 0 AND priana2b.pa2_contocg = 0 THEN '***' ELSE CASE WHEN priana2.pa2_contocg <> 0 THEN anagraCG.an_descr1 + ' - ' + RIGHT('000000000' + LTRIM(RTRIM(STR(priana2.pa2_contocg))), 9) ELSE anagraCG2.an_descr1 + ' - ' + RIGHT('000000000' + LTRIM(RTRIM(STR(priana2b.pa2_contocg))), 9) END END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "anagraCG.an_descr1,anagraCG2.an_descr1 , "))
                                        Else
                                            ' Numeric codes pass through STR and trimming rather
                                            ' than CAST AS CHAR, so 42 appears as '42' with no
                                            ' padding. STR gives '        42' and LTRIM/RTRIM
                                            ' remove the spaces, so the value reads 'Description -
                                            ' 42'.
                                            AccodadttPar(dttPar, "strStringa", " CASE WHEN " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " IS NULL THEN '***' ELSE " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " + ' - ' + LTRIM(RTRIM(STR(" & NTSCStr(TabdimeRow.Item("tb_fieldname")) & "))) END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                        End If
                                    End If 'solo per stringa e numerico
                                    ' Ordering follows the displayed order: description, then
                                    ' code.
                                    AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , " & NTSCStr(TabdimeRow.Item("tb_fieldname")) & " , "))
                                Else 'se = K
                                    ' The last branch builds the same select text as F for every
                                    ' type but orders by description alone.
                                    sTipoDimensione = NTSCStr(TabdimeRow.Item("tb_tipo"))
                                    If sTipoDimensione = "S" Or sTipoDimensione = "D" Then
                                        ' String and date types: description, ' - ', then the code
                                        ' cast to CHAR; '***' when the description is NULL.
                                        AccodadttPar(dttPar, "strStringa", " CASE WHEN " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " IS NULL THEN '***' ELSE " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " + ' - ' + CAST(" & NTSCStr(TabdimeRow.Item("tb_fieldname")) & " AS CHAR) END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                        AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                    ElseIf sTipoDimensione = "N" Or sTipoDimensione = "Q" Then
                                        'Condizione caso particolare conto cg collegato
                                        If NTSCInt(TabdimeRow.Item("tb_scenario")) = 12 And NTSCStr(TabdimeRow.Item("tb_alias")) = "ContoCGcoll" Then
                                            AccodadttPar(dttPar, "strStringa", " CASE WHEN priana2.pa2_contocg = 0 AND priana2b.pa2_contocg = 0 THEN '***' ELSE CASE WHEN priana2.pa2_contocg <> 0 THEN anagraCG.an_descr1 + ' - ' + RIGHT('000000000' + LTRIM(RTRIM(STR(priana2.pa2_contocg))), 9) ELSE anagraCG2.an_descr1 + ' - ' + RIGHT('000000000' + LTRIM(RTRIM(STR(priana2b.pa2_contocg))), 9) END END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", "anagraCG.an_descr1,anagraCG2.an_descr1 , "))
                                        Else
                                            ' Numeric types: description, ' - ', then the trimmed
                                            ' STR form of the code.
                                            AccodadttPar(dttPar, "strStringa", " CASE WHEN " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " IS NULL THEN '***' ELSE " & NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " + ' - ' + LTRIM(RTRIM(STR(" & NTSCStr(TabdimeRow.Item("tb_fieldname")) & "))) END AS " & NTSCStr(TabdimeRow.Item("tb_alias")) & " , ")
                                            AccodadttPar(dttPar, "strStringaGroupby", TestEsistenza(dttPar, "GB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                        End If
                                    End If 'solo per stringa e numerico
                                    AccodadttPar(dttPar, "strStringaOrderby", TestEsistenza(dttPar, "OB", NTSCStr(TabdimeRow.Item("tb_fieldnamd")) & " , "))
                                End If
                            End If
                        End If 'condizione caso particolare sul conto cg collegato

                    End If 'combo

                    'Aggiorno la data table con join collegato all'alias
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Zona" Then
                        ' Join section. Each alias with a lookup table adds a matched pair: one '
                        ' ( ' in front of strSQLANAGRA and one ' LEFT JOIN ... )' at the end of
                        ' strSQLONANAGRA. For scenario 1 with Zona, '((dwarehe ' becomes ' (
                        ' ((dwarehe ' and the appended join ends in ')'. Each pair keeps the
                        ' bracket count balanced; adding only one half leaves the FROM text
                        ' unbalanced.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 6=PersReparti, 7=PrimaNota/SC, 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                            ' Scenarios 1, 7, 8, 11, 12, 13 and 14 take the zone from anagra,
                            ' while 2, 3, 4, 5, 9 and 10 take it from leads. The company column
                            ' codditt is part of the condition, so codes of other companies do not
                            ' match.
                            Case 1, 7, 8, 11, 12, 13, 14
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabzone ON anagra.an_zona = tabzone.tb_codzone AND anagra.codditt = tabzone.codditt)")
                            Case 2, 3, 4, 5, 9, 10
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabzone ON leads.le_zona = tabzone.tb_codzone AND leads.codditt = tabzone.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Categoria" Then
                        ' Category follows the same split between anagra and leads as the zone.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 6=PersReparti, 7=PrimaNota/SC, 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                            Case 1, 7, 8, 11, 12, 13, 14
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcate ON anagra.an_categ = tabcate.tb_codcate AND anagra.codditt = tabcate.codditt)")
                            Case 2, 3, 4, 5, 9, 10
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcate ON leads.le_categ = tabcate.tb_codcate AND leads.codditt = tabcate.codditt)")
                        End Select
                    End If
                    ' The mastro join matches on the mastro code and the chart-of-accounts code,
                    ' with no company column in the condition.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Mastro_cont" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmast ON anagra.an_codmast = tabmast.tb_codmast AND anagra.an_codpcon = tabmast.tb_codpcon)")
                    End If
                    ' Channel follows the same anagra/leads split by scenario as zone and
                    ' category.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Canale" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 6=PersReparti, 7=PrimaNota/SC, 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                            Case 1, 7, 8, 11, 12, 13, 14
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcana ON anagra.an_codcana = tabcana.tb_codcana AND anagra.codditt = tabcana.codditt)")
                            Case 2, 3, 4, 5, 9, 10
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcana ON leads.le_codcana = tabcana.tb_codcana AND leads.codditt = tabcana.codditt)")
                        End Select
                    End If
                    ' Customer commission class, read from anagra.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Provvigioni_cli" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcpcl ON anagra.an_claprov = tabcpcl.tb_codcpcl AND anagra.codditt = tabcpcl.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Sconti_cli" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcscl ON anagra.an_clascon = tabcscl.tb_codcscl AND anagra.codditt = tabcscl.codditt)")
                    End If
                    ' Reads the same tabcscl table as Sconti_cli, but through leads instead of
                    ' anagra.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Classe_Sc_L" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcscl ON leads.le_clascon = tabcscl.tb_codcscl AND leads.codditt = tabcscl.codditt)")
                    End If
                    ' The customer agent is read from anagra; Agente_L below reads the lead agent
                    ' from leads.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Agente_cli" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage ON anagra.an_agente = tabcage.tb_codcage AND anagra.codditt = tabcage.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Agente_L" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage ON leads.le_agente = tabcage.tb_codcage AND leads.codditt = tabcage.codditt)")
                    End If
                    ' The second agent joins tabcage again under the name tabcage2, so it can sit
                    ' beside a first-agent join on tabcage in the same FROM text.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Subagente_cli" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage2 ON anagra.an_agente2 = tabcage2.tb_codcage AND anagra.codditt = tabcage2.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Subagente_L" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage2 ON leads.le_agente2 = tabcage2.tb_codcage AND leads.codditt = tabcage2.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Conto_fatt" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        ' anagra is joined to itself under the name anagra2 to resolve the
                        ' customer's invoicing account.
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra2 ON anagra.an_contfatt = anagra2.an_conto AND anagra.codditt = anagra2.codditt)")
                    End If

                    ' Source-of-contact lookup read from leads.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Mod_perven" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabperv ON leads.le_codperv = tabperv.tb_codperv AND leads.codditt = tabperv.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Op_incar_L" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        ' Scenario 9 names the operator table organig1, and any other scenario
                        ' uses the bare name organig.
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) '1=WH/SC, 2=Lead/SC, 3=Off/SC, 4=Off/Riga, 5=Off/Riga, 6=PersReparti, 7=PrimaNota/SC, 8=Nota/Incasso, 9=Nota/Pagamento, 10=Scad/SC, 11=Scad doc/SC rag anag, 12=Scad/SC ricostruite
                            Case 9 'nota pagamento
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig1 ON leads.le_opinc = organig1.og_progr AND leads.codditt = organig1.codditt)")
                            Case Else
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig ON leads.le_opinc = organig.og_progr AND leads.codditt = organig.codditt)")
                        End Select

                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Concorrente_L" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcptr ON leads.le_codcptr = tabcptr.tb_codcptr AND leads.codditt = tabcptr.codditt)")
                    End If
                    ' The lead partner is resolved by joining anagra under the name anagra1.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Partner_L" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra1 ON leads.le_codpartn = anagra1.an_conto AND leads.codditt = anagra1.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Op_incar_L_CRM2" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN acclead ON leads.le_codlead = acclead.opcr_codlead AND leads.codditt = acclead.codditt)")
                    End If
                    ' The document-level joins from here on read columns of dwarehe.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Tipo_bf" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtpbf ON dwarehe.dw_tipobf = tabtpbf.tb_codtpbf  AND dwarehe.codditt = tabtpbf.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Valuta" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        ' The currency and payment tables are joined on the code only, without
                        ' codditt.
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabvalu ON dwarehe.dw_codvalu = tabvalu.tb_codvalu)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Agente_doc" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage3 ON dwarehe.dw_codcage = tabcage3.tb_codcage  AND dwarehe.codditt = tabcage3.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Subagente_doc" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage4 ON dwarehe.dw_codcage2 = tabcage4.tb_codcage  AND dwarehe.codditt = tabcage4.codditt)")
                    End If
                    ' The causal table depends on the source. Scenario 8 uses tabcauc through
                    ' prinot, scenarios 11 and 14 use it through scaden, and every other scenario
                    ' uses tabcaum through dwarehe. Each branch adds its own ' ( '.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Causale" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 8 'sc nota incasso
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcauc ON prinot.pn_causale = tabcauc.tb_codcauc)")
                            Case 11
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcauc ON scaden.sc_causale = tabcauc.tb_codcauc)")
                            Case 14
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcauc ON scaden.sc_causale = tabcauc.tb_codcauc)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcaum ON dwarehe.dw_causale = tabcaum.tb_codcaum)")
                        End Select
                    End If
                    ' The document warehouse joins tabmaga under the name tabmaga2, leaving
                    ' tabmaga for the product warehouse lookup.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Magazzino" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmaga tabmaga2 ON dwarehe.dw_magaz = tabmaga2.tb_codmaga AND dwarehe.codditt = tabmaga2.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Pagamento" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabpaga ON dwarehe.dw_codpaga = tabpaga.tb_codpaga)")
                    End If

                    ' The job join on dwarehe.dw_commeca is skipped for scenarios 7, 8, 12 and 13.
                    If NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) <> 7 And NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) <> 8 And NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) <> 12 And NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) <> 13 Then
                        If NTSCStr(TabdimeRow.Item("tb_alias")) = "Commessa" Then
                            ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN commess ON dwarehe.dw_commeca = commess.co_comme AND dwarehe.codditt = commess.codditt)")
                        End If
                    End If

                    ' The sub-job join also needs the job code, since sub-job codes are matched
                    ' together with their job.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Subcommessa" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN subcomm ON dwarehe.dw_subcommeca = subcomm.sco_subcommeca AND dwarehe.codditt = subcomm.codditt AND dwarehe.dw_commeca = subcomm.sco_commeca)")
                    End If
                    ' Destination is matched on destination code, account and company.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Destinazione_merce" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN destdiv ON dwarehe.dw_coddest = destdiv.dd_coddest AND dwarehe.dw_conto = destdiv.dd_conto AND dwarehe.codditt = destdiv.codditt)")
                    End If

                    ' The second destination uses the name destdiv2 and matches on destination
                    ' code and account.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Destinazione_merce2" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN destdiv destdiv2 ON dwarehe.dw_coddest2 = destdiv2.dd_coddest AND dwarehe.dw_conto = destdiv2.dd_conto )")
                    End If

                    ' Contropartita adds two joins, so two ' ( ' are prepended, one for each join,
                    ' keeping the count balanced.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Contropartita" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcove ON dwarehe.dw_controp = tabcove.tb_codcove AND dwarehe.codditt = tabcove.codditt)")
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcovg tabcovg3 ON dwarehe.dw_controp = tabcovg3.tb_codcovg)")
                    End If
                    ' Lotto and Lotto_alfanum need the same analotti join; BLotti lets only the
                    ' first of them add it in this call.
                    If (NTSCStr(TabdimeRow.Item("tb_alias")) = "Lotto" Or NTSCStr(TabdimeRow.Item("tb_alias")) = "Lotto_alfanum") And Not BLotti Then
                        BLotti = True
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN analotti ON dwarehe.dw_lotto = analotti.alo_lotto AND dwarehe.codditt = analotti.codditt AND dwarehe.dw_codart = analotti.alo_codart)")
                    End If
                    ' Phase is matched on phase code, company and article code.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Fase" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN artfasi ON dwarehe.dw_fase = artfasi.af_fase AND dwarehe.codditt = artfasi.codditt AND dwarehe.dw_codart = artfasi.af_codart)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Lavorazioni" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tablavo ON dwarehe.dw_codlavo = tablavo.tb_codlavo AND dwarehe.codditt = tablavo.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtpro ON dwarehe.dw_codtpro = tabtpro.tb_codtpro  AND dwarehe.codditt = tabtpro.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Stagione" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstag ON dwarehe.dw_codstag = tabstag.tb_codstag  AND dwarehe.codditt = tabstag.codditt)")
                    End If

                    ' Product lookups depend on the scenario. For 9 and 10 they join onto
                    ' strSQLANAGRA/strSQLONANAGRA. For every other scenario they join onto
                    ' strSQLARTICO/strSQLONARTICO, the chain that starts with ' artico ' in
                    ' scenarios 1, 3, 7, 12 and 13.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Gruppo_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabgmer ON artico.ar_gruppo = tabgmer.tb_codgmer AND artico.codditt = tabgmer.codditt)")
                            Case Else
                                ' The artico chain gets its own bracket pair, in the same way the
                                ' main chain does.
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabgmer ON artico.ar_gruppo = tabgmer.tb_codgmer AND artico.codditt = tabgmer.codditt)")
                        End Select
                    End If
                    ' The subgroup follows the same routing between the two chains as the group.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Sottogruppo_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabsgme ON artico.ar_sotgru = tabsgme.tb_codsgme AND artico.codditt = tabsgme.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabsgme ON artico.ar_sotgru = tabsgme.tb_codsgme AND artico.codditt = tabsgme.codditt)")
                        End Select
                    End If

                    ' The five classification levels each join their own busvw_artico_claN view,
                    ' matched on article code and company, with the same 9/10 routing.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Classificazione_art_liv1" Then
                        'si fa in entrambe separati perchè non tutte le installazioni hanno le view e in tabanag c'è ancora la clas art
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla1 ON artico.ar_codart = busvw_artico_cla1.ar_codart AND artico.codditt = busvw_artico_cla1.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla1 ON artico.ar_codart = busvw_artico_cla1.ar_codart AND artico.codditt = busvw_artico_cla1.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Classificazione_art_liv2" Then
                        'si fa in entrambe separati perchè non tutte le installazioni hanno le view e in tabanag c'è ancora la clas art
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla2 ON artico.ar_codart = busvw_artico_cla2.ar_codart AND artico.codditt = busvw_artico_cla2.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla2 ON artico.ar_codart = busvw_artico_cla2.ar_codart AND artico.codditt = busvw_artico_cla2.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Classificazione_art_liv3" Then
                        'si fa in entrambe separati perchè non tutte le installazioni hanno le view e in tabanag c'è ancora la clas art
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla3 ON artico.ar_codart = busvw_artico_cla3.ar_codart AND artico.codditt = busvw_artico_cla3.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla3 ON artico.ar_codart = busvw_artico_cla3.ar_codart AND artico.codditt = busvw_artico_cla3.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Classificazione_art_liv4" Then
                        'si fa in entrambe separati perchè non tutte le installazioni hanno le view e in tabanag c'è ancora la clas art
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla4 ON artico.ar_codart = busvw_artico_cla4.ar_codart AND artico.codditt = busvw_artico_cla4.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla4 ON artico.ar_codart = busvw_artico_cla4.ar_codart AND artico.codditt = busvw_artico_cla4.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Classificazione_art_liv5" Then
                        'si fa in entrambe separati perchè non tutte le installazioni hanno le view e in tabanag c'è ancora la clas art
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN busvw_artico_cla5 ON artico.ar_codart = busvw_artico_cla5.ar_codart AND artico.codditt = busvw_artico_cla5.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN busvw_artico_cla5 ON artico.ar_codart = busvw_artico_cla5.ar_codart AND artico.codditt = busvw_artico_cla5.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Famiglia_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcfam ON artico.ar_famprod = tabcfam.tb_codcfam AND artico.codditt = tabcfam.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabcfam ON artico.ar_famprod = tabcfam.tb_codcfam AND artico.codditt = tabcfam.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Tipologia_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtipa ON artico.ar_codtipa = tabtipa.tb_codtipa AND artico.codditt = tabtipa.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabtipa ON artico.ar_codtipa = tabtipa.tb_codtipa AND artico.codditt = tabtipa.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Marca_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmarc ON artico.ar_codmarc = tabmarc.tb_codmarc AND artico.codditt = tabmarc.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabmarc ON artico.ar_codmarc = tabmarc.tb_codmarc AND artico.codditt = tabmarc.codditt)")
                        End Select
                    End If
                    ' The size-scale join always goes to the artico chain, with no scenario
                    ' branch.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Scala_taglie" Then
                        ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                        AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabtagl ON artico.ar_codtagl = tabtagl.tb_codtagl AND artico.codditt = tabtagl.codditt)")
                    End If
                    ' Commission class of the product, joined on tabcpar with the 9/10 routing.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Provvigioni_prod" Then
                        'la tabella e' tabcpar pero' leggendo il documentazione di lavoro la tabella dovrebbe essere tabcpcl
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcpar ON artico.ar_claprov = tabcpar.tb_codcpar AND artico.codditt = tabcpar.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabcpar ON artico.ar_claprov = tabcpar.tb_codcpar AND artico.codditt = tabcpar.codditt)")
                        End Select
                    End If
                    ' Discount class of the product, joined on tabcsar with the usual routing.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Sconti_prod" Then
                        'Inserire join alle classi sconti prodotto tabcsar 
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcsar ON artico.ar_clascon = tabcsar.tb_codcsar AND artico.codditt = tabcsar.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabcsar ON artico.ar_clascon = tabcsar.tb_codcsar AND artico.codditt = tabcsar.codditt)")
                        End Select
                    End If

                    ' The product's stock warehouse uses the bare name tabmaga, which differs from
                    ' the document warehouse join.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Magazzino_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmaga ON artico.ar_magstock = tabmaga.tb_codmaga AND artico.codditt = tabmaga.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabmaga ON artico.ar_magstock = tabmaga.tb_codmaga AND artico.codditt = tabmaga.codditt)")
                        End Select
                    End If
                    ' Buyer lookup, routed between the two chains like the other product lookups.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Approvvigionatore_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabappr ON artico.ar_codappr = tabappr.tb_codappr AND artico.codditt = tabappr.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabappr ON artico.ar_codappr = tabappr.tb_codappr AND artico.codditt = tabappr.codditt)")
                        End Select
                    End If

                    ' The first and second supplier join anagra under the names anagra3 and
                    ' anagra4, so both can be chosen together.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Fornitore_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra3 ON artico.ar_forn = anagra3.an_conto AND artico.codditt = anagra3.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN anagra anagra3 ON artico.ar_forn = anagra3.an_conto AND artico.codditt = anagra3.codditt)")
                        End Select
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Fornitore2_prod" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra4 ON artico.ar_forn2 = anagra4.an_conto AND artico.codditt = anagra4.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN anagra anagra4 ON artico.ar_forn2 = anagra4.an_conto AND artico.codditt = anagra4.codditt)")
                        End Select
                    End If
                    ' Sales and purchase counter-entries join tabcovg as tabcovg and tabcovg2,
                    ' matched on the code only.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Controp_vendite" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcovg ON artico.ar_controp = tabcovg.tb_codcovg)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabcovg ON artico.ar_controp = tabcovg.tb_codcovg)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Controp_acquisti" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 9, 10 'imb fatture
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcovg tabcovg2 ON artico.ar_controa = tabcovg2.tb_codcovg)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                                AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabcovg tabcovg2 ON artico.ar_controa = tabcovg2.tb_codcovg)")
                        End Select
                    End If

                    ' The article season is joined under tabstag2 so it can sit beside the
                    ' document season join on tabstag. Scenario 10 gets no join for it.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Stagione_art" Then
                        If NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) <> 10 Then
                            ScrividttPar(dttPar, "strSQLARTICO", " ( " & LeggidttPar(dttPar, "strSQLARTICO"))
                            AccodadttPar(dttPar, "strSQLONARTICO", " LEFT JOIN tabstag tabstag2 ON artico.ar_codstag = tabstag2.tb_codstag AND artico.codditt = tabstag2.codditt)")
                        End If
                    End If

                    ' Aliases compared through LCase match whatever the capitalisation in TABDIME;
                    ' the aliases compared earlier must match exactly.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig1 ON opportun.op_opinc = organig1.og_progr AND opportun.codditt = organig1.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "mod_perven_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabperv tabperv1 ON opportun.op_codperv = tabperv1.tb_codperv AND opportun.codditt = tabperv1.codditt)")
                    End If
                    ' The opportunity lookups read columns of opportun.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "tipo_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtopp ON opportun.op_codtopp = tabtopp.tb_codtopp AND opportun.codditt = tabtopp.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "cau_chiu_sos" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmsos ON opportun.op_codmsos = tabmsos.tb_codmsos AND opportun.codditt = tabmsos.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "segnalatore_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra2 ON opportun.op_conseg = anagra2.an_conto AND opportun.codditt = anagra2.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "agente_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage4 ON opportun.op_agente = tabcage4.tb_codcage AND opportun.codditt = tabcage4.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "subagente_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage5 ON opportun.op_agente2 = tabcage5.tb_codcage AND opportun.codditt = tabcage5.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "concorrente_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcptr tabcptr1 ON opportun.op_codcptr = tabcptr1.tb_codcptr AND opportun.codditt = tabcptr1.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "partner_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra5 ON opportun.op_codpartn = anagra5.an_conto AND opportun.codditt = anagra5.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "campagna_opp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcamp ON opportun.codditt = tabcamp.codditt AND opportun.op_codcamp = tabcamp.tb_codcamp)")
                    End If
                    ' The activity lookups read columns of cract; each of the four assigned
                    ' operators has its own numbered organig name.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "tipo_att" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtaco ON cract.ca_codtaco = tabtaco.tb_codtaco AND cract.codditt = tabtaco.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_1_a" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig1 ON cract.ca_opinc = organig1.og_progr AND cract.codditt = organig1.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_2_a" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig2 ON cract.ca_opinc2 = organig2.og_progr AND cract.codditt = organig2.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_3_a" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig3 ON cract.ca_opinc3 = organig3.og_progr AND cract.codditt = organig3.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_4_a" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig4 ON cract.ca_opinc4 = organig4.og_progr AND cract.codditt = organig4.codditt)")
                    End If
                    ' Four aliases share the cractopp join. bCractOpp is kept in dttPar rather
                    ' than in a local variable, so once set it also stops the join in later calls
                    ' with the same dttPar unless something resets it.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_a_crm2" Or LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_a_stat_crm2" Or LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_a_dataes_crm2" Or LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_a_tempes_crm2" Then
                        ' CBool converts the stored text; '-1' reads as True, and '-1' is the
                        ' value written below.
                        If Not CBool(LeggidttPar(dttPar, "bCractOpp")) Then
                            ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN cractopp ON cract.ca_codcrac = cractopp.cap_codcrac AND cract.codditt = cractopp.codditt)")
                            ScrividttPar(dttPar, "bCractOpp", "-1")
                        End If
                    End If
                    ' The activity campaign joins tabcamp under the name tabcamp2, apart from the
                    ' opportunity campaign join.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "campagna_att" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcamp tabcamp2 ON cract.codditt = tabcamp2.codditt AND cract.ca_codcamp = tabcamp2.tb_codcamp)")
                    End If

                    ' The offer lookups read columns of testoff.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "op_incar_off" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig1 ON testoff.td_opinc = organig1.og_progr AND testoff.codditt = organig1.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "tipo_op_off" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtpbf ON testoff.td_tipobf = tabtpbf.tb_codtpbf AND testoff.codditt = tabtpbf.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "agente_off" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage3 ON testoff.td_codagen = tabcage3.tb_codcage AND testoff.codditt = tabcage3.codditt)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "subagente_off" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage4 ON testoff.td_codagen2 = tabcage4.tb_codcage AND testoff.codditt = tabcage4.codditt)")
                    End If

                    ' Scenario 10 names the family table tabcfam1 and other scenarios use tabcfam;
                    ' both match on family code and company.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "linea_off" Then
                        'aggiunto and testoff.codditt = tabcfam.codditt)
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 10 'scad/sc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcfam tabcfam1 ON testoff.td_codcfam = tabcfam1.tb_codcfam AND testoff.codditt = tabcfam1.codditt)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcfam ON testoff.td_codcfam = tabcfam.tb_codcfam AND testoff.codditt = tabcfam.codditt)")
                        End Select
                    End If

                    ' Cost centre and line are read from dwarehe; the line joins tabcfam under the
                    ' name tabcfam2.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "centro" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcena ON dwarehe.codditt = tabcena.codditt AND dwarehe.dw_codcena = tabcena.tb_codcena)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "linea" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcfam tabcfam2 ON dwarehe.codditt = tabcfam2.codditt AND dwarehe.dw_codcfam = tabcfam2.tb_codcfam)")
                    End If
                    ' The three cost-accounting aliases share the anagca join, and bSCAnaext lets
                    ' only the first of them add it. For scenarios other than 7 and 12 the flag is
                    ' still set, but no join is added.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "contoca" Or LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "descr2contoca" Or LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "grupporiclcosti" Then
                        If Not bSCAnaext Then
                            bSCAnaext = True
                            Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                                Case 7, 12
                                    ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                    AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagca ON dwarehe.codditt = anagca.codditt AND dwarehe.dw_contocontr = anagca.ac_conto)")

                                    ' Scenario 12 also joins anagca2, with one more ' ( ' to match
                                    ' its closing ')'.
                                    If NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) = 12 Then
                                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagca2 ON dwarehe.dw_contocontr = anagca2.ac_conto)")
                                    End If
                            End Select
                        End If
                    End If

                    ' The general-ledger account comes from priana, joined to anagra under the
                    ' name anagraCG.
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "contocg" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra AS anagraCG ON priana.codditt = anagraCG.codditt AND priana.pa_contocg = anagraCG.an_conto)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "mastroca" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 12, 13
                                ' Scenarios 12 and 13 add two joins here, so ' (( ' opens two
                                ' brackets at once. tabmac2 uses anagca3, joined just before it,
                                ' for its chart-of-accounts code.
                                ScrividttPar(dttPar, "strSQLANAGRA", " (( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagca anagca3 ON dwarehe.codditt = anagca3.codditt AND dwarehe.dw_contocontr = anagca3.ac_conto)")
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmac2 ON dwarehe.dw_codmaca = tabmac2.tb_codmac2 AND anagca3.ac_codpcca = tabmac2.tb_codpcca)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmaca ON dwarehe.codditt = tabmaca.codditt AND dwarehe.dw_codmaca = tabmaca.tb_codmaca)")
                        End Select

                    End If

                    ' Labour and worker lookups read columns of dwarehe.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Lavorazione" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tablavo ON dwarehe.codditt = tablavo.codditt AND dwarehe.dw_codlavo = tablavo.tb_codlavo)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Operaio" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcope ON dwarehe.codditt = tabcope.codditt AND dwarehe.dw_codcope = tabcope.tb_codcope)")
                    End If
                    ' Sector and area read columns of commess, so commess must already be in the
                    ' FROM text for these joins to resolve.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Settore" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabseta ON commess.codditt = tabseta.codditt AND commess.co_codseta = tabseta.tb_codseta)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Area" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabarea ON commess.codditt = tabarea.codditt AND commess.co_codarea = tabarea.tb_codarea)")
                    End If

#Region "PRIMA NOTA"
                    ' The same tabmast join as Mastro_cont, under another alias.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Mastro_conto" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmast ON anagra.an_codmast = tabmast.tb_codmast AND anagra.an_codpcon = tabmast.tb_codpcon)")
                    End If
                    ' Prima nota lookups read columns of prinot; counter-entry and
                    ' customer/supplier accounts join anagra as anagra1 and anagra3.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Controp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra1 ON prinot.pn_controp = anagra1.an_conto AND prinot.codditt = anagra1.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "ContoCF" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra3 ON prinot.pn_contocf = anagra3.an_conto AND prinot.codditt = anagra3.codditt)")
                    End If
                    ' The VAT code is joined on the code only, without codditt.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Cod_iva" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabciva ON prinot.pn_codiva = tabciva.tb_codciva)")
                    End If
#End Region

#Region "NOTA SPESE"
                    'dimensioni chiamate/nota spese 
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Oper_incar_chiam" Then
                        ' Call dimensions read columns of nnchiam, and each operator role uses its
                        ' own numbered organig name.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig2 ON nnchiam.op_opinc = organig2.og_progr AND nnchiam.codditt = organig2.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Mod_acq_chiam" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabperv tabperv2 ON nnchiam.op_codperv = tabperv2.tb_codperv AND nnchiam.codditt = tabperv2.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Tipo_chiam" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtchi ON nnchiam.op_codtchi = tabtchi.tb_codtchi AND nnchiam.codditt = tabtchi.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Caus_chius" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmsos ON nnchiam.op_codmsos = tabmsos.tb_codmsos AND nnchiam.codditt = tabmsos.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Commessa_chiam" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN commess ON nnchiam.op_commeca = commess.co_comme AND nnchiam.codditt = commess.codditt)")
                    End If
                    ' The cost centre is read from nnchiam here, whereas the alias centro above
                    ' reads it from dwarehe.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Centro_costo" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcena ON nnchiam.op_codcena = tabcena.tb_codcena AND nnchiam.codditt = tabcena.codditt)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Operat_resp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig3 ON nnchiam.op_opresp = organig3.og_progr AND nnchiam.codditt = organig3.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Op_ricev_chiam" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig4 ON nnchiam.op_opricc = organig4.og_progr AND nnchiam.codditt = organig4.codditt)")
                    End If
#End Region

#Region "SCRITTURE ATTIVITA' CONSULENTI"
                    ' Consultant-activity lookups read attconsc for the header and attconscd for
                    ' the detail rows.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Cod_tipo_att" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtaco ON attconsc.ac_codtaco = tabtaco.tb_codtaco AND attconsc.codditt = tabtaco.codditt)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Oper_inc_att" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN organig organig5 ON attconsc.ac_opinc = organig5.og_progr AND attconsc.codditt = organig5.codditt)")
                    End If


                    ' The billed article joins artico under the name artico1.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Articolo_fatt" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN artico artico1 ON attconscd.acd_codart = artico1.ar_codart AND attconscd.codditt = artico1.codditt)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Conto_CA" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagca ON attconscd.acd_contoca = anagca.ac_conto AND attconscd.codditt = anagca.codditt)")
                    End If
#End Region

#Region "MOVIMENTAZIONI OFFERTA"
                    ' Offer-row lookups read columns of movoff.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Forn_riga" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra2 ON movoff.mo_codforn = anagra2.an_conto AND movoff.codditt = anagra2.codditt)")
                    End If

                    ' Only scenario 10 gets a join for the row family; in any other scenario this
                    ' alias adds nothing.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Famiglia_riga" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 10 'scad/sc
                                'aggiunto and  movoff.codditt = tabcfam2.codditt)
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcfam tabcfam2 ON movoff.mo_codcfam = tabcfam2.tb_codcfam AND movoff.codditt = tabcfam2.codditt)")
                        End Select
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promoz_riga" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabtpro ON movoff.mo_codtpro = tabtpro.tb_codtpro AND movoff.codditt = tabtpro.codditt)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Caus_rif_riga" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabmsos ON movoff.mo_codmsos = tabmsos.tb_codmsos AND movoff.codditt = tabmsos.codditt)")
                    End If
                    ' The counter-entry of the instalment is read from scaden and resolved through
                    ' anagra under the name anagra1.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Controp_sca" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagra1 ON scaden.sc_controp = anagra1.an_conto AND scaden.codditt = anagra1.codditt)")
                    End If
#End Region

#Region "SCADENZE"
                    ' Payment, agent, bank and subtype lookups read scaden in scenario 11 and
                    ' dwarehe in scenario 14. Other scenarios add no join for these aliases, and
                    ' no bracket either.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Cod_pag" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 11 'scad/sc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabpaga ON scaden.sc_codpaga = tabpaga.tb_codpaga)")
                            Case 14 'scad/doc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabpaga ON dwarehe.dw_codpaga = tabpaga.tb_codpaga)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Cod_agente" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 11 'scad/sc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage6 ON scaden.sc_codcage = tabcage6.tb_codcage AND scaden.codditt = tabcage6.codditt)")
                            Case 14 'scad/doc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcage tabcage6 ON dwarehe.dw_codcage = tabcage6.tb_codcage AND dwarehe.codditt = tabcage6.codditt)")
                        End Select
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Cod_banca" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 11 'SC
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabbanc ON scaden.sc_codbanc = tabbanc.tb_codbanc AND scaden.codditt = tabbanc.codditt)")
                            Case 14 'doc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabbanc ON dwarehe.dw_codlavo = tabbanc.tb_codbanc AND dwarehe.codditt = tabbanc.codditt)")
                        End Select
                    End If

                    ' The import type is matched on company, scenario code and scenario
                    ' progressive of dwarehe.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Tipo_importazione" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN dwimpsce ON dwarehe.codditt = dwimpsce.codditt AND dwarehe.dw_scenario = dwimpsce.sce_codscen AND dwarehe.dw_sceprogr = dwimpsce.sce_progr)")
                    End If


                    '*****CONSOLIDATO****
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "divisione" Then
                        ' Consolidation lookups read columns of dwarehe: division, plant, customer
                        ' as anagraCL, and causal via dw_livrib.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabdivi ON dwarehe.codditt = tabdivi.codditt AND dwarehe.dw_coddivi = tabdivi.tb_coddivi)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "stab_neg_fil" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstab ON dwarehe.codditt = tabstab.codditt AND dwarehe.dw_codstab = tabstab.tb_codstab)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "clienteca" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagraCL ON dwarehe.codditt = anagraCL.codditt AND dwarehe.dw_codcli = anagraCL.an_conto)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "caus_ca" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcaca ON dwarehe.dw_livrib = tabcaca.tb_codcaca)")
                    End If

                    '***** CONTO CG COLLEGATO
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "contocgcoll" Then
                        ' The linked CG account needs two joins, one for each linked row, priana2
                        ' and priana2b. They provide the anagraCG and anagraCG2 names used by the
                        ' select expressions above.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagraCG ON priana2.codditt = anagraCG.codditt AND priana2.pa2_contocg = anagraCG.an_conto)")
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagraCG2 ON priana2b.codditt = anagraCG2.codditt AND priana2b.pa2_contocg = anagraCG2.an_conto)")
                    End If

                    '*****CENTRI DI COSTO COLLEGATI
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "centro_cp" Then
                        ' The linked-row lookups below all read columns of priana2b, each under a
                        ' table name ending in 'b'.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcena tabcenab ON priana2b.codditt = tabcenab.codditt AND priana2b.pa2_codcena = tabcenab.tb_codcena)")
                    End If

                    '*****COMMESSA COLLEGATA
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "commessa_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN commess commessb ON priana2b.pa2_commeca = commessb.co_comme AND priana2b.codditt = commessb.codditt)")
                    End If

                    '*****SUBCOMMESSA COLLEGATA
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "subcommessa_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN subcomm subcommb ON priana2b.pa2_subcommeca = subcommb.sco_subcommeca AND priana2b.codditt = subcommb.codditt AND priana2b.pa2_commeca = subcommb.sco_commeca)")
                    End If

                    '*****LINEA COLLEGATA
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "linea_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcfam tabcfamb ON priana2b.codditt = tabcfamb.codditt AND priana2b.pa2_codcfam = tabcfamb.tb_codcfam)")
                    End If

                    '*****DIVISIONE COLLEGATA
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "divisione_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabdivi tabdivib ON priana2b.codditt = tabdivib.codditt AND priana2b.pa2_coddivi = tabdivib.tb_coddivi)")
                    End If

                    '****STABILIMENTO COLLEGATO
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "stab_neg_fil_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstab tabstabb ON priana2b.codditt = tabstabb.codditt AND priana2b.pa2_codstab = tabstabb.tb_codstab)")
                    End If

                    '*****CLIENTE TRASFERIMENTO COLLEGATO
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "clienteca_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagraCLb ON priana2b.codditt = anagraCLb.codditt AND priana2b.pa2_codcli = anagraCLb.an_conto)")
                    End If

                    '****CONTO A.C. COLLEGATO
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "contoca_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagca anagcab ON priana2b.codditt = anagcab.codditt AND priana2b.pa2_conto = anagcab.ac_conto)")
                    End If

                    '****PRODOTTO COLLEGATO
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "prodotto_cp" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN artico articob ON priana2b.codditt = articob.codditt AND priana2b.pa2_codart = articob.ar_codart)")
                    End If


                    '****SCENARIOLAVORAZIONI A LAVO
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "lavorazione_lavo" Then
                        ' Labour-scenario lookups read columns of lavmano and commess2.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tablavo tablavoLa ON lavmano.codditt = tablavoLa.codditt AND lavmano.lcm_codlavo = tablavoLa.tb_codlavo)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "operaio_lavo" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcope tabcopeLa ON lavmano.codditt = tabcopeLa.codditt AND lavmano.lcm_codcope = tabcopeLa.tb_codcope)")
                    End If
                    If LCase(NTSCStr(TabdimeRow.Item("tb_alias"))) = "conto_di_comm_lavo" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN anagra anagraCOM ON commess2.codditt = anagraCOM.codditt AND commess2.co_conto = anagraCOM.an_conto)")
                    End If

                    '*****SOTTOTIPO
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Sottotipo" Then
                        ' The subtype reads scaden in scenario 11 and dwarehe.dw_magaz in scenario
                        ' 14.
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 11 'scad/sc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstpg ON scaden.sc_codstpg = tabstpg.tb_codstpg)")
                            Case 14 'scad/doc
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstpg ON dwarehe.dw_magaz = tabstpg.tb_codstpg)")
                        End Select
                    End If

                    ' The auto-note lookup for the accounting side reads scaden. The two
                    ' non-accounting lookups below read scadenec, each under its own name.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Nota_aut_cont" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabnaut ON scaden.sc_codnaut = tabnaut.tb_codnaut)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Nota_aut_ncont" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabnaut tabnaut2 ON scadenec.sc_codnaut = tabnaut2.tb_codnaut)")
                    End If
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Causale_ncont" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabcauc tabcauc2 ON scadenec.sc_causale = tabcauc2.tb_codcauc)")
                    End If


                    '*****PAGAMENTO 2
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Pagamento2" Then
                        ' The second payment joins tabpaga under the name tabpaga2, matched on the
                        ' code only.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabpaga tabpaga2 ON dwarehe.dw_codpaga2 = tabpaga2.tb_codpaga)")
                    End If

                    '*****STABILIMENTO
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Stabilimento" Then
                        ' The plant uses the name tabstab2, apart from the stab_neg_fil join on
                        ' tabstab.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstab tabstab2 ON dwarehe.codditt = tabstab2.codditt AND dwarehe.dw_codstab = tabstab2.tb_codstab)")
                    End If

                    '*****TESSERA
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Tessera" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN refites ON dwarehe.codditt = refites.codditt AND dwarehe.dw_codtes = refites.ret_codtes)")
                    End If

                    '*****CODICE DI PUNTO CASSA
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Punto_Cassa" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepc ON dwarehe.codditt = tabrepc.codditt AND dwarehe.dw_codrepc = tabrepc.tb_codrepc)")
                    End If

                    '*****PROMOZIONE
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione1" Then
                        ' The six promotion codes each join tabrepr under their own name.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr ON dwarehe.codditt = tabrepr.codditt AND dwarehe.dw_codrepr1 = tabrepr.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione2" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr2 ON dwarehe.codditt = tabrepr2.codditt AND dwarehe.dw_codrepr2 = tabrepr2.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione3" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr3 ON dwarehe.codditt = tabrepr3.codditt AND dwarehe.dw_codrepr3 = tabrepr3.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione4" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr4 ON dwarehe.codditt = tabrepr4.codditt AND dwarehe.dw_codrepr4 = tabrepr4.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione5" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr5 ON dwarehe.codditt = tabrepr5.codditt AND dwarehe.dw_codrepr5 = tabrepr5.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione6" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr6 ON dwarehe.codditt = tabrepr6.codditt AND dwarehe.dw_codrepr6 = tabrepr6.tb_codrepr)")
                    End If

                    '*****CODICE REPARTO APPLICATO
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione1_Applicata" Then
                        ' The _Applicata variants repeat the promotion joins under names ending in
                        ' 'out', so both sets can be chosen together.
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr1out ON dwarehe.codditt = tabrepr1out.codditt AND dwarehe.dw_codrepr1 = tabrepr1out.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione2_Applicata" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr2out ON dwarehe.codditt = tabrepr2out.codditt AND dwarehe.dw_codrepr2 = tabrepr2out.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione3_Applicata" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr3out ON dwarehe.codditt = tabrepr3out.codditt AND dwarehe.dw_codrepr3 = tabrepr3out.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione4_Applicata" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr4out ON dwarehe.codditt = tabrepr4out.codditt AND dwarehe.dw_codrepr4 = tabrepr4out.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione5_Applicata" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr5out ON dwarehe.codditt = tabrepr5out.codditt AND dwarehe.dw_codrepr5 = tabrepr5out.tb_codrepr)")
                    End If

                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Promozione6_Applicata" Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabrepr tabrepr6out ON dwarehe.codditt = tabrepr6out.codditt AND dwarehe.dw_codrepr6 = tabrepr6out.tb_codrepr)")
                    End If

                    ' Status comes from leads for scenarios 2, 3, 4, 5, 9 and 10 and from anagra
                    ' for every other scenario.
                    If NTSCStr(TabdimeRow.Item("tb_alias")) = "Stato" Then
                        Select Case NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                            Case 2, 3, 4, 5, 9, 10 'scen. che partono dal leads
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstat ON leads.le_stato = tabstat.tb_codstat)")
                            Case Else
                                ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                                AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN tabstat ON anagra.an_stato = tabstat.tb_codstat)")
                        End Select
                    End If
#End Region

                    ' After the built-in handling, RidefinisciQuery_ is called for every row,
                    ' whatever the alias, with the alias and dttPar.
                    RidefinisciQuery_(NTSCStr(TabdimeRow.Item("tb_alias")), dttPar)

                    ' Clears the reference at the end of each pass; the next pass reassigns it
                    ' from DatiTabdime.
                    TabdimeRow = Nothing
                Next IndexTabdime

                ' Scenario 1 gets movement joins after all dimensions, based on two flags in
                ' dttPar.
                If NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) = 1 Then 'aggiuni select e join in  base alle opzioni
                    ' The flag value is used directly as the condition; under Option Strict Off a
                    ' text such as '-1' converts to True. When it is set, movord is joined on the
                    ' order keys and movmag on the document type, year, series, number and row of
                    ' dwarehe.
                    If LeggidttPar(dttPar, "bGestJoinMov") Then
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN movord ON dwarehe.codditt = movord.codditt AND dwarehe.dw_motipork = movord.mo_tipork AND dwarehe.dw_moanno = movord.mo_anno AND dwarehe.dw_moserie = movord.mo_serie AND dwarehe.dw_monumord = movord.mo_numord AND dwarehe.dw_moriga = movord.mo_riga)")
                        ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                        AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN movmag ON dwarehe.codditt = movmag.codditt AND dwarehe.dw_tipork = movmag.mm_tipork AND dwarehe.dw_anno = movmag.mm_anno AND dwarehe.dw_serie = movmag.mm_serie AND dwarehe.dw_numdoc = movmag.mm_numdoc AND dwarehe.dw_riga = movmag.mm_riga)") 'aggiunto riga riferimento direte da movimenti al movcostimovmag 
                    Else
                        ' Consulted only when bGestJoinMov is false. It joins movord the same way
                        ' but matches movmag through other dwarehe columns.
                        If LeggidttPar(dttPar, "bGestJoinMov2") = "-1" Then
                            '------------ Caso alternativo
                            ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN movord ON dwarehe.codditt = movord.codditt AND dwarehe.dw_motipork = movord.mo_tipork AND dwarehe.dw_moanno = movord.mo_anno AND dwarehe.dw_moserie = movord.mo_serie AND dwarehe.dw_monumord = movord.mo_numord AND dwarehe.dw_moriga = movord.mo_riga)")
                            'modificaro  anno serie e numdok
                            ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                            ' Here the movmag key parts come from dw_origca, dw_coddivi, dw_tipore
                            ' and dw_idrigarg, paired with dw_riga.
                            AccodadttPar(dttPar, "strSQLONANAGRA", " LEFT JOIN movmag ON dwarehe.codditt = movmag.codditt AND dwarehe.dw_origca = movmag.mm_tipork AND dwarehe.dw_coddivi = movmag.mm_anno AND dwarehe.dw_tipore = movmag.mm_serie AND dwarehe.dw_idrigarg = movmag.mm_numdoc AND dwarehe.dw_riga = movmag.mm_riga)") 'aggiunto riga riferimento direte da movimenti al movcostimovmag 
                            '-----------------------------
                        End If
                    End If
                End If
            End If 'se ci sono delle dimensioni

            ' Called whether or not dimensions were found, and before the trimming below, so any
            ' text it leaves in these entries is trimmed too.
            RidefinisciQueryAggiungiJoin(dttPar)

            '******AGGIUSTAMENTO FINALE*******
            'risolve il problema delle ultime virgole (e spazi)
            If Len(LeggidttPar(dttPar, "strStringa")) > 0 Then
                ' Drops the last three characters, the ' , ' that every select entry built in this
                ' method ends with. 'an_zona as Zona , an_categ as Categoria , ' becomes 'an_zona
                ' as Zona , an_categ as Categoria'. The GROUP BY and ORDER BY texts are not
                ' trimmed here.
                ScrividttPar(dttPar, "strStringa", Mid(LeggidttPar(dttPar, "strStringa"), 1, Len(LeggidttPar(dttPar, "strStringa")) - 3))
            Else
                ' An empty select list returns False before the scenario 1 anaext step and the
                ' join trimming run.
                Return False
            End If

            ' For scenario 1, one more ' ( ' is prepended to strSQLANAGRA when bGestAnaextC is set
            ' and the select list mentions anaext in any capitalisation. No matching join is added
            ' here.
            If NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) = 1 Then
                'senza le dimensioni per gli scenari comuni non va a puntare a seconda se c'e' o meno l'anaext
                If LeggidttPar(dttPar, "bGestAnaextC") And InStr(1, LCase(LeggidttPar(dttPar, "strStringa")), "anaext") <> 0 Then
                    ScrividttPar(dttPar, "strSQLANAGRA", " ( " & LeggidttPar(dttPar, "strSQLANAGRA"))
                End If
            End If

            ' Removes the last character of the join text. When the last join appended is one of
            ' those above, that character is its closing ')'. For example, '... AND anagra.codditt
            ' = tabzone.codditt)' becomes '... AND anagra.codditt = tabzone.codditt'. An empty
            ' join text is left alone.
            If Len(LeggidttPar(dttPar, "strSQLONANAGRA")) > 0 Then
                ScrividttPar(dttPar, "strSQLONANAGRA", Mid(LeggidttPar(dttPar, "strSQLONANAGRA"), 1, Len(LeggidttPar(dttPar, "strSQLONANAGRA")) - 1))
            End If

            ' Success is set only after all trimming; the early Return False path never reaches
            ' it.
            QueryGenerica = True


            Exit Function
        Catch Err As Exception
            ' Any failure, for instance a missing TABDIME table leaving Tables(...) as Nothing, is
            ' wrapped by GestError into an NTSException with an empty function name and rethrown.
            ' Errors therefore never surface as a False result.
            Throw New NTSException(GestError(Err, Me, sNomeFunzione, oApp.InfoError, "", False))
        End Try
    End Function
End Class
