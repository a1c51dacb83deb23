' Part of the CLE__MENU class. It reads global option settings through GetSettingBus, loads the
' companies an operator may open, and builds the module string that LegMenu receives along with
' the user name when loading menu entries. It also shuts the application down and raises
' RemoteEvent for callers outside the class. A timer handler reloads the shared dataset cache
' whenever the stored update date changes, and it flags hidden preloaded child forms at the same
' time. EsisteChildNet checks for a child DLL and, for simple code/description tables, compiles a
' form class for it; RunChildDaVB6 depends on that check before it sends its launch request.
Imports SytaVan.CLN__STD
Imports System.Threading
Imports System.CodeDom.Compiler

Partial Public Class CLE__MENU

    'preapre dsCache for shared ds
    Public Sub timerDSCache_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim strDateUpd As String = ""
        Dim i As Integer = 0
        Try
            ' This only runs while the shared dataset is in use. The Recent/DBCacheDateUpd setting
            ' falls back to the date already held, so a missing setting causes no reload; the
            ' cache is reread only when the stored date differs from the one in memory.
            If oApp.bDSShared Then
                strDateUpd = CLN__STD.NTSCDate(GetSettingBus("Recent", ".", ".", "DBCacheDateUpd", oApp.dtDSSharedDate.ToString, " ", oApp.dtDSSharedDate.ToString))
                If oApp.dtDSSharedDate <> strDateUpd Then
                    ' The new date is stored before reloading, so later ticks do not reload again
                    ' for the same change.
                    oApp.dtDSSharedDate = strDateUpd
                    ' rileggo le tabelle cache
                    oCldMenu.GetDSChache()
                    ' After the reload, each preloaded child form, modal or not, that is currently
                    ' hidden gets nIstance set to -9. Visible forms and Nothing entries are left
                    ' as they are.
                    For i = 0 To oChildPreload.Count - 1
                        If Not oChildPreload.Item(i) Is Nothing Then
                            If Not CType(oChildPreload.Item(i), System.Windows.Forms.Form).Visible Then
                                oChildPreload.Item(i).nIstance = -9
                            End If
                        End If
                    Next
                    For i = 0 To oChildPreloadModal.Count - 1
                        If Not oChildPreloadModal.Item(i) Is Nothing Then
                            If Not CType(oChildPreloadModal.Item(i), System.Windows.Forms.Form).Visible Then
                                oChildPreloadModal.Item(i).nIstance = -9
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' If the message contains the text InvalidOperationException, the handler ends
            ' silently. Every other error goes to GestError along with the error log file.
            If ex.Message.IndexOf("InvalidOperationException") > -1 Then
                Exit Sub
            End If
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ''' <summary>
    ''' RemoteEvent hands the NTSEventArgs to whoever handles it. Here it carries errors when
    ''' GestErrorCallThrow returns False, and the RUNCHILDVB6 request.
    ''' </summary>
    Protected Sub ThrowRemoteEvent(ByRef e As NTSEventArgs)
        RaiseEvent RemoteEvent(Me, e)
    End Sub

    Public Function LeggiOpzioniRegistroGlobali() As Boolean
        Dim strNoPalmareDaRisoluzione() As String
        Try
            ' Each GetSettingBus call here passes the same value as both of its default arguments,
            ' and the result is assigned directly to the matching flag or field.
            bScriviActlogL = GetSettingBus("OPZIONI", ".", ".", "ScriviActLogL", "0", " ", "0")
            oApp.ScriviActlogD = GetSettingBus("OPZIONI", ".", ".", "ScriviActlogD", "0", " ", "0")
            oApp.ScriviActlogE = GetSettingBus("OPZIONI", ".", ".", "ScriviActlogE", "0", " ", "0")
            oApp.ScriviActlog2 = GetSettingBus("OPZIONI", ".", ".", "ScriviActlog2", "0", " ", "0")

            ' This setting has three outcomes. 0 clears both flags, -2 sets only
            ' bNoWriteQueryInLog, and any other number, for example 1, sets only
            ' bWriteQueryInLogFile.
            Select Case NTSCInt(GetSettingBus("OPZIONI", ".", ".", "NETWriteQueryInLogFile", "0", " ", "0"))
                Case 0
                    oApp.bWriteQueryInLogFile = False
                    oApp.bNoWriteQueryInLog = False
                Case -2
                    oApp.bWriteQueryInLogFile = False
                    oApp.bNoWriteQueryInLog = True
                Case Else
                    oApp.bWriteQueryInLogFile = True
                    oApp.bNoWriteQueryInLog = False
            End Select

            strTipoInstall = GetSettingBus("OPZIONI", ".", ".", "TipoInstall", "T", " ", "T")
            oApp.bMsgboxMicrosoft = GetSettingBus("OPZIONI", ".", ".", "MsgboxMicrosoft", "-1", " ", "-1")
            bDaVb6SoloVb6 = GetSettingBus("OPZIONI", ".", ".", "DaVb6SoloVb6", "0", " ", "0")
            oApp.bTrMsgOld = GetSettingBus("OPZIONI", ".", ".", "TrMsgOld", "-1", " ", "-1")
            ' This setting is read through oCldMenu's GetSettingBus under OPZIONIUT, not through
            ' this class's own method.
            oApp.DisableAltF2AltF3 = oCldMenu.GetSettingBus("OPZIONIUT", ".", ".", "DisableAltF2AltF3", "0", " ", "0")
            oApp.DisableGRIAGG = GetSettingBus("OPZIONI", ".", ".", "DisableInternalGRIAGG", "-1", " ", "-1")
            bForzaFormT = GetSettingBus("OPZIONIUT", ".", ".", "ForzaFormTablet", "0", " ", "0")
            bForzaFormX = GetSettingBus("OPZIONIUT", ".", ".", "ForzaFormTabletX", "0", " ", "0")
            oApp.oGvar.bNoFocusMsgBox = GetSettingBus("OPZIONIUT", ".", ".", "NoFocusMessaggi", "0", " ", "0")

            ' The value is split on x into width and height; "640x480" gives lWPalmare 640 and
            ' lHPalmare 480. A value with no x yields one element, and both fields keep their
            ' previous values.
            strNoPalmareDaRisoluzione = GetSettingBus("OPZIONI", ".", ".", "NoPalmareDaRisoluzione", "", " ", "640x480").Split("x"c)
            If strNoPalmareDaRisoluzione.Length > 1 Then
                lWPalmare = NTSCInt(strNoPalmareDaRisoluzione(0).Trim)
                lHPalmare = NTSCInt(strNoPalmareDaRisoluzione(1).Trim)
            End If

            CType(oApp.Db, CLA__DBAS).QueryTimeOut = GetSettingBus("OPZIONI", ".", ".", "QueryTimeout", "3600", " ", "3600")
            ' A timeout below 60 or above 32000 is replaced with 3600. For example, 30 becomes
            ' 3600, while 600 is kept.
            If CType(oApp.Db, CLA__DBAS).QueryTimeOut < 60 Or CType(oApp.Db, CLA__DBAS).QueryTimeOut > 32000 Then CType(oApp.Db, CLA__DBAS).QueryTimeOut = 3600
            Return True
        Catch ex As Exception
            ' The error is logged by GestError with no log file name and rethrown wrapped in
            ' NTSException.
            Throw (New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function
    Public Function LeggiAziendeOperatore(ByRef dsAziende As DataSet, ByVal strOperatore As String, ByVal strPwd As String) As Boolean
        Dim iRow As DataRow
        Dim strTmp As String = ""
        Dim inPos As Integer = 0
        Try
            ' The caller's dataset is replaced by the one loaded for this operator and password.
            ' An xxserver column is then added and filled row by row.
            dsAziende = oCldMenu.LeggiAziendeOperatore(strOperatore, strPwd)
            dsAziende.Tables("AZIENDE").Columns.Add("xxserver", GetType(System.String))
            For Each iRow In dsAziende.Tables("AZIENDE").Rows
                strTmp = NTSCStr(iRow("az_adoconnect"))
                ' A connection string containing neither SERVER nor DATA SOURCE (in any case) goes
                ' through Decodifica, which rewrites strTmp. The row is then accepted so the
                ' rewritten value does not stay as a pending change.
                If strTmp.ToUpper.IndexOf("SERVER") = -1 And strTmp.ToUpper.IndexOf("DATA SOURCE") = -1 Then
                    Decodifica(strTmp)
                    iRow("az_adoconnect") = strTmp
                    iRow.AcceptChanges()
                End If
                ' The server name is the text after SERVER= up to the next semicolon or the end of
                ' the string. For example, "Provider=P;Server=SRV01;Database=D" gives "SRV01".
                ' Rows that only have DATA SOURCE leave xxserver unset.
                inPos = NTSCStr(iRow("az_adoconnect")).ToUpper.IndexOf("SERVER=")
                If inPos > -1 Then
                    strTmp = NTSCStr(iRow("az_adoconnect"))
                    strTmp = strTmp.Substring(inPos + 7)
                    inPos = strTmp.IndexOf(";")
                    If inPos = -1 Then inPos = strTmp.Length
                    iRow("xxServer") = strTmp.Substring(0, inPos)
                End If
            Next
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
    Public Sub setMenuTopMost()
        If Not frmBnMenu Is Nothing Then
            ' The menu form becomes topmost only when its first control is not named cmdMenu.
            ' Nothing happens when frmBnMenu is Nothing.
            If CType(frmBnMenu, Form).Controls(0).Name <> "cmdMenu" Then
                CType(frmBnMenu, Form).TopMost = True
            End If
        End If
    End Sub
    Public Function InitVociMenu(ByRef dttIn As DataTable) As Boolean
        Dim dttMenu As New DataTable
        Dim dttOpzioni As New DataTable
        Dim strModuli As String = ""

        Try
            dttOpzioni = oCldMenu.LegModuli(False)
            ' The first row of the options table must exist. Its one-letter tb_opz_1 code picks
            ' the current currency, and any unknown code falls back to EUR.
            Select Case dttOpzioni.Rows(0).Item("tb_opz_1").ToString
                Case "E"
                    oApp.ValutaCorrente = "EUR"
                Case "L"
                    oApp.ValutaCorrente = "LIT"
                Case "C"
                    oApp.ValutaCorrente = "CHF"
                Case "U"
                    oApp.ValutaCorrente = "USD"
                Case "Y"
                    oApp.ValutaCorrente = "JPY"
                Case "S"
                    oApp.ValutaCorrente = "GBP"
                Case "A"
                    oApp.ValutaCorrente = "ALT"
                Case Else
                    oApp.ValutaCorrente = "EUR"
            End Select

            ' The module string must be built before the options table is cleared. It is also kept
            ' in strModuliTabInsg alongside being passed to LegMenu.
            strModuli = CaricaModuli(dttOpzioni)
            dttOpzioni.Rows.Clear()
            dttOpzioni.Dispose()
            dttOpzioni = New DataTable
            ' carica voci visibili in tabella
            dttMenu = oCldMenu.LegMenu(App.User.Nome, strModuli)
            strModuliTabInsg = strModuli
            ' An empty menu result leaves the caller's table unchanged, yet the function still
            ' returns True.
            If dttMenu.Rows.Count > 0 Then
                dttIn = dttMenu
            End If
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        Finally
            dttMenu.Dispose()
            dttOpzioni.Dispose()
        End Try
    End Function

    Public Function CaricaModuli(ByRef dttModuli As DataTable) As String
        Dim strModuli As String = ""
        Dim x As Integer = 0
        Try
            ' Only the first row is read. Its columns are appended in a fixed order: tb_mod_,
            ' tb_mod2_, tb_mod3_ and tb_mod4_ at 1 to 15 each, then tb_modsup_, tb_modsupext_,
            ' tb_modptn_ and tb_modptnext_ at 1 to 30 each, for 180 columns. Because each value's
            ' position depends on this order, reordering the loops changes the meaning of the
            ' string.
            If dttModuli.Rows.Count <> 0 Then
                For x = 1 To 15
                    strModuli += dttModuli.Rows(0)("tb_mod_" & x)
                Next
                For x = 1 To 15
                    strModuli += dttModuli.Rows(0)("tb_mod2_" & x)
                Next
                For x = 1 To 15
                    strModuli += dttModuli.Rows(0)("tb_mod3_" & x)
                Next
                For x = 1 To 15
                    strModuli += dttModuli.Rows(0)("tb_mod4_" & x)
                Next
                For x = 1 To 30
                    strModuli += dttModuli.Rows(0)("tb_modsup_" & x)
                Next
                For x = 1 To 30
                    strModuli += dttModuli.Rows(0)("tb_modsupext_" & x)
                Next
                For x = 1 To 30
                    strModuli += dttModuli.Rows(0)("tb_modptn_" & x)
                Next
                For x = 1 To 30
                    strModuli += dttModuli.Rows(0)("tb_modptnext_" & x)
                Next
            Else
                ' An options table with no rows returns this fixed literal instead of reading any
                ' columns.
                strModuli = "SSSSSSSSSSSSSSSSSSSSSSSSSSSSSSNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN"
                ' super senza moduli
            End If
            Return strModuli
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Sub Fine(Optional ByVal bCloseAll As Boolean = False)
        ' Shutdown order matters: log the exit to the access log if that is enabled, call SBSLog,
        ' mark the connection as CLOSE unless running on IOS or ANDROID, reset keys, clean up the
        ' timer and CPU file, and finally end the process.
        If bScriviActlogL Then
            oCldMenu.ScriviActLogAccesso(CType(oApp.Db, CLA__DBAS).Nome, oApp.Ditta, "Uscita al sistema", "LOU", CpuGetPcName)
        End If
        SBSLog("D", "")
        If IOS Or ANDROID Then

        Else
            oCldMenu2.AggPrcConness(oApp, CpuGetPcName, "CLOSE", "", "")
        End If

        oCldMenu.ResetTtkeys()

        Try
            ' Any error in this block is swallowed so shutdown can continue. Outside batch runs,
            ' fCPU is closed before its file is deleted; the file name is built from Matricola and
            ' the PC name, cleaned by RimuoveUnsupportedChar.
            TimerThread.Dispose()
            TimerThread = Nothing
            If Me.oApp.Batch = False Then
                oApp.fCPU.Close()
                IO.File.Delete(App.RptDir & strSep & oApp.ActKey.Matricola & "_" & RimuoveUnsupportedChar(CpuGetPcName) & strCPUext)
            End If
        Catch
        End Try

        Try
            oCld.CloseMenuCom()
            oCldMenu = Nothing
            oCldMenu = Nothing
            ' Web and Bis hosts leave here, right after CloseMenuCom, with handlers still attached
            ' and the process alive. Other hosts detach both exception handlers and then kill the
            ' current process.
            If IsWebApp() Or IsBis() Then
                Exit Try
            End If
            RemoveHandler Application.ThreadException, New ThreadExceptionEventHandler(AddressOf UIThreadException)
            RemoveHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException
            Process.GetCurrentProcess.Kill()
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Sub

    Public Overridable Function RimuoveUnsupportedChar(ByVal strFileName As String) As String
        Try
            ' Each of the characters \ / : * " < > | becomes an underscore. For example, "PC:01/A"
            ' becomes "PC_01_A".
            strFileName = strFileName.Replace("\", "_")
            strFileName = strFileName.Replace("/", "_")
            strFileName = strFileName.Replace(":", "_")
            strFileName = strFileName.Replace("*", "_")
            strFileName = strFileName.Replace("""", "_")
            strFileName = strFileName.Replace("<", "_")
            strFileName = strFileName.Replace(">", "_")
            strFileName = strFileName.Replace("|", "_")
            Return strFileName
        Catch ex As Exception
            ' Depending on GestErrorCallThrow, the error is either rethrown or raised through
            ' RemoteEvent. In the second case the function returns an empty string.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
                Return ""
            End If
        End Try
    End Function

    Public ReadOnly Property GetDesintTab() As String
        Get
            Return strDescrTabe
        End Get
    End Property

    Public Function EsisteChildNet(ByVal strChild As String) As Boolean
        Dim dtt As New DataTable
        Dim i As Integer = 0
        Dim strCode As String
        Dim strErrors As String = ""
        Dim strTable As String = ""
        Dim strListaAssembly() As String = Nothing
        Dim coderProvider As VBCodeProvider
        Dim compilerParams As CompilerParameters
        Dim results As CompilerResults
        Dim vbError As CompilerError

        strCode = ""
        strErrors = ""

        Try


            ' A DLL already present in NetDir returns True straight away. The five names listed
            ' next never qualify for generation.
            If IO.File.Exists(oApp.NetDir & strSep & strChild) Then
                Return True
            End If

            If strChild.ToUpper = "BNORCONF.DLL" Or strChild.ToUpper = "BNMGGMER.DLL" Or strChild.ToUpper = "BNSQPQUA.DLL" Or strChild.ToUpper = "BNSQPCAM.DLL" Or strChild.ToUpper = "BNSQTCON.DLL" Then
                Return False
            End If

            ' The table name is TAB plus the four characters that come before the last four of the
            ' file name. For example, "BNTBCAUS.DLL" gives "TABCAUS". Names shorter than eight
            ' characters throw and go to the outer handler.
            strTable = "TAB" & strChild.Substring(strChild.Length - 8, 4).ToUpper
            ' TableExists fills dtt with the table's columns. Except for TABHH and TABQQ tables,
            ' there must be exactly two columns, the first starting with TB_COD and the second
            ' with TB_DES.
            If Not oCldMenu.TableExists(strTable, True, dtt) Then
                Return False
            End If
            Try
                ' Aggiunto test per HHxx o QQxx, sono le uniche tabelle senza tb_des come campo
                If Not strTable.Substring(0, 5) = "TABHH" And Not strTable.Substring(0, 5) = "TABQQ" Then
                    If Not dtt.Rows.Count = 2 Then
                        Return False
                    End If
                    If Not dtt.Rows(0)("name").ToString.Substring(0, 6).ToUpper = "TB_COD" Or Not dtt.Rows(1)("name").ToString.Substring(0, 6).ToUpper = "TB_DES" Then
                        Return False
                    End If
                End If

                ' The generated source declares an empty class FRM plus the six characters
                ' starting at index 2 of the file name. For example, "BNTBCAUS.DLL" gives
                ' FRMTBCAUS, which inherits FRM__TABE.
                strCode = "Imports System.Data" & vbCrLf _
                & "Imports SytaVan.CLN__STD" & vbCrLf _
                & "Public Class FRM" & strChild.Substring(2, 6).ToUpper & vbCrLf _
                & "         Inherits FRM__TABE" & vbCrLf _
                & "End Class" & vbCrLf

                compilerParams = New CompilerParameters()
                compilerParams.GenerateInMemory = True
                compilerParams.GenerateExecutable = False
                compilerParams.IncludeDebugInformation = True

                ' Option Strict is on and the root namespace is SytaVan. References cover
                ' framework assemblies, the application's own DLLs in NetDir, and every NetDir DLL
                ' matching the pattern searched for below.
                compilerParams.CompilerOptions = "/optionstrict+ /rootnamespace:SytaVan"
                compilerParams.OutputAssembly = oApp.NetDir & strSep & strChild
                compilerParams.ReferencedAssemblies.Add("mscorlib.dll")
                compilerParams.ReferencedAssemblies.Add("system.dll")
                compilerParams.ReferencedAssemblies.Add("System.windows.forms.dll")
                compilerParams.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
                compilerParams.ReferencedAssemblies.Add("System.Data.dll")
                compilerParams.ReferencedAssemblies.Add("System.XML.dll")
                compilerParams.ReferencedAssemblies.Add("System.Drawing.dll")
                compilerParams.ReferencedAssemblies.Add("System.Runtime.Remoting.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BN__STD.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BE__FRWK.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BE__MENU.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BE__BASN.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BE__BASE.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BELBMENU.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BN__CHIL.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BE__CZOO.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BE__TABE.dll")
                compilerParams.ReferencedAssemblies.Add(oApp.NetDir & strSep & "BN__TABE.dll")

                strListaAssembly = IO.Directory.GetFiles(oApp.NetDir, "DevExpress*.dll")
                For i = 0 To strListaAssembly.Length - 1
                    compilerParams.ReferencedAssemblies.Add(strListaAssembly(i))
                Next

                coderProvider = New VBCodeProvider
                results = coderProvider.CompileAssemblyFromSource(compilerParams, New String() {strCode})
                ' Compiler errors are collected into strErrors, and any error makes the result
                ' False. Any exception inside this inner block also returns False instead of
                ' reaching the outer handler.
                For Each vbError In results.Errors
                    strErrors += "Linea " + vbError.Line.ToString _
                            & " colonna " & vbError.Column _
                            & ": errore " & vbError.ErrorNumber.ToString _
                            & " - " & vbError.ErrorText & vbCrLf
                Next
                If results.Errors.HasErrors Then Return False
                If results.Errors.Count = 0 And Not results.CompiledAssembly Is Nothing Then
                End If
                Return True

            Catch ex As Exception
                Return False
            End Try

        Catch ex As Exception
            ' When the error goes through RemoteEvent instead of being rethrown, the function ends
            ' without a Return and so yields False.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function


    Public Function RunChildDaVB6(ByVal strServer As String, ByVal strClasse As String, ByRef strDesProgramma As String, ByVal strDitta As String, ByRef ComParam As String, ByVal bModal As Boolean) As Boolean

        ' The DLL name is BN plus the server name from its third character on, uppercased, with
        ' hyphens turned into underscores. For example, "bstbcaus" gives "BNTBCAUS.DLL".
        Dim strNomeDLL As String = "BN" & strServer.Substring(2).ToUpper.Replace("-", "_") & ".DLL"

        If EsisteChildNet(strNomeDLL) = False Then
            Return False
        End If

        ' When GetMantieniFromMenupop is true for this server and class, no launch is requested
        ' and the result is False.
        If oCldMenu.GetMantieniFromMenupop(strServer, strClasse) Then
            Return False
        End If

        ' The fields are joined with pipes in a fixed order, and CInt turns bModal into -1 for
        ' True or 0 for False. RemoteEvent is raised with code RUNCHILDVB6 only after strVb6Param
        ' holds this string.
        strVb6Param = strServer & "|" & strClasse & "|" & strDesProgramma & "|" & strDitta & "|" & ComParam & "|" & CInt(bModal).ToString
        ThrowRemoteEvent(New NTSEventArgs("RUNCHILDVB6", ""))
        Return True

    End Function

End Class
