' Wraps a report engine held in oCrpe, the menu data layer oCldMenu and oCleComm, so that callers
' see one error policy. The report members pass values straight through, and every Try block in
' them turns an exception into an NTSException built by GestError. The menu and fiscal code
' methods either throw in the same way or raise a remote event, depending on GestErrorCallThrow.
' SetMnuOperatCustom rewrites and completes each row before saving it, and GetDatiFromCodFiscEx
' decodes the birth date, sex and place parts of a 16-character Italian fiscal code.
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Web.Services.Protocols

Imports SytaVan.CLN__STD
Imports SytaVan.CLN__TXTEDITOR
Imports SytaVan.CLN__SQL


Partial Public Class CLE__MENU

#Region "Pref. generali"

#End Region

#Region "CRPE"

    ''' <summary>
    ''' Forwards to oCrpe and wraps any exception in NTSException through GestError, with no null
    ''' check on oCrpe.
    ''' </summary>
    Public Overridable Function ReportPEClosePDF(ByVal nPjob As Integer) As Integer
        Try
            Return oCrpe.ReportPEClosePDF(nPjob)
        Catch Err2 As Exception
            Throw New NTSException(GestError(Err2, Me, "", oApp.InfoError, "", False))
        End Try
    End Function


    ''' <summary>
    ''' Unlike most members of this region, the value is dropped without error while oCrpe has not
    ''' been created.
    ''' </summary>
    Public Overridable WriteOnly Property ReportbSolo1Multireport() As Boolean
        Set(ByVal Value As Boolean)
            If Not (oCrpe Is Nothing) Then
                oCrpe.ReportbSolo1Multireport = Value
            End If
        End Set
    End Property


    'Costanti CRPE...

    Public Overridable ReadOnly Property PE_GROUPHEADER() As Integer
        Get
            ' These read-only constants come straight from oCrpe without a null check, so they
            ' need oCrpe to exist before they are read.
            Return oCrpe.PE_GROUPHEADER
        End Get
    End Property

    Public Overridable ReadOnly Property PE_SF_DESC() As Integer
        Get
            Return oCrpe.PE_SF_DESC
        End Get
    End Property

    Public Overridable ReadOnly Property PE_SF_ASC() As Integer
        Get
            Return oCrpe.PE_SF_ASC
        End Get
    End Property

    Public Overridable ReadOnly Property PE_SIZEOF_SECTION_OPTIONS() As Integer
        Get
            Return oCrpe.PE_SIZEOF_SECTION_OPTIONS
        End Get
    End Property

    ''' <summary>
    ''' Page count as reported by oCrpe, read without a null check or error wrapping.
    ''' </summary>
    Public Overridable ReadOnly Property ReportPEGetNPages() As Integer
        Get
            Return oCrpe.ReportPEGetNPages
        End Get
    End Property

    ''' <summary>
    ''' Every ByRef argument is filled in by oCrpe, and its return code is passed back unchanged, so
    ''' callers read the section settings from the arguments after the call.
    ''' </summary>
    Public Overridable Function PEGetSectionFormat(ByVal printJob As Integer, ByRef sectionCode As Integer, ByRef nVisible As Integer _
                                                                  , ByRef nNewPageBefore As Integer, ByRef nNewPageAfter As Integer _
                                                                  , ByRef nKeepTogether As Integer, ByRef nSuppressBlankSection As Integer _
                                                                  , ByRef nResetPageNAfter As Integer, ByRef nPrintAtBottomOfPage As Integer _
                                                                  , ByRef lBackgroundColor As Integer, ByRef nUnderlaySection As Integer _
                                                                  , ByRef nShowArea As Integer, ByRef nFreeFormPlacement As Integer) As Integer
        Try
            Return oCrpe.PEGetSectionFormat(printJob, sectionCode, nVisible _
                                            , nNewPageBefore, nNewPageAfter, nKeepTogether _
                                            , nSuppressBlankSection, nResetPageNAfter, nPrintAtBottomOfPage _
                                            , lBackgroundColor, nUnderlaySection _
                                            , nShowArea, nFreeFormPlacement)
        Catch err As Exception
            Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' This getter and the next four follow one pattern: forward to oCrpe and turn any failure into
    ''' NTSException.
    ''' </summary>
    Public Overridable Function PEGetSelectionFormula(ByVal printJob As Integer) As String
        Try
            Return oCrpe.PEGetSelectionFormula(printJob)
        Catch err As Exception
            Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function PEGetSQLQuery(ByVal printJob As Integer) As String
        Try
            Return oCrpe.PEGetSQLQuery(printJob)
        Catch err As Exception
            Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function PEGetFormula(ByVal printJob As Integer, ByVal formulaName As String) As String
        Try
            Return oCrpe.PEGetFormula(printJob, formulaName)
        Catch err As Exception
            Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function PEGetGroupSelectionFormula(ByVal printJob As Integer) As String
        Try
            Return oCrpe.PEGetGroupSelectionFormula(printJob)
        Catch err As Exception
            Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function CrpeConvDataRpt(ByVal strDt As String) As String
        Try
            Return oCrpe.CrpeConvDataRpt(strDt)
        Catch err As Exception
            Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Not Overridable, and written to oCrpe with no null check.
    ''' </summary>
    Public WriteOnly Property ChiamatoPerSalva() As Boolean
        Set(ByVal Value As Boolean)
            oCrpe.ChiamatoPerSalva = Value
        End Set
    End Property

    Public Overridable ReadOnly Property CrpeVersion() As Integer
        Get
            Return oCrpe.CrpeVersion
        End Get
    End Property

    ''' <summary>
    ''' Value is set on oCrpe directly, with no null check or error wrapping.
    ''' </summary>
    Public Overridable WriteOnly Property PrinterNameOnlyNextJob() As String
        Set(ByVal Value As String)
            oCrpe.PrinterNameOnlyNextJob = Value
        End Set
    End Property

    Public Overridable ReadOnly Property ShowPrinterProperties() As String
        Get
            Return oCrpe.ShowPrinterProperties
        End Get
    End Property

    Public Overridable ReadOnly Property GetPrinterName() As String
        Get
            Return oCrpe.GetPrinterName
        End Get
    End Property

#End Region

#Region "Settaggio variabili di dati da applicazione a tutte le form del software"

    ''' <summary>
    ''' Returns quietly when no report engine exists, so it can be called before oCrpe is set up.
    ''' </summary>
    Public Overridable Sub SetDittaformuleStd(ByVal strDitta As String)
        Try
            If oCrpe Is Nothing Then
                Exit Sub
            End If

            oCrpe.SetDittaformuleStd(strDitta)
        Catch err As Exception
            Throw New NTSException(GestError(err, Me, "", oApp.InfoError, "", False))
        End Try
    End Sub

