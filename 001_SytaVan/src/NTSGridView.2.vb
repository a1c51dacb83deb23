' Extends the DevExpress GridView with the host application's grid behaviour. The constructor sets
' the default navigation and view options and connects the view's events to its handlers.
' NTSSetParam must then run once the grid sits on a FRM__CHIL form: it stores the menu and
' application objects, takes colours from that form, and registers the grid in the form's list. It
' also adds a hidden combo ListBox, loads the checkbox images and builds the vertical layout menu.
' The properties wrap the insert, row-height and editable settings, and the routines handle new
' rows, entering and leaving the grid, and committing the current cell.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports System.Globalization.CultureInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraPrinting
Imports SytaVan.CLN__STD

Partial Public Class NTSGridView
    Inherits GridView
#Region "Proprietà"
    Public strNomeCampo As String = ""
    Private strFindText As String = ""
    Private bAllowInsert As Boolean = True
    Private bAllowUpdate As Boolean = True
    Private bAllowDelete As Boolean = True
    Private bRipristinoRigaInCorso As Boolean = False
    Private mnuPop As New NTSPopupMenu
    Public bRunZoom As Boolean = False
    Public strTextZoom As String = ""
    Public bNoValidateDataChangeFromDataTable As Boolean = False
    Public bGestCtrlAltClick As Boolean = True
    Private bListInVis As Boolean = False
    ''' <summary>
    ''' Minimum row height. The constructor uses it as the starting RowHeight, and the MinRowHeight
    ''' setter can raise it.
    ''' </summary>
    Private nMinRowHeight As Int32 = 14
    Public strColEdited As String = ""
    Public nRowEditer As Int32 = 0
    Friend bColumnfilter As Boolean = False
    Dim dttProp As New DataTable
    'Gestione immagine checkbox in edit
    Public NTSValidaCellaName As String = ""
    ''' <summary>
    ''' True only while NTSSalvaCella is moving focus between columns. The Finally block resets it
    ''' even when that move throws.
    ''' </summary>
    Private bInSalvaCella As Boolean = False
    Private strGroupByBoxCorrente As String = ""
#Region "Gestione Resize Row Default 20"
    Private strCol As String = ""
#End Region
#Region "Gestione Ctrl+X+C+V"
    Private nLastrow As Integer = -1
    Private strLastCol As String = ""
#End Region
    Private strLastSortInSession As String = ""
    Private nPosColFixed As Integer = 0
    Private dtLastCtrl As DateTime = Date.Now
    Public IS_bInGridNewRow As Boolean = False
    ''' <summary>
    ''' Sentinel handle compared with FocusedRowHandle in Me_Enter to pick the new-item row when no
    ''' real row can be focused.
    ''' </summary>
    Private NUOVA_RIGA As Integer = -999998
    ''' <summary>
    ''' Sentinel handle meaning no focused row. Me_Enter compares FocusedRowHandle against it to
    ''' decide whether to pick a starting row.
    ''' </summary>
    Private NESSUNA_RIGA As Integer = -999999

    Private bInAggliMemoDx As Boolean = False
    Public DisablePnDX As Boolean = False
    Public IS_strColumnsSend As String = ""
    Public IS_ColumnSort As String = ""

