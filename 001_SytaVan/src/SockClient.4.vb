Imports System.Net.Sockets
Imports System.IO
Imports System.Text

Partial Public Class SockClient

    ''' <summary>
    ''' Runs on its own thread. The parameter's string form is split on single spaces and passed as
    ''' an argument array to SBS_CORE.Main, so two spaces in a row give an empty argument.
    ''' </summary>
    Private Sub thBusnet_thread(oParams As Object)
        Dim strArr As String() = oParams.ToString.Split(" "c)
        SBS_CORE.Main(strArr)
    End Sub

    ''' <summary>
    ''' Reads one client request from netStream and returns it in strRequest, or puts a ready answer
    ''' in strRespond. A WebSocket handshake or a web file request needs no further processing, and
    ''' a failed read gives "TIMEOUT" or an error text. strRequestType is "WebSocket", "Http" or
    ''' empty. The flags set here (bWebSocket, bCrypt, bGzip, bConnLost) decide how
    ''' SendRespondToClient encodes the reply.
    ''' </summary>
    Private Sub GetClientMessage(ByRef strRequest As String, ByRef strRespond As String, ByRef strRequestType As String)

        Dim arBuffer As Byte()
        Dim arAllBuffer As Byte()
        strRequestType = ""

        'Se il client si disconnette, purtroppo non mi viene notificata la ricezione di 0 e se metto in lettura lato server, 
        '   lo lascio indefinitamente in attesa di ricezione e, in teoria, quindi, lo lascio "appeso".
        'Il sistema invia, di tanto in tanto, domande di controllo ricezione lato client di dati che gli invio.
        'Ogni volta che non mi risponde devo dare qualcosa come un errore di connessione caduta, e chiudere le risorse
        Try
            strRequest = ""
            strRespond = ""

            Dim nmsg As Integer
            Dim nByteToReceive As Long = 0
            Dim ncar As Integer = 0
            Dim nAllLenMsg As Integer = 0
            Dim nPartLen As Integer
            Dim nOffSet As Integer
            Dim nWsHeaderLen As Integer = 0
            nmsg = 0
            ' ReDim with nPartLen gives 1025 elements, because a VB upper bound is inclusive.
            nPartLen = 1024 'dimensione "segmenti" da leggere: sse per inviare e per ricevere DEVONO essere gli stessi
            nOffSet = 0
            ' dt1 is the start of this call. Both "connection lost for too long" checks measure
            ' nMinuteTimeOut from here, not from the last packet.
            Dim dt1 As DateTime = DateTime.Now

            ' 15000 ms is the single wait on the pending read before the connection checks run
            ' again. In debug it becomes 3,600,000 ms, one hour, so a paused debugger does not
            ' trip them.
            Dim nTimeoutRead As Int32 = 15000 '15 * 1000
            If bDebugMode Or bSbcInDebug Then
                nTimeoutRead = 1000 * 3600
            End If

            If netStream.CanRead Then
                ' 28,800,000 ms is eight hours. It bounds the blocking Read calls further down;
                ' the asynchronous wait below is bounded by nTimeoutRead instead.
                netStream.ReadTimeout = 28800000
                ' a read still pending on the same stream is waited on again, not issued anew
                Dim arRead As IAsyncResult = Nothing
                Dim nsRead As System.Net.Sockets.NetworkStream = Nothing
                Do
                    Try
                        ' While the connection is flagged lost and no session resume is under way,
                        ' this polls every 100 ms. It throws on the overall timeout or on a forced
                        ' close. If bStopThread is set it returns quietly with both strings empty.
                        Do While bConnLost And Not bInResumeSession
                            'Nuova versione che porta in errore DOPO avere coperto la scadenza di timeout, mentre prima l'errore veniva portato PRIMA di tale scadenza
                            'Il risultato è che nei log non compariva il giusto timeout errore, ma in ritardo e notificato da un errore (COR!NET.MU) e FATM
                            If DateTime.Now.Subtract(dt1).TotalMinutes >= nMinuteTimeOut Then
                                Throw New System.Exception("La connessione lato client è caduta da più di " & nMinuteTimeOut.ToString & " minuti. Chiudo")
                            End If
                            If bForceclose Then
                                Throw New System.Exception("Richiesta di chiusura sessione in modo forzato. Chiudo")
                            End If
                            Threading.Thread.Sleep(100)
                            If bStopThread Then Exit Sub
                        Loop
                        ' netStream can be swapped for the socket of a resuming client (see
                        ' CambiaSessione). Comparing the stream the read was issued on with the
                        ' current one makes the next pass read from the new stream.
                        If arRead Is Nothing OrElse Not nsRead Is netStream Then
                            ReDim arBuffer(nPartLen)
                            nsRead = netStream
                            arRead = netStream.BeginRead(arBuffer, 0, arBuffer.Length, Nothing, Nothing)
                        End If
                        Dim waithandle As System.Threading.WaitHandle = arRead.AsyncWaitHandle

                        ' Each timed-out wait checks three things: the overall timeout, the
                        ' socket's Connected state and, for devices whose name starts with "WIN",
                        ' the time since the last request. Continue Do returns to the outer loop
                        ' with arRead still set, so the same pending read is waited on. A
                        ' connected non-WIN device simply keeps waiting.
                        While Not waithandle.WaitOne(nTimeoutRead, False)
                            'E' caduta la connessione lato client
                            If DateTime.Now.Subtract(dt1).TotalMinutes >= nMinuteTimeOut Then
                                Throw New System.Exception("La connessione lato client è caduta da più di " & nMinuteTimeOut.ToString & " minuti. Chiudo")
                            End If
                            If Not sockCli.Connected Then
                                LogConnLost()
                                Continue Do
                            Else
                                If strDeviceName.StartsWith("WIN") Then
                                    ' A WIN device silent for more than 5 seconds restarts the
                                    ' outer loop. The drop is logged only from 10 seconds on, and
                                    ' never in debug mode.
                                    If DateTime.Now.Subtract(Me.dtReq).TotalSeconds > 5 Then
                                        If bDebugMode Or bSbcInDebug Then
                                        Else
                                            If DateTime.Now.Subtract(Me.dtReq).TotalSeconds >= 10 Then
                                                AggiornaLog("edOutput", strLogPref() & "Client " & CType(sockCli.Client.RemoteEndPoint, Net.IPEndPoint).Address.ToString & ": è caduta la connessione lato client" & vbCrLf)
                                                LogConnLost()
                                            End If
                                        End If
                                        Continue Do
                                    End If
                                End If
                            End If
                        End While
                        ' the bytes the read brought; one that failed brought none and leaves arBuffer empty
                        Try
                            nOffSet = nsRead.EndRead(arRead)
                        Catch
                            nOffSet = 0
                        End Try
                        ' Clearing arRead forces a fresh BeginRead if the loop goes round again.
                        ' Data has arrived, so any resume phase is over.
                        arRead = Nothing
                        bInResumeSession = False
                        If bForceclose Then
                            Throw New System.Exception("Richiesta di chiusura sessione in modo forzato. Chiudo")
                        End If

                        ' The buffer is freshly zeroed before each read, so a zero first byte
                        ' means nothing usable came in. That case is logged as a lost connection
                        ' and the loop issues a new read; any other first byte leaves the loop
                        ' with the data in arBuffer.
                        If arBuffer(0) = 0 Then
                            LogConnLost()
                        Else
                            Exit Do
                        End If
                    Catch ex As Exception
                        ' Only this interrupted-connection message is retried; every other error
                        ' goes to the outer handler, which maps it to a response.
                        If ex.Message.Contains("Connessione in corso interrotta") Then
                            LogConnLost()
                            Continue Do
                        Else
                            Throw ex
                        End If
                    End Try
                Loop

                nmsg = 0
                ' Scans for the '|' (124) that ends the length prefix of the plain protocol,
                ' capped at index 10. With no '|' the scan stops at 10, which is exactly the
                ' length of "GET / HTTP", so the HTTP checks below compare the first ten bytes.
                ' Example: "12|hello world!" stops at 2.
                Do While arBuffer(nmsg) <> 124 AndAlso nmsg < arBuffer.Length - 1 AndAlso nmsg < 10
                    nmsg += 1
                Loop
                ' A request line of "GET / HTTP" is taken as a WebSocket upgrade. bWebSocket stays
                ' set on the instance, so later calls decode frames through the bWebSocket branch.
                If Encoding.UTF8.GetString(arBuffer, 0, nmsg).ToUpper = "GET / HTTP" Then
                    bWebSocket = True
                    strRequestType = "WebSocket"
                    ' This is the fixed GUID the WebSocket handshake appends to the client key;
                    ' SHA-1 of the result, Base64-encoded, is the Sec-WebSocket-Accept value.
                    Dim strMagicString As String = "258EAFA5-E914-47DA-95CA-C5AB0DC85B11"
                    Dim strGetKey As String
                    strGetKey = Encoding.UTF8.GetString(arBuffer)
                    ' Takes the text after the first "ey:", which is meant to be the
                    ' Sec-WebSocket-Key header, up to the end of that line.
                    strGetKey = strGetKey.Substring(strGetKey.IndexOf("ey:") + 3).Trim
                    strGetKey = strGetKey.Substring(0, strGetKey.IndexOf(vbCrLf)).Trim
                    strGetKey += strMagicString
                    Dim sha As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
                    Dim binHash As Byte() = sha.ComputeHash(System.Text.Encoding.ASCII.GetBytes(strGetKey))
                    strGetKey = Convert.ToBase64String(binHash)
                    strRespond = "HTTP/1.1 101 Switching Protocols" & vbCrLf & _
                                "Upgrade: websocket" & vbCrLf & _
                                "Connection: Upgrade" & vbCrLf & _
                                "Pragma: no-cache" & vbCrLf & _
                                "Cache-Control: no-cache" & vbCrLf & _
                                "Accept-Encoding: gzip, deflate, sdch" & vbCrLf & _
                                "Sec-WebSocket-Accept: " & strGetKey & vbCrLf & _
                                vbCrLf
                    ' The handshake returns with strRequest empty and the full 101 response in
                    ' strRespond.
                    Exit Sub
                ElseIf Encoding.UTF8.GetString(arBuffer, 0, nmsg).ToUpper.StartsWith("GET /") Or Encoding.UTF8.GetString(arBuffer, 0, nmsg).ToUpper.StartsWith("POST /") Then
                    Dim strWebUrl As String

                    strRequestType = "Http"

                    ' The request is gathered into a 10 KB buffer. The count starts at the full
                    ' length of the first read buffer, and each later chunk is copied only up to
                    ' its first zero byte.
                    ReDim arAllBuffer(10 * 1024 - 1)
                    Array.Copy(arBuffer, arAllBuffer, arBuffer.Length)
                    nAllLenMsg = arBuffer.Length
                    Do While netStream.DataAvailable
                        ReDim arBuffer(nPartLen)
                        nOffSet = netStream.Read(arBuffer, 0, arBuffer.Length)
                        For nCar = 0 To nOffSet - 1
                            If arBuffer(nCar) = 0 Then Exit For
                            arAllBuffer(nAllLenMsg + nCar) = arBuffer(nCar)
                        Next nCar
                        nAllLenMsg += nCar
                    Loop
                    ReDim Preserve arAllBuffer(nAllLenMsg - 1)
                    strWebUrl = Encoding.UTF8.GetString(arAllBuffer, 0, nAllLenMsg)
                    Dim strWebResource As String = ""
                    If strWebUrl.ToLower.StartsWith("get /") Then
                        strWebResource = strWebUrl.Substring(5)

                    Else
                        strWebResource = strWebUrl.Substring(6)
                    End If
                    strWebResource = strWebResource.Substring(0, strWebResource.IndexOf(" "))
                    ' Backslashes match the Windows form of strWebRootdir, and "\.." segments are
                    ' stripped out before the root check.
                    strWebResource = strWebResource.Replace("/", "\").Replace("\..", "")

                    ' A file is served only if the web root exists, the combined path resolves
                    ' inside the root and the file exists. Its path comes back prefixed with
                    ' "file:". Anything else gets the inline 404 page.
                    If Directory.Exists(strWebRootdir) AndAlso IsInsideWebRoot(strWebRootdir & strWebResource) AndAlso File.Exists(strWebRootdir & strWebResource) Then
                        strRespond = "file:" & strWebRootdir & strWebResource
                        Exit Sub
                    Else
                        strRespond = "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8""></head><body><h2>SBS Web Server</h2><div>404 - Not Found</div></body></html>"
                    End If

                    Exit Sub
                ElseIf bWebSocket Then
                    Dim nVariableMsgLen As Integer
                    ' The low 7 bits of the second frame byte hold the payload length. 126 means a
                    ' 2-byte length follows and 127 means an 8-byte length follows. The header
                    ' sizes 6, 8 and 14 each include the 4-byte client mask.
                    nVariableMsgLen = arBuffer(1) And 127
                    Select Case nVariableMsgLen
                        Case 126 'To 65535
                            Dim b0(1) As Byte
                            b0(0) = arBuffer(2)
                            b0(1) = arBuffer(3)
                            ' Big-endian 16-bit length. Bytes 0x01 and 0x2C give 256 + 44 = 300,
                            ' so 308 bytes are awaited once the 8-byte header is added.
                            nByteToReceive = b0(0) * 256 + b0(1)
                            nWsHeaderLen = 8
                        Case 127 'To 16 TB
                            Dim b0(7) As Byte
                            b0(0) = arBuffer(2)
                            b0(1) = arBuffer(3)
                            b0(2) = arBuffer(4)
                            b0(3) = arBuffer(5)
                            b0(4) = arBuffer(6)
                            b0(5) = arBuffer(7)
                            b0(6) = arBuffer(8)
                            b0(7) = arBuffer(9)
                            ' Big-endian 64-bit length, built with powers of 256 from 2^56 down to
                            ' 1.
                            nByteToReceive = b0(0) * 72057594037927936.0 + b0(1) * 281474976710656.0 + b0(2) * 1099511627776.0 + b0(3) * 4294967296.0 + b0(4) * 16777216.0 + b0(5) * 65536.0 + b0(6) * 256 + b0(7)
                            nWsHeaderLen = 14
                        Case Else
                            nByteToReceive = nVariableMsgLen
                            nWsHeaderLen = 6
                    End Select
                    ' The frame is gathered whole, header included. With nmsg at 0 the copy starts
                    ' at byte 0, so WebSocket_Decodifica can read the mask from it. A 5-byte
                    ' masked text frame gives 5 + 6 = 11.
                    nByteToReceive += nWsHeaderLen '14 incluso 4 per key, ma i primi 8 (WS) contengono len che non ci interessa
                    nmsg = 0
                Else
                    ' The plain protocol is "<byte count>|<payload>". The digits before '|' become
                    ' the length, and nmsg moves past the '|' so copying starts at the payload.
                    nByteToReceive = CType(Encoding.UTF8.GetString(arBuffer, 0, nmsg), Integer)
                    'qui dovrebbe aggiungerne 1, perché il primo carattere dovrebbe essere "|"
                    nmsg += 1
                End If

                'Se non ci mettiamo +1 ci perdiamo l'ultimo carattere, e abbiamo una stringa di meno
                ReDim arAllBuffer(nByteToReceive + nPartLen)
                ' Copies the rest of the first chunk, stopping once nByteToReceive bytes are
                ' taken.
                For ncar = nmsg To nOffSet - 1
                    If ncar - nmsg = nByteToReceive Then Exit For
                    arAllBuffer(ncar - nmsg) = arBuffer(ncar)
                Next ncar
                ' After an Exit For, ncar holds the stopping index; after a full pass it holds
                ' nOffSet. Either way the difference is the number of bytes copied: "5|hello" in a
                ' 7-byte read copies indexes 2 to 6 and gives 5.
                nAllLenMsg = ncar - nmsg

                ' Blocking reads continue until the declared length is reached. A read of zero
                ' bytes means the peer closed, and the thrown "Connessione interrotta" is turned
                ' into "TIMEOUT" by the handler below.
                Do While nAllLenMsg < nByteToReceive
                    ReDim arBuffer(nPartLen)
                    nOffSet = netStream.Read(arBuffer, 0, arBuffer.Length)
                    If nOffSet = 0 Then Throw New System.Exception("Connessione interrotta")
                    For nCar = 0 To nOffSet - 1
                        ' Bytes past the declared end of the message are not copied.
                        If nCar + nAllLenMsg = nByteToReceive Then Exit For
                        arAllBuffer(nAllLenMsg + nCar) = arBuffer(nCar)
                    Next nCar
                    nAllLenMsg += nCar
                Loop
                'qui dovrebbe tagliarne 1, se il primo carattere che trova è '|'
                If Not bWebSocket Then
                    ' Only the plain protocol is trimmed to the exact length; WebSocket decoding
                    ' works from explicit lengths on the padded buffer.
                    ReDim Preserve arAllBuffer(nByteToReceive - 1)
                End If

                If bWebSocket Then
                    ' WebSocket replies are never gzipped, so bGzip is cleared here for
                    ' SendRespondToClient.
                    bGzip = False
                    strRequest = WebSocket_Decodifica(arAllBuffer, nWsHeaderLen, nByteToReceive)
                Else
                    ' The first eight bytes are compared with a fixed signature. On a match the
                    ' body goes through DecodificaSBS, and bCrypt makes the reply go through
                    ' CodificaSBS.
                    If arAllBuffer.Length > 8 AndAlso arAllBuffer(0) = &H48 AndAlso arAllBuffer(1) = &H34 AndAlso arAllBuffer(2) = &H73 AndAlso arAllBuffer(3) = &H49 AndAlso arAllBuffer(4) = &H41 AndAlso arAllBuffer(5) = &H41 AndAlso arAllBuffer(6) = &H41 AndAlso arAllBuffer(7) = &H41 Then
                        'Da Client C hanno spedito "Crypted"
                        bCrypt = True
                        arAllBuffer = DecodificaSBS(arAllBuffer)
                    Else
                        bCrypt = False
                    End If
                    'GZip
                    If arAllBuffer.Length > 8 AndAlso arAllBuffer(0) = &H1F AndAlso arAllBuffer(1) = &H8B AndAlso arAllBuffer(2) = &H8 AndAlso arAllBuffer(3) = 0 AndAlso arAllBuffer(4) = 0 AndAlso arAllBuffer(5) = 0 AndAlso arAllBuffer(6) = 0 AndAlso arAllBuffer(7) = 0 Then
                        'ORIGINALE, funzionante per Gzip command-line, senza il path del CRC
                        'Da Client C hanno spedito "Crypted" + "GZip"
                        bGzip = True
                        Dim ms As MemoryStream = New MemoryStream(arAllBuffer)
                        Dim zs As Compression.GZipStream = New Compression.GZipStream(ms, Compression.CompressionMode.Decompress)
                        Dim sr As StreamReader = New StreamReader(zs)
                        strRequest = sr.ReadToEnd
                        zs.Close()
                        zs.Dispose()
                        zs = Nothing
                        ms.Close()
                        ms.Dispose()
                        ms = Nothing

                    Else
                        bGzip = False
                        ' Decodes exactly nByteToReceive bytes as UTF-8.
                        strRequest = Encoding.UTF8.GetString(arAllBuffer, 0, nByteToReceive)
                    End If
                End If

                ' A complete message proves the link is alive, so the lost flag is cleared.
                bConnLost = False
                ' Logging runs on its own thread so disk writes do not delay the reply. It is
                ' skipped when nLogFull is 1 and for ".C." requests.
                If strRequest.Trim <> "" And sckListen.nLogFull <> 1 Then
                    If strRequest <> ".C." Then
                        Dim aLogWrite As Threading.Thread
                        aLogWrite = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf ThreadWriteLog))
                        aLogWrite.Start(Me.strLogPref & strRequest & vbCrLf)
                    End If
                End If
            Else
                'Connessione caduta ?
                Close(False)
                Exit Sub
            End If

        Catch ex As Exception
            ' Errors are told apart by message text, including localized system messages. The
            ' timeout, interruption, forced-close and lost-client cases close the connection and
            ' return "TIMEOUT".
            If ex.Message.Contains(" l'intervallo di tempo") Or ex.Message.Contains("time out") Then
                AggiornaLog("edOutput", Me.strLogPref & "Client dell'utente '" & strUser & "': non vengo contattato dal client da più del tempo impostato. chiudo la connessione" & vbCrLf)
                Close(False)
                strRespond = "TIMEOUT"
            ElseIf ex.Message.Contains("Connessione interrotta") Then
                AggiornaLog("edOutput", Me.strLogPref & "Connessione interrotta")
                Close(False)
                strRespond = "TIMEOUT"
            ElseIf ex.Message.Contains("Connessione in corso interrotta") Then
                AggiornaLog("edOutput", Me.strLogPref & "Connessione in corso interrotta")
                Close(False)
                strRespond = "TIMEOUT"
            ElseIf ex.Message.Contains("Richiesta di chiusura sessione in modo forzato. Chiudo") Or ex.Message.Contains("WSACancelBlockingCall") Or bForceclose Then
                AggiornaLog("edOutput", Me.strLogPref & "Richiesta di chiusura sessione in modo forzato. Chiudo")
                Close(False)
                strRespond = "TIMEOUT"
            ElseIf ex.Message.Contains("La connessione lato client è caduta da più di") Then
                AggiornaLog("edOutput", Me.strLogPref & "Client " & CType(sockCli.Client.RemoteEndPoint, Net.IPEndPoint).Address.ToString & ": " & ex.Message & vbCrLf)
                Close(False)
                strRespond = "TIMEOUT"
            Else
                ' Any other error leaves the connection open and answers with ".-.9|" plus the
                ' exception text.
                strRespond = ""
                Try
                    AggiornaLog("edOutput", Me.strLogPref & "Errore in fase di ricezione messaggio da client: " & ex.ToString & vbCrLf)
                    strRespond = ".-.9|Errore in fase di ricezione messaggio da client: " & ex.ToString
                Catch
                End Try
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Unmasks one client frame. nWsHeaderLen and lMsgLen come from GetClientMessage and mark where
    ''' the payload starts and where the frame ends. A zero first byte, or any exception, returns an
    ''' empty string.
    ''' </summary>
    Public Function WebSocket_Decodifica(ByRef btIn() As Byte, ByVal nWsHeaderLen As Integer, ByVal lMsgLen As Long) As String
        Dim strRet As String = ""
        Dim nMsgLen As Integer
        Dim nc1 As Integer
        Try
            If btIn(0) = 0 Then
                strRet = ""
                Exit Try
            End If
            ' The length code is read again only to find where the 4-byte mask starts: byte 2, 4
            ' or 10.
            nMsgLen = btIn(1) And 127
            nc1 = 2
            If nMsgLen = 126 Then nc1 = 4
            If nMsgLen = 127 Then nc1 = 10
            Dim maski As Byte() = New Byte(3) {btIn(nc1), btIn(nc1 + 1), btIn(nc1 + 2), btIn(nc1 + 3)}
            ' The payload size is the frame length minus its header.
            Dim msg As Byte() = New Byte(lMsgLen - nWsHeaderLen - 1) {}
            For x As Long = nWsHeaderLen To lMsgLen - 1
                ' Each payload byte is XORed with the mask byte at its payload index mod 4, so
                ' payload byte 5 uses mask byte 1.
                msg(CType(x - nWsHeaderLen, Integer)) = Convert.ToByte((btIn(x) Xor maski(CType(((x - nWsHeaderLen) Mod 4), Integer))))
            Next
            Dim strTmp As String
            strTmp = Encoding.UTF8.GetString(msg)
            ' A single trailing NUL character is dropped.
            If strTmp.Length > 0 AndAlso strTmp.Substring(strTmp.Length - 1) = vbNullChar Then
                strRet = strTmp.Substring(0, strTmp.Length - 1)
                Exit Try
            End If
            strRet = strTmp
        Catch ex As Exception
            Console.WriteLine("Errore in fase di ricezione messaggio WebSocket da client: " & ex.ToString & vbCrLf)
        End Try
        Return strRet
    End Function
    ''' <summary>
    ''' Wraps a reply in one unmasked server text frame. It returns Nothing if encoding fails.
    ''' </summary>
    Public Function WebSocket_Codifica(ByVal strRespond As String) As Byte()
        Dim arRet As Byte() = Nothing
        Dim arOut1 As Byte()
        Dim arTmp As Byte()
        Dim nWsHeaderLen As Integer
        Dim nWsMaxHeaderLen As Integer = 10
        Dim lWsLen As Long
        Try
            arOut1 = Encoding.UTF8.GetBytes(strRespond)
            nWsHeaderLen = 0
            ReDim arTmp(nWsMaxHeaderLen)
            ' 129 (0x81) sets the final-fragment bit with the text opcode.
            arTmp(0) = 129
            ' Payloads of up to 125 bytes carry their length in byte 1. Up to 65,535 bytes use
            ' code 126 and a 2-byte length. Larger ones use code 127 and an 8-byte length, all
            ' big-endian. A 300-byte reply gets 0x81, 126, 0x01, 0x2C, 304 bytes in all.
            If arOut1.Length <= 125 Then
                arTmp(1) = CType(arOut1.Length, Byte)
                nWsHeaderLen = 2
            ElseIf arOut1.Length >= 126 AndAlso arOut1.Length <= UInt16.MaxValue Then
                arTmp(1) = 126
                lWsLen = arOut1.Length
                arTmp(2) = ((lWsLen >> 8) And 255)
                arTmp(3) = (lWsLen And 255)
                nWsHeaderLen = 4
            Else
                arTmp(1) = 127
                lWsLen = arOut1.Length
                arTmp(2) = ((lWsLen >> 56) And 255)
                arTmp(3) = ((lWsLen >> 48) And 255)
                arTmp(4) = ((lWsLen >> 40) And 255)
                arTmp(5) = ((lWsLen >> 32) And 255)
                arTmp(6) = ((lWsLen >> 24) And 255)
                arTmp(7) = ((lWsLen >> 16) And 255)
                arTmp(8) = ((lWsLen >> 8) And 255)
                arTmp(9) = (lWsLen And 255)
                nWsHeaderLen = 10
            End If
            Dim arOut As Byte()
            ReDim arOut(nWsHeaderLen + arOut1.Length - 1)
            ' Only the header bytes actually used are copied from the 11-byte scratch array.
            Array.Copy(arTmp, arOut, nWsHeaderLen)
            Array.Copy(arOut1, 0, arOut, nWsHeaderLen, arOut1.Length)
            arRet = arOut
        Catch ex As Exception
            Console.WriteLine("Errore in fase di invio messaggio WebSocket a client: " & ex.ToString & vbCrLf)
        End Try
        Return arRet
    End Function
    ''' <summary>
    ''' Encodes strRespond in the format the request came in and writes it to netStream. It logs a
    ''' summary, waits out a lost connection, and closes on DISCONNETTI or on any error.
    ''' </summary>
    Private Sub SendRespondToClient(ByRef strRequest As String, ByRef strRespond As String, ByVal dtReq As DateTime)
        Dim dec_sec As Decimal
        Dim dtBegin As DateTime = DateTime.Now
        Dim arBuffToSend As Byte()
        Dim nOffSet As Integer = 0
        Dim nCar As Integer = 0
        Try
            Try
                ' Seconds since the request arrived, for the log. A value Decimal cannot hold
                ' falls back to 99999999999.
                dec_sec = CType(DateTime.Now.Subtract(dtReq).TotalSeconds, Decimal)
            Catch ex As Exception
                dec_sec = 99999999999D
            End Try

            If netStream.CanWrite Then
                Dim btRespond As Byte()
                If bGzip Then
                    Dim ms As MemoryStream
                    Dim zs As Compression.GZipStream
                    ms = New MemoryStream()
                    ' The gzip stream must be closed before ms.ToArray so the final compressed
                    ' block is flushed. ToArray still works on the closed MemoryStream.
                    zs = New Compression.GZipStream(ms, Compression.CompressionMode.Compress)
                    btRespond = Encoding.UTF8.GetBytes(strRespond)
                    zs.Write(btRespond, 0, btRespond.Length)
                    zs.Close()
                    zs.Dispose()
                    zs = Nothing
                    Dim btGzippedResp As Byte()
                    If bCrypt Then
                        btGzippedResp = CodificaSBS(ms.ToArray)
                    Else
                        btGzippedResp = ms.ToArray
                    End If
                    ' The gzip reply is framed as ASCII digits of the binary length, a '|', then
                    ' the raw bytes. The length is taken after CodificaSBS when encryption is on.
                    arBuffToSend = Encoding.UTF8.GetBytes(btGzippedResp.Length & "|")
                    nOffSet = arBuffToSend.Length
                    ReDim Preserve arBuffToSend(arBuffToSend.Length + btGzippedResp.Length - 1)
                    For nCar = 0 To btGzippedResp.Length - 1
                        arBuffToSend(nCar + nOffSet) = btGzippedResp(nCar)
                    Next nCar
                    nOffSet = 0
                    ms.Close()
                    ms.Dispose()
                    ms = Nothing
                Else
                    If bWebSocket Then
                        arBuffToSend = WebSocket_Codifica(strRespond)
                    Else
                        ' The prefix counts UTF-8 bytes, not characters, matching how the client's
                        ' length is read in GetClientMessage. "però" is 5 bytes, so it goes out as
                        ' "5|però".
                        arBuffToSend = Encoding.UTF8.GetBytes(Encoding.UTF8.GetBytes(strRespond).Length.ToString & "|" & strRespond)
                    End If
                End If
                ' nLogFull 1 disables the summary, -1 adds the full reply text, and any other
                ' value logs only length and elapsed time.
                If sckListen.nLogFull <> 1 Then 'Leggiamo da db una sola volta e l'informazione rimane nell'oggetto sckListen, aggiornabile DINAMICAMENTE !
                    If strRequest <> ".C." Then
                        ' PadRight then Substring always gives exactly five characters of the
                        ' request, even for shorter requests.
                        Dim tmpStr As String = Me.strLogPref & strRequest.PadRight(5).Substring(0, 5) & ": OK-RISPOSTA - Len[" & arBuffToSend.Length & "] - Elab second[" & dec_sec.ToString("#,##0.00") & "]: "
                        If sckListen.nLogFull = -1 Then tmpStr += strRespond
                        tmpStr += vbCrLf
                        Dim aLogWrite As Threading.Thread
                        aLogWrite = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf ThreadWriteLog))
                        aLogWrite.Start(tmpStr)
                    End If
                End If
                Do
                    Try
                        ' The write waits, polling every 25 ms, while the connection is flagged
                        ' lost and no resume is under way. It gives up after nMinuteTimeOut
                        ' minutes from the start of this call.
                        Do While bConnLost And Not bInResumeSession
                            If DateTime.Now.Subtract(dtBegin).TotalMinutes >= nMinuteTimeOut Then
                                Throw New System.Exception("La connessione lato client è caduta da più di " & nMinuteTimeOut.ToString & " minuti. Chiudo")
                            End If
                            Threading.Thread.Sleep(25)
                        Loop
                        netStream.Write(arBuffToSend, 0, arBuffToSend.Length)
                        ' After the layout reply of a session change, both flags are raised
                        ' together. The wait loops skip themselves while bInResumeSession is set,
                        ' and the next received message clears both flags.
                        If strRequest.StartsWith("CAMBIA_SESSIONE_GETLAYOUT") Then
                            bInResumeSession = True
                            bConnLost = True
                        End If
                        Exit Do
                        'QUESTO DOVREBBE BASTARE A FARE USCIRE IL CAMBIA SESSIONE DA RESUMESESSION
                    Catch ex As Exception
                        If ex.Message.Contains("Connessione in corso interrotta") Then
                            LogConnLost()
                            Continue Do
                        Else
                            Throw ex
                        End If
                    End Try
                Loop
            Else
                AggiornaLog("edOutput", Me.strLogPref & "You cannot write data to this stream." & vbCrLf)
                Close(False)

            End If
            ' The connection is closed only after the reply to DISCONNETTI has been written.
            If strRequest.ToUpper = "DISCONNETTI" Then Close(False)
            strRespond = ""
        Catch ex As Exception
            'CASO DI CONNESSIONE ESSERE ANDATA IN TIMEOUT: CHIUDO LA CONNESSIONE LATO SERVER E BASTA (SUA RICHIESTA))
            'CASO DI CAMBIO SESSIONE: è OK, NON DEVO CLOSEARE L'APPLICAZIONE
            If ex.Message.Contains("Connessione in corso interrotta") Then
                ' Both branches close the connection.
                Close(False)
            Else
                Close(False)
            End If

        End Try
    End Sub
    ''' <summary>
    ''' The log prefix starts on a new line and holds the global ID and the current time.
    ''' </summary>
    Private Function strLogPref() As String
        Return vbCrLf & Me.strGlobalID & ";" & DateTime.Now & "; "
    End Function
    ''' <summary>
    ''' GetFullPath resolves any "." or ".." so the check works on the real target. The separator
    ''' added to the root stops a sibling folder such as "rootX" from passing as inside "root". The
    ''' comparison ignores case, and any path error counts as outside.
    ''' </summary>
    Private Function IsInsideWebRoot(ByVal strFilePath As String) As Boolean
        Try
            Dim strRoot As String = Path.GetFullPath(strWebRootdir)
            If Not strRoot.EndsWith(Path.DirectorySeparatorChar.ToString) Then strRoot &= Path.DirectorySeparatorChar.ToString
            Dim strTarget As String = Path.GetFullPath(strFilePath)
            Return strTarget.StartsWith(strRoot, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the smallest session number from 1 upward not used by another connection with the
    ''' same user, device and parameters.
    ''' </summary>
    Private Function GetNewSessionID() As Integer
        Dim nSessID_Next As Integer = 1
Roll_back:
        ' Rows marked deleted are dropped first, so they are not read during the scan.
        Me.sckListen.arConn.AcceptChanges()
        For idr As Integer = 0 To Me.sckListen.arConn.Rows.Count - 1
            If CType(Me.sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).strUser = Me.strUser And
                   CType(Me.sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).strDeviceName = Me.strDeviceName And
                   CType(Me.sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).strParams = Me.strParams Then
                If CType(Me.sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).nSessionID = nSessID_Next Then
                    nSessID_Next += 1
                    ' Each collision restarts the scan from the first row, so row order does not
                    ' matter. With existing IDs 3 and 1, the first pass moves to 2, the rescan
                    ' finds no 2, and 2 is returned.
                    GoTo Roll_back
                End If
            End If
        Next
        Return nSessID_Next

    End Function
    ''' <summary>
    ''' Lists the lost, still-resumable sessions of this user, device and parameters as "0|" plus
    ''' each ID and ';', such as "0|2;5;". On error it answers "9|" and returns the default False.
    ''' </summary>
    Private Function ElencaSessioni(ByRef strRequest As String, ByRef strRespond As String) As Boolean
        strRespond = ""
        Try
            'Su richiesta, aggiunto per vedere che il server possa ricevere una richiesta diversa.
            'Normalmente aspetta il "DISCONNETTI", oppure una nuova connessione che 'rimane aperta' con 'Atterra' quando ad essere chiusa è stata la precedente
            'Scopo di questo comando è, invece, determinare la lista delle sessioni attualmente richieste e rimaste attive in caso di richiesta
            '   di cambio sessione.
            strRespond = "0|"
            SyncLock sckListen.arConn
                ' Only rows with ResetSessPrec 'N' whose connection is flagged lost are offered
                ' for resuming.
                For Each dr As System.Data.DataRow In sckListen.arConn.Select("ResetSessPrec = 'N'")
                    If CType(dr("SckCli"), SockClient).strUser = Me.strUser And
                    CType(dr("SckCli"), SockClient).strDeviceName = Me.strDeviceName And
                    CType(dr("SckCli"), SockClient).strParams = Me.strParams And
                    CType(dr("SckCli"), SockClient).bConnLost Then
                        strRespond &= CType(dr("SckCli"), SockClient).nSessionID & ";"
                    End If
                Next
            End SyncLock
            Return True

        Catch ex As Exception
            AggiornaLog("edOutput", Me.strLogPref & "*********************" & vbCrLf &
                        "Errore fase di risposta a richiesta successiva connessione da client: " & vbCrLf &
                        ex.ToString &
                        vbCrLf & "*********************" & vbCrLf)
            strRespond = "9|" & ex.ToString

        End Try
    End Function
    ''' <summary>
    ''' Handles "CAMBIA_SESSIONE_GETLAYOUT|n" from a new connection. The stored session n takes over
    ''' this socket and stream, and this instance keeps that session's process before closing
    ''' itself. A missing or non-numeric n ends in the "9|" error reply.
    ''' </summary>
    Private Function CambiaSessione(ByRef strRequest As String, ByRef strRespond As String) As Boolean
        strRespond = ""
        Try
            'Riceve: CAMBIA_SESSIONE_GETLAYOUT|nSessionID
            Dim nNewSess As Integer = CType(strRequest.Split("|"c)(1), Integer)
            SyncLock sckListen.arConn
                For idr As Integer = 0 To sckListen.arConn.Rows.Count - 1
                    If CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).strUser = Me.strUser And
                    CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).strDeviceName = Me.strDeviceName And
                    CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).strParams = Me.strParams And
                    CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).nSessionID = nNewSess Then
                        'Attenzione: la socket lato client per il momento è diversa da quella originale per cui
                        'Qui visto che la stanno riagganciando, mi devo agganciare da lato server a quella ultimissima appena arrivata!
                        CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).sockCli = Me.sockCli
                        Try
                            SbsLogClose()
                            ' This connection's own process is no longer needed, since it adopts
                            ' the resumed session's process next.
                            Me.pBusnet.Kill()
                        Catch ex As Exception
                            'Catturo perchè se il processo non è in ascolto, genera un'eccezione e blocca il transito all'Attendi()
                        End Try
                        Me.pBusnet = CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).pBusnet
                        CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).netStream = Me.netStream
                        CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).bConnLost = False
                        'Valori da restituire che non dovrebbero cambiare.
                        strRespond = "0|OK|" & CType(sckListen.arConn.Rows.Item(idr).Item("SckCli"), SockClient).nSessionID & "|" & strRespond
                        Close(True) 'la connessione che "non serve più" perché sostituita da un'altra... 
                        Exit For
                    End If
                Next
            End SyncLock
            ' With no matching session, the client gets a "9|" answer and the function still
            ' returns True.
            If strRespond = "" Then strRespond = "9|Sessione non trovata lato server"
            Return True
        Catch ex As Exception
            AggiornaLog("edOutput", Me.strLogPref & "*********************" & vbCrLf &
                        "Errore fase di risposta a richiesta di CambiaSessione: " & vbCrLf &
                        ex.ToString &
                        vbCrLf & "*********************" & vbCrLf)
            strRespond = "9|" & ex.ToString

        End Try
    End Function
    ''' <summary>
    ''' Sends a message to the "edOutput" log target.
    ''' </summary>
    Private Sub WriteMessageLog(ByVal strMsg As String)
        AggiornaLog("edOutput", strMsg)
    End Sub
End Class
