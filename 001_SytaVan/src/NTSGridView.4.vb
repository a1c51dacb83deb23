' Adds a side panel to the grid that lists each visible column with the focused row's value,
' switches column sorting and filtering on and off, and saves the current grouping as a named
' layout. VisHidePnDX builds the panel on first use and wraps the grid control inside it, or
' unwraps it again. AggiornaEdMemoDx fills the list, and selecting a list entry moves the grid's
' focused column. The search box highlights matching entries through custom drawing.
' DisableColumnSortFilter stores the current sort in strLastSortInSession, and
' EnableColumnSortFilter reapplies it. GroupBoxSalva encodes the grouped columns and summaries
' into a new GROUPBOX_n row of the form's dttGctl table and passes it to oMenu to be saved.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports SytaVan.CLN__STD

#End Region ' Imports 
Partial Public Class NTSGridView
    Inherits GridView

#Region " Dichiarazioni Variabili"

    ''' <summary>
    ''' Toggles the side panel. The panel controls are created once, on the first call, and reused
    ''' afterwards; later calls only switch between the wrapped and unwrapped states, chosen by
    ''' pnFill.Visible.
    ''' </summary>
    Private Sub VisHidePnDX()
        Dim intPos As Integer = 0
        If IsBis() Then Return
        Try
            If pnFill Is Nothing Then
                pnFill = New NTSPanel
                pnFill.Name = "pnFill"
                pnFill.Visible = False
                pnFill.Height = 10 : pnFill.Width = 250

                pnDx = New NTSPanel
                pnDx.Name = "pnDx"
                pnDx.Parent = pnFill
                pnDx.Dock = DockStyle.Right
                pnDx.Width = 250

                edFiltroDx = New NTSTextBoxStr
                edFiltroDx.Name = "edFiltroDx"
                edFiltroDx.Parent = pnDx
                edFiltroDx.Dock = DockStyle.Top
                edFiltroDx.TabStop = False
                edFiltroDx.Text = "Cerca ..."
                edFiltroDx.ForeColor = Color.Gray
                AddHandler edFiltroDx.Enter, AddressOf edFiltroDx_Enter
                AddHandler edFiltroDx.Leave, AddressOf edFiltroDx_Leave
                AddHandler edFiltroDx.TextChanged, AddressOf edFiltroDx_TextChanged

                liMemoDx = New NTSListBox
                liMemoDx.Name = "liMemoDx"
                liMemoDx.Parent = pnDx
                liMemoDx.TabStop = False
                liMemoDx.Dock = DockStyle.Fill
                liMemoDx.BringToFront()
                AddHandler liMemoDx.SelectedIndexChanged, AddressOf liMemoDx_SelectedIndexChanged
                AddHandler liMemoDx.DrawItem, AddressOf liMemoDx_DrawItem
            End If

            ' The panel is shown only when the grid is at least 300 wide and 200 high, has at
            ' least 5 columns and DisablePnDX is off; otherwise the call changes nothing.
            If Not pnFill.Visible Then
                'appare 
                If GridControl.Height < 200 Then Exit Sub
                If GridControl.Width < 300 Then Exit Sub
                If Columns.Count < 5 Then Exit Sub
                If DisablePnDX Then Exit Sub

                pnFill.Location = GridControl.Location
                pnFill.Size = GridControl.Size
                pnFill.Anchor = GridControl.Anchor
                pnFill.Dock = GridControl.Dock
                ' The wrapper takes the grid's child index in the parent, so docking order and
                ' overlap with sibling controls stay as they were.
                intPos = GridControl.Parent.Controls.GetChildIndex(GridControl)
                pnFill.Parent = GridControl.Parent
                GridControl.Parent.Controls.SetChildIndex(pnFill, intPos)
                ' Parameters are applied only while strNomeCampo is still empty.
                If edFiltroDx.strNomeCampo = "" Then edFiltroDx.NTSSetParam(oMenu, ".", 0)
                If liMemoDx.strNomeCampo = "" Then
                    liMemoDx.NTSSetParam(".")
                    ' Courier New is fixed-width, so the padded caption and value parts built in
                    ' AggiornaEdMemoDx line up as columns.
                    liMemoDx.Font = New Font("Courier New", 8, FontStyle.Regular)
                End If
                GridControl.Parent = pnFill
                ' The grid is docked Fill and brought to front so it docks last and takes the
                ' space left of the 250-pixel right panel.
                GridControl.Dock = DockStyle.Fill
                GridControl.BringToFront()
                pnFill.Visible = True
                AggiornaEdMemoDx(False)
            Else
                'scompare
                GridControl.Size = pnFill.Size
                ' The grid gets back the wrapper's geometry and child index; pnFill is only
                ' detached, so the next call can reuse it.
                GridControl.Location = pnFill.Location
                GridControl.Anchor = pnFill.Anchor
                GridControl.Dock = pnFill.Dock
                intPos = pnFill.Parent.Controls.GetChildIndex(pnFill)
                GridControl.Parent = pnFill.Parent
                GridControl.Parent.Controls.SetChildIndex(GridControl, intPos)
                pnFill.Parent = Nothing
                pnFill.Visible = False
            End If
            GridControl.Focus()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ''' <summary>
    ''' With bCambioColonna True the items are not rebuilt and only the selection moves to the
    ''' focused column; with False the whole list is regenerated from the focused row.
    ''' </summary>
    Private Sub AggiornaEdMemoDx(ByVal bCambioColonna As Boolean)
        Dim intRif, intPos As Integer
        Try
            If liMemoDx Is Nothing Then Exit Sub
            If Not pnFill.Visible Then Exit Sub
            ' --------------------------------------------------
            ' Qui se visualizata l'area dedicata a listbox-colonne
            ' --------------------------------------------------
            bInAggliMemoDx = True
            ' bInAggliMemoDx, set just above and cleared in Finally, stops
            ' liMemoDx_SelectedIndexChanged from refocusing the grid while the list is refilled or
            ' reselected.
            If Not bCambioColonna Then liMemoDx.Items.Clear()
            intRif = -1
            For intPos = 0 To VisibleColumns.Count - 1
                ' Each entry is the caption cut or padded to 15 characters, then "| ", then the
                ' display text cut or padded to 14. For example, caption "Codice" and value "A1"
                ' give "Codice" plus 9 spaces, "| A1", then 12 spaces: 31 characters. Entry index
                ' equals the VisibleColumns index.
                If Not bCambioColonna Then liMemoDx.Items.Add(VisibleColumns(intPos).Caption.PadRight(15).Substring(0, 15) & "| " & GetFocusedRowCellDisplayText(VisibleColumns(intPos)).PadRight(14).Substring(0, 14))
                ' Columns are matched by Name, so the selected entry follows the grid's focused
                ' column.
                If VisibleColumns(intPos).Name = FocusedColumn.Name Then
                    intRif = intPos
                End If
            Next
            If intRif > -1 Then liMemoDx.SelectedIndex = intRif
            GridControl.Focus()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            bInAggliMemoDx = False
        End Try
    End Sub
    Private Sub liMemoDx_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If bInAggliMemoDx Then Exit Sub
            If liMemoDx.SelectedIndex < 0 Then Exit Sub

            ' The list index is used directly as a VisibleColumns index; this holds only while the
            ' list was built from the current visible columns.
            FocusedColumn = VisibleColumns(liMemoDx.SelectedIndex)

            GridControl.Focus()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ''' <summary>
    ''' Paints a yellow background behind entries that contain the search text and leaves every
    ''' other entry to default drawing.
    ''' </summary>
    Public Overridable Sub liMemoDx_DrawItem(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.ListBoxDrawItemEventArgs)
        Dim r As Rectangle
        Try
            If e.Item.ToString.Trim = "" Then Exit Sub
            If edFiltroDx.Text = "" Then Exit Sub
            ' Gray fore color marks the "Cerca ..." placeholder, so the placeholder is never used
            ' as a search term.
            If edFiltroDx.ForeColor = Color.Gray Then Exit Sub
            ' The selected entry is left to default drawing so its selection highlight stays
            ' visible.
            If e.Index = liMemoDx.SelectedIndex Then Exit Sub
            ' The match is case-insensitive against the whole entry text, so it can hit the
            ' caption or the value: "cod" matches "Codice ...".
            If e.Item.ToString.ToUpper.Contains(edFiltroDx.Text.ToUpper) Then
                r = e.Bounds
                e.Graphics.FillRectangle(Brushes.Yellow, r)
                ' Text is inset 3 pixels from the left and the width shortened by 9 so it sits
                ' inside the yellow band.
                r.X = 3
                r.Width -= 9
                e.Appearance.DrawString(e.Cache, e.Item.ToString, r)
                ' Handled prevents the default drawing from painting over the yellow background.
                e.Handled = True
            End If
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Private Sub edFiltroDx_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Entering the box clears the placeholder and switches to black, which DrawItem reads
            ' as a real search.
            If edFiltroDx.Text = "Cerca ..." Then
                edFiltroDx.Text = ""
                edFiltroDx.ForeColor = Color.Black
            End If
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Private Sub edFiltroDx_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' An emptied box gets the gray placeholder back, which turns highlighting off.
            If edFiltroDx.Text = "" Then
                edFiltroDx.Text = "Cerca ..."
                edFiltroDx.ForeColor = Color.Gray
            End If
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Private Sub edFiltroDx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Refresh repaints every entry, so highlights follow each keystroke.
            liMemoDx.Refresh()
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Public Sub DisableColumnSortFilter()
        Dim intPos As Integer = 0
        strLastSortInSession = ""
        For intPos = 0 To SortedColumns.Count - 1
            ' The sort is stored as "Name=order|" per sorted column, with the ColumnSortOrder as
            ' an integer, for example "colA=1|colB=2|".
            strLastSortInSession += SortedColumns(intPos).Name & "=" & NTSCInt(SortedColumns(intPos).SortOrder).ToString & "|"
        Next
        For intPos = 0 To Columns.Count - 1
            Columns(intPos).OptionsFilter.AllowFilter = False
            Columns(intPos).OptionsColumn.AllowSort = DefaultBoolean.False
            ' The sort is cleared only after it has been recorded above.
            Columns(intPos).SortOrder = ColumnSortOrder.None
        Next
        ActiveFilterEnabled = False
        ClearGrouping()
        strGroupByBoxCorrente = ""
        OptionsView.ShowGroupPanel = False
        OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Never
        bColumnfilter = False
        ' The new-item row is shown only when inserts are allowed; EnableColumnSortFilter hides it
        ' again.
        If bAllowInsert Then
            OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        End If
        OptionsView.ShowFooter = False
        GroupFooterShowMode = GroupFooterShowMode.Hidden
    End Sub

    Public Sub EnableColumnSortFilter()
        EnableColumnSortFilter(False)
    End Sub

    ''' <summary>
    ''' bVistotali additionally adds sum summaries on numeric columns and shows the footers.
    ''' </summary>
    Public Sub EnableColumnSortFilter(ByVal bVistotali As Boolean)
        Dim intPos As Integer = 0
        ' When IsBis is true, the grid is always put in disabled mode instead.
        If IsBis() Then
            DisableColumnSortFilter()
            Exit Sub
        End If
        For intPos = 0 To Columns.Count - 1
            Columns(intPos).OptionsFilter.AllowFilter = True
            Columns(intPos).OptionsColumn.AllowSort = DefaultBoolean.True
            If CType(Columns(intPos), NTSGridColumn).NTSTipoColonna = "N" And bVistotali Then
                ' The summary reuses the column's format. FormatString "#,##0.00" gives
                ' "{0:#,##0.00}".
                Columns(intPos).SummaryItem.DisplayFormat = "{0:" & Columns(intPos).DisplayFormat.FormatString & "}"
                Columns(intPos).SummaryItem.SummaryType = SummaryItemType.Sum
            End If
        Next
        bColumnfilter = True
        strGroupByBoxCorrente = ""
        Me.GroupPanelText = "Per raggruppare: Tasto DX sulla colonna -> Group by this column " & _
                            "*** Per totali parziali/generali: sul piede di gruppo della colonna tasto DX -> SUM "
        OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Default
        OptionsView.NewItemRowPosition = NewItemRowPosition.None

        If bVistotali Then
            OptionsView.ShowFooter = True
            GroupFooterShowMode = GroupFooterShowMode.VisibleAlways
        End If
        If strLastSortInSession <> "" Then
            Try
                ' The trailing "|" yields an empty last element, which the length check skips. Any
                ' exception silently ends the restore and leaves later entries unapplied. The
                ' string is kept, so it is reapplied on each enable.
                Dim strTemp() As String = strLastSortInSession.Split("|"c)
                Dim tmp() As String = Nothing
                For intPos = 0 To strTemp.Length - 1
                    tmp = strTemp(intPos).Split("="c)
                    If tmp.Length > 1 Then
                        Me.Columns(tmp(0)).SortOrder = NTSCInt(tmp(1))
                    End If
                Next
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Requires a visible group panel, at least one grouped column and a new non-empty name. It
    ''' appends a copy of this control's config row as GROUPBOX_n, then saves only that row through
    ''' oMenu.
    ''' </summary>
    Public Sub GroupBoxSalva()
        Dim intPos As Integer = 0, intPosPar As Integer = 0
        Dim btrovato As Boolean = False
        Dim strNomeGrp As String = ""
        Dim myFilter As String = ""
        Dim dr() As DataRow = Nothing
        Dim dtt As DataTable = Nothing
        Dim intLastGb As Integer = 0
        Dim dttCorrente As New DataTable
        Dim strParent As String = ""

        Try
            ' NTSAfterGridConfig in Finally fires on every exit path, including the early exits
            ' and cancellations below.
            RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("SaveLayout", ""))
            If Not OptionsView.ShowGroupPanel Then
                oApp.MsgBoxInfo(oApp.Tr(Me, 128562690500312500, "Per salvare un layout è obbligatorio rendere visibile il 'GROUP BY BOX' sopra la griglia"))
                Exit Sub
            End If
            If GroupedColumns.Count = 0 Then
                Exit Sub
            End If

            strNomeGrp = oApp.InputBoxNew(oApp.Tr(Me, 128373576510188000, "Inserire il nome da assegnare al raggruppamento"), "")
            If strNomeGrp.Trim = "" Then Exit Sub

            'cerco se nome utilizzato
            dr = CType(GridControl.FindForm, FRM__CHIL).dttGctl.Select("ui_nomprop like 'GROUPBOX*'", "ui_nomprop")
            For intPos = 0 To dr.Length - 1
                ' The name must be unique, compared case-insensitively with the text before the
                ' first "|" of existing layouts.
                If dr(intPos)("ui_valprop").ToString.Split("|"c)(0).ToUpper = strNomeGrp.ToUpper Then
                    oApp.MsgBoxErr(oApp.Tr(Me, 128373604758224000, "Nome già utilizzato"))
                    Exit Sub
                End If
                ' Substring(9) skips the 9 characters of "GROUPBOX_", so "GROUPBOX_4" gives 4; the
                ' highest suffix is kept, and the new layout takes the next number.
                If intLastGb < dr(intPos)("ui_nomprop").ToString.Substring(9) Then intLastGb = dr(intPos)("ui_nomprop").ToString.Substring(9)
            Next

            dtt = CType(GridControl.FindForm, FRM__CHIL).dttGctl

            ' This control's first config row is the template for the new layout row.
            dr = dtt.Select("ui_ctrlname = '" & Name & "'")
            If dr.Length = 0 Then
                oApp.MsgBoxInfo(oApp.Tr(Me, 128373608082046000, "Funzione attualmente non disponibile: per renderla operativa uscire e rientrare dal programma"))
                Exit Sub
            End If
            ' The row is added to the in-memory table, so later saves in the same session see its
            ' name and number.
            dtt.Rows.Add(dtt.NewRow)
            'copio i dati
            Dim cl As DataColumn
            For Each cl In dtt.Columns
                ' Every value is copied as a string from the template and then partly overwritten
                ' below.
                dtt.Rows(dtt.Rows.Count - 1)(cl.ColumnName) = dr(0)(cl.ColumnName).ToString
            Next

            'riporto tutto nel dataReader di output
            dttCorrente.Columns.Add("ui_ctrlType", GetType(String))
            ' dttCorrente carries only the five columns handed to GctlSaveConfigGrid.
            dttCorrente.Columns.Add("ui_ctrlname", GetType(String))
            dttCorrente.Columns.Add("ui_gridcol", GetType(String))
            dttCorrente.Columns.Add("ui_nomprop", GetType(String))
            dttCorrente.Columns.Add("ui_valprop", GetType(String))

            Dim row As DataRow = dtt.Rows(dtt.Rows.Count - 1)
            row("ui_gridcol") = "."
            row("ui_comboitem") = "."
            row("ui_usascript") = "N"
            row("ui_script") = ""
            row("ui_nomprop") = "GROUPBOX_" & (intLastGb + 1).ToString
            ' ui_valprop is built as "name|col1;col2;...".
            row("ui_valprop") = strNomeGrp & "|"

            For intPos = 0 To GroupedColumns.Count - 1
                row("ui_valprop") += GroupedColumns(intPos).Name & ";"
            Next
            ' Summaries are recorded only when group footers are always visible; "*TOT*;"
            ' separates them from the grouped columns.
            If GroupFooterShowMode = GroupFooterShowMode.VisibleAlways Then
                row("ui_valprop") += "*TOT*;"
                ' Each group summary is appended as "*G*Field§type;", with type the integer
                ' SummaryItemType.
                For intPos = 0 To GroupSummary.Count - 1
                    ' *G*"CAMPO"§tipo
                    row("ui_valprop") += "*G*" & GroupSummary(intPos).FieldName & "§" & NTSCInt(GroupSummary(intPos).SummaryType) & ";"
                Next

                'Per i TOTALI
                For intPos = 0 To TotalSummary.Count - 1
                    ' *T*"campo"§"tipo"
                    If Not TotalSummary(intPos).SummaryType = SummaryItemType.None Then
                        ' A total is recorded only for a visible column that is not itself
                        ' grouped.
                        If Me.Columns(TotalSummary(intPos).FieldName).Visible Then
                            btrovato = False
                            For intPosPar = 0 To GroupedColumns.Count - 1
                                If GroupedColumns(intPosPar).Name = TotalSummary(intPos).FieldName Then
                                    btrovato = True
                                    Exit For
                                End If
                            Next
                            If Not btrovato Then row("ui_valprop") += "*T*" & TotalSummary(intPos).FieldName & "§" & NTSCInt(TotalSummary(intPos).SummaryType) & ";"
                        End If
                    End If
                Next
            End If
            ' Drops the trailing ";": "Vendite|colA;colB;" becomes "Vendite|colA;colB". row is the
            ' same row object, so this writes back to it.
            dtt.Rows(dtt.Rows.Count - 1)("ui_valprop") = row("ui_valprop").ToString.Substring(0, row("ui_valprop").ToString.Length - 1)

            dttCorrente.Rows.Add(New Object() {row("ui_ctrltype").ToString, row("ui_ctrlname").ToString, ".", row("ui_nomprop").ToString, row("ui_valprop").ToString})
            ' The parent is read before row is released and is passed to the save call.
            strParent = row("ui_parent").ToString
            row = Nothing
            oMenu.GctlSaveConfigGrid(dttCorrente, CType(GridControl.FindForm, FRM__CHIL).strNomeFile, CType(GridControl.FindForm, FRM__CHIL).Name, CType(GridControl.FindForm, FRM__CHIL).GctlTipoDoc, strParent)
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            ' Reloads the layout list on the grid's menu, when there is one, on every exit path.
            If Not CType(GridControl, NTSGrid).xxMenu Is Nothing Then CType(GridControl, NTSGrid).xxMenu.CaricaListaLayout()
            RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("SaveLayout", ""))
        End Try
    End Sub
#End Region
#Region "Eventi"
#End Region

End Class