#End Region
#Region "Costruttore e Setup"
    Public Sub New()
        'PARTE COME CAMPOAREA
        OptionsNavigation.EnterMoveNextColumn = True
        OptionsNavigation.UseTabKey = False
        OptionsView.ShowGroupPanel = False
        OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
        OptionsCustomization.AllowRowSizing = True
        OptionsSelection.EnableAppearanceFocusedRow = False
        OptionsView.ColumnAutoWidth = False
        RowHeight = nMinRowHeight
        OptionsFilter.AllowFilterEditor = False
        ' Each view event is routed to its handler. GotFocus goes to Me_Enter, so the first-row
        ' and first-column choice runs every time the grid gains focus.
        AddHandler Me.GotFocus, AddressOf Me_Enter
        AddHandler Me.RowCellStyle, AddressOf Me_RowCellStyle
        AddHandler Me.KeyDown, AddressOf Me_KeyDown
        AddHandler Me.KeyUp, AddressOf Me_KeyUp
        AddHandler Me.Click, AddressOf Me_Click
        AddHandler Me.MouseDown, AddressOf Me_MouseDown
        AddHandler Me.InvalidValueException, AddressOf Me_InvalidValueException
        AddHandler Me.BeforeLeaveRow, AddressOf Me_BeforeLeaveRow
        AddHandler Me.FocusedRowChanged, AddressOf Me_FocusedRowChanged
        AddHandler Me.FocusedColumnChanged, AddressOf Me_FocusedColumnChanged
        AddHandler Me.CellValueChanged, AddressOf Me_CellValueChanged
        AddHandler Me.CellValueChanging, AddressOf Me_CellValueChanging
        AddHandler Me.RowUpdated, AddressOf NTSGridView_RowUpdated
        AddHandler Me.LeftCoordChanged, AddressOf Me_LeftCoordChanged
        AddHandler Me.TopRowChanged, AddressOf Me_TopRowChanged
        AddHandler Me.MouseWheel, AddressOf Me_MouseWheel
        AddHandler Me.ColumnFilterChanged, AddressOf Me_ColumnFilterChanged
        AddHandler Me.ColumnWidthChanged, AddressOf NTSGridView_ColumnWidthChanged
    End Sub
    ''' <summary>
    ''' Precondition: GridControl.FindForm must return a FRM__CHIL, or the DirectCast calls below
    ''' throw. The grid takes the form's current-row and current-cell colours and adds itself to the
    ''' form's grvTotal list.
    ''' </summary>
    Public Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeGriglia As String)
        oMenu = Menu
        oApp = oMenu.App
        strNomeCampo = NomeGriglia
        GridControl.AllowDrop = True
        'imposta i parametri che mi permettono il salvataggio della struttura (ordine colonne e sort per colonna)
        NTSStandardSetupColumnsSave()
        'Standardizza la gestione delle griglie mappate
        rgbRigaCorrente = DirectCast(GridControl.FindForm, FRM__CHIL).rgbRigaCorrente
        rgbCampoCorrente = DirectCast(GridControl.FindForm, FRM__CHIL).rgbCampoCorrente
        DirectCast(GridControl.FindForm, FRM__CHIL).grvTotal.Add(GridControl)

        OptionsSelection.EnableAppearanceFocusedRow = True
        Appearance.FocusedRow.Options.UseBackColor = True
        Appearance.FocusedRow.BackColor = rgbRigaCorrente

        ' Uses black text when the focused-row colour is light. For example, RGB (255,255,150)
        ' fails the all-above-200 test, but its sum of 660 is over 650, so the text turns black.
        ' RGB (255,255,140) sums to exactly 650 and keeps the default text colour.
        If (rgbRigaCorrente.R > 200 AndAlso rgbRigaCorrente.G > 200 AndAlso rgbRigaCorrente.B > 200) OrElse _
           NTSCInt(rgbRigaCorrente.R) + NTSCInt(rgbRigaCorrente.G) + NTSCInt(rgbRigaCorrente.B) > 650 Then
            Appearance.FocusedRow.Options.UseForeColor = True
            Appearance.FocusedRow.ForeColor = Color.Black
        End If
        OptionsCustomization.AllowColumnMoving = False
        Appearance.FocusedCell.BackColor = Color.FloralWhite
        GridControl.UseEmbeddedNavigator = False
        OptionsNavigation.UseTabKey = True

        HorzScrollStep = 20
        IndicatorWidth = 21
        ColumnPanelRowHeight = 20

#Region "Gestione Combo"
        ' The combo list starts hidden and has no tab stop. It is parented to the grid, and a
        ' click on the list, a click on the view or a resize of the form closes it.
        liListCmb = New System.Windows.Forms.ListBox
        liListCmb.Name = "LI"
        liListCmb.Parent = GridControl
        liListCmb.Dock = DockStyle.None
        liListCmb.BackColor = System.Drawing.SystemColors.Info
        liListCmb.Visible = False
        liListCmb.TabStop = False
        bListInVis = False
        AddHandler liListCmb.VisibleChanged, AddressOf liListCmb_VisibleChanged
        AddHandler liListCmb.Click, AddressOf CloseliListCmb
        AddHandler liListCmb.SelectedValueChanged, AddressOf liListCmb_SelectedValueChanged
#End Region


        AddHandler Me.Click, AddressOf CloseliListCmb
        AddHandler GridControl.FindForm().Resize, AddressOf CloseliListCmb

        ' A failure to load either image is swallowed, so setup goes on and the image fields keep
        ' their previous values.
        Try
            imgCkon = Bitmap.FromFile(oMenu.oApp.ChildImageDir & "\ckon.gif")
            imgCkoff = Bitmap.FromFile(oMenu.oApp.ChildImageDir & "\ckoff.gif")
        Catch ex As Exception
        End Try

        'riquadro grigio con triangolino sulla riga da filtrare 16/06/2011
        DirectCast(GridControl, NTSGrid).NTSGrid_Resize(GridControl, Nothing)

        ' With no form the method stops here. The forms FRM__SCOP, FRM__GCTL and FRM__GCGR never
        ' get the vertical menu. Other grids are skipped if a menu already exists or the row
        ' indicator is hidden.
        Dim frm As Form = GridControl.FindForm
        If frm Is Nothing Then Exit Sub
        Select Case frm.Name
            Case "FRM__SCOP", "FRM__GCTL", "FRM__GCGR"
            Case Else
                If DirectCast(GridControl, NTSGrid).xxMenu IsNot Nothing Then Exit Sub
                If OptionsView.ShowIndicator = False Then Exit Sub
                DirectCast(GridControl, NTSGrid).xxMenu = New NTSGrMenuVert
                With DirectCast(GridControl, NTSGrid).xxMenu
                    .grvParent = Me
                    .BackColor = frm.BackColor

                    ' The menu's offset depends on the active look-and-feel. With
                    ' ColumnPanelRowHeight 20 and IndicatorWidth 21: UltraFlat gives top 22 and
                    ' width 20, Flat and Style3D give top 22 and width 21, Office2003 gives top 24
                    ' and width 21, and Skin gives top 25 and width 20.
                    Select Case GridControl.LookAndFeel.ActiveStyle
                        Case DevExpress.LookAndFeel.ActiveLookAndFeelStyle.Flat, DevExpress.LookAndFeel.ActiveLookAndFeelStyle.UltraFlat, DevExpress.LookAndFeel.ActiveLookAndFeelStyle.Style3D
                            .Top = ColumnPanelRowHeight + 2
                            .Left = 1
                            .Width = IndicatorWidth - CInt(IIf(GridControl.LookAndFeel.ActiveStyle = ActiveLookAndFeelStyle.UltraFlat, 1, 0))
                        Case DevExpress.LookAndFeel.ActiveLookAndFeelStyle.Office2003
                            .Top = ColumnPanelRowHeight + 4
                            .Left = 1
                            .Width = IndicatorWidth
                        Case DevExpress.LookAndFeel.ActiveLookAndFeelStyle.Skin
                            .Top = ColumnPanelRowHeight + 5
                            .Left = 1
                            .Width = IndicatorWidth - 1
                        Case Else
                            .Top = ColumnPanelRowHeight + 5
                            .Left = 2
                            .Width = IndicatorWidth - 1
                    End Select
                    ' The menu fills the grid's height below its top, with a one-pixel margin, and
                    ' is anchored so it stretches when the grid resizes. Tag keeps the computed
                    ' top. Resize runs again now that the menu exists.
                    .Height = GridControl.Height - .Top - 1
                    .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
                    .Parent = GridControl
                    .Tag = .Top
                End With
                DirectCast(GridControl, NTSGrid).NTSGrid_Resize(GridControl, Nothing)
                DirectCast(GridControl, NTSGrid).xxMenu.CaricaListaLayout()
        End Select
    End Sub
    ''' <summary>
    ''' Values of 14 or less are ignored. The limit is fixed here and does not follow MinRowHeight.
    ''' </summary>
    Public Sub SetRowHeight(ByVal value As Integer)
        If value > 14 Then
            RowHeight = value
        End If
    End Sub
    Public Property MinRowHeight() As Int32
        Get
            Return nMinRowHeight
        End Get
        Set(ByVal value As Int32)
            ' Raising the minimum grows RowHeight when it is smaller. Lowering the minimum never
            ' shrinks RowHeight.
            nMinRowHeight = value
            If RowHeight < value Then RowHeight = value
        End Set
    End Property
    Public Property NTSAllowInsert() As Boolean
        Get
            Return bAllowInsert
        End Get
        Set(ByVal value As Boolean)
            ' The new-item row and the column sort/filter state are reapplied on every set.
            ' NTSAllowInsertChanged is raised only when the value really changes. Allowing insert
            ' puts the new-item row at the bottom and disables column sort/filter. Denying it
            ' removes that row and re-enables sort/filter.
            Dim bChange As Boolean = False
            If bAllowInsert <> value Then bChange = True
            bAllowInsert = value
            Select Case bAllowInsert
                Case True
                    OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
                    DisableColumnSortFilter()
                Case Else
                    OptionsView.NewItemRowPosition = NewItemRowPosition.None
                    EnableColumnSortFilter(False)
            End Select
            If bChange Then RaiseEvent NTSAllowInsertChanged(Me, EventArgs.Empty)
        End Set
    End Property
    Public Property NTSAllowUpdate() As Boolean
        Get
            Return bAllowUpdate
        End Get
        Set(ByVal value As Boolean)
            ' Only stored here. Setting this flag has no effect on the view by itself.
            bAllowUpdate = value
        End Set
    End Property
    Public Property NTSAllowDelete() As Boolean
        Get
            Return bAllowDelete
        End Get
        Set(ByVal value As Boolean)
            ' Only stored here, like NTSAllowUpdate.
            bAllowDelete = value
        End Set
    End Property
    Public Overloads Property Enabled As Boolean
        Get
            Return OptionsBehavior.Editable
        End Get
        Set(ByVal value As Boolean)
            ' Enabled is mapped onto OptionsBehavior.Editable. EnableChanged is raised on every
            ' set, with the GridControl as sender rather than the view.
            OptionsBehavior.Editable = value
            RaiseEvent EnableChanged(GridControl, EventArgs.Empty)
        End Set
    End Property
    Public Overloads ReadOnly Property Focused As Boolean
        Get
            ' True when the GridControl or any of its child controls, such as an active editor,
            ' holds focus.
            Return GridControl.ContainsFocus
        End Get
    End Property
    Public ReadOnly Property NTSRipristinoRigaInCorso() As Boolean
        Get
            Return bRipristinoRigaInCorso
        End Get
    End Property
    Public Property NTSMenuContext As NTSBarSubItem
        Get
            Return mnuPop.NTSSubMenuItem
        End Get
        Set(ByVal value As NTSBarSubItem)
            ' The popup takes its bar manager from the submenu item, or clears the manager when
            ' the item is Nothing. A default name is given only if none is set yet.
            mnuPop.NTSSubMenuItem = value
            If value IsNot Nothing Then
                mnuPop.Manager = value.Manager
            Else
                mnuPop.Manager = Nothing
            End If
            If mnuPop.Name = "" Then mnuPop.Name = "NTSGridContextMenuPop"
        End Set
    End Property
