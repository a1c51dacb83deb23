' Prepares the application's startup environment. It reads the profile's registry settings and
' passes them to the shared oApp object as global variables. It then registers this workstation as
' a concurrent user through lock files in the shared report folder, and checks the Windows
' regional settings the procedure needs. The methods share state mainly through oApp (RptDir,
' ActKey, fCPU) and through strCPUext. CpuMake calls CpuGetPcName before it builds its lock file
' name, because CpuGetPcName switches strCPUext in web mode. Expected setup problems come back as
' False plus a translated message in strError, or as an NTSException. Unexpected exceptions are
' wrapped through GestError.
#Region "Imports"
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__STD
Imports SytaVan.CLS__LOG
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Web
Imports System.Xml.Serialization
#End Region

Partial Public Class CLE__MENU
#Region "Funzioni di utilita'"
#Region "Variabili membro e strutture interne"
    '
    '
#End Region

#Region "Variabili globali"
    ''' <summary>
    ''' Funzione che definisce le variabili globali dell'applicazione 
    ''' </summary>
    Public Function GetVarGlobali(ByRef strError As String) As Boolean
        ' Works in four steps: it validates the required registry paths, fills fixed defaults,
        ' checks the length of the activation strings, and then hands everything positionally to
        ' oApp.InitVarGlobali. It stops at the first missing or invalid setting, returning False
        ' with a translated message in strError.
        Dim strKey As String = ""
        Dim strDir As String = ""
        Dim strRptDirLoc As String = ""
        Dim strOfficeDir As String = ""
        Dim strConnTipo As String = ""
        Dim strMail As String = ""
        Dim strConnDB As String = ""
        Dim strRptDir As String = ""
        Dim strMapi As String = ""
        Dim strStatOrUI As String = ""
        Dim strTipoDB As String = ""
        Dim strHtmlHelpDir As String = ""
        Dim strModuloPassportReg As String = ""
        Dim strStatDir As String = ""
        Dim strModuloPassportName As String = ""
        Dim strModuloPassportDir As String = ""
        Dim strModuloPassportUsr As String = ""
        Dim strConnServer As String = ""
        Dim strConnUser As String = ""
        Dim strConnPsw As String = ""
        Dim strConnProvider As String = ""
        Dim strConn As String = ""
        Dim strStatConn As String = ""
        Dim bFixedStat As Boolean = False
        Dim strInstallType As String = "Full"
        Dim strDocDir As String = ""
        Dim s As String
        Try
            '
            strKey = oApp.Profilo : If strKey = "" Then strKey = "Business"
            ' The profile key falls back to "Business" when oApp.Profilo is empty, so an empty
            ' profile reads Business\Business\Dir. The default of "" makes a missing value show up
            ' as empty, which triggers the error below.
            strDir = GetSettingReg("Business", strKey, "Dir", "")
            If strDir = "" Then
                strError = oApp.Tr(Me, 127791222109062500, _
                                   "Chiave del registro '|\" & strKey & "\Dir|' mancante." & vbCrLf & _
                                   "Accedere al registro di |" & oApp.NomeProcedura & _
                                   "| e aggiungere la chiave.")
                Return False
            End If
            ' The value exists but is checked separately for reachability, so a wrong path gets
            ' its own message instead of the "missing key" one.
            If Not System.IO.Directory.Exists(strDir) Then
                strError = oApp.Tr(Me, 129931398491387996, _
                                   "Chiave del registro '|\" & strKey & "\Dir|' non corretta " & _
                                   "(Directory inesistente o non raggiungibile)." & vbCrLf & _
                                   "Accedere al registro di |" & oApp.NomeProcedura & "| e di indicare una cartella valida.")
                Return False
            End If
            '
            If CLN__STD.IsWebApp() Then
                ' Preset to the physical folder so that if the WebDir read below throws, the
                ' swallowed exception still leaves a usable value.
                strDocDir = strDir
                'In config web, impostare in Business/Dir il percorso fisico della dll, e in Business/WebDir il percorso web purchè pubblicato
                Try
                    'l'impostazione di SetWebDirBeforeInit in genere viene gestita da una procedura di personalizzazione della singola applicazione, se vuole imporre un valore diverso a quello che verrà poi letto nel registro
                    If SetWebDirBeforeInit <> "" Then
                        ' A value preset in SetWebDirBeforeInit becomes only the default, so a
                        ' WebDir entry in the registry still takes precedence over it.
                        strDocDir = GetSettingReg("Business", strKey, "WebDir", SetWebDirBeforeInit)
                    Else
                        strDocDir = GetSettingReg("Business", strKey, "WebDir", strDir)
                    End If
                Catch ex As Exception
                End Try
            Else
                ' Desktop and service runs use the executable's startup folder as the document
                ' folder.
                strDocDir = CLN__STD.Application_StartupPath
            End If
            ' RptDir and OfficeDir are only checked for being non-empty; unlike Dir, their
            ' existence on disk is not verified here.
            strRptDirLoc = GetSettingReg("Business", strKey, "RptDir", "")
            If strRptDirLoc = "" Then
                strError = oApp.Tr(Me, 127791222109218750, _
                                   "Chiave del registro '|\" & strKey & "\RptDir|' mancante." & vbCrLf & _
                                       "Accedere al registro di |" & oApp.NomeProcedura & "| e " & _
                                       "aggiungere la chiave.")
                Return False
            End If
            '
            strOfficeDir = GetSettingReg("Business", strKey, "OfficeDir", "")
            If strOfficeDir = "" Then
                strError = oApp.Tr(Me, 127791222109375000, _
                                   "Chiave del registro '|\" & strKey & "\OfficeDir|' mancante." & vbCrLf & _
                                       "Accedere al registro di |" & oApp.NomeProcedura & "| e " & _
                                       "aggiungere la chiave.")
                Return False
            End If
            '
            strConnTipo = ""
            ' These values are fixed here rather than read from the registry; they are passed
            ' unchanged to InitVarGlobali.
            strMail = ""
            strRptDir = ""
            strMapi = "Access"
            strStatOrUI = ""
            strTipoDB = "SQLServer7"
            ' The search is case-insensitive through ToUpper, so "Data Source=app.db" switches the
            ' type from the SQLServer7 default to "SQLite".
            If CLN__STD.PrcConn.ToUpper.IndexOf("DATA SOURCE=") > -1 Then
                strTipoDB = "SQLite"
            End If
            strHtmlHelpDir = ""
            strModuloPassportReg = ""
            strStatDir = CLN__STD.Application_StartupPath
            strModuloPassportName = ""
            strModuloPassportDir = ""
            strModuloPassportUsr = ""
            '
            'Controllo formale delle chiavi di attivazione lette
            s = GetSettingReg("Business", strActKey, "Moduli", "SSSSSSSSSSSSSSSSSSSSSSSSSSSSSS")
            ' Each activation string is read from the strActKey section and must be exactly 30
            ' characters. A missing value takes the 30-character default and passes; only the
            ' length is checked here, not the characters.
            If s.Length <> 30 Then
                strError = oApp.Tr(Me, 127791222110156250, _
                                   "Chiave del registro '|" & "\" & strKey & "\Moduli" & "|' danneggiata." & vbCrLf & _
                                   "Si consiglia di importare nuovamente la chiave di attivazione.")
                Return False
            End If
            ' Same 30-character rule as above, applied to the extended module string.
            s = GetSettingReg("Business", strActKey, "ModuliExt", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN")
            If s.Length <> 30 Then
                strError = oApp.Tr(Me, 127791222110312500, _
                                   "Chiave del registro '|" & "\" & strKey & "\ModuliExt" & "|' danneggiata." & vbCrLf & _
                                   "Si consiglia di importare nuovamente la chiave di attivazione.")
                Return False
            End If
            '
            s = GetSettingReg("Business", strActKey, "ModuliSup", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN")
            ' Same 30-character length check for the supplementary module string.
            If s.Length <> 30 Then
                strError = oApp.Tr(Me, 128255082532520000, _
                                   "Chiave del registro '|" & "\" & strKey & "\ModuliSup" & "|' danneggiata." & vbCrLf & _
                                   "Si consiglia di importare nuovamente la chiave di attivazione.")
                Return False
            End If
            ' Same 30-character length check for the extended supplementary module string.
            s = GetSettingReg("Business", strActKey, "ModuliSupExt", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN")
            If s.Length <> 30 Then
                strError = oApp.Tr(Me, 128255082514736000, _
                                   "Chiave del registro '|" & "\" & strKey & "\ModuliSupExt" & "|' danneggiata." & vbCrLf & _
                                   "Si consiglia di importare nuovamente la chiave di attivazione.")
                Return False
            End If
            '
            s = GetSettingReg("Business", strActKey, "ModuliPtn", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN")
            ' Same 30-character length check for the partner module string.
            If s.Length <> 30 Then
                strError = oApp.Tr(Me, 128255082498668000, _
                                   "Chiave del registro '|" & "\" & strKey & "\ModuliPtn" & "|' danneggiata." & vbCrLf & _
                                   "Si consiglia di importare nuovamente la chiave di attivazione.")
                Return False
            End If
            s = GetSettingReg("Business", strActKey, "ModuliPtnExt", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN")
            ' Same 30-character length check for the extended partner module string; this is the
            ' last activation check before the connection values are set.
            If s.Length <> 30 Then
                strError = oApp.Tr(Me, 128255082479636000, _
                                   "Chiave del registro '|" & "\" & strKey & "\ModuliPtnExt" & "|' danneggiata." & vbCrLf & _
                                   "Si consiglia di importare nuovamente la chiave di attivazione.")
                Return False
            End If
            '
            strConnServer = ""
            strConnUser = ""
            strConnPsw = ""
            strConnProvider = "SQLOLEDB"
            ' The connection string always comes from CLN__STD.PrcConn, and strConnTipo prefixes
            ' it with an ODBC driver. For example, "Server=x;Database=Prova" becomes
            ' "ODBC;Driver={SQL Server};Server=x;Database=Prova". The prefix is added even when
            ' strTipoDB was set to SQLite.
            strConn = CLN__STD.PrcConn
            strConnTipo = "ODBC;Driver={SQL Server};" & strConn
            strStatConn = ""
            bFixedStat = False
            ' Takes the database name from the connection string. For example,
            ' "...;Database=Prova;..." or "...;Database=Prova" yields "Prova"; with no
            ' Database entry (SQLite) the name is empty.
            s = EstraiValoreConn(strConn, "DATABASE=")
            strConnDB = s
            strInstallType = "Full"
            ' Stored in the shared CLN__STD.ArrDblTipo, read from the "ArrDblAbs" value of the
            ' activation section, with "0" when the value is absent.
            CLN__STD.ArrDblTipo = GetSettingReg( _
                "Business", _
                strActKey, _
                "ArrDblAbs", _
                "0")
            ' The arguments are positional and their order must match InitVarGlobali's parameter
            ' list. The third argument is passed as an empty string, and one argument is built as
            ' strDir & strSep & "ASC" and followed by an empty string.
            oApp.InitVarGlobali( _
                strDir, _
                strKey, _
                "", _
                strRptDirLoc, _
                strOfficeDir, _
                strConnTipo, _
                strMail, _
                strRptDir, _
                strMapi, _
                strStatOrUI, _
                strTipoDB, _
                strHtmlHelpDir, _
                strModuloPassportReg, _
                strStatDir, _
                strModuloPassportName, _
                strModuloPassportDir, _
                strModuloPassportUsr, _
                strConnServer, _
                strConnUser, _
                strConnPsw, _
                strConnProvider, _
                strConn, _
                strStatConn, _
                bFixedStat, _
                strDir & strSep & _
                "ASC", "", _
                strDocDir, strConnDB)
            oApp.InstallType = strInstallType
            '
            'Multikey
            oApp.ActKey.MultiKey = GetSettingReg("Business", strActKey, "MultiKey", "N")
            ' Only "N", "P" and "S" are kept; any other value, including an empty one, is
            ' normalised to "N".
            If Not oApp.ActKey.MultiKey = "N" And Not oApp.ActKey.MultiKey = "P" And Not oApp.ActKey.MultiKey = "S" Then
                oApp.ActKey.MultiKey = "N"
            End If
            '
            Return True
            '
        Catch er As Exception
            ' Anything unexpected is logged and wrapped by GestError and rethrown as NTSException,
            ' instead of being returned as False.
            Throw New NTSException(GestError(er, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region "Gestione utenti simultanei (CPU)"
    ''' <summary>
    ''' Funzione che registra l'utente nella cartella condivisa dei report, 
    ''' per determinare il numero di utenti lavorabili contemporaneamente
    ''' </summary>
    Public Function CpuMake(ByRef strError As String) As Boolean
        ' Steps: resolve the client name, build this station's lock file name, prove the shared
        ' report folder is writable, and count the lock files already there. It then opens its own
        ' lock file and keeps it in oApp.fCPU for the session. It returns False with strError when
        ' the name, the user count or the folder is unusable, or when the licensed user count is
        ' already taken.
        Dim strCpunameCode As String = ""
        Dim strLogTag As String = ""
        Dim i As Integer = 0
        Dim bFormatoCorretto As Boolean = False
        Dim swFileCPU As System.IO.StreamWriter = Nothing
        Dim utentitrovati As Integer = 0
        Dim sFiles() As String = Nothing
        Dim bfilesimile As Boolean = False
        Dim strPcName As String = ""
        Dim iUserCount As Integer = 0
        Dim ContaUser As String = ""

        Try
            ' Must run before the name below is built, because in a web application CpuGetPcName
            ' switches strCPUext to ".WPU".
            strPcName = CpuGetPcName()
            If Trim(strPcName) = "" Then
                strError = oApp.Tr(Me, 128014141008590147, _
                                   "Impossibile rilevare il nome del PC client (locale o terminal server).")
                Return False
            End If
            '
            strCpunameCode = (strPcName & strCPUext).ToUpper
            ' The lock name is the activation serial, an underscore, then the uppercased PC name
            ' plus extension after RimuoveUnsupportedChar. For example, serial "123" and web
            ' client "WEB_abc" give "123_WEB_ABC.WPU", provided the cleanup leaves those
            ' characters as they are.
            strCpunameCode = oApp.ActKey.Matricola & "_" & RimuoveUnsupportedChar(strCpunameCode)
            iUserCount = oApp.ActKey.Utenti
            ' A zero count would let no user in, so it is reported as an unreadable key rather
            ' than as licences exceeded.
            If iUserCount = 0 Then
                strError = oApp.Tr(Me, 128965215661162109, _
                                   "Impossibile rilevare il numero di utenti nella chiave di attivazione (o rilevati 0 [zero] utenti).")
                Return False
            End If
            'Verifica directory 
            If Not System.IO.Directory.Exists(oApp.RptDir) Then
                strError = oApp.Tr(Me, 127791222110625000, _
                                    "Impossibile accedere alla cartella condivisa dei report sul server '|" & oApp.RptDir & "|'; " & _
                                    "controllare che esista e sia disponibile.")
                Return False
            End If

            ' Looks for the first free probe name from 001 to 999, tagged with this instance's
            ' hash code. If all 999 already exist, no probe can be written and the method fails.
            For i = 1 To 999
                strLogTag = "CPU" & Me.GetHashCode().ToString
                If Not System.IO.File.Exists(oApp.RptDir & strSep & strLogTag & i.ToString("000") & ".tst") Then
                    bFormatoCorretto = True
                    Exit For
                End If
            Next
            If Not bFormatoCorretto Then
                strError = oApp.Tr(Me, 127791222110781250, _
                                           "Impossibile compiere il controllo di scrittura sulla cartella '|" & oApp.RptDir & "|'; " & _
                                           "eliminare tutti i file *.tst da tale cartella.")
                Return False
            End If
            'Verifica impostazione percorso degli utenti
            Try
                ' i still holds the free index found by Exit For. Creating and then deleting the
                ' probe proves both write and delete rights, which the lock-file mechanism below
                ' depends on.
                swFileCPU = New System.IO.StreamWriter(oApp.RptDir & strSep & strLogTag & i.ToString("000") & ".tst")
                swFileCPU.Close()
                File.Delete(oApp.RptDir & strSep & strLogTag & i.ToString("000") & ".tst")
            Catch
                strError = oApp.Tr(Me, 127791222110937500, _
                                    "Impossibile accedere alla cartella condivisa dei report sul server '|" & oApp.RptDir & "|'; controllare che sia condivisa con accessi di lettura/scrittura per l'utente corrente di Windows. (|" & Err.Description & "|)")
                Return False
            End Try
            'Contazione utenti
            Try
                ' The pattern limits the count to lock files of this activation serial, so files
                ' of other serials in the same folder are ignored.
                sFiles = System.IO.Directory.GetFiles(oApp.RptDir, oApp.ActKey.Matricola & "_*" & strCPUext)
            Catch ex As Exception
                ' When the filtered listing fails with "File esauriti.", the folder is listed
                ' unfiltered and filtered by hand with a case-insensitive prefix and suffix. The
                ' prefix adds a backslash only when RptDir lacks one. Any other exception is
                ' rethrown.
                If ex.ToString.Contains("File esauriti.") Then
                    sFiles = Directory.GetFiles(oApp.RptDir)
                    Dim liCpu As New List(Of String)
                    For i = 0 To sFiles.Length - 1
                        If sFiles(i).ToLower.EndsWith(strCPUext.ToLower) AndAlso sFiles(i).ToLower.StartsWith((oApp.RptDir).ToLower & IIf(oApp.RptDir.EndsWith("\"), "", "\").ToString() & oApp.ActKey.Matricola.ToString() & "_") Then liCpu.Add(sFiles(i).ToUpper)
                    Next
                    sFiles = liCpu.ToArray()
                Else
                    Throw ex
                End If
            End Try
            ' Cleanup is attempted only once the files reach the licence count. A file held open
            ' by a running session cannot be deleted, so a failed delete counts as a live user,
            ' while stale files are removed. For example, with Utenti = 3, three files and two of
            ' them locked, utentitrovati is 2 and this station gets in.
            If sFiles.Length >= iUserCount Then
                For i = 0 To sFiles.Length - 1
                    Try
                        File.Delete(sFiles(i))
                    Catch
                        utentitrovati = utentitrovati + 1
                        ' The path starts with the folder, so the lock name can never match at
                        ' index 0. A match means this station already holds a live lock, so it is
                        ' let in even when the limit is reached.
                        If sFiles(i).IndexOf(strCpunameCode) > 0 Then bfilesimile = True
                    End Try
                Next
            End If
            If bfilesimile Then
                ' The file is opened for writing with FileShare.ReadWrite and kept open in
                ' oApp.fCPU. Holding it open is what makes other instances' delete attempts fail
                ' and count this session.
                Dim myfile As New IO.FileStream(App.RptDir & CLN__STD.strSep & strCpunameCode, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                oApp.fCPU = New IO.StreamWriter(myfile)
            Else
                ' When the file count is below the limit no deletes are tried, so utentitrovati
                ' stays 0 and the lock is always opened.
                If utentitrovati < oApp.ActKey.Utenti Then
                    Dim myFile2 As New IO.FileStream(App.RptDir & CLN__STD.strSep & strCpunameCode, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                    oApp.fCPU = New IO.StreamWriter(myFile2)
                End If
            End If
            ' Reached only when every failed delete belonged to another station and they fill the
            ' licence count; web users are also told to retry, since web sessions free their locks
            ' over time.
            If utentitrovati >= oApp.ActKey.Utenti And Not bfilesimile Then
                strError = oApp.Tr(Me, 127791222111093750, _
                                                            "Superato il numero massimo di licenze (|" & oApp.ActKey.Utenti & "|) di |" & oApp.NomeProcedura & "| acquistate. Impossibile continuare.")
                If IsWebApp() Then
                    strError &= vbCrLf & oApp.Tr(Me, 129114191294210624, "Riprovare tra qualche minuto.")
                End If
                Return False
            End If

            Return True
        Catch er As Exception
            Throw New NTSException(GestError(er, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Restituisce il nome del PC client (locale o terminal server)
    ''' </summary>
    Public Overridable Function CpuGetPcName() As String
        ' Resolves the client name in order: web session, then Bis, then iOS/Android, then the
        ' terminal-server client, then the local computer name. Web mode has a side effect: it
        ' switches strCPUext to ".WPU", which changes the lock file extension used by CpuMake.
        Dim sPCname As String = ""
        Dim iError As Integer = 0
        Dim iLen As Integer = 0
        Dim iRetires As Integer = 0
        Dim sClient As IntPtr = IntPtr.Zero
        Try
            'In caso di applicazione web il nome del client è l'identificativo della sessione web
            If IsWebApp() Then strCPUext = ".WPU" : Return "WEB_" & oApp.WebSessionID
            If IsBis() Then Return oApp.SO_TYPE & "_" & oApp.SO_NAME
            If IOS Or ANDROID Then
                Return Environment.MachineName
            End If
            'casistica del TS
            If Not CBool(GetSettingReg("Business", "Debug", "NoCheckTSUsers", "0")) Then
                Try
                    'Leggi per il TS il client name dalla API di windows
                    WTSQuerySessionInformation(IntPtr.Zero.ToInt32(), -1, WTS_INFO_CLASS.WTSClientName, sClient, iLen)
                    ' The API returns memory it allocates, so the name is copied into a managed
                    ' string first and then released with WTSFreeMemory.
                    sPCname = Marshal.PtrToStringAuto(sClient)
                    WTSFreeMemory(sClient) : sClient = IntPtr.Zero
                Catch ex As Exception
                    'Se fallisce, leggi nel modo vetusto e inaffidabile
                    sPCname = NTSCStr(Environ("CLIENTNAME")).Trim 'Necessario trim perchè alcune versioni di windows aggiungono spazi dopo la reale dimensione
                End Try
            End If
            'casistica di locale e servizio
            If Trim(sPCname) = "" Then sPCname = System.Windows.Forms.SystemInformation.ComputerName
            ' When the terminal-server lookup is skipped or yields only blanks, the local computer
            ' name set just above is what is returned.
            Return sPCname
        Catch er As Exception
            Throw New NTSException(GestError(er, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region "Impostazioni internazionali"
    ''' <summary>
    ''' Verifica le impostazioni internazionali della workstation richieste dalla procedura
    ''' </summary>
    Public Overridable Function CheckRegionalSettings() As Boolean
        ' Skipped on iOS/Android or when disabled in the registry. Otherwise it reads the user's
        ' default locale and requires the currency decimal separator to equal the number one. It
        ' also requires the short date format to be day/month/year in fixed positions, or exactly
        ' "M/d/yyyy". A violation throws NTSException, which the method's own Catch passes through
        ' GestError and rethrows; otherwise it returns True.
        Dim tmpBufferSize As Int32 = 0
        Dim tmpBuffer As String = ""
        Dim tmpApiResult As Int32 = 0
        Dim PosOfNull As Integer = 0
        Dim LCID As Int32 = 0
        Dim CSV As String = ""
        Dim tmpV As String = ""
        Dim strDayPart As String = "", strMonthPart As String = "", strYearPart As String = ""
        Dim formatNumDec As Integer = 0
        Dim sepDecTmp As String = ""
        Dim sepMigTmp As String = ""
        Try
            '
            If IOS Or ANDROID Then Return True
            ' Val turns "0", an empty value or non-numeric text into 0, so the check runs unless a
            ' non-zero number is stored.
            If Val(GetSettingReg("Business", strActKey, "DisableCheckRegionalSettings", "0")) <> 0 Then Return True
            '
            LCID = GetUserDefaultLCID()
            CSV = "1040;"

            ' Each setting uses the same two-call pattern. The call with size 0 returns the needed
            ' length including the terminator, a buffer of that length is filled, and the text is
            ' cut at the first null. For example, a decimal separator "," gives size 2, a buffer
            ' ",\0" and the result ",".
            tmpBufferSize = GetLocaleInfo(LCID, 14, tmpV, 0) 'separatore decimale
            tmpBuffer = "".PadLeft(tmpBufferSize, "0"c)
            tmpApiResult = GetLocaleInfo(LCID, 14, tmpBuffer, tmpBufferSize)
            PosOfNull = InStr(tmpBuffer, vbNullChar)
            If PosOfNull > 0 Then tmpBuffer = Left(tmpBuffer, PosOfNull - 1)
            CSV = CSV & tmpBuffer & ";"
            sepDecTmp = tmpBuffer

            tmpBufferSize = GetLocaleInfo(LCID, 25, tmpV, 0) 'numero di decimali
            tmpBuffer = "".PadLeft(tmpBufferSize, "0"c)
            tmpApiResult = GetLocaleInfo(LCID, 25, tmpBuffer, tmpBufferSize)
            PosOfNull = InStr(tmpBuffer, vbNullChar)
            If PosOfNull > 0 Then tmpBuffer = Left(tmpBuffer, PosOfNull - 1)
            ' Val then CInt turns the decimal count text into an integer, e.g. "2" becomes 2.
            formatNumDec = CInt(Val(tmpBuffer))

            tmpBufferSize = GetLocaleInfo(LCID, 22, tmpV, 0) 'separatore decimale valuta
            tmpBuffer = "".PadLeft(tmpBufferSize, "0"c)
            tmpApiResult = GetLocaleInfo(LCID, 22, tmpBuffer, tmpBufferSize)
            PosOfNull = InStr(tmpBuffer, vbNullChar)
            If PosOfNull > 0 Then tmpBuffer = Left(tmpBuffer, PosOfNull - 1)

            ' Number and currency decimal separators must match, e.g. "," for numbers with "." for
            ' currency stops the startup here.
            If tmpBuffer <> sepDecTmp Then Throw New NTSException(oApp.Tr(Me, 128671742178487720, _
                              "Il separatore decimale dei dati in valuta ed il separatore decimale per i numeri, indicati nelle Impostazioni internazionali del Pannello di Controllo di Windows, devono essere uguali ."))


            tmpBufferSize = GetLocaleInfo(LCID, 15, tmpV, 0) 'separatore delle migliaia
            tmpBuffer = "".PadLeft(tmpBufferSize, "0"c)
            tmpApiResult = GetLocaleInfo(LCID, 15, tmpBuffer, tmpBufferSize)
            PosOfNull = InStr(tmpBuffer, vbNullChar)
            If PosOfNull > 0 Then tmpBuffer = Left(tmpBuffer, PosOfNull - 1)
            sepMigTmp = tmpBuffer

            tmpBufferSize = GetLocaleInfo(LCID, 23, tmpV, 0) 'separatore delle migliaia valuta
            tmpBuffer = "".PadLeft(tmpBufferSize, "0"c)
            tmpApiResult = GetLocaleInfo(LCID, 23, tmpBuffer, tmpBufferSize)
            PosOfNull = InStr(tmpBuffer, vbNullChar)
            If PosOfNull > 0 Then tmpBuffer = Left(tmpBuffer, PosOfNull - 1)
            CSV = CSV & tmpBuffer & ";"

            tmpBufferSize = GetLocaleInfo(LCID, 31, tmpV, 0) 'formato data breve
            tmpBuffer = "".PadLeft(tmpBufferSize, "0"c)
            tmpApiResult = GetLocaleInfo(LCID, 31, tmpBuffer, tmpBufferSize)
            PosOfNull = InStr(tmpBuffer, vbNullChar)
            If PosOfNull > 0 Then tmpBuffer = Left(tmpBuffer, PosOfNull - 1)
            ' The en-US format is accepted only by exact match; any other format goes through the
            ' positional check.
            If tmpBuffer = "M/d/yyyy" Then
                strDayPart = "M"
                strMonthPart = "DD"
                strYearPart = "YYYY"
            Else
                ' Positions are fixed: characters 1-2 must be DD or GG, 4-5 must be MM, and 7
                ' onward the year. UCase makes "gg/mm/aaaa" pass, and any separator is allowed at
                ' 3 and 6. "d/M/yyyy" fails because its first two characters are "D/".
                strDayPart = UCase(Mid(tmpBuffer, 1, 2))
                strMonthPart = UCase(Mid(tmpBuffer, 4, 2))
                strYearPart = UCase(Mid(tmpBuffer, 7))
                If (strDayPart <> "DD" And strDayPart <> "GG") Or _
                    strMonthPart <> "MM" Or _
                    strYearPart <> "AA" And strYearPart <> "YY" And strYearPart <> "AAAA" And strYearPart <> "YYYY" Then
                    Throw New NTSException(oApp.Tr(Me, 128671743882081470, _
                                                "Il formato data/ora breve, indicato nelle Impostazioni internazionali del Pannello di Controllo di Windows, " & _
                                                "non è correto per l'applicazione; deve essere 'gg/MM/aa', 'gg/MM/aaaa', o medesimi formati con altri separatori " & _
                                                "(oppure 'M/d/yyyy' per lingua en-US)."))
                End If
                ' The date separator is taken from position 3, which the positional check above
                ' leaves unverified.
                CSV = CSV & Mid(tmpBuffer, 3, 1) & ";" 'separatore date
                CSV = CSV & tmpBuffer & ""
            End If
            '
            Return True
        Catch er As Exception
            Throw New NTSException(GestError(er, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region
#End Region

End Class
