Partial Public Class SockClient
    ''' <summary>
    ''' Serves one client connection. Each pass of the outer loop takes one message from
    ''' GetClientMessage and branches on its kind. WebSocket text is written back at once. An HTTP
    ''' request gets a single response, after which the connection is closed. Any other message goes
    ''' through the SBS child process, whose reply SendRespondToClient sends back. The loop ends
    ''' only when bStopThread is set. An exception in a pass goes to the event log, and the next
    ''' pass still runs unless the flag was set.
    ''' </summary>
    Private Sub ThreadEvent()
        Dim n As Integer = 0
        Dim nn As Integer = 0
        ' Holds the limit saved by ADM command 3 so that command 4 can restore it. It is local, so
        ' a limit saved while serving one connection cannot be restored from another connection's
        ' thread.
        Dim nConnMax As Integer

        Dim sRet As String = ""
        Dim sMsg As String
        Dim SendMsg As String = ""
        Dim strTemp As String = ""
        Dim strDevModalInCarica As String = ""
        Dim strPath As String
        Dim strMessaggio As String

        sMsg = ""
        nConnMax = 0
        ' Set by the HTTP branch, by a missing or ended SBS child, by an empty request or TIMEOUT,
        ' and by any other path that must end the connection.
        Do Until bStopThread
            Try

                ' The branches below read sRet as the request, SendMsg as a prepared reply and
                ' sMsg as the protocol kind, all straight after this call, so they depend on it
                ' filling all three.
                GetClientMessage(sRet, SendMsg, sMsg)
                ' The time of the latest request on this connection. ADM command 5 lists it as the
                ' last connection time, and it is passed to SendRespondToClient with the reply.
                dtReq = DateTime.Now

                ' A WebSocket reply is already fully prepared in SendMsg and is written as UTF-8
                ' bytes with no added header. Continue Do skips the SBS process entirely.
                If sMsg = "WebSocket" Then
                    Dim toSend() As Byte = System.Text.Encoding.UTF8.GetBytes(SendMsg)
                    netStream.Write(toSend, 0, toSend.Length)
                    Continue Do
                ElseIf sMsg = "Http" Then
                    ' Turns off Nagle buffering so that the short header writes below leave at
                    ' once.
                    sockCli.NoDelay = True


                    ' A prepared HTML page is wrapped in a 200 header. Content-Length counts UTF-8
                    ' bytes, not characters, so it matches what is written: "<html>è</html>" is 14
                    ' characters but 15 bytes.
                    If SendMsg.StartsWith("<html>", System.StringComparison.CurrentCultureIgnoreCase) Then
                        SendMsg = "HTTP/1.1 200 OK" & vbCrLf &
                            "Keep-Alive: timeout=15, max=100" & vbCrLf &
                            "Connection: Keep-Alive" & vbCrLf &
                            "Server: SBS" & vbCrLf &
                            "Content-Type: text/html" & vbCrLf &
                            "Accept-Ranges: bytes" & vbCrLf &
                            "Content-Length: " & System.Text.Encoding.UTF8.GetByteCount(SendMsg) & vbCrLf & vbCrLf &
                            SendMsg

                        Dim message As Byte() = System.Text.Encoding.UTF8.GetBytes(SendMsg)
                        netStream.Write(message, 0, message.Length)
                        netStream.Flush()
                    ElseIf SendMsg.StartsWith("file:") Then
                        sockCli.NoDelay = True
                        ' The path follows the five-character "file:" prefix. FileInfo.Length
                        ' gives both the Content-Length value and the byte count that ends the
                        ' copy loop.
                        Dim fImgR As New System.IO.FileInfo(SendMsg.Substring(5))

                        Dim str As System.IO.FileStream
                        str = New System.IO.FileStream(SendMsg.Substring(5), System.IO.FileMode.Open, System.IO.FileAccess.Read)

                        Dim nLett As Integer = 0
                        Dim nlettScritti As Integer = 0
                        Dim nChunkSize As Integer = 1024
                        Dim strMime As String = ""
                        ' The extension is read from the last five characters of the message. For
                        ' "file:C:\web\logo.png" the tail is "o.png", the dot sits at index 1, and
                        ' "png" remains. For "x.jpeg" the tail ".jpeg" gives "jpeg".
                        If SendMsg.Length > 5 Then
                            strMime = SendMsg.Substring(SendMsg.Length - 5).ToLower

                        Else
                            strMime = SendMsg
                        End If
                        nLett = strMime.IndexOf(".")
                        If nLett > -1 Then
                            strMime = strMime.Substring(nLett + 1)
                        End If
                        ' GetMimeType receives the bare extension, with any leftover dot removed.
                        strMime = GetMimeType(strMime.Replace(".", ""))


                        ' The file header has no Keep-Alive lines, because the connection is
                        ' closed after this single response anyway.
                        SendMsg = "HTTP/1.1 200 OK" & vbCrLf &
                            "Server: SBS" & vbCrLf &
                            "Content-Type: " & strMime & vbCrLf &
                            "Accept-Ranges: bytes" & vbCrLf &
                            "Content-Length: " & fImgR.Length.ToString & vbCrLf & vbCrLf
                        Try

                            Dim respondHead As Byte() = System.Text.Encoding.UTF8.GetBytes(SendMsg)
                            netStream.Write(respondHead, 0, respondHead.Length)

                            ' A VB array bound is the upper index, so this buffer holds nChunkSize
                            ' + 1 = 1025 bytes, and each Read asks for up to that many.
                            Dim img As Byte() = New Byte(nChunkSize) {}
                            nLett = 0

                            ' Copies until the counted bytes reach the file length. Only the count
                            ' that Read returned is written, so a short last chunk sends no stale
                            ' buffer bytes. A failed socket write just leaves the loop so that the
                            ' file stream is still closed below.
                            While nLett < fImgR.Length
                                nlettScritti = str.Read(img, 0, img.Length)
                                Try
                                    netStream.Write(img, 0, nlettScritti)
                                Catch ex As Exception
                                    Exit While
                                End Try
                                nLett += nlettScritti
                            End While
                            netStream.Flush()
                        Catch ex As Exception
                            ' A failure while writing the header or flushing goes only to the
                            ' console. The file stream is closed after the Try in every case.
                            Console.WriteLine(ex.ToString)
                        End Try
                        str.Close()
                        str.Dispose()
                    Else
                        sockCli.NoDelay = True
                        ' Any other HTTP reply is replaced by a fixed "Not Supported" page, still
                        ' sent with status 200.
                        SendMsg = "<html>" &
                            "<head>" &
                            "<meta http-equiv=\""Content-Type\"" content=\""text/html; charset=utf-8\"">" &
                            "</head>" &
                            "<body>" &
                            "<h2>SBS Web Server</h2>" &
                            "<div>Not Supported request</div>" &
                            "</body></html>"

                        ' Here Content-Length counts characters. The page is plain ASCII, so that
                        ' equals its UTF-8 byte count.
                        SendMsg = "HTTP/1.1 200 OK" & vbCrLf &
                            "Keep-Alive: timeout=15, max=100" & vbCrLf &
                            "Connection: Keep-Alive" & vbCrLf &
                            "Server: SBS" & vbCrLf &
                            "Content-Type: text/html" & vbCrLf &
                            "Accept-Ranges: bytes" & vbCrLf &
                            "Content-Length: " & SendMsg.Length & vbCrLf & vbCrLf &
                            SendMsg
                        Dim message As Byte() = System.Text.Encoding.UTF8.GetBytes(SendMsg)
                        Try
                            netStream.Write(message, 0, message.Length)
                        Catch ex As Exception
                        End Try
                        netStream.Flush()
                    End If
                    ' Every HTTP request gets exactly one response. Setting the stop flag and
                    ' closing the stream and socket end this thread, because Continue Do goes
                    ' straight to the loop test.
                    bStopThread = True

                    netStream.Close()
                    netStream = Nothing
                    sockCli.Close()
                    sockCli = Nothing
                    Continue Do
                ElseIf pBusnet Is Nothing Then
                    If sRet.StartsWith("0|LOGIN|") Or sRet.StartsWith("1|LOGIN|") Then
                        ' Appends the client's remote endpoint as an SBC_IP field so that SBS
                        ' receives it. The session code later drops this field again from
                        ' strParams and from the stored connection text.
                        sRet += "|SBC_IP:" & sockCli.Client.RemoteEndPoint.ToString

                        Dim sBusnetcall As String
                        ' Command line for SBS: this server's process id, the listening IP and
                        ' port, the web root, the client endpoint, and a VISSTUDIO flag that is 0
                        ' normally and -1 in debug mode.
                        sBusnetcall = "SBS_PID:" & System.Diagnostics.Process.GetCurrentProcess.Id.ToString & " " &
                            "SOCK_IP:" & strServerIp & " SOCK_PORT:" & nPorta & " VISSTUDIO:0 " &
                            "WEBDIR:" & strWebRootdir & " " &
                            "SBC_IP:" & sockCli.Client.RemoteEndPoint.ToString & " "

                        If bDebugMode Then
                            sBusnetcall = sBusnetcall.Replace(" VISSTUDIO:0 ", " VISSTUDIO:-1 ")
                        End If
                        If Not bDebugMode Then
                            ' Starts "SBS64.exe" on 64-bit Windows and "SBS.exe" otherwise. IIf
                            ' returns Object, hence ToString.
                            Dim procInfo As New System.Diagnostics.ProcessStartInfo("SBS" &
                                            IIf(IsWin64Bit(), "64", "").ToString & ".exe")
                            procInfo.Arguments = sBusnetcall
                            procInfo.UseShellExecute = False
                            procInfo.ErrorDialog = False
                            procInfo.CreateNoWindow = True
                            procInfo.WindowStyle = ProcessWindowStyle.Hidden
                            ' Standard input and output carry the length-prefixed exchange used
                            ' further down, so both must be redirected, and output is read as
                            ' UTF-8.
                            procInfo.RedirectStandardError = True
                            procInfo.RedirectStandardInput = True
                            procInfo.RedirectStandardOutput = True
                            procInfo.StandardErrorEncoding = System.Text.Encoding.UTF8
                            procInfo.StandardOutputEncoding = System.Text.Encoding.UTF8
                            pBusnet = New System.Diagnostics.Process
                            pBusnet.StartInfo = procInfo

                            ' If Start fails, pBusnet stays Nothing, and the check just below
                            ' replies with the error and stops the thread.
                            If Not pBusnet.Start Then
                                pBusnet = Nothing
                            End If
                        Else
                            ' In debug mode pBusnet is an unstarted Process that only marks "a
                            ' child exists". The request work runs in thBusnet_thread, which
                            ' exchanges text through strVisStudioIn and strVisStudioOut. This is
                            ' why the HasExited checks are skipped in debug mode.
                            pBusnet = New System.Diagnostics.Process
                            thBusnet = New System.Threading.Thread(AddressOf thBusnet_thread)
                            ' The apartment state must be set before Start, because it cannot be
                            ' changed once the thread runs.
                            thBusnet.SetApartmentState(System.Threading.ApartmentState.STA)
                            thBusnet.Start(sBusnetcall)
                        End If
                    End If
                End If
                If pBusnet Is Nothing Then
                    ' A reply starting with "9|" tells the client the error. With pBusnet Nothing,
                    ' the connection is closed after the reply is sent.
                    SendMsg = "9|Il server non è stato in grado di far partire SBS/SBS64 in modalità CORE, oppure il processo è stato interrotto. Impossibile proseguire."
                    bStopThread = True
                Else
                    ' This block runs exactly once (Loop While False). Every Exit Do inside it is
                    ' an early exit that goes straight to SendRespondToClient with whatever
                    ' SendMsg holds at that point.
                    Do
                        Try
                            ' Mono still finds an exited child by its id.
                            If Not bDebugMode AndAlso pBusnet.HasExited Then
                                ' Throwing sends the exited case into the same Catch as any
                                ' exception from HasExited itself, so both share one cleanup.
                                Throw New InvalidOperationException("SBS ended")
                            End If
                        Catch ex As Exception
                            SendMsg = "9|Sul server il processo SBS/SBS64 in modalità CORE è stato interrotto. Impossibile proseguire."
                            ' Closes this connection's log and releases the Process object.
                            ' pBusnet becomes Nothing, so the reply is sent and then Close(False)
                            ' ends the connection.
                            SbsLogClose()
                            pBusnet.Close()
                            pBusnet = Nothing
                            bStopThread = True
                            Exit Do
                        End Try

                        ' A prepared reply prefixed ".-.9|" goes straight to the client.
                        ' Substring(3) removes ".-." and leaves the "9|..." message, and SBS is
                        ' not consulted.
                        If SendMsg.StartsWith(".-.9|") AndAlso Not pBusnet Is Nothing Then
                            SendMsg = SendMsg.Substring(3)
                            Exit Do
                        ElseIf sRet = "" Or SendMsg = "TIMEOUT" Then
                            bStopThread = True
                            Exit Sub
                        ElseIf sRet.StartsWith("0|LOGIN|") Or sRet.StartsWith("1|LOGIN|") Then
                            WriteMessageLog(strLogPref() & "Richiesta connessione da: (" & sockCli.Client.RemoteEndPoint.ToString & ") " & sRet)
                            ' A limit of -1 is the maintenance lock set by ADM command 3. The
                            ' login is refused and pBusnet is cleared, so the connection closes
                            ' once the refusal is sent.
                            If sckListen.nConnMax = -1 Then
                                SendMsg = "9|Il server è bloccato dall'amministratore per manutenzione. Impossibile accedere."
                                pBusnet.Close()
                                pBusnet = Nothing
                                Exit Do
                            End If
                            ' LOGIN fields: d(0) is the reset flag "0" or "1", d(2) the device,
                            ' d(3) the user, and d(5) onward the parameters; d(4) is not read
                            ' here. The session id is appended to sRet only after this split.
                            Dim d() As String = sRet.Split("|"c)
                            strDeviceName = d(2)
                            ' The "*DEBUG*" suffix is removed before the seven-character prefix
                            ' cut and the §§§§§ split, so those two steps never see it.
                            If strDeviceName.EndsWith("*DEBUG*") Then
                                bSbcInDebug = True
                                strDeviceName = strDeviceName.Substring(0, strDeviceName.Length - 7)
                            End If
                            strUser = d(3)
                            ' Drops the first seven characters of the device field. A device field
                            ' shorter than that throws here, and the outer Catch logs it without
                            ' sending a reply.
                            strDeviceName = strDeviceName.Substring(7)
                            ' Keeps only the part after the §§§§§ marker: "MODAL§§§§§TABLET1"
                            ' becomes "TABLET1". The part before the marker is stored separately
                            ' when the row is added.
                            If strDeviceName.Contains("§§§§§") Then
                                strDeviceName = strDeviceName.Substring(strDeviceName.IndexOf("§§§§§") + 5)
                            End If
                            ' strParams joins d(5) onward, skipping SBC_IP fields, with "|" and
                            ' then drops the trailing "|". For fields "A", "B", "SBC_IP:..." it
                            ' becomes "A|B". User, device and strParams together identify the same
                            ' session for a reset.
                            strParams = ""
                            For n = 5 To d.Length - 1
                                If Not d(n).StartsWith("SBC_IP:") Then
                                    strParams += d(n) & "|"
                                End If
                            Next
                            strParams = strParams.Substring(0, strParams.Length - 1)
                            ' Holding the table lock covers session-id allocation, the duplicate
                            ' search, the count check and the row add. Two logins serialized on it
                            ' cannot both pass the limit on the same count.
                            SyncLock sckListen.arConn
                                nSessionID = GetNewSessionID()
                                ' The new session id is appended to the request so that SBS
                                ' receives it with the login.
                                sRet += "|" & nSessionID


                                ' A reset login marks every row with the same user, device and
                                ' parameters as "S" and closes it. The loop runs backwards so
                                ' that, if closing a connection takes its row out of the table,
                                ' the rows still to visit keep their indices.
                                If d(0) = "1" Then
                                    For n = sckListen.arConn.Rows.Count - 1 To 0 Step -1
                                        If CType(sckListen.arConn.Rows(n)("SckCli"), SockClient).strUser = strUser And
                                            CType(sckListen.arConn.Rows(n)("SckCli"), SockClient).strDeviceName = strDeviceName And
                                            CType(sckListen.arConn.Rows(n)("SckCli"), SockClient).strParams = strParams Then
                                            sckListen.arConn.Rows(n)("ResetSessPrec") = "S"
                                            sckListen.Logon_ChiudiConn(sckListen.arConn.Rows(n))
                                        End If
                                    Next n
                                End If

                                ' For ANDROID- and IOS- devices, each other live connection of the
                                ' same user and device that still counts as "N" has its socket
                                ' disconnected. Its row is left in the table.
                                If strDeviceName.StartsWith("ANDROID-") Or strDeviceName.StartsWith("IOS-") Then
                                    Dim rList() As System.Data.DataRow = sckListen.arConn.Select("ResetSessPrec = 'N'")
                                    Dim nr As System.Data.DataRow
                                    For Each nr In rList
                                        If CType(nr("SckCli"), SockClient).strUser = strUser And
                                            CType(nr("SckCli"), SockClient).strDeviceName = strDeviceName And
                                            CType(nr("SckCli"), SockClient).bConnLost = False Then

                                            CType(nr("SckCli"), SockClient).sockCli.Client.Disconnect(False)
                                        End If
                                    Next

                                End If
                                ' Only rows still marked "N" count, so sessions just reset do not
                                ' block the new login. The new row is not added yet: with nConnMax
                                ' 50, a table of 50 "N" rows passes, and this login becomes the
                                ' 51st.
                                If sckListen.arConn.Select("ResetSessPrec = 'N'").Length > sckListen.nConnMax Then
                                    SendMsg = "9|SUPERATO NUMERO DI ACCESSI CONSENTITI. Se l'utente era già loggato, provate ad effettuare il login con il reset (la sessione precedente verrà persa)"
                                    pBusnet.Close()
                                    pBusnet = Nothing
                                    Exit Do
                                End If


                                ' Finds the fifth "|" in sRet and keeps what follows, with the
                                ' SBC_IP field removed. For "0|LOGIN|dev|usr|x|P1|SBC_IP:ep|7",
                                ' strTemp becomes "P1|7", which is the parameters plus the session
                                ' id.
                                n = 0
                                For nn = 0 To 4
                                    n = sRet.IndexOf("|", n + 1)
                                Next
                                strTemp = sRet.Substring(n + 1)
                                strTemp = strTemp.Replace("|SBC_IP:" & sockCli.Client.RemoteEndPoint.ToString, "")
                                ' Uses the raw device field, taking the text between the
                                ' seven-character prefix and the §§§§§ marker. Without a marker,
                                ' the variable keeps its current value, which is empty on the
                                ' first login in this thread.
                                If d(2).Contains("§§§§§") Then
                                    strDevModalInCarica = d(2).Substring(7, d(2).IndexOf("§§§§§") - 7)
                                End If
                                ' The values are positional, so their order must match the columns
                                ' of the arConn table. The row holds this client object, two "N"
                                ' flags, the remote endpoint, the stored parameter text and the
                                ' part before the marker.
                                sckListen.arConn.Rows.Add(Me, "N", "N", sockCli.Client.RemoteEndPoint.ToString, strTemp, strDevModalInCarica)
                            End SyncLock
                        ElseIf sRet.ToUpper.StartsWith("CAMBIA_SESSIONE|") Then
                            ' CambiaSessione and ElencaSessioni fill SendMsg themselves. Exit Do
                            ' sends that reply without involving SBS.
                            CambiaSessione(sRet, SendMsg)
                            Exit Do

                        ElseIf sRet.ToUpper = "DISCONNETTI" Then
                            ' No Exit Do follows, so the request still goes to SBS below, and in
                            ' the normal path SBS's reply replaces this "OK".
                            SendMsg = "OK"
                        ElseIf sRet.ToUpper = "ELENCO_SESSIONI" Then
                            ElencaSessioni(sRet, SendMsg)
                            Exit Do
                        ElseIf (sRet.ToUpper.StartsWith("FRM__MENU_X.") Or sRet.ToUpper.StartsWith("FRMMENU.")) _
                            And sRet.ToUpper.Contains(".EDESEGUIPROG.LEAVE.ADM.") Then

                            ' ADM commands are allowed only for these five user names, compared
                            ' without regard to case. strUser comes from the login and is cleared
                            ' when a login reply is not "0|OK|".
                            If strUser.ToUpper = "ADMIN" Or strUser.ToUpper = "XXX" Or
                                strUser.ToUpper = "SUPPORTO1" Or strUser.ToUpper = "SUPPORTO2" Or
                                strUser.ToUpper = "SUPPORTO3" Then
                                Dim strComando As String
                                Dim strTmpFile As String
                                ' The command is the text after ".ADM.":
                                ' "FRMMENU.x.EDESEGUIPROG.LEAVE.ADM.63" gives "63".
                                strComando = sRet.ToUpper.Substring(sRet.ToUpper.IndexOf(".ADM.") + 5).ToUpper

                                ' Codes 0 to 5 must match exactly. Codes 6 and 8 carry a
                                ' connection number and are handled by the StartsWith checks after
                                ' this Select, so "63" matches no Case here.
                                Select Case strComando.ToUpper
                                    Case "0"
                                        SendMsg = "9|" & vbCrLf &
                                        "ADM" & vbCrLf &
                                        "1= utenti connessi" & vbCrLf &
                                        "2= visualizza log" & vbCrLf &
                                        "3= blocca connessioni" & vbCrLf &
                                        "4= riabilita connessioni" & vbCrLf &
                                        "5= visualizza utenti connessi" & vbCrLf &
                                        "6(seguito da n. conn)= chiude connessione specificata" & vbCrLf &
                                        "8(seguito da n. conn)= visualizza log specificato" & vbCrLf
                                    Case "1"
                                        SendMsg = "9|" & vbCrLf &
                                        "ADM=Utenti attualmente connessi: " & sckListen.nConnAttive.ToString &
                                         " : " & sckListen.nConnMax.ToString & vbCrLf
                                    Case "2"
                                        ' The reply addresses FRM__MENU_X of this session with a
                                        ' SHOWFILE command whose payload is the file name, "*",
                                        ' then the file's content.
                                        strTmpFile = sckListen.ScriviLogSuFile()
                                        SendMsg = "§FRM__MENU_X." & nSessionID & "|FRM__MENU_X|SHOWFILE|" &
                                            System.IO.Path.GetFileName(strTmpFile) & "*" & FileToString(strTmpFile)
                                    Case "3"
                                        ' Saves the current limit only if it is positive, so
                                        ' pressing 3 twice does not overwrite the saved value with
                                        ' -1.
                                        If sckListen.nConnMax > 0 Then
                                            nConnMax = sckListen.nConnMax
                                        End If
                                        sckListen.nConnMax = -1
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Sospese nuove connessi" & vbCrLf
                                    Case "4"
                                        ' Restores the limit saved by command 3 in this same
                                        ' thread, or falls back to 50 when none was saved, for
                                        ' example when the lock was set from another connection.
                                        If nConnMax > 0 Then
                                            sckListen.nConnMax = nConnMax
                                        Else
                                            sckListen.nConnMax = 50
                                        End If
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Riabilitate nuove connessi" & vbCrLf
                                    Case "5"
                                        strTemp = ""
                                        ' Numbers the connections by row position starting from 1.
                                        ' Commands 6 and 8 use the same numbering as row index +
                                        ' 1, so a number refers to whatever row sits there when
                                        ' that command runs.
                                        For nn = 0 To sckListen.arConn.Rows.Count - 1
                                            strTemp += (nn + 1).ToString & " - " & CType(sckListen.arConn.Rows(nn)("SckCli"), SockClient).strUser &
                                                "." & CType(sckListen.arConn.Rows(nn)("SckCli"), SockClient).strDeviceName &
                                                "." & CType(sckListen.arConn.Rows(nn)("SckCli"), SockClient).nSessionID &
                                                "." & sckListen.arConn.Rows(nn)("SbcVers").ToString &
                                                ".REMOTE_IP: " & sckListen.arConn.Rows(nn)("RemoteIp").ToString &
                                                ".Params: " & CType(sckListen.arConn.Rows(nn)("SckCli"), SockClient).strParams &
                                                ".PERSO: " & CType(sckListen.arConn.Rows(nn)("SckCli"), SockClient).bConnLost &
                                                ".Ultima conn: " & CType(sckListen.arConn.Rows(nn)("SckCli"), SockClient).dtReq.ToString &
                                                vbCrLf
                                        Next
                                        If strTemp.Trim = "" Then
                                            SendMsg = "9|" & vbCrLf &
                                                "ADM=Nessun utente connesso" & vbCrLf
                                        Else
                                            ' The listing goes to a fixed SBS.LOG in the temp
                                            ' folder, overwritten each time (append False), and is
                                            ' then sent back as a SHOWFILE reply.
                                            strTmpFile = System.IO.Path.GetTempPath
                                            strTmpFile += "\SBS.LOG"
                                            Dim str As System.IO.StreamWriter
                                            str = New System.IO.StreamWriter(strTmpFile, False)
                                            str.Write(strTemp)
                                            str.Flush()
                                            str.Close()
                                            SendMsg = "§FRM__MENU_X." & nSessionID & "|FRM__MENU_X|SHOWFILE|" &
                                                System.IO.Path.GetFileName(strTmpFile) & "*" & FileToString(strTmpFile)
                                        End If
                                End Select
                                ' "6n" closes connection n: its log is closed and its SBS child
                                ' killed, with any error there ignored so that ForceClose still
                                ' runs. "63" closes the third row.
                                If strComando.StartsWith("6") Then
                                    Dim nToClose As String
                                    nToClose = strComando.Substring(1).ToUpper.Trim
                                    If nToClose.Trim = "" Then
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Non è sato indicato il numero della connessione da chiudere " &
                                            "subito dopo al carattere '6'" & vbCrLf
                                    ElseIf sckListen.arConn.Rows.Count < CInt(nToClose) Or CInt(nToClose) <= 0 Then
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Numero di connessione non valido (" & nToClose & ")" & vbCrLf
                                    Else
                                        Try
                                            CType(sckListen.arConn.Rows(CInt(nToClose) - 1)("SckCli"), SockClient).SbsLogClose()
                                            CType(sckListen.arConn.Rows(CInt(nToClose) - 1)("SckCli"), SockClient).pBusnet.Kill()
                                        Catch ex As Exception
                                        End Try
                                        CType(sckListen.arConn.Rows(CInt(nToClose) - 1)("SckCli"), SockClient).ForceClose()
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Connessione " & nToClose & " chiusa." & vbCrLf
                                    End If
                                End If
                                ' "8n" writes connection n's sbLog to the temp file, with a line
                                ' break after each "§", and sends it back the same way as command
                                ' 5.
                                If strComando.StartsWith("8") Then
                                    Dim strConnToShow As String
                                    strConnToShow = strComando.Substring(1).Trim
                                    If strConnToShow.Trim = "" Then
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Non è sato indicato il numero della connessione da visualizzare " &
                                            "subito dopo il carattere '8'" & vbCrLf
                                    ElseIf sckListen.arConn.Rows.Count < CInt(strConnToShow) Or CInt(strConnToShow) <= 0 Then
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Numero di connessione non valido (" & strConnToShow & ")" & vbCrLf
                                    ElseIf CType(sckListen.arConn.Rows(CInt(strConnToShow) - 1)("SckCli"), SockClient).sbLog.Length = 0 Then
                                        SendMsg = "9|" & vbCrLf &
                                            "ADM=Log vuoto" & vbCrLf
                                    Else
                                        strTmpFile = System.IO.Path.GetTempPath
                                        strTmpFile += "\SBS.LOG"
                                        Dim str As System.IO.StreamWriter
                                        str = New System.IO.StreamWriter(strTmpFile, False)
                                        str.Write(CType(sckListen.arConn.Rows(CInt(strConnToShow) - 1)("SckCli"), SockClient).sbLog.ToString.Replace("§", "§" & vbCrLf))
                                        str.Flush()
                                        str.Close()
                                        SendMsg = "§FRM__MENU_X." & nSessionID & "|FRM__MENU_X|SHOWFILE|" &
                                            System.IO.Path.GetFileName(strTmpFile) & "*" & FileToString(strTmpFile)
                                    End If
                                End If
                            Else
                                ' Any user outside the five allowed names gets only this refusal.
                                ' Exit Do follows, so the ADM request never reaches SBS.
                                SendMsg = "9|" & vbCrLf &
                                "COMANDO ABILITATO SOLO PER GLI UTENTI ADMIN, XXX, SUPPORTO1, SUPPORTO2, SUPPORTO3" & vbCrLf
                            End If
                            Exit Do
                        End If

                        Dim bVisualizza As Boolean = False
                        ' Looks for ".UploadCheck." only in the first 46 characters. PadRight
                        ' keeps Substring from failing on shorter requests. The expected form is
                        ' "<form>.<session>.UploadCheck.<path>?<rest>".
                        If sRet.PadRight(46).Substring(0, 46).Contains(".UploadCheck.") Then
                            n = sRet.IndexOf(".UploadCheck.") + 13
                            Dim checkFile As String = sRet.Substring(n)
                            n = checkFile.IndexOf("?")
                            Dim exCeck As String = checkFile.Substring(n + 1)
                            checkFile = checkFile.Substring(0, n)
                            If System.IO.File.Exists(checkFile) Then

                                ' The first two dot fields are reused as the form name and session
                                ' so that the EXIST reply is addressed like the request. If the
                                ' file is missing, the request falls through to SBS.
                                Dim stiD() As String = sRet.Split("."c)
                                SendMsg = "§" & stiD(0) & "." & stiD(1) & "|" & stiD(0) & "|UploadCheck|EXIST:" &
                                    checkFile.Replace("|", "*NTS1*").Replace("§", "*NTS2*") & "?" &
                                    exCeck.Replace("|", "*NTS1*").Replace("§", "*NTS2*")
                                Exit Do
                            End If
                        End If
                        ' Form "<...>.Upload.<path>?<content>". The content is written to the file
                        ' here, and sRet is cut at its first "?", so SBS receives the request
                        ' without the content.
                        If sRet.PadRight(40).Substring(0, 40).Contains(".Upload.") Then
                            n = sRet.IndexOf(".Upload.") + 8
                            strMessaggio = sRet.Substring(n)
                            n = sRet.IndexOf("?")
                            sRet = sRet.Substring(0, n)

                            n = strMessaggio.IndexOf("?")
                            strPath = strMessaggio.Substring(0, n)
                            ' Reverses the escaping the client applied: *NTS1* becomes "|", *NTS2*
                            ' becomes "§", and *NTS0* becomes a NUL character.
                            strMessaggio = strMessaggio.Substring(n + 1).Replace("*NTS1*", "|").Replace("*NTS2*", "§").Replace("*NTS0*", ControlChars.NullChar)
                            ' only a file of the web folder: elsewhere nothing is written nor passed on to SBS
                            If Not IsInsideWebRoot(strPath) Then Exit Do

                            ' Each character becomes one byte. Convert.ToByte throws
                            ' OverflowException for any character above 255, so the content must
                            ' stay in that range.
                            Dim img As Byte() = New Byte(strMessaggio.Length - 1) {}
                            For nn = 0 To strMessaggio.Length - 1
                                img(nn) = Convert.ToByte(strMessaggio(nn))
                            Next
                            Dim mem2 As New System.IO.MemoryStream(img)
                            ' Resetting the attributes to Archive clears read-only before the
                            ' delete, so that CreateNew can then create the file fresh.
                            If System.IO.File.Exists(strPath) Then
                                System.IO.File.SetAttributes(strPath, IO.FileAttributes.Archive)
                                System.IO.File.Delete(strPath)
                            End If
                            Dim File2 As New System.IO.FileStream(strPath, System.IO.FileMode.CreateNew)
                            mem2.WriteTo(File2)
                            mem2.Close()
                            mem2.Dispose()
                            mem2 = Nothing
                            File2.Flush()
                            File2.Close()
                            File2.Close()
                            File2 = Nothing
                        End If

                        ' In debug mode the request goes to thBusnet_thread through
                        ' strVisStudioIn. This thread spins until strVisStudioOut is no longer
                        ' "--", then resets it to "--" for the next exchange.
                        If bDebugMode Then
                            strVisStudioIn = sRet
                            Do Until strVisStudioOut <> "--"
                            Loop
                            SendMsg = strVisStudioOut
                            n = SendMsg.IndexOf(".")
                            ' The reply header is the text before the first "." and may be at most
                            ' 15 characters long. Without such a dot, the reply becomes empty. A
                            ' leading "," marks a modal reply.
                            If n = -1 Or n > 15 Then
                                SendMsg = ""
                            Else
                                If SendMsg <> "" AndAlso SendMsg.Substring(0, 1) = "," Then
                                    bVisualizza = True
                                End If
                                SendMsg = SendMsg.Substring(n + 1)
                            End If
                            strVisStudioOut = "--"
                        Else
                            Dim d() As Byte
                            ' Frames the request as "<character count>.<text>", so "HELLO" is sent
                            ' as "5.HELLO", written as UTF-8 bytes to the child's input.
                            d = System.Text.Encoding.UTF8.GetBytes(sRet.Length & "." & sRet)
                            pBusnet.StandardInput.BaseStream.Write(d, 0, d.Length)
                            pBusnet.StandardInput.Write("", 0)

                            Dim buffer(1024) As Char
                            Dim sbReply As New System.Text.StringBuilder
                            Dim sr As String
                            Dim lLen As Integer = 0

                            ' The first read of up to 1025 characters holds the header and the
                            ' start of the reply. The expected form is "<len>.<text>", or
                            ' ",<len>.<text>" for a modal reply.
                            lLen = pBusnet.StandardOutput.Read(buffer, 0, buffer.Length)
                            sbReply.Append(buffer, 0, lLen)
                            sr = sbReply.ToString
                            n = sr.IndexOf(".")
                            If n = -1 Or n > 15 Then
                                SendMsg = ""
                            Else

                                Dim len As Integer = 0
                                If sr <> "" AndAlso sr.Substring(0, 1) = "," Then
                                    bVisualizza = True
                                    If Not IsNumeric(sr.Substring(0, n)) Then
                                        Throw New Exception("Ricevuto messaggio modale con header non numerio:" & sbReply.ToString)
                                    Else
                                        ' For a modal reply the leading "," is skipped when the
                                        ' length is read.
                                        len = CInt(sr.Substring(1, n))
                                    End If
                                Else
                                    If Not IsNumeric(sr.Substring(0, n)) Then
                                        Throw New Exception("Ricevuto messaggio con header non numerio:" & sbReply.ToString)
                                    Else
                                        len = CInt(sr.Substring(0, n))
                                    End If
                                End If
                                sbReply = Nothing
                                sbReply = New System.Text.StringBuilder
                                sbReply.Append(sr.Substring(n + 1))
                                ' Reads until len characters are collected. For "10.HELLO" the
                                ' first read already holds 5, so one more read asks for exactly 5.
                                ' Capping each read at the remaining count keeps it from taking
                                ' characters of a later reply.
                                Do Until sbReply.Length >= len
                                    If buffer.Length > len - sbReply.Length Then
                                        lLen = pBusnet.StandardOutput.Read(buffer, 0, len - sbReply.Length)
                                    Else
                                        lLen = pBusnet.StandardOutput.Read(buffer, 0, buffer.Length)
                                    End If
                                    ' SBS closed its output before the whole reply: the check below sees it ended
                                    If lLen = 0 Then
                                        pBusnet.WaitForExit(10000)
                                        Exit Do
                                    End If
                                    sbReply.Append(buffer, 0, lLen)
                                Loop
                                SendMsg = sbReply.ToString
                            End If
                            sbReply = Nothing
                        End If
                        ' After a modal reply sRet is cleared, so the login handling below is
                        ' skipped and SendRespondToClient receives an empty request.
                        If bVisualizza Then
                            sRet = ""
                        End If
                        If sRet.StartsWith("0|LOGIN|") Or sRet.StartsWith("1|LOGIN|") Then


                            ' A login reply not starting "0|OK|" removes this connection's row and
                            ' clears the user. Only an accepted login calls SetConnesso.
                            If Not SendMsg.StartsWith("0|OK|") Then
                                sckListen.RimuoviConn(Me)
                                ' the name was not authenticated: no ADM command for it
                                strUser = ""
                                ' SBS ends after a "9|" reply to a LOGIN: the check below sees it ended
                                If SendMsg.StartsWith("9|") AndAlso Not bDebugMode Then pBusnet.WaitForExit(10000)
                            Else
                                sckListen.SetConnesso()
                            End If

                        End If
                        Try
                            ' Mono still finds an exited child by its id.
                            If Not bDebugMode AndAlso pBusnet.HasExited Then
                                Throw New InvalidOperationException("SBS ended")
                            End If
                        Catch ex As Exception
                            ' a "9|" reply that SBS gave before it ended goes to the client
                            If Not SendMsg.StartsWith("9|") Then SendMsg = "9|Sul server il processo SBS/SBS64 in modalità CORE è stato interrotto. Impossibile proseguire."
                            ' Same cleanup as the earlier check: the log is closed, pBusnet is
                            ' cleared and the stop flag is set, so the reply goes out and then the
                            ' connection is closed.
                            SbsLogClose()
                            pBusnet.Close()
                            pBusnet = Nothing
                            bStopThread = True
                            Exit Do
                        End Try
                    Loop While False
                End If
                ' Every non-HTTP, non-WebSocket pass reaches this call once, with the original or
                ' trimmed request, the reply built above and the request time.
                SendRespondToClient(sRet, SendMsg, dtReq)
                ' Whenever there is no SBS child left, the connection is closed after the reply. A
                ' refused login or a stopped child ends up here.
                If pBusnet Is Nothing Then
                    Close(False)
                End If
            Catch ex As Exception
                ' Any exception in a pass is written to the Application event log under source
                ' "SBS", which is created on first use. The loop then takes the next message
                ' unless the stop flag was already set.
                If Not EventLog.SourceExists("SBS") Then
                    EventLog.CreateEventSource("SBS", "Application")
                End If
                EventLog.WriteEntry("SBS", ex.ToString, EventLogEntryType.Error)
            End Try
        Loop
    End Sub
End Class