#End Region

#Region "oPrefCustomMenu"

    ''' <summary>
    ''' When GestErrorCallThrow is false the error goes out as a remote event and the function
    ''' reaches its end, returning the Boolean default False.
    ''' </summary>
    Public Overridable Function GetMnuOperatCustom(ByVal strOperat As String, ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetMnuOperatCustom(strOperat, dttOut)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    ''' <summary>
    ''' Rewrites each row's progr to its current code, copies the menu levels for it, saves the
    ''' whole table through oCldMenu and then empties the caller's table. Rows need the columns
    ''' progr, livello, liv1, liv2 and liv3.
    ''' </summary>
    Public Overridable Function SetMnuOperatCustom(ByVal strOperat As String, ByRef dttIn As DataTable) As Boolean
        Try
            Dim intI As Integer = 0
            Dim dttCondFrame As New DataTable
            Dim rowCondFrame() As DataRow

            For intI = 0 To dttIn.Rows.Count - 1
                'per compatibilita baco eliminazini condizionata da frame...
                If NTSCStr(dttIn.Rows(intI).Item("progr")).Substring(0, 2) <> "BN" And NTSCStr(dttIn.Rows(intI).Item("progr")).Substring(0, 2) <> "BS" Then
                    ' For progr values not starting with BN or BS, the OPZIONI settings are read
                    ' again on every pass and searched for an rp_valprop equal to progr with dots
                    ' turned into semicolons. A progr shorter than 2 characters makes Substring
                    ' throw, which ends in the catch below.
                    oCldMenu.GetSettingBus("OPZIONI", ".", ".", ".", dttCondFrame)
                    rowCondFrame = dttCondFrame.Select("rp_valprop = '" & NTSCStr(dttIn.Rows(intI).Item("progr")).Replace(".", ";") & "'")
                    If rowCondFrame.Length <> 0 Then
                        ' The match's rp_nomprop is read past a "CHILD_" prefix. If that remainder
                        ' already has a dot it becomes progr as it is; otherwise it is joined to
                        ' itself with BN replaced by FRM, so "CHILD_BNX" gives "BNX.FRMX".
                        If NTSCStr(rowCondFrame(0).Item("rp_nomprop")).Substring("CHILD_".Length).Contains(".") Then
                            dttIn.Rows(intI).Item("progr") = NTSCStr(rowCondFrame(0).Item("rp_nomprop")).Substring("CHILD_".Length)
                        Else
                            dttIn.Rows(intI).Item("progr") = NTSCStr(rowCondFrame(0).Item("rp_nomprop")).Substring("CHILD_".Length) & "." & NTSCStr(rowCondFrame(0).Item("rp_nomprop")).Substring("CHILD_".Length).Replace("BN", "FRM") ' aggiungo il prog. nuovo della form... a quello vecchio...
                        End If
                    End If
                End If
                ' dttCondFrame is reused for the menu lookup; only its first row's levels are
                ' copied, as strings, and rows with no match keep their old levels.
                If oCldMenu.GetMnuFromProgr(dttIn.Rows(intI).Item("progr").ToString, dttCondFrame) Then
                    If dttCondFrame.Rows.Count > 0 Then
                        dttIn.Rows(intI).Item("livello") = dttCondFrame.Rows(0).Item("mnlivello").ToString
                        dttIn.Rows(intI).Item("liv1") = dttCondFrame.Rows(0).Item("mnliv1").ToString
                        dttIn.Rows(intI).Item("liv2") = dttCondFrame.Rows(0).Item("mnliv2").ToString
                        dttIn.Rows(intI).Item("liv3") = dttCondFrame.Rows(0).Item("mnliv3").ToString
                    End If
                End If
            Next
            ' Saving comes before Clear because the table is emptied afterwards, and the caller's
            ' reference sees the empty table.
            oCldMenu.SetMnuOperatCustom(strOperat, dttIn)
            dttIn.Clear()
            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function
#End Region

#Region "Funzioni per cod. fiscale"

    ''' <summary>
    ''' An error text returned in strErrore is raised as a remote event but the computed code is
    ''' still returned; an exception returns "" when it is not rethrown.
    ''' </summary>
    Public Overridable Function CalcolaCodFiscEx(ByVal strCognome As String, ByVal strNome As String, ByVal strSesso As String, ByVal strDtNasc As String, ByVal strCodcomu As String, ByVal strComune As String, Optional ByVal strProv As String = "", Optional ByVal strStato As String = "") As String
        Dim strErrore As String = ""
        Dim strRet As String = ""
        Try
            strRet = oCleComm.CalcolaCodFiscEx(strCognome, strNome, strSesso, strDtNasc, strCodcomu, strComune, strErrore, strProv, strStato)
            If strErrore.Trim.Length <> 0 Then
                ThrowRemoteEvent(New NTSEventArgs("", strErrore))
            End If
            Return strRet

        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Outputs are cleared first. A failure on length or date leaves all of them empty, but a
    ''' failed place lookup comes after the date and sex have already been set.
    ''' </summary>
    Public Overridable Function GetDatiFromCodFiscEx(ByVal strCodFisc As String _
                                                   , ByRef strCodcomu As String _
                                                   , ByRef strComune As String _
                                                   , ByRef strProv As String _
                                                   , ByRef strStato As String _
                                                   , ByRef strSesso As String _
                                                   , ByRef strDtNasc As String) As Boolean
        Dim intGG As Integer = 0
        Dim intAA As Integer = 0
        Dim strMM As String = ""
        Dim dttCo As New DataTable
        Try
            strSesso = ""
            strCodcomu = ""
            strComune = ""
            strProv = ""
            strStato = ""
            strDtNasc = ""

            ' Length is checked on the trimmed value; any other length is reported and returns
            ' False.
            If Len(Trim(strCodFisc)) <> 16 Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128273948893142000, "Impossibile reperire dati dal Codice Fiscale: la sua lunghezza è diversa da 16!")))
                Return False
            End If

            ' Mid is 1-based: characters 10-11 hold the day and 7-8 the two-digit year. A day of 0
            ' is rejected.
            intGG = NTSCInt(Mid(strCodFisc, 10, 2))
            intAA = NTSCInt(Mid(strCodFisc, 7, 2))
            If intGG = 0 Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128273948862410000, "Impossibile reperire dati dal Codice Fiscale: i dati relativi alla data di nascita non sono corretti!")))
                Return False
            End If
            ' Character 9 encodes the month with the fixed letters A, B, C, D, E, H, L, M, P, R,
            ' S, T; any other letter is rejected as a bad birth date.
            Select Case Mid(strCodFisc, 9, 1)
                Case "A"
                    strMM = "01"
                Case "B"
                    strMM = "02"
                Case "C"
                    strMM = "03"
                Case "D"
                    strMM = "04"
                Case "E"
                    strMM = "05"
                Case "H"
                    strMM = "06"
                Case "L"
                    strMM = "07"
                Case "M"
                    strMM = "08"
                Case "P"
                    strMM = "09"
                Case "R"
                    strMM = "10"
                Case "S"
                    strMM = "11"
                Case "T"
                    strMM = "12"
                Case Else
                    ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128273948841506000, "Impossibile reperire dati dal Codice Fiscale: i dati relativi alla data di nascita non sono corretti!")))
                    Return False
            End Select
            ' The year stays two digits with no century. A female code adds 40 to the day: "85",
            ' "M", "52" at 7-11 gives 52 > 40, so sex F and "12/08/85". In Right("00" & intGG -
            ' 40, 2) the subtraction binds before &, so the day is padded after it is corrected.
            strDtNasc = Right("00" & intGG, 2) & "/" & strMM & "/" & Right("00" & intAA, 2)
            If intGG > 40 Then
                strSesso = "F"
                strDtNasc = Right("00" & intGG - 40, 2) & "/" & strMM & "/" & Right("00" & intAA, 2)
            Else
                strSesso = "M"
            End If
            ' Characters 12-15 are the four-character place code. The returned table's name tells
            ' a municipality ("COMUNI", filling code, name and province) from a foreign state
            ' (filling only strStato).
            oCldMenu.GetComuneFromCo_codcom4(Mid(strCodFisc, 12, 4), dttCo)
            If dttCo.Rows.Count > 0 Then
                If dttCo.TableName = "COMUNI" Then
                    strCodcomu = dttCo.Rows(0).Item("co_codcomu").ToString
                    strComune = dttCo.Rows(0).Item("co_denom").ToString
                    strProv = dttCo.Rows(0).Item("co_prov").ToString
                Else
                    strStato = dttCo.Rows(0).Item("tb_codstat").ToString
                End If
                dttCo.Clear()
            Else
                ' No row for the place code: the message shows it between pipes and the method
                ' returns False.
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128273949004682000, "Impossibile reperire dati dal Codice Fiscale: non è stato trovato nessun comune o stato estero con codice '|" & Mid(strCodFisc, 12, 4) & "|'")))
                dttCo.Clear()
                Return False
            End If

            Return True

        Catch ex As Exception
            ' When the error is not rethrown it is raised as a remote event and the function ends
            ' returning False.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

#End Region

End Class
