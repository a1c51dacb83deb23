' CLEXXWMAI (mail) as CLE__MENU.InitWmai makes it: a draft stored, read back and deleted; a mail sent over SMTP to aiosmtpd on 127.0.0.1, and the sends that fail.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

<Collection("Db")>
Public Class CleXxwmaiTests
    Private ReadOnly f As DbFixture
    Private ReadOnly strDir As String = Path.Combine(DbFixture.Dir, "wmai")
    Private ReadOnly lstEventi As New List(Of String)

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
    End Sub

    Private Sub Account(ByVal nPorta As Integer)
        f.Cld.Execute("DELETE FROM emailconf")
        f.Cld.Execute("INSERT INTO emailconf (em_user, em_email, em_configu, em_nomeservu, em_portaservu, em_securecu) VALUES ('admin', 'mario@example.com', 'N', '127.0.0.1', " & nPorta & ", 'N')")
    End Sub

    Private Function Allegato() As ArrayList
        Dim strFile As String = Path.Combine(strDir, "listino.pdf")
        File.WriteAllText(strFile, "prezzi")
        Return New ArrayList(New Object() {strFile})
    End Function

    <Fact>
    Public Sub BozzaSalvataLettaCancellata()
        Dim wm As CLEXXWMAI = NuovaWmai()
        Account(25)
        Assert.True(wm.SalvaBozze("mario@example.com - DITTA1", "anna@example.com; bob@example.com", "", "", "", "Buongiorno", Allegato(), ""), String.Join("|", lstEventi))
        Dim lId As Integer = wm.lBozza
        Assert.NotEqual(0, lId)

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
            Assert.Contains("filename = ""listino.pdf""", strMsg)
            Assert.Contains(Convert.ToBase64String(Text.Encoding.Default.GetBytes("prezzi")), strMsg)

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

    ''' <summary>SpedisciEmail as the mail form calls it, without its thread; at most 60 s.</summary>
    Private Function Invia(ByVal wm As CLEXXWMAI, ByVal strA As String, ByVal strCcn As String, ByVal arAllegati As ArrayList) As Boolean
        Dim t As Task(Of Boolean) = Task.Run(Function() wm.SpedisciEmail("mario@example.com - DITTA1", strA, "", strCcn, "", "Buongiorno", arAllegati, "", True))
        Assert.True(t.Wait(60000), "SMTP dialogue hung")
        Return t.Result
    End Function

    ''' <summary>
    ''' aiosmtpd (Debian package python3-aiosmtpd) on a free port of 127.0.0.1, keeping what it
    ''' receives in the maildir strPosta; Ferma stops it.
    ''' </summary>
    Private Function ServerSmtp(ByVal strPosta As String, ByVal strOpzioni As String, ByRef nPorta As Integer) As Process
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        nPorta = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim strPy As String = If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3")
        Dim p As Process = Process.Start(New ProcessStartInfo(strPy, "-m aiosmtpd -n " & strOpzioni & " -l 127.0.0.1:" & nPorta & " -c aiosmtpd.handlers.Mailbox """ & strPosta & """") With {.UseShellExecute = False})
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
        Throw New Exception("aiosmtpd did not start")
    End Function

    Private Sub Ferma(ByVal p As Process)
        If Not p.HasExited Then p.Kill()
        p.WaitForExit(5000)
        p.Dispose()
    End Sub
End Class
