' Reads configuration, licensing and menu data for the application shell from the company database
' (DBAZI) and the procedure database (DBPRC), and turns each into a DataTable, DataSet or scalar
' for the caller. The methods don't call one another, except the one-argument GetVerDB, which
' delegates to its two-argument overload. They share state only through oApp: its shared DataSet
' (bDSShared/DSShared) stands in for database reads, oApp.DTTNvarchar is rebuilt by IsDbValid, and
' oApp.DbAp.SQLUnicode is set by GetVerDB. LegModuli can insert rows into anazmod before the
' module table is read. The string LegMenu receives as strModuliTabinsg is indexed by module
' number.
Option Strict Off
Option Explicit On

Partial Public Class CLD__MENU
    Inherits CLD__BASE

    Public strCampiArtico As String = ""
    Public strOrdinamentoArtico As String = ""
    Public strFiltriArtico As String = ""

    Public strCampiAnagra As String = ""
    Public strOrdinamentoAnagra As String = ""
    Public strFiltriAnagra As String = ""

    Public strCampiLeads As String = ""
    Public strOrdinamentoLead As String = ""
    Public strFiltriLead As String = ""

    ''' <summary>
    ''' Returns the tabinsg row with tb_codinsg = 1, or a copy of the shared TABINSG table when one
    ''' is loaded; with bTestAnazmod set it may first add rows to anazmod.
    ''' </summary>
    Public Function LegModuli(ByVal bTestAnazmod As Boolean) As DataTable

        Dim strSQL As String = ""
        Dim arsTmp As New DataTable
        Dim Row As DataRow
        Dim arsDataSet As DataSet

        With Me
            Try

                ' Se si lavora in Multiditta dopo aver abilitato tutti i moduli con aggiornamento verticale devo aggiornare anazmod
                If bTestAnazmod And Not (oApp.bDSShared) Then
                    ' The extension below runs only without a shared dataset. It is applied to
                    ' each company (codditt) whose anazmod row count is not exactly 180.
                    strSQL = "SELECT count(*) as nrec, codditt FROM anazmod GROUP BY codditt"
                    arsTmp = .OpenRecordset(strSQL)
                    For Each Row In arsTmp.Rows
                        If CLN__STD.NTSCInt(Row("nrec")) <> 180 Then
                            ' Copies modules 1 to 60 of that company as disabled ('N') entries
                            ' numbered +100 and then +200. For example, module 7 yields rows 107
                            ' and 207. The check re-runs on each call and only compares the total
                            ' count, so a company whose count still differs after this step gets
                            ' the copies inserted again.
                            strSQL = "INSERT INTO anazmod(codditt, am_modulo, am_abilit) SELECT codditt, am_modulo + 100, 'N' FROM anazmod WHERE am_modulo >= 1 AND am_modulo <= 60 AND codditt = " & CLN__STD.CStrSQL(Row("codditt").ToString)
                            .Execute(strSQL)
                            strSQL = "INSERT INTO anazmod(codditt, am_modulo, am_abilit) SELECT codditt, am_modulo + 200, 'N' FROM anazmod WHERE am_modulo >= 1 AND am_modulo <= 60 AND codditt = " & CLN__STD.CStrSQL(Row("codditt").ToString)
                            .Execute(strSQL)
                        End If
                    Next
                End If

                If oApp.bDSShared Then
                    If oApp.DSShared.Tables.Contains("TABINSG") Then
                        ' Returns a copy, so a caller that changes the result does not alter the
                        ' shared TABINSG table.
                        LegModuli = oApp.DSShared.Tables("TABINSG").Copy
                        Exit Function
                    End If
                End If

                strSQL = "SELECT * FROM tabinsg WHERE tb_codinsg = 1"
                arsDataSet = Nothing
                LegModuli = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TABINSG", arsDataSet).Tables(0)

            Catch ex As Exception

                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

            Finally

                ' Runs on the shared-data early exit too; it only empties the anazmod count table.
                arsTmp.Clear()

            End Try
        End With
    End Function

    ''' <summary>
    ''' Reads the database default declared on TABANAZ.codditt and strips every '(', ')' and quote
    ''' character from it, so a default text of ('X') comes back as X. Returns "" when the column
    ''' has no default.
    ''' </summary>
    Public Overridable Function GetDefCodditt() As String

        Dim strSQL As String = ""
        Dim strTmp As String = ""
        Dim arsTmp As New DataTable
        Dim arsColumn() As DataRow

        With Me

            Try

                If oApp.Db.Tipo = "SQLServer" Then
                    strSQL = "SELECT syscolumns.name As Name, OBJECT_NAME(syscolumns.cdefault) As ObjectName " & _
                        "FROM syscolumns LEFT JOIN systypes ON syscolumns.xtype = systypes.xtype " & _
                        "WHERE id = OBJECT_ID('TABANAZ') AND syscolumns.name = 'codditt' "
                    arsTmp = .OpenRecordset(strSQL)
                    If arsTmp.Rows.Count > 0 AndAlso arsTmp.Rows(0)("ObjectName").ToString <> "" Then
                        strSQL = "sp_helptext '" & arsTmp.Rows(0)("ObjectName").ToString & "'"
                        arsTmp.Clear()
                        arsTmp = .OpenRecordset(strSQL)
                        If arsTmp.Rows.Count > 0 Then
                            strTmp = arsTmp.Rows(0).Item(0).ToString.Replace("(", "").Replace(")", "").Replace("'", "")
                            arsTmp.Clear()
                        End If
                    End If
                Else
                    arsTmp = .OpenRecordset("PRAGMA table_info(TABANAZ)")
                    arsColumn = arsTmp.Select("name = 'codditt'")
                    If arsColumn.Length > 0 Then
                        strTmp = arsColumn(0)("dflt_value").ToString.Replace("(", "").Replace(")", "").Replace("'", "")
                    End If
                End If

                GetDefCodditt = strTmp

            Catch ex As Exception

                Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))

            End Try

        End With
    End Function

    ''' <summary>
    ''' Counts the companies in tabanaz; a failing query raises NTSException.
    ''' </summary>
    Public Function GetCountDitte() As Integer

        Dim strSQL As String = ""
        Dim arsTmp As New DataTable

        GetCountDitte = 1   ' default = 1 ditta

        With Me
            Try

                strSQL = "SELECT count(*) as nrec FROM tabanaz"
                arsTmp = .OpenRecordset(strSQL)
                GetCountDitte = CLN__STD.NTSCInt(arsTmp.Rows(0)("nrec"))

            Catch ex As Exception

                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

            End Try
        End With
    End Function

    ''' <summary>
    ''' Builds the company description as tb_azrags1 &amp; " " &amp; tb_azrags2, or "" when the code
    ''' is not found. The shared TABANAZ table is used only when sharing is on and that table is
    ''' loaded; otherwise the company database is queried.
    ''' </summary>
    Public Function GetDescrDitta(ByVal strDitta As String) As String
        Dim strSQL As String = ""
        Dim arsTmp As New DataSet
        Dim strDesc As String = ""
        Dim arsRows() As DataRow

        With Me
            Try
                If oApp.bDSShared And oApp.DSShared.Tables.Contains("TABANAZ") Then
                    arsRows = oApp.DSShared.Tables("TABANAZ").Select("codditt = " & CLN__STD.CStrSQL(strDitta))
                    If arsRows.Length > 0 Then
                        strDesc = arsRows(0)("tb_azrags1").ToString & " " & arsRows(0)("tb_azrags2").ToString
                    End If

                Else
                    strSQL = "SELECT tb_azrags1, tb_azrags2 FROM tabanaz WHERE codditt = " & CLN__STD.CStrSQL(strDitta)
                    arsTmp = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TABANAZ")
                    If arsTmp.Tables("TABANAZ").Rows.Count > 0 Then
                        strDesc = arsTmp.Tables("TABANAZ").Rows(0)("tb_azrags1").ToString & " " & arsTmp.Tables("TABANAZ").Rows(0)("tb_azrags2").ToString
                    End If

                    arsTmp.Tables.Clear()
                    arsTmp.Dispose()
                End If

                Return strDesc

            Catch ex As Exception

                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the menu entries the operator may open, ordered by MnLiv1, MnLiv2, MnLiv3. When the
    ''' operator has a language code, descriptions are translated.
    ''' </summary>
    Public Function LegMenu(ByVal Operatore As String, ByVal strModuliTabinsg As String) As DataTable
        Dim strSQL As String = ""
        Dim arsTmp As New DataTable
        Dim lCodLing As Integer = 0
        Dim arsDataSet As DataSet

        With Me
            Try

                strSQL = "SELECT * FROM operat WHERE OpNome = " & CLN__STD.CStrSQL(Operatore)
                arsDataSet = Nothing
                arsTmp = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "OPERAT", arsDataSet).Tables(0)
                If arsTmp.Rows.Count > 0 Then
                    ' OpCodling stays 0 when the operator is unknown, and that selects the
                    ' untranslated query.
                    lCodLing = CLN__STD.NTSCInt(arsTmp.Rows(0)("OpCodling"))
                End If

                ' Cancello gli accessi alla guida da due mesi
                strSQL = "DELETE FROM recents WHERE rt_ultagg < " & CLN__STD.CDataSQL(Date.Now.AddMonths(-2))
                ' Deletes recents rows older than two months on every menu load, before the menu
                ' is read.
                .Execute(strSQL, CLE__APP.DBTIPO.DBPRC)

                If lCodLing = 0 Then
                    strSQL = "SELECT MnLivello, MnLiv1, MnLiv2, MnLiv3, MnDescr, MnProgr, MnParam, Mncodstringa, " & _
                        "Mncaption, Mnnomtabella " & _
                        "FROM MENUPOP "
                Else
                    ' The LEFT JOIN matches on all four level columns. isnull falls back to the
                    ' base MnDescr when no translation row exists.
                    strSQL = "SELECT MnLivello, MnLiv1, MnLiv2, MnLiv3, isnull(MnlDescr, MnDescr) as MnDescr, MnProgr, " & _
                        "MnParam, MnlDescr, Mncodstringa, Mncaption, Mnnomtabella " & _
                        " FROM MENUPOP LEFT JOIN MENULIN ON MENUPOP.MnLiv3 = MENULIN.MnlLiv3 AND " & _
                        " MENUPOP.MnLiv2 = MENULIN.MnlLiv2 AND " & _
                        "MENUPOP.MnLiv1 = MENULIN.MnlLiv1 AND " & _
                        " MENUPOP.MnLivello = MENULIN.MnlLivello "
                End If

                ' scelgo in base alla web app per visualizzare diversi servizi
                If CLN__STD.IsWebApp() Then
                    ' mnlungdescr 4 and 5 appear in both lists, so those entries show in web and
                    ' desktop alike; 3 is web-only, and 0 and 2 are desktop-only.
                    strSQL &= " WHERE mnlungdescr IN (3, 4, 5) "
                Else
                    strSQL &= " WHERE mnlungdescr IN (0, 2, 4, 5) "
                End If

                ' Each of the three access groups keeps an entry unless it is listed there without
                ' 'S': a program absent from ACCMODULI, from the operator's group rows in ACCOPER,
                ' or from the operator's own ACCOPEU rows passes that group. The module position
                ' in strModuliTabinsg is derived from mnmd_modulo: 30 reads position 30, 107 reads
                ' 67 (107-40), and 207 reads 127 (207-80). The entry passes when the character
                ' there is 'S'.
                strSQL &= " AND MnProgr <> '.' " & _
                          " AND not(Mnprogr IS NULL) " & _
                          " AND Len(Mnprogr) <> 0 AND " & _
                         " (" & _
                         "      Mnprogr NOT IN (SELECT mnmd_nomprog FROM ACCMODULI)" & _
                         "   OR " & _
                         "      Mnprogr IN (SELECT mnmd_nomprog FROM ACCMODULI WHERE SUBSTRING(" & CLN__STD.CStrSQL(strModuliTabinsg) & _
                                 ", CASE WHEN mnmd_modulo > 200 THEN mnmd_modulo - 80 ELSE CASE WHEN mnmd_modulo > 100 AND mnmd_modulo < 200 THEN mnmd_modulo - 40 ELSE mnmd_modulo END END , 1) = 'S')" & _
                         " ) AND " & _
                         " (" & _
                         "      Mnprogr NOT IN " & _
                                "(SELECT mnop_nomprog FROM ACCOPER INNER JOIN OPERAT ON ACCOPER.mnop_gruppo = OPERAT.opgruppo " & _
                                       "WHERE OPERAT.Opnome = " & CLN__STD.CStrSQL(Operatore) & ") " & _
                         "  OR " & _
                         "     Mnprogr IN " & _
                                 "(SELECT mnop_nomprog FROM ACCOPER INNER JOIN OPERAT ON ACCOPER.mnop_gruppo = OPERAT.opgruppo " & _
                                        "WHERE OPERAT.Opnome = " & CLN__STD.CStrSQL(Operatore) & " AND mnop_abilit = 'S')" & _
                         " ) AND " & _
                         " (" & _
                         "      Mnprogr NOT IN (SELECT mnou_nomprog FROM ACCOPEU WHERE ACCOPEU.mnou_opnome = " & CLN__STD.CStrSQL(Operatore) & ") " & _
                         "  OR " & _
                          "     Mnprogr IN (SELECT mnou_nomprog FROM ACCOPEU WHERE ACCOPEU.mnou_opnome = " & CLN__STD.CStrSQL(Operatore) & " AND mnou_abilit = 'S')" & _
                         " )"



                If lCodLing <> 0 Then
                    ' Keeps rows whose translation matches the operator's language, plus rows with
                    ' no translation at all (NULL from the LEFT JOIN).
                    strSQL &= " AND (MnlCodling = " & lCodLing & " OR MnlCodling IS NULL) "
                End If

                strSQL &= " ORDER BY MnLiv1, MnLiv2, MnLiv3"
                arsDataSet = Nothing
                LegMenu = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "MENUPOP", arsDataSet).Tables(0)

            Catch ex As Exception
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

            End Try
        End With

    End Function

    ''' <summary>
    ''' Probes one table, valprop in the procedure database or tabciva in the company database. It
    ''' returns False only when the error message contains "Invalid object name" and rethrows any
    ''' other error. On the company path it also rebuilds oApp.DTTNvarchar.
    ''' </summary>
    Public Function IsDbValid(ByVal bArcproc As Boolean) As Boolean
        Dim strSQL As String = ""
        Dim arsTmp As New DataTable
        Dim arsDT As DataTable
        Dim arsDR As DataRow

        With Me
            Try

                If bArcproc Then
                    strSQL = "SELECT top 1 * FROM valprop"
                    arsTmp = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
                Else
                    strSQL = "SELECT top 1 * FROM tabciva"
                    arsTmp = .OpenRecordset(strSQL)
                End If

                If Not bArcproc Then

                    ' Tabelle Azienda---------------------------------------------------------------
                    oApp.DTTNvarchar.Clear()
                    oApp.DTTNvarchar.PrimaryKey = Nothing
                    oApp.DTTNvarchar.Columns.Clear()
                    Try
                        strSQL = "SELECT distinct sys.tables.name as tabella, sys.columns.name as colonna " & _
                                    " FROM sys.columns inner join sys.tables on sys.columns.object_id = sys.tables.object_id " & _
                                    " WHERE sys.columns.system_type_id = 231 and sys.tables.name <> 'dtproperties'"
                        ' The query selects columns of a single system type id from the company
                        ' database, excluding dtproperties.
                        oApp.DTTNvarchar = .OpenRecordset(strSQL)
                    Catch
                    End Try

                    ' Archivio procedure------------------------------------------------------------
                    Try
                        arsDT = New DataTable
                        ' Runs the same catalog query against the procedure database and appends
                        ' its rows, so the table lists columns from both databases.
                        arsDT = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
                        For Each arsDR In arsDT.Rows
                            oApp.DTTNvarchar.ImportRow(arsDR)
                        Next
                        arsDT.Clear()
                        oApp.DTTNvarchar.AcceptChanges()
                    Catch
                    End Try

                    Try
                        Dim ArrayColumns(1) As DataColumn
                        ArrayColumns(0) = oApp.DTTNvarchar.Columns("tabella")
                        ArrayColumns(1) = oApp.DTTNvarchar.Columns("colonna")
                        ' The (tabella, colonna) key is set only after both imports. If a pair
                        ' occurs in both databases, setting the key fails inside this silent Try
                        ' and the table is left without a primary key.
                        oApp.DTTNvarchar.PrimaryKey = ArrayColumns
                        oApp.DTTNvarchar.AcceptChanges()
                    Catch
                    End Try

                    ' When every query above failed, an empty two-column schema is added, so code
                    ' that reads the tabella and colonna columns still finds them.
                    If oApp.DTTNvarchar.Columns.Count = 0 Then
                        oApp.DTTNvarchar.Columns.Add("tabella", GetType(System.String))
                        oApp.DTTNvarchar.Columns.Add("colonna", GetType(System.String))
                        oApp.DTTNvarchar.AcceptChanges()
                    End If
                End If

                IsDbValid = True
            Catch ex As Exception
                If ex.Message.ToString.IndexOf("Invalid object name") > -1 Then
                    IsDbValid = False
                Else
                    Throw ex
                End If
            Finally

                ' The probe rows are discarded; only the success of the query matters.
                arsTmp.Clear()

            End Try
        End With
    End Function

    ''' <summary>
    ''' Version check without the minor number: passes a throwaway 0 to the overload and returns
    ''' only the major release.
    ''' </summary>
    Public Function GetVerDB(ByVal bArcproc As Boolean) As Integer

        Try
            Return GetVerDB(bArcproc, 0)
        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try
    End Function

    Public Function GetVerDB(ByVal bArcproc As Boolean, ByRef lMinor As Integer) As Integer

        Dim strSQL As String = ""
        Dim lMaior As Integer = 0
        Dim arsTmp As New DataTable

        Try

            '*******CUSTOM CODE****************************************************************
            Dim ParArray As New ArrayList(New Object() {bArcproc, lMinor})
            Dim ret As Object = Nothing

            ' A custom class may take over this method. When it does, its updated second parameter
            ' becomes lMinor and its return value is the major release.
            If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), ParArray, ret) Then
                lMinor = CLN__STD.NTSCInt(ParArray.Item(1))
                Return CLN__STD.NTSCInt(ret)
            End If
            '**********************************************************************************

            lMinor = 0

            strSQL = "SELECT rel_maior, rel_minor FROM release WHERE rel_sw = 'Business'"
            ' IIf picks the procedure database when bArcproc is True, otherwise the company
            ' database. With no 'Business' release row, both numbers stay 0.
            arsTmp = Me.OpenRecordset(strSQL, CType(IIf(bArcproc, CLE__APP.DBTIPO.DBPRC, CLE__APP.DBTIPO.DBAZI), CLE__APP.DBTIPO))

            If arsTmp.Rows.Count > 0 Then
                lMaior = CLN__STD.NTSCInt(arsTmp.Rows(0)("rel_maior"))
                lMinor = CLN__STD.NTSCInt(arsTmp.Rows(0)("rel_minor"))
            End If
            arsTmp.Clear()

            Try
                If bArcproc Then
                    ' SQLUnicode is reset to False first, so any failure in this silent block
                    ' leaves it False. It becomes True only when syscolumns reports length 60 for
                    ' release.rel_pers.
                    oApp.DbAp.SQLUnicode = False
                    strSQL = "SELECT syscolumns.* FROM (sysobjects INNER JOIN syscolumns ON sysobjects.id = syscolumns.id) LEFT JOIN syscomments ON syscolumns.cdefault = syscomments.id " & _
                        "WHERE sysobjects.name = 'release' AND syscolumns.name = 'rel_pers'"
                    arsTmp = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
                    If arsTmp.Rows.Count > 0 Then
                        If CLN__STD.NTSCInt(arsTmp.Rows(0)("length")) = 60 Then
                            oApp.DbAp.SQLUnicode = True
                        End If
                    End If
                End If
            Catch
            End Try

            Return lMaior

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    ''' <summary>
    ''' True only when the 'Business' release row has rel_dbpers = "S"; False when the row is
    ''' missing or holds any other value.
    ''' </summary>
    Public Function GetPersDB(ByVal bArcproc As Boolean) As Boolean
        Dim strSQL As String = ""
        Dim arsTmp As DataTable

        Try

            strSQL = "SELECT rel_dbpers FROM release WHERE rel_sw = 'Business'"
            arsTmp = Me.OpenRecordset(strSQL, CType(IIf(bArcproc, CLE__APP.DBTIPO.DBPRC, CLE__APP.DBTIPO.DBAZI), CLE__APP.DBTIPO))

            If arsTmp.Rows.Count > 0 Then
                Return CLN__STD.NTSCStr(arsTmp.Rows(0)("rel_dbpers")) = "S"
            Else
                Return False
            End If

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))

        End Try

    End Function

    ''' <summary>
    ''' Replaces the caller's table with the dalconf metadata from the procedure database. The Clear
    ''' acts on the table passed in, before the reference is swapped. Returns True or throws.
    ''' </summary>
    Public Function GetDalConf(ByRef dttIn As DataTable) As Boolean

        Dim strSQL As String = ""

        Try

            'Copio i metadati dalconf in locale
            dttIn.Clear()
            strSQL = "SELECT dl_nome, dl_nometab, dl_perditta, dl_prefisso, dl_campichiave, dl_tipocampichiave, dl_descampo, dl_db FROM dalconf"
            dttIn = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            GetDalConf = True

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))

        End Try
    End Function

    ''' <summary>
    ''' Returns ordertbl from the company database sorted by ot_order, replacing the caller's
    ''' reference. Overridable, so a derived class can supply a different order.
    ''' </summary>
    Public Overridable Function GetOrderTbl(ByRef dttOut As DataTable) As Boolean

        Dim strSQL As String = ""

        Try

            strSQL = "SELECT ot_order, ot_nometab, ot_perditta " & _
                     "FROM ordertbl ORDER BY ot_order"
            dttOut = Me.OpenRecordset(strSQL)

            GetOrderTbl = True

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))

        End Try
    End Function

    ''' <summary>
    ''' Returns the aziende row for the given code. It is excluded only when accazi holds an
    ''' explicit 'N' for this operator, so an operator with no accazi row for the company still gets
    ''' it.
    ''' </summary>
    Public Function LegDbParam(ByVal strNomeDB As String, ByVal strOperat As String) As DataTable

        Dim strSQL As String = ""
        Dim arsTmp As New DataTable
        Dim arsDataSet As DataSet

        With Me
            Try
                strSQL = "SELECT * FROM aziende WHERE azCodaz = " & CLN__STD.CStrSQL(strNomeDB) & " AND AzCodaz NOT IN " & _
                            "(SELECT opaz_codazi FROM accazi WHERE opaz_opnome = " & CLN__STD.CStrSQL(strOperat) & " AND opaz_abilit = 'N')"
                arsDataSet = Nothing
                LegDbParam = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "AZIENDE", arsDataSet).Tables(0)

            Catch ex As Exception
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

            End Try
        End With
    End Function

    ''' <summary>
    ''' The operator is matched on OpNome or OpSumail. With no match, the single-query DataSet
    ''' (AZIENDE with no rows) is returned unchanged.
    ''' </summary>
    Public Function LeggiAziendeOperatore(ByVal strOperatore As String, ByVal strPwd As String) As DataSet

        Dim strSQL As String = ""
        Dim strAzPrinc As String = ""
        Dim dsAziende As New DataSet
        Dim lCont As Integer

        With Me
            Try

                strSQL = "SELECT * FROM operat WHERE OpNome = " & CLN__STD.CStrSQL(strOperatore) & " OR OpSumail = " & CLN__STD.CStrSQL(strOperatore)
                dsAziende = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "AZIENDE")

                ' L'operatore non lavora su nessuna azienda
                If dsAziende.Tables(0).Rows.Count = 0 Then Return dsAziende


                ' Only the first matching operator row is used; its OpAzienda becomes the default
                ' company.
                strAzPrinc = dsAziende.Tables("AZIENDE").Rows(0)("OpAzienda").ToString.Trim

                ' The exclusion filter uses the OpNome found above, so a lookup made through
                ' OpSumail still filters by the operator's name. Companies whose AzSubdatatype is
                ' '(Nessuno)' are left out.
                strSQL = "SELECT aziende.*, '' as AzDefault FROM aziende " & _
                         "WHERE AzSubdatatype <> '(Nessuno)' AND AzCodaz NOT IN " & _
                         "(SELECT opaz_codazi FROM accazi " & _
                         "WHERE opaz_opnome = " & CLN__STD.CStrSQL(dsAziende.Tables("AZIENDE").Rows(0)("OpNome").ToString) & " AND opaz_abilit = 'N')"

                dsAziende = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "AZIENDE")
                For lCont = 0 To dsAziende.Tables("AZIENDE").Rows.Count - 1
                    ' Writes the same default company into the placeholder AzDefault column of
                    ' every row, so each row carries the operator's main company.
                    dsAziende.Tables("AZIENDE").Rows(lCont).Item("AzDefault") = strAzPrinc
                Next

                Return dsAziende

            Catch ex As Exception
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns strDitta when that company exists; otherwise the lowest codditt in tabanaz;
    ''' otherwise "" when the table is empty.
    ''' </summary>
    Public Function DittaEsistente(ByVal strDitta As String) As String
        Dim strSQL As String = ""
        Dim arsTmp As New DataTable
        Dim strDitt As String = ""

        With Me
            Try
                ' Controllo se l'azienda esiste
                strSQL = "SELECT codditt FROM tabanaz WHERE codditt = " & CLN__STD.CStrSQL(strDitta)
                arsTmp = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TABANAZ").Tables(0)

                If arsTmp.Rows.Count = 0 Then
                    arsTmp.Clear()
                    strSQL = "SELECT TOP 1 codditt FROM tabanaz ORDER BY codditt"
                    arsTmp = .OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TABANAZ").Tables(0)

                    If arsTmp.Rows.Count = 0 Then
                        strDitt = ""
                    Else
                        strDitt = arsTmp.Rows(0)("codditt").ToString
                        arsTmp.Dispose()
                    End If
                Else
                    strDitt = arsTmp.Rows(0)("codditt").ToString
                    arsTmp.Dispose()
                End If

                Return strDitt
            Catch ex As Exception
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
            End Try
        End With
    End Function

    ''' <summary>
    ''' Looks up a program's menu description, translated to the user's language when a translation
    ''' exists. BN__HELP skips the database and returns a fixed translated text.
    ''' </summary>
    Public Function GetDescrProgr(ByVal strServer As String, ByVal strCalsse As String) As String

        Dim strSQL As String = ""
        Dim arsTmp As New DataTable
        Dim strDescr As String = ""
        Dim lStop As Integer = 0


        Try
            If strServer = "BN__HELP" Then
                Return oApp.Tr(Me, 129705787541159294, "Guida")
            End If

            ' Runs at most twice. The first pass also filters on mnparam when a class is given;
            ' the second drops that filter. For example, server X with class Y and no X/Y row is
            ' retried with X alone. With an empty class both passes run the same query.
            Do
                strSQL = "SELECT * FROM menupop WHERE mnprogr = " & CLN__STD.CStrSQL(strServer)

                If lStop = 0 Then
                    If strCalsse <> "" Then
                        strSQL = strSQL & " AND mnparam = " & CLN__STD.CStrSQL(strCalsse)
                    End If
                End If

                arsTmp = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

                If arsTmp.Rows.Count > 0 Then
                    strDescr = arsTmp.Rows(0)("mndescr").ToString

                    ' The four level values from the matched menupop row select the menulin
                    ' translation. When no translation row exists, the base description is kept.
                    If oApp.User.Lingua <> 0 Then

                        strSQL = "SELECT mnldescr FROM menulin WHERE " & _
                                "mnllivello = " & arsTmp.Rows(0)("mnlivello").ToString & " AND " & _
                                "mnlliv1 = " & arsTmp.Rows(0)("mnliv1").ToString & " AND " & _
                                "mnlliv2 = " & arsTmp.Rows(0)("mnliv2").ToString & " AND " & _
                                "mnlliv3 = " & arsTmp.Rows(0)("mnliv3").ToString & " AND " & _
                                "mnlcodling = " & oApp.User.Lingua.ToString

                        arsTmp = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
                        If arsTmp.Rows.Count > 0 Then
                            strDescr = arsTmp.Rows(0)("mnldescr").ToString
                        End If
                    End If
                End If

                If strDescr <> "" Then Exit Do
                If lStop <> 0 Then Exit Do

                lStop = 1
            Loop

            Return strDescr

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

        Finally

            ' Runs after the returns as well. For BN__HELP it empties only the table created at
            ' declaration.
            arsTmp.Clear()
        End Try

    End Function


End Class
