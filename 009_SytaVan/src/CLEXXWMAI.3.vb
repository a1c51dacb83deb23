' Checks the records linked to the email in the first row of the shared EMAILS table, and
' prepares, saves and sends that email. SpedisciEmail rebuilds the recipient table (EMAILDES) from
' semicolon-separated To, Cc and Bcc strings and empties the attachment table (EMAILALL). It then
' runs VerificaDati, loads the sender's account data into dttDati, builds the message with
' CreaEmail, saves it as type "B", and finally either stops or calls ThreadInvio. Each Verifica*
' function hands its lookup to oCldWmai, which fills a DataTable, and treats an empty result as a
' failure. ThreadInvio takes no arguments, so its inputs (strEmailGlob, strMittGlob, dttDati,
' lFineThread) are set as fields first. On an exception, each function either rethrows it as an
' NTSException or raises it as a remote event, depending on GestErrorCallThrow.
Option Strict Off
Option Explicit On


Imports SytaVan.CLN__STD
Imports SytaVan.CLN_SQL
Imports System.Data.SqlClient

Partial Public Class CLEXXWMAI
    Inherits CLE__BASN

#Region " Verifiche collegamento al documento "

    ''' <summary>
    ''' Picks the check to run from em_tipork and then checks the optional opportunity, activity and
    ''' campaign codes. It returns False at the first check that fails. If an exception is reported
    ''' as a remote event, the function runs off its end and so returns False, the default for
    ''' Boolean.
    ''' </summary>
    Public Overridable Function VerificaDati() As Boolean
        Dim strVal As String = ""
        Try
            With dsShared.Tables("EMAILS").Rows(0)
                Select Case NTSCStr(.Item("em_tipork"))
                    ' These type codes are checked as documents, keyed by type, year, series and
                    ' number.
                    Case "A", "B", "C", "D", "E", "F", "I", "J", "K", "L", "M", "N", "P", "S", "T", "U", "Z"
                        If Not VerificaDocumento(NTSCStr(.Item("em_tipork")), NTSCInt(.Item("em_anno")), NTSCStr(.Item("em_serie")), NTSCInt(.Item("em_numord"))) Then
                            'Chiedo implicitamente se deve essere creato o aperto
                            Return False
                        End If
                    ' These type codes are checked as orders, using the same four key values as
                    ' documents.
                    Case "#", "$", "H", "O", "Q", "R", "V", "X", "Y" '$: ORDINI F.ASSOC.
                        If Not VerificaOrdine(NTSCStr(.Item("em_tipork")), NTSCInt(.Item("em_anno")), NTSCStr(.Item("em_serie")), NTSCInt(.Item("em_numord"))) Then
                            'Chiedo implicitamente se deve essere creato o aperto
                            Return False
                        End If
                    ' A payment deadline also needs the installment and account numbers.
                    ' VerificaScadenza rejects an account of zero.
                    Case "@"
                        If Not VerificaScadenza(NTSCInt(.Item("em_anno")), NTSCStr(.Item("em_serie")), NTSCInt(.Item("em_numord")), NTSCInt(.Item("em_numrata")), NTSCInt(.Item("em_numcontr"))) Then
                            'Chiedo implicitamente se deve essere creato o aperto
                            Return False
                        End If
                    ' These two codes need no check. Any type code not listed in this Select also
                    ' falls through without a check.
                    Case "§", "*"
                    Case "!"
                        ' The offer key includes its version. When the offer is found, strVal
                        ' receives the offer's subject and em_codoppo is overwritten with the
                        ' offer's opportunity, so the opportunity check below validates the
                        ' opportunity that comes from the offer.
                        If Not VerificaOfferta(NTSCInt(.Item("em_anno")), NTSCStr(.Item("em_serie")), NTSCInt(.Item("em_numord")), NTSCInt(.Item("em_vers")), strVal) Then
                            'Chiedo implicitamente se deve essere creato o aperto
                            Return False
                        Else
                            ' The xx_ columns are optional display columns. They are written only
                            ' when the table defines them.
                            If dsShared.Tables("EMAILS").Columns.Contains("xx_offerta") Then
                                .Item("xx_offerta") = strVal
                            End If
                        End If
                End Select
            End With

            'Verifica Opportunità collegata
            With dsShared.Tables("EMAILS").Rows(0)
                ' A zero code means no link, so the lookup is skipped.
                If NTSCInt(.Item("em_codoppo")) <> 0 Then
                    ' Looks the code up in OPPORTUN for the company in codditt. strVal is reused
                    ' here and overwritten with the description that is found.
                    If Not oCldWmai.ValCodiceDb(NTSCStr(.Item("em_codoppo")), NTSCStr(.Item("codditt")), "OPPORTUN", "N", strVal, Nothing, "", "", "") Then
                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129049043296806432, "Opportunità inesistente")))
                        Return False
                    Else
                        If dsShared.Tables("EMAILS").Columns.Contains("xx_codoppo") Then
                            .Item("xx_codoppo") = strVal
                        End If
                    End If
                End If
            End With

            'Verifica Attività collegata
            With dsShared.Tables("EMAILS").Rows(0)
                If NTSCInt(.Item("em_codcrac")) <> 0 Then
                    ' Same pattern as the opportunity check, against the CRACT table.
                    If Not oCldWmai.ValCodiceDb(NTSCStr(.Item("em_codcrac")), NTSCStr(.Item("codditt")), "CRACT", "N", strVal, Nothing, "", "", "") Then
                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128988781877254743, "Attività inesistente")))
                        Return False
                    Else
                        If dsShared.Tables("EMAILS").Columns.Contains("xx_codcrac") Then
                            .Item("xx_codcrac") = strVal
                        End If
                    End If
                End If
            End With

            'Verifica Campagna collegata
            With dsShared.Tables("EMAILS").Rows(0)
                If NTSCInt(.Item("em_codcamp")) <> 0 Then
                    ' Same pattern again, against the TABCAMP table.
                    If Not oCldWmai.ValCodiceDb(NTSCStr(.Item("em_codcamp")), NTSCStr(.Item("codditt")), "TABCAMP", "N", strVal, Nothing, "", "", "") Then
                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130473881467213618, "Campagna inesistente")))
                        Return False
                    Else
                        If dsShared.Tables("EMAILS").Columns.Contains("xx_codcamp") Then
                            .Item("xx_codcamp") = strVal
                        End If
                    End If
                End If
            End With

            ' Reached only when every check that applies to this row has passed.
            Return True
        Catch ex As Exception
            ' When GestErrorCallThrow is true the error goes to the caller as an exception.
            ' Otherwise it is sent as a remote event and False is returned.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function
    ''' <summary>
    ''' strDescr is ByRef. It receives the offer subject when the offer exists and is set to an
    ''' empty string when it does not.
    ''' </summary>
    Public Overridable Function VerificaOfferta(ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer, ByVal lVers As Integer, ByRef strDescr As String) As Boolean
        Dim tb As New DataTable
        Try
            ' A failed query returns False without any message of its own.
            If Not oCldWmai.VerificaOfferta(strDittaCorrente, lAnno, strSerie, lNum, lVers, tb) Then
                Return False
            End If
            ' Besides filling the description, a found offer writes its opportunity into the
            ' EMAILS row. This is a side effect that VerificaDati relies on.
            If tb.Rows.Count <> 0 Then
                'L'offerta è già nel db
                strDescr = NTSCStr(tb.Rows(0).Item("td_oggetto"))
                dsShared.Tables("EMAILS").Rows(0).Item("em_codoppo") = tb.Rows(0).Item("td_codoppo")
                Return True
            Else
                strDescr = ""
                Return False
            End If
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the query succeeds and returns at least one row.
    ''' </summary>
    Public Overridable Function VerificaDocumento(ByVal strTipork As String, ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer) As Boolean
        Dim tb As New DataTable
        Try
            If Not oCldWmai.VerificaDocumento(strDittaCorrente, strTipork, lAnno, strSerie, lNum, tb) Then
                Return False
            End If
            If tb.Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same rule as VerificaDocumento, applied to the order query.
    ''' </summary>
    Public Overridable Function VerificaOrdine(ByVal strTipoRk As String, ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer) As Boolean
        Dim tb As New DataTable
        Try
            If Not oCldWmai.VerificaOrdine(strDittaCorrente, strTipoRk, lAnno, strSerie, lNum, tb) Then
                Return False
            End If
            If tb.Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function
    ''' <summary>
    ''' The account is the only input checked before the query, and only it gets a specific message.
    ''' A query failure or zero rows returns False silently.
    ''' </summary>
    Public Overridable Function VerificaScadenza(ByVal lAnno As Integer, ByVal strSerie As String, ByVal lNum As Integer, ByVal lRata As Integer, ByVal lConto As Integer) As Boolean
        Dim tb As New DataTable
        Try
            If lConto = 0 Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129049046397846575, "Aggiungere il conto")))
                Return False
            End If
            If Not oCldWmai.VerificaScadenza(strDittaCorrente, lAnno, strSerie, lNum, lRata, lConto, tb) Then
                Return False
            End If
            If tb.Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function

