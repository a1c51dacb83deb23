' Wraps the DevExpress grid control so that a rebind keeps the columns' sort orders and filter and
' sort permissions, and so that a NTSGridView is created as its default view. The constructor
' attaches the invalidate, enter, leave and data-source handlers, and Dispose detaches them again.
' Each data-source change moves a single PositionChanged subscription onto the new BindingSource,
' and position changes call a form script named after the bound table. Resize creates a page label
' and calls CalcolaPagina to fill it. MouseDown stores the drag origin that MouseMove uses for
' touch scrolling. Dropped files or text go into the focused cell's editor, and the layout
' properties are scaled by dMoltiplicatoreInterfaccia.
Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Registrator
Imports DevExpress.XtraGrid.Scrolling
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports DevExpress.Utils


''' <summary>
''' Its default view comes from the "NTSGridView" registration added in RegisterAvailableViewsCore,
''' so most members cast views to NTSGridView.
''' </summary>
Public Class NTSGrid
    Inherits DevExpress.XtraGrid.GridControl

    ''' <summary>
    ''' Created on the first qualifying Resize, placed at 1,1, moved under xxMenu when that exists,
    ''' and disposed with the grid.
    ''' </summary>
    Dim lbPage As NTSLabel
    ''' <summary>
    ''' It is not assigned here; when it is set, Resize makes it the page label's parent, and
    ''' Dispose disposes it.
    ''' </summary>
    Friend xxMenu As NTSGrMenuVert

    ''' <summary>
    ''' Total pages, current page and page width in the same units as Me.Width; all three are
    ''' rewritten by each CalcolaPagina run that gets past its early exits.
    ''' </summary>
    Public nPageTot As Integer = 0
    Public nPagecorr As Integer = 0
    Public nPageSize As Integer = 0
    Public EXT As Boolean = False
    Public Ext_DataSoruce As String = ""

    ''' <summary>
    ''' Win32 SetFocus on the grid's own window handle, used by Focus in addition to the managed
    ''' Focus call.
    ''' </summary>
    <Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SetFocus", ExactSpelling:=True, CharSet:=Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SetFocus(ByVal hwnd As System.IntPtr) As System.IntPtr
    End Function

    ''' <summary>
    ''' Only these four handlers are attached by hand; Dispose removes exactly these four, while the
    ''' other events are wired through Handles clauses.
    ''' </summary>
    Public Sub New()
        AddHandler Me.Invalidated, AddressOf Me_Invalidated
        AddHandler Me.Enter, AddressOf NTSGrid_Enter
        AddHandler Me.Leave, AddressOf NTSGrid_Leave
        AddHandler Me.DataSourceChanged, AddressOf NTSGrid_DataSourceChanged
    End Sub

    ''' <summary>
    ''' Cache filled lazily by the frmBase property from FindForm.
    ''' </summary>
    Private _frmBase As FRM__CHIL
    ''' <summary>
    ''' Screen position where the last drag started, or where the last scroll step moved it to; -1
    ''' until the first MouseDown.
    ''' </summary>
    Private nIpadX As Integer = -1
    Private nIpadY As Integer = -1
    ''' <summary>
    ''' Drag direction locked during a touch drag: "" until decided, then "V" for vertical or "O"
    ''' for horizontal; MouseDown resets it to "".
    ''' </summary>
    Private strTipoMovim As String = ""
    ''' <summary>
    ''' The BindingSource whose PositionChanged is currently handled, kept so the handler can be
    ''' removed on the next change or in Dispose.
    ''' </summary>
    Private oBsPosizione As BindingSource = Nothing

    ''' <summary>
    ''' Snapshot of the BindingSource Filter and Sort taken on each data-source change; both are
    ''' reset to "" when the source becomes Nothing.
    ''' </summary>
    Public IS_BindingSourceFilter As String = ""
    Public IS_BindingSourceSort As String = ""

    'Patch x mantenere l'ordinamento che "casca" o viene perso!!!!!!!
    Public Shadows Property DataSource() As Object
        Get
            ' Reads straight from the base control; only the setter does extra work.
            Return MyBase.DataSource
        End Get
        Set(ByVal Value As Object)
            ' Each sorted column adds Name=numeric SortOrder followed by "|"; for two sorted
            ' columns A and B the result looks like "A=n|B=m|", with a trailing separator.
            Dim strSort As String = ""
            Dim arrAllowFilter As New ArrayList()
            Dim arrAllowSort As New ArrayList()
            Dim nCnt As Integer
            ' With no NTSGridView default view, the setter just binds the value and does no saving
            ' or restoring.
            Dim grV As NTSGridView = DefaultView

            If Not grV Is Nothing Then
                ' Sorting is captured before the loop below clears every column's SortOrder;
                ' otherwise it would be lost.
                For nCnt = 0 To grV.SortedColumns.Count - 1
                    strSort &= grV.SortedColumns(nCnt).Name & "=" & NTSCInt(grV.SortedColumns(nCnt).SortOrder).ToString & "|"
                Next

                ' The init brackets batch the option changes below into one update of the control
                ' and the view.
                BeginInit() ' tanto x by pass
                DefaultView.BeginInit()
                ' Each column's AllowFilter and AllowSort are saved by position, then disabled,
                ' and its sort is cleared, so the rebind runs with no sorting active.
                For nCnt = 0 To grV.Columns.Count - 1
                    arrAllowFilter.Add(grV.Columns(nCnt).OptionsFilter.AllowFilter)
                    arrAllowSort.Add(grV.Columns(nCnt).OptionsColumn.AllowSort)
                    grV.Columns(nCnt).OptionsFilter.AllowFilter = False
                    grV.Columns(nCnt).OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
                    grV.Columns(nCnt).SortOrder = DevExpress.Data.ColumnSortOrder.None
                Next

                EndInit() '  tanto x by pass
                DefaultView.EndInit()
            End If
                ' The actual rebind; every step before it prepares for it, and every step after it
                ' restores the state.
                MyBase.DataSource = Value
                If Not grV Is Nothing Then
                    BeginInit()
                    DefaultView.BeginInit()
                    ' An empty list means the view had no columns before the rebind, so there is
                    ' nothing to restore.
                    If arrAllowFilter.Count > 0 Then
                        ' Restoring by index assumes the same column order after the rebind as
                        ' before it; only the indexes saved before the rebind are restored.
                        For nCnt = 0 To Math.Min(grV.Columns.Count, arrAllowFilter.Count) - 1
                            grV.Columns(nCnt).OptionsFilter.AllowFilter = arrAllowFilter(nCnt)
                            grV.Columns(nCnt).OptionsColumn.AllowSort = arrAllowSort(nCnt)
                        Next
                    End If
                    ' The sort is reapplied by column name, not by index, so it does not depend on
                    ' column order.
                    If strSort <> "" Then

                        Try
                            ' The trailing "|" yields an empty last entry, which the Length > 1
                            ' test skips. A name that no longer matches a column throws, the empty
                            ' Catch swallows it, and the entries after it are not applied.
                            Dim arrSort As String() = strSort.Split("|"c)
                            Dim arrColonnaOr As String() = Nothing
                            Dim x As Integer
                            For x = 0 To arrSort.Length - 1
                                arrColonnaOr = arrSort(x).Split("="c)
                                If arrColonnaOr.Length > 1 Then
                                    ' NTSCInt turns the saved text back into the number, which is
                                    ' assigned as the sort-order enum.
                                    grV.Columns(arrColonnaOr(0)).SortOrder = NTSCInt(arrColonnaOr(1))
                                End If
                            Next
                        Catch
                        End Try

                    End If
                    EndInit() ' tanto x by pass
                    DefaultView.EndInit()

                    ' The first row is focused only when the view shows rows and the bound source
                    ' has items; at this point the value must be a BindingSource, or the CType
                    ' throws.
                    If (Not MyBase.DataSource Is Nothing) AndAlso (DefaultView.RowCount > 0) Then
                        If CType(MyBase.DataSource, BindingSource).Count > 0 Then
                            CType(DefaultView, NTSGridView).MoveFirst()
                        End If
                    End If

                End If

        End Set
    End Property

    ''' <summary>
    ''' The view is created by name, which only resolves because RegisterAvailableViewsCore
    ''' registers NTSGridViewInfoRegistrator.
    ''' </summary>
    Protected Overrides Function CreateDefaultView() As BaseView
        Return Me.CreateView("NTSGridView")
    End Function

    ''' <summary>
    ''' The base views are kept and the custom registrator is added on top.
    ''' </summary>
    Protected Overrides Sub RegisterAvailableViewsCore(ByVal collection As InfoCollection)
        MyBase.RegisterAvailableViewsCore(collection)
        collection.Add(New NTSGridViewInfoRegistrator())
    End Sub

    ''' <summary>
    ''' At design time, each column whose runtime type name lacks "NTSGridColumn" is rebuilt as an
    ''' NTSGridColumn. The listed properties are copied, the original is disposed, and the copy is
    ''' added under a new name. The warning box appears at most once per invalidation, tracked by
    ''' bOkWarnig.
    ''' </summary>
    Public Sub Me_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs)
        Dim bOkWarnig As Boolean = False
        Dim NsCol As NTSGridColumn
        Dim strAppoggio As String
        Dim nCnt As Integer
        ' At run time this handler does nothing; the column conversion only happens in the
        ' designer.
        If Me.DesignMode = False Then Return
        For nCnt = 0 To CType(MainView, NTSGridView).Columns.Count - 1
            If CType(MainView, NTSGridView).Columns(nCnt).GetType().ToString.IndexOf("NTSGridColumn") = -1 Then
                If bOkWarnig = False Then
                    MsgBox("ATTENZIONE: non modificare nulla nella colonna appena inserita; fare le modifiche dopo aver chiuso e riaperto l'editor delle colonne. " & ControlChars.NewLine & ControlChars.NewLine & "Alla fine verificare ed eventualmente rimuovere tutte le colonne non di tipo NTSGridColumn e tutte quelle con nome che iniziano per GridColumn... " & ControlChars.NewLine & ControlChars.NewLine & "RICORDA: l'ordinamento delle colonne deve essere uguale tra questo editor e la visualizzazione della griglia in editing (diversamente si potrebbero creare problemi in fase di riposizionamento colonne a runtime)!!!")
                    bOkWarnig = True
                End If
                NsCol = New NTSGridColumn()

                ' The old name is read before the original column is disposed, because the new
                ' name is built from it.
                strAppoggio = CType(MainView, NTSGridView).Columns(nCnt).Name
                NsCol.Caption = CType(MainView, NTSGridView).Columns(nCnt).Caption
                NsCol.ColumnEdit = CType(MainView, NTSGridView).Columns(nCnt).ColumnEdit
                NsCol.ColumnEditName = CType(MainView, NTSGridView).Columns(nCnt).ColumnEditName
                NsCol.CustomizationCaption = CType(MainView, NTSGridView).Columns(nCnt).CustomizationCaption
                NsCol.FieldName = CType(MainView, NTSGridView).Columns(nCnt).FieldName
                NsCol.FilterInfo = CType(MainView, NTSGridView).Columns(nCnt).FilterInfo
                NsCol.FilterMode = CType(MainView, NTSGridView).Columns(nCnt).FilterMode
                NsCol.Fixed = CType(MainView, NTSGridView).Columns(nCnt).Fixed
                NsCol.GroupIndex = CType(MainView, NTSGridView).Columns(nCnt).GroupIndex
                NsCol.GroupInterval = CType(MainView, NTSGridView).Columns(nCnt).GroupInterval
                NsCol.ImageAlignment = CType(MainView, NTSGridView).Columns(nCnt).ImageAlignment
                NsCol.ImageIndex = CType(MainView, NTSGridView).Columns(nCnt).ImageIndex
                NsCol.MinWidth = CType(MainView, NTSGridView).Columns(nCnt).MinWidth
                NsCol.ShowButtonMode = CType(MainView, NTSGridView).Columns(nCnt).ShowButtonMode
                NsCol.Site = CType(MainView, NTSGridView).Columns(nCnt).Site
                NsCol.SortIndex = CType(MainView, NTSGridView).Columns(nCnt).SortIndex
                NsCol.SortMode = CType(MainView, NTSGridView).Columns(nCnt).SortMode
                NsCol.SortOrder = CType(MainView, NTSGridView).Columns(nCnt).SortOrder
                NsCol.Tag = CType(MainView, NTSGridView).Columns(nCnt).Tag
                NsCol.ToolTip = CType(MainView, NTSGridView).Columns(nCnt).ToolTip
                NsCol.UnboundType = CType(MainView, NTSGridView).Columns(nCnt).UnboundType
                NsCol.Visible = CType(MainView, NTSGridView).Columns(nCnt).Visible
                NsCol.VisibleIndex = CType(MainView, NTSGridView).Columns(nCnt).VisibleIndex
                NsCol.Width = CType(MainView, NTSGridView).Columns(nCnt).Width

                NsCol.OptionsFilter.AllowAutoFilter = CType(MainView, NTSGridView).Columns(nCnt).OptionsFilter.AllowAutoFilter
                NsCol.OptionsFilter.AllowFilter = CType(MainView, NTSGridView).Columns(nCnt).OptionsFilter.AllowFilter
                NsCol.OptionsFilter.AutoFilterCondition = CType(MainView, NTSGridView).Columns(nCnt).OptionsFilter.AutoFilterCondition
                NsCol.OptionsFilter.ImmediateUpdateAutoFilter = CType(MainView, NTSGridView).Columns(nCnt).OptionsFilter.ImmediateUpdateAutoFilter

                NsCol.DisplayFormat.FormatType = CType(MainView, NTSGridView).Columns(nCnt).DisplayFormat.FormatType
                NsCol.DisplayFormat.Format = CType(MainView, NTSGridView).Columns(nCnt).DisplayFormat.Format
                NsCol.DisplayFormat.FormatString = CType(MainView, NTSGridView).Columns(nCnt).DisplayFormat.FormatString

                NsCol.GroupFormat.FormatType = CType(MainView, NTSGridView).Columns(nCnt).GroupFormat.FormatType
                NsCol.GroupFormat.Format = CType(MainView, NTSGridView).Columns(nCnt).GroupFormat.Format
                NsCol.GroupFormat.FormatString = CType(MainView, NTSGridView).Columns(nCnt).GroupFormat.FormatString

                NsCol.OptionsColumn.AllowEdit = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowEdit
                NsCol.OptionsColumn.AllowFocus = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowFocus
                NsCol.OptionsColumn.AllowGroup = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowGroup
                NsCol.OptionsColumn.AllowIncrementalSearch = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowIncrementalSearch
                NsCol.OptionsColumn.AllowMerge = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowMerge
                NsCol.OptionsColumn.AllowMove = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowMove
                NsCol.OptionsColumn.AllowSize = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowSize
                NsCol.OptionsColumn.AllowSort = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.AllowSort

                NsCol.OptionsColumn.FixedWidth = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.FixedWidth
                NsCol.OptionsColumn.ReadOnly = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.ReadOnly
                NsCol.OptionsColumn.ShowCaption = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.ShowCaption
                NsCol.OptionsColumn.ShowInCustomizationForm = CType(MainView, NTSGridView).Columns(nCnt).OptionsColumn.ShowInCustomizationForm

                ' The original is disposed before the replacement is added, so the view does not
                ' hold both at once.
                CType(MainView, NTSGridView).Columns(nCnt).Dispose()

                ' The new name is the old name, then "_", the current millisecond, "_" and the
                ' index, for example "GridColumn1_347_2", so it differs from the disposed column's
                ' name.
                NsCol.Name = strAppoggio & "_" & Now.Millisecond & "_" & nCnt.ToString
                CType(MainView, NTSGridView).Columns.Add(NsCol)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Uses ContainsFocus, so this is also True while a child control such as the cell editor has
    ''' the focus.
    ''' </summary>
    Public ReadOnly Property Focused() As Boolean
        Get
            Return MyBase.ContainsFocus
        End Get
    End Property

    ''' <summary>
    ''' Resolves the hosting form once through FindForm and caches it. While the grid is not on a
    ''' form it returns Nothing and tries again on the next read. A cached form is never looked up
    ''' again.
    ''' </summary>
    Private Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then
                _frmBase = CType(FindForm(), FRM__CHIL)
            End If
            Return _frmBase
        End Get
        Set(ByVal Value As FRM__CHIL)
            _frmBase = Value
        End Set
    End Property

    ''' <summary>
    ''' After the managed Focus, when IsBis() is true and the grid is visible, Win32 SetFocus is
    ''' also called on the handle, twice in a row.
    ''' </summary>
    Public Overloads Sub Focus() ', INTERFACCIA
        MyBase.Focus()
        If IsBis() And Me.Visible Then
            SetFocus(Handle)
            SetFocus(Handle)
        End If
    End Sub

    ''' <summary>
    ''' On entry, the first view gets the focus and its focused-cell colour becomes the view's
    ''' rgbCampoCorrente; on a touch-screen app the form is asked to handle the keyboard with
    ''' "enter". Any exception is swallowed.
    ''' </summary>
    Private Sub NTSGrid_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Views.Count > 0 Then
                If CType(Views(0), NTSGridView).Columns.Count > 0 Then
                    Views(0).Focus()
                    CType(Views(0), NTSGridView).Appearance.FocusedCell.BackColor = CType(Views(0), NTSGridView).rgbCampoCorrente
                    If CType(DefaultView, NTSGridView).Columns.Count > 0 Then
                        ' An editable column of type "B" has its focused-column handler run again
                        ' on entry. With no focused NTSGridColumn this step is skipped.
                        Dim colFocus As NTSGridColumn = TryCast(CType(DefaultView, NTSGridView).FocusedColumn, NTSGridColumn)
                        If Not colFocus Is Nothing AndAlso colFocus.NTSTipoColonna = "B" And colFocus.ReadOnly = False Then
                            CType(DefaultView, NTSGridView).Me_FocusedColumnChanged(CType(DefaultView, NTSGridView), Nothing)
                        End If
                    End If
                End If
            End If
            ' The form is used only when it has an oApp; the local reference is cleared once it
            ' has been used.
            If Not Me.FindForm() Is Nothing Then
                Dim frmbReset As FRM__CHIL = Me.FindForm
                If Not frmbReset.oApp Is Nothing Then
                    If frmbReset.oApp.bTouchScreen Then
                        frmbReset.TouchModeGestisciTastiera(Me, "enter")
                    End If
                End If
                frmbReset = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reverses Enter: the focused-cell colour goes back to FloralWhite, the list combo and the
    ''' form's popup and auto windows are closed, and failures in those steps are ignored. The
    ''' view's Me_Leave runs outside the Try, so its exceptions propagate.
    ''' </summary>
    Private Sub NTSGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If Views.Count > 0 Then
            CType(Views(0), NTSGridView).Appearance.FocusedCell.BackColor = Color.FloralWhite
        End If
        Try
            CType(DefaultView, NTSGridView).CloseliListCmb(CType(DefaultView, NTSGridView), Nothing)
            CType(Me.FindForm, FRM__CHIL).frmPopup.Hide()
            CType(Me.FindForm, FRM__CHIL).frmAuto.Hide()
        Catch ex As Exception
        End Try
        If Views.Count > 0 Then
            CType(Views(0), NTSGridView).Me_Leave(Views(0), Nothing)
        End If
    End Sub

    'Gestione datasourcechange
    Private Sub NTSGrid_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The old subscription is dropped first, so the grid never listens to a source it is no
        ' longer bound to.
        If Not oBsPosizione Is Nothing Then
            RemoveHandler oBsPosizione.PositionChanged, AddressOf NTSDataBindingPositionChanged
            oBsPosizione = Nothing
        End If

        ' DataSource here is the shadowing property, which returns MyBase.DataSource.
        If DataSource Is Nothing Then
            IS_BindingSourceFilter = ""
            IS_BindingSourceSort = ""
        Else
            ' A grid not yet on a form skips the subscription, and the filter and sort snapshots
            ' keep their earlier values.
            If Me.FindForm Is Nothing Then Exit Sub

            ' The data source must be a BindingSource here; any other type makes the CType throw
            ' inside this event handler.
            AddHandler CType(DataSource, BindingSource).PositionChanged, AddressOf NTSDataBindingPositionChanged
            oBsPosizione = CType(DataSource, BindingSource)

            If Not DataSource Is Nothing Then
                IS_BindingSourceFilter = CType(DataSource, BindingSource).Filter
                IS_BindingSourceSort = CType(DataSource, BindingSource).Sort
                ' The script name is the inner DataTable's TableName plus
                ' "_NTSDataBindingPositionChanged" (table "T" gives
                ' "T_NTSDataBindingPositionChanged"). It is called once on bind with the current
                ' position, and the inner source must be a DataTable.
                If Not CType(DataSource, BindingSource).DataSource Is Nothing Then
                    With CType(Me.FindForm, FRM__CHIL)
                        .NTSScriptExec(CType(CType(DataSource, BindingSource).DataSource, DataTable).TableName.ToString & "_" & "NTSDataBindingPositionChanged", Me, CType(DataSource, BindingSource).Position)
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the same script name from the sender's DataTable and passes the sender's new
    ''' position, so the script sees each record change.
    ''' </summary>
    Public Sub NTSDataBindingPositionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not DataSource Is Nothing Then
            If Me.FindForm Is Nothing Then Exit Sub
            If Not CType(DataSource, BindingSource).DataSource Is Nothing Then
                With CType(Me.FindForm, FRM__CHIL)
                    .NTSScriptExec(CType(CType(sender, BindingSource).DataSource, DataTable).TableName.ToString & "_" & "NTSDataBindingPositionChanged", Me, CType(sender, BindingSource).Position)
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' The handlers and the BindingSource subscription are removed before the base dispose, so a
    ''' source that outlives the grid stops calling into it; the label and the menu are disposed
    ''' with the grid.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            RemoveHandler Me.Invalidated, AddressOf Me_Invalidated
            RemoveHandler Me.Enter, AddressOf NTSGrid_Enter
            RemoveHandler Me.Leave, AddressOf NTSGrid_Leave
            RemoveHandler Me.DataSourceChanged, AddressOf NTSGrid_DataSourceChanged
            If Not oBsPosizione Is Nothing Then
                RemoveHandler oBsPosizione.PositionChanged, AddressOf NTSDataBindingPositionChanged
                oBsPosizione = Nothing
            End If
            If Not (xxMenu Is Nothing) Then
                xxMenu.Dispose()
                xxMenu = Nothing
            End If
            If Not lbPage Is Nothing Then
                lbPage.Dispose()
                lbPage = Nothing
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Does nothing until the grid is on a form with an oApp and has at least one view; the label
    ''' is created only once, then recalculated on every resize.
    ''' </summary>
    Sub NTSGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        If Me.FindForm Is Nothing Then Exit Sub
        If CType(Me.FindForm, FRM__CHIL).oApp Is Nothing Then Exit Sub
        ' ***** Gestione pagine e label di visualizzazione pagine
        If Views.Count = 0 Then Exit Sub
        If lbPage Is Nothing Then
            lbPage = New NTSLabel()
            lbPage.Tooltip = "Pagina corrente / Pagine totali griglia" & vbNewLine & "Per spostarsi tra le pagine premere CTRL + Frecca SX o DX"
            lbPage.Top = 1
            lbPage.Left = 1
            lbPage.Name = "lbPage"
            lbPage.Width = 20
            lbPage.AutoSize = True
            lbPage.Font = New System.Drawing.Font("Thaoma", 6.5!, System.Drawing.FontStyle.Regular)
            ' Placeholder text only; the Finally block in CalcolaPagina replaces it on the first
            ' run.
            lbPage.Text = "5" & vbNewLine & "15"
            Me.Controls.Add(lbPage)
            lbPage.BringToFront()
        End If
        If Not Me.xxMenu Is Nothing Then
            ' Parents are compared by Name, so the label is moved only when it is not already
            ' under the menu.
            If lbPage.Parent.Name <> Me.xxMenu.Name Then lbPage.Parent = Me.xxMenu
        End If

        CalcolaPagina()

    End Sub

    ''' <summary>
    ''' nPdG sums the widths of the visible columns before the focused one, and nTotLarghezza ends
    ''' up as the width of all visible columns. With the focused column hidden it stays 0, so no
    ''' page is shown. Example: page 400, widths 150×4, third column focused: nPdG 300, total 600,
    ''' two pages, current ceil(300/400)=1, label "1" over "2".
    ''' </summary>
    Public Sub CalcolaPagina()
        If lbPage Is Nothing Then Exit Sub

        Dim grV As NTSGridView = Nothing
        Dim strPAgine As String = ""
        Try
            ' Exit Sub inside the Try still runs the Finally, so a missing view or focused column,
            ' or a minimized form, blanks the label.
            If Me.Views.Count = 0 Then Exit Sub
            grV = CType(Me.Views(0), NTSGridView)

            If grV.FocusedColumn Is Nothing Then Exit Sub

            '' ***** Gestione pagine e label di visualizzazione pagine

            If Me.FindForm Is Nothing Then Exit Sub
            If CType(Me.FindForm, Form).WindowState = FormWindowState.Minimized Then Exit Sub

            Dim strNomeColFocus As String = ""
            Dim nCnt As Integer = 0
            Dim nTotLarghezza As Integer = 0
            Dim nLarghezzaAttuale As Integer = 0
            Dim nPdG As Integer = 0
            Dim bOk As Boolean = False


            ' Me.Width resolves to this class's scaled Width property, not the raw base width.
            nPageSize = Me.Width - 40

            For nCnt = 0 To grV.VisibleColumns.Count - 1

                If bOk = False Then
                    If grV.FocusedColumn.Name <> grV.VisibleColumns(nCnt).Name Then
                        nPdG = nPdG + grV.VisibleColumns(nCnt).Width
                    Else
                        nTotLarghezza = nPdG + grV.VisibleColumns(nCnt).Width
                        bOk = True
                    End If
                Else
                    nTotLarghezza = nTotLarghezza + grV.VisibleColumns(nCnt).Width
                End If

            Next
            ' Integer / Integer gives a Double here, and the ceiling is stored back into the
            ' Integer field.
            nPageTot = Math.Ceiling(nTotLarghezza / nPageSize)

            If nPageTot > 1 Then
                ' When the columns before the last one fit on one page, the count drops by one.
                ' Example: page 400, widths 100,100,100,150: ceil(450/400)=2, then 450-150=300<400
                ' gives 1, so the label stays empty.
                If nTotLarghezza - grV.VisibleColumns(grV.VisibleColumns.Count - 1).Width < nPageSize Then
                    nPageTot = nPageTot - 1
                End If
            End If

            If nPageTot > 1 Then
                nPagecorr = Math.Ceiling(nPdG / nPageSize)
                ' Focus on the first column gives nPdG 0 and a ceiling of 0, which is raised to
                ' page 1.
                If nPagecorr <= 0 Then nPagecorr = 1

                strPAgine = nPagecorr.ToString & vbNewLine & nPageTot.ToString
            End If

        Catch ex As Exception
            ' With a view available the error goes to GestError using the view's oApp error
            ' settings; without one it is rethrown.
            If Not grV Is Nothing Then
                Dim sErrRet As String = GestError(ex, Me, "", grV.oApp.InfoError, grV.oApp.ErrorLogFile, True)
            Else
                Throw ex
            End If
        Finally
            ' The label is written only when its text changes, and an empty string hides the count
            ' whenever there is one page or fewer.
            If lbPage.Text <> strPAgine Then
                lbPage.Text = strPAgine
                lbPage.Refresh()
            End If

            ' *****
        End Try

    End Sub

    ''' <summary>
    ''' Stores the screen cursor position, not e.X/e.Y, because MouseMove compares against
    ''' Cursor.Position.
    ''' </summary>
    Private Sub NTSGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        nIpadX = Cursor.Position.X
        nIpadY = Cursor.Position.Y
        strTipoMovim = ""
    End Sub

    ''' <summary>
    ''' In editing-form mode this drives resizing and the corner cursors; otherwise, on a touch
    ''' screen, a left-button drag scrolls through the grid's own scroll bars.
    ''' </summary>
    Friend Sub NTSGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim nAmount As Integer = 0

        If Views.Count = 0 Then Exit Sub

        If frmBase Is Nothing Then
            Exit Sub
        End If

        If frmBase.bInEditingForm Then

            ' *** gestione resize
            frmBase.ResizeControlDragDrop()
            ' The corner cursors appear only when neither Ctrl nor Alt is held; with either key
            ' held the cursor stays Default.
            If (Control.ModifierKeys And Keys.Control) <> Keys.Control And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
                ' Within 7 pixels of the bottom-right corner the resize cursor is shown, and
                ' within 7 pixels of the top-left corner the hand cursor is shown; both tests use
                ' raw base sizes and client coordinates.
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                    Me.Cursor = Cursors.SizeNWSE
                ElseIf e.Y < 7 And e.X < 7 Then
                    Me.Cursor = Cursors.Hand
                Else
                    Me.Cursor = Cursors.Default
                End If
            Else
                Me.Cursor = Cursors.Default
            End If

        Else

            ' *** gestione scroll
            If Not CType(Views(0), NTSGridView).oApp Is Nothing Then
                ' Touch scrolling needs a touch-screen app, the pointer more than 30 pixels below
                ' the top of the grid, and the left button.
                If CType(Views(0), NTSGridView).oApp.bTouchScreen And e.Y > 30 Then
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        If Not CType(Me.FindForm, FRM__CHIL).bInEditingForm Then


                            Dim nCnt As Integer = 0
                            Dim vCrkScrollV As VCrkScrollBar = Nothing
                            Dim hCrkScrollH As HCrkScrollBar = Nothing
                            ' Scroll bars are found among the child controls by type-name
                            ' substring; if there are several of a kind, the last one wins.
                            For nCnt = 0 To Me.Controls.Count - 1
                                If Me.Controls(nCnt).GetType().ToString.IndexOf("HCrkScrollBar") > -1 Then
                                    hCrkScrollH = CType(Me.Controls(nCnt), HCrkScrollBar)
                                End If
                                If Me.Controls(nCnt).GetType().ToString.IndexOf("VCrkScrollBar") > -1 Then
                                    vCrkScrollV = CType(Me.Controls(nCnt), VCrkScrollBar)
                                End If
                            Next
                            Dim nx As Integer = Cursor.Position.X
                            Dim ny As Integer = Cursor.Position.Y

                            ' The direction is locked on the first move beyond 5 pixels on either
                            ' axis, and the larger axis wins. Example: down at 100,200, now at
                            ' 103,212: dy 12 > dx 3 gives "V". It stays until the next MouseDown.
                            If strTipoMovim = "" And (Math.Abs(Math.Abs(nIpadY) - Math.Abs(ny)) > 5 Or Math.Abs(Math.Abs(nIpadX) - Math.Abs(nx)) > 5) Then
                                If (Math.Abs(Math.Abs(nIpadY) - Math.Abs(ny)) > Math.Abs(Math.Abs(nIpadX) - Math.Abs(nx))) Then
                                    strTipoMovim = "V"
                                Else
                                    strTipoMovim = "O"
                                End If

                            End If

                            ' Dragging left raises the value by the pixel distance, capped at
                            ' Maximum, and dragging right lowers it, floored at 0. A move of 5
                            ' pixels or less leaves the origin in place, so small moves add up
                            ' until one step is taken.
                            If nIpadX <> nx And strTipoMovim = "O" And hCrkScrollH IsNot Nothing Then

                                If nIpadX > nx Then

                                    If (nIpadX - nx) > 5 Then
                                        If hCrkScrollH.Value < hCrkScrollH.Maximum Then ' DROP
                                            If (hCrkScrollH.Value + (nIpadX - nx)) > hCrkScrollH.Maximum Then
                                                hCrkScrollH.Value = hCrkScrollH.Maximum
                                            Else
                                                hCrkScrollH.Value = hCrkScrollH.Value + (nIpadX - nx)
                                            End If
                                        End If
                                        ' The origin moves to the current point after each step,
                                        ' so the next step only counts new movement; Exit Sub
                                        ' skips the vertical branch.
                                        nIpadX = nx
                                        Exit Sub
                                    End If
                                Else
                                    If (nx - nIpadX) > 5 Then
                                        If hCrkScrollH.Value > 0 Then
                                            If hCrkScrollH.Value - (nx - nIpadX) < 0 Then
                                                hCrkScrollH.Value = 0
                                            Else
                                                hCrkScrollH.Value = hCrkScrollH.Value - (nx - nIpadX)
                                            End If
                                        End If
                                        nIpadX = nx
                                        Exit Sub
                                    End If
                                End If
                            End If

                            If nIpadY <> ny And strTipoMovim = "V" And vCrkScrollV IsNot Nothing Then
                                If nIpadY > ny Then
                                    ' Rows to scroll = Round(dy / RowHeight - 0.3). With RowHeight
                                    ' 20: dy 25 gives 0.95, so 1 row; dy 16 gives 0.5, which
                                    ' rounds to even, so 0. A result of 0 keeps the origin, so the
                                    ' movement builds up.
                                    nAmount = Math.Round((nIpadY - ny) / CType(DefaultView, NTSGridView).RowHeight - 0.3)
                                    If nAmount > 0 Then
                                        If vCrkScrollV.Value < vCrkScrollV.Maximum Then ' DRAG
                                            If vCrkScrollV.Maximum < (vCrkScrollV.Value + nAmount) Then
                                                vCrkScrollV.Value = vCrkScrollV.Maximum
                                            Else
                                                vCrkScrollV.Value = vCrkScrollV.Value + nAmount
                                            End If
                                        End If
                                        nIpadY = ny
                                    Else

                                    End If
                                Else
                                    ' Mirror of the branch above for downward drags: the value
                                    ' goes down by nAmount and is floored at 0.
                                    nAmount = Math.Round((ny - nIpadY) / CType(DefaultView, NTSGridView).RowHeight - 0.3)
                                    If nAmount > 0 Then
                                        If vCrkScrollV.Value > 0 Then
                                            If vCrkScrollV.Value - nAmount < 0 Then ' DROP
                                                vCrkScrollV.Value = 0
                                            Else
                                                vCrkScrollV.Value = vCrkScrollV.Value - nAmount
                                            End If
                                        End If
                                        nIpadY = ny
                                    Else

                                    End If
                                End If
                            Else

                            End If
                        Else

                        End If
                    Else

                    End If
                Else

                End If
            Else

            End If

        End If

    End Sub

    Private Sub NTSGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
    End Sub

    ''' <summary>
    ''' Besides the base setter, when IsBis() is true OnVisibleChanged is raised once more.
    ''' </summary>
    Public Overloads Property Visible() As Boolean ', INTERFACCIA
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            If IsBis() Then
                OnVisibleChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises the control's MouseDoubleClick path with a left-button event at 1,1, so double-click
    ''' handlers can be run from code.
    ''' </summary>
    Public Sub IS_NTSDoubleClick()
        OnMouseDoubleClick(New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 1, 1, 0))
    End Sub

    ''' <summary>
    ''' These layout members are Overloads with base signatures, so they hide the base ones only
    ''' when called through an NTSGrid reference. Getters divide and setters multiply by
    ''' dMoltiplicatoreInterfaccia; with a multiplier of 2, setting 100 stores 200 and reading
    ''' returns 100.
    ''' </summary>
    Public Overloads Property Height() As Integer ', INTERFACCIA
        Get
            Return MyBase.Height / dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = Value * dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Overloads Property Width() As Integer ', INTERFACCIA
        Get
            Return MyBase.Width / dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value * dMoltiplicatoreInterfaccia
        End Set
    End Property
    ''' <summary>
    ''' Built from the scaled Width and Height, so Size is in the same units as they are.
    ''' </summary>
    Public Overloads Property Size() As Size ', INTERFACCIA
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property
    Public Overloads Property Top() As Integer ', INTERFACCIA
        Get
            Return MyBase.Top / dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = Value * dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Overloads Property Left() As Integer ', INTERFACCIA
        Get
            Return MyBase.Left / dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = Value * dMoltiplicatoreInterfaccia
        End Set
    End Property
    ''' <summary>
    ''' Built from the scaled Left and Top, so Location is in the same units as they are.
    ''' </summary>
    Public Overloads Property Location() As Point ', INTERFACCIA
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal Value As Point)
            Left = Value.X
            Top = Value.Y
        End Set
    End Property

    ''' <summary>
    ''' Every drag is shown as Copy, whatever the data; the checks happen only on drop.
    ''' </summary>
    Private Sub NTSGrid_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
        e.Effect = DragDropEffects.Copy
    End Sub

    ''' <summary>
    ''' In editing-form mode the drop ends the form's control drag. Otherwise the dropped value is
    ''' written into the focused row's cell editor, and any exception is swallowed.
    ''' </summary>
    Private Sub NTSGrid_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        Try
            If frmBase Is Nothing Then
                Exit Sub
            End If

            If frmBase.bInEditingForm Then
                frmBase.StopDragDrop(Me.Parent, e.X, e.Y)
                Exit Sub
            End If

            If Not (Me.Enabled) Then
                Exit Sub
            End If

            If Not (CType(Me.DefaultView, NTSGridView).Enabled) Then
                Exit Sub
            End If

            ' DragEventArgs carry screen coordinates, so they are converted to client coordinates
            ' before hit-testing.
            Dim ghi As GridHitInfo = DefaultView.CalcHitInfo(Me.PointToClient(New System.Drawing.Point(e.X, e.Y)))
            If ghi Is Nothing Then
                Exit Sub
            End If
            ' A drop on any row other than the focused one is refused with a translated message.
            If ghi.RowHandle <> CType(Me.DefaultView, NTSGridView).FocusedRowHandle Then
                CType(Me.DefaultView, NTSGridView).oApp.MsgBoxErr(CType(Me.DefaultView, NTSGridView).oApp.Tr(Me, 130969884081383797, "Il Drag & Drop può essere fatto solo sulla riga contenente il focus"))
                Exit Sub
            End If
            CType(Me.DefaultView, NTSGridView).FocusedColumn = ghi.Column
            If CType(Me.DefaultView, NTSGridView).FocusedColumn Is Nothing Then
                Exit Sub
            End If

            ' Columns of type "C" or "B" never take dropped values.
            If CType(CType(Me.DefaultView, NTSGridView).FocusedColumn, NTSGridColumn).NTSTipoColonna = "C" Or CType(CType(Me.DefaultView, NTSGridView).FocusedColumn, NTSGridColumn).NTSTipoColonna = "B" Then
                Exit Sub
            End If

            ' When no editor is open, one is opened as for a mouse click; if none opens, the drop
            ' is dropped.
            If Me.DefaultView.ActiveEditor Is Nothing Then
                Me.DefaultView.ShowEditorByMouse()
                If Me.DefaultView.ActiveEditor Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim strValore As String = ""
            Dim oData As Object
            ' For file drops the first path, upper-cased, is used; with no files, or with no file
            ' data, the text format is used.
            oData = e.Data.GetData(DataFormats.FileDrop)

            If Not oData Is Nothing Then
                Dim Files() As String = e.Data.GetData(DataFormats.FileDrop)
                If Files.Length > 0 Then
                    strValore = Files(0).ToUpper
                Else
                    strValore = NTSCStr(e.Data.GetData(DataFormats.Text))
                End If
            Else
                strValore = NTSCStr(e.Data.GetData(DataFormats.Text))
            End If

            ' The editor's type name picks the cast. The value replaces the selection at the
            ' caret: with "ABCDEF", start 2 and length 2, dropping "X" gives "ABXEF". An editor
            ' that is neither type fails the cast, and the Catch swallows it.
            If Not Me.DefaultView.ActiveEditor.GetType().ToString = "DevExpress.XtraEditors.MemoEdit" Then
                With CType(Me.DefaultView.ActiveEditor, ButtonEdit)
                    .Text = .Text.Substring(0, .SelectionStart) + strValore + .Text.Substring(.SelectionStart + .SelectionLength)
                End With
            Else
                With CType(Me.DefaultView.ActiveEditor, MemoEdit)
                    .Text = .Text.Substring(0, .SelectionStart) + strValore + .Text.Substring(.SelectionStart + .SelectionLength)
                End With

            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
