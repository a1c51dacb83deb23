' Defines the toolbar and menu pieces used with NTSBarManager: a menu item that acts as a plain
' button unless marked as a checkbox, a submenu item, a popup menu that mirrors a submenu's links,
' and a customization form that adds bars and items to a manager. Both item classes send
' Ctrl-modified presses to the manager's parent form for configuration or property display. They
' raise their own EnabledChanged and VisibleChanged events only on real changes, and they read and
' set visibility through their first link. The customization form writes bars and submenu links
' into a list as text, and later parses the selected text back into a bar name and link position,
' so the list format and the parser must stay in step.
Option Strict Off
Option Explicit On
Imports SytaVan.CLN__STD
Imports DevExpress.XtraTab

Public Class NTSBarMenuItem

    Inherits DevExpress.XtraBars.BarCheckItem

    ''' <summary>
    ''' Passed to GestControlProp when a press is made with Ctrl held and neither Shift nor Alt.
    ''' </summary>
    Public EXT As Boolean = False  'Clone dell'item in modalità EXT
    ''' <summary>
    ''' Backing field for NTSIsCheckBox. While False, each place that can leave the item checked
    ''' resets Checked, so the item behaves as a plain button.
    ''' </summary>
    Private NTSIsCheck As Boolean = False
    ''' <summary>
    ''' Raised only by the Visible setter below, and only when the first link's visibility actually
    ''' changes.
    ''' </summary>
    Public Event VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EnabledChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()

        MyBase.New()

        'Funzionalità comune rimasta possibile solo su checkbox 
        If Not NTSIsCheck Then
            ' NTSIsCheck still holds its initializer value here, so Checked is always cleared on
            ' construction.
            Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Clears the check state after each down-state change unless the item is a checkbox.
    ''' </summary>
    Private Sub Me_DownChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles Me.DownChanged
        If Not NTSIsCheck Then
            Checked = False
        End If
    End Sub


    ''' <summary>
    ''' Runs on every press. It resets Checked, handles the Ctrl modifier shortcuts, and then calls
    ''' the focused grid view's Me_Leave handler directly, as if the grid had lost focus.
    ''' </summary>
    Private Sub Me_ItemPress(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles Me.ItemPress

        Dim ctrFocused As Control

        'Funzionalità comune rimasta possibile solo su checkbox 
        If Not NTSIsCheck Then
            Checked = False
        End If

        ' Ctrl+Shift, with or without Alt, opens group configuration. The next test needs Ctrl
        ' without Shift or Alt, so Ctrl alone shows properties and Ctrl+Alt triggers neither.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            'Configurazione di gruppo
            CType(Manager, NTSBarManager).FrmParent.GestConfig(Me)
        End If
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) <> Keys.Shift And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
            'Visualizzazione proprietà del controllo in modalità EXT 
            CType(Manager, NTSBarManager).FrmParent.GestControlProp(Me, EXT, Nothing, Nothing)
        End If

        'Quando si preme su un toolbarItem, si forza il Leave del control che ha il focus
        ctrFocused = CType(Manager, NTSBarManager).FrmParent.NTSFindControlFocused(CType(Manager, NTSBarManager).FrmParent)
        ' When no focused control is found, no Leave is forced and the press ends here.
        If Not ctrFocused Is Nothing Then

            'Al momento gestito solo grid di anteprima stampa
            If ctrFocused.GetType.ToString.IndexOf("NTSGrid") > -1 Then
                If CType(ctrFocused, NTSGrid).Views.Count > 0 Then
                    CType(CType(ctrFocused, NTSGrid).Views(0), NTSGridView).Me_Leave(CType(CType(ctrFocused, NTSGrid).Views(0), NTSGridView), Nothing)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Setting False also clears Checked immediately, so a non-checkbox item is never left checked.
    ''' </summary>
    Public Property NTSIsCheckBox() As Boolean

        Get
            Return NTSIsCheck
        End Get
        Set(ByVal Value As Boolean)
            NTSIsCheck = Value
            If Not NTSIsCheck Then
                Checked = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' EnabledChanged fires only when the value differs, so assigning the same value again raises
    ''' nothing.
    ''' </summary>
    Public Overrides Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            If Not (MyBase.Enabled = Value) Then
                MyBase.Enabled = Value    'Implicita fa anche Links(0).Enabled = Value
                RaiseEvent EnabledChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works through the first link only. With no links, the getter reports True and the setter
    ''' does nothing and raises no event.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            'MyBase.Visible non funziona sui toplivelmenu
            If Links.Count > 0 Then
                Return CType(Links(0), DevExpress.XtraBars.BarItemLink).Visible
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)

            If Links.Count > 0 Then
                If Not (CType(Links(0), DevExpress.XtraBars.BarItemLink).Visible = Value) Then
                    CType(Links(0), DevExpress.XtraBars.BarItemLink).Visible = Value
                    RaiseEvent VisibleChanged(Me, EventArgs.Empty)
                End If
            End If

            'MyBase.visible = value assegna la visibilità a tutti i link in cascata senza 
            ' aggiornare link(0)

        End Set
    End Property

    ''' <summary>
    ''' Detaches the Handles-clause handlers before the base class disposes the item.
    ''' </summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Me.ItemPress, AddressOf Me_ItemPress
            RemoveHandler Me.DownChanged, AddressOf Me_DownChanged
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private strGlyphPath As String = ""
    ''' <summary>
    ''' The path is stored even when it is blank or missing. The glyph is replaced only when the
    ''' trimmed path is non-empty and the file exists; otherwise the current glyph is kept.
    ''' </summary>
    Public Property GlyphPath() As String

        Get
            Return strGlyphPath
        End Get
        Set(ByVal Value As String)

            strGlyphPath = Value
            If strGlyphPath.Trim <> "" Then
                If System.IO.File.Exists(strGlyphPath) Then
                    Glyph = System.Drawing.Image.FromFile(strGlyphPath)
                End If
            End If
        End Set

    End Property

    ''' <summary>
    ''' Raises the item's click from code, but only when Enabled and the first-link Visible are both
    ''' True; with no links, Visible counts as True. Any exception from the click is caught and
    ''' discarded, so callers get no failure signal.
    ''' </summary>
    Public Sub IS_NTSClick()
        Try
            If Enabled And Visible Then
                MyBase.OnClick(Nothing)
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class

