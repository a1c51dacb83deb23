' Handles the SMTP dialogue, prepares HTML bodies and saves drafts for a mail client.
' GestioneErroreSMTP reads and judges each server reply, ScartaDatiRimanenti drops leftover
' buffered reply text, and SendToServer writes each command; all three share the srIn and swOut
' streams and the strLastError text. CreaHtml calls TrascodificaCidPresenti, which calls
' DecodificaAllegato, so that inline images referenced by cid end up as files under a per-session
' folder. SalvaBozze rebuilds the EMAILS, EMAILALL and EMAILDES tables of dsShared before handing
' them to SalvaEmail. When bInThread is set, exceptions are queued in oException and strInfoError
' rather than raised, and Boolean functions then return False by default.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP

Partial Public Class CLEXXWMAI
    Inherits CLE__BASN

    ''' <summary>
    ''' Reads one reply line and returns True when it may be treated as success for the expected
    ''' code lCod. Codes 250 and 220 are accepted whatever lCod is. lSkip is ByRef: passing 1 lets a
    ''' 503 reply count as success, and the caller sees 2 afterwards.
    ''' </summary>
    Public Overridable Function GestioneErroreSMTP(ByVal lCod As Integer, Optional ByRef lSkip As Integer = 0) As Boolean
        Dim strMsg As String
        Dim strRispostaSplit() As String
        Dim strRispostaTmp As String
        Dim strRispostaSplit2() As String
        Try
            ' Nothing means the server closed the stream, so the method reports a connection
            ' problem instead of parsing.
            strMsg = srIn.ReadLine

            If strMsg Is Nothing Then
                strLastError = oApp.Tr(Me, 131250565226949222, "Il server non ha risposto. Verificare la configurazione dell'account o la connessione a internet.")
                ThrowRemoteEvent(New NTSEventArgs("", strLastError))
                Return False
            End If

            If bLog = True Then
                LogWrite(strMsg, False)
            End If

            ' The reply code is the first three characters; a line shorter than that throws and
            ' ends up in the Catch block.
            Select Case strMsg.Substring(0, 3)
                Case "250"
                    'Prossimo comando
                    Do While strMsg.StartsWith("250-")
                        strMsg = srIn.ReadLine
                    Loop
                    Return True
                Case "220"
                    strRispostaSplit = strMsg.Split(" "c)
                    If strRispostaSplit.Length >= 2 Then
                        If strRispostaSplit(0) = "220" And lCod = 220 Then
                            ' The second word of the "220 name ..." greeting is kept as the server
                            ' name; the 220 that answers STARTTLS ("220 Ready to start TLS") is not
                            ' a greeting.
                            strServer = strRispostaSplit(1)
                        End If
                    End If
                    ' Any text still buffered after the 220 line is dropped so that the next
                    ' ReadLine starts on a fresh reply.
                    ScartaDatiRimanenti()
                    Return True
                Case Else
                    ' A code equal to lCod is not an error and falls through to the final Return
                    ' True.
                    If strMsg.Substring(0, 3) <> NTSCStr(lCod) Then
                        If lSkip = 1 And strMsg.Substring(0, 3) = "503" Then
                            lSkip = 2
                            Return True
                        End If

                        'correzione bugfix errore invio
                        If strMsg.IndexOf("-TURN") <> -1 Then
                            ' The text is written without CRLF and without Flush, and the rest of
                            ' the reply is discarded.
                            swOut.Write("502")
                            ScartaDatiRimanenti()
                            Return True
                        End If
                        strLastError = strMsg
                        ' Continuation lines are folded into strLastError. For "550-5.7.1
                        ' Rejected", Substring(4) gives "5.7.1 Rejected", the two-part split at
                        ' the first space gives "Rejected", and that is appended. The raised event
                        ' shows only the last line.
                        Do While strMsg.Substring(3, 1) = "-"
                            strMsg = srIn.ReadLine
                            strRispostaTmp = strMsg.Substring(4)
                            strRispostaSplit2 = strRispostaTmp.Split(New Char() {" "c}, 2)
                            strLastError += strRispostaSplit2(1)
                        Loop
                        '/
                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128963501703327766, "Messaggio di errore dal server: ") & strMsg))
                        ScartaDatiRimanenti()
                        Return False
                    End If
            End Select
            Return True
        Catch ex As Exception
            ' Inside a worker thread nothing is raised. The exception is queued and the function
            ' returns False.
            If bInThread Then
                oException.Add(ex)
                strInfoError.Add(oApp.InfoError)
            Else
                If GestErrorCallThrow() Then
                    Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
                Else
                    ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
                End If
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Throws away whatever the reader has already buffered from the socket; the reply-parsing code
    ''' calls it after a reply is settled.
    ''' </summary>
    Public Overridable Sub ScartaDatiRimanenti()
        Try
            srIn.DiscardBufferedData()
        Catch ex As Exception
            If bInThread Then
                oException.Add(ex)
                strInfoError.Add(oApp.InfoError)
            Else
                If GestErrorCallThrow() Then
                    Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
                Else
                    ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends one command line. It returns False without writing when the output stream was never
    ''' opened.
    ''' </summary>
    Public Overridable Function SendToServer(ByVal strMsg As String) As Boolean
        Try
            If swOut Is Nothing Then
                Return False
            End If
            swOut.Write(strMsg & vbCrLf)   'SMTP vuole CRLF, qualunque sia il fine riga del sistema
            ' Logging happens before Flush, so a command is logged even if flushing it then fails.
            If bLog = True Then
                LogWrite(strMsg, False)
            End If
            swOut.Flush()
            Return True
        Catch ex As Exception
            ' Exceptions whose message mentions TextWriter are treated as a lost connection. They
            ' get a user-facing message and stop the thread.
            If ex.Message.IndexOf("TextWriter", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                strLastError = oApp.Tr(Me, 131612657811672299, "Errore di comunicazione con il server." & vbCrLf & _
                                         "Verificare che la connessione ad internet e riprovare.") & vbNewLine & vbNewLine & ex.Message
                ThrowRemoteEvent(New NTSEventArgs("", strLastError))
                lFineThread = 1 'evita di fare successivi tentativi di salvataggio bozza
                Return False
            End If
            '/
            If bInThread Then
                oException.Add(ex)
                strInfoError.Add(oApp.InfoError)
            Else
                If GestErrorCallThrow() Then
                    Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
                Else
                    ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
                End If
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Prepares the HTML body in place. Embedded images are resolved first, and the body is left
    ''' unchanged if that fails.
    ''' </summary>
    Public Overridable Function CreaHtml(ByRef strHtml As String) As Boolean
        Try

            If TrascodificaCidPresenti(strHtml) = False Then
                Return False
            End If

            ' For text types P and R, every CRLF gets a preceding "<br>" so that line breaks
            ' survive in HTML. For example, "a" CRLF "b" becomes "a<br>" CRLF "b".
            If NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_tptesto")) = "P" Or NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_tptesto")) = "R" Then
                strHtml = strHtml.Replace(vbCrLf, "<br>" & vbCrLf)
            End If

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Goes through every attachment row and points each "cid:" reference in the HTML at a local
    ''' file copy. Rows without a content id are left alone.
    ''' </summary>
    Public Overridable Function TrascodificaCidPresenti(ByRef strHtml As String) As Boolean
        Dim strCid As String
        Dim drRowAll As DataRow
        Dim i As Integer
        Try
            For i = 0 To dsShared.Tables("EMAILALL").Rows.Count - 1
                ' Surrounding spaces and angle brackets are stripped, so "<img1@x>" becomes
                ' "img1@x" and matches "cid:img1@x" in the HTML.
                strCid = NTSCStr(dsShared.Tables("EMAILALL").Rows(i).Item("ema_cid")).Trim.Trim(Chr(60)).Trim(Chr(62)) '<>
                If strCid <> "" Then
                    drRowAll = dsShared.Tables("EMAILALL").Rows(i)

                    strHtml = strHtml.Replace("cid:" & strCid, "file://" & oApp.Dir & "\allegati\" & strCartellaId & "\" & NTSCStr(drRowAll.Item("ema_nomf")))

                    ' The stored file name is changed in the row itself, so later readers of
                    ' EMAILALL see the name with question marks replaced by spaces.
                    drRowAll.Item("ema_nomf") = NTSCStr(drRowAll.Item("ema_nomf")).Replace("?", " ") 'sostituisce eventuali caratteri strani

                    DecodificaAllegato(NTSCStr(drRowAll.Item("ema_folder")), NTSCInt(drRowAll.Item("ema_riga")), NTSCStr(drRowAll.Item("ema_nomf")))

                    drRowAll = Nothing
                End If
            Next

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies one stored attachment part into the session folder, decoding it from Base64 when
    ''' possible. It returns False when the name would resolve outside that folder.
    ''' </summary>
    Public Overridable Function DecodificaAllegato(ByVal strFolder As String, ByVal lRiga As Integer, ByVal strNome As String) As Boolean
        Dim strFolderDes As String
        Dim strRiga As String
        Dim strLine As New StringBuilder
        Dim bytBase64 As Byte()
        Dim fsOut As StreamWriter
        Dim oDirAll As DirectoryInfo
        Dim strFileDes As String

        Try
            strFolderDes = oApp.Dir & "\allegati\" & strCartellaId & "\"
            ' GetFullPath resolves any ".." in the name. A name like "..\x" then no longer starts
            ' with the folder path and is rejected.
            strFileDes = Path.GetFullPath(strFolderDes & strNome.Trim)
            If Not strFileDes.StartsWith(Path.GetFullPath(strFolderDes), StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
            ' The source part file is named by its row number. If that file is absent, a
            ' zero-padded name is tried, so row 7 reads "07". If neither exists, ReadAllText
            ' throws.
            If Not File.Exists(strAllegatiDir & "\allegati\" & strFolder & "\" & lRiga) Then
                strRiga = "0" & lRiga
            Else
                strRiga = lRiga.ToString
            End If
            strLine.Append(File.ReadAllText(strAllegatiDir & "\allegati\" & strFolder & "\" & strRiga))

            ' The folder is created and marked Hidden only the first time. An existing folder
            ' keeps its attributes.
            If Not Directory.Exists(strFolderDes) Then
                Directory.CreateDirectory(strFolderDes)
                oDirAll = New DirectoryInfo(strFolderDes)
                oDirAll.Attributes = FileAttributes.Hidden
            End If

            ' The writer overwrites, so an existing file with the same name is written anew.
            fsOut = New StreamWriter(strFileDes, False, encByte)

            Try

                ' Decoded bytes are turned into characters with encByte and written back through
                ' the same encoding.
                bytBase64 = Convert.FromBase64String(strLine.ToString)
                fsOut.Write(encByte.GetChars(bytBase64))

            Catch ex As Exception
                ' Text that is not valid Base64 makes FromBase64String throw, and the raw part
                ' text is written unchanged.
                fsOut.Write(strLine.ToString)
            End Try

            fsOut.Flush()
            fsOut.Close()

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Looks up a display name for an address and returns it through strNome. When the reply-to
    ''' field is blank, or when no lead, account or contact matches, it returns True and leaves
    ''' strNome untouched.
    ''' </summary>
    Public Overridable Function CercaNomeDaIndirizzo(ByVal strIndirizzo As String, ByRef strNome As String) As Boolean
        Dim dttTmp As New DataTable
        Dim strDitta As String

        Try
            If NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_indrisp")).Trim <> "" Then
                If oCldWmai.VerificaDittaPerContoDi(strIndirizzo, oApp.User.Nome, dttTmp) = False Then
                    Return False
                End If

                If dttTmp.Rows.Count = 0 Then
                    Return False
                Else
                    ' The current company is preferred when it appears among the companies linked
                    ' to the address; otherwise the first row returned is used.
                    If dttTmp.Select("codditt = '" & strDittaCorrente & "'").Length <> 0 Then
                        strDitta = strDittaCorrente
                    Else
                        strDitta = NTSCStr(dttTmp.Rows(0).Item("codditt"))
                    End If
                End If

                ' The lookups run in a fixed order: lead (CRM module), account (module flag), then
                ' contact. The first lookup that yields a row supplies descr1 and descr2 joined by
                ' a space.
                If bModCrm Then
                    If oCldWmai.CercaLead(strDitta, strIndirizzo, dttTmp) = False Then
                        Return False
                    End If

                    If dttTmp.Rows.Count <> 0 Then
                        strNome = NTSCStr(dttTmp.Rows(0).Item("le_descr1")) & " " & NTSCStr(dttTmp.Rows(0).Item("le_descr2"))
                        Return True
                    End If
                End If

                If bModEma Then
                    If oCldWmai.CercaConto(strDitta, strIndirizzo, dttTmp) = False Then
                        Return False
                    End If

                    If dttTmp.Rows.Count <> 0 Then
                        strNome = NTSCStr(dttTmp.Rows(0).Item("an_descr1")) & " " & NTSCStr(dttTmp.Rows(0).Item("an_descr2"))
                        Return True
                    End If
                End If

                If oCldWmai.CercaOrganig(strDitta, strIndirizzo, dttTmp) = False Then
                    Return False
                End If

                If dttTmp.Rows.Count <> 0 Then
                    strNome = NTSCStr(dttTmp.Rows(0).Item("og_descont")) & " " & NTSCStr(dttTmp.Rows(0).Item("og_descont2"))
                    Return True
                End If

            End If

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Saves the message being composed as a draft. bSalvataggioBozze is set for the duration and
    ''' cleared in Finally on every exit path.
    ''' </summary>
    Public Overridable Function SalvaBozze(ByVal strMitt As String, ByVal strA As String, ByVal strCc As String, ByVal strCcn As String, ByVal strHtml As String, ByVal strTesto As String, ByVal arAllegati As ArrayList, ByVal strMeeting As String) As Boolean
        Dim drRowDes() As DataRow
        Dim dttAllegati As New DataTable
        Try
            Dim strMsgId As String
            Dim ii As Integer
            Dim strEmailMitt As String
            Dim strDittaMitt As String
            Dim strIdMsgServer As String

            If strMitt.Trim = "" Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128974781833832051, "Specificare un mittente")))
                Return False
            End If

            bSalvataggioBozze = True
            If dsShared.Tables("EMAILS").Columns.Contains("em_testomsgtxt") Then
                dsShared.Tables("EMAILS").Rows(0).Item("em_testomsgtxt") = strTesto
            End If

            strEmailMitt = ""
            strDittaMitt = ""
            ' The sender combo value is split into an e-mail address and a company code, and both
            ' are written to the header row.
            RitornaEmailEDittaDaCombo(strMitt, strDittaMitt, strEmailMitt)
            dsShared.Tables("EMAILS").Rows(0).Item("em_mitt") = strEmailMitt
            dsShared.Tables("EMAILS").Rows(0).Item("codditt") = strDittaMitt

            'Svuoto TUTTO TRANNE i bcc
            dsShared.Tables("EMAILALL").Clear()
            drRowDes = dsShared.Tables("EMAILDES").Select("emd_tipodes <> 'B'")
            For ii = 0 To drRowDes.Length - 1
                drRowDes(ii).Delete()
            Next
            ' AcceptChanges removes the rows deleted above from the table outright, so they are
            ' not kept as pending deletions when recipients are added again.
            dsShared.Tables("EMAILDES").AcceptChanges()
            '/

            If GeneraAllegati(arAllegati, dttAllegati) = False Then
                Return False
            End If


            If strHtml.Trim <> "" Then
                If VerificaCid(strHtml, dttCid) = False Then
                    Return False
                End If
            End If

            ' The message id and the server id are assembled from clock parts and text lengths.
            strMsgId = "<" & Now.Minute & strAllegatiDir.Length & Now.DayOfYear & strTesto.Length & Now.Hour & strTesto.Length & Now.Millisecond & oApp.User.Nome.Length & Now.Second & strTesto.Length & "@mailhost.example>"

            strIdMsgServer = "BNET" & strTesto.Length & strAllegatiDir.Length & Now.DayOfYear & strTesto.Length & strAllegatiDir.Length & strTesto.Length & Now.Minute & Now.Millisecond & oApp.User.Nome.Length & Now.Hour & Now.Second

            If oCldWmai.DatiSpedizione(NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")), oApp.User.Nome, dttDati) = False Then
                Return False
            End If

            ' Accounts flagged for IMAP use a fixed folder name; other accounts use the translated
            ' drafts folder name.
            If NTSCStr(dttDati.Rows(0).Item("em_useimap")) = "S" Then
                If PreparaDatiDb(dttAllegati, dttCid, strIdMsgServer, strHtml, strTesto, strMsgId, strMeeting, "Bozze Business") = False Then
                    Return False
                End If
            Else
                If PreparaDatiDb(dttAllegati, dttCid, strIdMsgServer, strHtml, strTesto, strMsgId, strMeeting, oApp.Tr(Me, 128974762944595151, "Bozze")) = False Then
                    Return False
                End If
            End If

            If strA.Trim <> "" Then
                ' Recipient fields are split on semicolons, and blank entries are skipped in the
                ' loops below.
                strDestA = strA.Split(";"c)
            Else
                strDestA = Nothing
            End If
            If strCc.Trim <> "" Then
                strDestCc = strCc.Split(";"c)
            Else
                strDestCc = Nothing
            End If
            If strCcn.Trim <> "" Then
                strDestCcn = strCcn.Split(";"c)
            Else
                strDestCcn = Nothing
            End If

            If strDestA IsNot Nothing Then
                For Each strDest As String In strDestA
                    If strDest.Trim <> "" Then
                        ' A new empty row is added before VerificaDestinatario runs, and the type
                        ' is then set on the last row of the table. T, C and D mark To, Cc and
                        ' Bcc.
                        dsShared.Tables("EMAILDES").Rows.Add()
                        VerificaDestinatario(strDest.Trim)
                        dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1).Item("emd_tipodes") = "T"
                    End If
                Next
            End If
            If strDestCc IsNot Nothing Then
                For Each strDest As String In strDestCc
                    If strDest.Trim <> "" Then
                        dsShared.Tables("EMAILDES").Rows.Add()
                        VerificaDestinatario(strDest.Trim)
                        dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1).Item("emd_tipodes") = "C"
                    End If
                Next
            End If
            If strDestCcn IsNot Nothing Then
                For Each strDest As String In strDestCcn
                    If strDest.Trim <> "" Then
                        dsShared.Tables("EMAILDES").Rows.Add()
                        VerificaDestinatario(strDest.Trim)
                        dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1).Item("emd_tipodes") = "D"
                    End If
                Next
            End If

            'Mittente e server POP3
            dsShared.Tables("EMAILS").Rows(0).Item("em_nomemitt") = dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")
            ' Both the sender name and the mail server field take the sender address.
            dsShared.Tables("EMAILS").Rows(0).Item("em_mailserver") = dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")
            '/

            If oCldWmai.SalvaEmail(dsShared, lIdMailOrigine, lBozza) = False Then
                Return False
            End If

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        Finally
            bSalvataggioBozze = False
        End Try
    End Function

End Class
