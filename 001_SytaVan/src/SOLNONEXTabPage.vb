' Provides a DevExpress tab page that hands much of its behaviour to its hosting form and parent
' tab control. Click, drag, mouse-up and child-control events are forwarded to the containing
' FRM__CHIL form, which does the configuration, drag-drop completion and child handling.
' Visibility and enabled state are read from and written to the parent NTSTabControl, keyed by the
' page Name, with defaults used while the page has no parent. Size and position properties are
' shadowed so callers work in unscaled units, with each value multiplied or divided by
' dMoltiplicatoreInterfaccia on its way to the base control.
Imports System.Windows.Forms

Public Class NTSTabPage : Inherits DevExpress.XtraTab.XtraTabPage

    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr
    Public EXT As Boolean = False

    Public Sub New()
        MyBase.New()
        ' AllowDrop must be on for the DragEnter and DragDrop handlers below to receive any
        ' events.
        Me.AllowDrop = True
        AddHandler Me.Click, AddressOf NTSTabPage_Click
        AddHandler Me.DragDrop, AddressOf NTSTabPage_DragDrop
        AddHandler Me.DragEnter, AddressOf NTSTabPage_DragEnter
        AddHandler Me.MouseUp, AddressOf NTSTabPage_MouseUp
        AddHandler Me.MouseEnter, AddressOf NTSTabPage_MouseEnter
        AddHandler Me.MouseLeave, AddressOf NTSTabPage_MouseLeave
        EXT = False
    End Sub

    Private Sub NTSTabPage_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Fires only for Ctrl+Shift with Alt not held, because Not applies to the Alt test alone,
        ' so Ctrl+Shift+Alt clicks are ignored.
        If Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) And (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            CType(Me.FindForm(), FRM__CHIL).GestConfig(Me)
        End If

    End Sub

    Private Sub NTSTabPage_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Accepting every effect lets any drag reach the DragDrop handler.
        e.Effect = DragDropEffects.All
    End Sub

    Private Sub NTSTabPage_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim cTmp As Control = Me

        ' Climbs to the outermost ancestor rather than using FindForm, so that top-level container
        ' must itself be a FRM__CHIL; the page and the screen coordinates of the drop are passed
        ' to it.
        While Not cTmp.Parent Is Nothing
            cTmp = cTmp.Parent
        End While

        CType(cTmp, FRM__CHIL).StopDragDrop(Me, e.X, e.Y)
    End Sub

    Public Property Visible() As Boolean
        Get
            ' With no parent tab control there is no stored state, so the getter reports True and
            ' the setter does nothing; once parented, the value is held by NTSTabControl under
            ' this page's Name.
            If Me.Parent Is Nothing Then Return True
            Return CType(Me.Parent, NTSTabControl).NTSVisible(Me.Name)
        End Get
        Set(ByVal Value As Boolean)
            If Me.Parent Is Nothing Then Exit Property
            CType(Me.Parent, NTSTabControl).NTSVisible(Me.Name) = Value
        End Set
    End Property

    ''' <summary>
    ''' Alias that goes through the shadowed Enabled below, so it also stores its value in the
    ''' parent.
    ''' </summary>
    Public Property Enable() As Boolean
        Get
            Return Enabled
        End Get
        Set(ByVal Value As Boolean)
            Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows rather than overrides, so code holding the page as a plain Control reads the base
    ''' value instead of this one.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            If Me.Parent Is Nothing Then Return True
            Return CType(Me.Parent, NTSTabControl).NTSEnable(Me.Name)
        End Get
        Set(ByVal Value As Boolean)
            If Me.Parent Is Nothing Then Exit Property
            CType(Me.Parent, NTSTabControl).NTSEnable(Me.Name) = Value
        End Set
    End Property

    ''' <summary>
    ''' Records the last value assigned through PageVisible; the PageVisible getter reads the base
    ''' property, not this field.
    ''' </summary>
    Public bPageVisible As Boolean = True
    Public Sub NTSTabPage_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Highlights the page in violet while the pointer is over it in editing mode; MouseLeave
        ' restores SystemColors.Control, not any earlier colour.
        If CType(Me.FindForm(), FRM__CHIL).bInEditingForm Then
            Me.BackColor = Color.Violet
        End If
    End Sub
    Public Sub NTSTabPage_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)

        If CType(Me.FindForm(), FRM__CHIL).bInEditingForm Then
            Me.BackColor = SystemColors.Control
        End If
    End Sub

    Public Sub NTSTabPage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Any mouse release over the page ends a pending drag on the form with no target; the
        ' check skips this when the page is not on a form.
        If Me.FindForm Is Nothing Then Exit Sub
        CType(Me.FindForm, FRM__CHIL).StopDragDrop(Nothing, 0, 0)
    End Sub

    Public Overrides Property PageEnabled() As Boolean
        Get
            Return MyBase.PageEnabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.PageEnabled() = Value
            ' EnabledChanged is raised by hand only when IsBis() is true.
            If IsBis() Then OnEnabledChanged(New System.EventArgs)
        End Set
    End Property
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Detaches the handlers wired in the constructor; ControlAdded and ControlRemoved are
        ' bound with Handles and are not listed here.
        If disposing Then
            RemoveHandler Me.Click, AddressOf NTSTabPage_Click
            RemoveHandler Me.DragDrop, AddressOf NTSTabPage_DragDrop
            RemoveHandler Me.DragEnter, AddressOf NTSTabPage_DragEnter
            RemoveHandler Me.MouseUp, AddressOf NTSTabPage_MouseUp
            RemoveHandler Me.MouseEnter, AddressOf NTSTabPage_MouseEnter
            RemoveHandler Me.MouseLeave, AddressOf NTSTabPage_MouseLeave
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Shadows Property PageVisible() As Boolean
        Get
            Return MyBase.PageVisible
        End Get
        Set(ByVal Value As Boolean)
            bPageVisible = Value
            MyBase.PageVisible = Value
            ' VisibleChanged is raised on every assignment, even when the value is unchanged.
            OnVisibleChanged(New System.EventArgs)
        End Set
    End Property

    Private Sub NTSTabPage_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        If Not (Me.FindForm Is Nothing) Then
            ' Forwards each added child to the form; nothing happens while the page is not yet on
            ' a form.
            CType(Me.FindForm, FRM__CHIL).IS_ControlAdded(e.Control)
        End If
    End Sub

    Private Sub NTSTabPage_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        If Not (Me.FindForm Is Nothing) Then
            CType(Me.FindForm, FRM__CHIL).IS_ControlRemoved(e.Control, sender)
        End If
    End Sub

    Overloads Sub Focus()
        MyBase.Focus()
        ' Me.Visible here is the parent-backed property above; the native SetFocus on the page
        ' handle runs only when IsBis() is true and the page is visible.
        If IsBis() And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub
    ' Proprieta aggiunte per gestire lo zoom
    Overloads Property Height() As Integer
        Get
            ' The getter divides and the setter multiplies by dMoltiplicatoreInterfaccia, rounding
            ' to Integer: with 1.5, a base height of 300 reads as 200 and setting 200 stores 300,
            ' while a base of 301 reads as 201 and writing 201 back stores 302.
            Return MyBase.Height() / dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = Value * dMoltiplicatoreInterfaccia
        End Set
    End Property

    Overloads Property Width() As Integer
        Get
            Return MyBase.Width() / dMoltiplicatoreInterfaccia

        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value * dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Size() As Size
        Get
            ' Built from the scaled Width and Height, so Size is in the same unscaled units.
            Return New Size(Width(), Height())
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property

    Public Overloads Property Top() As Integer
        Get
            Return MyBase.Top() / dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal value As Integer)
            MyBase.Top() = value * dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Overloads Property Left() As Integer
        Get
            Return MyBase.Left() / dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal value As Integer)
            MyBase.Left() = value * dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Overloads Property Location() As Point
        Get
            ' Left and Top use the same scaling, so Location reads and writes unscaled
            ' coordinates, each axis rounded on its own.
            Return New Point(Left(), Top())
        End Get
        Set(ByVal value As Point)
            Left() = value.X
            Top() = value.Y
        End Set
    End Property


End Class
