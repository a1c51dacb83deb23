Imports System.Text

''' <summary>
''' The gateway's listener: the table of the client connections (one row per logged-in
''' SockClient), the connection counters and the listener log.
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
        AddHandler arConn.RowChanged, AddressOf arConn_RowChanged
    End Sub

    Public Sub SetConnesso()
        Threading.Interlocked.Increment(nConnAttive)
    End Sub

    Public Sub SetDisconnesso()
        If Threading.Interlocked.Decrement(nConnAttive) < 0 Then nConnAttive = 0
    End Sub

    ''' <summary>
    ''' Closes the connection of a row (login with reset of the previous session): its SBS process
    ''' ends and its thread stops, removing the row.
    ''' </summary>
    Public Sub Logon_ChiudiConn(ByVal dr As DataRow)
        Dim oCli As SockClient = CType(dr("SckCli"), SockClient)
        dr("ChiudiConn") = "S"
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

    Private Sub arConn_RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        If e.Action = DataRowAction.Add Then
            AddHandler CType(e.Row("SckCli"), SockClient).SockCliWriteMessageLog, AddressOf ScriviLog
        End If
    End Sub

    Private Sub ScriviLog(ByVal strCtrl As String, ByVal strMsg As String)
        SyncLock sbLog
            sbLog.Append(strMsg)
        End SyncLock
    End Sub

End Class
