Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The gateway started as the README starts it (Gateway.exe in the folder of SBS.exe, with
''' MONO_IOMAP=all and this display), and a client over TCP.
''' </summary>
Public Class GatewayTests

    ''' <summary>The program's output folder, where the build puts Gateway.exe and SBS64.exe beside SBS.exe.</summary>
    Private Shared ReadOnly strTests As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Private Shared ReadOnly strDir As String = Path.GetFullPath(Path.Combine(strTests, "../../../../001_SytaVan/src/bin",
        Path.GetFileName(Path.GetDirectoryName(strTests)), Path.GetFileName(strTests)))

    <Fact>
    Public Sub LoginRelayedToSbsEFileDellaCartellaWeb()
        Directory.CreateDirectory(Path.Combine(strDir, "web/docs"))
        File.WriteAllText(Path.Combine(strDir, "web/docs/prova.txt"), "pagina di prova")
        Dim nPorta As Integer
        Using gw As Process = AvviaGateway(nPorta)
            Try
                ' a LOGIN starts an SBS, whose licence check answers through the gateway
                Using c As TcpClient = Connetti(nPorta)
                    Dim strRisp As String = Richiesta(c, "0|LOGIN|2017.1 WIN-TEST|admin|admin|DEMO|AZIENDA|DITTA1")
                    Assert.StartsWith("9|", strRisp)
                    Assert.Contains("non abilitato", strRisp)
                    ' SBS ends after the refusal, and the gateway closes the connection
                    c.ReceiveTimeout = 10000
                    Assert.Equal(0, c.GetStream.Read(New Byte(0) {}, 0, 1))
                End Using
                ' the length and the request in two writes: the request reaches SBS whole
                Using c As TcpClient = Connetti(nPorta)
                    Assert.Contains("non abilitato", Richiesta(c, "0|LOGIN|2017.1 WIN-TEST|admin|admin|DEMO|AZIENDA|DITTA1", True))
                End Using
                ' a client that closes before the announced length has arrived: the gateway closes its end
                Using c As TcpClient = Connetti(nPorta)
                    Dim b As Byte() = Encoding.ASCII.GetBytes("5000|0|LOGIN|")
                    c.GetStream.Write(b, 0, b.Length)
                    c.Client.Shutdown(SocketShutdown.Send)
                    c.ReceiveTimeout = 10000
                    Assert.Equal(0, c.GetStream.Read(New Byte(0) {}, 0, 1))
                End Using
                ' a file in a subfolder of the web folder, and the connection closed after it
                Using c As TcpClient = Connetti(nPorta)
                    Dim b As Byte() = Encoding.ASCII.GetBytes("GET /docs/prova.txt HTTP/1.1" & vbCrLf & "Host: 127.0.0.1" & vbCrLf & vbCrLf)
                    c.GetStream.Write(b, 0, b.Length)
                    Dim strRisp As String = New StreamReader(c.GetStream).ReadToEnd()
                    Assert.StartsWith("HTTP/1.1 200 OK", strRisp)
                    Assert.EndsWith("Content-Length: 15" & vbCrLf & vbCrLf & "pagina di prova", strRisp)
                End Using
            Finally
                gw.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ClientConAggiornamentoSenzaLogin()
        ' a newer client package: SBS answers 8| before it checks the password, and the session goes on
        DbFixture.CreaAggiornamentoClient(strDir)
        Dim strFile As String = Path.Combine(strDir, "caricato.txt")
        File.WriteAllText(strFile, "originale")
        Dim nPorta As Integer
        Using gw As Process = AvviaGateway(nPorta)
            Try
                Using c As TcpClient = Connetti(nPorta)
                    Assert.Equal("8|2017.1.0.9", Richiesta(c, "0|LOGIN|2017.1 SBC.EXE:2017.1.0.0§§§§§WIN-TEST|admin|altra|DEMO|AZIENDA|DITTA1"))
                    ' an upload writes no file outside the web folder
                    Richiesta(c, "FRMPROVA.1.edFile.Upload." & strFile & "?nuovo")
                    Assert.Equal("originale", File.ReadAllText(strFile))
                    ' no ADM command for the user of a LOGIN that did not succeed
                    Assert.Contains("SOLO PER GLI UTENTI ADMIN", Richiesta(c, "FRM__MENU_X.1.edEseguiProg.Leave.ADM.1"))
                    ' a client idle past the gateway's 15-second wait gets the reply to its next request
                    Richiesta(c, "CAMBIA_SESSIONE_GETLAYOUT")
                    Threading.Thread.Sleep(17000)
                    c.ReceiveTimeout = 20000
                    Assert.Equal("0|", Richiesta(c, "ELENCO_SESSIONI"))
                End Using
            Finally
                gw.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Starts Gateway.exe in the program's folder on a free port, with the web folder "web".</summary>
    Private Shared Function AvviaGateway(ByRef nPorta As Integer) As Process
        DbFixture.CreaDb(strDir)
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        nPorta = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim psi As New ProcessStartInfo("mono", "Gateway.exe 127.0.0.1 " & nPorta & " web") With {.WorkingDirectory = strDir, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>A connection to the gateway once it listens.</summary>
    Private Shared Function Connetti(ByVal nPorta As Integer) As TcpClient
        For n As Integer = 1 To 150
            Try
                Return New TcpClient("127.0.0.1", nPorta) With {.ReceiveTimeout = 60000}
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
        Throw New TimeoutException("the gateway does not listen on " & nPorta)
    End Function

    ''' <summary>Sends "&lt;bytes&gt;|&lt;payload&gt;" in one write (with bInDueParti, the payload half a second after the
    ''' length) and returns the payload of the reply.</summary>
    Private Shared Function Richiesta(ByVal c As TcpClient, ByVal strRichiesta As String, Optional ByVal bInDueParti As Boolean = False) As String
        Dim b As Byte() = Encoding.UTF8.GetBytes(Encoding.UTF8.GetByteCount(strRichiesta) & "|" & strRichiesta)
        If bInDueParti Then
            Dim n As Integer = Array.IndexOf(b, CByte(AscW("|"c))) + 1
            c.GetStream.Write(b, 0, n)
            Threading.Thread.Sleep(500)
            c.GetStream.Write(b, n, b.Length - n)
        Else
            c.GetStream.Write(b, 0, b.Length)
        End If
        Dim br As New BinaryReader(c.GetStream)
        Dim strLen As String = ""
        Dim bt As Byte = br.ReadByte()
        Do Until bt = AscW("|"c)
            strLen &= ChrW(bt)
            bt = br.ReadByte()
        Loop
        Return Encoding.UTF8.GetString(br.ReadBytes(CInt(strLen)))
    End Function

End Class
