' Keeps contact records (CONTATTI) and organization records (ORGANIG) in step in both directions.
' AggiornaContattoDaOrganizzazione copies one organization's fields onto its linked contact inside
' a transaction. When the contact actually changes, it calls AggiornaOrganizzazioniDaContatto on
' the same connection. That method first removes surplus og_codlead = -1 rows through
' EliminaOrganizzazioniLeadFittizio and then copies the contact's fields onto every organization
' row of that contact. The operator column moves in either direction only for organization rows
' whose og_codlead and og_conto are both 0, while RitornaOrganizzazioniCollegateAContatto only
' reads the organization rows linked to a contact.
Imports System.Data
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Data.Common

Imports SytaVan.CLN__STD
Imports SytaVan.CLN__DIAGN
Imports SytaVan.CLU__STRUMENTIDB

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Pushes the organization picked by strDitta and lOrganig onto its linked contact, then
    ''' spreads the contact back to all of its organizations, committing the whole sequence as one
    ''' transaction. It returns True on success; on any failure it rolls back the open transaction,
    ''' closes the connection and rethrows as NTSException, so a caller never receives False.
    ''' Example: organization 15 with og_contatto 42 and a new og_citta loads contact 42, sets
    ''' co_citta, saves it, and then every organig row with og_contatto 42 receives that city as
    ''' well.
    ''' </summary>
    Public Overridable Function AggiornaContattoDaOrganizzazione(ByVal strDitta As String, ByVal lOrganig As Integer) As Boolean
        ' Starts as Nothing so the Catch block can tell whether ApriDB got as far as opening a
        ' connection before it tries to close it.
        Dim cnDB As DbConnection = Nothing
        Dim myTableOrg As DataTable = Nothing
        Dim strSQL As String = ""
        Dim dtsContatti As DataSet
        Dim myTableCont As DataTable
        ' Points at the single contact row being updated; every field below is compared and
        ' written on this row only.
        Dim myROIn As DataRow
        ' Reused for each field in turn: True when the contact value differs from the organization
        ' value and has to be overwritten.
        Dim bVariato As Boolean
        ' Kept apart from bVariato because the operator field needs two tests, the
        ' og_codlead/og_conto condition and then the value difference.
        Dim bChanged As Boolean

        ' The order of steps matters: the organization row is read first because its og_contatto
        ' selects the contact. The transaction is then opened so the contact write and the
        ' organization rewrite that follows commit or roll back together.
        Try
            '----------------------------------------------
            RitornaOrganizzazioneDaProgressivo(strDitta, lOrganig, myTableOrg)
            '----------------------------------------------
            cnDB = ApriDB(CLE__APP.DBTIPO.DBAZI)
            '----------------------------------------------
            ApriTrans(cnDB)
            '----------------------------------------------
            dtsContatti = Nothing
            ' Loads the contact whose co_progr equals the organization's og_contatto into a fresh
            ' DataSet, passing cnDB so the read runs on the connection that holds the transaction.
            ' It needs myTableOrg to hold at least one row, because Rows(0) is read here and in
            ' every comparison below.
            LeggiTabellaSemplice(strDitta, _
                                 "CONTATTI", _
                                 dtsContatti, False, _
                                 "co_progr = " & NTSCInt(myTableOrg.Rows(0).Item("og_contatto")), "", _
                                 cnDB)
            ' Only the first contact row is used. An empty result makes Rows(0) throw, which sends
            ' control to the Catch block and rolls the transaction back.
            myTableCont = dtsContatti.Tables("CONTATTI")
            '----------------------------------------------
            myROIn = myTableCont.Rows(0)
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_descont")) = NTSCStr(myTableOrg.Rows(0).Item("og_descont"))
            ' Each field is assigned only when the NTSCStr forms of the two values differ, so a
            ' contact that already matches keeps RowState Unchanged and the save further down is
            ' skipped.
            If bVariato Then
                ' The raw organization value is copied, not its NTSCStr form, so the column
                ' receives the source value as stored, including a DBNull.
                myROIn.Item("co_descont") = myTableOrg.Rows(0).Item("og_descont")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_descont2")) = NTSCStr(myTableOrg.Rows(0).Item("og_descont2"))
            If bVariato Then
                myROIn.Item("co_descont2") = myTableOrg.Rows(0).Item("og_descont2")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_titolo")) = NTSCStr(myTableOrg.Rows(0).Item("og_titolo"))
            If bVariato Then
                myROIn.Item("co_titolo") = myTableOrg.Rows(0).Item("og_titolo")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_indir")) = NTSCStr(myTableOrg.Rows(0).Item("og_indir"))
            If bVariato Then
                myROIn.Item("co_indir") = myTableOrg.Rows(0).Item("og_indir")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_cap")) = NTSCStr(myTableOrg.Rows(0).Item("og_cap"))
            If bVariato Then
                myROIn.Item("co_cap") = myTableOrg.Rows(0).Item("og_cap")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_citta")) = NTSCStr(myTableOrg.Rows(0).Item("og_citta"))
            If bVariato Then
                myROIn.Item("co_citta") = myTableOrg.Rows(0).Item("og_citta")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_prov")) = NTSCStr(myTableOrg.Rows(0).Item("og_prov"))
            If bVariato Then
                myROIn.Item("co_prov") = myTableOrg.Rows(0).Item("og_prov")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_stato")) = NTSCStr(myTableOrg.Rows(0).Item("og_stato"))
            If bVariato Then
                myROIn.Item("co_stato") = myTableOrg.Rows(0).Item("og_stato")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_datnasc")) = NTSCStr(myTableOrg.Rows(0).Item("og_datnasc"))
            ' The birth date is also compared through NTSCStr, so the difference test runs on the
            ' string forms while the assignment still copies the original value.
            If bVariato Then
                myROIn.Item("co_datnasc") = myTableOrg.Rows(0).Item("og_datnasc")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_sesso")) = NTSCStr(myTableOrg.Rows(0).Item("og_sesso"))
            If bVariato Then
                myROIn.Item("co_sesso") = myTableOrg.Rows(0).Item("og_sesso")
            End If
            '----------------------------------------------
            bVariato = myTableOrg.Rows(0).Item("og_codlead") = 0 And myTableOrg.Rows(0).Item("og_conto") = 0
            If bVariato Then
                '-----------------------------
                bChanged = Not NTSCStr(myROIn.Item("co_coperat")) = NTSCStr(myTableOrg.Rows(0).Item("og_coperat"))
                If bChanged Then
                    myROIn.Item("co_coperat") = myTableOrg.Rows(0).Item("og_coperat")
                End If
                '-----------------------------
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_fbuser")) = NTSCStr(myTableOrg.Rows(0).Item("og_fbuser"))
            ' The social account user names and passwords are mirrored one column at a time under
            ' the same compare-then-assign rule.
            If bVariato Then
                myROIn.Item("co_fbuser") = myTableOrg.Rows(0).Item("og_fbuser")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_fbpwd")) = NTSCStr(myTableOrg.Rows(0).Item("og_fbpwd"))
            If bVariato Then
                myROIn.Item("co_fbpwd") = myTableOrg.Rows(0).Item("og_fbpwd")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_twitteruser")) = NTSCStr(myTableOrg.Rows(0).Item("og_twitteruser"))
            If bVariato Then
                myROIn.Item("co_twitteruser") = myTableOrg.Rows(0).Item("og_twitteruser")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_twitterpwd")) = NTSCStr(myTableOrg.Rows(0).Item("og_twitterpwd"))
            If bVariato Then
                myROIn.Item("co_twitterpwd") = myTableOrg.Rows(0).Item("og_twitterpwd")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_skypeuser")) = NTSCStr(myTableOrg.Rows(0).Item("og_skypeuser"))
            If bVariato Then
                myROIn.Item("co_skypeuser") = myTableOrg.Rows(0).Item("og_skypeuser")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_skypepwd")) = NTSCStr(myTableOrg.Rows(0).Item("og_skypepwd"))
            If bVariato Then
                myROIn.Item("co_skypepwd") = myTableOrg.Rows(0).Item("og_skypepwd")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_telefpers")) = NTSCStr(myTableOrg.Rows(0).Item("og_telefpers"))
            ' The remaining columns down to co_referente follow the same rule; adding a column to
            ' the sync means adding a block here and the matching block in
            ' AggiornaOrganizzazioniDaContatto.
            If bVariato Then
                myROIn.Item("co_telefpers") = myTableOrg.Rows(0).Item("og_telefpers")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_faxpers")) = NTSCStr(myTableOrg.Rows(0).Item("og_faxpers"))
            If bVariato Then
                myROIn.Item("co_faxpers") = myTableOrg.Rows(0).Item("og_faxpers")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_emailpers")) = NTSCStr(myTableOrg.Rows(0).Item("og_emailpers"))
            If bVariato Then
                myROIn.Item("co_emailpers") = myTableOrg.Rows(0).Item("og_emailpers")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_cellpers")) = NTSCStr(myTableOrg.Rows(0).Item("og_cellpers"))
            If bVariato Then
                myROIn.Item("co_cellpers") = myTableOrg.Rows(0).Item("og_cellpers")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_codstco")) = NTSCStr(myTableOrg.Rows(0).Item("og_codstco"))
            If bVariato Then
                myROIn.Item("co_codstco") = myTableOrg.Rows(0).Item("og_codstco")
            End If
            '----------------------------------------------
            bVariato = Not NTSCStr(myROIn.Item("co_referente")) = NTSCStr(myTableOrg.Rows(0).Item("og_referente"))
            If bVariato Then
                myROIn.Item("co_referente") = myTableOrg.Rows(0).Item("og_referente")
            End If
            '----------------------------------------------
            If Not myROIn.RowState = DataRowState.Unchanged Then
                ' Reached only when at least one assignment above happened. It writes the CONTATTI
                ' table back through cnDB together with the strings BSLBMENU, contatti and a
                ' translated Contatti label.
                ScriviTabellaSemplice(strDitta, _
                                      "CONTATTI", _
                                      dtsContatti.Tables("CONTATTI"), _
                                      "BSLBMENU", _
                                      "contatti", _
                                      oApp.Tr(Me, 131701729618262573, "Contatti"), _
                                      cnDB)
                ' Runs on the same connection while the transaction is still open, so the
                ' contact's new values reach every organization sharing this og_contatto, the
                ' source one included, and a failure there also rolls back the contact write. When
                ' the contact was unchanged this whole step is skipped, so no og_codlead = -1 rows
                ' are deleted in that case.
                AggiornaOrganizzazioniDaContatto(NTSCInt(myTableOrg.Rows(0).Item("og_contatto")), cnDB)
            End If
            '----------------------------------------------
            myROIn = Nothing

            '----------------------------------------------
            ChiudiTrans()
            '-----------------------
            cnDB.Close()
            '-----------------------
            Return True
            '-----------------------
        Catch ex As Exception
            '-----------------------
            If IsInTrans Then
                '-----------------------
                AnnullaTrans()
                '-----------------------
            End If
            '-----------------------
            If Not cnDB Is Nothing Then cnDB.Close()
            '-----------------------
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
            '-----------------------
        End Try
    End Function

    ''' <summary>
    ''' Copies the contact's fields onto each organization row whose og_contatto is lContatto and
    ''' saves them with oApp.Ditta as the company argument. It uses the caller's connection and
    ''' neither opens nor ends a transaction nor closes the connection, leaving all three to the
    ''' caller. Errors are only wrapped in NTSException here, so any rollback happens in the
    ''' caller's Catch. It returns True on success.
    ''' </summary>
    Public Overridable Function AggiornaOrganizzazioniDaContatto(ByVal lContatto As Integer, _
                                                                 ByVal dbConn As DbConnection) As Boolean
        Dim strSQL As String = ""
        Try
            '-----------------------------------------------------------
            'elimino organizzazioni associate al contatto ma fittizie rispetto a lead: siccome 
            'sto facendo un AggiornaOrganizzazioniDaContatto per me conta se è legato a contatto
            'indipendentemente dal lead...
            EliminaOrganizzazioniLeadFittizio(lContatto, dbConn)

            '------------------------------------------------------------
            dim myTableContatti As DataTable
            dim myTableOrganig As datatable

            '------------------------------------------------------------
            strSQL = "SELECT * FROM contatti WHERE co_progr = " & lContatto
            ' Both reads use dbConn, so they see the rows as left by the delete above and by any
            ' uncommitted contact write of the caller on that connection. The contact must exist:
            ' myTableContatti.Rows(0) is read for every field and throws when the result is empty.
            myTableContatti = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, dbConn)
            '------------------------------------------------------------
            strSQL = "SELECT * FROM organig WHERE og_contatto = " & lContatto
            ' Organizations are read after the delete, so the rows removed there are neither
            ' updated nor written back. An empty result is allowed: the loop does nothing.
            myTableOrganig = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, dbConn)
            '-----------------------------------------------------------
            dim myROIn as DataRow
            '------------------------------------------------------------
            Dim bVariato As Boolean
            Dim bChanged As Boolean
            '------------------------------------------------------------
            For Each myROIn In myTableOrganig.Rows
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_descont")) <> NTSCStr(myTableContatti.Rows(0).Item("co_descont"))
                ' This is the same compare-then-assign rule as in the contact update, applied in
                ' the opposite direction; rows that already match stay Unchanged.
                If bVariato Then
                    myROIn.Item("og_descont") = myTableContatti.Rows(0).Item("co_descont")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_descont2")) <> NTSCStr(myTableContatti.Rows(0).Item("co_descont2"))
                If bVariato Then
                    myROIn.Item("og_descont2") = myTableContatti.Rows(0).Item("co_descont2")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_titolo")) <> NTSCStr(myTableContatti.Rows(0).Item("co_titolo"))
                If bVariato Then
                    myROIn.Item("og_titolo") = myTableContatti.Rows(0).Item("co_titolo")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_indir")) <> NTSCStr(myTableContatti.Rows(0).Item("co_indir"))
                If bVariato Then
                    myROIn.Item("og_indir") = myTableContatti.Rows(0).Item("co_indir")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_cap")) <> NTSCStr(myTableContatti.Rows(0).Item("co_cap"))
                If bVariato Then
                    myROIn.Item("og_cap") = myTableContatti.Rows(0).Item("co_cap")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_citta")) <> NTSCStr(myTableContatti.Rows(0).Item("co_citta"))
                If bVariato Then
                    myROIn.Item("og_citta") = myTableContatti.Rows(0).Item("co_citta")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_prov")) <> NTSCStr(myTableContatti.Rows(0).Item("co_prov"))
                If bVariato Then
                    myROIn.Item("og_prov") = myTableContatti.Rows(0).Item("co_prov")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_stato")) <> NTSCStr(myTableContatti.Rows(0).Item("co_stato"))
                If bVariato Then
                    myROIn.Item("og_stato") = myTableContatti.Rows(0).Item("co_stato")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_datnasc")) <> NTSCStr(myTableContatti.Rows(0).Item("co_datnasc"))
                If bVariato Then
                    myROIn.Item("og_datnasc") = myTableContatti.Rows(0).Item("co_datnasc")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_sesso")) <> NTSCStr(myTableContatti.Rows(0).Item("co_sesso"))
                If bVariato Then
                    myROIn.Item("og_sesso") = myTableContatti.Rows(0).Item("co_sesso")
                End If
                '-------------------------------------------------
                bVariato = NTSCInt(myROIn.Item("og_codlead")) = 0 _
                            And _
                            NTSCInt(myROIn.Item("og_conto")) = 0
                ' Here og_codlead and og_conto go through NTSCInt before being compared with 0,
                ' and the test runs per organization row, so under one contact some rows may take
                ' co_coperat and others not. Example: rows (codlead 0, conto 0) and (codlead 0,
                ' conto 5) lead to only the first getting the operator. A lone surviving
                ' og_codlead = -1 row never gets it either, since -1 is not 0.
                If bVariato Then
                    '--------------------------
                    bChanged = NTSCStr(myROIn.Item("og_coperat")) <> NTSCStr(myTableContatti.Rows(0).Item("co_coperat"))
                    If bChanged Then
                        myROIn.Item("og_coperat") = myTableContatti.Rows(0).Item("co_coperat")
                    End If
                    '--------------------------
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_fbuser")) <> NTSCStr(myTableContatti.Rows(0).Item("co_fbuser"))
                If bVariato Then
                    myROIn.Item("og_fbuser") = myTableContatti.Rows(0).Item("co_fbuser")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_fbpwd")) <> NTSCStr(myTableContatti.Rows(0).Item("co_fbpwd"))
                If bVariato Then
                    myROIn.Item("og_fbpwd") = myTableContatti.Rows(0).Item("co_fbpwd")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_twitteruser")) <> NTSCStr(myTableContatti.Rows(0).Item("co_twitteruser"))
                If bVariato Then
                    myROIn.Item("og_twitteruser") = myTableContatti.Rows(0).Item("co_twitteruser")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_twitterpwd")) <> NTSCStr(myTableContatti.Rows(0).Item("co_twitterpwd"))
                If bVariato Then
                    myROIn.Item("og_twitterpwd") = myTableContatti.Rows(0).Item("co_twitterpwd")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_skypeuser")) <> NTSCStr(myTableContatti.Rows(0).Item("co_skypeuser"))
                If bVariato Then
                    myROIn.Item("og_skypeuser") = myTableContatti.Rows(0).Item("co_skypeuser")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_skypepwd")) <> NTSCStr(myTableContatti.Rows(0).Item("co_skypepwd"))
                If bVariato Then
                    myROIn.Item("og_skypepwd") = myTableContatti.Rows(0).Item("co_skypepwd")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_telefpers")) <> NTSCStr(myTableContatti.Rows(0).Item("co_telefpers"))
                If bVariato Then
                    myROIn.Item("og_telefpers") = myTableContatti.Rows(0).Item("co_telefpers")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_faxpers")) <> NTSCStr(myTableContatti.Rows(0).Item("co_faxpers"))
                If bVariato Then
                    myROIn.Item("og_faxpers") = myTableContatti.Rows(0).Item("co_faxpers")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_emailpers")) <> NTSCStr(myTableContatti.Rows(0).Item("co_emailpers"))
                If bVariato Then
                    myROIn.Item("og_emailpers") = myTableContatti.Rows(0).Item("co_emailpers")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_cellpers")) <> NTSCStr(myTableContatti.Rows(0).Item("co_cellpers"))
                If bVariato Then
                    myROIn.Item("og_cellpers") = myTableContatti.Rows(0).Item("co_cellpers")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_codstco")) <> NTSCStr(myTableContatti.Rows(0).Item("co_codstco"))
                If bVariato Then
                    myROIn.Item("og_codstco") = myTableContatti.Rows(0).Item("co_codstco")
                End If
                '-------------------------------------------------
                bVariato = NTSCStr(myROIn.Item("og_referente")) <> NTSCStr(myTableContatti.Rows(0).Item("co_referente"))
                If bVariato Then
                    myROIn.Item("og_referente") = myTableContatti.Rows(0).Item("co_referente")
                End If
                '-------------------------------------------------
            Next
            '-----------------------------------------------------------
            ScriviTabellaSemplice(oApp.Ditta, _
                                  "ORGANIG", _
                                  myTableOrganig, "BSLBMENU", "organig", _
                                  oApp.Tr(Me, 131701736888853473, "Organizzazione"), _
                                  dbConn)
            '-----------------------------------------------------------
            return True
            '-----------------------------------------------------------
        Catch ex As Exception
            '------------------------------------------------------------
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
            '------------------------------------------------------------
        End Try
    End Function

        ''' <summary>
        ''' Deletes this contact's organization rows with og_codlead = -1, but only in a codditt
        ''' where the contact has more than one organization row. Example: contact 42 with rows
        ''' codlead -1 and codlead 7 in the same codditt gives a count of 2 &gt; 1, so the -1 row is
        ''' removed. A contact whose only row in a codditt is a -1 row keeps it. It returns True on
        ''' success and wraps errors in NTSException.
        ''' </summary>
        Public Overridable Function EliminaOrganizzazioniLeadFittizio(ByVal lContatto As Integer, _
                                                                      ByVal dbConn As DbConnection) As Boolean
            Dim strSQL As String = ""
            Try
                '-----------------------------------------------------------
                strSQL = "DELETE FROM organig " & _
                        " WHERE og_contatto = " & lContatto & _
                        "   AND og_codlead = -1 " & _
                        "   AND 1 < (SELECT COUNT(codditt) FROM organig AS o2 " & _
                        "             WHERE o2.codditt = organig.codditt " & _
                        "               AND o2.og_contatto = organig.og_contatto) "
                ' The subquery counts every row with the same codditt and og_contatto, the tested
                ' row included, so 1 < COUNT means at least one other row exists for that contact
                ' there. The omitted second argument keeps Execute's default, and dbConn makes the
                ' delete run on the caller's connection.
                Execute(strSQL, , dbConn)
                '------------------------------------------------------------
                Return True
                '-----------------------------------------------------------
            Catch ex As Exception
                '------------------------------------------------------------
                Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
                '------------------------------------------------------------
            End Try
        End Function

    ''' <summary>
    ''' Returns through dttOut every organization row whose og_contatto is lContatto, including any
    ''' og_codlead = -1 rows, since nothing is deleted or filtered here. Unlike the other methods it
    ''' takes no connection and calls OpenRecordset with the SQL text alone. It either returns True
    ''' or throws NTSException.
    ''' </summary>
    Public Overridable Function RitornaOrganizzazioniCollegateAContatto(ByVal lContatto As Integer, _
                                                                        ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            '-----------------------------------------------------------
            strSQL = "SELECT * FROM organig " & _
                      " WHERE og_contatto = " & lContatto
            ' dttOut is replaced by the newly read table; any table the caller passed in is not
            ' read.
            dttOut = OpenRecordset(strSQL)
            '------------------------------------------------------------
            Return True
            '-----------------------------------------------------------
        Catch ex As Exception
            '------------------------------------------------------------
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
            '------------------------------------------------------------
        End Try
    End Function


End Class
