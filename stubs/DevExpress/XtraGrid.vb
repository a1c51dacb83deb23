' Stand-in for DevExpress WinForms 6.2 (XtraGrid): a grid control and its views over a data source (a
' BindingSource, DataView, DataTable or any IList). Row handles are the positions in the source list; a view keeps
' its columns, focused row and column, cell values and active editor, and raises its events when they change.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Registrator
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    Public Enum ColumnFilterMode
        Value = 0
        DisplayText = 1
    End Enum

    Public Enum ColumnSortMode
        [Default] = 0
        Value = 1
        DisplayText = 2
        Custom = 3
    End Enum

    Public Enum ColumnGroupInterval
        [Default] = 0
        Value = 1
        [Date] = 2
        DateMonth = 3
        DateYear = 4
        DateRange = 5
        Alphabetical = 6
        DisplayText = 7
    End Enum

    ''' <summary>A rule that gives the cells of a column (or whole rows) an appearance.</summary>
    Public Class StyleFormatCondition
        Public Property ApplyToRow As Boolean
        Public Property Column As GridColumn
    End Class

    Public Class StyleFormatConditionCollection
        Inherits System.Collections.ObjectModel.Collection(Of StyleFormatCondition)

        Public Sub AddRange(ByVal items As StyleFormatCondition())
            For Each c As StyleFormatCondition In items
                Add(c)
            Next
        End Sub
    End Class

    ''' <summary>A summary (sum, count…) of a field.</summary>
    Public Class GridSummaryItem
        Public Sub New()
        End Sub

        Public Sub New(ByVal summaryType As DevExpress.Data.SummaryItemType, ByVal fieldName As String, ByVal displayFormat As String)
            Me.SummaryType = summaryType
            Me.FieldName = fieldName
            Me.DisplayFormat = displayFormat
        End Sub

        Public Property SummaryType As DevExpress.Data.SummaryItemType = DevExpress.Data.SummaryItemType.None
        Public Property FieldName As String = ""
        Public Property DisplayFormat As String = ""
        Public Property Tag As Object
    End Class

    Public Class GridGroupSummaryItem
        Inherits GridSummaryItem

        Public Property ShowInGroupColumnFooter As GridColumn
    End Class

    Public Class GridGroupSummaryItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridGroupSummaryItem)

        Public Overloads Function Add(ByVal summaryType As DevExpress.Data.SummaryItemType, ByVal fieldName As String, ByVal showInGroupColumnFooter As GridColumn) As GridGroupSummaryItem
            Dim it As New GridGroupSummaryItem() With {.SummaryType = summaryType, .FieldName = fieldName, .ShowInGroupColumnFooter = showInGroupColumnFooter}
            Add(it)
            Return it
        End Function
    End Class

    ''' <summary>The views of a grid control.</summary>
    Public Class ViewCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseView)

        Public Sub AddRange(ByVal views As BaseView())
            For Each v As BaseView In views
                If Not Contains(v) Then Add(v)
            Next
        End Sub
    End Class

    Public Class ControlNavigator
        Public Property Name As String = ""
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>
    ''' A grid control: holds the data source, the views (MainView) and the scroll bars. Input it receives goes to
    ''' its main view.
    ''' </summary>
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Public Const InvalidRowHandle As Integer = Integer.MinValue
        Public Const NewItemRowHandle As Integer = Integer.MinValue + 1

        Private _dataSource As Object
        Private _mainView As BaseView
        Private _defaultCreated As Boolean
        Private ReadOnly _views As New ViewCollection()
        Private _availableViews As InfoCollection
        Private ReadOnly _hScroll As New Scrolling.HCrkScrollBar()
        Private ReadOnly _vScroll As New Scrolling.VCrkScrollBar()
        Public Event DataSourceChanged As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.Selectable, True)
            _hScroll.Visible = False
            _vScroll.Visible = False
            Controls.Add(_hScroll)
            Controls.Add(_vScroll)
            AddHandler _hScroll.ValueChanged, Sub(s, e) If TypeOf _mainView Is GridView Then CType(_mainView, GridView).LeftCoord = _hScroll.Value
            AddHandler _vScroll.ValueChanged, Sub(s, e) If TypeOf _mainView Is ColumnView Then CType(_mainView, ColumnView).TopRowIndex = _vScroll.Value
            MainView = CreateDefaultView()
            _defaultCreated = True
        End Sub

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(ByVal value As Object)
                If value Is _dataSource Then Return
                _dataSource = value
                For Each v As BaseView In _views
                    v.OnGridDataSourceChanged()
                Next
                OnDataSourceChanged(EventArgs.Empty)
            End Set
        End Property

        Protected Overridable Sub OnDataSourceChanged(ByVal e As EventArgs)
            RaiseEvent DataSourceChanged(Me, e)
        End Sub

        ''' <summary>The view shown; setting it adds it to Views and drops the view the grid created by itself.</summary>
        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(ByVal value As BaseView)
                If value Is _mainView Then Return
                Dim old As BaseView = _mainView
                _mainView = value
                If value IsNot Nothing Then
                    If Not _views.Contains(value) Then _views.Add(value)
                    If value.GridControl IsNot Me Then value.GridControl = Me
                End If
                If old IsNot Nothing AndAlso _defaultCreated Then
                    _views.Remove(old)
                    old.Dispose()
                End If
                _defaultCreated = False
            End Set
        End Property

        Public ReadOnly Property DefaultView As GridView
            Get
                Return TryCast(_mainView, GridView)
            End Get
        End Property

        Public ReadOnly Property Views As ViewCollection
            Get
                Return _views
            End Get
        End Property

        Public ReadOnly Property ViewCollection As ViewCollection
            Get
                Return _views
            End Get
        End Property

        Public ReadOnly Property EmbeddedNavigator As New ControlNavigator()

        ''' <summary>
        ''' This value is only stored. Nothing here shows EmbeddedNavigator, unlike the library,
        ''' where the grid shows its navigator when this is True.
        ''' </summary>
        Public Property UseEmbeddedNavigator As Boolean

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel()

        ''' <summary>False: no print renderer comes with the stand-in.</summary>
        Public ReadOnly Property IsPrintingAvailable As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The registered kinds of view (filled by RegisterAvailableViewsCore on first use).</summary>
        Private ReadOnly Property AvailableViews As InfoCollection
            Get
                If _availableViews Is Nothing Then
                    _availableViews = New InfoCollection()
                    RegisterAvailableViewsCore(_availableViews)
                End If
                Return _availableViews
            End Get
        End Property

        Protected Overridable Sub RegisterAvailableViewsCore(ByVal collection As InfoCollection)
            collection.Add(New GridInfoRegistrator())
        End Sub

        Protected Overridable Function CreateDefaultView() As BaseView
            Return CreateView("GridView")
        End Function

        ''' <summary>A new view of a registered kind, owned by this grid.</summary>
        Public Function CreateView(ByVal name As String) As BaseView
            Dim reg As BaseInfoRegistrator = AvailableViews(name)
            If reg Is Nothing Then Return Nothing
            Dim v As BaseView = reg.CreateView(Me)
            If v IsNot Nothing Then v.GridControl = Me
            Return v
        End Function

        ''' <summary>
        ''' BeginInit and EndInit are empty here. In the library they bracket designer
        ''' initialization, so the grid and its views hold back updates until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Friend Sub OnViewDisposed(ByVal view As BaseView)
            _views.Remove(view)
            If _mainView Is view Then _mainView = Nothing
        End Sub

        ''' <summary>Keeps the scroll bars' ranges in step with the main view.</summary>
        Friend Sub UpdateScrollBars()
            Dim gv As GridView = DefaultView
            If gv Is Nothing Then Return
            _vScroll.Maximum = Math.Max(0, gv.RowCount - 1)
            Dim w As Integer = 0
            For Each c As GridColumn In gv.VisibleColumns
                w += c.Width
            Next
            _hScroll.Maximum = Math.Max(0, w)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If Not e.Handled AndAlso _mainView IsNot Nothing Then _mainView.ProcessKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If _mainView IsNot Nothing Then _mainView.RaiseKeyUp(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If _mainView IsNot Nothing Then _mainView.RaiseKeyPress(e)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            If _mainView IsNot Nothing Then _mainView.RaiseClick(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            If _mainView IsNot Nothing Then _mainView.RaiseDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If _mainView IsNot Nothing Then _mainView.RaiseMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If _mainView IsNot Nothing Then _mainView.RaiseMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _mainView IsNot Nothing Then _mainView.RaiseMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If _mainView IsNot Nothing Then _mainView.RaiseMouseWheel(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If _mainView IsNot Nothing Then _mainView.RaiseGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            If _mainView IsNot Nothing Then _mainView.RaiseLostFocus(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                For Each v As BaseView In New List(Of BaseView)(_views)
                    v.Dispose()
                Next
                _views.Clear()
                _mainView = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Registrator

    ''' <summary>Describes a kind of view by name and creates views of that kind.</summary>
    Public MustInherit Class BaseInfoRegistrator
        Public MustOverride ReadOnly Property ViewName As String
        Public MustOverride Function CreateView(ByVal grid As GridControl) As BaseView
    End Class

    Public Class GridInfoRegistrator
        Inherits BaseInfoRegistrator

        Public Overrides ReadOnly Property ViewName As String
            Get
                Return "GridView"
            End Get
        End Property

        Public Overrides Function CreateView(ByVal grid As GridControl) As BaseView
            Return New GridView()
        End Function
    End Class

    ''' <summary>The kinds of view a grid can create, looked up by ViewName.</summary>
    Public Class InfoCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseInfoRegistrator)

        Default Public Overloads ReadOnly Property Item(ByVal viewName As String) As BaseInfoRegistrator
            Get
                For i As Integer = Count - 1 To 0 Step -1
                    If String.Equals(Me(i).ViewName, viewName, StringComparison.OrdinalIgnoreCase) Then Return Me(i)
                Next
                Return Nothing
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Scrolling

    ''' <summary>The grid's horizontal scroll bar (its Value is the view's LeftCoord).</summary>
    Public Class HCrkScrollBar
        Inherits HScrollBar
    End Class

    ''' <summary>The grid's vertical scroll bar (its Value is the view's TopRowIndex).</summary>
    Public Class VCrkScrollBar
        Inherits VScrollBar
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Enum FixedStyle
        None = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum AutoFilterCondition
        [Default] = 0
        [Like] = 1
        Equals = 2
        Contains = 3
    End Enum

    Public Class ColumnFilterInfo
        Public Sub New()
        End Sub

        Public Sub New(ByVal filterString As String)
            Me.FilterString = filterString
        End Sub

        Public Property FilterString As String = ""
        Public Property Value As Object
    End Class

    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property AllowFocus As Boolean = True
        Public Property AllowGroup As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowIncrementalSearch As Boolean = True
        Public Property AllowMerge As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowMove As Boolean = True
        Public Property AllowSize As Boolean = True
        Public Property AllowSort As DefaultBoolean = DefaultBoolean.Default
        Public Property FixedWidth As Boolean
        Public Property [ReadOnly] As Boolean
        Public Property ShowCaption As Boolean = True
        Public Property ShowInCustomizationForm As Boolean = True
    End Class

    Public Class OptionsColumnFilter
        Public Property AllowAutoFilter As Boolean = True
        Public Property AllowFilter As Boolean = True
        Public Property AutoFilterCondition As AutoFilterCondition = AutoFilterCondition.Default
        Public Property ImmediateUpdateAutoFilter As Boolean = True
    End Class

    ''' <summary>
    ''' A column of a view: the field it shows, its caption, editor, width, and its place among the visible, sorted
    ''' and grouped columns of its view.
    ''' </summary>
    Public Class GridColumn
        Inherits Component

        Private _name As String = ""
        Private _fieldName As String = ""
        Private _view As ColumnView
        Private _width As Integer = 75
        Private _pendingVisibleIndex As Integer = -1
        Private _sortOrder As DevExpress.Data.ColumnSortOrder = DevExpress.Data.ColumnSortOrder.None
        Private _groupIndex As Integer = -1
        Private _filterInfo As New ColumnFilterInfo()
        Private ReadOnly _appearanceCell As New AppearanceObject()
        Private ReadOnly _appearanceHeader As New AppearanceObject()
        Private ReadOnly _summaryItem As New GridSummaryItem()
        Private ReadOnly _optionsColumn As New OptionsColumn()
        Private ReadOnly _optionsFilter As New OptionsColumnFilter()

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(ByVal value As String)
                _fieldName = If(value, "")
                _summaryItem.FieldName = _fieldName
            End Set
        End Property

        Public Property Caption As String = ""
        Public Property CustomizationCaption As String = ""
        Public Property ColumnEdit As RepositoryItem
        Public Property ColumnEditName As String = ""
        Public Property MinWidth As Integer = 20
        Public Property Fixed As FixedStyle = FixedStyle.None
        Public Property SortMode As ColumnSortMode = ColumnSortMode.Default
        Public Property GroupInterval As ColumnGroupInterval = ColumnGroupInterval.Default
        Public Property FilterMode As ColumnFilterMode = ColumnFilterMode.Value
        Public Property ImageAlignment As StringAlignment = StringAlignment.Near
        Public Property ImageIndex As Integer = -1
        Public Property ShowButtonMode As ShowButtonModeEnum = ShowButtonModeEnum.Default
        Public Property Tag As Object
        Public Property ToolTip As String = ""
        Public Property UnboundType As DevExpress.Data.UnboundColumnType = DevExpress.Data.UnboundColumnType.Bound

        ''' <summary>The view the column belongs to.</summary>
        Public ReadOnly Property View As ColumnView
            Get
                Return _view
            End Get
        End Property

        Friend Sub SetView(ByVal view As ColumnView)
            _view = view
        End Sub

        Public ReadOnly Property AppearanceCell As AppearanceObject
            Get
                Return _appearanceCell
            End Get
        End Property

        Public ReadOnly Property AppearanceHeader As AppearanceObject
            Get
                Return _appearanceHeader
            End Get
        End Property

        Public ReadOnly Property DisplayFormat As New FormatInfo()

        Public ReadOnly Property GroupFormat As New FormatInfo()

        Public ReadOnly Property SummaryItem As GridSummaryItem
            Get
                Return _summaryItem
            End Get
        End Property

        Public ReadOnly Property OptionsColumn As OptionsColumn
            Get
                Return _optionsColumn
            End Get
        End Property

        Public ReadOnly Property OptionsFilter As OptionsColumnFilter
            Get
                Return _optionsFilter
            End Get
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _optionsColumn.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                _optionsColumn.ReadOnly = value
            End Set
        End Property

        Public Property FilterInfo As ColumnFilterInfo
            Get
                Return _filterInfo
            End Get
            Set(ByVal value As ColumnFilterInfo)
                _filterInfo = If(value, New ColumnFilterInfo())
                If _view IsNot Nothing Then _view.RaiseColumnFilterChanged()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(value, MinWidth)
                If value = _width Then Return
                _width = value
                If _view IsNot Nothing Then _view.RaiseColumnWidthChanged(Me)
            End Set
        End Property

        ''' <summary>The position among the visible columns of the view, -1 when hidden.</summary>
        Public Property VisibleIndex As Integer
            Get
                If _view Is Nothing Then Return _pendingVisibleIndex
                Return _view.GetVisibleIndex(Me)
            End Get
            Set(ByVal value As Integer)
                If _view Is Nothing Then
                    _pendingVisibleIndex = value
                Else
                    _view.SetVisibleIndex(Me, value)
                End If
            End Set
        End Property

        Friend ReadOnly Property PendingVisibleIndex As Integer
            Get
                Return _pendingVisibleIndex
            End Get
        End Property

        Public Overridable Property Visible As Boolean
            Get
                Return VisibleIndex >= 0
            End Get
            Set(ByVal value As Boolean)
                If value = Visible Then Return
                If value Then
                    VisibleIndex = If(_view Is Nothing, 0, _view.VisibleColumns.Count)
                Else
                    VisibleIndex = -1
                End If
            End Set
        End Property

        ''' <summary>The position in the view's Columns; setting it moves the column.</summary>
        Public Property AbsoluteIndex As Integer
            Get
                If _view Is Nothing Then Return -1
                Return _view.Columns.IndexOf(Me)
            End Get
            Set(ByVal value As Integer)
                If _view IsNot Nothing Then _view.Columns.Move(Me, value)
            End Set
        End Property

        Public Property SortOrder As DevExpress.Data.ColumnSortOrder
            Get
                Return _sortOrder
            End Get
            Set(ByVal value As DevExpress.Data.ColumnSortOrder)
                If value = _sortOrder Then Return
                _sortOrder = value
                If _view IsNot Nothing Then _view.UpdateSorting(Me)
            End Set
        End Property

        ''' <summary>The position among the view's sorted columns, -1 when not sorted.</summary>
        Public Property SortIndex As Integer
            Get
                If _view Is Nothing Then Return -1
                Return _view.SortedColumns.IndexOf(Me)
            End Get
            Set(ByVal value As Integer)
                If _view Is Nothing Then Return
                If value < 0 Then
                    SortOrder = DevExpress.Data.ColumnSortOrder.None
                Else
                    If _sortOrder = DevExpress.Data.ColumnSortOrder.None Then _sortOrder = DevExpress.Data.ColumnSortOrder.Ascending
                    _view.SetSortIndex(Me, value)
                End If
            End Set
        End Property

        ''' <summary>The position among the view's grouping columns, -1 when not grouped.</summary>
        Public Property GroupIndex As Integer
            Get
                If _view Is Nothing Then Return _groupIndex
                Return _view.GroupedColumns.IndexOf(Me)
            End Get
            Set(ByVal value As Integer)
                _groupIndex = value
                If _view IsNot Nothing Then _view.SetGroupIndex(Me, value)
            End Set
        End Property

        Friend ReadOnly Property PendingGroupIndex As Integer
            Get
                Return _groupIndex
            End Get
        End Property

        Public Sub Group()
            GroupIndex = If(_view Is Nothing, 0, _view.GroupedColumns.Count)
        End Sub

        ''' <summary>The width that fits the caption and the texts of the column's cells.</summary>
        Public Function GetBestWidth() As Integer
            Dim f As Font = _appearanceCell.Font
            Dim w As Integer = TextRenderer.MeasureText(If(Caption, ""), _appearanceHeader.Font).Width + 10
            If _view IsNot Nothing Then
                For i As Integer = 0 To _view.RowCount - 1
                    w = Math.Max(w, TextRenderer.MeasureText(_view.GetRowCellDisplayText(i, Me), f).Width + 6)
                Next
            End If
            Return Math.Max(w, MinWidth)
        End Function

        Public Sub BestFit()
            Width = GetBestWidth()
        End Sub

        Public Overrides Function ToString() As String
            If Caption <> "" Then Return Caption
            If _fieldName <> "" Then Return _fieldName
            Return _name
        End Function

        ''' <summary>Takes the column out of its view.</summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _view IsNot Nothing Then _view.Columns.Remove(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The columns of a view; Item(String) finds a column by FieldName (Nothing when absent).</summary>
    Public Class GridColumnCollection
        Implements IEnumerable

        Private ReadOnly _view As ColumnView
        Private ReadOnly _list As New List(Of GridColumn)()

        Friend Sub New(ByVal view As ColumnView)
            _view = view
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GridColumn
            Get
                Return _list(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal fieldName As String) As GridColumn
            Get
                For Each c As GridColumn In _list
                    If c.FieldName = fieldName Then Return c
                Next
                Return Nothing
            End Get
        End Property

        Public Function Add(ByVal column As GridColumn) As GridColumn
            Insert(_list.Count, column)
            Return column
        End Function

        Public Sub AddRange(ByVal columns As GridColumn())
            For Each c As GridColumn In columns
                Add(c)
            Next
        End Sub

        Private Sub Insert(ByVal index As Integer, ByVal column As GridColumn)
            If column Is Nothing OrElse _list.Contains(column) Then Return
            If column.View IsNot Nothing AndAlso column.View IsNot _view Then column.View.Columns.Remove(column)
            _list.Insert(Math.Max(0, Math.Min(index, _list.Count)), column)
            _view.OnColumnAdded(column)
        End Sub

        Public Sub Remove(ByVal column As GridColumn)
            If Not _list.Remove(column) Then Return
            _view.OnColumnRemoved(column)
        End Sub

        Public Function IndexOf(ByVal column As GridColumn) As Integer
            Return _list.IndexOf(column)
        End Function

        Friend Sub Move(ByVal column As GridColumn, ByVal index As Integer)
            If Not _list.Remove(column) Then Return
            _list.Insert(Math.Max(0, Math.Min(index, _list.Count)), column)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of GridColumn)(_list).GetEnumerator()
        End Function
    End Class

    ''' <summary>An ordered, read-only list of columns (visible, sorted or grouped columns of a view).</summary>
    Public Class GridColumnReadOnlyCollection
        Implements IEnumerable

        Private ReadOnly _list As List(Of GridColumn)

        Friend Sub New(ByVal list As List(Of GridColumn))
            _list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GridColumn
            Get
                Return _list(index)
            End Get
        End Property

        Public Function IndexOf(ByVal column As GridColumn) As Integer
            Return _list.IndexOf(column)
        End Function

        Public Function Contains(ByVal column As GridColumn) As Boolean
            Return _list.Contains(column)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of GridColumn)(_list).GetEnumerator()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum ShowFilterPanelMode
        [Default] = 0
        ShowAlways = 1
        Never = 2
    End Enum

    Public Enum ScrollVisibility
        Never = 0
        Always = 1
        Auto = 2
    End Enum

    Public Enum ShowButtonModeEnum
        [Default] = 0
        ShowAlways = 1
        ShowForFocusedRow = 2
        ShowForFocusedCell = 3
        ShowOnlyInEditor = 4
    End Enum

    Public Class CellValueChangedEventArgs
        Inherits EventArgs

        Private ReadOnly _rowHandle As Integer
        Private ReadOnly _column As GridColumn
        Private ReadOnly _value As Object

        Public Sub New(ByVal rowHandle As Integer, ByVal column As GridColumn, ByVal value As Object)
            _rowHandle = rowHandle
            _column = column
            _value = value
        End Sub

        Public ReadOnly Property RowHandle As Integer
            Get
                Return _rowHandle
            End Get
        End Property

        Public ReadOnly Property Column As GridColumn
            Get
                Return _column
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property
    End Class

    Public Delegate Sub CellValueChangedEventHandler(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        Private ReadOnly _prev As Integer
        Private ReadOnly _focused As Integer

        Public Sub New(ByVal prevFocusedRowHandle As Integer, ByVal focusedRowHandle As Integer)
            _prev = prevFocusedRowHandle
            _focused = focusedRowHandle
        End Sub

        Public ReadOnly Property PrevFocusedRowHandle As Integer
            Get
                Return _prev
            End Get
        End Property

        Public ReadOnly Property FocusedRowHandle As Integer
            Get
                Return _focused
            End Get
        End Property
    End Class

    Public Delegate Sub FocusedRowChangedEventHandler(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs)

    Public Class FocusedColumnChangedEventArgs
        Inherits EventArgs

        Private ReadOnly _prev As GridColumn
        Private ReadOnly _focused As GridColumn

        Public Sub New(ByVal prevFocusedColumn As GridColumn, ByVal focusedColumn As GridColumn)
            _prev = prevFocusedColumn
            _focused = focusedColumn
        End Sub

        Public ReadOnly Property PrevFocusedColumn As GridColumn
            Get
                Return _prev
            End Get
        End Property

        Public ReadOnly Property FocusedColumn As GridColumn
            Get
                Return _focused
            End Get
        End Property
    End Class

    Public Delegate Sub FocusedColumnChangedEventHandler(ByVal sender As Object, ByVal e As FocusedColumnChangedEventArgs)

    Public Class RowAllowEventArgs
        Inherits EventArgs

        Private ReadOnly _rowHandle As Integer

        Public Sub New(ByVal rowHandle As Integer, ByVal allow As Boolean)
            _rowHandle = rowHandle
            Me.Allow = allow
        End Sub

        Public ReadOnly Property RowHandle As Integer
            Get
                Return _rowHandle
            End Get
        End Property

        Public Property Allow As Boolean
    End Class

    Public Delegate Sub RowAllowEventHandler(ByVal sender As Object, ByVal e As RowAllowEventArgs)

    Public Class RowObjectEventArgs
        Inherits EventArgs

        Private ReadOnly _rowHandle As Integer
        Private ReadOnly _row As Object

        Public Sub New(ByVal rowHandle As Integer, ByVal row As Object)
            _rowHandle = rowHandle
            _row = row
        End Sub

        Public ReadOnly Property RowHandle As Integer
            Get
                Return _rowHandle
            End Get
        End Property

        Public ReadOnly Property Row As Object
            Get
                Return _row
            End Get
        End Property
    End Class

    Public Delegate Sub RowObjectEventHandler(ByVal sender As Object, ByVal e As RowObjectEventArgs)

    Public Class ColumnEventArgs
        Inherits EventArgs

        Private ReadOnly _column As GridColumn

        Public Sub New(ByVal column As GridColumn)
            _column = column
        End Sub

        Public ReadOnly Property Column As GridColumn
            Get
                Return _column
            End Get
        End Property
    End Class

    Public Delegate Sub ColumnEventHandler(ByVal sender As Object, ByVal e As ColumnEventArgs)

    Public Class ColumnViewOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property AutoPopulateColumns As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class ColumnViewOptionsFilter
        Public Property AllowFilterEditor As Boolean = True
    End Class

    ''' <summary>A view of a grid control: the grid it belongs to, its name, and the input the grid passes on.</summary>
    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private _grid As GridControl
        Private _name As String = ""

        Public Event KeyDown As KeyEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler
        Public Event Click As EventHandler
        Public Event DoubleClick As EventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseUp As MouseEventHandler
        Public Event MouseMove As MouseEventHandler
        Public Event MouseWheel As MouseEventHandler
        Public Event GotFocus As EventHandler
        Public Event LostFocus As EventHandler

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        ''' <summary>The grid the view belongs to.</summary>
        Public Property GridControl As GridControl
            Get
                Return _grid
            End Get
            Set(ByVal value As GridControl)
                If value Is _grid Then Return
                _grid = value
                OnGridDataSourceChanged()
            End Set
        End Property

        ''' <summary>
        ''' These are empty here as well. In the library a view defers its updates between BeginInit
        ''' and EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub Focus()
            If _grid IsNot Nothing Then _grid.Focus()
        End Sub

        Public Overridable ReadOnly Property RowCount As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overridable ReadOnly Property ActiveEditor As BaseEdit
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable Sub ShowEditorByMouse()
        End Sub

        ''' <summary>Called when the grid's data source or the view's grid changes.</summary>
        Friend Overridable Sub OnGridDataSourceChanged()
        End Sub

        ''' <summary>A key the grid received: raises KeyDown, then lets the view act on it.</summary>
        Friend Overridable Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        Friend Sub RaiseKeyUp(ByVal e As KeyEventArgs)
            RaiseEvent KeyUp(Me, e)
        End Sub

        Friend Sub RaiseKeyPress(ByVal e As KeyPressEventArgs)
            RaiseEvent KeyPress(Me, e)
        End Sub

        Friend Sub RaiseClick(ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Friend Sub RaiseDoubleClick(ByVal e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Friend Sub RaiseMouseDown(ByVal e As MouseEventArgs)
            RaiseEvent MouseDown(Me, e)
        End Sub

        Friend Sub RaiseMouseUp(ByVal e As MouseEventArgs)
            RaiseEvent MouseUp(Me, e)
        End Sub

        Friend Sub RaiseMouseMove(ByVal e As MouseEventArgs)
            RaiseEvent MouseMove(Me, e)
        End Sub

        Friend Sub RaiseMouseWheel(ByVal e As MouseEventArgs)
            RaiseEvent MouseWheel(Me, e)
        End Sub

        Friend Sub RaiseGotFocus(ByVal e As EventArgs)
            RaiseEvent GotFocus(Me, e)
        End Sub

        Friend Sub RaiseLostFocus(ByVal e As EventArgs)
            RaiseEvent LostFocus(Me, e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _grid IsNot Nothing Then _grid.OnViewDisposed(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' A view with columns over the grid's data source: row handle i is item i of the source list. Keeps the
    ''' focused row (in step with a BindingSource's Position) and column, reads and writes cells, runs the in-place
    ''' editor, and raises the row, column and cell events.
    ''' </summary>
    Public MustInherit Class ColumnView
        Inherits BaseView

        Private ReadOnly _columns As GridColumnCollection
        Private ReadOnly _visible As New List(Of GridColumn)()
        Private ReadOnly _sorted As New List(Of GridColumn)()
        Private ReadOnly _grouped As New List(Of GridColumn)()
        Private ReadOnly _optionsBehavior As New ColumnViewOptionsBehavior()
        Private ReadOnly _optionsFilter As New ColumnViewOptionsFilter()
        Private _list As IList
        Private _focusedRow As Integer = GridControl.InvalidRowHandle
        Private _focusedColumn As GridColumn
        Private _topRowIndex As Integer
        Private _rowModified As Boolean
        Private _activeEditor As BaseEdit
        Private _editingValueModified As Boolean
        Private _defaultEditItem As RepositoryItemTextEdit
        Private _syncingPosition As Boolean

        Public Event FocusedRowChanged As FocusedRowChangedEventHandler
        Public Event FocusedColumnChanged As FocusedColumnChangedEventHandler
        Public Event CellValueChanged As CellValueChangedEventHandler
        Public Event CellValueChanging As CellValueChangedEventHandler
        Public Event RowUpdated As RowObjectEventHandler
        Public Event BeforeLeaveRow As RowAllowEventHandler
        Public Event InvalidValueException As InvalidValueExceptionEventHandler
        Public Event ShowingEditor As CancelEventHandler
        Public Event ShownEditor As EventHandler
        Public Event ValidatingEditor As BaseContainerValidateEditorEventHandler
        Public Event ColumnFilterChanged As EventHandler
        Public Event ColumnWidthChanged As ColumnEventHandler
        Public Event TopRowChanged As EventHandler

        Public Sub New()
            _columns = New GridColumnCollection(Me)
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property VisibleColumns As GridColumnReadOnlyCollection
            Get
                Return New GridColumnReadOnlyCollection(_visible)
            End Get
        End Property

        Public ReadOnly Property SortedColumns As GridColumnReadOnlyCollection
            Get
                Return New GridColumnReadOnlyCollection(_sorted)
            End Get
        End Property

        Public ReadOnly Property GroupedColumns As GridColumnReadOnlyCollection
            Get
                Return New GridColumnReadOnlyCollection(_grouped)
            End Get
        End Property

        Public ReadOnly Property GroupCount As Integer
            Get
                Return _grouped.Count
            End Get
        End Property

        ''' <summary>
        ''' These conditions are stored but never applied, because nothing here paints cells. In the
        ''' library they set the appearance of the matching cells or rows.
        ''' </summary>
        Public ReadOnly Property FormatConditions As New StyleFormatConditionCollection()

        Public ReadOnly Property OptionsBehavior As ColumnViewOptionsBehavior
            Get
                Return _optionsBehavior
            End Get
        End Property

        Public ReadOnly Property OptionsFilter As ColumnViewOptionsFilter
            Get
                Return _optionsFilter
            End Get
        End Property

        ''' <summary>
        ''' This value is only stored. No row is ever filtered out here, so this flag and a column's
        ''' FilterInfo change neither RowCount nor GetRow. The library hides the rows that the
        ''' active filter rejects.
        ''' </summary>
        Public Property ActiveFilterEnabled As Boolean = True

#Region "Columns"

        Friend Sub OnColumnAdded(ByVal column As GridColumn)
            column.SetView(Me)
            If column.PendingVisibleIndex >= 0 Then SetVisibleIndex(column, column.PendingVisibleIndex)
            If column.SortOrder <> DevExpress.Data.ColumnSortOrder.None Then UpdateSorting(column)
            If column.PendingGroupIndex >= 0 Then SetGroupIndex(column, column.PendingGroupIndex)
        End Sub

        Friend Sub OnColumnRemoved(ByVal column As GridColumn)
            Dim wasFocused As Boolean = column Is _focusedColumn
            _visible.Remove(column)
            _sorted.Remove(column)
            _grouped.Remove(column)
            column.SetView(Nothing)
            If wasFocused Then
                CloseEditor()
                Dim prev As GridColumn = _focusedColumn
                _focusedColumn = If(_visible.Count > 0, _visible(0), Nothing)
                RaiseEvent FocusedColumnChanged(Me, New FocusedColumnChangedEventArgs(prev, _focusedColumn))
            End If
        End Sub

        Friend Function GetVisibleIndex(ByVal column As GridColumn) As Integer
            Return _visible.IndexOf(column)
        End Function

        Friend Sub SetVisibleIndex(ByVal column As GridColumn, ByVal index As Integer)
            _visible.Remove(column)
            If index >= 0 Then _visible.Insert(Math.Min(index, _visible.Count), column)
            If GridControl IsNot Nothing Then GridControl.UpdateScrollBars()
        End Sub

        ''' <summary>
        ''' This only records which columns are sorted, and the rows keep their source order. The
        ''' library sorts the rows, so a row handle stops being the row's list position.
        ''' </summary>
        Friend Sub UpdateSorting(ByVal column As GridColumn)
            If column.SortOrder = DevExpress.Data.ColumnSortOrder.None Then
                _sorted.Remove(column)
            ElseIf Not _sorted.Contains(column) Then
                _sorted.Add(column)
            End If
        End Sub

        Friend Sub SetSortIndex(ByVal column As GridColumn, ByVal index As Integer)
            _sorted.Remove(column)
            _sorted.Insert(Math.Min(index, _sorted.Count), column)
        End Sub

        ''' <summary>
        ''' This only records the grouping columns and calls OnGroupingChanged. No group rows are
        ''' made here, unlike the library, where grouping adds group rows with negative handles to
        ''' the row order.
        ''' </summary>
        Friend Sub SetGroupIndex(ByVal column As GridColumn, ByVal index As Integer)
            _grouped.Remove(column)
            If index >= 0 Then _grouped.Insert(Math.Min(index, _grouped.Count), column)
            OnGroupingChanged()
        End Sub

        Public Sub ClearGrouping()
            If _grouped.Count = 0 Then Return
            For Each c As GridColumn In New List(Of GridColumn)(_grouped)
                c.GroupIndex = -1
            Next
        End Sub

        Protected Overridable Sub OnGroupingChanged()
        End Sub

        Friend Sub RaiseColumnFilterChanged()
            RaiseEvent ColumnFilterChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseColumnWidthChanged(ByVal column As GridColumn)
            RaiseEvent ColumnWidthChanged(Me, New ColumnEventArgs(column))
            If GridControl IsNot Nothing Then GridControl.UpdateScrollBars()
        End Sub

#End Region

#Region "Data"

        ''' <summary>The data source the view shows (the grid's).</summary>
        Public ReadOnly Property DataSource As Object
            Get
                If GridControl Is Nothing Then Return Nothing
                Return GridControl.DataSource
            End Get
        End Property

        ''' <summary>
        ''' Columns are never created from the source's fields here, whatever
        ''' OptionsBehavior.AutoPopulateColumns says. The library creates a column for each field
        ''' when a view that has no columns is bound.
        ''' </summary>
        Friend Overrides Sub OnGridDataSourceChanged()
            CloseEditor()
            Dim ibl As IBindingList = TryCast(_list, IBindingList)
            If ibl IsNot Nothing Then RemoveHandler ibl.ListChanged, AddressOf List_ListChanged
            Dim bs As BindingSource = TryCast(_list, BindingSource)
            If bs IsNot Nothing Then RemoveHandler bs.PositionChanged, AddressOf BindingSource_PositionChanged
            Dim src As Object = DataSource
            If TypeOf src Is IListSource Then
                _list = CType(src, IListSource).GetList()
            Else
                _list = TryCast(src, IList)
            End If
            ibl = TryCast(_list, IBindingList)
            If ibl IsNot Nothing Then AddHandler ibl.ListChanged, AddressOf List_ListChanged
            bs = TryCast(_list, BindingSource)
            If bs IsNot Nothing Then AddHandler bs.PositionChanged, AddressOf BindingSource_PositionChanged
            _rowModified = False
            _topRowIndex = 0
            Dim target As Integer = GridControl.InvalidRowHandle
            If RowCount > 0 Then target = If(bs IsNot Nothing AndAlso bs.Position >= 0, bs.Position, 0)
            SetFocusedRowCore(target)
            If GridControl IsNot Nothing Then GridControl.UpdateScrollBars()
        End Sub

        Private Sub List_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If GridControl IsNot Nothing Then GridControl.UpdateScrollBars()
            Dim n As Integer = RowCount
            If n = 0 Then
                SetFocusedRowCore(GridControl.InvalidRowHandle)
            ElseIf _focusedRow = GridControl.InvalidRowHandle Then
                SetFocusedRowCore(0)
            ElseIf _focusedRow >= n Then
                SetFocusedRowCore(n - 1)
            End If
        End Sub

        Private Sub BindingSource_PositionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _syncingPosition Then Return
            Dim p As Integer = CType(_list, BindingSource).Position
            SetFocusedRowCore(If(p < 0 OrElse RowCount = 0, GridControl.InvalidRowHandle, p))
        End Sub

        Public Overrides ReadOnly Property RowCount As Integer
            Get
                If _list Is Nothing Then Return 0
                Return _list.Count
            End Get
        End Property

        Public ReadOnly Property DataRowCount As Integer
            Get
                Return RowCount
            End Get
        End Property

        ''' <summary>The rows of the data source, whose positions are the row handles.</summary>
        Public ReadOnly Property DataController As DevExpress.Data.BaseGridController
            Get
                Return New DevExpress.Data.BaseGridController(RowCount)
            End Get
        End Property

        ''' <summary>
        ''' The argument is returned unchanged because rows are never sorted, grouped or filtered
        ''' here. The library maps a list index through the current sorting and filtering.
        ''' </summary>
        Public Function GetRowHandle(ByVal listSourceRowIndex As Integer) As Integer
            Return listSourceRowIndex
        End Function

        Friend Function IsValidRowHandle(ByVal rowHandle As Integer) As Boolean
            Return rowHandle >= 0 AndAlso rowHandle < RowCount
        End Function

        Public Function GetRow(ByVal rowHandle As Integer) As Object
            If Not IsValidRowHandle(rowHandle) Then Return Nothing
            Return _list(rowHandle)
        End Function

        Public Function GetDataRow(ByVal rowHandle As Integer) As DataRow
            Dim r As DataRowView = TryCast(GetRow(rowHandle), DataRowView)
            If r Is Nothing Then Return Nothing
            Return r.Row
        End Function

        Private Function GetProperty(ByVal row As Object, ByVal fieldName As String) As PropertyDescriptor
            If row Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return Nothing
            Return TypeDescriptor.GetProperties(row).Find(fieldName, True)
        End Function

        Public Function GetRowCellValue(ByVal rowHandle As Integer, ByVal fieldName As String) As Object
            Dim row As Object = GetRow(rowHandle)
            Dim pd As PropertyDescriptor = GetProperty(row, fieldName)
            If pd Is Nothing Then Return Nothing
            Return pd.GetValue(row)
        End Function

        Public Function GetRowCellValue(ByVal rowHandle As Integer, ByVal column As GridColumn) As Object
            If column Is Nothing Then Return Nothing
            Return GetRowCellValue(rowHandle, column.FieldName)
        End Function

        Public Function GetFocusedRowCellValue(ByVal fieldName As String) As Object
            Return GetRowCellValue(_focusedRow, fieldName)
        End Function

        Public Function GetFocusedRowCellValue(ByVal column As GridColumn) As Object
            Return GetRowCellValue(_focusedRow, column)
        End Function

        ''' <summary>The text a cell shows: its column editor's text, else the column's DisplayFormat.</summary>
        Friend Function GetRowCellDisplayText(ByVal rowHandle As Integer, ByVal column As GridColumn) As String
            If column Is Nothing Then Return ""
            Dim v As Object = GetRowCellValue(rowHandle, column)
            If column.ColumnEdit IsNot Nothing Then Return column.ColumnEdit.GetDisplayText(v)
            Return column.DisplayFormat.GetDisplayText(v)
        End Function

        Public Function GetFocusedRowCellDisplayText(ByVal column As GridColumn) As String
            Return GetRowCellDisplayText(_focusedRow, column)
        End Function

        Public Function GetFocusedDisplayText() As String
            If _activeEditor IsNot Nothing Then Return _activeEditor.DisplayText
            Return GetRowCellDisplayText(_focusedRow, _focusedColumn)
        End Function

        ''' <summary>
        ''' Writes a cell and raises CellValueChanged. An empty text for a non-text field is stored as DBNull; a value
        ''' the field cannot hold raises InvalidValueException.
        ''' </summary>
        Public Sub SetRowCellValue(ByVal rowHandle As Integer, ByVal fieldName As String, ByVal value As Object)
            Dim row As Object = GetRow(rowHandle)
            Dim pd As PropertyDescriptor = GetProperty(row, fieldName)
            If pd Is Nothing Then Return
            If value Is Nothing Then value = DBNull.Value
            If TypeOf value Is String AndAlso CStr(value) = "" AndAlso pd.PropertyType IsNot GetType(String) AndAlso pd.PropertyType IsNot GetType(Object) Then value = DBNull.Value
            Try
                pd.SetValue(row, value)
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Dim ie As New InvalidValueExceptionEventArgs(ex.Message, value, ex)
                RaiseEvent InvalidValueException(Me, ie)
                If ie.ExceptionMode = ExceptionMode.ThrowException Then Throw
                Return
            End Try
            If rowHandle = _focusedRow Then _rowModified = True
            RaiseEvent CellValueChanged(Me, New CellValueChangedEventArgs(rowHandle, _columns(fieldName), pd.GetValue(row)))
        End Sub

        Public Sub SetRowCellValue(ByVal rowHandle As Integer, ByVal column As GridColumn, ByVal value As Object)
            If column Is Nothing Then Return
            SetRowCellValue(rowHandle, column.FieldName, value)
        End Sub

        Public Property FocusedValue As Object
            Get
                Return GetRowCellValue(_focusedRow, _focusedColumn)
            End Get
            Set(ByVal value As Object)
                SetFocusedValue(value)
            End Set
        End Property

        Public Overridable Sub SetFocusedValue(ByVal value As Object)
            SetRowCellValue(_focusedRow, _focusedColumn, value)
        End Sub

        ''' <summary>Removes the row from the data source (a DataRowView row is deleted).</summary>
        Public Sub DeleteRow(ByVal rowHandle As Integer)
            If Not IsValidRowHandle(rowHandle) Then Return
            If rowHandle = _focusedRow Then
                CloseEditor()
                _rowModified = False
            End If
            _list.RemoveAt(rowHandle)
        End Sub

        ''' <summary>Adds a row to the data source and focuses it.</summary>
        Public Sub AddNewRow()
            Dim ibl As IBindingList = TryCast(_list, IBindingList)
            If ibl Is Nothing OrElse Not ibl.AllowNew Then Return
            CloseEditor()
            Dim o As Object = ibl.AddNew()
            FocusedRowHandle = _list.IndexOf(o)
            If _list.IndexOf(o) = _focusedRow Then _rowModified = True
        End Sub

        ''' <summary>
        ''' The rowHandle argument is ignored, and the whole control is invalidated. The library
        ''' redraws only the given row.
        ''' </summary>
        Public Sub RefreshRow(ByVal rowHandle As Integer)
            If GridControl IsNot Nothing Then GridControl.Invalidate()
        End Sub

        Public ReadOnly Property FocusedRowModified As Boolean
            Get
                Return _rowModified OrElse _editingValueModified
            End Get
        End Property

        ''' <summary>Posts the editor and ends the editing of the focused row (RowUpdated when it was modified).</summary>
        Public Function UpdateCurrentRow() As Boolean
            CloseEditor()
            Dim row As Object = GetRow(_focusedRow)
            If TypeOf row Is IEditableObject Then CType(row, IEditableObject).EndEdit()
            If _rowModified Then
                _rowModified = False
                RaiseEvent RowUpdated(Me, New RowObjectEventArgs(_focusedRow, row))
            End If
            Return True
        End Function

#End Region

#Region "Focus"

        ''' <summary>
        ''' The focused row. Moving to another row raises BeforeLeaveRow (which may refuse it), ends the row's
        ''' editing, moves a BindingSource's Position and raises FocusedRowChanged. A handle past the last row is
        ''' ignored; a negative handle focuses no data row.
        ''' </summary>
        Public Property FocusedRowHandle As Integer
            Get
                Return _focusedRow
            End Get
            Set(ByVal value As Integer)
                If value = _focusedRow OrElse value >= RowCount Then Return
                If IsValidRowHandle(_focusedRow) Then
                    Dim e As New RowAllowEventArgs(_focusedRow, True)
                    RaiseEvent BeforeLeaveRow(Me, e)
                    If Not e.Allow Then Return
                    UpdateCurrentRow()
                Else
                    CloseEditor()
                End If
                SetFocusedRowCore(value)
            End Set
        End Property

        Private Sub SetFocusedRowCore(ByVal value As Integer)
            If value = _focusedRow Then Return
            CloseEditor()
            _rowModified = False
            Dim prev As Integer = _focusedRow
            _focusedRow = value
            Dim bs As BindingSource = TryCast(_list, BindingSource)
            If bs IsNot Nothing AndAlso value >= 0 AndAlso bs.Position <> value Then
                _syncingPosition = True
                Try
                    bs.Position = value
                Finally
                    _syncingPosition = False
                End Try
            End If
            If value >= 0 AndAlso value < _topRowIndex Then TopRowIndex = value
            If _focusedColumn Is Nothing AndAlso _visible.Count > 0 Then _focusedColumn = _visible(0)
            RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(prev, value))
        End Sub

        ''' <summary>The focused column: one of the view's visible, focusable columns (others are ignored).</summary>
        Public Property FocusedColumn As GridColumn
            Get
                Return _focusedColumn
            End Get
            Set(ByVal value As GridColumn)
                If value Is _focusedColumn Then Return
                If value IsNot Nothing AndAlso (Not _visible.Contains(value) OrElse Not value.OptionsColumn.AllowFocus) Then Return
                CloseEditor()
                Dim prev As GridColumn = _focusedColumn
                _focusedColumn = value
                RaiseEvent FocusedColumnChanged(Me, New FocusedColumnChangedEventArgs(prev, value))
            End Set
        End Property

        Public Sub MoveFirst()
            FocusedRowHandle = 0
        End Sub

        Public Sub MoveLast()
            FocusedRowHandle = RowCount - 1
        End Sub

        Public Property TopRowIndex As Integer
            Get
                Return _topRowIndex
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(0, Math.Min(value, RowCount - 1))
                If value = _topRowIndex Then Return
                _topRowIndex = value
                RaiseEvent TopRowChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Moves the focus to the next visible column, or to the first column of the next row.</summary>
        Protected Sub FocusNextCell()
            If _visible.Count = 0 Then Return
            Dim i As Integer = _visible.IndexOf(_focusedColumn)
            If i >= 0 AndAlso i < _visible.Count - 1 Then
                FocusedColumn = _visible(i + 1)
            ElseIf _focusedRow < RowCount - 1 Then
                FocusedRowHandle = _focusedRow + 1
                FocusedColumn = _visible(0)
            End If
        End Sub

        ''' <summary>
        ''' Enter closes the editor and moves to the next cell without reading
        ''' OptionsNavigation.EnterMoveNextColumn, and Tab is never handled, whatever UseTabKey
        ''' says. In the library, Enter moves to the next cell only when EnterMoveNextColumn is
        ''' True, and Tab moves between cells when UseTabKey is True.
        ''' </summary>
        Friend Overrides Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            MyBase.ProcessKeyDown(e)
            If e.Handled Then Return
            Select Case e.KeyCode
                Case Keys.Enter
                    If _activeEditor Is Nothing AndAlso ShowEditorCore() Then
                        e.Handled = True
                    Else
                        CloseEditor()
                        FocusNextCell()
                        e.Handled = True
                    End If
                Case Keys.Escape
                    If _activeEditor IsNot Nothing Then
                        HideEditor()
                        e.Handled = True
                    End If
                Case Keys.Down
                    If _focusedRow < RowCount - 1 Then FocusedRowHandle = _focusedRow + 1 : e.Handled = True
                Case Keys.Up
                    If _focusedRow > 0 Then FocusedRowHandle = _focusedRow - 1 : e.Handled = True
            End Select
        End Sub

#End Region

#Region "In-place editor"

        ''' <summary>The editor open on the focused cell, or Nothing.</summary>
        Public Overrides ReadOnly Property ActiveEditor As BaseEdit
            Get
                Return _activeEditor
            End Get
        End Property

        Public Property EditingValue As Object
            Get
                If _activeEditor Is Nothing Then Return Nothing
                Return _activeEditor.EditValue
            End Get
            Set(ByVal value As Object)
                If _activeEditor IsNot Nothing Then _activeEditor.EditValue = value
            End Set
        End Property

        Public ReadOnly Property EditingValueModified As Boolean
            Get
                Return _editingValueModified
            End Get
        End Property

        Public Sub ShowEditor()
            ShowEditorCore()
        End Sub

        Public Overrides Sub ShowEditorByMouse()
            ShowEditorCore()
        End Sub

        ''' <summary>
        ''' Opens an editor from the focused column's ColumnEdit (a text editor when it has none) on the focused cell,
        ''' unless the view or column is not editable or ShowingEditor cancels.
        ''' </summary>
        Private Function ShowEditorCore() As Boolean
            If _activeEditor IsNot Nothing Then Return True
            If _focusedColumn Is Nothing OrElse Not IsValidRowHandle(_focusedRow) Then Return False
            ' Neither OptionsBehavior.ReadOnly nor the column's ReadOnly is read here, so a
            ' read-only cell still opens an editor whose value gets posted. In the library, a
            ' read-only view or column does not let the editor change the value.
            If Not _optionsBehavior.Editable OrElse Not _focusedColumn.OptionsColumn.AllowEdit Then Return False
            Dim ce As New CancelEventArgs()
            RaiseEvent ShowingEditor(Me, ce)
            If ce.Cancel Then Return False
            Dim item As RepositoryItem = _focusedColumn.ColumnEdit
            If item Is Nothing Then
                If _defaultEditItem Is Nothing Then _defaultEditItem = New RepositoryItemTextEdit()
                item = _defaultEditItem
            End If
            Dim ed As BaseEdit = item.CreateEditor()
            ed.InitEditValue(GetRowCellValue(_focusedRow, _focusedColumn))
            _editingValueModified = False
            _activeEditor = ed
            AddHandler ed.EditValueChanged, AddressOf ActiveEditor_EditValueChanged
            AddHandler ed.KeyDown, AddressOf ActiveEditor_KeyDown
            If GridControl IsNot Nothing Then
                GridControl.Controls.Add(ed)
                If GridControl.ContainsFocus Then ed.Focus()
            End If
            RaiseEvent ShownEditor(Me, EventArgs.Empty)
            Return True
        End Function

        Private Sub ActiveEditor_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            _editingValueModified = True
            RaiseEvent CellValueChanging(Me, New CellValueChangedEventArgs(_focusedRow, _focusedColumn, CType(sender, BaseEdit).EditValue))
        End Sub

        Private Sub ActiveEditor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If Not e.Handled Then ProcessKeyDown(e)
        End Sub

        ''' <summary>Validates the editor's value (ValidatingEditor) and writes it to the cell.</summary>
        Public Function ValidateEditor() As Boolean
            If _activeEditor Is Nothing Then Return True
            If Not _editingValueModified Then Return True
            Dim e As New BaseContainerValidateEditorEventArgs(_activeEditor.EditValue)
            RaiseEvent ValidatingEditor(Me, e)
            If Not e.Valid Then
                Dim ie As New InvalidValueExceptionEventArgs(e.ErrorText, e.Value)
                RaiseEvent InvalidValueException(Me, ie)
                Return False
            End If
            _editingValueModified = False
            SetRowCellValue(_focusedRow, _focusedColumn, e.Value)
            Return True
        End Function

        ''' <summary>Posts the editor's value and closes it.</summary>
        Public Sub CloseEditor()
            If _activeEditor Is Nothing Then Return
            If ValidateEditor() Then HideEditor()
        End Sub

        ''' <summary>Closes the editor without posting its value.</summary>
        Private Sub HideEditor()
            Dim ed As BaseEdit = _activeEditor
            If ed Is Nothing Then Return
            _activeEditor = Nothing
            _editingValueModified = False
            RemoveHandler ed.EditValueChanged, AddressOf ActiveEditor_EditValueChanged
            RemoveHandler ed.KeyDown, AddressOf ActiveEditor_KeyDown
            If ed.Parent IsNot Nothing Then ed.Parent.Controls.Remove(ed)
            ed.Dispose()
        End Sub

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                HideEditor()
                Dim ibl As IBindingList = TryCast(_list, IBindingList)
                If ibl IsNot Nothing Then RemoveHandler ibl.ListChanged, AddressOf List_ListChanged
                Dim bs As BindingSource = TryCast(_list, BindingSource)
                If bs IsNot Nothing Then RemoveHandler bs.PositionChanged, AddressOf BindingSource_PositionChanged
                _list = Nothing
                If _defaultEditItem IsNot Nothing Then _defaultEditItem.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum NewItemRowPosition
        None = 0
        Top = 1
        Bottom = 2
    End Enum

    Public Enum GroupFooterShowMode
        Hidden = 0
        VisibleIfExpanded = 1
        VisibleAlways = 2
    End Enum

    Public Class GridOptionsView
        Public Property ShowGroupPanel As Boolean = True
        Public Property NewItemRowPosition As NewItemRowPosition = NewItemRowPosition.None
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ShowFilterPanelMode As ShowFilterPanelMode = ShowFilterPanelMode.Default
        Public Property ShowFooter As Boolean
        Public Property EnableAppearanceEvenRow As Boolean
        Public Property ShowIndicator As Boolean = True
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowHorzLines As Boolean = True
    End Class

    Public Class GridOptionsCustomization
        Public Property AllowRowSizing As Boolean
        Public Property AllowColumnMoving As Boolean = True
        Public Property AllowFilter As Boolean = True
        Public Property AllowGroup As Boolean = True
    End Class

    Public Class GridOptionsSelection
        Public Property EnableAppearanceFocusedRow As Boolean = True
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    Public Class GridOptionsNavigation
        Public Property EnterMoveNextColumn As Boolean
        Public Property UseTabKey As Boolean = True
    End Class

    Public Class GridOptionsPrint
        Public Property AutoWidth As Boolean = True
        Public Property UsePrintStyles As Boolean
        Public Property EnableAppearanceEvenRow As Boolean
    End Class

    Public Class GridOptionsDetail
        Public Property EnableMasterViewMode As Boolean = True
        Public Property ShowDetailTabs As Boolean = True
        Public Property AllowZoomDetail As Boolean = True
    End Class

    ''' <summary>The appearances of the parts of a grid view.</summary>
    Public Class GridViewAppearances
        Public ReadOnly Property FocusedRow As New AppearanceObject()
        Public ReadOnly Property FocusedCell As New AppearanceObject()
        Public ReadOnly Property Row As New AppearanceObject()
        Public ReadOnly Property EvenRow As New AppearanceObject()
    End Class

    Public Class RowCellStyleEventArgs
        Inherits EventArgs

        Private ReadOnly _rowHandle As Integer
        Private ReadOnly _column As GridColumn
        Private ReadOnly _appearance As AppearanceObject

        Public Sub New(ByVal rowHandle As Integer, ByVal column As GridColumn, ByVal appearance As AppearanceObject)
            _rowHandle = rowHandle
            _column = column
            _appearance = appearance
        End Sub

        Public ReadOnly Property RowHandle As Integer
            Get
                Return _rowHandle
            End Get
        End Property

        Public ReadOnly Property Column As GridColumn
            Get
                Return _column
            End Get
        End Property

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property
    End Class

    Public Delegate Sub RowCellStyleEventHandler(ByVal sender As Object, ByVal e As RowCellStyleEventArgs)

    Public Class FooterCellCustomDrawEventArgs
        Inherits EventArgs

        Private ReadOnly _column As GridColumn
        Private ReadOnly _info As FooterCellInfoArgs
        Private ReadOnly _rowHandle As Integer

        Public Sub New(ByVal rowHandle As Integer, ByVal column As GridColumn, ByVal info As FooterCellInfoArgs)
            _rowHandle = rowHandle
            _column = column
            _info = info
        End Sub

        Public ReadOnly Property RowHandle As Integer
            Get
                Return _rowHandle
            End Get
        End Property

        Public ReadOnly Property Column As GridColumn
            Get
                Return _column
            End Get
        End Property

        Public ReadOnly Property Info As FooterCellInfoArgs
            Get
                Return _info
            End Get
        End Property

        Public Property Handled As Boolean
    End Class

    ''' <summary>The text and value of a footer cell.</summary>
    Public Class FooterCellInfoArgs
        Public Property DisplayText As String = ""
        Public Property Value As Object
    End Class

    Public Delegate Sub FooterCellCustomDrawEventHandler(ByVal sender As Object, ByVal e As FooterCellCustomDrawEventArgs)

    Public Class CustomFilterDialogEventArgs
        Inherits EventArgs

        Private ReadOnly _column As GridColumn

        Public Sub New(ByVal column As GridColumn)
            _column = column
        End Sub

        Public ReadOnly Property Column As GridColumn
            Get
                Return _column
            End Get
        End Property

        Public Property FilterInfo As ColumnFilterInfo
        Public Property Handled As Boolean
    End Class

    Public Delegate Sub CustomFilterDialogEventHandler(ByVal sender As Object, ByVal e As CustomFilterDialogEventArgs)

    ''' <summary>
    ''' A grid view: a column view laid out as rows under a header, with options, appearances, group and total
    ''' summaries, hit testing and export.
    ''' </summary>
    Public Class GridView
        Inherits ColumnView

        Private ReadOnly _optionsView As New GridOptionsView()
        Private ReadOnly _appearance As New GridViewAppearances()
        Private _leftCoord As Integer
        Private _rowHeight As Integer = -1

        ''' <summary>
        ''' RowCellStyle, CustomDrawFooterCell, CustomDrawRowFooterCell and CustomFilterDialog are
        ''' declared but never raised, because nothing here paints cells or opens a filter dialog.
        ''' The library raises them while painting cells and footers, and before it shows a column's
        ''' filter dialog.
        ''' </summary>
        Public Event RowCellStyle As RowCellStyleEventHandler
        Public Event CustomDrawFooterCell As FooterCellCustomDrawEventHandler
        Public Event CustomDrawRowFooterCell As FooterCellCustomDrawEventHandler
        Public Event CustomFilterDialog As CustomFilterDialogEventHandler
        Public Event EndGrouping As EventHandler
        Public Event LeftCoordChanged As EventHandler

        Public ReadOnly Property OptionsView As GridOptionsView
            Get
                Return _optionsView
            End Get
        End Property

        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization()

        Public ReadOnly Property OptionsSelection As New GridOptionsSelection()

        Public ReadOnly Property OptionsNavigation As New GridOptionsNavigation()

        Public ReadOnly Property OptionsPrint As New GridOptionsPrint()

        Public ReadOnly Property OptionsDetail As New GridOptionsDetail()

        Public ReadOnly Property Appearance As GridViewAppearances
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property AppearancePrint As New GridViewAppearances()

        ''' <summary>The height of a data row (-1: the height of the font plus padding).</summary>
        Public Property RowHeight As Integer
            Get
                Return _rowHeight
            End Get
            Set(ByVal value As Integer)
                _rowHeight = value
            End Set
        End Property

        Public Property ColumnPanelRowHeight As Integer = -1
        Public Property IndicatorWidth As Integer = -1
        Public Property HorzScrollStep As Integer = 3
        Public Property HorzScrollVisibility As ScrollVisibility = ScrollVisibility.Auto
        Public Property GroupPanelText As String = ""
        Public Property GroupFooterShowMode As GroupFooterShowMode = GroupFooterShowMode.VisibleIfExpanded
        Public Property CustomizationFormBounds As Rectangle

        Public ReadOnly Property GroupSummary As New GridGroupSummaryItemCollection()

        ''' <summary>The footer summaries: the SummaryItem of every column.</summary>
        Public ReadOnly Property TotalSummary As IList(Of GridSummaryItem)
            Get
                Dim l As New List(Of GridSummaryItem)()
                For Each c As GridColumn In Columns
                    l.Add(c.SummaryItem)
                Next
                Return l.AsReadOnly()
            End Get
        End Property

        Public Property LeftCoord As Integer
            Get
                Return _leftCoord
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(0, value)
                If value = _leftCoord Then Return
                _leftCoord = value
                RaiseEvent LeftCoordChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnGroupingChanged()
            RaiseEvent EndGrouping(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Groups are not laid out as rows here, so there is nothing to expand.</summary>
        Public Sub ExpandAllGroups()
        End Sub

        Public Sub BestFitColumns()
            For Each c As GridColumn In VisibleColumns
                c.BestFit()
            Next
        End Sub

        Private ReadOnly Property ActualRowHeight As Integer
            Get
                If _rowHeight > 0 Then Return _rowHeight
                Dim f As Font = If(GridControl IsNot Nothing, GridControl.Font, Control.DefaultFont)
                Return f.Height + 4
            End Get
        End Property

        Private ReadOnly Property HeaderHeight As Integer
            Get
                If Not _optionsView.ShowColumnHeaders Then Return 0
                If ColumnPanelRowHeight > 0 Then Return ColumnPanelRowHeight
                Dim f As Font = If(GridControl IsNot Nothing, GridControl.Font, Control.DefaultFont)
                Return f.Height + 6
            End Get
        End Property

        ''' <summary>Which row and column lie under a point of the grid control.</summary>
        Public Function CalcHitInfo(ByVal pt As Point) As ViewInfo.GridHitInfo
            Dim hi As New ViewInfo.GridHitInfo()
            Dim x As Integer = pt.X + _leftCoord - If(_optionsView.ShowIndicator, If(IndicatorWidth > 0, IndicatorWidth, 12), 0)
            Dim colLeft As Integer = 0
            For Each c As GridColumn In VisibleColumns
                If x >= colLeft AndAlso x < colLeft + c.Width Then
                    hi.Column = c
                    Exit For
                End If
                colLeft += c.Width
            Next
            Dim y As Integer = pt.Y - HeaderHeight
            If y < 0 Then
                hi.InColumn = hi.Column IsNot Nothing
            Else
                Dim r As Integer = TopRowIndex + y \ ActualRowHeight
                If IsValidRowHandle(r) Then
                    hi.RowHandle = r
                    hi.InRow = True
                End If
            End If
            Return hi
        End Function

        ''' <summary>A link that writes the view's rows to a file through an export provider.</summary>
        Public Function CreateExportLink(ByVal provider As DevExpress.XtraExport.IExportProvider) As DevExpress.XtraGrid.Export.GridViewExportLink
            Return New DevExpress.XtraGrid.Export.GridViewExportLink(Me, provider)
        End Function

        Public Sub ExportToRtf(ByVal fileName As String)
            CreateExportLink(New DevExpress.XtraExport.ExportRtfProvider(fileName)).ExportTo(True)
        End Sub

        ''' <summary>Not available: no PDF renderer comes with the stand-in.</summary>
        Public Sub ExportToPdf(ByVal fileName As String)
            Throw New NotSupportedException("PDF export is not available.")
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    ''' <summary>What lies under a point of a grid view.</summary>
    Public Class GridHitInfo
        Public Property RowHandle As Integer = GridControl.InvalidRowHandle
        Public Property Column As GridColumn
        Public Property InRow As Boolean
        Public Property InColumn As Boolean

        Public ReadOnly Property InRowCell As Boolean
            Get
                Return InRow AndAlso Column IsNot Nothing
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Export

    ''' <summary>Writes the rows of a view (visible columns) through an export provider.</summary>
    Public Class GridViewExportLink
        Private ReadOnly _view As GridView
        Private ReadOnly _provider As DevExpress.XtraExport.IExportProvider

        Public Sub New(ByVal view As GridView, ByVal provider As DevExpress.XtraExport.IExportProvider)
            _view = view
            _provider = provider
        End Sub

        Public Property ExportCellsAsDisplayText As Boolean = True
        Public Property ExportAll As Boolean = True

        ''' <summary>
        ''' The closeProvider argument is ignored, ExportAll is never read, and True is returned in
        ''' every case. In the library, passing True closes the provider after the rows are written.
        ''' </summary>
        Public Function ExportTo(ByVal closeProvider As Boolean) As Boolean
            Dim cols As New List(Of GridColumn)()
            For Each c As GridColumn In _view.VisibleColumns
                cols.Add(c)
            Next
            Dim header As New List(Of String)()
            For Each c As GridColumn In cols
                header.Add(c.ToString())
            Next
            Dim rows As New List(Of String())()
            For r As Integer = 0 To _view.RowCount - 1
                Dim cells As New List(Of String)()
                For Each c As GridColumn In cols
                    If ExportCellsAsDisplayText Then
                        cells.Add(_view.GetRowCellDisplayText(r, c))
                    Else
                        Dim v As Object = _view.GetRowCellValue(r, c)
                        cells.Add(If(v Is Nothing OrElse TypeOf v Is DBNull, "", Convert.ToString(v)))
                    End If
                Next
                rows.Add(cells.ToArray())
            Next
            _provider.Write(header.ToArray(), rows)
            Return True
        End Function
    End Class

End Namespace
