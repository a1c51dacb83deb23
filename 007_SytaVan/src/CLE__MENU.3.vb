' Contacts a remote licensing web service from the menu class. The main function picks a request
' kind from a one-letter code, builds a positional object array with one of the builder functions,
' sends it through CallWebService_InviaRichiesta, and interprets the late-bound response. The
' three builders in this file fill the same first seven slots: a credential, the machine IP from
' GetMachineIP, the machine name, the OS user name, the OS version, an identifier and a fixed
' product code. For the periodic check, which uses an empty request code, the last-call date and
' the cancelled flag are read from and written back to business settings under a fixed shared user
' name. The flag is held in the class field strDisdetto, so one call's result decides whether a
' later call is skipped.
Imports System.Net
Imports System.Net.NetworkInformation

Partial Public Class CLE__MENU
    '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '   VARIABILI 
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '   INIT 
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '
    Public Function InitFriend_CallWebService(ByVal bForzaChiamata As Boolean, ByVal strTipoRichiesta As String, ByVal strActivationCode As String, ByVal strPI As String, ByVal strTel As String, ByVal strFax As String, ByVal strEmail As String, ByVal strProvincia As String, ByVal strCap As String, ByVal strCitta As String, ByVal strIndirizzo As String, ByVal nUtenti As Integer, ByVal strRiveNTS As String, ByVal strLegaleRapp As String, ByVal strDescrAtt As String, ByVal strAltro As String, ByVal bOpzionali As Boolean, ByVal bGravi As Boolean, ByRef oRes As Object, ByRef strError As String) As Boolean
        '
        '     Controlla se avviare la chiamata al webservice di Friendly
        '     gestisce anche il disdetto
        '
        Dim sErr As String = ""
        ' VB array bounds are upper indexes, so Object(9) holds 10 slots. These starting arrays
        ' are replaced by whatever the builder functions return.
        Dim oChkNts As Object() = New Object(9) {}
        Dim oChkRevoca As Object() = New Object(7) {}
        Dim oChkAttivazione As Object() = New Object(8) {}
        Dim oChkConfig As Object() = New Object(19) {}
        Dim oChkAggiornamento As Object()
        ' Keeps the real user name because the code below swaps in a fixed shared name so settings
        ' are read and written for all users alike. The Finally block puts it back even on an
        ' early Return.
        Dim strUsername As String = oApp.User.Nome
        ' Assigned only when strTipoRichiesta is empty. For the other request kinds it keeps its
        ' default value and is never consulted.
        Dim dtLastCall As DateTime
        Dim nMatricola As Integer = 0
        Dim strRet As String = ""

        ' This is the default endpoint. It is replaced below only when the machine is inside the
        ' specific domain and subnet tested next.
        Dim strUrl As String = "https://www.sytavan.it/WebLiveService/WLService.asmx"
        Try
            ' Takes the first address returned for the local host name. If that address is IPv6,
            ' the prefix test below fails and the default endpoint is kept.
            Dim ipaddr() As System.Net.IPAddress = Dns.GetHostByName(Dns.GetHostName).AddressList
            Dim ipadd As String = ipaddr(0).ToString()
            ' nello 172.20.x.x devo uscire attraverso un indirizzo ip pubblico
            If IPGlobalProperties.GetIPGlobalProperties.DomainName = "nts.local" AndAlso ipadd.StartsWith("172.20.") Then
                strUrl = "http://172.31.213.13/WebLiveService/WLService.asmx"
            End If
            ' Reads the identifier from the registry under strActKey. The default "1" is used when
            ' no value is stored.
            nMatricola = CLN__STD.NTSCInt(CLN__STD.GetSettingReg("Business", strActKey, "Matricola", "1"))
            nMatricola = CInt(nMatricola.ToString)

            If strTipoRichiesta = "" Then
                'Metto un utente fittizio in modo da scrivere l'ultima data kcall nel setupsistema
                oApp.User.Nome = "FRIENDLY"
                ' Reads the settings under the shared user name. The default 01/01/1900 makes the
                ' two-day test below fail on the first run, so a call is made.
                dtLastCall = CLN__STD.NTSCDate(CLN__STD.IntSetDate(oCldMenu.GetSettingBus("RECENT", ".", ".", "WebsLastCall", "01/01/1900", " ", "01/01/1900")))
                'In modo da mantenere l'informazione 'Friendly era disdettato' anche se viene utilizzato in contemporanea da 2 utenti su computer differenti
                strDisdetto = CLN__STD.NTSCStr(oCldMenu.GetSettingBus("RECENT", ".", ".", "FriendlyDisdetto", "N", " ", "N"))
                oApp.User.Nome = strUsername
            End If

            'verifico se fare la chiamata in base all'ultima data in cui è stata fatta
            If bForzaChiamata = False And strTipoRichiesta = "" Then
                ' gestione offline
                If nMatricola = 2 Or nMatricola = 92 Or nMatricola = 3 Then
                    ' The identifier values 2, 92 and 3 count as offline installations. For them
                    ' an unforced periodic check succeeds at once, with no network call.
                    Return True
                End If
                'se l'ultima chiamata risale a meno di 2 giorni fa e il cliente non ha disdetto
                If dtLastCall.AddDays(2) >= Date.Now And strDisdetto = "N" Then
                    ' Skips the call when it is both recent and not cancelled. Example: last call
                    ' three days before the 10th gives 3rd + 2 = 5th < 10th, so the call goes
                    ' ahead. Last call on the 9th gives 11th >= 10th, and with strDisdetto "N" the
                    ' function returns True without calling.
                    Return True
                End If
            End If

            ' The code chooses both the request array and the remote method name. A is a purchase
            ' request, L a licence activation, R revokes a cancellation, U gets updates, W checks
            ' the web key, and anything else (normally empty) is the periodic check.
            Select Case strTipoRichiesta
                Case "A"
                    '========================================================================================================================================'
                    'ATTIVAZIONE O CHECK RICHIESTA ACQUISTO   LA INTERFACCIA è FuncBE/ViewerBE
                    '========================================================================================================================================'
                    oChkConfig = CallWebService_ConfigurazioneAcquista(nMatricola, strActivationCode,
                                                                     strTel, strFax, strEmail, strProvincia, strCap, strCitta, strIndirizzo,
                                                                     nUtenti, strRiveNTS, strLegaleRapp, strDescrAtt, strAltro)
                    'invio chiamata all'interno del webservice
                    CallWebService_InviaRichiesta(strUrl, strUrl, "NTSRequestBuy", oChkConfig, oRes, sErr)
                ' Activation sends the code and VAT number supplied by the caller, not the values
                ' stored in the registry.
                Case "L"
                    '========================================================================================================================================'
                    ' CHIAMATA INTERFACCIA ATTIVAZIONE LICENZA   LA INTERFACCIA è FuncBE/ViewerBE
                    '========================================================================================================================================'
                    oChkAttivazione = CallWebService_AttivazioneLicenza(strActivationCode, strPI)
                    'invio chiamata all'interno del webservice
                    CallWebService_InviaRichiesta(strUrl, strUrl, "NTSRequestActivate", oChkAttivazione, oRes, sErr)
                Case "R"
                    '========================================================================================================================================'
                    ' REVOCA DISDETTA         LA INTERFACCIA è FuncBE/ViewerBE
                    '========================================================================================================================================'
                    oChkRevoca = CallWebService_RevocaDisdetta(nMatricola)
                    ' The revocation request carries only the identifier and the stored VAT number
                    ' after the common header.
                    CallWebService_InviaRichiesta(strUrl, strUrl, "NTSRequestRevokeCancel", oChkRevoca, oRes, sErr)
                Case "U"
                    '========================================================================================================================================'
                    ' CHIAMATA PER IL LIVEUPDATE LA INTERFACCIA è FuncBE/ViewerBE
                    '========================================================================================================================================'
                    oChkAggiornamento = CallWebService_LiveUpdate(nMatricola, bOpzionali, bGravi, strError)
                    ' Stops early when the update request could not be built or when its builder
                    ' set strError. In that case nothing is sent.
                    If oChkAggiornamento Is Nothing OrElse strError <> "" Then
                        Return False
                    End If

                    ' Here the error text goes into the caller's strError rather than sErr, so the
                    ' caller can read it. It is cleared below whenever a response object came
                    ' back.
                    CallWebService_InviaRichiesta(strUrl, strUrl, "NTSRequestLiveUpdateGet", oChkAggiornamento, oRes, strError)
                    ' Any non-Nothing response counts as success. The function then returns True
                    ' at the U check further down and leaves the caller to read oRes.
                    If Not oRes Is Nothing Then
                        strError = ""
                    End If
                Case "W"
                    ' Unlike the update branch, strError is not passed to this builder. The test
                    ' below therefore sees whatever text the caller passed in.
                    oChkAggiornamento = CallWebService_BusWeb(nMatricola)
                    If oChkAggiornamento Is Nothing OrElse strError <> "" Then
                        Return False
                    End If
                    ' A missing response gets its own connection message here and returns False.
                    ' It never reaches the generic no-response handling further down.
                    CallWebService_InviaRichiesta(strUrl, strUrl, "NTSRequestCheckCUBE", oChkAggiornamento, oRes, strError)
                    If oRes Is Nothing Then
                        oApp.MsgBoxErr(oApp.Tr(Me, 131267834066663042, "Non è stato possibile verificare la chiave di SBC WEB, controllare la connessione a internet."))
                        Return False
                    Else
                        strError = ""
                    End If
                    ' The response is read as an integer code. 1 returns True; 0, 2 and 3 show an
                    ' error and return False; any other value leaves this Select and continues to
                    ' the shared checks below.
                    Select Case CLN__STD.NTSCInt(oRes)
                        Case 0
                            oApp.MsgBoxErr(oApp.Tr(Me, 131678394728459151, "Non è stato possibile verificare la chiave di SBC WEB, controllare la connessione a internet."))
                            Return False
                        Case 1
                            Return True
                        Case 2
                            oApp.MsgBoxErr(oApp.Tr(Me, 131678394658813084, "Chiave non valida per l'utilizzo di SBC WEB"))
                            Return False
                        Case 3
                            oApp.MsgBoxErr(oApp.Tr(Me, 131267834422653956, "Chiamata errata per la verifica della chiave SBC WEB."))
                            Return False
                        Case Else

                    End Select

                Case Else
                    'CHIAMATA SENZA ATTIVAZIONE O CHECK RICHIESTA ACQUISTO
                    oChkNts = CallWebService_Friendly(nMatricola)
                    ' The periodic check sends only the identifier after the common header, under
                    ' its own remote method name.
                    CallWebService_InviaRichiesta(strUrl, strUrl, "NTSRequestCheck2", oChkNts, oRes, sErr)
            End Select

            ' Update requests end here whatever the response. The outcome reaches the caller
            ' through oRes and strError.
            If strTipoRichiesta = "U" Then Return True
            ' With no response, user-started requests (A, L, R) show a connection error and still
            ' return True. The periodic check instead applies the grace period below.
            If oRes Is Nothing Then
                If strTipoRichiesta = "A" Or strTipoRichiesta = "L" Or strTipoRichiesta = "R" Then

                    ' The return value stays True, so callers of these kinds learn about the
                    ' failure only from the message box.
                    oApp.MsgBoxErr(oApp.Tr(Me, 130240685108886189, "Si è verificato un errore in fase di invio comunicazione tramite Internet. Verificare che il PC possa accedere ad internet e che il sito http://www.sytavan.it sia raggiungibile"))
                    Return True
                Else
                    'Controllo se sono passati oltre 15 giorni dalla Webscallast: il programma comunica il tempo rimasto prima del blocco o meno
                    If dtLastCall.AddDays(30) < Date.Now Then
                        oApp.MsgBoxErr(oApp.Tr(Me, 130239046697454772, "Non è stato possibile raggiungere il server di NTS Informatica da oltre 30 giorni a causa di un problema di connessione ad Internet. " & vbCrLf & "Friendly verrà chiuso. " & vbCrLf & "Per poterlo avviare, ripristinare la connessione ad internet in modo che possa essere raggiunto il sito: " & "http://www.sytavan.it"))
                        Return False
                    ElseIf dtLastCall.AddDays(15) < Date.Now Then
                        oApp.MsgBoxInfo(oApp.Tr(Me, 130239050061215149, "Non è stato possibile raggiungere il server di NTS Informatica da oltre 15 giorni a causa di un problema di connessione ad Internet. " & vbCrLf & "Sarà possibile utilizzare Friendly fino al |" & dtLastCall.AddDays(30) & "|. " & "Oltre tale data Friendly non sarà più utilizzabile se non ripristinato il collegamento Internet."))
                        Return True
                    Else
                        Return True
                    End If
                End If
            End If

            'CHECK DI DISDETTO
            If oRes.KeyDisdettata.ToString().Trim() <> "" Then strDisdetto = oRes.KeyDisdettata.ToString.ToUpper()

            ' For user-started requests, any non-empty MessageShow text from the server is raised
            ' as a remote event and counts as a failure. The state code is not examined.
            If strTipoRichiesta = "A" Or strTipoRichiesta = "L" Or strTipoRichiesta = "R" Then
                If oRes.MessageShow.ToString <> "" Then
                    ThrowRemoteEvent(New NTSEventArgs("", oRes.MessageShow.ToString))
                    Return False
                End If
            End If

            ' A successful activation writes every key field from the response into the registry
            ' for the current profile in upper case. It returns before the state Select, so state
            ' "1" for L never reaches it.
            If strTipoRichiesta = "L" And oRes.State.ToString() = "1" Then
                'se la licenza è resettabile lo reimposto
                'aggiorno il registro LA CHIAVE DEVE ESSERE GIA' FORMATTATA PER IL REGISTRO
                oCldMenu.AggActKey(oApp.Profilo.ToUpper, oRes.Actkey.ToString, oRes.AltreOpzioni.ToString, oRes.CittaLic.ToString,
                                oRes.CittaRiv.ToString, oRes.EmailRiv.ToString, oRes.IndirRiv.ToString, oRes.Matricola.ToString, oRes.Moduli.ToString, oRes.ModuliExt.ToString, oRes.ModuliSup.ToString, oRes.ModuliSupExt.ToString,
                                oRes.ModuliPtn.ToString, oRes.ModuliPtnExt.ToString, oRes.Multikey.ToString, oRes.NomeLic.ToString, oRes.NomeRiv.ToString, oRes.PartitaIva.ToString, oRes.TelRiv.ToString, oRes.WebRiv.ToString)

                ' The new key takes effect only after a restart, which the event text tells the
                ' user.
                ThrowRemoteEvent(New NTSEventArgs("MSG_INFO", oApp.Tr(Me, 130240710227893753, "Operazione eseguita correttamente. Uscire e rientrare dal programma per rendere le modifiche operative.")))
                Return True
            End If

            ' State codes from the server: 0, 4, 5, 7, 8, 10 and 11 show an error and return
            ' False. 13 stores the new key. 14, 18 and 19 show a notice only on a forced periodic
            ' check. Other codes fall through to saving and returning True.
            Select Case oRes.State.ToString()
                Case "0"
                    oApp.MsgBoxErr(oApp.Tr(Me, 130240577219105866, "Chiave criptata non corretta"))
                    Return False
                ' State "1" needs no action, so execution continues to the settings save.
                Case "1"
                Case "4"
                    oApp.MsgBoxErr(oApp.Tr(Me, 130240577378221430, "Partita IVA non valida"))
                    Return False
                Case "5"
                    oApp.MsgBoxErr(oApp.Tr(Me, 130240577691154202, "Partita IVA già esistente"))
                    Return False
                Case "7"
                    oApp.MsgBoxErr(oApp.Tr(Me, 130240578130807432, "Creazione matricola fallita"))
                    Return False
                Case "8", "10"
                    oApp.MsgBoxErr(oApp.Tr(Me, 130240578429232938, "Dati matricola non trovati"))
                    Return False
                Case "11"
                    oApp.MsgBoxErr(oApp.Tr(Me, 130240578800794098, "Chiave di attivazione servizi non di tipo 'UTENTE'"))
                    Return False
                Case "13"
                    ' Uses the same registry update as the activation branch, here in reply to a
                    ' key change that the server reports.
                    oCldMenu.AggActKey(oApp.Profilo.ToUpper, oRes.Actkey.ToString, oRes.AltreOpzioni.ToString, oRes.CittaLic.ToString,
                        oRes.CittaRiv.ToString, oRes.EmailRiv.ToString, oRes.IndirRiv.ToString, oRes.Matricola.ToString, oRes.Moduli.ToString, oRes.ModuliExt.ToString, oRes.ModuliSup.ToString, oRes.ModuliSupExt.ToString,
                        oRes.ModuliPtn.ToString, oRes.ModuliPtnExt.ToString, oRes.Multikey.ToString, oRes.NomeLic.ToString, oRes.NomeRiv.ToString, oRes.PartitaIva.ToString, oRes.TelRiv.ToString, oRes.WebRiv.ToString)
                    oApp.MsgBoxInfo(oApp.Tr(Me, 130240663924280900, "Chiave di attivazione servizi aggiornata"))
                Case "1", "14"
                    ' These notices appear only when the user forced a periodic check. Automatic
                    ' checks stay silent.
                    If bForzaChiamata AndAlso strTipoRichiesta = "" Then oApp.MsgBoxInfo(oApp.Tr(Me, 131406149682657079, "Nessuna variazione alla chiave di attivazione è stata rilevata"))
                Case "19"
                    If bForzaChiamata AndAlso strTipoRichiesta = "" Then oApp.MsgBoxInfo(oApp.Tr(Me, 131406149682657079, "Nessuna variazione alla chiave di attivazione è stata rilevata"))
                Case "18"
                    If bForzaChiamata AndAlso strTipoRichiesta = "" Then oApp.MsgBoxInfo(oApp.Tr(Me, 131406883431304355, "E' disponibile una nuova versione di Friendly che può essere installata accedendo al link: www.softwarefriendly.com/supporto"))
                Case Else
            End Select

            ' Only the periodic check records today's date as the last call and stores the
            ' cancelled flag. The next unforced check uses both of them to decide whether to skip.
            If strTipoRichiesta = "" Then
                oApp.User.Nome = "FRIENDLY"
                ' The date is stored as a short date string and parsed back through IntSetDate and
                ' NTSCDate when it is read above.
                oCldMenu.SaveSettingBus("RECENT", ".", ".", "WebsLastCall", Date.Now.ToShortDateString, " ", "NNN", "NNN", "NNN")
                oCldMenu.SaveSettingBus("RECENT", ".", ".", "FriendlyDisdetto", strDisdetto, " ", "NNN", "NNN", "NNN")

                oApp.User.Nome = strUsername
            End If

            Return True

        Catch ex As Exception
            ' Every exception is wrapped in an NTSException and rethrown, so callers never receive
            ' a False return caused by an exception.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", "", "", False))
        Finally
            ' Restores the user name on every exit path, including early Returns and exceptions,
            ' because the shared name may still be set.
            oApp.User.Nome = strUsername
        End Try
    End Function
    '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '   PROPERTY 
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '
    Public Function GetMachineIP() As String
        '
        '     esegue il controllo sull'ip. 
        '     Deve ignorare gli ip IPV6
        '     Ritorna l'ip locale così com'è.
        '
        ' Con questa funzione l'indirizzo IP preso deve essere identico a quello visto in Friendly  LOCALHOST
        Dim host = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
        ' Holds every address for the host name, both IPv4 and IPv6.
        Dim allIps = host.AddressList
        Dim ipret As IPAddress = Nothing
        Dim bIpFound As Boolean = False

        For i = allIps.Length - 1 To 0 Step -1
            If Not allIps(i).ToString.Contains(":") Then
                bIpFound = True
                ipret = allIps(i)
                Exit For
            End If
        Next
        If bIpFound Then
            Return ipret.ToString
        Else
            ' This is returned when the list is empty or contains only IPv6 entries.
            Return "0.0.0.0"
        End If
    End Function
    '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '   FUNZIONI 
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    '
    Public Function CallWebService_ConfigurazioneAcquista(ByVal nMatricola As Integer, ByVal strActivationCode As String, ByVal strTel As String, ByVal strFax As String, ByVal strEmail As String, ByVal strProvincia As String, ByVal strCap As String, ByVal strCitta As String, ByVal strIndirizzo As String, ByVal nUtenti As Integer, ByVal strRiveNTS As String, ByVal strLegaleRapp As String, ByVal strDescrAtt As String, ByVal strAltro As String) As Object()
        ' Indexes 0 to 19 give 20 slots. The remote method reads them by position, so their order
        ' must not change.
        Dim oChkConfigurazione As Object() = New Object(19) {}
        '
        '    PER PRIMA COSA CREIAMO L'ARRAY DEI DATI DA INVIARE
        '
        Try
            ' Slots 0 to 6 follow the same layout in every builder: credential, IP, machine name,
            ' OS user name, OS version, identifier and fixed product code.
            oChkConfigurazione(0) = "<WEBSERVICE_PASSWORD>"
            oChkConfigurazione(1) = GetMachineIP()
            oChkConfigurazione(2) = System.Environment.MachineName
            oChkConfigurazione(3) = System.Environment.UserName
            oChkConfigurazione(4) = System.Environment.OSVersion.VersionString
            oChkConfigurazione(5) = nMatricola.ToString
            oChkConfigurazione(6) = "FRI"
            ' The VAT number comes from the registry under strActKey and not from a parameter. The
            ' empty default is sent when no value is stored.
            oChkConfigurazione(7) = CLN__STD.GetSettingReg("Business", strActKey, "PartitaIva", "")
            ' The user count is stored as an Integer, unlike the string fields around it.
            oChkConfigurazione(8) = nUtenti
            oChkConfigurazione(9) = strCitta
            oChkConfigurazione(10) = strFax
            oChkConfigurazione(11) = strEmail
            oChkConfigurazione(12) = strTel
            oChkConfigurazione(13) = strRiveNTS
            oChkConfigurazione(14) = strIndirizzo
            oChkConfigurazione(15) = strCap
            oChkConfigurazione(16) = strProvincia
            oChkConfigurazione(17) = strLegaleRapp
            oChkConfigurazione(18) = strDescrAtt
            oChkConfigurazione(19) = strAltro

        Catch ex As Exception
            ' GestErrorCallThrow decides whether a failure is thrown or raised as a remote event.
            ' In the event case, the partly filled array is still returned.
            If CLN__STD.GestErrorCallThrow() Then
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try

        Return oChkConfigurazione
    End Function
    '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CallWebService_AttivazioneLicenza(ByVal strActivationCode As String, ByVal strPI As String) As Object()
        ' Nine slots: the common header, then the activation code in slot 5, the VAT number in
        ' slot 7 and the program version in slot 8.
        Dim oChkAttivazione As Object() = New Object(8) {}
        '
        '    PER PRIMA COSA CREIAMO L'ARRAY DEI DATI DA INVIARE
        '
        Try
            oChkAttivazione(0) = "<WEBSERVICE_PASSWORD>"
            oChkAttivazione(1) = GetMachineIP()
            oChkAttivazione(2) = System.Environment.MachineName
            oChkAttivazione(3) = System.Environment.UserName
            oChkAttivazione(4) = System.Environment.OSVersion.VersionString
            ' Slot 5 holds the activation code here, where the other builders put the identifier.
            oChkAttivazione(5) = strActivationCode
            oChkAttivazione(6) = "FRI"
            oChkAttivazione(7) = strPI
            ' The version sent is the value exposed by oApp.BUSNET_VERSION.
            oChkAttivazione(8) = oApp.BUSNET_VERSION

        Catch ex As Exception
            If CLN__STD.GestErrorCallThrow() Then
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try

        Return oChkAttivazione
    End Function
    '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CallWebService_RevocaDisdetta(ByVal nMatricola As Integer) As Object()
        ' Eight slots: the common header plus the VAT number from the registry in slot 7.
        Dim oChkRevoca As Object() = New Object(7) {}
        '
        '    PER PRIMA COSA CREIAMO L'ARRAY DEI DATI DA INVIARE
        '
        Try
            oChkRevoca(0) = "<WEBSERVICE_PASSWORD>"
            oChkRevoca(1) = GetMachineIP()
            oChkRevoca(2) = System.Environment.MachineName
            oChkRevoca(3) = System.Environment.UserName
            oChkRevoca(4) = System.Environment.OSVersion.VersionString
            oChkRevoca(5) = nMatricola.ToString
            oChkRevoca(6) = "FRI"
            oChkRevoca(7) = CLN__STD.GetSettingReg("Business", strActKey, "PartitaIva", "")

        Catch ex As Exception
            If CLN__STD.GestErrorCallThrow() Then
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try

        ' As in the other builders, this may be a partly filled array if the error was raised as
        ' an event rather than thrown.
        Return oChkRevoca
    End Function
    '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
End Class
