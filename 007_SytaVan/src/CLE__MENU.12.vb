' Opens zoom forms loaded by reflection from DLLs, rewrites form and DLL names from mapping files,
' forwards child-program and procedure calls to oCld, keeps the recent-programs list, and parses
' startup parameters. RunZoomNet either reuses a cached form or loads the DLL, picks a suffixed
' type variant, initialises and caches the form, then shows it modally. The recent list is stored
' as one "§"-joined setting string. GetRecent turns each "KEY DESCR" entry into "DESCR", 100
' spaces, " |", then KEY. AddRecent depends on that layout to rebuild keys before saving.
' SpezzaParametri strips "/MODE=" before splitting the remaining positional fields.
Imports System.IO
Imports System.Reflection
Imports SytaVan.CLN__STD

Partial Public Class CLE__MENU

    ''' <summary>
    ''' Returns True once the form has been shown and closed; any failure closes child instance 1
    ''' and is rethrown as NTSException. In a web app the call is handed to frmBusweb and nothing is
    ''' loaded here.
    ''' </summary>
    Public Function RunZoomNet(ByVal strServer As String, ByVal strClasse As String, ByVal strWorkspace As String, ByVal strNomeFile As String, ByVal strNomeZoom As String, ByVal strDitta As String, Optional ByRef Param As Object = Nothing) As Boolean
        Dim assValue As Assembly
        Dim objType As Type
        Dim objForm As Object = Nothing
        Dim ofrmBusJs As Object
        Dim strFullNameType As String = ""
        Dim oScriptInterno As Object = Nothing
        Dim strScript As String = ""
        Dim bIsCached As Boolean = False
        Dim dtStart As Date

        Try
            If IsWebApp() Then
                frmBusweb.RunZoomNet(strServer, strClasse, strWorkspace, strNomeFile, strNomeZoom, strDitta, Param)
                Return True
            End If

            '27/01/2010 PATCH PER NON APRIRE LO SHOW DI UN FORM GIA APERTO
            If ChildCacheGet(strNomeFile, strClasse, 0, True, strDitta, Nothing, Param, objForm, True) Then
                bIsCached = True
            Else
                ' The start time is taken only for a newly created form and handed to it as
                ' dtStartMenu.
                dtStart = Date.Now

                ' A missing DLL makes LoadFrom throw, which goes to the outer handler.
                assValue = Assembly.LoadFrom(oApp.NetDir & strSep & strNomeFile & ".DLL")

                ' Empty parts are skipped, so server "A", empty workspace and class "FRMX" give
                ' "A.FRMX"; with both empty the name is just the class.
                If strServer <> "" Then strFullNameType = strServer & "."
                If strWorkspace <> "" Then strFullNameType = strFullNameType & strWorkspace & "."

                strFullNameType = strFullNameType & strClasse
                If FRIENDLY Then
                    For Each objType In assValue.GetTypes()
                        ' This tests equality, ignoring case. The suffix is added only when a type
                        ' named exactly ...Y_F exists.
                        If String.Equals(objType.FullName, strFullNameType & "_F", StringComparison.InvariantCultureIgnoreCase) Then
                            strFullNameType = strFullNameType & "_F"
                            Exit For
                        End If
                    Next
                Else
                    '28/03/2012 abilita-disabilita versione
                    If Not IsBis() Or oApp.SO_TYPE = "WIN" Then
                        ' Unlike the FRIENDLY branch, these searches match a substring, so any
                        ' type whose full name contains "A.FRMX_T" selects the suffix. The _X
                        ' search runs after the _T one on the possibly suffixed name, so it then
                        ' looks for "..._T_X".
                        If oApp.bTouchScreen Or bForzaFormT Then
                            For Each objType In assValue.GetTypes()
                                If objType.FullName.IndexOf(strFullNameType & "_T", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                    strFullNameType = strFullNameType & "_T"
                                    Exit For
                                End If
                            Next
                        End If
                        If bForzaFormX Then
                            For Each objType In assValue.GetTypes()
                                If objType.FullName.IndexOf(strFullNameType & "_X", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                    strFullNameType = strFullNameType & "_X"
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        '28/03/2012 abilita-disabilita versione
                        For Each objType In assValue.GetTypes()
                            If objType.FullName.IndexOf(strFullNameType & "_X", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                strFullNameType = strFullNameType & "_X"
                                Exit For
                            End If
                        Next
                        If Not strFullNameType.ToUpper().EndsWith("_X") Then
                            For Each objType In assValue.GetTypes()
                                If objType.FullName.IndexOf(strFullNameType & "_T", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                    strFullNameType = strFullNameType & "_T"
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                ' With throwOnError and ignoreCase both True, a missing type throws instead of
                ' returning Nothing.
                objType = assValue.GetType(strFullNameType, True, True)
                objForm = Activator.CreateInstance(objType)
                ' The member is set late-bound, and the empty Catch lets forms without
                ' CHILD_IS_ZOOM still open.
                Try
                    'SEGNALO CHE STO AVVIANDO UNA MASCHERA DI TIPO ZOOM
                    objForm.CHILD_IS_ZOOM = True
                Catch ex As Exception

                End Try
                ' A script failure is only reported as a remote event, so the form still opens
                ' without a script.
                Try
                    '26/04/2013 se android o iOS non mando lo script
                    If IOS Or ANDROID Then
                    Else
                        ' The script is looked for as ServerDir, Script, then the DLL name with
                        ' ".NTS"; it is attached only when MakeScript succeeds and returns an
                        ' object.
                        If oApp.MakeScript(oApp.ServerDir & strSep & "Script" & strSep & strNomeFile & ".NTS", strNomeFile & "VBS", oScriptInterno, "") Then
                            If Not oScriptInterno Is Nothing Then objForm.NTSScript = oScriptInterno
                        End If
                    End If
                Catch ex As Exception
                    ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 127791222108750000, "BE__MENU->RunChild: Errore in fase di avvio zoom: Server = |" & strServer & "| - Classe = |" & strClasse & "|" & vbCrLf & "|" & ex.ToString() & "|")))
                End Try
                objForm.Top = -10000
                ' Init receives this menu object, the zoom name, the caller's Param and the
                ' company code.
                objForm.Init(Me, strNomeZoom, Param, strDitta)
                objForm.dtStartMenu = dtStart

                ' The new form is cached after Init, so the next call with the same file and class
                ' takes the ChildCacheGet path.
                ChildCacheAdd(strNomeFile, strClasse, 0, True, objForm, bIsCached)
            End If

            ' ShowDialog blocks until the form closes, for both cached and new forms.
            objForm.ShowDialog()

            ' The form is disposed only while bIsCached is still False.
            If Not bIsCached Then
                If Not objForm Is Nothing Then objForm.dispose()
                objForm = Nothing
            End If
            Return True

        Catch exCLD As Exception
            ' Instance 1 of this file and class is closed before the error is wrapped and
            ' rethrown.
            oCld.CloseChild(strNomeFile, strClasse, 1)
            Throw New NTSException(GestError(exCLD, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Runs the mapping with bDaRunchild False, so matches in DLLMAPEX.INI are applied.
    ''' GestErrorCallThrow decides whether an error is thrown or only raised as a remote event.
    ''' </summary>
    Public Overridable Sub TrovaFormPersDLLMAP(ByRef strNomeFileNet As String, ByRef strNomeClasseNet As String)
        Try
            TrovaFormPersDLLMAP2(strNomeFileNet, strNomeClasseNet, False)

        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites both ByRef names in place, and only when not FRIENDLY. DLLMAP.INI is read first and
    ''' DLLMAPEX.INI second, and the second file compares against names the first may already have
    ''' changed. A missing file is skipped; a row with too few fields throws into the handler below.
    ''' </summary>
    Public Overridable Sub TrovaFormPersDLLMAP2(ByRef strNomeFileNet As String, ByRef strNomeClasseNet As String, ByVal bDaRunchild As Boolean)
        Dim sr As StreamReader
        Dim strRiga As String
        Dim strCmd() As String

        Dim srX As StreamReader
        Dim strRigaX As String
        Dim strCmdX() As String

        Try
            If Not FRIENDLY Then
                'CONTROLLO SE INTERFACCE VECCHIE O NUOVE
                If File.Exists(oApp.ServerDir & "\Script\DLLMAP.INI") Then
                    sr = New StreamReader(oApp.ServerDir & "\Script\DLLMAP.INI")
                    Try
                    strRiga = ""
                    Do While Not sr.EndOfStream()
                        strRiga = sr.ReadLine().ToUpper()

                        If strRiga.Trim() <> "" Then
                            ' Lines are uppercased and split on "|" as "*" | source | new file |
                            ' new class. Rows not starting with "*" are ignored, and the first
                            ' matching row wins. The mapped names come back uppercased, with any
                            ' "SYTAVAN." prefix removed from the class.
                            strCmd = strRiga.Split("|"c)

                            ' A source with "." must equal FILE.CLASS exactly. Without one, the
                            ' file must match and the class must contain the file name minus its
                            ' first two characters. Example: file BNVEBOLL gives VEBOLL, which
                            ' FRMVEBOLL contains.
                            If strCmd(0).Trim = "*" Then
                                If strCmd(1).Contains(".") Then
                                    If strCmd(1).ToUpper = strNomeFileNet.ToUpper & "." & strNomeClasseNet.ToUpper Then
                                        strNomeFileNet = strCmd(2)
                                        strNomeClasseNet = strCmd(3).ToUpper().Replace("SYTAVAN.", "")
                                        Exit Do
                                    End If
                                Else
                                    If strCmd(1).ToUpper = strNomeFileNet.ToUpper AndAlso strNomeClasseNet.IndexOf(strNomeFileNet.Substring(2), StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                        strNomeFileNet = strCmd(2)
                                        strNomeClasseNet = strCmd(3).ToUpper().Replace("SYTAVAN.", "")
                                        Exit Do
                                    End If
                                End If
                            End If
                        End If
                    Loop
                    Finally
                    ' Closing in Finally releases DLLMAP.INI even when a short row throws.
                    sr.Close()
                    End Try
                End If

                'CONTROLLO SE INTERFACCE VECCHIE O NUOVE
                If File.Exists(oApp.ServerDir & "\Script\DLLMAPEX.INI") Then
                    srX = New StreamReader(oApp.ServerDir & "\Script\DLLMAPEX.INI")
                    strRigaX = ""
                    Do While Not srX.EndOfStream()
                        strRigaX = srX.ReadLine().ToUpper()

                        ' Rows are skipped when blank, without ".", or starting with an apostrophe
                        ' or "#". The layout is source | new file | new class, with no "*" column.
                        If strRigaX.Trim() <> "" And strRigaX.Contains(".") AndAlso Not strRigaX.StartsWith("'") AndAlso Not strRigaX.StartsWith("#") Then
                            strCmdX = strRigaX.Split("|"c)

                            If strCmdX(0).Contains(".") Then
                                ' The second form builds "BN", the file from its third character,
                                ' ".FRM", and the class from its fourth character. Example: file
                                ' XXVEBOLL and class ABCVEBOLL give BNVEBOLL.FRMVEBOLL. PadRight
                                ' stops Substring from throwing on short names.
                                If strCmdX(0).ToUpper = strNomeFileNet.ToUpper & "." & strNomeClasseNet.ToUpper Or
                                    strCmdX(0).ToUpper = "BN" & strNomeFileNet.PadRight(2).Substring(2).ToUpper & ".FRM" & strNomeClasseNet.PadRight(3).Substring(3).ToUpper Then
                                    If strCmdX(0).Contains(".") And bDaRunchild Then
                                    Else
                                        strNomeFileNet = strCmdX(1)
                                        strNomeClasseNet = strCmdX(2).ToUpper().Replace("SYTAVAN.", "")
                                        Exit Do
                                    End If
                                End If
                            End If
                        End If
                    Loop
                    srX.Close()
                End If
            End If

        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
            Return
        End Try

    End Sub

    Public Function RunIeImex(ByVal strDitta As String, ByVal lProfilo As Integer, ByVal strTabellaIN As String, ByVal strTabellaOU As String, ByVal strPath As String, ByVal strWHERE As String, Optional ByVal lTimeOut As Integer = -2) As Boolean
        Try
            ' lTimeOut, -2 when omitted, is passed on unchanged; errors come back as NTSException.
            Return oCld.RunIeImex(strDitta, lProfilo, strTabellaIN, strTabellaOU, strPath, strWHERE, lTimeOut)

        Catch exCLD As Exception
            Throw New NTSException(GestError(exCLD, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Function RunAlertProced(ByRef strDitta() As String, ByVal lProcedura As Integer, ByRef strMsg() As String, ByRef strCodLead() As String, ByRef strParam1() As String, ByRef strParam2() As String, ByRef strParam3() As String, ByRef strParam4() As String, ByRef strParam5() As String, ByRef strParam6() As String, ByRef strParam7() As String, ByRef strParam8() As String, ByRef strParam9() As String, ByRef strParam10() As String, ByRef strParam11() As String, ByRef strParam12() As String, ByRef strParam13() As String, ByRef strParam14() As String, ByRef strParam15() As String, ByRef strParam16() As String, ByRef strParam17() As String, ByRef strParam18() As String, ByRef strParam19() As String, ByRef strParam20() As String, ByRef strConto() As String, ByVal strCodditt As String) As Boolean
        Try
            ' The arrays are passed ByRef so oCld can fill or replace them for the caller.
            Return oCld.RunAlertProced(strDitta, lProcedura, strMsg, strCodLead, strParam1, strParam2, strParam3, strParam4, strParam5, strParam6, strParam7, strParam8, strParam9, strParam10, strParam11, strParam12, strParam13, strParam14, strParam15, strParam16, strParam17, strParam18, strParam19, strParam20, strConto, strCodditt)

        Catch exCLD As Exception
            Throw New NTSException(GestError(exCLD, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Closes instance 1 without the event or log of the overload below; nothing is assigned to the
    ''' result, so it returns False.
    ''' </summary>
    Public Function CloseChild(ByVal strServer As String, ByVal strClasse As String) As Boolean
        oCld.CloseChild(strServer, strClasse, 1)
    End Function

    Public Function CloseChild(ByVal strServer As String, ByVal strClasse As String, ByVal nIstance As Integer) As Boolean
        oCld.CloseChild(strServer, strClasse, nIstance)

        ' The AGGPASSAA event with an empty message is raised after every close.
        ThrowRemoteEvent(New NTSEventArgs("AGGPASSAA", ""))

        ' A closing entry is logged only when both oApp.ScriviActlog2 and bScriviActlogL are set.
        ' Like the overload above, this returns False.
        If oApp.ScriviActlog2 AndAlso bScriviActlogL Then
            oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, oApp.Tr(Me, 131698983650076702, "Chiusura programma ") & Me.DescrizioneProgrammaPerLog("", strServer, strClasse, nIstance, ""), "EXE", CpuGetPcName())
        End If
    End Function

    Public Sub PassaA(ByVal strServer As String, ByVal strClasse As String, ByVal nIstance As Integer)
        oCld.PassaAChild(strServer, strClasse, nIstance)
    End Sub

    ''' <summary>
    ''' Puts the new entry first and appends the saved ones, skipping any equal to it. An empty
    ''' description leaves the list untouched.
    ''' </summary>
    Public Sub AddRecent(ByVal strServer As String, ByVal strClasse As String, ByVal strDescr As String)
        Dim strSetting, strRecentSaved As String
        Dim arRec As New ArrayList
        Dim strRec As String = ""
        Dim i As Integer

        Try
            If strDescr = "" Then Exit Sub

            If strClasse = "" Then
                ' "§" is removed from the server name because it separates entries in the saved
                ' string.
                strSetting = strServer.Replace("§", "") & " " & strDescr
            Else
                strSetting = strServer.Replace("§", "") & "." & strClasse & " " & strDescr
            End If

            strRecentSaved = strSetting

            ' True keeps saved entries that have no space, which pass through unchanged on the
            ' Else branch.
            If Not GetRecent(arRec, True) Then Exit Sub

            For i = 0 To arRec.Count - 1
                If arRec(i).ToString().IndexOf(Space(100) & " |") > -1 Then
                    ' Reverses GetRecent's layout: the part after the 100 spaces and " |" (hence
                    ' +102) is the key, and the text before them is the description. Example:
                    ' "Orders", 100 spaces, " |BNVE.FRM" gives "BNVE.FRM Orders".
                    strRec = arRec(i).ToString().Substring(arRec(i).ToString().IndexOf(Space(100) & " |") + 102).Trim() & " " & arRec(i).ToString().Substring(0, arRec(i).ToString().IndexOf(Space(100)) + 1).Trim()
                Else
                    strRec = arRec(i).ToString()
                End If

                ' This comparison is case-sensitive after trimming; GetRecent has already dropped
                ' duplicates ignoring case.
                If strRec.Trim() <> strSetting.Trim() Then strRecentSaved = strRecentSaved & "§" & strRec
                ' The exit comes after the entry is added, so at most 16 saved entries are
                ' examined, indexes 0 through 15.
                If i > 14 Then Exit For
            Next

            arRec.Clear()
            oCldMenu.SaveSettingBus("Recents", ".", ".", "List", strRecentSaved, " ", "SSS", "NNN", "NNN")

        Catch exC As Exception
            Throw New NTSException(GestError(exC, Me, "", oApp.InfoError, "", False))
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the list was built. On an error it logs to oApp.ErrorLogFile and returns
    ''' False, leaving arRec partly filled.
    ''' </summary>
    Public Function GetRecent(ByRef arRec As ArrayList, ByVal bAncheNoChildBus As Boolean) As Boolean
        Dim strSetting As String = ""
        Dim strRec As String = ""
        Dim i As Integer = 0
        Dim k As Integer = 0
        Dim ar() As String = Nothing

        Try
            arRec.Clear()

            strSetting = oCldMenu.GetSettingBus("Recents", ".", ".", "List", "", " ", "")
            ar = strSetting.Split("§"c)

            For i = 0 To ar.Length - 1
                strRec = ar(i)
                If strRec <> "" Then
                    ' Each entry splits at its first space into key and description. Entries with
                    ' no space are kept as-is only when bAncheNoChildBus is set.
                    k = strRec.IndexOf(" ")
                    If k > -1 Then
                        arRec.Add(strRec.Substring(k + 1) & Space(100) & " |" & strRec.Substring(0, k))
                    ElseIf bAncheNoChildBus Then
                        arRec.Add(strRec)
                    End If
                End If
            Next

            i = arRec.Count - 1

            ' Scans from the end and removes an entry when an earlier one matches ignoring case,
            ' so the first occurrence survives. Removing at i does not shift the indexes still to
            ' be checked. Example: ["A","b","a"] loses index 2.
            While i >= 0
                k = i - 1
                While k >= 0
                    If arRec(i).ToString().ToUpper() = arRec(k).ToString().ToUpper() Then
                        arRec.RemoveAt(i)
                        Exit While
                    End If
                    k = k - 1
                End While
                i = i - 1
            End While

            Return True

        Catch exC As Exception
            GestError(exC, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function

    ''' <summary>
    ''' Param is split on single spaces into positional fields; "*§§§*§§§*" inside a field becomes a
    ''' space. The sixth field may be /R or /B, and /B also sets both flags.
    ''' </summary>
    Private Sub SpezzaParametri(ByRef Param As String)
        Dim strCodFunzione, strParam1, strParam2, strParam3, strParam4 As String
        Dim ar1() As String
        Dim bRepElab As Boolean = False
        Dim bModBusiness As Boolean = False
        Dim strParam5 As String = ""
        Dim n1 As Integer = 0
        Dim n2 As Integer = 0

        strCodFunzione = "" : strParam1 = "" : strParam2 = "" : strParam3 = "Business" : strParam4 = ""
        bRepElab = False : bModBusiness = False : strParam5 = "" : n1 = 0 : n2 = 0
        Try
            ' The raw text is stored before "/MODE=" is removed.
            oApp.StartUpParams = Param
            ' Only the first /MODE= is honoured, found regardless of case. Its value runs to the
            ' next space, searched from one character after "=", or to the end. Example:
            ' "/MODE=TOUCH X" gives InputMode TOUCH and removes the first 12 characters, the
            ' following space included.
            n1 = Param.ToUpper().IndexOf("/MODE=")
            If n1 > -1 Then
                n2 = Param.IndexOf(" ", n1 + 7)
                If n2 = -1 Then n2 = Param.Length
                oApp.InputMode = Param.Substring(n1 + 6, n2 - n1 - 6).ToUpper()
                Param = Param.Remove(n1, Math.Min(n2 + 1, Param.Length) - n1)
            End If

            ' Consecutive spaces create empty fields that shift the later positions.
            ar1 = Param.Split(" "c)
            If ar1.Length > 0 Then strCodFunzione = ar1(0).Trim().Replace("*§§§*§§§*", " ")
            If ar1.Length > 1 Then strParam1 = ar1(1).Trim().Replace("*§§§*§§§*", " ")
            If ar1.Length > 2 Then strParam2 = ar1(2).Trim().Replace("*§§§*§§§*", " ")
            If ar1.Length > 3 Then strParam3 = ar1(3).Trim().Replace("*§§§*§§§*", " ")
            If ar1.Length > 4 Then strParam4 = ar1(4).Trim().Replace("*§§§*§§§*", " ")
            If ar1.Length > 5 Then
                If ar1(5).Trim().ToUpper() = "/R" Then bRepElab = True
                If ar1(5).Trim().ToUpper() = "/B" Then bModBusiness = True : bRepElab = True
            End If
            If bModBusiness Then
                ' /B overrides any InputMode taken from "/MODE=".
                oApp.InputMode = "STD"
            End If
            If ar1.Length > 6 Then strParam5 = ar1(6).Trim().Replace("*§§§*§§§*", " ")
            ' Param is rewritten with the first four fields before "." is replaced, so any "."
            ' stays in it. The fourth field defaults to "Business" when absent.
            Param = strCodFunzione & " " & strParam1 & " " & strParam2 & " " & strParam3

            'setto i parametri di MENU
            If strCodFunzione = "." Then strCodFunzione = ""
            ' A "." field means empty, except the fourth, which becomes "Business".
            If strParam1 = "." Then strParam1 = ""
            If strParam2 = "." Then strParam2 = ""
            If strParam3 = "." Then strParam3 = "Business"
            If strParam4 = "." Then strParam4 = ""
            If strParam5 = "." Then strParam5 = ""
            oApp.InitParametri(strCodFunzione, strParam1, strParam2, strParam3, strParam4, bRepElab, strParam5, bModBusiness)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Sub

End Class
