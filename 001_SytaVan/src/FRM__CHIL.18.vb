' Adds keystroke macros, control-value lookup, window roll-up, popup placement and an autocomplete
' check to the form. While IsRecordMacro is on, RecMacro turns each key event into "|"-terminated
' entries in strMacro, with a "name§" prefix whenever focus has moved. Macro stops recording,
' trims the buffer and hands it to EditMacro, which saves it to a ".mcr" file. RunMacro splits the
' same string and replays it, and it can resume from nMacroLastCharProcess after a {PAUSA}.
' Arrotola and Srotola share bArrotolato, nHeight, szMinSize and oFrmBorderStyleTmp, so Srotola
' only restores what an earlier Arrotola saved.
Imports System.IO


Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The first character picks the case: "#" gives an empty string, "@" reads the control named
    ''' by the rest, and anything else gives an "{Oggetto ...}" marker. strIn must be non-empty,
    ''' because Substring(0, 1) runs outside the Try and throws on "".
    ''' </summary>
    Public Overridable Function ResolveField(ByVal strIn As String) As String

        Dim objOut As String
        Dim objControl As Control
        Dim ex As Exception

        Select Case strIn.Substring(0, 1)

            Case "#"

                objOut = ""

            Case "@"

                Try

                    ' If no control has this name, the GetType call below throws, and the Catch
                    ' turns that into a "{Controllo ...}" marker instead of propagating.
                    objControl = NTSFindControlByName(Me, Mid(strIn, 2))

                    ' Types are matched by substring of the full type name, so any type whose name
                    ' contains "NTSCheckBox" is read as a check box. Exit Select skips the generic
                    ' Text fallback.
                    If objControl.GetType.ToString.IndexOf("NTSCheckBox") > -1 Then
                        If CType(objControl, NTSCheckBox).Checked Then
                            objOut = "S"
                        Else
                            objOut = "N"
                        End If
                        Exit Select
                    End If

                    If objControl.GetType.ToString.IndexOf("NTSRadioButton") > -1 Then
                        If CType(objControl, NTSRadioButton).Checked Then
                            objOut = "S"
                        Else
                            objOut = "N"
                        End If
                        Exit Select
                    End If

                    ' A combo gives its SelectedValue rather than its displayed text.
                    If objControl.GetType.ToString.IndexOf("NTSComboBox") > -1 Then
                        objOut = CType(objControl, NTSComboBox).SelectedValue
                        Exit Select
                    End If

                    ' Fallback for every other control type, which looks the control up by name a
                    ' second time.
                    objOut = NTSCStr(NTSFindControlByName(Me, Mid(strIn, 2)).Text)

                Catch ex

                    objOut = "{Controllo '" & Mid(strIn, 2) & "' sconosciuto}"

                End Try

            Case Else

                objOut = "{Oggetto '" & strIn & "' sconosciuto}"

        End Select

        Return objOut

    End Function

    ''' <summary>
    ''' Toggles recording. Turning it on first asks for confirmation when a macro already exists,
    ''' because the IsRecordMacro setter wipes strMacro.
    ''' </summary>
    Public Sub Macro()

        If IsRecordMacro Then
            IsRecordMacro = False
            ' Drops the last six characters of the recorded buffer. A buffer shorter than six
            ' characters makes Substring throw here.
            strMacro = strMacro.Substring(0, strMacro.Length - 6)
            oApp.MsgBoxInfo("MACRO: stop record")
            Me.Text = Me.Text.Replace(" ***** RECORDING MACRO *****", "")
            ' Runs after IsRecordMacro is cleared, because EditMacro returns at once while
            ' recording is on.
            EditMacro()
        Else
            If strMacro.Trim <> "" Then
                If oApp.MsgBoxInfoYesNo_DefNo(oApp.Tr(Me, 127925199910937500, "MACRO: Esiste già una macro memorizzata. Proseguendo verrà cancellata: Proseguo?")) = DialogResult.No Then
                    Exit Sub
                End If
            End If
            IsRecordMacro = True
            oApp.MsgBoxInfo(oApp.Tr(Me, 127924291906285014, "MACRO: Start record: Una volta posizionati sul primo controllo. non usare il mouse per spostarsi tra i controlli, ma usare esclusivamente il 'TAB'"))
            Me.Text = Me.Text & " ***** RECORDING MACRO *****"
        End If

    End Sub

    Property IsRecordMacro() As Boolean
        Get
            Return bRecMacro
        End Get
        Set(ByVal Value As Boolean)
            ' Only setting True clears the buffer. Every set clears the last-focus memory, so the
            ' first key of a new recording always writes its control prefix.
            If Value Then strMacro = ""
            strMacroLastControlFocus = ""
            bRecMacro = Value
        End Set
    End Property

    ReadOnly Property IsRunMacro() As Boolean
        Get
            Return bRunMacro
        End Get
    End Property

    ''' <summary>
    ''' Builds one macro entry as focus prefix (only if focus changed) + modifiers + key token +
    ''' "|". For example, Shift+A typed just after tabbing into txtCode records "txtCode§+a|", and a
    ''' following "b" records only "b|".
    ''' </summary>
    Private _
    Sub RecMacro(ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim strMod As String
        Dim strCurrentFocusedControl As String
        Dim strNewFocusedControl As String
        Dim objControlSel As Control
        Dim bColumnChanged As Boolean

        strCurrentFocusedControl = ""
        strMod = ""
        strNewFocusedControl = ""
        objControlSel = Nothing
        bColumnChanged = False

        If Not bRecMacro Then
            Exit Sub
        End If

        objControlSel = NTSFindControlFocused(Me)

        If Not objControlSel Is Nothing Then
            strCurrentFocusedControl = objControlSel.Name
            ' This is an exact type-name comparison. For a grid, the focused column is added after
            ' "ç", as in "grdRigheçcolQta§", so playback can restore the cell.
            If objControlSel.GetType.ToString = "SytaVan.NTSGrid" Then
                strCurrentFocusedControl = strCurrentFocusedControl + "ç" + CType(CType(CType(objControlSel, NTSGrid).DefaultView, DevExpress.XtraGrid.Views.Base.ColumnView), NTSGridView).FocusedColumn.Name.ToString
            End If
            strCurrentFocusedControl = strCurrentFocusedControl + "§"
            If strMacroLastControlFocus <> strCurrentFocusedControl Then
                strMacroLastControlFocus = strCurrentFocusedControl
                strNewFocusedControl = strCurrentFocusedControl
            End If
        End If
        ' The variable is reused from here on to hold the key token.
        strCurrentFocusedControl = ""

        If e.Alt Then strMod = strMod + "%"
        If e.Shift Then strMod = strMod + "+"
        If e.Control Then strMod = strMod + "^"

        Select Case CType(e.KeyCode, System.Windows.Forms.Keys).ToString

            Case "F1"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F1}|"
            Case "F2"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F2}|"
            Case "F3"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F3}|"
            Case "F4"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F4}|"
            Case "F5"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F5}|"
            Case "F6"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F6}|"
            Case "F7"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F7}|"
            Case "F8"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F8}|"
            Case "F9"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F9}|"
            Case "F10"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F10}|"
            Case "F11"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F11}|"
            Case "F12"
                strCurrentFocusedControl = strCurrentFocusedControl + "{F12}|"

            ' Tab writes no token. The focus change it causes shows up as the control prefix of
            ' the next recorded key.
            Case "Tab"

            Case "Prior"
                strCurrentFocusedControl = strCurrentFocusedControl + "{PGUP}|"
            Case "Next"
                strCurrentFocusedControl = strCurrentFocusedControl + "{PGDN}|"
            Case "Home"
                strCurrentFocusedControl = strCurrentFocusedControl + "{HOME}|"
            Case "End"
                strCurrentFocusedControl = strCurrentFocusedControl + "{END}|"

            Case "Delete"
                strCurrentFocusedControl = strCurrentFocusedControl + "{DEL}|"

            Case "Up"
                strCurrentFocusedControl = strCurrentFocusedControl + "{UP}|"
            Case "Down"
                strCurrentFocusedControl = strCurrentFocusedControl + "{DOWN}|"
            Case "Left"
                strCurrentFocusedControl = strCurrentFocusedControl + "{LEFT}|"
            Case "Right"
                strCurrentFocusedControl = strCurrentFocusedControl + "{RIGHT}|"

            Case "Escape"
                strCurrentFocusedControl = strCurrentFocusedControl + "{ESC}|"
            Case "Space"
                strCurrentFocusedControl = strCurrentFocusedControl + " |"
            Case "Back"
                strCurrentFocusedControl = strCurrentFocusedControl + "{BKSP}|"
            Case "Return"
                strCurrentFocusedControl = strCurrentFocusedControl + "{ENTER}|"

            ' The key ranges tested below do not overlap, so at most one token is added. Keys
            ' matched by none of them, such as a bare Shift, add nothing.
            Case Else
                'Numerica
                If e.KeyValue >= Keys.NumPad0 And e.KeyValue <= Keys.NumPad9 Then
                    If Not objControlSel Is Nothing AndAlso objControlSel.GetType.ToString = "SytaVan.NTSGrid" Then
                        If CType(CType(CType(objControlSel, NTSGrid).DefaultView, DevExpress.XtraGrid.Views.Base.ColumnView), NTSGridView).FocusedRowHandle < 0 Then
                            strCurrentFocusedControl = strCurrentFocusedControl + "|"
                        Else
                            ' NumPad0 to NumPad9 have key values 96 to 105, so subtracting 96
                            ' gives the digit; for example, NumPad7 (103) records "7". On a grid
                            ' with no focused row (handle below 0), only the separator is written.
                            strCurrentFocusedControl = strCurrentFocusedControl + CType(e.KeyValue - 96, String) + "|"
                        End If
                    Else
                        strCurrentFocusedControl = strCurrentFocusedControl + CType(e.KeyValue - 96, String) + "|"
                    End If
                End If

                ' 48 to 90 covers digits and letters. Letters are stored in lowercase, and
                ' Shift is carried only by the "+" modifier.
                If e.KeyValue >= Keys.D0 And e.KeyValue <= Keys.Z Then
                    If Not objControlSel Is Nothing AndAlso objControlSel.GetType.ToString = "SytaVan.NTSGrid" Then
                        If CType(CType(CType(objControlSel, NTSGrid).DefaultView, DevExpress.XtraGrid.Views.Base.ColumnView), NTSGridView).FocusedRowHandle < 0 Then
                            strCurrentFocusedControl = strCurrentFocusedControl + "|"
                        Else
                            ' Chr of a key value from 48 to 90 is the digit or the upper-case
                            ' letter itself; for example, 65 gives "A", which is stored as "a".
                            strCurrentFocusedControl = strCurrentFocusedControl + LCase(Chr(e.KeyValue)) + "|"
                        End If
                    Else
                        strCurrentFocusedControl = strCurrentFocusedControl + LCase(Chr(e.KeyValue)) + "|"
                    End If
                End If

                ' OEM and keypad operator keys map to fixed characters whatever the Shift state. A
                ' shifted key therefore replays as its base character with the "+" modifier.
                If e.KeyValue = Keys.Oem1 Then strCurrentFocusedControl = strCurrentFocusedControl + "è|"
                If e.KeyValue = Keys.Oemplus Then strCurrentFocusedControl = strCurrentFocusedControl + "+|"
                If e.KeyValue = Keys.Oemcomma Then strCurrentFocusedControl = strCurrentFocusedControl + ",|"
                If e.KeyValue = Keys.OemMinus Then strCurrentFocusedControl = strCurrentFocusedControl + "-|"
                If e.KeyValue = Keys.OemPeriod Then strCurrentFocusedControl = strCurrentFocusedControl + "ò|"
                If e.KeyValue = Keys.Oem2 Then strCurrentFocusedControl = strCurrentFocusedControl + "ù|"

                If e.KeyValue = Keys.Oem3 Then strCurrentFocusedControl = strCurrentFocusedControl + "@|"
                If e.KeyValue = Keys.Oem4 Then strCurrentFocusedControl = strCurrentFocusedControl + "'|"
                If e.KeyValue = Keys.Oem5 Then strCurrentFocusedControl = strCurrentFocusedControl + "\|"
                If e.KeyValue = Keys.Oem6 Then strCurrentFocusedControl = strCurrentFocusedControl + "ì|"
                If e.KeyValue = Keys.Oem7 Then strCurrentFocusedControl = strCurrentFocusedControl + "à|"
                If e.KeyValue = Keys.Oem102 Then strCurrentFocusedControl = strCurrentFocusedControl + "<|"

                If e.KeyValue = Keys.Multiply Then strCurrentFocusedControl = strCurrentFocusedControl + "*|"
                If e.KeyValue = Keys.Add Then strCurrentFocusedControl = strCurrentFocusedControl + "+|"
                If e.KeyValue = Keys.Subtract Then strCurrentFocusedControl = strCurrentFocusedControl + "-|"
                If e.KeyValue = Keys.Decimal Then strCurrentFocusedControl = strCurrentFocusedControl + ".|"
                If e.KeyValue = Keys.Divide Then strCurrentFocusedControl = strCurrentFocusedControl + "/|"

        End Select

        If (strCurrentFocusedControl = "{RIGHT}|" OrElse strCurrentFocusedControl = "{LEFT}|" OrElse strCurrentFocusedControl = "{ENTER}|") And bColumnChanged Then
            strCurrentFocusedControl = ""
            strMod = ""
            strNewFocusedControl = ""
        End If

        ' Modifiers with no key token are discarded, so a lone Ctrl or Alt press does not leave a
        ' stray "^" or "%" to prefix the next token.
        If strCurrentFocusedControl = "" Then
            strMod = ""
        End If

        ' When focus changed but no token was produced, the entry is "name§" with no "|". The next
        ' entry is joined to it, giving "a§b§x|", and RunMacro focuses each name in turn.
        strMacro = strMacro + strNewFocusedControl + strMod + strCurrentFocusedControl

    End Sub

    ''' <summary>
    ''' Replays strMacro one "|"-entry at a time. For each entry it focuses the "§"-separated
    ''' controls, sends the final key part to this window, and then waits 100 ms.
    ''' </summary>
    Private _
    Sub RunMacro(ByVal bFromPause As Boolean)

        Dim strKey As String = ""
        Dim strNewFocusedControl As String = ""
        Dim i, j As Integer
        Dim ctrlSel As Control = Nothing
        Dim apstrControlli() As String
        Dim strUltimoControlloInMacro As String = "....."
        Dim DatiControllo() As String

        If strMacro <> "" Then

            If bFromPause Then
                oApp.MsgBoxInfo("MACRO: Restart")
            Else
                oApp.MsgBoxInfo("MACRO: Start")
            End If
            bRunMacro = True
            Me.Text = Me.Text & " ***** RUNNING MACRO *****"
            oApp.StopRunMacro = False

            ' Splitting on "|" leaves an empty last element after the final separator, and empty
            ' keys are skipped when sending.
            apstrControlli = strMacro.Split(CType("|", Char))

            If Not bFromPause Then
                ' nMacroLastCharProcess is an index into the split entries, not a character
                ' offset. It is kept only when resuming from a pause.
                nMacroLastCharProcess = 0
            End If

            For i = nMacroLastCharProcess To apstrControlli.Length - 1

                strKey = apstrControlli(i)
                If strKey.Length > 0 Then
                    ' When a focus-prefixed entry ending in one character differs from the previous
                    ' one only in that character, only it is sent, e.g. "txtCode§4" after "txtCode§3" sends "4".
                    ' The "....." seed keeps the first entry from matching.
                    If strUltimoControlloInMacro.Length > 0 AndAlso strKey.IndexOf("§") = strKey.Length - 2 AndAlso strUltimoControlloInMacro.Substring(0, strUltimoControlloInMacro.Length - 1) = strKey.Substring(0, strKey.Length - 1) Then
                        strKey = strKey.Substring(strKey.Length - 1)
                    End If
                End If
                ' The raw entry, not the shortened key, is remembered for the comparison on the
                ' next pass.
                strUltimoControlloInMacro = apstrControlli(i)

                If strKey.IndexOf("§") > -1 Then

                    ' The last part is the key. For "grdRigheçcolQta§5", the parts are
                    ' "grdRigheçcolQta" and "5", so the grid is focused, colQta becomes the
                    ' focused column, and "5" is sent.
                    DatiControllo = strKey.Split(CType("§", Char))
                    strKey = DatiControllo(DatiControllo.Length - 1)

                    For j = 0 To DatiControllo.Length - 2
                        If DatiControllo(j) <> "" Then
                            If DatiControllo(j).IndexOf("ç") > -1 Then
                                ctrlSel = NTSFindControlByName(Me, DatiControllo(j).Substring(0, DatiControllo(j).IndexOf("ç")))
                            Else
                                ctrlSel = NTSFindControlByName(Me, DatiControllo(j))
                            End If
                            ' Every control name in the macro must exist on the form, or this call
                            ' throws on Nothing.
                            ctrlSel.Focus()
                            If DatiControllo(j).IndexOf("ç") > -1 Then
                                CType(CType(ctrlSel, NTSGrid).DefaultView, NTSGridView).FocusedColumn = CType(CType(ctrlSel, NTSGrid).DefaultView, NTSGridView).NTSGetColumnByName(DatiControllo(j).Substring(DatiControllo(j).IndexOf("ç") + 1))
                                ' When the key holds no "§", IndexOf gives -1, so Substring(0)
                                ' leaves it unchanged. A {RIGHT} or {LEFT} after a grid column is
                                ' set is dropped.
                                strKey = strKey.Substring(strKey.IndexOf("§") + 1)
                                If strKey = "{RIGHT}" OrElse strKey = "{LEFT}" Then
                                    strKey = ""
                                End If
                            End If
                        End If
                    Next
                End If

                ' The stop request is checked once per entry, so a stop takes effect only between
                ' keystrokes.
                If oApp.StopRunMacro Then
                    oApp.StopRunMacro = False
                    bRunMacro = False
                    bMacroPause = False
                    Me.Text = Me.Text.Replace(" ***** RUNNING MACRO *****", "")
                    oApp.MsgBoxInfo("MACRO: Stopped")
                    nMacroLastCharProcess = 0
                    Exit Sub
                End If

                ' Saves the next entry index for RunMacro(True). It leaves bRunMacro set and the
                ' title suffix in place until the run ends or is stopped.
                If strKey = "{PAUSA}" Then
                    nMacroLastCharProcess = i + 1
                    bMacroPause = True
                    oApp.MsgBoxInfo("MACRO: Wait")
                    Exit Sub
                End If

                If strKey <> "" Then
                    NTSSendKeys.SendWait(Me.Handle.ToInt32, strKey)
                End If

                strKey = ""
                ' The fixed delay bounds the playback speed: for example, 50 entries take at least
                ' five seconds.
                Threading.Thread.Sleep(100)

            Next i

        End If

        ' This is reached after the last entry or when strMacro is empty, so an empty macro still
        ' reports "MACRO: End".
        bMacroPause = False
        Me.Text = Me.Text.Replace(" ***** RUNNING MACRO *****", "")
        oApp.MsgBoxInfo("MACRO: End")
        nMacroLastCharProcess = 0
        bRunMacro = False

    End Sub

    Private _
    Sub EditMacro()

        Dim sw As StreamWriter

        If IsRecordMacro Then
            Exit Sub
        End If

        If IsRunMacro Then
            Exit Sub
        End If

        ' Each entry is shown on its own line for editing. All CR/LF pairs are then removed, so
        ' line breaks typed by the user vanish too and entries rejoin on "|".
        strMacro = NTSBigBox( _
                              strMacro.Replace("|", "|" & vbCrLf), _
                              "Macro   (per inserire una pausa sostiture un testo da digitare con {PAUSA}", _
                              0, True, False, True).Replace(vbCrLf, "")

        ' Writes the edited macro to strNomeFile plus ".mcr", overwriting any existing file.
        sw = New System.IO.StreamWriter(strNomeFile + ".mcr")
        sw.Write(strMacro)
        sw.Flush()
        sw.Close()

    End Sub

    ''' <summary>
    ''' Rolls the window up by shrinking its height to near zero. It first records what Srotola
    ''' needs: the original minimum size (saved only once), the height, the border style, and
    ''' whether the window was maximized (bArrotolato 2) or normal (1).
    ''' </summary>
    Sub Arrotola()

        Dim nCont As Integer
        Dim bFromMaximized As Boolean

        bFromMaximized = (Me.WindowState = FormWindowState.Maximized)
        If bFromMaximized Then Me.WindowState = FormWindowState.Normal

        If szMinSize.Height = 0 Then szMinSize = MinimumSize

        ' The minimum height must be 0, or the loop below could not shrink the window past the
        ' original minimum.
        MinimumSize = New System.Drawing.Size(MinimumSize.Width, 0)

        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
            bFromMaximized = True
        End If

        If bFromMaximized Then
            bArrotolato = 2
        Else
            bArrotolato = 1
        End If

        ' This height is read after a maximized window has been restored to normal, so it is the
        ' normal-state height.
        nHeight = Height

        oFrmBorderStyleTmp = FormBorderStyle
        FormBorderStyle = FormBorderStyle.Sizable

        ' The height drops in steps of 20. For example, 437 goes 437, 417, ..., 17 and stops
        ' there, since the next step would be negative.
        For nCont = Height To 0 Step -20
            Height = nCont
        Next

    End Sub

    ''' <summary>
    ''' Reverses Arrotola. It grows the height from 60 back to the saved nHeight in steps of 20, or
    ''' re-maximizes a window that was maximized, and then restores the minimum size and border
    ''' style.
    ''' </summary>
    Sub Srotola()

        Dim bFromMaximized As Boolean = False
        Dim bPrecMax As Boolean = False
        Dim nCont As Integer

        ' Also runs without a roll-up flag when a height was saved and the window is now under 30
        ' pixels tall.
        If bArrotolato > 0 Or (nHeight > 0 And Height < 30) Then
            If bArrotolato <> 2 Then
                bPrecMax = True
            End If
            If bArrotolato = 2 Then
                bFromMaximized = True
            End If
            bArrotolato = 0
            For nCont = 60 To nHeight Step 20
                Height = nCont
            Next
            If bFromMaximized Then Me.WindowState = FormWindowState.Maximized
        End If

        If szMinSize.Height <> 0 Then MinimumSize = szMinSize
        ' FormBorderStyle.None doubles as the marker for "nothing saved", and it is reset right
        ' after so a second call restores nothing.
        If oFrmBorderStyleTmp <> FormBorderStyle.None Then FormBorderStyle = oFrmBorderStyleTmp
        oFrmBorderStyleTmp = FormBorderStyle.None

        If bPrecMax Then
            ' The step loop can stop short of the target; for example, nHeight 437 ends the loop
            ' at 420. This sets the exact height for a window that was not maximized.
            Height = nHeight
        End If

    End Sub

    ' GESTIONE POPUP

    Sub ShowPopUp(ByVal ctrlIn As System.Windows.Forms.Control)

        ' Places frmPopup just right of ctrlIn in screen coordinates by adding the Left/Top of the
        ' control and of each container, then the form. For example, a 120-wide control at
        ' (100,50) inside a panel at (10,20), on a form at (200,300), gives Left 435 and Top 380.
        Dim ctrlTmp As Control

        If IsBis() OrElse frmPopup Is Nothing Then
            Exit Sub
        End If

        ctrlTmp = ctrlIn

        ' The popup is initialized only once, the first time it has no application object.
        If frmPopup.oApp Is Nothing Then
            frmPopup.Init(ctrlIn, Me.oApp)
        End If

        frmPopup.TopMost = True
        frmPopup.Top = 10
        frmPopup.Left = ctrlIn.Width + 5

        Do While Not ctrlTmp.Parent Is Nothing

            With frmPopup
                .Left += ctrlTmp.Left
                .Top += ctrlTmp.Top
            End With

            ctrlTmp = ctrlTmp.Parent

        Loop

        frmPopup.Left += Me.Left
        frmPopup.Top += Me.Top

        ' The popup is shown only for the zoom-button settings "-1" and "2", in mode 0 for an
        ' enabled control and mode 2 for a disabled one. Focus is then handed back to the form and
        ' the control.
        If strVisButtonZoom = "-1" Or strVisButtonZoom = "2" Then
            frmPopup.Visualizza(IIf(ctrlIn.Enabled, 0, 2), ctrlIn)
            Me.Focus()
            ctrlIn.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Decides whether autocomplete applies to a zoom program name. It returns False for a blank
    ''' name or when frmAuto already holds a selection, and otherwise follows nVisAutocomplete.
    ''' </summary>
    Function AutocompleteCheck(ByVal strPrgZoom As String) As Boolean

        If strPrgZoom.Trim = "" Then
            Return False
        End If

        If Not frmAuto Is Nothing Then
            If frmAuto.bSelezionato Then
                Return False
            End If
        End If

        ' -1 never applies and 1 always applies. 0 excludes the ANAGRA and ARTICO names, 2
        ' excludes only ARTICO and 3 excludes only ANAGRA; any other value gives False. ZOOMARTICO
        ' is compared exactly, the others by substring, so "ZOOMANAGRA" gives True under 2 and
        ' False under 3.
        Select Case nVisAutocomplete
            Case -1
                Return False
            Case 0
                If strPrgZoom.IndexOf("ZOOMRETAILANAGRA") = -1 And strPrgZoom.IndexOf("ZOOMANAGRA") = -1 And strPrgZoom.IndexOf("ZOOMRETAILARTICO") = -1 And _
                    (strPrgZoom <> "ZOOMARTICO") Then
                    Return True
                End If
            Case 1
                Return True
            Case 2
                If strPrgZoom.IndexOf("ZOOMRETAILARTICO") = -1 And strPrgZoom <> "ZOOMARTICO" Then
                    Return True
                End If
            Case 3
                If strPrgZoom.IndexOf("ZOOMRETAILANAGRA") = -1 And strPrgZoom.IndexOf("ZOOMANAGRA") = -1 Then
                    Return True
                End If
        End Select

        Return False

    End Function

End Class
