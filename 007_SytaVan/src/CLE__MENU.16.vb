' Business-layer half of a menu class: nearly every method forwards its arguments to the data
' object oCldMenu and returns its result, wrapping any exception through CLN__STD.GestError into
' an NTSException. The Overridable getters GetAccCrm, GetUserPalmari, GetTabling and
' GetDitteAbilitate may instead report the error as a remote event and return False. CambioDitta
' holds the real logic. It decides whether a company choice is needed, may skip the zoom by
' inspecting the call stack and a timestamp setting, and otherwise opens the company zoom. It then
' remembers the choice and reloads the discount settings of the chosen company into oApp.oGvar.
' GetDitteAbilitate builds the module bit string that filters the companies the zoom may list.
Partial Public Class CLE__MENU
    Inherits CLE__BASE

    ''' <summary>
    ''' bAccmod is passed ByRef straight through, so the caller sees whatever the data call leaves
    ''' in it; the Boolean result is returned unchanged.
    ''' </summary>
    Public Function CercaAccessiCrmDaTestoff(ByVal strCodditt As String, _
                                             ByVal strTipork As String, _
                                             ByVal nAnno As Integer, _
                                             ByVal strSerie As String, _
                                             ByVal lNumord As Integer, _
                                             ByVal lVers As Integer, _
                                             Optional ByRef bAccmod As Boolean = False) As Boolean
        
        Try
            
            Return oCldMenu.CercaAccessiCrmDaTestoff(strCodditt, strTipork, nAnno, strSerie, lNumord, lVers, bAccmod)
            
        Catch ex As Exception
            
            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))
            
        End Try
        
    End Function
    
    Public Function CercaAccessiCrmDaOpportun(ByVal strCodditt As String, ByVal lOpportun As Integer, Optional ByRef bAccmod As Boolean = False) As Boolean

        Try

            Return oCldMenu.CercaAccessiCrmDaOpportun(strCodditt, lOpportun, bAccmod)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
    Public Function CercaAccessiCrmDaCract(ByVal strCodditt As String, ByVal lCodCract As Integer, Optional ByRef bAccmod As Boolean = False) As Boolean

        Try

            Return oCldMenu.CercaAccessiCrmDaCract(strCodditt, lCodCract, bAccmod)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
    Public Function CercaAccessiCrmDaTablsel(ByVal strCodditt As String, ByVal lCodlsel As Integer, Optional ByRef bAccmod As Boolean = False) As Boolean

        Try

            Return oCldMenu.CercaAccessiCrmDaTablsel(strCodditt, lCodlsel, bAccmod)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Same forwarding as CercaAccessiCrmDaTestoff, with the key made of company, type, year,
    ''' series and number but no version.
    ''' </summary>
    Public Function CercaAccessiCrmDaTestord(ByVal strCodditt As String, _
                                           ByVal strTipork As String, _
                                           ByVal nAnno As Integer, _
                                           ByVal strSerie As String, _
                                           ByVal lNumord As Integer, _
                                           Optional ByRef bAccmod As Boolean = False) As Boolean

        Try

            Return oCldMenu.CercaAccessiCrmDaTestord(strCodditt, strTipork, nAnno, strSerie, lNumord, bAccmod)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
    Public Function ValidaOpnomeInc(ByVal strCodditt As String, _
                                    ByVal strOpnomeCorrente As String, _
                                    ByVal strOpnomeDigitato As String, _
                                    ByVal lCodlead As Long) As Boolean

        ' Starts at 0 and is handed to the data call, which the Select below reads afterwards to
        ' choose the message.
        Dim nCodice As Integer = 0

        Try
            If Not oCldMenu.ValidaOpnomeInc(strCodditt, _
                                            strOpnomeCorrente, _
                                            strOpnomeDigitato, _
                                            lCodlead, _
                                            nCodice) Then

                ' Codes 1, 2 and 3 each raise a translated warning as a remote event; any other
                ' code still returns False, but with no message.
                Select Case nCodice
                    Case 1 'Opnome inesistente
                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128971322665131262, "Attenzione!" & vbCrLf & _
                                                                                              "Il nome operatore inserito è inesistente.")))

                    Case 2 'Non ha i permessi di accesso
                        ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128971322976068762, "Attenzione!" & vbCrLf & _
                                                                                               "Il nome operatore inserito è NON possiede gli accessi di visibilità/modificabilità.")))

                    Case 3
                    ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128971323022318762, "Attenzione!" & vbCrLf & _
                                                                                           "Il Lead associato all'operatore inserito NON possiede gli accessi di visibilità/modificabilità.")))

                End Select

                Return False

            Else

                Return True

            End If


        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try


    End Function

    ''' <summary>
    ''' Unlike the forwarding methods above, a failure here need not throw: see the catch block.
    ''' </summary>
    Public Overridable Function GetAccCrm(ByVal strDitta As String, _
                                          ByVal strOpnome As String, _
                                          ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetAccCrm(strDitta, strOpnome, dttOut)

        Catch ex As Exception

            ' When GestErrorCallThrow is false the error goes out as a remote event and the
            ' function ends without Return, so VB yields its default False.
            If CLN__STD.GestErrorCallThrow() Then _
                Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))
            ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, , oApp.InfoError)))

        End Try

    End Function
    
    Public Function GetBusRelease(ByRef dttRelease As DataTable) As Boolean

        Try
            Return oCldMenu.GetBusRelease(dttRelease)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function

    Public Overridable Function GetUserPalmari(ByRef dttUser As DataTable) As Boolean

        Try
            Return oCldMenu.GetUserPalmari(dttUser)

        Catch ex As Exception

            ' Same error handling as GetAccCrm: throw or remote event, then a default False.
            If CLN__STD.GestErrorCallThrow() Then _
                Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))
            ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, , oApp.InfoError)))

        End Try

    End Function

    Public Overridable Function GetTabling(ByRef dttTabling As DataTable) As Boolean

        Try
            Return oCldMenu.GetTabling(dttTabling)

        Catch ex As Exception

            If CLN__STD.GestErrorCallThrow() Then _
                Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))
            ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, , oApp.InfoError)))

        End Try

    End Function

    Public Function RitornaCodorgaDaOpnome(ByVal strDitta As String, Optional ByRef nCodcageorganig As Integer = 0) As Integer

        Try

            Return oCldMenu.RitornaCodorgaDaOpnome(strDitta, nCodcageorganig)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' The user name is passed to the data call as its third argument, after nCodcageorganig, which
    ''' is not the order of this signature.
    ''' </summary>
    Public Function RitornaCodorgaDaOpnome(ByVal strDitta As String, ByVal strUserNome As String, Optional ByRef nCodcageorganig As Integer = 0) As Integer

        Try

            Return oCldMenu.RitornaCodorgaDaOpnome(strDitta, nCodcageorganig, strUserNome)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
    Public Overridable Function GetTblInstId(ByVal strNomtab As String, _
                                             ByVal bArcproc As Boolean) As Integer

        Try

            Return oCldMenu.GetTblInstId(strNomtab, bArcproc)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Takes the same table name and bArcproc flag that GetTblInstId takes, plus the instid to
    ''' reset.
    ''' </summary>
    Public Overridable Function ResetTblInstId(ByVal strNomtab As String, _
                                               ByVal bArcproc As Boolean, _
                                               ByVal instid As Integer) As Boolean

        Try

            Return oCldMenu.ResetTblInstId(strNomtab, bArcproc, instid)

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
    Public Overridable Function CambioDitta(ByVal CallParam As CLE__CLDP, _
                                            ByVal strDitta As String, _
                                            ByVal strPrg As String, _
                                            ByVal strPrgParent As String, _
                                            ByVal lModuli As Integer, _
                                            ByVal lModuliExt As Integer, _
                                            ByVal lModuliSup As Integer, _
                                            ByVal lModuliSupExt As Integer, _
                                            ByVal lModuliPtn As Integer, _
                                            ByVal lModuliPtnExt As Integer, _
                                            ByRef bAnagen As Boolean, _
                                            ByRef bDbMultiDitta As Boolean) As String
        Try
            ' In a web app this overload is refused; the throw is caught by the handler below and
            ' rewrapped through GestError.
            If CLN__STD.IsWebApp Then

                Throw New NTSException("ATTENZIONE: in ambiente web deve essere utilizzata la 'CambioDitta' con passaggio tra i parametri di 'oWebParent'")

            Else

                ' Outside the web, it delegates to the full overload with Nothing as oWebParent.
                Return CambioDitta(CallParam, strDitta, strPrg, strPrgParent, lModuli, lModuliExt, _
                                   lModuliSup, lModuliSupExt, lModuliPtn, lModuliPtnExt, bAnagen, _
                                   bDbMultiDitta, Nothing)

            End If

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
    Public Overridable Function CambioDitta(ByVal CallParam As CLE__CLDP, _
                                            ByVal strDitta As String, _
                                            ByVal strPrg As String, _
                                            ByVal strPrgParent As String, _
                                            ByVal lModuli As Integer, _
                                            ByVal lModuliExt As Integer, _
                                            ByVal lModuliSup As Integer, _
                                            ByVal lModuliSupExt As Integer, _
                                            ByVal lModuliPtn As Integer, _
                                            ByVal lModuliPtnExt As Integer, _
                                            ByRef bAnagen As Boolean, _
                                            ByRef bDbMultiDitta As Boolean, _
                                            ByRef oWebParent As Object) As String
        Dim strRet As String = ""
        Dim oCldP As CLE__CLDP = Nothing
        Dim strRec As String = ""
        Dim dttAnagen As New DataTable
        Try

            ' strRet goes to IsDbMultiDitta. In the single-company branch it is returned with no
            ' other assignment, so whatever that call leaves in it is the result.
            bDbMultiDitta = oCldMenu.IsDbMultiDitta(strRet)

            ' Whether the company step applies is read from ActKey bit 512 when MultiKey is not
            ' "S", and otherwise from tb_mod3_10 of TABINSG. In both cases, when it does not
            ' apply, only BN__MENU (any case) goes on and every other program gets strDitta back
            ' unchanged.
            If oApp.ActKey.MultiKey <> "S" Then

                If (oApp.ActKey.ModuliExtAzienda And 512) <> 0 Then

                    bAnagen = True

                Else

                    bAnagen = False

                    If strPrg.ToUpper <> "BN__MENU" Then

                        Return strDitta

                    End If

                End If

            Else

                ' Fills dttAnagen; only row 0 is read, and an empty table counts as "not S".
                ValCodiceDb("1", "", "TABINSG", "N", , dttAnagen)

                If dttAnagen.Rows.Count > 0 AndAlso CLN__STD.NTSCStr(dttAnagen.Rows(0).Item("tb_mod3_10")) = "S" Then

                    bAnagen = True

                Else

                    bAnagen = False

                    If strPrg.ToUpper <> "BN__MENU" Then

                        Return strDitta

                    End If

                End If

                dttAnagen.Clear()

            End If

            ' The same warning is shown here and on both later paths when bit 128 is set in both
            ' ModuliDittaDitt and ModuliSupDittaDitt for the company being checked.
            If Not bDbMultiDitta Then
                'db non multiditta

                If (ModuliDittaDitt(strRet) And 128) <> 0 And (ModuliSupDittaDitt(strRet) And 128) <> 0 Then

                    oApp.MsgBoxErr(oApp.Tr(Me, 129236541784042969, "ATTENZIONE: non possono essere attivi contemporaneamente i moduli" & _
                                                 " 'Contabilità analitica' e 'Contabilità analitica duplice contabile'; entrare in" & _
                                                 " anagrafica ditta -> servizi abilitati e disabilitare uno dei due moduli il prima possibile," & _
                                                 " quindi uscire e rientrare dal programma"))

                End If

                Return strRet

            Else

                ' A program opened from a parent keeps the company it was given.
                If strPrgParent.Trim <> "" Then

                    Return strDitta

                Else

                    If Not CallParam Is Nothing Then

                        ' A caller that asks to open a record, add a new one or pass a parameter
                        ' gets its own CallParam.Ditta without any prompt.
                        If CallParam.strOpen <> "" Or CallParam.bAddNew Or CallParam.strParam <> "" Then

                            Return CallParam.Ditta

                        End If

                    End If

                    ' Carries the program name and the six module masks into the zoom;
                    ' lModuliPtnExt is converted to text for strPar1 and oWebParent rides in
                    ' ctlPar1.
                    oCldP = New CLE__CLDP
                    oCldP.strNomProg = strPrg
                    oCldP.dPar1 = lModuli
                    oCldP.dPar2 = lModuliExt
                    oCldP.dPar3 = lModuliSup
                    oCldP.dPar4 = lModuliSupExt
                    oCldP.dPar5 = lModuliPtn
                    oCldP.strPar1 = lModuliPtnExt
                    oCldP.ctlPar1 = oWebParent
                    '... ultima ditta

                    strRec = oCldMenu.GetSettingBus("BS--MENU", "RECENT", ".", "UltDitta" & oApp.Db.Nome, "", " ", "")

                    ' The last company saved for this database, under UltDitta plus the database
                    ' name, overrides the strDitta passed in when present.
                    If strRec <> "" Then

                        strDitta = strRec

                    End If

                    If strDitta.Trim <> "" Then

                        If (ModuliDittaDitt(strDitta) And 128) <> 0 And (ModuliSupDittaDitt(strDitta) And 128) <> 0 Then

                            oApp.MsgBoxErr(oApp.Tr(Me, 129236542233867188, "ATTENZIONE: non possono essere attivi contemporaneamente i moduli" & _
                                                         " 'Contabilità analitica' e 'Contabilità analitica duplice contabile'; entrare in" & _
                                                         " anagrafica ditta -> servizi abilitati e disabilitare uno dei due moduli il prima possibile," & _
                                                         " quindi uscire e rientrare dal programma"))

                        End If

                        ' The stack check below runs only when the DisableOnActivatedFirst option
                        ' is on; its default is "0".
                        If GetSettingBus("BS--HLDI", "OPZIONI", ".", "DisableOnActivatedFirst", "0", " ", "0") = True Then

                            Dim tr As New StackTrace
                            Dim n As Integer
                            Dim bfind As Boolean = False
                            Dim strdtSetting As String = ""
                            Dim strString() As String = Nothing
                            Dim strLastParentAndDitta As String = ""

                            ' Walks the call stack from the innermost frame and acts on the first
                            ' SytaVan method whose name contains ACTIVATEDFIRST in any case.
                            ' FRM__HLDI_ActivatedFirst and ChiamaActivatedFirst are skipped. That
                            ' frame decides the outcome, since every branch under it either
                            ' returns or leaves the loop, so later frames are never examined.
                            For n = 0 To tr.FrameCount - 1

                                If tr.GetFrame(n).GetMethod.ReflectedType.Namespace = "SytaVan" Then

                                    strRec = tr.GetFrame(n).GetMethod.Name

                                    If strRec.ToUpper.IndexOf("ACTIVATEDFIRST") > -1 And _
                                        strRec.IndexOf("FRM__HLDI_ActivatedFirst") = -1 And strRec <> "ChiamaActivatedFirst" Then

                                        bfind = True

                                        ' With UsaDittaMenu on, the result does not depend on the
                                        ' timestamp. The current oApp.Ditta is kept if it appears
                                        ' in tb_codice of the enabled companies for strPrg, else
                                        ' strDitta is returned.
                                        If GetSettingBus("BS--HLDI", "OPZIONI", ".", "DisableOnActivatedFirst_UsaDittaMenu", "0", " ", "0") = True Then

                                            Dim dst As DataSet

                                            dst = New DataSet
                                            GetDitteAbilitate("", "", strPrg, lModuli, lModuliExt, lModuliSup, lModuliSupExt, _
                                                                lModuliPtn, lModuliPtnExt, dst)

                                            If dst.Tables(0).Select("tb_codice = " & CLN__STD.CStrSQL(oApp.Ditta)).Length > 0 Then
                                                dst.Clear()

                                                Return oApp.Ditta

                                            Else

                                                dst.Clear()

                                                Return strDitta

                                            End If

                                        End If

                                        ' The setting holds "method.company.filetime", as written
                                        ' below, and is split on the dots.
                                        strdtSetting = GetSettingBus("BN__HLDI", "RECENT", ".", "LastParentAndDitta", "", " ", "")

                                        If strdtSetting <> "" Then

                                            strString = strdtSetting.Split(".")

                                            ' The same method asking for the same company again
                                            ' within 50,000,000 FileTime ticks (100 ns each, so 5
                                            ' seconds) clears bfind. Example: saved 1000, now
                                            ' 30,001,000, elapsed 30,000,000 < 50,000,000, so Exit
                                            ' For and the zoom opens.
                                            If strString(0) = strRec And strString(1) = strDitta Then

                                                Dim lNow As Long = CLN__STD.NTSCLng(Date.Now.ToFileTimeUtc)
                                                Dim lElapsed As Long = CLN__STD.NTSCLng(strString(2))

                                                lElapsed = lNow - lElapsed

                                                If lElapsed < 50000000 Then

                                                    bfind = False

                                                End If

                                            End If

                                        End If

                                        If bfind = True Then

                                            ' A fresh timestamp is stored, so a quick repeat of
                                            ' this call from the same method falls through to the
                                            ' zoom.
                                            strLastParentAndDitta = strRec & "." & strDitta & "." & CStr(Now.ToFileTimeUtc)

                                            SaveSettingBus("BN__HLDI", "RECENT", ".", "LastParentAndDitta", strLastParentAndDitta, " ", "NS.", "...", "...")

                                            Return strDitta

                                        Else

                                            Exit For

                                        End If

                                    End If

                                End If

                            Next

                        End If

                    End If

                    ' The zoom starts on strDitta and reports the choice back through oCldP.Ditta;
                    ' this is the only path that opens it.
                    RunZoomNet("SytaVan", "FRM__HLDI", "", "BN__HLDI", _
                                 "Zoom ditte", strDitta, oCldP)

                    strRet = oCldP.Ditta
                    oCldP = Nothing

                    ' Stored uppercased under the same key read above, so the next call starts
                    ' from this choice.
                    SaveSettingBus("BS--MENU", "RECENT", ".", "UltDitta" & _
                                   oApp.Db.Nome, strRet.ToUpper, " ", "NS.", "NN.", "...")

                    If (ModuliDittaDitt(strRet) And 128) <> 0 And (ModuliSupDittaDitt(strRet) And 128) <> 0 Then

                        oApp.MsgBoxErr(oApp.Tr(Me, 130409247952903525, "ATTENZIONE: non possono essere attivi contemporaneamente i moduli" & _
                                                     " 'Contabilità analitica' e 'Contabilità analitica duplice contabile'; entrare in" & _
                                                     " anagrafica ditta -> servizi abilitati e disabilitare uno dei due moduli il prima possibile," & _
                                                     " quindi uscire e rientrare dal programma"))

                    End If

                    'cambio ditta
                    If strDitta <> strRet Then

                        ' Runs only when the choice differs from the starting company. The access
                        ' log entry is written only when there was a starting company and the
                        ' access log is on, so a first selection is recorded by SBSLog alone. The
                        ' "from" side of the log text is oApp.Ditta, which need not equal strDitta
                        ' after the setting read above.
                        SBSLog("1", oApp.Db.Nome & "." & strRet)

                        Dim strTesto As String = ""

                        ' The access log text uses oApp.Ditta as the old company and is built only
                        ' when strDitta was not empty.
                        If strDitta <> "" Then

                            ' EndsWith is case-sensitive here, unlike the ToUpper test at the top;
                            ' other programs get their description in the log text.
                            If strPrg.EndsWith("BN__MENU") Then
                                strTesto = oApp.Tr(Me, 131699018342450665, "Cambio ditta da '|" & oApp.Ditta & "|' a '|" & strRet & "|'")

                            Else

                                strTesto = oApp.Tr(Me, 131699018364251947, "Cambio ditta sul programma |" & DescrizioneProgrammaPerLog("", strPrg, "", 0, "") & "| da '|" & _
                                                   oApp.Ditta & "|' a '|" & strRet & "|'")

                            End If

                            ' Written only when bScriviActlogL is set, tagged "LCD" with the PC
                            ' name.
                            If bScriviActlogL Then oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, strTesto, "LCD", CpuGetPcName)

                        End If

                    End If

                    'carico qui le due variabili globali che erano lette nel menu e clienti
                    oApp.oGvar.strGestioneSconti = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "GestioneSconti", "S", " ", "S")
                    oApp.oGvar.strTrattaSc1 = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaSc1", "S", " ", "S")
                    oApp.oGvar.strTrattaSc2 = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaSc2", "S", " ", "S")
                    oApp.oGvar.strTrattaSc3 = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaSc3", "S", " ", "S")
                    oApp.oGvar.strTrattaSc4 = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaSc4", "S", " ", "S")
                    oApp.oGvar.strTrattaSc5 = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaSc5", "S", " ", "S")
                    oApp.oGvar.strTrattaSc6 = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaSc6", "S", " ", "S")
                    ' Every entry reads company strRet under OPZIONI with "S" or "N" as default,
                    ' except PriorSconti, whose default is "ABCDEF".
                    oApp.oGvar.strPriorSconti = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "PriorSconti", "ABCDEF", " ", "ABCDEF")
                    oApp.oGvar.strTrattaScA = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaScA", "S", " ", "S")
                    oApp.oGvar.strTrattaScB = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaScB", "S", " ", "S")
                    oApp.oGvar.strTrattaScC = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaScC", "S", " ", "S")
                    oApp.oGvar.strTrattaScD = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaScD", "S", " ", "S")
                    oApp.oGvar.strTrattaScE = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaScE", "S", " ", "S")
                    oApp.oGvar.strTrattaScF = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "TrattaScF", "S", " ", "S")
                    oApp.oGvar.strSconGenex = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "SconGenex", "N", " ", "N")
                    oApp.oGvar.strSconSpecNoCum = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "SconSpecNoCum", "N", " ", "N")
                    oApp.oGvar.strSconClCliDaList = oCldMenu.GetSettingBusDitt(strRet, "OPZIONI", ".", ".", "SconClCliDaList", "N", " ", "N")

                    ' The globals are reloaded on every zoom path, even when the chosen company
                    ' equals strDitta.
                    Return strRet

                End If
            End If

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
    Public Overridable Function GetDitteAbilitate(ByVal strCod As String, _
                                                  ByVal strDescr As String, _
                                                  ByVal strNomeDLL As String, _
                                                  ByVal lModuli As Integer, _
                                                  ByVal lModuliExt As Integer, _
                                                  ByVal lModuliSup As Integer, _
                                                  ByVal lModuliSupExt As Integer, _
                                                  ByVal lModuliPtn As Integer, _
                                                  ByVal lModuliPtnExt As Integer, _
                                                  ByRef dsHldi As DataSet) As Boolean
        Dim bRet As Boolean = False
        Dim nCont As Integer
        ' Both strings start as 180 "N" characters; strStrBit is replaced at once by GetStrBit,
        ' and strNumMod by GetNumeroModuliAbilitati.
        Dim strStrBit As String = "".PadLeft(180, "N"c)
        Dim strNumMod As String = "".PadLeft(180, "N"c)

        nCont = 0

        Try


            strStrBit = GetStrBit(lModuli, lModuliExt, lModuliSup, lModuliSupExt, lModuliPtn, lModuliPtnExt)

            ' Masks the requested bits with strModuliTabInsg: an "S" stays only where TABINSG also
            ' has "S". Example: strStrBit "SSN" with "SNS" gives "SNN". strModuliTabInsg must be
            ' at least as long as strStrBit, or Substring throws.
            If strModuliTabInsg <> "" Then

                For nCont = 0 To strStrBit.Length - 1

                    If strStrBit.Substring(nCont, 1) = "S" And strModuliTabInsg.Substring(nCont, 1) = "N" Then

                        strStrBit = strStrBit.Substring(0, nCont) & "N" & strStrBit.Substring(nCont + 1)

                    End If

                Next

            End If

            strNumMod = GetNumeroModuliAbilitati(strStrBit)

            ' The data call receives the masked string and its module count, so companies are
            ' filtered on modules both requested and enabled.
            bRet = oCldMenu.GetDitteAbilitatePrg(strCod, strDescr, strNomeDLL, strStrBit, strNumMod, dsHldi)

            ' And binds tighter than Or. If no module is left, the companies are cleared whenever
            ' a mask was requested: lModuli or lModuliExt other than 0 or 1073741823, or any other
            ' mask non-zero. Example: lModuli 0, lModuliExt 1073741823, rest 0 keeps the rows;
            ' lModuliSup 4 clears them.
            If strNumMod.Trim = "" And (lModuli <> 0 And lModuli <> 1073741823 Or _
                                        lModuliExt <> 0 And lModuliExt <> 1073741823 Or _
                                        lModuliSup <> 0 Or lModuliSupExt <> 0 Or _
                                        lModuliPtn <> 0 Or lModuliPtnExt <> 0) Then

                dsHldi.Clear()

            End If

            ' bRet reflects the data call even when the rows were cleared just above.
            Return bRet

        Catch ex As Exception

            If CLN__STD.GestErrorCallThrow() Then _
                Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))
            ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, , oApp.InfoError)))

        End Try

    End Function
    
    Public Overridable Function TestConnessioneDb(ByVal bArcproc As Boolean) As String
        Dim strResult As String
        Dim nRet As Decimal

        strResult = ""
        nRet = 0
        Try
            ' bArcproc selects the DBPRC connection, otherwise DBAZI; strDescrTabe is passed along
            ' to the test.
            If bArcproc Then
                If Not oCldMenu.TestConnessione(CLE__APP.DBTIPO.DBPRC, nRet, strDescrTabe) Then
                    ' Assigning False to the String gives the text "False", which the caller
                    ' receives as the failure result; success returns an empty string.
                    strResult = False
                    Return strResult
                End If
            Else
                If Not oCldMenu.TestConnessione(CLE__APP.DBTIPO.DBAZI, nRet, strDescrTabe) Then
                    strResult = False
                    Return strResult
                End If
            End If

            Return ""

        Catch ex As Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))

        End Try

    End Function
    
End Class
