#Region "Imports"
Imports SytaVan.CLN__STD
Imports SytaVan.CLN__SQL
Imports SytaVan.CLE__FRMFLD
#End Region

Partial Public Class CLE__MENU


#Region "Functions"

    ''' <summary>
    ''' Launches a program requested from the menu and returns whether it started. It upper-cases
    ''' and normalises the incoming names, and refuses most programs when no company is selected. It
    ''' then resolves the DLL and form to open through TrovaFormPersDLLMAP2 and the "CHILD_" option
    ''' settings, and takes one of three routes: "BS" servers without a local DLL go to
    ''' oCld.RunChildCom; executables and other servers are started with Process.Start; everything
    ''' else becomes a .NET child form. That child is reused from the cache or created by
    ''' reflection, initialised, registered with oCld, and shown embedded, modal or stand-alone. On
    ''' success it settles strDesProgramma, may add a recent entry and raises "ADDPASSAA", and
    ''' several ByRef arguments come back holding the names and parameters actually used.
    ''' </summary>
    Public Function RunChild(ByRef strServer As String, ByRef strClasse As String, ByRef strDesProgramma As String, ByVal strDitta As String, ByVal strWorkspace As String, ByRef strNomeFile As String, _
                            ByRef Param As CLE__CLDP, ByRef ComParam As String, _
                            ByVal bModal As Boolean, ByVal bNoAddRecent As Boolean, ByRef nInstance As Integer, ByRef oParent As Object) As Boolean
        ' Return value; every early exit returns False directly, and the executable route never
        ' sets it.
        Dim bRes As Boolean = False
        Dim nAddRes As Integer = 0
        Dim bConSempre As Boolean = False
        Dim bComParam As Boolean = False

        Dim strNomeFileDaApri As String = ""
        Dim strFormDaApri As String = ""
        Dim strOpzioni As String = ""

        Dim arrTmp() As String = Nothing
        Dim bWasStaticFromCache As Boolean = False

        ' Upper-casing lets every later comparison against upper-case literals and suffixes be
        ' exact, and the ByRef arguments return upper-cased to the caller.
        strClasse = strClasse.ToUpper
        strServer = strServer.ToUpper
        strNomeFile = strNomeFile.ToUpper
        ' An embedded child cannot be modal and is never recorded as recent, whatever the caller
        ' passed.
        If Not oParent Is Nothing Then
            bModal = False
            bNoAddRecent = True
        End If

        ' Dashes count as underscores in class names, so both spellings of these two generic child
        ' classes are refused.
        Dim strTmpChild As String = strClasse.Replace("-", "_")
        If strTmpChild = "FRM__CHIL" OrElse strTmpChild = "CLS__CHIL" Then
            Return False
        End If

        ' A trailing "_T" is stripped so the base form is resolved, e.g. "FRMXYZ_T" becomes
        ' "FRMXYZ"; the "_T" variant is picked again later by scanning the assembly in
        ' touch-screen or forced mode.
        If strClasse.Length > 2 Then
            If strClasse.Substring(strClasse.Length - 2).ToUpper = "_T" Then
                strClasse = strClasse.Substring(0, strClasse.Length - 2)
            End If
        End If

        ' With no company selected, only the listed server or class pairs may run: each empty
        ' ElseIf lets the call through, and anything else raises a warning event and returns
        ' False.
        If oApp.Ditta.Trim = "" Then
            Dim strTmpServer As String = strServer.Replace("-", "_")
            'programmi consentiti anche senza ditta selezionata
            If strTmpServer = "BS__ANAZ" OrElse strTmpChild = "FRM__ANAZ" Then
            ElseIf strTmpServer = "BS__PCON" OrElse strTmpChild = "FRM__PCON" Then
            ElseIf strTmpServer = "BS__ANAG" OrElse strTmpChild = "FRM__ANAG" Then
            ElseIf strTmpServer = "BSIEIMGS" OrElse strTmpChild = "FRMIEIMGS" Then
            ElseIf strTmpServer = "BSRGCONF" OrElse strTmpChild = "FRMRGCONF" Then
            ElseIf strTmpServer = "BS__INSG" OrElse strTmpChild = "FRM__INSG" Then
            Else
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129128651511171875, "ATTENZIONE!" & vbCrLf & "Non è stata selezionata nessuna ditta." & vbCrLf & "Eseguire un 'cambio ditta' o crearne una." & vbCrLf & "Gli unici programmi abilitati sono:" & vbCrLf & " . Tipologie PDC" & vbCrLf & " . Anagrafiche Generali" & vbCrLf & " . Anagrafica Ditta" & vbCrLf & " . Inizializzazione Database Azienda")))
                Return False
            End If
        End If

        ' A leading "§" is dropped before any prefix tests on the server.
        If strServer.StartsWith("§", StringComparison.CurrentCultureIgnoreCase) Then strServer = strServer.Substring(1)

        bConSempre = False

        ' A non-empty ComParam wins and is copied into Param, created if absent, together with the
        ' company; otherwise the caller's Param supplies ComParam, so both carry the same string
        ' from here on.
        If ComParam <> "" Then
            bComParam = True
            If Param Is Nothing Then Param = New CLE__CLDP

            Param.Ditta = strDitta
            Param.strParam = ComParam
        Else
            If Not Param Is Nothing Then ComParam = Param.strParam
        End If


        If bConSempre = False Then
            ' For "BS" servers the names are derived by swapping prefixes: server "BS__ANAG" gives
            ' file "BN__ANAG", and class "CLS__ANAG" gives form "FRM__ANAG"; the class needs at
            ' least three characters.
            If strServer.StartsWith("BS", StringComparison.CurrentCultureIgnoreCase) Then
                strNomeFileDaApri = "BN" & strServer.Replace("-", "_").Substring(2)

                strFormDaApri = "FRM" & strClasse.Replace("-", "_").Substring(3)


            Else
                strNomeFileDaApri = strNomeFile
                strFormDaApri = strClasse
            End If
            ' Non-executable targets may be redirected here, because TrovaFormPersDLLMAP2 receives
            ' both names ByRef.
            If Not strNomeFileDaApri.ToUpper.EndsWith(".EXE") Then
                TrovaFormPersDLLMAP2(strNomeFileDaApri, strFormDaApri, True)
            End If

            strOpzioni = CLN__STD.NTSCStr(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CHILD_" & strNomeFileDaApri & "." & strFormDaApri, " ", " ", " "))
            'se vuota provo a vedere se esiste solo il nome senza estensione in setting
            If strOpzioni.Trim = "" Then
                strOpzioni = CLN__STD.NTSCStr(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CHILD_" & strNomeFileDaApri, strNomeFileDaApri, " ", strNomeFileDaApri))
            End If

            ' A result equal to the file name leaves the names untouched; any other value must be
            ' "file;form", because element 1 is read without a check.
            If strOpzioni <> strNomeFileDaApri Then
                arrTmp = strOpzioni.Split(";"c)
                strNomeFileDaApri = arrTmp(0)
                strFormDaApri = arrTmp(1)
            End If
        End If

        If oApp.Batch Then
            bConSempre = False
        End If

        ' When the resolved DLL exists, its names are adopted and the server becomes the "SytaVan"
        ' marker, which routes the call to the .NET child branch below; a "BS" server therefore
        ' reaches RunChildCom only when no such DLL is found.
        If EsisteChildNet(strNomeFileDaApri & ".DLL") = True Then
            strNomeFile = strNomeFileDaApri
            strClasse = strFormDaApri
            strServer = "SytaVan"
        Else
            ' NetOnly users cannot fall back to other routes, so a missing DLL with the marker
            ' server or a non-empty class ends with an error event.
            If oApp.User.NetOnly AndAlso (strServer = "SytaVan" OrElse strClasse <> "") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130409240636975887, "Il file '|" & strNomeFileDaApri & "|.DLL' non è stato trovato." & vbCrLf & "Impossibile avviare il programma.")))
                Return False
            End If
        End If


        If strServer.StartsWith("BS", StringComparison.CurrentCultureIgnoreCase) Then

            ' "NUOV;0" and "APRI;0" are cleared rather than forwarded to RunChildCom.
            If ComParam = "NUOV;0" Then
                ComParam = ""
            End If
            If ComParam = "APRI;0" Then
                ComParam = ""
            End If

            ' Modal calls with a company get a "*DITTA*:" header, followed by the company padded
            ' to 12 characters, in front of the original parameters.
            If bModal And strDitta.Trim <> "" Then
                ComParam = "*DITTA*:" & strDitta.PadRight(12) & ComParam
            End If

            bRes = oCld.RunChildCom(strServer, strClasse, ComParam, bModal)

            ' After a successful modal run, ComParam as it stands after the call is copied back
            ' into Param for the caller.
            If bRes And bModal Then
                If Not Param Is Nothing Then Param.strParam = ComParam
            End If
        Else
            'Ad esempio invoca la classe dell'EXE senza doverlo fare partire, non è un child, ma un programma che richiamo direttamente dal menu.
            If strServer.ToUpper.IndexOf(".EXE") = -1 And strServer <> "SytaVan" And strClasse <> "" Then
                strNomeFile = strClasse
                strClasse = "FRM" & strClasse.Substring(2)
                strServer = "SytaVan"
                If Param Is Nothing Then Param = New CLE__CLDP
                ComParam = ""

            End If

            ' What remains here is either an executable or some other server string, and both are
            ' started as an external process, except under IsBis().
            If strServer.IndexOf(".EXE", StringComparison.CurrentCultureIgnoreCase) > -1 Or strServer <> "SytaVan" Then

                If IsBis() Then
                    ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131015691071648890, "Da SBC non è possibile avviare degli eseguibili!")))
                Else

                    Dim strParamExe As String = ""
                    ' Everything after the first space is the argument string; the server keeps
                    ' only the path before it.
                    If strServer.IndexOf(" ") > -1 Then
                        strParamExe = strServer.Substring(strServer.IndexOf(" ")).Trim
                        strServer = strServer.Substring(0, strServer.IndexOf(" ")).Trim
                    End If


                    Try
                        ' "%APPDIR%" is replaced by the "ExtAppDir" option value.
                        If strServer.IndexOf("%APPDIR%") > -1 Then
                            strServer = strServer.Replace("%APPDIR%", CLN__STD.NTSCStr(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "ExtAppDir", "", " ", "")))
                        End If

                        ' The four placeholders are replaced in sequence, so text introduced by an
                        ' earlier replacement can itself be matched by a later one.
                        strParamExe = strParamExe.Replace("%A", oApp.Db.Nome).Replace("%D", oApp.Ditta).Replace("%U", oApp.User.Nome).Replace("%P", oApp.User.Pwd)

                        Process.Start(strServer, strParamExe)
                    Catch ex As Exception
                        ' A start failure reports the full command line and the exception message,
                        ' then returns False.
                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128403966005182000, "Errore in avvio di: '|" & strServer & " " & strParamExe & "|' |" & vbCrLf & ex.Message & "|")))
                        Return False
                    End Try
                End If
            Else

                ' The .NET branch always uses the names resolved by the option lookup and the DLL
                ' check.
                strNomeFile = strNomeFileDaApri
                strClasse = strFormDaApri


                ' Under IsBis the "FRM__MENU_X" form is never recorded as recent, and the user's
                ' SocialUser flag is refreshed from the first operator row, so the lookup must
                ' return at least one row.
                If IsBis() And strClasse = "FRM__MENU_X" Then
                    bNoAddRecent = True
                    Dim dttRes As New DataTable
                    oCldMenu.ValCodiceDb(oApp.User.Nome, "", "OPERAT", "S", "", dttRes, "", "", "")
                    oApp.User.SocialUser = CLN__STD.NTSCStr(dttRes.Rows(0).Item("opSutipouser"))
                    dttRes.Clear()
                End If

                Dim oChildDLL As Object = Nothing

                Dim strErrIstanziaDLL As String = ""
                ' bRes now records whether NTSIstanziaDLL_PJ produced an object; the file passed
                ' has "BN" in place of its first two characters, and "*" is appended to the class
                ' in touch-screen or forced mode.
                bRes = CLN__STD.NTSIstanziaDLL_PJ(oApp.ServerDir, oApp.NetDir, "BN" & strNomeFile.Substring(2), oChildDLL, strErrIstanziaDLL, strClasse & IIf(oApp.bTouchScreen Or bForzaFormT, "*", "").ToString, strNomeFile)

                ' An instantiation error is only reported; execution continues, and the reflection
                ' fallback below is used because bRes is False.
                If strErrIstanziaDLL <> "" Then
                    ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129502627321650391, "Errore in NTSIstanziaDLL_PJ: '|" & strErrIstanziaDLL & "|")))
                End If

                ' AddChild registers the instance: 0 means create and show it, 1 means it is
                ' already open, and any other value was already reported by AddChild.
                nAddRes = oCld.AddChild(strNomeFile, strClasse.PadRight(3), True, nInstance, bModal, Not bNoAddRecent)


                Select Case nAddRes
                    Case 0
                        Try
                            '---DA CLASSE NET---
                            Dim oChildNet As Object = Nothing
                            Dim strTmpClasse As String = ""

                            ' A cached instance skips creation, Init, logging and ChildCacheAdd,
                            ' and the flag keeps it from being disposed after a modal run.
                            If ChildCacheGet(strNomeFile, strClasse, nInstance, bModal, strDitta, Param, Nothing, oChildNet, False) Then
                                'La prende da cache
                                bWasStaticFromCache = True
                            Else

                                ' Taken before creation and stored on the child as dtStartMenu
                                ' once it is initialised.
                                Dim dtStartMenu As Date
                                dtStartMenu = Date.Now

                                ' The object from NTSIstanziaDLL_PJ is preferred; otherwise the
                                ' DLL is loaded from NetDir.
                                If bRes Then
                                    oChildNet = oChildDLL
                                Else

                                    Dim asmLib As Reflection.Assembly

                                    Try
                                        ' A load failure also closes the registration made by
                                        ' AddChild before returning False, so no orphan entry is
                                        ' left.
                                        asmLib = System.Reflection.Assembly.LoadFrom(oApp.NetDir & strSep & strNomeFile & ".DLL")
                                    Catch ex As Exception
                                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128389201334586000, "Programma / Child: '|" & oApp.NetDir & strSep & strNomeFile & ".DLL|' non trovato." & vbCrLf & "Oppure non trovata una DLL da cui dipende") & IIf(IsWin64Bit(), vbCrLf & "Oppure DLL non compilata in modalità 64bit", "").ToString))
                                        oCld.CloseChild(strNomeFile, strClasse, nInstance)
                                        Return False
                                    End Try

                                    ' The full type name is built as server, workspace and class
                                    ' joined by dots, e.g. "SytaVan.FRMXYZ" when the workspace is
                                    ' empty.
                                    If strServer <> "" Then
                                        strTmpClasse = strServer & "."
                                    End If

                                    If strWorkspace <> "" Then
                                        strTmpClasse &= strWorkspace & "."
                                    End If
                                    strTmpClasse &= strClasse

                                    Dim typItem As System.Type

                                    ' Variant suffixes are chosen by case-insensitive containment,
                                    ' so the first type whose full name contains the candidate
                                    ' wins. FRIENDLY tries "_F". Outside IsBis or on "WIN",
                                    ' touch-screen or forced mode tries "_T", then forced "_X" is
                                    ' tried and can append after it. Otherwise "_X" is preferred,
                                    ' with "_T" as the fallback.
                                    If FRIENDLY Then
                                        For Each typItem In asmLib.GetTypes
                                            If typItem.FullName.IndexOf(strTmpClasse & "_F", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                                strTmpClasse &= "_F"
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        If Not IsBis() Or oApp.SO_TYPE = "WIN" Then
                                            If oApp.bTouchScreen Or bForzaFormT Then
                                                For Each typItem In asmLib.GetTypes
                                                    If typItem.FullName.IndexOf(strTmpClasse & "_T", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                                        strTmpClasse &= "_T"
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            If bForzaFormX Then
                                                For Each typItem In asmLib.GetTypes
                                                    If typItem.FullName.IndexOf(strTmpClasse & "_X", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                                        strTmpClasse &= "_X"
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        Else
                                            For Each typItem In asmLib.GetTypes
                                                If typItem.FullName.IndexOf(strTmpClasse & "_X", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                                    strTmpClasse &= "_X"
                                                    Exit For
                                                End If
                                            Next
                                            If Not strTmpClasse.ToUpper.EndsWith("_X") Then
                                                For Each typItem In asmLib.GetTypes
                                                    If typItem.FullName.IndexOf(strTmpClasse & "_T", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                                        strTmpClasse &= "_T"
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If

                                    End If

                                    ' Only the marker and a dot are left when both the class and
                                    ' the workspace are empty, so this is reported as a missing
                                    ' program and the registration is closed.
                                    If strTmpClasse = "SytaVan." Then
                                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128389201334586001, "Programma / Child: '|" & oApp.NetDir & strSep & strNomeFile & ".DLL|' non trovato." & vbCrLf & "Oppure non trovata una DLL da cui dipende") & IIf(IsWin64Bit(), vbCrLf & "Oppure DLL non compilata in modalità 64bit", "").ToString))

                                        oCld.CloseChild(strNomeFile, strClasse.PadRight(3), nInstance)
                                        Return False
                                    End If


                                    ' The lookup throws and ignores case, so a missing type goes
                                    ' to the outer Catch, which closes the registration when not
                                    ' embedded and rethrows.
                                    Dim typForm As System.Type = asmLib.GetType(strTmpClasse, True, True)

                                    'Crea istanza del form/oggetto menu .....................................................................
                                    oChildNet = Activator.CreateInstance(typForm)
                                    '........................................................................................................

                                End If

                                '--------------------------------Inizializza Form BusNet------------------------------------------------------

                                If IsBis AndAlso oApp.User.SocialUser <> "N" AndAlso strClasse = "FRMMENU" Then

                                    ' For social users under IsBis, the menu form is wired
                                    ' late-bound and started through InitMenu with "*SBS*" instead
                                    ' of Init; a False result closes the registration.
                                    oChildNet.oMenu = Me
                                    oChildNet.oApp = App
                                    oChildNet.DittaCorrente = oApp.Ditta


                                    If (Not oChildNet.InitMenu("", "*SBS*", Nothing, Nothing, "")) Then
                                        oCld.CloseChild(strNomeFile, strClasse, nInstance)
                                        Return False
                                    End If
                                Else

                                    Try
                                        Try
                                            ' The form is moved off-screen while Init runs; errors
                                            ' are ignored because the object may not expose Top.
                                            oChildNet.Top = -10000
                                        Catch ex As Exception
                                        End Try

                                        ' A failed Init closes the registration, ignoring errors
                                        ' from the close itself, and returns False.
                                        If oChildNet.Init(Me, Param, strDitta) = False Then
                                            Try
                                                oCld.CloseChild(strNomeFile, strClasse, nInstance)
                                            Catch

                                            End Try
                                            Return False
                                        End If


                                        ' The instance number is stored only after a successful
                                        ' Init.
                                        oChildNet.nIstance = nInstance

                                    Catch ex As Exception
                                        ' The exception text is cut to 2000 characters plus "..."
                                        ' before it goes into the message.
                                        Dim strEx As String = ex.ToString
                                        If strEx.Length > 2000 Then
                                            strEx = strEx.Substring(0, 2000) & "..."
                                        End If
                                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130511915561072791, "Impossibile eseguire il componente '|" & strNomeFile & "|' dal menu di Business NET." & vbCrLf & vbCrLf & "Errore: |" & strEx & "|")))
                                        Try
                                            oCld.CloseChild(strNomeFile, strClasse, nInstance)
                                        Catch

                                        End Try
                                        Return False
                                    End Try
                                End If

                                oChildNet.dtStartMenu = dtStartMenu
                                ' Binds the new object to the registration made by AddChild, so
                                ' later lookups by file, class and instance find it.
                                oCld.SetObjChild(strNomeFile, strClasse, oChildNet, nInstance)

                                ' The description is cleared after logging, so the code below
                                ' looks it up afresh from the menu data.
                                If bScriviActlogL = True Then
                                    oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, oApp.Tr(Me, 131698985798546216, "Avvio programma ") & DescrizioneProgrammaPerLog(strServer, strNomeFile, strClasse, nInstance, strDesProgramma), "EXE", CpuGetPcName)
                                    strDesProgramma = "" 'lo sbianco perché è stato già usato per il log
                                End If

                                ' Only newly created instances reach here; cached ones skip this
                                ' whole block.
                                ChildCacheAdd(strNomeFile, strClasse, nInstance, bModal, oChildNet, bWasStaticFromCache)

                            End If

                            'FORM BUSNET
                            If Not oParent Is Nothing Then
                                ' An embedded child becomes borderless, fills the parent and stops
                                ' being top-level, which is needed before it can be parented.
                                oChildNet.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                                oChildNet.Dock = Windows.Forms.DockStyle.Fill
                                oChildNet.TopLevel = False
                                oChildNet.parent = oParent
                                oChildNet.Show()
                                oChildNet.activate()
                            ElseIf bModal Then
                                ' ShowDialog blocks until the form closes; Param's string then
                                ' goes back into ComParam, and a form not taken from the cache is
                                ' disposed.
                                oChildNet.ShowDialog()
                                If Not Param Is Nothing Then ComParam = Param.strParam
                                If Not bWasStaticFromCache Then
                                    If Not oChildNet Is Nothing Then
                                        oChildNet.dispose()
                                    End If
                                    oChildNet = Nothing
                                End If
                            Else
                                'FORM STAND ALONE
                                If Not frmBusnet Is Nothing Then
                                    ' A stand-alone form is owned by frmBusnet and, outside IsBis,
                                    ' becomes an MDI child when frmBusnet is an MDI container.
                                    oChildNet.Owner = frmBusnet
                                    If Not IsBis AndAlso Not frmBusnet Is Nothing Then
                                        If CType(frmBusnet, Form).IsMdiContainer Then
                                            CType(oChildNet, Form).MdiParent = CType(frmBusnet, Form)
                                        End If
                                    End If
                                End If
                                oChildNet.Show()
                                oChildNet.activate()
                            End If
                            bRes = True
                        Catch ex As Exception
                            ' The registration is closed only for non-embedded children; the error
                            ' is then rethrown, so the caller gets an exception instead of False.
                            If oParent Is Nothing Then oCld.CloseChild(strNomeFile, strClasse, nInstance)
                            bRes = False
                            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
                        End Try

                    Case 1
                        ' Already open: PassaA switches to the existing instance.
                        PassaA(strNomeFile, strClasse, nInstance)

                    Case Else
                        ' Errore, già gestito nella routine chiamata

                End Select

            End If

        End If


        ' Only successful non-executable launches through the marker or a "BS" server get a
        ' description and a recent entry; otherwise the ByRef description is cleared.
        If bRes AndAlso strServer.IndexOf(".EXE", StringComparison.CurrentCultureIgnoreCase) = -1 AndAlso (strServer = "SytaVan" OrElse strServer.StartsWith("BS", StringComparison.CurrentCultureIgnoreCase)) Then
            If strDesProgramma = "" Then
                If strServer.StartsWith("BS", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Lookups run in order until one is non-empty: for file "BN__ABC" they are
                    ' ("BN__ABC", class), ("BS__ABC", "CLS__ABC"), then ("BN__ABC", "").
                    strDesProgramma = oCldMenu.GetDescrProgr(strServer, strClasse)
                Else
                    strDesProgramma = oCldMenu.GetDescrProgr(strNomeFile, strClasse)
                    If strDesProgramma = "" Then
                        strDesProgramma = oCldMenu.GetDescrProgr("BS" & strNomeFile.Substring(2), "CLS" & strNomeFile.Substring(2))
                    End If
                    If strDesProgramma = "" Then
                        strDesProgramma = oCldMenu.GetDescrProgr("BN" & strNomeFile.Substring(2), "")
                    End If
                End If
            End If
            ' If no description is found, "server.class" is used for servers and the file name for
            ' the marker.
            If strServer <> "SytaVan" Then
                If strDesProgramma = "" Then strDesProgramma = strServer & "." & strClasse
                If Not bNoAddRecent Then
                    AddRecent(IIf(bConSempre, "§", "").ToString & strServer, strClasse, strDesProgramma)
                End If
            Else
                If strDesProgramma = "" Then strDesProgramma = strNomeFile
                If Not bNoAddRecent Then
                    AddRecent(strNomeFile, strClasse, strDesProgramma)
                End If
            End If
        Else
            strDesProgramma = ""
        End If

        ' Non-embedded, non-modal launches outside restricted and batch mode raise "ADDPASSAA"
        ' with description, file or server, class, an empty field and instance, separated by "|".
        If bRes AndAlso oParent Is Nothing Then
            If strDesProgramma <> "" AndAlso Not bModal AndAlso Not (oApp.AvvioRestrict) AndAlso Not oApp.Batch Then
                If strServer = "SytaVan" Then
                    ThrowRemoteEvent(New NTSEventArgs("ADDPASSAA", strDesProgramma & "|" & strNomeFile & "|" & strClasse & "||" & nInstance))
                Else
                    ThrowRemoteEvent(New NTSEventArgs("ADDPASSAA", strDesProgramma & "|" & strServer & "|" & strClasse & "||" & nInstance))
                End If
            End If
        End If

        ' Assigning to the function name sets the return value.
        RunChild = bRes

    End Function


#End Region


End Class 'CLE__MENU
