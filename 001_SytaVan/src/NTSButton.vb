' Extends the DevExpress SimpleButton so that it works with its host FRM__CHIL form. Mouse-ups and
' focus loss run form scripts named after the button. While the form is in editing mode, the mouse
' can move or resize the button, open its property editing, or show an optional popup menu. The
' host form is found through FindForm, cached, and refreshed when the parent changes; the mouse
' and Leave handlers stop early when no host is found. A caption drawn over the image, loading an
' image from a path, and position and size properties scaled by
' CLN__STD.dMoltiplicatoreInterfaccia complete the control.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns

Public Class NTSButton
    Inherits SimpleButton

    Public EXT As Boolean = False 'se true l'oggetto viene visto dai controlli EXT dei costumers
    Public NO_SBC_TABLET As Boolean = False 'se true non viene abilitata la tastiera virtuale in modalita' touch
    ''' <summary>
    ''' Caption drawn over the image by NTSButton_Paint; the ImageText setter also copies it into
    ''' Text.
    ''' </summary>
    Protected Friend strImageText As String = ""
    ''' <summary>
    ''' Mirrors TabStop through NTSButton_TabStopChanged; writing this field does not change
    ''' TabStop.
    ''' </summary>
    Public bTabStop As Boolean = True

    Private _frmBase As FRM__CHIL
    ''' <summary>
    ''' Resolved lazily: when the cache is empty, FindForm is called, so a button not yet on a form
    ''' gives Nothing and is tried again on the next read. DirectCast raises InvalidCastException if
    ''' the host form is of another type.
    ''' </summary>
    Private Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then
                _frmBase = DirectCast(Me.FindForm, FRM__CHIL)
            End If
            Return _frmBase
        End Get
        Set(ByVal Value As FRM__CHIL)
            _frmBase = Value
        End Set
    End Property

    ''' <summary>
    ''' -9 means the original alignments are not saved yet. The ImageText setter fills these once,
    ''' on the first non-blank caption, and later uses them to restore the layout when the caption
    ''' is cleared.
    ''' </summary>
    Private nTextVertAlignStd As Integer = -9
    Private nTextHorizAlignStd As Integer = -9
    Private nImageAlignStd As Integer = -9

    Private mnuContext As NTSBarSubItem
    Private mnuPopup As NTSPopupMenu
    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    Public Sub New()
        MyBase.New()

        ' Paint is not wired here; ImageText attaches it. Dispose removes all of these, so the two
        ' lists must stay in step.
        AddHandler Click, AddressOf NTSButton_Click
        AddHandler MouseDown, AddressOf NTSButton_MouseDown
        AddHandler MouseUp, AddressOf NTSButton_MouseUp
        AddHandler MouseMove, AddressOf NTSButton_MouseMove
        AddHandler Leave, AddressOf NTSButton_Leave
        AddHandler ParentChanged, AddressOf NTSButton_ParentChanged
    End Sub

    Public Property NTSContextMenu() As NTSBarSubItem
        Get
            Return mnuContext
        End Get
        Set(ByVal value As NTSBarSubItem)
            ' The old popup is detached from its manager and disposed before any new one is built,
            ' so at most one popup belongs to the button; assigning Nothing leaves no popup.
            If Not mnuPopup Is Nothing Then
                mnuPopup.Manager = Nothing
                mnuPopup.Dispose()
                mnuPopup = Nothing
            End If

            If Not value Is Nothing Then
                mnuPopup = New NTSPopupMenu
                mnuPopup.Manager = value.Manager
                mnuPopup.NTSSubMenuItem = value
                mnuContext = value
            End If
        End Set
    End Property

    Private Sub NTSButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ctrl+Shift without Alt opens the form's configuration for this button; Ctrl+Alt+Shift
        ' does nothing here.
        If ((Control.ModifierKeys And Keys.Alt) <> Keys.Alt) And ((Control.ModifierKeys And Keys.Control) = Keys.Control) And ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) Then
            frmBase.GestConfig(Me)
        End If

        If Not frmBase Is Nothing Then
            With frmBase
                If Not .oApp Is Nothing Then
                    ' In touch-screen mode the form's keyboard handling is told the button was
                    ' pressed, with the "enter" action.
                    If .oApp.bTouchScreen Then
                        .TouchModeGestisciTastiera(Me, "enter")
                    End If
                End If

            End With
        End If
    End Sub

    ''' <summary>
    ''' Only in form editing mode. Without Ctrl or Alt, the cursor shows the drag zones that
    ''' MouseDown uses: within 7 pixels of the bottom-right corner, or within 7 of the top-left.
    ''' With a multiplier of 1, an 80 by 30 button and a point at (75, 25) give 5 and 5, both under
    ''' 7, so the resize cursor appears.
    ''' </summary>
    Public Sub NTSButton_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub
        If Not frmBase.bInEditingForm Then Exit Sub

        frmBase.ResizeControlDragDrop()

        If ((Control.ModifierKeys And Keys.Control) <> Keys.Control) And ((Control.ModifierKeys And Keys.Alt) <> Keys.Alt) Then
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

    ''' <summary>
    ''' Same 7-pixel zones as MouseMove: a left press in the bottom-right zone calls StartDragDrop
    ''' with True, and one in the top-left zone calls it with False. Ctrl alone, without Shift or
    ''' Alt, opens property editing for the button and passes EXT.
    ''' </summary>
    Public Sub NTSButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub
        If Not frmBase.bInEditingForm Then Exit Sub

        If ((Control.ModifierKeys And Keys.Control) <> Keys.Control) And ((Control.ModifierKeys And Keys.Alt) <> Keys.Alt) Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If Me.Height - e.Y < 7 And Me.Width - e.X < 7 Then
                    frmBase.StartDragDrop(Me, True)
                ElseIf e.Y < 7 And e.X < 7 Then
                    frmBase.StartDragDrop(Me, False)
                End If
            End If
        End If

        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) And ((Control.ModifierKeys And Keys.Shift) <> Keys.Shift) And ((Control.ModifierKeys And Keys.Alt) <> Keys.Alt) Then
            frmBase.GestControlProp(Me, EXT, Nothing, Nothing)
        End If

        ' Reached only in editing mode, because the checks above exit otherwise. Cursor.Position
        ' is in screen coordinates, which is what ShowPopup receives.
        If Not mnuPopup Is Nothing AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
            mnuPopup.ShowPopup(New Point(System.Windows.Forms.Cursor.Position.X, Windows.Forms.Cursor.Position.Y))
        End If
    End Sub

    ''' <summary>
    ''' Runs the "&lt;Name&gt;_Click" script on every mouse-up of any button, not from Click.
    ''' IS_NTSClick depends on this by raising MouseUp itself.
    ''' </summary>
    Public Sub NTSButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then Exit Sub

        ' In form editing, any drag still in progress is stopped.
        If frmBase.bInEditingForm Then frmBase.StopDragDrop(Nothing, 0, 0)

        frmBase.NTSScriptExec(Me.Name.ToString() + "_Click", Me, Nothing)
    End Sub

    Public Sub NTSButton_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not frmBase Is Nothing Then
            ' Recorded as the last focused control before the "_Leave" script runs, so the script
            ' can already see it.
            frmBase.NTSLastControlFocussed = Me
            frmBase.NTSScriptExec(Me.Name.ToString() + "_Leave", Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Attached only by the ImageText setter, which also sets bottom-centre alignment for the
    ''' caption. Me.Width and Me.Height are the scaled values, so multiplying by the factor returns
    ''' to pixels. With factor 1.5 and a base width of 150, Me.Width is 100, and the rectangle
    ''' starts 3 pixels in and is (100 - 4) * 1.5 = 144 wide.
    ''' </summary>
    Public Sub NTSButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If Me.Image Is Nothing Then Exit Sub

        Dim rBtnTextPos As Rectangle = New Rectangle(CType(2 * CLN__STD.dMoltiplicatoreInterfaccia, Integer), 0, CType((Me.Width - 4) * CLN__STD.dMoltiplicatoreInterfaccia, Integer), CType((Me.Height - 4) * CLN__STD.dMoltiplicatoreInterfaccia, Integer))
        Me.Appearance.DrawString(New DevExpress.Utils.Drawing.GraphicsCache(e.Graphics), strImageText, rBtnTextPos)
    End Sub

    Public ReadOnly Property Focused() As Boolean
        Get
            ' ContainsFocus is also true when a child control holds the focus.
            Return Me.ContainsFocus
        End Get
    End Property

    Public Property ImageText() As String
        Get
            Return strImageText
        End Get
        Set(ByVal Value As String)
            strImageText = Value

            Me.Text = strImageText

            ' A blank or whitespace-only caption restores the saved alignments and detaches the
            ' painter.
            If strImageText.Trim() <> "" Then
                If nTextVertAlignStd = -9 Then
                    nTextVertAlignStd = Me.Appearance.TextOptions.VAlignment
                    nTextHorizAlignStd = Me.Appearance.TextOptions.HAlignment
                    nImageAlignStd = Me.ImageAlignment
                End If

                Me.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
                Me.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                Me.ImageAlignment = DevExpress.Utils.HorzAlignment.Center
                ' In the designer the alignments change, but no painter is attached.
                If Me.DesignMode Then Exit Property
                AddHandler Me.Paint, AddressOf NTSButton_Paint
            Else
                If nTextVertAlignStd <> -9 Then
                    Me.Appearance.TextOptions.VAlignment = nTextVertAlignStd
                    Me.Appearance.TextOptions.HAlignment = nTextHorizAlignStd
                    Me.ImageAlignment = nImageAlignStd
                End If

                RemoveHandler Me.Paint, AddressOf NTSButton_Paint
            End If
        End Set
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Click, AddressOf NTSButton_Click
            RemoveHandler MouseDown, AddressOf NTSButton_MouseDown
            RemoveHandler MouseUp, AddressOf NTSButton_MouseUp
            RemoveHandler MouseMove, AddressOf NTSButton_MouseMove
            RemoveHandler Leave, AddressOf NTSButton_Leave
            RemoveHandler Paint, AddressOf NTSButton_Paint
            RemoveHandler ParentChanged, AddressOf NTSButton_ParentChanged

            ' An image assigned to the button is disposed with it, so the same Image instance
            ' should not be shared with a control that outlives it.
            If Not Me.Image Is Nothing Then
                Me.Image.Dispose()
                Me.Image = Nothing
            End If

            If Not mnuContext Is Nothing Then
                mnuContext.Dispose()
                mnuContext = Nothing
            End If

            If Not mnuPopup Is Nothing Then
                mnuPopup.Manager = Nothing
                mnuPopup.Dispose()
                mnuPopup = Nothing
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Shadows the base event and is raised after every assignment through Image, including the
    ''' Nothing set during Dispose.
    ''' </summary>
    Public Shadows Event ImageChanged As System.EventHandler

    Public Overrides Property Image() As System.Drawing.Image
        Get
            Return MyBase.Image
        End Get
        Set(ByVal Value As System.Drawing.Image)
            MyBase.Image = Value
            RaiseEvent ImageChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Private strImagePath As String = ""
    Public Property ImagePath() As String
        Get
            Return strImagePath
        End Get
        Set(ByVal Value As String)
            ' The path is stored even when it is blank or the file is missing; in those cases the
            ' current image stays.
            strImagePath = Value
            If strImagePath.Trim() <> "" Then
                If System.IO.File.Exists(strImagePath) Then
                    Me.Image = System.Drawing.Image.FromFile(strImagePath)
                End If
            End If
        End Set
    End Property

    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            ' When CLN__STD.IsBis is set, VisibleChanged is raised again explicitly after the base
            ' assignment.
            If CLN__STD.IsBis Then Me.OnVisibleChanged(EventArgs.Empty)
        End Set
    End Property

    Public Sub Focus()
        MyBase.Focus()
        ' When CLN__STD.IsBis is set and the button is visible, focus is also set through the
        ' Win32 call on the window handle; reading Handle creates it if needed.
        If CLN__STD.IsBis And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub

    Public Sub IS_NTSClick()
        ' Raises Click and then MouseUp, so both the configuration and touch handling and the
        ' "_Click" script run. Any exception from those handlers is caught and discarded.
        Try
            Call OnClick(CType(Nothing, System.EventArgs))
            OnMouseUp(New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, Me.Top + 1, Me.Left + 1, 0))
        Catch ex As Exception

        End Try
    End Sub

    Public Sub IS_NTSEnter()
        ' Raises Enter with Nothing as the event arguments.
        OnEnter(CType(Nothing, EventArgs))
    End Sub

    Public Sub IS_NTSLeave()
        ' Raises Leave, so NTSButton_Leave records the button and runs its "_Leave" script.
        OnLeave(CType(Nothing, EventArgs))
    End Sub

    Private Sub NTSButton_TabStopChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.TabStopChanged
        bTabStop = Me.TabStop
    End Sub

    Private Sub NTSButton_ParentChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Refreshes the cached host form whenever the button is moved to another parent.
        frmBase = DirectCast(Me.FindForm, FRM__CHIL)
    End Sub

#Region " Conversione Pixel-Twips "
    ''' <summary>
    ''' Callers work in unscaled units: set multiplies by the factor and get divides by it. With
    ''' factor 1.5, setting 75 stores CInt(112.5) = 112 (rounding to even), and reading gives 112 /
    ''' 1.5 = 74.67, which becomes 75.
    ''' </summary>
    Public Shadows Property Height() As Integer
        Get
            Return CType(MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia, System.Int32)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = CInt(Value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    Public Shadows Property Width() As Integer
        Get
            Return CType(MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia, System.Int32)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = CInt(Value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    ''' <summary>
    ''' Size and Location go through the shadowed Width, Height, Left and Top, so each part is
    ''' scaled.
    ''' </summary>
    Public Shadows Property Size() As Size
        Get
            Return New Size(Me.Width, Me.Height)
        End Get
        Set(ByVal Value As Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property

    Public Shadows Property Top() As Integer
        Get
            Return CType(MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia, System.Int32)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = CInt(Value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    Public Shadows Property Left() As Integer
        Get
            Return CType(MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia, System.Int32)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = CInt(Value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    Public Shadows Property Location() As Point
        Get
            Return New Point(Me.Left, Me.Top)
        End Get
        Set(ByVal Value As Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property

#End Region

End Class
