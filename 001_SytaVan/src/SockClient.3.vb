' Sends a server prompt to the client and waits for its answer, returning False if the socket is
' gone or the reply is the close marker.
Partial Public Class SockClient

  Private Function SendMsgBoxOrModalFormClient(ByVal strMesgServerAsk As String, ByRef strRespond As String) As Boolean
    Dim strRispMsgBox As String = ""
    Try
      Me.SendRespondToClient("", strMesgServerAsk, Now)
      If sockCli Is Nothing Then
        ' With no socket, the close marker is used as the reply, so the caller receives it and
        ' gets False.
        strRispMsgBox = "***CHIUDI***"
      Else
        Me.GetClientMessage(strRispMsgBox, strRespond, "")
        ' The socket may be dropped while waiting.
        If sockCli Is Nothing Then Return False
      End If
      strRespond = strRispMsgBox
      If strRispMsgBox = "***CHIUDI***" Then Return False
      Return True
    Catch ex As Exception
      Throw ex
    End Try
  End Function

End Class
