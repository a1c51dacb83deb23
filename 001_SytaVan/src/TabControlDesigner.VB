Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Friend Class TabControlDesigner
    Inherits System.Windows.Forms.Design.ParentControlDesigner

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Private Structure TCHITTESTINFO
        Public pt As Point
        Public flags As TabControlHitTest
    End Structure

    Private Enum TabControlHitTest
        TCHT_NOWHERE = 1
        TCHT_ONITEMICON = 2
        TCHT_ONITEMLABEL = 4
        TCHT_ONITEM = TCHT_ONITEMICON Or TCHT_ONITEMLABEL
    End Enum

    Private m_verbs As System.ComponentModel.Design.DesignerVerbCollection
    Private m_DesignerHost As System.ComponentModel.Design.IDesignerHost
    Private m_SelectionService As System.ComponentModel.Design.ISelectionService
    Const WM_NCHITTEST As Integer = &H84&
    Const HTTRANSPARENT As Integer = (-1)
    Const HTCLIENT As Integer = 1
    Const TCM_HITTEST As Integer = &H130D

    Public Sub New()
        MyBase.New()
        m_verbs = New System.ComponentModel.Design.DesignerVerbCollection
        Dim addVerb As New System.ComponentModel.Design.DesignerVerb("Add Tab", New EventHandler(AddressOf Me.OnAddPage))
        Dim insertVerb As New System.ComponentModel.Design.DesignerVerb("Insert Tab", New EventHandler(AddressOf Me.OnInsertPage))
        Dim removeVerb As New System.ComponentModel.Design.DesignerVerb("Remove Tab", New EventHandler(AddressOf Me.OnRemovePage))
        m_verbs.AddRange(New System.ComponentModel.Design.DesignerVerb() {addVerb, insertVerb, removeVerb})
    End Sub
    Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
        Get
            If m_verbs.Count = 3 Then
                Dim oTabControl As NTSTabControl = CType(Control, NTSTabControl)
                If oTabControl.TabPages.Count > 0 Then
                    m_verbs(1).Enabled = True
                    m_verbs(2).Enabled = True
                Else
                    m_verbs(1).Enabled = False
                    m_verbs(2).Enabled = False
                End If
            End If
            Return m_verbs
        End Get
    End Property

    Public ReadOnly Property DesignerHost() As System.ComponentModel.Design.IDesignerHost
        Get
            If m_DesignerHost Is Nothing Then
                m_DesignerHost = GetService(GetType(System.ComponentModel.Design.IDesignerHost))
            End If
            Return m_DesignerHost
        End Get
    End Property

    Public ReadOnly Property SelectionService() As System.ComponentModel.Design.ISelectionService
        Get
            If m_SelectionService Is Nothing Then
                m_SelectionService = GetService(GetType(System.ComponentModel.Design.ISelectionService))
            End If
            Return m_SelectionService
        End Get
    End Property

    Public Sub OnAddPage(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oTabControl As NTSTabControl = CType(Control, NTSTabControl)
        Dim controlCollection As System.Windows.Forms.Control.ControlCollection = oTabControl.Controls
        RaiseComponentChanging(TypeDescriptor.GetProperties(oTabControl)("TabPages"))
        Dim page As NTSTabPage = CType(DesignerHost.CreateComponent(GetType(NTSTabPage)), NTSTabPage)
        'remove to use the .net default name : tabPagex
        page.Text = page.Name
        oTabControl.TabPages.Add(page)

        RaiseComponentChanged(TypeDescriptor.GetProperties(oTabControl)("TabPages"), controlCollection, oTabControl.TabPages)
        oTabControl.SelectedTabPage = page
        SetVerbs()
    End Sub

    Public Sub OnInsertPage(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oTabControl As NTSTabControl = CType(Control, NTSTabControl)
        Dim controlCollection As System.Windows.Forms.Control.ControlCollection = oTabControl.Controls
        Dim posize As Integer = oTabControl.SelectedTabPageIndex
        RaiseComponentChanging(TypeDescriptor.GetProperties(oTabControl)("TabPages"))
        Dim page As NTSTabPage = CType(DesignerHost.CreateComponent(GetType(NTSTabPage)), NTSTabPage)
        'remove to use the .net default name : tabPagex
        page.Text = page.Name
        ' Memorize tab if remove
        Dim Arraytab(oTabControl.TabPages.Count) As DevExpress.XtraTab.XtraTabPage
        Dim i As Integer
        For i = posize To oTabControl.TabPages.Count - 1
            Arraytab(i) = oTabControl.TabPages(posize)
            oTabControl.TabPages.Remove(oTabControl.TabPages(posize))
        Next
        oTabControl.TabPages.Add(page)
        For i = posize To UBound(Arraytab) - 1
            oTabControl.TabPages.Add(Arraytab(i))
        Next
        RaiseComponentChanged(TypeDescriptor.GetProperties(oTabControl)("TabPages"), controlCollection, oTabControl.TabPages)
        oTabControl.SelectedTabPage = page
        SetVerbs()
    End Sub

    Public Sub OnRemovePage(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oTabControl As NTSTabControl = CType(Control, NTSTabControl)
        Dim controlCollection As System.Windows.Forms.Control.ControlCollection = oTabControl.Controls
        If oTabControl.SelectedTabPageIndex < 0 Then Exit Sub

        RaiseComponentChanging(TypeDescriptor.GetProperties(oTabControl)("TabPages"))
        DesignerHost.DestroyComponent(CType(oTabControl.TabPages(oTabControl.SelectedTabPageIndex), IComponent))
        RaiseComponentChanged(TypeDescriptor.GetProperties(oTabControl)("TabPages"), controlCollection, oTabControl.TabPages)
        SelectionService.SetSelectedComponents(New IComponent() {oTabControl}, System.ComponentModel.Design.SelectionTypes.Auto)
        SetVerbs()
    End Sub
    Private Sub SetVerbs()
        Dim oTabControl As NTSTabControl = CType(Control, NTSTabControl)
        Select Case oTabControl.TabPages.Count
            Case 0
                Verbs(1).Enabled = False
                Verbs(2).Enabled = False
            Case 1
                Verbs(1).Enabled = False
                Verbs(2).Enabled = True
            Case Else
                Verbs(1).Enabled = True
                Verbs(2).Enabled = True
        End Select

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        If m.Msg = WM_NCHITTEST _
            AndAlso m.Result.ToInt64 = HTTRANSPARENT Then
            m.Result = CType(HTCLIENT, IntPtr)
        End If
    End Sub
    Protected Overrides Function GetHitTest(ByVal point As Point) As Boolean
        If (SelectionService.PrimarySelection Is Control) Then
            Dim info As New TCHITTESTINFO
            info.pt = Control.PointToClient(point)
            Dim m As New System.Windows.Forms.Message
            m.HWnd = Control.Handle
            m.Msg = TCM_HITTEST
            Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(info))
            System.Runtime.InteropServices.Marshal.StructureToPtr(info, ptr, False)
            m.LParam = ptr
            MyBase.WndProc(m)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
            If m.Result.ToInt64 <> HTTRANSPARENT Then
                Return info.flags <> TabControlHitTest.TCHT_NOWHERE
            End If
        End If
        Return False
    End Function
    Protected Overrides Sub OnPaintAdornments(ByVal pe As System.Windows.Forms.PaintEventArgs)
    End Sub
    Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
        Get
            'Dockstyle.fill=mask it
            If Me.Control.Dock = DockStyle.Fill Then
                Return Windows.Forms.Design.SelectionRules.Visible
            End If

            Return MyBase.SelectionRules
        End Get
    End Property
End Class
