' Extends the DevExpress ButtonEdit into the program's form text field. It remembers the value on
' entry, recolours itself for the current, required and disabled states, and turns its button, F5,
' Alt+F2 and Alt+F3 into calls that open a lookup or management window through the NTSZOOM of the
' owning FRM__CHIL form. While the user types, KeyDown predicts the text the key will produce and
' asks the form to show an autocomplete list under the field. Double click and Validated read and
' save recently used values through oMenu under a shared key. The form is found through FindForm
' and refreshed on ParentChanged, and most handlers do nothing until it is set. Size and position
' properties are scaled by CLN__STD.dMoltiplicatoreInterfaccia, and a bound value is tracked
' through the first entry of DataBindings.
Imports BaseFunzionale.CLE__CLDP
Imports System.ComponentModel
Imports BaseFunzionale.CLE__APP
Imports BaseFunzionale.CLE__MENU
Imports DevExpress.XtraEditors
Imports BaseFunzionale

''' <summary>
''' Several methods choose their behaviour by comparing the runtime type name as text
''' (NTSTextBoxData, NTSTextBoxNum, NTSTextBoxStr). Renaming a subclass or moving it to another
''' namespace changes which branch runs.
''' </summary>
Public Class NTSTextBox
    Inherits DevExpress.XtraEditors.ButtonEdit
    ''' <summary>
    ''' Text captured on Enter and exposed as NTSTextEnter. Validated compares against it so an
    ''' unchanged field saves no recent value.
    ''' </summary>
    Protected Friend strTextEnter As String = ""
    ''' <summary>
    ''' When Nothing, the Enter recents lookup, Validated and Alt+F2/Alt+F3 skip their work, while
    ''' ControlRecentsSalva and Apri use it without a check, so it must be set before those run.
    ''' </summary>
    Protected Friend oMenu As CLE__MENU
    Public strNomeCampo As String = ""
    Private strDbField As String = ""
    ''' <summary>
    ''' Last accepted value, exposed as NTSOldValue. Enter updates it only when the text passes the
    ''' check for the subclass, and TextChanged updates it when the binding moves to another record.
    ''' </summary>
    Protected Friend strOldValue As String = ""
    ''' <summary>
    ''' Cleared on Enter and set by any KeyDown or by IS_SimulateTextAsKeydown. TextChanged uses it
    ''' to tell typed changes from programmatic ones on a hidden bound field.
    ''' </summary>
    Protected Friend bKeydown As Boolean = False
    Protected Friend bIsInValidating As Boolean = False
    ''' <summary>
    ''' Background colour saved on Enter before the field is painted rgbCampoCorrente, so that Leave
    ''' can restore it.
    ''' </summary>
    Private ColoreSfondo As System.Drawing.Color
    ''' <summary>
    ''' Never assigned in this class. Leave and NTSResetRichiesto fall back to it as the normal
    ''' background.
    ''' </summary>
    Protected ColoreSfondoStd As System.Drawing.Color
    ''' <summary>
    ''' BindingSource position last handled by TextChanged. The start value of -1 makes the first
    ''' change on a real row reload strOldValue.
    ''' </summary>
    Private lDataConnectorPosition As Integer = -1
    ''' <summary>
    ''' Lookup program in effect. An empty value disables zoom, autocomplete and recents. Apri may
    ''' rewrite it for one call and restores it in Finally.
    ''' </summary>
    Protected Friend strPrgZoom As String = ""
    ''' <summary>
    ''' Configured program name kept by NTSSetParamZoom, so NTSForzaVisZoom can switch zoom back on
    ''' after clearing strPrgZoom.
    ''' </summary>
    Protected Friend strPrgZoomLocal As String = ""
    ''' <summary>
    ''' Required flag. Leave and EnabledChanged use it to choose rgbRichiesto over the standard
    ''' colour.
    ''' </summary>
    Protected Friend bRichiesto As Boolean = False
    Protected Friend rgbRichiesto As System.Drawing.Color
    Protected Friend rgbCampoCorrente As System.Drawing.Color
    ''' <summary>
    ''' When True, TextChanged only records the caret and skips all binding bookkeeping.
    ''' </summary>
    Protected Friend bNonValidare As Boolean = False
    ''' <summary>
    ''' True while the calendar popup opened by the button is showing. It is reset when the popup
    ''' closes and on Enter.
    ''' </summary>
    Protected Friend bShowCalendar As Boolean = False
    ''' <summary>
    ''' Together with a non-blank strTextZoom, makes Zoom pass strTextZoom as preset filter text.
    ''' </summary>
    Public bRunZoom As Boolean = False
    Public strTextZoom As String = ""
    ''' <summary>
    ''' Backing field of NTSForzaVisZoom. VisZoom and Apri read it to decide button visibility and
    ''' whether an empty program name deserves a message.
    ''' </summary>
    Public bForzaVisZoom As Boolean = False
    ''' <summary>
    ''' Passed unchanged to the form's GestControlProp on Ctrl+click in editing mode.
    ''' </summary>
    Public EXT As Boolean = False
    Public NO_SBC_TABLET As Boolean = False
    ''' <summary>
    ''' Applied to Properties.MaxLength on Leave when non zero. Until then the limit is the 65536
    ''' set in the constructor.
    ''' </summary>
    Public nMaxLen As Integer
    ''' <summary>
    ''' Starts True, and Leave sets it back to True. The next MouseUp selects the whole text if
    ''' nothing is selected, then clears it, so later clicks place the caret normally.
    ''' </summary>
    Private bClickSelectAll As Boolean = True
    ''' <summary>
    ''' True only while Apri or Zoom runs. Both reset it in Finally, and NTSInZoom_gest exposes it.
    ''' </summary>
    Private bInZoomGestione As Boolean = False
    ''' <summary>
    ''' Values of the preceding controls, read on Enter. They are appended to the recents key, so
    ''' the same field keeps separate recent lists per context.
    ''' </summary>
    Private strRecentPrecFilters As String = ""
    ''' <summary>
    ''' Caret position recorded on text change, click, key up and leave. It is restored after the
    ''' autocomplete list has taken focus away.
    ''' </summary>
    Private nOldSelectionStart As Integer = -1
    ''' <summary>
    ''' Cache behind frmBase. ParentChanged overwrites it.
    ''' </summary>
    Private _frmBase As FRM__CHIL
    ''' <summary>
    ''' Mirror of TabStop, kept in step by the TabStopChanged handler.
    ''' </summary>
    Public bTabStop As Boolean = True
    Private strOld As String = ""
    ''' <summary>
    ''' Hidden zero-size DateEdit, created on each button press of a NTSTextBoxData and disposed
    ''' when its popup closes, or in Dispose if it is still open.
    ''' </summary>
    Private dtEdit As DevExpress.XtraEditors.DateEdit = Nothing

    ''' <summary>
    ''' Control that supplies the customer/supplier code for ZOOMDESTDIV. It can be a text box of
    ''' this family, an NTSLabel or an NTSGridColumn, and any other type stops Apri with a message.
    ''' </summary>
    Public CliePerDestdiv As Object = Nothing
    ''' <summary>
    ''' Control that supplies the article code for ZOOMARTFASI. It accepts the same types as
    ''' CliePerDestdiv.
    ''' </summary>
    Public ArtiPerFase As Object = Nothing


    ''' <summary>
    ''' Only stored and returned through IS_AggRealTime. Nothing in this class reads it otherwise.
    ''' </summary>
    Private bIsAggRealTime As Boolean = False
    ''' <summary>
    ''' Raised by Apri before anything opens. A handler that sets ZoomHandled cancels an open, and
    ''' for a new record jumps to the clipboard step.
    ''' </summary>
    Public Event NTSZoomGest As NTSEventHandler
    Public Event NTSVisZoomChanged As System.EventHandler
    Public Event NTSMaxLenChanged As System.EventHandler

    'ignora Smart Art
    Public NTSSmartArt As Boolean = True
    ''' <summary>
    ''' Of these flags only NTSSmartArt is read here, on Enter, to allow the zoom popup. The others
    ''' are only stored for callers.
    ''' </summary>
    Public NTSSmartArt_New As Boolean = True
    Public NTSSmartArt_Open As Boolean = True
    Public NTSSmartArt_Zoom As Boolean = True
    Public NTSSmartArt_Recent As Boolean = True
    Public NTSSmartArt_Menu As Boolean = True

    ''' <summary>
    ''' Win32 SetFocus, used by Focus to put native focus on the editor handle in IsBis mode.
    ''' </summary>
    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' Handlers are attached with AddHandler so that Dispose can detach the same list. MaxLength
    ''' starts at 65536 until nMaxLen replaces it on Leave, and disabled text stays black.
    ''' </summary>
    Public Sub New()
        AddHandler MyBase.Enter, AddressOf NTSTextBox_Enter
        AddHandler MyBase.KeyDown, AddressOf NTSTextBox_KeyDown
        AddHandler MyBase.KeyUp, AddressOf NTSTextBox_KeyUp
        AddHandler MyBase.KeyPress, AddressOf NTSTextBox_KeyPress
        AddHandler MyBase.Validated, AddressOf NTSTextBox_Validated
        AddHandler MyBase.Leave, AddressOf NTSTextBox_Leave
        AddHandler MyBase.TextChanged, AddressOf NTSTextBox_TextChanged
        AddHandler MyBase.Click, AddressOf NTSTextBox_Click
        AddHandler MyBase.DoubleClick, AddressOf NTSTextBox_DoubleClick
        AddHandler MyBase.EnabledChanged, AddressOf NTSTextBox_EnabledChanged
        AddHandler MyBase.MouseDown, AddressOf NTSTextBox_MouseDown
        AddHandler MyBase.MouseUp, AddressOf NTSTextBox_MouseUp
        AddHandler MyBase.MouseMove, AddressOf NTSTextBox_MouseMove
        AddHandler Properties.ButtonClick, AddressOf NTSTextBox_ButtonClick
        AddHandler MyBase.ParentChanged, AddressOf NTSTextBox_ParentChanged
        MyBase.Properties.MaxLength = 65536
        MyBase.Properties.AppearanceDisabled.ForeColor = Color.Black
        MyBase.Properties.AutoHeight = False

    End Sub
    ''' <summary>
    ''' Resolved lazily through FindForm and cached. The result is converted to FRM__CHIL, so the
    ''' hosting form is expected to be one. Before the control is parented the getter returns
    ''' Nothing, and the handlers that check it exit.
    ''' </summary>
    Friend Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then _frmBase = Me.FindForm
            Return _frmBase
        End Get
        Set(ByVal value As FRM__CHIL)
            _frmBase = value
        End Set
    End Property

    Public ReadOnly Property NTSInZoom_gest() As Boolean
        Get
            Return bInZoomGestione
        End Get
    End Property
    Public ReadOnly Property NTSProgZoom() As String
        Get
            Return strPrgZoomLocal
        End Get
    End Property

    ''' <summary>
    ''' Uses ContainsFocus, so focus on the inner text editor child also counts. KeyDown and
    ''' AvviaPropostaRecent use it to decide whether to take focus back.
    ''' </summary>
    Public ReadOnly Property Focused() As Boolean
        Get
            Return MyBase.ContainsFocus
        End Get
    End Property

    ''' <summary>
    ''' On a NTSTextBoxData the button opens a calendar: a zero-size DateEdit parented to this
    ''' control gets this control's font and shows its popup. dtEdit_DateTimeChanged copies picks
    ''' back, and dtEdit_Closed frees the editor. For any other type the button sends F5 to itself,
    ''' so it runs the same path as the key in KeyDown.
    ''' </summary>
    Public Sub NTSTextBox_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        If sender.GetType.ToString = "SytaVan.NTSTextBoxData" Then
            dtEdit = New DevExpress.XtraEditors.DateEdit
            dtEdit.Height = 0 : dtEdit.Width = 0
            dtEdit.Top = 0 : dtEdit.Left = 0
            dtEdit.Parent = Me
            dtEdit.TabStop = False
            dtEdit.Properties.Appearance.Font = MyBase.Font
            dtEdit.Properties.Appearance.Options.UseFont = True
            dtEdit.Properties.AppearanceDropDown.Font = MyBase.Font
            dtEdit.Properties.AppearanceDropDown.Options.UseFont = True
            dtEdit.Properties.AppearanceDropDownHeader.Font = MyBase.Font
            dtEdit.Properties.AppearanceDropDownHeader.Options.UseFont = True
            AddHandler dtEdit.DateTimeChanged, AddressOf dtEdit_DateTimeChanged
            AddHandler dtEdit.Closed, AddressOf dtEdit_Closed
            ' Seeding with the current text makes the calendar open on the date already typed.
            dtEdit.Text = MyBase.Text
            bShowCalendar = True
            dtEdit.ShowPopup()
        Else
            ' Goes through KeyDown, which runs Zoom only when strPrgZoom is set, and in every case
            ' hides the autocomplete list.
            NTSSendKeys.SendWait(MyBase.Handle, "{F5}")
        End If
    End Sub
    Private Sub dtEdit_DateTimeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If dtEdit IsNot Nothing Then
            ' Compared first so that an unchanged date raises no extra TextChanged.
            If MyBase.Text <> dtEdit.Text Then MyBase.Text = dtEdit.Text
        End If
    End Sub
    ''' <summary>
    ''' The handlers are removed before Dispose so the closed editor keeps no reference to this
    ''' control. The next button press builds a fresh one.
    ''' </summary>
    Private Sub dtEdit_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs)
        bShowCalendar = False
        RemoveHandler dtEdit.DateTimeChanged, AddressOf dtEdit_DateTimeChanged
        RemoveHandler dtEdit.Closed, AddressOf dtEdit_Closed
        dtEdit.Dispose()
        dtEdit = Nothing
    End Sub

    ''' <summary>
    ''' Works only in the form's editing mode with neither Ctrl nor Alt held. The cursor shows a
    ''' resize arrow within 6 pixels of the bottom-right corner and a hand within 6 pixels of the
    ''' top-left corner, the same zones MouseDown uses. For example, on a 100x20 box at e.X=95,
    ''' e.Y=15, both 100-95 and 20-15 are 5, which is below 7, so the cursor is SizeNWSE.
    ''' </summary>
    Public Sub NTSTextBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm = False Then Exit Sub
        frmBase.ResizeControlDragDrop()
        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) = False And ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) = False Then
            If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                Me.Cursor = Cursors.SizeNWSE
            Else
                If e.Y < 7 And e.X < 7 Then
                    Me.Cursor = Cursors.Hand
                Else
                    Me.Cursor = Cursors.Default
                End If
            End If
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' In the form's editing mode, a left press starts a resize drag (True) from the bottom-right
    ''' zone or a move drag (False) from the top-left zone. Ctrl without Shift or Alt opens the
    ''' control property editor, passing EXT.
    ''' </summary>
    Public Sub NTSTextBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm = False Then Exit Sub
        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) = False And ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) = False Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                    frmBase.StartDragDrop(Me, True)
                Else
                    If e.Y < 7 And e.X < 7 Then
                        frmBase.StartDragDrop(Me, False)
                    End If
                End If
            End If
        End If
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) = False And ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) = False Then
            frmBase.GestControlProp(Me, EXT, Nothing, Nothing)
        End If
    End Sub

    Public Sub NTSTextBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Ends any drag the form started in editing mode, before the select-all step.
        If frmBase IsNot Nothing AndAlso frmBase.bInEditingForm Then frmBase.StopDragDrop(Nothing, 0, 0)

        ' Only the first click after Leave selects the whole text, and only if the click did not
        ' already make a selection.
        If bClickSelectAll Then
            'PROCEDURA DI PULIZIA  (è il secondo 'click' sulla maschera)
            If Me.SelectionLength = 0 Then MyBase.SelectAll()
            bClickSelectAll = False
        End If
    End Sub

    ''' <summary>
    ''' In IsBis mode on a visible field, also calls Win32 SetFocus twice on the handle after the
    ''' managed Focus.
    ''' </summary>
    Public Overloads Sub Focus()
        MyBase.Focus()
        If CLN__STD.IsBis() And Me.Visible Then
            SetFocus(MyBase.Handle)
            SetFocus(MyBase.Handle)
        End If
    End Sub

    ''' <summary>
    ''' A disabled field takes the form's rgbReadOnly colour, or ButtonFace without a form, and
    ''' hides the form's popup and autocomplete windows. A re-enabled field gets rgbRichiesto when
    ''' required, otherwise the system Window colour rather than ColoreSfondoStd.
    ''' </summary>
    Public Sub NTSTextBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)


        If Me.Enabled = False Then
            If Not frmBase Is Nothing Then
                MyBase.BackColor = frmBase.rgbReadOnly
            Else
                MyBase.BackColor = SystemColors.ButtonFace
            End If

            If Not frmBase Is Nothing Then
                frmBase.frmPopup.Hide()
                frmBase.frmAuto.Hide()
            End If
        Else
            If bRichiesto = True Then
                MyBase.BackColor = rgbRichiesto
            Else
                MyBase.BackColor = SystemColors.Window
            End If
        End If
    End Sub

    ''' <summary>
    ''' Captures the text for NTSTextEnter, then refreshes strOldValue only if the text is valid for
    ''' the subclass. That means a date for NTSTextBoxData, a number within dMin..dMax for
    ''' NTSTextBoxNum, and anything for the rest. For example, with dMin 0 and dMax 100, the text
    ''' '150' keeps the previous strOldValue. It then selects all, paints the current-field colour,
    ''' shows the zoom popup, tells the touch keyboard handling, and reads the preceding-filters
    ''' key.
    ''' </summary>
    Public Sub NTSTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)


        strTextEnter = MyBase.Text
        bShowCalendar = False
        If Me.GetType().ToString.IndexOf("NTSTextBoxData") > -1 Then
            If IsDate(Me.Text) = True Then
                strOldValue = MyBase.Text
            End If
        ElseIf Me.GetType().ToString.IndexOf("NTSTextBoxNum") > -1 Then
            If IsNumeric(MyBase.Text) = True Then
                If CLN__STD.NTSCDec(MyBase.Text) >= CType(Me, NTSTextBoxNum).dMin _
                    And CLN__STD.NTSCDec(MyBase.Text) <= CType(Me, NTSTextBoxNum).dMax Then
                    strOldValue = MyBase.Text
                End If
            End If
        Else
            strOldValue = MyBase.Text
        End If
        MyBase.SelectAll()

        bKeydown = False

        ' Saved before recolouring, so Leave can restore the colour the field had before it got
        ' focus.
        ColoreSfondo = Me.BackColor
        MyBase.BackColor = rgbCampoCorrente
        ' The popup appears only for fields with a lookup program and NTSSmartArt enabled.
        If strPrgZoom <> "" And NTSSmartArt Then
            If Not frmBase Is Nothing Then frmBase.ShowPopUp(Me)
        End If


        If Not frmBase Is Nothing Then
            With frmBase
                If Not .oApp Is Nothing Then
                    If .oApp.bTouchScreen Then
                        .TouchModeGestisciTastiera(Me, "enter")
                    End If
                End If
            End With
        End If


        ' Preceding filters are refreshed only outside IsBis mode, when autocomplete is allowed
        ' for this program and the recents style is 'S'. Otherwise the previous value stays.
        If Me.Enabled And strPrgZoom <> "" And oMenu IsNot Nothing And Not (frmBase Is Nothing) And Not CLN__STD.IsBis() Then
            If frmBase.AutocompleteCheck(strPrgZoom) And oMenu.oApp.StyleAutocompleteRecent = "S" Then
                strRecentPrecFilters = frmBase.RecentsGetPrecCtrlValue(Me.TabIndex, Me, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the Top and Left of ctrlTmp and each of its parents up to the top-level control, then
    ''' adds the form's own Top and Left, placing the list 10 pixels plus this control's height
    ''' below the field. The parameters are ByRef: ctrlTmp ends at the topmost parent, and lTop and
    ''' lLeft add to what the caller passed, so callers start them at 0. For example, a field at
    ''' (20,30) in a panel at (10,40) on a form at (100,200) with Height 20 gives
    ''' lTop=30+40+200+10+20=300, lLeft=20+10+100=130 and lCtrlLeft=135.
    ''' </summary>
    Public Sub AutocompleteCalcTopLeft(ByRef ctrlTmp As Control, ByRef lTop As Integer, ByRef lLeft As Integer, ByRef lCtrlLeft As Integer, ByRef lCtrlWidth As Integer)
        While Not ctrlTmp.Parent Is Nothing
            lTop = lTop + ctrlTmp.Top
            lLeft = lLeft + ctrlTmp.Left
            ctrlTmp = ctrlTmp.Parent
        End While
        lTop = lTop + frmBase.Top + 10 + Me.Height
        lLeft = lLeft + frmBase.Left

        lCtrlLeft = lLeft + 5
        ' Me.Width and Me.Height here go through this class's scaled properties, while the parent
        ' offsets above come from the base Control members.
        lCtrlWidth = Me.Width + 10
    End Sub

    ''' <summary>
    ''' The caret is recorded first, even when bNonValidare skips the rest. For a bound field,
    ''' moving to another record reloads strOldValue from the bound column of the new current row. A
    ''' change on the same record to a hidden field that did not come from a key press goes to
    ''' CheckControlloScollegatoXcheNonVisibile, which may put the bound value back.
    ''' </summary>
    Public Sub NTSTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        nOldSelectionStart = Me.SelectionStart
        If bNonValidare Then Exit Sub
        If MyBase.DataBindings.Count <> 0 Then
            ' Only the first binding is considered, and its DataSource is expected to be a
            ' BindingSource.
            Dim bs As BindingSource = MyBase.DataBindings(0).DataSource
            If bs.Position <> lDataConnectorPosition AndAlso Not bs.Current Is Nothing Then
                strOldValue = bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField).ToString
                lDataConnectorPosition = bs.Position
            Else
                If Not Me.Visible AndAlso Not bKeydown AndAlso Not bs.Current Is Nothing Then CheckControlloScollegatoXcheNonVisibile()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records this field as the form's last focused control and hides the popup and autocomplete
    ''' windows. It then restores the background, applies nMaxLen and re-arms select-all for the
    ''' next click.
    ''' </summary>
    Public Sub NTSTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        nOldSelectionStart = Me.SelectionStart
        If Not frmBase Is Nothing Then
            frmBase.NTSLastControlFocussed = Me
            If Not frmBase.frmPopup Is Nothing Then frmBase.frmPopup.Hide()
            If Not frmBase.frmAuto Is Nothing Then frmBase.frmAuto.Hide()
        End If
        ' If the colour was changed while focused, for example by NTSSetRichiesto, that colour
        ' replaces the one saved on Enter.
        If MyBase.BackColor <> rgbCampoCorrente Then ColoreSfondo = MyBase.BackColor
        MyBase.BackColor = ColoreSfondo
        ' If the restored colour is still the current-field colour, the field falls back to the
        ' required or standard colour so the highlight never survives Leave.
        If MyBase.BackColor = rgbCampoCorrente Then
            If bRichiesto = True Then
                MyBase.BackColor = rgbRichiesto
            Else
                MyBase.BackColor = ColoreSfondoStd
            End If
        End If

        If nMaxLen <> 0 Then
            MyBase.Properties.MaxLength = nMaxLen
        End If
        bClickSelectAll = True
    End Sub

    ''' <summary>
    ''' Saves the text as a recent value only when the field is enabled, has a lookup program, has
    ''' changed since Enter and has oMenu set. The value must also be meaningful: non-blank for
    ''' NTSTextBoxStr, or for NTSTextBoxNum a non-zero number shorter than 10 characters. For
    ''' example, '123456789' qualifies and '1234567890' does not. A plain NTSTextBox never saves
    ''' here.
    ''' </summary>
    Public Sub NTSTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.Enabled Then Exit Sub
        If strPrgZoom = "" Then Exit Sub
        If MyBase.Text = NTSTextEnter Then Exit Sub
        If oMenu Is Nothing Then Exit Sub

        If (Me.GetType().ToString.IndexOf("NTSTextBoxStr") > -1 AndAlso Not MyBase.Text.Trim = "") OrElse (Me.GetType().ToString.IndexOf("NTSTextBoxNum") > -1 AndAlso IsNumeric(MyBase.Text) AndAlso MyBase.Text.Length < 10 AndAlso Not CLN__STD.NTSCDec(MyBase.Text) = 0) Then
            If Not frmBase Is Nothing Then
                If frmBase.AutocompleteCheck(strPrgZoom) Then
                    ControlRecentsSalva()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Attached and detached with the others but left empty. All key handling is in KeyDown.
    ''' </summary>
    Public Sub NTSTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    End Sub

    ''' <summary>
    ''' Works in two stages. Without Shift or Ctrl, Alt+F2 opens a new record and Alt+F3 the current
    ''' one unless DisableAltF2AltF3 is set, F5 runs Zoom, and Up, Down and Enter act on the
    ''' autocomplete list when it is visible. Then, for fields whose program allows autocomplete, or
    ''' for edEsegui on FRMMENU, it predicts the text after the key, because KeyDown fires before
    ''' the text changes, and shows or hides the list. Exceptions in the second stage are swallowed.
    ''' </summary>
    Public Sub NTSTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        bKeydown = True
        If Not (e.Shift OrElse e.Control) Then
            If e.Alt Then
                Select Case e.KeyCode
                    Case Windows.Forms.Keys.F2
                        If Not oMenu Is Nothing Then
                            If Not oMenu.oApp Is Nothing Then
                                If Not oMenu.oApp.DisableAltF2AltF3 Then
                                    Nuovo()
                                    frmBase.frmAuto.Hide()
                                    e.Handled = True
                                End If
                            End If
                        End If
                    Case Windows.Forms.Keys.F3
                        If Not oMenu Is Nothing Then
                            If Not oMenu.oApp Is Nothing Then
                                If Not oMenu.oApp.DisableAltF2AltF3 Then
                                    Apri(False)
                                    frmBase.frmAuto.Hide()
                                    e.Handled = True
                                End If
                            End If
                        End If
                End Select
            Else
                Select Case e.KeyCode
                    Case Windows.Forms.Keys.F5
                        If strPrgZoom <> "" Then
                            Zoom()
                        End If
                        ' F5 is marked handled even without a lookup program, so it never reaches
                        ' the second stage.
                        frmBase.frmAuto.Hide()
                        e.Handled = True
                    Case Keys.Down
                        If frmBase.frmAuto.Visible Then
                            frmBase.AutocompletaSpostaGiu()
                            e.Handled = True
                            Exit Sub
                        End If
                    Case Keys.Up
                        If frmBase.frmAuto.Visible Then
                            frmBase.AutocompletaSpostaSu()
                            e.Handled = True
                            Exit Sub
                        End If
                    Case Keys.Enter

                        ' Enter copies the highlighted autocomplete value into the field when the
                        ' list has rows, then closes the list without going on to prediction.
                        If frmBase.frmAuto.Visible Then
                            If frmBase.frmAuto.grvData.RowCount > 0 Then
                                If MyBase.Name = "edEsegui" And frmBase.Name = "FRMMENU" Then
                                    MyBase.Text = frmBase.frmAuto.GetCurrentValue()
                                Else
                                    MyBase.Text = frmBase.frmAuto.GetCurrentValue()
                                End If

                            End If
                            frmBase.frmAuto.Hide()
                            e.Handled = True
                            Exit Sub
                        End If
                End Select
            End If
        End If

        ' Keys already handled, disabled fields and fields without a lookup program stop here. The
        ' edEsegui box on FRMMENU goes on even without one.
        If e.Handled OrElse Not Me.Enabled OrElse (strPrgZoom = "" AndAlso ((Not Me.Name = "edEsegui") OrElse Not frmBase.Name = "FRMMENU")) Then Exit Sub

        If Not frmBase.AutocompleteCheck(strPrgZoom) AndAlso ((Not Me.Name = "edEsegui") OrElse Not frmBase.Name = "FRMMENU") Then Exit Sub

        Try
            Dim sTmpText As String = MyBase.Text
            Dim nTop As Integer = 0
            Dim nLeft As Integer = 0

            ' Rebuilds the text as it will be after this key. Backspace removes the selection, or
            ' else the character before the caret, or else the last character at the end: 'ABCD'
            ' with the caret at 2 gives 'A'+'CD' = 'ACD'. Delete removes the selection or the
            ' character after the caret. Other keys, except arrows and Ctrl chords, insert
            ' frmBase.TrovaCarattere(e) at the caret.
            Select Case e.KeyCode
                Case Keys.Back
                    If MyBase.SelectedText.Length Then
                        sTmpText = sTmpText.Remove(Me.SelectionStart, Me.SelectionLength)
                    ElseIf Not Me.SelectionStart = MyBase.Text.Length Then
                        sTmpText = sTmpText.Substring(0, Me.SelectionStart - 1) & sTmpText.Substring(Me.SelectionStart)
                    Else
                        sTmpText = sTmpText.Substring(0, sTmpText.Length - 1)
                    End If
                Case Keys.Delete
                    If MyBase.SelectedText.Length Then
                        sTmpText = sTmpText.Remove(Me.SelectionStart, Me.SelectionLength)
                    ElseIf Me.SelectionStart < MyBase.Text.Length Then
                        sTmpText = sTmpText.Substring(0, Me.SelectionStart) & sTmpText.Substring(Me.SelectionStart + 1)
                    End If
                Case Else
                    If Not (e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.Control) Then
                        If MyBase.SelectedText.Length Then
                            sTmpText = sTmpText.Replace(MyBase.SelectedText, "")
                        End If

                        If Not Me.SelectionStart = MyBase.Text.Length Then
                            sTmpText = sTmpText.Substring(0, Me.SelectionStart) & frmBase.TrovaCarattere(e) & sTmpText.Substring(Me.SelectionStart)
                        Else
                            sTmpText = sTmpText & frmBase.TrovaCarattere(e)
                        End If
                    End If
            End Select

            ' The list is shown only when the predicted text is longer than 2 characters and is
            ' either not numeric or belongs to ZOOMARTICO, ZOOMRETAILARTICO or ZOOMTABCFAM. For
            ' example, '12' always hides it, '123' shows it only for those three programs, and
            ' 'AB1' shows it for any program.
            If sTmpText.Length > 2 AndAlso (Not IsNumeric(sTmpText) OrElse strPrgZoom = "ZOOMARTICO" OrElse strPrgZoom = "ZOOMRETAILARTICO" OrElse strPrgZoom = "ZOOMTABCFAM") Then
                Dim lCtrlLeft As Integer = 0
                Dim lCtrlWidth As Integer = 0

                AutocompleteCalcTopLeft(Me, nTop, nLeft, lCtrlLeft, lCtrlWidth)

                frmBase.AutocompleteShow(Me, strPrgZoom, sTmpText, nTop, nLeft, lCtrlLeft, lCtrlWidth)
                ' Showing the list may move focus, so focus and the caret are taken back. If the
                ' stored position is rejected, the caret goes to the end of the text.
                If Not Focused Then
                    Focus()
                    Try
                        Me.SelectionStart = nOldSelectionStart
                    Catch ex As Exception
                        Me.SelectionStart = MyBase.Text.Length
                    End Try
                End If
            Else
                frmBase.frmAuto.Hide()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stores the caret after the key has been applied. Errors reading it are ignored.
    ''' </summary>
    Public Sub NTSTextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
            nOldSelectionStart = Me.SelectionStart
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' The key joins the database name, company, user, form file, form name, control name, '.' and
    ''' the preceding filters with '|'. AvviaPropostaRecent builds the same key to read the values
    ''' back. Numbers are saved through CDblSQL and strings through CStrSQL. Zero or blank values,
    ''' and type names other than the two subclasses, save nothing, and style 'N' disables saving
    ''' entirely.
    ''' </summary>
    Public Sub ControlRecentsSalva()
        If oMenu.oApp.StyleAutocompleteRecent = "N" Then Exit Sub
        If Me.Enabled And strPrgZoom <> "" Then
            Select Case Me.GetType.ToString
                Case "SytaVan.NTSTextBoxNum"
                    If CLN__STD.NTSCDec(MyBase.Text) = 0 Then Exit Sub
                    oMenu.ControlRecentsSave(CType(oMenu.oApp.Db, CLA__DBAS).Nome & "|" & frmBase.DittaCorrente & "|" & oMenu.oApp.User.Nome & "|" & frmBase.strNomeFile & "|" & frmBase.Name & "|" & Me.Name & "|.|" & strRecentPrecFilters, CLN__STD.CDblSQL(CLN__STD.NTSCDec(MyBase.Text)))
                Case "SytaVan.NTSTextBoxStr"
                    If MyBase.Text.Trim = "" Then Exit Sub
                    oMenu.ControlRecentsSave(CType(oMenu.oApp.Db, CLA__DBAS).Nome & "|" & frmBase.DittaCorrente & "|" & oMenu.oApp.User.Nome & "|" & frmBase.strNomeFile & "|" & frmBase.Name & "|" & Me.Name & "|.|" & strRecentPrecFilters, CLN__STD.CStrSQL(MyBase.Text))
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Future Leave events will use rgbRichiesto. The colour changes at once only if the field
    ''' shows the standard colour, so a focused field keeps its highlight until it leaves.
    ''' </summary>
    Public Sub NTSSetRichiesto()
        bRichiesto = True
        ColoreSfondo = rgbRichiesto
        If MyBase.BackColor = ColoreSfondoStd Then
            MyBase.BackColor = rgbRichiesto
        End If
    End Sub

    ''' <summary>
    ''' Mirror of NTSSetRichiesto: the standard colour becomes the fallback, and only a field
    ''' currently showing rgbRichiesto is repainted now.
    ''' </summary>
    Public Sub NTSResetRichiesto()
        bRichiesto = False
        ColoreSfondo = ColoreSfondoStd
        If MyBase.BackColor = rgbRichiesto Then
            MyBase.BackColor = ColoreSfondoStd
        End If
    End Sub

    ''' <summary>
    ''' True restores strPrgZoom from strPrgZoomLocal, and False clears it, which disables zoom,
    ''' autocomplete and recents. VisZoom(True) then shows the button exactly when the flag is True,
    ''' unless the form hides zoom buttons.
    ''' </summary>
    Public Property NTSForzaVisZoom() As Boolean
        Get
            Return bForzaVisZoom
        End Get
        Set(ByVal Value As Boolean)
            bForzaVisZoom = Value
            If bForzaVisZoom = True Then
                strPrgZoom = strPrgZoomLocal
            Else
                strPrgZoom = ""
            End If
            VisZoom(True)
        End Set
    End Property

    ''' <summary>
    ''' Acts only on the first button. A form with strVisButtonZoom '0' or '2' always hides it.
    ''' Otherwise, with bPrevaleForzaVisZoom the button follows bForzaVisZoom; without it, the
    ''' button shows when a program is set or zoom is forced. NTSVisZoomChanged fires only when
    ''' visibility actually changes.
    ''' </summary>
    Public Sub VisZoom(ByVal bPrevaleForzaVisZoom As Boolean)
        'INVISIBILITA' BOTTONE
        If MyBase.Properties.Buttons.Count = 0 Then Exit Sub
        If frmBase Is Nothing Then Exit Sub

        If frmBase.strVisButtonZoom = "0" OrElse frmBase.strVisButtonZoom = "2" Then
            If MyBase.Properties.Buttons(0).Visible Then
                MyBase.Properties.Buttons(0).Visible = False
                RaiseEvent NTSVisZoomChanged(Me, EventArgs.Empty)
            End If
        Else
            If bPrevaleForzaVisZoom Then
                If (MyBase.Properties.Buttons(0).Visible = bForzaVisZoom) = False Then
                    MyBase.Properties.Buttons(0).Visible = bForzaVisZoom
                    RaiseEvent NTSVisZoomChanged(Me, EventArgs.Empty)
                End If
            Else
                If strPrgZoom = "" And bForzaVisZoom = False Then
                    If MyBase.Properties.Buttons(0).Visible Then
                        MyBase.Properties.Buttons(0).Visible = False
                        RaiseEvent NTSVisZoomChanged(Me, EventArgs.Empty)
                    End If
                Else
                    If Not MyBase.Properties.Buttons(0).Visible Then
                        MyBase.Properties.Buttons(0).Visible = True
                        RaiseEvent NTSVisZoomChanged(Me, EventArgs.Empty)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Normalised to trimmed upper case because the rest of the class compares names such as
    ''' 'ZOOMARTICO' exactly. For example, ' zoomartico ' becomes 'ZOOMARTICO'.
    ''' </summary>
    Public Sub NTSSetParamZoom(ByVal NomeProgrammaZoom As String)
        strPrgZoom = NomeProgrammaZoom.Trim.ToUpper

        strPrgZoomLocal = strPrgZoom
        VisZoom(False)
    End Sub

    ''' <summary>
    ''' Opens a new record through Apri(True). Errors go to GestError with the form's error
    ''' settings.
    ''' </summary>
    Protected Friend Sub Nuovo()
        Try

            Apri(True)

        Catch ex As Exception
            CLN__STD.GestError(ex, Me, "", frmBase.oApp.InfoError, frmBase.oApp.ErrorLogFile, True)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the management program for the code in the field, or for a new record when bNew is
    ''' True. NTSZoomGest listeners get the first chance. Article programs are rewritten by article
    ''' type, and ZOOMANAGRA by the an_tipo of the code. ZOOMARTFASI and ZOOMDESTDIV build their own
    ''' child from a linked control and return. strPrgZoom is saved here and restored in Finally, so
    ''' each rewrite lasts only for this call.
    ''' </summary>
    Public Sub Apri(ByVal bNew As Boolean)
        Dim strTmpProgZoomLocal As String = strPrgZoom
        Try

            bInZoomGestione = True
            Dim _nee As New NTSEventArgs(IIf(bNew, "NEW", "OPEN").ToString, MyBase.Text)
            RaiseEvent NTSZoomGest(Me, _nee)
            ' A handled open returns at once. A handled new record still goes to GestChildZoom to
            ' pick up a code left on the clipboard.
            If _nee.ZoomHandled Then
                If bNew = True Then
                    GoTo GestChildZoom
                Else
                    Exit Sub
                End If
            End If

            'bisogna trovare il tipo articolo per aprire lo zoom corretto in gesione (ingegnerizzato, variante, in toto composto)
            If strPrgZoom.Trim = "ZOOMARTICO" Or strPrgZoom.Trim = "ZOOMRETAILARTICO" Then
                If bNew Then
                    ' For a new article, the 'Child_Nuovo_Articolo' setting picks the variant: 'V'
                    ' gives ZOOMARTICOV, 'T' gives ZOOMARTICOTC, and anything else gives
                    ' ZOOMARTICO.
                    Select Case CLN__STD.NTSCStr(oMenu.GetSettingBus("BSMGHLAR", "OPZIONI", ".", "Child_Nuovo_Articolo", "N", " ", "N")).Trim()
                        Case "V"
                            strPrgZoom = "ZOOMARTICOV"
                        Case "T"
                            strPrgZoom = "ZOOMARTICOTC"
                        Case Else
                            strPrgZoom = "ZOOMARTICO"
                    End Select
                Else

                    ' For an existing article, the type read for the current company and code
                    ' chooses the program. Types other than N, V and T leave the name unchanged.
                    Select Case oMenu.GetTipoArticolo(frmBase.DittaCorrente, MyBase.Text)
                        Case "N"
                            strPrgZoom = "ZOOMARTICO"
                        Case "V"
                            strPrgZoom = "ZOOMARTICOV"
                        Case "T"
                            strPrgZoom = "ZOOMARTICOTC"
                    End Select
                End If

            End If
            ' Needs an article code from ArtiPerFase that exists in ARTICO with ar_gesfasi 'S'. A
            ' non-zero ar_codtagl selects ZOOMARTICOTC. The child opens on a temporary control
            ' holding the article code, with the parameter 'APRI_F;article;phase', where phase is
            ' 0 for a new record. For example, article 'A1' with phase '3' in the field sends
            ' 'APRI_F;A1;3'.
            If strPrgZoom.Trim = "ZOOMARTFASI" Then
                Dim strCodiceArticolo As String = ""
                Dim strTable As New DataTable
                Dim strNomeZoom As String = ""
                Dim oCtrlTemp As New Control
                Dim strTipoArticolo As String = "C"
                Dim ParamZoom As New CLE__CLDP

                If ArtiPerFase Is Nothing Then
                    frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130371039800057929, "Funzione non abilitata. Al campo 'Fase articolo' non è stato collegato il campo 'Articolo' di riferimento."))

                    Exit Sub
                Else
                    Select Case ArtiPerFase.GetType.ToString
                        Case "SytaVan.NTSTextBoxNum", "SytaVan.NTSTextBoxStr", "SytaVan.NTSTextBox"
                            ' All three text box type names are read through the base NTSTextBox
                            ' cast, since they share Text.
                            strCodiceArticolo = CLN__STD.NTSCStr(DirectCast(ArtiPerFase, SytaVan.NTSTextBox).Text)
                        Case "SytaVan.NTSLabel"
                            strCodiceArticolo = CLN__STD.NTSCStr(DirectCast(ArtiPerFase, SytaVan.NTSLabel).Text)
                        Case "SytaVan.NTSGridColumn"
                            Dim _View As SytaVan.NTSGridView = DirectCast(DirectCast(ArtiPerFase, SytaVan.NTSGridColumn).View, SytaVan.NTSGridView)
                            strCodiceArticolo = CLN__STD.NTSCStr(_View.GetRowCellValue(_View.FocusedRowHandle, DirectCast(ArtiPerFase, SytaVan.NTSGridColumn).Name))
                        Case Else
                            frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130371040623665748, "Funzione non abilitata. Al campo 'Fase articolo' non è stato collegato il campo 'Articolo' di riferimento."))

                            Exit Sub
                    End Select
                End If
                If strCodiceArticolo.Trim = "" Then
                    frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130371040891915251, "Indicare prima il 'Codice articolo' di riferimento a cui deve far riferimento la fase."))

                    Exit Sub
                End If
                ' Fills strTable with the article row. No rows means the code is unknown and the
                ' call ends with a message.
                oMenu.ValCodiceDb(strCodiceArticolo, frmBase.DittaCorrente, "ARTICO", "S", "", strTable, "", "", "")
                If strTable.Rows.Count > 0 Then
                    If CLN__STD.NTSCStr(strTable.Rows(0)!ar_gesfasi) = "S" Then
                        If Not (CLN__STD.NTSCInt(strTable.Rows(0)!ar_codtagl) = 0) Then
                            strNomeZoom = "ZOOMARTICOTC"
                        Else
                            strNomeZoom = "ZOOMARTICO"
                        End If


                        oCtrlTemp.Text = strCodiceArticolo

                        'CREO CHILD
                        If bNew = True Then
                            ParamZoom.strParam = "APRI_F;" & strCodiceArticolo & ";0"
                        Else
                            ParamZoom.strParam = "APRI_F;" & strCodiceArticolo & ";" & MyBase.Text
                        End If


                    Else
                        frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130371020168544968, "Articolo '|" & strCodiceArticolo & "|' non gestito a fasi"))

                        Exit Sub
                    End If
                Else
                    frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130371019394968969, "Articolo '|" & strCodiceArticolo & "|' non trovato in anagrafica articoli"))

                    Exit Sub
                End If

                strTable.Clear()

                frmBase.NTSZOOM.OpenChildGest(oCtrlTemp, strNomeZoom, frmBase.DittaCorrente, False, ParamZoom)
                Exit Sub


            End If


            'bug 0000504
            If strPrgZoom.Trim = "ZOOMDESTDIV" Then
                ' The customer/supplier code from CliePerDestdiv is read as an integer, and 0
                ' stops the call with a message.
                Dim sCodCli As Integer = 0
                If CliePerDestdiv Is Nothing Then
                    frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130368634489567001, "Funzione non abilitata. Al campo 'Destinazione diversa' non è stato collegato il campo 'Codice cliente/fornitore' di riferimento."))
                    Exit Sub
                Else
                    Select Case CliePerDestdiv.GetType.ToString
                        Case "SytaVan.NTSTextBoxNum", "SytaVan.NTSTextBoxStr", "SytaVan.NTSTextBox"
                            sCodCli = CLN__STD.NTSCInt(DirectCast(CliePerDestdiv, SytaVan.NTSTextBox).Text)
                        Case "SytaVan.NTSLabel"
                            sCodCli = CLN__STD.NTSCInt(DirectCast(CliePerDestdiv, SytaVan.NTSLabel).Text)
                        Case "SytaVan.NTSGridColumn"
                            Dim _View As SytaVan.NTSGridView = DirectCast(DirectCast(CliePerDestdiv, SytaVan.NTSGridColumn).View, SytaVan.NTSGridView)
                            sCodCli = CLN__STD.NTSCInt(_View.GetRowCellValue(_View.FocusedRowHandle, DirectCast(CliePerDestdiv, SytaVan.NTSGridColumn).Name))
                        Case Else
                            frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130368636086805753, "Funzione non abilitata. Al campo 'Destinazione diversa' non è stato collegato il campo 'Codice cliente/fornitore' di riferimento."))
                            Exit Sub
                    End Select
                End If
                If sCodCli = 0 Then
                    frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130368641453024149, "Indicare prima il 'Codice cliente/fornitore' di riferimento a cui deve far riferimento la destinazione diversa."))
                    Exit Sub
                End If

                Dim oCtrlTemp As New Control
                ' Stays 'C' when the code is not found in ANAGRA.
                Dim sTipoCF As String = "C"
                oCtrlTemp.Text = sCodCli.ToString()

                Dim dtTmp As New DataTable
                oMenu.ValCodiceDb(sCodCli.ToString(), frmBase.DittaCorrente, "ANAGRA", "N", "", dtTmp, "", "", "")
                If dtTmp.Rows.Count > 0 Then
                    sTipoCF = dtTmp.Rows(0)!an_tipo.ToString
                End If
                dtTmp.Clear()
                ' Type 'S' is rejected. 'C' opens ZOOMANAGRAC, and any other type opens
                ' ZOOMANAGRAF.
                If sTipoCF = "S" Then
                    frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 130368664908115780, "Il 'Codice cliente/fornitore' di riferimento è un sottoconto (|" & sCodCli.ToString & "|)."))
                    Exit Sub
                End If

                ' The temporary control carries the customer code in Text and the destination in
                ' Tag, where "0" means a new record.
                If bNew Then
                    oCtrlTemp.Tag = "0"
                Else
                    oCtrlTemp.Tag = MyBase.Text
                End If

                If sTipoCF = "C" Then
                    frmBase.NTSZOOM.OpenChildGest(oCtrlTemp, "ZOOMANAGRAC", frmBase.DittaCorrente, False, Nothing)
                Else
                    frmBase.NTSZOOM.OpenChildGest(oCtrlTemp, "ZOOMANAGRAF", frmBase.DittaCorrente, False, Nothing)
                End If


                Exit Sub
            End If

            ' When opening an existing ANAGRA code, the program follows an_tipo: 'C' and codes not
            ' found give ZOOMANAGRAC, 'F' gives ZOOMANAGRAF, and anything else gives ZOOMANAGRAS.
            If strPrgZoom.Trim = "ZOOMANAGRA" And bNew = False Then
                Dim dtTmp As New DataTable
                Dim sTipo As String = "C"
                oMenu.ValCodiceDb(MyBase.Text, frmBase.DittaCorrente, "ANAGRA", "N", "", dtTmp, "", "", "")
                If dtTmp.Rows.Count > 0 Then
                    sTipo = dtTmp.Rows(0)!an_tipo.ToString
                End If
                dtTmp.Clear()
                If sTipo = "C" Then
                    strPrgZoom = "ZOOMANAGRAC"
                ElseIf sTipo = "F" Then
                    strPrgZoom = "ZOOMANAGRAF"
                Else
                    strPrgZoom = "ZOOMANAGRAS"
                End If
            End If

            ' With no program outside IsBis mode nothing opens. The error message appears only if
            ' the zoom button was forced visible.
            If strPrgZoom.Trim = "" And Not CLN__STD.IsBis Then
                If bForzaVisZoom Then
                    oMenu.App.MsgBoxErr(frmBase.oApp.Tr(Me, 128160860017062154, "Nel campo '|" & strNomeCampo & "|' è possibile aprire il programma di gestione in quanto non è stato mappato il nome del programma per lo zoom (BNTEXTBO.strPrgZoom)" & vbNewLine & "Eventualmente rimappare la funzione all'interno del child specifico (Control.OpenChildGest)"))

                End If
                Exit Sub
            End If

            frmBase.NTSZOOM.OpenChildGest(Me, strPrgZoom, frmBase.DittaCorrente, bNew, Nothing)

