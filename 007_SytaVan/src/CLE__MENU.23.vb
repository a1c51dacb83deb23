' Forwards social messaging, event logging and Smart Artigiano lookups to the data layer object
' oCldMenu, and handles failures the same way in every wrapper: when GestErrorCallThrow is true
' the error is rethrown as an NTSException, otherwise it is reported through a remote event. It
' also builds a SOAP proxy at run time: InizializzaWebService reads a WSDL, compiles a proxy class
' in memory and caches the instance in proxyInstance, then CallWebService invokes a method on it
' by name through reflection. The Live Update path runs CheckLiveUpdateAbilitato as a gate, then
' AvviaLiveUpdate queries for updates, sizes the package with CalcolaDimensioneAggiornamento, asks
' the user and starts the update. Two handlers show unhandled-exception dialogs and can close the
' application.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols
Imports System.Web.Services.Description
Imports System.Xml
Imports System.CodeDom.Compiler
Imports Microsoft.Win32
Imports System.Reflection
Imports System.CodeDom

Partial Public Class CLE__MENU

    'Variabili Interne

#Region " SOCIAL "

    ''' <summary>
    ''' Passes every ByRef argument straight through, so the output table, the previous-message
    ''' table and the new-message flag are written into the caller's variables by the data layer.
    ''' </summary>
    Public Overridable Function SocialGetMessaggi(ByRef dttOut As DataTable, ByVal nTop As Integer, ByRef dttMsgPrec As DataTable, ByRef bIS_HasNewMsg As Boolean) As Boolean
        Try
            Return oCldMenu.SocialGetMessaggi(dttOut, nTop, dttMsgPrec, bIS_HasNewMsg)
        Catch Err As Exception
            ' When the error is reported through the remote event instead of being rethrown, the
            ' function ends with no Return and so yields False. The other wrappers in this class
            ' follow the same rule.
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    ''' <summary>
    ''' Appends the opNome values to whatever strUsers already holds, separated by ", ". For
    ''' example, rows "A" and "B" give "A, B".
    ''' </summary>
    Public Overridable Function SocialGetUserEsistenti(ByRef strUsers As String) As Boolean
        Try
            '----------------------------
            Dim dttOut As DataTable = Nothing
            ' If the data layer reports failure, the result is False and strUsers is left as it
            ' was passed.
            If Not oCldMenu.SocialGetUserEsistenti(dttOut) Then Return False
            For i As Integer = 0 To dttOut.Rows.Count - 1
                strUsers = strUsers & CStrSQL(dttOut.Rows(i).Item("opNome")) & ", "
            Next
            ' Removes the trailing ", " only when at least one name was added. With zero rows,
            ' strUsers keeps its incoming value.
            If dttOut.Rows.Count > 0 Then strUsers = strUsers.Remove(strUsers.Length - 2)
            '----------------------------
            Return True
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

#End Region

