Imports System.Text

Public Delegate Sub SockCliWriteMessageLogEventHandler(ByVal strCtrl As String, ByVal strMsg As String)

Partial Public Class SockClient

    ''' <summary>
    ''' Ends this connection: the thread stops and the row leaves sckListen.arConn. With
    ''' bSostituita True (CambiaSessione) socket, stream and SBS process now belong to the session
    ''' that took this one over, so they are left open; otherwise the SBS process is killed and the
    ''' socket closed.
    ''' </summary>
    Public Sub Close(ByVal bSostituita As Boolean)
        bStopThread = True
        If Not bSostituita Then
            If Not pBusnet Is Nothing Then
                Try
                    SbsLogClose()
                    pBusnet.Kill()
                Catch ex As Exception
                End Try
            End If
            ForceClose()
        End If
        sckListen.RimuoviConn(Me)
    End Sub

    ''' <summary>
    ''' Asks the SBS process to close its session log ("KILL" frame, answered with an empty frame
    ''' that nobody reads: the callers end the process right after). Errors are ignored, the
    ''' process may already be gone.
    ''' </summary>
    Public Sub SbsLogClose()
        Try
            Dim d() As Byte = Encoding.UTF8.GetBytes("4.KILL")
            pBusnet.StandardInput.BaseStream.Write(d, 0, d.Length)
            pBusnet.StandardInput.Flush()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Marks the connection as lost (once) and tells the SBS process with a CONNESSION_LOST frame,
    ''' which it logs without answering. The session waits for a CAMBIA_SESSIONE to resume it.
    ''' </summary>
    Private Sub LogConnLost()
        If bConnLost Then Exit Sub
        bConnLost = True
        AggiornaLog("edOutput", strLogPref() & "Client dell'utente '" & strUser & "': connessione persa" & vbCrLf)
        Try
            Dim d() As Byte = Encoding.UTF8.GetBytes("15.CONNESSION_LOST")
            pBusnet.StandardInput.BaseStream.Write(d, 0, d.Length)
            pBusnet.StandardInput.Flush()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AggiornaLog(ByVal strCtrl As String, ByVal strMsg As String)
        RaiseEvent SockCliWriteMessageLog(strCtrl, strMsg)
    End Sub

    ''' <summary>
    ''' Runs on its own thread: appends one request or reply line to this connection's log.
    ''' </summary>
    Private Sub ThreadWriteLog(ByVal oMsg As Object)
        SyncLock sbLog
            sbLog.Append(CStr(oMsg))
        End SyncLock
    End Sub

    Private Function GetMimeType(ByVal strExt As String) As String
        Select Case strExt.ToLower
            Case "htm", "html" : Return "text/html"
            Case "css" : Return "text/css"
            Case "js" : Return "application/javascript"
            Case "json" : Return "application/json"
            Case "txt", "log" : Return "text/plain"
            Case "xml" : Return "text/xml"
            Case "png" : Return "image/png"
            Case "gif" : Return "image/gif"
            Case "jpg", "jpeg" : Return "image/jpeg"
            Case "ico" : Return "image/x-icon"
            Case "svg" : Return "image/svg+xml"
            Case "pdf" : Return "application/pdf"
            Case Else : Return "application/octet-stream"
        End Select
    End Function

    ''' <summary>
    ''' Wire encoding of the "crypted" clients: the gzipped frame travels as Base64 text (a gzip
    ''' header reads "H4sIAAAA", which is what GetClientMessage looks for).
    ''' </summary>
    Private Function CodificaSBS(ByVal arIn() As Byte) As Byte()
        Return Encoding.ASCII.GetBytes(Convert.ToBase64String(arIn))
    End Function

    Private Function DecodificaSBS(ByVal arIn() As Byte) As Byte()
        Return Convert.FromBase64String(Encoding.ASCII.GetString(arIn))
    End Function

End Class
