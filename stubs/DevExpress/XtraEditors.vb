' Stand-in for DevExpress WinForms 6.2 (XtraEditors): the editors and containers, built on System.Windows.Forms
' controls; each keeps the value and text the code reads and raises its events when they change.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Class XtraForm
        Inherits Form

        Private ReadOnly _appearance As New AppearanceObject()
        Private ReadOnly _lookAndFeel As New UserLookAndFeel()

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property
    End Class

    Public Class XtraUserControl
        Inherits UserControl
    End Class

    ''' <summary>
    ''' Base of the editors: holds EditValue and the Properties (a RepositoryItem), and raises the
    ''' item's events with itself as sender (key events reach the item before the editor's own handlers).
    ''' </summary>
    Public Class BaseEdit
        Inherits Control

        Private _properties As RepositoryItem
        Private _sharedProperties As Boolean
        Private _editValue As Object
        Private _oldEditValue As Object
        Private _borderStyle As BorderStyles = BorderStyles.Default
        Private ReadOnly _lookAndFeel As New UserLookAndFeel()

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            _properties = CreateRepositoryItem()
            SetStyle(ControlStyles.Selectable Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Protected Overridable Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItem()
        End Function

        Public ReadOnly Property Properties As RepositoryItem
            Get
                Return _properties
            End Get
        End Property

        ''' <summary>Makes the editor use a copy of a repository item (RepositoryItem.CreateEditor); the copy is never disposed.</summary>
        Friend Sub UseProperties(ByVal item As RepositoryItem)
            If Not _sharedProperties AndAlso _properties IsNot Nothing Then _properties.Dispose()
            _properties = item
            _sharedProperties = True
        End Sub

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        ''' <summary>
        ''' The border style is only stored here. BaseEdit has no paint code, so this value changes
        ''' nothing on screen. DevExpress draws the editor's border according to this style.
        ''' </summary>
        Public Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As BorderStyles)
                _borderStyle = value
            End Set
        End Property

        Public Overridable Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(ByVal value As Object)
                If Object.Equals(value, _editValue) Then Return
                Dim e As New ChangingEventArgs(_editValue, value)
                _properties.RaiseEditValueChanging(Me, e)
                If e.Cancel Then
                    OnEditValueRejected()
                    Return
                End If
                _oldEditValue = _editValue
                _editValue = e.NewValue
                OnEditValueChanged()
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The value the editor held before the last change.</summary>
        Public ReadOnly Property OldEditValue As Object
            Get
                Return _oldEditValue
            End Get
        End Property

        ''' <summary>Sets the value without events (initial values).</summary>
        Protected Sub SetEditValueCore(ByVal value As Object)
            _editValue = value
        End Sub

        ''' <summary>Gives an in-place editor its starting value, without events.</summary>
        Friend Sub InitEditValue(ByVal value As Object)
            _editValue = value
            _oldEditValue = value
            UpdateDisplay()
        End Sub

        ''' <summary>Brings what the editor shows in line with its value.</summary>
        Protected Overridable Sub UpdateDisplay()
        End Sub

        ''' <summary>Called after EditValue has changed, before EditValueChanged is raised.</summary>
        Protected Overridable Sub OnEditValueChanged()
        End Sub

        ''' <summary>Called when a change of EditValue was cancelled.</summary>
        Protected Overridable Sub OnEditValueRejected()
        End Sub

        ''' <summary>Selects the editor's whole text (editors without text do nothing).</summary>
        Public Overridable Sub SelectAll()
        End Sub

        Public ReadOnly Property IsEditorActive As Boolean
            Get
                Return ContainsFocus
            End Get
        End Property

        ''' <summary>The text the editor shows for its value.</summary>
        Public Overridable ReadOnly Property DisplayText As String
            Get
                If _editValue Is Nothing OrElse TypeOf _editValue Is DBNull Then Return ""
                If TypeOf _editValue Is String Then Return CStr(_editValue)
                Return _properties.GetDisplayText(_editValue)
            End Get
        End Property

        ''' <summary>Handles a key as if it had been pressed in the editor: KeyDown, then KeyPress for a character key.</summary>
        Public Sub SendKey(ByVal e As KeyEventArgs)
            OnKeyDown(e)
            If e.Handled OrElse e.SuppressKeyPress Then Return
            Dim ch As Char = ControlChars.NullChar
            Select Case e.KeyCode
                Case Keys.Enter : ch = ControlChars.Cr
                Case Keys.Escape : ch = ChrW(27)
                Case Keys.Back : ch = ControlChars.Back
                Case Keys.Tab : ch = ControlChars.Tab
            End Select
            If ch <> ControlChars.NullChar Then OnKeyPress(New KeyPressEventArgs(ch))
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If _properties IsNot Nothing Then _properties.RaiseKeyDown(Me, e)
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If _properties IsNot Nothing Then _properties.RaiseKeyPress(Me, e)
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If _properties IsNot Nothing Then _properties.RaiseMouseDown(Me, e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _properties IsNot Nothing Then _properties.RaiseMouseMove(Me, e)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            If _properties IsNot Nothing Then _properties.RaiseClick(Me, e)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            If _properties IsNot Nothing Then _properties.RaiseDoubleClick(Me, e)
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)
            If _properties IsNot Nothing Then _properties.RaiseEnter(Me, e)
        End Sub

        Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
            MyBase.OnValidating(e)
            If _properties IsNot Nothing AndAlso Not e.Cancel Then _properties.RaiseValidating(Me, e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not _sharedProperties AndAlso _properties IsNot Nothing Then _properties.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The text box inside a text editor.</summary>
    Public Class TextBoxMaskBox
        Inherits TextBox

        Public Function MaskBoxSelectionStart() As Integer
            Return SelectionStart
        End Function

        Public Function MaskBoxSelectionLength() As Integer
            Return SelectionLength
        End Function
    End Class

    ''' <summary>A text editor: its text lives in an inner TextBoxMaskBox; Text and EditValue follow each other.</summary>
    Public Class TextEdit
        Inherits BaseEdit

        Private _maskBox As TextBoxMaskBox
        Private _settingText As Boolean

        Public Sub New()
            _maskBox = New TextBoxMaskBox()
            _maskBox.BorderStyle = System.Windows.Forms.BorderStyle.None
            _maskBox.Dock = DockStyle.Fill
            _maskBox.TabStop = False
            Controls.Add(_maskBox)
            AddHandler _maskBox.TextChanged, AddressOf MaskBox_TextChanged
            AddHandler _maskBox.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler _maskBox.KeyPress, Sub(s, e) OnKeyPress(e)
            AddHandler _maskBox.MouseDown, Sub(s, e) OnMouseDown(e)
            AddHandler _maskBox.MouseMove, Sub(s, e) OnMouseMove(e)
            AddHandler _maskBox.Click, Sub(s, e) OnClick(e)
            AddHandler _maskBox.DoubleClick, Sub(s, e) OnDoubleClick(e)
        End Sub

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemTextEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemTextEdit)
            End Get
        End Property

        Friend ReadOnly Property MaskBox As TextBoxMaskBox
            Get
                Return _maskBox
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                If _maskBox Is Nothing Then Return ""
                Return _maskBox.Text
            End Get
            Set(ByVal value As String)
                EditValue = value
                If EditValue Is Nothing OrElse TypeOf EditValue Is String Then SetMaskText(DisplayText)
            End Set
        End Property

        Private Sub SetMaskText(ByVal s As String)
            If _maskBox.Text = s Then Return
            _settingText = True
            Try
                _maskBox.Text = s
            Finally
                _settingText = False
            End Try
        End Sub

        Private Sub MaskBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not _settingText Then EditValue = _maskBox.Text
            OnTextChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub UpdateDisplay()
            SetMaskText(DisplayText)
        End Sub

        Protected Overrides Sub OnEditValueChanged()
            UpdateDisplay()
        End Sub

        Protected Overrides Sub OnEditValueRejected()
            UpdateDisplay()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If _maskBox.CanFocus Then _maskBox.Focus()
        End Sub

        Public Property SelectionStart As Integer
            Get
                Return _maskBox.SelectionStart
            End Get
            Set(ByVal value As Integer)
                _maskBox.SelectionStart = value
            End Set
        End Property

        Public Property SelectionLength As Integer
            Get
                Return _maskBox.SelectionLength
            End Get
            Set(ByVal value As Integer)
                _maskBox.SelectionLength = value
            End Set
        End Property

        Public Property SelectedText As String
            Get
                Return _maskBox.SelectedText
            End Get
            Set(ByVal value As String)
                _maskBox.SelectedText = value
            End Set
        End Property

        Public Overrides Sub SelectAll()
            _maskBox.SelectAll()
        End Sub

    End Class

    ''' <summary>A text editor with buttons (Properties.Buttons); a button press raises Properties.ButtonClick.</summary>
    Public Class ButtonEdit
        Inherits TextEdit

        ''' <summary>
        ''' ButtonEdit adds no drawing or mouse handling for Properties.Buttons. On screen it
        ''' behaves as a plain TextEdit. DevExpress shows the buttons beside the text and raises
        ''' ButtonClick when one is pressed.
        ''' </summary>
        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemButtonEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            MaskBox.Multiline = True
            MaskBox.AcceptsReturn = True
        End Sub

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemMemoEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemMemoEdit)
            End Get
        End Property
    End Class

    ''' <summary>A button editor with a drop-down: ShowPopup opens it (QueryPopUp may refuse, then Popup).</summary>
    Public Class PopupBaseEdit
        Inherits ButtonEdit

        Public Event Popup As EventHandler
        ''' <summary>
        ''' Nothing in this stub raises Closed, because no drop-down is ever opened or closed.
        ''' DevExpress raises it each time the popup window closes.
        ''' </summary>
        Public Event Closed As ClosedEventHandler

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemPopupBase()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemPopupBase
            Get
                Return CType(MyBase.Properties, RepositoryItemPopupBase)
            End Get
        End Property

        ''' <summary>
        ''' No window opens here. The call only asks QueryPopUp and, if that allows it, raises
        ''' Popup. DevExpress opens the drop-down window as well, and later raises Closed when it
        ''' shuts.
        ''' </summary>
        Public Sub ShowPopup()
            If Not Properties.RaiseQueryPopUp(Me) Then Return
            RaiseEvent Popup(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The list shown in a combo box's drop-down.</summary>
    Public Class PopupListBox
        Public Property Font As Font = Control.DefaultFont
        Public Property ItemHeight As Integer = 16
        Public Property DataSource As Object
    End Class

    ''' <summary>A combo box's drop-down window (its size and list).</summary>
    Public Class PopupListBoxForm

        Public Property Height As Integer
        Public Property Width As Integer

        Public ReadOnly Property ListBox As New PopupListBox()
    End Class

    ''' <summary>A combo box: EditValue is one of Properties.Items (or any text).</summary>
    Public Class ComboBoxEdit
        Inherits PopupBaseEdit

        Private _lastIndex As Integer = -1
        Private _popupForm As PopupListBoxForm

        Public Event SelectedIndexChanged As EventHandler
        Public Event SelectedValueChanged As EventHandler

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemComboBox()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return CType(MyBase.Properties, RepositoryItemComboBox)
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                If EditValue Is Nothing Then Return -1
                Return Properties.Items.IndexOf(EditValue)
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= Properties.Items.Count Then
                    EditValue = Nothing
                Else
                    EditValue = Properties.Items(value)
                End If
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Dim i As Integer = SelectedIndex
                If i < 0 Then Return Nothing
                Return Properties.Items(i)
            End Get
            Set(ByVal value As Object)
                SelectedIndex = Properties.Items.IndexOf(value)
            End Set
        End Property

        Public ReadOnly Property PopupForm As PopupListBoxForm
            Get
                If _popupForm Is Nothing Then
                    _popupForm = New PopupListBoxForm()
                    _popupForm.ListBox.DataSource = Properties.Items
                    _popupForm.ListBox.Font = Font
                    _popupForm.Width = Width
                    _popupForm.Height = Math.Min(Properties.Items.Count, Properties.DropDownRows) * _popupForm.ListBox.ItemHeight + 5
                End If
                Return _popupForm
            End Get
        End Property

        Protected Overrides Sub OnEditValueChanged()
            ' The base updates the display, which remembers the new index: the old one is compared.
            Dim nLastIndex As Integer = _lastIndex
            MyBase.OnEditValueChanged()
            _lastIndex = nLastIndex
            CheckIndexChanged()
        End Sub

        Protected Overrides Sub UpdateDisplay()
            MyBase.UpdateDisplay()
            _lastIndex = SelectedIndex
        End Sub

        Private Sub CheckIndexChanged()
            Dim i As Integer = SelectedIndex
            If i = _lastIndex Then Return
            _lastIndex = i
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A date editor: Text is parsed to a date held in EditValue / DateTime.</summary>
    Public Class DateEdit
        Inherits PopupBaseEdit

        Public Event DateTimeChanged As EventHandler

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemDateEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemDateEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemDateEdit)
            End Get
        End Property

        Public Property DateTime As Date
            Get
                If TypeOf EditValue Is Date Then Return CDate(EditValue)
                Return Date.MinValue
            End Get
            Set(ByVal value As Date)
                EditValue = value
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String Then
                    Dim d As Date
                    If Date.TryParse(CStr(value), d) Then value = d Else value = Nothing
                End If
                MyBase.EditValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayText As String
            Get
                If TypeOf EditValue Is Date Then
                    If Properties.DisplayFormat.FormatString <> "" Then Return Properties.GetDisplayText(EditValue)
                    Return CDate(EditValue).ToShortDateString()
                End If
                Return MyBase.DisplayText
            End Get
        End Property

        Protected Overrides Sub OnEditValueChanged()
            MyBase.OnEditValueChanged()
            RaiseEvent DateTimeChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A look-up editor: EditValue is the ValueMember of a DataSource row; Text is its DisplayMember.</summary>
    Public Class LookUpEdit
        Inherits PopupBaseEdit

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemLookUpEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemLookUpEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemLookUpEdit)
            End Get
        End Property

        Public Property ItemIndex As Integer
            Get
                Return Properties.GetIndexByKeyValue(EditValue)
            End Get
            Set(ByVal value As Integer)
                Dim lst As IList = Properties.GetList()
                If lst Is Nothing OrElse value < 0 OrElse value >= lst.Count Then
                    EditValue = Nothing
                Else
                    EditValue = RepositoryItemLookUpEditBase.GetField(lst(value), Properties.ValueMember)
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayText As String
            Get
                If EditValue Is Nothing OrElse TypeOf EditValue Is DBNull Then Return ""
                Return Properties.GetDisplayText(EditValue)
            End Get
        End Property
    End Class

    ''' <summary>A check box: Checked is EditValue = Properties.ValueChecked; Text is Properties.Caption.</summary>
    Public Class CheckEdit
        Inherits BaseEdit

        Private _lastChecked As Boolean

        Public Event CheckedChanged As EventHandler

        ''' <summary>
        ''' CheckEdit has no paint code, so no check mark or caption appears on screen. Checked and
        ''' Text change only values held in Properties. DevExpress draws the check box and its
        ''' caption and toggles Checked when the box is clicked.
        ''' </summary>
        Public Sub New()
            SetEditValueCore(Properties.ValueUnchecked)
        End Sub

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemCheckEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemCheckEdit)
            End Get
        End Property

        Private Shared Function SameValue(ByVal a As Object, ByVal b As Object) As Boolean
            If Object.Equals(a, b) Then Return True
            If a Is Nothing OrElse b Is Nothing Then Return False
            Return a.ToString() = b.ToString()
        End Function

        Public Property Checked As Boolean
            Get
                Return SameValue(EditValue, Properties.ValueChecked)
            End Get
            Set(ByVal value As Boolean)
                EditValue = If(value, Properties.ValueChecked, Properties.ValueUnchecked)
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                If Properties Is Nothing Then Return ""
                Return Properties.Caption
            End Get
            Set(ByVal value As String)
                If Properties.Caption = value Then Return
                Properties.Caption = value
                OnTextChanged(EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnEditValueChanged()
            MyBase.OnEditValueChanged()
            Dim c As Boolean = Checked
            If c <> _lastChecked Then
                _lastChecked = c
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Sub UpdateDisplay()
            _lastChecked = Checked
        End Sub
    End Class

    ''' <summary>A picture editor: EditValue is the Image.</summary>
    Public Class PictureEdit
        Inherits BaseEdit

        Protected Overrides Function CreateRepositoryItem() As RepositoryItem
            Return New RepositoryItemPictureEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemPictureEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemPictureEdit)
            End Get
        End Property

        Public Property Image As Image
            Get
                Return TryCast(EditValue, Image)
            End Get
            Set(ByVal value As Image)
                EditValue = value
            End Set
        End Property

        ''' <summary>
        ''' Invalidate only repaints the bare control. No paint code in this stub draws the Image
        ''' held in EditValue. DevExpress's PictureEdit shows the image.
        ''' </summary>
        Protected Overrides Sub OnEditValueChanged()
            MyBase.OnEditValueChanged()
            Invalidate()
        End Sub
    End Class

    ''' <summary>A progress bar (the code uses only its Control members).</summary>
    Public Class ProgressBarControl
        Inherits BaseEdit
    End Class

    Public Class ListBoxDrawItemEventArgs
        Inherits EventArgs

        Private ReadOnly _cache As Drawing.GraphicsCache
        Private ReadOnly _appearance As AppearanceObject
        Private ReadOnly _bounds As Rectangle
        Private ReadOnly _item As Object
        Private ReadOnly _index As Integer
        Private ReadOnly _state As DrawItemState

        Public Sub New(ByVal cache As Drawing.GraphicsCache, ByVal appearance As AppearanceObject, ByVal bounds As Rectangle, ByVal item As Object, ByVal index As Integer, ByVal state As DrawItemState)
            _cache = cache
            _appearance = appearance
            _bounds = bounds
            _item = item
            _index = index
            _state = state
        End Sub

        Public ReadOnly Property Cache As Drawing.GraphicsCache
            Get
                Return _cache
            End Get
        End Property

        Public ReadOnly Property Graphics As Graphics
            Get
                Return _cache.Graphics
            End Get
        End Property

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property Bounds As Rectangle
            Get
                Return _bounds
            End Get
        End Property

        Public ReadOnly Property Item As Object
            Get
                Return _item
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        Public ReadOnly Property State As DrawItemState
            Get
                Return _state
            End Get
        End Property

        Public Property Handled As Boolean
    End Class

    Public Delegate Sub ListBoxDrawItemEventHandler(ByVal sender As Object, ByVal e As ListBoxDrawItemEventArgs)

    ''' <summary>The items of a list box; BeginUpdate/EndUpdate suspend its drawing while it is filled.</summary>
    Public Class ListBoxItemCollection
        Inherits ListBox.ObjectCollection

        Private ReadOnly _owner As ListBox

        Public Sub New(ByVal owner As ListBox)
            MyBase.New(owner)
            _owner = owner
        End Sub

        Public Sub BeginUpdate()
            _owner.BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            _owner.EndUpdate()
        End Sub
    End Class

    ''' <summary>A list box (items, data source, selection) on the WinForms ListBox.</summary>
    Public Class ListBoxControl
        Inherits ListBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Protected Overrides Function CreateItemCollection() As ListBox.ObjectCollection
            Return New ListBoxItemCollection(Me)
        End Function

        Public Shadows ReadOnly Property Items As ListBoxItemCollection
            Get
                Return CType(MyBase.Items, ListBoxItemCollection)
            End Get
        End Property

        Private ReadOnly _appearance As New AppearanceObject()

        Public Shadows Event DrawItem As ListBoxDrawItemEventHandler

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property ItemCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>
        ''' Descending sets Sorted to True just as Ascending does. The items then sort ascending,
        ''' and the getter reads back Ascending. DevExpress's ListBoxControl sorts in reverse order
        ''' for Descending.
        ''' </summary>
        Public Property SortOrder As SortOrder
            Get
                Return If(Sorted, SortOrder.Ascending, SortOrder.None)
            End Get
            Set(ByVal value As SortOrder)
                Sorted = value <> SortOrder.None
            End Set
        End Property

        ''' <summary>
        ''' WinForms calls OnDrawItem only when DrawMode is OwnerDrawFixed or OwnerDrawVariable.
        ''' With the default Normal mode, DrawItem is never raised here. DevExpress's ListBoxControl
        ''' raises DrawItem for each visible item without any draw mode being set.
        ''' </summary>
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            If e.Index < 0 OrElse e.Index >= Items.Count Then Return
            Dim args As New ListBoxDrawItemEventArgs(New Drawing.GraphicsCache(e.Graphics), _appearance, e.Bounds, Items(e.Index), e.Index, e.State)
            RaiseEvent DrawItem(Me, args)
            If Not args.Handled Then MyBase.OnDrawItem(e)
        End Sub
    End Class

    ''' <summary>A push button with an appearance; the image and its alignment are kept for the client.</summary>
    Public Class SimpleButton
        Inherits Button

        Private ReadOnly _appearance As New AppearanceObject()
        Private ReadOnly _lookAndFeel As New UserLookAndFeel()

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        Public Overridable Shadows Property Image As Image
            Get
                Return MyBase.Image
            End Get
            Set(ByVal value As Image)
                MyBase.Image = value
            End Set
        End Property

        ''' <summary>
        ''' This alignment is only stored. It is never copied to the inherited Button.ImageAlign, so
        ''' the image stays where the WinForms button places it. DevExpress lays out the button's
        ''' image by this setting.
        ''' </summary>
        Public Property ImageAlignment As HorzAlignment = HorzAlignment.Default
    End Class

    ''' <summary>A panel with a border style, look and appearance.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _borderStyle As BorderStyles = BorderStyles.Default
        Private ReadOnly _appearance As New AppearanceObject()
        Private ReadOnly _lookAndFeel As New UserLookAndFeel()

        ''' <summary>
        ''' This shadows Panel.BorderStyle and only stores the value. The WinForms panel keeps its
        ''' own border setting, which is None by default. DevExpress's PanelControl paints its
        ''' border according to this style.
        ''' </summary>
        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As BorderStyles)
                _borderStyle = value
            End Set
        End Property

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
        End Sub
    End Class

    ''' <summary>A panel with a caption (Text).</summary>
    Public Class GroupControl
        Inherits PanelControl

        ''' <summary>
        ''' No caption is drawn, so AppearanceCaption and ShowCaption change nothing on screen. The
        ''' client area also stays the whole panel. DevExpress's GroupControl paints the caption bar
        ''' above its content when ShowCaption is True.
        ''' </summary>
        Public ReadOnly Property AppearanceCaption As New AppearanceObject()

        Public Property ShowCaption As Boolean = True
    End Class

End Namespace