#End Region
#Region "Routine Standard"
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Sub Me_NewRow()
        ' The data source must be a BindingSource wrapping a DataTable, or the DirectCast fails
        ' and GestError handles it. The loop climbs to the top-level parent, which is cast to
        ' FRM__CHIL to apply the grid's default values. NTSNewRow is raised only after that
        ' succeeds.
        Dim i As Int32 = 0
        Dim dtrRows As DataRow() = Nothing
        Try
            With Me
                If .DataSource Is Nothing Then Exit Sub
                If DirectCast(DirectCast(.DataSource, BindingSource).DataSource, DataTable) Is Nothing Then Exit Sub
                Dim Tmp As Control = GridControl.Parent
                Do Until Tmp.Parent Is Nothing
                    Tmp = Tmp.Parent
                Loop
                DirectCast(Tmp, FRM__CHIL).GctlApplicaDefaultValueGrid(Me)
            End With
            RaiseEvent NTSNewRow(Me, Nothing)
        Catch ex As Exception
            Dim strRtn As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Private Sub Me_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strRtn As String
        Try
            Dim frm As Form = GridControl.FindForm
            If GridControl.Visible Then
                ' With no row focused, the grid tries row 0. If the grid is still on no row, as
                ' when it is empty, the new-item row is focused instead. The column shown first,
                ' VisibleIndex 0, then becomes the focused column.
                If Me.FocusedRowHandle = NESSUNA_RIGA Then 'nientre aveva di buono..
                    Me.FocusedRowHandle = 0
                    If Me.FocusedRowHandle = NESSUNA_RIGA Then Me.FocusedRowHandle = NUOVA_RIGA
                    For i As Integer = 0 To Me.Columns.Count - 1
                        If Me.Columns(i).VisibleIndex = 0 Then
                            Me.FocusedColumn = Me.Columns(i)
                            Exit For
                        End If
                    Next
                End If
            End If
            If frm IsNot Nothing Then
                ' Runs the form script named after the view plus "_Enter", for example
                ' "grvRighe_Enter".
                DirectCast(frm, FRM__CHIL).NTSScriptExec(Me.Name.ToString & "_Enter", Me, Nothing)
            End If
        Catch ex As Exception
            strRtn = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Public Sub Me_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strRtn As String
        Try
            'Gli faccio salvare la cella corrente
            NTSSalvaCella()
            Dim frm As Form = GridControl.FindForm
            If frm IsNot Nothing Then
                DirectCast(frm, FRM__CHIL).NTSLastControlFocussed = GridControl
                DirectCast(frm, FRM__CHIL).NTSScriptExec(Me.Name.ToString & "_Leave", Me, Nothing)
            End If
        Catch ex As Exception
            strRtn = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Public Sub NTSSalvaCella()
        Dim nOldCol As Int32
        ' Does nothing unless the focused row has unsaved changes. The cell value is posted by
        ' moving focus to another column and then back to the original column.
        If Not Me.FocusedRowModified Then Exit Sub
        Try
            bInSalvaCella = True
            nOldCol = Me.FocusedColumn.AbsoluteIndex
            If Me.Columns.Count > 1 Then
                ' For example, absolute index 3 moves to column 2 and back to 3, while index 0
                ' moves to column 1 and back. With a single column, focus is cleared and then
                ' restored.
                If Me.FocusedColumn.AbsoluteIndex = 0 Then
                    Me.FocusedColumn = Me.Columns(1)
                Else
                    Me.FocusedColumn = Me.Columns(Me.FocusedColumn.AbsoluteIndex - 1)
                End If
            Else
                Me.FocusedColumn = Nothing
            End If
            Me.FocusedColumn = Me.Columns(nOldCol)
        Catch xEcc As Exception
            Throw xEcc
        Finally
            bInSalvaCella = False
        End Try
    End Sub
#End Region
End Class
