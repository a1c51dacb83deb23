' Two WinForms controls, a DevExpress panel and picture editor, that add form-layout editing on
' top of their base behaviour and scale their geometry by a shared interface multiplier. While the
' owning FRM__CHIL reports bInEditingForm, the mouse handlers do several things: they highlight
' the control, show a resize cursor in a 7-pixel bottom-right zone and a hand cursor in a 7-pixel
' top-left zone, and pass presses in those zones to the form's StartDragDrop. Mouse-up and drops
' end the operation through StopDragDrop. A Ctrl press goes to GestControlProp, and a Ctrl+Shift
' click without Alt goes to GestConfig. Height, Width, Top and Left divide the base pixel values
' by CLN__STD.dMoltiplicatoreInterfaccia on read and multiply on write, so callers work in
' unscaled units.
Imports System.Windows.Forms
Imports System.Drawing
Public Class NTSPanel
    Inherits DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' Passed unchanged as the second argument to GestControlProp on a Ctrl press.
    ''' </summary>
    Public EXT As Boolean
    Public NO_SBC_TABLET As Boolean

    ''' <summary>
    ''' When true, the first paint restores a transparent background after the skin is applied;
    ''' exposed through NTSActiveTrasparency.
    ''' </summary>
    Public bTrasparence As Boolean
    ''' <summary>
    ''' One-shot flag so the look-and-feel switch in NTSPanel_Paint happens on the first paint only.
    ''' </summary>
    Private bFirstPaint As Boolean
    Private _frmBase As FRM__CHIL
    ''' <summary>
    ''' Lazily caches the owning form from FindForm, converted to FRM__CHIL, which throws if the
    ''' form is of another type. A Nothing result is not kept as found, so later reads retry until
    ''' the panel is on a form, and ParentChanged overwrites the cache when the panel is moved.
    ''' </summary>
    Private Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then
                _frmBase = Me.FindForm
            End If
            Return _frmBase
        End Get
        Set(ByVal Value As FRM__CHIL)
            _frmBase = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised by the shadowing BackgroundImage setter on every assignment, even when the same image
    ''' is set again.
    ''' </summary>
    Public Event BackgroundImageChanged As EventHandler
    'Useful function when we need to get the focus by code
    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr
    ''' <summary>
    ''' Handlers attached with AddHandler here are detached one for one in Dispose, so any handler
    ''' added here needs a matching RemoveHandler there. The panel starts UltraFlat with its own
    ''' look and feel; the first Paint switches it to the skin.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        EXT = False
        NO_SBC_TABLET = False
        bTrasparence = True
        bFirstPaint = True
        ' AllowDrop must be true for DragEnter and DragDrop to fire, which is how a drop position
        ' reaches the form's StopDragDrop.
        Me.AllowDrop = True
        AddHandler MyBase.Click, AddressOf NTSPanel_Click
        AddHandler MyBase.DragDrop, AddressOf NTSPanel_DragDrop
        AddHandler MyBase.DragEnter, AddressOf NTSPanel_DragEnter
        AddHandler MyBase.MouseDown, AddressOf NTSPanel_MouseDown
        AddHandler MyBase.MouseUp, AddressOf NTSPanel_MouseUp
        AddHandler MyBase.MouseMove, AddressOf NTSPanel_MouseMove
        AddHandler MyBase.MouseEnter, AddressOf NTSPanel_MouseEnter
        AddHandler MyBase.MouseLeave, AddressOf NTSPanel_MouseLeave
        AddHandler MyBase.Paint, AddressOf NTSPanel_Paint
        AddHandler MyBase.VisibleChanged, AddressOf NTSPanel_VisibleChanged
        AddHandler MyBase.ParentChanged, AddressOf NTSPanel_ParentChanged
        Me.BackColor = Color.Transparent
        Me.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat
        Me.LookAndFeel.UseDefaultLookAndFeel = False
    End Sub

    ''' <summary>
    ''' True while this panel or any child has focus, because it reads ContainsFocus.
    ''' </summary>
    Public ReadOnly Property Focused() As Boolean
        Get
            Return MyBase.ContainsFocus
        End Get
    End Property

    Public Property NTSActiveTrasparency() As Boolean
        Get
            Return bTrasparence
        End Get
        Set(ByVal Value As Boolean)
            bTrasparence = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs its body once: the first paint swaps the construction-time UltraFlat style for the skin
    ''' style and the default look and feel, then reapplies Transparent if NTSActiveTrasparency is
    ''' set. Later paints do nothing here.
    ''' </summary>
    Private Sub NTSPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If bFirstPaint Then
            bFirstPaint = False
            Me.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
            Me.LookAndFeel.UseDefaultLookAndFeel = True
            If bTrasparence Then Me.BackColor = Color.Transparent
        End If
    End Sub

    Private Sub NTSPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Not binds tighter than And in VB, so this reads as Alt up, Ctrl down and Shift down:
        ' only a Ctrl+Shift click without Alt opens the configuration.
        If Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) And ((Control.ModifierKeys And Keys.Control) = Keys.Control) And ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) Then
            frmBase.GestConfig(Me)
        End If
    End Sub
    Private Sub NTSPanel_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Accepts every drag effect so that any dragged data can be dropped here and reach
        ' NTSPanel_DragDrop.
        e.Effect = DragDropEffects.All
    End Sub
    ''' <summary>
    ''' Highlights in violet only in editing mode; MouseLeave sets the system Control colour rather
    ''' than the previous BackColor, so a Transparent background is not restored on leave.
    ''' </summary>
    Public Sub NTSPanel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If frmBase Is Nothing Then
            Exit Sub
        End If
        If frmBase.bInEditingForm Then
            Me.BackColor = Color.Violet
        End If
    End Sub
    Public Sub NTSPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If frmBase Is Nothing Then
            Exit Sub
        End If
        If frmBase.bInEditingForm Then
            Me.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Control)
        End If
    End Sub
    ''' <summary>
    ''' In editing mode, forwards every move to ResizeControlDragDrop first, then picks the cursor
    ''' from the pointer position.
    ''' </summary>
    Public Sub NTSPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then
            Return
        End If
        If frmBase.bInEditingForm = False Then Return
        frmBase.ResizeControlDragDrop()

        ' Any Ctrl or Alt held suppresses the corner cursors and shows the default one.
        If (Not ((Control.ModifierKeys And Keys.Control) = Keys.Control) AndAlso Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt)) Then
            ' Compares against MyBase.Height and MyBase.Width, the unscaled pixel size, because
            ' e.X and e.Y are pixels while the overloaded Height and Width are scaled. Example: a
            ' 100 by 40 pixel panel shows SizeNWSE for e.X from 94 and e.Y from 34, and Hand when
            ' both are below 7.
            If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                Me.Cursor = System.Windows.Forms.Cursors.SizeNWSE
            Else
                If e.Y < 7 And e.X < 7 Then
                    Me.Cursor = System.Windows.Forms.Cursors.Hand
                Else
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
        Else
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Presses act only in editing mode. A left press in the bottom-right zone starts a drag with
    ''' True, one in the top-left zone with False, and a press elsewhere starts nothing. The zones
    ''' use the same 7-pixel tests as MouseMove, so the cursor shown predicts the action.
    ''' </summary>
    Public Sub NTSPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then
            Exit Sub
        End If
        If frmBase.bInEditingForm = False Then Exit Sub
        If Not ((Control.ModifierKeys And Keys.Control) = Keys.Control) AndAlso Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                    frmBase.StartDragDrop(Me, True)
                Else
                    If e.Y < 7 And e.X < 7 Then
                        frmBase.StartDragDrop(Me, False)
                    End If
                End If
            End If
        End If

        ' Ctrl without Shift or Alt hands the panel to GestControlProp. This cannot overlap the
        ' drag block above, which needs Ctrl up, and it leaves Ctrl+Shift to the Click handler.
        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) AndAlso Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) AndAlso Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            frmBase.GestControlProp(Me, Me.EXT, Nothing, Nothing)
        End If


    End Sub
    ''' <summary>
    ''' Ends any drag in progress with no target and zero coordinates; the form receives this on
    ''' every mouse-up in editing mode, whether or not a drag was started.
    ''' </summary>
    Public Sub NTSPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If frmBase Is Nothing Then
            Exit Sub
        End If
        If frmBase.bInEditingForm = False Then Exit Sub


        frmBase.StopDragDrop(Nothing, 0, 0)
    End Sub

    ''' <summary>
    ''' Acts only when the panel is hidden and the application's StyleVisComboList equals "-1". It
    ''' finds the focused control through NTSFindControlFocused and, if that control's full type
    ''' name contains NTSComboBox and it still holds focus, calls NascontiLista on it. Any
    ''' exception, including a failed cast, is swallowed, so the visibility change always completes.
    ''' </summary>
    Public Sub NTSPanel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrFocus As System.Windows.Forms.Control
        Try
            If Not Visible Then
                If Not (frmBase Is Nothing) Then
                    If (frmBase.oApp.StyleVisComboList = "-1") Then
                        ctrFocus = frmBase.NTSFindControlFocused(Me)
                        If Not (ctrFocus Is Nothing) Then
                            If ctrFocus.GetType.ToString.IndexOf("NTSComboBox") > -1 Then
                                If ctrFocus.ContainsFocus Then
                                    CType(ctrFocus, NTSComboBox).NascontiLista()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Resolves the form by walking the Parent chain to its root instead of using FindForm, and
    ''' requires that root to be a FRM__CHIL; the cast throws otherwise. DragEventArgs X and Y are
    ''' screen coordinates and are passed on unchanged.
    ''' </summary>
    Private Sub NTSPanel_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim frmCorrente As Control
        frmCorrente = Me
        While Not (frmCorrente.Parent Is Nothing)
            frmCorrente = frmCorrente.Parent
        End While

        CType(frmCorrente, FRM__CHIL).StopDragDrop(Me, e.X, e.Y)
    End Sub
    ''' <summary>
    ''' Sets the base visibility. When CLN__STD.IsBis is true it also raises VisibleChanged
    ''' explicitly, so handlers run even when the value did not change, and on a real change they
    ''' can run twice.
    ''' </summary>
    Public Overloads Property Visible() As Boolean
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
    ''' Detaches exactly the handlers the constructor attached; the Handles-based ControlAdded,
    ''' ControlRemoved and Scroll handlers are wired by the language and are not in this list.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Click, AddressOf NTSPanel_Click
            RemoveHandler MyBase.DragDrop, AddressOf NTSPanel_DragDrop
            RemoveHandler MyBase.DragEnter, AddressOf NTSPanel_DragEnter
            RemoveHandler MyBase.MouseDown, AddressOf NTSPanel_MouseDown
            RemoveHandler MyBase.MouseUp, AddressOf NTSPanel_MouseUp
            RemoveHandler MyBase.MouseMove, AddressOf NTSPanel_MouseMove
            RemoveHandler MyBase.MouseEnter, AddressOf NTSPanel_MouseEnter
            RemoveHandler MyBase.MouseLeave, AddressOf NTSPanel_MouseLeave
            RemoveHandler MyBase.Paint, AddressOf NTSPanel_Paint
            RemoveHandler MyBase.VisibleChanged, AddressOf NTSPanel_VisibleChanged
            RemoveHandler MyBase.ParentChanged, AddressOf NTSPanel_ParentChanged
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Tries the managed Focus first; only on the IsBis path and while visible does it then call
    ''' the Win32 SetFocus on the panel's handle, twice.
    ''' </summary>
    Public Overloads Sub Focus()
        MyBase.Focus()
        If CLN__STD.IsBis() And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the cached form when the panel is reparented, so a panel moved to another
    ''' container uses that container's form.
    ''' </summary>
    Private Sub NTSPanel_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        frmBase = Me.FindForm
    End Sub

    ''' <summary>
    ''' Forwards child additions to the owning FRM__CHIL and is skipped while the panel is not on a
    ''' form; DirectCast throws if the form is of another type.
    ''' </summary>
    Private Sub NTSPanel_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlAdded

        If Me.FindForm Is Nothing Then
            Exit Sub
        End If

        DirectCast(Me.FindForm, FRM__CHIL).IS_ControlAdded(e.Control)
    End Sub

    ''' <summary>
    ''' Same rule for removals, with the panel itself passed as the sender.
    ''' </summary>
    Private Sub NTSPanel_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlRemoved
        If Me.FindForm Is Nothing Then

            Exit Sub
        End If
        DirectCast(Me.FindForm, FRM__CHIL).IS_ControlRemoved(e.Control, sender)
    End Sub

    ''' <summary>
    ''' Because this property shadows rather than overrides, code holding the control as NTSPanel
    ''' gets this setter and its event, while code holding it as the base type sets the image
    ''' without raising it.
    ''' </summary>
    Public Shadows Property BackgroundImage() As Image
        Get
            Return MyBase.BackgroundImage
        End Get
        Set(ByVal Value As Image)
            MyBase.BackgroundImage = Value
            RaiseEvent BackgroundImageChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Reads divide the base pixel height by CLN__STD.dMoltiplicatoreInterfaccia and writes
    ''' multiply by it, both rounded by Convert.ToInt32, which rounds halves to even. With a
    ''' multiplier of 1.25, setting 101 stores 126 pixels (126.25 rounded) and reading gives 101
    ''' (100.8 rounded). A zero multiplier makes the getter throw DivideByZeroException. Width, Top
    ''' and Left follow the same rule.
    ''' </summary>
    Public Overloads Property Height() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Height) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Overloads Property Width() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Width) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    ''' <summary>
    ''' Built from the scaled Width and Height, so each component is scaled once in each direction;
    ''' setting Size writes width before height.
    ''' </summary>
    Public Overloads Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property
    Public Overloads Property Top() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Top) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Overloads Property Left() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Left) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    ''' <summary>
    ''' Same as Size, through the scaled Left and Top.
    ''' </summary>
    Public Overloads Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal Value As Point)
            Left = Value.X
            Top = Value.Y
        End Set
    End Property

    ''' <summary>
    ''' Hides the owning form's frmPopup and frmAuto, where they exist, whenever the panel scrolls.
    ''' Each FindForm call is a fresh lookup, and DirectCast needs the form to be a FRM__CHIL.
    ''' </summary>
    Private Sub NTSPanel_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles MyBase.Scroll
        If Me.FindForm Is Nothing Then
            Exit Sub
        End If

        If Not DirectCast(Me.FindForm, FRM__CHIL).frmPopup Is Nothing Then
            DirectCast(Me.FindForm, FRM__CHIL).frmPopup.Hide()
        End If
        If Not DirectCast(Me.FindForm, FRM__CHIL).frmAuto Is Nothing Then
            DirectCast(Me.FindForm, FRM__CHIL).frmAuto.Hide()
        End If

    End Sub
