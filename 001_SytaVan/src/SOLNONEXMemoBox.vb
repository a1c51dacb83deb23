' Extends a DevExpress multi-line memo editor so it takes part in the host form's field handling.
' NTSSetParam must run once the control sits on a FRM__CHIL form: it records the colours, field
' label, maximum length and null rule that later handlers rely on. Enter and Leave swap the
' background colour and the form's enter-as-tab setting. Validating empties, truncates or restores
' text and writes it back to the bound BindingSource row, and Validated runs the form script and
' raises ValidatedAndChanged. Text changes made in code, not typed, are validated at once from
' TextChanged. Size and position properties are scaled by a shared interface multiplier.
Option Explicit On

Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Runtime.InteropServices

Public Class NTSMemoBox
    Inherits DevExpress.XtraEditors.MemoEdit


    Public Event ValidatedAndChanged As EventHandler
    ''' <summary>
    ''' Menu object passed to NTSSetParam; Validating uses it to show the empty-field error, so it
    ''' must be set before a required field is validated.
    ''' </summary>
    Protected Friend oMenu As CLE__MENU
    ''' <summary>
    ''' Background colour captured in NTSSetParam; Leave and NTSResetRichiesto return to it when no
    ''' other colour applies.
    ''' </summary>
    Protected ColoreSfondoStd As System.Drawing.Color
    Public strNomeCampo As String = ""
    Public strDbField As String = ""
    ''' <summary>
    ''' Last accepted value: the baseline for change detection in TextChanged and the text restored
    ''' when a non-nullable field is emptied.
    ''' </summary>
    Protected Friend strOldValue As String = ""
    ''' <summary>
    ''' Set on any key press and cleared on Enter and Validated; while set and focused, TextChanged
    ''' defers validation to the Validating event.
    ''' </summary>
    Protected Friend bKeydown As Boolean = False
    ''' <summary>
    ''' Re-entry guard: Validating assigns Me.Text, which raises TextChanged, which calls Validating
    ''' again.
    ''' </summary>
    Protected Friend bIsInValidating As Boolean = False
    ''' <summary>
    ''' Colour shown before Enter switched to the current-field colour; Leave restores it.
    ''' </summary>
    Private ColoreSfondo As System.Drawing.Color
    ''' <summary>
    ''' Starts at -1 so the first bound TextChanged always reloads strOldValue from the data row.
    ''' </summary>
    Private lDataConnectorPosition As Integer = -1
    Protected Friend strPrgZoom As String = ""
    Protected Friend bRichiesto As Boolean = False
    Protected Friend rgbRichiesto As System.Drawing.Color
    Protected Friend rgbCampoCorrente As System.Drawing.Color

    ''' <summary>
    ''' When True, TextChanged skips all its processing.
    ''' </summary>
    Protected Friend bNonValidare As Boolean = False
    Private bClickSelectAll As Boolean = True
    Public EXT As Boolean = False
    Public NO_SBC_TABLET As Boolean = False
    ''' <summary>
    ''' Kept apart from Properties.MaxLength so Leave can apply it again.
    ''' </summary>
    Public nMaxLen As Integer
    Public bAllowNull As Boolean = False

    ''' <summary>
    ''' Text on entry; Validated compares against it to decide whether to raise ValidatedAndChanged.
    ''' </summary>
    Private strTextEnter As String = ""
    ''' <summary>
    ''' Whether the form had enter-as-tab active on Enter, so Leave turns it back on only in that
    ''' case.
    ''' </summary>
    Private IsSetEnterComeTab As Boolean = False

    Private _frmBase As FRM__CHIL
    Private Property frmBase() As FRM__CHIL
        Get
            ' Looked up lazily and retried while Nothing, so calls made before the control is
            ' placed on a form return Nothing; the form must be a FRM__CHIL or the cast fails.
            If _frmBase Is Nothing Then
                _frmBase = CType(Me.FindForm, FRM__CHIL)
            End If
            Return _frmBase
        End Get
        Set(ByVal Value As FRM__CHIL)
            _frmBase = Value
        End Set
    End Property

    Public ReadOnly Property Focused() As Boolean
        Get
            ' ContainsFocus is also True when a child window inside the editor holds focus.
            Return Me.ContainsFocus
        End Get
    End Property

    Public Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal LunghezzaMassima As Integer)
        ' Short overload: empty text is accepted.
        NTSSetParam(Menu, NomeCampo, LunghezzaMassima, True)
    End Sub

    ''' <summary>
    ''' Needs frmBase, so it must be called after the control is on its form. A length of 0 leaves
    ''' Properties.MaxLength unchanged; AccettaNull decides whether Validating lets the field stay
    ''' empty.
    ''' </summary>
    Public Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal LunghezzaMassima As Integer, ByVal AccettaNull As Boolean)
        ' The colour at this moment becomes the standard colour used by Leave and the
        ' required-field methods.
        ColoreSfondoStd = Me.BackColor
        oMenu = Menu
        rgbRichiesto = frmBase.rgbRichiesto
        rgbCampoCorrente = frmBase.rgbCampoCorrente ' Colore campo corrente

        strNomeCampo = NomeCampo.Trim

        nMaxLen = LunghezzaMassima
        If LunghezzaMassima <> 0 Then Me.Properties.MaxLength = LunghezzaMassima
        bAllowNull = AccettaNull

        'gestione campi readonly nelle versioni che non lo hanno gestito
        If Not Me.Enabled Then Me.BackColor = frmBase.rgbReadOnly


    End Sub

    ''' <summary>
    ''' Forces left-to-right layout whatever the parent's setting.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.RightToLeft = RightToLeft.No

    End Sub
    ''' <summary>
    ''' Only acts in the form's layout-editing mode, where the 7-pixel corners act as handles:
    ''' bottom-right resizes, top-left moves. Example: Width 100, Height 20, pointer at (95,15)
    ''' gives 100-95=5 and 20-15=5, both under 7, so the resize cursor shows.
    ''' </summary>
    Public Sub NTSTextBoxMemo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not frmBase Is Nothing Then
            If Not frmBase.bInEditingForm Then Exit Sub
            frmBase.ResizeControlDragDrop()
        End If
        ' With Ctrl or Alt held the corners are not handles and the default cursor is used.
        If (Windows.Forms.Control.ModifierKeys And Keys.Control) <> Keys.Control And (Windows.Forms.Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
            If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                Me.Cursor = Cursors.SizeNWSE
            ElseIf e.Y < 7 And e.X < 7 Then
                Me.Cursor = Cursors.Hand
            Else
                Me.Cursor = Cursors.Default
            End If
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' In layout-editing mode, a left press inside the same corners as MouseMove starts a drag,
    ''' True for resize and False for move; Ctrl+click without Shift or Alt opens the control's
    ''' property handling.
    ''' </summary>
    Public Sub NTSTextBoxMemo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If frmBase Is Nothing Then Exit Sub
        If Not frmBase.bInEditingForm Then Exit Sub
        If (Windows.Forms.Control.ModifierKeys And Keys.Control) <> Keys.Control And (Windows.Forms.Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                    frmBase.StartDragDrop(Me, True)
                ElseIf e.Y < 7 And e.X < 7 Then
                    frmBase.StartDragDrop(Me, False)
                End If
            End If
        End If
        If (Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control And (Windows.Forms.Control.ModifierKeys And Keys.Shift) <> Keys.Shift And (Windows.Forms.Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then 'ctrl + click
            frmBase.GestControlProp(Me, EXT, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Ends any drag begun in MouseDown; bClickSelectAll is set True again on Leave.
    ''' </summary>
    Public Sub NTSTextBoxMemo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm Then
            frmBase.StopDragDrop(Nothing, 0, 0)
        End If
        If bClickSelectAll Then bClickSelectAll = False
    End Sub

    ''' <summary>
    ''' Maps to ReadOnly rather than the base Enabled, so a "disabled" field still shows its text;
    ''' the base Enabled is touched only when CLN__STD.IsBis is True.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return Not (Me.Properties.ReadOnly)
        End Get
        Set(ByVal Value As Boolean)
            Me.Properties.ReadOnly = Not (Value)

            ' The focused appearance gets the same colour so the field does not change colour when
            ' entered.
            If Me.Properties.ReadOnly Then  'Sfondo campo readonly (campi non abilitati alla modifica)
                If Not frmBase Is Nothing Then
                    Me.BackColor = frmBase.rgbReadOnly
                    Me.Properties.AppearanceFocused.BackColor = frmBase.rgbReadOnly
                Else
                    Me.BackColor = System.Drawing.SystemColors.ButtonFace
                    Me.Properties.AppearanceFocused.BackColor = System.Drawing.SystemColors.ButtonFace
                End If
            Else
                If bRichiesto Then
                    Me.BackColor = Me.rgbRichiesto
                    Me.Properties.AppearanceFocused.BackColor = Me.rgbRichiesto
                Else
                    Me.BackColor = System.Drawing.SystemColors.Window
                    Me.Properties.AppearanceFocused.BackColor = System.Drawing.SystemColors.Window
                End If
            End If

            If CLN__STD.IsBis Then
                MyBase.Enabled = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Saves the entry text twice, as strTextEnter for the ValidatedAndChanged test and as
    ''' strOldValue for change detection, then paints the current-field colour after saving the
    ''' previous one for Leave.
    ''' </summary>
    Public Sub NTSTextBoxMemo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        strTextEnter = Me.Text
        strOldValue = Me.Text
        bKeydown = False
        ColoreSfondo = Me.BackColor

        Me.BackColor = Me.rgbCampoCorrente 'Sfondo campo corrente

        If Not frmBase Is Nothing Then
            ' Records whether the form's enter-as-tab was on before switching it off while the
            ' memo has focus; Leave uses the record.
            IsSetEnterComeTab = frmBase.NTSIsSetEnterComeTab()
            frmBase.NTSDisableEnterComeTab()

            With frmBase
                If Not .oApp Is Nothing Then
                    If .oApp.bTouchScreen Then .TouchModeGestisciTastiera(Me, "enter")
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Typed edits are left to the Validating event; text set from code (bKeydown False) is
    ''' validated here straight away and, if it differs from strOldValue, OnValidated runs the
    ''' Validated handler.
    ''' </summary>
    Public Sub NTSTextBoxMemo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        If bNonValidare Then
            Exit Sub
        End If


        If Me.DataBindings.Count <> 0 Then
            Dim DataConnector As System.Windows.Forms.BindingSource = Me.DataBindings(0).DataSource

            ' A new BindingSource position means another record is shown, so the baseline is
            ' reloaded from that row's bound column.
            If DataConnector.Position <> lDataConnectorPosition Then
                strOldValue = DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField).ToString
                lDataConnectorPosition = DataConnector.Position
            End If
        End If

        If Me.Focused And bKeydown Then Exit Sub

        If bKeydown = False Then ' in questo modo esce solo se è KeyDorn TRUE altrimenti PASSA e fa il controllo
            ' Emptied text can come from the binding; if CheckControlloScollegatoXcheNonVisibile
            ' restores the text, validation is skipped.
            If Me.Text = "" Then
                If CheckControlloScollegatoXcheNonVisibile() Then Exit Sub
            End If

            Me.NTSTextBoxMemo_Validating(Me, Nothing)

            If Me.Text <> strOldValue Then
                Me.OnValidated(Nothing) ' era solo commentato originariamente
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts back the colour saved on Enter; if that colour was itself the current-field colour,
    ''' falls back to the required or standard colour so the highlight never stays.
    ''' </summary>
    Public Sub NTSTextBoxMemo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If Not frmBase Is Nothing Then frmBase.NTSLastControlFocussed = Me
        Me.BackColor = ColoreSfondo
        If Me.BackColor = Me.rgbCampoCorrente Then
            If bRichiesto Then
                Me.BackColor = Me.rgbRichiesto
            Else
                Me.BackColor = ColoreSfondoStd
            End If
        End If

        If nMaxLen <> 0 Then Me.Properties.MaxLength = nMaxLen ' Setta la lunghezza massima
        bClickSelectAll = True

        If Not (frmBase Is Nothing) Then
            If IsSetEnterComeTab Then frmBase.NTSEnableEnterComeTab()
        End If
    End Sub

    Public Sub NTSTextBoxMemo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub

    ''' <summary>
    ''' Marks the change as typed, so TextChanged skips immediate validation while focused.
    ''' </summary>
    Public Sub NTSTextBoxMemo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        bKeydown = True
    End Sub

    ''' <summary>
    ''' Updates ColoreSfondo so Leave restores the required colour, but repaints only if the
    ''' standard colour is showing, keeping the current-field colour while focused.
    ''' </summary>
    Public Sub NTSSetRichiesto()
        bRichiesto = True
        ColoreSfondo = rgbRichiesto
        If Me.BackColor = ColoreSfondoStd Then Me.BackColor = rgbRichiesto
    End Sub

    ''' <summary>
    ''' Mirror of NTSSetRichiesto: repaints only if the required colour is showing.
    ''' </summary>
    Public Sub NTSResetRichiesto()
        bRichiesto = False
        ColoreSfondo = ColoreSfondoStd
        If Me.BackColor = rgbRichiesto Then Me.BackColor = ColoreSfondoStd
    End Sub

    ''' <summary>
    ''' Ctrl+Shift+click without Alt opens the form's configuration for this control, even outside
    ''' layout-editing mode.
    ''' </summary>
    Private Sub NTSTextBoxMemo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        If (Windows.Forms.Control.ModifierKeys And Keys.Alt) <> Keys.Alt And (Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control And (Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift Then 'ctrl + shift + click
            frmBase.GestConfig(Me)
        End If
    End Sub

    Public Overridable Sub NTSGetCurrentRowColumn(ByRef lRow As Integer, ByRef lColumn As Integer)
        Dim memberInfo As Reflection.FieldInfo = GetType(TextEdit).GetField("_maskBox", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim maskBox As TextBoxMaskBox = memberInfo.GetValue(Me)

        lRow = maskBox.GetLineFromCharIndex(maskBox.MaskBoxSelectionStart()) + 1
        lColumn = maskBox.MaskBoxSelectionStart() - maskBox.GetFirstCharIndexOfCurrentLine() + 1

        ' Uses the selection end instead when the start-based column comes out negative.
        If lColumn < 0 Then
            lColumn = maskBox.MaskBoxSelectionStart + maskBox.MaskBoxSelectionLength() - maskBox.GetFirstCharIndexOfCurrentLine() + 1
        End If
    End Sub

    ''' <summary>
    ''' Sets the text and stores the value in the bound column, converting by the runtime type of
    ''' the current value. Example: "42" into an Int32 column goes through NTSCInt; a DBNull value
    ''' falls to Case Else and gets the raw string.
    ''' </summary>
    Public WriteOnly Property NTSTextDB() As String
        Set(ByVal Value As String)
            MyBase.Text = Value
            If Me.DataBindings.Count > 0 Then
                Dim DataConnector As System.Windows.Forms.BindingSource = Me.DataBindings(0).DataSource
                If Not DataConnector.Current Is Nothing Then
                    Select Case DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField).GetType.ToString
                        Case "System.Int16", "System.Int32", "System.Int64"
                            DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField) = CLN__STD.NTSCInt(Value)
                        Case "System.Double", "System.Decimal"
                            DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField) = CLN__STD.NTSCDec(Value)
                        Case "System.DateTime"
                            DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField) = CLN__STD.NTSCDate(Value)
                        Case Else
                            DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField) = Value
                    End Select
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the text differs from the bound value and a stack frame between 5 and
    ''' 14 is named "_invokemethodfast"; it then reloads the text from the row. In every other case,
    ''' including no binding, it returns False.
    ''' </summary>
    Public Shadows Function CheckControlloScollegatoXcheNonVisibile() As Boolean
        If Me.DataBindings.Count = 0 Then
            Return False
        Else
            'Controlla se il controllo è scollegato perchè non visibile
            Dim DataConnector As System.Windows.Forms.BindingSource = Me.DataBindings(0).DataSource
            If DataConnector.Current IsNot Nothing AndAlso Me.Text <> (DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField).ToString) Then
                Dim info As New System.Diagnostics.StackTrace
                Dim i As Integer = 5
                While i < info.FrameCount And i < 15
                    If info.GetFrame(i).GetMethod.Name.ToLower = "_invokemethodfast" Then
                        Me.Text = DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField).ToString
                        Return True
                    End If
                    i += 1
                End While
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' The sentinel "@'°§" means "leave the text alone". Emptied non-nullable text is restored to
    ''' strOldValue (or "." if that was empty) after an error message; text longer than MaxLength is
    ''' cut. Example: MaxLength 5 and "abcdefg" become "abcde". The event args are never used, so
    ''' the Nothing passed from TextChanged is harmless.
    ''' </summary>
    Public Sub NTSTextBoxMemo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Dim strTesto As String = "@'°§"
        If strNomeCampo = "" Then Exit Sub

        ' Stops the nested call caused by the Me.Text assignment below.
        If bIsInValidating Then Exit Sub

        If Me.Text = "" Then
            If Not bAllowNull Then
                If strOldValue = "" Then strOldValue = "."
                strTesto = strOldValue
                oMenu.App.MsgBoxErr(oMenu.oApp.Tr(Me, 128935262496504297, "Nel campo '|" + strNomeCampo + "|' è necessario inserire un valore"))
                ' Keeps strTextEnter equal to the restored text, so Validated does not raise
                ' ValidatedAndChanged for the refused empty value.
                strTextEnter = strOldValue
            Else
                strTesto = ""
            End If
        Else
            If Me.Text.Length > Me.Properties.MaxLength And Me.Properties.MaxLength <> 0 Then
                strTesto = Me.Text.Substring(0, Me.Properties.MaxLength)
            End If
        End If

        If strTesto <> "@'°§" Then
            bIsInValidating = True

            If Me.Text <> strTesto Then
                ' Scrive nel campo collegato del BindingSource se è in modifica
                If Me.DataBindings.Count <> 0 And strOldValue <> "" Then
                    Dim DataConnector As System.Windows.Forms.BindingSource = Me.DataBindings(0).DataSource
                    ' Se il testo è diverso dal valore nel datatable allora è da aggiornare
                    If CLN__STD.NTSCStr(DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField)) <> strTesto Then
                        DataConnector.Current.Item(Me.DataBindings(0).BindingMemberInfo.BindingField) = strTesto
                    End If
                End If

                Me.Text = strTesto

            End If
        End If
        bIsInValidating = False
    End Sub

    ''' <summary>
    ''' Accepts the current text as the new baseline and clears the typed flag, then runs the form
    ''' script named after the control plus "_Validated". ValidatedAndChanged fires only when the
    ''' text differs from the text on entry.
    ''' </summary>
    Public Sub NTSTextBoxMemo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Validated
        strOldValue = Me.Text
        bKeydown = False

        If Not (frmBase Is Nothing) Then
            'esegue lo script; 
            frmBase.NTSScriptExec(Me.Name.ToString & "_Validated", Me, Nothing)
        End If

        If (Me.Text <> strTextEnter) Then RaiseEvent ValidatedAndChanged(sender, e) ' Esegue lo script di Validated solo se i testi sono diversi
    End Sub

    Public ReadOnly Property NTSTextEnter() As String
        Get
            Return strTextEnter
        End Get
    End Property

    Public Property NTSDbField() As String
        Get
            Return strDbField
        End Get
        Set(ByVal Value As String)
            strDbField = Value
        End Set
    End Property

    ''' <summary>
    ''' strDbField must read "TABLE.COLUMN"; the prefix is matched against the bound DataTable name,
    ''' ignoring case. Example: table "ORDERS" and field "orders.note" give prefix "ORDERS.", so
    ''' Text is bound to "note". Without a match no binding is added.
    ''' </summary>
    Public Sub NTSBinding(ByVal objSource As Object)
        Dim BindField As String = CType(CType(objSource, System.Windows.Forms.BindingSource).DataSource, System.Data.DataTable).TableName + "."
        BindField = BindField.ToUpper
        If strDbField.Substring(0, BindField.Length).ToUpper = BindField Then
            Dim bind As Binding = New Binding("Text", objSource, strDbField.Substring(BindField.Length))
            Me.DataBindings.Add(bind)
        End If
    End Sub

    ''' <summary>
    ''' When CLN__STD.IsBis is True, VisibleChanged is raised explicitly after each assignment.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            If CLN__STD.IsBis Then
                MyBase.OnVisibleChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Detaches every handler wired with Handles and drops string and menu references before the
    ''' base class disposes.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            RemoveHandler Me.Enter, AddressOf NTSTextBoxMemo_Enter
            RemoveHandler Me.KeyDown, AddressOf NTSTextBoxMemo_KeyDown
            RemoveHandler Me.KeyPress, AddressOf NTSTextBoxMemo_KeyPress
            RemoveHandler Me.Leave, AddressOf NTSTextBoxMemo_Leave
            RemoveHandler Me.TextChanged, AddressOf NTSTextBoxMemo_TextChanged
            RemoveHandler Me.Click, AddressOf NTSTextBoxMemo_Click
            RemoveHandler Me.MouseDown, AddressOf NTSTextBoxMemo_MouseDown
            RemoveHandler Me.MouseUp, AddressOf NTSTextBoxMemo_MouseUp
            RemoveHandler Me.MouseMove, AddressOf NTSTextBoxMemo_MouseMove
            RemoveHandler Me.Validating, AddressOf NTSTextBoxMemo_Validating
            RemoveHandler Me.Validated, AddressOf NTSTextBoxMemo_Validated
            RemoveHandler Me.ParentChanged, AddressOf NTSTextBoxMemo_ParentChanged

            oMenu = Nothing
            strNomeCampo = Nothing
            strDbField = Nothing
            strOldValue = Nothing
            strPrgZoom = Nothing
            strTextEnter = Nothing
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Marks the next text change as typed, so TextChanged defers validation as for real
    ''' keystrokes.
    ''' </summary>
    Public Sub IS_SimulateTextAsKeydown()
        bKeydown = True
    End Sub
    ''' <summary>
    ''' Raises Click from code; exceptions thrown by Click handlers are swallowed.
    ''' </summary>
    Public Sub IS_NTSClick()
        Try
            Me.OnClick(Nothing)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Raise Enter and Leave directly, running the colour and enter-as-tab handlers without moving
    ''' focus.
    ''' </summary>
    Public Sub IS_NTSEnter()
        MyBase.OnEnter(Nothing)
    End Sub
    Public Sub IS_NTSLeave()
        MyBase.OnLeave(Nothing)
    End Sub


    ''' <summary>
    ''' Stored only; hidden from the designer and from designer serialization.
    ''' </summary>
    Private bIsAggRealTime As Boolean = False
    <Browsable(False)> <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Property IS_AggRealTime() As Boolean
        Get
            Return bIsAggRealTime
        End Get
        Set(ByVal value As Boolean)
            bIsAggRealTime = value
        End Set
    End Property

    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' When CLN__STD.IsBis is True and the control is visible, the base focus call is followed by
    ''' two Win32 SetFocus calls on the handle.
    ''' </summary>
    Public Shadows Sub Focus()
        MyBase.Focus()

        If CLN__STD.IsBis And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the cached form, since moving the control to a new parent can change the
    ''' containing form.
    ''' </summary>
    Private Sub NTSTextBoxMemo_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        frmBase = CType(Me.FindForm, FRM__CHIL)
    End Sub

    ''' <summary>
    ''' Exposes sizes divided by CLN__STD.dMoltiplicatoreInterfaccia and stores them multiplied by
    ''' it. Example: multiplier 1.25 and Height 40 store 50, and reading gives 50/1.25 = 40; any
    ''' fractional result is rounded back to Integer.
    ''' </summary>
    Public Shadows Property Height() As Integer
        Get
            Return MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Shadows Property Width() As Integer
        Get
            Return MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property
    ''' <summary>
    ''' Built from the scaled Width and Height, so each part is scaled once.
    ''' </summary>
    Public Shadows Property Size() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(Width, Height)
        End Get
        Set(ByVal Value As System.Drawing.Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property
    Public Shadows Property Top() As Integer
        Get
            Return MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Shadows Property Left() As Integer
        Get
            Return MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property
    ''' <summary>
    ''' Goes through the scaled Left and Top, like Size.
    ''' </summary>
    Public Shadows Property Location() As System.Drawing.Point
        Get
            Return New System.Drawing.Point(Left, Top)
        End Get
        Set(ByVal Value As System.Drawing.Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property
End Class
