' Stand-in for DevExpress WinForms 6.2 (XtraTab): a tab control whose pages are its XtraTabPage child controls;
' it keeps the selected page (the only page shown) and raises SelectedPageChanged when it changes.
Imports DevExpress.Utils

Namespace DevExpress.XtraTab

    Public Class PageAppearance
        Public ReadOnly Property Header As New AppearanceObject()
        Public ReadOnly Property HeaderActive As New AppearanceObject()
        Public ReadOnly Property HeaderDisabled As New AppearanceObject()
        Public ReadOnly Property PageClient As New AppearanceObject()
    End Class

    Public Class TabPageChangedEventArgs
        Inherits EventArgs

        Private ReadOnly _prevPage As XtraTabPage
        Private ReadOnly _page As XtraTabPage

        Public Sub New(ByVal prevPage As XtraTabPage, ByVal page As XtraTabPage)
            _prevPage = prevPage
            _page = page
        End Sub

        Public ReadOnly Property PrevPage As XtraTabPage
            Get
                Return _prevPage
            End Get
        End Property

        Public ReadOnly Property Page As XtraTabPage
            Get
                Return _page
            End Get
        End Property
    End Class

    Public Delegate Sub TabPageChangedEventHandler(ByVal sender As Object, ByVal e As TabPageChangedEventArgs)

    ''' <summary>A page of a tab control: a panel with a caption (Text) that fills the control's page area.</summary>
    Public Class XtraTabPage
        Inherits Panel

        Private _pageEnabled As Boolean = True
        Private _pageVisible As Boolean = True

        Public ReadOnly Property Appearance As New PageAppearance()

        Public ReadOnly Property TabControl As XtraTabControl
            Get
                Return TryCast(Parent, XtraTabControl)
            End Get
        End Property

        Public Property Image As Image
        Public Property Tooltip As String = ""

        Public Overridable Property PageEnabled As Boolean
            Get
                Return _pageEnabled
            End Get
            Set(ByVal value As Boolean)
                _pageEnabled = value
                MyBase.Enabled = value
            End Set
        End Property

        ''' <summary>Whether the page's tab is shown; hiding the selected page selects another one.</summary>
        Public Property PageVisible As Boolean
            Get
                Return _pageVisible
            End Get
            Set(ByVal value As Boolean)
                If value = _pageVisible Then Return
                _pageVisible = value
                If TabControl IsNot Nothing Then TabControl.OnPageVisibleChanged(Me)
            End Set
        End Property
    End Class

    ''' <summary>The pages of a tab control, in the order of its child controls.</summary>
    Public Class XtraTabPageCollection
        Implements IEnumerable

        Private ReadOnly _owner As XtraTabControl

        Friend Sub New(ByVal owner As XtraTabControl)
            _owner = owner
        End Sub

        Private Function Pages() As List(Of XtraTabPage)
            Dim l As New List(Of XtraTabPage)()
            For Each c As Control In _owner.Controls
                If TypeOf c Is XtraTabPage Then l.Add(CType(c, XtraTabPage))
            Next
            Return l
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Pages().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As XtraTabPage
            Get
                Return Pages()(index)
            End Get
        End Property

        Public Function Add(ByVal page As XtraTabPage) As XtraTabPage
            _owner.Controls.Add(page)
            Return page
        End Function

        Public Function Add(ByVal text As String) As XtraTabPage
            Return Add(New XtraTabPage() With {.Text = text})
        End Function

        Public Sub AddRange(ByVal pages As XtraTabPage())
            For Each p As XtraTabPage In pages
                Add(p)
            Next
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal page As XtraTabPage)
            _owner.Controls.Add(page)
            _owner.Controls.SetChildIndex(page, index)
        End Sub

        Public Sub Remove(ByVal page As XtraTabPage)
            _owner.Controls.Remove(page)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Remove(Item(index))
        End Sub

        Public Sub Clear()
            For Each p As XtraTabPage In Pages()
                Remove(p)
            Next
        End Sub

        Public Function Contains(ByVal page As XtraTabPage) As Boolean
            Return Pages().Contains(page)
        End Function

        Public Function IndexOf(ByVal page As XtraTabPage) As Integer
            Return Pages().IndexOf(page)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Pages().GetEnumerator()
        End Function
    End Class

    Public Class TabControlAppearance
        Public ReadOnly Property Header As New AppearanceObject()
        Public ReadOnly Property HeaderActive As New AppearanceObject()
        Public ReadOnly Property PageClient As New AppearanceObject()
    End Class

    ''' <summary>
    ''' A tab control: its pages are its XtraTabPage children, laid out in the page area under the tab headers.
    ''' Only the selected page is shown.
    ''' </summary>
    Public Class XtraTabControl
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        ''' <summary>
        ''' This stub draws no tab headers and handles no clicks, unlike DevExpress, where clicking
        ''' a header selects its page. Here the shown page changes only when code sets
        ''' SelectedTabPage or SelectedTabPageIndex, or when the selected page is hidden or removed.
        ''' </summary>
        Private ReadOnly _pages As XtraTabPageCollection
        Private ReadOnly _appearancePage As New TabControlAppearance()
        Private _selected As XtraTabPage

        ''' <summary>
        ''' This stub raises only SelectedPageChanged, after the change, unlike DevExpress, which
        ''' also raises SelectedPageChanging before it, where a handler can cancel the switch.
        ''' </summary>
        Public Event SelectedPageChanged As TabPageChangedEventHandler

        Public Sub New()
            _pages = New XtraTabPageCollection(Me)
        End Sub

        Public ReadOnly Property TabPages As XtraTabPageCollection
            Get
                Return _pages
            End Get
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As XtraTabPage
            Get
                Return _pages(index)
            End Get
        End Property

        Public ReadOnly Property AppearancePage As TabControlAppearance
            Get
                Return _appearancePage
            End Get
        End Property

        ''' <summary>The area a page fills: the client area below the tab headers.</summary>
        Public ReadOnly Property PageClientBounds As Rectangle
            Get
                Dim h As Integer = _appearancePage.Header.Font.Height + 8
                Return New Rectangle(1, h + 1, Math.Max(0, ClientSize.Width - 2), Math.Max(0, ClientSize.Height - h - 2))
            End Get
        End Property

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return _selected
            End Get
            Set(ByVal value As XtraTabPage)
                If value Is _selected Then Return
                If value IsNot Nothing AndAlso value.Parent IsNot Me Then Return
                Dim prev As XtraTabPage = _selected
                _selected = value
                For Each p As XtraTabPage In _pages
                    p.Visible = p Is _selected
                Next
                RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs(prev, value))
            End Set
        End Property

        Public Property SelectedTabPageIndex As Integer
            Get
                If _selected Is Nothing Then Return -1
                Return _pages.IndexOf(_selected)
            End Get
            Set(ByVal value As Integer)
                If value >= 0 AndAlso value < _pages.Count Then SelectedTabPage = _pages(value)
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ResumeLayout()
        End Sub

        Friend Sub OnPageVisibleChanged(ByVal page As XtraTabPage)
            If page Is _selected AndAlso Not page.PageVisible Then SelectedTabPage = FirstVisiblePage(page)
        End Sub

        Private Function FirstVisiblePage(ByVal except As XtraTabPage) As XtraTabPage
            For Each p As XtraTabPage In _pages
                If p IsNot except AndAlso p.PageVisible Then Return p
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            If TypeOf e.Control Is XtraTabPage Then
                e.Control.Bounds = PageClientBounds
                e.Control.Visible = _selected Is Nothing
                If _selected Is Nothing Then SelectedTabPage = CType(e.Control, XtraTabPage)
            End If
            MyBase.OnControlAdded(e)
        End Sub

        Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
            If e.Control Is _selected Then SelectedTabPage = FirstVisiblePage(_selected)
            MyBase.OnControlRemoved(e)
        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            Dim r As Rectangle = PageClientBounds
            For Each p As XtraTabPage In _pages
                p.Bounds = r
            Next
            MyBase.OnLayout(levent)
        End Sub
    End Class

End Namespace
