Imports System.Text

''' <summary>
''' The gateway's listener: it accepts the client connections (one SockClient each) and holds the
''' table of the connections (one row per logged-in SockClient), the connection counters and the
''' listener log.
''' </summary>
Public Class SockListen

    Public arConn As New DataTable
    ''' <summary>
    ''' Logins allowed at once; -1 blocks new logins (ADM command 3).
    ''' </summary>
    Public nConnMax As Integer = 50
    Public nConnAttive As Integer = 0
    ''' <summary>
    ''' 1 writes no request log, -1 also logs the replies, any other value logs the requests.
    ''' </summary>
    Public nLogFull As Integer = 0

    Private sbLog As New StringBuilder

    Public Sub New()
        arConn.Columns.Add("SckCli", GetType(Object))
        arConn.Columns.Add("ResetSessPrec", GetType(String))
        arConn.Columns.Add("ChiudiConn", GetType(String))
        arConn.Columns.Add("RemoteIp", GetType(String))
        arConn.Columns.Add("SbcVers", GetType(String))
        arConn.Columns.Add("DevModal", GetType(String))
    End Sub

    ''' <summary>
    ''' Accepts the client connections on strIp:nPorta, each served by its own SockClient, which
    ''' gives SBS its address as SOCK_IP/SOCK_PORT and serves the files of strWebRootdir. Does not
    ''' return.
    ''' </summary>
    Public Sub Listen(ByVal strIp As String, ByVal nPorta As Integer, ByVal strWebRootdir As String)
        If Not strWebRootdir.EndsWith(IO.Path.DirectorySeparatorChar) Then strWebRootdir &= IO.Path.DirectorySeparatorChar
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Parse(strIp), nPorta)
        oListener.Start()
        Do
            Dim oCli As New SockClient(Me, oListener.AcceptTcpClient())
            AddHandler oCli.SockCliWriteMessageLog, AddressOf ScriviLog
            oCli.strServerIp = strIp
            oCli.nPorta = nPorta
            oCli.strWebRootdir = strWebRootdir
        Loop
    End Sub

    Public Sub SetConnesso()
        Threading.Interlocked.Increment(nConnAttive)
    End Sub

    Public Sub SetDisconnesso()
        If Threading.Interlocked.Decrement(nConnAttive) < 0 Then nConnAttive = 0
    End Sub

    ''' <summary>
    ''' Closes the connection of a row (login with reset of the previous session): the row leaves
    ''' the table, its SBS process ends and its thread stops.
    ''' </summary>
    Public Sub Logon_ChiudiConn(ByVal dr As DataRow)
        Dim oCli As SockClient = CType(dr("SckCli"), SockClient)
        dr("ChiudiConn") = "S"
        RimuoviConn(oCli)
        Try
            oCli.SbsLogClose()
            oCli.pBusnet.Kill()
        Catch ex As Exception
        End Try
        oCli.ForceClose()
    End Sub

    ''' <summary>
    ''' Writes the listener log to SBS.LOG in the temp folder and returns that path.
    ''' </summary>
    Public Function ScriviLogSuFile() As String
        Dim strFile As String = System.IO.Path.GetTempPath & "\SBS.LOG"
        SyncLock sbLog
            System.IO.File.WriteAllText(strFile, sbLog.ToString)
        End SyncLock
        Return strFile
    End Function

    ''' <summary>
    ''' Removes the rows of a connection from arConn. The threads of the connections add and remove
    ''' rows, and a LOGIN, ElencaSessioni and CambiaSessione read them, while holding the lock of
    ''' arConn; the administrator's ADM 5, 6 and 8 read the table without it.
    ''' </summary>
    Public Sub RimuoviConn(ByVal oCli As SockClient)
        SyncLock arConn
            For n As Integer = arConn.Rows.Count - 1 To 0 Step -1
                If arConn.Rows(n)("SckCli") Is oCli Then arConn.Rows.RemoveAt(n)
            Next
        End SyncLock
    End Sub

    Private Sub ScriviLog(ByVal strCtrl As String, ByVal strMsg As String)
        SyncLock sbLog
            sbLog.Append(strMsg)
        End SyncLock
    End Sub

End Class
