' Holds data-access routines that support deleting an accounting registration, plus a few lookups
' used when generating payment documents. Each method builds SQL text by concatenating values
' passed through CStrSQL, CDataSQL or CDblSQL, runs it with OpenRecordset against the DBAZI
' database (the bank lookup uses DBPRC), and wraps any failure in an NTSException built by
' GestError with the SQL text that was running. The TestPreCancella* checks are independent of
' each other and can be called in any order: each looks for at least one row tied to the company,
' registration date and number, and answers True when a row exists. CancellaRegistrazione_CA2 is
' the only method here that writes, and it does so through Execute on the caller's connection.
Imports System.Data.Common

Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP


Partial Public Class CLDLBMENU
  Inherits CLD__BASE

  '========================================================================================
  Overridable Function CancellaRegistrazione_CA2(ByRef dbConn As System.Data.Common.DbConnection, _
                                                    ByVal strDitta As String, _
                                                    ByVal strDatreg As String, _
                                                    ByVal lNumreg As Integer) As Boolean

    ' Collects the pa2_progr numbers of the registration's priana2 rows into a comma-separated
    ' list, widens it when any of those rows has pa2_mmtipork 'T', and then deletes the matching
    ' pria2comp and priana2 rows. It returns True both after deleting and when there is nothing to
    ' delete, and returns False only when the grouping step fails. Reads go through OpenRecordset
    ' without dbConn, while both deletes use dbConn.
    Dim strSQL As String = ""
    Dim rec, recTempo As DataRow
    Dim dttTemp, dttProgrDoc As New DataTable
    Dim arrRows() As DataRow = Nothing
    Dim strProgr As String
    Dim dblProgrTempo As Decimal


    Try
      strProgr = ""
      ' dblProgrTempo remembers the last progressive appended, so the loop can skip a repeat. It
      ' only compares against the previous row, so it drops a duplicate only when the two rows are
      ' adjacent; a value repeated in an IN list does not change which rows are deleted.
      dblProgrTempo = 0

      '29/11/2010 interro la temporanea pria2 e seleziono tutti i documenti da cancellare
      strSQL = "SELECT DISTINCT pa2_progr, pa2_datreg, pa2_numreg, pa2_mmtipork, pa2_mmanno, pa2_mmserie, pa2_mmnumdoc " & _
               " FROM priana2 " & _
               " WHERE codditt = " & CStrSQL(strDitta) & _
               " And pa2_datreg = " & CDataSQL(strDatreg) & _
               " And pa2_numreg = " & lNumreg.ToString

      ' DISTINCT runs over the document columns as well, so the same pa2_progr can come back on
      ' several rows when it is linked to several documents.
      dttTemp = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

      ' With no priana2 rows for the registration there is nothing to remove, so this counts as
      ' success.
      If dttTemp.Rows.Count = 0 Then   'primanota non esiste
   Return True
  End If

  'scorro i record trovati e recupero il progressivo
  For Each rec In dttTemp.Rows
   'il codice progressivo non si ripete
   If dblProgrTempo <> NTSCDec(rec("pa2_progr")) Then
    ' For example, rows with progressives 15, 15 and 22 give "15, 22, ". The trailing separator is
    ' trimmed later.
    strProgr &= CDblSQL(NTSCDec(rec("pa2_progr"))) & ", "
    dblProgrTempo = NTSCDec(rec("pa2_progr"))
   End If
  Next

  'se ci sono bolle elimino il progressivo dalla registrazione intera ricollegata o principale
  arrRows = dttTemp.Select("pa2_mmtipork = 'T'")
  ' arrRows is used only to test whether any 'T' row is present. The grouping below works on
  ' dttTemp directly.
  If arrRows.Length > 0 Then
   Dim oCtrlCompGroupBy As New CLEGROUPBY
   Dim dttGroupBy As New DataTable

   dttGroupBy.Clear()

   ' The 'T' rows are grouped on year, series and document number, so each linked document is
   ' queried once. A False result returns False before anything has been deleted.
   If Not oCtrlCompGroupBy.NTSGroupBy(dttTemp, _
                                       dttGroupBy, _
                                       "pa2_mmanno, pa2_mmserie, pa2_mmnumdoc", _
                                       "pa2_mmtipork = 'T'", _
                                       "pa2_mmanno, pa2_mmserie, pa2_mmnumdoc") Then
    Return False
   End If

   'mi scorro i documenti associati e tutti gli universi che hanno lo stesso MMTIPORKT e MMANNO e serie e numdoc
   For Each rec In dttGroupBy.Rows
    ' The query filters on pa2_mmtiporkt and matches only company, year, series and number, not
    ' the registration date. Progressives from other registrations tied to the same document are
    ' therefore added to the list and deleted as well.
    strSQL = String.Concat("SELECT DISTINCT pa2_progr ", _
                          " FROM priana2 ", _
                          " WHERE codditt = ", CStrSQL(strDitta), _
                          " And pa2_mmtiporkt = 'T'", _
                          " And pa2_mmanno = ", rec("pa2_mmanno").ToString, _
                          " And pa2_mmserie = ", CStrSQL(rec("pa2_mmserie")), _
                          " And pa2_mmnumdoc = ", rec("pa2_mmnumdoc").ToString)

    dttProgrDoc = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

    For Each recTempo In dttProgrDoc.Rows
     ' These values are appended without the adjacency check used above, so the list can hold
     ' repeats. As noted, repeats are harmless inside IN.
     strProgr &= CDblSQL(NTSCDec(recTempo("pa2_progr"))) & ", "
    Next

    ' Clearing here keeps no rows from one document's query around when the loop moves to the next
    ' group.
    dttProgrDoc.Clear()
   Next
  End If

  ' The list can still be empty at this point, for example when every progressive read was 0 and
  ' the loop's initial value made it skip them. In that case no DELETE is issued.
  If strProgr.Trim = "" Then
   Return True
  End If

  ' Removes the final ", " so the list is valid inside IN (...). For example, "15, 22, " becomes
  ' "15, 22".
  strProgr = strProgr.Substring(0, strProgr.Length - 2)

  ' pria2comp rows keyed by pac_progr are removed first, then the priana2 rows carrying the same
  ' numbers. Both statements are limited to the company.
  strSQL = "DELETE pria2comp WHERE codditt = " & CStrSQL(strDitta) & " AND pac_progr IN (" & strProgr & ")"
  Execute(strSQL, CLE__APP.DBTIPO.DBAZI, dbConn)

  strSQL = "DELETE priana2 WHERE codditt = " & CStrSQL(strDitta) & " and pa2_progr IN (" & strProgr & ")"
  Execute(strSQL, CLE__APP.DBTIPO.DBAZI, dbConn)

  Return True

 Catch oEXc As Exception
  ' strSQL still holds the last statement built, so the error report shows the query that was
  ' running when the failure happened.
  Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
 End Try
 End Function


 
  '========================================================================================
  Overridable Function TestPreCancellaRegInLG(ByVal strDitta As String, _
                                       ByVal strDatreg As String, _
                                       ByVal lNumreg As Integer, _
                                       ByVal strPnInt As String _
                                       ) As Boolean
  ' Returns True when prinot holds a row for this registration with the given pn_integr value and
  ' pn_fllg set to 'S', and False otherwise.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 pn_datreg " & _
           "FROM prinot " & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND pn_datreg = " & CDataSQL(strDatreg) & _
           " AND pn_numreg = " & lNumreg.ToString & _
           " AND pn_integr  = " & CStrSQL(strPnInt) & _
           " AND pn_fllg = 'S'"

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  ' TOP 1 limits the read to one row, so the count is either 0 or 1. The table is cleared before
  ' returning because only its presence matters.
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function


  '========================================================================================
  Overridable Function TestPreCancellaRegInRI(ByVal strDitta As String, _
                                       ByVal strDatreg As String, _
                                       ByVal lNumreg As Integer, _
                                       ByVal strPnInt As String _
                                       ) As Boolean
  ' Same pattern as the prinot check, applied to moviva: the row must carry the given mi_integr
  ' value and have mi_prodef equal to 'D'.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 mi_datreg " & _
           "FROM moviva" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND mi_datreg = " & CDataSQL(strDatreg) & _
           " AND mi_numreg = " & lNumreg.ToString & _
           " AND mi_integr = " & CStrSQL(strPnInt) & _
           " AND mi_prodef = 'D'"

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInRitenut(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' Any ritenut row with this date and number is enough to return True; no other column is tested.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 rt_datreg " & _
           "FROM ritenut" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND rt_datreg = " & CDataSQL(strDatreg) & _
           " AND rt_numreg = " & lNumreg.ToString

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInPagcomp(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' Checks pagcomp through its rtp_datreg and rtp_numreg columns, with no further condition.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 rtp_datreg " & _
           "FROM pagcomp" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND rtp_datreg = " & CDataSQL(strDatreg) & _
           " AND rtp_numreg = " & lNumreg.ToString

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInMovcesp(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' movcesp refers to the registration through me_datregpn and me_numregpn, so those columns are
  ' matched against the date and number.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 me_datregpn " & _
           "FROM movcesp" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND me_datregpn = " & CDataSQL(strDatreg) & _
           " AND me_numregpn = " & lNumreg.ToString

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInPrfatt(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' Checks prfatt for any row with matching rx_datreg and rx_numreg.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 rx_datreg " & _
           "FROM prfatt" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND rx_datreg = " & CDataSQL(strDatreg) & _
           " AND rx_numreg = " & lNumreg.ToString

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInPrincpag(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' Checks princpag for any row with matching rxp_datreg and rxp_numreg.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 rxp_datreg " & _
           "FROM princpag" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND rxp_datreg = " & CDataSQL(strDatreg) & _
           " AND rxp_numreg = " & lNumreg.ToString

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInMovusat(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' movusat is matched through mu_datregr and mu_numregr, with no further filter.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 mu_datregr " & _
           "FROM movusat" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND mu_datregr = " & CDataSQL(strDatreg) & _
           " AND mu_numregr = " & lNumreg.ToString

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInTasks(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
         ' Runs two lookups in sequence. It returns True as soon as a priana row has a nonzero
         ' pa_pmtaskid, and otherwise checks priana2 for a nonzero pa2_idwbs.
         Dim strSQL As String = ""
         Dim dttTest As New DataTable

         Try

            strSQL = "SELECT top 1 pa_datreg " & _
                        "FROM priana" & _
                        " WHERE codditt = " & CStrSQL(strDitta) & _
                        " AND pa_datreg = " & CDataSQL(strDatreg) & _
                        " AND pa_numreg = " & lNumreg.ToString & _
                        " AND pa_pmtaskid <> 0 "

            dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
            If dttTest.Rows.Count > 0 Then
               'la registrazione rientra negli ultimi aggiornamenti 
               dttTest.Clear()
               Return True
            End If

            ' strSQL is rebuilt here, so an error in this second query is reported with this text
            ' and not with the priana query.
            strSQL = "SELECT top 1 pa2_datreg " & _
                        "FROM priana2" & _
                        " WHERE codditt = " & CStrSQL(strDitta) & _
                        " AND pa2_datreg = " & CDataSQL(strDatreg) & _
                        " AND pa2_numreg = " & lNumreg.ToString & _
                        " AND pa2_idwbs <> 0 "

            dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
            If dttTest.Rows.Count > 0 Then
               'la registrazione rientra negli ultimi aggiornamenti 
               dttTest.Clear()
               Return True
            End If


            Return False

         Catch oEXc As Exception
            Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
         End Try
  End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInPriana2(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' The join with tabanaz brings in tb_dtulaca for the same company. The check is True when the
  ' registration has a priana2 row whose date is not after that value and is not 0.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 pa2_datreg " & _
            " FROM priana2" & _
            " INNER JOIN tabanaz ON priana2.codditt = tabanaz.codditt" & _
            " WHERE priana2.codditt = " & CStrSQL(strDitta) & _
           " AND pa2_datreg = " & CDataSQL(strDatreg) & _
           " AND pa2_numreg = " & lNumreg.ToString & _
           " AND pa2_datreg <= tb_dtulaca " & _
           " AND pa2_datreg <> 0"

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInAbpd(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean
  ' Counts as True only for scaden rows of the registration that are still open (sc_flsaldato 'N')
  ' and have a nonzero sc_codincdiff.
  Dim strSQL As String = ""
  Dim dttTest As New DataTable

   Try

  strSQL = "SELECT top 1 sc_datreg " & _
           "FROM scaden" & _
           " WHERE codditt = " & CStrSQL(strDitta) & _
           " AND sc_datreg = " & CDataSQL(strDatreg) & _
           " AND sc_numreg = " & lNumreg.ToString & _
           " AND sc_flsaldato = 'N'" & _
           " AND sc_codincdiff <> 0"                'pd abp

  dttTest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
  If dttTest.Rows.Count > 0 Then
   'la registrazione rientra negli ultimi aggiornamenti 
   dttTest.Clear()
   Return True
  End If

  Return False

   Catch oEXc As Exception
    Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
   End Try
   End Function

  '========================================================================================
  Overridable Function TestPreCancellaRegInScaden(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer _
                                                   ) As Boolean

    ' This overload is for callers that only want the Boolean. It passes a scratch table to the
    ' four-argument version, and Finally empties that table whether the call returns or throws.
    Dim dttOut As New DataTable

    Try
      Return TestPreCancellaRegInScaden(strDitta, strDatreg, lNumreg, dttOut)

    Catch oEXc As Exception
      ' No SQL is known at this level, so an empty string is passed to GestError.
      Throw New NTSException(GestError(oEXc, Me, "", oApp.InfoError, "", False))
    Finally
      dttOut.Clear()
    End Try
  End Function
  '========================================================================================
  Overridable Function TestPreCancellaRegInScaden(ByVal strDitta As String, _
                                                   ByVal strDatreg As String, _
                                                   ByVal lNumreg As Integer, _
                                                   ByRef dttOut As DataTable _
                                                   ) As Boolean

    ' Rows found are returned through dttOut, which lets callers inspect which installments would
    ' block the deletion.
    Dim strSQL As String = ""
    Dim arrPar As ArrayList
    Dim oRet As Object
    Try
      oRet = Nothing
      ' The arguments are packed in signature order, so dttOut sits at index 3.
      arrPar = New ArrayList(New Object() {strDitta, strDatreg, lNumreg, dttOut})
      ' When a custom override handles the call, its outcome replaces the standard query entirely.
      ' The table is read back from index 3 because the override may have replaced it, and oRet is
      ' converted to the return value.
      If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), arrPar, oRet) Then
        dttOut = CType(arrPar(3), DataTable)
        Return CBool(oRet)
      End If

      '30/11/2010
      'non devo più bloccare la cancellazione se ho una scadenza aperta

      strSQL = "SELECT codditt, sc_conto, sc_annpar, sc_alfpar, sc_numpar, sc_numrata, " & _
               " sc_datreg, sc_numreg, sc_flsaldato, sc_dtsaldato, sc_rgsaldato, sc_tippaga, sc_codincdiff, sc_fldis " & _
               " FROM scaden" & _
               " WHERE codditt = " & CStrSQL(strDitta) & _
               " AND sc_datreg = " & CDataSQL(strDatreg) & _
               " AND sc_numreg = " & lNumreg.ToString & _
               " AND (" & _
               "     (sc_flsaldato = 'S' AND sc_dtsaldato >= sc_datreg) OR " & _
               "     (sc_flsaldato = 'N' AND sc_fldis = 'S' AND sc_numdist = 0 AND sc_darave = 'D' AND sc_tippaga >= 1 AND sc_tippaga <= 2) OR " & _
               "      sc_codincdiff <> 0" & _
               "      ) AND NOT (sc_flsaldato = 'S' AND sc_datreg = sc_dtsaldato AND sc_numreg = sc_rgsaldato) " 'pd abp

      ' A scaden row of the registration is returned in three cases: it is settled on or after its
      ' own registration date; it is open, flagged for distinta with sc_numdist 0, sc_darave 'D'
      ' and sc_tippaga 1 or 2; or it has a nonzero sc_codincdiff. Rows settled by this same
      ' registration are excluded, meaning sc_dtsaldato equals sc_datreg and sc_rgsaldato equals
      ' sc_numreg.
      dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
      ' Any returned row makes the result True, and the rows stay in dttOut for the caller.
      If dttOut.Rows.Count > 0 Then
        Return True
      End If

      Return False

    Catch oEXc As Exception
      Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  '========================================================================================
  Overridable Function GenMavGetMovmag(ByVal strDitta As String, _
                                       ByVal nAnnodoc As Integer, _
                                       ByVal strSeriedoc As String, _
                                       ByVal lNumdoc As Integer, _
                                       ByRef dttOut As DataTable) As Boolean

    ' Reads at most 20 movmag lines of document type 'A' for the given year, series and number,
    ' ordered by mm_riga.
    Dim strSQL As String = ""

    Try
      strSQL = "SELECT TOP 20 mm_descr, mm_ump, mm_quant, mm_valore" & _
                  " FROM movmag" & _
                  " WHERE codditt = " & CStrSQL(strDitta) & _
                  " AND mm_tipork = 'A'" & _
                  " AND mm_anno = " & nAnnodoc.ToString & _
                  " AND mm_serie = " & CStrSQL(strSeriedoc) & _
                  " AND mm_numdoc = " & lNumdoc.ToString & _
                  " ORDER BY mm_tipork, mm_anno, mm_serie, mm_numdoc, mm_riga"

      dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
      ' The result is True whenever the query runs, even with no rows, so callers must check
      ' dttOut.Rows.Count themselves.
      Return True
    Catch oExc As Exception
      Throw New NTSException(GestError(oExc, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

#Region "Estrazione Bic da Abi Cab"

  '***********************************************************************
  Overridable Function GenAbiBIC(ByVal lAbi As Integer, ByVal lCab As Integer) As String

    ' Looks up the code in two steps on DBPRC. The first step matches abicab on both ABI and CAB
    ' and returns AbcSwift. If that finds nothing, the second step matches the ABI table on ABI
    ' alone and returns AbiCodalf. If neither finds a row, the result is an empty string.
    Dim strSQL As String = ""
    Dim dttAbiBIC As New DataTable

    Try

      strSQL = "SELECT AbcSwift FROM abicab WHERE abcabi = " & lAbi.ToString & " AND abccab = " & lCab.ToString

      dttAbiBIC = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

      ' Only the first row is read. A null column is handed to NTSCStr, which performs the
      ' conversion to String.
      If dttAbiBIC.Rows.Count > 0 Then
        Return NTSCStr(dttAbiBIC.Rows(0).Item("AbcSwift"))
      End If

      strSQL = "SELECT AbiCodalf FROM ABI WHERE AbiAbi = " & lAbi.ToString

      dttAbiBIC = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

      If dttAbiBIC.Rows.Count > 0 Then
        Return NTSCStr(dttAbiBIC.Rows(0).Item("AbiCodalf"))
      End If

      Return ""

    Catch oEXc As Exception
      Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

#End Region

  '************************************************************************
  Overridable Function GenAnagraCod770BonifEst(ByVal strDitta As String, _
                                              ByVal lConto As Integer) As Integer
    ' Finds the account's anagra row, joins its an_stato to tabstat, and returns that state's
    ' tb_cod770.
    Dim strSQL As String = ""
    Dim dttDatiParamPNT As New DataTable
    Try
      strSQL = "SELECT tb_cod770" & _
                " FROM anagra " & _
                " INNER JOIN tabstat ON anagra.an_stato = tabstat.tb_codstat" & _
                " WHERE anagra.codditt = " & CStrSQL(strDitta) & _
                " AND an_conto = " & lConto.ToString & _
                " AND tb_cod770 <> 0"

      dttDatiParamPNT = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

      ' The query already discards a tb_cod770 of 0, so a return of 0 covers three cases: an
      ' unknown account, a state with no tabstat row, or a state without a code.
      If dttDatiParamPNT.Rows.Count > 0 Then
        Return NTSCInt(dttDatiParamPNT.Rows(0).Item("tb_cod770"))
      Else
        Return 0
      End If

    Catch oEXc As Exception
      Throw New NTSException(GestError(oEXc, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  '========================================================================================
  Overridable Function GetDataScadenDistinta(ByVal strDitta As String, _
                                 ByVal strTipPaga As String, _
                                 ByVal nAnndist As Integer, _
                                 ByVal nNumdist As Integer, _
                                 ByVal strPnint As String, _
                                 ByVal bRaggruppa As Boolean, _
                                 ByRef dttOut As DataTable) As Boolean
    ' Reads the scaden rows of one distinta, identified by sc_anndist and sc_numdist, for the
    ' company, sc_integr value and payment type, restricted to rows with sc_fldis 'S'. strTipPaga
    ' is converted with NTSCInt before it goes into the SQL.
    Dim strSQL As String = ""
    Try
      ' In grouped mode there is one row per account, due date, bank coordinates, sc_coddest,
      ' sc_cig and sc_cup. nrec counts the merged rows and the amounts are summed. Per-installment
      ' fields either take MIN or are set to fixed values: sc_darave 'D', an empty sc_descr, and
      ' sc_controp, sc_numeff and sc_numrata set to 0. For example, three rows for one account and
      ' due date with sc_importoda 100, 200 and 50 become one row with nrec 3 and sc_importoda
      ' 350.
      If bRaggruppa Then
        strSQL = "SELECT count(*) as nrec, sc_conto, sc_datsca, sc_abi, sc_cab, sc_banc1, sc_banc2, sc_numcc, sc_cin, sc_prefiban, sc_swift, sc_coddest, " & _
                 "'D' as sc_darave, " & _
                 " min(sc_fldis) as sc_fldis, " & _
                 "min(sc_numdoc) as sc_numdoc, min(sc_alfdoc) as sc_alfdoc, min(sc_causale) as sc_causale," & _
                 " min(sc_datdoc) as sc_datdoc, " & _
                 " sum(sc_importoda) as sc_importoda, " & _
                 "sum(sc_impvalda) as sc_impvalda, " & _
                 "0 as sc_controp, " & _
                 "min(sc_codbanc) as sc_codbanc, min(sc_tippaga) as sc_tippaga, " & _
                 " 0 as sc_numeff, min(sc_numpar) as sc_numpar, min(sc_alfpar) as sc_alfpar, min(sc_annpar) as sc_annpar," & _
                 " 0 as sc_numrata," & _
                 " '' as sc_descr," & _
                 " MIN(sc_iban) AS sc_iban, sc_cig, sc_cup " & _
                 " FROM SCADEN " & _
                 " WHERE scaden.codditt = " & CStrSQL(strDitta) & _
                 " AND sc_fldis = 'S'" & _
                 " AND sc_integr = " & CStrSQL(strPnint) & _
                 " And sc_tippaga = " & NTSCInt(strTipPaga).ToString & _
                 " AND sc_anndist = " & nAnndist.ToString & _
                 " AND sc_numdist = " & nNumdist.ToString & _
                 " GROUP BY sc_conto, sc_datsca, sc_abi, sc_cab, sc_banc1, sc_banc2, sc_numcc, sc_coddest, sc_cin, sc_prefiban, sc_swift, sc_cup, sc_cig " & _
                 " ORDER BY sc_conto, sc_datsca "
      Else
        ' The constant nrec of 1 lets callers read the same column in both modes. Here every row
        ' comes back with all its scaden columns.
        strSQL = "SELECT 1 as nrec, scaden.* " & _
                 " FROM SCADEN " & _
                 " WHERE scaden.codditt = " & CStrSQL(strDitta) & _
                 " AND sc_fldis = 'S'" & _
                 " AND sc_integr = " & CStrSQL(strPnint) & _
                 " And sc_tippaga = " & NTSCInt(strTipPaga).ToString & _
                 " AND sc_anndist = " & nAnndist.ToString & _
                 " AND sc_numdist = " & nNumdist.ToString & _
                 " ORDER BY sc_conto, sc_datsca "
      End If

      ' Both branches sort by account and due date. The method returns True even when no rows
      ' match.
      dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
      Return True
    Catch oExc As Exception
      Throw New NTSException(GestError(oExc, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

End Class
