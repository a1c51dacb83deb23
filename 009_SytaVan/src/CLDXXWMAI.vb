Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.Common
Imports SytaVan.CLE__APP

''' <summary>
''' Data class of CLEXXWMAI, loaded as BDXXWMAI. The mail rows live in emails (em_), emaildes
''' (emd_, linked by emd_id) and emailall (ema_, linked by ema_id); the accounts in emailconf, the
''' addresses an operator may send on behalf of in emaildel (eda_), the people in organig.
''' </summary>
Public Class CLDXXWMAI
    Inherits CLD__BASE

#Region " Mittenti, firma e account "

    ''' <summary>
    ''' The operator's accounts, each with the companies where the operator holds that address;
    ''' codditt is empty for an address that no organig row of the operator carries.
    ''' </summary>
    Public Overridable Function CaricaMittenti(ByVal strUser As String, ByRef dttOut As DataTable) As Boolean
        ' strSQL starts empty so the catch can always pass it to GestError; a failure before the
        ' query is built reports an empty statement. Every query method below follows the same
        ' pattern.
        Dim strSQL As String = ""
        Try
            ' The LEFT JOIN yields one row per pair of account and company. An address the
            ' operator holds in two companies appears twice, and the ORDER BY keeps the rows of
            ' one address next to each other.
            strSQL = "SELECT organig.codditt, emailconf.em_email " & _
                     " FROM emailconf LEFT JOIN organig ON organig.og_coperat = emailconf.em_user " & _
                     "  AND organig.og_email = emailconf.em_email " & _
                     " WHERE emailconf.em_user = @p0" & _
                     " ORDER BY emailconf.em_email, organig.codditt"
            ' The values after DBTIPO.DBAZI fill @p0, @p1 and so on in the order they are passed;
            ' here strUser is @p0.
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strUser)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' xx_cod is the address itself: it becomes the reply address (em_indrisp) of the message.
    ''' </summary>
    Public Overridable Function CaricaPerContoDi(ByVal strUser As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' emaildel keeps a company on each row (VerificaDittaPerContoDi reads codditt from
            ' it), so one address delegated in several companies would repeat; DISTINCT leaves one
            ' row per address.
            strSQL = "SELECT DISTINCT eda_mailserver, eda_mailserver AS xx_cod FROM emaildel " & _
                     " WHERE eda_opnome = @p0" & _
                     " ORDER BY eda_mailserver"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strUser)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function VerificaDittaPerContoDi(ByVal strIndirizzo As String, ByVal strUser As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Gives one row per company in which the operator may send on behalf of the address;
            ' an empty table means there is no delegation for that pair.
            strSQL = "SELECT codditt FROM emaildel " & _
                     " WHERE eda_mailserver = @p0" & _
                     "   AND eda_opnome = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strIndirizzo, strUser)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The signature is kept per operator and address in emailconf, so the company plays no part.
    ''' </summary>
    Public Overridable Function LeggiFirma(ByVal strDitta As String, ByVal strEmail As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            strSQL = "SELECT em_firmamail FROM emailconf " & _
                     " WHERE em_user = @p0" & _
                     "   AND em_email = @p1"
            ' The operator comes from oApp.User.Nome, the user who is logged in, not from a
            ' parameter as in DatiSpedizione. An address without an account of that user gives an
            ' empty table.
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, oApp.User.Nome, strEmail)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function DatiSpedizione(ByVal strMitt As String, ByVal strUser As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Reads the whole emailconf row of the account matched by address and operator; there
            ' is no row when the operator has no account with that address.
            strSQL = "SELECT * FROM emailconf " & _
                     " WHERE em_email = @p0" & _
                     "   AND em_user = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strMitt, strUser)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The IMAP folders of an account are options of the mail reader (BSEMGMAI), kept per address
    ''' like its UsaTls_ option; an account without them keeps the values passed in.
    ''' </summary>
    Public Overridable Function GetImapPostaArrivoInviata(ByVal strDitta As String, ByVal strEmail As String, ByRef strPostaArrivo As String, ByRef strPostaInviata As String) As Boolean
        Try
            ' The value passed in serves as both the default and the fallback, so it survives when
            ' no option exists. The key ends with the full address after ImapPostaArrivo_ or
            ' ImapPostaInviata_, so each address keeps its own pair of folders.
            strPostaArrivo = GetSettingBusDitt(strDitta, "BSEMGMAI", "OPZIONI", ".", "ImapPostaArrivo_" & strEmail, strPostaArrivo, ".", strPostaArrivo)
            strPostaInviata = GetSettingBusDitt(strDitta, "BSEMGMAI", "OPZIONI", ".", "ImapPostaInviata_" & strEmail, strPostaInviata, ".", strPostaInviata)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    Public Overridable Function DittePossibili(ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' The companies the operator is not barred from (accdito opdi_abilit 'N').
            strSQL = "SELECT codditt, tb_azrags1 FROM tabanaz " & _
                     " WHERE codditt NOT IN (SELECT codditt FROM accdito " & _
                     "                        WHERE opdi_opnome = @p0" & _
                     "                          AND opdi_abilit = 'N') " & _
                     " ORDER BY codditt"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, oApp.User.Nome)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

#End Region

#Region " E-mail "

    Public Overridable Function LeggiDatiEmail(ByVal lId As Integer, ByRef dsOut As DataSet) As Boolean
        Dim strSQL As String = ""
        Try
            ' A DataSet passed in is filled as it is. It must not already hold EMAILS, EMAILDES or
            ' EMAILALL, because Tables.Add refuses a second table with the same name.
            If dsOut Is Nothing Then dsOut = New DataSet
            ' These are three separate reads, not one transaction. strSQL is reset before each, so
            ' an error reports the query that failed; an unknown lId gives three empty tables.
            strSQL = "SELECT * FROM emails WHERE em_id = @p0"
            AggiungiTabella(dsOut, "EMAILS", OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lId))
            strSQL = "SELECT * FROM emaildes WHERE emd_id = @p0 ORDER BY emd_riga"
            AggiungiTabella(dsOut, "EMAILDES", OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lId))
            strSQL = "SELECT * FROM emailall WHERE ema_id = @p0 ORDER BY ema_riga"
            AggiungiTabella(dsOut, "EMAILALL", OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lId))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Writes EMAILS row 0 with its EMAILDES and EMAILALL rows under one number. A message already
    ''' saved (lId not 0, a draft) is rewritten under its own number; a new one takes the next em_id,
    ''' returned in lId. The message it answers or forwards is marked in em_inoltrrepl.
    ''' </summary>
    Public Overridable Function SalvaEmail(ByRef dsEmail As DataSet, ByVal lIdMailOrigine As Integer, ByRef lId As Integer) As Boolean
        Dim dbc As DbConnection = Nothing
        Dim strSQL As String = ""
        ' Works on a copy, so the caller's lId changes only after the transaction is closed; on
        ' error it keeps its old value.
        Dim lNewId As Integer = lId
        Try
            ' One connection and one transaction carry the delete, the inserts and the origin
            ' mark, so a failure leaves the stored message as it was.
            dbc = ApriDB(DBTIPO.DBAZI)
            ApriTrans(dbc)

            If lNewId <> 0 Then
                ' The old rows go first, so the reinsert under the same number does not meet the
                ' previous recipients and attachments. The rewrite replaces them rather than
                ' merging with them.
                CancellaRighe(lNewId, dbc)
            Else
                ' The next number is the highest em_id plus one, read on the same connection
                ' inside the transaction: with 41 as the highest, the new message gets 42.
                lNewId = NTSCInt(OpenRecordsetParConn("SELECT MAX(em_id) AS em_id FROM emails", DBTIPO.DBAZI, dbc).Rows(0)("em_id")) + 1
            End If

            With dsEmail.Tables("EMAILS")
                ' The number is also written into the caller's DataSet rows, so after the save
                ' EMAILS, EMAILDES and EMAILALL already carry it.
                .Rows(0)("em_id") = lNewId
                ' strSQL keeps the last statement built, so GestError reports the insert that
                ' failed.
                strSQL = InserisciRiga("emails", dsEmail.Tables("EMAILS"), .Rows(0), "em_", dbc)
            End With
            ' Every recipient row and every attachment row is written under the same number,
            ' whatever number it carried before.
            For Each dtr As DataRow In dsEmail.Tables("EMAILDES").Rows
                dtr("emd_id") = lNewId
                strSQL = InserisciRiga("emaildes", dsEmail.Tables("EMAILDES"), dtr, "emd_", dbc)
            Next
            For Each dtr As DataRow In dsEmail.Tables("EMAILALL").Rows
                dtr("ema_id") = lNewId
                strSQL = InserisciRiga("emailall", dsEmail.Tables("EMAILALL"), dtr, "ema_", dbc)
            Next

            ' A value of 0 means the message answers or forwards nothing. Otherwise the source
            ' message is marked 'S' within the same transaction, so the mark and the save stand or
            ' fall together.
            If lIdMailOrigine <> 0 Then
                strSQL = "UPDATE emails SET em_inoltrrepl = 'S' WHERE em_id = @p0"
                ExecuteParConn(strSQL, DBTIPO.DBAZI, dbc, lIdMailOrigine)
            End If

            ' This is reached only when every statement succeeded, and the connection is closed
            ' only after the transaction ends.
            ChiudiTrans()
            dbc.Close()
            ' The caller's lId receives the number only here, after a save that succeeded.
            lId = lNewId
            Return True
        Catch ex As Exception
            ' AnnullaTrans runs only when IsInTrans reports an open transaction, so an error
            ' before ApriTrans, such as in ApriDB, goes straight to GestError.
            If IsInTrans Then AnnullaTrans()
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Removes the message with its recipients and attachment rows, and the folder of its
    ''' attachment files.
    ''' </summary>
    Public Overridable Function DeleteMail(ByVal strDitta As String, ByVal strMitt As String, ByVal lId As Integer, ByVal strCartellaAllegati As String) As Boolean
        Try
            ' The rows are deleted first, each statement on its own connection and outside any
            ' transaction, so if removing the folder then fails the rows are already gone. A
            ' missing folder is skipped, and Directory.Delete with True also removes its files and
            ' subfolders.
            CancellaRighe(lId, Nothing)
            If Directory.Exists(strCartellaAllegati) Then Directory.Delete(strCartellaAllegati, True)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The rows of message lId (attachments, recipients, the message) on dbc, or on a connection of
    ''' their own when dbc is Nothing.
    ''' </summary>
    Private Sub CancellaRighe(ByVal lId As Integer, ByVal dbc As DbConnection)
        ' Attachments and recipients go before the message they point to, so no step leaves child
        ' rows under an em_id that no longer exists. Deleting an id that has no rows does nothing.
        ExecuteParConn("DELETE FROM emailall WHERE ema_id = @p0", DBTIPO.DBAZI, dbc, lId)
        ExecuteParConn("DELETE FROM emaildes WHERE emd_id = @p0", DBTIPO.DBAZI, dbc, lId)
        ExecuteParConn("DELETE FROM emails WHERE em_id = @p0", DBTIPO.DBAZI, dbc, lId)
    End Sub

    ''' <summary>
    ''' A sent message has em_tipo 'S' and sits in the sent folder.
    ''' </summary>
    Public Overridable Function SpostaInPostaInviata(ByVal lId As Integer) As Boolean
        Dim strSQL As String = ""
        Try
            ' Type and folder change in one statement, so a message never gets one without the
            ' other.
            strSQL = "UPDATE emails SET em_tipo = 'S', " & _
                     "       em_cartella = @p0" & _
                     " WHERE em_id = @p1"
            ExecutePar(strSQL, DBTIPO.DBAZI, oApp.Tr(Me, 134417710072301616, "Posta inviata"), lId)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Finds the stored copy of a forwarded message by the server id it was saved under.
    ''' </summary>
    Public Overridable Function CreaEmailAllegata(ByVal strDitta As String, ByVal strIdMsgServer As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Gives one row per stored copy with that server id in the company, and an empty table
            ' when the message was never saved.
            strSQL = "SELECT em_id FROM emails " & _
                     " WHERE codditt = @p0" & _
                     "   AND em_idmsgserver = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strIdMsgServer)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

#End Region

#Region " Contatti "

    Public Overridable Function CaricaOrganizzazioneUtenteCorrente(ByVal strDitta As String, ByVal strUser As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns every organig row of the operator in the company, which may be more than
            ' one.
            strSQL = "SELECT * FROM organig " & _
                     " WHERE codditt = @p0" & _
                     "   AND og_coperat = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strUser)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CaricaDatiDest(ByVal strDitta As String, ByVal strEmail As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns all columns of the people with exactly that address; CercaOrganig runs the
            ' same filter but returns three columns only.
            strSQL = "SELECT * FROM organig " & _
                     " WHERE codditt = @p0" & _
                     "   AND og_email = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strEmail)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaOrganig(ByVal strDitta As String, ByVal strEmail As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns the person number and the name parts; several people sharing the address
            ' give several rows.
            strSQL = "SELECT og_progr, og_descont, og_descont2 FROM organig " & _
                     " WHERE codditt = @p0" & _
                     "   AND og_email = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strEmail)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function NomeOrganig(ByVal strDitta As String, ByVal lProgr As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Finds the person by its number og_progr and returns only the two name parts.
            strSQL = "SELECT og_descont, og_descont2 FROM organig " & _
                     " WHERE codditt = @p0" & _
                     "   AND og_progr = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, lProgr)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaLead(ByVal strDitta As String, ByVal strEmail As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Finds the leads of the company with exactly that address, which may be none or
            ' several.
            strSQL = "SELECT le_codlead, le_descr1, le_descr2 FROM leads " & _
                     " WHERE codditt = @p0" & _
                     "   AND le_email = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strEmail)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaConto(ByVal strDitta As String, ByVal strEmail As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Finds the accounts of the company with exactly that address, as CercaLead does for
            ' leads.
            strSQL = "SELECT an_conto, an_descr1, an_descr2 FROM anagra " & _
                     " WHERE codditt = @p0" & _
                     "   AND an_email = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strEmail)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The lead with that address, with the account of its alternative destination (dd_conto) and
    ''' its own account (an_conto), 0 when it has none.
    ''' </summary>
    Public Overridable Function CercaLeadDaEmail(ByVal strEmail As String, ByRef dttOut As DataTable, ByVal strDitta As String) As Boolean
        Dim strSQL As String = ""
        Try
            ' The parentheses join anagra first, then destdiv on the lead's own columns. Both
            ' joins are LEFT, so a lead without an account or a destination is still returned.
            ' dd_conto is set only when le_coddest names a destination of le_conto.
            strSQL = "SELECT leads.le_codlead, leads.le_descr1, anagra.an_conto, destdiv.dd_conto " & _
                     " FROM (leads LEFT JOIN anagra ON leads.codditt = anagra.codditt AND leads.le_conto = anagra.an_conto) " & _
                     " LEFT JOIN destdiv ON leads.codditt = destdiv.codditt AND leads.le_conto = destdiv.dd_conto " & _
                     "  AND leads.le_coddest = destdiv.dd_coddest " & _
                     " WHERE leads.codditt = @p0" & _
                     "   AND leads.le_email = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strEmail)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaContoDaEmail(ByVal strEmail As String, ByRef dttOut As DataTable, ByVal strDitta As String) As Boolean
        Dim strSQL As String = ""
        Try
            ' An account linked to several leads gives one row per lead; le_codlead is empty when
            ' no lead points to the account.
            strSQL = "SELECT anagra.an_conto, anagra.an_descr1, leads.le_codlead " & _
                     " FROM anagra LEFT JOIN leads ON anagra.codditt = leads.codditt AND anagra.an_conto = leads.le_conto " & _
                     " WHERE anagra.codditt = @p0" & _
                     "   AND anagra.an_email = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strEmail)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaContoDaLead(ByVal strDitta As String, ByVal lLead As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns le_conto of one lead; an unknown lead gives an empty table.
            strSQL = "SELECT le_conto FROM leads " & _
                     " WHERE codditt = @p0" & _
                     "   AND le_codlead = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, lLead)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaDestdivDaLead(ByVal strDitta As String, ByVal lLead As Integer, ByVal lCoddest As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' With the INNER JOIN, no row is returned when the lead has no account, or when its
            ' account has no destination lCoddest.
            strSQL = "SELECT destdiv.dd_conto " & _
                     " FROM leads INNER JOIN destdiv ON leads.codditt = destdiv.codditt AND leads.le_conto = destdiv.dd_conto " & _
                     " WHERE leads.codditt = @p0" & _
                     "   AND leads.le_codlead = @p1" & _
                     "   AND destdiv.dd_coddest = @p2"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, lLead, lCoddest)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaLeadsDaConto(ByVal strDitta As String, ByVal lConto As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns every lead whose account is lConto, one row each.
            strSQL = "SELECT le_codlead FROM leads " & _
                     " WHERE codditt = @p0" & _
                     "   AND le_conto = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, lConto)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Filters of CercaDestLead/Conto/Operat, which list the people of the organization linked to a
    ''' lead, an account or an operator: bOttimistico matches name and surname anywhere instead of
    ''' at the start. backcolor_row is left for the caller's colouring. The values go to lstPar.
    ''' </summary>
    Private Function CercaDestWhere(ByVal strNome As String, ByVal strCognome As String, ByVal strRuolo As String, ByVal bOttimistico As Boolean, ByVal bVisObsoleti As Boolean, ByVal lstPar As List(Of Object)) As String
        Dim strWhere As String = ""
        ' bOttimistico puts % in front as well: with the name "ros" the pattern is "%ros%" when
        ' True and "ros%" when False.
        Dim strInizio As String = IIf(bOttimistico, "%", "").ToString
        ' Par appends the value to lstPar and gives its placeholder, so placeholders follow the
        ' order of the calls. A blank name, surname or role adds no filter.
        If strNome.Trim <> "" Then strWhere &= " AND organig.og_descont LIKE " & Par(lstPar, strInizio & strNome.Trim & "%")
        If strCognome.Trim <> "" Then strWhere &= " AND organig.og_descont2 LIKE " & Par(lstPar, strInizio & strCognome.Trim & "%")
        If strRuolo.Trim <> "" Then strWhere &= " AND organig.og_codruaz = " & Par(lstPar, strRuolo.Trim)
        ' Obsolete people are hidden unless bVisObsoleti is set; in SQL a row whose og_old is NULL
        ' also fails <> 'S' and is hidden with them.
        If Not bVisObsoleti Then strWhere &= " AND organig.og_old <> 'S'"
        Return strWhere
    End Function

    Public Overridable Function CercaDestLead(ByVal strDitta As String, ByVal strNome As String, ByVal strCognome As String, ByVal lCod As Integer, ByVal strRuolo As String, ByVal bOttimistico As Boolean, ByRef dttOut As DataTable, ByVal bVisObsoleti As Boolean) As Boolean
        Dim strSQL As String = ""
        ' strDitta is the first value of lstPar, so it is @p0, and later Par calls take the
        ' following numbers.
        Dim lstPar As New List(Of Object)(New Object() {strDitta})
        Try
            ' VB builds the string from left to right, so the lCod filter takes its placeholder
            ' before those of CercaDestWhere, matching the order of lstPar. lCod 0 lists the
            ' people of every lead, and the INNER JOIN drops people whose og_codlead names no
            ' lead.
            strSQL = "SELECT organig.*, leads.le_descr1, organig.og_old AS xx_old1, 0 AS backcolor_row " & _
                     " FROM organig INNER JOIN leads ON organig.codditt = leads.codditt AND organig.og_codlead = leads.le_codlead " & _
                     " WHERE organig.codditt = @p0" & _
                     IIf(lCod <> 0, " AND organig.og_codlead = " & Par(lstPar, lCod), "").ToString & _
                     CercaDestWhere(strNome, strCognome, strRuolo, bOttimistico, bVisObsoleti, lstPar) & _
                     " ORDER BY organig.og_descont, organig.og_descont2"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lstPar.ToArray)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaDestConto(ByVal strDitta As String, ByVal strNome As String, ByVal strCognome As String, ByVal lCod As Integer, ByVal strRuolo As String, ByVal bOttimistico As Boolean, ByRef dttOut As DataTable, ByVal bVisObsoleti As Boolean) As Boolean
        Dim strSQL As String = ""
        Dim lstPar As New List(Of Object)(New Object() {strDitta})
        Try
            ' Has the same shape as CercaDestLead but works on accounts; the copy of og_old is
            ' named xx_old here, not xx_old1, so callers read different column names.
            strSQL = "SELECT organig.*, anagra.an_descr1, organig.og_old AS xx_old, 0 AS backcolor_row " & _
                     " FROM organig INNER JOIN anagra ON organig.codditt = anagra.codditt AND organig.og_conto = anagra.an_conto " & _
                     " WHERE organig.codditt = @p0" & _
                     IIf(lCod <> 0, " AND organig.og_conto = " & Par(lstPar, lCod), "").ToString & _
                     CercaDestWhere(strNome, strCognome, strRuolo, bOttimistico, bVisObsoleti, lstPar) & _
                     " ORDER BY organig.og_descont, organig.og_descont2"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lstPar.ToArray)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaDestOperat(ByVal strDitta As String, ByVal strNome As String, ByVal strCognome As String, ByVal strCod As String, ByVal strRuolo As String, ByVal bOttimistico As Boolean, ByRef dttOut As DataTable, ByVal bVisObsoleti As Boolean) As Boolean
        Dim strSQL As String = ""
        Dim lstPar As New List(Of Object)(New Object() {strDitta})
        Try
            ' Internal people (og_tipork 'I') are the operators.
            strSQL = "SELECT organig.*, 0 AS backcolor_row FROM organig " & _
                     " WHERE organig.codditt = @p0" & _
                     "   AND organig.og_tipork = 'I'" & _
                     IIf(strCod.Trim <> "", " AND organig.og_coperat = " & Par(lstPar, strCod.Trim), "").ToString & _
                     CercaDestWhere(strNome, strCognome, strRuolo, bOttimistico, bVisObsoleti, lstPar) & _
                     " ORDER BY organig.og_descont, organig.og_descont2"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lstPar.ToArray)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Addresses of people, leads and accounts of the company that begin with the typed text, with
    ''' their name and a colour per kind (people blue, leads green, accounts black).
    ''' </summary>
    Public Overridable Function RicercaAutoComposizione(ByVal strDitta As String, ByVal strEmail As String, ByVal strTesto As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' @p0 the company, @p1 the typed text followed by %, in each of the three parts.
            strSQL = "SELECT og_email AS xx_proposto, og_descont AS xx_descr, " & Color.Blue.ToArgb & " AS xx_colore FROM organig " & _
                     " WHERE codditt = @p0 AND og_email LIKE @p1" & _
                     " UNION ALL " & _
                     "SELECT le_email AS xx_proposto, le_descr1 AS xx_descr, " & Color.Green.ToArgb & " AS xx_colore FROM leads " & _
                     " WHERE codditt = @p0 AND le_email LIKE @p1" & _
                     " UNION ALL " & _
                     "SELECT an_email AS xx_proposto, an_descr1 AS xx_descr, " & Color.Black.ToArgb & " AS xx_colore FROM anagra " & _
                     " WHERE codditt = @p0 AND an_email LIKE @p1" & _
                     " ORDER BY xx_proposto"
            ' Only a trailing % is added, so "ros" matches addresses that start with ros, not ones
            ' that merely contain it.
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strTesto.Trim & "%")
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The empty contact of the reference form (CLEXXWMAI.ApriContatto fills its one row).
    ''' </summary>
    Public Overridable Function ApriContattoFitt(ByRef dttOut As DataTable) As Boolean
        Try
            ' The table has these columns and no rows; a row the caller adds starts with DBNull in
            ' every column it does not set.
            dttOut = New DataTable
            dttOut.Columns.Add("xx_tipo", GetType(String))
            dttOut.Columns.Add("xx_conto", GetType(Integer))
            dttOut.Columns.Add("xx_lead", GetType(Integer))
            dttOut.Columns.Add("xx_operat", GetType(String))
            dttOut.Columns.Add("xx_organig", GetType(Integer))
            dttOut.Columns.Add("xx_nome", GetType(String))
            dttOut.Columns.Add("xx_email", GetType(String))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

#End Region

#Region " Documenti e attivita' "

    Public Overridable Function VerificaOfferta(ByVal strDitta As String, ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer, ByVal lVers As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' An empty table means there is no offer with that year, series, number and version; a
            ' row that is found gives its subject and opportunity code.
            strSQL = "SELECT td_oggetto, td_codoppo FROM testoff " & _
                     " WHERE codditt = @p0" & _
                     "   AND td_anno = @p1" & _
                     "   AND td_serie = @p2" & _
                     "   AND td_numord = @p3" & _
                     "   AND td_vers = @p4"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, lAnno, strSerie, lNum, lVers)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function VerificaDocumento(ByVal strDitta As String, ByVal strTipork As String, ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns only tm_tipork, so the caller learns whether the document exists and nothing
            ' more; VerificaOrdine does the same on testord.
            strSQL = "SELECT tm_tipork FROM testmag " & _
                     " WHERE codditt = @p0" & _
                     "   AND tm_tipork = @p1" & _
                     "   AND tm_anno = @p2" & _
                     "   AND tm_serie = @p3" & _
                     "   AND tm_numdoc = @p4"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strTipork, lAnno, strSerie, lNum)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function VerificaOrdine(ByVal strDitta As String, ByVal strTipork As String, ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            strSQL = "SELECT td_tipork FROM testord " & _
                     " WHERE codditt = @p0" & _
                     "   AND td_tipork = @p1" & _
                     "   AND td_anno = @p2" & _
                     "   AND td_serie = @p3" & _
                     "   AND td_numord = @p4"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, strTipork, lAnno, strSerie, lNum)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function VerificaScadenza(ByVal strDitta As String, ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer, ByVal lRata As Integer, ByVal lConto As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' An empty table means there is no such instalment for that account.
            strSQL = "SELECT sc_numrata FROM scaden " & _
                     " WHERE codditt = @p0" & _
                     "   AND sc_annpar = @p1" & _
                     "   AND sc_alfpar = @p2" & _
                     "   AND sc_numpar = @p3" & _
                     "   AND sc_numrata = @p4" & _
                     "   AND sc_conto = @p5"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, lAnno, strSerie, lNum, lRata, lConto)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' dttAtt: the activity in strDitta as the operator sees it through acccrm (best edit right
    ''' first); dttAttCrm: an activity with that code the operator sees in the other companies.
    ''' </summary>
    Public Overridable Function CercaCract(ByVal strDitta As String, ByVal lCod As Integer, ByRef dttAtt As DataTable, ByRef dttAttCrm As DataTable) As Boolean
        Dim strSQL As String = ""
        ' This is the shared part. An activity counts only through an acccrm row of the current
        ' operator that has opcr_crmvis 'S' toward the operator who entered it (ca_opnomeinc). @p0
        ' is the code, @p1 the operator and @p2 the company added below.
        Dim strSelect As String = "SELECT cract.codditt, cract.ca_codcrac, cract.ca_oggetto, cract.ca_codoppo, acccrm.opcr_crmmod " & _
                                  " FROM cract INNER JOIN acccrm ON cract.codditt = acccrm.codditt AND cract.ca_opnomeinc = acccrm.opcr_alopnome " & _
                                  " WHERE cract.ca_codcrac = @p0" & _
                                  "   AND acccrm.opcr_opnome = @p1" & _
                                  "   AND acccrm.opcr_crmvis = 'S' "
        Try
            strSQL = strSelect & " AND cract.codditt = @p2 ORDER BY acccrm.opcr_crmmod DESC"
            dttAtt = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lCod, oApp.User.Nome, strDitta)
            ' Uses the same filter with <> on the company, since the same activity code may exist
            ' in other companies; the rows are grouped by company.
            strSQL = strSelect & " AND cract.codditt <> @p2 ORDER BY cract.codditt, acccrm.opcr_crmmod DESC"
            dttAttCrm = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lCod, oApp.User.Nome, strDitta)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function VerificaAttivit(ByVal strDitta As String, ByVal lCod As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Try
            ' Returns the whole activity row, or an empty table when the code is not in the
            ' company.
            strSQL = "SELECT * FROM cract " & _
                     " WHERE codditt = @p0" & _
                     "   AND ca_codcrac = @p1"
            dttOut = OpenRecordsetPar(strSQL, DBTIPO.DBAZI, strDitta, lCod)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Links the message to the activity (the same link the X-BNETCrac header carries).
    ''' </summary>
    Public Overridable Function AggiornaAttivit(ByVal dtrEmail As DataRow, ByVal lCod As Integer) As Boolean
        Dim strSQL As String = ""
        Try
            strSQL = "UPDATE emails SET em_codcrac = @p0" & _
                     " WHERE em_id = @p1"
            ' The message number is read from the row passed in, which must carry em_id; only
            ' em_codcrac changes.
            ExecutePar(strSQL, DBTIPO.DBAZI, lCod, NTSCInt(dtrEmail("em_id")))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Filters shared by the zooms: a bound left empty (0 or "") is not applied. The values go to lstPar.
    ''' </summary>
    Private Function ZoomWhere(ByVal strCampo As String, ByVal lDa As Integer, ByVal lA As Integer, ByVal lstPar As List(Of Object)) As String
        ZoomWhere = ""
        ' A bound of 0 leaves that side open: lDa 100 with lA 0 gives only ">= 100", and both at 0
        ' give no filter, so 0 itself can never be a bound.
        If lDa <> 0 Then ZoomWhere &= " AND " & strCampo & " >= " & Par(lstPar, lDa)
        If lA <> 0 Then ZoomWhere &= " AND " & strCampo & " <= " & Par(lstPar, lA)
    End Function
    Private Function ZoomWhereData(ByVal strCampo As String, ByVal strDa As String, ByVal strA As String, ByVal lstPar As List(Of Object)) As String
        ZoomWhereData = ""
        ' A blank string skips that bound; otherwise the text goes through NTSCDate and ParData
        ' before it is bound as a parameter.
        If strDa.Trim <> "" Then ZoomWhereData &= " AND " & strCampo & " >= " & Par(lstPar, ParData(NTSCDate(strDa), DBTIPO.DBAZI, False))
        If strA.Trim <> "" Then ZoomWhereData &= " AND " & strCampo & " <= " & Par(lstPar, ParData(NTSCDate(strA), DBTIPO.DBAZI, False))
    End Function

    ''' <summary>
    ''' Offers (em_tipork "!", keyed by year, series, number and version).
    ''' </summary>
    Public Overridable Function ZoomSeor(ByVal nAnno As Integer, ByVal strSerie As String, ByVal lContoDa As Integer,
                             ByVal lContoA As Integer, ByVal strDataDa As String, ByVal strDataA As String,
                             ByVal strDatConsDa As String, ByVal strDatConsA As String, ByVal strOggetto As String,
                             ByVal strDitta As String) As DataSet
        Dim strSQL As String = ""
        Dim lstPar As New List(Of Object)(New Object() {strDitta})
        Try
            ' Filters are appended in the order written, which is also the order of their values
            ' in lstPar. nAnno 0 and a blank series or subject add no filter, and the subject
            ' matches anywhere because it has % on both sides.
            strSQL = "SELECT td_anno, td_serie, td_numord, td_vers, td_conto, td_codlead, td_datord, td_datcons, td_oggetto FROM testoff " & _
                     " WHERE codditt = @p0" & _
                     IIf(nAnno <> 0, " AND td_anno = " & Par(lstPar, nAnno), "").ToString & _
                     IIf(strSerie.Trim <> "", " AND td_serie = " & Par(lstPar, strSerie), "").ToString & _
                     ZoomWhere("td_conto", lContoDa, lContoA, lstPar) & _
                     ZoomWhereData("td_datord", strDataDa, strDataA, lstPar) & _
                     ZoomWhereData("td_datcons", strDatConsDa, strDatConsA, lstPar) & _
                     IIf(strOggetto.Trim <> "", " AND td_oggetto LIKE " & Par(lstPar, "%" & strOggetto.Trim & "%"), "").ToString & _
                     " ORDER BY td_anno, td_serie, td_numord, td_vers"
            Return AggiungiTabella(New DataSet, "TESTOFF", OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lstPar.ToArray))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Documents (testmag) or orders (testord), by the type groups of CLEXXWMAI.VerificaDati.
    ''' </summary>
    Public Overridable Function ZoomSedo(ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lContoDa As Integer,
                             ByVal lContoA As Integer, ByVal strDataDa As String, ByVal strDataA As String,
                             ByVal strDatConsDa As String, ByVal strDatConsA As String, ByVal strEvaso As String, ByVal strRiferim As String, ByVal strDitta As String) As DataSet
        Dim strSQL As String = ""
        Dim strTab As String = "testmag", strPre As String = "tm_", strNum As String = "tm_numdoc", strData As String = "tm_datdoc"
        Dim lstPar As New List(Of Object)(New Object() {strDitta, strTipork})
        Try
            ' The type codes in this string switch the read to orders: "R" is found at position 5
            ' and reads testord with td_ columns, while a code not in the string reads testmag. An
            ' empty strTipork also selects testord, because IndexOf of an empty string returns 0.
            If "#$HOQRVXY".IndexOf(strTipork) <> -1 Then
                strTab = "testord" : strPre = "td_" : strNum = "td_numord" : strData = "td_datord"
            End If
            ' The column names are built from strPre, and the number and date columns differ by
            ' table (tm_numdoc/td_numord, tm_datdoc/td_datord). strTipork is already @p1 in
            ' lstPar, so the first optional filter takes @p2.
            strSQL = "SELECT " & strPre & "tipork, " & strPre & "anno, " & strPre & "serie, " & strNum & ", " & strPre & "conto, " & _
                     strData & ", " & strPre & "datcons, " & strPre & "flevas, " & strPre & "riferim FROM " & strTab & _
                     " WHERE codditt = @p0" & _
                     "   AND " & strPre & "tipork = @p1" & _
                     IIf(nAnno <> 0, " AND " & strPre & "anno = " & Par(lstPar, nAnno), "").ToString & _
                     IIf(strSerie.Trim <> "", " AND " & strPre & "serie = " & Par(lstPar, strSerie), "").ToString & _
                     ZoomWhere(strPre & "conto", lContoDa, lContoA, lstPar) & _
                     ZoomWhereData(strData, strDataDa, strDataA, lstPar) & _
                     ZoomWhereData(strPre & "datcons", strDatConsDa, strDatConsA, lstPar) & _
                     IIf(strEvaso.Trim <> "", " AND " & strPre & "flevas = " & Par(lstPar, strEvaso.Trim), "").ToString & _
                     IIf(strRiferim.Trim <> "", " AND " & strPre & "riferim LIKE " & Par(lstPar, "%" & strRiferim.Trim & "%"), "").ToString & _
                     " ORDER BY " & strPre & "anno, " & strPre & "serie, " & strNum
            ' The table is named TESTMAG or TESTORD, so the caller can tell which of the two was
            ' read.
            Return AggiungiTabella(New DataSet, strTab.ToUpper, OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lstPar.ToArray))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Instalments (scaden) by account, due date, payment code and bank.
    ''' </summary>
    Public Overridable Function ZoomSesc(ByVal lContoDa As Integer,
                             ByVal lContoA As Integer, ByVal strDataDa As String, ByVal strDataA As String,
                             ByVal lPagDa As Integer, ByVal lPagA As Integer, ByVal lCodbanca As Integer, ByVal strDitta As String) As DataSet
        Dim strSQL As String = ""
        Dim lstPar As New List(Of Object)(New Object() {strDitta})
        Try
            ' An account, date or payment range left at 0 or blank is open, and lCodbanca 0 means
            ' any bank. Rows come ordered by account, then due date, then the instalment key.
            strSQL = "SELECT sc_annpar, sc_alfpar, sc_numpar, sc_numrata, sc_conto, sc_datsca, sc_importo, sc_codpaga, sc_codbanc FROM scaden " & _
                     " WHERE codditt = @p0" & _
                     ZoomWhere("sc_conto", lContoDa, lContoA, lstPar) & _
                     ZoomWhereData("sc_datsca", strDataDa, strDataA, lstPar) & _
                     ZoomWhere("sc_codpaga", lPagDa, lPagA, lstPar) & _
                     IIf(lCodbanca <> 0, " AND sc_codbanc = " & Par(lstPar, lCodbanca), "").ToString & _
                     " ORDER BY sc_conto, sc_datsca, sc_annpar, sc_alfpar, sc_numpar, sc_numrata"
            Return AggiungiTabella(New DataSet, "SCADEN", OpenRecordsetPar(strSQL, DBTIPO.DBAZI, lstPar.ToArray))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

#End Region

#Region " Parametri "

    ''' <summary>
    ''' Puts dttTab into dsOut under strNome, as OpenRecordset does with a table name.
    ''' </summary>
    Private Function AggiungiTabella(ByVal dsOut As DataSet, ByVal strNome As String, ByVal dttTab As DataTable) As DataSet
        ' The table is renamed before it is added. A table that already belongs to another DataSet
        ' cannot be added. Returning dsOut lets the zooms return the result in one expression.
        dttTab.TableName = strNome
        dsOut.Tables.Add(dttTab)
        Return dsOut
    End Function

    ''' <summary>
    ''' INSERT of dtr into strTabella on dbc, with the columns GetQueryInsertField takes (codditt and
    ''' those with strPrefisso) and their values as parameters. Returns the query.
    ''' </summary>
    Private Function InserisciRiga(ByVal strTabella As String, ByVal dtt As DataTable, ByVal dtr As DataRow, ByVal strPrefisso As String, ByVal dbc As DbConnection) As String
        Dim lstCampi As New List(Of String)
        Dim lstNomi As New List(Of String)
        Dim lstPar As New List(Of Object)
        Dim strSQL As String
        For Each dtc As DataColumn In dtt.Columns
            ' Only codditt and the columns with the prefix are written, both compared without
            ' case; other columns, such as xx_ ones, are left out. "ema_id" does not start with
            ' "em_", so the emails prefix never picks up the columns of the other two tables.
            If dtc.ColumnName.ToLower = "codditt" OrElse dtc.ColumnName.StartsWith(strPrefisso, StringComparison.OrdinalIgnoreCase) Then
                lstCampi.Add(dtc.ColumnName)
                ' Each value, DBNull included, is bound as a parameter rather than written into
                ' the text of the query.
                lstNomi.Add(Par(lstPar, dtr(dtc)))
            End If
        Next
        ' For example, an EMAILDES table with codditt, emd_id, emd_riga and xx_nome gives INSERT
        ' INTO emaildes (codditt, emd_id, emd_riga) with three placeholders.
        strSQL = "INSERT INTO " & strTabella & " (" & String.Join(", ", lstCampi.ToArray) & ") VALUES (" & String.Join(", ", lstNomi.ToArray) & ")"
        ' Runs on dbc, the connection of SalvaEmail's transaction, so this insert is undone with
        ' the rest; the query is returned so SalvaEmail can report it on error.
        ExecuteParConn(strSQL, DBTIPO.DBAZI, dbc, lstPar.ToArray)
        Return strSQL
    End Function

#End Region

End Class
