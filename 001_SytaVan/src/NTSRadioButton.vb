' A radio-style check editor that mirrors its checked state into a hidden text box, so data
' binding stores a fixed check value while the button is selected. Checking one instance unchecks
' its same-type siblings, then writes strCheck to the hidden box and to the bound BindingSource
' row. Text changes in the hidden box flow back into Checked. The two flags bNonValidare and
' bSaltaTextChanged stop each direction from re-triggering the other. Mouse handlers act only
' while the owning form has bInEditingForm set, and the position and size properties scale through
' CLN__STD.dMoltiplicatoreInterfaccia.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors

Public Class NTSRadioButton
    Inherits CheckEdit
    Private ColoreSfondo As Color
    ''' <summary>
    ''' Value written when checked; NTSSetParam and NTSCheckValue store it uppercased, and every
    ''' comparison with the hidden text ignores case.
    ''' </summary>
    Public strCheck As String = "S"
    Public strNomeCampo As String = ""
    ''' <summary>
    ''' Hidden text box that carries the bound value; it is created here and disposed in Dispose.
    ''' </summary>
    Public NTSText As NTSTextBoxStr = New NTSTextBoxStr
    ''' <summary>
    ''' Background applied on Enter, copied from the form in NTSSetParam.
    ''' </summary>
    Protected Friend rgbCampoCorrente As Color
    Public EXT As Boolean = False
    Public NO_SBC_TABLET As Boolean = False


    ''' <summary>
    ''' Raised while NTSText_TextChanged pushes a state, so CheckedChanged does not force a focused
    ''' button back to checked.
    ''' </summary>
    Private bNonValidare As Boolean = False
    ''' <summary>
    ''' Raised while CheckedChanged blanks the hidden text, so NTSText_TextChanged does not
    ''' re-derive Checked from that blank.
    ''' </summary>
    Private bSaltaTextChanged As Boolean = False

    Private _frmBase As FRM__CHIL
    Private Declare Function SetFocus Lib "user32.dll" Alias "SetFocus" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' Resolved lazily through FindForm, so it stays Nothing until the control sits on a form;
    ''' ParentChanged re-resolves it.
    ''' </summary>
    Private Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then _frmBase = CType(Me.FindForm(), FRM__CHIL)
            Return _frmBase
        End Get
        Set(ByVal Value As FRM__CHIL)
            _frmBase = Value
        End Set
    End Property

    Public Sub New()
        Properties.CheckStyle = CheckStyles.Radio
        Me.AutoSize = True
        NTSText.AutoSize = False
        NTSText.Location = New Point(0, 0)
        NTSText.Name = "NTSText"
        NTSText.Size = New Size(0, 0)
        NTSText.TabIndex = 1
        ' Zero size and a far negative Top keep the box out of view while it stays Visible and
        ' bindable.
        NTSText.Top = -1000000
        AddHandler NTSText.TextChanged, AddressOf NTSText_TextChanged
        NTSText.Visible = True
        NTSText.TabStop = False
        Me.Controls.Add(NTSText)
        Me.BackColor = Color.Transparent
        Properties.AutoHeight = False
        AddHandler Me.Enter, AddressOf NTSRadioButton_Enter
        AddHandler Me.Leave, AddressOf NTSRadioButton_Leave
        AddHandler Me.CheckedChanged, AddressOf NTSRadioButton_CheckedChanged
        AddHandler Me.Click, AddressOf NTSRadioButton_Click
        AddHandler Me.MouseDown, AddressOf NTSRadioButton_MouseDown
        AddHandler Me.MouseUp, AddressOf NTSRadioButton_MouseUp
        AddHandler Me.MouseMove, AddressOf NTSRadioButton_MouseMove
        AddHandler Me.MouseEnter, AddressOf NTSRadioButton_MouseEnter
        AddHandler Me.MouseLeave, AddressOf NTSRadioButton_MouseLeave
        AddHandler Me.ParentChanged, AddressOf NTSRadioButton_ParentChanged
    End Sub

    ''' <summary>
    ''' ContainsFocus is also true when the hidden child box holds focus.
    ''' </summary>
    Public ReadOnly Property Focused() As Boolean
        Get
            Return Me.ContainsFocus
        End Get
    End Property

    Public Sub NTSRadioButton_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm Then Me.BackColor = Color.Violet
    End Sub
    Public Sub NTSRadioButton_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm Then Me.BackColor = SystemColors.Control
    End Sub

    Public Sub NTSRadioButton_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim bControl As Boolean
        Dim bAlt As Boolean

        If frmBase Is Nothing Then Exit Sub

        If frmBase.bInEditingForm = False Then Exit Sub

        frmBase.ResizeControlDragDrop()

        bControl = ((Control.ModifierKeys And Keys.Control) = Keys.Control)
        bAlt = ((Control.ModifierKeys And Keys.Alt) = Keys.Alt)

        If Not bControl And Not bAlt Then
            ' Within 7 pixels of the bottom-right corner the resize cursor shows; within 7 of the
            ' top-left, the hand. Example: on a 100x20 control, a point at (95,15) gives 20-15=5
            ' and 100-95=5, both under 7, so SizeNWSE.
            If Me.Height - e.Y < 7 And Me.Width - e.X < 7 Then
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
    Public Sub NTSRadioButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim bControl As Boolean
        Dim bAlt As Boolean

        If frmBase Is Nothing Then Exit Sub

        If frmBase.bInEditingForm = False Then Exit Sub

        bControl = ((Control.ModifierKeys And Keys.Control) = Keys.Control)
        bAlt = ((Control.ModifierKeys And Keys.Alt) = Keys.Alt)


        If Not bControl And Not bAlt Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then

                If Me.Height - e.Y < 7 And Me.Width - e.X < 7 Then
                    ' The bottom-right zone passes True and the top-left zone passes False,
                    ' matching the cursor zones set in MouseMove.
                    frmBase.StartDragDrop(Me, True)
                Else
                    If e.Y < 7 And e.X < 7 Then
                        frmBase.StartDragDrop(Me, False)
                    End If
                End If
            End If
        End If

        ' Recomputed as Ctrl alone, with no Shift or Alt; this check runs for any mouse button.
        bControl = (((Control.ModifierKeys And Keys.Control) = Keys.Control)) And Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) And Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt)

        If bControl Then
            frmBase.GestControlProp(Me, EXT, Nothing, Nothing)
        End If
    End Sub
    Public Sub NTSRadioButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub

        If frmBase.bInEditingForm = False Then Exit Sub

        ' Any mouse-up in editing mode ends a drag.
        frmBase.StopDragDrop(Nothing, 0, 0)
    End Sub


    ''' <summary>
    ''' Needs the control already on its form, since it reads frmBase.rgbCampoCorrente; the hidden
    ''' box gets the field name with length 255.
    ''' </summary>
    Public Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal ValoreCheck As String)
        strNomeCampo = NomeCampo

        NTSText.NTSSetParam(Menu, NomeCampo, 255, False)
        rgbCampoCorrente = frmBase.rgbCampoCorrente
        strCheck = ValoreCheck.ToUpper
    End Sub
    Public Property NTSCheckValue() As String
        Get
            Return strCheck
        End Get
        Set(ByVal Value As String)
            strCheck = Value.ToUpper
        End Set
    End Property

    Public Sub NTSRadioButton_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Saved so Leave can restore it.
        ColoreSfondo = Me.BackColor
        Me.BackColor = rgbCampoCorrente

        If frmBase IsNot Nothing Then
            With frmBase
                If .oApp IsNot Nothing Then
                    If .oApp.bTouchScreen Then
                        'Utilizzo Enter come fuoco
                        .TouchModeGestisciTastiera(Me, "enter")
                    End If
                End If
            End With
        End If
    End Sub

    Public Sub NTSRadioButton_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Gestione controllo all'uscita focus
        If Not frmBase Is Nothing Then
            frmBase.NTSLastControlFocussed = Me
        End If
        'Fine gestione
        Me.BackColor = ColoreSfondo
        ' If the saved colour was itself the current-field colour (for example, after two Enters
        ' without a Leave), it falls back to the window colour.
        If Me.BackColor = rgbCampoCorrente Then Me.BackColor = SystemColors.Window
    End Sub

    Public Sub NTSRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ctl As Windows.Forms.Control
        Dim strValore As String = ""
        Dim bs As BindingSource

        If Me.Checked Then
            If Me.Parent IsNot Nothing Then
                ' Mutual exclusion is enforced by hand: siblings are matched by a type name
                ' containing "NTSRadioButton", and this instance is excluded by Name, not by
                ' reference.
                For Each ctl In Me.Parent.Controls
                    If ctl.GetType.ToString.IndexOf("NTSRadioButton") > -1 Then
                        If ctl.Name <> Me.Name Then
                            If CType(ctl, NTSRadioButton).Checked Then
                                ' Focus moves here first, so the sibling's own handler, seeing
                                ' itself unfocused, does not re-check itself in its Else branch.
                                If CType(ctl, NTSRadioButton).Focused Then Me.Focus
                                CType(ctl, NTSRadioButton).Checked = False
                            End If
                        End If
                    End If
                Next
            End If
        Else
            ' A focused button cannot be unchecked unless the change comes from
            ' NTSText_TextChanged through bNonValidare.
            If Me.Focused AndAlso Not bNonValidare Then Me.Checked = True
        End If

        strValore = ""
        If Me.Checked Then
            strValore = strCheck
        Else
            ' The marker means unchecked: the hidden text becomes a single space with TextChanged
            ' suppressed, and the exit below skips the script and the binding write.
            strValore = "§"
            bSaltaTextChanged = True
            Me.NTSText.Text = " "
            bSaltaTextChanged = False
        End If

        ' This also exits when the hidden text already holds the value, ignoring case, as when the
        ' check came from NTSText_TextChanged. That avoids running the script twice.
        If strValore.ToUpper = Me.NTSText.Text.ToUpper Or strValore = "§" Then Exit Sub

        If frmBase IsNot Nothing Then
            ' Script hook named after the control, for example "optA_CheckedChanged" for a control
            ' named optA.
            frmBase.NTSScriptExec(Me.Name.ToString & "_CheckedChanged", Me, Nothing)
        End If

        ' Only the first binding is used, and its DataSource must be a BindingSource. The current
        ' row's field is written only when it differs.
        If Me.NTSText.DataBindings.Count Then
            bs = CType(Me.NTSText.DataBindings(0).DataSource, BindingSource)
            If Not bs.Current Is Nothing Then
                If bs.Current(Me.NTSText.DataBindings(0).BindingMemberInfo.BindingField).ToString <> strValore Then
                    bs.Current(Me.NTSText.DataBindings(0).BindingMemberInfo.BindingField) = strValore
                End If
            End If
        End If
        ' This raises NTSText_TextChanged, which finds the text equal to strCheck and Checked
        ' already true, so nothing changes.
        Me.NTSText.Text = strValore

    End Sub

    ''' <summary>
    ''' Derives Checked from the hidden text. Example: with strCheck "S", the text "s" checks the
    ''' button and any other text unchecks it.
    ''' </summary>
    Public Sub NTSText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bCheck As Boolean

        If bSaltaTextChanged Then Exit Sub

        bCheck = False
        If Me.NTSText.Text.ToUpper = strCheck.ToUpper Then bCheck = True
        If Me.Checked <> bCheck Then
            bNonValidare = True
            Me.Checked = bCheck
            bNonValidare = False
        End If
    End Sub
    Private Sub NTSRadioButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ctrl+Shift without Alt opens GestConfig for this control.
        Dim b As Boolean = Not (((Control.ModifierKeys And Keys.Alt) = Keys.Alt)) AndAlso _
                            ((Control.ModifierKeys And Keys.Control) = Keys.Control) AndAlso _
                            ((Control.ModifierKeys And Keys.Shift) = Keys.Shift)

        If (b) Then
            frmBase.GestConfig(Me)
        End If
    End Sub

    Public Overloads Property Visible() As Boolean
        Get
            ' Shadows the base property; under CLN__STD.IsBis the setter also raises
            ' VisibleChanged explicitly.
            Visible = MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            If CLN__STD.IsBis Then
                Me.OnVisibleChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Detaches every handler added in the constructor and disposes the hidden box before the base
    ''' disposes.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Me.NTSText.TextChanged, AddressOf NTSText_TextChanged
            Me.NTSText.Dispose()
            Me.NTSText = Nothing

            RemoveHandler Me.Enter, AddressOf NTSRadioButton_Enter
            RemoveHandler Me.Leave, AddressOf NTSRadioButton_Leave
            RemoveHandler Me.CheckedChanged, AddressOf NTSRadioButton_CheckedChanged
            RemoveHandler Me.Click, AddressOf NTSRadioButton_Click
            RemoveHandler Me.MouseDown, AddressOf NTSRadioButton_MouseDown
            RemoveHandler Me.MouseUp, AddressOf NTSRadioButton_MouseUp
            RemoveHandler Me.MouseMove, AddressOf NTSRadioButton_MouseMove
            RemoveHandler Me.MouseEnter, AddressOf NTSRadioButton_MouseEnter
            RemoveHandler Me.MouseLeave, AddressOf NTSRadioButton_MouseLeave
            RemoveHandler Me.ParentChanged, AddressOf NTSRadioButton_ParentChanged
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Sub IS_NTSCheckedChanged(ByVal strValue As String)
        ' CBool accepts "True", "False" or numeric text; any other string throws
        ' InvalidCastException.
        Me.Checked = CBool(strValue)
    End Sub

    Public Sub IS_NTSEnter()
        ' Raises Enter with no event args; the handlers ignore e.
        Me.OnEnter(Nothing)
    End Sub

    Public Sub IS_NTSLeave()
        Me.OnLeave(Nothing)
    End Sub

    ''' <summary>
    ''' Under CLN__STD.IsBis, for a visible control, the base focus is followed by two native
    ''' SetFocus calls on the handle.
    ''' </summary>
    Public Overloads Sub Focus()
        Call MyBase.Focus()

        If CLN__STD.IsBis() And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub

    Private Sub NTSRadioButton_ParentChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Keeps the cached form in step when the control is re-parented.
        frmBase = CType(Me.FindForm(), FRM__CHIL)
    End Sub

    Public Overloads Property Height() As Integer
        Get
            ' Works in logical units. Example: with a multiplier of 1.5, setting 20 stores 30, and
            ' reading back gives 30/1.5=20. A base of 25 gives 16.67, which the Integer conversion
            ' rounds to 17.
            Return MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Width() As Integer
        Get
            Return MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Size() As Size
        Get
            ' Built from the scaled Width and Height, so Size scales too.
            Size = New Size(Width, Height)
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property

    Public Overloads Property Top() As Integer
        Get
            Return MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Left() As Integer
        Get
            Return MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Location() As Point
        Get
            ' Built from the scaled Left and Top, so Location is in logical units as well.
            Location = New Point(Left, Top)
        End Get
        Set(ByVal Value As Point)
            Left = Value.X
            Top = Value.Y
        End Set
    End Property

End Class
