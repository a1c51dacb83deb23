' CLEXXWMAI (mail) as CLE__MENU.InitWmai makes it: a draft stored, read back and deleted; a mail sent over SMTP to aiosmtpd on 127.0.0.1 (plain, with STARTTLS, with its copy in the Sent folder of a Dovecot IMAP server), and the sends that fail.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

<Collection("Db")>
Public Class CleXxwmaiTests
    Private ReadOnly f As DbFixture
    Private ReadOnly strDir As String = Path.Combine(DbFixture.Dir, "wmai")
    Private ReadOnly lstEventi As New List(Of String)
    ' a binary attachment: a UTF-8 byte-order mark, then every byte value
    Private Shared ReadOnly bytAllegato As Byte() = New Byte() {&HEF, &HBB, &HBF}.Concat(Enumerable.Range(0, 256).Select(Function(i) CByte(i))).ToArray

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        Directory.CreateDirectory(strDir)
        ' The operator admin in the organization, with his address; an account with an address.
        For Each strSQL As String In {"DELETE FROM organig", "DELETE FROM anagra WHERE an_conto = 1001", "DELETE FROM emails", "DELETE FROM emaildes", "DELETE FROM emailall",
                                      "INSERT INTO organig (og_progr, og_descont, og_descont2, og_email, og_coperat, og_tipork) VALUES (1, 'Mario', 'Rossi', 'mario@example.com', 'admin', 'I')",
                                      "INSERT INTO anagra (an_conto, an_descr1, an_email) VALUES (1001, 'Bianchi Srl', 'bob@example.com')"}
            f.Cld.Execute(strSQL)
        Next
    End Sub

    ''' <summary>The entity as CLE__MENU.InitWmai makes it, with the company and folder the mail form gives it.</summary>
    Private Function NuovaWmai() As CLEXXWMAI
        Dim o As Object = Nothing
        Dim strErr As String = ""
        Assert.True(CLN__STD.NTSIstanziaDll(f.App.ServerDir, f.App.NetDir, "BE__MENU", "BEXXWMAI", o, strErr, False, "", ""), strErr)
        o.Init(f.App, Nothing, Nothing, "", False, "", "")
        Dim wm As CLEXXWMAI = CType(o, CLEXXWMAI)
        wm.strDittaCorrente = f.App.Ditta
        wm.strAllegatiDir = strDir
        AddHandler wm.RemoteEvent, AddressOf Evento
        Dim ds As New DataSet
        Assert.True(wm.LeggiStrutturaDB(ds))
        ds.Tables("EMAILS").Rows(0)("em_oggetto") = "Offerta"
        Return wm
    End Function

    Private Sub Evento(ByVal sender As Object, ByRef e As NTSEventArgs)
        If e.TipoEvento = "" Then lstEventi.Add(e.Message)   ' the messages for the user
        If e.TipoEvento = "MSG_YESNO" Then e.RetValue = "YES"   ' the user goes on
    End Sub

    Private Sub Account(ByVal nPorta As Integer)
        f.Cld.Execute("DELETE FROM emailconf")
        f.Cld.Execute("INSERT INTO emailconf (em_user, em_email, em_configu, em_nomeservu, em_portaservu, em_securecu) VALUES ('admin', 'mario@example.com', 'N', '127.0.0.1', " & nPorta & ", 'N')")
    End Sub

    Private Function Allegato() As ArrayList
        Dim strFile As String = Path.Combine(strDir, "listino.pdf")
        File.WriteAllBytes(strFile, bytAllegato)
        Return New ArrayList(New Object() {strFile})
    End Function

    <Fact>
    Public Sub BozzaSalvataLettaCancellata()
        Dim wm As CLEXXWMAI = NuovaWmai()
        Account(25)
        Assert.True(wm.SalvaBozze("mario@example.com - DITTA1", "anna@example.com; bob@example.com", "", "", "", "Buongiorno", Allegato(), ""), String.Join("|", lstEventi))
        Dim lId As Integer = wm.lBozza
        Assert.NotEqual(0, lId)
        Assert.Equal(1, wm.dsShared.Tables("EMAILS").Rows.Count)   ' the header filled in place, no blank row added

        Dim ds As New DataSet
        Assert.True(wm.LeggiDatiEmail(lId, ds))
        With ds.Tables("EMAILS").Rows(0)
            Assert.Equal("Offerta", .Item("em_oggetto"))
            Assert.Equal("mario@example.com", .Item("em_mitt"))
            Assert.Equal("Bozze", .Item("em_cartella"))
            Assert.Equal("Buongiorno", .Item("em_testomsg"))
        End With
        ' Recipients in order; the one with an account's address is that account's ("E").
        Dim des As DataTable = ds.Tables("EMAILDES")
        Assert.Equal(2, des.Rows.Count)
        Assert.Equal("anna@example.com", des.Rows(0)("emd_dest"))
        Assert.Equal("X", des.Rows(0)("emd_tipodest"))
        Assert.Equal("E", des.Rows(1)("emd_tipodest"))
        Assert.Equal(1001, CLN__STD.NTSCInt(des.Rows(1)("emd_contodest")))
        ' The attachment: a pdf by its extension, its content in the message's folder.
        With ds.Tables("EMAILALL").Rows(0)
            Assert.Equal("listino.pdf", .Item("ema_nomf"))
            Assert.Equal("P", .Item("ema_tipoall"))
            Dim strCartella As String = Path.Combine(strDir, "allegati", CStr(.Item("ema_folder")).Replace("\", "/"))
            Assert.True(File.Exists(Path.Combine(strCartella, "0")))
            ' read back as the mail form opens it, twice (the attachment opened again), byte for byte
            Dim strLetto As String = Path.Combine(f.App.Dir, "allegati", "listino.pdf")
            Assert.True(wm.DecodificaAllegato(CStr(.Item("ema_folder")), 0, "listino.pdf"))
            Assert.True(wm.DecodificaAllegato(CStr(.Item("ema_folder")), 0, "listino.pdf"))
            Assert.Equal(bytAllegato, File.ReadAllBytes(strLetto))

            Assert.True(wm.oCldWmai.DeleteMail("DITTA1", "mario@example.com", lId, strCartella))
            Assert.False(Directory.Exists(strCartella))
        End With
        Dim ds2 As New DataSet
        Assert.True(wm.oCldWmai.LeggiDatiEmail(lId, ds2))
        Assert.Equal(0, ds2.Tables("EMAILS").Rows.Count + ds2.Tables("EMAILDES").Rows.Count + ds2.Tables("EMAILALL").Rows.Count)
    End Sub

    <Fact>
    Public Sub InvioSmtp()
        Dim nPorta As Integer = 0
        Dim strPosta As String = Path.Combine(strDir, "posta")
        If Directory.Exists(strPosta) Then Directory.Delete(strPosta, True)
        Dim srv As Process = ServerSmtp(strPosta, "", nPorta)
        Try
            Account(nPorta)
            Dim wm As CLEXXWMAI = NuovaWmai()
            wm.bLog = True
            Assert.True(Invia(wm, "anna@example.com; bob@example.com", "carlo@example.com", Allegato()), String.Join("|", lstEventi))
            Assert.Equal(2, wm.lFineThread)
            Assert.Empty(lstEventi)

            Dim strMsg As String = File.ReadAllText(Directory.GetFiles(Path.Combine(strPosta, "new")).Single)
            Assert.Contains("X-MailFrom: mario@example.com", strMsg)
            Assert.Contains("X-RcptTo: anna@example.com, bob@example.com, carlo@example.com", strMsg)
            Assert.Contains("From: ""Mario Rossi"" <mario@example.com>", strMsg)
            Assert.Contains("To: anna@example.com, bob@example.com", strMsg)
            Assert.Equal(strMsg.Length - 6, strMsg.Replace("carlo@", "").Length)   ' the bcc only in the envelope
            Assert.Contains("Subject: Offerta", strMsg)
            Assert.Contains("X-BNETCodditt: DITTA1", strMsg)
            Assert.Contains("Buongiorno", strMsg)
            Assert.Equal(bytAllegato, AllegatoRicevuto(strMsg))

            ' Stored as sent, and the dialogue logged.
            Dim dtt As DataTable = f.Cld.OpenRecordset("SELECT em_tipo, em_cartella FROM emails WHERE em_id = " & wm.lBozza)
            Assert.Equal("S", dtt.Rows(0)("em_tipo"))
            Assert.Equal("Posta inviata", dtt.Rows(0)("em_cartella"))
            Dim strLog As String = Directory.GetFiles(f.App.Dir, "BEXXWMAI_*.log").OrderBy(Function(x) File.GetLastWriteTime(x)).Last
            Assert.Contains("MAIL FROM:<mario@example.com>", File.ReadAllText(strLog))
        Finally
            Ferma(srv)
        End Try
    End Sub

    ''' <summary>
    ''' A stored message (To anna and bob, Cc carla) forwarded as an attachment ("EMAIL:" entry, found by
    ''' strIdMsgSrvOrigine_rfc822_lIdMailOrigine_index): its To rebuilt in the message/rfc822 part.
    ''' </summary>
    <Fact>
    Public Sub InoltroComeAllegato()
        Dim nPorta As Integer = 0
        Dim strPosta As String = Path.Combine(strDir, "inoltro")
        If Directory.Exists(strPosta) Then Directory.Delete(strPosta, True)
        Dim srv As Process = ServerSmtp(strPosta, "", nPorta)
        Try
            Account(nPorta)
            Dim wm As CLEXXWMAI = NuovaWmai()
            Assert.True(wm.SalvaBozze("mario@example.com - DITTA1", "anna@example.com; bob@example.com", "carla@example.com", "", "", "Buongiorno", New ArrayList, ""))
            f.Cld.Execute("UPDATE emails SET em_idmsgserver = 'ORIG_rfc822_" & wm.lBozza & "_0' WHERE em_id = " & wm.lBozza)
            Dim wm2 As CLEXXWMAI = NuovaWmai()
            wm2.dsShared.Tables("EMAILS").Rows(0)("em_oggetto") = "Inoltro"
            wm2.strIdMsgSrvOrigine = "ORIG"
            wm2.lIdMailOrigine = wm.lBozza
            Assert.True(Invia(wm2, "dario@example.com", "", New ArrayList(New Object() {"EMAIL:Offerta"})), String.Join("|", lstEventi))
            Dim strMsg As String = File.ReadAllText(Directory.GetFiles(Path.Combine(strPosta, "new")).Single)
            Dim nInoltrata As Integer = strMsg.IndexOf("Content-Type: message/rfc822")
            Assert.Contains("To: anna@example.com, bob@example.com", strMsg.Substring(nInoltrata))
            ' each message keeps its own subject and text
            Assert.Contains("Subject: Offerta", strMsg.Substring(nInoltrata))
            Assert.Contains("Subject: Inoltro", strMsg.Substring(0, nInoltrata))
            Assert.Contains("Buongiorno", strMsg.Substring(0, nInoltrata))
        Finally
            Ferma(srv)
        End Try
    End Sub

    ''' <summary>An image of the HTML that is missing, sent without as the user chooses: no inline part for it, its reference left as it is; and the width and height each image's style gives.</summary>
    <Fact>
    Public Sub ImmagineMancante()
        Dim wm As CLEXXWMAI = NuovaWmai()
        Dim strHtml As String = "<p>Listino</p><img src=""file://" & Path.Combine(strDir, "manca.png") & """>"
        Dim dttCid As New DataTable
        Assert.True(wm.VerificaCid(strHtml, dttCid))
        Assert.Equal(0, dttCid.Rows.Count)
        Assert.Contains("manca.png", strHtml)

        ' Sizes from each image's own style: one setting only its height keeps its tag as it is.
        strHtml = "<p>Listino</p><img src=""http://example.com/logo.png"" style=""height:40px;width:120px""><p>Prodotti del mese</p><img src=""http://example.com/foto.png"" style=""height:30px"">"
        Assert.True(wm.VerificaCid(strHtml, dttCid))
        Assert.Contains("<img src=""http://example.com/logo.png"" style=""height:40px;width:120px"" width=120 height=40>", strHtml)
        Assert.Contains("<img src=""http://example.com/foto.png"" style=""height:30px"">", strHtml)
    End Sub

    ''' <summary>IndirizzoPresente: whether an address is among the (trimmed) entries of a list.</summary>
    <Fact>
    Public Sub IndirizzoPresenteNellElenco()
        Dim wm As CLEXXWMAI = NuovaWmai()
        Assert.True(wm.IndirizzoPresente("anna@example.com", {"bob@example.com", " anna@example.com "}))
        Assert.False(wm.IndirizzoPresente("carla@example.com", {"bob@example.com", " anna@example.com "}))
    End Sub

    ''' <summary>A version with no offer behind it (there is none): the offer key is cleared, the version too.</summary>
    <Fact>
    Public Sub VersioneSenzaOfferta()
        Dim wm As CLEXXWMAI = NuovaWmai()
        With wm.dsShared.Tables("EMAILS").Rows(0)
            .Item("em_anno") = 2024
            .Item("em_vers") = 3
            Assert.Equal(0, CLN__STD.NTSCInt(.Item("em_anno")))
            Assert.Equal(0, CLN__STD.NTSCInt(.Item("em_vers")))
        End With
        Assert.Contains("Offerta inesistente", lstEventi)
    End Sub

    ''' <summary>
    ''' A reply other than the one expected (here 552, the message over the server's size limit) and
    ''' a server that does not answer: the message stays in the outbox and the user is told.
    ''' </summary>
    <Fact>
    Public Sub InvioFallito()
        Dim nPorta As Integer = 0
        Dim srv As Process = ServerSmtp(Path.Combine(strDir, "piccola"), "-s 100", nPorta)
        Try
            Account(nPorta)
            Dim wm As CLEXXWMAI = NuovaWmai()
            Assert.True(Invia(wm, "anna@example.com", "", New ArrayList))
            Assert.Equal(1, wm.lFineThread)
            Assert.Contains(lstEventi, Function(x) x.Contains("552"))
            Assert.Equal("B", f.Cld.OpenRecordset("SELECT em_tipo FROM emails WHERE em_id = " & wm.lBozza).Rows(0)("em_tipo"))
        Finally
            Ferma(srv)
        End Try

        lstEventi.Clear()
        Account(nPorta)      ' the server is gone
        Dim wm2 As CLEXXWMAI = NuovaWmai()
        Assert.True(Invia(wm2, "anna@example.com", "", New ArrayList))
        Assert.Equal(0, wm2.lFineThread)
        Assert.Contains(lstEventi, Function(x) x.StartsWith("Impossibile contattare il server"))
        Assert.Equal("B", f.Cld.OpenRecordset("SELECT em_tipo FROM emails WHERE em_id = " & wm2.lBozza).Rows(0)("em_tipo"))
    End Sub

    ''' <summary>
    ''' STARTTLS (option UsaTls) with a certificate made here for 127.0.0.1, localhost and the name
    ''' the server greets with, trusted by Mono for this test only: the certificate is checked
    ''' against the server's name and the mail arrives (aiosmtpd takes no mail before STARTTLS).
    ''' </summary>
    <Fact>
    Public Sub InvioStarttls()
        Dim strTls As String = Path.Combine(strDir, "tls")
        If Directory.Exists(strTls) Then Directory.Delete(strTls, True)
        Directory.CreateDirectory(strTls)
        Dim strCert As String = Path.Combine(strTls, "cert.pem")
        Dim strKey As String = Path.Combine(strTls, "key.pem")
        Dim strNome As String = DbFixture.Esegui(strPython, "-c ""import socket; print(socket.getfqdn())""").Trim   ' aiosmtpd's greeting
        DbFixture.Esegui("openssl", "req -x509 -newkey ec -pkeyopt ec_paramgen_curve:P-256 -nodes -days 1 -subj /CN=sbs-test-" & Guid.NewGuid.ToString("N") & " -keyout """ & strKey & """ -out """ & strCert &
                         """ -addext subjectAltName=IP:127.0.0.1,DNS:localhost,DNS:" & strNome)
        ' Mono's TLS trusts the certificates in the user's .mono/new-certs/Trust, named by OpenSSL subject hash.
        Dim strFidati As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "new-certs", "Trust")
        Directory.CreateDirectory(strFidati)
        Dim strFidato As String = Path.Combine(strFidati, DbFixture.Esegui("openssl", "x509 -noout -hash -in """ & strCert & """").Trim & ".0")
        Dim nPorta As Integer = 0
        Dim srv As Process = ServerSmtp(Path.Combine(strTls, "posta"), "--tlscert """ & strCert & """ --tlskey """ & strKey & """", nPorta)
        Try
            File.Copy(strCert, strFidato)
            f.Cld.SaveSettingBus("BSXXWMAI", "OPZIONI", ".", "UsaTls", "-1", " ", "NNN", "NNN", "NNN")
            Account(nPorta)
            Dim wm As CLEXXWMAI = NuovaWmai()
            Assert.True(Invia(wm, "anna@example.com", "", New ArrayList), String.Join("|", lstEventi))
            Assert.Equal(2, wm.lFineThread)
            Assert.Contains("Subject: Offerta", File.ReadAllText(Directory.GetFiles(Path.Combine(strTls, "posta", "new")).Single))
        Finally
            Ferma(srv)
            File.Delete(strFidato)
            f.Cld.SaveSettingBus("BSXXWMAI", "OPZIONI", ".", "UsaTls", "0", " ", "NNN", "NNN", "NNN")
        End Try
    End Sub

    ''' <summary>
    ''' An IMAP account (em_useimap) with its Sent folder set: the mail sent over SMTP is copied
    ''' there by APPEND, on a private Dovecot, and the draft is deleted.
    ''' </summary>
    <Fact>
    Public Sub InvioConCopiaImap()
        Dim nSmtp, nImap As Integer
        Dim strPosta As String = Path.Combine(strDir, "postaimap")
        If Directory.Exists(strPosta) Then Directory.Delete(strPosta, True)
        Dim strImap As String = Path.Combine(Path.GetTempPath, "sbsimap" & Guid.NewGuid.ToString("N"))
        Dim srv As Process = ServerSmtp(strPosta, "", nSmtp)
        Dim imap As Process = Nothing
        Try
            imap = ServerImap(strImap, nImap)
            Account(nSmtp)
            Dim strPwd As String = "segreta"
            CLN__STD.Codifica(strPwd)
            f.Cld.Execute("UPDATE emailconf SET em_useimap = 'S', em_nomeserv = '127.0.0.1', em_portaserv = " & nImap & ", em_securec = 'N', em_pwdmail = " & CLN__STD.CStrSQL(strPwd))
            f.Cld.SaveSettingBusDitt("DITTA1", "BSEMGMAI", "OPZIONI", ".", "ImapPostaInviata_mario@example.com", "Sent", " ", "NNN", "NNN", "NNN")
            Dim wm As CLEXXWMAI = NuovaWmai()
            wm.dsShared.Tables("EMAILS").Rows(0)("em_oggetto") = "Offerta di qualità"
            Assert.True(Invia(wm, "anna@example.com", "", Allegato(), "Buongiorno, ecco il listino più recente"), String.Join("|", lstEventi))
            Assert.Equal(2, wm.lFineThread)
            Assert.Empty(lstEventi)
            Dim strFileCopia As String = Directory.GetFiles(strImap & "-mario@example.com/Maildir/.Sent/cur").Single
            Dim strCopia As String = File.ReadAllText(strFileCopia)
            Assert.Contains("X-BNETCodditt: DITTA1", strCopia)
            Assert.Equal(bytAllegato, AllegatoRicevuto(strCopia))
            ' The copy's accented subject and text (in Base64) as a mail reader decodes them by the charset they name.
            Assert.Equal("'Offerta di qualit\xe0'" & vbLf & "'Buongiorno, ecco il listino pi\xf9 recente'",
                         DbFixture.Esegui(strPython, "-c ""import sys,email,email.policy as p; m=email.message_from_binary_file(open(sys.argv[1],'rb'),policy=p.default); print(ascii(m['subject'])); print(ascii(m.get_body(('plain',)).get_content().strip()))"" """ & strFileCopia & """").Trim)
            Assert.Equal(0, f.Cld.OpenRecordset("SELECT em_id FROM emails WHERE em_id = " & wm.lBozza).Rows.Count)
        Finally
            Ferma(srv)
            If imap IsNot Nothing Then Ferma(imap)
            For Each strCartella As String In {strImap, strImap & "-mario@example.com"}
                If Directory.Exists(strCartella) Then Directory.Delete(strCartella, True)
            Next
        End Try
    End Sub

    ''' <summary>SpedisciEmail as the mail form calls it, without its thread; at most 60 s.</summary>
    Private Function Invia(ByVal wm As CLEXXWMAI, ByVal strA As String, ByVal strCcn As String, ByVal arAllegati As ArrayList, Optional ByVal strTesto As String = "Buongiorno") As Boolean
        Dim t As Task(Of Boolean) = Task.Run(Function() wm.SpedisciEmail("mario@example.com - DITTA1", strA, "", strCcn, "", strTesto, arAllegati, "", True))
        Assert.True(t.Wait(60000), "SMTP dialogue hung")
        Return t.Result
    End Function

    ''' <summary>The bytes of the (only) attachment of a message as received.</summary>
    Private Shared Function AllegatoRicevuto(ByVal strMsg As String) As Byte()
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(strMsg, "filename = ""[^""]*""\r?\n\r?\n([A-Za-z0-9+/=\r\n]*)")
        Assert.True(m.Success, strMsg)
        Return Convert.FromBase64String(m.Groups(1).Value)
    End Function

    Private Shared ReadOnly strPython As String = If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3")

    ''' <summary>
    ''' aiosmtpd (Debian package python3-aiosmtpd) on a free port of 127.0.0.1, keeping what it
    ''' receives in the maildir strPosta; Ferma stops it.
    ''' </summary>
    Private Function ServerSmtp(ByVal strPosta As String, ByVal strOpzioni As String, ByRef nPorta As Integer) As Process
        nPorta = PortaLibera()
        Return Attendi(Process.Start(New ProcessStartInfo(strPython, "-m aiosmtpd -n " & strOpzioni & " -l 127.0.0.1:" & nPorta & " -c aiosmtpd.handlers.Mailbox """ & strPosta & """") With {.UseShellExecute = False}), nPorta)
    End Function

    ''' <summary>
    ''' A private Dovecot (Debian package dovecot-imapd) on a free port of 127.0.0.1 with its own
    ''' configuration in strImap: one passwd-file account mario@example.com / segreta, its mail in
    ''' the maildir strImap-&lt;account&gt;, the folder Sent made at login. Its processes run as the
    ''' user running the tests, or as nobody under root (Dovecot refuses root for them).
    ''' </summary>
    Private Function ServerImap(ByVal strImap As String, ByRef nPorta As Integer) As Process
        Directory.CreateDirectory(Path.Combine(strImap, "run"))
        Dim strUtente As String = If(Environment.UserName = "root", "nobody", Environment.UserName)
        Dim strGruppo As String = If(strUtente = "nobody", "nogroup", DbFixture.Esegui("id", "-gn").Trim)
        File.WriteAllText(Path.Combine(strImap, "utenti"), "mario@example.com:{PLAIN}segreta" & vbLf)
        nPorta = PortaLibera()
        File.WriteAllText(Path.Combine(strImap, "dovecot.conf"), String.Join(vbLf,
            "base_dir = " & strImap & "/run", "state_dir = " & strImap & "/run", "log_path = " & strImap & "/dovecot.log",
            "protocols = imap", "listen = 127.0.0.1", "ssl = no", "disable_plaintext_auth = no",
            "default_internal_user = " & strUtente, "default_login_user = " & strUtente, "default_internal_group = " & strGruppo,
            "passdb {", "driver = passwd-file", "args = " & strImap & "/utenti", "}",
            "userdb {", "driver = static", "args = uid=" & strUtente & " gid=" & strGruppo & " home=" & strImap & "-%u", "}",
            "mail_location = maildir:~/Maildir",
            "namespace inbox {", "inbox = yes", "separator = .", "mailbox Sent {", "auto = create", "}", "}",
            "service anvil {", "chroot =", "}",
            "service imap-login {", "chroot =", "inet_listener imap {", "address = 127.0.0.1", "port = " & nPorta, "}",
            "inet_listener imaps {", "port = 0", "}", "}", ""))
        Return Attendi(Process.Start(New ProcessStartInfo("/usr/sbin/dovecot", "-F -c """ & Path.Combine(strImap, "dovecot.conf") & """") With {.UseShellExecute = False}), nPorta)
    End Function

    Private Shared Function PortaLibera() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        PortaLibera = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>The server p once it takes connections on nPorta (at most 10 s).</summary>
    Private Function Attendi(ByVal p As Process, ByVal nPorta As Integer) As Process
        Dim strNome As String = p.StartInfo.FileName
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", nPorta)
                End Using
                Return p
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Ferma(p)
        Throw New Exception(strNome & " did not start")
    End Function

    ''' <summary>Stops a server by its process id with SIGTERM, so that it also ends the processes it started.</summary>
    Private Sub Ferma(ByVal p As Process)
        If Not p.HasExited Then Process.Start("kill", p.Id.ToString).WaitForExit()
        p.WaitForExit(5000)
        p.Dispose()
    End Sub
End Class