#Region " Funzioni per consumazione Web Services "

    ''' <summary>
    ''' Returns the web method's result, or Nothing with strErrWS filled. Only
    ''' TargetInvocationException is caught here, so other exceptions reach the caller.
    ''' </summary>
    Private Function CallWebService(ByVal strUrl As String, ByVal strServiceName As String, ByVal strTypeName As String, _
                               ByVal strNomeFunzione As String, ByVal params() As Object, ByRef strErrWS As String) As Object

        Dim retObj As Object = Nothing
        Try
            '-------------------------------
            If Not InizializzaWebService(strUrl, strServiceName, strTypeName, strNomeFunzione, params, strErrWS) Then Return Nothing
            ' Looks up the public method by name on the type of the cached proxy built by
            ' InizializzaWebService.
            Dim mi As System.Reflection.MethodInfo = proxyInstance.GetType().GetMethod(strNomeFunzione)
            ' A missing or empty argument array is passed as Nothing, which suits a parameterless
            ' web method.
            If (params Is Nothing OrElse params.Length <= 0) Then
                retObj = mi.Invoke(proxyInstance, Nothing)
            Else
                retObj = mi.Invoke(proxyInstance, params)
            End If
            '-------------------------------
            If Not retObj Is Nothing Then
                ' PadRight(5) keeps Substring from throwing on short replies: "OK" becomes "OK   "
                ' and is returned as a result. Any reply that starts with "*ERR*" is turned into
                ' error text and the method returns Nothing.
                If retObj.ToString.PadRight(5).Substring(0, 5) = "*ERR*" Then
                    strErrWS = ControlChars.NewLine & oApp.Tr(Me, 129641102092792969, "Si è verificato un errore in esecuzione procedura nel WebService." & ControlChars.CrLf & "Errore: ") & ControlChars.NewLine _
                             & retObj.ToString()
                Else
                    Return retObj
                End If
            End If
            '-------------------------------
            Return Nothing
            '-------------------------------
        Catch err As System.Reflection.TargetInvocationException
            ' Reflection wraps any exception thrown inside the proxy method, such as a network or
            ' SOAP fault, in a TargetInvocationException.
            strErrWS = ControlChars.NewLine & err.Message & ControlChars.NewLine & "Unable to invoke the requested method." & ControlChars.NewLine & "Ensure the service is available or the service configuration information is correct"
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the proxy only while proxyInstance is Nothing. Once it exists, later calls reuse it
    ''' whatever URL, service or type name they pass, and the call only confirms that the instance
    ''' exists.
    ''' </summary>
    Private Function InizializzaWebService(ByVal strUrl As String, ByVal strServiceName As String, ByVal strTypeName As String, ByVal strNomeFunzione As String, ByVal params() As Object, ByRef strErrWS As String) As Boolean
        Try
            '--------------------------------------------
            If proxyInstance Is Nothing Then
                '--------------------------------------------
                System.Net.ServicePointManager.Expect100Continue = False
                '--------------------------------------------
                Dim reader As XmlReader
                Try
                    ' Opening the reader on the URL fetches the WSDL. If that fails, the URL is
                    ' reported as unavailable.
                    reader = XmlReader.Create(strUrl)
                Catch ex As Exception
                    strErrWS = ControlChars.NewLine & ex.Message & ControlChars.NewLine & "URL non disponibile " & strUrl
                    Return False
                End Try
                Dim sdl As ServiceDescription
                Try
                    ' The Finally block closes the reader even when parsing the service
                    ' description throws.
                    sdl = ServiceDescription.Read(reader)
                Finally
                    reader.Close()
                End Try
                '--------------------------------------------
                Dim blServizioTrovato As Boolean = False
                ' The service name must match exactly, because Equals here is case-sensitive. This
                ' only validates the name; the importer below still receives the whole
                ' description.
                For Each ser As Service In sdl.Services
                    If ser.Name.Equals(strServiceName) Then
                        blServizioTrovato = True
                        Exit For
                    End If
                Next
                '--------------------------------------------
                If Not blServizioTrovato Then
                    strErrWS = ControlChars.NewLine & "Invalid Service Name."
                    Return False
                End If
                '--------------------------------------------
                Dim importer As ServiceDescriptionImporter = New ServiceDescriptionImporter()
                ' Selects the SOAP bindings of the description for the generated proxy code.
                importer.ProtocolName = "Soap"
                importer.AddServiceDescription(sdl, String.Empty, String.Empty)
                '--------------------------------------------
                Dim ns1 As CodeNamespace = New CodeNamespace()
                Dim cu1 As CodeCompileUnit = New CodeCompileUnit()
                cu1.Namespaces.Add(ns1)
                ' Fills the empty CodeNamespace with the proxy class as a CodeDOM graph and
                ' returns warning flags about the import.
                Dim warning As ServiceDescriptionImportWarnings = importer.Import(ns1, cu1)
                '--------------------------------------------
                Dim results As CompilerResults = Nothing
                Dim asmProxy As Assembly = Nothing
                '--------------------------------------------
                If warning = 0 Then
                    '--------------------------------------------
                    Dim provider1 As VBCodeProvider = New VBCodeProvider()
                    '--------------------------------------------
                    Dim param1 As CompilerParameters = New CompilerParameters()
                    ' Compilation happens only when the import reported no warnings. Otherwise
                    ' results stays Nothing, no proxy is created, and the method returns False
                    ' without setting strErrWS.
                    With param1
                        .GenerateExecutable = False
                        ' The assembly is kept in memory only. The referenced assemblies are the
                        ' framework libraries the generated SOAP proxy code depends on.
                        .GenerateInMemory = True
                        .IncludeDebugInformation = False
                        .ReferencedAssemblies.Add("System.dll")
                        .ReferencedAssemblies.Add("System.Data.dll")
                        .ReferencedAssemblies.Add("System.Web.Services.dll")
                        .ReferencedAssemblies.Add("System.XML.dll")
                    End With
                    ' Compiler errors do not throw here; they are collected in the returned
                    ' CompilerResults.
                    results = provider1.CompileAssemblyFromDom(param1, New System.CodeDom.CodeCompileUnit() {cu1})
                    '--------------------------------------------
                    provider1.Dispose()
                    '--------------------------------------------
                End If
                '--------------------------------------------
                If Not results Is Nothing Then
                    asmProxy = results.CompiledAssembly
                    ' Because the namespace has no name, the generated class is a top-level type,
                    ' so strTypeName can be the bare class name, matched without regard to case.
                    ' An unknown name yields Nothing, and the method then returns False.
                    If Not asmProxy Is Nothing Then proxyInstance = asmProxy.CreateInstance(strTypeName, True)
                End If
                '--------------------------------------------
            End If
            '--------------------------------------------
            If proxyInstance Is Nothing Then Return False
            '--------------------------------------------
            Return True
            '--------------------------------------------
        Catch ex As Exception
            ' Any other failure puts the exception message into strErrWS, and the function returns
            ' its default, False.
            strErrWS = ControlChars.NewLine & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Handles a UI-thread exception by showing the message and stack trace with Abort, Retry and
    ''' Ignore. Only Abort closes the application; any other choice lets it continue.
    ''' </summary>
    Private Sub UIThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Dim ErrorString As String
        Dim drsp As DialogResult = DialogResult.Cancel
        ErrorString = "An application error occurred. Please contact the adminstrator with the following information:" + ControlChars.CrLf + ControlChars.CrLf + e.Exception.Message + ControlChars.CrLf + ControlChars.CrLf + "Stack Trace:" + ControlChars.CrLf + e.Exception.StackTrace
        ' When the option DefaultSuIgnoraErrNoGest is set, Ignore (the third button) is
        ' preselected. Otherwise the first button, Abort, is the default.
        Dim bIgnoraErrForNonGest As Boolean = GetSettingBus("OPZIONI", ".", ".", "DefaultSuIgnoraErrNoGest", "0", " ", "0")
        If bIgnoraErrForNonGest Then
            drsp = MessageBox.Show(ErrorString, Application.ProductName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button3)
        Else
            drsp = MessageBox.Show(ErrorString, Application.ProductName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop)
        End If
        Try
        Catch
            Try
                MessageBox.Show("Fatal Windows Forms Error", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Finally
                drsp = DialogResult.Abort
            End Try
        End Try
        ' The application exits only when the user chose Abort.
        If drsp = DialogResult.Abort Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Handles an AppDomain unhandled exception by showing its message and stack trace with a
    ''' single OK button.
    ''' </summary>
    Private Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        ' ExceptionObject is typed as Object, so it is cast to Exception to read the message and
        ' stack trace.
        Dim ex As Exception = CType(e.ExceptionObject, Exception)
        Dim ErrorString As String
        Dim drsp As DialogResult = DialogResult.Cancel
        ErrorString = "An application error occurred. Please contact the adminstrator with the following information:" + ControlChars.CrLf + ControlChars.CrLf + ex.Message + ControlChars.CrLf + ControlChars.CrLf + "Stack Trace:" + ControlChars.CrLf + ex.StackTrace
        Try
            drsp = MessageBox.Show(ErrorString, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            ' The Finally block forces Abort whatever the dialog returned, so Application.Exit
            ' always follows this dialog.
            drsp = DialogResult.Abort
        End Try
        If drsp = DialogResult.Abort Then
            Application.Exit()
        End If
    End Sub

#End Region


#Region " Live Update "

    ''' <summary>
    ''' Convenience overload that discards the refusal message.
    ''' </summary>
    Public Overridable Function CheckLiveUpdateAbilitato(ByVal bManuale As Boolean) As Boolean
        Return CheckLiveUpdateAbilitato(bManuale, "")
    End Function

    ''' <summary>
    ''' Returns True only when Live Update may run. Every refusal returns Nothing, which converts to
    ''' False. strError is set for a customised installation and for manual refusals; automatic
    ''' refusals leave it untouched.
    ''' </summary>
    Public Overridable Function CheckLiveUpdateAbilitato(ByVal bManuale As Boolean, ByRef strError As String) As Boolean
        Try
            'Personalizzazioni allora non lanciamo nessun controllo (serve a togliere il messaggino se aggiorno)
            If CheckInstallazionePersonalizzata() Then
                strError = oApp.Tr(Me, 130402121662227096, "Non è possibile avviare la funzione 'Live Update' su installazioni personalizzate.")
                Return False
            End If

            'Non lo lancio se l'impostazione da configuratore è su No. !CStrSq per evitare l'errore di cast se dovesse valere null...è un tipico errore di installazione, evito il post nel NTSErr!
            Dim sLiveUpd As String = GetSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggLive", IIf(FRIENDLY, "S", "N"))

            'Lancio manuale
            If bManuale Then
                ' A manual launch is refused only when BusAggLive is exactly "N". The registry
                ' default is "S" when FRIENDLY is set and "N" otherwise.
                If sLiveUpd = "N" Then
                    strError = oApp.Tr(Me, 130402121921409291, "Il 'Live Update' è stato disabilitato dall'amministratore di sistema.")
                    Return Nothing
                End If
                ' A per-user option, DisabilitaLiveUpdateManuale; when it is nonzero it converts
                ' to True and blocks the manual launch.
                If oCldMenu.GetSettingBus("OPZIONIUT", ".", ".", "DisabilitaLiveUpdateManuale", "0", ".", "0") Then
                    strError = oApp.Tr(Me, 130402122262201648, "L'utente corrente non ha i permessi per eseguire il 'Live Update'")
                    Return Nothing
                End If

                'Lancio automatico
            Else
                ' An automatic launch needs exactly "S". Any other value, including blank, skips
                ' the check silently.
                If sLiveUpd <> "S" Then Return Nothing

                'Numero di Gg di attesa tra un controllo e l'altro: Il controllo va fatto solo SE l'utente collegato DOPO l'ultimo controllo ed è passato il numero di gg impostati
                'ESEMPIO: Ultimo Check: 10/09 - Attesa: 7 gg - Il controllo automatico ci sarà solo se l'utente entra dal 17/09 in su
                Dim dtLastCheck As Date = NTSCDate(GetSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggLiveLastCheck", New Date(1900, 1, 1).ToShortDateString()))
                ' Without a stored value the interval is 7 days, and the last check falls back to
                ' a far-past date, so the first automatic check runs.
                Dim nSchedAgg As Integer = NTSCInt(GetSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggLiveSched", "7"))
                ' Today's date is taken from the SQL server, so the interval is measured against
                ' the server's date.
                Dim dataAttuale As Date = oCldMenu.GetDataAttualeDaSQL()
                ' Example: last check on day 10 with an interval of 7. On day 15, 10 ≤ 15 and 17 ≥
                ' 15, so the check is skipped; day 17 is still skipped; on day 18 it runs. A
                ' last-check date later than today fails the first test, so the check runs.
                If dtLastCheck <= dataAttuale AndAlso dtLastCheck.AddDays(nSchedAgg) >= dataAttuale Then Return Nothing
            End If
            'Se arrivo qua sono in lancio manuale o in automatico, con tutti i requisiti a posto...
            Return True
        Catch err As Exception
            ' The error is written to the error log file, and the function returns False.
            GestError(err, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function

    Public Overridable Function AvviaLiveUpdate(ByVal bManuale As Boolean) As Boolean
        'Se l'amministratore l'ha disabilitato a livello installazione non ci pensa proprio...
        'Prossima versione: register disabilitato globale e passato in sessione per usare solo CallWs comprensivo di logout...
        Try


            Dim objWS As Object = Nothing
            Dim sMessaggio As String = ""
            ' A refusal is shown to the user only on a manual launch. An automatic launch stays
            ' silent.
            If Not CheckLiveUpdateAbilitato(bManuale, sMessaggio) Then
                If bManuale AndAlso sMessaggio <> "" Then oApp.MsgBoxErr(sMessaggio)
                Return Nothing
            End If
            '------------------------------
            'Richiama il metodo del WS che rende le informazioni sull'aggiornamento Live
            Dim bEscludiManualInstalls = GetSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggLiveOpz", "I") = "T"

            'Piccolo trick: Passo i 0 a nTipoProc perchè tanto la prima chiamata la faccio per vedere SE c'è l'aggiornamento.
            ' Mi serve solo sapere il titolo che sarà visualizzato nel msgbox e l'autenticazione è obbligatoria per tipo AutoAgg=0

            'ATTENZIONE, "aggiorna solo errori" con "I" qua salta gli "Instab"

            Call InitFriend_CallWebService(False, "U", "", "", "", "", "", "", "", "", "", 0, "", "", "", "", _
                                           bEscludiManualInstalls, False, objWS, sMessaggio)
            ' InitFriend_CallWebService fills objWS and sMessaggio. On a manual launch any message
            ' is shown and stops the process; on an automatic launch a message alone does not stop
            ' it if objWS was returned.
            If bManuale AndAlso sMessaggio <> "" Then
                oApp.MsgBoxErr(sMessaggio)
                Return Nothing
            End If
            ' No result object from the service means False with nothing shown.
            If objWS Is Nothing Then Return Nothing

            'Nessun messaggio: Dati corrispondenti ai parametri, out= datatable con n rows in base al numero di updatates disponibili
            Dim dttLiveUpdate As DataTable = objWS.DatiLiveUpdate
            ' With no updates, today is stored as the last check, so automatic checks wait for the
            ' full interval again. A manual launch also gets an information message.
            If dttLiveUpdate.Rows.Count = 0 Then
                SaveSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggLiveLastCheck", oCldMenu.GetDataAttualeDaSQL().ToShortDateString())
                If bManuale Then oApp.MsgBoxInfo(oApp.Tr(Me, 130403931331610131, "Nessun aggiornamento disponibile"))
                Return True
            End If

            'Aggiornamenti presenti
            Dim msg As String
            ' The singular message is used for exactly one row, and the message with the row count
            ' for more than one.
            If dttLiveUpdate.Rows.Count = 1 Then
                msg = oApp.Tr(Me, 130401487536561422, "E' disponibile un aggiornamento")
            Else
                msg = oApp.Tr(Me, 130401487077032449, "Sono disponibili |" & dttLiveUpdate.Rows.Count & "| aggiornamenti")
            End If
            ' The size text is empty when the table has no lu_bytes column, so the parentheses are
            ' added only when a size is known.
            Dim dimPacchetto As String = CalcolaDimensioneAggiornamento(dttLiveUpdate)
            If dimPacchetto <> "" Then dimPacchetto = "(" & dimPacchetto & ")"
            Dim drsp As DialogResult = oApp.MsgBoxInfoYesNo_DefYes(oApp.Tr(Me, 130401477106127391, "|" & msg & "| online da scaricare |" & dimPacchetto & "|. " & ControlChars.CrLf & _
                                                                           "Alla fine del download, per installare gli aggiornamenti, tutti gli operatori dovranno uscire da |" & oApp.NomeProcedura & "|." & ControlChars.CrLf & ControlChars.CrLf & _
                                                                           "Avviare la procedura di aggiornamento?"))
            ' Any answer other than Yes returns False without storing the check date, so an
            ' automatic check can run again on the same day.
            If drsp <> Windows.Forms.DialogResult.Yes Then Return Nothing

            'Dal check il 17/02/2013 la data dell'ultimo check viene effettuata SE desidera eseguire l'aggiornamento, in modo che se lo cancella possa rifare il check lo stesso giorno!
            SaveSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggLiveLastCheck", oCldMenu.GetDataAttualeDaSQL().ToShortDateString())

            'Getione Avvio aggorno live da marker... sia manuale che automatico
            If bManuale Then
                ' A manual launch raises the BUSAGGLIVE remote event for its listener. An
                ' automatic launch only sets bAvviaAggLiveAutomatico for other code to act on.
                ThrowRemoteEvent(New NTSEventArgs("BUSAGGLIVE", ""))
            Else
                bAvviaAggLiveAutomatico = True
            End If

            Return True


        Catch err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    ''' <summary>
    ''' Sums lu_bytes over all rows and divides by 1024 while the total exceeds 2048, moving up one
    ''' unit each time. Example: 3,000,000 bytes becomes about 2929.7 KB, then about 2.86 MB, and
    ''' stops. Rows with the column but no data give "0 Byte".
    ''' </summary>
    Public Overridable Function CalcolaDimensioneAggiornamento(ByVal dttAgg As DataTable) As String
        Try
            Dim nTipoDim As Integer = -1
            Dim nDim As Decimal = 0
            'Calcola somma dimensioni web di tutte le row del dtt restituito
            'Per ogni somma superiore ai 1024k passa all'unita superiore dim
            If dttAgg.Columns.Contains("lu_bytes") Then
                For Each drThis As DataRow In dttAgg.Rows
                    nDim += NTSCInt(drThis("lu_bytes"))
                Next
                nTipoDim = 0
                ' The threshold is 2048, not 1024, so 1500 bytes stays "1500 Byte" and 2048 KB
                ' stays in KB.
                While nDim > 2048
                    nDim /= 1024
                    nTipoDim += 1
                End While
            End If
            'Converte in stringa
            Select Case nTipoDim
                Case 0
                    Return NTSCInt(nDim) & " Byte"
                Case 1
                    Return NTSCInt(nDim) & " KB"
                Case 2
                    Return NTSCInt(nDim) & " MB"
                Case 3
                    Return NTSCInt(nDim) & " GB"
                Case 4
                    Return NTSCInt(nDim) & " TB"
                ' Returns an empty string when the column is missing (unit index -1) or when the
                ' size would need a unit beyond TB.
                Case Else
                    Return ""
            End Select
        Catch err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(err, Me, "", oApp.InfoError, "", False)))
        End Try
        ' Reached only when an error was reported through the remote event instead of being
        ' rethrown.
        Return ""
    End Function

    ''' <summary>
    ''' True as soon as any sign of customisation is found: a customised database flag for either
    ''' archive, customised script files, or customised interface options.
    ''' </summary>
    Public Overridable Function CheckInstallazionePersonalizzata() As Boolean
        Try
            'WEB SERVICES --------------------------------------------------------------------------------------------------------------
            If oCldMenu.GetPersDB(False) OrElse oCldMenu.GetPersDB(True) Then Return True
            '---------------------------------------------------------------------------------------------------------------------------
            'MOMENTANEA GESTIONE SCRIPT PARSER PERSONALIZZATI: DA ELIMINARE realizzazione di registry modificare per attivare/disattivare
            ' E' utile AGGIORNARE cmom e NON aggiornare personalizzazioni di script parser
            Dim aDirInstall = oApp.RptDir.Split({"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
            ' The script folder is RptDir with its last path segment replaced by "script", for
            ' example X:\Base\Rpt becomes X:\Base\script.
            Dim sDirScripts = oApp.RptDir.Replace(aDirInstall(aDirInstall.Length - 1), "script")
            ' Any of dllmap.ini, dllmapex.ini or at least one *.nts file marks the installation as
            ' customised.
            If Directory.Exists(sDirScripts) Then
                If File.Exists(sDirScripts & "\dllmap.ini") Then Return True
                If File.Exists(sDirScripts & "\dllmapex.ini") Then Return True
                If Directory.GetFiles(sDirScripts, "*.nts").Length > 0 Then Return True
            End If
            '------------------------------------------------------------------------------
            'Tabella OPZIONIPERSINTERFAESTESI: eliminabile dato che a breve gestiremo in tutte le clienti singole anche i ws_com
            If oCldMenu.VerificaOpzioniPersInterfaccia() Then Return True
            ' None of the checks matched, so the installation counts as standard.
            Return False
        Catch err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    ''' <summary>
    ''' Thin pass-through. On error it logs to the error log file and returns the default False
    ''' instead of rethrowing.
    ''' </summary>
    Public Function GetPersDB(bArcproc As Boolean) As Boolean
        Try
            Return Me.oCldMenu.GetPersDB(bArcproc)
        Catch Err As Exception
            GestError(Err, Me, "", Me.oApp.InfoError, Me.oApp.ErrorLogFile, True)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Passes the event text and program name to the data layer, which records the event.
    ''' </summary>
    Public Overridable Sub SBSLog(ByVal strEvento As String, ByVal strPrg As String)
        Try
            'Salvataggio dell'Evento
            Me.oCldMenu.SBSLog(strEvento, strPrg)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Sub

#Region " SMART ARTIGIANO --------------------------------------------"

    ''' <summary>
    ''' The SQL text goes to the data layer unchanged, and the result table and record count come
    ''' back through the ByRef arguments.
    ''' </summary>
    Public Overridable Function SmartArtRunQuery(ByVal strSQL As String, ByRef dttOut As DataTable, ByRef nRec As Integer) As Boolean
        Try
            Return oCldMenu.SmartArtRunQuery(strSQL, dttOut, nRec)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    'Pratici
    Public Overridable Function CercaLeadDaConto(ByVal strDitta As String, ByVal lConto As Integer, ByVal lCoddest As Integer) As Integer
        Try
            ' Passes an empty string as the second argument and the company's module flags from
            ' ModuliDittaDitt and ModuliExtDittaDitt. If the error is reported instead of
            ' rethrown, the result is 0.
            Return oCldMenu.CercaLeadDaConto(strDitta, "", lConto, lCoddest, Me.ModuliDittaDitt(strDitta), Me.ModuliExtDittaDitt(strDitta))
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    ''' <summary>
    ''' Pass-through; the data layer fills dttOut for the given company, item and phase.
    ''' </summary>
    Public Overridable Function GetPropOrd(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetPropOrd(strDitta, strCodart, nFase, dttOut)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    ''' <summary>
    ''' Pass-through; the data layer fills dttOut for the given company, item and phase.
    ''' </summary>
    Public Overridable Function GetDisponFutura(ByVal strDitta As String, ByVal strCodart As String, _
                                           ByVal nFase As Integer, ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetDisponFutura(strDitta, strCodart, nFase, dttOut)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            Call ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

#End Region

End Class
