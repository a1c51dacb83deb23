' Turns changes in the form's grids and their bound DataTables into text commands, which it
' appends to the child response buffer through IS_ChildRespondSBAppend. The list-change handler
' first finds the grid in grvTotal that is bound to the BindingSource that raised the event.
' Depending on the change type, it then emits column lists, a RESET, whole-row ROWADDED blocks,
' ROWDELETE, or per-cell ROWCHANGED lines. Row positions refer to a DataRow array that Select
' builds from the source's filter and sort, which GetDataRows caches in the table's
' ExtendedProperties under RK, SORT and FILTER. The cell-edit handler selects rows with the filter
' and sort last stored on the grid, and the Reset path keeps those values current.
Imports System.ComponentModel
Imports DevExpress
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Sends one ROWCHANGED command for the edited cell, with the cell's text computed from the new
    ''' value in e.Value.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        ' Nothing is sent without a menu and its oBusnet_IS, while the form is loading, or when
        ' layout sending is off.
        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub               'set layout to client
        If Not bLayoutSendToClient Then Exit Sub   'set layout to client
        Dim dtt As DataTable = CType(CType(sender, NTSGridView).GridControl.DataSource, BindingSource).DataSource
        ' Rows are selected with the filter and sort that the Reset path last stored on the grid,
        ' so the row order matches the rows already sent.
        Dim dtrArr() As DataRow = dtt.Select(CType(CType(CType(sender, NTSGridView).GridControl, NTSGrid).IS_BindingSourceFilter, String), CType(CType(CType(sender, NTSGridView).GridControl, NTSGrid).IS_BindingSourceSort, String))
        '--
        Dim strTmp As String = ""
        strTmp = IS_GetCtrlNamePrefix(sender) _
            & CType(CType(sender, NTSGridView).GridControl, NTSGrid).Name _
            & "|DATA|ROWCHANGED:" & e.RowHandle.ToString _
            & "|" & IS_GetCtrlNamePrefix(e.Column) & e.Column.Name _
            & ":" & IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(dtrArr, CType(e.Column, NTSGridColumn), e.RowHandle, dtt, e.Value)

        ' The same command is skipped only when it is the last text in the buffer. For example,
        ' two identical edits in a row add one line, while edits A, B, A add three.
        If Not IS_ChildRespondSBToString().EndsWith(strTmp) Then
            ' Appended as a new command line tied to this form.
            IS_ChildRespondSBAppend(Me, strTmp)
        End If
    End Sub

    ''' <summary>
    ''' Picks the grid bound to the changed BindingSource and sends the client the commands that
    ''' mirror the change type. Any type not handled here, such as ItemMoved, sends nothing.
    ''' </summary>
    Public Sub IS_NTSUIcontrol_NTSGrid_DataSourceListChanged(sender As Object, e As ListChangedEventArgs)
        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub               'set layout to client
        If Not bLayoutSendToClient Then Exit Sub   'set layout to client
        If sender Is Nothing Then Exit Sub
        If CType(sender, BindingSource).DataSource Is Nothing Then Exit Sub
        ' The check compares the full runtime type name, so only a plain DataTable passes and
        ' derived table types are ignored.
        If CType(sender, BindingSource).DataSource.GetType.ToString <> "System.Data.DataTable" Then Exit Sub
        Dim dtt As DataTable = CType(sender, BindingSource).DataSource
        Dim dtrArr() As DataRow = Nothing

        Dim GridCTRL As NTSGrid = Nothing
        Dim col As NTSGridColumn = Nothing

        Dim i As Integer
        ' Stops at the first grid whose DataSource is this BindingSource. When several grids
        ' exist, that grid must also show at least one column whose FieldName is in the table.
        For i = 0 To grvTotal.Count - 1
            If Not CType(grvTotal(i), NTSGrid).DataSource Is Nothing Then
                If CType(grvTotal(i), NTSGrid).DataSource.Equals(CType(sender, BindingSource)) Then
                    If Not CType(grvTotal(i), NTSGrid).DefaultView Is Nothing Then
                        ' With a single grid, the column check is skipped.
                        If grvTotal.Count = 1 Then
                            GridCTRL = grvTotal(i)
                            Exit For
                        Else
                            For j As Integer = 0 To CType(CType(grvTotal(i), NTSGrid).DefaultView, NTSGridView).Columns.Count - 1
                                If dtt.Columns.Contains(CType(CType(grvTotal(i), NTSGrid).DefaultView, NTSGridView).Columns(j).FieldName) Then
                                    GridCTRL = grvTotal(i)
                                    Exit For
                                End If
                            Next j
                            If Not GridCTRL Is Nothing Then Exit For
                        End If
                    End If
                End If
            End If
        Next i
        ' If no grid matches, nothing is sent.
        If GridCTRL Is Nothing Then Exit Sub
        ' A missing event or a schema change triggers a full resend. Columns are resent only when
        ' their dot-joined names differ from IS_strColumnsSend; for example, columns A and B give
        ' "A.B.".
        If e Is Nothing OrElse e.ListChangedType = System.ComponentModel.ListChangedType.PropertyDescriptorChanged Then
            Dim strTmpCol As String = ""
            Dim colX As NTSGridColumn
            For Each colX In CType(GridCTRL.DefaultView, NTSGridView).Columns
                strTmpCol = strTmpCol & colX.Name & "."
            Next colX
            If strTmpCol <> CType(GridCTRL.DefaultView, NTSGridView).IS_strColumnsSend Then
                'New setcolumnsToClient
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|GRICOLSCLEAR|.")
                ' GRICOLSCLEAR is sent before GRICOLUMNS so the client drops the old column set
                ' before receiving the new one.
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|GRICOLUMNS|" & CType(GridCTRL.DefaultView, NTSGridView).IS_GetColumns(IS_GetCtrlNamePrefix(GridCTRL)))
            End If
            '--
            IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, False, True)
            '--DEVO RIMANDARE TUTTE LE RIGHE
            IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|DATA|RESET") '(IS DESCRIZIONE COMANDO PER CLEAR DELLA MEMORIA)
            '--
            If dtt Is Nothing = False Then
                ' First the cache is cleared and RESET is sent, then this call rebuilds the row
                ' array from the current filter and sort. Each row is then sent at its position in
                ' that array.
                IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, True, False)
                Dim nRow As Integer
                Dim nCol As Integer
                ' For 3 rows and 2 columns this appends 3 ROWADDED headers, each followed by 2
                ' column segments.
                For nRow = 0 To dtrArr.Length - 1
                    IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|DATA|ROWADDED:" & nRow.ToString)
                    For nCol = 0 To CType(GridCTRL.DefaultView, NTSGridView).Columns.Count - 1
                        col = CType(CType(GridCTRL.DefaultView, NTSGridView).Columns(nCol), NTSGridColumn)
                        ' With the first argument left out, each "|prefix+name:text" segment is
                        ' appended after the ROWADDED header of the same row.
                        IS_ChildRespondSBAppend(, "|" & IS_GetCtrlNamePrefix(col) & col.Name _
                            & ":" & IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(dtrArr, col, nRow, dtt))
                    Next nCol
                Next nRow
            End If
            ' After the rows are resent, the focused-row handler is called with no event args.
            IS_NTSUIcontrol_NTSGrid_FocusedRowChanged(GridCTRL.DefaultView, Nothing)

        ElseIf e.ListChangedType = System.ComponentModel.ListChangedType.Reset Then
            ' For an empty table, the cache is cleared and only RESET is sent.
            If dtt Is Nothing OrElse dtt.Rows.Count = 0 Then
                '--
                IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, False, True)
                '--
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|DATA|RESET") '(IS DESCRIZIONE COMANDO PER CLEAR DELLA MEMORIA)
                IS_NTSUIcontrol_NTSGrid_FocusedRowChanged(GridCTRL.DefaultView, Nothing)
            Else
                ' A non-empty reset resends everything only if the source's filter or sort differs
                ' from the values stored on the grid; otherwise nothing is sent. VB string
                ' comparison treats Nothing and "" as equal.
                If CType(sender, BindingSource).Filter <> GridCTRL.IS_BindingSourceFilter _
                    Or CType(sender, BindingSource).Sort <> GridCTRL.IS_BindingSourceSort Then
                    ' Storing the new filter and sort keeps the cell-edit handler's Select in step
                    ' with the rows sent here.
                    GridCTRL.IS_BindingSourceFilter = CType(sender, BindingSource).Filter
                    GridCTRL.IS_BindingSourceSort = CType(sender, BindingSource).Sort
                    '--
                    IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, False, True)
                    IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|DATA|RESET") '(IS DESCRIZIONE COMANDO PER CLEAR DELLA MEMORIA)
                    '--
                    If dtt Is Nothing = False Then
                        IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, True, False)
                        Dim nRow As Integer
                        Dim nCol As Integer
                        For nRow = 0 To dtrArr.Length - 1
                            IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|DATA|ROWADDED:" & nRow.ToString)
                            For nCol = 0 To CType(GridCTRL.DefaultView, NTSGridView).Columns.Count - 1
                                col = CType(CType(GridCTRL.DefaultView, NTSGridView).Columns(nCol), NTSGridColumn)
                                IS_ChildRespondSBAppend(, "|" & IS_GetCtrlNamePrefix(col) & col.Name _
                                    & ":" & IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(dtrArr, col, nRow, dtt))
                            Next nCol
                        Next nRow
                    End If
                    IS_NTSUIcontrol_NTSGrid_FocusedRowChanged(GridCTRL.DefaultView, Nothing)
                End If
            End If

        ElseIf e.ListChangedType = ListChangedType.ItemDeleted Then
            ' Clearing the cache makes the next lookup rebuild the array, and only the deleted
            ' index is sent.
            IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, False, True)
            IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|DATA|ROWDELETE:" & e.NewIndex.ToString)
            IS_NTSUIcontrol_NTSGrid_FocusedRowChanged(GridCTRL.DefaultView, Nothing)

        ElseIf e.ListChangedType = ListChangedType.ItemAdded Then
            ' The array is rebuilt before the new index is read, so the index lines up with the
            ' current filter and sort.
            IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, True, False)

            ' An index at or past the filtered row count points past the selected rows, so nothing
            ' is sent. For example, 5 rows with NewIndex 5. The row cache has already been rebuilt
            ' at this point.
            If e.NewIndex >= dtrArr.Length Then Exit Sub
            IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name & "|DATA|ROWADDED:" & e.NewIndex.ToString)
            Dim nCol As Integer
            For nCol = 0 To CType(GridCTRL.DefaultView, NTSGridView).Columns.Count - 1
                col = CType(CType(GridCTRL.DefaultView, NTSGridView).Columns(nCol), NTSGridColumn)
                IS_ChildRespondSBAppend(, "|" & IS_GetCtrlNamePrefix(col) & col.Name _
                    & ":" & IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(dtrArr, col, e.NewIndex, dtt))
            Next nCol
            IS_NTSUIcontrol_NTSGrid_FocusedRowChanged(GridCTRL.DefaultView, Nothing)
        ElseIf e.ListChangedType = System.ComponentModel.ListChangedType.ItemChanged Then
            If e.PropertyDescriptor Is Nothing Then
                ' With no property named, the change is treated as whole-row and every column is
                ' sent. The cached array is reused when sort and filter have not changed.
                IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, False, False)
                For Each col In CType(GridCTRL.DefaultView, NTSGridView).Columns
                    IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name _
                        & "|DATA|ROWCHANGED:" & e.NewIndex.ToString _
                        & "|" & IS_GetCtrlNamePrefix(col) & col.Name _
                        & ":" & IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(dtrArr, col, e.NewIndex, dtt))
                Next
            Else
                ' The column is looked up by the changed property's name; if none matches, nothing
                ' is sent.
                col = CType(CType(GridCTRL.DefaultView, NTSGridView).Columns(e.PropertyDescriptor.Name), NTSGridColumn)
                If col Is Nothing Then Exit Sub
                IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender, dtt, dtrArr, False, False)
                ' Added rows have no Original version, so the RowState test has to come first to
                ' short-circuit. For other rows, a cell is sent only when its current value
                ' differs from the original.
                If dtrArr(e.NewIndex).RowState = DataRowState.Added OrElse Not dtrArr(e.NewIndex)(col.Name).Equals(dtrArr(e.NewIndex)(col.Name, DataRowVersion.Original)) Then
                    IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(GridCTRL) & GridCTRL.Name _
                        & "|DATA|ROWCHANGED:" & e.NewIndex.ToString _
                        & "|" & IS_GetCtrlNamePrefix(col) & col.Name _
                        & ":" & IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(dtrArr, col, e.NewIndex, dtt))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps a per-table cache of the filtered, sorted rows in ExtendedProperties under RK, SORT
    ''' and FILTER, and returns it through dtrT. When bRowDelete is set, the cache is only cleared
    ''' and dtrT is left unassigned.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_GetDataRows(sender As Object, ByRef dttTmp As DataTable, ByRef dtrT() As DataRow, ByVal bRowAdd As Boolean, ByVal bRowDelete As Boolean)
        If bRowDelete Then  'Cancellata una riga
            If dttTmp Is Nothing = False Then
                If dttTmp.ExtendedProperties.Contains("SORT") Then
                    dttTmp.ExtendedProperties.Remove("RK")
                    dttTmp.ExtendedProperties.Remove("SORT")
                    dttTmp.ExtendedProperties.Remove("FILTER")
                End If
            End If
        Else
            ' The cache is rebuilt on a forced add, when it is missing, or when the source's sort
            ' or filter differs from the cached values. For example, cached SORT "A" against
            ' source Sort "B" rebuilds it.
            If bRowAdd OrElse Not dttTmp.ExtendedProperties.Contains("SORT") OrElse CType(sender, BindingSource).Sort <> dttTmp.ExtendedProperties("SORT") OrElse CType(sender, BindingSource).Filter <> dttTmp.ExtendedProperties("FILTER") Then
                ' The old keys are removed first because Add would fail on keys that already
                ' exist.
                If dttTmp.ExtendedProperties.Contains("SORT") Then
                    dttTmp.ExtendedProperties.Remove("RK")
                    dttTmp.ExtendedProperties.Remove("SORT")
                    dttTmp.ExtendedProperties.Remove("FILTER")
                End If
                ' RK holds the snapshot returned by Select. Later edits do not change which rows
                ' it holds or their order until it is rebuilt.
                dttTmp.ExtendedProperties.Add("RK", dttTmp.Select(CType(sender, BindingSource).Filter, CType(sender, BindingSource).Sort))
                dttTmp.ExtendedProperties.Add("SORT", CType(sender, BindingSource).Sort)
                dttTmp.ExtendedProperties.Add("FILTER", CType(sender, BindingSource).Filter)
            Else
                dtrT = dttTmp.ExtendedProperties("RK")
            End If
            dtrT = dttTmp.ExtendedProperties("RK")
        End If
    End Sub

    ''' <summary>
    ''' Passes Nothing as the value to the five-argument overload, as the list-change paths do. The
    ''' cell-edit handler passes e.Value instead.
    ''' </summary>
    Public Function IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(ByRef dtrRighe() As DataRow, ByRef oCol As NTSGridColumn, ByVal nRow As Integer, ByRef dttSource As DataTable) As String
        Return IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(dtrRighe, oCol, nRow, dttSource, Nothing)
    End Function

End Class