End Class
''' <summary>
''' Picture-editor counterpart of NTSPanel with the same corner zones, key combinations and scaled
''' geometry, plus an optional right-click popup menu built from an NTSBarSubItem.
''' </summary>
Public Class NTSPictureBox
    Inherits DevExpress.XtraEditors.PictureEdit

    Public EXT As Boolean
    Public NO_SBC_TABLET As Boolean
    Private bFirstPaint As Boolean
    ''' <summary>
    ''' The sub-item supplied through NTSContextMenu; mnuPopup is the popup built from it and shown
    ''' on a right press.
    ''' </summary>
    Private mnuContext As NTSBarSubItem
    Private mnuPopup As NTSPopupMenu
    'Useful function when we need to get the focus by code
    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr
    ''' <summary>
    ''' Stretch fills the control with the image, and ShowMenu False turns off the editor's built-in
    ''' menu, so a right press shows only mnuPopup.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        EXT = False
        NO_SBC_TABLET = False
        bFirstPaint = True
        Me.AllowDrop = True
        AddHandler MyBase.Click, AddressOf NTSPicture_Click
        AddHandler MyBase.DragDrop, AddressOf NTSPictureBox_DragDrop
        AddHandler MyBase.DragEnter, AddressOf NTSPictureBox_DragEnter
        AddHandler MyBase.MouseDown, AddressOf NTSPictureBox_MouseDown
        AddHandler MyBase.MouseUp, AddressOf NTSPictureBox_MouseUp
        AddHandler MyBase.MouseMove, AddressOf NTSPictureBox_MouseMove
        AddHandler MyBase.MouseEnter, AddressOf NTSPictureBox_MouseEnter
        AddHandler MyBase.MouseLeave, AddressOf NTSPictureBox_MouseLeave
        Me.BackColor = Color.Transparent
        Me.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch
        Me.Properties.ShowMenu = False
        Me.Image = Nothing
    End Sub

    ''' <summary>
    ''' Each assignment disposes the previous popup, detaching its Manager first, then builds a new
    ''' NTSPopupMenu on the sub-item's Manager. Assigning Nothing leaves no popup, and assigning the
    ''' same item again rebuilds it.
    ''' </summary>
    Public Property NTSContextMenu() As NTSBarSubItem
        Get
            Return mnuContext
        End Get
        Set(ByVal Value As NTSBarSubItem)
            If Not mnuPopup Is Nothing Then
                mnuPopup.Manager = Nothing
                mnuPopup.Dispose()
                mnuPopup = Nothing
            End If
            If Not Value Is Nothing Then
                mnuPopup = New NTSPopupMenu
                mnuPopup.Manager = Value.Manager
                mnuPopup.NTSSubMenuItem = Value
            End If
            mnuContext = Value
        End Set
    End Property

    Public ReadOnly Property Focused() As Boolean
        Get
            Return MyBase.ContainsFocus
        End Get
    End Property

    ''' <summary>
    ''' Unlike NTSPanel, looks up the form through FindForm on every event instead of caching it.
    ''' </summary>
    Public Sub NTSPictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If FindForm() Is Nothing Then
            Exit Sub
        End If
        If CType(FindForm(), FRM__CHIL).bInEditingForm Then
            Me.BackColor = Color.Violet
        End If
    End Sub
    Public Sub NTSPictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If FindForm() Is Nothing Then
            Exit Sub
        End If
        If CType(FindForm(), FRM__CHIL).bInEditingForm Then
            Me.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Control)
        End If

    End Sub
    ''' <summary>
    ''' Same cursor rules as the panel, with corner tests on unscaled pixels; the form is fetched
    ''' once into frmLoc for this call.
    ''' </summary>
    Public Sub NTSPictureBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim frmLoc As Form = FindForm()
        If frmLoc Is Nothing Then
            Exit Sub
        End If
        If CType(frmLoc, FRM__CHIL).bInEditingForm = False Then Exit Sub
        CType(frmLoc, FRM__CHIL).ResizeControlDragDrop()

        If Not ((Control.ModifierKeys And Keys.Control) = Keys.Control) And Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                Me.Cursor = System.Windows.Forms.Cursors.SizeNWSE
            Else
                If e.Y < 7 And e.X < 7 Then
                    Me.Cursor = System.Windows.Forms.Cursors.Hand
                Else
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
        Else
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' A corner press returns right after starting the drag, so it never reaches the Ctrl or popup
    ''' handling below.
    ''' </summary>
    Public Sub NTSPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If Not ((Control.ModifierKeys And Keys.Control) = Keys.Control) And Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                    CType(FindForm(), FRM__CHIL).StartDragDrop(Me, True)
                    Return
                Else
                    If e.Y < 7 And e.X < 7 Then
                        CType(FindForm(), FRM__CHIL).StartDragDrop(Me, False)
                        Return
                    End If
                End If
            End If
        End If

        ' Ctrl without Shift or Alt goes to GestControlProp; otherwise a right press opens
        ' mnuPopup at the current screen cursor position, if a menu was set. Ctrl takes precedence
        ' over the popup.
        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) And Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) And Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            CType(FindForm(), FRM__CHIL).GestControlProp(Me, EXT, Nothing, Nothing)
        ElseIf (Not mnuPopup Is Nothing) AndAlso e.Button = MouseButtons.Right Then
            mnuPopup.ShowPopup(New System.Drawing.Point(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y))
        End If

    End Sub
    ''' <summary>
    ''' Ends any drag on every mouse-up while on a form, with no target and zero coordinates.
    ''' </summary>
    Public Sub NTSPictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If FindForm() Is Nothing Then
            Exit Sub
        End If
        CType(FindForm(), FRM__CHIL).StopDragDrop(Nothing, 0, 0)
    End Sub

    ''' <summary>
    ''' Same Ctrl+Shift without Alt rule as the panel's click handler.
    ''' </summary>
    Private Sub NTSPicture_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) And ((Control.ModifierKeys And Keys.Control) = Keys.Control) And ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) Then
            CType(FindForm(), FRM__CHIL).GestConfig(Me)
        End If
    End Sub
    Private Sub NTSPictureBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        e.Effect = DragDropEffects.All
    End Sub
    ''' <summary>
    ''' Same root-of-Parent lookup and screen-coordinate pass-through as the panel's drop handler.
    ''' </summary>
    Private Sub NTSPictureBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim frmCorrente As Control
        frmCorrente = Me
        While Not (frmCorrente.Parent Is Nothing)
            frmCorrente = frmCorrente.Parent
        End While
        CType(frmCorrente, FRM__CHIL).StopDragDrop(Me, e.X, e.Y)
    End Sub
    ''' <summary>
    ''' Disposes the current Image and both menus before the base dispose. A sub-item passed to
    ''' NTSContextMenu is therefore disposed along with this control, and the popup's Manager is
    ''' detached before disposal as in the setter.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Image Is Nothing) Then
                Image.Dispose()
            End If
            Image = Nothing

            RemoveHandler Click, AddressOf NTSPicture_Click
            RemoveHandler MyBase.DragDrop, AddressOf NTSPictureBox_DragDrop
            RemoveHandler MyBase.DragEnter, AddressOf NTSPictureBox_DragEnter
            RemoveHandler MyBase.MouseDown, AddressOf NTSPictureBox_MouseDown
            RemoveHandler MyBase.MouseUp, AddressOf NTSPictureBox_MouseUp
            RemoveHandler MyBase.MouseMove, AddressOf NTSPictureBox_MouseMove
            RemoveHandler MyBase.MouseEnter, AddressOf NTSPictureBox_MouseEnter
            RemoveHandler MyBase.MouseLeave, AddressOf NTSPictureBox_MouseLeave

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
    ''' Same IsBis rule as the panel: VisibleChanged is raised again after every assignment.
    ''' </summary>
    Public Overloads Property Visible() As Boolean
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
    ''' Raises Click in code with Nothing as the event arguments, so handlers, including the
    ''' Ctrl+Shift test in NTSPicture_Click, run as for a real click; any exception they throw is
    ''' swallowed.
    ''' </summary>
    Public Sub IS_NTSClick()
        Try
            OnClick(Nothing)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same focus sequence as the panel: managed Focus, then on the IsBis path and while visible
    ''' two Win32 SetFocus calls.
    ''' </summary>
    Public Overloads Sub Focus()
        MyBase.Focus()
        If CLN__STD.IsBis() And Me.Visible Then
            SetFocus(MyBase.Handle)
            SetFocus(MyBase.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Same scaling rule as NTSPanel.Height, and Size and Location below compose the scaled parts
    ''' in the same way.
    ''' </summary>
    Public Overloads Property Height() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Height) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Overloads Property Width() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Width) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Overloads Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property
    Public Overloads Property Top() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Top) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Overloads Property Left() As Integer
        Get
            Return Convert.ToInt32(New Decimal(MyBase.Left) / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = Convert.ToInt32(New Decimal(Value) * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Overloads Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal Value As Point)
            Left = Value.X
            Top = Value.Y
        End Set
    End Property
End Class
