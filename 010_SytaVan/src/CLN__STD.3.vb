' Static helpers on the shared class. They detect the runtime environment (pointer size, tablet
' mode, web host, service executable, remote session, small screen), flatten PDF annotations into
' page text, and read profile settings from database tables. The two database readers share the
' cached connection string PrcConn: whichever call first finds it empty loads it from
' "<profile>.cfg" in the startup folder, or in WebDir when that is set, and later calls reuse it.
' Both readers use SqlClient when the string contains "SERVER=" and otherwise load an SQLite
' provider by reflection, Mono's on iOS/Android. GetSettingReg also depends on the shared
' GetSettingRegPerUser mode, which it resolves from the table when it is 9 and then uses to choose
' between machine-wide and per-user rows. IsWebApp and IsBis decide whether errors are shown in
' message boxes or rethrown.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class CLN__STD

    ''' <summary>
    ''' Pointer size is 4 bytes in a 32-bit process, so any other size counts as 64-bit; this
    ''' describes the running process, not the operating system.
    ''' </summary>
    Public Shared Function IsWin64Bit() As Boolean
        Return IntPtr.Size <> 4
    End Function


    Public Shared Function IsWindowsTablet() As Boolean
        ' Windows versions below 10 are rejected before any metric call. A tablet is reported only
        ' when the convertible-slate metric is 0 (slate mode) and the tablet-PC metric is nonzero.
        If Environment.OSVersion.Version.Major < 10 Then Return False
        Return GetSystemMetrics(CLN__STD.SM_CONVERTIBLESLATEMODE) = 0 AndAlso GetSystemMetrics(CLN__STD.SM_TABLETPC) <> 0
    End Function

    Public Shared Function IsWebApp() As Boolean
        ' Mobile platforms and the service executables are ruled out first. Then the host
        ' executable path is matched case-insensitively against IIS/ASP.NET/development web server
        ' names or any path containing "idws". Failing all of those, a non-blank WebDir still
        ' counts as a web app.
        If IOS Then Return False
        If Android Then Return False
        If IsBis() Then Return False
        With Application.ExecutablePath
            If .EndsWith("w3wp.exe", StringComparison.CurrentCultureIgnoreCase) Then Return True
            If .EndsWith("aspnet_wp.exe", StringComparison.CurrentCultureIgnoreCase) Then Return True
            If .EndsWith("webserver.exe", StringComparison.CurrentCultureIgnoreCase) Then Return True
            If .EndsWith("iisexpress.exe", StringComparison.CurrentCultureIgnoreCase) Then Return True
            If .IndexOf("idws", StringComparison.CurrentCultureIgnoreCase) > -1 Then Return True
        End With
        Return WebDir.Trim <> ""
    End Function

    Public Shared Function IsBis() As Boolean
        If IOS Then Return False
        If Android Then Return False
        ' A positive result is cached in BUSIS, so later calls return True without re-reading the
        ' path; a negative result is not cached and is recomputed each time.
        If BUSIS Then Return True
        Dim strEx As String = Application.ExecutablePath.ToLower
        ' Substring tests on the lowercased full path, so any path containing one of these
        ' executable names matches, in whatever folder.
        If strEx.Contains("sbs.exe") OrElse strEx.Contains("sbs64.exe") OrElse strEx.Contains("sbs_service.exe") OrElse strEx.Contains("sbs_service64.exe") OrElse strEx.Contains("sbs_core.exe") OrElse strEx.Contains("sbs_core64.exe") Then
            BUSIS = True
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsTerminalServer() As Boolean
        Dim strNomePcTs As String = ""
        Dim ptrNomePcTs As IntPtr = IntPtr.Zero
        Dim lenNomePcTs As Integer = 0

        Try
            ' Session -1 with server handle zero queries the current session on the local server;
            ' console sessions report an empty client name.
            WTSQuerySessionInformation(IntPtr.Zero.ToInt32(), -1, WTS_INFO_CLASS.WTSClientName, ptrNomePcTs, lenNomePcTs)

            strNomePcTs = Marshal.PtrToStringAuto(ptrNomePcTs)
            ' The buffer is allocated by WTS and must be released with WTSFreeMemory after its
            ' text has been copied into a managed string.
            WTSFreeMemory(ptrNomePcTs)
            ptrNomePcTs = IntPtr.Zero
            ' A remote session is assumed only when the client name is non-blank and differs from
            ' this machine's name; any exception, including a failed query, yields False.
            If strNomePcTs.Trim <> "" And strNomePcTs <> System.Environment.MachineName Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Shared ReadOnly Property IsPalmare As Boolean
        Get
            Try
                ' Small-screen mode applies when either primary-screen dimension falls below its
                ' lHPalmare/lWPalmare threshold; an exception while reading the screen yields
                ' False.
                Return Screen.PrimaryScreen.Bounds.Height < lHPalmare OrElse _
                       Screen.PrimaryScreen.Bounds.Width < lWPalmare
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property


    Public Shared Function SystemName() As String
        Return My.Computer.Info.OSFullName
    End Function
    

