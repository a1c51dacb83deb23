Imports System.IO

Partial Public Class CLEXXWMAI
    Inherits CLE__BASN

    'Log della comunicazione con il server (bLog, opzione LogClientServer)
    Private swLog As StreamWriter = Nothing

    ''' <summary>
    ''' Opens &lt;oApp.Dir&gt;\&lt;strNomeFile&gt;.log, anew when bNuovo is set, and writes the title.
    ''' </summary>
    Public Overridable Sub LogStart(ByVal strNomeFile As String, ByVal strTitolo As String, ByVal bNuovo As Boolean)
        Try
            swLog = New StreamWriter(oApp.Dir & "\" & strNomeFile & ".log", Not bNuovo)
            swLog.WriteLine(Now.ToString & " " & strTitolo)
            swLog.Flush()
        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Sub

    ''' <summary>
    ''' One line per command sent or reply read, after the time unless bSenzaOra; nothing while no log
    ''' is open.
    ''' </summary>
    Public Overridable Sub LogWrite(ByVal strMsg As String, ByVal bSenzaOra As Boolean)
        Try
            If swLog Is Nothing Then Exit Sub
            swLog.WriteLine(IIf(bSenzaOra, "", Now.ToString & " ").ToString & strMsg)
            swLog.Flush()
        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Sub

    Public Overridable Sub LogStop()
        Try
            If swLog Is Nothing Then Exit Sub
            swLog.Close()
            swLog = Nothing
        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Sub

End Class
