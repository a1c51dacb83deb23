Imports SytaVan.CLN__STD
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.IO
Imports System.Text
Imports System.Threading

Partial Public Class CLEXXWMAI
    Inherits SytaVan.CLE__BASN

    'Gestione IMAP

    Public Overridable Function ApriContatto(ByRef dttOut As DataTable) As Boolean

        ' Prepares a one-row contact table: the data layer fills in the table's structure, the row
        ' gets defaults, then the table is shared and its column events are hooked. If the data
        ' layer fails the method returns False, and on an exception it returns False unless the
        ' error is rethrown.
        Try

            If Not oCldWmai.ApriContattoFitt(dttOut) Then
                Return False
            End If

            ' The defaults go in row 0, the only row that SalvaContatto later reads: type "E",
            ' zero identifiers, an empty operator and single-space name and email.
            dttOut.Rows.Add()
            dttOut.Rows(0)("xx_tipo") = "E"
            dttOut.Rows(0)("xx_conto") = 0
            dttOut.Rows(0)("xx_lead") = 0
            dttOut.Rows(0)("xx_operat") = ""
            dttOut.Rows(0)("xx_organig") = 0
            dttOut.Rows(0)("xx_nome") = " "
            dttOut.Rows(0)("xx_email") = " "
            dttOut.TableName = "CONTATTI"
            ' dttShared now refers to the caller's table, so edits made through the bound UI reach
            ' the column handlers below.
            dttShared = dttOut

            ' The handlers are attached only after the defaults are set, so filling row 0 does not
            ' run the Before/After dispatch or raise GRIAGG events.
            AddHandler dttShared.ColumnChanging, AddressOf Me.BeforeColUpdateMOCO
            AddHandler dttShared.ColumnChanged, AddressOf Me.AfterColUpdateMOCO
            ' AcceptChanges makes the defaults the row's original values, so the new contact
            ' starts with no pending changes.
            dttShared.AcceptChanges()
            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try

    End Function

    ''' <summary>
    ''' Appends one recipient row to the shared EMAILDES table, copying operator, type, lead,
    ''' organisation entry and account from row 0 of the contact table. The email, display name and
    ''' id are left as placeholders.
    ''' </summary>
    Public Overridable Function SalvaContatto(ByRef dttContatto As DataTable) As Boolean

        Try

            dsShared.Tables("EMAILDES").Rows.Add()
            With dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1)
                .Item("codditt") = strDittaCorrente
                .Item("emd_opdest") = dttContatto.Rows(0)("xx_operat")
                .Item("emd_tipodest") = dttContatto.Rows(0)("xx_tipo")
                .Item("emd_leaddest") = dttContatto.Rows(0)("xx_lead")
                .Item("emd_ogprogr") = dttContatto.Rows(0)("xx_organig")
                .Item("emd_contodest") = dttContatto.Rows(0)("xx_conto")
                .Item("emd_id") = 0
                ' Count - 1 is taken after the Add, so it is the new row's zero-based position:
                ' with two rows already present, the new row gets emd_riga = 2.
                .Item("emd_riga") = dsShared.Tables("EMAILDES").Rows.Count - 1
                .Item("emd_dest") = " "
                .Item("emd_tipodes") = "B"
                .Item("emd_nomedest") = " "
            End With

            ' Only the contact table is accepted; the new EMAILDES row keeps its Added state for
            ' whatever saves the dataset.
            dttContatto.AcceptChanges()

            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try

    End Function


#Region "Moco"

    ''' <summary>
    ''' Runs on ColumnChanging. When the proposed value equals the current one, compared as strings
    ''' by ValoriUguali, the column is marked as unchanged and no hook runs. Otherwise reflection
    ''' looks for a public method named after the column, for example BeforeColUpdateMOCO_xx_tipo
    ''' for xx_tipo. If there is no such method, nothing happens.
    ''' </summary>
    Public Overridable Sub BeforeColUpdateMOCO(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Dim strFnName As String, fnEvent As System.Reflection.MethodInfo

        Try
            If ValoriUguali(e.ProposedValue.ToString, e.Row.Item(e.Column.ColumnName).ToString) Then
                ' Adds a marker in the form "XX_NOME;" that AfterColUpdateMOCO consumes, so a
                ' ColumnChanging with no real change also suppresses the matching ColumnChanged
                ' work.
                strPrevCelValue &= e.Column.ColumnName.ToUpper & ";"
                Exit Sub
            End If

            strFnName = "BeforeColUpdateMOCO_" & e.Column.ColumnName.ToLower

            fnEvent = Me.GetType.GetMethod(strFnName)
            If Not fnEvent Is Nothing Then
                fnEvent.Invoke(Me, New Object() {sender, e})
            End If

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try
    End Sub


    ''' <summary>
    ''' Runs on ColumnChanged. A pending marker for the column is removed and the method exits.
    ''' Otherwise it raises GRIAGG and ends the row edit, then calls a public
    ''' AfterColUpdate_&lt;column&gt; method if one exists. The prefix here lacks the MOCO suffix
    ''' used in the Before hook.
    ''' </summary>
    Public Overridable Sub AfterColUpdateMOCO(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Dim strFnName As String, fnEvent As System.Reflection.MethodInfo

        Try

            If strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & ";") > -1 Then
                ' The removal length is the name plus one, so the trailing semicolon goes too; one
                ' marker is removed per ColumnChanged.
                strPrevCelValue = strPrevCelValue.Remove(strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & ";"), e.Column.ColumnName.ToUpper.Length + 1)
                Exit Sub
            End If

            ' The GRIAGG event payload is the table name and column name joined by "§", for
            ' example "CONTATTI§xx_tipo".
            ThrowRemoteEvent(New NTSEventArgs("GRIAGG", e.Column.Table.TableName & "§" & e.Column.ColumnName))

            e.Row.EndEdit()
            e.Row.EndEdit()

            strFnName = "AfterColUpdate_" & e.Column.ColumnName.ToLower
            fnEvent = Me.GetType.GetMethod(strFnName)
            If Not fnEvent Is Nothing Then
                fnEvent.Invoke(Me, New Object() {sender, e})
            End If

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try
    End Sub


    ''' <summary>
    ''' Resets fields that do not apply to the new contact type. "I" clears lead and account, "E"
    ''' blanks the operator, and "X" does both. The organisation entry is reset for all three unless
    ''' bSalta is set, and any other value changes nothing. Each assignment raises column events
    ''' again and goes through the same Before/After dispatch.
    ''' </summary>
    Public Overridable Sub BeforeColUpdateMOCO_xx_tipo(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim strTipo As String

        Try

            strTipo = NTSCStr(e.ProposedValue)

            If strTipo = "I" Then
                e.Row("xx_lead") = "0"
                e.Row("xx_conto") = "0"
                If Not bSalta Then e.Row("xx_organig") = "0"
            ElseIf strTipo = "E" Then
                e.Row("xx_operat") = " "
                If Not bSalta Then e.Row("xx_organig") = "0"
            ElseIf strTipo = "X" Then
                e.Row("xx_lead") = "0"
                e.Row("xx_conto") = "0"
                e.Row("xx_operat") = " "
                If Not bSalta Then e.Row("xx_organig") = "0"
            End If

            Exit Sub

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Stores a sent message in the server's sent folder. The message text is converted first and
    ''' the folder name is obtained from the data layer; the code then connects and APPENDs the
    ''' message flagged as read, then logs out. Every failure sets strLastError, raises an event and
    ''' returns False.
    ''' </summary>
    Public Overridable Function SalvaPostaInviataImap(ByVal strEmail As String) As Boolean
        Dim strResponseImap As String = "", strErr As String = "", strDest As String = "Sent", iNumRetry As Integer = 0, iMaxRetry As Integer = 100, iWaitLoop As Integer = 100

        Try

            strEmail = ConvertiTestoEmail(strEmail, True)

            If Not oCldWmai.GetImapPostaArrivoInviata(strDittaCorrente, NTSCStr(dttDati.Rows(0)("em_email")), "", strDest) Then
                strErr = oApp.Tr(Me, 129864938328823738, "Errore in fase di spostamento dell'e-mail appena inviata.")
                strLastError = strErr
                ThrowRemoteEvent(New NTSEventArgs("", strErr))

                Return False
            End If

            ' The connection is retried up to 100 times, with a 100 ms pause after each failure.
            ' That is 101 attempts and about 10 seconds of sleeping before the method gives up.
            While Not Imap_Connessione(strDittaCorrente, NTSCStr(dttDati.Rows(0)("em_nomeserv")), NTSCInt(dttDati.Rows(0)("em_portaserv")), NTSCStr(dttDati.Rows(0)("em_email")), NTSCStr(dttDati.Rows(0)("em_exchuser")), NTSCStr(dttDati.Rows(0)("em_pwdmail")), NTSCStr(dttDati.Rows(0)("em_securec")) = "S")
                If Not iNumRetry < iMaxRetry Then
                    strErr = oApp.Tr(Me, 129864938328848738, "Errore in fase di connessione al server.")
                    strLastError = strErr
                    ThrowRemoteEvent(New NTSEventArgs("", strErr))

                    Return False
                Else
                    iNumRetry += 1
                    Thread.Sleep(iWaitLoop)
                End If
            End While

            ' Folder paths use a backslash here and are translated to the separator learned at
            ' login: "Archivio\Inviata" with separator "/" becomes "Archivio/Inviata".
            strDest = strDest.Replace("\", strImapSep)

            ' The {n} literal makes the server reply with a "+ " continuation line, which is where
            ' Imap_Response stops reading, so the message body can be sent next.
            strResponseImap = Imap_RunCommand("APPEND """ & strDest & """ (\Seen) {" & strEmail.Length & "}")

            ' WriteLine ends the command line after the literal, which completes the APPEND.
            swOutImap.WriteLine(strEmail)
            swOutImap.Flush()

            ' This second read waits for the tagged completion; success means the text collected
            ' from the server contains the tag followed by " OK".
            strResponseImap = Imap_Response()
            If strResponseImap.IndexOf(strImapPref & " OK") = -1 Then
                strErr = oApp.Tr(Me, 129864081706638446, "Errore in fase di copia del messaggio in |'" & strDest & "'|: errore |" & strResponseImap & "|")
                strLastError = strErr
                ThrowRemoteEvent(New NTSEventArgs("", strErr))

                Imap_Disconnessione()
                Return False
            End If

            Imap_Disconnessione()

            Return True

        Catch ex As Exception
            ' On an exception the writer is only closed and no LOGOUT is sent.
            Imap_Chiudi()
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try
    End Function


    ''' <summary>
    ''' Opens the shared IMAP session used by the other Imap_ methods, which work through swOutImap,
    ''' srInImap and strImapSep. Order of steps: TCP connect, optional implicit SSL, greeting check,
    ''' optional STARTTLS, LOGIN, then LIST to learn the hierarchy separator. It returns True only
    ''' if every step passes; otherwise Finally closes the connection.
    ''' </summary>
    Public Overridable Function Imap_Connessione(ByVal strDitta As String, ByVal strServer As String, ByVal lPorta As Integer, ByVal strEmail As String, ByVal strUser As String, ByVal strPassCript As String, ByVal bSSL As Boolean) As Boolean
        Dim strResponseImap As String = "", iStart As Integer = 0, iEnd As Integer = 0, bUsaTls As Boolean = False
        Dim tcpImap As TcpClient = Nothing, bConnesso As Boolean = False

        Try

            'Apro la connessione al server
            tcpImap = New TcpClient

            tcpImap.Connect(strServer, lPorta)

            ' The per-mailbox option key is "UsaTls_" followed by the address, with default "0",
            ' which CBool turns into False.
            bUsaTls = CBool(oCldWmai.GetSettingBusDitt(strDitta, "BSEMGMAI", "OPZIONI", ".", "UsaTls_" & strEmail, "0", ".", "0"))

            'Io sono client non server
            swOutImap = New StreamWriter(tcpImap.GetStream())
            ' In the SSL branch these plain reader and writer objects are replaced before anything
            ' is read.
            srInImap = New StreamReader(tcpImap.GetStream(), True)

            'Leggo il messaggio del server (greetings)
            If bSSL Then
                Dim sSlMail As SslStream
                sSlMail = New SslStream(tcpImap.GetStream())

                Try
                    sSlMail.AuthenticateAsClient(strServer)

                Catch ex As Exception
                    Try
                        sSlMail.Close()

                        ' The retry uses a new TCP connection because closing the failed SslStream
                        ' also closes the stream underneath. This second attempt validates the
                        ' certificate through CertificateValidationCallback.
                        tcpImap = New TcpClient

                        tcpImap.Connect(strServer, lPorta)

                        sSlMail = New SslStream(tcpImap.GetStream(), False, New System.Net.Security.RemoteCertificateValidationCallback(AddressOf CertificateValidationCallback))
                        sSlMail.AuthenticateAsClient(strServer)

                    Catch exHandShake As Exception
                        sSlMail.Close()

                        Throw exHandShake
                    End Try
                End Try

                swOutImap = New StreamWriter(sSlMail)
                srInImap = New StreamReader(sSlMail, True)

                strResponseImap = srInImap.ReadLine

            Else

                strResponseImap = srInImap.ReadLine


            End If

            ' The greeting must be an untagged "* OK". PadRight(4).Substring(4) drops the first
            ' four characters without failing on short lines: "* NO busy" becomes " busy".
            If Not strResponseImap.StartsWith("* OK") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129844828164146767, "Messaggio di errore dal server: ") & strResponseImap.PadRight(4).Substring(4)))

                Return False
            End If

            If bUsaTls Then


                ' STARTTLS is sent in plain text. After a tagged OK, the same network stream is
                ' wrapped in TLS 1.0–1.2 without a revocation check, and new reader and writer
                ' objects replace the plain ones.
                swOutImap.WriteLine(strImapPref & " STARTTLS")
                swOutImap.Flush()

                strResponseImap = Imap_Response()
                If Not strResponseImap.StartsWith(strImapPref & " OK") Then
                    ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129858588555180157, "Messaggio di errore dal server: ") & strResponseImap.PadRight(4).Substring(4)))

                    Return False
                End If

                Dim sSlMail As SslStream

                sSlMail = New SslStream(tcpImap.GetStream())

                Try
                    sSlMail.AuthenticateAsClient(strServer, Nothing, System.Security.Authentication.SslProtocols.Tls Or System.Security.Authentication.SslProtocols.Tls11 Or System.Security.Authentication.SslProtocols.Tls12, False)
                    swOutImap = New StreamWriter(sSlMail)
                    srInImap = New StreamReader(sSlMail, True)

                Catch ex As Exception
                    sSlMail.Close()

                    Throw ex
                End Try

            End If


            'Eseguo il LOGIN
            Decodifica(strPassCript)
            ' When the user field is blank, the email address is the login name. Both user name
            ' and password are quoted by Imap_Quota, and only a tagged NO reply is treated as a
            ' login failure.
            swOutImap.WriteLine(strImapPref & " LOGIN " & Imap_Quota(NTSCStr(IIf(strUser.Trim = "", strEmail, strUser))) & " " & Imap_Quota(strPassCript))
            swOutImap.Flush()

            strResponseImap = Imap_Response()
            If strResponseImap.StartsWith(strImapPref & " NO") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129844829902445829, "Messaggio di errore dal server: ") & strResponseImap.PadRight(4).Substring(4)))

                Return False
            End If

            'Recupero di nuovo il separatore (Folder Hierarchy Separator)
            strResponseImap = Imap_RunCommand("LIST """" ""*""")
            If strResponseImap.StartsWith(strImapPref & " NO") Or strResponseImap.StartsWith(strImapPref & " BAD") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130065421871537787, "Messaggio di errore dal server: ") & strResponseImap.PadRight(4).Substring(4)))

                Return False
            End If

            iStart = strResponseImap.IndexOf(")")
            iStart = strResponseImap.IndexOf("""", iStart + 1)
            iEnd = strResponseImap.IndexOf("""", iStart + 1)
            strImapSep = strResponseImap.Substring(iStart + 1, iEnd - (iStart + 1))

            bConnesso = True
            Return True

        Catch ex As Net.Sockets.SocketException
            ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129163088532187500, "Collegamento al server non riuscito." & vbCrLf & "Verificare che i dati siano corretti e il server sia raggiungibile.")))

            Exit Try
        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))

            Exit Try
        Finally
            ' This runs on every unsuccessful exit, including the Return False paths: the TCP
            ' client is closed and the writer cleared, while srInImap stays assigned.
            If Not bConnesso AndAlso tcpImap IsNot Nothing Then
                tcpImap.Close()
                swOutImap = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Closes the session without LOGOUT and ignores any error while closing; the writer is cleared
    ''' in every case.
    ''' </summary>
    Private Sub Imap_Chiudi()
        Try
            If Not swOutImap Is Nothing Then swOutImap.Close()
        Catch
        End Try
        swOutImap = Nothing
    End Sub

    ''' <summary>
    ''' Backslashes are doubled before quotes are escaped, so the backslashes added for quotes are
    ''' not doubled again: a"b\c becomes "a\"b\\c".
    ''' </summary>
    Private Function Imap_Quota(ByVal strVal As String) As String
        Return """" & strVal.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

    ''' <summary>
    ''' Returns True if no session is open. Otherwise it sends LOGOUT without reading the reply and
    ''' closes the writer.
    ''' </summary>
    Public Overridable Function Imap_Disconnessione() As Boolean

        Try
            If swOutImap Is Nothing Then
                Return True
            End If

            swOutImap.WriteLine(strImapPref & " LOGOUT")
            swOutImap.Flush()

            swOutImap.Close()
            swOutImap = Nothing

            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try
    End Function

    ''' <summary>
    ''' Every command carries the same tag strImapPref, which is what Imap_Response looks for to
    ''' spot the end of the reply. If the error is not rethrown, the result is an empty string.
    ''' </summary>
    Public Overridable Function Imap_RunCommand(ByVal strCommand As String) As String
        Dim strRet As String = ""

        Try
            swOutImap.WriteLine(strImapPref & " " & strCommand)
            swOutImap.Flush()

            Return Imap_Response()

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try

        Return strRet
    End Function

    ''' <summary>
    ''' Reads lines until one starts with the tag and OK, NO or BAD, or with the "+ " continuation.
    ''' Every line read, the final one included, is collected with CRLF, except untagged "* BYE"
    ''' lines (matched case-insensitively). If the stream ends, ReadLine gives Nothing and the call
    ''' goes to the error handler.
    ''' </summary>
    Public Overridable Function Imap_Response() As String
        Dim strRead As String = "", strOut As New StringBuilder

        'Leggo gli OK di uscita del comando generando le linee di output strRead
        Try
            strRead = srInImap.ReadLine

            If Not strRead.StartsWith("* BYE", StringComparison.CurrentCultureIgnoreCase) Then strOut.Append(strRead & vbCrLf)

            Do Until strRead.StartsWith(strImapPref & " OK") OrElse strRead.StartsWith(strImapPref & " NO ") OrElse strRead.StartsWith(strImapPref & " BAD ") OrElse strRead.StartsWith("+ ")
                strRead = srInImap.ReadLine

                If Not strRead.StartsWith("* BYE", StringComparison.CurrentCultureIgnoreCase) Then strOut.Append(strRead & vbCrLf)
            Loop

            Return strOut.ToString

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try
    End Function

    ''' <summary>
    ''' Splits a combo entry of the form "mailbox - CODE": the first part is the email and the
    ''' second, if present, is the company code; otherwise the current company is used. An empty
    ''' string gives no parts, so arr(0) ends in the error handler.
    ''' </summary>
    Public Overridable Sub RitornaEmailEDittaDaCombo(ByVal strEmailDitta As String, ByRef strDitta As String, ByRef strEmail As String)
        Dim arr() As String

        Try

            arr = strEmailDitta.Split(New String() {" - "}, StringSplitOptions.RemoveEmptyEntries)

            strEmail = arr(0)

            strDitta = strDittaCorrente
            If arr.Length > 1 Then strDitta = arr(1)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me)))
        End Try
    End Sub


End Class
