Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The gateway started as the README starts it (Gateway.exe in the folder of SBS.exe, with
''' MONO_IOMAP=all and this display), and a client over TCP.
''' </summary>
Public Class GatewayTests

    <Fact>
    Public Sub LoginRelayedToSbsEFileDellaCartellaWeb()
        ' the program's output folder, where the build puts Gateway.exe and SBS64.exe beside SBS.exe
        Dim strTests As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        Dim strDir As String = Path.GetFullPath(Path.Combine(strTests, "../../../../001_SytaVan/src/bin",
            Path.GetFileName(Path.GetDirectoryName(strTests)), Path.GetFileName(strTests)))
        DbFixture.CreaDb(strDir)
        Directory.CreateDirectory(Path.Combine(strDir, "web/docs"))
        File.WriteAllText(Path.Combine(strDir, "web/docs/prova.txt"), "pagina di prova")
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim nPorta As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim psi As New ProcessStartInfo("mono", "Gateway.exe 127.0.0.1 " & nPorta & " web") With {.WorkingDirectory = strDir, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using gw As Process = Process.Start(psi)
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

    ''' <summary>Sends "&lt;bytes&gt;|&lt;payload&gt;" in one write and returns the payload of the reply.</summary>
    Private Shared Function Richiesta(ByVal c As TcpClient, ByVal strRichiesta As String) As String
        Dim b As Byte() = Encoding.UTF8.GetBytes(Encoding.UTF8.GetByteCount(strRichiesta) & "|" & strRichiesta)
        c.GetStream.Write(b, 0, b.Length)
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
