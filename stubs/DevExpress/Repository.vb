' Stand-in for DevExpress WinForms 6.2 (XtraEditors.Repository): the settings and events of an editor, used by a
' standalone editor and copied into the editors created from it (a grid column's in-place editors).
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' An editor's settings. The editor that uses it raises its events (sender = the editor), so
    ''' handlers added here see the standalone editor or the grid's active editor alike.
    ''' </summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private _name As String = ""
        Private ReadOnly _displayFormat As New FormatInfo()
        ''' <summary>
        ''' BeginInit and BeginUpdate share this one counter here, so IsLoading also reads True
        ''' between BeginUpdate and EndUpdate; in DevExpress the update lock is counted apart from
        ''' loading, and IsLoading reflects initialization only.
        ''' </summary>
        Private _initCount As Integer

        Public Event EditValueChanging As ChangingEventHandler
        Public Event Validating As CancelEventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseMove As MouseEventHandler
        Public Event Click As EventHandler
        Public Event DoubleClick As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler
        Public Event Enter As EventHandler

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Property AutoHeight As Boolean = True
        Public Property NullText As String = ""
        Public Property [ReadOnly] As Boolean
        Public Property Enabled As Boolean = True
        Public Property ContextMenu As ContextMenu
        Public Property ContextMenuStrip As ContextMenuStrip
        Public Property BorderStyle As BorderStyles = BorderStyles.Default

        Public ReadOnly Property Appearance As New AppearanceObject()

        Public ReadOnly Property AppearanceDisabled As New AppearanceObject()

        Public ReadOnly Property AppearanceFocused As New AppearanceObject()

        Public ReadOnly Property DisplayFormat As FormatInfo
            Get
                Return _displayFormat
            End Get
        End Property

        Public ReadOnly Property EditFormat As New FormatInfo()

        Public ReadOnly Property IsLoading As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
        End Sub

        Public Sub BeginUpdate()
            _initCount += 1
        End Sub

        Public Sub EndUpdate()
            ' EndUpdate only lowers the count here. In DevExpress, EndUpdate also applies the
            ' batched changes once the count reaches zero, refreshing the editors that use the
            ' item.
            If _initCount > 0 Then _initCount -= 1
        End Sub

        ''' <summary>Ends an update begun with BeginUpdate without applying anything.</summary>
        Public Sub CancelUpdate()
            If _initCount > 0 Then _initCount -= 1
        End Sub

        ''' <summary>The text the item shows for a value (DisplayFormat).</summary>
        Public Overridable Function GetDisplayText(ByVal editValue As Object) As String
            If editValue Is Nothing OrElse TypeOf editValue Is DBNull Then Return NullText
            Return _displayFormat.GetDisplayText(editValue)
        End Function

        ''' <summary>
        ''' A new editor of this item's kind whose Properties are a copy of this item: its own settings (so an
        ''' in-place editor may change them for itself), sharing this item's collections, appearances and event
        ''' handlers, which it raises with itself as sender.
        ''' </summary>
        Public Function CreateEditor() As BaseEdit
            Dim ed As BaseEdit = CreateEditorCore()
            ed.UseProperties(CType(MemberwiseClone(), RepositoryItem))
            Return ed
        End Function

        Protected Overridable Function CreateEditorCore() As BaseEdit
            Return New TextEdit()
        End Function

        Friend Function RaiseEditValueChanging(ByVal sender As Object, ByVal e As ChangingEventArgs) As Boolean
            RaiseEvent EditValueChanging(sender, e)
            Return Not e.Cancel
        End Function

        Friend Sub RaiseValidating(ByVal sender As Object, ByVal e As CancelEventArgs)
            RaiseEvent Validating(sender, e)
        End Sub

        Friend Sub RaiseMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            RaiseEvent MouseDown(sender, e)
        End Sub

        Friend Sub RaiseMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            RaiseEvent MouseMove(sender, e)
        End Sub

        Friend Sub RaiseClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub

        Friend Sub RaiseDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent DoubleClick(sender, e)
        End Sub

        Friend Sub RaiseKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(sender, e)
        End Sub

        Friend Sub RaiseKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            RaiseEvent KeyPress(sender, e)
        End Sub

        Friend Sub RaiseEnter(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Enter(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Public Property MaxLength As Integer
        Public Property PasswordChar As Char = ControlChars.NullChar

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New TextEdit()
        End Function
    End Class

    ''' <summary>A text editor with buttons; a new one has one default button.</summary>
    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Private ReadOnly _buttons As New EditorButtonCollection()

        Public Event ButtonClick As ButtonPressedEventHandler

        Public Sub New()
            _buttons.Add(New EditorButton())
        End Sub

        Public ReadOnly Property Buttons As EditorButtonCollection
            Get
                Return _buttons
            End Get
        End Property

        Public Property TextEditStyle As TextEditStyles = TextEditStyles.Standard

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New ButtonEdit()
        End Function

        Friend Sub RaiseButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit

        Public Property ScrollBars As ScrollBars = ScrollBars.Vertical
        Public Property WordWrap As Boolean = True

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New MemoEdit()
        End Function
    End Class

    ''' <summary>Settings of the editors with a drop-down (combo box, date, look-up).</summary>
    Public Class RepositoryItemPopupBase
        Inherits RepositoryItemButtonEdit

        Public Event QueryPopUp As CancelEventHandler

        Public Sub New()
            Buttons(0).Kind = ButtonPredefines.Combo
        End Sub

        Public ReadOnly Property AppearanceDropDown As New AppearanceObject()

        Public Property ShowDropDown As ShowDropDown = ShowDropDown.SingleClick
        Public Property DropDownRows As Integer = 7

        Friend Function RaiseQueryPopUp(ByVal sender As Object) As Boolean
            Dim e As New CancelEventArgs()
            RaiseEvent QueryPopUp(sender, e)
            Return Not e.Cancel
        End Function
    End Class

    ''' <summary>The items of a combo box editor.</summary>
    Public Class ComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)

        Public Sub AddRange(ByVal items As Object())
            For Each o As Object In items
                Add(o)
            Next
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemPopupBase

        Public ReadOnly Property Items As New ComboBoxItemCollection()

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New ComboBoxEdit()
        End Function
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemPopupBase

        Public ReadOnly Property AppearanceDropDownHeader As New AppearanceObject()

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New DateEdit()
        End Function
    End Class

    ''' <summary>A look-up: the value is a ValueMember of a DataSource row, the text its DisplayMember.</summary>
    Public Class RepositoryItemLookUpEditBase
        Inherits RepositoryItemPopupBase

        Public Property DataSource As Object
        Public Property DisplayMember As String = ""
        Public Property ValueMember As String = ""

        ''' <summary>The rows of DataSource as a list (a DataTable gives its default view).</summary>
        Friend Function GetList() As IList
            If TypeOf DataSource Is IListSource Then Return CType(DataSource, IListSource).GetList()
            Return TryCast(DataSource, IList)
        End Function

        Friend Shared Function GetField(ByVal row As Object, ByVal field As String) As Object
            If row Is Nothing Then Return Nothing
            If field = "" Then Return row
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(row).Find(field, True)
            If pd Is Nothing Then Return Nothing
            Return pd.GetValue(row)
        End Function

        ''' <summary>The index of the row whose ValueMember equals the value, or -1.</summary>
        Friend Function GetIndexByKeyValue(ByVal keyValue As Object) As Integer
            Dim lst As IList = GetList()
            If lst Is Nothing OrElse keyValue Is Nothing Then Return -1
            For i As Integer = 0 To lst.Count - 1
                Dim v As Object = GetField(lst(i), ValueMember)
                If Object.Equals(v, keyValue) OrElse (v IsNot Nothing AndAlso v.ToString() = keyValue.ToString()) Then Return i
            Next
            Return -1
        End Function

        Public Overrides Function GetDisplayText(ByVal editValue As Object) As String
            Dim lst As IList = GetList()
            Dim i As Integer = GetIndexByKeyValue(editValue)
            If i < 0 Then Return MyBase.GetDisplayText(editValue)
            Dim t As Object = GetField(lst(i), DisplayMember)
            If t Is Nothing OrElse TypeOf t Is DBNull Then Return ""
            Return t.ToString()
        End Function
    End Class

    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemLookUpEditBase

        Public ReadOnly Property Columns As New LookUpColumnInfoCollection()

        Public Property ShowHeader As Boolean = True
        Public Property ShowFooter As Boolean = True
        Public Property DropDownItemHeight As Integer

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New LookUpEdit()
        End Function
    End Class

    ''' <summary>A check box: EditValue is ValueChecked or ValueUnchecked.</summary>
    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Public Property CheckStyle As CheckStyles = CheckStyles.Standard
        Public Property Caption As String = "Check"
        Public Property ValueChecked As Object = True
        Public Property ValueUnchecked As Object = False
        Public Property PictureChecked As Image
        Public Property PictureUnchecked As Image

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New CheckEdit()
        End Function
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Public Property SizeMode As PictureSizeMode = PictureSizeMode.Clip
        Public Property ShowMenu As Boolean = True

        Protected Overrides Function CreateEditorCore() As BaseEdit
            Return New PictureEdit()
        End Function
    End Class

End Namespace