GestChildZoom:

            ' After a new article or ANAGRA child, including variants such as ZOOMARTICOV that
            ' share the first 10 characters, the application clipboard is read. Text beginning
            ' 'NTSNEW:' carries the new code as its third ':'-separated part. That code is written
            ' to the field and its bound column through NTSTextDB, and the clipboard is cleared.
            ' For example, 'NTSNEW:X:ABC' gives 'ABC'. The padding keeps both Substring calls in
            ' range for short values.
            If bNew Then
                If Me.Name <> "edZoomGest" Then
                    '***** Att supporto solo gestione ARTICOLO e ANAGRA
                    If strPrgZoom.PadRight(10).Substring(0, 10) = "ZOOMARTICO" Or strPrgZoom.PadRight(10).Substring(0, 10) = "ZOOMANAGRA" Then
                        Dim sTmp As String = frmBase.oApp.NTSClipboard.PadRight(50)
                        If sTmp.Substring(0, 7) = "NTSNEW:" Then
                            Dim ArrStr As String() = sTmp.Split(CChar(":"))
                            If ArrStr.Length > 2 Then
                                NTSTextDB = ArrStr(2).Trim
                            End If
                            frmBase.oApp.NTSClipboard = ""
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CLN__STD.GestError(ex, Me, "", frmBase.oApp.InfoError, frmBase.oApp.ErrorLogFile, True)
        Finally
            ' Restores the configured name even after an error, so a rewrite such as ZOOMANAGRAC
            ' does not stick.
            strPrgZoom = strTmpProgZoomLocal
            bInZoomGestione = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the lookup for strPrgZoom through the form's NTSZOOM. A CLE__PATB is built only when
    ''' needed: with bRunZoom and strTextZoom, bFlag1 and strDescr carry the preset text, and for
    ''' ZOOMTABTPBF with a non-blank NTSGetDataAutocompletamentoTipork, strTipo carries that value.
    ''' Otherwise Nothing is passed. bInZoomGestione is True for the duration of the call.
    ''' </summary>
    Public Shadows Sub Zoom()
        If strPrgZoom.Trim = "" Then
            Exit Sub
        End If
        Dim Patb As CLE__PATB = Nothing
        Try
            If bRunZoom And strTextZoom.Trim <> "" Then
                Patb = New CLE__PATB 'Attivo i preset filters
                Patb.bFlag1 = True
                Patb.strDescr = strTextZoom.Trim
            End If

            If strPrgZoom = "ZOOMTABTPBF" And frmBase.NTSGetDataAutocompletamentoTipork.Trim <> "" Then
                If Patb Is Nothing Then
                    Patb = New CLE__PATB
                    Patb.strTipo = frmBase.NTSGetDataAutocompletamentoTipork
                Else
                    Patb.strTipo = frmBase.NTSGetDataAutocompletamentoTipork
                End If
            End If

            bInZoomGestione = True
            Me.frmBase.NTSZOOM.Zoom(strPrgZoom, Me, frmBase.DittaCorrente, "", Patb)
        Catch ex As Exception
            CLN__STD.GestError(ex, Me, "", frmBase.oApp.InfoError, frmBase.oApp.ErrorLogFile, True)
        Finally
            bInZoomGestione = False
        End Try
    End Sub


    ''' <summary>
    ''' Records the caret, ignores clicks with Alt held, and opens the form's configuration for this
    ''' control on Ctrl+Shift+click.
    ''' </summary>
    Private Sub NTSTextBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        nOldSelectionStart = Me.SelectionStart
        If (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then Exit Sub
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            frmBase.GestConfig(Me)
        End If

    End Sub

    ''' <summary>
    ''' Double click lists the recent values. Any error is ignored.
    ''' </summary>
    Private Sub NTSTextBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            AvviaPropostaRecent()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads the recent values saved by ControlRecentsSalva under the same key and passes them to
    ''' AutocompleteShow with a 'RECENT:' prefix in place of typed text. With style 'N', or nothing
    ''' stored, the text stays empty and the list is hidden.
    ''' </summary>
    Public Sub AvviaPropostaRecent()

        Dim strText As String
        Dim sTmpText As String = ""
        Dim nTop As Integer = 0
        Dim nLeft As Integer = 0

        Try
            If Not oMenu.oApp.StyleAutocompleteRecent = "N" Then

                strText = CType(oMenu.oApp.Db, CLA__DBAS).Nome & "|" & frmBase.DittaCorrente & "|" & oMenu.oApp.User.Nome & "|" & frmBase.strNomeFile & "|" & frmBase.Name & "|" & Me.Name & "|.|" & strRecentPrecFilters
                oMenu.ControlRecentsGet(strText, sTmpText)

                If sTmpText <> "" Then
                    sTmpText = "RECENT:" & sTmpText
                End If
            End If
            ' Any non-empty result passes this test because the prefix alone is 7 characters.
            If sTmpText.Length > 2 Then
                Dim lCtrlLeft As Integer = 0
                Dim lCtrlWidth As Integer = 0
                AutocompleteCalcTopLeft(Me, nTop, nLeft, lCtrlLeft, lCtrlWidth)

                frmBase.AutocompleteShow(Me, strPrgZoom, sTmpText, nTop, nLeft, lCtrlLeft, lCtrlWidth)

                If Not Focused Then
                    Focus()
                    Try
                        Me.SelectionStart = nOldSelectionStart
                    Catch ex As Exception
                        Me.SelectionStart = MyBase.Text.Length
                    End Try
                End If
            Else
                frmBase.frmAuto.Hide()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sets the text and also writes the value straight into the first binding's column of the
    ''' current row. The conversion follows the type of the value already there: integer types
    ''' through NTSCInt, Double and Decimal through NTSCDec, DateTime through NTSCDate, and anything
    ''' else as the raw string. A DBNull current value is not one of the listed types, so it
    ''' receives the string.
    ''' </summary>
    Public WriteOnly Property NTSTextDB() As String
        Set(ByVal Value As String)
            MyBase.Text = Value
            If MyBase.DataBindings.Count > 0 Then
                Dim bs As BindingSource = MyBase.DataBindings(0).DataSource
                If Not bs.Current Is Nothing Then
                    Dim strType As String = bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField).GetType.ToString
                    If strType = "System.Int16" OrElse strType = "System.Int32" OrElse strType = "System.Int64" Then
                        bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField) = CLN__STD.NTSCInt(Value)
                    ElseIf strType = "System.Double" OrElse strType = "System.Decimal" Then
                        bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField) = CLN__STD.NTSCDec(Value)
                    ElseIf strType = "System.DateTime" Then
                        bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField) = CLN__STD.NTSCDate(Value)
                    Else
                        bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField) = Value
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Expected in the form 'TABLE.column'. NTSBinding reads it.
    ''' </summary>
    Public Property NTSDbField() As String
        Get
            Return strDbField
        End Get
        Set(ByVal Value As String)
            strDbField = Value
        End Set
    End Property

    ''' <summary>
    ''' Binds Text only when NTSDbField starts with the source table name followed by '.', ignoring
    ''' case. For example, table 'artico' and field 'ARTICO.ar_codart' give the prefix 'ARTICO.' and
    ''' bind to 'ar_codart'. Fields of other tables are skipped, so the method can be called with
    ''' any source. objSource must be a BindingSource over a DataTable.
    ''' </summary>
    Public Sub NTSBinding(ByVal objSource As Object)
        Dim strTmp As String = (CType(CType(objSource, BindingSource).DataSource, DataTable).TableName & ".").ToUpper
        If strDbField.ToUpper.StartsWith(strTmp, StringComparison.Ordinal) Then
            Dim objBind As New Binding("Text", objSource, strDbField.Substring(strTmp.Length))
            AddHandler objBind.Format, AddressOf NTSFormattaCampo
            MyBase.DataBindings.Add(objBind)
        End If
    End Sub

    ''' <summary>
    ''' Format hook for every binding made by NTSBinding. It is empty here and overridable.
    ''' </summary>
    Protected Friend Overridable Sub NTSFormattaCampo(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)
    End Sub

    Public Property NTSOldValue() As String
        Get
            Return strOldValue
        End Get
        Set(ByVal Value As String)
            strOldValue = Value
        End Set
    End Property

    '15/06/2006 AGGIUNTO: PER ACCEDERE AL VALORE PRIMA CHE VENGA MODIFICATO
    Public ReadOnly Property NTSTextEnter() As String
        Get
            Return strTextEnter
        End Get
    End Property

    ''' <summary>
    ''' When the text no longer matches the bound value, walks the call-stack frames from 5 to 14
    ''' looking for a method named _invokemethodfast. If it finds one, it puts the bound value back
    ''' into the text and returns True. It returns False when unbound, when text and value agree, or
    ''' when no such frame is found. It expects a current row.
    ''' </summary>
    Public Function CheckControlloScollegatoXcheNonVisibile() As Boolean
        If MyBase.DataBindings.Count = 0 Then Return False
        Dim bs As BindingSource = MyBase.DataBindings(0).DataSource
        If MyBase.Text <> bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField).ToString Then
            Dim objStack As New StackTrace

            Dim nIndiceStack As Integer = 5
            While nIndiceStack < objStack.FrameCount And nIndiceStack < 15
                If objStack.GetFrame(nIndiceStack).GetMethod().Name.ToLower = "_invokemethodfast" Then
                    MyBase.Text = bs.Current(MyBase.DataBindings(0).BindingMemberInfo.BindingField).ToString
                    '****************************
                    'ATTENZIONE E' FONDAMENTALE IL RETURN ALTRIMENTI SI TORNA IN _invokemethodfast
                    '****************************
                    Return True
                End If
                nIndiceStack += 1
            End While
        End If
        Return False
    End Function

    ''' <summary>
    ''' Drops the external references and strings, disposes an open calendar editor, and detaches
    ''' every handler the constructor attached before base disposal.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            CliePerDestdiv = Nothing
            ArtiPerFase = Nothing
            oMenu = Nothing
            strNomeCampo = ""
            strDbField = ""
            strOldValue = ""
            strPrgZoom = ""
            strPrgZoomLocal = ""
            strTextZoom = ""
            If Not dtEdit Is Nothing Then
                dtEdit.Dispose()
                dtEdit = Nothing
            End If


            RemoveHandler MyBase.Enter, AddressOf NTSTextBox_Enter
            RemoveHandler MyBase.KeyDown, AddressOf NTSTextBox_KeyDown
            RemoveHandler MyBase.KeyPress, AddressOf NTSTextBox_KeyPress
            RemoveHandler MyBase.Leave, AddressOf NTSTextBox_Leave
            RemoveHandler MyBase.Validated, AddressOf NTSTextBox_Validated
            RemoveHandler MyBase.TextChanged, AddressOf NTSTextBox_TextChanged
            RemoveHandler MyBase.Click, AddressOf NTSTextBox_Click
            RemoveHandler MyBase.DoubleClick, AddressOf NTSTextBox_DoubleClick
            RemoveHandler MyBase.EnabledChanged, AddressOf NTSTextBox_EnabledChanged
            RemoveHandler MyBase.MouseDown, AddressOf NTSTextBox_MouseDown
            RemoveHandler MyBase.MouseUp, AddressOf NTSTextBox_MouseUp
            RemoveHandler MyBase.MouseMove, AddressOf NTSTextBox_MouseMove
            RemoveHandler Properties.ButtonClick, AddressOf NTSTextBox_ButtonClick
            RemoveHandler MyBase.ParentChanged, AddressOf NTSTextBox_ParentChanged
        End If


        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Shadows Visible, so it applies only through NTSTextBox-typed references. In IsBis mode it
    ''' also raises VisibleChanged explicitly after each set.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            If CLN__STD.IsBis() Then
                MyBase.OnVisibleChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Makes TextChanged treat later changes as typed until the next Enter clears the flag.
    ''' </summary>
    Public Sub IS_SimulateTextAsKeydown()
        bKeydown = True
    End Sub
    ''' <summary>
    ''' Runs the click handler without a real click. Errors are ignored.
    ''' </summary>
    Public Sub IS_NTSClick()
        Try
            Me.OnClick(Nothing)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs the Enter handlers without moving focus, so strTextEnter, strOldValue and the colours
    ''' update as on a real entry.
    ''' </summary>
    Public Sub IS_NTSEnter()
        MyBase.OnEnter(Nothing)
    End Sub
    ''' <summary>
    ''' Runs the Leave handlers without moving focus, restoring colour and MaxLength.
    ''' </summary>
    Public Sub IS_NTSLeave()
        MyBase.OnLeave(Nothing)
    End Sub

    ''' <summary>
    ''' Hidden from the designer and not serialised. It only stores the flag.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property IS_AggRealTime() As Boolean
        Get
            Return bIsAggRealTime
        End Get
        Set(ByVal value As Boolean)
            bIsAggRealTime = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps bTabStop in step with every TabStop change.
    ''' </summary>
    Private Sub NTSTextBox_TabStopChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TabStopChanged
        bTabStop = MyBase.TabStop
    End Sub

    'proprieta HEIGHT, WIDTH, TOP, LEFT, LOCATION, SIZE
    Private Sub NTSTextBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Re-resolves the form on each reparenting and replaces the cached one. The result is
        ' Nothing when the control is not on a form.
        frmBase = Me.FindForm
    End Sub

    ''' <summary>
    ''' Expressed in unscaled units: the getter divides the real height by
    ''' CLN__STD.dMoltiplicatoreInterfaccia and the setter multiplies, both rounded to Integer. With
    ''' a multiplier of 1.25, setting 20 gives a real 25 and reading returns 20, while setting 21
    ''' gives 26 and reads back 21. Code holding a base Control reference sees real pixels.
    ''' </summary>
    Public Overloads Property Height() As Integer
        Get
            Return MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    ''' <summary>
    ''' Scaled like Height: the value set is multiplied by the interface multiplier and the value
    ''' read is divided by it.
    ''' </summary>
    Public Overloads Property Width() As Integer
        Get
            Return MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    ''' <summary>
    ''' Built from the scaled Width and Height, so it is in the same unscaled units.
    ''' </summary>
    Public Overloads Property Size() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(Me.Width, Me.Height)
        End Get
        Set(ByVal Value As System.Drawing.Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property

    ''' <summary>
    ''' Scaled like Height. Code holding a base Control reference, such as the parent walk in
    ''' AutocompleteCalcTopLeft, reads the real value.
    ''' </summary>
    Public Overloads Property Top() As Integer
        Get
            Return MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    ''' <summary>
    ''' Scaled like Top, with the same rounding.
    ''' </summary>
    Public Overloads Property Left() As Integer
        Get
            Return MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    ''' <summary>
    ''' Built from the scaled Left and Top, so it round-trips in unscaled units.
    ''' </summary>
    Public Overloads Property Location() As System.Drawing.Point
        Get
            Return New System.Drawing.Point(Me.Left, Me.Top)
        End Get
        Set(ByVal Value As System.Drawing.Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property
    ''' <summary>
    ''' Lets outside code raise NTSMaxLenChanged, which this class never raises on its own.
    ''' </summary>
    Public Sub CallNTSMaxLenChanged()
        RaiseEvent NTSMaxLenChanged(Me, EventArgs.Empty)
    End Sub
End Class