#Region "Gestione PDF"
    ''' <summary>
    ''' Opens the PDF in place and turns off the annotation, modify and extract permissions. Each
    ''' annotation's Contents is drawn as bold Courier New text inside the annotation's rectangle,
    ''' then the annotations are removed and the file is overwritten. Returns True on success;
    ''' exceptions are rethrown, so False is never returned.
    ''' </summary>
    Public Shared Function PdfIncludeAnnotation(ByVal strFilePdf As String) As Boolean
        Dim boResult As Boolean = False
        Dim strParam As String = ""
        Dim nPos As Integer = 0

        Try
            Dim document As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(strFilePdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            document.SecuritySettings.PermitAnnotations = False
            document.SecuritySettings.PermitModifyDocument = False
            document.SecuritySettings.PermitExtractContent = False

            For nProg As Integer = 0 To document.PageCount - 1
                Dim page As PdfSharp.Pdf.PdfPage = document.Pages(nProg)
                Dim xgr As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                For i As Integer = 0 To page.Annotations.Count - 1

                    Dim sizeFont As Integer = 10
                    strParam = page.Annotations(i).ToString
                    ' Font size comes from a "/CoBo " token in the annotation's string form: the
                    ' text after it, up to the next space, goes through NTSCInt. For example
                    ' "/CoBo 12 /X" gives 12. Without a following space, or when the conversion
                    ' gives 0, the size stays 10.
                    nPos = strParam.IndexOf("/CoBo ")
                    If nPos > -1 Then
                        strParam = strParam.Substring(nPos + 6).Trim
                        nPos = strParam.IndexOf(" ")
                        If nPos > -1 Then sizeFont = NTSCInt(strParam.Substring(0, nPos).Trim)
                        If sizeFont = 0 Then sizeFont = 10
                    End If
                    ' The annotation's Y is flipped into top-left drawing coordinates by
                    ' subtracting it from the constant 829; for example Y = 700 places the text
                    ' top at 129.
                    Dim dyPdf As Integer = 829
                    Dim fontPDF As Object = New PdfSharp.Drawing.XFont("Courier New", sizeFont, PdfSharp.Drawing.XFontStyleEx.Bold)
                    Dim formatterPDF As Object = New PdfSharp.Drawing.Layout.XTextFormatter(xgr)

                    Dim pdfXRec As Object = New PdfSharp.Drawing.XRect(page.Annotations(i).Rectangle.Location.X, _
                                                                       dyPdf - page.Annotations(i).Rectangle.Location.Y, _
                                                                       page.Annotations(i).Rectangle.Size.Width, _
                                                                       page.Annotations(i).Rectangle.Size.Height)
                    formatterPDF.DrawString(page.Annotations(i).Contents, fontPDF, PdfSharp.Drawing.XBrushes.Black, pdfXRec, PdfSharp.Drawing.XStringFormats.TopLeft)
                Next
                ' Annotations are cleared only after the inner loop has drawn them all, so the
                ' index range stays valid while iterating.
                page.Annotations.Clear()
            Next
            ' Saving to the same path replaces the source file with the flattened,
            ' permission-restricted version.
            document.Save(strFilePdf)
            document.Close()
            document.Dispose()
            document = Nothing
            boResult = True
        Catch ex As Exception
            Throw ex
        End Try

        Return boResult
    End Function
#End Region

    '--- LEGGO LE SOLE INFORMAZIONI RELATIVE AL NO_LOGIN
    Public Shared Function GetNoLogin(ByVal strProfilo As String) As String
        ' Reads cn_nologin from the conness row whose cn_pc is '*' and cn_pid is -1. The result is
        ' True only when that first row holds "S"; a missing file, a failed connection or any
        ' exception gives False.
        Dim nPos As Integer
        Dim conn As Common.DbConnection = Nothing
        Dim rd As Common.DbDataReader = Nothing
        Dim cmd As Common.DbCommand = Nothing

        Dim strDirFile As String = ""

        Try

            ' The startup path is cached in the shared field on first use, so both readers resolve
            ' the same folder.
            If Application_StartupPath = "" Then Application_StartupPath = System.Windows.Forms.Application.StartupPath

            '----------------------------
            '--- LETTURA CONFIGURAZIONE
            '----------------------------
            strDirFile = Application_StartupPath

            '--- modifico il profilo per estrarre solo il nome senza directory
            nPos = strProfilo.IndexOf("\")
            ' Only the profile part before the first backslash names the config file; "ABC\DET"
            ' reads "ABC.cfg".
            If nPos > -1 Then
                strProfilo = strProfilo.Substring(0, nPos)
            End If


            '-- Modifica per Web (config file fuori da web)
            If WebDir <> "" Then strDirFile = WebDir

            ' The config file is read only when PrcConn is still empty; the value loaded here is
            ' also what GetSettingReg uses afterwards.
            If PrcConn = "" Then
                If File.Exists(strDirFile & strSep & strProfilo & ".cfg") Then
                    Dim sr As New StreamReader(strDirFile & strSep & strProfilo & ".cfg", System.Text.Encoding.Default)
                    PrcConn = sr.ReadToEnd
                    sr.Close()
                    sr.Dispose()
                    ' One trailing CRLF is stripped. Content shorter than two characters makes
                    ' Substring throw, and the outer handler turns that into False.
                    If PrcConn.Substring(PrcConn.Length - 2) = vbCrLf Then PrcConn = PrcConn.Substring(0, PrcConn.Length - 2)
                    ' Content that mentions neither "SERVER" nor "DATA SOURCE" is not a plain
                    ' connection string and is passed to Decodifica first.
                    If PrcConn.ToUpper.IndexOf("SERVER") = -1 And PrcConn.ToUpper.IndexOf("DATA SOURCE") = -1 Then
                        Call Decodifica(PrcConn)
                    End If
                Else
                    ' A missing config file leaves PrcConn empty, so the next call will look for
                    ' the file again.
                    Return False
                End If
            End If

            If PrcConn <> "" Then
                If PrcConn.ToUpper.IndexOf("SERVER=") > -1 Then
                    conn = New SqlConnection(PrcConn)
                    cmd = New SqlCommand
                Else
                    Dim Assembly As Reflection.Assembly = Nothing
                    ' The SQLite provider is loaded from its DLL at run time and its connection
                    ' and command types are created through Activator, then used only via the
                    ' common DbConnection/DbCommand base types.
                    If IOS Or ANDROID Then
                        Assembly = Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll")
                        conn = CType(Activator.CreateInstance(Assembly.GetType("Mono.Data.Sqlite.SqliteConnection", True, True)), System.Data.Common.DbConnection)
                        cmd = CType(Activator.CreateInstance(Assembly.GetType("Mono.Data.Sqlite.SqliteCommand", True, True)), System.Data.Common.DbCommand)
                    Else
                        Assembly = Reflection.Assembly.LoadFrom("System.Data.SQLite.dll")
                        conn = CType(Activator.CreateInstance(Assembly.GetType("System.Data.SQLite.SQLiteConnection", True, True)), System.Data.Common.DbConnection)
                        cmd = CType(Activator.CreateInstance(Assembly.GetType("System.Data.SQLite.SQLiteCommand", True, True)), System.Data.Common.DbCommand)
                    End If
                    conn.ConnectionString = PrcConn
                End If

                Try
                    ' A connection failure is reported as False rather than propagated.
                    conn.Open()
                Catch ex As Exception
                    Return False
                End Try

                cmd.Connection = conn
                cmd.CommandText = "SELECT cn_nologin FROM conness WHERE cn_pc = '*' AND cn_pid = -1"
                cmd.Connection = conn
                rd = cmd.ExecuteReader
                ' Only the first returned row is examined; the reader and connection are closed on
                ' every normal exit.
                If rd.HasRows Then
                    rd.Read()
                    If NTSCStr(rd.Item("cn_nologin")) = "S" Then
                        rd.Close()
                        conn.Close()
                        Return True
                    End If
                End If
                rd.Close()

                conn.Close()

            End If

            Return False

        Catch ex As Exception
            ' Cleanup on error closes whatever was opened before the failure.
            If rd IsNot Nothing Then rd.Close()
            If conn IsNot Nothing Then conn.Close()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns re_valprop for this machine, software strkey1, profile, detail and property
    ''' strValuename, with user '*' or the Windows user depending on GetSettingRegPerUser. When no
    ''' row matches, strDefault is returned. "*-*" means the profile file was missing or the
    ''' database unreachable. "-1" comes back when PrcConn stays empty or the per-user mode is 0 on
    ''' entry.
    ''' </summary>
    Public Shared Function GetSettingReg(ByVal strkey1 As String, ByVal strkey2 As String, ByVal strValuename As String, ByVal strDefault As String) As String
        Dim nPos As Integer
        Dim ris As String = "-1"

        Dim strSystemBit As String = "", strValDefaut As String = ""
        Dim strNomePcLocale As String = System.Environment.MachineName
        Dim strUserLocale As String = System.Environment.UserName
        Dim strSoftware As String = strkey1
        Dim strProfil As String = strkey2
        Dim strDetail As String = "*"
        Dim strDirFile As String = ""
        Dim conn As Common.DbConnection = Nothing
        Dim rd As Common.DbDataReader = Nothing
        Dim cmd As Common.DbCommand = Nothing

        Try

            If Application_StartupPath = "" Then Application_StartupPath = System.Windows.Forms.Application.StartupPath

            '----------------------------
            '--- LETTURA CONFIGURAZIONE
            '----------------------------
            strDirFile = Application_StartupPath

            '--- Verifico se indicato il DETAIL
            nPos = strProfil.IndexOf("\")
            ' strkey2 "PROF\DET" yields profile "PROF" and detail "DET"; without a backslash the
            ' detail is '*'.
            If nPos > -1 Then
                strDetail = strProfil.Substring(nPos + 1)
                strProfil = strProfil.Substring(0, nPos)
            End If

            '-- Modifica per Web (config file fuori da web)
            If WebDir <> "" Then strDirFile = WebDir

            ' Besides the empty-cache case, service mode (the BUSIS flag) rereads the config file
            ' on every call, except for the "debug" profile or the "NoCheckTSUsers" value.
            If PrcConn = "" Or (BUSIS And strProfil.ToLower <> "debug" And strValuename <> "NoCheckTSUsers") Then
                If File.Exists(strDirFile & strSep & strProfil & ".cfg") Then
                    Dim sr As New StreamReader(strDirFile & strSep & strProfil & ".cfg", System.Text.Encoding.Default)
                    PrcConn = sr.ReadToEnd
                    sr.Close()
                    sr.Dispose()
                    If PrcConn.Substring(PrcConn.Length - 2) = vbCrLf Then PrcConn = PrcConn.Substring(0, PrcConn.Length - 2)
                    If PrcConn.ToUpper.IndexOf("SERVER") = -1 And PrcConn.ToUpper.IndexOf("DATA SOURCE") = -1 Then
                        Call Decodifica(PrcConn)
                    End If
                Else
                    ' Missing profile file: services stay silent, web apps throw, and desktop apps
                    ' show a message; every non-throwing path returns "*-*".
                    If Not IsBis() Then
                        If IsWebApp() Then
                            Throw New Exception("Il profilo '" & strDirFile & strSep & strProfil & ".cfg' non è stato trovato!" & vbCrLf & "Impossibile continuare.")
                        Else
                            MsgBox("Il profilo '" & strDirFile & strSep & strProfil & ".cfg' non è stato trovato!" & vbCrLf & "Impossibile continuare.", MsgBoxStyle.Critical)
                        End If
                    End If
                    Return "*-*"
                End If
            End If

            If PrcConn <> "" And GetSettingRegPerUser <> 0 Then
                ' strDefault becomes the result unless a matching row is found below.
                strValDefaut = strDefault

                If PrcConn.ToUpper.IndexOf("SERVER=") > -1 Then
                    conn = New SqlConnection(PrcConn)
                    cmd = New SqlCommand
                Else
                    Dim Assembly As Reflection.Assembly = Nothing
                    If IOS Or Android Then
                        Assembly = Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll")
                        conn = CType(Activator.CreateInstance(Assembly.GetType("Mono.Data.Sqlite.SqliteConnection", True, True)), System.Data.Common.DbConnection)
                        cmd = CType(Activator.CreateInstance(Assembly.GetType("Mono.Data.Sqlite.SqliteCommand", True, True)), System.Data.Common.DbCommand)
                    Else
                        Assembly = Reflection.Assembly.LoadFrom("System.Data.SQLite.dll")
                        conn = CType(Activator.CreateInstance(Assembly.GetType("System.Data.SQLite.SQLiteConnection", True, True)), System.Data.Common.DbConnection)
                        cmd = CType(Activator.CreateInstance(Assembly.GetType("System.Data.SQLite.SQLiteCommand", True, True)), System.Data.Common.DbCommand)
                    End If
                    conn.ConnectionString = PrcConn
                End If

                Try
                    conn.Open()
                Catch ex As Exception
                    '--- In caso di errore in connessione al Db è possibile continuare
                    If Not IsBis() Then
                        MsgBox("Si è verificato un errore in fase di collegamento con SQL SERVER. Il server potrebbe essere non raggiungibile, USERNAME o PWD errati, oppure il firewall del PC server blocca le connessioni SQL Server client. " & vbCrLf & vbCrLf & "Dettaglio errore: " & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                    End If
                    Return "*-*"
                End Try

                cmd.Connection = conn

TryReadRegistryAgain:

                ' Mode 9 means not yet resolved. The SystemInst property for this PC and software
                ' (wildcard user, profile and detail) sets the shared mode. Values other than 0, 1
                ' and 2 become 1, and Val turns non-numeric text into 0. For example "2" gives 2,
                ' "5" gives 1 and "abc" gives 0. Once set, later calls skip this block.
                If GetSettingRegPerUser = 9 Then
                    cmd.CommandText = ParseSql("SELECT TOP 1 re_valprop FROM regedit " & _
                                               " WHERE re_pc = @re_pc AND re_user = '*' " & _
                                               " AND re_software = @re_software " & _
                                               " AND re_profil = '*' " & _
                                               " AND re_detail = '*' " & _
                                               " AND re_nomprop = 'SystemInst' ORDER BY re_user DESC", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
                    cmd.Parameters.Clear()
                    AddRegeditParameter(cmd, "@re_pc", strNomePcLocale)
                    AddRegeditParameter(cmd, "@re_software", strSoftware)
                    cmd.Connection = conn
                    rd = cmd.ExecuteReader
                    If rd.HasRows Then
                        rd.Read()
                        GetSettingRegPerUser = CInt(Val(rd.Item("re_valprop").ToString))
                        If GetSettingRegPerUser <> 0 And GetSettingRegPerUser <> 1 And GetSettingRegPerUser <> 2 Then GetSettingRegPerUser = 1
                    Else
                        ' With no SystemInst row, a batch log file for this process means the
                        ' fallback to mode 1 is logged instead of shown to the user.
                        If File.Exists(Dir & "\BusNetBatch_" & Process.GetCurrentProcess.Id.ToString & ".log") Then
                            WriteMsgBoxToLog("Error reading ARCPROC table REGEDIT: no record found: " & vbCrLf & cmd.CommandText & vbCrLf & " Used default value (1)")
                            GetSettingRegPerUser = 1
                        Else
                            ' A desktop session with an exported "<PC>_<profile>.xml" is offered
                            ' an import; declining, or having no file, falls back to mode 1 with a
                            ' warning.
                            If File.Exists(Application_StartupPath & strSep & strNomePcLocale & "_" & strProfil & ".xml") Then
                                If MessageBox.Show("Non è stato trovato nessun profilo con NOME_PC e PROFILO uquale a quello impostato: lo carico dal file '" & Application_StartupPath & strSep & strNomePcLocale & "_" & strProfil & ".xml' (actkey compresa)?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                                    MsgBox("Error reading ARCPROC table REGEDIT: no record found: " & vbCrLf & cmd.CommandText & vbCrLf & " Used default value (1)", MsgBoxStyle.Exclamation, "Business NET")
                                    GetSettingRegPerUser = 1
                                Else
                                    ' The open reader must be closed before the same command is
                                    ' reused for inserts.
                                    rd.Close()
                                    Dim dtProfRead As New DataTable
                                    dtProfRead.ReadXml(Application_StartupPath & strSep & strNomePcLocale & "_" & strProfil & ".xml")
                                    For Each infoRow As DataRow In dtProfRead.Rows
                                        ' Every row of the XML table is inserted with all seven
                                        ' regedit columns. The SQL dialect flag passed to ParseSql
                                        ' follows the same "SERVER=" test as the provider choice.
                                        cmd.CommandText = ParseSql("INSERT INTO regedit (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop) VALUES (@re_pc, @re_user, @re_software, @re_profil, @re_detail, @re_nomprop, @re_valprop)", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
                                        cmd.Parameters.Clear()
                                        AddRegeditParameter(cmd, "@re_pc", infoRow.Item("re_pc").ToString)
                                        AddRegeditParameter(cmd, "@re_user", infoRow.Item("re_user").ToString)
                                        AddRegeditParameter(cmd, "@re_software", infoRow.Item("re_software").ToString)
                                        AddRegeditParameter(cmd, "@re_profil", infoRow.Item("re_profil").ToString)
                                        AddRegeditParameter(cmd, "@re_detail", infoRow.Item("re_detail").ToString)
                                        AddRegeditParameter(cmd, "@re_nomprop", infoRow.Item("re_nomprop").ToString)
                                        AddRegeditParameter(cmd, "@re_valprop", infoRow.Item("re_valprop").ToString)
                                        cmd.ExecuteNonQuery()
                                    Next
                                    ' After importing, the SystemInst lookup runs again; if the
                                    ' imported rows still hold no matching SystemInst row, the
                                    ' same prompt appears again.
                                    GoTo TryReadRegistryAgain
                                End If
                            Else
                                MsgBox("Error reading ARCPROC table REGEDIT: no record found: " & vbCrLf & cmd.CommandText & vbCrLf & " Used default value (1)", MsgBoxStyle.Exclamation, "Business NET")
                                GetSettingRegPerUser = 1
                            End If
                        End If
                    End If
                    rd.Close()
                End If

                ' Even if the mode just resolved to 0, this call still performs the value lookup,
                ' because the mode check above ran before resolution.
                cmd.CommandText = ParseSql("SELECT TOP 1 re_valprop FROM regedit " & _
                                           " WHERE re_pc = @re_pc AND re_user = @re_user " & _
                                           " AND re_software = @re_software " & _
                                           " AND re_profil = @re_profil " & _
                                           " AND re_detail = @re_detail " & _
                                           " AND re_nomprop = @re_nomprop ORDER BY re_user DESC", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
                cmd.Parameters.Clear()
                AddRegeditParameter(cmd, "@re_pc", strNomePcLocale)
                ' Mode 2 stores values per Windows user; modes 0 and 1 use the shared '*' user
                ' row.
                AddRegeditParameter(cmd, "@re_user", IIf(GetSettingRegPerUser <> 2, "*", strUserLocale).ToString)
                AddRegeditParameter(cmd, "@re_software", strSoftware)
                AddRegeditParameter(cmd, "@re_profil", strProfil)
                AddRegeditParameter(cmd, "@re_detail", strDetail)
                AddRegeditParameter(cmd, "@re_nomprop", strValuename)

                cmd.Connection = conn
                rd = cmd.ExecuteReader
                If rd.HasRows Then
                    rd.Read()
                    ' A found row replaces the default even when its stored value is an empty
                    ' string.
                    strValDefaut = rd.Item("re_valprop").ToString
                End If
                rd.Close()

                conn.Close()

                ris = strValDefaut

            End If

            Return ris

        Catch ex As Exception
            ' Errors close what was opened. A batch log for this process receives the message;
            ' otherwise web, mobile and service processes rethrow, and desktop apps show a message
            ' box. Every non-throwing path returns strDefault.
            If rd IsNot Nothing Then rd.Close()
            If conn IsNot Nothing Then conn.Close()
            strSystemBit = If(Environment.Is64BitOperatingSystem, "64", "")
            If File.Exists(Dir & "\BusNetBatch_" & Process.GetCurrentProcess.Id.ToString & ".log") Then
                WriteMsgBoxToLog("Error reading REGEDIT table (System " & IIf(strSystemBit <> "", "64", "32").ToString & " bit)" & vbCrLf & "Error: " & ex.ToString)
            Else
                If IsWebApp() Or IOS Or Android Or IsBis() Then 'Se sono Web o su Server o su Mono non posso scrivere su LOG è un errore critico: evito MsgBox e lancio Exception
                    Throw ex
                Else
                    MsgBox("Error reading REGEDIT table (System " & IIf(strSystemBit <> "", "64", "32").ToString & " bit)" & vbCrLf & "Error: " & ex.ToString, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
                End If
            End If

            Return strDefault
        End Try

    End Function

    ''' <summary>
    ''' Parameters come from the command's own CreateParameter, so the same helper serves SqlClient
    ''' and the SQLite providers; a Nothing value is stored as an empty string.
    ''' </summary>
    Private Shared Sub AddRegeditParameter(ByVal cmd As Common.DbCommand, ByVal strName As String, ByVal strValue As String)
        Dim par As Common.DbParameter = cmd.CreateParameter()
        par.ParameterName = strName
        par.Value = If(strValue, "")
        cmd.Parameters.Add(par)
    End Sub
End Class
