' Starts the menu layer and checks that the program may run. Init creates the CLE__APP and links
' it back to this object, then parses the start parameters and reads registry settings. It then
' loads the CLD__MENU data layer, validates the activation key and derives SQL Server credentials.
' Last, it checks the procedure database and the operator login. Most later steps depend on oApp
' and oCldMenu being set earlier in Init, so the order of steps matters. Blocking failures return
' False and leave a translated message in strError; non-blocking warnings are appended to strError
' while Init still returns True.
Imports System
Imports System.String
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Collections
Imports System.IO
Imports System.Threading
Imports Microsoft.VisualBasic
Imports System.IO.File
Imports Microsoft.Win32
Imports System.Text
Imports System.Globalization
Imports System.Runtime.InteropServices

Imports Microsoft.Win32.UserPreferenceCategory

Imports NTSCore

Imports System.Drawing.Color

Imports SytaVan.CLN__STD
Imports SytaVan.CLN__STR
Imports SytaVan.CLN__FILE
Imports SytaVan.CLN__SQL

Partial Public Class CLE__MENU

    ''' <summary>
    ''' Created by Init, which also stores this object in oApp.oMenu, so the application and the
    ''' menu hold references to each other.
    ''' </summary>
    Public oApp As CLE__APP
    Private strTipoInstall As String = ""
    ''' <summary>
    ''' Built from the BE__MENU/BD__MENU libraries by Init, which then calls its Init before any
    ''' query; every database check in Init goes through it.
    ''' </summary>
    Private oCldMenu As CLD__MENU
    Private oCldMenu2 As CLD__MENU = Nothing
    ''' <summary>
    ''' Splash label passed to Init, which may be Nothing (InitWeb always passes Nothing), so each
    ''' progress update checks it first.
    ''' </summary>
    Private oEvnt As CLE__EVNT
    Private TimerThread As System.Threading.Timer
    Private oScriptMenu As INT__SCRIPT = Nothing
    Public oCrpe As Object = Nothing
    Public hwndBnMenu As IntPtr
    Public hwndBusnet As IntPtr
    Public frmBnMenu As Object
    Public frmBusnet As Object
    Public frmBusweb As Object
    Public oCld As New CLE__GESC
    Public oCleComm As Object = Nothing
    Public strVb6Param As String = ""
    Public bDaVb6SoloVb6 As Boolean = False
    Private strModuliTabInsg As String = ""
    Public oChildPreload As New ArrayList
    Public oChildPreloadModal As New ArrayList
    Public strPreloadChild As String = ""
    Private bScriviActlogL As Boolean = False
    ''' <summary>
    ''' Registry key path used to read the activation settings, built in Init from the profile, for
    ''' example profile "BUSINESS" gives "BUSINESS\ActKey".
    ''' </summary>
    Private strActKey As String = ""
    Private strCPUext As String = ".CPU"
    Private nSendStat As Integer = 0
    Public oChildModal As New ArrayList
    ''' <summary>
    ''' Init requires this to be non-empty in a FRIENDLY build and empty otherwise; any other
    ''' combination fails with the archive error.
    ''' </summary>
    Private strDescrTabe As String = ""
    Private bClearCrpeFile As Boolean = False
    Public timerDSCache As System.Timers.Timer = Nothing
    ''' <summary>
    ''' Copied into CLN__STD.WebDir by InitWeb before Init runs, so it must be assigned before
    ''' InitWeb is called.
    ''' </summary>
    Public SetWebDirBeforeInit As String = ""
    Public bForzaFormT As Boolean = False
    Public bForzaFormX As Boolean = False
    Public bAvviaAggLiveAutomatico As Boolean = False
    Public lFormLastReport As Integer = 0
    Public lReportsForm As New List(Of Integer)
    Public strFormActiveWhenAppLostFocus As String = ""
    Public oBusnet_IS As Object = Nothing
    Public oIS_ChildNewTmp As Object = Nothing
    Public strIS_MsgChat As String = ""
    Public strLayoutNewChildNoModal As String = ""
    ''' <summary>
    ''' Set to "N" by Init when a Friendly key has expired (error 7); a value of "S" makes Init
    ''' report the cancellation notice instead of the expiry warnings.
    ''' </summary>
    Public strDisdetto As String = ""
    Public dsSocial As DataSet
    Public dttSocialDitte As DataTable
    Public strImageDirValue As String = ""
    Public strSocialFileDirValue As String = ""
    Public oSocialColorButton As System.Drawing.Color
    Public oSocialColorButtonOver As System.Drawing.Color
    Public oSocialColorButtonSelected As System.Drawing.Color
    Public oSocialColorBack As System.Drawing.Color
    Public oSocialColorBackAlt As System.Drawing.Color
    Public oSocialColorText As System.Drawing.Color
    Public oSocialColorTitle As System.Drawing.Color
    Public bSocialforzaRefreshMessaggi As Boolean = False
    Private proxyInstance As Object = Nothing
    Private oCleWmai As Object = Nothing

    Private Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As String, ByVal cchData As Integer) As Integer
    Private Declare Function GetUserDefaultLCID Lib "kernel32" () As Integer

    Declare Function SetDllDirectory Lib "kernel32" Alias "SetDllDirectoryA" (ByVal path As String) As Boolean

    ''' <summary>
    ''' Both declarations bind the same entry point with the same parameters and differ only in the
    ''' library loaded, so the caller must choose the one matching the process bitness; the
    ''' StringBuilder arguments receive text from the native code and need enough capacity
    ''' beforehand.
    ''' </summary>
    <DllImport("BN__CHAK64.dll", EntryPoint:="IsActKeyValida")> _
    Private Shared Function IsActKeyValida64(ByVal bSetup As Boolean, ByVal strNomlic As String, ByVal strParivalic As String, ByVal lMatric As Integer, ByVal strModuli As String, ByVal strAltreopz As String, ByVal strActkey As String, ByVal strModuliExt As String, ByVal strModuliSup As String, ByVal strModuliSupExt As String, ByVal strModuliPtn As String, ByVal strModuliPtnExt As String, ByRef nNumcoll As Integer, ByRef bSoloavv As Boolean, ByRef lCodriv As Integer, ByVal strDtscad As StringBuilder, ByVal strRelkey As String, ByRef nNumutenti As Integer, ByRef bDemo As Boolean, ByRef nColleff As Integer, ByVal strCkcoll As StringBuilder, ByRef bIsWebApp As Boolean, ByRef nChiaveRivenditore As Integer, ByVal strProfilo As String, ByRef nError As Integer) As Boolean
    End Function
    <DllImport("BN__CHAK.dll", EntryPoint:="IsActKeyValida")> _
    Private Shared Function IsActKeyValida32(ByVal bSetup As Boolean, ByVal strNomlic As String, ByVal strParivalic As String, ByVal lMatric As Integer, ByVal strModuli As String, ByVal strAltreopz As String, ByVal strActkey As String, ByVal strModuliExt As String, ByVal strModuliSup As String, ByVal strModuliSupExt As String, ByVal strModuliPtn As String, ByVal strModuliPtnExt As String, ByRef nNumcoll As Integer, ByRef bSoloavv As Boolean, ByRef lCodriv As Integer, ByVal strDtscad As StringBuilder, ByVal strRelkey As String, ByRef nNumutenti As Integer, ByRef bDemo As Boolean, ByRef nColleff As Integer, ByVal strCkcoll As StringBuilder, ByRef bIsWebApp As Boolean, ByRef nChiaveRivenditore As Integer, ByVal strProfilo As String, ByRef nError As Integer) As Boolean
    End Function

    '--------------------------------------------------
    'Dichiarazione per Win32API 
    Private Enum WTS_INFO_CLASS
        ''' <summary>
        ''' Members take implicit values from 0 upward, so their order must match the Win32
        ''' enumeration passed to WTSQuerySessionInformation; inserting or reordering a member
        ''' shifts every later value.
        ''' </summary>
        WTSInitialProgram
        WTSApplicationName
        WTSWorkingDirectory
        WTSOEMID
        WTSSessionId
        WTSUserName
        WTSWinStationName
        WTSDomainName
        WTSConnectState
        WTSClientBuildNumber
        WTSClientName
        WTSClientDirectory
        WTSClientProductId
        WTSClientHardwareId
        WTSClientAddress
        WTSClientDisplay
    End Enum

    Private Const WTS_CURRENT_SERVER_HANDLE As Integer = -1
    'Function di chiusura per API Win32

    Private Declare Sub WTSFreeMemory Lib "wtsapi32.dll" (ByVal memory As IntPtr)

    'Ottiene il numero della sessione attiva
    Private Declare Auto Function WTSGetActiveConsoleSessionId Lib "kernel32.dll" () As Integer

    'Function che restituisce dettaglio sull'utente in collegamento alla sessione cui è connesso
    Private Declare Auto Function WTSQuerySessionInformation Lib "wtsapi32.dll" (ByVal hServer As Integer, ByVal SessionId As Integer, ByVal InfoClass As WTS_INFO_CLASS, ByRef ppBuffer As IntPtr, ByRef pCount As Integer) As Integer


    'Per la gestione degli eventi 
    Public Event RemoteEvent As NTSEventHandler

    ''' <summary>
    ''' Returns Nothing until Init has run.
    ''' </summary>
    Public ReadOnly Property App() As CLE__APP
        Get
            Return oApp
        End Get
    End Property

    ''' <summary>
    ''' WebDir is assigned before Init so that Init already sees it; no splash label is passed, so
    ''' no progress text is shown.
    ''' </summary>
    Public Function InitWeb(ByVal sParam As String, ByRef Applic As CLE__APP, ByRef strError As String) As Boolean
        Try
            CLN__STD.WebDir = SetWebDirBeforeInit
            Return Init(sParam, Applic, Nothing, strError)
        Catch ex As Exception
            ' oApp may still be Nothing if the failure happened before Init created it, hence the
            ' guard on InfoError.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", If(oApp Is Nothing, "", oApp.InfoError), "", False))
        End Try
    End Function

    ''' <summary>
    ''' Returns False on blocking errors. Warnings such as a database version mismatch, a script
    ''' start failure or the connection test text are appended to strError while the result can
    ''' still be True. Applic receives the new CLE__APP early, so the caller has it even when Init
    ''' fails.
    ''' </summary>
    Public Function Init(ByVal sParam As String, ByRef Applic As CLE__APP, ByRef SplashLabel As CLE__EVNT, ByRef strError As String) As Boolean
        Dim strTmp As String = ""
        Dim strTmp2 As String = ""
        Dim nRet As Integer = 0
        Dim nTmp As Integer = 0
        Dim strUid As String = ""
        Dim strPwd As String = ""
        Dim nErrAct As Short = 0
        Try
            ' Global exception handlers are attached only for the desktop program, not for Bis or
            ' the web app.
            If Not (CLN__STD.IsBis() Or CLN__STD.IsWebApp()) Then
                AddHandler System.Windows.Forms.Application.ThreadException, AddressOf UIThreadException
                AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException
            End If

            ' Widens two-digit years in the short date pattern, for example "dd/MM/yy" becomes
            ' "dd/MM/yyyy". A new CultureInfo is built from the culture name because the current
            ' one may be read-only.
            Dim strShortDate As String = Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
            If strShortDate.IndexOf("yyyy") = -1 Then
                strShortDate = strShortDate.Replace("yy", "yyyy")
                Dim ciTmp As New CultureInfo(Thread.CurrentThread.CurrentCulture.Name)
                ciTmp.DateTimeFormat.ShortDatePattern = strShortDate
                Thread.CurrentThread.CurrentCulture = ciTmp
            End If

            If Not (CLN__STD.IOS Or CLN__STD.ANDROID) Then
                CLN__STD.Application_StartupPath = System.Windows.Forms.Application.StartupPath
            End If

            ' Failure to construct CLE__APP is rethrown with advice on fixing the regional
            ' settings in the control panel.
            Try
                oApp = New CLE__APP
                oApp.oMenu = Me
            Catch ex As Exception
                Throw New Exception(ex.ToString & vbCrLf & vbCrLf & vbCrLf & "Si consiglia di correggere le impostazioni internazionali del pannello di controllo (ad esempio impostando 'Italiano Svizzera', applicare le modifiche, impostare 'Italiano Italia' e confermare)")
            End Try
            Applic = oApp

            SpezzaParametri(sParam)
            strActKey = oApp.Profilo & "\ActKey"

            oEvnt = SplashLabel
            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Attivazione del framework ..."

            ' An empty or "business" name (any case, ignoring spaces) becomes "Business NET"; any
            ' other value is kept exactly as read.
            strTmp = CLN__STD.GetSettingReg("Business", strActKey, "NomeprocRiv", "Business NET")
            Select Case strTmp.ToLower.Trim
                Case "", "business"
                    strTmp = "Business NET"
            End Select
            oApp.NomeProcedura = strTmp
            strTmp = ""

            ' A batch start needs user, database, program and program parameters; if any of them
            ' is empty, Init stops.
            If oApp.Batch And (oApp.User.Nome = "" Or oApp.Db.Nome = "" Or oApp.AvvioProgramma = "" Or oApp.AvvioProgrammaParametri = "") Then
                strError = oApp.Tr(Me, 128860753934718001, "Errore in avvio batch: non sono presenti tutti i parametri necessari all'avvio.") & vbCrLf & strError
                Return False
            End If

            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Lettura parametri da Reg. di Windows ..."
            If Not GetVarGlobali(strError) Then Return False

            If Not CheckRegionalSettings() Then
                strError = oApp.Tr(Me, 128860753934718002, "Errore leggendo le impostazioni internazionali.") & vbCrLf & strError
                Return False
            End If

            Dim strErrDll As String = ""
            Dim oTmp As Object = Nothing
            ' The data layer is loaded by name from the server and net folders, and every later
            ' oCldMenu call depends on this step.
            If Not CLN__STD.NTSIstanziaDll(oApp.ServerDir, oApp.NetDir, "BE__MENU", "BD__MENU", oTmp, strErrDll, False, "", "") Then
                strError = strError & vbCrLf & oApp.Tr(Me, 127791222108281250, "ERRORE in fase di creazione Dal:" & vbCrLf & "|" & strErrDll & "|")
                Return False
            End If
            oCldMenu = CType(oTmp, CLD__MENU)
            oCldMenu.Init(oApp)

            ' The Friendly profile always calls the web service; other profiles call it with "W"
            ' only on Windows in web mode. A failure aborts Init.
            If oApp.Profilo.ToUpper = "FRIENDLY" Then
                If Not InitFriend_CallWebService(False, "", "", "", "", "", "", "", "", "", "", 0, "", "", "", "", False, False, Nothing, strError) Then Return False
            Else
                If oApp.SO_TYPE = "WIN" AndAlso oApp.SO_TYPE2 = "WEB" Then
                    If Not InitFriend_CallWebService(False, "W", "", "", "", "", "", "", "", "", "", 0, "", "", "", "", False, False, Nothing, strError) Then Return False
                End If
            End If

            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Verifica chiave di attivazione ..."
            ' On a failed key check the web app stops with a generic message and Friendly with
            ' error 7 continues in expired mode. Any other failure returns False. In the expired
            ' case strError is replaced, not appended.
            If Not CheckActKey(oApp.BUSNET_VERSION, 0, oApp.Profilo, strError, nErrAct) Then
                If CLN__STD.IsWebApp() Then
                    strError = oApp.Tr(Me, 128860753934718000, "Errore in convalida chiave di attivazione: Verificare la corretta installazione della chiave di attivazione e provare ad avviare Business NET sul server WEB per ottenere il messaggio dettagliato dell'errore") & vbCrLf & strError
                    Return False
                ElseIf CLN__STD.FRIENDLY And nErrAct = 7 Then
                    strDisdetto = "N"
                    strError = oApp.Tr(Me, 130161294352737637, "ATTENZIONE!" & vbCrLf & "La chiave di attivazione di Friendly è scaduta il '|" & oApp.ActKey.DataScad & "|'" & vbCrLf & "Pertanto NON sarà possibile:" & vbCrLf & " . inserire" & vbCrLf & " . modificare" & vbCrLf & " . eliminare" & vbCrLf & " . elaborare" & vbCrLf & "operazioni con data successiva alla data di scadenza ('|" & oApp.ActKey.DataScad & "|').")
                Else
                    Return False
                End If
            ElseIf CLN__STD.FRIENDLY And nErrAct = 7 Then
                strDisdetto = "N"
                strError = oApp.Tr(Me, 130161298442826331, "ATTENZIONE!" & vbCrLf & "La chiave di attivazione di Friendly è scaduta il '|" & oApp.ActKey.DataScad & "|'" & vbCrLf & "Pertanto NON sarà possibile:" & vbCrLf & " . inserire" & vbCrLf & " . modificare" & vbCrLf & " . eliminare" & vbCrLf & " . elaborare" & vbCrLf & "operazioni con data successiva alla data di scadenza ('|" & oApp.ActKey.DataScad & "|').")
            End If

            ' Without a cancellation, a valid Friendly key is warned about when its expiry is less
            ' than one month away: an expiry twenty days ahead minus one month lies in the past,
            ' so the warning is set.
            If strDisdetto = "S" Then
                strError = oApp.Tr(Me, 130409247778990816, "ATTENZIONE!" & vbCrLf & "Friendly è stato disdetto: dalla data '|" & oApp.ActKey.DataScad & "|'" & vbCrLf & "NON sarà possibile:" & vbCrLf & " . inserire" & vbCrLf & " . modificare" & vbCrLf & " . eliminare" & vbCrLf & " . elaborare" & vbCrLf & "operazioni con data successiva alla data di scadenza ('|" & oApp.ActKey.DataScad & "|').")
            Else
                If CLN__STD.FRIENDLY And nErrAct = 0 And CLN__STD.NTSCDate(oApp.ActKey.DataScad).AddMonths(-1) < DateTime.Now Then
                    strError = oApp.Tr(Me, 130409247755951951, "ATTENZIONE!" & vbCrLf & "La chiave di attivazione di Friendly scadrà il '|" & oApp.ActKey.DataScad & "|'" & vbCrLf & "Pertanto NON sarà possibile:" & vbCrLf & " . inserire" & vbCrLf & " . modificare" & vbCrLf & " . eliminare" & vbCrLf & " . elaborare" & vbCrLf & "operazioni con data successiva alla data di scadenza ('|" & oApp.ActKey.DataScad & "|').")
                End If
            End If

            ' ";UID=" and ";PWD=" need a leading semicolon, so a UID or PWD at the very start of
            ' the string is not found and stays empty. If extraction throws, the values found so
            ' far are kept.
            If oApp.DbAp.Tipo = "SQLServer" Then
                Try
                    ' Each value is cut from just after its key up to the next ";". With
                    ' "SERVER=srv1;UID=sa;PWD=x;" this gives ServerDB "srv1", strUid "sa" and
                    ' strPwd "x". The key is searched in upper case but cut from the original
                    ' string, so the values keep their case. A value with no closing ";" runs to
                    ' the end of the string, and a missing key gives an empty value.
                    strUid = EstraiValoreConn(oApp.DbAp.Connect, ";UID=")
                    strPwd = EstraiValoreConn(oApp.DbAp.Connect, ";PWD=")
                    oApp.DbAp.ServerDB = EstraiValoreConn(oApp.DbAp.Connect, "SERVER=")
                Catch ex As Exception
                End Try
                ' With a trusted connection, "*" replaces user and password and integrated
                ' security is flagged, whatever UID/PWD the string contained.
                If oApp.DbAp.Connect.ToUpper.IndexOf("TRUSTED_CONNECTION") > -1 Then
                    strUid = "*"
                    strPwd = "*"
                    oApp.DbAp.IntegrSec = True
                End If
                oApp.DbAp.NomeUt = strUid
                oApp.DbAp.PwdUt = strPwd
            Else
                oApp.DbAp.NomeUt = ""
                oApp.DbAp.PwdUt = ""
                oApp.DbAp.IntegrSec = False
            End If

            ' The Friendly profile and the FRIENDLY build must go together, in both directions.
            If (oApp.Profilo.ToUpper = "FRIENDLY") <> CLN__STD.FRIENDLY Then
                strError = strError & vbCrLf & oApp.Tr(Me, 130238123717795241, "Il profilo denominato 'Friendly' può essere utilizzato solo con FRIENDLY.EXE")
                Return False
            End If

            If Not (CLN__STD.IOS Or CLN__STD.ANDROID) Then
                Try
                    ' A script failure is only recorded as a warning; Init goes on without
                    ' oScriptMenu.
                    oApp.MakeScript(oApp.ServerDir & CLN__STD.strSep & "Script" & CLN__STD.strSep & "BE__MENU.NTS", "BE__MENUVBS", oScriptMenu, "")
                Catch ex As Exception
                    strError = strError & vbCrLf & oApp.Tr(Me, 127791222108125000, "BE__MENU->Init: Errore in fase di avvio Script contenuto in BN__MENU.NTS: " & vbCrLf & "|" & ex.ToString & "|")
                End Try
            End If

            If oApp.DbAp.Tipo = "SQLServer" Then strError = strError & TestConnessioneDb(True)

            ' The main form's name must contain FRMBUSNET exactly when the build is not FRIENDLY;
            ' the check is skipped when no form has been assigned.
            If Not frmBusnet Is Nothing Then
                If frmBusnet.name.ToUpper.Contains("FRMBUSNET") = True And CLN__STD.FRIENDLY Then
                    strError = strError & vbCrLf & oApp.Tr(Me, 130238130058314504, "ERRORE: Chiave di attivazione non utilizzabile con questo software")
                    Return False
                End If
                If frmBusnet.name.ToUpper.Contains("FRMBUSNET") = False And Not CLN__STD.FRIENDLY Then
                    strError = strError & vbCrLf & oApp.Tr(Me, 130238130058314505, "ERRORE: Chiave di attivazione non utilizzabile con questo software")
                    Return False
                End If
            End If

            If (strDescrTabe = "") = CLN__STD.FRIENDLY Then
                strError = strError & vbCrLf & oApp.Tr(Me, 130409247879943961, "ERRORE: Archivi procedura non utilizzabile con questo software")
                Return False
            End If

            If Not oCldMenu.IsDbValid(True) Then
                strError = strError & vbCrLf & oApp.Tr(Me, 128957550262084041, "ERRORE: il database degli archivi procedura non è un database che contiene la stessa struttura del modello ARCPROC")
                Return False
            End If

            If oApp.DbAp.Tipo = "SQLServer" Then
                oApp.DbAp.SQLServerVersion = oCldMenu.GetSQLServerVersion(True)
                ' The major version is the text before the first dot: "10.50.1600" gives 10 and
                ' passes, while "8.00.2039" gives 8 and stops Init because it is below 9.
                If CLN__STD.NTSCInt(oApp.DbAp.SQLServerVersion.Substring(0, oApp.DbAp.SQLServerVersion.IndexOf("."))) < 9 Then
                    strError = strError & vbCrLf & oApp.Tr(Me, 130537752413854836, "ATTENZIONE: |" & oApp.NomeProcedura & "| può operare solo con database SQL Server di versione 2005 o superiore.")
                    Return False
                End If
            End If

            ' A database version different from the program's expected one is only warned about
            ' and does not stop Init.
            If oCldMenu.GetVerDB(True) <> oApp.BUSNET_VERSIONDB Then
                strError = strError & vbCrLf & oApp.Tr(Me, 128351351560046000, "ATTENZIONE: Database degli archivi procedura non è di versione |" & oApp.BUSNET_VERSIONDB.ToString & "|. E' consigliato non proseguire.")
            End If

            If Not CLN__STD.IsWebApp() Then oApp.DBKeepAlive = False

            If Not RiempiDalConf(strError) Then Return False

            strTmp = oApp.Db.Nome
            If oApp.User.Nome <> "" Then
                Dim strNomeOperatore As String = ""
                ' Result codes 0, 1, 2 and 9 are accepted and the user name is replaced by the
                ' operator name returned. Any other code clears user and database settings and
                ' closes an open database, except in Bis.
                nRet = oCldMenu.CheckOperatore(oApp.User.Nome, oApp.User.Pwd, strTmp, strTmp2, nTmp, oApp.Db.NomeUt, oApp.Db.PwdUt, oApp.User.CodGruppo, strNomeOperatore)
                If nRet <> 0 And nRet <> 1 And nRet <> 2 And nRet <> 9 Then
                    If Not CLN__STD.IsBis() Then
                        oApp.User.Nome = ""
                        oApp.User.Pwd = ""
                        oApp.Db.Nome = ""
                        oApp.Db.Connect = ""
                        oApp.Db.Tipo = ""
                        If Not oApp.Db.dbConn Is Nothing Then oCldMenu.ChiudiDB()
                        oApp.User.CodGruppo = 0
                        oApp.User.Gruppo = ""
                        oApp.User.Lingua = 0
                        oApp.User.CodLingua = "it-IT"
                    End If
                Else
                    oApp.User.Nome = strNomeOperatore
                End If
            End If

            ' Runs only after every earlier check has passed.
            oCldMenu.AggiungiTablingIta()

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", "", "", False))
        End Try
    End Function

    Private Function EstraiValoreConn(ByVal strConn As String, ByVal strKey As String) As String
        ' Only the connection string is upper-cased, so the key must be passed in upper case or it
        ' never matches; only its first occurrence is used.
        Dim nPos As Integer = strConn.ToUpper.IndexOf(strKey)
        If nPos = -1 Then Return ""
        Dim strVal As String = strConn.Substring(nPos + strKey.Length)
        If strVal.IndexOf(";") > -1 Then strVal = strVal.Substring(0, strVal.IndexOf(";"))
        Return strVal
    End Function

End Class
