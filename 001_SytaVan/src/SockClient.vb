' Wraps one accepted TCP client connection. The constructor takes the client's network stream,
' sets an eight-hour read timeout and starts a dedicated worker thread on ThreadEvent. ForceClose
' tears the connection down in a fixed order: forced-close flag, stream, one listener
' notification, then the socket. Setup errors are logged through AggiornaLog instead of being
' thrown.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Timers
Imports Microsoft.Win32

Partial Public Class SockClient

	Private sckListen As SockListen
	Private sockCli As System.Net.Sockets.TcpClient
	Private netStream As System.Net.Sockets.NetworkStream
	Dim bStopThread As Boolean = False
	Public bConnLost As Boolean = False
	Dim bForceclose As Boolean = False 'Quando ForceClose lo metto a True NON apro nessun messaggio
	Public strUser As String = ""
	Public strDeviceName As String = ""
	Public strParams As String = ""
	Dim bSbcInDebug As Boolean = False
	Public nSessionID As Integer = 0
	Public bGzip As Boolean = False
	Public bCrypt As Boolean = False
	Dim bSetDisconnesso As Boolean = False 'Serve per fare il SetDisconnesso una sola volta
	Public strServerIp As String = ""
	Public nPorta As Integer = 0
	Public strWebRootdir As String = ""
	Public nMinuteTimeOut As Integer = 8 * 60 '8 ore
	Public pBusnet As System.Diagnostics.Process = Nothing
	Public thBusnet As System.Threading.Thread = Nothing
	Dim bDebugMode As Boolean = False 'Attivo se il debugger e' collegato

	Public Event SockCliWriteMessageLog As SockCliWriteMessageLogEventHandler
	Dim bInResumeSession As Boolean = False 'Per evitare di fare sock a sock 

	Public dtReq As DateTime = New Date()
	Public sbLog As New System.Text.StringBuilder
	Public strGlobalID As String = "" 'Id globale = 2_4_10_ (PortaServer_SessionID_SessionChildID (che puà essere sempre 10)

	Private bWebSocket As Boolean = False 'Connessione WebSocket?

	''' <summary>
	''' Safe to call more than once: each resource is set to Nothing after release, and
	''' bSetDisconnesso lets SetDisconnesso reach the listener only once.
	''' </summary>
	Public Sub ForceClose()
		bForceclose = True
		If Not netStream Is Nothing Then
			netStream.Dispose()
			netStream = Nothing
		End If
		If Not sckListen Is Nothing And Not bSetDisconnesso Then
			sckListen.SetDisconnesso()
			bSetDisconnesso = True
		End If
		If Not sockCli Is Nothing Then
			' Exceptions from shutting down an already broken socket are ignored, so sockCli is
			' still cleared below.
			Try
				sockCli.Client.Shutdown(System.Net.Sockets.SocketShutdown.Receive)
				sockCli.Client.Disconnect(False)
				sockCli.Close()
			Catch ex As Exception
			End Try
			sockCli = Nothing
		End If
	End Sub

	Public Sub New(ByRef sckParent As SockListen, ByRef sckClient As System.Net.Sockets.TcpClient)
		Try
			bDebugMode = System.Diagnostics.Debugger.IsAttached
			sckListen = sckParent
			netStream = sckClient.GetStream()
			' 28800000 ms is 8 × 60 × 60 × 1000, the same eight hours as the 480 minutes in
			' nMinuteTimeOut.
			netStream.ReadTimeout = 28800000 '8 ore
			' Assigned only after GetStream succeeds; if GetStream throws, sockCli stays Nothing
			' and no thread is started.
			sockCli = sckClient
			CreaThread()
		Catch ex As Exception
			AggiornaLog("edOutput", strLogPref() & "*********************" & vbCrLf & "Errore in Listen->CreaThread" & ex.ToString() & vbCrLf & "*********************" & vbCrLf)
		End Try
	End Sub

	Private Function CreaThread() As Boolean
		Try
			bStopThread = False
			Dim thClient As New System.Threading.Thread(AddressOf ThreadEvent)
			' The apartment state must be set before Start, because SetApartmentState throws once
			' the thread is running.
			thClient.SetApartmentState(System.Threading.ApartmentState.STA)
			thClient.Start()
			Return True
		Catch ex As Exception
			AggiornaLog("edOutput", strLogPref() & "*********************" & vbCrLf & "Errore in Listen->CreaThread" & ex.ToString() & vbCrLf & "*********************" & vbCrLf)
			Return False
		End Try
	End Function

End Class 'Fine classe
