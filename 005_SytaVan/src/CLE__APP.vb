' Holds the application-wide state of one session and routes every user dialog to the right front
' end. Start-up code calls InitVarGlobali, InitParametri, InitDBAzienda, InitActKey and the
' related setters to fill private paths, connection data and the owned CLE__ACTK, CLE__USER,
' CLE__DB, CLE__DBAP and CLE__DBCMB objects, which the read-only properties then hand out.
' CanExecute compares a program's module masks, read by reflection, with the company masks kept in
' oActkey. The message-box and input-box methods share one pattern: they choose a parent window
' handle, then either log in batch mode, poll a web client, delegate to oBusIS or show a Windows
' dialog. TransMsg, Tr and TraduciControlli translate text from .int files in the Script folder
' under ServerDir, and MakeScript builds INT__SCRIPT instances from XML script files.
Imports SytaVan.CLN__STD
Imports System.IO
Imports System.Xml
Imports System.CodeDom.Compiler
Imports System.Reflection
Imports System.Text
Imports SytaVan.CLE__ACTK
Imports System.Windows.Forms
Imports System.Drawing
''' <summary>
''' Marked Serializable, so serializing an instance walks every field not marked NonSerialized; fCPU
''' carries that mark because a StreamWriter is not serializable.
''' </summary>
<Serializable()> _
<System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags)> _
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Deny)> _
Public Class CLE__APP

    Enum DBTIPO
        DBAZI = 0
        DBPRC = 1
    End Enum

    Enum TIPOPROGR
        Winfowm = 0
        WebForm = 1
        Servizio = 2
        Altro = 3 'FORM SENZA GRIGLIE E SENZA MASCHERE
    End Enum

    ''' <summary>
    ''' Working directory set by InitVarGlobali; ErrorLogFile builds the log path under it.
    ''' TraduciMessaggio has a parameter with the same name that hides this field inside that
    ''' method.
    ''' </summary>
    Private strDir As String
    ''' <summary>
    ''' Derived from RptDir in InitVarGlobali. TransMsg, Tr and TraduciControlli look for
    ''' translation files in its Script subfolder, so translation needs InitVarGlobali to have run
    ''' first.
    ''' </summary>
    Private strServerDir As String
    ''' <summary>
    ''' Replaced by the BusNetDir argument of InitVarGlobali; MakeScript loads script DLLs from this
    ''' folder and resolves most of its compiler references here.
    ''' </summary>
    Private strNetDir As String = "c:\biz\test"
    Private strProfilo As String = "Business"
    Private strNomeProcedura As String = "Bus.Net"
    Private strServerName As String = ""
    Private strDesktopDir As String = ""
    Private strRptDir As String = ""
    Private strOfficeDir As String = ""
    'Defaults per il DB Procedura
    Private strPrcExt As String = ""
    Private strPrcDir As String = ""
    Private strPrcPrefix As String = ""
    Private strPrcDataType As String = ""
    'Defaults per il DB Comune
    Private strCmbExt As String = ""
    Private strCmbDir As String = ""
    Private strInstallType As String = "Full"
    Private strCmbDataType As String = ""
    Private strCmbPrefix As String = ""
    'Infomazioni sui Database utilizzati
    Private strCmbAdoProvider As String = ""
    Private strCmbConnect As String = ""
    Private strCmbRdsServerName As String = ""
    Private strPrcAdoProvider As String = ""
    Private strPrcConnect As String = ""
    Private strPrcRdsServerName As String = ""
    Private bIntegratedSec As Boolean = False
    Private strAscDir As String = ""
    Private strImgDir As String = ""
    Private strErrorLogFile As String = ""
    'Defaults Comuni
    Private strValuta As String = "EUR"
    Private strFormatPrezziunitari As String = "#,##0.00"
    Private nDecPrezziunitari As Integer = 2
    Private strFormatPrezziValuta As String = "#,##0.00"
    Private nDecPrezziValuta As Integer = 2
    Private strFormatQta As String = "#,##0.000"
    Private strFormatTempi As String = "#,##0.0000"
    Private nDecQuant As Integer = 3
    Private nDecSuTempiDb As Integer = 4
    Private bNdecDaTabvalu As Boolean = True

    ''' <summary>
    ''' When True, the desktop branch of every MsgBox* method shows a standard Windows MessageBox
    ''' through WindowsMessageBoxShow instead of MsgBoxNew; the web, oBusIS and batch routes ignore
    ''' it.
    ''' </summary>
    Public bMsgboxMicrosoft As Boolean = False
    ''' <summary>
    ''' Set to True on entry by every dialog and input-box method, before the batch check, so even a
    ''' message that batch mode only logs raises it; nothing in this class sets it back to False.
    ''' </summary>
    Public StopRunMacro As Boolean = False
    Public bWriteQueryInLogFile As Boolean = False

    '--------------------------------------------------
    Public bNoWriteQueryInLog As Boolean = False
    '--------------------------------------------------
    Public strQueryLogFile As New StringBuilder(250000, 2500000)
    ''' <summary>
    ''' Like strQueryLogFile above, starts with room for 250000 characters and can never grow past
    ''' 2500000; an Append that would exceed the maximum throws ArgumentOutOfRangeException, so the
    ''' buffer has to be emptied before it reaches that size.
    ''' </summary>
    Public strQueryLogFilePrc As New StringBuilder(250000, 2500000)
    ' cancella ultima registraz dietro richiesta
    Public DisableAltF2AltF3 As Boolean = False
    'OLD BNTRMsg 485
    Public bTrMsgOld As Boolean = False
    Public ScriviActlogD As Boolean = False
    Public ScriviActlogE As Boolean = False
    Public ScriviActlog2 As Boolean = False
    Public DisableGRIAGG As Boolean = False
    Public WebSessionID As String = ""
    Public strWebIDMsg As String = ""
    ''' <summary>
    ''' Fetches the client ID from MsgBoxResp on the first read and caches it in strWebIDMsg;
    ''' MyMsgBox uses it as the key both for posting a message and for polling the answer. Setting
    ''' strWebIDMsg back to an empty string makes the next read fetch it again.
    ''' </summary>
    Public ReadOnly Property WebIDMsg() As String
        Get
            If strWebIDMsg = "" Then
                strWebIDMsg = MsgBoxResp.GetClientID.ToString
            End If
            Return strWebIDMsg
        End Get
    End Property
    ''' <summary>
    ''' Rebuilt on each read from the scheme, SBS_IP, a colon, SBS_PORTA and a trailing slash; with
    ''' the field defaults the host part is empty and the port is 0.
    ''' </summary>
    Public ReadOnly Property SBS_WEBURL() As String
        Get
            Return "http://" & SBS_IP & ":" & SBS_PORTA & "/"
        End Get
    End Property
    Public ReadOnly Property BUSNET_VERSION() As Integer
        Get
            Return 21
        End Get
    End Property
    ''' <summary>
    ''' Always equal to BUSNET_VERSION, so changing that number changes both properties.
    ''' </summary>
    Public ReadOnly Property BUSNET_VERSIONDB() As Integer
        Get
            Return BUSNET_VERSION
        End Get
    End Property
    Public ReadOnly Property BUSNET_SERVICERELEASE() As String
        Get
            Return "Ultimate Edition 9 Cu1"
        End Get
    End Property
    Public ReadOnly Property FRIENDLY_SERVICERELEASE() As String
        Get
            Return "Sr9 Cu1"
        End Get
    End Property

    Public DBKeepAlive As Boolean = False

    Public DSShared As New DataSet
    Public DSTableDefaultValue As New DataSet
    Public DTTNvarchar As New DataTable
    ''' <summary>
    ''' Turned off by DBInAgg while an update runs and restored when it ends; strDSShared and
    ''' dtDSSharedDate describe what DSShared currently holds.
    ''' </summary>
    Public bDSShared As Boolean = False
    Public strDSShared As String = "" 'Tabella alla quale si riferisce
    Public dtDSSharedDate As Date 'Data e ora in secondì dell'ultimo aggiornamento
    ''' <summary>
    ''' State for DBInAgg: bDSInAgg tells whether an update is in progress and bDSInAgg1 keeps the
    ''' bDSShared value from before it began.
    ''' </summary>
    Private bDSInAgg As Boolean = False
    Private bDSInAgg1 As Boolean = False
    ''' <summary>
    ''' Toggles update mode, so calls must come in pairs. Example: with bDSShared True, the first
    ''' call saves True, sets bDSShared to False and marks the update; the second call puts True
    ''' back. Any value written to bDSShared between the two calls is lost, because the saved value
    ''' is restored, and an unpaired extra call starts a new update.
    ''' </summary>
    Public Sub DBInAgg()
        If bDSInAgg = False Then
            bDSInAgg1 = bDSShared
            bDSShared = False 'quando in aggiornamento non uso DS
            bDSInAgg = True
        Else
            bDSShared = bDSInAgg1
            bDSInAgg = False
        End If
    End Sub

    'Campi aggiunti e globalizzati
    Public bTouchScreen As Boolean = False
    Public bBigChar As Boolean = False
    Public bControlGestVirtualKey As Boolean = False
    Public strInputMode As String = "STD"
    ''' <summary>
    ''' Decides whether the object's program may run by reading six Int32 mask properties through
    ''' reflection and comparing them with the company masks in oActkey. A type with no Int32 Moduli
    ''' property is allowed outright. The masks read come back through the ByRef parameters, and
    ''' strError gets a translated reason whenever the result is False.
    ''' </summary>
    Public Function CanExecute(ByVal obj As Object, ByVal strPrgName As String, ByRef strError As String, Optional ByRef lModuli As Integer = 0, Optional ByRef lModuliExt As Integer = 0, Optional ByRef lModuliSup As Integer = 0, Optional ByRef lModuliSupExt As Integer = 0, Optional ByRef lModuliPtn As Integer = 0, Optional ByRef lModuliPtnExt As Integer = 0) As Boolean
        Dim typ As Type = obj.GetType

        ' GetProperty with a return type searches the public properties and gives Nothing when
        ' none of that name has type Int32, so a Moduli declared with another type counts as
        ' absent and skips every check below.
        Dim pModuliInfo As PropertyInfo = typ.GetProperty("Moduli", GetType(System.Int32))
        Dim pModuliExtInfo As PropertyInfo = typ.GetProperty("ModuliExt", GetType(System.Int32))

        Dim pModuliSupInfo As PropertyInfo = typ.GetProperty("ModuliSup", GetType(System.Int32))
        Dim pModuliSupExtInfo As PropertyInfo = typ.GetProperty("ModuliSupExt", GetType(System.Int32))

        Dim pModuliPtnInfo As PropertyInfo = typ.GetProperty("ModuliPtn", GetType(System.Int32))
        Dim pModuliPtnExtInfo As PropertyInfo = typ.GetProperty("ModuliPtnExt", GetType(System.Int32))

        ' An empty program name falls back to the full type name, which then appears in the error
        ' messages.
        If strPrgName = "" Then strPrgName = typ.ToString
        strError = ""

        If Not pModuliInfo Is Nothing Then
            ' Each mask property must be declared on a class whose full name starts with
            ' SytaVan.FRM, SytaVan.CLE or SytaVan.CLD, or on SytaVan.fmGriFind. A single property
            ' declared anywhere else refuses the program.
            If Not (ControlloClasseEreditata(pModuliInfo.DeclaringType.FullName) AndAlso _
               ControlloClasseEreditata(pModuliExtInfo.DeclaringType.FullName) AndAlso _
               ControlloClasseEreditata(pModuliSupInfo.DeclaringType.FullName) AndAlso _
               ControlloClasseEreditata(pModuliSupExtInfo.DeclaringType.FullName) AndAlso _
               ControlloClasseEreditata(pModuliPtnInfo.DeclaringType.FullName) AndAlso _
               ControlloClasseEreditata(pModuliPtnExtInfo.DeclaringType.FullName)) Then
                strError = TransMsg("BN__CHILD", 130147705396093750, "Nel child '|" & strPrgName & "|' una delle proprietà 'Moduli', 'ModuliExt', ecc... è stata ereditata." & vbNewLine & "Per nessun motivo è possibile ereditare tali proprietà." & vbNewLine & "Il programma verrà chiuso.")
                'SolvedBug(25750) NON DEVE PASSARE QUESTO SE E' UN FORM, XKE DEVI SEMPRE METTERE I TUOI MODULI
                Return False

            End If
            ' Any exception raised while reading a property value is reported as undeclared
            ' properties and the program is refused.
            Try
                lModuli = pModuliInfo.GetValue(obj, Nothing)
                lModuliExt = pModuliExtInfo.GetValue(obj, Nothing)

                lModuliSup = pModuliSupInfo.GetValue(obj, Nothing)
                lModuliSupExt = pModuliSupExtInfo.GetValue(obj, Nothing)

                lModuliPtn = pModuliPtnInfo.GetValue(obj, Nothing)
                lModuliPtnExt = pModuliPtnExtInfo.GetValue(obj, Nothing)
            Catch Ex As Exception
                strError = TransMsg("BN__CHILD", 127947705396093750, "Nel child '|" & strPrgName & "|' le property 'Moduli' e 'ModuliExt' non sono state dichiarate. Il child verrà chiuso.")
                Return False
            End Try

            ' If any one of the six masks equals &H3FFFFFFF, the purchase test below is skipped
            ' and the method returns True.
            If lModuli <> &H3FFFFFFF AndAlso _
            lModuliExt <> &H3FFFFFFF AndAlso _
            lModuliSup <> &H3FFFFFFF AndAlso _
            lModuliSupExt <> &H3FFFFFFF AndAlso _
            lModuliPtn <> &H3FFFFFFF AndAlso _
            lModuliPtnExt <> &H3FFFFFFF Then

                ' Each test is a bitwise And of a company mask with the matching program mask, and
                ' a nonzero result counts as True, so one shared bit in any of the six pairs is
                ' enough. Example: ModuliAzienda 6 and lModuli 4 give 4, so the program runs;
                ' lModuli 1 gives 0 and the next pair is tried. A program whose six masks are all
                ' zero is refused.
                If oActkey.ModuliAzienda And lModuli Then
                Else
                    If oActkey.ModuliExtAzienda And lModuliExt Then
                    Else
                        If oActkey.ModuliSupAzienda And lModuliSup Then
                        Else
                            If oActkey.ModuliSupExtAzienda And lModuliSupExt Then
                            Else
                                If oActkey.ModuliPtnAzienda And lModuliPtn Then
                                Else
                                    If oActkey.ModuliPtnExtAzienda And lModuliPtnExt Then

                                    Else
                                        strError = TransMsg("BN__CHILD", 127947720494218750, "Il programma '|" & strPrgName & "|' non è eseguibile in quanto non fa parte di almeno uno dei moduli acquistati")
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached when the type has no Int32 Moduli property, when the &H3FFFFFFF value skipped
        ' the test, or when some pair of masks overlapped.
        Return True
    End Function

    ''' <summary>
    ''' The three prefixes are matched ignoring case under the current culture, so any full name
    ''' beginning with those letters passes, while the fmGriFind name must match exactly, case
    ''' included.
    ''' </summary>
    Private Function ControlloClasseEreditata(ByVal strNomeClasse As String) As Boolean
        If strNomeClasse.StartsWith("SytaVan.FRM", StringComparison.CurrentCultureIgnoreCase) OrElse strNomeClasse.StartsWith("SytaVan.CLE", StringComparison.CurrentCultureIgnoreCase) OrElse strNomeClasse.StartsWith("SytaVan.CLD", StringComparison.CurrentCultureIgnoreCase) OrElse strNomeClasse = "SytaVan.fmGriFind" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Setting a mode sets the three touch and big-character flags together. The value is
    ''' upper-cased first, so touch is stored as TOUCH; any unknown value, including an empty
    ''' string, resets everything to STD, and Nothing throws on ToUpper. IPAD is the only mode that
    ''' turns on bControlGestVirtualKey.
    ''' </summary>
    Public Property InputMode() As String
        Get
            Return strInputMode
        End Get
        Set(ByVal Value As String)
            Select Case Value.ToUpper
                Case "IPAD"
                    bTouchScreen = True
                    bBigChar = True
                    bControlGestVirtualKey = True
                    strInputMode = "IPAD"
                Case "BIGCHAR"
                    bTouchScreen = False
                    bBigChar = True
                    bControlGestVirtualKey = False
                    strInputMode = "BIGCHAR"
                Case "BIGCHAR2"
                    bTouchScreen = False
                    bBigChar = True
                    bControlGestVirtualKey = False
                    strInputMode = "BIGCHAR2"
                Case "TOUCHBIGCHAR"
                    bTouchScreen = True
                    bBigChar = True
                    bControlGestVirtualKey = False
                    strInputMode = "TOUCHBIGCHAR"
                Case "TOUCH"
                    bTouchScreen = True
                    bBigChar = False
                    bControlGestVirtualKey = False
                    strInputMode = "TOUCH"
                Case Else
                    bTouchScreen = False
                    bBigChar = False
                    bControlGestVirtualKey = False
                    strInputMode = "STD"
            End Select


        End Set
    End Property
    ''' <summary>
    ''' Stored as given with no range check, so zero or negative factors are accepted.
    ''' </summary>
    Private dBigCharResizeFactor As Decimal = 1
    Public Property BigCharResizeFactor() As Decimal
        Get
            Return dBigCharResizeFactor
        End Get
        Set(ByVal Value As Decimal)
            dBigCharResizeFactor = Value
        End Set
    End Property

    Public NTSClipboard As String = ""
    Public bGPVDisconnesso As Boolean = False
    Public bSuonoMsgBox As Boolean = False

    ''' <summary>
    ''' Window handles used for dialog parenting: each dialog method (input boxes only outside batch
    ''' mode) copies hWndFormLoad into hWndFormParentMsgBox when it is nonzero and otherwise
    ''' hWndFormActive.
    ''' </summary>
    Public hWndFormLoad As IntPtr = 0
    Public hWndFormActive As IntPtr = 0
    Public hWndFormActivePrec As IntPtr = 0
    Public hWndFormParentMsgBox As IntPtr = 0
    ''' <summary>
    ''' True only while a dialog or input-box method runs; each sets it on entry and clears it in
    ''' its Finally block, so it falls back to False even when the dialog throws, and a nested
    ''' dialog clears it as soon as the inner one ends.
    ''' </summary>
    Public bInShowMsgBox As Boolean = False

    ''' <summary>
    ''' Nothing until a caller assigns a writer; excluded from serialization together with whatever
    ''' file it holds open.
    ''' </summary>
    <NonSerialized()> _
    Public fCPU As StreamWriter = Nothing

    ''' <summary>
    ''' Stores the start-up paths and connection settings, derives ServerDir and ImgDir from RptDir,
    ''' and fills the procedure and common database objects. It must run before any translation,
    ''' which reads from ServerDir, and before MakeScript, which reads from NetDir.
    ''' </summary>
    Public Sub InitVarGlobali(ByVal Dir As String, _
                           ByVal Profilo As String, _
                           ByVal ServerName As String, _
                           ByVal RptDir As String, _
                           ByVal OfficeDir As String, _
                           ByVal PrcConnect As String, _
                           ByVal PrcExt As String, _
                           ByVal PrcDir As String, _
                           ByVal PrcDataType As String, _
                           ByVal PrcPrefix As String, _
                           ByVal PrcSubDataType As String, _
                           ByVal CmbConnect As String, _
                           ByVal CmbExt As String, _
                           ByVal CmbDir As String, _
                           ByVal CmbDataType As String, _
                           ByVal CmbPrefix As String, _
                           ByVal CmbSubDataType As String, _
                           ByVal CmbAdoProvider As String, _
                           ByVal CmbAdoConnect As String, _
                           ByVal CmbRdsServerName As String, _
                           ByVal PrcAdoProvider As String, _
                           ByVal PrcAdoConnect As String, _
                           ByVal PrcRdsServerName As String, _
                           ByVal IntegratedSec As Boolean, _
                           ByVal AscDir As String, _
                           ByVal ImgDir As String, _
                           ByVal BusNetDir As String, _
                           ByVal PrcName As String)

        Dim nStart As Integer = 0
        strDir = Dir

        strNetDir = BusNetDir

        strProfilo = Profilo
        ' NomeProcedura reads this same field, so this assignment leaves the procedure name as it
        ' was; PrcName instead becomes the name of oDbAp below.
        strNomeProcedura = NomeProcedura
        strServerName = ServerName
        strRptDir = RptDir

        ' ServerDir is RptDir without its last folder. The scan starts one character before the
        ' end, so a trailing separator is ignored, and walks back to the previous strSep. Example:
        ' for a 20-character RptDir whose last separator sits at index 12, ServerDir is the first
        ' 13 characters, separator included. When the scan stops at index 3 or lower, the last
        ' three characters are cut instead. RptDir needs at least three characters for these
        ' indexes.
        nStart = strRptDir.Length - 2
        Do While Not strRptDir(nStart) = CLN__STD.strSep
            nStart -= 1
            If nStart = 0 Then Exit Do
        Loop
        'serverdir = RptDir tolto lultimo livello
        If nStart > 3 Then 'Per condivisione rete su un'altra macchina
            strServerDir = strRptDir.Substring(0, nStart + 1)
        Else
            'serverdir = RptDir tolto lultimo livello
            strServerDir = strRptDir.Substring(0, strRptDir.Length - 3)
        End If
        strOfficeDir = OfficeDir
        strPrcExt = PrcExt
        strPrcDir = PrcDir
        strPrcPrefix = PrcPrefix
        strCmbExt = CmbExt
        strCmbDir = CmbDir
        strCmbDataType = CmbDataType
        strCmbPrefix = CmbPrefix
        strCmbAdoProvider = CmbAdoProvider
        strCmbConnect = CmbConnect
        strCmbRdsServerName = CmbRdsServerName
        strPrcAdoProvider = PrcAdoProvider
        strPrcConnect = PrcConnect
        strPrcRdsServerName = PrcRdsServerName
        bIntegratedSec = IntegratedSec
        strAscDir = AscDir
        ' ImgDir is built from RptDir, not from the ImgDir argument: the last three characters are
        ' cut and Images is appended, so an RptDir ending in a separator and a three-letter folder
        ' gives a sibling folder named Images.
        strImgDir = strRptDir.Substring(0, strRptDir.Length - 3) + "Images" 'nuovo
        'Inizzializzazione variabili DB Procedura
        With oDbAp
            .Nome = PrcName
            .Connect = PrcAdoConnect
            ' SQLServer7 is stored as SQLServer, the same mapping InitDBAzienda applies to the
            ' company database; other procedure types, and the common database type below, are
            ' stored as given.
            If PrcSubDataType = "SQLServer7" Then .Tipo = "SQLServer" Else .Tipo = PrcSubDataType
        End With
        'Inizzializzazione variabili DB Comune
        With oDbCmb
            .Connect = CmbAdoConnect
            .Tipo = CmbSubDataType
        End With


    End Sub
    ''' <summary>
    ''' Keeps a copy of the table in oDbAp and then empties the caller's table, so the caller must
    ''' not count on its rows after the call.
    ''' </summary>
    Public Function SetPrcDalConf(ByRef dttIn As DataTable) As Boolean
        oDbAp.dttDalconf = dttIn.Copy
        dttIn.Clear()
    End Function
    ''' <summary>
    ''' Same copy-then-clear pattern as SetPrcDalConf, with the copy stored in oDb.
    ''' </summary>
    Public Function SetOrderTblAzienda(ByRef dttIn As DataTable) As Boolean
        oDb.dttOrderTbl = dttIn.Copy
        dttIn.Clear()
    End Function

    Public Property InstallType() As String
        Get
            Return strInstallType
        End Get
        Set(ByVal Value As String)
            strInstallType = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores login and start-up options. It overwrites the profile that InitVarGlobali set, so
    ''' whichever of the two runs last decides Profilo.
    ''' </summary>
    Public Sub InitParametri(ByVal Utente As String, _
                             ByVal Password As String, _
                             ByVal Database As String, _
                             ByVal ProfiloPred As String, _
                             ByVal ProgrammaAvvio As String, _
                             ByVal AvvioRestrict As Boolean, _
                             ByVal ParametriProgrammaAvvio As String, _
                             ByVal AvvioBatch As Boolean)
        oUser.Nome = Utente
        oUser.Pwd = Password
        oDb.Nome = Database
        strProfilo = ProfiloPred
        strProgrammaAvvio = ProgrammaAvvio
        bRestrict = AvvioRestrict
        bBatch = AvvioBatch
        strParamPerProgrammaAvvio = ParametriProgrammaAvvio
    End Sub

    ''' <summary>
    ''' Configures oDb, the company database whose name and current company also form the key of the
    ''' GDPR entries at the end of the class.
    ''' </summary>
    Public Sub InitDBAzienda(ByVal NomeDatabase As String, _
                             ByVal TipoDatabase As String, _
                             ByVal StringaConnessione As String, _
                             ByVal NomeServer As String, _
                             ByVal NomeUtente As String, _
                             ByVal PwdUtente As String, _
                             ByVal IntegrateSeccurity As Boolean)

        oDb.Nome = NomeDatabase
        If TipoDatabase = "SQLServer7" Then oDb.Tipo = "SQLServer" Else oDb.Tipo = TipoDatabase
        oDb.Connect = StringaConnessione
        oDb.ServerDB = NomeServer
        ' An empty user name keeps the user and password already in oDb, so a later call with
        ' integrated security does not clear earlier credentials.
        If NomeUtente <> "" Then
            oDb.NomeUt = NomeUtente
            oDb.PwdUt = PwdUtente
        End If
        oDb.IntegrSec = IntegrateSeccurity
    End Sub

    Public Sub SetDittaCorrente(ByVal strDitta As String)
        oDb.Ditta = strDitta
    End Sub
    ''' <summary>
    ''' Checks the four decimal counts, stores them and rebuilds three of the display formats from
    ''' them.
    ''' </summary>
    Public Sub SetNumeroDecimali(ByVal nDecPrzUn As Integer, ByVal nDecPrzUnVal As Integer, ByVal nDecquantità As Integer, ByVal nDecSuTempiDiba As Integer)
        ' Negative counts fall back to 2, 2 and 3; for the times count zero also falls back, to 4.
        If nDecPrzUnVal < 0 Then nDecPrzUnVal = 2
        If nDecPrzUn < 0 Then nDecPrzUn = 2
        If nDecquantità < 0 Then nDecquantità = 3
        If nDecSuTempiDiba <= 0 Then nDecSuTempiDiba = 4
        ' Unless oGvar lifts the limit, an over-limit count is reset to its default rather than
        ' capped: 6 price decimals become 2, not 4, 6 quantity decimals become 3, and 9 or more
        ' time decimals become 4.
        If Not oGvar.bIgnoraLimiteNumeroMassimoDecimali Then
            If nDecPrzUn > 4 Then nDecPrzUn = 2
            If nDecPrzUnVal > 4 Then nDecPrzUnVal = 2
            If nDecquantità > 5 Then nDecquantità = 3
            If nDecSuTempiDiba >= 9 Then nDecSuTempiDiba = 4
        End If
        nDecPrezziunitari = nDecPrzUn
        nDecPrezziValuta = nDecPrzUnVal
        nDecQuant = nDecquantità
        nDecSuTempiDb = nDecSuTempiDiba

        ' Each format is #,##0. followed by one zero per decimal, with a trailing dot trimmed: 3
        ' gives #,##0.000 and 0 gives #,##0. The times format is not rebuilt here, so FormatTempi
        ' keeps its initial pattern while NDecSuTempiDiba returns the new count.
        strFormatQta = ("#,##0." & "".PadLeft(nDecQuant, "0")).TrimEnd(New Char() {"."})
        strFormatPrezziunitari = ("#,##0." & "".PadLeft(nDecPrezziunitari, "0")).TrimEnd(New Char() {"."})
        strFormatPrezziValuta = ("#,##0." & "".PadLeft(nDecPrezziValuta, "0")).TrimEnd(New Char() {"."})
    End Sub

    ''' <summary>
    ''' Passes the key data unchanged to oActkey.InitActKey.
    ''' </summary>
    Public Sub InitActKey(ByVal Release As String, _
                          ByVal NumeroUtenti As Integer, _
                          ByVal Demo As String, _
                          ByVal DataScadenza As String, _
                          ByVal Matricola As Integer, _
                          ByVal ModuliAbilitati As String, _
                          ByVal ModuliAcquistati As Integer, _
                          ByVal ModuliExtAcquistati As Integer, _
                          ByVal ModuliSupAcquistati As Integer, _
                          ByVal ModuliSupExtAcquistati As Integer, _
                          ByVal ModuliPtnAcquistati As Integer, _
                          ByVal ModuliPtnExtAcquistati As Integer)

        oActkey.InitActKey(Release, NumeroUtenti, Demo, DataScadenza, Matricola, ModuliAbilitati, ModuliAcquistati, ModuliExtAcquistati, ModuliSupAcquistati, ModuliSupExtAcquistati, ModuliPtnAcquistati, ModuliPtnExtAcquistati)
    End Sub

    'Public net
    Public Sub InitModuliAziendaDitta(ByVal ModuliAzienda As Integer, _
                         ByVal ModuliExtAzienda As Integer, _
                         ByVal ModuliSupAzienda As Integer, _
                         ByVal ModuliSupExtAzienda As Integer, _
                         ByVal ModuliPtnAzienda As Integer, _
                         ByVal ModuliPtnExtAzienda As Integer)
        ' The company masks set here are the ones CanExecute intersects with each program's masks,
        ' so they must be loaded before programs are checked.
        oActkey.InitModuliAziendaDitta(ModuliAzienda, ModuliExtAzienda, ModuliSupAzienda, ModuliSupExtAzienda, ModuliPtnAzienda, ModuliPtnExtAzienda)
    End Sub

    ''' <summary>
    ''' Computed on each read. In batch mode the name includes the current process ID, so concurrent
    ''' batch runs write separate logs; interactive runs with the same Dir share one file.
    ''' </summary>
    Public ReadOnly Property ErrorLogFile() As String
        Get
            If bBatch Then
                Return strDir + "\BusNetBatch_" + System.Diagnostics.Process.GetCurrentProcess().Id.ToString() + ".log"
            Else
                Return strDir + "\BusNet_error.log"
            End If
        End Get
    End Property
    Public strProgrammaAvvio As String = ""
    ''' <summary>
    ''' Also serves as the caption of every desktop dialog in this class and as the value of MSGTTL.
    ''' </summary>
    Public Property NomeProcedura() As String
        Get
            Return strNomeProcedura
        End Get
        Set(ByVal Value As String)
            strNomeProcedura = Value
        End Set
    End Property

    'Proprietà Read-Only utili

    Public ReadOnly Property Dir() As String
        Get
            Return strDir
        End Get
    End Property

    Public ReadOnly Property NetDir() As String
        Get
            Return strNetDir
        End Get
    End Property

    Public ReadOnly Property ServerDir() As String
        Get
            Return strServerDir
        End Get
    End Property

    Public ReadOnly Property RptDir() As String
        Get
            Return strRptDir
        End Get
    End Property

    Public ReadOnly Property OfficeDir() As String
        Get
            Return strOfficeDir
        End Get
    End Property

    Public ReadOnly Property CmbDir() As String
        Get
            Return strCmbDir
        End Get
    End Property

    Public ReadOnly Property AscDir() As String
        Get
            Return strAscDir
        End Get
    End Property

    Public ReadOnly Property ImgDir() As String
        Get
            Return strImgDir
        End Get
    End Property
    Public Property DesktopDir() As String
        Get
            Return strDesktopDir
        End Get
        Set(ByVal Value As String)
            strDesktopDir = Value
        End Set
    End Property


    'Variabili passate su app da Bus__parms
    Public ReadOnly Property ServerName() As String
        Get
            Return strServerName
        End Get
    End Property

    Public ReadOnly Property Profilo() As String
        Get
            Return strProfilo
        End Get
    End Property

    Public ReadOnly Property PrcExt() As String
        Get
            Return strPrcExt
        End Get
    End Property

    Public ReadOnly Property PrcDir() As String
        Get
            Return strPrcDir
        End Get
    End Property

    Public ReadOnly Property PrcDataType() As String
        Get
            Return strPrcDataType
        End Get
    End Property

    Public ReadOnly Property PrcPrefix() As String
        Get
            Return strPrcPrefix
        End Get
    End Property

    Public ReadOnly Property CmbExt() As String
        Get
            Return strCmbExt
        End Get
    End Property

    Public ReadOnly Property CmbDataType() As String
        Get
            Return strCmbDataType
        End Get
    End Property

    Public ReadOnly Property CmbPrefix() As String
        Get
            Return strCmbPrefix
        End Get
    End Property

    Public ReadOnly Property CmbAdoProvider() As String
        Get
            Return strCmbAdoProvider
        End Get
    End Property

    Public ReadOnly Property CmbConnect() As String
        Get
            Return strCmbConnect
        End Get
    End Property

    Public ReadOnly Property CmbRdsServerName() As String
        Get
            Return strCmbRdsServerName
        End Get
    End Property

    Public ReadOnly Property PrcAdoProvider() As String
        Get
            Return strPrcAdoProvider
        End Get
    End Property

    Public ReadOnly Property PrcConnect() As String
        Get
            Return strPrcConnect
        End Get
    End Property

    Public ReadOnly Property PrcRdsServerName() As String
        Get
            Return strPrcRdsServerName
        End Get
    End Property

    Public ReadOnly Property IntegratedSec() As Boolean
        Get
            Return bIntegratedSec
        End Get
    End Property

    Public ReadOnly Property AvvioRestrict() As Boolean
        Get
            Return bRestrict
        End Get
    End Property
    ''' <summary>
    ''' Writable after start-up; a change takes effect at the next dialog, input box or read of
    ''' ErrorLogFile.
    ''' </summary>
    Public Property Batch() As Boolean
        Get
            Return bBatch
        End Get
        Set(ByVal Value As Boolean)
            bBatch = Value
        End Set
    End Property
    Public ReadOnly Property AvvioProgramma() As String
        Get
            Return strProgrammaAvvio
        End Get
    End Property

    Public ReadOnly Property AvvioProgrammaParametri() As String
        Get
            Return strParamPerProgrammaAvvio
        End Get
    End Property

    Public ReadOnly Property ActKey() As CLE__ACTK
        Get
            Return oActkey
        End Get
    End Property

    Public ReadOnly Property User() As CLE__USER
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return oUser
        End Get
    End Property

    Public ReadOnly Property Db() As CLE__DB
        Get
            Return oDb
        End Get
    End Property

    'Proprietà Read-Only utili
    Public ReadOnly Property DbAp() As CLE__DBAP
        Get
            Return oDbAp
        End Get
    End Property

    Public ReadOnly Property DbCmb() As CLE__DBCMB
        Get
            Return oDbCmb
        End Get
    End Property

    Public ReadOnly Property Ditta() As String
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return oDb.Ditta
        End Get
    End Property

    'proprietà info errore
    Public ReadOnly Property InfoError() As String
        Get
            ' Pipe-separated summary passed to CLN__STD.GestError when exceptions are wrapped:
            ' company database type and server version, its name and release, the procedure
            ' database release, then oActkey.Matricola and oActkey.Utenti.
            Return oDb.Tipo & " " & oDb.SQLServerVersion & "|" & _
                oDb.Nome & " " & oDb.Release & " - " & _
                "Arcproc  " & oDbAp.Release & "|" & oActkey.Matricola & "|" & oActkey.Utenti
        End Get
    End Property

    'formati correnti di visualizzazione numeri letti dalle tabelle variabili (tabvalu)
    Public ReadOnly Property FormatPrzUn() As String
        Get
            Return strFormatPrezziunitari
        End Get
    End Property

    Public ReadOnly Property FormatPrzUnVal() As String
        Get
            Return strFormatPrezziValuta
        End Get
    End Property
    ''' <summary>
    ''' Amount formats are fixed at two decimals and do not follow SetNumeroDecimali, unlike
    ''' FormatPrzUn, FormatPrzUnVal and FormatQta.
    ''' </summary>
    Public ReadOnly Property FormatImporti() As String
        Get
            Return "#,##0.00"
        End Get
    End Property
    Public ReadOnly Property FormatImpVal() As String
        Get
            Return "#,##0.00"
        End Get
    End Property
    Public ReadOnly Property FormatSconti() As String
        Get
            Return "0.00"
        End Get
    End Property
    Public ReadOnly Property FormatQta() As String
        Get
            Return strFormatQta
        End Get
    End Property

    Public ReadOnly Property FormatTempi() As String
        Get
            Return strFormatTempi
        End Get
    End Property

    Public ReadOnly Property NDecQta() As Integer
        Get
            Return nDecQuant
        End Get
    End Property

    Public Property NdecDaTabvalu() As Boolean
        Get
            Return bNdecDaTabvalu
        End Get
        Set(ByVal Value As Boolean)
            bNdecDaTabvalu = Value
        End Set
    End Property
    Public ReadOnly Property NDecImpVal() As Integer
        Get
            Return IMPORTIDECVAL
        End Get
    End Property

    Public ReadOnly Property NDecImporti() As Integer
        Get
            Return IMPORTIDEC
        End Get
    End Property

    Public ReadOnly Property NDecPrzUn() As Integer
        Get
            Return nDecPrezziunitari
        End Get
    End Property

    Public ReadOnly Property NDecPrzUnVal() As Integer
        Get
            Return nDecPrezziValuta
        End Get
    End Property

    Public ReadOnly Property NDecSuTempiDiba() As Integer
        Get
            Return nDecSuTempiDb
        End Get
    End Property

    ''' <summary>
    ''' Same value as NomeProcedura, the caption the desktop dialogs here use.
    ''' </summary>
    Public ReadOnly Property MSGTTL() As String
        Get
            Return NomeProcedura
        End Get
    End Property

    ''' <summary>
    ''' Returns the text for lMsgId in the user's language. An empty language code is first written
    ''' back to the user object as it-IT, a change that persists. With it-IT and Lingua 0 no file is
    ''' read and only the pipe markers are removed; it-IT with a nonzero Lingua still reads a file.
    ''' Otherwise the text comes from the Script folder under ServerDir, through CLN__STD when
    ''' bTrMsgOld is set and through the local TraduciMessaggio otherwise, with strMsg as fallback.
    ''' </summary>
    Public Function TransMsg(ByVal strProgram As String, ByVal lMsgId As Int64, ByVal strMsg As String) As String
        If User.CodLingua.Trim = "" Then User.CodLingua = "it-IT"
        If User.CodLingua = "it-IT" And User.Lingua = 0 Then Return strMsg.Replace("|", "")
        If bTrMsgOld Then
            Return CLN__STD.TraduciMessaggio(strProgram, strServerDir + "\Script\", User.CodLingua, lMsgId, strMsg)
        Else
            Return TraduciMessaggio(strProgram, strServerDir + "\Script\", User.CodLingua, lMsgId, strMsg)
        End If
    End Function


    ''' <summary>
    ''' Same rules as TransMsg, but takes the calling object instead of a program name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Tr(ByRef oChild As Object, ByVal lMsgId As Int64, ByVal strMsg As String) As String
        If User.CodLingua.Trim = "" Then User.CodLingua = "it-IT"
        If User.CodLingua = "it-IT" And User.Lingua = 0 Then Return strMsg.Replace("|", "")
        ' Cuts the assembly name out of the assembly-qualified name, whose parts are type name,
        ' assembly name, version and so on. Example: SytaVan.FRMX, BNX, Version=... yields BNX by
        ' skipping the first comma and its space and stopping at the next comma. Only the CLN__STD
        ' path uses this name; the current path passes the Type itself.
        Dim strNomeChild As String = oChild.GetType.AssemblyQualifiedName
        strNomeChild = strNomeChild.Substring(strNomeChild.IndexOf(",") + 2)
        strNomeChild = strNomeChild.Substring(0, strNomeChild.IndexOf(","))
        If bTrMsgOld Then
            Return CLN__STD.TraduciMessaggio(strNomeChild, strServerDir + "\Script\", User.CodLingua, lMsgId, strMsg)
        Else
            Return TraduciMessaggio(oChild.GetType, strServerDir + "\Script\", User.CodLingua, lMsgId, strMsg)
        End If
    End Function
    
    ''' <summary>
    ''' Writes translated text into a form's properties in place. It returns at once when FRIENDLY
    ''' is set, in old message mode, or for it-IT with Lingua 0, and unlike TransMsg it does not
    ''' default an empty language code. Every exception is swallowed, so a failed translation leaves
    ''' the original captions.
    ''' </summary>
    Public Sub TraduciControlli(ByVal form As System.ComponentModel.Component)
        Try
            'TRADUCO IL FORM
            If FRIENDLY Then Exit Sub
            If bTrMsgOld Then Exit Sub
            If User.CodLingua = "it-IT" And User.Lingua = 0 Then Exit Sub
            LocalizationManager.AssignTranslatedTextToProperties(form, strServerDir + "\Script\", User.CodLingua)
        Catch ex As Exception
        End Try
    End Sub

    Public Function TraduciMessaggio(ByVal strProgram As String, ByVal strDir As String, ByVal strLingua As String, ByVal lMsgId As Int64, ByVal strMsg As String) As String
        ' Builds the file name from directory, program and language: BN__CHILD with en-US gives
        ' BN__CHILD_en-US.int inside strDir, where strDir is the parameter, not the field. On any
        ' exception the untranslated strMsg is returned with its pipe markers still in place,
        ' unlike the it-IT shortcut in TransMsg.
        Dim cFile As String = ""
        Dim strRet As String
        'Leggo il file di traduzione .INT
        cFile = strDir + strProgram + "_" + strLingua + ".int"
        Try
            strRet = LocalizationManager.LoadMessage(cFile, lMsgId.ToString, strMsg)
        Catch ex As Exception
            strRet = strMsg
        End Try
        Return strRet
    End Function
    ''' <summary>
    ''' Same fallback as the overload above, but LoadMessage works out the file from the Type, the
    ''' directory and the language.
    ''' </summary>
    Public Function TraduciMessaggio(ByVal oType As Type, ByVal strDir As String, ByVal strLingua As String, ByVal lMsgId As Int64, ByVal strMsg As String) As String
        Dim strProgram As String = ""
        Dim strRet As String
        Try
            strRet = LocalizationManager.LoadMessage(oType, strDir, strLingua, lMsgId.ToString, strMsg)
        Catch ex As Exception
            strRet = strMsg
        End Try
        Return strRet
    End Function

    'PROPERTIES
    'valuta corrente
    Public Property ValutaCorrente() As String
        Get
            Return strValuta
        End Get
        Set(ByVal Value As String)
            strValuta = Value
        End Set
    End Property

    ''' <summary>
    ''' Checks an Italian tax code. nTipo 1 needs 16 characters, nTipo 2 needs 11 characters and may
    ''' not start with 8 or 9, nTipo 3 accepts either length; any other nTipo skips the length
    ''' checks. Overridable, so a subclass can replace the whole check.
    ''' </summary>
    Public Overridable Function CheckCfpi(ByVal nTipo As Integer, ByVal strCF As String) As Boolean
        'Controllo codice fiscale
        '1=Fisica 2=Giuridica 3 =Generica
        Dim i As Integer
        Dim [cChar] As String
        Dim nChkCFctrl As Integer
        Dim nLetraControllo As Integer
        Dim strLetraControllo As String
        Dim ValoreConversione(27) As Integer
        Try
            If nTipo = 1 And Len(strCF) <> 16 Then Return False
            If nTipo = 2 And Len(strCF) <> 11 Then Return False
            If nTipo = 2 And (Left(strCF, 1) = "8" Or Left(strCF, 1) = "9") Then Return False
            ' nTipo 1, and any type other than 2 whose length is not 11, take the 16-character
            ' check; nTipo 2, and 11-character codes of other types, take the 11-digit check.
            If nTipo = 3 And Len(strCF) <> 16 And Len(strCF) <> 11 Then Return False
            'controllo codice fiscale( 1=Fisica 2=Giuridica 3 =Generica)
            If nTipo = 1 OrElse (nTipo <> 2 AndAlso Len(strCF) <> 11) Then 'Persona fisica

                '20050316 modificato algoritmo di calcolo come da informazioni pervenuteci
                ValoreConversione(1) = 1
                ' Values added for characters in odd positions. Index 1 serves both digit 0 and
                ' letter A, index 2 both 1 and B, and so on, so a digit and the letter at the same
                ' offset add the same amount; index 0 stays 0.
                ValoreConversione(2) = 0
                ValoreConversione(3) = 5
                ValoreConversione(4) = 7
                ValoreConversione(5) = 9
                ValoreConversione(6) = 13
                ValoreConversione(7) = 15
                ValoreConversione(8) = 17
                ValoreConversione(9) = 19
                ValoreConversione(10) = 21 'I
                ValoreConversione(11) = 2
                ValoreConversione(12) = 4
                ValoreConversione(13) = 18
                ValoreConversione(14) = 20 'N
                ValoreConversione(15) = 11
                ValoreConversione(16) = 3
                ValoreConversione(17) = 6
                ValoreConversione(18) = 8
                ValoreConversione(19) = 12
                ValoreConversione(20) = 14
                ValoreConversione(21) = 16
                ValoreConversione(22) = 10
                ValoreConversione(23) = 22
                ValoreConversione(24) = 25
                ValoreConversione(25) = 24
                ValoreConversione(26) = 23
                ' Only the first 15 characters feed the sum; the 16th is the check letter compared
                ' at the end.
                i = 1
                Do While i <= 15
                    [cChar] = Mid(strCF, i, 1)
                    ' Accepted codes run from 48 to 90, digits and upper-case letters plus the few
                    ' symbols between them; lower-case input is rejected, so callers must
                    ' upper-case the code first.
                    If Asc([cChar]) < 48 Or Asc([cChar]) > 90 Then
                        Return False
                    End If
                    ' Even positions add the plain value: a digit its own value and a letter its
                    ' offset from A, so 7 adds 7 and C adds 2.
                    If i Mod 2 = 0 Then
                        If Asc([cChar]) < 64 Then
                            nChkCFctrl += Asc([cChar]) - 48
                        Else
                            nChkCFctrl += Asc([cChar]) - 65
                        End If
                    Else
                        ' Odd positions go through the table: digit 3 uses index 4 and adds 7,
                        ' letter C uses index 3 and adds 5.
                        If Asc([cChar]) < 64 Then
                            nChkCFctrl += ValoreConversione(Asc([cChar]) - 47)
                        Else
                            nChkCFctrl += ValoreConversione(Asc([cChar]) - 64)
                        End If
                    End If
                    i += 1
                Loop
                ' calcolo la lettera di controllo
                ' --------------------------------
                nLetraControllo = nChkCFctrl Mod 26
                ' The check letter is the sum modulo 26 counted from A. Example: a sum of 27
                ' leaves 1, plus 1 gives 2, and Chr(64 + 2) is B; a sum of 52 leaves 0 and gives
                ' A.
                nLetraControllo += 1
                strLetraControllo = Chr(64 + nLetraControllo)
                If Mid(strCF, 16, 1) = strLetraControllo Then
                    Return True
                Else
                    Return False
                End If
            Else 'Ente Giuridico
                ' Table for even positions of the 11-digit code, indexed by digit plus 1: 0 adds
                ' 0, 1 adds 2, 5 adds 1, 9 adds 9.
                ValoreConversione(1) = 0
                ValoreConversione(2) = 2
                ValoreConversione(3) = 4
                ValoreConversione(4) = 6
                ValoreConversione(5) = 8
                ValoreConversione(6) = 1
                ValoreConversione(7) = 3
                ValoreConversione(8) = 5
                ValoreConversione(9) = 7
                ValoreConversione(10) = 9
                i = 1
                ' Sums the first ten digits, odd positions at face value and even positions
                ' through the table; any non-digit rejects the code.
                Do While i <= 10
                    [cChar] = Mid(strCF, i, 1)
                    If Asc([cChar]) < 48 Or Asc([cChar]) > 57 Then Return False
                    If i Mod 2 = 0 Then
                        nChkCFctrl = CLN__STD.NTSCInt(nChkCFctrl + ValoreConversione(CLN__STD.NTSCInt(Val([cChar])) + 1))
                    Else
                        nChkCFctrl = CLN__STD.NTSCInt(nChkCFctrl + Val([cChar]))
                    End If
                    i += 1
                Loop
                ' The expected check digit is the last digit of 100 minus the sum. Example: a sum
                ' of 23 gives 77 and check digit 7; a sum of 30 gives 70 and check digit 0. The
                ' sum is at most 90, so the difference stays positive.
                nChkCFctrl = 100 - nChkCFctrl
                ' calcolo la lettera di controllo
                ' --------------------------------
                nLetraControllo = CLN__STD.NTSCInt(Fix(nChkCFctrl / 10))
                nLetraControllo = nChkCFctrl - nLetraControllo * 10
                If nLetraControllo = Val(Mid(strCF, 11, 1)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as Asc on the empty character Mid returns past the end of a
            ' short code, is rethrown as NTSException carrying the InfoError summary.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Shows a dialog in the web client and blocks until it answers. The message is posted under
    ''' WebIDMsg with the current time; strType selects the kind of dialog and strDefault carries
    ''' the preset value for input prompts.
    ''' </summary>
    Public Function MyMsgBox(ByVal strType As String, ByVal strMsg As String, Optional ByVal strDefault As String = "") As String
        Dim dTimeMessage As DateTime = DateTime.Now
        strMsg = strMsg.Replace("|", "")
        MsgBoxResp.AddMessage(WebIDMsg, dTimeMessage, strType, strMsg, strDefault)
        Dim dTime As DateTime = dTimeMessage
        ' Polls every 250 ms until MsgBoxResp reports a different time for this client, taken as
        ' the sign that an answer arrived, then returns that answer. There is no timeout, so the
        ' calling thread waits as long as the client stays silent.
        While dTimeMessage = dTime
            System.Threading.Thread.Sleep(250)
            dTime = MsgBoxResp.GetTimeMessage(WebIDMsg)
        End While
        Return MsgBoxResp.GetMessage(WebIDMsg)
    End Function


    ''' <summary>
    ''' Reports an error through one of four routes: batch mode only logs, web sessions use MyMsgBox
    ''' with an empty type code, oBusIS handles it when IsBis is true, and otherwise a desktop
    ''' dialog appears. The other MsgBox methods follow the same order and the same state handling.
    ''' </summary>
    Public Sub MsgBoxErr(ByVal strErrore As String)
        StopRunMacro = True
        If bSuonoMsgBox Then Beep()
        Try
            bInShowMsgBox = True
            ' Stored on the instance for the duration of the dialog; WindowsMessageBoxShow
            ' receives it to find the form whose cursor it resets.
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                ' IsWebApp is tested before IsBis, so a web session never reaches oBusIS.
                If IsWebApp() Then
                    MyMsgBox("", strErrore)
                ElseIf IsBis() Then
                    oBusIS.MsgBoxErr(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        oMsgBox.Show(Me, strErrore, 0, NomeProcedura)
                    End If

                End If
            Else
                ' In batch mode nothing is shown; the text is only logged with a prefix naming the
                ' dialog kind, so a batch run never stops for input.
                CLN__STD.WriteMsgBoxToLog("MSGBOX_ERROR: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Sub
    ''' <summary>
    ''' Same routing as MsgBoxErr, with MSG_INFO for the web client and style code 1 for MsgBoxNew.
    ''' Like MsgBoxErr and MsgBoxExclamation it beeps when bSuonoMsgBox is set; the question dialogs
    ''' below never beep.
    ''' </summary>
    Public Sub MsgBoxInfo(ByVal strErrore As String)
        StopRunMacro = True
        If bSuonoMsgBox Then Beep()
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    MyMsgBox("MSG_INFO", strErrore)
                ElseIf IsBis() Then
                    oBusIS.MsgBoxInfo(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        oMsgBox.Show(Me, strErrore, 1, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_INFO: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Sub


    ''' <summary>
    ''' Routes like MsgBoxErr with MSG_EXCLAMATION; the Windows dialog uses the exclamation icon,
    ''' while MsgBoxNew receives style code 1, the same code MsgBoxInfo passes.
    ''' </summary>
    Public Sub MsgBoxExclamation(ByVal strErrore As String)
        StopRunMacro = True
        If bSuonoMsgBox Then Beep()
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    MyMsgBox("MSG_EXCLAMATION", strErrore)
                ElseIf IsBis() Then
                    oBusIS.MsgBoxExclamation(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        oMsgBox.Show(Me, strErrore, 1, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_EXCLAMATION: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Sub
    ''' <summary>
    ''' Yes/No question with Yes as default. From the web client only the exact answer YES counts as
    ''' Yes; anything else, including an empty answer, becomes No.
    ''' </summary>
    Public Function MsgBoxInfoYesNo_DefYes(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_YESNO", strErrore)
                    If strRet = "YES" Then
                        Return DialogResult.Yes
                    Else
                        Return DialogResult.No
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoYesNo_DefYes(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 2, NomeProcedura)
                    End If
                End If
            Else
                ' Batch mode logs the question and leaves the Try without a Return, so the
                ' function yields the default DialogResult.None, which matches neither Yes nor No;
                ' the same holds for every question method below.
                CLN__STD.WriteMsgBoxToLog("MSGBOX_YESNO_DEFYES: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function

    ''' <summary>
    ''' Same as MsgBoxInfoYesNo_DefYes with No as default: MSG_NOYES for the web client, Button2 for
    ''' Windows, style 3 for MsgBoxNew.
    ''' </summary>
    Public Function MsgBoxInfoYesNo_DefNo(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_NOYES", strErrore)
                    If strRet = "YES" Then
                        Return DialogResult.Yes
                    Else
                        Return DialogResult.No
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoYesNo_DefNo(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 3, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_YESNO_DEFNO: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function
    ''' <summary>
    ''' Three-way question with Yes as default. Web answers YES and NO map to Yes and No; any other
    ''' text, including an empty one, maps to Cancel.
    ''' </summary>
    Public Function MsgBoxInfoYesNoCancel_DefYes(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_YESNOCANC", strErrore)
                    If strRet = "YES" Then
                        Return DialogResult.Yes
                    ElseIf strRet = "NO" Then
                        Return DialogResult.No
                    Else
                        Return DialogResult.Cancel
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoYesNoCancel_DefYes(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 4, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_YESNOCANC_DEFYES: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function

    ''' <summary>
    ''' As the method above with No as default: MSG_NOYESCANC, Button2, style 5.
    ''' </summary>
    Public Function MsgBoxInfoYesNoCancel_DefNo(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True

            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_NOYESCANC", strErrore)
                    If strRet = "YES" Then
                        Return DialogResult.Yes
                    ElseIf strRet = "NO" Then
                        Return DialogResult.No
                    Else
                        Return DialogResult.Cancel
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoYesNoCancel_DefNo(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 5, NomeProcedura)
                    End If

                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_YESNOCANC_DEFNO: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function
    ''' <summary>
    ''' Cancel as default: MSG_CANCYESNO, Button3, style 6, with the same web answer mapping.
    ''' </summary>
    Public Function MsgBoxInfoYesNoCancel_DefCancel(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_CANCYESNO", strErrore)
                    If strRet = "YES" Then
                        Return DialogResult.Yes
                    ElseIf strRet = "NO" Then
                        Return DialogResult.No
                    Else
                        Return DialogResult.Cancel
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoYesNoCancel_DefCancel(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 6, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_YESNOCANC_DEFCANCEL: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function

    ''' <summary>
    ''' OK/Cancel with OK as default; only the web answer OK gives OK, anything else is Cancel.
    ''' </summary>
    Public Function MsgBoxInfoOkCancel_DefOk(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True

            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_OKCANC", strErrore)
                    If strRet = "OK" Then
                        Return DialogResult.OK
                    Else
                        Return DialogResult.Cancel
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoOkCancel_DefOk(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 7, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_OKCANC_DEFOK: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function

    ''' <summary>
    ''' Same mapping with Cancel as default: MSG_CANCOK, Button2, style 8.
    ''' </summary>
    Public Function MsgBoxInfoOkCancel_DefCancel(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_CANCOK", strErrore)
                    If strRet = "OK" Then
                        Return DialogResult.OK
                    Else
                        Return DialogResult.Cancel
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoOkCancel_DefCancel(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 8, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_OKCANC_DEFCANCEL: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function
    'retray
    Public Function MsgBoxInfoRetrayCancel_DefRetray(ByVal strErrore As String) As DialogResult
        ' Retry/Cancel with Retry as default. The web client must answer with the literal RETRAY
        ' to get Retry; RETRY or any other text becomes Cancel.
        StopRunMacro = True
        Try
            bInShowMsgBox = True

            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_RETRYCANCEL", strErrore)
                    If strRet = "RETRAY" Then
                        Return DialogResult.Retry
                    Else
                        Return DialogResult.Cancel
                    End If
                ElseIf IsBis() Then

                    Return oBusIS.MsgBoxInfoRetrayCancel_DefRetray(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.RetryCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 9, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_RETRYCANCEL_DEFRETRAY: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function

    ''' <summary>
    ''' Cancel as default: MSG_CANCELRETRY, Button2, style 10; the web answer RETRAY is again the
    ''' only one that gives Retry.
    ''' </summary>
    Public Function MsgBoxInfoRetrayCancel_DefCancel(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_CANCELRETRY", strErrore)
                    If strRet = "RETRAY" Then
                        Return DialogResult.Retry
                    Else
                        Return DialogResult.Cancel
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoRetrayCancel_DefCancel(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.RetryCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 10, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_RETRYCANCEL_DEFRETRAY: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function
    ''' <summary>
    ''' Abort/Retry/Ignore with Abort as default. Web answers ABORT and RETRAY map to Abort and
    ''' Retry; anything else, including an empty answer, is Ignore.
    ''' </summary>
    Public Function MsgBoxInfoAbortRetryIgnore_DefAbort(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True

            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_ABORTIGNORERETRY", strErrore)
                    If strRet = "ABORT" Then
                        Return DialogResult.Abort
                    ElseIf strRet = "RETRAY" Then
                        Return DialogResult.Retry
                    Else
                        Return DialogResult.Ignore
                    End If
                ElseIf IsBis() Then

                    Return oBusIS.MsgBoxInfoAbortRetryIgnore_DefAbort(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 11, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_ABORTRETRYIGNORE_DEFABORT: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function

    ''' <summary>
    ''' Ignore as default: MSG_IGNORERETRAYABORT, Button3, style 12, with the same answer mapping.
    ''' </summary>
    Public Function MsgBoxInfoAbortRetryIgnore_DefIgnore(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True

            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_IGNORERETRAYABORT", strErrore)
                    If strRet = "ABORT" Then
                        Return DialogResult.Abort
                    ElseIf strRet = "RETRAY" Then
                        Return DialogResult.Retry
                    Else
                        Return DialogResult.Ignore
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoAbortRetryIgnore_DefIgnore(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 12, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_ABORTRETRYIGNORE_DEFIGNORE: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function
    ''' <summary>
    ''' Retry as default: MSG_RETRAYIGNOREABORT, Button2, style 13. The mapping is unchanged, so an
    ''' unexpected web answer gives Ignore rather than the default Retry.
    ''' </summary>
    Public Function MsgBoxInfoAbortRetryIgnore_DefRetray(ByVal strErrore As String) As DialogResult
        StopRunMacro = True
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If Not bBatch Then
                If IsWebApp() Then
                    Dim strRet As String = MyMsgBox("MSG_RETRAYIGNOREABORT", strErrore)
                    If strRet = "ABORT" Then
                        Return DialogResult.Abort
                    ElseIf strRet = "RETRAY" Then
                        Return DialogResult.Retry
                    Else
                        Return DialogResult.Ignore
                    End If
                ElseIf IsBis() Then
                    Return oBusIS.MsgBoxInfoAbortRetryIgnore_DefRetray(strErrore)
                Else
                    If bMsgboxMicrosoft Then
                        Return WindowsMessageBoxShow(hWndFormParentMsgBox, strErrore, NomeProcedura, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    Else
                        Dim oMsgBox As New MsgBoxNew
                        Return oMsgBox.Show(Me, strErrore, 13, NomeProcedura)
                    End If
                End If
            Else
                CLN__STD.WriteMsgBoxToLog("MSGBOX_ABORTRETRYIGNORE_DEFRETRY: " & strErrore)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function
    ''' <summary>
    ''' Shows a standard MessageBox while the parent form displays the default cursor, then restores
    ''' that form's previous cursor. The handle is used only to find the form, not as the dialog's
    ''' owner. Control.FromHandle returns Nothing for a zero handle or one that belongs to no
    ''' managed control, and the cursor is then left alone. Failures are wrapped through GestError.
    ''' </summary>
    Public Overridable Function WindowsMessageBoxShow(ByRef oHandleForm As IntPtr, ByRef strErrore As String, ByRef strNomeProcedura As String, ByRef oButtonState As MessageBoxButtons, ByRef oIcon As MessageBoxIcon, ByRef oButtonDefault As MessageBoxDefaultButton) As DialogResult
        'try cursor
        Try
            ' The control is held as Object, so its Cursor property is reached through late
            ' binding.
            Dim oControlChild As Object = Control.FromHandle(oHandleForm)
            Dim oCursorOld As Cursor
            Dim oResultDialog As New DialogResult
            If Not oControlChild Is Nothing Then
                oCursorOld = oControlChild.Cursor
                oControlChild.Cursor = Cursors.Default
            End If

            oResultDialog = MessageBox.Show(strErrore, strNomeProcedura, oButtonState, oIcon, oButtonDefault)
            If Not oControlChild Is Nothing Then
                oControlChild.Cursor = oCursorOld
            End If
            Return oResultDialog
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Asks for a line of text. In batch mode the default comes back at once, before any dialog
    ''' state is touched. The web client gets an INPUTBOX request and its reply is returned as text;
    ''' the desktop shows InputBoxNew with type S and no masking.
    ''' </summary>
    Public Function InputBoxNew(ByVal strPrompt As String, Optional ByVal strDefault As String = "") As String
        StopRunMacro = True
        If bBatch Then Return strDefault
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If IsWebApp() Then
                Return MyMsgBox("INPUTBOX", strPrompt, strDefault)
            ElseIf IsBis() Then
                Return oBusIS.InputBoxNew(strPrompt, strDefault)
            Else
                Dim o As New InputBoxNew
                o.oApp = Me
                Return o.Show(strPrompt, NomeProcedura, strDefault, "S", False)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function

    ''' <summary>
    ''' The web client is always sent INPUTPWD, whatever bMask is, while the desktop dialog honours
    ''' bMask.
    ''' </summary>
    Public Function InputBoxNew(ByVal strPrompt As String, ByVal strDefault As String, ByVal bMask As Boolean) As String
        StopRunMacro = True
        If bBatch Then Return strDefault
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If IsWebApp() Then
                Return MyMsgBox("INPUTPWD", strPrompt, strDefault)
            ElseIf IsBis() Then
                Return oBusIS.InputBoxNew(strPrompt, strDefault, bMask)
            Else
                Dim o As New InputBoxNew
                Return o.Show(strPrompt, NomeProcedura, strDefault, "S", bMask)
            End If
        Finally
            bInShowMsgBox = False
        End Try

    End Function
    ''' <summary>
    ''' On the web only the prompt and default are sent, as INPUTPWD, so strTipo and bMask reach
    ''' only the oBusIS and desktop dialogs.
    ''' </summary>
    Public Function InputBoxNew(ByVal strPrompt As String, ByVal strDefault As String, ByVal strTipo As String, ByVal bMask As Boolean) As String
        StopRunMacro = True
        If bBatch Then Return strDefault
        Try
            bInShowMsgBox = True
            hWndFormParentMsgBox = IIf(hWndFormLoad <> 0, hWndFormLoad, hWndFormActive)
            If IsWebApp() Then
                Return MyMsgBox("INPUTPWD", strPrompt, strDefault)
            ElseIf IsBis() Then
                Return oBusIS.InputBoxNew(strPrompt, strDefault, strTipo, bMask)
            Else
                Dim o As New InputBoxNew
                o.oApp = Me
                Return o.Show(strPrompt, NomeProcedura, strDefault, strTipo, bMask)
            End If
        Finally
            bInShowMsgBox = False
        End Try
    End Function
    ''' <summary>
    ''' Produces an INT__SCRIPT for a script, either by loading a prebuilt DLL the script names or
    ''' by compiling its VB source in memory; the text comes from strFileScript when given, else
    ''' from strTestoScript. True with oScript Nothing means nothing was loaded: IOS or ANDROID is
    ''' set, FRIENDLY is set with a file, or there is no input. False means the file is missing or
    ''' unreadable. Every other failure writes AscDir\Script_Error.LOG and throws NTSException.
    ''' </summary>
    Public Function MakeScript(ByVal strFileScript As String, ByVal strNomeClasse As String, ByRef oScript As INT__SCRIPT, Optional ByVal strTestoScript As String = "") As Boolean
        Dim nCnt As Integer
        Dim bUsaDll As Boolean
        Dim strCodice As String = ""
        Dim strScriptCode As String = ""
        Dim strError As String = ""
        Dim strRet As String = ""
        Dim strImports As String = ""
        Dim strAssembly As String = ""
        Dim oReader As XmlTextReader
        Dim ctx As XmlParserContext
        Dim myStreamReader As StreamReader
        Dim oProvider As VBCodeProvider
        Dim oParameters As CompilerParameters
        Dim oResults As CompilerResults
        Dim strFileScriptError As String = ""
        Dim swError As StreamWriter = Nothing

        Try
            Dim myAss As Assembly
            Dim myAssType As Type
            oScript = Nothing


            If IOS Or ANDROID Then Return True

            If FRIENDLY AndAlso strFileScript <> "" Then Return True

            If strFileScript = "" And strTestoScript = "" Then Return True

            If strFileScript <> "" Then
                Try
                    ' A missing or unreadable file returns False rather than throwing, so callers
                    ' must check the result as well as catch exceptions.
                    If Not File.Exists(strFileScript) Then Return False
                    myStreamReader = New StreamReader(strFileScript)
                    strScriptCode = myStreamReader.ReadToEnd.Trim
                    myStreamReader.Close()
                Catch
                    Return False
                End Try
            Else
                strScriptCode = strTestoScript
            End If

            ' The text is read as an XML fragment, so the script needs no single root element;
            ' with XmlResolver set to Nothing no external resources are fetched while reading.
            ctx = New XmlParserContext(Nothing, Nothing, Nothing, XmlSpace.None)
            oReader = New XmlTextReader(strScriptCode, XmlNodeType.Element, ctx)
            oReader.XmlResolver = Nothing
            ' The element names use and reference match in any case, scriptCode only exactly. A
            ' later use element replaces the assembly of an earlier one, and each reference
            ' appends its assembly attribute plus a pipe to the list.
            While oReader.Read
                'Cretto un xmlTextReader proveniente da una Stringa e non da un file
                If oReader.Name.ToLower = "use" Then
                    bUsaDll = True
                    strAssembly = oReader.GetAttribute("assembly")
                End If
                If oReader.Name.ToLower = "reference" Then
                    strImports = strImports & oReader.GetAttribute("assembly") & "|"
                End If
                If oReader.Name = "scriptCode" Then
                    strCodice = oReader.ReadElementString("scriptCode").Trim
                End If
            End While
            oReader.Close()
            ' Drops the trailing pipe, so references a, b and c become a|b|c.
            If strImports.Length > 0 Then strImports = strImports.Substring(0, strImports.Length - 1)
            ' Source code is required unless a DLL is named, and asking for a DLL without naming
            ' its assembly is always an error.
            If strCodice = "" And bUsaDll = False Then Throw New NTSException(Tr(Me, 127791222111875000, "BE__FRWK.MakeScript: nessun Codice trovato nel file di script '|" & strFileScript & "|'"))
            If bUsaDll = True And strAssembly = "" Then Throw New NTSException(Tr(Me, 127791222112031250, "BE__FRWK.MakeScript: nel file di script '|" & strFileScript & "|' è stato impostato di utilizzare una dll senza indicarne il nome"))
            If bUsaDll = True Then

                ' A prebuilt DLL is always loaded from NetDir. The class is looked up as
                ' "SytaVan." plus the name, ignoring case, and the lookup throws if the class is
                ' not found.
                myAss = Assembly.LoadFrom(NetDir + "\" + strAssembly)
                myAssType = myAss.GetType("SytaVan." + strNomeClasse, True, True)
                Try
                    If Not myAssType Is Nothing Then
                        oScript = Activator.CreateInstance(myAssType)
                    Else
                        Throw New NTSException(Tr(Me, 127791222112187500, "BE__FRWK.MakeScript: nella DLL '|" & NetDir & "\" & strAssembly & "|' impostata nel file di script '|" & strFileScript & "|' non è stata trovata la classe '|" & strNomeClasse & "|'"))
                    End If
                Catch ex As Exception
                    Throw New NTSException(Tr(Me, 127791222112343750, "BE__FRWK.MakeScript: Errori in fase di attivazione DLL '|" & NetDir & "\" & strAssembly & "|' contenuta nello script '|" & strFileScript & "|': " & vbNewLine & "|" & ex.Message & "|"))
                End Try
                Return True
            End If

            ' The assembly is compiled into memory only, never written as a file, and carries
            ' debug information.
            oParameters = New CompilerParameters
            oParameters.GenerateInMemory = True
            oParameters.GenerateExecutable = False
            oParameters.IncludeDebugInformation = True
            ' Framework assemblies are added by bare file name for the compiler to locate; the
            ' product assemblies that follow are added by full path under NetDir.
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\mscorlib.dll") = -1 Then oParameters.ReferencedAssemblies.Add("mscorlib.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\system.dll") = -1 Then oParameters.ReferencedAssemblies.Add("system.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\system.windows.forms.dll") = -1 Then oParameters.ReferencedAssemblies.Add("system.windows.forms.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\Microsoft.VisualBasic.dll") = -1 Then oParameters.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\System.Data.dll") = -1 Then oParameters.ReferencedAssemblies.Add("System.Data.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\System.XML.dll") = -1 Then oParameters.ReferencedAssemblies.Add("System.XML.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\System.Drawing.dll") = -1 Then oParameters.ReferencedAssemblies.Add("System.Drawing.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\System.Runtime.Remoting.dll") = -1 Then oParameters.ReferencedAssemblies.Add("System.Runtime.Remoting.dll")


            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BN__STD.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BN__STD.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BE__FRWK.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BE__FRWK.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BE__MENU.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BE__MENU.dll")

            ' Web sessions reference BW__CHIL and every DLL in NetDir matching the file pattern
            ' given here; desktop sessions reference BN__CHIL instead.
            If IsWebApp() Then
                If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BW__CHIL.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BW__CHIL.dll")
                Dim astr() As String = Directory.GetFiles(NetDir, "Gizmox*.dll")
                For nCnt = 0 To astr.Length - 1
                    If oParameters.ReferencedAssemblies.IndexOf(astr(nCnt)) = -1 Then oParameters.ReferencedAssemblies.Add(astr(nCnt))
                Next
            Else
                If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BN__CHIL.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BN__CHIL.dll")
            End If
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BE__CZOO.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BE__CZOO.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BELBMENU.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BELBMENU.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BE__BASN.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BE__BASN.dll")
            If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\BD__BASE.dll") = -1 Then oParameters.ReferencedAssemblies.Add(NetDir + "\BD__BASE.dll")
            ' Of the NetDir DLLs matching this pattern, only those whose upper-cased path contains
            ' V6.2.DLL are referenced.
            Dim astr0() As String = Directory.GetFiles(NetDir, "DevExpress*.dll")
            For nCnt = 0 To astr0.Length - 1
                If astr0(nCnt).ToUpper.IndexOf("V6.2.DLL") > -1 Then
                    If oParameters.ReferencedAssemblies.IndexOf(astr0(nCnt)) = -1 Then oParameters.ReferencedAssemblies.Add(astr0(nCnt))
                End If
            Next nCnt
            ' Each reference listed in the script is taken from NetDir when a file of that name
            ' exists there, otherwise passed by name for the compiler to resolve; names already
            ' present are skipped.
            If strImports.Length > 0 Then
                Dim astr() As String = strImports.Split(New [Char]() {"|"c})
                For nCnt = 0 To astr.Length - 1
                    If File.Exists(NetDir + "\" + astr(nCnt)) Then
                        If oParameters.ReferencedAssemblies.IndexOf(NetDir + "\" + astr(nCnt)) = -1 Then
                            oParameters.ReferencedAssemblies.Add(NetDir + "\" + astr(nCnt))
                        End If
                    Else
                        If oParameters.ReferencedAssemblies.IndexOf(astr(nCnt)) = -1 Then
                            oParameters.ReferencedAssemblies.Add(astr(nCnt))
                        End If
                    End If
                Next nCnt
            End If
            oProvider = New Microsoft.VisualBasic.VBCodeProvider
            oResults = oProvider.CompileAssemblyFromSource(oParameters, strCodice)

            ' Only errors are collected and warnings are ignored; each becomes a line such as
            ' Linea 4 colonna 12: errore followed by the compiler's error number and text.
            For Each oCompErr As CompilerError In oResults.Errors
                If Not oCompErr.IsWarning Then strError = strError & "Linea " & oCompErr.Line.ToString() & " colonna " & oCompErr.Column & ": errore " & oCompErr.ErrorNumber.ToString() & " - " & oCompErr.ErrorText & vbNewLine
            Next
            ' The message thrown points at Script_Error.LOG; the outer Catch is what writes that
            ' file, with strError as its ERROR section.
            If strError.Length > 0 Then
                strFileScriptError = AscDir & "\Script_Error.LOG"
                strRet = vbNewLine & "ATTENZIONE" & vbNewLine & "Il messaggio di errore è stato salvato nel file: " & strFileScriptError
                Throw New NTSException(Tr(Me, 127791222112500000, "BE__FRWK.MakeScript: Errori in fase di compilazione script '|" & strFileScript & "|': " & vbNewLine & "|" & strError & strRet & "|"))
            End If

            ' CompilerResults.Errors also holds warnings, so a script with only warnings passes
            ' the check above yet skips this block, and the method returns True with oScript still
            ' Nothing.
            If oResults.Errors.Count = 0 And Not oResults.CompiledAssembly Is Nothing Then
                ' Unlike the DLL path, the name is used as given, with no "SytaVan." added and
                ' case kept, so it must match the namespace and class declared in the script
                ' exactly.
                Dim obj As Object = oResults.CompiledAssembly.GetType(strNomeClasse)
                Try
                    If Not obj Is Nothing Then
                        oScript = Activator.CreateInstance(obj)
                    Else
                        Throw New NTSException(Tr(Me, 127791222112656250, "BE__FRWK.MakeScript: nel file di script '|" & strFileScript & "|' non è stata trovata la classe '|" & strNomeClasse & "|'"))
                    End If
                Catch ex As Exception
                    Throw New NTSException(Tr(Me, 127791222112812500, "BE__FRWK.MakeScript: Errori in fase di attivazione script '|" & strFileScript & "|': " & vbNewLine & "|" & ex.Message & "|"))
                End Try
            End If
            Return True
        Catch ex1 As Exception
            ' Every failure past the early returns ends here, including DLL loading and class
            ' lookups, and Script_Error.LOG is deleted and rewritten each time. Its ERROR section
            ' holds compiler errors only, so it is empty for other failures; the CODE section
            ' holds the numbered source, which is empty when a DLL was used.
            Try
                If strCodice <> "" Then
                    Dim cCode() As String = strCodice.Replace(vbNewLine, vbNullChar).Split(New Char() {ControlChars.NullChar})
                    Dim sbCode As New StringBuilder
                    For nCnt = 0 To cCode.Length - 1
                        sbCode.AppendLine((nCnt + 1).ToString.PadRight(10) & ": " & cCode(nCnt))
                    Next
                    strCodice = sbCode.ToString

                End If

                strFileScriptError = AscDir & "\Script_Error.LOG"
                If File.Exists(strFileScriptError) Then File.Delete(strFileScriptError)
                swError = New StreamWriter(strFileScriptError, False)
                swError.Write("ERROR:")
                swError.WriteLine()
                swError.WriteLine()
                swError.Write(strError)
                swError.WriteLine()
                swError.WriteLine()
                swError.Write("CODE:")
                swError.WriteLine()
                swError.WriteLine()
                swError.Write(strCodice)
                swError.Flush()
                swError.Close()
                Throw New NTSException(CLN__STD.GestError(ex1, Me, strCodice, InfoError, "", False))
            Catch ex2 As Exception
                Throw New NTSException(CLN__STD.GestError(ex1, Me, strCodice, InfoError, "", False))
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Rebuilt from CmbDir on each read; before InitVarGlobali sets CmbDir it is only \BNImages.
    ''' </summary>
    Public ReadOnly Property ChildImageDir() As String
        Get
            Return strCmbDir + "\BNImages"
        End Get
    End Property
    ''' <summary>
    ''' Stored as Integer and converted to and from TIPOPROGR by TipoProgramma; it starts as
    ''' Winfowm.
    ''' </summary>
    Private nTipoProgr As Integer = CLE__APP.TIPOPROGR.Winfowm
    Public Property TipoProgramma() As TIPOPROGR
        Get
            Return nTipoProgr
        End Get
        Set(ByVal Value As TIPOPROGR)
            nTipoProgr = Value
        End Set
    End Property
    Private bRestrict As Boolean = False
    Public StartUpParams As String = ""
    Private strParamPerProgrammaAvvio As String = ""
    ''' <summary>
    ''' When True, dialogs only log, input boxes return their defaults at once and ErrorLogFile
    ''' names a per-process file; set by InitParametri or through Batch.
    ''' </summary>
    Private bBatch As Boolean = False

    'Menù ed istanza di BusIS utilizzata per MessageBox in Reduce.Web e Spherix.Web
    Public strBatchFile As String = ""
    Public oMenu As Object = Nothing
    ''' <summary>
    ''' oMenu and oBusIS are late-bound; every dialog and input-box method calls oBusIS whenever
    ''' IsBis() is true, so it must be assigned by then or the call throws NullReferenceException.
    ''' </summary>
    Public oBusIS As Object = Nothing

    ''' <summary>
    ''' Each instance owns one of each of these objects, created with it and never reassigned in
    ''' this class; the Init methods fill them and the read-only properties hand out these same
    ''' instances.
    ''' </summary>
    Private oActkey As New CLE__ACTK
    Private oUser As New CLE__USER
    Private oDb As New CLE__DB
    Private oDbAp As New CLE__DBAP
    Private oDbCmb As New CLE__DBCMB
    ''' <summary>
    ''' Public and replaceable; SetNumeroDecimali reads its bIgnoraLimiteNumeroMassimoDecimali flag
    ''' when it decides whether to apply the decimal limits.
    ''' </summary>
    Public oGvar As New CLE__GVAR

    'Dati device Reduce.Web e Spherix.Web
    Public SO_TYPE As String = "WIN"
    Public SO_TYPE2 As String = ""
    Public SO_TYPEVERSION As String = ""
    Public SO_IS_SMARTPHONE As Boolean = False
    Public SO_NAME As String = " "
    Public SO_VERSION As String = ""
    Public SO_IP As String = ""

    ''' <summary>
    ''' SO_DPI starts at 96 and the screen size at 0 by 0 until these fields are assigned.
    ''' </summary>
    Public SO_DPI As Integer = 96
    Public SO_SCREENWIDTH As Integer = 0
    Public SO_SCREENHEIGHT As Integer = 0

    Public SO_PRINTERS As String = ""

    ''' <summary>
    ''' SBS_IP and SBS_PORTA are the two fields SBS_WEBURL is built from.
    ''' </summary>
    Public SBS_VERSION As String = ""
    Public SBS_IP As String = ""
    Public SBS_PORTA As Integer = 0
    Public SBS_SESSION_ID As Integer = 0
    Public SBS_WEBDIR As String = ""
    Public SBS_WEBSOCKETCRYPT As Integer = 0

    'Proprietà generiche per Reduce.Web e Spherix.Web
    Public IS_SbcCurrentSize As New Size
    Public IS_PNFORM_DefaultSize As New Size
    Public IS_BarcodeRead As String = ""

    'Stile applicativo (colori RGB e dimensioni zoom per Reduce.Web)
    Public StyleRgbReadOnly As String = ""
    Public StyleRgbRichiesto As String = ""
    Public StyleRgbCampoCorrente As String = ""
    Public StyleRgbRigaCorrente As String = "72,107,171"
    Public StyleVisButtonZoom As String = "-1"
    Public styleVisAutocomplete As Integer = 0
    Public StyleVisComboList As String = "-1"
    Public Style As String = ""
    Public StyleAutocompleteRecent As String = "N"

    'Gestione moduli GDPR (non confondere mai modulo sottoscritto e modulo GDPR attivo/non attivo)
    Private dicModuloGDPRBaseAttivo As New Dictionary(Of String, String)

    ''' <summary>
    ''' The key is Db.Nome, an underscore and Ditta, so after SetDittaCorrente or a change of
    ''' database a different entry is read, and a key with no entry reads as False.
    ''' </summary>
    Public Property bModuloGDPRBaseAttivo() As Boolean
        Get
            Dim strChiaveDicionaroScadenze As String = Db.Nome & "_" & Ditta
            If dicModuloGDPRBaseAttivo.ContainsKey(strChiaveDicionaroScadenze) Then Return CBool(dicModuloGDPRBaseAttivo.Item(strChiaveDicionaroScadenze))
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Only the first value written for a key is kept and later writes are ignored: setting
            ' True and then False for the same company leaves True. The Boolean is stored as its
            ' string form and CBool turns it back on read.
            Dim strChiaveDicionaroScadenze As String = Db.Nome & "_" & Ditta
            If Not dicModuloGDPRBaseAttivo.ContainsKey(strChiaveDicionaroScadenze) Then dicModuloGDPRBaseAttivo.Add(strChiaveDicionaroScadenze, value)
        End Set
    End Property
End Class
