Imports SytaVan.CLN__STD
Imports System.Data.Common
Imports DataWizard
Imports System.Security.AccessControl
Imports SytaVan.CLE__APP
Imports SytaVan.CLE__LOG

Partial Public Class CLD__MENU
  Inherits CLD__BASE

  ''' <summary>
  ''' Fills dttOut with the stored codes for one control key from the DBPRC database. The Boolean
  ''' result is always True, because every failure is thrown rather than returned.
  ''' </summary>
  Public Overridable Function ControlRecentsGet(ByVal strPrecControlsValue As String, ByRef dttOut As DataTable) As Boolean
    Dim strSQL As String = ""
    Dim strvldArray() As String = Nothing
    Try
      strvldArray = strPrecControlsValue.Split("|"c)
      ' strPrecControlsValue must split on '|' into at least eight parts, in the order of the
      ' WHERE columns. Fewer parts raise an index error, which is rethrown as NTSException, and
      ' extra parts are ignored. The cast compares only the first 2000 characters of
      ' rt_filterprec. At most 50 rows are returned, ordered by rt_ultagg with the newest first.
      strSQL = "SELECT TOP 50 rt_cods FROM recents " _
                & " WHERE rt_db = " & CStrSQL(strvldArray(0)) _
                & " AND rt_ditta = " & CStrSQL(strvldArray(1)) _
                & " AND rt_opnome = " & CStrSQL(strvldArray(2)) _
                & " AND rt_child = " & CStrSQL(strvldArray(3)) _
                & " AND rt_form = " & CStrSQL(strvldArray(4)) _
                & " AND rt_ctrlname = " & CStrSQL(strvldArray(5)) _
                & " AND rt_gridcol = " & CStrSQL(strvldArray(6)) _
                & " AND cast(rt_filterprec as varchar(2000)) = " & CStrSQL(strvldArray(7)) _
                & " ORDER BY rt_ultagg DESC"

      dttOut = OpenRecordset(strSQL, DBTIPO.DBPRC)
      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  ''' <summary>
  ''' Upserts one code under the same eight-part key that ControlRecentsGet reads. For example,
  ''' saving a code already present updates its rt_ultagg to now, so it moves to the top of the
  ''' newest-first list. A code not yet present is inserted with the current time.
  ''' </summary>
  Public Overridable Function ControlRecentsSave(ByVal strPrecControlsValue As String, ByVal strValue As String) As Boolean
    Dim intRtn As Integer
    Dim strSQL As String = ""
    Dim strvldArray() As String = Nothing
    intRtn = 0
    Try
      ' The key must split into at least eight parts, as in ControlRecentsGet, or the index error
      ' is rethrown as NTSException before any SQL runs.
      strvldArray = strPrecControlsValue.Split("|"c)
      strSQL = "UPDATE recents " _
                & " SET rt_ultagg = " & CDataOraSQL(Date.Now) _
                & " WHERE rt_db = " & CStrSQL(strvldArray(0)) _
                & " AND rt_ditta = " & CStrSQL(strvldArray(1)) _
                & " AND rt_opnome = " & CStrSQL(strvldArray(2)) _
                & " AND rt_child = " & CStrSQL(strvldArray(3)) _
                & " AND rt_form = " & CStrSQL(strvldArray(4)) _
                & " AND rt_ctrlname = " & CStrSQL(strvldArray(5)) _
                & " AND rt_gridcol = " & CStrSQL(strvldArray(6)) _
                & " AND cast(rt_filterprec as varchar(2000)) = " & CStrSQL(strvldArray(7)) _
                & " AND rt_cods = " & CStrSQL(strValue)

      ' The UPDATE also matches rt_cods, so only the row for this exact value is touched; other
      ' recent codes of the same control keep their timestamps.
      intRtn = Execute(strSQL, DBTIPO.DBPRC)

      ' A result of 0 is taken to mean that no row matched, and only then is the INSERT run, so
      ' repeated saves of one value do not add duplicate rows.
      If intRtn = 0 Then
        strSQL = "INSERT INTO recents (rt_db, rt_ditta, rt_opnome, rt_child, rt_form, rt_ctrlname, rt_gridcol, rt_filterprec, rt_cods, rt_ultagg)" _
               & "VALUES (" & CStrSQL(strvldArray(0)) _
               & "," & CStrSQL(strvldArray(1)) _
               & "," & CStrSQL(strvldArray(2)) _
               & "," & CStrSQL(strvldArray(3)) _
               & "," & CStrSQL(strvldArray(4)) _
               & "," & CStrSQL(strvldArray(5)) _
               & "," & CStrSQL(strvldArray(6)) _
               & "," & CStrSQL(strvldArray(7)) _
               & "," & CStrSQL(strValue) _
               & "," & CDataOraSQL(DateTime.Now) _
               & ")"

        Execute(strSQL, DBTIPO.DBPRC)
      End If

      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  ''' <summary>
  ''' Returns the configured maximum article-code length, clamped to 18..50. Before that, it sets
  ''' oApp.Db.SQLUnicode from the catalog definition of release.rel_pers, so this call changes
  ''' shared connection state as a side effect.
  ''' </summary>
  Public Overridable Function GetCodartMaxlen() As Integer
    Dim dttout As New DataTable
    Dim strSQL As String = ""
    Dim intCodartMaxlen As Integer = 18
    Try
      ' Any error in the catalog probe is swallowed, which leaves SQLUnicode at the False set just
      ' below; only the tabinsg read can raise an NTSException.
      Try
        ' Resetting to False first means SQLUnicode ends up True only when the column is found
        ' with a length of exactly 60.
        oApp.Db.SQLUnicode = False
        strSQL = "SELECT syscolumns.* " _
                  & "FROM (sysobjects INNER JOIN syscolumns ON sysobjects.id = syscolumns.id) " _
                  & "LEFT JOIN syscomments ON syscolumns.cdefault = syscomments.id " _
                  & "WHERE sysobjects.name = 'release' AND syscolumns.name = 'rel_pers'"

        dttout = OpenRecordset(strSQL, DBTIPO.DBAZI)

        If dttout.Rows.Count > 0 Then
          If NTSCInt(dttout.Rows(0).Item("length")) = 60 Then
            oApp.Db.SQLUnicode = True
          End If
        End If
      Catch
      End Try

      strSQL = "SELECT tb_maxlencodart FROM tabinsg where tb_codinsg = 1"
      dttout = OpenRecordset(strSQL, DBTIPO.DBAZI)

      ' With no tb_codinsg = 1 row, the default of 18 is kept.
      If dttout.Rows.Count = 0 Then
        intCodartMaxlen = 18
      Else
        ' Out-of-range values fall back to the default: 12 gives 18, 30 gives 30, and 60 gives 18.
        If NTSCInt(dttout.Rows(0).Item("tb_maxlencodart")) < 18 _
        Or NTSCInt(dttout.Rows(0).Item("tb_maxlencodart")) > 50 Then
          intCodartMaxlen = 18
        Else
          intCodartMaxlen = NTSCInt(dttout.Rows(0).Item("tb_maxlencodart"))
        End If
      End If

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    Finally
      ' dttout starts as a new DataTable, so the Finally block has an object to clear even when
      ' the first query throws.
      dttout.Clear()
    End Try

    Return intCodartMaxlen
  End Function

  ''' <summary>
  ''' Returns REGDIR/REGPROP rows that are either global options (rp_liv1 beginning OPZIONI) or
  ''' options of program strPrg (rp_liv1 containing it and rp_liv2 beginning OPZIONI). Property
  ''' names containing pwd are excluded.
  ''' </summary>
  Public Overridable Function GetGregOpzioni(ByVal strPrg As String, ByRef dttOut As DataTable) As Boolean
    Dim strSQL As String = ""
    Try
      ' Single quotes are doubled by hand here instead of using CStrSQL. The CASE picks the owner:
      ' when rd_diput is 'S', only the current user's rows match; otherwise only rows whose
      ' rp_idut is a single space match.
      strSQL = "SELECT *  FROM REGDIR INNER JOIN REGPROP" _
      & " ON rd_liv1 = rp_liv1 " _
      & " AND rd_liv2 = rp_liv2" _
      & " AND rd_liv3 = rp_liv3 " _
      & " WHERE (upper(rp_liv1) LIKE 'OPZIONI%' OR (upper(rp_liv1) LIKE '%" & strPrg.Replace("'", "''") & "%' AND upper(rp_liv2) LIKE 'OPZIONI%')) " _
      & " AND rp_idut = CASE WHEN rd_diput = 'S' THEN '" & oApp.User.Nome.Replace("'", "''") & "' ELSE ' ' END " _
      & " AND not rp_nomprop like '%pwd%'"

      dttOut = OpenRecordset(strSQL, DBTIPO.DBPRC)

      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function


  ''' <summary>
  ''' bArcproc selects the DBPRC database when True and DBAZI otherwise, for both queries. dttOut
  ''' gets one row with version, editionid and edition; dsOut gets the result sets of sp_spaceused,
  ''' which in SQL Server report database size and space use.
  ''' </summary>
  Public Overridable Function GetTipoSqlServer(ByVal bArcproc As Boolean, ByRef dttOut As DataTable, ByRef dsOut As DataSet) As Boolean
    Dim strSQL As String = ""
    Try
      strSQL = "SELECT SERVERPROPERTY('productversion') AS version, SERVERPROPERTY ('editionid') AS editionid, SERVERPROPERTY ('edition') AS edition"
      If bArcproc Then
        dttOut = OpenRecordset(strSQL, DBTIPO.DBPRC)
      Else
        dttOut = OpenRecordset(strSQL, DBTIPO.DBAZI)
      End If
      ' sp_spaceused is sent without arguments, so it describes the whole current database of the
      ' chosen connection.
      strSQL = "sp_spaceused"
      If bArcproc Then
        dsOut = OpenRecordset(strSQL, DBTIPO.DBPRC, "DBSIZE")
      Else
        dsOut = OpenRecordset(strSQL, DBTIPO.DBAZI, "DBSIZE")
      End If

      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function


  ''' <summary>
  ''' Returns False in only one case: BUSNET_VERSIONDB is 19, bArcproc is False, the DBAZI database
  ''' is SQLServer, and table REPCPAGA has no pp_contrinc column. Every other path returns True.
  ''' </summary>
  Public Overridable Function CheckVersDbNet2012(ByVal bArcproc As Boolean) As Boolean
    Dim dttout As New DataTable
    Dim strSQL As String = ""
    Try
      ' Any other version value skips the check entirely.
      If oApp.BUSNET_VERSIONDB <> 19 Then Return True
      ' The bArcproc branch is empty, so a True argument always yields True here.
      If bArcproc Then
      Else
        If oApp.Db.Tipo = "SQLServer" Then
          strSQL = "SELECT syscolumns.colstat as counter, sysobjects.name as tabella, syscolumns.name as colonna, " _
            & "syscolumns.length as lunghezza, syscomments.text as valoredefault, syscolumns.type as tipo " _
            & "FROM (sysobjects INNER JOIN syscolumns ON sysobjects.id = syscolumns.id) " _
            & "LEFT JOIN syscomments ON syscolumns.cdefault = syscomments.id " _
            & "WHERE sysobjects.name = 'REPCPAGA' AND syscolumns.name = 'pp_contrinc'"
          dttout = OpenRecordset(strSQL, DBTIPO.DBAZI)

          If dttout.Rows.Count = 0 Then
            Return False
          End If
        End If
      End If
      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function


  ''' <summary>
  ''' Registers or refreshes this process's row in the connection table, keyed by strPcName plus the
  ''' current process id, and reads back a pending message and a no-login flag. Passing strChilds as
  ''' CLOSE removes the registration instead.
  ''' </summary>
  Public Overridable Function AggPrcConness(ByRef App As CLE__APP, ByVal strPcName As String, ByVal strChilds As String, ByRef strMsgOut As String, ByRef strNoLogin As String) As Boolean
    Dim dttOut As New DataTable
    Dim strSQL As String = ""
    Dim pid As Integer = Process.GetCurrentProcess.Id
    Dim intRtn As Integer = 0
    Try
      Init(App)
      ' strMsgOut is reset on every call, but strNoLogin is assigned only when rows come back, so
      ' otherwise it keeps the caller's value.
      strMsgOut = ""
      ' The cut to 255 characters happens before the CLOSE test, so a CLOSE value is unaffected.
      If strChilds.Length > 255 Then strChilds = strChilds.Substring(0, 255)
      If oApp.DbAp.Tipo = "SQLServer" Then
        ' On SQLServer, the stored procedure bussp_conness does the work with the same five values
        ' the non-SQLServer branch uses.
        strSQL = "bussp_conness " & CStrSQL(strPcName) & ", " _
                  & pid.ToString & ", " _
                  & CStrSQL(Environment.UserName) & ", " _
                  & CStrSQL(oApp.User.Nome) & ", " _
                  & CStrSQL(strChilds)

        If strChilds = "CLOSE" Then
          Execute(strSQL, DBTIPO.DBPRC)
        Else
          'NON RILEVO EVENTUALE ERRORE
          Try
            dttOut = OpenRecordset(strSQL, DBTIPO.DBPRC)
          Catch ex As Exception
          End Try
          ' Same row rule as the other branch: message and flag come from the first row, and a
          ' first-row flag of N defers to the second row's flag when one exists.
          If dttOut.Rows.Count > 0 Then
            strMsgOut = NTSCStr(dttOut.Rows(0).Item("cn_msg"))
            strNoLogin = NTSCStr(dttOut.Rows(0).Item("cn_nologin"))
            If strNoLogin = "N" And dttOut.Rows.Count > 1 Then
              strNoLogin = NTSCStr(dttOut.Rows(1).Item("cn_nologin"))
            End If
          End If
        End If
      Else
        ' Before anything else, rows not refreshed for over 40 seconds are purged, except those
        ' whose cn_ultagg equals the literal excluded here. A process must therefore call again
        ' within that interval to keep its row.
        strSQL = "DELETE FROM CONNESS WHERE cn_ultagg <> '2099-12-31' AND DATEDIFF(ss, cn_ultagg, GETDATE()) > 40"
        Execute(strSQL, DBTIPO.DBPRC)
        If strChilds = "CLOSE" Then
          strSQL = "DELETE FROM CONNESS WHERE cn_pc = " & CStrSQL(strPcName) & " AND cn_pid = " & pid.ToString
          Execute(strSQL, DBTIPO.DBPRC)
        Else
          ' The query fetches this process's row and any global block row (cn_pc '*', cn_pid -1,
          ' cn_nologin 'S'). Ordering by cn_pid descending puts this process's row first, because
          ' its pid is higher than -1.
          strSQL = "SELECT cn_msg, cn_nologin FROM CONNESS " _
                  & " WHERE (cn_pc = " & CStrSQL(strPcName) & " AND cn_pid = " & pid.ToString & ") " _
                  & "OR         (cn_pc = '*' AND cn_pid = -1 AND cn_nologin = '" & "S" & "') " _
                  & " ORDER BY cn_pid DESC"

          dttOut = OpenRecordset(strSQL, DBTIPO.DBPRC)
          If dttOut.Rows.Count > 0 Then
            strMsgOut = NTSCStr(dttOut.Rows(0).Item("cn_msg"))
            strNoLogin = NTSCStr(dttOut.Rows(0).Item("cn_nologin"))
            ' Example: if this process's row says N and the global row says S, strNoLogin becomes
            ' S. If this process has no row yet, row 0 is the global row, and both its message and
            ' flag are used.
            If strNoLogin = "N" And dttOut.Rows.Count > 1 Then
              strNoLogin = NTSCStr(dttOut.Rows(1).Item("cn_nologin"))
            End If
          End If

          ' The message is read above before this UPDATE blanks it, so each message is handed to
          ' the process once; the UPDATE also refreshes cn_ultagg to keep the row from being
          ' purged.
          strSQL = "UPDATE conness SET cn_msg = '', cn_ultagg = getdate(), cn_childs = " & CStrSQL(strChilds) & ", cn_opnome = " & CStrSQL(oApp.User.Nome) & " WHERE cn_pc = " & CStrSQL(strPcName) & " AND cn_pid = " & pid.ToString
          intRtn = Execute(strSQL, DBTIPO.DBPRC)
          ' No row was updated on the first call from this process, so one is created with an
          ' empty message and cn_nologin 'N'.
          If intRtn = 0 Then
            strSQL = "INSERT INTO conness " _
                    & "(cn_pc, cn_pid, cn_user, cn_opnome, cn_ultagg, cn_childs, cn_msg, cn_nologin) VALUES (" & CStrSQL(strPcName) & ", " & pid.ToString & ", " _
                    & CStrSQL(Environment.UserName) & ", " _
                    & CStrSQL(oApp.User.Nome) & ", getdate(), " _
                    & CStrSQL(strChilds) & ", '', 'N')"
            Execute(strSQL, DBTIPO.DBPRC)
          End If
        End If
      End If

      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    Finally
      dttOut.Clear()
    End Try
  End Function


  ''' <summary>
  ''' Makes sure tabling holds a language row with code 0. Because it checks first and inserts only
  ''' when the row is absent, repeated calls leave a single row.
  ''' </summary>
  Public Overridable Function AggiungiTablingIta() As Boolean
    Dim strSQL As String = ""
    Try
      strSQL = "SELECT tb_codling FROM tabling WHERE tb_codling = 0"
      If OpenRecordset(strSQL, DBTIPO.DBPRC).Rows.Count > 0 Then Return True

      strSQL = "INSERT INTO tabling (tb_codling, tb_desling, tb_vbname) " _
        & "VALUES (0, " & CStrSQL("Italiano") & ", 'it-IT')"
      Execute(strSQL, DBTIPO.DBPRC)

      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  ''' <summary>
  ''' Reads tb_seriemaxlen from tabinsg without a WHERE clause, so the value comes from whichever
  ''' row the server returns first. The result is 1 when there are no rows or when any error occurs,
  ''' and errors are swallowed rather than thrown.
  ''' </summary>
  Public Overridable Function GetSerieMaxLen() As Integer
    Dim dttOut As DataTable = Nothing
    Dim strSQL As String = ""
    Dim intRtn As Integer
    Try

      strSQL = "SELECT tb_seriemaxlen FROM tabinsg "
      dttOut = OpenRecordset(strSQL, DBTIPO.DBAZI)

      If dttOut.Rows.Count > 0 Then
        intRtn = NTSCInt(dttOut.Rows(0).Item("tb_seriemaxlen"))
      Else
        intRtn = 1
      End If
    Catch ex As Exception
      intRtn = 1
    End Try
    Return intRtn
  End Function

  ''' <summary>
  ''' Builds a path such as "d1 / d2 / d3" from up to five class levels. Each level is looked up
  ''' using all its parent codes, and an empty code or a missing row adds nothing.
  ''' </summary>
  Public Overridable Function GetArtclasDescr(ByVal strDitta As String, ByVal strClas1 As String _
                                              , ByVal strClas2 As String, ByVal strClas3 As String _
                                              , ByVal strClas4 As String, ByVal strClas5 As String) As String
    Dim strRtn As String = ""
    Dim strSQL As String = ""
    Dim dttVal As New DataTable

    Dim strOut As String = ""
    Try

      If Not strClas1 = "" Then
        strSQL = "SELECT acl_descla1 FROM artclas1 WHERE codditt = " & CStrSQL(strDitta) & " AND acl_codcla1 = " & CStrSQL(strClas1)
        dttVal = OpenRecordset(strSQL, DBTIPO.DBAZI)
        If dttVal.Rows.Count > 0 Then
          strOut = NTSCStr(dttVal.Rows(0).Item("acl_descla1"))
        End If
        dttVal.Clear()
      End If

      ' Every level after the first prefixes " / ", so when strClas1 is empty and strClas2 is
      ' found, the result starts with " / ".
      If Not strClas2 = "" Then
        strSQL = "SELECT acl_descla2 FROM artclas2 WHERE codditt = " & CStrSQL(strDitta) & " AND acl_codcla1 = " & CStrSQL(strClas1) & " AND acl_codcla2 = " & CStrSQL(strClas2)
        dttVal = OpenRecordset(strSQL, DBTIPO.DBAZI)
        If dttVal.Rows.Count > 0 Then
          strOut = strOut & " / " & NTSCStr(dttVal.Rows(0).Item("acl_descla2"))
        End If
        dttVal.Clear()
      End If

      If Not strClas3 = "" Then
        ' Parent codes are passed as given, even when empty. For example, with strClas2 empty and
        ' strClas3 set, this query matches only a level-3 row stored with an empty acl_codcla2.
        strSQL = "SELECT acl_descla3 FROM artclas3 WHERE codditt = " & CStrSQL(strDitta) & " AND acl_codcla1 = " & CStrSQL(strClas1) & " AND acl_codcla2 = " & CStrSQL(strClas2) & " AND acl_codcla3 = " & CStrSQL(strClas3)
        dttVal = OpenRecordset(strSQL, DBTIPO.DBAZI)
        If dttVal.Rows.Count > 0 Then
          strOut = strOut & " / " & NTSCStr(dttVal.Rows(0).Item("acl_descla3"))
        End If
        dttVal.Clear()
      End If

      If Not strClas4 = "" Then
        strSQL = "SELECT acl_descla4 FROM artclas4 WHERE codditt = " & CStrSQL(strDitta) & " AND acl_codcla1 = " & CStrSQL(strClas1) & " AND acl_codcla2 = " & CStrSQL(strClas2) & " AND acl_codcla3 = " & CStrSQL(strClas3) & " AND acl_codcla4 = " & CStrSQL(strClas4)
        dttVal = OpenRecordset(strSQL, DBTIPO.DBAZI)
        If dttVal.Rows.Count > 0 Then
          strOut = strOut & " / " & NTSCStr(dttVal.Rows(0).Item("acl_descla4"))
        End If
        dttVal.Clear()
      End If

      If Not strClas5 = "" Then
        strSQL = "SELECT acl_descla5 FROM artclas5 WHERE codditt = " & CStrSQL(strDitta) & " AND acl_codcla1 = " & CStrSQL(strClas1) & " AND acl_codcla2 = " & CStrSQL(strClas2) & " AND acl_codcla3 = " & CStrSQL(strClas3) & " AND acl_codcla4 = " & CStrSQL(strClas4) & " AND acl_codcla5 = " & CStrSQL(strClas5)
        dttVal = OpenRecordset(strSQL, DBTIPO.DBAZI)
        If dttVal.Rows.Count > 0 Then
          strOut = strOut & " / " & NTSCStr(dttVal.Rows(0).Item("acl_descla5"))
        End If
        dttVal.Clear()
      End If

      strRtn = strOut

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try

    Return strRtn

  End Function

  ''' <summary>
  ''' Writes nineteen licence properties into the regedit rows for the Business software, profile
  ''' strProfilo and detail ActKey. Each UPDATE is built from one template and run on a single DBPRC
  ''' connection inside one transaction. Rows are only updated and never inserted, and each Execute
  ''' result is ignored, so a property with no existing row is silently left unset.
  ''' </summary>
  Public Overridable Function AggActKey(ByVal strProfilo As String, ByVal Actkey As String, ByVal AltreOpzioni As String _
                                        , ByVal CittaLic As String, ByVal CittaRiv As String, ByVal EmailRiv As String _
                                        , ByVal IndirRiv As String, ByVal Matricola As String, ByVal Moduli As String _
                                        , ByVal ModuliExt As String, ByVal ModuliSup As String, ByVal ModuliSupExt As String _
                                        , ByVal ModuliPtn As String, ByVal ModuliPtnExt As String, ByVal Multikey As String _
                                        , ByVal NomeLic As String, ByVal NomeRiv As String, ByVal PartitaIva As String _
                                        , ByVal TelRiv As String, ByVal WebRiv As String) As Boolean
    Dim strSQL As String = ""
    Dim strBase As String = ""
    Dim cn As DbConnection = Nothing
    Dim intRtn As Integer = 0
    Try
      cn = ApriDB(DBTIPO.DBPRC)
      ApriTrans(cn)

      ' In the template, *** stands for the quoted value and °°° for the property name; each
      ' statement below replaces the value first and then the name.
      strBase = "UPDATE regedit SET re_valprop = *** WHERE re_software = 'Business' " _
            & " AND re_profil = " & CStrSQL(strProfilo) _
            & " AND re_detail = 'ActKey' AND re_nomprop = '°°°'"

      strSQL = strBase.Replace("***", CStrSQL(Actkey)).Replace("°°°", "Actkey")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(AltreOpzioni)).Replace("°°°", "AltreOpzioni")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(CittaLic)).Replace("°°°", "CittaLic")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(CittaRiv)).Replace("°°°", "CittaRiv")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(EmailRiv)).Replace("°°°", "EmailRiv")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(IndirRiv)).Replace("°°°", "IndirRiv")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(Matricola)).Replace("°°°", "Matricola")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(Moduli)).Replace("°°°", "Moduli")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(ModuliExt)).Replace("°°°", "ModuliExt")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(ModuliSup)).Replace("°°°", "ModuliSup")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(ModuliSupExt)).Replace("°°°", "ModuliSupExt")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(ModuliPtn)).Replace("°°°", "ModuliPtn")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(ModuliPtnExt)).Replace("°°°", "ModuliPtnExt")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(Multikey)).Replace("°°°", "Multikey")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(NomeLic)).Replace("°°°", "NomeLic")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(NomeRiv)).Replace("°°°", "NomeRiv")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(PartitaIva)).Replace("°°°", "PartitaIva")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(TelRiv)).Replace("°°°", "TelRiv")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      strSQL = strBase.Replace("***", CStrSQL(WebRiv)).Replace("°°°", "WebRiv")
      intRtn = Execute(strSQL, DBTIPO.DBPRC, cn)

      ' ChiudiTrans is reached only after all nineteen statements succeed; any exception goes to
      ' the Catch block instead.
      ChiudiTrans()
      cn.Close()

      Return True

    Catch ex As Exception
      ' On failure, the transaction is cancelled when IsInTrans is set, and the connection is
      ' closed only if it is still open. The original error is then rethrown as NTSException
      ' carrying the last SQL attempted.
      If IsInTrans Then AnnullaTrans()
      If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then
        cn.Close()
      End If
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

End Class
