''' <summary>
''' Starts the gateway: SockListen accepts the clients on an address and a port and serves the files
''' of a web folder; each LOGIN starts an SBS by name from the current folder, the folder of SBS.exe.
''' Usage: Gateway.exe &lt;address&gt; &lt;port&gt; &lt;web folder&gt;
''' </summary>
Module Gateway

    Sub Main(ByVal args As String())
        Dim sckListen As New SockListen
        sckListen.Listen(args(0), CInt(args(1)), IO.Path.GetFullPath(args(2)))
    End Sub

End Module
