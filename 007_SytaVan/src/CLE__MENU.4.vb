' Builds parameter arrays for the online-update web service and runs the menu startup sequence.
' The three CallWebService_ builders gather machine, user, licence and registry data into
' positional Object arrays, which a caller passes as params to CallWebService_InviaRichiesta. That
' method tries an external endpoint, then an internal one, then a fixed test endpoint, stopping
' once a result is not Nothing. InitEx drives startup: it calls TestMenuAvviabile to validate the
' operator and database, then sets culture and desktop folder, loads the BELBMENU business object,
' opens the company, starts printing, the menu, live update and a background timer, and finally
' checks whether new connections are refused.
Imports System.Net.NetworkInformation
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO.SearchOption

Partial Public Class CLE__MENU
    Inherits CLE__BASE

#Region "WebService LiveUpdate"
    ''' <summary>
    ''' Reads a key=value text file from the BusAggDir folder in the registry profile and merges two
    ''' of its values, FRAM and DATELHU, with machine and licence data into 13 positional
    ''' parameters. If the file is missing, strError is set and Nothing is returned, so callers must
    ''' test for Nothing before reading the array.
    ''' </summary>
    Public Function CallWebService_LiveUpdate(ByVal nMatricola As Integer, _
                                              ByVal bOpzionali As Boolean, _
                                              ByVal bGravi As Boolean, _
                                              ByRef strError As String) As Object()
        Dim nMatricolaFile As Integer
        Dim arrParams(12) As Object
        Dim strDateLastHU As String
        Dim strFile As String
        Dim strPath As String = ""
        strFile = ""
        strDateLastHU = ""
        Try

            ' BusAggDir defaults to empty, so with no registry value the file is looked up at the
            ' root of the current drive.
            strPath = CLN__STD.GetSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggDir", "")
            ' The FRIENDLY flag decides which of the two server files describes the installation.
            If FRIENDLY Then
                strFile = "\friendlyaggserver.txt"
            Else
                strFile = "\busaggserver.txt"
            End If
            If Not IO.File.Exists(strPath & strFile) Then
                strError = oApp.Tr(Me, 130402969709980681, "File |" & strPath & strFile & "| non trovato. L'aggiornamento sarà annullato.")
                Return Nothing
            End If

            Using srFile As New System.IO.StreamReader(strPath & strFile)
            While Not srFile.EndOfStream
                ' Keys are compared after ToUpper, so "fram=123" is read like "FRAM=123", giving
                ' {"FRAM","123"}. Unknown keys are ignored, and a repeated key keeps its last
                ' value.
                Dim strKeyValue() As String = srFile.ReadLine.Split(New Char() {"="c})
                If strKeyValue.Length = 0 Then
                Else
                    Select Case strKeyValue(0).ToUpper
                        Case "FRAM"
                            nMatricolaFile = NTSCInt(strKeyValue(1).Trim)
                        Case "DATELHU"
                            strDateLastHU = NTSCStr(strKeyValue(1).Trim)
                    End Select
                End If
            End While
            End Using

            ' Positions 0 to 12 are fixed. Index 5 is the caller's matricola as text, while index
            ' 8 is the one read from the file and stays 0 when no FRAM line exists.
            arrParams(0) = "YOUR_WEBSERVICE_KEY"
            arrParams(1) = GetMachineIP()
            arrParams(2) = Environment.MachineName
            arrParams(3) = Environment.UserName
            arrParams(4) = Environment.OSVersion.VersionString
            arrParams(5) = nMatricola.ToString
            ' Product code: "FRI" when FRIENDLY is set, otherwise "BUS".
            arrParams(6) = IIf(FRIENDLY, "FRI", "BUS")
            arrParams(7) = CLN__STD.GetSettingReg("Business", strActKey, "PartitaIva", "")
            arrParams(8) = nMatricolaFile
            arrParams(9) = strDateLastHU
            ' The live-update type comes from the profile registry and defaults to "S" when not
            ' set.
            arrParams(10) = CLN__STD.GetSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggLiveTipo", "S")
            arrParams(11) = bOpzionali
            arrParams(12) = bGravi
        Catch ex As Exception
            ' On error the exception is either rethrown or raised as a remote event. In the second
            ' case execution falls through and returns the array as far as it was filled.
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
        Return arrParams
    End Function

    ''' <summary>
    ''' Builds 12 positional parameters for the licence-side request. Index 6 is always "FRI"
    ''' whatever the FRIENDLY flag, while index 11 still uses FRIENDLY to choose which service
    ''' release is sent.
    ''' </summary>
    Public Function CallWebService_Friendly(ByVal nMatricola As Integer) As Object()
        Dim arrParams(11) As Object
        Try
            arrParams(0) = "YOUR_WEBSERVICE_KEY"
            arrParams(1) = GetMachineIP()
            arrParams(2) = Environment.MachineName
            arrParams(3) = Environment.UserName
            arrParams(4) = Environment.OSVersion.VersionString
            arrParams(5) = nMatricola.ToString
            arrParams(6) = "FRI"
            ' Joins two registry values with a pipe, e.g. AltreOpzioni "X" and ActKey "Y" give
            ' "X|Y". An empty side still leaves the separator in place.
            arrParams(7) = CLN__STD.GetSettingReg("Business", strActKey, "AltreOpzioni", "") & "|" & CLN__STD.GetSettingReg("Business", strActKey, "ActKey", "")
            arrParams(8) = CLN__STD.GetSettingReg("Business", strActKey, "PartitaIva", "")
            ' Queries the database through the open connection for the default company's VAT
            ' number, so the database must already be connected when this builder runs.
            arrParams(9) = oCldMenu.GetDefaultPIDitta(CType(oApp.DbAp, CLA__DBAS).Connect)
            arrParams(10) = oApp.BUSNET_VERSION
            If FRIENDLY Then
                arrParams(11) = oApp.FRIENDLY_SERVICERELEASE
            Else
                arrParams(11) = oApp.BUSNET_SERVICERELEASE
            End If
        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
        Return arrParams
    End Function

    ''' <summary>
    ''' Smallest parameter set: key, matricola as text and the fixed product code "BUS".
    ''' </summary>
    Public Function CallWebService_BusWeb(ByVal nMatricola As Integer) As Object()
        Dim arrParams(2) As Object

        Try
            arrParams(0) = "YOUR_WEBSERVICE_KEY"
            arrParams(1) = nMatricola.ToString
            arrParams(2) = "BUS"
        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
        Return arrParams
    End Function

    ''' <summary>
    ''' Sends strRichiesta with params to up to three WLService endpoints in order, appending
    ''' "?WSDL" to each base address. A later endpoint is tried only when the previous call returned
    ''' Nothing. strErrWS is passed by reference to every attempt, so it reflects whatever the last
    ''' attempt left.
    ''' </summary>
    Public Function CallWebService_InviaRichiesta(ByVal strWebServiceExt As String, _
                                                  ByVal strWebServiceIn As String, _
                                                  ByVal strRichiesta As String, _
                                                  ByVal params As Object(), _
                                                  ByRef oRes As Object, _
                                                  ByRef strErrWS As String) As Boolean
        Try
            oRes = CallWebService(strWebServiceExt & "?WSDL", _
                                  "WLService", "WLService", _
                                  strRichiesta, params, strErrWS)

            '2) NOTA: se devo prelevare in modalità produzione cambio solo il secondo url
            '         altrimenti per il test locale uso quest'ultimo che è un sua versione
            If oRes Is Nothing Then
                ' Second attempt, using the internal address supplied by the caller.
                oRes = CallWebService(strWebServiceIn & "?WSDL", _
                                      "WLService", "WLService", _
                                      strRichiesta, params, strErrWS)
            End If

            '3) NOTA: se sono sul pc di test ...
            If oRes Is Nothing Then
                ' Final attempt against a fixed test host. True is returned even if oRes is still
                ' Nothing here, so callers must check oRes itself.
                oRes = CallWebService("http://testpc.example/WebLiveService/WLService.asmx?WSDL", _
                                      "WLService", "WLService", _
                                      strRichiesta, params, strErrWS)
            End If

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs the startup steps in order and returns False, with strError or the user name carrying
    ''' the reason, at the first step that refuses. Unlike the other methods here, any exception is
    ''' always rethrown as NTSException. oMenu6 is handed on to InitMenuNet.
    ''' </summary>
    Public Function InitEx(ByRef strError As String, ByRef oMenu6 As Object) As Boolean
        Dim nLingua As Integer
        Dim strParam As String
        Dim strDbStandard As String = ""
        nLingua = 0
        Dim strGruppo As String
        Dim strParams() As String
        Dim strTmp As String
        Dim strCodLingua As String = "it-IT"
        strGruppo = ""
        strTmp = ""
        strParams = Nothing
        Dim oScript, oTmp As Object
        Try
            ' TestMenuAvviabile fills strDbStandard, strGruppo and nLingua, which are used below.
            ' It may also rewrite the user name and password.
            If Not TestMenuAvviabile(strDbStandard, strGruppo, nLingua) Then Return False
            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Controllo numero utenti connessi ..."
            If Not oApp.Batch Then
                ' The CpuMake check on connected users is skipped in batch mode and on iOS or
                ' Android when the path separator is "/".
                If strSep = "/" And (IOS Or ANDROID) Then
                Else
                    If Not CpuMake(strError) Then Return False
                End If
            End If
            If IsWebApp() Then BusWeb_MemorizzaClientConnessi()
            ' nLingua 0 means the operator has no language, so it-IT is used. A found non-Italian
            ' code always sets the thread culture. it-IT is forced only under IsBis when the
            ' current culture differs. CodLingua is stored before the blank check, so it can stay
            ' blank while the culture uses it-IT.
            If nLingua <> 0 Then
                If oCldMenu.LeggiLinguaOperatore(nLingua, "", strCodLingua) Then
                    oApp.User.CodLingua = strCodLingua
                    If strCodLingua.Trim = "" Then strCodLingua = "it-IT"
                    If strCodLingua <> "it-IT" Then
                        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(strCodLingua)
                    Else
                        If IsBis() And strCodLingua <> System.Threading.Thread.CurrentThread.CurrentCulture.ToString Then
                            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(strCodLingua)
                        End If
                    End If
                End If
            Else
                oApp.User.CodLingua = "it-IT"
                If IsBis() And System.Threading.Thread.CurrentThread.CurrentCulture.ToString <> "it-IT" Then
                    System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")
                End If
            End If
            oApp.DesktopDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            If IOS Or ANDROID Then
            Else
                ' A per-user desktop override is read from OPZIONIUT. Values under 2 characters
                ' fall back to the system desktop. A trailing backslash is removed except at a
                ' drive root, so "D:\Work\" becomes "D:\Work" while "D:\" is kept. The value is
                ' applied only if the folder exists.
                strTmp = oCldMenu.GetSettingBus("OPZIONIUT", ".", ".", "DesktopDir", oApp.DesktopDir, " ", oApp.DesktopDir).Trim
                If strTmp.Length < 2 Then strTmp = oApp.DesktopDir
                If Right(strTmp, 1) = "\" And Right(strTmp, 2) <> ":\" Then strTmp = strTmp.Substring(0, strTmp.Length - 1)
                If System.IO.Directory.Exists(strTmp) Then oApp.DesktopDir = strTmp
            End If
            ' Without bsasgmat.dll in CmbDir the user is treated as NetOnly. The warning below
            ' fires only when the user is not NetOnly but the install type is NETONLY.
            If Not System.IO.File.Exists(oApp.CmbDir & strSep & "bsasgmat.dll") Then oApp.User.NetOnly = True
            If Not oApp.User.NetOnly Then
                If oApp.InstallType.ToUpper = "NETONLY" Then
                    oApp.MsgBoxInfo(oApp.Tr(Me, 129121627007763672, "ATTENZIONE: l'utente '|" & oApp.User.Nome & _
                        "|' non è marcato in 'Gestione operatori' come 'Non avviare framework VB6' " & vbCrLf & _
                        "ma il setup di |" & oApp.NomeProcedura & _
                        "| è stato eseguito senza l'installazione di tali componenti " & vbCrLf & _
                        "I programmi (o gli script) realizzati con tecnologia VB6 non potranno essere eseguiti." & vbCrLf & vbCrLf & _
                        "Per non visualizzare più questo messaggio andare in gestione operatori e spuntare il flag 'Non avviare framework VB6'."))
                    oApp.User.NetOnly = True
                End If
            End If
            oTmp = Nothing
            oScript = Nothing
            If IOS Or ANDROID Then
            Else
                ' On iOS and Android no menu script is built, so oScript stays Nothing for Init.
                oApp.MakeScript(oApp.ServerDir & strSep & "Script" & strSep & "BELBMENU.NTS", "BELBMENUVBS", oScript, "")
            End If
            ' The business object must be created and stored in oCleComm before Init. It gets its
            ' back-reference to this menu only after Init succeeds.
            If Not NTSIstanziaDll(oApp.ServerDir, oApp.NetDir, "BE__MENU", "BELBMENU", oTmp, strError, False, "", "") Then Return False
            oCleComm = oTmp
            If Not oTmp.Init(oApp, oScript, Nothing, "", False, "", 0) Then Return False
            oTmp.oMenu = Me
            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Apertura database azienda in corso ..."
            If Not SetAziendaDitta(oApp.Db.Nome, "", strError) Then Return False
            strTmp = oApp.Ditta
            ' StartUpParams is split on single spaces, and token index 7 is the requested company.
            ' With current company D01 and "a b c d e f g D02", D02 is checked through
            ' DittaEsistente and made current. If the result matches neither D01 nor the requested
            ' code, D01 is restored.
            strParams = oApp.StartUpParams.Split(New Char() {" "c})
            If strParams.Length > 7 Then
                If strParams(7) <> "" And strParams(7) <> strTmp Then
                    strParams(7) = oCldMenu.DittaEsistente(strParams(7))
                    oApp.SetDittaCorrente(strParams(7))
                End If
                If oApp.Ditta <> strTmp And oApp.Ditta <> strParams(7) Then oApp.SetDittaCorrente(strTmp)
            End If
            If IOS Or ANDROID Then
            Else
                If Not oEvnt Is Nothing Then oEvnt.LabelText = oApp.Tr(Me, 128915311066038160, "Apertura motore di stampa in corso ... ")
                ' Crystal is loaded when the key is multi-key, or on 32-bit with UsaCRPENet 0, or
                ' when that module bit is bought, or when not on a server (no IsBis and the
                ' machine name equals CpuGetPcName). Otherwise only strError is set, outside batch
                ' mode, and startup continues without printing.
                If Not (oApp.ActKey.MultiKey = "S" OrElse (Not IsWin64Bit() AndAlso Val(GetSettingBus("OPZIONI", ".", ".", "UsaCRPENet", "0", " ", "0")) = 0)) And _
                   Not CBool(oApp.ActKey.ModuliSupAcquistati And 134217728) And _
                   (IsBis() Or Environment.MachineName <> CpuGetPcName()) Then
                    If Not oApp.Batch Then
                        strError = oApp.Tr(Me, 130403903423678614, "ATTENZIONE: In ambiente di tipo SERVER (Terminal Server e/o Smart Business Framework)" & vbCrLf & _
                            "per poter eseguire stampe/stampe su PDF con Crystal Report 2011 è necessario aver acquistato il modulo 'Crystal Reports 64bit server'." & vbCrLf & _
                            "Non sarà possibile stampare.")
                    End If
                Else
                    LoadCrpe("")
                End If
            End If
            ' Positional string "user pwd db profile . . . company", e.g. "OP1 . DB1 PROF1 . . .
            ' D01". An empty password, or one containing spaces, becomes "." so the later fields
            ' keep their positions. Other values containing spaces would shift them.
            strParam = oApp.User.Nome & " "
            If oApp.User.Pwd = "" OrElse oApp.User.Pwd.Contains(" ") Then
                strParam &= ". "
            Else
                strParam = strParam & oApp.User.Pwd & " "
            End If
            strParam = strParam & oApp.Db.Nome & " " & oApp.Profilo
            strParam = strParam & " . . . " & oApp.Ditta
            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Attivazione del menu com ..."
            ' Starts the menu with the positional parameter string built above.
            oCld.InitMenuNet(strParam, oApp, oMenu6)
            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Configurazione Business in corso ..."
            oCleComm.ConfigurazioneTabelleEssenziali()
            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Controllo aggiornamenti online in corso ..."
            AvviaLiveUpdate(False)
            If Not oEvnt Is Nothing Then oEvnt.LabelText = "Attivazione Thread per background process ..."
            ' ThreadProcess first runs after 1 second and then every 20 seconds on a thread-pool
            ' thread. The timer is held in TimerThread so it stays referenced.
            TimerThread = New System.Threading.Timer(New System.Threading.TimerCallback(AddressOf ThreadProcess), Nothing, 1000, 20000)
            If IOS Or ANDROID Then
                strTmp = ""
            Else
                oCldMenu2 = New CLD__MENU
                ' Registers this PC's connection as "OPEN". The returned flag in strTmp is "S"
                ' when new connections are refused. On iOS and Android strTmp is cleared, so this
                ' check always passes there.
                If Not oCldMenu2.AggPrcConness(oApp, CpuGetPcName(), "OPEN", "", strTmp) Then Return False
            End If
            If strTmp = "S" Then
                ' Under IsBis the refusal is reported through strError. Otherwise a message box is
                ' shown. Both cases return False.
                If IsBis() Then
                    strError = oApp.Tr(Me, 130401405586890022, "ATTENZIONE: |" & oApp.NomeProcedura & "| è stato impostato per non accettare nuove connessioni. Impossibile proseguire.")
                Else
                    oApp.MsgBoxInfo(oApp.Tr(Me, 129906405094113478, "ATTENZIONE: |" & oApp.NomeProcedura & "| è stato impostato per non accettare nuove connessioni. Impossibile proseguire."))
                End If
                Return False
            End If
            If bScriviActlogL Then oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, "Accesso al sistema", "LIN", CpuGetPcName())
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", "", "", False))
        End Try
    End Function

    '-----------------------------------------------------------------------------------------------
    ' PRIMA FASE DELL'AVVIO DEL MENU
    '
    '   Controllo se è possibile procedere e se ci sono criticità
    '
    '-----------------------------------------------------------------------------------------------
    Public Overridable Function TestMenuAvviabile(ByRef strDbStandard As String, ByRef strGruppo As String, ByRef nLingua As Integer) As Boolean
        ' CheckOperatore returns 0 when the operator and password are valid. It also fills the
        ' standard database, group, language, database login and group code used below.
        Dim nRetCheckOp As Integer = 0
        Try

            '-----------------------------------------------------------------
            ' 1) CONTROLLO L'ESISTENZA DELL'OPERATORE E LA SUA PASSWORD
            '-----------------------------------------------------------------
            nRetCheckOp = oCldMenu.CheckOperatore(oApp.User.Nome, oApp.User.Pwd, strDbStandard, strGruppo, nLingua, oApp.Db.NomeUt, oApp.Db.PwdUt, oApp.User.CodGruppo)
            '
            oApp.User.Lingua = nLingua
            oApp.User.Gruppo = strGruppo

            ' Code 1 passes silently under IsBis without BusinessUp, and codes 1 or 9 pass with
            ' BusinessUp. Codes 2 or 9 otherwise continue with a marked name, e.g. 2 and "OP1"
            ' give "..2OP1". Any other nonzero code replaces the name with e.g. "..4", clears the
            ' password and returns False.
            If nRetCheckOp <> 0 Then
                If nRetCheckOp = 1 And IsBis() And Not BusinessUp Then
                    'Lascio passare senza avvertimenti. in seguito sara l'antiintrusione a gestire cio in bis
                Else
                    If (nRetCheckOp = 1 Or nRetCheckOp = 9) And BusinessUp Then
                        'ok lo consento
                    Else
                        Select Case nRetCheckOp
                            Case 2, 9
                                oApp.User.Nome = ".." & nRetCheckOp & oApp.User.Nome
                                Exit Select
                            Case Else
                                oApp.User.Nome = ".." & nRetCheckOp.ToString()
                                oApp.User.Pwd = ""
                                Return False
                        End Select
                    End If
                End If
            End If


            Dim ds As DataSet

            ' With no database chosen, the operator's standard database is used. If that is blank
            ' too, the name becomes "..3".
            If oApp.Db.Nome = "" Then
                oApp.Db.Nome = strDbStandard.Trim
            End If
            If oApp.Db.Nome <> "" Then
                ' The database needs at least one parameter row with a non-blank az_adoconnect.
                ' Without it, startup stops with code "..3" in the user name.
                Dim dtOriginal As DataTable = oCldMenu.LegDbParam(oApp.Db.Nome, oApp.User.Nome)
                If dtOriginal.Rows.Count = 0 OrElse (NTSCStr(dtOriginal.Rows(0).Item("az_adoconnect")).Trim = "") Then
                    oApp.User.Nome = "..3"
                    Return False
                End If
            Else
                oApp.User.Nome = "..3"
                Return False
            End If

            'IMPLEMENTAZIONE GDPR
            ds = Nothing
            oCldMenu.LeggiTabellaSemplice("", "GDPRCONF", ds)
            ' Only the first GDPRCONF row is checked. When GDPR is on, the password is replaced by
            ' fixed text that contains spaces, so InitEx later passes "." in its place.
            If ds.Tables("GDPRCONF").Rows.Count > 0 AndAlso NTSCStr(ds.Tables("GDPRCONF").Rows(0)("gd_attivagdpr")) = "S" Then
                oApp.User.Pwd = "-- GDPR ATTIVO, PASSWORD OSCURATA --"
            End If
            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    ''' <summary>
    ''' Records this web client under its message ID and user name. Errors are only raised as a
    ''' remote event and never rethrown, so startup continues.
    ''' </summary>
    Public Overridable Sub BusWeb_MemorizzaClientConnessi()
        Try
            MsgBoxResp.MemorizzaClientConnessi(oApp.WebIDMsg, oApp.User.Nome, "")
        Catch ex As Exception
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Sub
End Class