''' <summary>
''' Submenu counterpart of NTSBarMenuItem, with the same modifier shortcuts, change events,
''' first-link visibility and glyph loading. It adds a design-time type check on newly added links
''' and a script hook that runs on every press.
''' </summary>
Public Class NTSBarSubItem
    Inherits DevExpress.XtraBars.BarSubItem
    Public EXT As Boolean = False 'Clone dell'item in modalità EXT
    Public Event VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EnabledChanged(ByVal sender As Object, ByVal e As EventArgs)

    Private Sub Me_LinkAdded(ByVal sender As Object, ByVal e As DevExpress.XtraBars.LinkEventArgs) Handles Me.LinkAdded
        ' The type name is upper-cased, so any item whose full type name contains NTS in any case
        ' passes. Outside design mode nothing is checked.
        If CType(e.Link.Item, Object).GetType.ToString.ToUpper.IndexOf("NTS") = -1 And Me.DesignMode Then
            MsgBox("ATTENZIONE: il nuovo item di toolbar (o menu) '" & CType(e.Link.Item, Object).GetType.ToString _
                  & "' non è di tipo NTS: SOSTITUIRLO!!!!!!!!!!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
    End Sub


    Private Sub Me_ItemPress(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles Me.ItemPress
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            CType(Manager, NTSBarManager).FrmParent.GestConfig(Me)
        End If
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) <> Keys.Shift And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
            CType(Manager, NTSBarManager).FrmParent.GestControlProp(Me, EXT, Nothing, Nothing)
        End If
        ' Runs after the modifier checks on every press, with a script name built from the item
        ' name. For example, an item named mnuFile runs mnuFile_Click.
        CType(Manager, NTSBarManager).FrmParent.NTSScriptExec(Me.Name.ToString & "_Click", Me, Nothing)
    End Sub
    Public Overrides Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            If Not (MyBase.Enabled = Value) Then
                MyBase.Enabled = Value   'Implicita fa anche Links(0).Enabled = Value
                RaiseEvent EnabledChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property
    Public Property Visible() As Boolean
        Get
            'MyBase.Visible non funziona sui toplivelmenu
            If Links.Count > 0 Then
                Return CType(Links(0), DevExpress.XtraBars.BarItemLink).Visible
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)

            If Links.Count > 0 Then
                If Not (CType(Links(0), DevExpress.XtraBars.BarItemLink).Visible = Value) Then
                    CType(Links(0), DevExpress.XtraBars.BarItemLink).Visible = Value
                    RaiseEvent VisibleChanged(Me, EventArgs.Empty)
                End If
            End If

            'MyBase.visible = value assegna la visibilità a tutti i link in cascata senza 
            ' aggiornare link(0)

        End Set
    End Property

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Me.LinkAdded, AddressOf Me_LinkAdded
            RemoveHandler Me.ItemPress, AddressOf Me_ItemPress
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private strGlyphPath As String = ""
    Public Property GlyphPath() As String

        Get
            Return strGlyphPath
        End Get
        Set(ByVal Value As String)

            strGlyphPath = Value
            If strGlyphPath.Trim <> "" Then
                If System.IO.File.Exists(strGlyphPath) Then
                    Glyph = System.Drawing.Image.FromFile(strGlyphPath)
                End If
            End If
        End Set

    End Property

    ''' <summary>
    ''' Same guard and the same silent exception handling as NTSBarMenuItem.IS_NTSClick.
    ''' </summary>
    Public Sub IS_NTSClick()
        Try
            If Enabled And Visible Then
                MyBase.OnClick(Nothing)
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class

