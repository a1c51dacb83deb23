' A DevExpress form base that turns events raised by business-logic entities into user-interface
' actions and holds per-window settings. GestisciEventiEntity first asks IsMyThrowRemoteEvent
' whether this window owns the event. It then maps the event type to a message box, input box,
' focus change, process launch, new grid row or grid cell revalidation, and writes any answer into
' e.RetValue. Event types it does not handle go to the attached script through NTSScriptExec; that
' script is loaded by the DittaCorrente setter when none is attached yet. SetLookAndFeeld1 copies
' colour and editor style settings from the application object into fields the rest of the class
' reads.
Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm


    'Declare application object

    'Page file name

    'Declare server and class name

    'Enter come tab


    'Control last focused

    'Declare script


    'Colori per DataSource e readOnly


    'Dichiarazione totali da riportare sul girovita



    Public Overridable Sub GestisciEventiEntity(ByVal sender As Object, ByRef e As NTSEventArgs)
        Dim res As DialogResult
        Dim nRow As Integer
        Dim strCol() As String = Nothing
        Dim strCella As String = ""
        Dim frmErr As FRM__ERRO
        Dim strMsgError As String

        ' "ThreadProcess" events return at once, before any of the window handling below runs.
        If e.TipoEvento = "ThreadProcess" Then

            Exit Sub

        Else

            ' Dropping TopMost and pumping pending messages with DoEvents happens before any
            ' dialog is shown, so the dialogs below are not opened under a topmost window.
            If Me.TopMost Then
                Me.TopMost = False
                System.Windows.Forms.Application.DoEvents()
            End If

            ' In IsBis mode, "AGGPASSAA" events are dropped even before the ownership check.
            If CLN__STD.IsBis AndAlso e.TipoEvento = "AGGPASSAA" Then Exit Sub

            ' Events that IsMyThrowRemoteEvent assigns to another window are ignored here, so only
            ' the owning form reacts.
            If Not IsMyThrowRemoteEvent() Then Exit Sub

            ' RetValue is cleared first, so the caller gets an empty answer when the message is
            ' empty or when the event type sets nothing, as with "MSG_INFO".
            e.RetValue = ""
            ' An empty message skips every event type, including SETFOCUS and GRIAGG, because they
            ' all read their parameters from e.Message.
            If e.Message <> "" Then
                Select Case e.TipoEvento

                    ' An empty event type carries an error. In batch mode it is only written to
                    ' the log; in IsBis mode it is always shown as a plain error box.
                    Case ""
                        If Not oApp.Batch Then
                            If CLN__STD.IsBis Then
                                oApp.MsgBoxErr(e.Message)
                            Else
                                ' The message is split at the "More informations:" separator: the
                                ' text before it goes to the error box, and the separator with
                                ' everything after it goes to the details box. For example, "Bad
                                ' key" & vbNewLine & "More informations: " & vbNewLine & "trace"
                                ' shows "Bad key" above the rest.
                                If e.Message.IndexOf(vbNewLine & "More informations: " & vbNewLine) > -1 Then

                                    frmErr = New FRM__ERRO()
                                    frmErr.edErrore.Text = e.Message.Substring(0, e.Message.IndexOf(vbNewLine & "More informations: " & vbNewLine))
                                    frmErr.edDettagli.Text = e.Message.Substring(e.Message.IndexOf(vbNewLine & "More informations: " & vbNewLine))
                                    frmErr.ShowDialog(Me)
                                    ' ShowDialog does not dispose the form it shows, so it is
                                    ' disposed explicitly once the modal dialog closes.
                                    frmErr.Dispose()
                                    frmErr = Nothing

                                ElseIf e.Message.IndexOf(vbNewLine & "Error occurred in :") > -1 Then

                                    ' For this warning only the warning text is shown. It is cut
                                    ' from the start of the warning up to and including
                                    ' "mancante.", whose nine characters account for the +9.
                                    If e.Message.IndexOf("Attenzione: impossibile aggiornare il numero progressivo.") > -1 Then

                                        strMsgError = e.Message.Substring(e.Message.IndexOf("Attenzione: impossibile aggiornare il numero progressivo."))
                                        strMsgError = strMsgError.Substring(0, strMsgError.IndexOf("mancante.") + 9)
                                        oApp.MsgBoxErr(strMsgError)

                                    Else

                                        ' Other messages with the "Error occurred in :" marker are
                                        ' split at that marker the same way as the case above.
                                        frmErr = New FRM__ERRO()
                                        frmErr.edErrore.Text = e.Message.Substring(0, e.Message.IndexOf(vbNewLine & "Error occurred in :"))
                                        frmErr.edDettagli.Text = e.Message.Substring(e.Message.IndexOf(vbNewLine & "Error occurred in :"))
                                        frmErr.ShowDialog(Me)
                                        frmErr.Dispose()
                                        frmErr = Nothing

                                    End If

                                Else
                                    ' A message without either marker is shown as a plain error
                                    ' box.
                                    oApp.MsgBoxErr(e.Message)
                                End If
                            End If
                        Else
                            CLN__STD.WriteMsgBoxToLog("*** ERROR ***: " & e.Message)
                        End If

                    Case "MSG_INFO"
                        oApp.MsgBoxInfo(e.Message)

                    Case "MSG_EXCLAMATION"
                        oApp.MsgBoxExclamation(e.Message)

                    ' Confirmation types map the dialog result to fixed strings, and any result
                    ' other than OK becomes "CANCEL". The suffix of the MsgBox method picks the
                    ' default button.
                    Case "MSG_OKCANC"
                        res = oApp.MsgBoxInfoOkCancel_DefCancel(e.Message)
                        If res = Windows.Forms.DialogResult.OK Then
                            e.RetValue = "OK"
                        Else
                            e.RetValue = "CANCEL"
                        End If

                    Case "MSG_CANCOK"
                        res = oApp.MsgBoxInfoOkCancel_DefOk(e.Message)
                        If res = Windows.Forms.DialogResult.OK Then
                            e.RetValue = "OK"
                        Else
                            e.RetValue = "CANCEL"
                        End If

                    ' Yes/No types return "YES" only for Yes; every other result becomes "NO".
                    Case "MSG_YESNO"
                        res = oApp.MsgBoxInfoYesNo_DefYes(e.Message)
                        If res = Windows.Forms.DialogResult.Yes Then
                            e.RetValue = "YES"
                        Else
                            e.RetValue = "NO"
                        End If

                    Case "MSG_NOYES"
                        res = oApp.MsgBoxInfoYesNo_DefNo(e.Message)
                        If res = Windows.Forms.DialogResult.Yes Then
                            e.RetValue = "YES"
                        Else
                            e.RetValue = "NO"
                        End If

                    ' Three-way types return "YES" or "NO" for those buttons and "CANCEL" for any
                    ' other result. The three variants differ only in the default button.
                    Case "MSG_YESNOCANC"
                        res = oApp.MsgBoxInfoYesNoCancel_DefYes(e.Message)
                        If res = Windows.Forms.DialogResult.Yes Then
                            e.RetValue = "YES"
                        ElseIf res = Windows.Forms.DialogResult.No Then
                            e.RetValue = "NO"
                        Else
                            e.RetValue = "CANCEL"
                        End If

                    Case "MSG_NOYESCANC"
                        res = oApp.MsgBoxInfoYesNoCancel_DefNo(e.Message)
                        If res = Windows.Forms.DialogResult.Yes Then
                            e.RetValue = "YES"
                        ElseIf res = Windows.Forms.DialogResult.No Then
                            e.RetValue = "NO"
                        Else
                            e.RetValue = "CANCEL"
                        End If

                    Case "MSG_CANCYESNO"
                        res = oApp.MsgBoxInfoYesNoCancel_DefCancel(e.Message)
                        If res = Windows.Forms.DialogResult.Yes Then
                            e.RetValue = "YES"
                        ElseIf res = Windows.Forms.DialogResult.No Then
                            e.RetValue = "NO"
                        Else
                            e.RetValue = "CANCEL"
                        End If

                    ' Input boxes put the entered text in RetValue, with e.InputValue as the
                    ' proposed value. The "INPUTBOXNUM" and "INPUTBOXDATA" variants pass "N" or
                    ' "D" plus False to InputBoxNew, and "INPUTPWD" passes an empty starting value
                    ' and True.
                    Case "INPUTBOX"
                        e.RetValue = oApp.InputBoxNew(e.Message, e.InputValue)

                    Case "INPUTBOXNUM"
                        e.RetValue = oApp.InputBoxNew(e.Message, e.InputValue, "N", False)

                    Case "INPUTBOXDATA"
                        e.RetValue = oApp.InputBoxNew(e.Message, e.InputValue, "D", False)

                    Case "INPUTPWD"
                        e.RetValue = oApp.InputBoxNew(e.Message, "", True)

                    ' The message is a control name, optionally followed by "." and a grid column
                    ' name. For example, "grdRows.qty" focuses the control grdRows and then its
                    ' column qty. When a column is given, the control is cast to NTSGrid, so the
                    ' name must belong to a grid.
                    Case "SETFOCUS"
                        Dim ctl As Object
                        Dim strTmp As String = e.Message
                        Dim strCol2 As String = ""
                        If strTmp.IndexOf(".") > -1 Then
                            strCol2 = strTmp.Substring(strTmp.IndexOf(".") + 1)
                            strTmp = strTmp.Substring(0, strTmp.IndexOf("."))
                        End If
                        ctl = NTSFindControlByName(Me, strTmp)
                        If Not ctl Is Nothing Then
                            ctl.Focus()
                            If strCol2 <> "" Then CType(CType(ctl, SytaVan.NTSGrid).DefaultView, NTSGridView).FocusedColumn = CType(CType(ctl, SytaVan.NTSGrid).DefaultView, NTSGridView).Columns(strCol2)
                        End If

                    ' Nothing is launched in batch mode. Paths ending in .txt or .log, trimmed and
                    ' compared in lower case, open in notepad. Otherwise the text before the first
                    ' "|" is the program and the rest is its arguments, so "calc.exe|/x" runs
                    ' calc.exe with "/x".
                    Case "CALL_PROCESSSTART"
                        If Not oApp.Batch Then
                            If e.Message.ToLower.Trim.EndsWith(".txt") Or e.Message.ToLower.Trim.EndsWith(".log") Then
                                NTSProcessStart("notepad", e.Message)
                            Else
                                If e.Message.IndexOf("|") > -1 Then
                                    NTSProcessStart(e.Message.Substring(0, e.Message.IndexOf("|")), e.Message.Substring(e.Message.IndexOf("|") + 1))
                                Else
                                    NTSProcessStart(e.Message, "")
                                End If
                            End If
                        End If

                    ' The message names a grid control; if it is found, its view starts a new row
                    ' with an empty argument.
                    Case "GRINEWROW"
                        Dim oGrid As Object
                        oGrid = NTSFindControlByName(Me, e.Message)
                        If Not oGrid Is Nothing Then
                            CType(CType(oGrid, SytaVan.NTSGrid).DefaultView, NTSGridView).NTSNuovo("")
                        End If

                    Case "BUSNET_RPT"
                        IS_ShowFileOnSbc(e.Message, True, False)

                    ' The message has the form table§column and is lowercased before it is split,
                    ' so "Rows§Qty" gives table "rows" and column "qty". Each grid in grvTotal is
                    ' checked in order until one is found that is bound through a BindingSource to
                    ' a DataTable with that name. That grid then revalidates the column.
                    Case "GRIAGG"
                        If Not grvTotal.Count = 0 Then
                            strCol = e.Message.ToLower.Split("§"c)
                            For nRow = 0 To grvTotal.Count - 1
                                If Not CType(grvTotal(nRow), NTSGrid).DataSource Is Nothing Then
                                    If Not CType(CType(grvTotal(nRow), NTSGrid).DataSource, BindingSource).DataSource Is Nothing Then
                                        If CType(CType(CType(grvTotal(nRow), NTSGrid).DataSource, BindingSource).DataSource, DataTable).TableName.ToLower = strCol(0) Then
                                            Try

                                                strCella = CType(CType(grvTotal(nRow), NTSGrid).DefaultView, NTSGridView).Columns(strCol(1)).Name
                                                ' If the column is the one being changed from the
                                                ' keyboard, validation runs only when the proposed
                                                ' value differs from the value stored in the focused
                                                ' row.
                                                If strCella = CType(CType(grvTotal(nRow), NTSGrid).DefaultView, NTSGridView).strCellaCambiataDaTastiera Then
                                                    With CType(CType(grvTotal(nRow), NTSGrid).DefaultView, NTSGridView)
                                                        Dim oNewProposedValue As Object = .oCellaCambiataDaTastieraNewProposedValue
                                                        Dim oValue As Object = .GetRowCellValue(.FocusedRowHandle, strCella)
                                                        If Not oValue.Equals(oNewProposedValue) Then
                                                            ' GRIAGG_Running is True only while NTSValidaCella
                                                            ' runs. Finally clears it even when validation
                                                            ' throws.
                                                            GRIAGG_Running = True
                                                            .NTSValidaCella(strCol(1))
                                                            GRIAGG_Running = False
                                                        End If
                                                    End With
                                                Else
                                                    GRIAGG_Running = True
                                                    CType(CType(grvTotal(nRow), NTSGrid).DefaultView, NTSGridView).NTSValidaCella(strCol(1))
                                                    GRIAGG_Running = False
                                                End If
                                                ' The loop stops after the first matching grid,
                                                ' whether validation succeeds or throws, so at most
                                                ' one grid is revalidated per event.
                                                Exit For
                                            Catch ex As Exception
                                                GRIAGG_Running = False
                                                Exit For
                                            Finally
                                                GRIAGG_Running = False
                                            End Try
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    ' Any other event type goes to the script's "GestisciEventiEntity" command
                    ' with this form and the event. Without a script, NTSScriptExec returns False
                    ' and nothing else happens.
                    Case Else
                        NTSScriptExec("GestisciEventiEntity", Me, e)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides whether this window owns an event raised by the business logic. Batch mode and a
    ''' focused window always own it. Otherwise the call stack is walked to the first SytaVan form
    ''' type other than FRM__CHIL, and that frame decides. A stack with no such frame means the
    ''' event belongs to another window.
    ''' </summary>
    Public Overridable Function IsMyThrowRemoteEvent() As Boolean
        ' The trace is captured on entry, so the walk below sees the callers of this method,
        ' including the code that raised the event.
        Dim st As New Diagnostics.StackTrace()
        Dim strCampo As String = ""
        Dim i1, i2 As Integer

        Try
            If Not oApp Is Nothing Then
                If oApp.Batch Then
                    Return True
                End If
            End If
            ' A window that contains the focus owns the event. In IsBis mode, the form registered
            ' as current also owns it when both its name and its instance number match.
            If Me.ContainsFocus Then Return True
            If CLN__STD.IsBis And Not oApp Is Nothing Then
                If oApp.oBusIS.GetCurrentForm Is Nothing Then
                    Return False
                End If
                If CLN__STD.NTSCStr(oApp.oBusIS.GetCurrentForm.Name) = Me.Name And CLN__STD.NTSCInt(oApp.oBusIS.GetCurrentForm.nIstance) = nIstance Then
                    Return True
                End If
            End If
        Catch ex As Exception
            ' Reading control state from a non-UI thread can throw a cross-thread error; a call
            ' that fails this way counts as belonging to this window.
            If ex.Message.IndexOf("cross-thread") > -1 Then
                Return True
            End If
        End Try

        Do While i1 < st.FrameCount
            ' Only frames whose types are in the SytaVan namespace are checked. The first type
            ' whose name starts with FRM, FRO or FRX, does not contain FRM__CHIL, and whose method
            ' is not GestisciEventiEntity ends the search.
            If st.GetFrame(i1).GetMethod.ReflectedType.Namespace = "SytaVan" Then
                strCampo = st.GetFrame(i1).GetMethod.ReflectedType.Name + "." + st.GetFrame(i1).GetMethod.Name
                strCampo = st.GetFrame(i1).GetMethod.ReflectedType.Name.ToUpper
                If (strCampo.Substring(0, 3).ToUpper = "FRM" Or strCampo.Substring(0, 3).ToUpper = "FRO" Or strCampo.Substring(0, 3).ToUpper = "FRX") And _
                strCampo.ToUpper.IndexOf("FRM__CHIL") = -1 And _
                st.GetFrame(i1).GetMethod.Name <> "GestisciEventiEntity" Then
                    ' A window that can take focus owns the event exactly when that frame's type
                    ' name equals its own name, compared in upper case.
                    If Me.CanFocus Then
                        Return (strCampo = Me.Name.ToUpper)
                    Else
                        If CLN__STD.IsBis AndAlso Not oApp Is Nothing Then
                            If oApp.oBusIS.GetCurrentForm Is Nothing Then
                                Return False
                            End If
                            If CLN__STD.NTSCStr(oApp.oBusIS.GetCurrentForm.Name).ToUpper = Me.Name.ToUpper And CLN__STD.NTSCInt(oApp.oBusIS.GetCurrentForm.nIstance) = nIstance Then
                                Return True
                            End If
                        End If
                        ' A window that cannot take focus also owns the event when the matching
                        ' frame, or one of the three frames after it, is a method whose name
                        ' contains "_LOAD". For example, frame FRMABC.Init followed by
                        ' FRMABC.FRMABC_Load returns True.
                        If strCampo = Me.Name.ToUpper Then
                            If st.GetFrame(i1).GetMethod.Name.ToUpper.IndexOf("_LOAD") > -1 Then
                                Return True
                            Else
                                For i2 = 1 To 3
                                    If strCampo = Me.Name.ToUpper And st.GetFrame(i1 + i2).GetMethod.Name.ToUpper.IndexOf("_LOAD") > -1 Then
                                        Return True
                                    End If
                                Next
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    End If
                End If
            End If
            i1 += 1
        Loop
        Return False
    End Function

    <DebuggerNonUserCode()> _
    Public Property DittaCorrente() As String
        Get
            Return strDittaCorrente
        End Get

        Set(ByVal Value As String)

            ' bRefreshRoules becomes False only when the new value equals the old one, so
            ' assigning the same value again skips the rules refresh at the end.
            Dim bRefreshRoules As Boolean = True
            Dim objScript As Object

            If strDittaCorrente = Value Then bRefreshRoules = False
            strDittaCorrente = Value

            Try
                objScript = Nothing

                ' The file name is computed by GetServerClasseName only while it is still empty.
                ' The script is loaded only when the menu, the application object and the file
                ' name are all present.
                If strNomeFile = "" Then GetServerClasseName()

                If Not oMenu Is Nothing And Not oApp Is Nothing And strNomeFile <> "" Then
                    ' An attached script is kept, so loading happens once. For file name "BSX" the
                    ' script file is ServerDir & "\Script\BSX.NTS", and the class name passed is
                    ' "BSXVBS".
                    If NTSScript Is Nothing Then
                        Try
                            If oApp.MakeScript(oApp.ServerDir & "\Script\" & strNomeFile & ".NTS", strNomeFile & "VBS", objScript, "") Then
                                If Not objScript Is Nothing Then
                                    NTSScript = objScript
                                End If
                            End If
                        Catch ex As Exception
                            ' If GestError itself fails, a translated error box showing the
                            ' server, the class and the exception text is shown instead.
                            Try
                                Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
                            Catch
                                oApp.MsgBoxErr(oApp.Tr(Me, 127791222108437500, "BN__CHILD->FRM__CHIL_DittaCorrente: Errore in fase di avvio child: Server = |" & strServer & "| - Classe = |" & strClasse & "|" & vbNewLine & "|" & ex.ToString & "|"))
                            End Try
                        End Try
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("ERROR Occured: " & ex.Message, CLN__STD.TTL_MSG, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

            ' Rules are refreshed only with a menu present, a non-empty value, a visible form and
            ' an actual change of value.
            If Not oMenu Is Nothing And strDittaCorrente <> "" And Me.Visible And bRefreshRoules Then
                GctlSetRoules()
            End If

        End Set
    End Property

    Public Property NTSLastControlFocussed() As Control
        Get
            Return ctlLastFocused
        End Get

        Set(ByVal Value As Control)
            ctlLastFocused = Value
        End Set
    End Property

    ''' <summary>
    ''' These three members set and read the bEnterComeTab flag; nothing else here changes it.
    ''' </summary>
    Public Sub NTSDisableEnterComeTab()
        bEnterComeTab = False
    End Sub
    Public Sub NTSEnableEnterComeTab()
        bEnterComeTab = True
    End Sub
    Public Function NTSIsSetEnterComeTab() As Boolean
        NTSIsSetEnterComeTab = bEnterComeTab
    End Function

    Public Property NTSScript() As INT__SCRIPT
        Get
            Return oScript
        End Get

        Set(ByVal Value As INT__SCRIPT)
            oScript = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs a named command on the attached script, passing the application object and the two
    ''' ByRef arguments, and returns the script's result. It returns False when no script is
    ''' attached or when the script throws; the error is passed to GestError. "InitControls" first
    ''' calls InitControlsBeginEndInit on this form.
    ''' </summary>
    Public Function NTSScriptExec(ByVal strCommand As String, ByRef oIn As Object, ByRef oParam As Object) As Object
        Dim strErr As String

        Try
            If Not oScript Is Nothing Then
                If strCommand = "InitControls" Then InitControlsBeginEndInit(Me, True)
                NTSScriptExec = oScript.Exec(strCommand, oApp, oIn, oParam)
            Else
                NTSScriptExec = False
            End If
        Catch ex As Exception
            strErr = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            NTSScriptExec = False
        End Try
    End Function

    ''' <summary>
    ''' Each colour setting either contains TRANSPARENT (any case) or has, after its first "=",
    ''' three comma-separated integers read as red, green and blue. For example, "RGB=255,240,200"
    ''' gives Color.FromArgb(255, 240, 200). Without "=", IndexOf returns -1 and the whole string is
    ''' split. Any parse failure lands in the empty Catch, and the fields after the failing one keep
    ''' their previous values.
    ''' </summary>
    Public Sub SetLookAndFeeld1()

        Dim strBuf() As String

        Try

            If oApp.StyleRgbReadOnly.ToUpper.IndexOf("TRANSPARENT") > -1 Then
                rgbReadOnly = Color.Transparent
            Else
                strBuf = oApp.StyleRgbReadOnly.Substring(oApp.StyleRgbReadOnly.IndexOf("=") + 1).Trim.Split(","c)
                rgbReadOnly = Color.FromArgb(CInt(strBuf(0)), CInt(strBuf(1)), CInt(strBuf(2)))
            End If

            If oApp.StyleRgbRichiesto.ToUpper.IndexOf("TRANSPARENT") > -1 Then
                rgbRichiesto = Color.Transparent
            Else
                strBuf = oApp.StyleRgbRichiesto.Substring(oApp.StyleRgbRichiesto.IndexOf("=") + 1).Trim.Split(","c)
                rgbRichiesto = Color.FromArgb(CInt(strBuf(0)), CInt(strBuf(1)), CInt(strBuf(2)))
            End If

            If oApp.StyleRgbCampoCorrente.ToUpper.IndexOf("TRANSPARENT") > -1 Then
                rgbCampoCorrente = Color.Transparent
            Else
                strBuf = oApp.StyleRgbCampoCorrente.Substring(oApp.StyleRgbCampoCorrente.IndexOf("=") + 1).Trim.Split(","c)
                rgbCampoCorrente = Color.FromArgb(CInt(strBuf(0)), CInt(strBuf(1)), CInt(strBuf(2)))
            End If

            If oApp.StyleRgbRigaCorrente.ToUpper.IndexOf("TRANSPARENT") > -1 Then
                rgbRigaCorrente = Color.Transparent
            Else
                strBuf = oApp.StyleRgbRigaCorrente.Substring(oApp.StyleRgbRigaCorrente.IndexOf("=") + 1).Trim.Split(","c)
                rgbRigaCorrente = Color.FromArgb(CInt(strBuf(0)), CInt(strBuf(1)), CInt(strBuf(2)))
            End If

            strVisButtonZoom = oApp.StyleVisButtonZoom
            nVisAutocomplete = oApp.styleVisAutocomplete
            bVisComboList = CBool(oApp.StyleVisComboList)
            strAutocompleteRecent = oApp.StyleAutocompleteRecent

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Reads True once bActiveFirst has been cleared. NTSActiveFirstReset sets it back, so the
    ''' property reads False again.
    ''' </summary>
    Public ReadOnly Property NTSActiveFirstOccured() As Boolean
        Get
            NTSActiveFirstOccured = Not bActiveFirst
        End Get
    End Property
    Public Sub NTSActiveFirstReset()
        bActiveFirst = True
    End Sub

    ''' <summary>
    ''' Activation marks the form as focused and, if no control has been remembered yet, stores the
    ''' control that currently has focus.
    ''' </summary>
    Private Sub FRM__CHIL_Activated(ByVal sender As Object, ByVal e As System.EventArgs)
        NTSFormFocused = True
        If NTSLastControlFocussed Is Nothing Then NTSLastControlFocussed = NTSFindControlFocused(Me)
    End Sub

End Class
