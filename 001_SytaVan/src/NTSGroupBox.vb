' A DevExpress group panel that lets its host form, cast as FRM__CHIL, move and resize it while
' the form's bInEditingForm flag is on. A left press near the bottom-right or top-left corner
' starts a drag through the form, and a mouse-up or a drop ends it. Position and size are exposed
' in logical units: the base control holds pixels scaled by CLN__STD.dMoltiplicatoreInterfaccia.
' The host form is cached lazily and refreshed on ParentChanged. Child add and remove events are
' forwarded to it.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports System.Runtime.InteropServices

Public Class NTSGroupBox
    Inherits DevExpress.XtraEditors.GroupControl

    ''' <summary>
    ''' Cached host form, filled by frmBase on first use and replaced whenever the parent changes.
    ''' </summary>
    Dim _frmBase As FRM__CHIL

    ''' <summary>
    ''' Win32 SetFocus, used by Focus to give keyboard focus straight to this control's window
    ''' handle.
    ''' </summary>
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SetFocus(ByVal hwnd As IntPtr) As IntPtr

    End Function
    ''' <summary>
    ''' Passed to GestControlProp, and also decides whether VisibleChanged refreshes child labels.
    ''' </summary>
    Public EXT As Boolean = False

    Public NO_SBC_TABLET As Boolean = False

    ''' <summary>
    ''' Handlers are added here rather than with Handles, so Dispose can detach exactly the same
    ''' delegates.
    ''' </summary>
    Public Sub New()
        Me.AllowDrop = True

        AddHandler Me.Click, AddressOf NTSGroupBox_Click
        AddHandler Me.DragDrop, AddressOf NTSGroupBox_DragDrop
        AddHandler Me.DragEnter, AddressOf NTSGroupBox_DragEnter
        AddHandler Me.MouseDown, AddressOf NTSGroupBox_MouseDown
        AddHandler Me.MouseUp, AddressOf NTSGroupBox_MouseUp
        AddHandler Me.MouseMove, AddressOf NTSGroupBox_MouseMove
        AddHandler Me.Leave, AddressOf NTSGroupBox_Leave
        AddHandler Me.ParentChanged, AddressOf NTSGroupBox_ParentChanged
        Me.BackColor = System.Drawing.Color.Transparent




    End Sub

    Private Property frmBase() As FRM__CHIL
        Get

            ' FindForm returns Nothing when the control is not on a form, and CType throws if the
            ' form is not a FRM__CHIL.
            If _frmBase Is Nothing Then
                _frmBase = CType(Me.FindForm(), FRM__CHIL)
            End If
            Return _frmBase

        End Get
        Set(ByVal value As FRM__CHIL)
            _frmBase = value

        End Set
    End Property
    ''' <summary>
    ''' True when this panel or any control inside it has focus, because ContainsFocus also checks
    ''' children.
    ''' </summary>
    Public ReadOnly Property Focused() As Boolean
        Get
            Return Me.ContainsFocus



        End Get
    End Property

    Private Sub NTSGroupBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only Ctrl+Shift with Alt released triggers GestConfig. The VB And here evaluates every
        ' test.
        If (Control.ModifierKeys And Keys.Alt) <> Keys.Alt And (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then


            frmBase.GestConfig(Me)


        End If


    End Sub

    Sub NTSGroupBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)


        If frmBase Is Nothing Then Exit Sub

        If frmBase.bInEditingForm = False Then

            Exit Sub

        End If

        ' Called on every move in edit mode, even with no button pressed, before the cursor is
        ' chosen.
        frmBase.ResizeControlDragDrop()

        ' The 7-pixel corner zones match those in MouseDown. For example, on a 200x100 panel a
        ' pointer at (195,96) gives 4<7 and 5<7, so it shows the sizing cursor.
        If (Control.ModifierKeys And Keys.Control) <> Keys.Control And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then

            If Me.Height - e.Y < 7 And Me.Width - e.X < 7 Then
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

    Sub NTSGroupBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then

            Exit Sub

        End If


        If frmBase.bInEditingForm = False Then
            Exit Sub
        End If

        ' Without Ctrl or Alt, a left press starts a drag: True in the bottom-right sizing corner,
        ' False in the top-left corner.
        If (Control.ModifierKeys And Keys.Control) <> Keys.Control And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then

            If e.Button = Windows.Forms.MouseButtons.Left Then
                If Me.Height - e.Y < 7 And Me.Width - e.X < 7 Then
                    frmBase.StartDragDrop(Me, True)
                ElseIf e.Y < 7 And e.X < 7 Then
                    frmBase.StartDragDrop(Me, False)
                End If
            End If

        End If

        ' This test is separate from the one above. Ctrl alone skips the drag and calls
        ' GestControlProp instead.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) <> Keys.Shift And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
            frmBase.GestControlProp(Me, EXT, Nothing, Nothing)


        End If
    End Sub

    Sub NTSGroupBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then

            Exit Sub

        End If

        If frmBase.bInEditingForm = False Then
            Exit Sub
        End If

        ' Any mouse-up in edit mode ends the drag with no drop target and zero coordinates.
        frmBase.StopDragDrop(Nothing, 0, 0)

    End Sub

    Private Sub NTSGroupBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        ' Accepts every drag effect, so any dragged data may be dropped here.
        e.Effect = DragDropEffects.All

    End Sub

    Private Sub NTSGroupBox_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)

        ' Climbs to the topmost parent instead of using FindForm. That parent must be a FRM__CHIL,
        ' or CType throws.
        Dim ctl As Control = Me

        While Not ctl.Parent Is Nothing
            ctl = ctl.Parent

        End While

        ' DragEventArgs X and Y are screen coordinates, not client coordinates.
        CType(ctl, FRM__CHIL).StopDragDrop(Me, e.X, e.Y)

    End Sub


    Sub NTSGroupBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' When CLN__STD.IsBis is true, VisibleChanged is raised again after the base setter, even if
    ''' the value did not change.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get

            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value


            If CLN__STD.IsBis Then
                Me.OnVisibleChanged(System.EventArgs.Empty)

            End If


        End Set
    End Property


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Me.Click, AddressOf NTSGroupBox_Click
            RemoveHandler Me.DragDrop, AddressOf NTSGroupBox_DragDrop
            RemoveHandler Me.DragEnter, AddressOf NTSGroupBox_DragEnter
            RemoveHandler Me.MouseDown, AddressOf NTSGroupBox_MouseDown
            RemoveHandler Me.MouseUp, AddressOf NTSGroupBox_MouseUp
            RemoveHandler Me.MouseMove, AddressOf NTSGroupBox_MouseMove
            RemoveHandler Me.Leave, AddressOf NTSGroupBox_Leave
            RemoveHandler Me.ParentChanged, AddressOf NTSGroupBox_ParentChanged

        End If
        MyBase.Dispose(disposing)
    End Sub


    ''' <summary>
    ''' For each visible child NTSLabel whose EXT and AutoSize are set, turning AutoSize off and on
    ''' makes it re-measure. The type is matched by its full name, so subclasses are skipped.
    ''' </summary>
    Private Sub NTSGroupBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Dim i As Integer = 0
        If Me.Disposing Then Exit Sub
        If Me.Visible = True And EXT = True Then
            For i = 0 To Me.Controls.Count - 1
                If Me.Controls(i).Visible = True Then
                    If Me.Controls(i).GetType.ToString = "SytaVan.NTSLabel" Then
                        If CType(Me.Controls(i), NTSLabel).EXT = True And CType(Me.Controls(i), NTSLabel).AutoSize Then
                            CType(Me.Controls(i), NTSLabel).AutoSize = False
                            CType(Me.Controls(i), NTSLabel).AutoSize = True
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shadows, not Overrides, so a call through a Control reference runs only the base Focus.
    ''' </summary>
    Public Shadows Sub Focus()
        MyBase.Focus()

        If (CLN__STD.IsBis And Visible = True) Then


            SetFocus(Me.Handle)
            SetFocus(Me.Handle)

        End If
    End Sub

    ''' <summary>
    ''' Refreshes the cached form. The result can be Nothing while the panel is detached.
    ''' </summary>
    Private Sub NTSGroupBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        frmBase = CType(Me.FindForm, FRM__CHIL)
    End Sub

    ''' <summary>
    ''' Forwards each added child to the host form, when the panel is on one.
    ''' </summary>
    Private Sub NTSGroupBox_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        If Not Me.FindForm Is Nothing Then
            CType(Me.FindForm(), FRM__CHIL).IS_ControlAdded(e.Control)


        End If
    End Sub

    ''' <summary>
    ''' Forwards the removed child and this panel to the host form.
    ''' </summary>
    Private Sub NTSGroupBox_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        If Not Me.FindForm Is Nothing Then
            CType(Me.FindForm(), FRM__CHIL).IS_ControlRemoved(e.Control, sender)


        End If
    End Sub

   ''' <summary>
   ''' The getter divides pixels by the scale factor and the setter multiplies. With factor 1.5,
   ''' setting 101 gives 151.5, which Convert.ToInt32 rounds to 152, and reading back gives 101.33,
   ''' returned as 101.
   ''' </summary>
   Public Shadows Property Height() As Integer
        Get

            Height = System.Convert.ToInt32(MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia)

        End Get

        Set(ByVal Value As Integer)
            MyBase.Height = System.Convert.ToInt32(Value * CLN__STD.dMoltiplicatoreInterfaccia)


        End Set

    End Property
    ''' <summary>
    ''' Width follows the same scaling as Height.
    ''' </summary>
    Public Shadows Property Width() As Integer
        Get

            Width = System.Convert.ToInt32(MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia)

        End Get

        Set(ByVal Value As Integer)
            MyBase.Width = System.Convert.ToInt32(Value * CLN__STD.dMoltiplicatoreInterfaccia)


        End Set

    End Property
    ''' <summary>
    ''' Built from the scaled Width and Height, so the Size is in logical units. The setter writes
    ''' width and height separately.
    ''' </summary>
    Public Shadows Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal value As Size)

            Me.Width = value.Width
            Me.Height = value.Height


        End Set
    End Property
    ''' <summary>
    ''' Top follows the same divide-on-read, multiply-on-write scaling.
    ''' </summary>
    Public Shadows Property Top() As Integer
        Get

            Top = System.Convert.ToInt32(MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia)

        End Get

        Set(ByVal Value As Integer)
            MyBase.Top = System.Convert.ToInt32(Value * CLN__STD.dMoltiplicatoreInterfaccia)


        End Set

    End Property
    ''' <summary>
    ''' Left follows the same scaling as Top.
    ''' </summary>
    Public Shadows Property Left() As Integer
        Get

            Left = System.Convert.ToInt32(MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia)

        End Get

        Set(ByVal Value As Integer)
            MyBase.Left = System.Convert.ToInt32(Value * CLN__STD.dMoltiplicatoreInterfaccia)


        End Set


    End Property
    ''' <summary>
    ''' Location in logical units, set through the scaled Left and Top setters one after the other.
    ''' </summary>
    Public Shadows Property Location() As Point
        Get
            Return New Point(Left, Top)


        End Get
        Set(ByVal Value As Point)
            Left = Value.X
            Top = Value.Y

        End Set

    End Property

End Class
