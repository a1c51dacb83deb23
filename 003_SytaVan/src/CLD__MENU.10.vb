' Provides data access for the per-operator social features: saved defaults, agenda data, upcoming
' activities, operator records, relations between users and conversation summaries. Each method
' builds SQL text with values formatted by CLN__STD helpers, runs it through OpenRecordset or
' Execute, and on error wraps the exception in an NTSException built by GestError. Operator rows
' are read and written in the DBPRC database; the other tables use the default connection.
' SocialDeleteUser sets opAbil to 'N', and SocialCaricaUserRelaz and SocialGetUserEsistenti read
' only rows with opAbil = 'S', so a disabled user drops out of both lists.
Imports System.Data.Common

Partial Public Class CLD__MENU
  Inherits CLD__BASE

  ''' <summary>
  ''' Loads the sudefault rows of the logged-in operator into dttDefault, matched on spt_coperat. An
  ''' operator with no saved defaults gets an empty table rather than an error.
  ''' </summary>
  Public Overridable Function SocialLeggiDefault(ByRef dttDefault As DataTable) As Boolean

    Dim strQuery As String = ""

    Try

      strQuery = "SELECT sudefault.* " & _
                  "FROM sudefault " & _
                 " WHERE spt_coperat = " & CLN__STD.CStrSQL(oApp.User.Nome)

      ' dttDefault is ByRef, so the caller's reference is replaced with the new table.
      dttDefault = OpenRecordset(strQuery)

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try


  End Function

  ''' <summary>
  ''' Inserts or updates the logged-in operator's sudefault row. Only dttDefault.Rows(0) is written,
  ''' so the table must hold at least one row on both branches. Field names are taken from its
  ''' columns using the "spt_" prefix.
  ''' </summary>
  Public Overridable Function SocialSalvaDefault(ByVal dttDefault As DataTable) As Boolean

    Dim dttVerifica As DataTable
    Dim strQuery As String = ""

    Try

      strQuery = "SELECT sudefault.* " & _
                  "FROM sudefault " & _
                 " WHERE spt_coperat = " & CLN__STD.CStrSQL(oApp.User.Nome)

      ' This read only decides between INSERT and UPDATE. Its rows are not used further.
      dttVerifica = OpenRecordset(strQuery)

      'Se il record non esiste devo inserire 
      If dttVerifica.Rows.Count = 0 Then

        strQuery = "INSERT INTO sudefault " & _
                    GetQueryInsertField(dttDefault, "spt_", "") & " VALUES " & _
                    GetQueryInsertValue(dttDefault, dttDefault.Rows(0), "spt_", "")

        Execute(strQuery)

      Else
        'altrimenti devo fare un update 
        strQuery = "UPDATE sudefault SET " & _
                    GetQueryUpdate(dttDefault, dttDefault.Rows(0), "spt_", "") & _
                   " WHERE spt_coperat = " & CLN__STD.CStrSQL(oApp.User.Nome)

          Execute(strQuery)

      End If
      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try


  End Function
  ''' <summary>
  ''' Convenience overload that forwards every argument and passes True for bAgenda.
  ''' </summary>
  Public Overridable Function SocialGetDataAgenda(ByVal strDitta As String, ByVal strDataStart As String, _
                                                     ByVal strDataEnd As String, ByVal strBusUser As String, ByRef bDaeseguire As Boolean, _
                                                     ByRef bEseguito As Boolean, ByRef bAnnullato As Boolean, ByRef dttOut As DataTable) As Boolean

    Try
      Return SocialGetDataAgenda(strDitta, strDataStart, strDataEnd, strBusUser, bDaeseguire, bEseguito, bAnnullato, dttOut, True)
    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError))
    End Try

  End Function
  Public Overridable Function SocialGetDataAgenda(ByVal strDitta As String, ByVal strDataStart As String, _
                                                     ByVal strDataEnd As String, ByVal strBusUser As String, ByRef bDaeseguire As Boolean, _
                                                     ByRef bEseguito As Boolean, ByRef bAnnullato As Boolean, ByRef dttOut As DataTable, ByVal bAgenda As Boolean) As Boolean

    Dim alParameters As ArrayList
    Dim results As Object = Nothing

    Try

      ' The ByRef flags and dttOut are boxed into the list so a custom implementation can replace
      ' them. Their positions (4 to 7) must match the indexes read back below.
      alParameters = New ArrayList(New Object() {strDitta, strDataStart, strDataEnd, strBusUser, bDaeseguire, _
                                                bEseguito, bAnnullato, dttOut, bAgenda})
      ' When CheckInvokeCustomFunction returns True, a custom implementation has handled the call.
      ' The possibly changed ByRef values are copied back from the list and its result is
      ' returned, and the standard query is skipped.
      If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod, alParameters, results) Then
        bDaeseguire = alParameters(4)
        bEseguito = alParameters(5)
        bAnnullato = alParameters(6)
        dttOut = alParameters(7)
        Return CType(results, Boolean)
      End If

      ' GetDataAgendaSTD takes bAgenda before the three flags, unlike this method's own parameter
      ' order.
      Return GetDataAgendaSTD(strDitta, strDataStart, strDataEnd, strBusUser, bAgenda, bDaeseguire, _
                              bEseguito, bAnnullato, dttOut)

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError))
    End Try

  End Function
  ''' <summary>
  ''' Returns, as column cod, the opcr_alopnome values linked to the logged-in operator in acccrm
  ''' for the given company. The operator's own name is excluded.
  ''' </summary>
  Public Overridable Function SocialGetUserAgenda(ByVal strDitta As String, ByRef dttOut As DataTable) As Boolean

    Dim strQuery As String

    Try

      strQuery = "SELECT opcr_alopnome AS cod FROM acccrm " & _
                   "WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & _
                     " AND opcr_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome) & _
                     " AND opcr_alopnome <> " & CLN__STD.CStrSQL(oApp.User.Nome) & _
                   " ORDER BY codditt, opcr_opnome, opcr_alopnome"

      dttOut = OpenRecordset(strQuery)

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError))
    End Try

  End Function

  ''' <summary>
  ''' Lists up to 50 active activities (ca_status 'D') in which the logged-in operator appears as
  ''' ca_opnome, ca_opnomeinc or cap_opcrmincpr, with the colour from tabtaco, ordered by planned
  ''' date and time.
  ''' </summary>
  Public Overridable Function SocialListaProssimeAttivit(ByRef dttOut As DataTable) As Boolean

    Dim strQuery As String = ""
    Dim dtNow As DateTime

    ' The cut-off is 15 minutes in the past, so activities that started less than a quarter of an
    ' hour ago are still listed.
    dtNow = Now.AddMinutes(-15)

    Try

      strQuery = " SELECT cract.*, tabtaco.tb_color " & _
                 " FROM (SELECT DISTINCT TOP 50 cract.* " & _
                         "         FROM cract INNER JOIN cractopp ON cap_codcrac = ca_codcrac " & _
                                "AND cract.codditt = cractopp.codditt "

      ' On Unicode databases the operator name literal is cast to nvarchar(20) before the IN
      ' comparison. Otherwise it is compared as a plain literal.
      If oApp.Db.SQLUnicode Then
        strQuery &= "                WHERE cast(" & CLN__STD.CStrSQL(oApp.User.Nome) & " as nvarchar(20)) IN (ca_opnome, ca_opnomeinc, cap_opcrmincpr)"
      Else
        strQuery &= "                WHERE " & CLN__STD.CStrSQL(oApp.User.Nome) & _
                                       " IN (ca_opnome, ca_opnomeinc, cap_opcrmincpr) "
      End If


      ' An activity qualifies if its ca_dataprev is later than the cut-off, or equal to it with
      ' ca_oraprev at or after the cut-off time. For example, at 10:10 the cut-off is 09:55,
      ' giving (9*100+55)/100 = 9.55. That value goes through ConvOra60Ora100 with
      ' oApp.NDecSuTempiDiba decimals before it is compared with ca_oraprev.
      strQuery &= "    AND (ca_dataprev > " & CLN__STD.CDataSQL(dtNow) & _
                           "     OR (ca_dataprev = " & CLN__STD.CDataSQL(dtNow) & _
                               " AND ca_oraprev >= " & CLN__STD.CDblSQL(CLN__STD.ConvOra60Ora100 _
                                                                        (CLN__STD.NTSCDec((dtNow.Hour * 100 + dtNow.Minute) / 100), oApp.NDecSuTempiDiba)) & ")) " & _
                    "   AND ca_status = 'D')  AS cract INNER JOIN tabtaco ON ca_codtaco = tb_codtaco AND cract.codditt = tabtaco.codditt " & _
                 " ORDER BY ca_dataprev, ca_oraprev"


      dttOut = OpenRecordset(strQuery)

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try

  End Function

  ''' <summary>
  ''' Writes the columns of dtrRow back to its operat record in the DBPRC database, mapping columns
  ''' to fields with the "Op" prefix.
  ''' </summary>
  Public Overridable Function SocialSalvaUser(ByVal dtrRow As DataRow) As Boolean
    Dim strQuery As String = ""

    Try

      ' The row must contain opNome, which selects the operat record in the DBPRC database.
      strQuery = "UPDATE operat SET " & _
                  GetQueryUpdate(dtrRow.Table, dtrRow, "Op") & _
                 " WHERE opNome = " & CLN__STD.CStrSQL(dtrRow("opNome"))

      Execute(strQuery, CLE__APP.DBTIPO.DBPRC)

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try


  End Function

  ''' <summary>
  ''' Sets opSutipouser to 'N' for the named operator and leaves opAbil unchanged.
  ''' </summary>
  Public Overridable Function SocialNoSocialUser(ByVal strUser As String) As Boolean
    Dim strQuery As String = ""

    Try

      strQuery = "UPDATE operat SET opSutipouser = 'N' " & _
                 " WHERE opNome = " & CLN__STD.CStrSQL(strUser)

      Execute(strQuery, CLE__APP.DBTIPO.DBPRC)

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try


  End Function


  ''' <summary>
  ''' Disables the operator by setting opAbil to 'N'; the operat row itself is kept.
  ''' </summary>
  Public Overridable Function SocialDeleteUser(ByVal strUser As String) As Boolean
    Dim strQuery As String = ""

    Try

      strQuery = "UPDATE operat SET opAbil = 'N' " & _
                 " WHERE opNome = " & CLN__STD.CStrSQL(strUser)

      Execute(strQuery, CLE__APP.DBTIPO.DBPRC)

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try

  End Function

  'l'utente è cancellato: devo bloccare tutte le sue relazioni
  Public Overridable Function SocialBloccaTutteLeRelazioni(ByVal strUser As String) As Boolean
    Dim strQuery As String = ""

    Try

      ' The user is matched on either side of a relation (sur_opnome or sur_opnome2), so every
      ' relation involving them is set inactive.
      If oApp.Db.SQLUnicode Then
        strQuery = "UPDATE surelaz SET sur_attiva = 'N' WHERE cast(" & CLN__STD.CStrSQL(strUser) & " as nvarchar(20)) IN (sur_opnome, sur_opnome2)"
      Else
        strQuery = "UPDATE surelaz SET sur_attiva = 'N' WHERE " & CLN__STD.CStrSQL(strUser) & _
                                  " IN (sur_opnome, sur_opnome2)"
      End If

      Execute(strQuery)

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try

  End Function

  ''' <summary>
  ''' Returns the enabled operat records of every user who has an active relation whose sur_opnome
  ''' is strUser. Only that direction is read here.
  ''' </summary>
  Public Overridable Function SocialCaricaUserRelaz(ByVal strUser As String, ByRef dttOut As DataTable) As Boolean

    Dim strQuery As String = ""
    Dim dttRelaz As DataTable = Nothing
    Dim strFilter As String = ""

    Try

      strQuery = "SELECT sur_opnome2 FROM surelaz " & _
                 " WHERE sur_opnome = " & CLN__STD.CStrSQL(strUser) & _
                 " AND sur_attiva = 'S'"
      dttRelaz = OpenRecordset(strQuery)

      'concateno gli utenti trovati in una stringa
      For i As Integer = 0 To dttRelaz.Rows.Count - 1
        ' Each name is formatted by CStrSQL and followed by ", ". For example, two rows give "X,
        ' Y, ", and removing the last two characters below leaves "X, Y" for the IN list.
        strFilter &= CLN__STD.CStrSQL(dttRelaz.Rows(i)("sur_opnome2")) & ", "
      Next i

      If strFilter.Length > 0 Then
        'elimino l'ultima ", "
        strFilter = strFilter.Remove(strFilter.Length - 2)

        strQuery = "SELECT operat.* FROM operat " & _
                   " WHERE opNome IN (" & strFilter & ")" & _
                   " AND opAbil = 'S'"
        dttOut = OpenRecordset(strQuery, CLE__APP.DBTIPO.DBPRC)
      Else
        ' With no related users an IN () list would be invalid SQL. A query on operat still runs,
        ' so dttOut receives a table with operat's columns instead of keeping whatever it held
        ' before.
        strQuery = "SELECT operat.* FROM operat " & _
                   " WHERE opNome = ''"
        dttOut = OpenRecordset(strQuery, CLE__APP.DBTIPO.DBPRC)
      End If

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try

  End Function

  ''' <summary>
  ''' Deactivates the active relation between two users in both directions inside one transaction on
  ''' connection cn, deleting each relation's suliste rows first.
  ''' </summary>
  Public Overridable Function SocialCancellaRelaz(ByVal strUser1 As String, ByVal strUser2 As String) As Boolean

    Dim cn As DbConnection = Nothing
    Dim dttApp As New DataTable
    Dim strQuery As String = ""

    Try

      cn = ApriDB()

      ApriTrans(cn)

      ' Pass 0 looks for the relation from strUser2 to strUser1, and pass 1 the reverse. Either
      ' one may be missing, and a missing one is skipped.
      For i As Integer = 0 To 1

        If i = 0 Then
          strQuery = "SELECT sur_relid FROM surelaz " & _
                     " WHERE sur_opnome2 = " & CLN__STD.CStrSQL(strUser1) & _
                     " AND sur_opnome = " & CLN__STD.CStrSQL(strUser2) & _
                     " AND sur_attiva = 'S'"
          dttApp = OpenRecordset(strQuery, , cn)
        Else
          strQuery = "SELECT sur_relid FROM surelaz " & _
                     " WHERE sur_opnome2 = " & CLN__STD.CStrSQL(strUser2) & _
                     " AND sur_opnome = " & CLN__STD.CStrSQL(strUser1) & _
                     " AND sur_attiva = 'S'"
          dttApp = OpenRecordset(strQuery, , cn)
        End If

        If dttApp.Rows.Count > 0 Then

          'faccio un log nelle activity
          If i = 0 Then
            ScriviActLog _
            ("", "BSXXSOCI", "SURELAZ", "SURELAZ", " WHERE sur_relid = " & _
             CLN__STD.NTSCInt(dttApp.Rows(0)("sur_relid")), _
             "A", "D", oApp.Tr(Me, 130016805397209311, _
             "L'utente |" & oApp.User.Nome & "| ha disattivato la relazione tra |" & _
             strUser1 & "| e |" & strUser2 & "|"), False)
          End If

          'cancello le eventuali liste
          strQuery = "DELETE FROM suliste " & _
                     " WHERE sul_relid = " & CLN__STD.NTSCInt(dttApp.Rows(0)("sur_relid"))
          Execute(strQuery, , cn)

          strQuery = "UPDATE surelaz SET sur_attiva = 'N' " & _
                     "WHERE sur_relid = " & CLN__STD.NTSCInt(dttApp.Rows(0)("sur_relid"))
          Execute(strQuery, , cn)

        End If
      Next i

      ' The commit comes after both passes, so the deletes and updates of both directions are
      ' applied together or, through AnnullaTrans below, not at all.
      ChiudiTrans()
      cn.Close()

      Return True

    Catch ex As Exception

      If IsInTrans Then AnnullaTrans()

      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))
    End Try

  End Function

  Public Overridable Function SocialGetMessaggi(ByRef dttOut As DataTable) As Boolean

    Try

      ' Forwards with nTop 0, no previous table and no new-message flag. This returns every
      ' conversation and reuses no cached text.
      Return SocialGetMessaggi(dttOut, 0, Nothing, False)

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError))
    End Try

  End Function

  ''' <summary>
  ''' Builds one row per conversation group (em_ogprogr) of type 'S' in which the logged-in operator
  ''' is a recipient of type 'B', newest first. With CLN__STD.IsBis it also fills in the date, the
  ''' latest text and a recipients summary, reusing values from dttMsgPrec where possible.
  ''' </summary>
  Public Overridable Function SocialGetMessaggi(ByRef dttOut As DataTable, ByVal nTop As Integer, ByRef dttMsgPrec As DataTable, ByRef bIS_HasNewMsg As Boolean) As Boolean

    Dim strQuery As String = ""
    Dim dttLastUpdate As New DataTable
    Dim dttCell As New DataTable
    Dim rows() As DataRow = Nothing
    Dim strBuff As String = ""
    Dim i As Integer = 0

    Try

      Dim alParameters As ArrayList
      Dim results As Object = Nothing

      ' The ByRef arguments sit at positions 0, 2 and 3 of the list and are copied back from there
      ' when a custom implementation runs.
      alParameters = New ArrayList(New Object() {dttOut, nTop, dttMsgPrec, bIS_HasNewMsg})

      If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod, alParameters, results) Then
        dttOut = alParameters(0)
        dttMsgPrec = alParameters(2)
        bIS_HasNewMsg = alParameters(3)
        Return CType(results, Boolean)
      End If


      ' recupero le email inviate dall'utente loggato, solo i gruppi di conversazione, raggruppati per LAST_UPDATE
      strQuery = "SELECT " & IIf(CLN__STD.IsBis And nTop > 0, "TOP " & nTop.ToString, "").ToString & " em_ogprogr AS ID, MAX(em_dtorsent) AS LAST_UPDATE" & _
                 " FROM emails WITH (NOLOCK) " & _
                 " WHERE em_tipo = 'S'   " & _
                 " AND em_cartella IS NULL   " & _
                 " AND em_id IN (SELECT emd_id FROM emaildes WITH (NOLOCK) " & _
                                  "                  WHERE emd_opdest = " & CLN__STD.CStrSQL(oApp.User.Nome) & _
                                  "                    AND emd_tipodes = 'B') " & _
                 " GROUP BY em_ogprogr " & _
                 " ORDER BY MAX(em_dtorsent) DESC "

      dttOut = OpenRecordset(strQuery)

      ' The three added columns start empty. They are filled from the cache or from the database
      ' below.
      If CLN__STD.IsBis Then
        dttOut.Columns.Add("em_dtorsent", GetType(Date))
        dttOut.Columns.Add("em_testomsg", GetType(String))
        dttOut.Columns.Add("xx_msgdestin", GetType(String))

        ' A cached row is reused only when its LAST_UPDATE equals the new one. A conversation with
        ' a newer message keeps empty text and is reloaded.
        If Not dttMsgPrec Is Nothing Then
          For Each riga As DataRow In dttOut.Rows
            For Each rigaPrec As DataRow In dttMsgPrec.Select("id = " & riga("id").ToString)
              If rigaPrec("LAST_UPDATE").Equals(riga("LAST_UPDATE")) Then
                riga("em_dtorsent") = rigaPrec("em_dtorsent")
                riga("em_testomsg") = rigaPrec("em_testomsg")
                riga("xx_msgdestin") = rigaPrec("xx_msgdestin")
                Exit For
              End If
            Next


          Next
          dttOut.AcceptChanges()
        End If

        ' Rielaborazione dei dati in arrivo dagli smartphone
        For Each riga As DataRow In dttOut.Rows

          ' Rows whose text came from the cache are skipped. Any row reaching the code below sets
          ' bIS_HasNewMsg to True.
          If CLN__STD.NTSCStr(riga("em_testomsg")).Trim <> "" Then
            Continue For
          End If

          bIS_HasNewMsg = True

          ' aggiungo destinatari
          strBuff = ""
          ' Recipients are taken from the first message of the group (its lowest em_id), excluding
          ' the logged-in operator.
          strQuery = "SELECT emd_opdest AS nome FROM emaildes  WITH (NOLOCK) " & _
                     " INNER JOIN emails WITH (NOLOCK) ON em_id = emd_id " & _
                     " WHERE em_tipo = 'S' " & _
                     " AND em_ogprogr = " & riga("id").ToString & _
                     " AND emd_opdest <> " & CLN__STD.CStrSQL(oApp.User.Nome) & _
                     " AND em_id = (SELECT MIN(em_id) FROM emails AS e2 WITH (NOLOCK)" & _
                                    "                     WHERE e2.em_tipo = emails.em_tipo" & _
                                    "                     AND e2.em_ogprogr = emails.em_ogprogr) "

          dttCell = OpenRecordset(strQuery)

          ' At most two names are listed. For example, five recipients build ", A, B e altri 3"
          ' and the loop stops, then the leading ", " is cut below to give "A, B e altri 3".
          For i = 0 To dttCell.Rows.Count - 1
            strBuff &= ", " & CLN__STD.NTSCStr(dttCell.Rows(i)("nome"))
            If i = 1 And dttCell.Rows.Count > 2 Then
              strBuff &= oApp.Tr(Me, 130392946648744987, " e altri ") & CStr(dttCell.Rows.Count - 2)
              Exit For
            End If
          Next i

          If strBuff.Length > 0 Then strBuff = strBuff.Substring(2)

          riga("em_dtorsent") = riga("LAST_UPDATE")
          riga("xx_msgdestin") = strBuff
          dttCell.Clear()

          ' aggiungo messaggio 
          strQuery = "SELECT TOP 1 em_testomsg FROM emails WITH (NOLOCK) " & _
                     " WHERE em_tipo = 'S' " & _
                     " AND em_ogprogr = " & riga("id").ToString & _
                     " ORDER BY em_id DESC"

          dttCell = OpenRecordset(strQuery)

          riga("em_testomsg") = dttCell.Rows(0)("em_testomsg")

          dttCell.Clear()

        Next riga

        ' Marks the filled-in values as unchanged so the table can be passed back as dttMsgPrec on
        ' the next call.
        dttOut.AcceptChanges()

      End If

      Return True

    Catch ex As Exception
      Throw New NTSException(CLN__STD.GestError(ex, Me, strQuery, oApp.InfoError))

    Finally
      dttLastUpdate.Clear()
      dttCell.Clear()
    End Try

  End Function

  ''' <summary>
  ''' Returns the names of enabled operators whose OpSutipouser is 'I', read from the DBPRC
  ''' database.
  ''' </summary>
  Public Overridable Function SocialGetUserEsistenti(ByRef dttOut As DataTable) As Boolean

    Dim strQuery As String = ""

    Try

      strQuery = "SELECT opNome FROM operat " & _
                 " WHERE OpSutipouser = 'I' " & _
                 " AND opAbil = 'S'"

      dttOut = OpenRecordset(strQuery, CLE__APP.DBTIPO.DBPRC)

      Return True

    Catch ex As Exception
      ' Unlike the other methods this handler does not throw. The function then reaches its end
      ' without a Return and yields False, and dttOut keeps whatever it held before.
      Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
    End Try

  End Function

End Class
