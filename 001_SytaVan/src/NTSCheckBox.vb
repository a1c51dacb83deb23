' Wraps a DevExpress check box so that its checked state is stored as one of two uppercase strings
' in a hidden NTSTextBoxStr child, which is what data bindings attach to. CheckedChanged writes
' the string into that child and into the bound row, and the child's TextChanged writes it back
' into Checked. Both directions stop when the two sides already agree, so neither handler
' re-triggers the other. Mouse handlers only act when the owning form reports bInEditingForm, and
' they drive its drag, resize and property tools. Position and size properties divide or multiply
' by a shared interface multiplier.
Option Explicit On

Imports DevExpress.XtraEditors.Repository
Public Class NTSCheckBox
    Inherits DevExpress.XtraEditors.CheckEdit
    'Name="NTSCHECKBOX" IsNTSControl="True" NTSBASEDON="CHECKEDITEX" 
    Dim ColoreSfondo As Color
    ''' <summary>
    ''' Defaults used until NTSSetParam or the NTSCheckValue and NTSUnCheckValue setters replace
    ''' them; every setter stores the value uppercased.
    ''' </summary>
    Dim strCheck As String = "S"
    Dim strUnCheck As String = "N"

    Public strNomeCampo As String = ""
    ''' <summary>
    ''' Hidden child that holds the text form of the state; it is created here and released in
    ''' Dispose.
    ''' </summary>
    Public NTSText As New NTSTextBoxStr
    ' SIMULA IL CODICE DELLA TEXTBOX PER PARAMETRIZZARE LE PROPRIETA'

    Protected Friend rgbCampoCorrente As System.Drawing.Color
    Public EXT As Boolean = False
    Public NO_SBC_TABLET As Boolean = False
    Private _frmBase As FRM__CHIL
    ''' <summary>
    ''' Caches FindForm on first use and retries while the result is Nothing; ParentChanged
    ''' refreshes it when the control is moved to another parent.
    ''' </summary>
    Private Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then
                _frmBase = Me.FindForm()
            End If
            Return _frmBase
        End Get
        Set(ByVal Value As FRM__CHIL)
            _frmBase = Value
        End Set
    End Property

    ' *** STA012B
    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    Public Sub New()
        MyBase.New()
        Me.AutoSize = True
        NTSText.AutoSize = False
        NTSText.Location = New System.Drawing.Point(0, 0)
        NTSText.Name = "NTSText"
        NTSText.Size = New System.Drawing.Size(0, 0)
        NTSText.TabIndex = 1
        ' The child stays Visible and inside Controls but has zero size and sits far outside the
        ' visible area.
        NTSText.Top = -1000000
        AddHandler NTSText.TextChanged, AddressOf Me.NTSText_TextChanged
        NTSText.Visible = True
        NTSText.TabStop = False
        Me.Controls.Add(NTSText)
        Me.Properties.AutoHeight = False
        Try
            Me.BackColor = System.Drawing.Color.Transparent
        Catch ex As Exception
        End Try
        AddHandler Me.Enter, AddressOf Me.NTSCheckBox_Enter
        AddHandler Me.Leave, AddressOf Me.NTSCheckBox_Leave
        AddHandler Me.CheckedChanged, AddressOf Me.NTSCheckBox_CheckedChanged
        AddHandler Me.Click, AddressOf Me.NTSCheckBox_Click
        AddHandler Me.MouseDown, AddressOf Me.NTSCheckBox_MouseDown
        AddHandler Me.MouseUp, AddressOf Me.NTSCheckBox_MouseUp
        AddHandler Me.MouseMove, AddressOf Me.NTSCheckBox_MouseMove
        AddHandler Me.MouseEnter, AddressOf Me.NTSCheckBox_MouseEnter
        AddHandler Me.MouseLeave, AddressOf Me.NTSCheckBox_MouseLeave
        AddHandler Me.ParentChanged, AddressOf Me.NTSCheckBox_ParentChanged
    End Sub

    ''' <summary>
    ''' ContainsFocus is also true when the hidden child has focus.
    ''' </summary>
    Public Shadows ReadOnly Property Focused() As Boolean
        Get
            Return Me.ContainsFocus
        End Get
    End Property

    Public Sub NTSCheckBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm Then Me.BackColor = System.Drawing.Color.Violet
    End Sub

    Public Sub NTSCheckBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm Then Me.BackColor = System.Drawing.SystemColors.Control
    End Sub

    Public Sub NTSCheckBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub
        If Not frmBase.bInEditingForm Then Exit Sub
        frmBase.ResizeControlDragDrop()

        If Not ((Control.ModifierKeys And Keys.Control) = Keys.Control) And _
                Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            ' Seven-pixel hot zones. On a 100x20 control, a point at (95,15) gives 20-15=5 and
            ' 100-95=5, which selects the resize cursor; a point at (3,3) selects the hand.
            If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                Me.Cursor = Windows.Forms.Cursors.SizeNWSE
            ElseIf e.Y < 7 And e.X < 7 Then
                Me.Cursor = Windows.Forms.Cursors.Hand
            Else
                Me.Cursor = Windows.Forms.Cursors.Default
            End If
        Else
            Me.Cursor = Windows.Forms.Cursors.Default

        End If
    End Sub
    Public Sub NTSCheckBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub
        If Not frmBase.bInEditingForm Then Exit Sub

        If Not ((Control.ModifierKeys And Keys.Control) = Keys.Control) And _
                Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                    ' True is passed for the bottom-right zone and False for the top-left zone,
                    ' matching the cursors set in MouseMove.
                    frmBase.StartDragDrop(Me, True)
                ElseIf e.Y < 7 And e.X < 7 Then
                    frmBase.StartDragDrop(Me, False)
                End If
            End If
        End If

        ' A Ctrl click with neither Shift nor Alt opens the property tool, whether or not a drag
        ' was started above.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And _
                Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) And _
                Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            frmBase.GestControlProp(Me, EXT, Nothing, Nothing)
        End If
    End Sub
    Public Sub NTSCheckBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub
        If Not frmBase.bInEditingForm Then Exit Sub

        frmBase.StopDragDrop(Nothing, 0, 0)
    End Sub
    Public Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal ValoreCheck As String, ByVal ValoreUnCheck As String)
        strNomeCampo = NomeCampo
        Me.NTSText.NTSSetParam(Menu, NomeCampo, 255, False)
        ' frmBase must already resolve here; this line reads it without the Nothing check used
        ' elsewhere.
        rgbCampoCorrente = frmBase.rgbCampoCorrente
        strCheck = ValoreCheck.ToUpper
        strUnCheck = ValoreUnCheck.ToUpper

        ' Seeds the child from the current state. For example, with Checked False and values
        ' "s"/"n", the child gets "N", and TextChanged leaves Checked unchanged.
        If Me.Checked Then
            Me.NTSText.Text = strCheck
        Else
            Me.NTSText.Text = strUnCheck
        End If
    End Sub
    Property NTSCheckValue() As String
        Get
            Return strCheck
        End Get
        Set(ByVal Value As String)
            strCheck = Value.ToUpper
        End Set
    End Property
    Property NTSUnCheckValue() As String
        Get
            Return strUnCheck
        End Get
        Set(ByVal Value As String)
            strUnCheck = Value.ToUpper
        End Set
    End Property
    Public Sub NTSCheckBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ColoreSfondo = Me.BackColor
        ' The prior colour is saved first so that Leave can restore it.
        Me.BackColor = rgbCampoCorrente
        If Not frmBase Is Nothing Then
            With frmBase
                If Not .oApp Is Nothing Then
                    If .oApp.bTouchScreen Then
                        .TouchModeGestisciTastiera(Me, "enter")
                    End If
                End If
            End With
        End If

    End Sub
    Public Sub NTSCheckBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not frmBase Is Nothing Then
            frmBase.NTSLastControlFocussed = Me
        End If
        Me.BackColor = ColoreSfondo
        ' If Enter ran twice without a Leave, the saved colour is the highlight itself, so this
        ' falls back to the window colour.
        If Me.BackColor = rgbCampoCorrente Then Me.BackColor = System.Drawing.SystemColors.Window
    End Sub
    Public Sub NTSCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim StrVal As String = ""
        Dim BindingSource1 As BindingSource
        If Me.Checked Then
            StrVal = strCheck
        Else
            StrVal = strUnCheck
        End If
        ' Loop guard. When Checked was set by NTSText_TextChanged, the child already holds StrVal,
        ' so the script and write-back are skipped. A user click sees a mismatch, for example "S"
        ' against "N", and continues.
        If StrVal.ToUpper = NTSText.Text.ToUpper Then Exit Sub

        If Not frmBase Is Nothing Then
            ' The form's script is invoked before the child and the bound row are updated.
            frmBase.NTSScriptExec(Me.Name.ToString & "_CheckedChanged", Me, Nothing)
        End If

        ' Setting this fires NTSText_TextChanged, which finds Checked already matching and leaves
        ' it alone.
        NTSText.Text = StrVal

        If Not Me.NTSText.DataBindings.Count = 0 Then

            ' Only the first binding of the child is used; its data source is treated as a
            ' BindingSource, and the field value in the current row is replaced only when it
            ' differs.
            BindingSource1 = NTSText.DataBindings.Item(0).DataSource
            If Not BindingSource1.Current Is Nothing Then
                If Not BindingSource1.Current(NTSText.DataBindings.Item(0).BindingMemberInfo.BindingField).ToString = StrVal Then
                    BindingSource1.Current(NTSText.DataBindings.Item(0).BindingMemberInfo.BindingField) = StrVal
                End If
            End If
        End If


    End Sub
    Public Sub NTSText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Value As Boolean = False
        ' Any text other than the check value, including an empty string, means unchecked; the
        ' comparison ignores case because strCheck is stored uppercased.
        If Me.NTSText.Text.ToUpper = strCheck Then Value = True
        If Not Me.Checked = Value Then
            Me.Checked = Value
        End If
    End Sub

    Private Sub NTSCheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ctrl+Shift without Alt opens configuration; unlike the mouse handlers, this path does
        ' not check frmBase for Nothing.
        If Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) And _
            (Control.ModifierKeys And Keys.Control) = Keys.Control And _
            (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            frmBase.GestConfig(Me)
        End If
    End Sub


    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            ' When CLN__STD.IsBis is true, VisibleChanged is raised after every assignment, even
            ' when the value did not change.
            If CLN__STD.IsBis Then
                Me.OnVisibleChanged(System.EventArgs.Empty)
            End If
        End Set

    End Property
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The handler is unhooked before the child is disposed and cleared, so no TextChanged
            ' can reach this control while it is being torn down.
            RemoveHandler NTSText.TextChanged, AddressOf Me.NTSText_TextChanged
            NTSText.Dispose()
            NTSText = Nothing
            RemoveHandler Me.Enter, AddressOf Me.NTSCheckBox_Enter
            RemoveHandler Me.Leave, AddressOf Me.NTSCheckBox_Leave
            RemoveHandler Me.CheckedChanged, AddressOf Me.NTSCheckBox_CheckedChanged
            RemoveHandler Me.Click, AddressOf Me.NTSCheckBox_Click
            RemoveHandler Me.MouseDown, AddressOf Me.NTSCheckBox_MouseDown
            RemoveHandler Me.MouseUp, AddressOf Me.NTSCheckBox_MouseUp
            RemoveHandler Me.MouseMove, AddressOf Me.NTSCheckBox_MouseMove
            RemoveHandler Me.MouseEnter, AddressOf Me.NTSCheckBox_MouseEnter
            RemoveHandler Me.MouseLeave, AddressOf Me.NTSCheckBox_MouseLeave
            RemoveHandler Me.ParentChanged, AddressOf Me.NTSCheckBox_ParentChanged

        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Sub IS_NTSCheckedChanged(ByVal strValue As String)
        ' CBool accepts "True"/"False" and numeric strings; any other text throws
        ' InvalidCastException.
        Checked = CBool(strValue)
    End Sub

    Public Sub IS_NTSEnter()
        MyBase.OnEnter(Nothing)

    End Sub
    Public Sub IS_NTSLeave()
        MyBase.OnLeave(Nothing)
    End Sub
    Public Shadows Sub Focus()
        MyBase.Focus()
        ' *** STA012B
        If CLN__STD.IsBis() And Me.Visible Then
            ' Under CLN__STD.IsBis on a visible control, the native SetFocus is called twice on
            ' the window handle after the managed Focus.
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)

        End If
    End Sub
    Private Sub NTSCheckBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        frmBase = Me.FindForm
    End Sub
    'PROPRIETA' UGUALI PER SWING E XTRAGRID
    Public Shadows Property Height() As Integer
        Get
            ' The getter divides by the multiplier and the setter multiplies by it. With a
            ' multiplier of 1.5, setting 20 stores 30 and reading returns 20. CType rounds to
            ' even, so setting 7 gives 10.5, which is stored as 10 and reads back as 7.
            Return CType(MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = CType(Value * CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property
    Public Shadows Property Width() As Integer
        Get
            Return CType(MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = CType(Value * CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property
    Public Shadows Property Size() As System.Drawing.Size
        Get
            ' Built from the scaled Width and Height, so it returns the same unscaled units that
            ' the setter accepts.
            Return New System.Drawing.Size(Me.Width, Me.Height)
        End Get
        Set(ByVal Value As System.Drawing.Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property
    Public Shadows Property Top() As Integer
        Get
            Return CType(MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = CType(Value * CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property
    Public Shadows Property Left() As Integer
        Get
            Return CType(MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = CType(Value * CLN__STD.dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property

    Public Shadows Property Location() As System.Drawing.Point
        Get
            ' Composed from the scaled Left and Top, so each coordinate goes through the
            ' multiplier once.
            Return New System.Drawing.Point(Me.Left, Me.Top)
        End Get
        Set(ByVal Value As System.Drawing.Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property

End Class