''' <summary>
''' Replaces the standard customization page with a simple panel. A list of bars and submenu links
''' sits on the left, with buttons to add bars and items to the manager passed to the constructor.
''' </summary>
Public Class NTSCustomizationForm

    Inherits DevExpress.XtraBars.Customization.CustomizationForm

    Private barMan As NTSBarManager
    Private pnMain As DevExpress.XtraEditors.PanelControl
    Private cmdAddToolbar As DevExpress.XtraEditors.SimpleButton
    Private cmdAddMenu As DevExpress.XtraEditors.SimpleButton
    Private cmdAddButtonItem As DevExpress.XtraEditors.SimpleButton
    Private cmdAddSubMenuItem As DevExpress.XtraEditors.SimpleButton
    Private cmdAddMenuItem As DevExpress.XtraEditors.SimpleButton
    Private lbLabel As System.Windows.Forms.Label
    Private liToolbar As DevExpress.XtraEditors.ListBoxControl

    Public Sub New(ByVal AManager As NTSBarManager)
        MyBase.New()
         
        Me.barMan = AManager
        ' The base tab control is hidden, and the new panel takes its height and the form's width,
        ' so the panel fills the same space.
        LManager.tabControl.Visible = False

        pnMain = New DevExpress.XtraEditors.PanelControl
        pnMain.Size = LManager.tabControl.Size
        pnMain.Width = Me.Width

        'Add Toolbar
        cmdAddToolbar = New DevExpress.XtraEditors.SimpleButton
        cmdAddToolbar.Text = "Add Toolbar"
        cmdAddToolbar.Top = 10
        cmdAddToolbar.Left = 250
        cmdAddToolbar.Width = 100
        AddHandler cmdAddToolbar.Click, AddressOf cmdAddToolbar_Click
        pnMain.Controls.Add(cmdAddToolbar)


        'Add Menu
        cmdAddMenu = New DevExpress.XtraEditors.SimpleButton
        cmdAddMenu.Text = "Add Menu"
        cmdAddMenu.Top = 40
        cmdAddMenu.Left = 250
        cmdAddMenu.Width = 100
        AddHandler cmdAddMenu.Click, AddressOf cmdAddMenu_Click
        pnMain.Controls.Add(cmdAddMenu)

        'Carica la lista delle toolbar e menu
        liToolbar = New DevExpress.XtraEditors.ListBoxControl
        liToolbar.Top = 10
        liToolbar.Left = 10
        liToolbar.Height = 200
        liToolbar.Width = 200

        lbLabel = New System.Windows.Forms.Label
        lbLabel.AutoSize = True
        lbLabel.Text = "Per rimuovere un item, selezionarlo quindi 'CANC'"
        lbLabel.Top = 230
        lbLabel.Left = 10


        'Add Button Item
        cmdAddButtonItem = New DevExpress.XtraEditors.SimpleButton
        cmdAddButtonItem.Text = "Add Button Item"
        cmdAddButtonItem.Top = 100
        cmdAddButtonItem.Left = 230
        cmdAddButtonItem.Width = 130
        AddHandler cmdAddButtonItem.Click, AddressOf cmdAddButtonItem_Click
        pnMain.Controls.Add(cmdAddButtonItem)


        'Add Menu Item
        cmdAddMenuItem = New DevExpress.XtraEditors.SimpleButton
        cmdAddMenuItem.Text = "Add Menu Item"
        cmdAddMenuItem.Top = 130
        cmdAddMenuItem.Left = 230
        cmdAddMenuItem.Width = 130
        AddHandler cmdAddMenuItem.Click, AddressOf cmdAddMenuItem_Click
        pnMain.Controls.Add(cmdAddMenuItem)

        'Add SubMenu Item
        cmdAddSubMenuItem = New DevExpress.XtraEditors.SimpleButton
        cmdAddSubMenuItem.Text = "Add Submenu Item"
        cmdAddSubMenuItem.Top = 160
        cmdAddSubMenuItem.Left = 230
        cmdAddSubMenuItem.Width = 130
        AddHandler cmdAddSubMenuItem.Click, AddressOf cmdAddSubMenuItem_Click
        pnMain.Controls.Add(cmdAddSubMenuItem)

        ' The list is filled before it is placed on the panel. AddBar, and AddItem for submenus,
        ' call CaricaListBox again after changes that affect its content.
        CaricaListBox()
        pnMain.Controls.Add(liToolbar)
        pnMain.Controls.Add(lbLabel)

        LManager.Controls.Add(pnMain)
    End Sub

    Private Sub cmdAddToolbar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AddBar(False)
    End Sub

    Private Sub cmdAddMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AddBar(True)
    End Sub

    ''' <summary>
    ''' AddItem codes: 0 is a button item, 1 is a menu item and 2 is a submenu item.
    ''' </summary>
    Private Sub cmdAddButtonItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AddItem(0)
    End Sub

    Private Sub cmdAddMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AddItem(1)
    End Sub

    Private Sub cmdAddSubMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AddItem(2)
    End Sub

    ''' <summary>
    ''' Adds a toolbar or the single main menu. A toolbar goes one row below the highest DockRow in
    ''' use and gets that row number appended to its name when the row is above 0.
    ''' </summary>
    Private Sub AddBar(ByVal bMenu As Boolean)
        Dim strNome As String = ""
        Dim i As Integer
        Dim maxRow As Integer

        If bMenu Then
            'Solo un menu è autorizzato
            If Not barMan.MainMenu Is Nothing Then
                MsgBox("Impossibile aggiungere più di un menu", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If


        ' Example: bars in DockRow 0 and 1 give maxRow 2, so a toolbar named tlbMain becomes
        ' tlbMain2 on row 2. With no bars, maxRow becomes 0 and no suffix is added.
        maxRow = -1
        For i = 0 To barMan.Bars.Count() - 1
            If barMan.Bars(i).DockRow > maxRow Then
                maxRow = barMan.Bars(i).DockRow
            End If
        Next
        maxRow += 1
        strNome = InputBox("Inserire il nome della nuova Toolbar/Menu", "New Toolbar/Menu", IIf(bMenu, "mnuMain", "tlbMain").ToString)
        ' Cancelling the input box or clearing the name gives an empty string, which aborts before
        ' anything is created.
        If strNome = "" Then
            Exit Sub
        End If

        Dim barNew As New NTSBar
        barNew.DockCol = 0
        barNew.DockRow = maxRow
        ' The menu always goes on row 0 under the exact name typed, replacing the row assigned
        ' just above.
        If bMenu Then
            barNew.DockRow = 0
            barNew.BarName = strNome
            barNew.Text = strNome
        Else
            barNew.DockRow = maxRow
            barNew.BarName = strNome & IIf(maxRow > 0, maxRow, "").ToString
            barNew.Text = strNome & IIf(maxRow > 0, maxRow, "").ToString
        End If
        barNew.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        barNew.OptionsBar.MultiLine = False
        barNew.OptionsBar.UseWholeRow = True


        ' BeginUpdate and EndUpdate bracket both the add and the MainMenu assignment, so the
        ' manager takes them as one update.
        barMan.BeginUpdate()
        barMan.Bars.AddRange(New DevExpress.XtraBars.Bar() {barNew})
        If bMenu Then
            barMan.MainMenu = barNew
        End If
        barMan.EndUpdate()

        CaricaListBox()

    End Sub

    ''' <summary>
    ''' Adds an item to the bar selected in the list, or into a submenu when a submenu entry is
    ''' selected. The bar name and link index are recovered from the entry text written by
    ''' CaricaListBox.
    ''' </summary>
    Private Sub AddItem(ByVal nTipo As Integer)
        Dim intPos1, intPos2, nTrovaIndex As Integer
        Dim btm As DevExpress.XtraBars.BarItem

        If liToolbar.Items.Count = 0 Then
            MsgBox("Inserire prima una Toolbar o un Menu", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If liToolbar.SelectedIndex = -1 Then
            MsgBox("Selezionare prima una Toolbar o un Menu", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim nomeBarra As String = liToolbar.SelectedItem.ToString
        ' Both entry formats start with the bar name followed by the first " - ", so this yields
        ' the bar name for either format.
        nomeBarra = nomeBarra.Substring(0, nomeBarra.IndexOf(" - "))


        Dim strNome As String = ""
        strNome = InputBox("Inserire la Caption del nuovo Button/Menu", "New Toolbar/Menu", "")
        If strNome = "" Then
            Exit Sub
        End If

        If nTipo = 0 Or nTipo = 1 Then

            ' A menu item is refused on any bar other than the main menu unless the selected entry
            ' is a submenu link. Button items have no such limit.
            If nTipo = 1 And Not CType(barMan.Bars(nomeBarra), Object).Equals(barMan.MainMenu) And liToolbar.SelectedItem.ToString.IndexOf(" - Item: ") = -1 Then
                MsgBox("NTSMenuItem possono essere inseriti solo sul menù principale o in subMenu", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            If nTipo = 0 Then
                btm = New NTSBarButtonItem
            Else
                btm = New NTSBarMenuItem
            End If

            btm.Id = barMan.GetNewItemId
            btm.Name = strNome
            btm.Caption = strNome
            Me.barMan.Container.Add(btm)

            If liToolbar.SelectedItem.ToString.IndexOf(" - Item: ") > -1 Then
                'Add to subMenu
                intPos1 = liToolbar.SelectedItem.ToString.IndexOf(" - Item: ") + 9
                intPos2 = liToolbar.SelectedItem.ToString.IndexOf(" - ", intPos1)
                ' Example: for the entry "mnuMain - Item: 3 - File", intPos1 lands just past " -
                ' Item: " (9 characters) and intPos2 at the following " - ". That gives link index
                ' 3, the position CaricaListBox recorded.
                nTrovaIndex = CInt(liToolbar.SelectedItem.ToString.Substring(intPos1, intPos2 - intPos1).Trim)
                CType(CType(barMan.Bars(nomeBarra).ItemLinks(nTrovaIndex).Item, NTSBarSubItem), DevExpress.XtraBars.BarCustomContainerItem).ItemLinks.Add(btm)
            Else
                ' New links are appended, so the link positions already shown in the list stay
                ' valid, and the list is not reloaded for buttons or menu items.
                barMan.Bars(nomeBarra).ItemLinks.Add(btm)
            End If


        End If

        ' A submenu is always added directly to the selected bar, even when a submenu entry is
        ' selected. The list is then reloaded so the new submenu can be chosen as a target.
        If nTipo = 2 Then
            Dim btSub As New NTSBarSubItem
            btSub.Id = barMan.GetNewItemId
            btSub.Name = strNome
            btSub.Caption = strNome

            Me.barMan.Container.Add(btSub)

            barMan.Bars(nomeBarra).ItemLinks.Add(btSub)
            CaricaListBox()

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the list with one "BarName - TypeName" entry per bar. Each is followed by a
    ''' "BarName - Item: N - Caption" entry for every submenu link of that bar.
    ''' </summary>
    Private Sub CaricaListBox()
        Dim nIndex As Integer
        Dim intPos1 As Integer

        liToolbar.Items.Clear()
        For nIndex = 0 To barMan.Bars.Count() - 1
            liToolbar.Items.Add(barMan.Bars(nIndex).BarName.ToString & " - " & CType(barMan.Bars(nIndex), Object).GetType.ToString)
            For intPos1 = 0 To barMan.Bars(nIndex).ItemLinks.Count - 1
                ' Only links whose item type name contains "NTSBarSubItem" are listed as
                ' targets. Their number is the link position used by AddItem.
                If CType(barMan.Bars(nIndex).ItemLinks(intPos1).Item, Object).GetType.ToString.IndexOf("NTSBarSubItem") > -1 Then
                    liToolbar.Items.Add(barMan.Bars(nIndex).BarName.ToString & " - Item: " & intPos1.ToString & " - " & barMan.Bars(nIndex).ItemLinks(intPos1).Item.Caption)
                End If
            Next
        Next

    End Sub

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler cmdAddToolbar.Click, AddressOf cmdAddToolbar_Click
            RemoveHandler cmdAddMenu.Click, AddressOf cmdAddMenu_Click
            RemoveHandler cmdAddButtonItem.Click, AddressOf cmdAddButtonItem_Click
            RemoveHandler cmdAddMenuItem.Click, AddressOf cmdAddMenuItem_Click
            RemoveHandler cmdAddSubMenuItem.Click, AddressOf cmdAddSubMenuItem_Click
        End If

        MyBase.Dispose(disposing)
    End Sub

End Class

''' <summary>
''' A popup that shows a submenu's links by copying them in when it opens and removing them when it
''' closes.
''' </summary>
Public Class NTSPopupMenu
    Inherits DevExpress.XtraBars.PopupMenu
    Private mnuParent As NTSBarSubItem

    ''' <summary>
    ''' The submenu whose links are mirrored. BeforePopup reads it each time the popup opens.
    ''' </summary>
    Public Property NTSSubMenuItem() As NTSBarSubItem
        Get
            Return mnuParent
        End Get
        Set(ByVal Value As NTSBarSubItem)
            mnuParent = Value
        End Set
    End Property


    Private Sub Me_BeforePopup(ByVal sender As Object, ByVal e As EventArgs) Handles Me.BeforePopup
        Dim i As Integer

        ' Links are copied by position, so Me.ItemLinks(i) matches the parent's link i only
        ' because CloseUp empties this menu each time. If a popup opens without a prior CloseUp,
        ' the indexes shift and state is copied onto the wrong links. NTSSubMenuItem must be
        ' set before the popup opens, otherwise mnuParent is Nothing and this loop throws.
        For i = 0 To CType(mnuParent, DevExpress.XtraBars.BarCustomContainerItem).ItemLinks.Count - 1
            ItemLinks.Add(CType(mnuParent, DevExpress.XtraBars.BarCustomContainerItem).ItemLinks(i).Item)
            ' Enabled is set on the item, which the parent's link also points to, while visibility
            ' is set only on this popup's own link.
            Me.ItemLinks(i).Item.Enabled = CType(mnuParent, DevExpress.XtraBars.BarCustomContainerItem).ItemLinks(i).Enabled
            Me.ItemLinks(i).Visible = CType(mnuParent, DevExpress.XtraBars.BarCustomContainerItem).ItemLinks(i).Visible
            ' The new link is the last one, so the group separator lands at the same position as
            ' in the parent.
            If CType(mnuParent, DevExpress.XtraBars.BarCustomContainerItem).ItemLinks(i).BeginGroup = True Then
                Me.ItemLinks(Me.ItemLinks.Count - 1).BeginGroup = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Emptying the links here lets the next BeforePopup rebuild them from the parent's current
    ''' state.
    ''' </summary>
    Private Sub Me_CloseUp(ByVal sender As Object, ByVal e As EventArgs) Handles Me.CloseUp
        ItemLinks.Clear()
    End Sub

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Me.CloseUp, AddressOf Me_CloseUp
            RemoveHandler Me.BeforePopup, AddressOf Me_BeforePopup
        End If

        MyBase.Dispose(disposing)
    End Sub

End Class
