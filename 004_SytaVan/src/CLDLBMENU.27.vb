' Provides database queries and updates for several checks: whether a series code may be used,
' globally or at one stab code, whether a stab code has a reoffconf row, and maintenance of the
' link between organig rows and contatti rows. Each method builds a SQL string, runs it through
' OpenRecordset or Execute, and wraps any failure in an NTSException built by GestError together
' with that SQL. Callers can check for organig rows that are orphaned or point to missing
' contacts, clear links, search contacts by name, and call CreaNuovoContatto to turn an organig
' row into a linked contact. CreaNuovoContatto gets its new number from RitornaNumeratoreContatti
' on the same open connection.
Imports SytaVan.CLN__STD
Imports System.Data.SqlClient
Imports SytaVan.CLN__DIAGN
Imports SytaVan.CLD_LBMENU
Imports System.Net.Mail

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Returns False when strSerie is already bound to a stab code that has a reoffconf row for the
    ''' same codditt. This covers two cases: it is that stab's tb_seriedef, or it is an rc_serie of
    ''' repcrkconf reached through tabrepc and tabrere to such a stab. It returns True only when
    ''' neither query finds a row.
    ''' </summary>
    Public Overridable Function GPVSerieAmmessaServer(strDitta As String, strSerie As String) As Boolean
        Dim sSQL As String = ""

        Try
            sSQL = "SELECT tb_seriedef FROM tabstab " _
                 & " INNER JOIN reoffconf ON tabstab.codditt = reoffconf.codditt AND rc_codstab = tb_codstab " _
                 & " WHERE tabstab.codditt = " & CStrSQL(strDitta) _
                 & " AND tb_seriedef = " & CStrSQL(strSerie)
            ' Any hit on a stab's default series ends the check at once, so the second, heavier
            ' join runs only when this one finds nothing.
            If OpenRecordset(sSQL).Rows.Count > 0 Then Return False

            sSQL = "SELECT rc_serie FROM repcrkconf " _
                 & " INNER JOIN tabrepc ON repcrkconf.codditt = tabrepc.codditt AND rc_codrepc = tabrepc.tb_codrepc " _
                 & " INNER JOIN tabrere ON repcrkconf.codditt = tabrere.codditt AND tabrere.tb_codrere = tabrepc.tb_codrere " _
                 & " INNER JOIN reoffconf ON repcrkconf.codditt = reoffconf.codditt AND reoffconf.rc_codstab = tb_codstab " _
                 & " WHERE repcrkconf.codditt = " & CStrSQL(strDitta) _
                 & " AND rc_serie = " & CStrSQL(strSerie)
            If OpenRecordset(sSQL).Rows.Count > 0 Then Return False

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Works in the opposite direction from GPVSerieAmmessaServer. It returns True when strSerie
    ''' belongs to the given stab code lNegozio, either as its tb_seriedef or as an rc_serie linked
    ''' to it through tabrepc and tabrere, and False when neither query matches.
    ''' </summary>
    Public Overridable Function GPVSerieAmmessaNegozio(strDitta As String, strSerie As String, lNegozio As Integer) As Boolean
        Dim sSQL As String = ""

        Try
            sSQL = "SELECT tb_seriedef FROM tabstab " _
                 & " WHERE codditt = " & CStrSQL(strDitta) _
                 & " AND tb_codstab = " & CStr(lNegozio) _
                 & " AND tb_seriedef = " & CStrSQL(strSerie)
            If OpenRecordset(sSQL).Rows.Count > 0 Then Return True

            sSQL = "SELECT rc_serie FROM repcrkconf " _
                 & " INNER JOIN tabrepc ON repcrkconf.codditt = tabrepc.codditt AND rc_codrepc = tabrepc.tb_codrepc " _
                 & " INNER JOIN tabrere ON repcrkconf.codditt = tabrere.codditt AND tabrere.tb_codrere = tabrepc.tb_codrere " _
                 & " WHERE repcrkconf.codditt = " & CStrSQL(strDitta) _
                 & " AND tb_codstab = " & CStr(lNegozio) _
                 & " AND rc_serie = " & CStrSQL(strSerie)
            If OpenRecordset(sSQL).Rows.Count > 0 Then Return True

            Return False
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Reports through strTipo whether lCodStab has a reoffconf row for the company. The result is
    ''' "C" when at least one row exists and "S" when none does; for example, a stab with no
    ''' reoffconf row yields "S". The return value is True whenever no exception occurs, so callers
    ''' should read strTipo and not the return value.
    ''' </summary>
    Public Overridable Function GPVCheckNegozioDisconnesso(strDitta As String, _
                                                           lCodStab As Integer, _
                                                           ByRef strTipo As String) As Boolean
        Dim sSQL As String = ""

        Try
            sSQL = "SELECT rc_codstab FROM reoffconf " _
                 & " WHERE codditt = " & CStrSQL(strDitta) _
                 & " AND rc_codstab = " & lCodStab
            If OpenRecordset(sSQL).Rows.Count = 0 Then
                strTipo = "S"
            Else
                strTipo = "C"
            End If
            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CaricaOrganizzazioni(ByRef dttOut As DataTable) As Boolean
        Dim sSQL As String = ""

        Try
            ' Reads every organig row with no codditt filter, so rows of all companies come back
            ' in dttOut.
            sSQL = "SELECT * FROM organig "

            dttOut = OpenRecordset(sSQL)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function VerificaPresenzaOrganizzazioni() As Boolean
        Dim sSQL As String = ""

        Try
            ' TOP 1 keeps this an existence test: at most one row is read, and the count is then
            ' either 0 or 1.
            sSQL = "SELECT TOP 1 * FROM organig"

            Return OpenRecordset(sSQL).Rows.Count > 0
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function VerificaPresenzaContatti() As Boolean
        Dim sSQL As String = ""

        Try
            sSQL = "SELECT TOP 1 * FROM contatti"

            Return OpenRecordset(sSQL).Rows.Count > 0
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function RitornaOrganizzazioniOrfane(ByRef dttOut As DataTable) As Boolean
        Dim sSQL As String = ""

        Try
            ' An og_contatto of 0 marks an organization with no linked contact;
            ' AzzeraContattiSuOrganizzazioni sets this same value.
            sSQL = "SELECT * FROM organig " _
                 & " WHERE og_contatto = 0"

            dttOut = OpenRecordset(sSQL)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function RitornaOrganizzazioniCollegamentiInesistenti(ByRef dttOut As DataTable) As Boolean
        Dim sSQL As String = ""

        Try
            ' Selects organig rows whose og_contatto matches no co_progr in contatti. Rows with
            ' og_contatto = 0 are included too, unless some contact has co_progr 0.
            sSQL = "SELECT * FROM organig " _
                 & " WHERE NOT EXISTS (SELECT co_progr FROM contatti WHERE co_progr = og_contatto)"

            dttOut = OpenRecordset(sSQL)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function AzzeraContattiSuOrganizzazioni() As Boolean
        Dim sSQL As String = ""

        Try
            ' No WHERE clause: every organig row of every company loses its contact link in one
            ' statement.
            sSQL = "UPDATE organig SET og_contatto = 0"

            Execute(sSQL)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The inputs are trimmed, and the filter depends on which of them are empty. Both empty
    ''' returns every contact. One empty matches the other value against either co_descont or
    ''' co_descont2.
    ''' </summary>
    Public Overridable Function CercaContattiPerNomeCognome(strCognome As String, _
                                                            strNome As String, _
                                                            ByRef dttOut As DataTable) As Boolean
        Dim sSQL As String = ""

        Try
            strCognome = strCognome.Trim
            strNome = strNome.Trim

            If strCognome = "" And strNome = "" Then

                sSQL = "SELECT * FROM contatti"
            Else
                If strCognome = "" Then

                    sSQL = "SELECT * FROM contatti " _
                         & " WHERE " & CStrSQL(strNome) & " IN (co_descont, co_descont2)"
                Else
                    If strNome = "" Then

                        sSQL = "SELECT * FROM contatti " _
                             & " WHERE " & CStrSQL(strCognome) & " IN (co_descont, co_descont2)"
                    Else
                        ' With both values given, each column must equal one of the two values, so
                        ' the order does not matter. For example, surname "A" and name "B" match a
                        ' row with co_descont "B" and co_descont2 "A", and also a row where both
                        ' columns are "A".
                        sSQL = "SELECT * FROM contatti " _
                             & " WHERE co_descont IN (" & CStrSQL(strCognome) & ", " & CStrSQL(strNome) & ") " _
                             & "   AND co_descont2 IN " _
                             & " (" & CStrSQL(strCognome) & ", " & CStrSQL(strNome) & ")"
                    End If
                End If
            End If

            dttOut = OpenRecordset(sSQL)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaContattiPerNomeCognomeEsatto(strCognome As String, _
                                            strNome As String, _
                                            ByRef dttOut As DataTable) As Boolean
        Dim sSQL As String = ""

        Try
            strCognome = strCognome.Trim
            strNome = strNome.Trim

            ' Unlike CercaContattiPerNomeCognome, empty inputs get no special case: the same two
            ' IN conditions are always applied.
            sSQL = "SELECT * FROM contatti " _
                 & " WHERE co_descont IN (" & CStrSQL(strCognome) & ", " & CStrSQL(strNome) & ") " _
                 & "   AND co_descont2 IN " _
                 & " (" & CStrSQL(strCognome) & ", " & CStrSQL(strNome) & ")"

            dttOut = OpenRecordset(sSQL)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Copies the personal fields of an organig row into a new contatti row and relinks the organig
    ''' row to it. The whole operation runs in one transaction on a connection opened here, and the
    ''' method returns the new co_progr.
    ''' </summary>
    Public Overridable Function CreaNuovoContatto(dtrOrganig As DataRow) As Integer
        ' Starts as Nothing so the Catch block can tell whether a connection was opened before it
        ' closes one.
        Dim cnLocal As Common.DbConnection = Nothing
        Dim lProgr As Integer
        Dim sSQL As String = ""
        Dim dttDest As DataTable
        Dim dtrNew As DataRow
        Dim dttWork As DataTable

        Try
            cnLocal = ApriDB()

            ApriTrans(cnLocal)

            ' The number is read on cnLocal after the transaction has begun, so the query runs on
            ' the same connection as the inserts that follow.
            lProgr = RitornaNumeratoreContatti(cnLocal)

            dttDest = Nothing
            ' Loads an empty CONTATTI table shape into dttDest. SetTableDefaultValueFromDB then
            ' fills in default column values, so fields not copied below still get values before
            ' the write.
            GetTableStructure("CONTATTI", False, dttDest, cnLocal)

            SetTableDefaultValueFromDB("CONTATTI", "Tab1", dttDest.DataSet)

            With dtrOrganig
                ' Each og_ column is copied into the co_ column of the same suffix. Adding a field
                ' to either table means adding its mapping here.
                dtrNew = dttDest.Rows.Add()

                dtrNew("co_progr") = lProgr

                dtrNew("co_descont") = .Item("og_descont")
                dtrNew("co_descont2") = .Item("og_descont2")
                dtrNew("co_titolo") = .Item("og_titolo")
                dtrNew("co_indir") = .Item("og_indir")
                dtrNew("co_cap") = .Item("og_cap")
                dtrNew("co_citta") = .Item("og_citta")
                dtrNew("co_prov") = .Item("og_prov")
                dtrNew("co_stato") = .Item("og_stato")
                dtrNew("co_datnasc") = .Item("og_datnasc")
                dtrNew("co_sesso") = .Item("og_sesso")

                dtrNew("co_coperat") = .Item("og_coperat")

                dtrNew("co_fbuser") = .Item("og_fbuser")
                dtrNew("co_fbpwd") = .Item("og_fbpwd")

                dtrNew("co_twitteruser") = .Item("og_twitteruser")
                dtrNew("co_twitterpwd") = .Item("og_twitterpwd")

                dtrNew("co_skypeuser") = .Item("og_skypeuser")
                dtrNew("co_skypepwd") = .Item("og_skypepwd")

                dtrNew("co_telefpers") = .Item("og_telefpers")
                dtrNew("co_faxpers") = .Item("og_faxpers")
                dtrNew("co_emailpers") = .Item("og_emailpers")
                dtrNew("co_cellpers") = .Item("og_cellpers")

                dtrNew("co_codstco") = .Item("og_codstco")
                dtrNew("co_referente") = .Item("og_referente")

                'aggiorno tutto
                ScriviTabellaSemplice(NTSCStr(.Item("codditt")), "CONTATTI", dttDest, _
                                      "BSLBMENU", "contatti", oApp.Tr(Me, 131701718851682945, "Contatti"), cnLocal)

                'sposto il collegamento all'organizzazione
                sSQL = "SELECT codditt, og_progr, og_contatto FROM organig " _
                     & " WHERE codditt = " & CStrSQL(.Item("codditt")) _
                     & "   AND og_progr = " & NTSCInt(.Item("og_progr"))

                ' The organig row is read again on cnLocal by codditt and og_progr and updated
                ' through ScriviTabellaSemplice, not changed in dtrOrganig. If the row is not
                ' found, Rows(0) throws, which rolls back the new contact as well.
                dttWork = OpenRecordset(sSQL, , cnLocal)
                dttWork.Rows(0).Item("og_contatto") = lProgr

                ScriviTabellaSemplice(NTSCStr(.Item("codditt")), "ORGANIG", dttWork, _
                                      "BSLBMENU", "organig", oApp.Tr(Me, 131701720081653563, "Organizzazione"), cnLocal)
            End With

            ' The connection is closed here on success. On failure, the transaction is rolled back,
            ' the connection is closed and the exception is rethrown.
            ChiudiTrans()

            ' Reached only after ChiudiTrans, so both writes are already committed when lProgr is
            ' returned below.
            cnLocal.Close()
        Catch Err As Exception
            ' Rolls back only if a transaction is still open, for example when ApriDB itself
            ' failed and no transaction was started.
            If IsInTrans Then AnnullaTrans()
            If cnLocal IsNot Nothing Then cnLocal.Close()

            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
        Return lProgr
    End Function

    ''' <summary>
    ''' Gives the next contact number as the current highest co_progr plus one, across all companies
    ''' since there is no codditt filter. For example, a maximum of 41 gives 42.
    ''' </summary>
    Public Overridable Function RitornaNumeratoreContatti(dbConn As Common.DbConnection) As Integer
        Dim dttTemp As New DataTable
        Dim sSQL As String = ""
        Dim lProgr As Integer = 1

        Try
            sSQL = "SELECT MAX(co_progr) AS NUM FROM contatti"

            dttTemp = OpenRecordset(sSQL, , dbConn)
            ' MAX always returns one row, so this branch always runs. The initial value of 1 is
            ' therefore replaced by whatever NTSCInt returns for NULL plus one when contatti is
            ' empty.
            If dttTemp.Rows.Count > 0 Then
                lProgr = NTSCInt(dttTemp.Rows(0).Item("NUM")) + 1
            End If
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, sSQL, oApp.InfoError))
        End Try
        Return lProgr
    End Function

End Class
