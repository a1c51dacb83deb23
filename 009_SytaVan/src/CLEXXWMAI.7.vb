' Two jobs share this partial class. PreparaDatiDb fills the shared dataset tables EMAILS and
' EMAILALL for one message and writes attachment contents to disk. The other methods run one SMTP
' client session in a fixed order: Connessione, Login, SetMittente, one SetDestinatario per
' recipient, InviaMessaggio, then Disconnessione. Every step writes commands with SendToServer and
' checks the expected reply code with GestioneErroreSMTP. All steps share the oTcpClient, swOut
' and srIn fields, and PreparaDatiDb also reassigns swOut to write its files, so it replaces the
' session writer if it runs during a session.
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.Threading.Thread
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Security.Authentication

Imports SytaVan.CLN__CLN
Imports SytaVan.CLN__STD
Imports SytaVan.CLS__LOG
Imports SytaVan.CLS__CPY
Imports SytaVan.UTLSTRIPHTML
Partial Public Class CLEXXWMAI
	Inherits CLE__BASN

    ''' <summary>
    ''' Returns True once every attachment and inline part has an EMAILALL row and a file, and the
    ''' first EMAILS row is filled. On an exception it reports through GestError and returns False
    ''' by default.
    ''' </summary>
    Public Overridable Function PreparaDatiDb(ByVal dttAllegati As DataTable, ByVal dttCid As DataTable, ByVal strIdMsgserver As String, ByVal strHtml As String, ByVal strTesto As String, ByVal strMsgId As String, ByVal strMeeting As String, ByVal strCartella As String) As Boolean

        Dim dtr As DataRow
        Dim dtrAlle As DataRow
        Dim lStart As Integer
        Dim lEnd As Integer
        Dim arParti As String()
        Try

            If strHtml.Trim() <> "" Then
                ' Removes only the first tag containing "http-equiv=". It finds that text, steps
                ' back to the nearest "<" before it, then cuts through the next ">". For example,
                ' "<head><meta http-equiv=x></head>" becomes "<head></head>".
                lStart = strHtml.IndexOf("http-equiv=", StringComparison.CurrentCultureIgnoreCase)
                If lStart <> -1 Then
                    ' Searching only the prefix before the match finds the "<" that opens the same
                    ' tag, not a later one.
                    lStart = strHtml.Substring(0, lStart).LastIndexOf("<", StringComparison.CurrentCultureIgnoreCase)
                    If lStart <> -1 Then
                        lEnd = strHtml.IndexOf(">", lStart, StringComparison.CurrentCultureIgnoreCase)
                        If lEnd <> -1 Then
                            strHtml = strHtml.Substring(0, lStart) + strHtml.Substring(lEnd + 1)
                        End If
                    End If
                End If
            End If

            For Each dtr In dttAllegati.Rows
                dsShared.Tables("EMAILALL").Rows.Add()
                ' Rows.Add() with no arguments appends an empty row, which is then fetched as the
                ' last row so its columns can be set.
                dtrAlle = dsShared.Tables("EMAILALL").Rows(dsShared.Tables("EMAILALL").Rows.Count - 1)
                dtrAlle("codditt") = strDittaCorrente
                ' The row number is the zero-based position in EMAILALL, so numbering continues
                ' across both loops and after any rows already present. With an empty table, two
                ' attachments get 0 and 1, and the first inline part gets 2.
                dtrAlle("ema_riga") = dsShared.Tables("EMAILALL").Rows.Count - 1
                dtrAlle("ema_nomf") = dtr("nome")
                dtrAlle("ema_cid") = ""
                ' Reads row 0 of EMAILS, so that row must already exist whenever there is at least
                ' one attachment. Otherwise the exception goes to the catch block.
                dtrAlle("ema_folder") = NTSCStr(dsShared.Tables("EMAILS").Rows(0)("em_mitt")) + "\" + strIdMsgserver

                ' Splits the content type on "/" or "\" and keeps the last piece, so
                ' "application/pdf" gives "pdf" and "application/msword" gives "msword". An empty
                ' type gives "", which falls through to the extension test.
                arParti = NTSCStr(dtr("ctype")).Split("\/".ToCharArray())
                Dim strTipoFile As String = arParti(arParti.Length - 1).ToLower()

                If strTipoFile = "msword" Then
                    dtrAlle("ema_tipoall") = "D"
                ElseIf strTipoFile = "pdf" Or strTipoFile = "x-pdf" Then
                    dtrAlle("ema_tipoall") = "P"
                Else
                    ' The extension is the text after the last dot: "report.final.DOCX" gives
                    ' "docx", so the type is "D". A name with no dot is compared as a whole.
                    arParti = NTSCStr(dtr("nome")).Split(".".ToCharArray())

                    Dim strEstensione = arParti(arParti.Length - 1).ToLower
                    If strEstensione = "doc" Or strEstensione = "docx" Then
                        dtrAlle("ema_tipoall") = "D"
                    ElseIf strEstensione = "pdf" Then
                        dtrAlle("ema_tipoall") = "P"
                    Else
                        ' Any type that is neither Word nor PDF is stored as "A".
                        dtrAlle("ema_tipoall") = "A"
                    End If
                End If

                If Not Directory.Exists(strAllegatiDir + "\allegati\" + NTSCStr(dtrAlle("ema_folder"))) Then
                    Directory.CreateDirectory(strAllegatiDir + "\allegati\" + NTSCStr(dtrAlle("ema_folder")))
                End If

                ' The file is named only by the row number, with no extension. StreamWriter(path)
                ' overwrites an existing file of that name and writes the "file" column as text.
                swOut = New StreamWriter(strAllegatiDir + "\allegati\" + NTSCStr(dtrAlle("ema_folder")) + "\" + NTSCStr(dtrAlle("ema_riga")))
                swOut.Write(NTSCStr(dtr("file")))
                swOut.Flush()
                swOut.Close()

                dtrAlle = Nothing
            Next

            For Each dtr In dttCid.Rows
                dsShared.Tables("EMAILALL").Rows.Add()
                dtrAlle = dsShared.Tables("EMAILALL").Rows(dsShared.Tables("EMAILALL").Rows.Count - 1)
                dtrAlle("codditt") = strDittaCorrente
                dtrAlle("ema_riga") = dsShared.Tables("EMAILALL").Rows.Count - 1
                dtrAlle("ema_nomf") = dtr("nome")
                ' The content id is wrapped in angle brackets, so "img1" is stored as "<img1>".
                dtrAlle("ema_cid") = "<" + NTSCStr(dtr("cid")) + ">"
                dtrAlle("ema_folder") = NTSCStr(dsShared.Tables("EMAILS").Rows(0)("em_mitt")) + "\" + strIdMsgserver

                arParti = NTSCStr(dtr("ctype")).Split("\/".ToCharArray())
                Dim strTipoFile As String = arParti(arParti.Length - 1).ToLower()

                If strTipoFile = "msword" Then
                    dtrAlle("ema_tipoall") = "D"
                ElseIf strTipoFile = "pdf" Or strTipoFile = "x-pdf" Then
                    dtrAlle("ema_tipoall") = "P"
                Else
                    arParti = NTSCStr(dtr("nome")).Split(".".ToCharArray())

                    Dim strEstensione = arParti(arParti.Length - 1).ToLower
                    If strEstensione = "doc" Or strEstensione = "docx" Then
                        dtrAlle("ema_tipoall") = "D"
                    ElseIf strEstensione = "pdf" Then
                        dtrAlle("ema_tipoall") = "P"
                    Else
                        dtrAlle("ema_tipoall") = "A"
                    End If
                End If

                'salva il file solo se non è un allegato di tipo e-mail

                If NTSCStr(dtr("ctype")) <> "EMAIL" Then
                    ' Rows whose ctype is exactly "EMAIL" (a case-sensitive test) still get an
                    ' EMAILALL row and a type code, but no file.
                    If Not Directory.Exists(strAllegatiDir + "\allegati\" + NTSCStr(dtrAlle("ema_folder"))) Then
                        Directory.CreateDirectory(strAllegatiDir + "\allegati\" + NTSCStr(dtrAlle("ema_folder")))
                    End If

                    swOut = New StreamWriter(strAllegatiDir + "\allegati\" + NTSCStr(dtrAlle("ema_folder")) + "\" + NTSCStr(dtrAlle("ema_riga")))
                    swOut.Write(NTSCStr(dtr("file")))
                    swOut.Flush()
                    swOut.Close()

                End If
                dtrAlle = Nothing
            Next

            ' Because the loops above already read row 0, this row is added here only when both
            ' input tables were empty.
            If dsShared.Tables("EMAILS").Rows.Count = 0 Then
                dsShared.Tables("EMAILS").Rows.Add()
            End If
            dtr = dsShared.Tables("EMAILS").Rows(0)
            dtr("codditt") = strDittaCorrente
            dtr("em_cartella") = strCartella
            dtr("em_tipo") = strTipo
            ' HTML wins over plain text whenever it is non-blank after the tag removal above.
            If strHtml.Trim() <> "" Then
                dtr("em_tptesto") = "H"
                dtr("em_testomsg") = strHtml
            Else
                dtr("em_tptesto") = "P"
                dtr("em_testomsg") = strTesto
            End If
            ' The message is stored as read, with a fixed charset, and both send and receive times
            ' are set to now.
            dtr("em_letta") = "S"
            dtr("em_charset") = "UTF-8"
            dtr("em_idmsgest") = strMsgId
            dtr("em_idmsgserver") = strIdMsgserver
            dtr("em_dtorsent") = Now()
            dtr("em_dtorrec") = Now()
            ' The expiry is a fixed far-off date parsed by IntSetDate from the string shown.
            dtr("em_dtorscad") = IntSetDate("31/12/2099")
            dtr("em_inoltrrepl") = "N"
            dtr("em_meeting") = strMeeting
            ' While drafts are being saved, em_richric keeps its existing value.
            If Not bSalvataggioBozze Then
                dtr("em_richric") = " "
            End If

            dtr = Nothing

            PreparaDatiDb = True

        Catch ex As Exception

            ' GestErrorCallThrow picks one of two outcomes: throw an NTSException to the caller,
            ' or raise a remote event and return False.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function
    ''' <summary>
    ''' Accepts the server certificate only when the check reports no policy errors. It is used by
    ''' the retry in Connessione and by STARTTLS in Login.
    ''' </summary>
    Public Overridable Function CertificateValidationCallback(ByVal sender As Object, ByVal certificate As X509Certificate, _
                                                              ByVal chain As X509Chain, _
                                                              ByVal sslPolicyErrors As SslPolicyErrors) As Boolean

        Return sslPolicyErrors = SslPolicyErrors.None

    End Function
    ''' <summary>
    ''' Opens the TCP connection, optionally wrapped in SSL from the start, and returns the result
    ''' of checking the server greeting (reply 220). If bConnessioneAperta is already set, it
    ''' returns True without connecting.
    ''' </summary>
    Public Overridable Function Connessione(ByVal strServer As String, ByVal lPorta As Integer, ByVal bSecureSSL As Boolean) As Boolean
        Try
            If bConnessioneAperta Then
                Return True
            End If
            ' Or, not OrElse, so both tests always run. A blank server or port 0 raises a
            ' configuration event and returns False.
            If strServer.Trim() = "" Or lPorta = 0 Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129055314923809210, "Account di posta non configurato." + vbCrLf + _
                                                                     "Impossibile spedire e-mail")))
                Return False
            Else

                oTcpClient = New TcpClient()
                oTcpClient.Connect(strServer, lPorta)

                If bSecureSSL Then
                    Dim sslStream As New SslStream(oTcpClient.GetStream())

                    Try
                        ' The first handshake uses the default validation. A failed handshake
                        ' leaves the stream unusable, so the catch opens a fresh TCP connection
                        ' and tries again with CertificateValidationCallback. If that retry fails,
                        ' its exception goes to the outer handlers.
                        sslStream.AuthenticateAsClient(strServer)

                    Catch ex As Exception

                        sslStream.Close()
                        oTcpClient = New TcpClient()
                        oTcpClient.Connect(strServer, lPorta)
                        sslStream = New SslStream(oTcpClient.GetStream(), False, AddressOf CertificateValidationCallback)
                        sslStream.AuthenticateAsClient(strServer)

                    End Try
                    swOut = New StreamWriter(sslStream)

                    ' The reader detects the encoding from a byte order mark. The writer uses the
                    ' StreamWriter default UTF-8.
                    srIn = New StreamReader(sslStream, True)
                Else

                    swOut = New StreamWriter(oTcpClient.GetStream)
                    srIn = New StreamReader(oTcpClient.GetStream(), True)

                End If

                Return GestioneErroreSMTP(220)
            End If
        Catch e As SocketException
            ' A SocketException, typically from Connect, is stored in strLastError, raised as an
            ' event, and the method returns False.
            strLastError = oApp.Tr(Me, 129163093877500000, "Impossibile contattare il server." + vbCrLf + "Verificare che i dati siano corretti e che il server sia raggiungibile")
            ThrowRemoteEvent(New NTSEventArgs("", strLastError))
            Return False
        Catch e As IOException
            strLastError = oApp.Tr(Me, 130168164751669184, "Collegamento al server fallito." + vbCrLf + "Verificare che i dati siano corretti " & _
                                                           "(indirizzo server, porta, SSL).")
            ThrowRemoteEvent(New NTSEventArgs("", strLastError))
            Return False
        Catch ex As Exception
            ' In thread mode, errors are queued in oException with matching entries in
            ' strInfoError, and no event is raised. The method returns False.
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
    End Function

    ''' <summary>
    ''' Sends EHLO, falling back to HELO, optionally upgrades with STARTTLS, then runs AUTH LOGIN
    ''' with the user name and password Base64-encoded.
    ''' </summary>
    Public Overridable Function Login(ByVal strUser As String, ByVal strPassCript As String) As Boolean
        Try
            ' Passed to GestioneErroreSMTP with the 334 check, where a value of 2 later ends the
            ' login early.
            Dim lAuth As Integer = 1
            Dim bUsaTls As Boolean

            ' The literal loopback address is sent as the client identity. HELO is tried only when
            ' the EHLO reply is not 250.
            If Not SendToServer("EHLO [127.0.0.1]") Then
                Return False
            End If

            If Not GestioneErroreSMTP(250) Then
                If Not SendToServer("HELO [127.0.0.1]") Then
                    Return False
                End If

                If Not GestioneErroreSMTP(250) Then
                    Return False
                End If
            End If

            ' The per-user setting UsaTls_<user> is read first, and the global UsaTls is read only
            ' when that one is false. The default "0" converts to False.
            bUsaTls = _
                CType(oCldWmai.GetSettingBus("BSXXWMAI", "OPZIONI", ".", "UsaTls_" & strUser, "0", ".", "0"), Boolean)

            If Not bUsaTls Then
                bUsaTls = _
                    CType(oCldWmai.GetSettingBus("BSXXWMAI", "OPZIONI", ".", "UsaTls", "0", ".", "0"), Boolean)
            End If

            If bUsaTls Then
                If Not SendToServer("STARTTLS") Then
                    Return False
                End If

                If Not GestioneErroreSMTP(250) Then
                    Return False
                End If

                ' The TLS layer is built on the same TCP stream already used for the plain
                ' session.
                Dim sslStream As New SslStream(oTcpClient.GetStream(), False, AddressOf CertificateValidationCallback)

                ' strServer here is the class member, not Connessione's parameter, so it must hold
                ' the host name the certificate is checked against. TLS 1.0 to 1.2 are allowed,
                ' and revocation is not checked.
                sslStream.AuthenticateAsClient(strServer, Nothing, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, False)

                swOut = New StreamWriter(sslStream)
                srIn = New StreamReader(sslStream, True)

                ' After STARTTLS the session starts over, so the greeting is sent again over the
                ' encrypted streams.
                If Not SendToServer("EHLO [127.0.0.1]") Then
                    Return False
                End If

                If Not GestioneErroreSMTP(250) Then
                    If Not SendToServer("HELO [127.0.0.1]") Then
                        Return False
                    End If

                    If Not GestioneErroreSMTP(250) Then
                        Return False
                    End If
                End If
            End If

            ' An empty user name skips authentication and counts as success.
            If strUser <> "" Then

                If Not SendToServer("AUTH LOGIN") Then
                    Return False
                End If

                ' 334 is the server's prompt for the next AUTH LOGIN value.
                If Not GestioneErroreSMTP(334, lAuth) Then
                    Return False
                End If

                'lAuth = 2 già in autorizzazione
                If lAuth = 2 Then
                    Return True
                End If

                'Username
                If Not SendToServer(Convert.ToBase64String(UTF8Encoding.UTF8.GetBytes(strUser))) Then
                    Return False
                End If

                If Not GestioneErroreSMTP(334) Then
                    Return False
                End If

                ' The stored password is passed through Decodifica before being encoded and sent.
                Decodifica(strPassCript)

                'Password
                If Not SendToServer(Convert.ToBase64String(UTF8Encoding.UTF8.GetBytes(strPassCript))) Then
                    Return False
                End If

                ' 235 means the server accepted the credentials.
                Return GestioneErroreSMTP(235)

            Else
                Return True
            End If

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
    End Function
    ''' <summary>
    ''' Sets the envelope sender. It must follow a successful Login and come before any
    ''' SetDestinatario.
    ''' </summary>
    Public Overridable Function SetMittente(ByVal strMittente As String) As Boolean
        Try

            If Not SendToServer("MAIL FROM:<" + strMittente + ">") Then
                Return False
            End If

            Return GestioneErroreSMTP(250)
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
    End Function
    ''' <summary>
    ''' Adds one envelope recipient per call. A rejected address returns False without affecting
    ''' recipients already accepted.
    ''' </summary>
    Public Overridable Function SetDestinatario(ByVal strEmailDest As String) As Boolean
        Try

            If Not SendToServer("RCPT TO:<" + strEmailDest + ">") Then
                Return False
            End If

            Return GestioneErroreSMTP(250)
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
    End Function
    ''' <summary>
    ''' DATA must get reply 354 before the body is sent. The final 250 means the server accepted the
    ''' message.
    ''' </summary>
    Public Overridable Function InviaMessaggio(ByVal strEmail As String) As Boolean
        Try

            If Not SendToServer("DATA") Then
                Return False
            End If

            If Not GestioneErroreSMTP(354) Then
                Return False
            End If


            ' A space is inserted before every CRLF that follows a dot, so "end." followed by CRLF
            ' is sent as "end. " followed by CRLF.
            If Not SendToServer(strEmail.Replace("." + vbCrLf, ". " + vbCrLf)) Then
                Return False
            End If

            ' Sends the end-of-data marker.
            If Not SendToServer("." + vbCrLf) Then
                Return False
            End If

            If Not GestioneErroreSMTP(250) Then
                Return False
            End If

            Return True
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
    End Function
    ''' <summary>
    ''' While bTieniConnessioneAperta is set, nothing is sent and bConnessioneAperta stays
    ''' unchanged, so the session stays open for later messages.
    ''' </summary>
    Public Overridable Function Disconnessione() As Boolean
        Try
            If bTieniConnessioneAperta Then
                Return True
            End If
            If Not SendToServer("QUIT") Then
                Return False
            End If

            ' The flag is cleared before the server's closing reply is read. That reply line is
            ' read and discarded without checking its code.
            bConnessioneAperta = False
            srIn.ReadLine()
            Return True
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
    End Function

End Class
