' Deletes one accounting registration, identified by company, registration date, registration
' number and integration flag, together with the rows that depend on it, inside a single database
' transaction. A custom hook can answer the call first. Otherwise, company settings and the
' parameter row supply the discount accounts and the correction causal that drive the reopening of
' grouped items. Each journal line flagged for deadlines drives updates and deletes on the scaden
' rows of its item. VAT, allocation, note, deliberation and analytic rows are then deleted,
' warehouse and testpar links are cleared, and the prinot lines are deleted last because the
' earlier steps still read them.
Partial Public Class CLDLBMENU
    Inherits CLD__BASE
    ''' <summary>
    ''' Returns True once every step has run and the transaction is committed; a False can come only
    ''' from the custom hook, and any failure rolls back and rethrows a wrapped exception instead of
    ''' returning.
    ''' </summary>
    Public Overridable Function CancellaRegistrazione(ByVal strDitta As String, ByVal strDatreg As String, ByVal lNumreg As Integer, ByVal strPnInt As String, ByVal bModDII As Boolean) As Boolean
        ' *******************************************************************************
        ' Procedura di cancellazione della registrazione.
        ' Occorre cancellare:
        '   - PRINOT (scritture)
        '   - MOVIVA  (Movimenti IVA)
        '   - TESTMAG (In/Out)
        ' *******************************************************************************
        Dim myErr As Exception, mySql As String = ""
        ' Opened only after the registration has been read, so it can still be Nothing when the
        ' Catch block runs; the block checks for that before closing it.
        Dim dbConn As Common.DbConnection = Nothing
        Dim rec_Regis As New DataTable, rec_Tmp As New DataTable, rec_Tmpb As New DataTable
        Dim lr As Integer = 0, LT As Integer = 0
        ' lContoDis and lCausCorr come from the company parameter row and stay fixed for the whole
        ' call; they are compared against every scaden row and journal line below.
        Dim bRiaprParRago As Boolean = False, lContoDis As Integer = 0, lCausCorr As Integer = 0
        ' sPartVuota is an extra SET fragment appended to most scaden updates in the loop; it is
        ' recalculated for each journal line.
        Dim sPartVuota As String = "", strTipMov As String = "", lContoDisRat As Integer = 0, sValPartRicerca As String = "", bRegTmagAnticipo As Boolean = False

        Try
            ' *******************************************************************************
            ' CUSTOM CODE: INIZIO
            ' *******************************************************************************
            Dim myParams() As Object = New Object() {strDitta, strDatreg, lNumreg, strPnInt, bModDII}
            ' The hook receives the five arguments in declaration order; if it handles the call,
            ' its result is converted to Boolean and nothing below runs.
            Dim mRet As Object = Nothing
            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod, New ArrayList(myParams), mRet) Then
                Return CBool(mRet)
            End If
            ' *******************************************************************************
            ' CUSTOM CODE: FINE
            ' *******************************************************************************

            '*** Riapertura delle partite raggruppate --- INIZIO ***
            bRiaprParRago = GetSettingBusDitt(strDitta, "BSCGINSO", "OPZIONI", ".", "RiapriPartiteRagg", "-1", " ", "-1")
            ' The grouped-item reopening branches further down run only when the RiapriPartiteRagg
            ' flag is set and this value is non-empty; the value is also matched against sc_alfpar
            ' and pn_alfdoc.
            sValPartRicerca = GetSettingBusDitt(strDitta, "BSCGINSO", "OPZIONI", ".", "RiapriPartiteRaggPartita", "X", " ", "X")
            ' Fills rec_Tmpb with the company parameter row; only its first row is read for the
            ' discount accounts and the correction causal.
            ValCodiceDb("1", strDitta, "TABPECG", "N", "", rec_Tmpb, "", "", "")
            ' Each account is derived from a control/account pair held in the parameters;
            ' lContoDis is the discount account used to find the effect rows that carry the unpaid
            ' flag.
            lContoDis = TrovaContoDaContrEConto(strDitta, NTSCInt(rec_Tmpb.Rows(0)("tb_contreff")), NTSCInt(rec_Tmpb.Rows(0)("tb_coneff")))
            ' lContoDisRat is compared with the account of each deleted installment to decide
            ' whether the counterpart's discount flag must be reset.
            lContoDisRat = TrovaContoDaContrEConto(strDitta, NTSCInt(rec_Tmpb.Rows(0)("tb_conclabpd")), NTSCInt(rec_Tmpb.Rows(0)("tb_conclrb")))
            ' Journal lines whose causal equals this value also clear the distinta fields on every
            ' scaden row they update.
            lCausCorr = NTSCInt(rec_Tmpb.Rows(0)("tb_caupref"))
            ' rec_Tmpb is cleared here and refilled later, both by the causal lookups and by the
            ' reopening queries.
            rec_Tmpb.Clear() : rec_Tmpb.Dispose()
            '*** Riapertura delle partite raggruppate --- FINE ***

            '*** Recupero dati della registrazione
            mySql = "SELECT pn_conto, pn_scadenz, pn_annpar, pn_alfpar, pn_numpar, pn_causale, " & _
                    "pn_datdoc, pn_alfdoc, pn_numdoc " & _
                    "FROM prinot " & _
                    "WHERE codditt = " & CStrSQL(strDitta) & _
                    " AND pn_datreg = " & CDataSQL(strDatreg) & _
                    " AND pn_numreg = " & lNumreg.ToString & _
                    " AND pn_integr = " & CStrSQL(strPnInt)
            ' Read through the default connection before the transaction begins; the rows stay in
            ' memory, so the deletes later in the call do not disturb the loop that walks them.
            rec_Regis = OpenRecordset(mySql)
            ' Every later read and write passes this connection so that all changes commit or roll
            ' back together.
            dbConn = ApriDB()
            ApriTrans(dbConn)
            ' Each journal line of the registration is processed on its own, using its account and
            ' its item (year, alpha, number) as keys.
            For lr = 0 To rec_Regis.Rows.Count - 1
                '*** Cancello le Scadenze ------------------------------------------------------
                If NTSCInt(rec_Regis.Rows(lr)("pn_causale")) = lCausCorr And lCausCorr <> 0 Then
                    ' Begins with a comma so it can be appended after any SET list built below.
                    sPartVuota = ", sc_fldis = 'N', sc_opdist = null, sc_dtdist = null, sc_numdist = 0, sc_anndist = 0"
                Else
                    sPartVuota = ""
                End If
                ' Only lines flagged "S" have scaden rows; other lines skip straight to the next
                ' journal line.
                If NTSCStr(rec_Regis.Rows(lr)("pn_scadenz")) = "S" Then
                    '*** Ricerco il movimento di scadenario  --------------------
                    mySql = "SELECT * FROM scaden " & " WHERE codditt = " & CStrSQL(strDitta) & _
                            " AND sc_conto = " & rec_Regis.Rows(lr)("pn_conto").ToString & _
                            " AND sc_annpar = " & rec_Regis.Rows(lr)("pn_annpar").ToString & _
                            " AND sc_alfpar = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfpar").ToString) & _
                            " AND sc_numpar = " & rec_Regis.Rows(lr)("pn_numpar").ToString & _
                            " AND sc_integr = " & CStrSQL(strPnInt)
                    ' Reads every installment of this item on the transaction connection, so it
                    ' also sees changes made earlier in the same call.
                    rec_Tmp = OpenRecordset(mySql, , dbConn)
                    For LT = 0 To rec_Tmp.Rows.Count - 1
                        ' The causal of each installment gives its movement type; type "I"
                        ' triggers the unpaid-flag handling further down.
                        ValCodiceDb(rec_Tmp.Rows(LT)("sc_causale").ToString(), strDitta, "TABCAUC", "N", "", rec_Tmpb, "", "", "")
                        ' Reads the first row of the lookup with no count check, so every scaden
                        ' causal is expected to exist in TABCAUC.
                        strTipMov = rec_Tmpb.Rows(0)("tb_tipmov").ToString
                        rec_Tmpb.Clear()
                        'CONTROLLO PARTITE COLLEGATE
                        If NTSCStr(rec_Tmp.Rows(LT)("sc_flsaldato")) <> "" Then
                            ' Both the settlement date and the settlement number must match the
                            ' registration being deleted.
                            If NTSCDate(rec_Tmp.Rows(LT)("sc_dtsaldato")) = NTSCDate(strDatreg) And NTSCInt(rec_Tmp.Rows(LT)("sc_rgsaldato")) = lNumreg Then
                                mySql = "UPDATE scaden SET sc_dtsaldato = null, sc_rgsaldato = 0, sc_flsaldato = 'N' " & sPartVuota & _
                                        " WHERE codditt = " & CStrSQL(strDitta) & _
                                        " AND sc_conto = " & rec_Regis.Rows(lr)("pn_conto").ToString & _
                                        " AND sc_annpar = " & rec_Regis.Rows(lr)("pn_annpar").ToString & _
                                        " AND sc_alfpar = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfpar").ToString) & _
                                        " AND sc_numpar = " & rec_Regis.Rows(lr)("pn_numpar").ToString & _
                                        " AND sc_integr = " & CStrSQL(strPnInt) & _
                                        " AND sc_numrata = " & NTSCStr(rec_Tmp.Rows(LT)("sc_numrata"))
                                Execute(mySql, , dbConn)
                                ' The in-memory row is updated to match the database, so the check
                                ' below sees sc_flsaldato = "N". An installment both created and
                                ' settled by this registration therefore reaches the delete branch
                                ' rather than the reassignment branch.
                                rec_Tmp.Rows(LT)("sc_dtsaldato") = DBNull.Value
                                rec_Tmp.Rows(LT)("sc_rgsaldato") = 0
                                rec_Tmp.Rows(LT)("sc_flsaldato") = "N"
                            End If
                        End If

                        ' This second check handles installments created by this registration.
                        If NTSCDate(rec_Tmp.Rows(LT)("sc_datreg")) = NTSCDate(strDatreg) And NTSCInt(rec_Tmp.Rows(LT)("sc_numreg")) = lNumreg Then
                            ' An installment created here but settled by another registration is
                            ' kept, not deleted. It is moved onto the settling registration, its
                            ' settlement is cleared and all four amounts are negated; for example,
                            ' an sc_importo of 100 becomes -100.
                            If NTSCStr(rec_Tmp.Rows(LT)("sc_flsaldato")) = "S" Then
                                ' The new sc_datreg and sc_numreg are taken from the settlement
                                ' fields of the same row, read before this update clears them.
                                mySql = "UPDATE scaden SET sc_datreg = " & CDataSQL(rec_Tmp.Rows(LT)("sc_dtsaldato").ToString) & _
                                        ",  sc_numreg = " & rec_Tmp.Rows(LT)("sc_rgsaldato").ToString & _
                                        ",  sc_dtsaldato = null,  sc_rgsaldato = 0,  sc_flsaldato = 'N',  sc_importo = " & CDblSQL((NTSCDec(rec_Tmp.Rows(LT)("sc_importo")) * -1).ToString) & _
                                        ",  sc_importoda = " & CDblSQL((NTSCDec(rec_Tmp.Rows(LT)("sc_importoda")) * -1).ToString) & _
                                        ",  sc_impval = " & CDblSQL((NTSCDec(rec_Tmp.Rows(LT)("sc_impval")) * -1).ToString) & _
                                        ",  sc_impvalda  = " & CDblSQL((NTSCDec(rec_Tmp.Rows(LT)("sc_impvalda")) * -1).ToString) & _
                                        " " & sPartVuota & _
                                        " WHERE codditt = " & CStrSQL(strDitta) & _
                                        " AND sc_conto = " & rec_Regis.Rows(lr)("pn_conto").ToString & _
                                        " AND sc_annpar = " & rec_Regis.Rows(lr)("pn_annpar").ToString & _
                                        " AND sc_alfpar = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfpar").ToString) & _
                                        " AND sc_numpar = " & rec_Regis.Rows(lr)("pn_numpar").ToString & _
                                        " AND sc_integr = " & CStrSQL(strPnInt) & _
                                        " AND sc_numrata = " & NTSCStr(rec_Tmp.Rows(LT)("sc_numrata"))
                                Execute(mySql, , dbConn)
                            Else
                                ' Unpaid-type installments must also clear the unpaid flag on the
                                ' related effect rows before the installment itself is deleted.
                                If strTipMov = "I" Then
                                    ' Targets effect rows held on the discount account whose
                                    ' counterpart is this journal line's account, matched by the
                                    ' same item and the same effect year and number.
                                    mySql = "UPDATE scaden SET sc_insolu = 'N'" & sPartVuota & _
                                            " WHERE codditt = " & CStrSQL(strDitta) & _
                                            " AND sc_controp = " & rec_Regis.Rows(lr)("pn_conto").ToString & _
                                            " AND sc_conto = " & lContoDis.ToString & _
                                            " AND sc_annpar = " & rec_Regis.Rows(lr)("pn_annpar").ToString & _
                                            " AND sc_alfpar = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfpar").ToString) & _
                                            " AND sc_numpar = " & rec_Regis.Rows(lr)("pn_numpar").ToString & _
                                            " AND sc_integr = " & CStrSQL(strPnInt) & _
                                            " AND sc_anneff = " & rec_Tmp.Rows(LT)("sc_anneff").ToString & _
                                            " AND sc_numeff = " & rec_Tmp.Rows(LT)("sc_numeff").ToString

                                    Execute(mySql, , dbConn)
                                    ' Grouped reopening runs only when the setting is on, the
                                    ' search value is non-empty and the installment points to
                                    ' another installment through sc_numratarif.
                                    If bRiaprParRago = True And sValPartRicerca <> "" And NTSCInt(rec_Tmp.Rows(LT)("sc_numratarif")) <> 0 Then
                                        ' Finds the referenced installment, but only if it is
                                        ' settled; its settlement date and number identify the
                                        ' registration that grouped it.
                                        mySql = "SELECT sc_dtsaldato, sc_rgsaldato FROM scaden WHERE codditt = " & CStrSQL(strDitta) & _
                                                " AND sc_conto = " & rec_Tmp.Rows(LT)("sc_conto").ToString & _
                                                " AND sc_annpar= " & rec_Tmp.Rows(LT)("sc_annpar").ToString & _
                                                " AND sc_alfpar= " & CStrSQL(rec_Tmp.Rows(LT)("sc_alfpar").ToString) & " " & _
                                                " AND sc_numpar=" & rec_Tmp.Rows(LT)("sc_numpar").ToString & _
                                                " AND sc_numrata = " & rec_Tmp.Rows(LT)("sc_numratarif").ToString & _
                                                " AND sc_flsaldato = 'S'"
                                        rec_Tmpb = OpenRecordset(mySql, , dbConn)
                                        If rec_Tmpb.Rows.Count > 0 Then

                                            ' Clears the unpaid flag on the rows of that grouping
                                            ' registration whose sc_alfpar equals the configured
                                            ' search value; rows already at 'N' are left alone.
                                            mySql = "UPDATE scaden SET sc_insolu = 'N' WHERE  codditt = " & CStrSQL(strDitta) & _
                                                    " AND sc_conto = " & rec_Tmp.Rows(LT)("sc_conto").ToString & _
                                                    " AND sc_datreg = " & CDataSQL(NTSCDate(rec_Tmpb.Rows(0)("sc_dtsaldato"))) & _
                                                    " AND sc_numreg = " & rec_Tmpb.Rows(0)("sc_rgsaldato").ToString & _
                                                    " AND sc_insolu <> 'N' AND sc_alfpar = " & CStrSQL(sValPartRicerca)

                                            Execute(mySql, , dbConn)

                                            ' The same rows are then read back, first on the
                                            ' installment's own account.
                                            mySql = "SELECT * FROM scaden WHERE  codditt = " & CStrSQL(strDitta) & _
                                                    " AND sc_conto = " & rec_Tmp.Rows(LT)("sc_conto").ToString & _
                                                    " AND sc_datreg = " & CDataSQL(NTSCDate(rec_Tmpb.Rows(0)("sc_dtsaldato"))) & _
                                                    " AND sc_numreg = " & rec_Tmpb.Rows(0)("sc_rgsaldato").ToString & _
                                                    " AND sc_alfpar = " & CStrSQL(sValPartRicerca)
                                            rec_Tmpb.Clear() : rec_Tmpb.Dispose()
                                            rec_Tmpb = OpenRecordset(mySql, , dbConn)
                                            If rec_Tmpb.Rows.Count = 0 Then
                                                ' If nothing is found on that account, the query is
                                                ' retried on the discount account. The Replace works
                                                ' only while the account clause keeps exactly the
                                                ' spacing written in the SELECT above, so changing
                                                ' that text would silently stop the fallback.
                                                mySql = mySql.Replace(" AND sc_conto = " & rec_Tmp.Rows(LT)("sc_conto").ToString & " AND", " AND sc_conto = " & lContoDis.ToString & " AND")
                                                rec_Tmpb = OpenRecordset(mySql, , dbConn)
                                            End If
                                            ' Only the first row found is used; its item and
                                            ' installment number locate the settled effect on the
                                            ' discount account whose unpaid flag is cleared.
                                            If rec_Tmpb.Rows.Count > 0 Then
                                                mySql = "UPDATE scaden SET sc_insolu = 'N' WHERE  codditt = " & CStrSQL(strDitta) & _
                                                        " AND sc_conto = " & lContoDis.ToString & _
                                                        " AND sc_controp = " & rec_Tmp.Rows(LT)("sc_conto").ToString & _
                                                        " AND sc_annpar= " & rec_Tmpb.Rows(0)("sc_annpar").ToString & _
                                                        " AND sc_alfpar= " & CStrSQL(rec_Tmpb.Rows(0)("sc_alfpar").ToString) & " " & _
                                                        " AND sc_numpar=" & rec_Tmpb.Rows(0)("sc_numpar").ToString & _
                                                        " AND sc_numrata = " & rec_Tmpb.Rows(0)("sc_numrata").ToString & _
                                                        " AND sc_flsaldato = 'S'"

                                                Execute(mySql, , dbConn)
                                            End If
                                        End If
                                        ' rec_Tmpb is released at this point whether or not a
                                        ' referenced installment was found.
                                        rec_Tmpb.Clear() : rec_Tmpb.Dispose()
                                    End If
                                    ' Clears the unpaid flag, and the distinta fields when needed,
                                    ' on the installment of the same item that sc_numratarif
                                    ' points to.
                                    mySql = "UPDATE scaden SET sc_insolu = 'N'" & sPartVuota & _
                                            " WHERE codditt = " & CStrSQL(strDitta) & _
                                            " AND sc_conto = " & rec_Regis.Rows(lr)("pn_conto").ToString & _
                                            " AND sc_annpar = " & rec_Regis.Rows(lr)("pn_annpar").ToString & _
                                            " AND sc_alfpar = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfpar").ToString) & _
                                            " AND sc_numpar = " & rec_Regis.Rows(lr)("pn_numpar").ToString & _
                                            " AND sc_integr = " & CStrSQL(strPnInt) & _
                                            " AND sc_numrata = " & rec_Tmp.Rows(LT)("sc_numratarif").ToString
                                    Execute(mySql, , dbConn)
                                End If
                                ' Deletes only the single installment being processed, identified
                                ' by its installment number inside the item.
                                mySql = "DELETE scaden  " & _
                                        " WHERE codditt = " & CStrSQL(strDitta) & _
                                        " AND sc_conto = " & rec_Regis.Rows(lr)("pn_conto").ToString & _
                                        " AND sc_annpar = " & rec_Regis.Rows(lr)("pn_annpar").ToString & _
                                        " AND sc_alfpar = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfpar").ToString) & _
                                        " AND sc_numpar = " & rec_Regis.Rows(lr)("pn_numpar").ToString & _
                                        " AND sc_integr = " & CStrSQL(strPnInt) & _
                                        " AND sc_numrata = " & NTSCStr(rec_Tmp.Rows(LT)("sc_numrata"))
                                Execute(mySql, , dbConn)
                                '*** Sbianco le partite degli altri movimenti --------------
                                If lContoDisRat = NTSCInt(rec_Tmp.Rows(LT)("sc_conto")) And NTSCStr(rec_Tmp.Rows(LT)("sc_darave")) = "A" Then
                                    mySql = "UPDATE scaden SET sc_fldis = 'N'" & sPartVuota & _
                                            " WHERE codditt = " & CStrSQL(strDitta) & _
                                            " AND sc_conto = " & rec_Tmp.Rows(LT)("sc_controp").ToString & _
                                            " AND sc_annpar = " & rec_Tmp.Rows(LT)("sc_annpar").ToString & _
                                            " AND sc_alfpar = " & CStrSQL(rec_Tmp.Rows(LT)("sc_alfpar").ToString) & _
                                            " AND sc_numpar = " & rec_Tmp.Rows(LT)("sc_numpar").ToString & _
                                            " AND sc_numrata = " & rec_Tmp.Rows(LT)("sc_numrata").ToString & _
                                            " AND sc_integr = " & CStrSQL(rec_Tmp.Rows(LT)("sc_integr").ToString)
                                    Execute(mySql, , dbConn)
                                End If
                            End If
                        End If
                    Next 'LT
                    ' rec_Tmp is emptied before the document-based reopening below may fill it
                    ' again.
                    rec_Tmp.Clear()
                    ' A second reopening path is keyed on the document fields of the journal line.
                    ' It needs the setting, a non-empty document date, a document alpha equal to
                    ' the search value (compared case-insensitively) and a non-zero document
                    ' number.
                    If bRiaprParRago = True And sValPartRicerca <> "" And NTSCStr(rec_Regis.Rows(lr)("pn_datdoc")).Trim <> "" And NTSCStr(rec_Regis.Rows(lr)("pn_alfdoc")).ToUpper = sValPartRicerca.ToUpper And NTSCInt(rec_Regis.Rows(lr)("pn_numdoc")) <> 0 Then

                        ' Collects the effect rows on the discount account, for the same document,
                        ' that are still marked unpaid.
                        mySql = "SELECT * FROM scaden WHERE codditt = " & CStrSQL(strDitta) & _
                                " AND sc_conto = " & lContoDis & _
                                " AND sc_datdoc = " & CDataSQL(rec_Regis.Rows(lr)("pn_datdoc").ToString) & _
                                " AND sc_alfdoc = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfdoc")) & _
                                " AND sc_numdoc = " & NTSCInt(rec_Regis.Rows(lr)("pn_numdoc")) & _
                                " AND sc_integr = " & CStrSQL(strPnInt) & _
                                " AND sc_insolu = 'S'"
                        rec_Tmp = OpenRecordset(mySql, , dbConn)

                        For LT = 0 To rec_Tmp.Rows.Count - 1

                            ' Each unpaid effect found is reset individually, matched by its
                            ' effect year and number and by this line's account as counterpart.
                            mySql = "UPDATE scaden SET sc_insolu = 'N'" & sPartVuota & _
                                    " WHERE codditt = " & CStrSQL(strDitta) & _
                                    " AND sc_controp = " & rec_Regis.Rows(lr)("pn_conto").ToString & _
                                    " AND sc_conto = " & lContoDis.ToString & _
                                    " AND sc_datdoc = " & CDataSQL(rec_Regis.Rows(lr)("pn_datdoc").ToString) & _
                                    " AND sc_alfdoc = " & CStrSQL(rec_Regis.Rows(lr)("pn_alfdoc")) & _
                                    " AND sc_numdoc = " & NTSCInt(rec_Regis.Rows(lr)("pn_numdoc")) & _
                                    " AND sc_integr = " & CStrSQL(strPnInt) & _
                                    " AND sc_anneff = " & rec_Tmp.Rows(LT)("sc_anneff").ToString & _
                                    " AND sc_numeff = " & rec_Tmp.Rows(LT)("sc_numeff").ToString
                            Execute(mySql, , dbConn)

                        Next
                        rec_Tmp.Clear() : rec_Tmp.Dispose()
                    End If
                End If
            Next 'lr

            '*** Cancello i movimenti IVA
            mySql = "DELETE FROM moviva WHERE codditt = " & CStrSQL(strDitta) & _
                      " AND mi_datreg = " & CDataSQL(strDatreg) & _
                      " AND mi_numreg = " & lNumreg & _
                      " AND mi_integr = " & CStrSQL(strPnInt)
            ' VAT movements are removed with the same key as the registration.
            Execute(mySql, , dbConn)
            ' For registrations whose integration flag is "N", the VAT liquidation for the
            ' registration date is invalidated; the same call is repeated after the prinot rows
            ' are deleted.
            If strPnInt = "N" Then InvalidaLiqIVA(strDitta, strDatreg, dbConn)

            '*** Cancello i movimenti delle ripartizione note
            mySql = "DELETE FROM princomp WHERE codditt = " & CStrSQL(strDitta) & _
                      " AND pnc_datreg = " & CDataSQL(strDatreg) & _
                      " AND pnc_numreg = " & lNumreg
            ' These tables are keyed only by date and number, without the integration flag, so
            ' their rows are removed whatever the value of strPnInt.
            Execute(mySql, , dbConn)

            '*** Cancello i movimenti delle note per bilancio ECA
            mySql = "DELETE FROM pnnote WHERE codditt = " & CStrSQL(strDitta) & _
                      " AND py_datreg = " & CDataSQL(strDatreg) & _
                      " AND py_numreg = " & lNumreg
            ' Deleted by date and number, like princomp.
            Execute(mySql, , dbConn)

            '*** Cancello le deliberazioni legate al Pn
            mySql = "DELETE FROM allole WHERE codditt = " & CStrSQL(strDitta) & _
                      " AND ao_datregpn = " & CDataSQL(strDatreg) & _
                      " AND ao_numregpn = " & lNumreg & _
                      " AND ao_tipo = 'P'"
            ' ao_tipo 'P' limits the delete to deliberations linked to journal registrations.
            Execute(mySql, , dbConn)
            '*** Cancello le analitiche
            mySql = "DELETE FROM priana WHERE codditt = " & CStrSQL(strDitta) & _
                      " AND pa_datreg = " & CDataSQL(strDatreg) & _
                      " AND pa_numreg = " & lNumreg & _
                      " AND pa_integr = " & CStrSQL(strPnInt)
            ' Analytic rows, unlike the previous three tables, also match on the integration flag.
            Execute(mySql, , dbConn)
            '*** Cancello i saldi delle ripartizioni
            CancellaRegistrazione_CA2(dbConn, strDitta, strDatreg, lNumreg)
            '*** Verifico se la registrazione e' legata a un anticipo
            mySql = "SELECT TOP 1 pn_datreg FROM prinot" & _
                   " WHERE codditt = " & CStrSQL(strDitta) & _
                    " AND pn_datreg = " & CDataSQL(strDatreg) & _
                    " AND pn_numreg = " & lNumreg.ToString & _
                    " AND pn_integr = " & CStrSQL(strPnInt) & _
                    " AND pn_tmtipork = 'C' AND pn_tmnumdoc = 0"
            ' The anticipo check must run while the prinot lines still exist. A line with
            ' pn_tmtipork 'C' and a zero document number switches both link updates below to a
            ' join on the registration reference instead of the document keys.
            If OpenRecordset(mySql, , dbConn).Rows.Count > 0 Then bRegTmagAnticipo = True
            '*** Aggiorno i riferimenti - magazzino -
            For lr = 1 To 3 '1 = F, 2 = I, 3 = O
                ' Three passes, one for each value of pn_tmtipreg, each clearing only the link
                ' columns that belong to that type.
                mySql = "UPDATE testmag SET"
                If lr = 1 Then
                    ' tm_flcont returns to 'N' only when the other link is also empty; for
                    ' example, with tm_numrgin = 5 the invoice link is cleared but tm_flcont is
                    ' kept.
                    mySql += " tm_flcont = CASE WHEN tm_numrgin = 0 THEN 'N' ELSE tm_flcont END, tm_datregef = NULL, tm_numregef = 0"
                ElseIf lr = 2 Then
                    mySql += " tm_flcont = CASE WHEN tm_numregef = 0 THEN 'N' ELSE tm_flcont END, tm_datregin = NULL, tm_numrgin = 0"
                ElseIf lr = 3 Then
                    mySql += " tm_datregom = NULL, tm_numregom = 0"
                End If
                mySql += " FROM prinot"
                ' In anticipo mode, documents are found through the registration they point to,
                ' because the prinot lines carry no document number.
                If bRegTmagAnticipo = True Then
                    mySql += " INNER JOIN testmag ON prinot.codditt = testmag.codditt AND prinot.pn_datreg = testmag.tm_datregef AND prinot.pn_numreg = testmag.tm_numregef"
                Else
                    mySql += " INNER JOIN testmag ON prinot.codditt = testmag.codditt AND prinot.pn_tmtipork = testmag.tm_tipork AND prinot.pn_tmanno = testmag.tm_anno AND prinot.pn_tmserie = testmag.tm_serie AND prinot.pn_tmnumdoc = testmag.tm_numdoc"
                End If
                ' The pn_tmnumdoc <> 0 filter is dropped in anticipo mode, where the matching
                ' lines have a zero document number.
                mySql += " WHERE prinot.codditt = " & CStrSQL(strDitta) & _
                         " AND pn_datreg = " & CDataSQL(strDatreg) & _
                         " AND pn_numreg = " & lNumreg.ToString & _
                        IIf(bRegTmagAnticipo = True, "", " AND pn_tmnumdoc <> 0").ToString & _
                         " AND pn_tmtipreg = "
                If lr = 1 Then
                    mySql += "'F'"
                ElseIf lr = 2 Then
                    mySql += "'I'"
                ElseIf lr = 3 Then
                    mySql += "'O'"
                End If
                ' The update joins prinot, so it must run before the prinot lines are deleted.
                Execute(mySql, , dbConn)
            Next lr
            '*** Aggiorno i riferimenti - partitario forni -
            For lr = 1 To 2 '1 = F, 2 = I
                mySql = "UPDATE testpar SET"
                If lr = 1 Then
                    mySql += " tm_flcont = CASE WHEN tm_numrgin = 0 THEN 'N' ELSE tm_flcont END, " & _
                             " tm_datregef = NULL, tm_numregef = 0"
                Else
                    mySql += " tm_flcont = CASE WHEN tm_numregef = 0 THEN 'N' ELSE tm_flcont END, " & _
                             " tm_datregin = NULL, tm_numrgin = 0"
                End If
                mySql += " FROM prinot"
                If bRegTmagAnticipo = True Then
                    mySql += " INNER JOIN testpar ON prinot.codditt = testpar.codditt AND prinot.pn_datreg = testpar.tm_datregef AND prinot.pn_numreg = testpar.tm_numregef"
                Else
                    mySql += " INNER JOIN testpar ON prinot.codditt = testpar.codditt AND prinot.pn_tmtipork = testpar.tm_tipork AND prinot.pn_tmanno = testpar.tm_anno AND prinot.pn_tmserie = testpar.tm_serie AND prinot.pn_tmnumdoc = testpar.tm_numdoc"
                End If
                mySql += " WHERE prinot.codditt = " & CStrSQL(strDitta) & _
                         " AND pn_datreg = " & CDataSQL(strDatreg) & _
                         " AND pn_numreg = " & lNumreg.ToString & _
                         IIf(bRegTmagAnticipo = True, "", " AND pn_tmnumdoc <> 0").ToString & _
                         " AND pn_tmtipreg = "
                If lr = 1 Then
                    mySql += "'F'"
                Else
                    mySql += "'I'"
                End If
                ' Like the testmag passes, this depends on prinot rows that are deleted only
                ' further down.
                Execute(mySql, , dbConn)
            Next lr

            'Flag chiusura
            If bModDII Then
                ' Only the first returned row is used to locate the year and number passed to the
                ' closing-flag update.
                Dim rec As New DataTable
                mySql = " SELECT pn_dianno, pn_dinumero, an_tipo FROM prinot INNER JOIN anagra ON prinot.codditt = anagra.codditt AND prinot.pn_conto = anagra.an_conto" & _
                        " WHERE prinot.codditt = " & CStrSQL(strDitta) & _
                        " AND pn_datreg = " & CDataSQL(strDatreg) & _
                        " AND pn_numreg = " & lNumreg & _
                        " AND pn_integr = " & CStrSQL(strPnInt)
                rec = OpenRecordset(mySql, , dbConn)
                If rec.Rows.Count > 0 Then
                    ' Both the year and the number must be non-zero; otherwise no closing flag is
                    ' touched.
                    If NTSCInt(rec.Rows(0)("pn_dianno")) <> 0 And NTSCInt(rec.Rows(0)("pn_dinumero")) <> 0 Then
                        ' The anagra an_tipo of the line's account is passed along with the year
                        ' and number.
                        GestisciFlagChiusura("C", strDitta, rec.Rows(0)("an_tipo").ToString, NTSCInt(rec.Rows(0)("pn_dianno")), NTSCInt(rec.Rows(0)("pn_dinumero")), dbConn)
                    End If
                End If
            End If

            '*** Cancello le testate
            mySql = "DELETE FROM prinot WHERE codditt = " & CStrSQL(strDitta) & _
                      " AND pn_datreg = " & CDataSQL(strDatreg) & _
                      " AND pn_numreg = " & lNumreg & _
                      " AND pn_integr = " & CStrSQL(strPnInt)
            ' The journal lines are deleted last because the anticipo check, the link updates and
            ' the closing-flag lookup all read them.
            Execute(mySql, , dbConn)
            ' A second invalidation runs after the lines are gone, using the same date.
            If strPnInt = "N" Then InvalidaLiqIVA(strDitta, strDatreg, dbConn)

            ' The commit happens only here, so a failure in any earlier statement leaves the
            ' database unchanged through the rollback in the Catch block.
            ChiudiTrans()
            dbConn.Close()
            Return True
        Catch myErr
            rec_Regis.Clear()
            ' The rollback runs only if a transaction was opened, because a failure while reading
            ' settings or the registration happens before the transaction begins.
            If IsInTrans Then AnnullaTrans()
            ' The connection is closed only if it was opened; the exception is then logged with
            ' the last SQL text built and rethrown.
            If dbConn IsNot Nothing Then dbConn.Close()
            ' *** Effettuo il log dell'errore
            Throw New NTSException(GestError(myErr, Me, mySql, oApp.InfoError, "", False))
        End Try
    End Function
End Class
