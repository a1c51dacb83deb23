' Builds, in the ByRef DataSet dsHlci, a DITTE table of company codes and descriptions that the
' current user may open, then narrows it through a fixed chain of filters. Each filter reads from
' the shared cache oApp.DSShared when oApp.bDSShared is set and the needed table is loaded, and
' otherwise runs an equivalent query through OpenRecordset. The filters run in this order: code
' and description search with the module filter, per-user company denials, and per-user module
' denials. When a program name is given, user and group program denials follow, which can empty
' the table, and then per-program company denials. Any exception is rethrown as NTSException with
' the last SQL text built.
Option Strict Off
Option Explicit On

Imports System.Data.Common

Partial Public Class CLD__MENU
	Inherits CLD__BASE
	
    ''' <summary>
    ''' strCod and strDescr are search patterns where an empty string means no filter, and
    ''' strModuliAbilitatiNumero is pasted raw into IN (...) lists in both DataTable expressions and
    ''' SQL. strModuliAbilitati is not read here. The return value is True on success, and the
    ''' caller reads the surviving companies from dsHlci.
    ''' </summary>
    Public Overridable Function GetDitteAbilitatePrg(ByVal strCod As String, ByVal strDescr As String, ByVal strNomeDLL As String, ByVal strModuliAbilitati As String, ByVal strModuliAbilitatiNumero As String, ByRef dsHlci As DataSet) As Boolean
        Dim drDitte() As DataRow, drDitteDiffido() As DataRow, drDitteDiffidoModuli() As DataRow, drOper() As DataRow, drProg() As DataRow

        Dim row, rowDitteDiffidoModuli, rowDitteDiffido As DataRow
        Dim tbDitteDiffidoModuli, tbDitteDiffido As DataTable

        ' programmaBloccatoInPadrelivello3 is a three-state result of the parent-menu check: 0
        ' means no entry survives, 1 means every surviving entry is a denied SUBM parent marked
        ' with "*", and -1 means at least one surviving entry is unmarked.
        Dim irow0, irow1, irow, indiceProgrammi, programmaBloccatoInPadrelivello3, indiceDitteNotOper As Integer

        Dim strDitteFiltro, strProgrammi As String

        Dim strSQL As String

        Dim indDitta As Integer
        Dim strModuliAbilitatiConsentiti As String

        strSQL = ""
        tbDitteDiffidoModuli = New DataTable
        tbDitteDiffido = New DataTable

        irow = 0
        drDitteDiffidoModuli = Nothing
        drDitteDiffido = Nothing
        strModuliAbilitatiConsentiti = ""
        indDitta = 0
        strProgrammi = ""
        programmaBloccatoInPadrelivello3 = 0

        Try
            'Ricerca Ditte
            If strCod.Length > 0 Then
                ' A trailing "*" turns the code into a prefix search, and "*" becomes the LIKE
                ' wildcard. Example: "A1" gives "A1*" and then "A1%". "A*" becomes "A**",
                ' collapses to "A*", and then becomes "A%", so a user-typed star is not doubled.
                strCod = strCod + "*"
            End If
            strCod = strCod.Replace("**", "*")
            strCod = strCod.Replace("*", "%")

            If strDescr.Length > 0 Then
                strDescr = strDescr + "*"
            End If
            strDescr = strDescr.Replace("**", "*")
            strDescr = strDescr.Replace("*", "%")

            ' The cache path needs both company tables; if either is missing, the whole company
            ' read goes to the database instead.
            If oApp.bDSShared And oApp.DSShared.Tables.Contains("TABANAZ") And oApp.DSShared.Tables.Contains("ANAZMOD") Then 'Switch Global Cache ON ***

                'Reperimento ditte

                'trasferimento in dsHlci delle ditte abilitate all'utente
                If Not dsHlci Is Nothing Then dsHlci.Clear()
                ' dsHlci is always replaced by a new DataSet, so the caller gets a fresh object.
                ' The column names match the aliases used in the SQL branch, so all later code
                ' works on either source.
                dsHlci = New DataSet
                dsHlci.Tables.Add("DITTE")
                dsHlci.Tables("DITTE").Columns.Add("tb_codice", GetType(String))
                dsHlci.Tables("DITTE").Columns.Add("tb_descr", GetType(String))

                ' This builds a DataTable.Select filter, not SQL, and an empty strSQL selects
                ' every cached company.
                If strCod <> "" Then
                    strSQL = " codditt LIKE " & CLN__STD.CStrSQL(strCod)
                End If
                If strDescr <> "" Then
                    If strCod <> "" Then
                        strSQL = strSQL + " AND "
                    End If
                    strSQL = strSQL + " tb_azrags1 LIKE " & CLN__STD.CStrSQL(strDescr)
                End If

                For Each row In oApp.DSShared.Tables("TABANAZ").Select(strSQL)
                    dsHlci.Tables("DITTE").Rows.Add(New Object() {row.Item("codditt"), row.Item("tb_azrags1")})
                Next

                ' AcceptChanges leaves the rows Unchanged. Delete on such rows only marks them, so
                ' the For Each below can delete while it enumerates, and the AcceptChanges after
                ' it removes them.
                dsHlci.Tables("DITTE").AcceptChanges()

                '***** Filtro per moduli  ************************
                If strModuliAbilitatiNumero <> "" Then

                    For Each rowDitte As DataRow In dsHlci.Tables("DITTE").Rows

                        ' A company survives only if it has at least one module in the requested
                        ' list with am_abilit = 'S'.
                        drDitte = oApp.DSShared.Tables("ANAZMOD").Select("codditt = " & CLN__STD.CStrSQL(rowDitte.Item("tb_codice")) & " AND am_abilit = 'S' AND am_modulo IN (" & strModuliAbilitatiNumero & ")")
                        'Elimina ditte senza almeno un modulo abilitato
                        If drDitte.Length = 0 Then
                            rowDitte.Delete()
                        End If
                    Next

                    dsHlci.Tables("DITTE").AcceptChanges()
                End If

            Else
                'Reperimento ditte
                If strModuliAbilitatiNumero = "" Then
                    ' "WHERE 0 = 0" lets each optional filter below be appended with a plain AND.
                    strSQL = "SELECT tabanaz.codditt as tb_codice, tb_azrags1 as tb_descr FROM tabanaz WHERE 0 = 0 "
                Else
                    ' The join yields one row per matching enabled module, and the GROUP BY
                    ' appended below collapses these to one row per company.
                    strSQL = "SELECT tabanaz.codditt as tb_codice, tb_azrags1 as tb_descr " & _
                             " FROM tabanaz INNER JOIN anazmod ON tabanaz.codditt = anazmod.codditt " & _
                             " WHERE am_modulo IN (" & strModuliAbilitatiNumero & ")" & " AND am_abilit = 'S'"
                End If
                If strCod <> "" Then
                    strSQL = strSQL + " AND tabanaz.codditt LIKE " & CLN__STD.CStrSQL(strCod)
                End If
                If strDescr <> "" Then
                    strSQL = strSQL + " AND tb_azrags1 LIKE " & CLN__STD.CStrSQL(strDescr)
                End If
                strSQL = strSQL & " GROUP BY tabanaz.codditt, tb_azrags1 "


                'trasferimento in dsHlci delle ditte abilitate all'utente
                dsHlci = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "DITTE")
                dsHlci.Tables("DITTE").AcceptChanges()
            End If

            'Filtro per utente in modo diffido
            If oApp.bDSShared And oApp.DSShared.Tables.Contains("ACCDITO") Then 'Switch Global Cache ON ***
                ' Copy keeps the shared cache untouched while non-matching rows are deleted. Only
                ' rows of the current user, compared case-insensitively, with opdi_abilit 'N' stay
                ' as denials.
                tbDitteDiffido = oApp.DSShared.Tables("ACCDITO").Copy
                For Each rowDitteDiffido In tbDitteDiffido.Rows
                    If Not (rowDitteDiffido.Item("opdi_opnome").ToString.ToUpper = oApp.User.Nome.ToUpper And rowDitteDiffido.Item("opdi_abilit").ToString.ToUpper = "N") Then
                        rowDitteDiffido.Delete()
                    End If
                Next
                tbDitteDiffido.AcceptChanges()
            Else
                ' The database path applies the same user and 'N' conditions in the query itself.
                strSQL = "SELECT * FROM accdito WHERE opdi_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & " AND opdi_abilit = 'N'"
                tbDitteDiffido = Me.OpenRecordset(strSQL)
            End If

            'Rimuove dai dati della ditta quelli che hanno accesso diffidato
            For indDitta = 0 To tbDitteDiffido.Rows.Count - 1
                'Inutile ricercare per ditta perchè è filtrato!!
                drDitte = dsHlci.Tables("DITTE").Select("tb_codice = " & CLN__STD.CStrSQL(tbDitteDiffido.Rows(indDitta).Item("codditt").ToString))
                ' Select skips rows already marked deleted, and only the first match is deleted,
                ' since each company code appears once in DITTE.
                If drDitte.Length > 0 Then
                    drDitte(0).Delete()
                End If
            Next
            'Accetta modifice
            dsHlci.Tables("DITTE").AcceptChanges()

            tbDitteDiffido.Clear()



            'Filtro per accesso del gruppo diffidato non modificabile; NB se disabilitato analizzato a fine processo
            'o per moduli non abilitati (1*)

            'NB Molto importante: con questa metodologia quando non vi è più un programma appartenente ad un 
            '    modulo abilitato il menu lo toglie dalla stessa (cosa che a volte non era fatta
            '    scegliendo la visualizzazione Albero ms non Elenco (fatto apposta), il filtro per modulo
            '    oggi non la fa più in automatico come prima, devo ripristinarlo se si verifica 
            '    conflitto con questo! (1*)
            If strModuliAbilitatiNumero <> "" Then
                ' Turns the list into a pipe-delimited string so single modules can be removed by
                ' exact token. Example: "1, 5" gives "|1|5|". Only ", " separators are converted.
                strModuliAbilitatiConsentiti = "|" + strModuliAbilitatiNumero.Replace(", ", "|") + "|"
                ' Every remaining company starts with the full list of requested modules in
                ' moduli.
                dsHlci.Tables("DITTE").Columns.Add("moduli", GetType(String))
                For indDitta = 0 To dsHlci.Tables("DITTE").Rows.Count - 1
                    dsHlci.Tables("DITTE").Rows(indDitta).Item("moduli") = strModuliAbilitatiConsentiti
                Next

                'Update filtro su moduli e loro filtro successivo per togliere da menu quanto non abilitato

                If oApp.bDSShared And oApp.DSShared.Tables.Contains("ACCDITM") Then 'Switch Global Cache ON ***
                    ' Clone copies only the schema; only the matching denial rows are imported, so
                    ' the shared table is never altered.
                    tbDitteDiffidoModuli = oApp.DSShared.Tables("ACCDITM").Clone
                    drDitteDiffidoModuli = oApp.DSShared.Tables("ACCDITM").Select("opdi_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & " AND opdi_modulo in (" & strModuliAbilitatiNumero & ") AND opdi_abilit = 'N'")
                    For Each rowDitteDiffidoModuli In drDitteDiffidoModuli
                        tbDitteDiffidoModuli.ImportRow(rowDitteDiffidoModuli)
                    Next
                    tbDitteDiffidoModuli.AcceptChanges()
                Else
                    strSQL = "SELECT * FROM accditm WHERE opdi_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & " AND opdi_modulo in (" & strModuliAbilitatiNumero & ") AND opdi_abilit = 'N'"
                    tbDitteDiffidoModuli = Me.OpenRecordset(strSQL)
                End If

                'Rimuove modifica a questo punto abilitati per le ditte già visualizzabili (ad esclusione di
                'quelli solo in lettura;  non gesticoloati ancora ad oggi) da quelli comprende i Lookupo e 
                'Autorizzazione di stampa effetuabile
                For indDitta = 0 To tbDitteDiffidoModuli.Rows.Count - 1
                    For irow = 0 To dsHlci.Tables("DITTE").Rows.Count - 1
                        If dsHlci.Tables("DITTE").Rows(irow).Item("tb_codice").ToString.ToUpper = tbDitteDiffidoModuli.Rows(indDitta).Item("codditt").ToString.ToUpper Then
                            ' Removing "|m|" and leaving "|" keeps the delimiters around the
                            ' remaining modules. Example: "|1|5|" denied 1 gives "|5|", and then
                            ' denied 5 gives "|".
                            dsHlci.Tables("DITTE").Rows(irow).Item("moduli") = dsHlci.Tables("DITTE").Rows(irow).Item("moduli").ToString.Replace("|" & tbDitteDiffidoModuli.Rows(indDitta).Item("opdi_modulo").ToString & "|", "|")
                        End If
                    Next
                Next

                'Elimina gli abilitati allo stato attuale
                For irow = 0 To dsHlci.Tables("DITTE").Rows.Count - 1
                    ' After stripping the pipes, a company whose modules were all denied has an
                    ' empty string and is marked deleted. Rows stay in the collection until
                    ' AcceptChanges, so the index loop stays valid. Surviving rows keep the bare
                    ' module text without pipes.
                    dsHlci.Tables("DITTE").Rows(irow).Item("moduli") = dsHlci.Tables("DITTE").Rows(irow).Item("moduli").ToString.Replace("|", "")
                    If CLN__STD.NTSCStr(dsHlci.Tables("DITTE").Rows(irow).Item("moduli")) = "" Then
                        dsHlci.Tables("DITTE").Rows(irow).Delete()
                    End If
                Next
                'Accetta modifice
                dsHlci.Tables("DITTE").AcceptChanges()

                ' The denial table is emptied because the same variable is reused below as scratch
                ' storage.
                tbDitteDiffidoModuli.Clear()
            End If

            'Estrazione programmi dalla DLL
            If strNomeDLL <> "" Then
                ' The program list always holds the given name plus a companion name made of "BS",
                ' then the name from its third character on with "-" changed to "_". Example:
                ' "XY12" gives 'XY12','BS12'. A name shorter than two characters makes Substring
                ' throw, which lands in the Catch.
                strProgrammi = CLN__STD.CStrSQL(strNomeDLL.Trim) & "," & CLN__STD.CStrSQL("BS" & strNomeDLL.Substring(2).Replace("-", "_").Trim)

                '*** FILTRO GLOBALE SU MENU TRAMITE ACCOPEU O ACCOPER
                '*** Definizione programmi appartenenti al DLL ciclato
                If (Not (oApp.oGvar.bMnuSecUserOld)) And Not (strNomeDLL = "BN__MENU") Then
                    If oApp.bDSShared And oApp.DSShared.Tables.Contains("MENUPOP") Then 'Switch Global Cache ON ***
                        ' These are the menu rows where the program or its companion appears,
                        ' ordered by menu levels.
                        drProg = oApp.DSShared.Tables("MENUPOP").Select("mnprogr = " & CLN__STD.CStrSQL(strNomeDLL) & " OR mnprogr = " & CLN__STD.CStrSQL("BS" & strNomeDLL.Substring(2).Replace("-", "_")), "mnliv1, mnliv2, mnliv3")
                        'Ciclo per righa e ricercare sotto programmi
                        For indiceProgrammi = 0 To drProg.Length - 1
                            ' For each such row, the query adds the SUBM entries on the same level
                            ' 1 with level 3 '00', and level 2 either '00' or the same as the row.
                            ' These are the submenus that contain the program, so a denial on any
                            ' of them can hide it.
                            drOper = oApp.DSShared.Tables("MENUPOP").Select("mnprogr like 'SUBM%'  AND mnliv1 = " & CLN__STD.CStrSQL(drProg(indiceProgrammi).Item("mnliv1")) & " AND (mnliv2 = '00' OR mnliv2 = " & CLN__STD.CStrSQL(drProg(indiceProgrammi).Item("mnliv2")) & ")  AND mnliv3 = '00'")
                            For irow1 = 0 To drOper.Length - 1
                                strProgrammi = strProgrammi & "," & CLN__STD.CStrSQL(CLN__STD.NTSCStr(drOper(irow1).Item("mnprogr")).Trim)
                            Next
                        Next
                    Else
                        strSQL = "SELECT mnliv1, mnliv2, mnliv3, mnprogr FROM menupop " & _
                                 " WHERE mnprogr = " & CLN__STD.CStrSQL(strNomeDLL) & " OR mnprogr = " & CLN__STD.CStrSQL("BS" & strNomeDLL.Substring(2).Replace("-", "_")) & _
                                 " ORDER BY mnliv1, mnliv2, mnliv3"
                        ' tbDitteDiffidoModuli and tbDitteDiffido are reused as temporary result
                        ' tables here; both were emptied earlier.
                        tbDitteDiffidoModuli = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

                        'Ciclo per righa e ricercare sotto programmi
                        For irow1 = 0 To tbDitteDiffidoModuli.Rows.Count - 1
                            strSQL = "SELECT mnliv1, mnliv2, mnliv3, mnprogr FROM menupop " & _
                                     "WHERE mnprogr like 'SUBM%'  AND mnliv1 = " & CLN__STD.CStrSQL(tbDitteDiffidoModuli.Rows(irow1).Item("mnliv1")) & _
                                     " AND (mnliv2 = '00' OR mnliv2 = " & CLN__STD.CStrSQL(tbDitteDiffidoModuli.Rows(irow1).Item("mnliv2")) & ")  AND mnliv3 = '00'"
                            tbDitteDiffido = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
                            For irow = 0 To tbDitteDiffido.Rows.Count - 1
                                strProgrammi = strProgrammi & "," & CLN__STD.CStrSQL(CLN__STD.NTSCStr(tbDitteDiffido.Rows(irow).Item("mnprogr")).Trim)
                            Next

                            tbDitteDiffido.Clear()
                        Next

                        tbDitteDiffidoModuli.Clear()
                    End If
                    ' strSQL is reset so the accopeu query below starts from empty text.
                    strSQL = ""
                End If

                If oApp.bDSShared And oApp.DSShared.Tables.Contains("ACCOPEU") Then 'Switch Global Cache ON ***
                    ' This gets the current user's 'N' denials on any name in the list: the
                    ' program, its companion or a parent submenu.
                    drOper = oApp.DSShared.Tables("ACCOPEU").Select("mnou_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & " AND  mnou_nomprog IN (" & strProgrammi & ") AND mnou_abilit = 'N'", "mnou_nomprog ASC")
                Else
                    strSQL = "SELECT * FROM accopeu WHERE mnou_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & " AND mnou_nomprog IN (" & strProgrammi & ") AND mnou_abilit = 'N' ORDER BY mnou_nomprog ASC"
                    tbDitteDiffidoModuli = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
                    drOper = tbDitteDiffidoModuli.Select
                End If

                ' A direct denial on the program or its companion clears every company, so the
                ' program is unavailable in all of them.
                For indiceProgrammi = 0 To drOper.Length - 1   'Il ciclo fa i programmi che mi interessano del DLL in questione
                    If CLN__STD.NTSCStr(drOper(indiceProgrammi).Item("mnou_nomprog")).ToUpper = strNomeDLL.ToUpper Or _
                       CLN__STD.NTSCStr(drOper(indiceProgrammi).Item("mnou_nomprog")).ToUpper = "BS" & strNomeDLL.Substring(2).Replace("-", "_").ToUpper Then
                        dsHlci.Tables("DITTE").Clear()
                        Exit For
                    End If
                Next

                'Controllo sulle ditte
                If dsHlci.Tables("DITTE").Rows.Count > 0 Then
                    ' Strips the quotes added by CStrSQL and splits the list back into names for
                    ' the parent check.
                    Dim astrProgrammi As String() = strProgrammi.Replace("'", "").Split(New Char() {","c})
                    For irow0 = 0 To astrProgrammi.Length - 1
                        ' Non-SUBM names are blanked. A denied SUBM entry gets a "*" and blanks
                        ' every other entry sharing its first six characters. Once marked, the
                        ' entry no longer equals any denial name, so it is marked at most once.
                        If astrProgrammi(irow0).IndexOf("SUBM") > -1 Then
                            For irow = 0 To drOper.Length - 1
                                If CLN__STD.NTSCStr(drOper(irow).Item("mnou_nomprog")).ToUpper = astrProgrammi(irow0).ToUpper Then
                                    astrProgrammi(irow0) = astrProgrammi(irow0) & "*"
                                    'ciclo di filtraggio della stringappi per prendere eventualmente solo quelli che mi interessano oppure tutti se voglio
                                    For irow1 = 0 To astrProgrammi.Length - 1
                                        ' Example: for 'SUBM01' and 'SUBM0102' with SUBM01 denied,
                                        ' SUBM01 becomes "SUBM01*" and SUBM0102 is blanked because
                                        ' both share "SUBM01".
                                        If astrProgrammi(irow1).PadRight(6).Substring(0, 6).ToUpper = astrProgrammi(irow0).PadRight(6).Substring(0, 6).ToUpper And _
                                           Not astrProgrammi(irow1).ToUpper = astrProgrammi(irow0).ToUpper Then
                                            astrProgrammi(irow1) = ""
                                        End If
                                    Next
                                End If
                            Next
                        Else
                            astrProgrammi(irow0) = ""
                        End If
                    Next
                    programmaBloccatoInPadrelivello3 = 0
                    ' Any non-empty entry without "*" sets -1 and stops the loop. Otherwise the
                    ' flag ends at 1 if something denied remains, or 0 if nothing does.
                    For irow0 = 0 To astrProgrammi.Length - 1
                        If Not astrProgrammi(irow0) = "" Then
                            programmaBloccatoInPadrelivello3 = 1
                            If astrProgrammi(irow0).IndexOf("*") = -1 Then
                                programmaBloccatoInPadrelivello3 = -1
                                Exit For
                            End If
                        End If
                    Next
                    ' Only when every surviving entry is a denied parent (flag 1) are all
                    ' companies cleared. Continuing the example, "SUBM01*" alone gives 1 and
                    ' clears DITTE, while no denials leave SUBM01 unmarked and give -1.
                    If programmaBloccatoInPadrelivello3 = 1 Then
                        dsHlci.Tables("DITTE").Clear()
                    End If
                End If

                ' The group check runs only if user denials left some companies, and it repeats
                ' the same logic on accoper.
                If dsHlci.Tables("DITTE").Rows.Count > 0 Then
                    If oApp.bDSShared And oApp.DSShared.Tables.Contains("ACCOPER") Then 'Switch Global Cache ON ***
                        ' The group code is inserted unquoted, so it is compared as a number.
                        drOper = oApp.DSShared.Tables("ACCOPER").Select("mnop_gruppo = " & oApp.User.CodGruppo.ToString & " AND  mnop_nomprog IN (" & strProgrammi & ") AND mnop_abilit = 'N'", "mnop_nomprog ASC")
                    Else
                        strSQL = "SELECT * FROM accoper WHERE mnop_gruppo = " & oApp.User.CodGruppo.ToString & " AND mnop_nomprog IN (" & strProgrammi & ") AND mnop_abilit = 'N' ORDER BY mnop_nomprog ASC"
                        tbDitteDiffidoModuli = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
                        drOper = tbDitteDiffidoModuli.Select
                    End If
                    For indiceProgrammi = 0 To drOper.Length - 1   'Il ciclo fa i programmi che mi interessano del DLL in questione
                        ' A group denial on the program or its companion clears every company, as
                        ' in the user check.
                        If CLN__STD.NTSCStr(drOper(indiceProgrammi).Item("mnop_nomprog")).ToUpper = strNomeDLL.ToUpper Or _
                           CLN__STD.NTSCStr(drOper(indiceProgrammi).Item("mnop_nomprog")).ToUpper = "BS" & strNomeDLL.Substring(2).Replace("-", "_").ToUpper Then
                            dsHlci.Tables("DITTE").Clear()
                            Exit For
                        End If
                    Next
                    'Controllo sulle ditte
                    If dsHlci.Tables("DITTE").Rows.Count > 0 Then
                        ' Same parent-submenu check as above, applied to the group denials.
                        Dim astrProgrammi As String() = strProgrammi.Replace("'", "").Split(New Char() {","c})
                        For irow0 = 0 To astrProgrammi.Length - 1
                            If astrProgrammi(irow0).IndexOf("SUBM") > -1 Then
                                For irow = 0 To drOper.Length - 1
                                    If CLN__STD.NTSCStr(drOper(irow).Item("mnop_nomprog")).ToUpper = astrProgrammi(irow0).ToUpper Then
                                        astrProgrammi(irow0) = astrProgrammi(irow0) & "*"
                                        'ciclo di filtraggio della stringappi per prendere eventualmente solo quelli che mi interessano oppure tutti se voglio
                                        For irow1 = 0 To astrProgrammi.Length - 1
                                            If astrProgrammi(irow1).PadRight(6).Substring(0, 6).ToUpper = astrProgrammi(irow0).PadRight(6).Substring(0, 6).ToUpper And _
                                               Not astrProgrammi(irow1).ToUpper = astrProgrammi(irow0).ToUpper Then
                                                astrProgrammi(irow1) = ""
                                            End If
                                        Next
                                    End If
                                Next
                            Else
                                astrProgrammi(irow0) = ""
                            End If
                        Next
                        programmaBloccatoInPadrelivello3 = 0
                        For irow0 = 0 To astrProgrammi.Length - 1
                            If Not astrProgrammi(irow0) = "" Then
                                programmaBloccatoInPadrelivello3 = 1
                                If astrProgrammi(irow0).IndexOf("*") = -1 Then
                                    programmaBloccatoInPadrelivello3 = -1
                                    Exit For
                                End If
                            End If
                        Next
                        ' All companies are cleared only when every surviving entry is a
                        ' group-denied parent.
                        If programmaBloccatoInPadrelivello3 = 1 Then
                            dsHlci.Tables("DITTE").Clear()
                        End If
                    End If
                End If

                '*** FILTRO LOCALE SU MENU TRAMITE ACCDITT.   
                If oApp.bDSShared And oApp.DSShared.Tables.Contains("ACCDITT") Then 'Switch Global Cache ON ***
                    tbDitteDiffidoModuli = oApp.DSShared.Tables("ACCDITT").Clone
                    ' Per-program company denials for the current user remove single companies
                    ' rather than the whole list.
                    drDitteDiffidoModuli = oApp.DSShared.Tables("ACCDITT").Select("opdi_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & " AND (opdi_nomprog = " & CLN__STD.CStrSQL(strNomeDLL) & "      OR opdi_nomprog = " & CLN__STD.CStrSQL("BS" & strNomeDLL.Substring(2).Replace("-", "_")) & "      )  AND opdi_abilit = 'N'")
                    For Each rowDitteDiffidoModuli In drDitteDiffidoModuli
                        tbDitteDiffidoModuli.ImportRow(rowDitteDiffidoModuli)
                    Next
                    tbDitteDiffidoModuli.AcceptChanges()
                Else
                    strSQL = "SELECT * FROM accditt WHERE opdi_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & " AND (opdi_nomprog = " & CLN__STD.CStrSQL(strNomeDLL) & "      OR opdi_nomprog = " & CLN__STD.CStrSQL("BS" & strNomeDLL.Substring(2).Replace("-", "_")) & "     )  AND opdi_abilit = 'N'"
                    tbDitteDiffidoModuli = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
                End If

                'Rimuove dai dati della ditta quelli che hanno accesso diffidato
                For indDitta = 0 To tbDitteDiffidoModuli.Rows.Count - 1
                    ' Deleted rows are excluded by Select, so a company already removed by an
                    ' earlier filter is simply not found.
                    drDitte = dsHlci.Tables("DITTE").Select("tb_codice = " & CLN__STD.CStrSQL(tbDitteDiffidoModuli.Rows(indDitta).Item("codditt").ToString))
                    If drDitte.Length > 0 Then
                        drDitte(0).Delete()
                    End If
                Next
                'Accetta modifice
                dsHlci.Tables("DITTE").AcceptChanges()

                ' The scratch table is emptied after use.
                tbDitteDiffidoModuli.Clear()
            End If


            'Filtro per accesso del gruppo non diffidato non modificabile; 
            'Viene analizzato a fine processo
            'individuate le ditte alla fine che non ha operatormovi da andare a toglire così 
            'come individuate le abilitazione diffido per problema lo doverla replicare su tutte
            'le ditte Vedere metodo originale e quello nuovo per capirne lo funzionamento

            Return True

        Catch ex As Exception
            ' GestError receives the last SQL text assigned. On cache paths this may be an earlier
            ' query or empty.
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

End Class
