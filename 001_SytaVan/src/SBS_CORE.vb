''' <summary>
''' Runs as a child process that answers a parent over standard input and output, one request at a
''' time, each framed as a character count, a dot and the text. Main reads the parent's process ID,
''' an address and port for the session, the debug flag and a root folder from the command line. It
''' starts a timer that exits once the parent is gone, then loops through AcquisisciRichiesta,
''' ElaboraRichiesta and InviaRisposta. A login creates the shared SBS_MENU session after version
''' checks, or may offer a client update instead; later requests go to that session, which can also
''' push messages to the client and wait for answers over the same streams. In debug mode the public
''' string fields replace the console streams.
''' </summary>
Public Module SBS_CORE
    ''' <summary>
    ''' Process ID of the parent, parsed from the first argument; the timer handler exits this
    ''' process once no process with this ID can be found.
    ''' </summary>
    Dim SBS_PID As Integer = 0
    ''' <summary>
    ''' Taken from the last "|" field of the login request and echoed back in the "0|OK|" reply.
    ''' </summary>
    Dim nSessionID As Integer = 0
    Dim strSockIP As String = ""
    ''' <summary>
    ''' Overwritten from the third argument in Main and only passed on to the session object at
    ''' login.
    ''' </summary>
    Dim nSockPort As Integer = 85
    Dim strWebRootdir As String = ""
    ''' <summary>
    ''' Stays Nothing until a login passes both version checks; until then ordinary requests get an
    ''' empty reply and the shutdown paths skip closing the session log.
    ''' </summary>
    Dim oBusnet As SBS_MENU = Nothing
    Dim iStream As IO.Stream = Nothing
    Dim oStream As IO.StreamWriter = Nothing
    Dim strServerVersion As String = "1"

    ''' <summary>
    ''' When True, requests come from strVisStudioIn and replies go to strVisStudioOut instead of
    ''' the console streams; set from the fourth argument.
    ''' </summary>
    Public bVisualStudio As Boolean = False
    ''' <summary>
    ''' "--" marks the field as empty: AcquisisciRichiesta spins until another thread stores a
    ''' request here, and InviaRisposta writes "--" back after each reply so the next request can be
    ''' taken.
    ''' </summary>
    Public strVisStudioIn As String = "--"
    Public strVisStudioOut As String = "--"

    ''' <summary>
    ''' Arguments are positional, and each has a fixed-length prefix cut off by Substring (8, 8, 10,
    ''' 10 and 7 characters), so five arguments in this order are required; with none the process
    ''' ends at once.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim bRet As Boolean = True
        Dim strRequest As String
        Dim strRespond As String
        If args.Length = 0 Then
            Exit Sub
        End If

        ' ***** 13/12/2013 gestito eventuale eccezione non intercettata ...
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException

        'The first parameter is the name of the process that started this sbs 
        '(iis process or any other process that contains smartclient object)
        SBS_PID = CInt(args(0).Substring(8))
        strSockIP = args(1).Substring(8)
        nSockPort = CInt(args(2).Substring(10))
        bVisualStudio = CBool(args(3).Substring(10))    ' 29/06/2014 prelevo la modalita debug direttamente dai parametri
        strWebRootdir = args(4).Substring(7)

        ' *** 17/10/2013 - Gestione codepage
        System.Console.InputEncoding = System.Text.Encoding.UTF8
        System.Console.OutputEncoding = System.Text.Encoding.UTF8

        Dim timerCheckSbs As New Timers.Timer
        ' The parent check runs every 2000 ms on a timer thread, independent of the blocking read
        ' loop, so a dead parent still ends the process while a read is pending.
        timerCheckSbs.Interval = 2000

        AddHandler timerCheckSbs.Elapsed, AddressOf ThreadCheckSbs
        timerCheckSbs.Start()

        If iStream Is Nothing Then
            iStream = Console.OpenStandardInput()
        End If
        If oStream Is Nothing Then
            oStream = New IO.StreamWriter(Console.OpenStandardOutput())
        End If

        ' Without flushing, a reply could sit in the writer's buffer while the parent waits for
        ' it, stalling both sides.
        oStream.AutoFlush = True   ' <- crucial line

        strRequest = ""
        strRespond = ""
        ' Each pass reads one request and writes one reply, except on connection loss with an open
        ' session, where no reply is sent and the loop waits for the next request.
        While 1

            'Read the request
            strRequest = AcquisisciRichiesta()

            'Elaborate the request
            strRespond = ""

            'writing the result
            If strRequest = "CONNESSION_LOST" Then
                ' With a session the loss is only logged and the process stays alive; before any
                ' login there is nothing to keep, so it exits with code 0.
                If Not oBusnet Is Nothing Then
                    oBusnet.LogSessionLost()
                    Continue While
                Else
                    Environment.Exit(0)
                End If
            ElseIf strRequest = "KILL" Then
                ' KILL closes the session log and answers with an empty payload, sent as "0.", but
                ' bRet stays True so the loop keeps running.
                If Not oBusnet Is Nothing Then
                    oBusnet.SbsLogClose()
                End If
                strRespond = ""
                bRet = True
            Else
                ' False comes only from a failed login, which makes the loop send the error reply
                ' and then exit.
                bRet = ElaboraRichiesta(strRequest, strRespond)
            End If

            ' The length prefix counts characters of the string, not encoded bytes, matching
            ' AcquisisciRichiesta, which compares decoded character counts. Example: the reply
            ' "0|OK|7|" is sent as "7.0|OK|7|".
            InviaRisposta(strRespond.Length & "." & strRespond)

            'Se c'e' stato un errore che ha chiuso l'applicazione si esce
            If Not bRet Then
                ' The exit follows the write above, so the client still receives the "9|" reason
                ' before the process ends.
                If Not oBusnet Is Nothing Then
                    oBusnet.SbsLogClose()
                End If
                Environment.Exit(0)
            End If

        End While

    End Sub

    ''' <summary>
    ''' Returns one complete request: in debug mode the string placed in strVisStudioIn, otherwise a
    ''' message framed as "&lt;length&gt;.&lt;text&gt;" on standard input, with the length prefix
    ''' removed.
    ''' </summary>
    Function AcquisisciRichiesta() As String
        Dim strMsg As String = ""
        Dim lenMsg As Integer

        'I bytes in ricezione li metto in una variabile bytes
        Dim messaggioIn(1024) As Byte
        Dim count As Integer = 0
        Dim msg As New Text.StringBuilder
        Dim strTmpMsg As String = ""

        ' The Do block normally runs once, since Exit Do ends it after a message is read; only a
        ' zero-byte read repeats it. The byte buffer declared with bound 1024 holds 1025 bytes.
        Do
            ' *** in modalita debug carico il messaggio dal simulatore
            If bVisualStudio Then

                'Aspetto che venga scritto qualcosa in strVisStudioIn
                While strVisStudioIn = "--"
                End While
                ' Reached once the simulator has stored something other than "--"; the field is
                ' reset only by InviaRisposta, so each stored request is handled by exactly one
                ' reply.
                strMsg = strVisStudioIn

            Else
                'Prima Leggo la lunghezza del messaggio                
                count = iStream.Read(messaggioIn, 0, messaggioIn.Length)
                'Se non si legge nessun messaggio si riprova la lettura
                If count = 0 Then
                    ' A zero-byte read returns to the top of the Do block and reads again.
                    Continue Do
                End If

                'Se si legge un messaggio lo converto in stringa mi prendo la lunghezza e pusho la prima stringa
                msg = New Text.StringBuilder
                ' One decoder serves the whole message, so a multi-byte UTF-8 character split
                ' between two reads is completed on the next read instead of being garbled.
                Dim dec As Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()
                strTmpMsg = DecodeChunk(dec, messaggioIn, count)
                ' The first chunk must contain the whole header: the text before the first "." is
                ' the payload's character count, and everything after it is already payload.
                ' Example: "5.hello" gives length 5 and payload "hello", so no further read
                ' happens.
                Dim nPuntoIndex As Integer = strTmpMsg.IndexOf(".")
                Dim nLenght = CInt(strTmpMsg.Substring(0, nPuntoIndex))
                msg.Append(strTmpMsg.Substring(nPuntoIndex + 1))

                'Se i bytes letti non sono lunghi quanto mi aspettavo continuo a leggere
                While (msg.Length < nLenght)
                    ' Asks for no more bytes than characters still missing. Example: a declared
                    ' length of 12 with 5 characters received requests at most 7 bytes; the loop
                    ' ends when the decoded count reaches the declared length.
                    If messaggioIn.Length > (nLenght - msg.Length) Then
                        count = iStream.Read(messaggioIn, 0, nLenght - msg.Length)
                    Else
                        count = iStream.Read(messaggioIn, 0, messaggioIn.Length)
                    End If
                    msg.Append(DecodeChunk(dec, messaggioIn, count))
                End While
                strMsg = msg.ToString()
            End If
            Exit Do
        Loop

        Return strMsg

    End Function


    ''' <summary>
    ''' The decoder keeps state between calls and holds back the bytes of an incomplete trailing
    ''' character, so n can be smaller than the array, and only the n produced characters are
    ''' returned. The array is one element longer than the predicted count because VB declares
    ''' arrays by upper bound.
    ''' </summary>
    Private Function DecodeChunk(ByVal dec As Text.Decoder, ByVal bytes() As Byte, ByVal count As Integer) As String
        Dim chars(dec.GetCharCount(bytes, 0, count)) As Char
        Dim n As Integer = dec.GetChars(bytes, 0, count, chars, 0)
        Return New String(chars, 0, n)
    End Function

    ''' <summary>
    ''' Dispatches on the request text and returns False only when a login fails, which tells Main
    ''' to exit after replying. Anything not matched goes to the session object; before a successful
    ''' login such requests get an empty reply.
    ''' </summary>
    Function ElaboraRichiesta(ByVal strRequest As String, ByRef strRespond As String) As Boolean
        Dim bRet As Boolean

        ' Login is recognized by either a "0|" or a "1|" prefix; UserLogOn parses the rest.
        If strRequest.StartsWith("0|LOGIN|") Or strRequest.StartsWith("1|LOGIN|") Then
            ' *** 04/08/2014 - Gestione Login
            bRet = UserLogOn(strRequest, strRespond)
            If bRet = False Then
                Return False
            End If
        ElseIf strRequest = "CAMBIA_SESSIONE_GETLAYOUT" Then
            ' *** 13/07/2015 - Gestione cambio sessione
            If oBusnet Is Nothing Then
                strRespond = ""
            Else
                ' The layout reply gets "0|" prepended; without a session the reply is empty, with
                ' no status.
                oBusnet.GetSessionLayout("", strRespond)
                strRespond = "0|" & strRespond
            End If
        ElseIf strRequest.StartsWith("GET_SBC_AGG") Then
            ' The reply is the escaped file content itself, or empty, with no status prefix.
            strRespond = SBCWinDownloadAgg(strRequest)
        Else
            If oBusnet Is Nothing Then
                strRespond = ""
            Else
                'eseguo la richiesta
                oBusnet.ProcessMessage(strRequest, strRespond)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resetting strVisStudioIn to "--" happens in both modes and must come after the reply, since
    ''' in debug mode it is what lets AcquisisciRichiesta accept the next request.
    ''' </summary>
    Sub InviaRisposta(ByVal strResp As String)
        If bVisualStudio Then
            strVisStudioOut = strResp
        Else
            oStream.Write(strResp)
            oStream.Flush()
        End If

        'Apro anche il lock per permettere nuove letture
        strVisStudioIn = "--"
    End Sub

    Sub ThreadCheckSbs(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' *** ogni 2 secondi controllo che sia ancora attivo il processo padre
        Try
            ' GetProcessById throws when no process has SBS_PID, and that exception is the
            ' shutdown signal; the returned Process is disposed at once because only its existence
            ' matters. Exit code 1 sets this shutdown apart from the code 0 exits in Main.
            System.Diagnostics.Process.GetProcessById(SBS_PID).Dispose()
        Catch ex As Exception
            ' ** Log per sessione terminata
            If Not oBusnet Is Nothing Then
                oBusnet.SbsLogClose()
            End If
            ' Under Mono an exit with the timer still running can hang in the runtime's shutdown
            CType(sender, Timers.Timer).Dispose()
            Environment.Exit(1)
        End Try
    End Sub

    ''' <summary>
    ''' Parses the login string, strips the embedded client IP and client OS tag, checks version
    ''' compatibility, may answer with an update offer instead of logging in, and then starts an
    ''' SBS_MENU session. strRequest is ByRef and is rewritten into the form passed to Start. Any
    ''' rejection or exception leaves a "9|" reply and a False result.
    ''' </summary>
    Function UserLogOn(ByRef strRequest As String, ByRef strRespond As String) As Boolean
        Dim nPosSbcIp As Integer = 0
        Dim nPosIp As Integer = 0
        Dim arrLogin() As String = Nothing
        Dim arrRow() As System.Data.DataRow = Nothing
        Dim strVersion As String = ""
        Dim strSBCOsName As String = ""
        Dim bMobile As Boolean = False
        Dim SbcIP As String = ""
        ' *** flag se chiamata da web
        Dim bCheckWeb As Boolean = False
        Try
            ' Only the first 30 characters are searched; PadRight lets Substring(0, 30) work on
            ' shorter requests.
            If strRequest.PadRight(30).Substring(0, 30).ToUpper.Contains(".WEB:") Then
                ' in attesa di ntsweb.exe gestito solo NTSMOBILE: mobile.xx.yy.zzz dove ora uso le ultime due cifre della versione per il numero del sorgente
                bCheckWeb = True  ' ***13/05/2017
            End If
            'In ExtractLogin questo parametro aggiunto alla fine della stringa di login lo prendo o cerco, lo elimino e me la salvo
            nPosSbcIp = strRequest.IndexOf("SBC_IP:")
            ' Removes "SBC_IP:<value>" together with the "|" after it, which must be present.
            ' Example: "a|SBC_IP:x1|b" gives SbcIP "x1" and the request "a|b".
            If nPosSbcIp > -1 Then
                nPosIp = strRequest.IndexOf("|", nPosSbcIp)
                SbcIP = strRequest.Substring(nPosSbcIp + 7, nPosIp - (nPosSbcIp + 7))
                strRequest = strRequest.Substring(0, nPosSbcIp) & strRequest.Substring(nPosIp + 1)
            End If

            ' *** 31/01/2017 - Gestione Codifica SBC.(2).EXE per WINDOWS
            arrLogin = strRequest.Split(CChar("|"))
            ' Field 2 may carry the client OS tag, running from its eighth character up to
            ' "§§§§§". The tag and the marker are cut out and the string is split again, so later
            ' fields keep their usual positions; a trailing "Cell" marks a mobile client and is
            ' dropped from the tag.
            If arrLogin(2).Contains("§§§§§") Then
                strSBCOsName = arrLogin(2).Substring(7, arrLogin(2).IndexOf("§§§§§") - 7)
                strRequest = strRequest.Replace(strSBCOsName & "§§§§§", "")
                If strSBCOsName.EndsWith("Cell") Then
                    bMobile = True
                    strSBCOsName = strSBCOsName.Substring(0, strSBCOsName.Length - 4)
                End If
                ' ricompatto i dati dopo le informazioni interne.
                arrLogin = strRequest.Split(CChar("|"))
            End If

            'Estraggo le informazioni inserite sopra e tolgo il pezzo della stringa da mandare.
            strRequest = arrLogin(0) & "|" & arrLogin(1) & "|" & arrLogin(2).Substring(7)
            ' The forwarded request is fields 0 and 1, field 2 without its first seven characters,
            ' and fields 3 up to the next-to-last. The last field must be an integer and becomes
            ' nSessionID instead. Example: A|B|xxxxxxxWIN|C|9 becomes A|B|WIN|C with session 9.
            nSessionID = CInt(arrLogin(arrLogin.Length - 1))
            ' *** 19/06/2017: l'ultimo elemento (id sessione) non viene riaccodato
            For i As Integer = 3 To arrLogin.Length - 2
                strRequest = strRequest & "|" & arrLogin(i)
            Next
            ' *** 11/06/2013 - Controllo Versioni
            strServerVersion = (My.Application.Info.Version.Major + 1994) & "." & strServerVersion.Substring(strServerVersion.LastIndexOf(".") + 1)
            ' strServerVersion is rebuilt at each login from the assembly major version plus a
            ' fixed offset, a dot, and the text after the last dot of its previous value; starting
            ' from "1" there is no dot, so the suffix is "1" and repeated logins keep the same
            ' string. The client version is the first six characters of field 2, and its first
            ' five must equal the server's first five.
            strVersion = arrLogin(2).Substring(0, 6)
            If strVersion.Substring(0, 5) <> strServerVersion.Substring(0, 5) Then
                ' *** 11/06/2013 - 12/03/2014 Controllo MAGGIORE delle Versioni
                strRespond = "9|Versione MAJOR di SBC (" & strVersion & ") non compatibile con quella del server SBS (" & strServerVersion & "): Contattare l'amministratore per farsi aggiornare SBC."
                Return False
            End If

            ' *** 19/03/2014 - Gestione Aggiornamento
            If strSBCOsName.ToUpper.Contains(".EXE:") Or strSBCOsName.ToUpper.Contains(".APK:") Then
                ' provo a vedere l'aggiornamento
                ' *** 08/04/2014 - non gestito qui l'errore, in CheckSBCWinAgg() c'e' una clausola Try/Catch che gestisce tutto
                strRespond = CheckSBCWinAgg(arrLogin(5), strSBCOsName)
                ' An update offer ("8|version") is returned as a successful reply before the minor
                ' check, so a client older than the server is told which update exists instead of
                ' being rejected.
                If strRespond <> "" Then
                    Return True
                End If
            End If

            ' *** 11/06/2013 - MINORE 
            If CInt(strVersion.Substring(5)) < CInt(strServerVersion.Substring(5)) Then
                ' The client's sixth character and the server's text after its fifth character are
                ' compared as integers. Example: with server "2000.3", client "2000.2" is refused,
                ' while "2000.3" or "2000.4" go on.
                strRespond = "9|Versione di SBC (" & strVersion & ") non compatibile con quella del server SBS (" & strServerVersion & "): Contattare l'amministratore per farsi aggiornare SBC."
                Return False
            End If

            ' The session object exists only from here; its SentToSockClient event lets it send
            ' messages to the client and wait for answers while it handles a request.
            oBusnet = New SBS_MENU

            AddHandler oBusnet.SentToSockClient, AddressOf oBusnet_SentToSockClient

            Dim strEsito As String = ""
            ' The markers are prepended in this order, so a mobile web login starts with
            ' "*Web**Cell*".
            If bMobile Then
                strRequest = "*Cell*" & strRequest
            End If
            If bCheckWeb Then
                strRequest = "*Web*" & strRequest
            End If
            If Not oBusnet.Start(strRequest, strSockIP, nSockPort, nSessionID, strVersion, strServerVersion, strWebRootdir, SbcIP, strEsito) Then
                ' *** 18/06/2013 - gestione errore quando non si riesce a collegare SBS+S
                Select Case strEsito.Substring(0, 1)
                    ' On failure the first character of strEsito picks the message: "1" and "2"
                    ' map to fixed texts, and anything else is passed on whole.
                    Case "1"
                        strRespond = "9|UTENTE/PWD NON VALIDI"
                    Case "2"
                        strRespond = "9|UTENTE NON ABILITATO"
                    Case Else
                        strRespond = "9|" & strEsito
                End Select
            Else
                'Torno OK
                strRespond = "0|OK|" & nSessionID & "|"

                ' A client whose field 2, after its first seven characters, starts with "WIN" also
                ' receives the server thread's culture: fifteen values separated by §, namely the
                ' culture name and the date, time, number and currency formats, closed by "|"
                ' before strEsito.
                If arrLogin(2).Substring(7).StartsWith("WIN") Then
                    ' *** SBC WIN service
                    strRespond = strRespond & "CULTURE:" & System.Threading.Thread.CurrentThread.CurrentCulture.Name & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.FullDateTimePattern & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongTimePattern & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongTimePattern & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.TimeSeparator & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencySymbol & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyGroupSeparator & "§" & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalDigits & "|"
                End If

                strRespond = strRespond & strEsito
            End If

            ' Any "9|" reply, including one from a failed Start, returns False, so Main ends the
            ' process after sending it.
            If strRespond.StartsWith("9|") Then
                Return False
            End If

        Catch ex As System.Exception
            ' Exit Function leaves the Boolean result at its default, False, so an exception
            ' during login is also reported to the client and ends the process.
            strRespond = "9|" & ex.ToString
            Exit Function
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Called while oBusnet is handling a request. It sends the session's message framed as ",",
    ''' the length, "." and the text, then blocks on the same input for the client's answer, which
    ''' it returns through strRespond. Connection-loss notices are skipped, not returned. The ","
    ''' prefix sets this message apart from ordinary replies, which start with a digit.
    ''' </summary>
    Sub oBusnet_SentToSockClient(ByRef strRequest As String, ByRef strRespond As String)
        InviaRisposta("," & strRequest.Length & "." & strRequest)

        Do
            strRespond = AcquisisciRichiesta()
        Loop While strRespond = "CONNESSION_LOST"
    End Sub

    Function CheckSBCWinAgg(ByVal strProfilo As String, ByVal strReq As String) As String
        Dim strRet As String = ""
        ' *** controllo la presenza di un aggiornamento per SBC
        Dim strDir As String = ""
        Dim arrId() As String = strReq.Split(CChar(":"))
        Dim SBCArr() As String = Nothing
        Dim CurArr() As String = Nothing
        Dim i As Integer = 0
        Dim n As Integer = 0
        Dim strVer As String = ""
        Dim sw As IO.StreamWriter
        Dim sr As IO.StreamReader
        Dim aggFile As String             ' *** 15/07/2016
        Dim strBase As String = ""
        Try
            ' The update root comes from a per-profile setting read through CLN__STD; a trailing
            ' "\" is added when missing, and an empty setting leaves the base folders relative.
            strDir = CLN__STD.GetSettingReg("BUSINESS", strProfilo.ToUpper() & "\BUSAGG", "BusAggDir", "")
            If strDir.Length > 0 Then
                If Not strDir.Substring(strDir.Length - 1) = "\" Then
                    strDir = strDir & "\"
                End If
            End If

            ' A Windows client gets the file whose name has ".EXE" replaced by "UPGRADE.EXE";
            ' every other tag is handled as an Android package.
            If strReq.Contains(".EXE:") Then        ' *** 31/01/2017
                strBase = strDir & "SBC\Windows\"
                strDir = strBase & arrId(0).Replace(".EXE", "UPGRADE.EXE")
                ' Names that resolve outside the base folder, for example through "..", stop the
                ' check with an empty result.
                If Not IsPathInFolder(strBase, strDir) Then
                    Exit Try
                End If
                ' *** 31/01/2017 - Gestione SBC.(2).EXE
                If IO.File.Exists(strDir) Then
                    SBCArr = arrId(1).Split("."c)
                    CurArr = FileVersionInfo.GetVersionInfo(strDir).FileVersion.Trim.ToUpper.Split(CChar("."))
                    If SBCArr(0) = CurArr(0) Then
                        If CInt(CurArr(1)) > CInt(SBCArr(1)) Or (CInt(CurArr(1)) = CInt(SBCArr(1)) And CInt(CurArr(2)) > CInt(SBCArr(2))) Or _
                            (CInt(CurArr(1)) = CInt(SBCArr(1)) And CInt(CurArr(2)) = CInt(SBCArr(2)) And CInt(CurArr(3)) > CInt(SBCArr(3))) Then
                            strRet = "8|" & FileVersionInfo.GetVersionInfo(strDir).FileVersion.Trim.ToUpper
                            ' Exit Try jumps past the reset to "" below, so the result is kept.
                            Exit Try
                        End If
                    End If
                End If
            Else
                strBase = strDir & "SBC\Android\"
                strDir = strBase & arrId(0)
                If Not IsPathInFolder(strBase, strDir) Then
                    Exit Try
                End If

                If IO.File.Exists(strDir) Then
                    ' *** controllo se la data del file apk e di ver.txt sono diverse
                    If IO.File.Exists(strDir & "_ver.txt") AndAlso IO.File.GetLastWriteTime(strDir) <> IO.File.GetLastWriteTime(strDir & "_ver.txt") Then
                        ' *** cancello il file di versione cosi lo riscrivo
                        IO.File.Delete(strDir & "_ver.txt")
                    End If
                    If Not IO.File.Exists(strDir & "_ver.txt") Then
                        ' *** 15/07/2016 - leggo in temp la versione dell'apk senza doverlo decomprimere ogni volta
                        aggFile = IO.Path.GetTempPath & "SBC\" & DateTime.Now.ToFileTimeUtc & "\"
                        Dim oZip As New CLE__ZIP
                        oZip.UnZip(strDir, aggFile)
                        ' *** estraggo la versione
                        sr = New IO.StreamReader(aggFile & "AndroidManifest.xml")
                        ' The buffer is one character longer than the manifest's byte length, and
                        ' the read fills at most that byte length in characters.
                        Dim buff(CInt(My.Computer.FileSystem.GetFileInfo(aggFile & "AndroidManifest.xml").Length)) As Char
                        sr.Read(buff, 0, buff.Length - 1)
                        sr.Close()
                        sr.Dispose()
                        IO.Directory.Delete(aggFile, True)  ' ***cancello la dir temporanea in cui ho decompresso l'apk
                        ' Null characters become "_" and are then removed, and character 8 becomes
                        ' ":", so the version stands between two colons after the package name.
                        For i = 0 To buff.Length - 1
                            If buff(i) = vbNullChar Then
                                buff(i) = CChar("_")
                            End If
                            If buff(i) = Chr(8) Then
                                buff(i) = CChar(":")
                            End If
                        Next
                        strVer = New String(buff)
                        strVer = strVer.Replace("_", "")    ' *** tolgo occorrenze non stampabili
                        ' *** cerco il nome del pacchetto per estrarre la versione dal file
                        i = strVer.IndexOf("com.sytavan." & arrId(0).Replace(".apk", ""), 0, StringComparison.CurrentCultureIgnoreCase)
                        If i > -1 Then       ' *** 12/03/2014 - trovato tag per la versione
                            ' Example: text "...name:3.2.0:..." after the key yields "3.2.0".
                            i = strVer.IndexOf(":", i) + 1      ' la versione e' dopo il tag ed e' delimitata dai caratteri ':'
                            n = strVer.IndexOf(":", i)
                            strVer = strVer.Substring(i, n - i)      ' *** estraggo il numero di versione 
                            sw = New IO.StreamWriter(strDir & "_ver.txt")
                            sw.WriteLine(strVer)
                            sw.Close()
                            sw.Dispose()
                            sw = Nothing
                            ' *** setto la data di scrittura file _ver.txt uguale a quella dell'apk
                            IO.File.SetLastWriteTime(strDir & "_ver.txt", IO.File.GetLastWriteTime(strDir))
                        End If
                    End If
                    ' ***se esiste il file ver.txt e la sua data e la stessa del file apk rileggo la versione
                    If IO.File.Exists(strDir & "_ver.txt") AndAlso IO.File.GetLastWriteTime(strDir) = IO.File.GetLastWriteTime(strDir & "_ver.txt") Then
                        SBCArr = arrId(1).Split("."c)
                        sr = New IO.StreamReader(strDir & "_ver.txt")
                        strVer = sr.ReadToEnd()
                        sr.Close()
                        sr.Dispose()
                        CurArr = strVer.Trim.ToUpper.Split(CChar("."))
                        ' Android versions compare only components 1 and 2 after equal first
                        ' components. Example: client "3.1.5" and package "3.2.0" give "8|3.2.0".
                        If SBCArr(0) = CurArr(0) Then
                            If CInt(CurArr(1)) > CInt(SBCArr(1)) Or (CInt(CurArr(1)) = CInt(SBCArr(1)) And CInt(CurArr(2)) > CInt(SBCArr(2))) Then
                                strRet = "8|" & strVer.Trim.ToUpper
                                Exit Try
                            End If
                        End If
                    End If
                End If
            End If
            ' ***fine gestione APK per Android
            strRet = ""
        Catch ex As Exception
            ' Any failure, such as a missing manifest or a version that does not parse, yields "",
            ' so the login goes on without an update offer.
            strRet = ""
        End Try
        Return strRet
    End Function

    Function SBCWinDownloadAgg(ByVal strRequest As String) As String
        Dim strRet As String = ""
        Dim strDir As String = ""
        Dim arrReq() As String = strRequest.Split(CChar(":"))   'strProfilo, strFile}
        Dim strBase As String = ""
        Try
            strDir = CLN__STD.GetSettingReg("BUSINESS", arrReq(1).ToUpper & "\BUSAGG", "BusAggDir", "")
            If strDir.Length > 0 Then
                If Not strDir.Substring(strDir.Length - 1) = "\" Then
                    strDir = strDir & "\"
                End If
            End If
            ' ".APK" at the end of the whole request, in any case, selects the Android folder; the
            ' file name is upper-cased in both branches.
            If strRequest.ToUpper.EndsWith(".APK") Then            ' *** 19/03/2014 - richiesta apk per cellulare
                strBase = strDir & "SBC\Android\"
                strDir = strBase & arrReq(2).ToUpper
            Else                                                    ' *** 31/01/2017 - Gestione SBC.(2).EXE
                ' *** 26/09/2016 spostati su sottopath Windows SBC.1.EXE e SBCUPGRADE.EXE
                strBase = strDir & "SBC\Windows\"
                ' This is the same name mapping as in CheckSBCWinAgg, so the file offered there is
                ' the one downloaded here.
                strDir = strBase & arrReq(2).ToUpper.Replace(".EXE", "UPGRADE.EXE")
            End If
            If Not IsPathInFolder(strBase, strDir) Then
                Return ""
            End If
            strRet = FileToString(strDir)
        Catch ex As Exception
            strRet = ""
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Both paths are made absolute, so ".." segments are resolved before comparing. The base gets
    ''' a trailing separator, so a sibling such as "Windows2" does not pass as inside "Windows"; an
    ''' empty base means the current folder, and case is ignored. Example: base "C:\a\SBC\Windows\"
    ''' and "C:\a\SBC\Windows\..\x.exe" resolves to "C:\a\SBC\x.exe", so the result is False.
    ''' </summary>
    Private Function IsPathInFolder(ByVal strBaseDir As String, ByVal strPath As String) As Boolean
        Dim strSep As String = IO.Path.DirectorySeparatorChar.ToString()
        Dim strFullBase As String = IO.Path.GetFullPath(If(strBaseDir = "", ".", strBaseDir))
        If Not strFullBase.EndsWith(strSep) Then
            strFullBase = strFullBase & strSep
        End If
        Return IO.Path.GetFullPath(strPath).StartsWith(strFullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Each byte becomes the character with the same code (0 to 255). Null, "|" and "§" are then
    ''' replaced by marker strings because "|" and "§" separate fields in replies, so a byte whose
    ''' code equals "§" is escaped as well. An empty file gives an empty string.
    ''' </summary>
    Function FileToString(ByVal strFileName As String) As String
        ' *** Apro il file da inviare
        Dim fsIn As System.IO.FileStream = System.IO.File.Open(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        ' A VB array is declared by upper bound, so length minus one holds exactly the file's
        ' bytes; an empty file gives bound -1, an empty array.
        Dim stringsIn(CInt(fsIn.Length) - 1) As Byte

        ' *** Leggo dal file
        If fsIn.Length > 0 Then
            fsIn.Read(stringsIn, 0, CInt(fsIn.Length))
            ' *** Chiudo il file
            fsIn.Close()
            fsIn = Nothing
        End If
        Dim sb As New System.Text.StringBuilder
        For i As Integer = 0 To stringsIn.Length - 1
            sb.Append(Convert.ToChar(stringsIn(i)))
        Next

        stringsIn = Nothing
        Dim strOutput As String = sb.ToString
        strOutput = strOutput.Replace(Chr(0), "*NTS0*").Replace("|", "*NTS1*").Replace("§", "*NTS2*")
        Return strOutput
    End Function

    ''' <summary>
    ''' Last handler for exceptions that nothing caught: it writes the message and stack trace to
    ''' the event log, closes the session log if a session exists, and exits with code 1.
    ''' </summary>
    Private Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        Dim objException As System.Exception = CType(e.ExceptionObject, Exception)
        Dim strMsg As String

        strMsg = _
            "An application error occurred. Please contact the adminstrator with " & _
            "the following information:" & vbNewLine & vbNewLine & _
            objException.Message & vbNewLine & vbNewLine & _
            "Stack Trace:" & vbNewLine & _
            objException.StackTrace
        WriteEventViewer(strMsg)
        If Not oBusnet Is Nothing Then
            oBusnet.SbsLogClose()
        End If

        Environment.Exit(1)
    End Sub

    ''' <summary>
    ''' The "SBS_CORE" source is created in the Application log on first use, which can require
    ''' administrative rights. Any failure is swallowed so the handler above still reaches its exit.
    ''' </summary>
    Sub WriteEventViewer(ByVal strMsg As String)
        Try
            ' Create a source for our application.
            If Not System.Diagnostics.EventLog.SourceExists("SBS_CORE") Then
                System.Diagnostics.EventLog.CreateEventSource("SBS_CORE", "Application")
            End If
            ' Write the message to the Event Viewer.
            System.Diagnostics.EventLog.WriteEntry("SBS_CORE", strMsg, EventLogEntryType.Error)
        Catch ex As Exception
        End Try
    End Sub
End Module
