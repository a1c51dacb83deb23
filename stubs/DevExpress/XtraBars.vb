' Stand-in for DevExpress WinForms 6.2 (XtraBars): a bar manager keeps its bars, items and dock controls; a bar,
' sub-item or popup menu keeps the links to its items; clicking an item raises ItemClick on it and on its manager.
Imports System.ComponentModel
Imports DevExpress.XtraBars.Helpers.Docking

Namespace DevExpress.XtraBars

    Public Enum BarDockStyle
        None = 0
        Left = 1
        Top = 2
        Right = 3
        Bottom = 4
        Standalone = 5
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Private ReadOnly _item As BarItem
        Private ReadOnly _link As BarItemLink

        Public Sub New(ByVal item As BarItem, ByVal link As BarItemLink)
            _item = item
            _link = link
        End Sub

        Public ReadOnly Property Item As BarItem
            Get
                Return _item
            End Get
        End Property

        Public ReadOnly Property Link As BarItemLink
            Get
                Return _link
            End Get
        End Property
    End Class

    Public Delegate Sub ItemClickEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)

    Public Class LinkEventArgs
        Inherits EventArgs

        Private ReadOnly _link As BarItemLink

        Public Sub New(ByVal link As BarItemLink)
            _link = link
        End Sub

        Public ReadOnly Property Link As BarItemLink
            Get
                Return _link
            End Get
        End Property
    End Class

    Public Delegate Sub LinkEventHandler(ByVal sender As Object, ByVal e As LinkEventArgs)

    Public Class CreateToolbarEventArgs
        Inherits EventArgs

        Private ReadOnly _bar As Bar

        Public Sub New(ByVal bar As Bar)
            _bar = bar
        End Sub

        Public ReadOnly Property Bar As Bar
            Get
                Return _bar
            End Get
        End Property
    End Class

    Public Delegate Sub CreateToolbarEventHandler(ByVal sender As Object, ByVal e As CreateToolbarEventArgs)

    Public Class CreateCustomizationFormEventArgs
        Inherits EventArgs

        Public Property CustomizationForm As Customization.CustomizationForm
    End Class

    Public Delegate Sub CreateCustomizationFormEventHandler(ByVal sender As Object, ByVal e As CreateCustomizationFormEventArgs)

    Public Class BarShortcut
        Public Sub New()
        End Sub

        Public Sub New(ByVal key As Keys)
            Me.Key = key
        End Sub

        Public Property Key As Keys = Keys.None

        Public ReadOnly Property IsExist As Boolean
            Get
                Return Key <> Keys.None
            End Get
        End Property

        Public Overrides Function ToString() As String
            If Key = Keys.None Then Return ""
            Return New KeysConverter().ConvertToString(Key)
        End Function
    End Class

    ''' <summary>One appearance of an item on a bar, sub-menu or popup menu.</summary>
    Public Class BarItemLink
        Private ReadOnly _item As BarItem
        Private ReadOnly _holder As BarItemLinkCollection
        Private _caption As String

        Friend Sub New(ByVal item As BarItem, ByVal holder As BarItemLinkCollection)
            _item = item
            _holder = holder
        End Sub

        Public ReadOnly Property Item As BarItem
            Get
                Return _item
            End Get
        End Property

        ''' <summary>The bar, sub-item or popup menu the link is on.</summary>
        Friend ReadOnly Property LinkedObject As Object
            Get
                Return _holder.Owner
            End Get
        End Property

        Public ReadOnly Property Manager As BarManager
            Get
                If _item.Manager IsNot Nothing Then Return _item.Manager
                Return _holder.OwnerManager
            End Get
        End Property

        Public Property Visible As Boolean = True
        Public Property BeginGroup As Boolean

        ''' <summary>The item's enabled state (the link has none of its own).</summary>
        Public Property Enabled As Boolean
            Get
                Return _item.Enabled
            End Get
            Set(ByVal value As Boolean)
                _item.Enabled = value
            End Set
        End Property

        Public Property Caption As String
            Get
                If _caption IsNot Nothing Then Return _caption
                Return _item.Caption
            End Get
            Set(ByVal value As String)
                _caption = value
            End Set
        End Property

        ''' <summary>The caption shown for the link.</summary>
        Public ReadOnly Property DisplayCaption As String
            Get
                Return Caption
            End Get
        End Property

        Public ReadOnly Property Glyph As Image
            Get
                Return _item.Glyph
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                If _item.UseOwnFont AndAlso _item.OwnFont IsNot Nothing Then Return _item.OwnFont
                Return Control.DefaultFont
            End Get
        End Property

        Public ReadOnly Property ShortCutDisplayText As String
            Get
                Return _item.ItemShortcut.ToString()
            End Get
        End Property

        ''' <summary>The width the link takes on its bar: its glyph, or its caption.</summary>
        Friend ReadOnly Property LinkWidth As Integer
            Get
                ' The widths here are fixed: 23 when there is a glyph, and otherwise the caption's
                ' text width plus 12. In DevExpress, a link's width comes from the bar's paint
                ' style and the link's content, so these numbers need not match the library.
                If _item.Glyph IsNot Nothing Then Return 23
                Return TextRenderer.MeasureText(If(Caption, ""), Font).Width + 12
            End Get
        End Property

        ''' <summary>The link's place on its bar: visible links side by side from the left, one row high.</summary>
        Public ReadOnly Property Bounds As Rectangle
            Get
                ' In this stub, Bounds assumes a single row of links laid side by side from the
                ' left, with y always 0 and the height fixed at 24. For example, two visible links
                ' of widths 23 and 40 ahead of this one give x = 63. In DevExpress, the rectangle
                ' comes from the bar's real layout.
                Dim x As Integer = 0
                For Each l As BarItemLink In _holder
                    If l Is Me Then Exit For
                    If l.Visible Then x += l.LinkWidth
                Next
                If Not Visible Then Return Rectangle.Empty
                Return New Rectangle(x, 0, LinkWidth, Bar.RowHeight)
            End Get
        End Property

        ''' <summary>
        ''' Focus does nothing in this stub. In DevExpress, it moves the focus to the link on its
        ''' bar or menu.
        ''' </summary>
        Public Sub Focus()
        End Sub
    End Class

    ''' <summary>The link of a sub-menu item.</summary>
    Public Class BarSubItemLink
        Inherits BarItemLink

        Friend Sub New(ByVal item As BarItem, ByVal holder As BarItemLinkCollection)
            MyBase.New(item, holder)
        End Sub
    End Class

    ''' <summary>The links of a bar, sub-item or popup menu; adding or removing one is reported to the owner.</summary>
    Public Class BarItemLinkCollection
        Implements IEnumerable

        Private ReadOnly _list As New List(Of BarItemLink)()
        Private ReadOnly _owner As Object
        Private ReadOnly _getManager As Func(Of BarManager)

        Friend Event LinkAdded As LinkEventHandler
        Friend Event LinkDeleted As LinkEventHandler

        Friend Sub New(ByVal owner As Object, ByVal getManager As Func(Of BarManager))
            _owner = owner
            _getManager = getManager
        End Sub

        Friend ReadOnly Property Owner As Object
            Get
                Return _owner
            End Get
        End Property

        Friend ReadOnly Property OwnerManager As BarManager
            Get
                Return _getManager()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As BarItemLink
            Get
                Return _list(index)
            End Get
        End Property

        Public Function Add(ByVal item As BarItem) As BarItemLink
            Return Insert(_list.Count, item)
        End Function

        Public Function Add(ByVal item As BarItem, ByVal beginGroup As Boolean) As BarItemLink
            Dim l As BarItemLink = Add(item)
            l.BeginGroup = beginGroup
            Return l
        End Function

        Public Function Insert(ByVal index As Integer, ByVal item As BarItem) As BarItemLink
            Dim m As BarManager = OwnerManager
            If item.Manager Is Nothing AndAlso m IsNot Nothing Then m.Items.Add(item)
            Dim l As BarItemLink = item.CreateLink(Me)
            _list.Insert(Math.Max(0, Math.Min(index, _list.Count)), l)
            item.AddLink(l)
            RaiseEvent LinkAdded(_owner, New LinkEventArgs(l))
            Return l
        End Function

        Public Sub AddRange(ByVal items As BarItem())
            For Each i As BarItem In items
                Add(i)
            Next
        End Sub

        Public Sub Remove(ByVal link As BarItemLink)
            If Not _list.Remove(link) Then Return
            link.Item.RemoveLink(link)
            RaiseEvent LinkDeleted(_owner, New LinkEventArgs(link))
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Remove(_list(index))
        End Sub

        Public Sub Clear()
            For Each l As BarItemLink In New List(Of BarItemLink)(_list)
                Remove(l)
            Next
        End Sub

        Public Function IndexOf(ByVal link As BarItemLink) As Integer
            Return _list.IndexOf(link)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of BarItemLink)(_list).GetEnumerator()
        End Function
    End Class

    ''' <summary>The links of an item (read only).</summary>
    Public Class BarItemLinkReadOnlyCollection
        Implements IEnumerable

        Private ReadOnly _list As List(Of BarItemLink)

        Friend Sub New(ByVal list As List(Of BarItemLink))
            _list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As BarItemLink
            Get
                Return _list(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of BarItemLink)(_list).GetEnumerator()
        End Function
    End Class

    ''' <summary>A command of a bar manager, shown through its links.</summary>
    Public Class BarItem
        Inherits Component

        Private ReadOnly _links As New List(Of BarItemLink)()
        Private _manager As BarManager

        Public Event ItemClick As ItemClickEventHandler
        ''' <summary>
        ''' Nothing in this stub raises ItemPress. Only OnClick raises events, and it raises
        ''' ItemClick.
        ''' </summary>
        Public Event ItemPress As ItemClickEventHandler

        Public Property Id As Integer = -1
        Public Property Name As String = ""
        Public Property Caption As String = ""
        Public Property Hint As String = ""
        Public Property Glyph As Image
        Public Property LargeGlyph As Image
        Public Property Tag As Object
        Public Property OwnFont As Font
        Public Property UseOwnFont As Boolean
        Public Property ItemShortcut As New BarShortcut()

        Public Overridable Property Enabled As Boolean = True

        Public Property Manager As BarManager
            Get
                Return _manager
            End Get
            Set(ByVal value As BarManager)
                If value Is _manager Then Return
                If _manager IsNot Nothing Then _manager.Items.Remove(Me)
                _manager = value
                If value IsNot Nothing AndAlso Not value.Items.Contains(Me) Then value.Items.Add(Me)
            End Set
        End Property

        Friend Sub SetManager(ByVal value As BarManager)
            _manager = value
        End Sub

        Public ReadOnly Property Links As BarItemLinkReadOnlyCollection
            Get
                Return New BarItemLinkReadOnlyCollection(_links)
            End Get
        End Property

        Friend Overridable Function CreateLink(ByVal holder As BarItemLinkCollection) As BarItemLink
            Return New BarItemLink(Me, holder)
        End Function

        Friend Sub AddLink(ByVal link As BarItemLink)
            _links.Add(link)
        End Sub

        Friend Sub RemoveLink(ByVal link As BarItemLink)
            _links.Remove(link)
        End Sub

        ''' <summary>Raises ItemClick on the item and on its manager.</summary>
        Protected Friend Overridable Sub OnClick(ByVal link As BarItemLink)
            Dim e As New ItemClickEventArgs(Me, link)
            RaiseEvent ItemClick(Me, e)
            Dim m As BarManager = If(_manager, If(link IsNot Nothing, link.Manager, Nothing))
            If m IsNot Nothing Then m.RaiseItemClick(e)
        End Sub

        ''' <summary>Removes the item's links and takes it out of its manager.</summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                For Each l As BarItemLink In New List(Of BarItemLink)(_links)
                    Dim holder As BarItemLinkCollection = Nothing
                    If TypeOf l.LinkedObject Is Bar Then holder = CType(l.LinkedObject, Bar).ItemLinks
                    If TypeOf l.LinkedObject Is BarCustomContainerItem Then holder = CType(l.LinkedObject, BarCustomContainerItem).ItemLinks
                    If TypeOf l.LinkedObject Is PopupMenu Then holder = CType(l.LinkedObject, PopupMenu).ItemLinks
                    If holder IsNot Nothing Then holder.Remove(l)
                Next
                If _manager IsNot Nothing Then _manager.Items.Remove(Me)
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A button item that may stay pressed (Down); DownChanged is raised when it changes.</summary>
    Public Class BarBaseButtonItem
        Inherits BarItem

        Private _down As Boolean

        Public Event DownChanged As ItemClickEventHandler

        Public Property GroupIndex As Integer
        Public Property AllowAllUp As Boolean

        Public Property Down As Boolean
            Get
                Return _down
            End Get
            Set(ByVal value As Boolean)
                If value = _down Then Return
                _down = value
                RaiseEvent DownChanged(Me, New ItemClickEventArgs(Me, If(Links.Count > 0, Links(0), Nothing)))
            End Set
        End Property
    End Class

    Public Class BarButtonItem
        Inherits BarBaseButtonItem
    End Class

    ''' <summary>A check item: Checked is its Down state and toggles when clicked.</summary>
    Public Class BarCheckItem
        Inherits BarBaseButtonItem

        Public Property Checked As Boolean
            Get
                Return Down
            End Get
            Set(ByVal value As Boolean)
                Down = value
            End Set
        End Property

        Protected Friend Overrides Sub OnClick(ByVal link As BarItemLink)
            Down = Not Down
            MyBase.OnClick(link)
        End Sub
    End Class

    ''' <summary>An item that holds links to other items (a sub-menu).</summary>
    Public Class BarCustomContainerItem
        Inherits BarItem

        Private ReadOnly _itemLinks As BarItemLinkCollection

        Public Event LinkAdded As LinkEventHandler
        Public Event LinkDeleted As LinkEventHandler

        Public Sub New()
            _itemLinks = New BarItemLinkCollection(Me, Function() Manager)
            AddHandler _itemLinks.LinkAdded, Sub(s, e) RaiseEvent LinkAdded(Me, e)
            AddHandler _itemLinks.LinkDeleted, Sub(s, e) RaiseEvent LinkDeleted(Me, e)
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
            Get
                Return _itemLinks
            End Get
        End Property

        ''' <summary>
        ''' Here BeginUpdate and EndUpdate do nothing, so each link change is applied and reported
        ''' at once. In DevExpress, they hold back the item's updates until EndUpdate.
        ''' </summary>
        Public Sub BeginUpdate()
        End Sub

        Public Sub EndUpdate()
        End Sub
    End Class

    Public Class BarSubItem
        Inherits BarCustomContainerItem

        Friend Overrides Function CreateLink(ByVal holder As BarItemLinkCollection) As BarItemLink
            Return New BarSubItemLink(Me, holder)
        End Function
    End Class

    ''' <summary>An entry of a bar's design-time link list: the item, and whether its link is visible or starts a group.</summary>
    Public Class LinkPersistInfo
        Public Sub New(ByVal item As BarItem)
            Me.Item = item
        End Sub

        Public Sub New(ByVal item As BarItem, ByVal beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public Property Item As BarItem
        Public Property BeginGroup As Boolean
        Public Property Visible As Boolean = True
    End Class

    Public Class LinksInfo
        Inherits System.Collections.ObjectModel.Collection(Of LinkPersistInfo)

        Public Sub AddRange(ByVal infos As LinkPersistInfo())
            For Each i As LinkPersistInfo In infos
                Add(i)
            Next
        End Sub
    End Class

    Public Class BarOptions
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DrawDragBorder As Boolean = True
        Public Property UseWholeRow As Boolean
        Public Property DisableClose As Boolean
        Public Property MultiLine As Boolean
    End Class

    ''' <summary>A toolbar or menu of a bar manager: its name, dock place and links.</summary>
    Public Class Bar
        Inherits Component

        Friend Const RowHeight As Integer = 24

        Private ReadOnly _itemLinks As BarItemLinkCollection
        Private ReadOnly _linksPersistInfo As New LinksInfo()
        Private _manager As BarManager
        Private _visible As Boolean = True
        Private _dockStyle As BarDockStyle = BarDockStyle.Top
        Private _dockRow As Integer

        Public Event LinkAdded As LinkEventHandler
        Public Event LinkDeleted As LinkEventHandler

        Public Sub New()
            _itemLinks = New BarItemLinkCollection(Me, Function() _manager)
            AddHandler _itemLinks.LinkAdded, Sub(s, e) RaiseEvent LinkAdded(Me, e)
            AddHandler _itemLinks.LinkDeleted, Sub(s, e) RaiseEvent LinkDeleted(Me, e)
        End Sub

        Public Sub New(ByVal manager As BarManager)
            Me.New()
            If manager IsNot Nothing Then manager.Bars.Add(Me)
        End Sub

        Public Sub New(ByVal manager As BarManager, ByVal name As String)
            Me.New(manager)
            BarName = name
            Text = name
        End Sub

        Public Property BarName As String = ""
        Public Property Text As String = ""
        Public Property DockCol As Integer

        Public Property DockRow As Integer
            Get
                Return _dockRow
            End Get
            Set(ByVal value As Integer)
                _dockRow = value
                If _manager IsNot Nothing Then _manager.UpdateDockControls()
            End Set
        End Property

        Public Property DockStyle As BarDockStyle
            Get
                Return _dockStyle
            End Get
            Set(ByVal value As BarDockStyle)
                _dockStyle = value
                If _manager IsNot Nothing Then _manager.UpdateDockControls()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                If _manager IsNot Nothing Then _manager.UpdateDockControls()
            End Set
        End Property

        Public ReadOnly Property Manager As BarManager
            Get
                Return _manager
            End Get
        End Property

        Friend Sub SetManager(ByVal value As BarManager)
            _manager = value
        End Sub

        Public ReadOnly Property OptionsBar As New BarOptions()

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
            Get
                Return _itemLinks
            End Get
        End Property

        Public ReadOnly Property LinksPersistInfo As LinksInfo
            Get
                Return _linksPersistInfo
            End Get
        End Property

        Public Shadows ReadOnly Property DesignMode As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

        ''' <summary>Creates the links listed in LinksPersistInfo when the bar has none yet.</summary>
        Friend Sub ApplyLinksPersistInfo()
            If _itemLinks.Count > 0 Then Return
            For Each info As LinkPersistInfo In _linksPersistInfo
                If info.Item Is Nothing Then Continue For
                Dim l As BarItemLink = _itemLinks.Add(info.Item)
                l.BeginGroup = info.BeginGroup
                l.Visible = info.Visible
            Next
        End Sub

        ''' <summary>
        ''' Bar.BeginUpdate does nothing here, so nothing is held back. Only EndUpdate acts, by
        ''' resizing the manager's dock controls.
        ''' </summary>
        Public Sub BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            If _manager IsNot Nothing Then _manager.UpdateDockControls()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                _itemLinks.Clear()
                If _manager IsNot Nothing Then _manager.Bars.Remove(Me)
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The bars of a manager; Item(String) finds a bar by BarName.</summary>
    Public Class Bars
        Inherits System.Collections.ObjectModel.Collection(Of Bar)

        Private ReadOnly _manager As BarManager

        Friend Sub New(ByVal manager As BarManager)
            _manager = manager
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal barName As String) As Bar
            Get
                For Each b As Bar In Me
                    If b.BarName = barName Then Return b
                Next
                Return Nothing
            End Get
        End Property

        Public Sub AddRange(ByVal bars As Bar())
            For Each b As Bar In bars
                If Not Contains(b) Then Add(b)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Bar)
            MyBase.InsertItem(index, item)
            item.SetManager(_manager)
            _manager.UpdateDockControls()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim b As Bar = Me(index)
            MyBase.RemoveItem(index)
            b.SetManager(Nothing)
            If _manager.MainMenu Is b Then _manager.MainMenu = Nothing
            _manager.UpdateDockControls()
        End Sub
    End Class

    ''' <summary>The items of a manager; adding one makes this manager its Manager.</summary>
    Public Class BarManagerItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of BarItem)

        Private ReadOnly _manager As BarManager

        Friend Sub New(ByVal manager As BarManager)
            _manager = manager
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As BarItem
            Get
                For Each i As BarItem In Me
                    If i.Name = name Then Return i
                Next
                Return Nothing
            End Get
        End Property

        Public Sub AddRange(ByVal items As BarItem())
            For Each i As BarItem In items
                Add(i)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As BarItem)
            If Contains(item) Then Return
            If item.Manager IsNot Nothing AndAlso item.Manager IsNot _manager Then item.Manager.Items.Remove(item)
            MyBase.InsertItem(index, item)
            item.SetManager(_manager)
            If item.Id < 0 Then item.Id = _manager.GetNewItemId()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim it As BarItem = Me(index)
            MyBase.RemoveItem(index)
            it.SetManager(Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' The strip along one edge of the form where a manager's bars are docked; its height follows the rows of the
    ''' visible bars docked there.
    ''' </summary>
    Public Class BarDockControl
        Inherits Control

        Public Property Manager As BarManager

        Friend ReadOnly Property BarDock As BarDockStyle
            Get
                Select Case Dock
                    Case DockStyle.Top : Return BarDockStyle.Top
                    Case DockStyle.Bottom : Return BarDockStyle.Bottom
                    Case DockStyle.Left : Return BarDockStyle.Left
                    Case DockStyle.Right : Return BarDockStyle.Right
                    Case Else : Return BarDockStyle.None
                End Select
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Keeps the bars and items of a form, and the dock controls it puts on the form. ItemClick is raised when one
    ''' of its items is clicked.
    ''' </summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _bars As Bars
        Private ReadOnly _items As BarManagerItemsCollection
        Private ReadOnly _dockControls As New BarDockControls()
        Private _form As Control
        Private _lastId As Integer = -1
        Private _initCount As Integer

        Public Event ItemClick As ItemClickEventHandler
        ''' <summary>
        ''' This stub never raises CreateToolbar or CreateCustomizationForm, since it has no
        ''' customization path. In DevExpress, the manager raises them while the user customizes the
        ''' bars: when a toolbar is added and when the customization form is created.
        ''' </summary>
        Public Event CreateToolbar As CreateToolbarEventHandler
        Public Event CreateCustomizationForm As CreateCustomizationFormEventHandler

        Public Sub New()
            _bars = New Bars(Me)
            _items = New BarManagerItemsCollection(Me)
        End Sub

        Public Sub New(ByVal container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Bars As Bars
            Get
                Return _bars
            End Get
        End Property

        Public ReadOnly Property Items As BarManagerItemsCollection
            Get
                Return _items
            End Get
        End Property

        Public Property MainMenu As Bar
        Public Property ToolTipController As DevExpress.Utils.ToolTipController
        Public Property AllowCustomization As Boolean = True
        Public Property AllowQuickCustomization As Boolean = True

        Public ReadOnly Property DockControls As BarDockControls
            Get
                Return _dockControls
            End Get
        End Property

        ''' <summary>The form the bars are on; setting it puts the four dock controls on it when it has none.</summary>
        Public Property Form As Control
            Get
                Return _form
            End Get
            Set(ByVal value As Control)
                _form = value
                If value Is Nothing Then Return
                If _dockControls.Count = 0 Then
                    For Each d As DockStyle In New DockStyle() {DockStyle.Top, DockStyle.Bottom, DockStyle.Left, DockStyle.Right}
                        Dim dc As New BarDockControl() With {.Dock = d, .CausesValidation = False, .TabStop = False}
                        If d = DockStyle.Top OrElse d = DockStyle.Bottom Then dc.Height = 0 Else dc.Width = 0
                        _dockControls.Add(dc)
                    Next
                End If
                For Each dc As BarDockControl In _dockControls
                    dc.Manager = Me
                    If dc.Parent Is Nothing Then value.Controls.Add(dc)
                Next
                UpdateDockControls()
            End Set
        End Property

        Public Shadows ReadOnly Property DesignMode As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

        Public Function GetNewItemId() As Integer
            For Each i As BarItem In _items
                If i.Id > _lastId Then _lastId = i.Id
            Next
            _lastId += 1
            Return _lastId
        End Function

        Public Sub BeginUpdate()
            _initCount += 1
        End Sub

        Public Sub EndUpdate()
            If _initCount > 0 Then _initCount -= 1
            If _initCount = 0 Then UpdateDockControls()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        ''' <summary>Ends initialisation: bars get the links their LinksPersistInfo lists.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            If _initCount > 0 Then Return
            For Each b As Bar In _bars
                b.ApplyLinksPersistInfo()
            Next
            UpdateDockControls()
        End Sub

        Friend Sub RaiseItemClick(ByVal e As ItemClickEventArgs)
            RaiseEvent ItemClick(Me, e)
        End Sub

        ''' <summary>Sizes each dock control to the rows of the visible bars docked on its edge.</summary>
        Friend Sub UpdateDockControls()
            If _initCount > 0 Then Return
            For Each dc As BarDockControl In _dockControls
                Dim rows As New List(Of Integer)()
                For Each b As Bar In _bars
                    If b.Visible AndAlso b.DockStyle = dc.BarDock AndAlso Not rows.Contains(b.DockRow) Then rows.Add(b.DockRow)
                Next
                Dim size As Integer = rows.Count * Bar.RowHeight
                If dc.Dock = DockStyle.Top OrElse dc.Dock = DockStyle.Bottom Then
                    dc.Height = size
                Else
                    dc.Width = size
                End If
            Next
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                For Each b As Bar In New List(Of Bar)(_bars)
                    b.Dispose()
                Next
                For Each dc As BarDockControl In _dockControls
                    dc.Dispose()
                Next
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' A context menu of items: ShowPopup raises BeforePopup (which may cancel) and opens it; the menu closes
    ''' (CloseUp) when HidePopup is called or when it is shown again.
    ''' </summary>
    Public Class PopupMenu
        Inherits Component

        Private ReadOnly _itemLinks As BarItemLinkCollection
        Private _opened As Boolean

        Public Event BeforePopup As CancelEventHandler
        Public Event Popup As EventHandler
        Public Event CloseUp As EventHandler

        Public Sub New()
            _itemLinks = New BarItemLinkCollection(Me, Function() Manager)
        End Sub

        Public Sub New(ByVal container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Manager As BarManager
        Public Property Name As String = ""

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
            Get
                Return _itemLinks
            End Get
        End Property

        ''' <summary>
        ''' In this stub, ShowPopup opens no window and ignores p. It only closes an open menu, then
        ''' raises BeforePopup and Popup. DevExpress shows the menu at the screen point p.
        ''' </summary>
        Public Sub ShowPopup(ByVal p As Point)
            If _opened Then HidePopup()
            Dim e As New CancelEventArgs()
            RaiseEvent BeforePopup(Me, e)
            If e.Cancel Then Return
            _opened = True
            RaiseEvent Popup(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' HidePopup is private in this stub, so only a second ShowPopup or Dispose raises CloseUp.
        ''' In DevExpress, HidePopup is public, and the menu also closes when the user picks an item
        ''' or clicks outside it.
        ''' </summary>
        Private Sub HidePopup()
            If Not _opened Then Return
            _opened = False
            RaiseEvent CloseUp(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                HidePopup()
                _itemLinks.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Helpers.Docking

    ''' <summary>The dock controls of a bar manager.</summary>
    Public Class BarDockControls
        Inherits System.Collections.ObjectModel.Collection(Of DevExpress.XtraBars.BarDockControl)

        Public Sub AddRange(ByVal controls As DevExpress.XtraBars.BarDockControl())
            For Each c As DevExpress.XtraBars.BarDockControl In controls
                Add(c)
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Customization

    ''' <summary>The content of the customization form: a tab control over the manager's bars and commands.</summary>
    Public Class CustomizationControl
        Inherits UserControl

        Public ReadOnly tabControl As New DevExpress.XtraTab.XtraTabControl()

        Public Sub New()
            tabControl.Dock = DockStyle.Fill
            Controls.Add(tabControl)
        End Sub
    End Class

    ''' <summary>The window where the user edits a manager's bars.</summary>
    Public Class CustomizationForm
        Inherits DevExpress.XtraEditors.XtraForm

        Public ReadOnly LManager As New CustomizationControl()

        Public Sub New()
            LManager.Dock = DockStyle.Fill
            Controls.Add(LManager)
        End Sub
    End Class

End Namespace
