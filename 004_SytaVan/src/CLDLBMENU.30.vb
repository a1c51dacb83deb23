' Reads and writes several company tables through the inherited OpenRecordset and Execute helpers,
' building each SQL statement as concatenated text. Its methods do these jobs: they move
' per-operator mail settings from organig into emailconf and then clear them; they save a numbered
' activity or a pair of user relations inside a transaction; they create a placeholder lead; and
' they load promotions. WherePromozione appends promotion filters to a shared SQL string, which
' lets two promotions be checked for shared articles. SvuotaConfigurazionePostaSuOrganig nulls the
' very columns that RitornaConfigurazioniPostaOrganig filters on and
' AggiungiConfigurazioneEmailDaOrganig copies, so any copy into emailconf must run before it.
' Every method reports a failure by throwing NTSException, built by GestError with the SQL text
' that failed.
Imports System.Data.Common
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Fills dttOut with the organig rows of company strDitta whose og_progr equals lOrganig, read
    ''' through the DBAZI database type. Finding no row still returns True with an empty table.
    ''' </summary>
    Public Overridable Function RitornaOrganizzazioneDaProgressivo(ByVal strDitta As String, ByVal lOrganig As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * " & _
                       "FROM organig " & _
                       " WHERE codditt = " & CStrSQL(strDitta) & _
                       "   AND og_progr = " & lOrganig
            dttOut = OpenRecordset(strSQL, DBTIPO.DBAZI)

            Return True

        Catch er As Exception
            ' Errors are never turned into False: the exception and the SQL text go through
            ' GestError and are rethrown as NTSException, and every method in this class follows
            ' the same pattern.
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' True when emailconf already holds at least one row; TOP 1 keeps the read to a single row,
    ''' since only existence matters. No database type is passed, so OpenRecordset's default
    ''' applies.
    ''' </summary>
    Public Overridable Function VerificaDatiTrasferiti() As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT TOP 1 * " & _
                        "FROM emailconf "

            Return OpenRecordset(strSQL).Rows.Count > 0
        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Returns organig rows that have a mail address and at least one of the two server names
    ''' (og_nomeserv or og_nomeservu). Rows with a server but no address, or with no server at all,
    ''' are left out.
    ''' </summary>
    Public Overridable Function RitornaConfigurazioniPostaOrganig() As DataTable
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * " & _
                       "FROM organig " & _
                       " WHERE (og_nomeserv IS NOT NULL OR og_nomeservu IS NOT NULL) AND og_email IS NOT NULL "
            Return OpenRecordset(strSQL)

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Copies the mail settings of one organig row into emailconf, keyed by operator code and
    ''' address.
    ''' </summary>
    Public Overridable Function AggiungiConfigurazioneEmailDaOrganig(ByVal dtrOrganig As DataRow) As Boolean
        Dim strSQL As String = ""

        With dtrOrganig

            Try
                ' Duplicate guard: if emailconf already has this em_user and em_email pair,
                ' nothing is inserted and True is still returned, so repeated calls for the same
                ' row leave a single record.
                strSQL = "SELECT * " & _
                            "FROM emailconf " & _
                           " WHERE em_user = " & CStrSQL(.Item("og_coperat")) & _
                           "   AND em_email = " & CStrSQL(.Item("og_email"))
                If OpenRecordset(strSQL).Rows.Count > 0 Then
                    Return True
                End If


                ' Each og_ value fills the em_ column in the same position of the column list.
                ' Ports pass through NTSCInt, og_ultaggmail passes through NTSCDate and CDataSQL,
                ' and the rest are quoted as strings. A new column needs matching edits in both
                ' lists.
                strSQL = "INSERT INTO emailconf " & _
                            "(em_user, em_email, em_exchuser, em_pwdmail, em_authsecure, em_useimap, em_nomeserv, em_portaserv," & _
                           "                        em_securec, em_configu, em_nomeservu, em_portaservu, em_securecu, em_exchuseru, em_pwdmailu, em_ultaggmail," & _
                           "                        em_firmamail)" & _
                           "  VALUES (" & CStrSQL(.Item("og_coperat")) & _
                           "," & CStrSQL(.Item("og_email")) & _
                           "," & CStrSQL(.Item("og_exchuser")) & _
                           "," & CStrSQL(.Item("og_pwdmail")) & _
                           "," & CStrSQL(.Item("og_authsecure")) & _
                           "," & CStrSQL(.Item("og_useimap")) & _
                           "," & CStrSQL(.Item("og_nomeserv")) & _
                           "," & NTSCInt(.Item("og_portaserv")) & _
                           ", " & CStrSQL(.Item("og_securec")) & _
                           "," & CStrSQL(.Item("og_configu")) & _
                           ", " & CStrSQL(.Item("og_nomeservu")) & _
                           ", " & NTSCInt(.Item("og_portaservu")) & _
                           ", " & CStrSQL(.Item("og_securecu")) & _
                           ", " & CStrSQL(.Item("og_exchuseru")) & _
                           ", " & CStrSQL(.Item("og_pwdmailu")) & _
                           ", " & CDataSQL(NTSCDate(.Item("og_ultaggmail"))) & _
                           ", " & CStrSQL(.Item("og_firmamail")) & ")"

                Execute(strSQL)

                Return True

            Catch er As Exception
                Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

            End Try

        End With
    End Function

    ''' <summary>
    ''' Clears mail configuration on every organig row, because the UPDATE has no WHERE. Server
    ''' names, credentials, signature and update date become NULL, ports become 0, and secure and
    ''' IMAP flags become 'N'. og_email and og_coperat stay, but both server names are now NULL, so
    ''' RitornaConfigurazioniPostaOrganig afterwards returns nothing.
    ''' </summary>
    Public Overridable Function SvuotaConfigurazionePostaSuOrganig() As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "UPDATE organig SET og_nomeserv = NULL, " & _
                            "                   og_portaserv = 0, " & _
                            "                   og_nomeservu = NULL, " & _
                            "                   og_portaservu = 0, " & _
                            "                    og_pwdmail = NULL, " & _
                            "                   og_securec = 'N', " & _
                            "                   og_ultaggmail = NULL, " & _
                            "                   og_securecu = 'N', " & _
                            "                   og_firmamail = NULL, " & _
                            "                   og_exchuser = NULL, " & _
                            "                   og_configu = NULL, " & _
                            "                   og_exchuseru = NULL, " & _
                            "                   og_pwdmailu = NULL, " & _
                            "                   og_authsecure = NULL, " & _
                            "                   og_useimap = 'N'"

            Execute(strSQL)

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Removes the AUTHSECURE, AUTH, LOG and PWD properties under OPZIONIUT for the two listed
    ''' rp_liv1 keys in REGPROP, on the DBPRC database type. Deleting zero rows is not an error.
    ''' </summary>
    Public Overridable Function CancellaOpzioniRegistroConfigurazionePosta() As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "DELETE FROM REGPROP  WHERE rp_liv1 IN ('BSEMGMAI', 'BSXXWMAI') " & _
                         "   AND rp_liv2 = 'OPZIONIUT' " & _
                         "   AND rp_nomprop IN ('AUTHSECURE', 'AUTH', 'LOG', 'PWD') "
            Execute(strSQL, DBTIPO.DBPRC)

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Returns tb_codtaco of the company's activity type flagged as default for the given kind, or
    ''' 0 when none is flagged.
    ''' </summary>
    Public Overridable Function RitornaTipoAttivitaDefault(ByVal strDitta As String, ByVal strTipoAttivita As String) As Integer
        Dim dtbRecord As New DataTable
        Dim strSQL As String = ""

        Try
            ' The column name is assembled from the argument: passing "xyz" filters on tb_defxyz =
            ' 'S'. So strTipoAttivita must be a column suffix that exists in tabtaco, or the query
            ' fails and NTSException is thrown.
            strSQL = "SELECT tb_codtaco FROM tabtaco " & _
                       " WHERE codditt = " & CStrSQL(strDitta) & _
                       "   AND tb_def" & strTipoAttivita & " = 'S'"
            dtbRecord = OpenRecordset(strSQL)

            ' If several rows are flagged, the first one returned wins; no ORDER BY fixes which.
            If dtbRecord.Rows.Count > 0 Then
                Return NTSCInt(dtbRecord.Rows(0).Item("tb_codtaco"))
            End If

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try

        ' Reached only when no row matched, since errors are rethrown rather than falling through.
        Return 0
    End Function

    ''' <summary>
    ''' Saves the activity in the first row of dttCract to cract, plus a matching cractopp row, as
    ''' one transaction on a dedicated DBAZI connection.
    ''' </summary>
    Public Overridable Function SalvaNuovaAttivita(ByVal dttCract As DataTable) As Boolean
        Dim dbc As DbConnection = Nothing
        Dim lProgressivo As Integer
        Dim strSQL As String = ""

        Try
            dbc = ApriDB(DBTIPO.DBAZI)
            ApriTrans(dbc)

            ' LegNuma reads the next value of numbering series "C7" for the row's company, and
            ' AggNuma stores it. Both run on dbc inside the transaction, so the number is reserved
            ' together with the inserts and rolls back with them. The value returned by AggNuma
            ' becomes the key.
            lProgressivo = LegNuma(NTSCStr(dttCract.Rows(0).Item("codditt")), "C7", " ", 0, True, dbc)
            lProgressivo = AggNuma(NTSCStr(dttCract.Rows(0).Item("codditt")), "C7", " ", 0, lProgressivo, True, False, "", dbc)
            ' The key is written back into the caller's table before the INSERT is built, so
            ' GetQueryInsertValue includes it and the caller can read the assigned code
            ' afterwards.
            dttCract.Rows(0).Item("ca_codcrac") = lProgressivo

            ' Column and value lists come from dttCract's "ca_" columns, so the table must follow
            ' the cract layout.
            strSQL = "INSERT INTO cract " & _
                       GetQueryInsertField(dttCract, "ca_", "") & _
                       " VALUES " & GetQueryInsertValue(dttCract, dttCract.Rows(0), "ca_", "")
            Execute(strSQL, DBTIPO.DBAZI, dbc)

            With dttCract.Rows(0)
                ' The cractopp row reuses the same key and copies operator name, execution date
                ' and time (ca_oraes via NTSCDec and CDblSQL), with status fixed to 'E'.
                strSQL = "INSERT INTO cractopp (cap_codcrac, cap_opcrmincpr, cap_status, cap_dataes, cap_oraes) " & _
                           " VALUES (" & lProgressivo & _
                           ", " & CStrSQL(.Item("ca_opnome")) & _
                           ", 'E', " & CDataSQL(NTSCDate(.Item("ca_dataes"))) & ", " & _
                           "         " & CDblSQL(NTSCDec(.Item("ca_oraes"))) & ")"
                Execute(strSQL, DBTIPO.DBAZI, dbc)
            End With

            ChiudiTrans()
            dbc.Close()

            Return True

        Catch er As Exception
            ' Rollback runs only while a transaction is open, and Close only if the connection was
            ' obtained. If ApriDB itself fails, dbc stays Nothing and only the rethrow happens.
            If IsInTrans Then AnnullaTrans()
            If Not dbc Is Nothing Then dbc.Close()
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Inserts a placeholder lead with code -1 for each tabanaz company lacking one; the NOT EXISTS
    ''' subquery makes repeat calls add nothing for companies already covered. le_ultagg takes the
    ''' server's GetDate().
    ''' </summary>
    Public Overridable Function GeneraLeadFittizio() As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "INSERT INTO leads (codditt, le_codlead, le_descr1, le_ultagg, le_privacy) " & _
                        " SELECT codditt, -1, 'Lead Fittizio', GetDate(), 'S' " & _
                         "  FROM tabanaz " & _
                         " WHERE NOT EXISTS (SELECT leads.codditt" & _
                         " FROM leads" & _
                         "                     WHERE le_codlead = -1" & _
                         "                       AND leads.codditt = tabanaz.codditt)"
            Execute(strSQL)

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    Public Overridable Function TrovaAccessiLeadDaLead(ByVal strDitta As String, ByVal lLead As Integer) As DataTable
        Dim strSQL As String = ""

        Try
            ' Returns the company's acclead rows for lead lLead; the vbTab in the text only acts
            ' as whitespace between tokens.
            strSQL = "SELECT DISTINCT acclead.*" & _
                        " FROM acclead" & vbTab & " WHERE acclead.codditt = " & CStrSQL(strDitta) & _
                        "   AND opcr_codlead = " & lLead
            Return OpenRecordset(strSQL)

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Joins the CRM user's acclead rows to organig rows of the same company and lead, adding
    ''' og_coperat. Operators with an empty code are dropped, and DISTINCT removes repeated join
    ''' results.
    ''' </summary>
    Public Overridable Function TrovaOperatoriGuestDaAccessiLead(ByVal strUtenteCRM As String) As DataTable
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT DISTINCT og_coperat, acclead.*" & _
                        " FROM acclead" & vbTab & " INNER JOIN organig ON organig.codditt = acclead.codditt AND og_codlead = opcr_codlead " & _
                        " WHERE opcr_opnome = " & CStrSQL(strUtenteCRM) & _
                        "   AND og_coperat <> ''"
            Return OpenRecordset(strSQL)

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Links two operators in surelaz. It returns False, writing nothing, unless the DBPRC operat
    ''' query finds exactly two rows whose OpSuTipoUser differs from 'N'. Passing the same name
    ''' twice yields at most one row and so returns False.
    ''' </summary>
    Public Overridable Function CreaRelazione(ByVal strUser1 As String, ByVal strUser2 As String) As Boolean
        Dim dbc As DbConnection = Nothing
        Dim dttSurelaz As New DataTable
        Dim strSQL As String = ""
        Dim lIDRel As Integer = 0

        Try
            strSQL = "SELECT * " & _
                        "FROM operat " & _
                        " WHERE OpNome IN (" & CStrSQL(strUser1) & ", " & CStrSQL(strUser2) & ")" & _
                        "   AND OpSuTipoUser <> 'N'"
            If OpenRecordset(strSQL, DBTIPO.DBPRC).Rows.Count <> 2 Then
                Return False
            End If

            dbc = ApriDB(DBTIPO.DBAZI)
            ApriTrans(dbc)

            ' Only the reverse pair (strUser2, strUser1) is looked up; finding it switches to
            ' reactivation instead of insertion.
            strSQL = "SELECT TOP 1 * " & _
                       "FROM surelaz " & _
                       " WHERE sur_opnome  = " & CStrSQL(strUser2) & _
                       "   AND sur_opnome2 = " & CStrSQL(strUser1)
            If OpenRecordset(strSQL, DBTIPO.DBAZI, dbc).Rows.Count = 0 Then
                ' The next id is the current maximum plus one, read on the transaction's
                ' connection: with a maximum of 7, the new rows get 8 and 9.
                strSQL = "SELECT MAX(sur_relid) AS sur_relid " & _
                           "FROM surelaz"
                dttSurelaz = OpenRecordset(strSQL, DBTIPO.DBAZI, dbc)
                If dttSurelaz.Rows.Count = 0 Then
                    lIDRel = 1
                Else
                    lIDRel = NTSCInt(dttSurelaz.Rows(0).Item("sur_relid")) + 1
                End If

                ' One row per direction, (strUser1, strUser2) with lIDRel and (strUser2, strUser1)
                ' with lIDRel + 1, so each user finds the other as sur_opnome.
                strSQL = "INSERT INTO surelaz (sur_relid, sur_opnome, sur_opnome2) " & _
                            " VALUES (" & lIDRel & _
                            ", " & CStrSQL(strUser1) & _
                            ", " & CStrSQL(strUser2) & ")"
                Execute(strSQL, DBTIPO.DBAZI, dbc)

                strSQL = "INSERT INTO surelaz (sur_relid, sur_opnome, sur_opnome2) " & _
                            " VALUES (" & (lIDRel + 1) & _
                            ", " & CStrSQL(strUser2) & _
                            ", " & CStrSQL(strUser1) & ")"
                Execute(strSQL, DBTIPO.DBAZI, dbc)

            Else
                ' Sets sur_attiva to 'S' on every row whose both name columns are among the two
                ' users, reactivating both directions at once.
                strSQL = "UPDATE surelaz SET sur_attiva = 'S'" & _
                            " WHERE sur_opnome  IN (" & CStrSQL(strUser1) & ", " & CStrSQL(strUser2) & ")" & _
                            "   AND sur_opnome2 IN (" & CStrSQL(strUser1) & ", " & CStrSQL(strUser2) & ")"
                Execute(strSQL, DBTIPO.DBAZI, dbc)
            End If

            ChiudiTrans()
            dbc.Close()

            Return True

        Catch er As Exception
            If IsInTrans Then AnnullaTrans()
            If Not dbc Is Nothing Then dbc.Close()
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Loads up to six promotion headers (refites joined to tabrett) for a customer and optional
    ''' destination, valid on dtDatPromo.
    ''' </summary>
    Public Overridable Function CaricaContrattiCliente(ByVal strDitta As String, ByVal lConto As Integer, ByVal lCoddest As Integer, ByVal dtDatPromo As Date, ByVal dOraPromo As Decimal) As DataTable
        Dim strSQL As String = ""
        Dim strDestRif As String

        strDestRif = ""
        Try
            ' With a destination above 0 and SoloPromozioniDestinazione at "0", strDestRif becomes
            ' "0, ": lCoddest 3 gives IN (0, 3), which covers customer-level and destination
            ' promotions. Otherwise the list is just lCoddest.
            If lCoddest > 0 Then
                If GetSettingBus("BSREPROM", "OPZIONI", ".", "SoloPromozioniDestinazione", "0", ".", "0") = "0" Then
                    strDestRif = "0, "
                End If
            End If

            'Se abilitati i contratti con contofatt > 0 sul cliente, li rileva ugualmente
            If oApp.oGvar.bRilevaContrattiDaContoFatt AndAlso lConto > 0 Then
                'Stacca i dati del cliente
                strSQL = "SELECT an_contfatt FROM anagra WHERE codditt = " & CStrSQL(strDitta) & " AND an_conto = " & lConto
                ' When the option is on, a positive an_contfatt replaces lConto, so promotions are
                ' searched on that account instead.
                With OpenRecordset(strSQL)
                    If .Rows.Count > 0 Then
                        If NTSCInt(.Rows(0).Item("an_contfatt")) > 0 Then
                            lConto = NTSCInt(.Rows(0).Item("an_contfatt"))
                        End If
                    End If

                End With
            End If

            'Promozioni del cliente
            strSQL = "SELECT TOP 6 refites.* " & _
                     "FROM refites " & _
                     " INNER JOIN tabrett ON tabrett.codditt = refites.codditt AND tb_codrett = ret_codrett " & _
                     " WHERE refites.codditt = " & CStrSQL(strDitta) & _
                     "   AND ret_conto = " & lConto & _
                     "   AND ret_coddest IN (" & strDestRif & lCoddest & ")    AND tb_sologpv <> 'S'    AND " & CDataSQL(dtDatPromo) & " BETWEEN ret_dtiniz AND ret_dtscad    AND tb_dtscad >= " & CDataSQL(dtDatPromo) & " ORDER BY ret_coddest DESC, ret_codtes"

            ' The query keeps promotions whose ret_dtiniz to ret_dtscad range contains the date
            ' and whose tabrett expiry is not earlier, and excludes tb_sologpv 'S'. ORDER BY
            ' ret_coddest DESC puts destination rows before code 0 ones, so those survive the TOP
            ' 6 cut first.
            Return OpenRecordset(strSQL)

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Same date rules and ordering as the customer version, filtered on agent ret_codcage, without
    ''' a destination list or the tb_sologpv exclusion.
    ''' </summary>
    Public Overridable Function CaricaContrattiAgente(ByVal strDitta As String, ByVal lAgente As Integer, ByVal dtDatPromo As Date, ByVal dOraPromo As Decimal) As DataTable
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT TOP 6 refites.* " & _
                        "FROM refites " & _
                        " INNER JOIN tabrett ON tabrett.codditt = refites.codditt AND tb_codrett = ret_codrett " & _
                        " WHERE refites.codditt = " & CStrSQL(strDitta) & _
                        "   AND ret_codcage = " & lAgente & _
                        "   AND " & CDataSQL(dtDatPromo) & " BETWEEN ret_dtiniz AND ret_dtscad " & _
                        "   AND tb_dtscad >= " & CDataSQL(dtDatPromo) & _
                        " ORDER BY ret_coddest DESC, ret_codtes"
            Return OpenRecordset(strSQL)

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Fills dttOut with all listsar rows of list lCodlsar for the company; an unknown list gives
    ''' an empty table and True.
    ''' </summary>
    Public Overridable Function ArticoliInListaSelezionata(ByVal strDitta As String, ByVal lCodlsar As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT listsar.* FROM listsar WHERE codditt = " & CStrSQL(strDitta) & " AND lsa_codlsar = " & lCodlsar
            dttOut = OpenRecordset(strSQL)

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' True when no company article satisfies both promotions' filters at once, i.e. they share no
    ''' article. False when at least one article matches both, or when either WherePromozione call
    ''' returns False.
    ''' </summary>
    Public Overridable Function ControllaPromoArticoli(ByVal strDitta As String, ByVal dtrPromo1 As DataRow, ByVal dtrPromo2 As DataRow) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT ar_codart FROM artico " & _
                      " WHERE artico.codditt = " & CStrSQL(strDitta)
            ' Both calls append to the same string, so the conditions combine with AND: promo1 on
            ' group 5 and promo2 on list 12 selects group-5 articles that are also in list 12.
            If Not WherePromozione(strDitta, dtrPromo1, strSQL) Then Return False
            If Not WherePromozione(strDitta, dtrPromo2, strSQL) Then Return False
            If OpenRecordset(strSQL).Rows.Count > 0 Then Return False

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Same overlap test restricted to strCodart: True unless that one article falls under both
    ''' promotions.
    ''' </summary>
    Public Overridable Function ControllaPromoSingoloArticolo(ByVal strDitta As String, ByVal dtrPromo1 As DataRow, ByVal dtrPromo2 As DataRow, ByVal strCodart As String) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT ar_codart FROM artico " & _
                      " WHERE artico.codditt = " & CStrSQL(strDitta) & _
                      " AND artico.ar_codart = " & CStrSQL(strCodart)
            If Not WherePromozione(strDitta, dtrPromo1, strSQL) Then Return False
            If Not WherePromozione(strDitta, dtrPromo2, strSQL) Then Return False
            If OpenRecordset(strSQL).Rows.Count > 0 Then Return False

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' Appends one promotion's article filter to the caller's strSQL, passed ByRef. A specific
    ''' tb_codart takes priority, then a tb_codlsar above 0 as an IN subquery on listsar. Only if
    ''' neither is set does it fall back to group, subgroup and family.
    ''' </summary>
    Public Overridable Function WherePromozione(ByVal strDitta As String, ByVal dtrPromo As DataRow, ByRef strSQL As String) As Boolean

        Try
            If NTSCStr(dtrPromo.Item("tb_codart")) <> "" Then
                strSQL = strSQL & _
                         " AND ar_codart = " & CStrSQL(dtrPromo.Item("tb_codart"))

            ElseIf NTSCInt(dtrPromo.Item("tb_codlsar")) > 0 Then
                strSQL = strSQL & _
                         " AND ar_codart IN (SELECT lsa_codart FROM listsar WHERE codditt = " & CStrSQL(strDitta) & _
                         " AND lsa_codlsar = " & NTSCInt(dtrPromo.Item("tb_codlsar")) & ")"

            Else
                ' Each of these three is added only when set. For example, group 5, subgroup 0 and
                ' family "A" add conditions on ar_gruppo and ar_famprod only. With none set
                ' nothing is appended, so the promotion matches every article.
                If NTSCInt(dtrPromo.Item("tb_gruppo")) > 0 Then
                    strSQL = strSQL & _
                             " AND ar_gruppo = " & NTSCInt(dtrPromo.Item("tb_gruppo"))
                End If
                If NTSCInt(dtrPromo.Item("tb_sotgru")) > 0 Then
                    strSQL = strSQL & _
                                " AND ar_sotgru = " & NTSCInt(dtrPromo.Item("tb_sotgru"))
                End If
                ' The family is trimmed, so a code of only spaces counts as empty, while tb_codart
                ' is compared without trimming.
                If NTSCStr(dtrPromo.Item("tb_codcfam")).Trim <> "" Then
                    strSQL = strSQL & _
                             " AND ar_famprod = " & CStrSQL(dtrPromo.Item("tb_codcfam"))
                End If

            End If

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

    ''' <summary>
    ''' When lTessera is 0, dttTipoTessera receives the company's tabrett rows of tb_tipo 'N'.
    ''' Otherwise it receives the tabrett row linked through refites to card lTessera. No match
    ''' gives an empty table with True.
    ''' </summary>
    Public Overridable Function CaricaTipoTesseraDaTessera(ByVal strDitta As String, ByVal lTessera As Integer, ByRef dttTipoTessera As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            If lTessera = 0 Then
                strSQL = "SELECT tabrett.* " & _
                            "FROM tabrett " & _
                            " WHERE codditt = " & CStrSQL(strDitta) & _
                            " AND tb_tipo = 'N'"
            Else
                strSQL = "SELECT tabrett.* " & _
                           "FROM tabrett " & _
                           " INNER JOIN refites ON tabrett.codditt = refites.codditt AND tb_codrett = ret_codrett " & _
                           " WHERE tabrett.codditt = " & CStrSQL(strDitta) & _
                           " AND refites.ret_codtes = " & lTessera
            End If
            dttTipoTessera = OpenRecordset(strSQL)

            Return True

        Catch er As Exception
            Throw New NTSException(GestError(er, Me, strSQL, oApp.InfoError))

        End Try
    End Function

End Class
