' An HTTP handler that lets server code put a question to a polling browser client and collect the
' reply. Server code calls AddMessage to post a prompt under a client id. The client polls
' ProcessRequest with FN set to its id and RET set to *ASK* to fetch the prompt, then calls again
' with RET set to its answer, which is stored on the row. The server reads the answer with
' GetTimeMessage and GetMessage, and GetMessage deletes the row. Every request also refreshes the
' client's entry in a table of connected clients, and idle entries with no pending prompt are
' dropped. All state is Shared, so every request uses the same tables.
Imports System.Web
Imports System.Web.SessionState

Public Class MsgBoxResp
    Implements System.Web.IHttpHandler
    ''' <summary>
    ''' Last id handed out by GetClientID; it is only changed under oLockClientID.
    ''' </summary>
    Private Shared lClientID As Integer = 0
    Private Shared dttMessage As New DataTable
    Private Shared dttClients As New DataTable
    ''' <summary>
    ''' Raised while MemorizzaClientConnessi edits dttClients; ProcessRequest waits in 5 ms steps
    ''' until it drops.
    ''' </summary>
    Private Shared bInEditDttClients As Boolean = False
    Private Shared ReadOnly oLockClientID As New Object

    ''' <summary>
    ''' Ids run from 1 to 9999999: after 9999999 the next call returns 1 again.
    ''' </summary>
    Public Shared ReadOnly Property GetClientID() As Integer
        Get
            SyncLock oLockClientID
                lClientID += 1
                If lClientID > 9999999 Then lClientID = 1
                Return lClientID
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The handler keeps no per-request fields, only Shared tables, so one instance can serve many
    ''' requests.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim req As HttpRequest = context.Request
        Dim strSessione As String = req.QueryString("FN")
        Dim strRisposta As String = req.QueryString("RET")
        Dim Rows As DataRow()
        Rows = Nothing

        While bInEditDttClients
            Threading.Thread.Sleep(5)
        End While


        ' No user or IP is passed, so this only refreshes DTLASTREQUEST for an id already listed;
        ' an unknown id is not added.
        MemorizzaClientConnessi(strSessione)

        SyncLock dttMessage
        ' No columns means AddMessage has never run, so there is nothing to report.
        If dttMessage.Columns.Count = 0 Then
            context.Response.Write("")
        Else
            ' Single quotes are doubled so the id stays one literal inside the Select filter.
            Rows = dttMessage.Select("SESSIONID='" & Replace(strSessione, "'", "''") & "'")
            If strRisposta = "*ASK*" Then
                If Rows.Length = 0 Then
                    context.Response.Write("")
                Else
                    ' Reply format is MSG=text|TYE=type|RET=|INP=default. After the client
                    ' answers, the row stays until GetMessage deletes it, so later *ASK* polls
                    ' return TYE=FATTO.
                    context.Response.Write("MSG=" & Rows(0)("MSG").ToString & "|TYE=" & Rows(0)("TYPE").ToString & "|RET=|INP=" & Rows(0)("DEFAULT").ToString)
                End If
            Else
                ' Any RET other than *ASK* is the answer. DTACCESS is overwritten with the answer
                ' time, so GetTimeMessage then reports the answer time instead of the posting
                ' time.
                If Rows.Length > 0 Then
                    Rows(0)("DTACCESS") = Date.Now
                    Rows(0)("RETVALUE") = strRisposta
                    Rows(0)("TYPE") = "FATTO"
                    dttMessage.AcceptChanges()
                End If
            End If
        End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds a row only when strUser is not blank; otherwise it just refreshes an existing row. Each
    ''' call also purges idle clients.
    ''' </summary>
    Public Shared Sub MemorizzaClientConnessi(ByVal strIDClient As String, Optional ByVal strUser As String = "", Optional ByVal strIPClient As String = "")
        Dim Rows As DataRow() = Nothing
        Try
            Dim d As DataRow
            Dim T0 As Date
            Dim dDT As DateTime
            Dim oex As Exception

            Try
                SyncLock dttClients
                bInEditDttClients = True
                With dttClients
                    If .Columns.Count = 0 Then
                        Try
                            ' SESSIONID is Int32 here but String in dttMessage.
                            .Columns.Add("SESSIONID", GetType(Int32))
                            .Columns.Add("USERNAME", GetType(String))
                            .Columns.Add("IPCLIENT", GetType(String))
                            .Columns.Add("DTLOGIN", GetType(DateTime))
                            .Columns.Add("DTLASTREQUEST", GetType(DateTime))
                        Catch ex As Exception

                        End Try

                    End If

                    ' A missing or non-numeric id makes Integer.Parse throw; the outer Catch
                    ' swallows it and leaves the table unchanged.
                    Rows = .Select("SESSIONID = " & Integer.Parse(strIDClient).ToString)
                    If Rows.Length = 0 Then
                        If strUser.Trim <> "" Then
                            .Rows.Add(strIDClient, strUser, strIPClient, DateTime.Now, DateTime.Now)
                        End If
                    Else
                        Rows(0)("DTLASTREQUEST") = Now
                        Rows(0).AcceptChanges()
                        If strUser.Trim <> "" Then
                            Rows(0)("USERNAME") = strUser
                        End If
                        If strIPClient.Trim <> "" Then
                            Rows(0)("IPCLIENT") = strIPClient
                        End If
                        Rows(0).AcceptChanges()
                    End If

                    '----------------------------------------------------------------------------
                    ' scarto tutti i client che sono connessi da più di 10 secondi senza operare
                    '----------------------------------------------------------------------------

                    dDT = DateTime.Now()
                    ' Cutoff is ten seconds back: at t=30s, rows whose last request came before
                    ' t=20s are purge candidates.
                    T0 = dDT.AddSeconds(-10)

                    ' The cutoff is formatted for the filter by CLN__STD.CDataOraSQL.
                    Rows = .Select("DTLASTREQUEST < " & CLN__STD.CDataOraSQL(T0))
                    Dim k As Integer

                    For k = 0 To Rows.Length - 1
                        d = Rows(k)

                        dDT = CDate(d("DTLASTREQUEST"))
                        Try
                            '---------------------------------------------
                            ' Se non ci sono, effettivamente, Messaggi in 
                            ' attesa per il client, può essere rimosso
                            '---------------------------------------------
                            SyncLock dttMessage
                            If dttMessage.Select("SESSIONID=" & d("SESSIONID").ToString).Length = 0 Then
                                ' Delete only marks the row; the AcceptChanges after the loop
                                ' removes it. A client still waiting on a prompt is kept even if
                                ' idle.
                                d.Delete()
                            End If
                            End SyncLock
                        Catch oex
                        End Try
                    Next
                    .AcceptChanges()
                End With
                End SyncLock
            Catch oex

            End Try
        Finally
            ' The flag is cleared in Finally, so a failure inside the edit cannot leave
            ' ProcessRequest waiting forever.
            bInEditDttClients = False
        End Try
    End Sub

    ''' <summary>
    ''' Gives the caller a separate copy of the client table, so changes to it do not reach the
    ''' shared table; returns False if the copy throws.
    ''' </summary>
    Public Shared Function GetClientConnected(ByRef dttOut As DataTable) As Boolean
        Try
            dttOut = New DataTable
            dttOut = dttClients.Copy
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Posts a prompt for a client, replacing any earlier one; DTACCESS holds the posting time until
    ''' ProcessRequest stores the answer.
    ''' </summary>
    Public Shared Sub AddMessage(ByVal strIDClient As String, ByVal dTime As Date, ByVal strType As String, ByVal strMsg As String, ByVal strDefault As String)
        SyncLock dttMessage
        With dttMessage
            If .Columns.Count = 0 Then
                .Columns.Add("SESSIONID", GetType(String))
                .Columns.Add("MSG", GetType(String))
                .Columns.Add("TYPE", GetType(String))
                .Columns.Add("DEFAULT", GetType(String))
                .Columns.Add("RETVALUE", GetType(String))
                .Columns.Add("DTACCESS", GetType(DateTime))
            End If
            ' Removing earlier prompts keeps at most one row per client id, which ProcessRequest
            ' and the Get functions rely on when they read Rows(0).
            For Each dtr As DataRow In .Select("SESSIONID='" & Replace(strIDClient, "'", "''") & "'")
                dtr.Delete()
            Next
            ' RETVALUE starts empty, and TYPE is whatever the caller passed until the client
            ' answers.
            .Rows.Add(strIDClient, strMsg, strType, strDefault, "", dTime)
            .AcceptChanges()
        End With
        End SyncLock
    End Sub

    Public Shared Function GetTimeMessage(ByVal strIDClient As String) As Date
        SyncLock dttMessage
        Dim Rows As DataRow() = dttMessage.Select("SESSIONID='" & Replace(strIDClient, "'", "''") & "'")
        ' Date.MinValue signals that no prompt exists for this id.
        If Rows.Length = 0 Then Return Date.MinValue
        Return CDate(Rows(0)("DTACCESS"))
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the client's answer and removes the answered prompt.
    ''' </summary>
    Public Shared Function GetMessage(ByVal strIDClient As String) As String
        SyncLock dttMessage
        Dim Rows As DataRow() = dttMessage.Select("SESSIONID='" & Replace(strIDClient, "'", "''") & "'")
        ' If called before the client answers, this returns the still-empty RETVALUE and deletes
        ' the prompt anyway, so check that the answer has arrived first.
        If Rows.Length = 0 Then Return ""
        GetMessage = Rows(0)("RETVALUE").ToString
        Rows(0).Delete()
        dttMessage.AcceptChanges()
        End SyncLock
    End Function
End Class
