Imports System.Reflection

Partial Public Class CLD__MENU
	Inherits CLD__BASE

    ''' <summary>
    ''' Gives the current user a symmetric social relation with every enabled operator of type 'I'
    ''' whose name is not in the "UtentiEsistenti" setting. Before that, it makes sure each such
    ''' operator has a 'PEOP' row in organig for every company in tabanaz. All organig and surelaz
    ''' writes share one transaction on a dedicated DBAZI connection. It returns True when it
    ''' completes. Any error rolls that transaction back and is rethrown as NTSException.
    ''' </summary>
    Public Overridable Function SocialCreaNuoveRelazioniInternet() As Boolean
        Dim cnLocal As System.Data.Common.DbConnection = Nothing
        Dim sSQL As String = ""
        Dim rec As New DataTable
        Dim recO As New DataTable
        Dim recA As New DataTable
        Try

            Dim lngRecRelaz As Integer
            Dim rowO As DataRow
            Dim rowA As DataRow
            ' The setting is pasted verbatim into the NOT IN list, so it must already be a
            ' comma-separated list of quoted names. The "''" default and the fallback below keep
            ' the list non-empty, because "NOT IN ()" is not valid SQL.
            Dim strUO As String = GetSettingBus("RECENT", ".", ".", "UtentiEsistenti", "''", ".", "''")
            If strUO.Trim.Length = 0 Then
                strUO = "''"
            End If
            ' Operators are read from the DBPRC database. Companies, roles, organig and surelaz
            ' all live in DBAZI.
            sSQL = "SELECT opNome FROM operat  WHERE opNome NOT IN (" & strUO & ") AND OpSutipouser = 'I'  AND opAbil = 'S'"
            recO = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBPRC)
            If recO.Rows.Count > 0 Then
                sSQL = "SELECT codditt FROM tabanaz"
                recA = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI)

                ' The 'PEOP' role row is checked and inserted before ApriTrans is called. The
                ' organig rows inserted later can therefore reference it.
                sSQL = "SELECT tb_codruaz FROM tabruaz  WHERE tb_codruaz = 'PEOP'"
                rec = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI)
                If rec.Rows.Count = 0 Then
                    sSQL = "INSERT INTO tabruaz (tb_codruaz, tb_desruaz) VALUES ('PEOP', 'Utente Social')"
                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
                End If

                ' Every later query and insert passes cnLocal, so it sees the rows already written
                ' inside the same open transaction.
                cnLocal = ApriDB(CLE__APP.DBTIPO.DBAZI)
                ApriTrans(cnLocal)
                For ir0 As Integer = 0 To recO.Rows.Count - 1
                    rowO = recO.Rows(ir0)
                    ' The current user gets no organig rows and no relation with itself.
                    If NTSCStr(rowO("opNome")) = oApp.User.Nome Then
                        Continue For
                    End If
                    For ir1 As Integer = 0 To recA.Rows.Count - 1
                        rowA = recA.Rows(ir1)
                        ' An operator gets at most one organig row per company, and existing rows
                        ' are left untouched.
                        sSQL = "SELECT 1 FROM organig  WHERE og_coperat = " & CStrSQL(rowO("opNome")) & " AND codditt = " & CStrSQL(rowA("codditt"))
                        rec = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal)
                        If rec.Rows.Count = 0 Then
                            ' The progressive comes from the company's "OG" numerator. If that
                            ' value is already used in organig, MAX+1 is taken instead. For
                            ' example, a numerator value of 10 with rows up to og_progr 14 gives
                            ' 15.
                            Dim lngProgr As Integer = LegNuma(NTSCStr(rowA("codditt")), "OG", " ", 0, True, cnLocal)
                            sSQL = "SELECT 1 FROM organig " &
                                " WHERE og_progr = " & lngProgr & "" &
                                "   AND codditt = " & CStrSQL(rowA("codditt"))
                            If OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal).Rows.Count > 0 Then
                                sSQL = "SELECT MAX(og_progr) AS og_progr FROM organig " &
                                    " WHERE codditt = " & CStrSQL(rowA("codditt"))
                                rec = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal)
                                lngProgr = NTSCInt(rec.Rows(0)("og_progr")) + 1
                            End If

                            ' The chosen value is written back through AggNuma, and its return
                            ' value is the one actually inserted.
                            lngProgr = AggNuma(NTSCStr(rowA("codditt")), "OG", " ", 0, lngProgr, True, True, "", cnLocal)
                            sSQL = "INSERT INTO organig (codditt, og_tipork, og_progr, og_codruaz, og_coperat) " &
                               " VALUES (" & CStrSQL(rowA("codditt")) & ", 'I', " & lngProgr & ", 'PEOP', " & CStrSQL(rowO("opNome")) & ")"
                            Execute(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal)

                        End If

                    Next

                    ' Only the current user → operator direction is checked. If it exists, the
                    ' pair is assumed complete and the operator is skipped.
                    sSQL = "SELECT sur_relid FROM surelaz " &
                        " WHERE sur_opnome2 = " & CStrSQL(rowO("opNome")) &
                        " AND sur_opnome = " & CStrSQL(oApp.User.Nome)
                    rec = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal)
                    If rec.Rows.Count > 0 Then Continue For

                    ' The new pair takes ids MAX+1 and MAX+2. For example, a MAX of 40 gives 41
                    ' for this row and 42 for the reverse row.
                    sSQL = "SELECT MAX(sur_relid) AS sur_relid FROM surelaz"
                    rec = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal)
                    If rec.Rows.Count = 0 Then
                        lngRecRelaz = 1
                    Else
                        lngRecRelaz = NTSCInt(rec.Rows(0)("sur_relid")) + 1
                    End If

                    ' Two rows are written, one per direction, so each user sees the other.
                    sSQL = "INSERT INTO surelaz (sur_relid, sur_opnome, sur_opnome2) " &
                        " VALUES (" & lngRecRelaz & ", " & CStrSQL(oApp.User.Nome) & ", " & CStrSQL(rowO("opNome")) & ")"
                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal)

                    sSQL = "INSERT INTO surelaz (sur_relid, sur_opnome, sur_opnome2) " &
                        " VALUES (" & lngRecRelaz + 1 & ", " & CStrSQL(rowO("opNome")) & ", " & CStrSQL(oApp.User.Nome) & ")"
                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, cnLocal)
                Next

                ' The transaction is ended before the connection is closed. If there are no
                ' candidate operators, no connection or transaction is ever opened.
                ChiudiTrans()

                cnLocal.Close()

            End If

            Return True
        Catch ex As Exception
            ' A failure before ApriTrans has no transaction to undo, hence the IsInTrans check.
            ' sSQL carries the last statement attempted into the error report.
            If IsInTrans Then AnnullaTrans()
            If cnLocal IsNot Nothing Then cnLocal.Close()
            Throw New NTSException(GestError(ex, Me, sSQL, oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds selection list nLista for company strDitta from the distinct values in dttIn. "C"
    ''' regroups by strCampoCod into tablsel/listsel. "A" regroups by code, plus phase when given,
    ''' into tablsar/listsar. Any other strTipo matches no Case and returns True without touching
    ''' the database.
    ''' </summary>
    Public Overridable Function GeneraListaSel(ByVal strDitta As String,
                                              ByVal strTipo As String,
                                              ByVal strTitolo As String,
                                              ByVal nLista As Integer,
                                              ByVal strCampoCod As String,
                                              ByVal strCampoFase As String,
                                              ByVal dttIn As DataTable) As Boolean
        'strTipo: C: lista clienti      - strCampoFase = ""    - controllare strCampoCod
        '         A: lista articoli    - strCampoFase = ""
        '         F: lista fasi artic  - strCampoFase <> ""
        Dim sSQL As String = ""
        Dim rec As DataTable = New DataTable
        Try
            Dim rowT As DataRow
            Dim rowA As DataRow

            Dim groupby As CLEGROUPBY = New CLEGROUPBY

            Dim strCampiGby As String = ""


            Dim nRiga As Integer = 0
            Select Case strTipo
                Case "C"
                    groupby = New CLEGROUPBY
                    rec.Clear()
                    ' The condition built as strCampoCod & " <> 0" drops zero codes. A False
                    ' result returns before anything is deleted.
                    If Not groupby.NTSGroupBy(dttIn, rec, strCampoCod, strCampoCod & " <> 0", strCampoCod) Then Return False

                    ' The old detail and header rows are always removed first, so regenerating
                    ' replaces the list. When the grouped result is empty, the list simply ends up
                    ' deleted.
                    sSQL = "DELETE FROM listsel WHERE codditt = " & CStrSQL(strDitta) & " AND lse_codlsel = " & nLista
                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
                    sSQL = "DELETE FROM tablsel WHERE codditt = " & CStrSQL(strDitta) & " AND tb_codlsel = " & nLista
                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)

                    If rec.Rows.Count = 0 Then
                        Return True
                    End If

                    ' The header is stamped with today's date and with the user who built it.
                    sSQL = "INSERT INTO TABLSEL (codditt, tb_codlsel, tb_deslsel, tb_dtcomp, tb_opnomeinc) VALUES ( " &
                        CStrSQL(strDitta) & ", " &
                        nLista & ", " &
                        CStrSQL(strTitolo) & ", " &
                        CDataSQL(Date.Now.ToShortDateString) & ", " &
                        CStrSQL(oApp.User.Nome) &
                        ") "

                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)

                    ' Each distinct code becomes one listsel row, converted to an integer account.
                    For Each rowA In rec.Rows
                        sSQL = " INSERT INTO listsel (codditt, lse_conto, lse_codlsel) VALUES (" &
                            CStrSQL(strDitta) & ", " &
                            NTSCInt(rowA(strCampoCod)).ToString & ", " &
                            nLista & ")"
                        Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
                    Next

                Case "A"

                    ' With a code field and a phase field, the grouping list becomes "code,
                    ' phase", so each code/phase pair yields one row.
                    strCampiGby = strCampoCod
                    If strCampoFase.Trim <> "" Then
                        strCampiGby = strCampiGby & ", " & strCampoFase
                    End If
                    groupby = New CLEGROUPBY
                    rec.Clear()
                    If Not groupby.NTSGroupBy(dttIn, rec, strCampiGby, "", strCampiGby) Then Return False

                    sSQL = "DELETE FROM listsar WHERE codditt = " & CStrSQL(strDitta) & " AND lsa_codlsar = " & nLista
                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
                    sSQL = "DELETE FROM tablsar WHERE codditt = " & CStrSQL(strDitta) & " AND tb_codlsar = " & nLista
                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)

                    If rec.Rows.Count = 0 Then
                        Return True
                    End If

                    sSQL = "INSERT INTO tablsar (codditt, tb_codlsar, tb_deslsar, tb_dtcomp) VALUES ( " &
                        CStrSQL(strDitta) & ", " &
                        nLista & ", " &
                        CStrSQL(strTitolo) & ", " &
                        CDataSQL(Date.Now.ToShortDateString) &
                        ") "

                    Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)

                    ' nRiga numbers rows 1, 2, 3… in grouped order. It still advances when a code
                    ' is missing from artico and the INSERT…SELECT writes nothing, so the line
                    ' numbers can have gaps. For example, if the second code is missing, the
                    ' stored lines are 1 and 3.
                    For Each rowT In rec.Rows
                        nRiga += 1
                        ' With a phase column the phase comes from dttIn; otherwise the article's
                        ' ar_ultfase is stored.
                        If strCampoFase <> "" Then
                            sSQL = " INSERT INTO listsar (codditt, lsa_codart, lsa_fase, lsa_codlsar, lsa_riga)" &
                                    " SELECT codditt, ar_codart, " & NTSCInt(rowT(strCampoFase)).ToString & ", " &
                                     nLista & ", " & nRiga.ToString &
                                    " FROM artico" &
                                    " WHERE codditt = " & CStrSQL(strDitta) &
                                    " AND ar_codart = " & CStrSQL(rowT(strCampoCod))
                        Else
                            sSQL = " INSERT INTO listsar (codditt, lsa_codart, lsa_fase, lsa_codlsar, lsa_riga)" &
                                    " SELECT codditt, ar_codart, ar_ultfase, " &
                                     nLista & ", " & nRiga.ToString &
                                    " FROM artico" &
                                    " WHERE codditt = " & CStrSQL(strDitta) &
                                    " AND ar_codart = " & CStrSQL(rowT(strCampoCod))

                        End If
                        Execute(sSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
                    Next

            End Select

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSQL, oApp.InfoError, "", False))
        Finally
            ' Runs on every exit, including the early Return True after the deletes.
            rec.Clear()
        End Try

    End Function


    ''' <summary>
    ''' Reads the date from the database server via getdate() instead of the local clock. The query
    ''' always yields exactly one row.
    ''' </summary>
    Public Overridable Function GetDataAttualeDaSQL() As Date
        Dim strSQL As String = ""
        Try
            strSQL = "SELECT getdate() AS curr_date"
            Return NTSCDate(OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI).Rows(0)("curr_date"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try

    End Function


    ''' <summary>
    ''' Appends one event row to sbslog in DBPRC for program strPrg. The three listed menu and
    ''' message-box programs are never logged. Any exception is caught and discarded, so a logging
    ''' failure does not reach the caller.
    ''' </summary>
    Public Overridable Sub SBSLog(ByVal strEvento As String, ByVal strPrg As String)
        Dim cmd As String = ""
        Try

            If strPrg = "NTSUIMSGBOX" Or strPrg = "FRM__MENU_X" Or strPrg = "FRMMENU" Then
                Exit Sub
            End If

            ' An empty program name is stored as a single space.
            If strPrg = "" Then strPrg = " "
            ' Only calls made on days 1–3 of a month purge rows whose sb_ultagg is more than three
            ' months before the current time.
            If Date.Now.Day < 4 Then
                cmd = "DELETE FROM sbslog WHERE sb_ultagg < " & CDataSQL(Date.Now.AddMonths(-3))
                Execute(cmd, CLE__APP.DBTIPO.DBPRC, Nothing)
            End If

            ' sb_device is "BATCH" for batch runs, otherwise "WEB" when SO_TYPE2 is "WEB",
            ' otherwise SO_TYPE. sb_devicename is SO_NAME when IsBis() is true, else
            ' "machine.user".
            cmd = "INSERT INTO sbslog (sb_porta, sb_idsession, sb_ultagg, sb_profilo, sb_device, sb_devicename, sb_db, sb_ditta, sb_user, sb_evento, sb_child, sb_actkey)" &
                " VALUES (" & oApp.SBS_PORTA.ToString & ", " & oApp.SBS_SESSION_ID.ToString & ", getdate(), " & CStrSQL(oApp.Profilo) & ", " &
                CStrSQL(IIf(oApp.Batch, "BATCH", IIf(oApp.SO_TYPE2 = "WEB", "WEB", oApp.SO_TYPE)).ToString) & ", " &
                CStrSQL(IIf(IsBis(), oApp.SO_NAME, Environment.MachineName & "." & Environment.UserName).ToString) & ", " &
                CStrSQL(oApp.Db.Nome) & ", " &
                CStrSQL(oApp.Db.Ditta) & ", " &
                CStrSQL(oApp.User.Nome) & ", " &
                CStrSQL(strEvento) & ", " &
                CStrSQL(strPrg) & ", " &
                CStrSQL(oApp.ActKey.Matricola) & ")"
            Execute(cmd, CLE__APP.DBTIPO.DBPRC, Nothing)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads every matching row by delegating with bTop1 = False.
    ''' </summary>
    Public Overridable Function GetSbsLogForStat(ByVal strDtStart As String, ByRef ds As System.Data.DataSet) As Boolean

        Try
            Return GetSbsLogForStat(strDtStart, ds, False)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    Public Overridable Function GetSbsLogForStat(ByVal strDtStart As String, ByRef ds As System.Data.DataSet, bTop1 As Boolean) As Boolean
        Dim strSQL As String = ""
        Try
            Dim myRet1 As Object = Nothing
            Dim oParams As New ArrayList(New Object() {strDtStart, ds, bTop1})
            ' The arguments are packed in declaration order. When CheckInvokeCustomFunction
            ' returns True, the custom result in myRet1 is returned and the query below is
            ' skipped.
            If CheckInvokeCustomFunction(CustomClass, Me, MethodBase.GetCurrentMethod, oParams, myRet1) Then Return CBool(myRet1)

            If Not bTop1 Then
                ' Selects 'C' events strictly after strDtStart. Rows with sb_porta 0 are tagged
                ' 'BUS' in xx_tipo and all others 'SBC'. The bTop1 variant has no ORDER BY, so it
                ' returns at most one arbitrary matching row.
                strSQL = "SELECT CASE WHEN sb_porta = 0 THEN 'BUS' ELSE 'SBC' END as xx_tipo, * " &
                           " FROM sbslog" &
                            " WHERE sb_ultagg > " & CDataOraSQL(strDtStart) &
                            " AND sb_evento = 'C'"
            Else
                strSQL = "SELECT TOP 1 CASE WHEN sb_porta = 0 THEN 'BUS' ELSE 'SBC' END as xx_tipo, * " &
                           " FROM sbslog" &
                            " WHERE sb_ultagg > " & CDataOraSQL(strDtStart) &
                            " AND sb_evento = 'C'"
            End If

            ' The rows are added to ds as table "SBSLOG".
            OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "SBSLOG", ds, Nothing)

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Loads every company database with its ADO connection string. Each resulting row is the dtrT
    ''' input expected by GetDitteForStat.
    ''' </summary>
    Public Overridable Function GetDbForStat(ByRef ds As System.Data.DataSet) As Boolean

        Dim strSQL As String = ""
        Try

            strSQL = "SELECT azcodaz, azdescr, az_adoconnect FROM aziende"
            OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "AZIENDE", ds, Nothing)

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Connects straight to the database described by one aziende row and adds its tabanaz rows to
    ''' ds as table "DB_" &amp; azcodaz. It returns True without adding anything when there is no
    ''' connection string or the host does not answer a ping. Any exception is swallowed, and the
    ''' function then ends without Return, giving False.
    ''' </summary>
    Public Overridable Function GetDitteForStat(ByRef dtrT As DataRow, ByRef ds As System.Data.DataSet) As Boolean

        Dim strSQL As String = ""
        Dim cnADO As New System.Data.SqlClient.SqlConnection
        Dim adpt As New System.Data.SqlClient.SqlDataAdapter
        Dim strSRV As String = ""

        Try

            If NTSCStr(dtrT("az_adoconnect")).Trim = "" Then
                Return True
            End If

            ' The host is extracted from the upper-cased DataSource, cut at the first ';' or '\',
            ' whichever comes first, with '=' removed. For example, "SRV01\SQLEXPRESS" becomes
            ' "SRV01".
            strSRV = NTSCStr(dtrT("az_adoconnect")).ToUpper
            strSRV = New System.Data.SqlClient.SqlConnectionStringBuilder(strSRV).DataSource.Trim
            Dim I As Integer = strSRV.IndexOf(";")
            If I = -1 Then I = strSRV.Length
            Dim posI As Integer = strSRV.IndexOf("\")
            If posI > -1 And posI < I Then I = posI
            strSRV = strSRV.Substring(0, I).Replace("=", "")

            ' Unreachable servers are skipped before the connection attempt.
            If Not My.Computer.Network.Ping(strSRV) Then
                Return True
            End If

            strSQL = "SELECT codditt, tb_azrags1, tb_azrags2, tb_azpiva, tb_escomp, tb_azcap, tb_codattx FROM tabanaz"

            'Parametri aggiuntivi per velocizzare il caricamento: connection timeout = 2

            cnADO.ConnectionString = NTSCStr(dtrT("az_adoconnect")) & ";Connection Timeout=2"

            cnADO.Open()

            adpt.SelectCommand = New System.Data.SqlClient.SqlCommand()
            adpt.SelectCommand.Connection = cnADO
            adpt.SelectCommand.CommandText = strSQL
            ' Fill puts its result in a new default-named table at the end of ds. Renaming it
            ' means the next call's Fill creates a fresh table instead of merging into this one.
            adpt.Fill(ds)
            ds.Tables(ds.Tables.Count - 1).TableName = "DB_" & NTSCStr(dtrT("azcodaz"))

            Return True

        Catch ex As Exception

        Finally
            ' Runs on every exit path, so the adapter and connection are released even after an
            ' early return or a swallowed error.
            adpt.Dispose()
            adpt = Nothing
            If cnADO.State = ConnectionState.Open Then cnADO.Close()
            cnADO.Dispose()

        End Try

    End Function


    ''' <summary>
    ''' Text beginning with "SELECT", in any case, returns the rows in dttOut and their count in
    ''' nRec. Any other text is executed, nRec receives Execute's result and dttOut is set to
    ''' Nothing. Leading spaces are not trimmed, so " select …" goes through Execute.
    ''' </summary>
    Public Overridable Function SmartArtRunQuery(ByVal strSQL As String, ByRef dttOut As DataTable, ByRef nRec As Integer) As Boolean
        Try
            ' The caller's previous table is emptied before the reference is replaced.
            If Not dttOut Is Nothing Then
                dttOut.Clear()
            End If
            dttOut = New DataTable
            If strSQL.ToUpper.StartsWith("SELECT") Then
                dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
                nRec = dttOut.Rows.Count
            Else
                dttOut = Nothing
                nRec = Execute(strSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
            End If
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    ''' <summary>
    ''' Lists the ordlist rows for one company, article and phase, ordered by delivery date, using
    ''' display-ready column aliases. ol_tipork 'o', 'h' and 'y' get their own labels, and every
    ''' other value becomes 'imp. trasf'. LEFT JOINs keep order rows whose article, phase, account
    ''' or warehouse is missing, leaving the descriptions null. tabmaga is joined twice, the second
    ''' time under an alias for the second warehouse.
    ''' </summary>
    Public Overridable Function GetPropOrd(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByRef dttOut As DataTable) As Boolean
        Dim sSQL As String = ""
        Try
            sSQL = "SELECT CASE ol_tipork when 'o' then 'ord. forn.' when 'h' then 'ord. prod' when 'y' then 'imp. prod.' else 'imp. trasf' end as Tipo, " &
                " ol_codart as Articolo, ol_fase as Fase, ar_descr as [Descr. Articolo], af_descr as [Descr. Fase], " &
                " ol_unmis as UM, ol_colli as Colli, ol_ump as UMP, ol_quant as Qta, ol_datcons as [Data cons.], " &
                " ol_conto as Conto, an_descr1 as [Descr. Conto], ol_magaz as Magaz, tabmaga.tb_desmaga as [Descr. Magaz.], " &
                " ol_magaz2 as Magaz_2, tabmaga2.tb_desmaga as [Descr. Magaz. 2], ol_commeca as Commessa, ol_prezzo as Prezzo, " &
                " ol_scont1 as [Sc. 1], ol_scont2 as [Sc. 2], ol_scont3 as [Sc. 3], ol_scont4 as [Sc. 4], ol_scont5 as [Sc. 5], ol_scont6 as [Sc. 6] " &
                " FROM ordlist LEFT JOIN artico ON ordlist.codditt = artico.codditt AND ordlist.ol_codart = artico.ar_codart " &
                " LEFT JOIN artfasi ON ordlist.codditt = artfasi.codditt AND ordlist.ol_codart = artfasi.af_codart AND ordlist.ol_fase = artfasi.af_fase " &
                " LEFT JOIN anagra ON ordlist.codditt = anagra.codditt AND ordlist.ol_conto = anagra.an_conto" &
                " LEFT JOIN tabmaga ON ordlist.codditt = tabmaga.codditt AND ordlist.ol_magaz = tabmaga.tb_codmaga" &
                " LEFT JOIN tabmaga as tabmaga2 ON ordlist.codditt = tabmaga2.codditt AND ordlist.ol_magaz2 = tabmaga2.tb_codmaga" &
                " WHERE ordlist.codditt = " & CStrSQL(strDitta) &
                " AND ol_codart = " & CStrSQL(strCodart) &
                " AND ol_fase = " & nFase &
                " ORDER BY ol_datcons"
            dttOut = OpenRecordset(sSQL, CLE__APP.DBTIPO.DBAZI)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSQL, oApp.InfoError, "", False))
        End Try
    End Function


End Class