#End Region

#Region " Spedisci email "

    ''' <summary>
    ''' Returns True once the email is saved and either handed to ThreadInvio or intentionally left
    ''' unsent. bNoThread runs the send on the caller's thread instead of a new one.
    ''' </summary>
    Public Overridable Function SpedisciEmail(ByVal strMitt As String, ByVal strA As String, ByVal strCc As String, ByVal strCcn As String, ByVal strHtml As String, ByVal strTesto As String, ByVal arAllegati As ArrayList, ByVal strMeeting As String, Optional ByVal bNoThread As Boolean = False) As Boolean
        Dim bBozza As Boolean
        Dim strEmail As String = ""
        Dim lRiga As Integer = 0
        Dim i As Integer
        Dim th As Threading.Thread
        Try
            ' A blank sender is rejected before any table is changed.
            If strMitt.Trim = "" Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128974781799768243, "Specificare un mittente")))
                Return False
            End If

            'cancello tutti i destinatari diversi da B e rinumero quelli rimasti
            For i = dsShared.Tables("EMAILDES").Rows.Count - 1 To 0 Step -1
                ' The loop runs backwards so that deleting rows does not shift the rows still to
                ' be visited. Kept "B" rows are numbered in reverse order. For example, rows B, T,
                ' B become: the last B gets 0, the T is deleted, and the first B gets 1.
                If NTSCStr(dsShared.Tables("EMAILDES").Rows(i).Item("emd_tipodes")) <> "B" Then
                    dsShared.Tables("EMAILDES").Rows(i).Delete()
                Else
                    dsShared.Tables("EMAILDES").Rows(i)("emd_riga") = lRiga
                    lRiga += 1
                End If
            Next i
            ' The attachment rows are emptied before the email is built again.
            dsShared.Tables("EMAILALL").Clear()

            'ottengo la desrizione dell'utente e il mittente dalla combo
            Dim strDittaMitt As String = ""
            Dim strMittUtente As String = ""
            ' Splits the combo value into the company and the user's sender address. Only the
            ' sender address is stored in em_mitt.
            RitornaEmailEDittaDaCombo(strMitt, strDittaMitt, strMittUtente)
            dsShared.Tables("EMAILS").Rows(0).Item("em_mitt") = strMittUtente

            'verifico se il testo è con msgtextformat
            If dsShared.Tables("EMAILS").Columns.Contains("em_testomsgtxt") Then
                dsShared.Tables("EMAILS").Rows(0)("em_testomsgtxt") = strTesto
            End If

            ' AcceptChanges physically removes the deleted rows. This keeps Rows.Count - 1
            ' pointing at the newly added recipient in the loops below.
            dsShared.AcceptChanges()

            'verifico se il mittente esiste e ctrl blacklist nel caso di mittente XNTS e creo un destinatario NUL se in blacklist
            VerificaMittente(NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")))

            'verifica dati documento collegato
            If Not VerificaDati() Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129058671430697491, "Dati documento non venrificati. Impossibile continuare")))
                Return False
            End If

            ' Loads the account configuration for this sender and the current user into dttDati.
            ' No rows means the account is not set up.
            If Not oCldWmai.DatiSpedizione(NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")), oApp.User.Nome, dttDati) Then
                Return False
            End If
            If dttDati.Rows.Count = 0 Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129058668313490041, "Account non configurato. Impossibile inviare le e-mail")))
                Return False
            End If

            'NoCodificaBase64
            bNoCodificaBase64 = CBool(oCldWmai.GetSettingBus("BSEMWMAI", "OPZIONI", ".", "NoCodificaBase64_" & NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")), "0", ".", "0"))
            'creo i destinatari TO
            If strA.Trim <> "" Then
                ' Splitting can produce empty or padded entries, for example from a trailing ";".
                ' These are cleaned and skipped below.
                strDestA = strA.Split(";"c)
            Else
                strDestA = Nothing
            End If

            'creo i destinatari CC
            If strCc.Trim <> "" Then
                strDestCc = strCc.Split(";"c)
            Else
                strDestCc = Nothing
            End If

            'creo i destinatari CCN
            If strCcn.Trim <> "" Then
                strDestCcn = strCcn.Split(";"c)
            Else
                strDestCcn = Nothing
            End If

            'Verifico l'indirizzo dei destinatari e lo metto in lower case
            If strDestA IsNot Nothing Then
                For i = 0 To strDestA.Length - 1
                    strDestA(i) = strDestA(i).Replace("'", "").Replace("""", "").Trim
                    If strDestA(i) <> "" Then
                        ' A blank row is added before VerificaDestinatario runs. The type code is
                        ' then written to the last row of the table: T for To, C for Cc, D for
                        ' Bcc.
                        dsShared.Tables("EMAILDES").Rows.Add()
                        VerificaDestinatario(strDestA(i))
                        dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1).Item("emd_tipodes") = "T"
                    End If
                Next i
            End If
            If strDestCc IsNot Nothing Then
                For i = 0 To strDestCc.Length - 1
                    strDestCc(i) = strDestCc(i).Replace("'", "").Replace("""", "").Trim
                    If strDestCc(i).Trim <> "" Then
                        dsShared.Tables("EMAILDES").Rows.Add()
                        VerificaDestinatario(strDestCc(i))
                        dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1).Item("emd_tipodes") = "C"
                    End If
                Next i
            End If
            If strDestCcn IsNot Nothing Then
                For i = 0 To strDestCcn.Length - 1
                    strDestCcn(i) = strDestCcn(i).Replace("'", "").Replace("""", "").Trim
                    If strDestCcn(i).Trim <> "" Then
                        dsShared.Tables("EMAILDES").Rows.Add()
                        VerificaDestinatario(strDestCcn(i))
                        dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1).Item("emd_tipodes") = "D"
                    End If
                Next i
            End If

            ' The "GeneraAttivit" event is raised only when that option is on and the account's
            ' em_useimap is "S".
            lAttivitDaInviare = 0
            If bGeneraAttivitPreInvioEmail AndAlso NTSCStr(dttDati.Rows(0).Item("em_useimap")) = "S" Then
                ThrowRemoteEvent(New NTSEventArgs("GeneraAttivit", ""))
            End If

            ' CreaEmail returns the built message in strEmail, which is later passed to
            ' ThreadInvio through strEmailGlob.
            If Not CreaEmail(strDestA, strDestCc, strDestCcn, strHtml, strTesto, arAllegati, strMeeting, strEmail) Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128962839159563578, "Errore durante la creazione dell'e-mail. Impossibile spedirla")))
                Return False
            End If

            ' bBozza is taken from lBozza before SalvaEmail is called, so it reflects the state
            ' before saving.
            bBozza = (lBozza = 0)

            'metto l'email in stadio B e uso il motore per inviare l'email
            dsShared.Tables("EMAILS").Rows(0).Item("em_tipo") = "B"


            ' Before saving, em_mailserver gets the sender address and em_letta is set to "N".
            dsShared.Tables("EMAILS").Rows(0).Item("em_mailserver") = dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")
            dsShared.Tables("EMAILS").Rows(0).Item("em_letta") = "N"
            If Not oCldWmai.SalvaEmail(dsShared, lIdMailOrigine, lBozza) Then
                Return False
            End If

            ' The user-level setting wins. The value " " means it is not set, and in that case the
            ' company-level setting is read, with a default of "0".
            Dim strDfltNoInvio As String = oCldWmai.GetSettingBus("BSXXCMAI", "OPZIONIUT", ".", "DefaultNoInvio", " ", " ", " ")
            Dim bDefltNoInvio As Boolean
            If strDfltNoInvio = " " Then
                bDefltNoInvio = CBool(oCldWmai.GetSettingBus("BSXXCMAI", "OPZIONI", ".", "DefaultNoInvio", "0", " ", "0"))
            Else
                ' When the user setting exists but bDaInviaMailSelezionate is true, bDefltNoInvio
                ' stays False, so the email is sent.
                If Not Me.bDaInviaMailSelezionate Then
                    bDefltNoInvio = CBool(strDfltNoInvio)
                End If
            End If
            ' A draft with no-send as the default is already saved at this point. lFineThread = 2
            ' marks it as finished without sending.
            If bBozza AndAlso bDefltNoInvio Then
                lFineThread = 2
                Return True
            End If


            If dttDati.Rows.Count = 0 Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128962839159563577, "Errore durante l'invio dell'e-mail")))
                Return False
            End If
            ' These fields are the only way to pass data to ThreadInvio, because it takes no
            ' parameters.
            strEmailGlob = strEmail
            strMittGlob = NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_mitt"))
            lFineThread = 0
            ' lFineThread is reset and bInThread is set before Start, so both are in place when
            ' the thread begins. When run inline, bInThread is cleared only after ThreadInvio
            ' returns.
            If Not bNoThread Then
                th = New Threading.Thread(AddressOf ThreadInvio)
                bInThread = True
                th.Start()
            Else
                ThreadInvio()
                bInThread = False
            End If

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function
#End Region

End Class
