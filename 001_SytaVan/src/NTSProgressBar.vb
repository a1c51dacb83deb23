''' <summary>
''' A DevExpress progress bar that can be moved and resized with the mouse on FRM__CHIL forms. The
''' constructor wires the mouse handlers and Dispose removes them. A press within 7 pixels of the
''' top-left or bottom-right corner starts a drag on the form, and Ctrl-click opens property
''' editing. Size and position are shadowed and scaled by dMoltiplicatoreInterfaccia, so callers use
''' unscaled units while the base control holds scaled pixels.
''' </summary>
Public Class NTSProgressBar
    Inherits DevExpress.XtraEditors.ProgressBarControl
    Public EXT As Boolean = False

    Public Overloads Sub Focus()
        MyBase.Focus()
        ' Under IsBis, a visible bar also gets focus through Win32 SetFocus on its own window
        ' handle.
        If IsBis() And Me.Visible = True Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        AddHandler Me.MouseDown, AddressOf NTSProgressBar_MouseDown
        AddHandler Me.MouseUp, AddressOf NTSProgressBar_MouseUp
        AddHandler Me.MouseMove, AddressOf NTSProgressBar_MouseMove
    End Sub

    Public Sub NTSProgressBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' With no form, FindForm returns Nothing and the cast passes Nothing through. A form that
        ' is not FRM__CHIL makes DirectCast throw.
        Dim f As FRM__CHIL = DirectCast(Me.FindForm, FRM__CHIL)
        If Not f Is Nothing Then f.ResizeControlDragDrop()
        ' Cursor hints appear only when neither Ctrl nor Alt is held. For example, on a 100x20 bar
        ' the pointer at (95,15) gives 5<7 on both axes and shows the resize cursor.
        If Not (ModifierKeys And Keys.Control) = Keys.Control And Not (ModifierKeys And Keys.Alt) = Keys.Alt Then
            If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then 'angolo in basso a dx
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

    Public Sub NTSProgressBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A left press with no Ctrl or Alt starts a drag: the bottom-right corner passes True and
        ' the top-left passes False.
        If Not (ModifierKeys And Keys.Control) = Keys.Control And Not (ModifierKeys And Keys.Alt) = Keys.Alt Then
            If e.Button = MouseButtons.Left Then
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then  'angolo in basso a dx
                    DirectCast(Me.FindForm, FRM__CHIL).StartDragDrop(Me, True)
                ElseIf e.Y < 7 And e.X < 7 Then
                    DirectCast(Me.FindForm, FRM__CHIL).StartDragDrop(Me, False)
                End If
            End If
        End If
        ' Ctrl without Shift or Alt hands the bar and EXT to the form's property handling. The
        ' drag branch above never runs in this case.
        If (ModifierKeys And Keys.Control) = Keys.Control And Not (ModifierKeys And Keys.Shift) = Keys.Shift And Not (ModifierKeys And Keys.Alt) = Keys.Alt Then
            DirectCast(Me.FindForm, FRM__CHIL).GestControlProp(Me, EXT, Nothing, Nothing)
        End If
    End Sub

    Public Sub NTSProgressBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' With no form there is no drag to stop.
        If Me.FindForm Is Nothing Then Exit Sub
        DirectCast(Me.FindForm, FRM__CHIL).StopDragDrop(Nothing, 0, 0)
    End Sub

    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' True when the bar or any child control has focus.
    ''' </summary>
    Public ReadOnly Property Focused() As Boolean
        Get
            Return Me.ContainsFocus
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The same delegates added in New are removed here, so the form stops receiving these
            ' events.
            RemoveHandler Me.MouseDown, AddressOf NTSProgressBar_MouseDown
            RemoveHandler Me.MouseUp, AddressOf NTSProgressBar_MouseUp
            RemoveHandler Me.MouseMove, AddressOf NTSProgressBar_MouseMove

        End If
        MyBase.Dispose(disposing)
    End Sub


    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            ' Under IsBis, VisibleChanged is raised explicitly on every set, even when the value
            ' does not change.
            If IsBis() Then MyBase.OnVisibleChanged(System.EventArgs.Empty)
        End Set
    End Property

    Public Shadows Property Height() As Integer
        Get
            ' With a multiplier of 1.25, a base height of 25 reads as 20, and setting 20 stores
            ' 25. CType rounds to the nearest integer, so non-exact ratios may not round-trip.
            Return CType(MyBase.Height / dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Valore As Integer)
            MyBase.Height = CType(Valore * dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property

    Public Shadows Property Width() As Integer
        Get
            Return CType(MyBase.Width / dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Valore As Integer)
            MyBase.Width = CType(Valore * dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property

    Public Shadows Property Size() As System.Drawing.Size
        Get
            ' Built from the shadowed Width and Height, so Size is in unscaled units too. Setting
            ' it scales each part separately.
            Return New System.Drawing.Size(Width, Height)
        End Get
        Set(ByVal Valore As System.Drawing.Size)
            Width = Valore.Width
            Height = Valore.Height
        End Set
    End Property

    Public Shadows Property Top() As Integer
        Get
            Return CType(MyBase.Top / dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Valore As Integer)
            MyBase.Top = CType(Valore * dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property

    Public Shadows Property Left() As Integer
        Get
            Return CType(MyBase.Left / dMoltiplicatoreInterfaccia, Integer)
        End Get
        Set(ByVal Valore As Integer)
            MyBase.Left = CType(Valore * dMoltiplicatoreInterfaccia, Integer)
        End Set
    End Property

    Public Shadows Property Location() As System.Drawing.Point
        Get
            ' Like Size, Location goes through the shadowed Left and Top and so stays in unscaled
            ' units.
            Return New System.Drawing.Point(Left, Top)
        End Get
        Set(ByVal Valore As System.Drawing.Point)
            Left = Valore.X
            Top = Valore.Y
        End Set
    End Property

End Class
