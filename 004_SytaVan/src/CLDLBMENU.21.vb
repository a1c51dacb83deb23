Option Strict Off
Option Explicit On

Imports System.Data.Common

Partial Public Class CLDLBMENU
    Inherits CLD__BASE


    ''' <summary>
    ''' Builds the analysis query in strSQLH. In drill-down mode it leaves the SQL in strSQLV.
    ''' Otherwise it loads the rows into dsDwarehe. Returns False only when QueryGenerica fails. Any
    ''' exception is rethrown as NTSException.
    ''' </summary>
    Public Overridable Function CreaQuery(ByVal dsAggiorna As DataSet, ByRef dsDwarehe As DataSet, ByRef dttPar As DataTable) As Boolean
        ' rwDeskDime holds the group-5 rows of TABDIME. It is filled once for the SELECT list and
        ' filled again for the zero-value filter, so the two loops can see different rows.
        Dim rwDeskDime() As DataRow
        ' nRigadttPar is the shared index of both loops over rwDeskDime. It runs from 0 to Length
        ' - 1, so an empty selection skips the loop body entirely.
        Dim nRigadttPar As Integer
        ' nNumrectab is the scenario threshold. It is compared with nTipoScenario when the FROM
        ' pieces are built and again when they are appended.
        Dim nNumrectab As Integer
        ' strMisura names the aggregate wrapped around a plain field. It is set back to "Sum" for
        ' each field before the scenario-11 check can change it.
        Dim strMisura As String
        ' strErr is passed to GestError in the Catch block and stays empty unless something
        ' assigns it.
        Dim strErr As String
        ' nOrdinePers is used only as a 0/1 flag telling whether TABSCEN supplied a custom
        ' ordering.
        Dim nOrdinePers As Integer
        ' tbTabscen receives the TABSCEN row read by ValCodiceDb, from which tb_order is taken.
        Dim tbTabscen As DataTable
        Dim ex As Exception

        strErr = ""
        strMisura = ""
        ' With 1000 as the threshold, any scenario numbered up to 1000 has its FROM clause
        ' assembled from the strSQL* pieces. Higher numbers take the whole FROM text from
        ' strSQLFromScenario.
        nNumrectab = 1000

        Try


            ' These keys are reset at the start so that text left from an earlier call cannot leak
            ' into this query. strPosSelect and bCractOpp start at "0", the rest start empty.
            SvuotaCreaRigadttPar(dttPar, "strSQLANAGRA", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strSQLARTICO", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strSQLONANAGRA", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strSQLONARTICO", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strStringa", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strStringaGroupby", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strStringaOrderby", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strSQLFINE", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strSQLFINE2", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strWHERE2", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strStringaHaving", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strTmpAnaext", "", "R")
            SvuotaCreaRigadttPar(dttPar, "nZeri", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strTmp", "", "R")
            SvuotaCreaRigadttPar(dttPar, "strErr", "", "R")
            SvuotaCreaRigadttPar(dttPar, "bCractOpp", "0", "R")
            SvuotaCreaRigadttPar(dttPar, "strPosSelect", "0", "R")
            SvuotaCreaRigadttPar(dttPar, "strSQLValoriZero", "", "R")

            ' QueryGenerica runs after the reset and before strSQLH is started. If it fails, the
            ' function returns before any SQL is written or any recordset is opened.
            If Not QueryGenerica(dsAggiorna, dttPar) Then Return False
            ' "N" takes every group-5 field. Any other value takes only the fields marked as
            ' selected.
            If CLN__STD.NTSCStr(LeggidttPar(dttPar, "strAlimSolofsel")) = "N" Then
                ' These DataTable.Select filters use ADO.NET expression syntax against the
                ' in-memory TABDIME table, not SQL sent to the database.
                rwDeskDime = dsAggiorna.Tables!TABDIME.Select("tb_gruppo = 5")
            Else
                rwDeskDime = dsAggiorna.Tables!TABDIME.Select("xx_selez = 'S' AND tb_gruppo = 5")
            End If
            ' ScrividttPar overwrites strSQLH, so any text left from an earlier call is discarded
            ' here. Each column appended below ends with a comma, and the next text appended to
            ' strSQLH follows straight after that comma.
            ScrividttPar(dttPar, "strSQLH", "SELECT")
            For nRigadttPar = 0 To rwDeskDime.Length - 1
                ' RidefinisciQuerySelectFieldName receives only dttPar, not the current TABDIME
                ' row. When it returns False, the current field is skipped and nothing is appended
                ' for it.
                If RidefinisciQuerySelectFieldName(dttPar) = False Then
                    'only for not load query
                Else
                    ' Fields that already start with an aggregate are used as they are, and only
                    ' in the normal grouped query. In drill-down mode (bCellDblClick = "-1") they
                    ' are left out, and the other fields are listed raw instead of summed.
                    If CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_FIELDNAME).ToLower.StartsWith("count(") _
                        Or CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_FIELDNAME).ToLower.StartsWith("sum(") _
                        Or CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_FIELDNAME).ToLower.StartsWith("min(") _
                        Or CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_FIELDNAME).ToLower.StartsWith("max(") Then

                        ' Here the field text already contains its own aggregate, so it is copied
                        ' as it is with its alias. For example, "count(x)" with alias "n" appends
                        ' " count(x) As n,".
                        If LeggidttPar(dttPar, "bCellDblClick") <> "-1" Then
                            AccodadttPar(dttPar, "strSQLH", " " + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_FIELDNAME) + " As " + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_ALIAS) + ",")
                        End If

                    Else
                        ' In drill-down mode every other measure is listed without an aggregate,
                        ' so the query returns detail rows rather than totals.
                        If LeggidttPar(dttPar, "bCellDblClick") = "-1" Then
                            AccodadttPar(dttPar, "strSQLH", " " + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_FIELDNAME) + " As " + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_ALIAS) + ",")
                        Else
                            strMisura = "Sum"
                            ' The value in the first row, second column of dttPar selects these
                            ' special cases. For scenario 11, dw_colli is aggregated with MIN
                            ' instead of Sum. This check ignores case, but the one on the next
                            ' line is case-sensitive.
                            If dttPar.Rows(0).Item(1).ToString = "11" And CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!tb_fieldname).ToLower = "dwarehe.dw_colli" Then
                                strMisura = "MIN"
                            End If
                            ' Rows whose dw_tipork is outside the listed codes add 0 to the
                            ' invoiced quantity instead of their own value.
                            If dttPar.Rows(0).Item(1).ToString = "1" And CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!tb_fieldname) = "dwarehe.dw_quantfatt" Then
                                AccodadttPar(dttPar, "strSQLH", " " + strMisura + _
                                "(CASE WHEN dwarehe.dw_tipork NOT IN ('£', 'F', 'D', 'K', 'A', 'E', 'C', 'L', 'J', 'N', 'T', 'S', 'P') THEN 0 ELSE dwarehe.dw_quantfatt END) As " _
                                + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_ALIAS) + ",")
                            Else
                                ' This is the general case. For a field x with alias a it appends
                                ' " Sum(x) As a,", or " MIN(x) As a," when the scenario-11 rule
                                ' above has changed strMisura.
                                AccodadttPar(dttPar, "strSQLH", " " + strMisura + "(" + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!tb_fieldname) + ") As " + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!TB_ALIAS) + ",")
                            End If
                        End If
                    End If
                End If
            Next
            ' The flags in dttPar are stored as text and compared with "-1", not with a Boolean.
            If LeggidttPar(dttPar, "bEscludiValZero") = "-1" Then
                ' This always takes only the selected group-5 fields, even when strAlimSolofsel is
                ' "N". The zero filter can therefore cover fewer measures than the SELECT list.
                rwDeskDime = dsAggiorna.Tables!TABDIME.Select("xx_selez = 'S' AND tb_gruppo = 5")
                For nRigadttPar = 0 To rwDeskDime.Length - 1
                    ' InStr here uses the module's Option Compare setting, and it looks for
                    ' "count" anywhere in the field text, not only at the start. Fields containing
                    ' it are left out of the zero test.
                    If InStr(1, CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!tb_fieldname), "count") = 0 Then
                        ' The opening " AND NOT (" is written only once, when the key is still
                        ' empty after the reset at the top.
                        If LeggidttPar(dttPar, "strSQLValoriZero") = "" Then
                            ScrividttPar(dttPar, "strSQLValoriZero", " AND NOT (")
                        End If
                        If LeggidttPar(dttPar, "strSQLValoriZero") = " AND NOT (" Then
                            ' The first measure goes straight after the opening parenthesis and
                            ' later ones are joined with AND. For measures a and b the result is "
                            ' AND NOT (a = 0 AND b = 0 )". A row is dropped only when every
                            ' selected non-count measure is zero.
                            AccodadttPar(dttPar, "strSQLValoriZero", CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!tb_fieldname) + " = 0 ")
                        Else
                            AccodadttPar(dttPar, "strSQLValoriZero", "AND " + CLN__STD.NTSCStr(rwDeskDime(nRigadttPar)!tb_fieldname) + " = 0 ")
                        End If
                    End If
                Next nRigadttPar
                ' If every selected measure contains "count", the key stays empty and no closing
                ' parenthesis is added. The WHERE step later then appends only a space.
                If LeggidttPar(dttPar, "strSQLValoriZero") <> "" Then
                    AccodadttPar(dttPar, "strSQLValoriZero", ")")
                End If
            End If
            ' The drill-down key columns below are added only for the listed scenarios. Each ends
            ' with a comma, like the measure columns, so the SELECT list stays continuous.
            If LeggidttPar(dttPar, "bCellDblClick") = "-1" And LeggidttPar(dttPar, "nTipoScenario") = "7" Then
                AccodadttPar(dttPar, "strSQLH", " priana.pa_numreg As numregcg, dwarehe.dw_rigaoff As rigaoff,")
            End If
            If LeggidttPar(dttPar, "bCellDblClick") = "-1" And LeggidttPar(dttPar, "nTipoScenario") = "8" Then
                AccodadttPar(dttPar, "strSQLH", " prinot.pn_numreg As numregcg,")
            End If
            If LeggidttPar(dttPar, "bCellDblClick") = "-1" And (LeggidttPar(dttPar, "nTipoScenario") = "5" Or LeggidttPar(dttPar, "nTipoScenario") = "10") Then
                AccodadttPar(dttPar, "strSQLH", " leads.le_codlead As cod_lead,")
            End If
            If LeggidttPar(dttPar, "bCellDblClick") = "-1" And LeggidttPar(dttPar, "nTipoScenario") = "12" Then
                AccodadttPar(dttPar, "strSQLH", " priana2.pa2_numreg As numregcg, priana2.pa2_riga as riga, dwarehe.dw_rigaoff As rigaoff, priana2.pa2_mmtipork As tipo_record, priana2.pa2_idlavmano As idlavmano,")
            End If
            If LeggidttPar(dttPar, "bTop0") = "-1" Then
                ' LCase with a binary compare finds "select" whatever its case. InStr gives a
                ' 1-based position, or 0 when it is absent. The result is stored as text because
                ' dttPar holds strings.
                ScrividttPar(dttPar, "strPosSelect", CLN__STD.NTSCStr(InStr(1, LCase(LeggidttPar(dttPar, "strSQLH")), "select", CompareMethod.Binary)))
                ' When no "select" is found, the position stays "0" and strSQLH is left unchanged,
                ' so TOP 0 is not inserted.
                If CLN__STD.NTSCInt(LeggidttPar(dttPar, "strPosSelect")) <> 0 Then
                    ScrividttPar(dttPar, "strPosSelect", CLN__STD.NTSCStr(CLN__STD.NTSCInt(LeggidttPar(dttPar, "strPosSelect")) - 1))
                    ' Worked example: for "SELECT x," InStr gives 1, the position becomes 0, Left
                    ' keeps the first 6 characters "SELECT", and the result is "SELECT TOP 0  x,".
                    ' The query then returns the column layout with no rows. Only the first
                    ' "select" in the text is changed.
                    ScrividttPar(dttPar, "strSQLH", Left(LeggidttPar(dttPar, "strSQLH"), CLN__STD.NTSCInt(LeggidttPar(dttPar, "strPosSelect")) + 6) + " TOP 0 " _
                                + Right(LeggidttPar(dttPar, "strSQLH"), Len(LeggidttPar(dttPar, "strSQLH")) - (CLN__STD.NTSCInt(LeggidttPar(dttPar, "strPosSelect")) + 6)))
                End If
            End If
            ' RidefinisciQuerySelect is called after the SELECT list and any TOP 0 are in place,
            ' and before the FROM text is appended.
            RidefinisciQuerySelect(dttPar)

            ' Scenarios whose FROM continues with strSQLARTICO end with a join keyword here.
            ' Unlisted scenarios get an empty FROM, to be filled by the override or by
            ' strSQLFromScenario.
            Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                Case 1
                    ' strStringa is appended right after the SELECT list's trailing comma, before
                    ' FROM. strSQLANAGRA is read here before any opening parenthesis is prefixed
                    ' to it further down.
                    AccodadttPar(dttPar, "strSQLH", " " + LeggidttPar(dttPar, "strStringa") + " FROM " + LeggidttPar(dttPar, "strSQLANAGRA") + " INNER JOIN ")
                Case 3, 7, 12, 13
                    AccodadttPar(dttPar, "strSQLH", " " + LeggidttPar(dttPar, "strStringa") + " FROM " + LeggidttPar(dttPar, "strSQLANAGRA") + " LEFT JOIN ")
                Case 2, 4, 5, 8, 9, 10, 11, 14
                    AccodadttPar(dttPar, "strSQLH", " " + LeggidttPar(dttPar, "strStringa") + " FROM " + LeggidttPar(dttPar, "strSQLANAGRA"))
                Case Else
                    AccodadttPar(dttPar, "strSQLH", " " + LeggidttPar(dttPar, "strStringa") + " FROM ")
            End Select
            ' RidefinisciQueryFrom runs once the head of the FROM clause is in strSQLH, before the
            ' join pieces are chosen.
            RidefinisciQueryFrom(dttPar)
            If CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) <= nNumrectab Then
                ' The parenthesis is prefixed only when strSQLONARTICO has text. strSQLANAGRA has
                ' already been used in the FROM head above, so this changes only the key's stored
                ' value for later steps.
                If Len(LeggidttPar(dttPar, "strSQLONARTICO")) <> 0 Then
                    ' This opening parenthesis pairs with the ")" that closes the artico join.
                    ScrividttPar(dttPar, "strSQLANAGRA", " (" + LeggidttPar(dttPar, "strSQLANAGRA"))
                End If
                Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                    ' These five scenarios are the ones that ended the FROM head with a join
                    ' keyword, so they need the ON condition for artico.
                    Case 1, 3, 7, 12, 13
                        ' The closing parenthesis belongs to the nested-join syntax. Every ")"
                        ' added here and in strSQLFINE2 must match an opening parenthesis already
                        ' in front of the FROM text, or the SQL will not parse.
                        ScrividttPar(dttPar, "strSQLFINE", " ON dwarehe.dw_codart = artico.ar_codart AND dwarehe.codditt = artico.codditt)")
                    ' For these scenarios strSQLFINE is cleared. For an unlisted scenario it keeps
                    ' whatever it held after the reset and QueryGenerica.
                    Case 2, 4, 5, 8, 9, 10, 11, 14
                        ScrividttPar(dttPar, "strSQLFINE", "")
                End Select
                ' RidefinisciQueryOnArtico runs after strSQLFINE is chosen and before strSQLFINE2,
                ' so any change it makes to these keys is in place when they are joined.
                RidefinisciQueryOnArtico(dttPar)
                Select Case CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario"))
                    Case 1
                        ' The test is True only when bGestAnaextC is set and "anaext" occurs in
                        ' strSQLH before the first " from ". Without " from ", InStr gives 0, Left
                        ' gives "", and the test fails. When it holds, the Else branch adds the
                        ' anaext join, which closes one more parenthesis than this branch.
                        If Not (LeggidttPar(dttPar, "bGestAnaextC") And Not InStr(1, LCase(Left(LeggidttPar(dttPar, "strSQLH"), InStr(1, LCase(LeggidttPar(dttPar, "strSQLH")), " from ", CompareMethod.Binary))), "anaext", CompareMethod.Binary) = 0) Then
                            ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN anagra ON dwarehe.dw_conto = anagra.an_conto AND dwarehe.codditt = anagra.codditt) LEFT JOIN artroot ON artico.codditt = artroot.codditt AND artico.ar_codroot = artroot.arr_codroot")
                        Else
                            ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN anagra ON dwarehe.dw_conto = anagra.an_conto AND dwarehe.codditt = anagra.codditt) LEFT JOIN anaext ON anagra.an_conto = anaext.ax_conto AND anagra.codditt = anaext.codditt) LEFT JOIN artroot ON artico.codditt = artroot.codditt AND artico.ar_codroot = artroot.arr_codroot")
                        End If
                    Case 2
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN leads ON dwarehe.dw_conto = leads.le_codlead AND dwarehe.codditt = leads.codditt ")
                    Case 3
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN opportun ON dwarehe.dw_conto = opportun.op_codoppo AND dwarehe.codditt = opportun.codditt) INNER JOIN leads ON opportun.op_codlead = leads.le_codlead AND opportun.codditt = leads.codditt")
                    Case 4
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN cract ON dwarehe.dw_conto = cract.ca_codcrac AND dwarehe.codditt = cract.codditt) INNER JOIN leads ON cract.ca_codlead = leads.le_codlead AND cract.codditt = leads.codditt) LEFT JOIN opportun ON cract.codditt = opportun.codditt AND cract.ca_codoppo = opportun.op_codoppo")
                    Case 5
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN testoff ON dwarehe.dw_tipork = testoff.td_tipork AND dwarehe.dw_anno = testoff.td_anno AND dwarehe.dw_serie = testoff.td_serie AND dwarehe.dw_numdoc = testoff.td_numord AND dwarehe.dw_riga = testoff.td_vers AND dwarehe.codditt = testoff.codditt) INNER JOIN leads ON testoff.td_codlead = leads.le_codlead AND testoff.codditt = leads.codditt) LEFT JOIN opportun ON testoff.codditt = opportun.codditt AND testoff.td_codoppo = opportun.op_codoppo")
                    Case 7
                        ScrividttPar(dttPar, "strSQLFINE2", " LEFT JOIN anagra ON dwarehe.codditt = anagra.codditt AND dwarehe.dw_conto = anagra.an_conto) LEFT JOIN commess ON dwarehe.codditt = commess.codditt AND dwarehe.dw_commeca = commess.co_comme)  LEFT JOIN priana ON dwarehe.codditt = priana.codditt AND dwarehe.dw_rigaoff = priana.pa_progr) ")
                    Case 8
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN anagra ON dwarehe.codditt = anagra.codditt AND dwarehe.dw_conto = anagra.an_conto) INNER JOIN prinot ON dwarehe.codditt = prinot.codditt AND dwarehe.dw_datmov = prinot.pn_datreg AND dwarehe.dw_numdoc = prinot.pn_numreg AND dwarehe.dw_riga = prinot.pn_riga)")
                    Case 9
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN attconscd ON dwarehe.codditt = attconscd.codditt AND dwarehe.dw_numdoc = attconscd.acd_codattc AND dwarehe.dw_riga = attconscd.acd_riga) INNER JOIN attconsc ON attconscd.codditt = attconsc.codditt AND attconscd.acd_codattc = attconsc.ac_codattc) INNER JOIN nnchiam ON attconsc.codditt = nnchiam.codditt AND attconsc.ac_codchia = nnchiam.op_codchia) INNER JOIN leads ON nnchiam.op_codlead = leads.le_codlead AND nnchiam.codditt = leads.codditt) LEFT JOIN artico ON nnchiam.op_codart = artico.ar_codart AND nnchiam.codditt = artico.codditt) LEFT JOIN artroot ON artico.codditt = artroot.codditt AND artico.ar_codroot = artroot.arr_codroot)")
                    Case 10
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN movoff ON dwarehe.dw_tipork = movoff.mo_tipork AND dwarehe.dw_anno = movoff.mo_anno AND dwarehe.dw_serie = movoff.mo_serie AND dwarehe.dw_numdoc = movoff.mo_numord AND dwarehe.dw_riga = movoff.mo_vers AND dwarehe.dw_rigaoff = movoff.mo_riga AND dwarehe.codditt = movoff.codditt) INNER JOIN testoff ON movoff.mo_tipork = testoff.td_tipork AND movoff.mo_anno = testoff.td_anno AND movoff.mo_serie = testoff.td_serie AND movoff.mo_numord = testoff.td_numord AND movoff.mo_vers = testoff.td_vers AND movoff.codditt = testoff.codditt) INNER JOIN artico ON movoff.mo_codart = artico.ar_codart AND movoff.codditt = artico.codditt) INNER JOIN leads ON testoff.td_codlead = leads.le_codlead AND testoff.codditt = leads.codditt) LEFT JOIN opportun ON testoff.codditt = opportun.codditt AND testoff.td_codoppo = opportun.op_codoppo) LEFT JOIN artroot ON artico.codditt = artroot.codditt AND artico.ar_codroot = artroot.arr_codroot) LEFT JOIN tabstag tabstag2 ON artico.ar_codstag = tabstag2.tb_codstag)")
                    Case 11
                        ScrividttPar(dttPar, "strSQLFINE2", " INNER JOIN scaden ON dwarehe.codditt = scaden.codditt AND dwarehe.dw_conto = scaden.sc_conto AND dwarehe.dw_annotco = scaden.sc_annpar AND dwarehe.dw_serie = scaden.sc_alfpar AND dwarehe.dw_numdoc = scaden.sc_numpar AND dwarehe.dw_riga = scaden.sc_numrata AND dwarehe.dw_integr = scaden.sc_integr) LEFT JOIN anagra ON dwarehe.codditt = anagra.codditt AND dwarehe.dw_conto = anagra.an_conto)")
                    Case 12
                        ScrividttPar(dttPar, "strSQLFINE2", " LEFT JOIN anagra ON dwarehe.codditt = anagra.codditt AND dwarehe.dw_conto = anagra.an_conto) LEFT JOIN commess ON dwarehe.codditt = commess.codditt AND dwarehe.dw_commeca = commess.co_comme)  LEFT JOIN priana2 ON dwarehe.codditt = priana2.codditt AND dwarehe.dw_idpriana2 = priana2.pa2_progr AND dwarehe.dw_idrigarg = priana2.pa2_rigarg)  LEFT JOIN priana2 priana2b ON priana2.codditt = priana2b.codditt AND priana2.pa2_progr = priana2b.pa2_progr AND priana2.pa2_idrigacontrop = priana2b.pa2_rigarg) ")
                    Case 13
                        ScrividttPar(dttPar, "strSQLFINE2", " LEFT JOIN anagra ON dwarehe.codditt = anagra.codditt AND dwarehe.dw_conto = anagra.an_conto) LEFT JOIN commess ON dwarehe.codditt = commess.codditt AND dwarehe.dw_commeca = commess.co_comme)  LEFT JOIN priana2 ON dwarehe.codditt = priana2.codditt AND dwarehe.dw_idpriana2 = priana2.pa2_progr AND dwarehe.dw_idrigarg = priana2.pa2_rigarg)  LEFT JOIN priana2 priana2b ON priana2.codditt = priana2b.codditt AND priana2.pa2_progr = priana2b.pa2_progr AND priana2.pa2_idrigacontrop = priana2b.pa2_rigarg)  LEFT JOIN lavmano ON priana2.codditt = lavmano.codditt AND priana2.pa2_idlavmano = lavmano.lcm_progr)  LEFT JOIN commess commess2 ON lavmano.codditt = commess2.codditt AND lavmano.lcm_commeca = commess2.co_comme) ")
                    Case 14
                        ScrividttPar(dttPar, "strSQLFINE2", " LEFT JOIN scaden ON dwarehe.codditt = scaden.codditt AND dwarehe.dw_conto = scaden.sc_conto AND dwarehe.dw_annotco = scaden.sc_annpar AND dwarehe.dw_serie = scaden.sc_alfpar AND dwarehe.dw_numdoc = scaden.sc_numpar AND dwarehe.dw_riga = scaden.sc_numrata AND dwarehe.dw_integr = scaden.sc_integr) LEFT JOIN anagra ON dwarehe.codditt = anagra.codditt AND dwarehe.dw_conto = anagra.an_conto) LEFT JOIN scadenec ON dwarehe.codditt = scadenec.codditt AND dwarehe.dw_coddest2 = scadenec.sc_progr)")
                    ' Scenarios outside 1–5 and 7–14 that are still within the threshold get no
                    ' built-in join text. strSQLFINE2 is left to RidefinisciQueryInnerLeftJoin.
                    Case Else
                        RidefinisciQueryInnerLeftJoin(dttPar)
                End Select
                ' The extra ")" is added only when strSQLONANAGRA has text, matching the
                ' parenthesis count to the pieces actually used.
                If Len(LeggidttPar(dttPar, "strSQLONANAGRA")) <> 0 Then
                    AccodadttPar(dttPar, "strSQLFINE2", ")")
                End If
                ' RidefinisciQueryBeforeComponiSelectFrom is the last call before the FROM pieces
                ' are joined into strSQLH. It runs only for scenarios within the threshold.
                RidefinisciQueryBeforeComponiSelectFrom(dttPar)
            End If
            ' QueryGenericaWhere runs after the FROM pieces are stored but before they are
            ' appended, so the join below uses the values these keys hold after it returns.
            QueryGenericaWhere(dsAggiorna, dttPar)
            If CLN__STD.NTSCInt(LeggidttPar(dttPar, "nTipoScenario")) <= nNumrectab Then
                'ok accoda
                AccodadttPar(dttPar, "strSQLH", _
                             LeggidttPar(dttPar, "strSQLARTICO") + LeggidttPar(dttPar, "strSQLONARTICO") _
                            + LeggidttPar(dttPar, "strSQLFINE") + LeggidttPar(dttPar, "strSQLFINE2") + LeggidttPar(dttPar, "strSQLONANAGRA"))
            Else
                ' Because the FROM head for these scenarios ended with a bare " FROM ",
                ' strSQLFromScenario must supply every table and join.
                AccodadttPar(dttPar, "strSQLH", LeggidttPar(dttPar, "strSQLFromScenario"))
            End If
            ' The scenario number goes into the SQL unquoted, so it must be numeric text.
            AccodadttPar(dttPar, "strSQLH", " WHERE dw_scenario = " + LeggidttPar(dttPar, "nTipoScenario"))
            ' The company filter applies only when strAlimMultid is "N". Otherwise rows from every
            ' company are included.
            If LeggidttPar(dttPar, "strAlimMultid") = "N" Then
                ' CStrSQL is used to turn the company code into an SQL text literal before it is
                ' concatenated.
                AccodadttPar(dttPar, "strSQLH", " AND dwarehe.codditt = " + CLN__STD.CStrSQL(LeggidttPar(dttPar, "strDitta")))
            End If
            ' strAlimSelwherem is appended as raw SQL after a single space. It must begin with its
            ' own connector, such as AND, because a WHERE clause already precedes it.
            If LeggidttPar(dttPar, "strAlimSelwherem") <> "" Then
                AccodadttPar(dttPar, "strSQLH", " " + LeggidttPar(dttPar, "strAlimSelwherem"))
            End If
            ' strSQLValoriZero begins with " AND NOT (", so it joins the existing WHERE clause
            ' directly. When it is empty, only a space is added.
            If LeggidttPar(dttPar, "bEscludiValZero") = "-1" Then
                AccodadttPar(dttPar, "strSQLH", " " + LeggidttPar(dttPar, "strSQLValoriZero"))
            End If
            ' This is the same test as in scenario 1 above. The anaext filter is added only when
            ' anaext appears in the SELECT list and the flag is set, which is when the anaext join
            ' could have been included.
            If LeggidttPar(dttPar, "bGestAnaextC") And Not InStr(1, LCase(Left(LeggidttPar(dttPar, "strSQLH"), InStr(1, LCase(LeggidttPar(dttPar, "strSQLH")), " from ", CompareMethod.Binary))), "anaext", CompareMethod.Binary) = 0 Then
                AccodadttPar(dttPar, "strSQLH", " AND anaext.ax_coddest = 0")
            End If
            ' RidefinisciQueryWhere runs after every built-in WHERE condition and before the
            ' group-by and order-by lists are trimmed.
            RidefinisciQueryWhere(dttPar)
            ' This cuts the last two characters, the trailing separator, from the group-by list.
            ' Left with a negative length throws, so both lists must hold at least two characters
            ' by now. The error reaches the Catch below.
            ScrividttPar(dttPar, "strStringaGroupby", Left(LeggidttPar(dttPar, "strStringaGroupby"), Len(LeggidttPar(dttPar, "strStringaGroupby")) - 2))
            ' The same two-character trim is applied to the order-by list. For "a, b, " it leaves
            ' "a, b".
            ScrividttPar(dttPar, "strStringaOrderby", Left(LeggidttPar(dttPar, "strStringaOrderby"), Len(LeggidttPar(dttPar, "strStringaOrderby")) - 2))

            ' RidefinisciQueryWhereGroupbyHavingOrderby sees the trimmed lists, so anything it
            ' appends to them needs no trailing separator.
            RidefinisciQueryWhereGroupbyHavingOrderby(dttPar)

            ' strWHERE2 is placed between the WHERE conditions and GROUP BY, so it is the last
            ' text that can still filter rows before grouping.
            AccodadttPar(dttPar, "strSQLH", LeggidttPar(dttPar, "strWHERE2") + " GROUP BY " + LeggidttPar(dttPar, "strStringaGroupby"))
            RidefinisciQueryGroupBy(dttPar)
            '(funzionalita di estrazione)
            If LeggidttPar(dttPar, "strStringaHaving") <> " HAVING " Then
                AccodadttPar(dttPar, "strSQLH", LeggidttPar(dttPar, "strStringaHaving"))
            End If
            RidefinisciQueryHaving(dttPar)
            tbTabscen = New DataTable
            'sezione ordinamento personalizzabile
            If Not (ValCodiceDb(LeggidttPar(dttPar, "nTipoScenario"), oApp.Ditta, "TABSCEN", "N", _
                                  "", tbTabscen, "", "", "")) _
                  OrElse tbTabscen Is Nothing OrElse tbTabscen.Rows.Count <= 0 OrElse CLN__STD.NTSCStr(tbTabscen.Rows(0).Item("tb_order")).Trim = "" Then
                nOrdinePers = 0
            Else
                nOrdinePers = 1
            End If
            ' The custom tb_order text replaces the built ORDER BY completely, and in that case
            ' RidefinisciQueryOrderBy is not called.
            If nOrdinePers <> 0 Then
                AccodadttPar(dttPar, "strSQLH", _
                             " ORDER BY " + CLN__STD.NTSCStr(tbTabscen.Rows(0).Item("tb_order")).Trim)
            Else
                AccodadttPar(dttPar, "strSQLH", " ORDER BY " + LeggidttPar(dttPar, "strStringaOrderby"))
                RidefinisciQueryOrderBy(dttPar)
            End If
            ' In drill-down mode the SQL is only handed back, strSQLH is cleared, and dsDwarehe is
            ' left as it was.
            If LeggidttPar(dttPar, "bCellDblClick") = "-1" Then
                ScrividttPar(dttPar, "strSQLV", LeggidttPar(dttPar, "strSQLH"))
                ScrividttPar(dttPar, "strSQLH", "")
            Else
                ' In normal mode the finished text in strSQLH is run against the DBAZI database,
                ' and the result replaces the caller's dataset through the ByRef parameter.
                dsDwarehe = OpenRecordset(LeggidttPar(dttPar, "strSQLH"), CLE__APP.DBTIPO.DBAZI, "DWAREHE", Nothing, Nothing)
            End If
            ' True is returned both in drill-down mode and after the recordset is opened.
            Return True

        Catch ex
            ' Any failure along the way, such as a negative length in the Left trims or a failing
            ' OpenRecordset, is turned into an NTSException here instead of a False return.
            Throw New NTSException(CLN__STD.GestError(ex, Me, strErr, oApp.InfoError, "", False))
        End Try
    End Function


End Class
