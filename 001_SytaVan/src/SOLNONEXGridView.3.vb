' Adds search, navigation and row-management helpers to a DevExpress grid view whose rows are
' DataRowView items bound through a BindingSource. VisualizzaFind uses the focused column for a
' case-insensitive text search over the rows below the focused one. Restoring a row takes two
' calls: NTSRipristinaRigaCorrenteBefore asks and sets bRipristinoRigaInCorso, and
' NTSRipristinaRigaCorrenteAfter undoes the row and clears the flag. Saving is only decided by
' NTSSalvaRigaCorrente, which returns a DialogResult, while NTSDeleteRigaCorrente removes the row
' through the BindingSource and keeps focus in place on sorted grids. User messages pass through
' oApp.Tr with a numeric key and a default text.
Imports System.Data.SqlClient
Imports System.ComponentModel

Imports DevExpress.Utils
Imports DevExpress.Utils.Printing
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Data

Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Design
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.CLE__STD
Imports SytaVan.CLE__CST
Imports SytaVan.CLE__CLDP
Imports SytaVan.CLS__CLDP
Partial Public Class NTSGridView
	Inherits DevExpress.XtraGrid.Views.Grid.GridView


	''' <summary>
	''' Shows the find dialog when bVisForm is True, otherwise repeats the last search held in
	''' strFindText, as a find-next.
	''' </summary>
	Public Sub VisualizzaFind(ByVal bVisForm As Boolean)
		Dim nCol As Integer
		Dim strNomiColonne As String
		Dim cp As fmGriFind

		'Evento before griglia
		RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("ShowFind", IIf(bVisForm, "VisForm", "").ToString))

		nCol = 0
		strNomiColonne = ""

		' Only visible columns are offered, joined by "|", so captions "Codice" and "Descr" give
		' "Codice|Descr".
		If bVisForm Then
			'Il valore di fieldname delle colonne della griglia non coincide per forza con la colonna della tabella
			For nCol = 0 To Me.Columns.Count - 1
				If Me.Columns(nCol).Visible Then
					strNomiColonne &= Me.Columns(nCol).Caption & "|"
				End If
			Next nCol

			' Drops the trailing "|"; with no visible columns the string stays empty.
			If strNomiColonne.Length > 0 Then strNomiColonne = strNomiColonne.Substring(0, strNomiColonne.Length - 1)

			cp = New fmGriFind()
			cp.strNomiColonne = strNomiColonne
			cp.strFindString = Me.strFindText
			cp.Init(Me.oMenu, Nothing, "", Nothing)
			cp.lbRighe.Text = "N° righe: " & Me.DataRowCount.ToString
			cp.ShowDialog(Me.GridControl)
			' A non-empty strNomiColonne after the dialog is taken as a column caption to jump to;
			' this path clears strFindText and returns without searching.
			If Not cp.strNomiColonne = "" Then
				Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
				strFindText = ""
				nCol = 0
				For nCol = 0 To Me.Columns.Count - 1
					' Captions are compared exactly, so the dialog must return one caption as it
					' appears in the grid.
					If Me.Columns(nCol).Visible And Me.Columns(nCol).Caption = cp.strNomiColonne Then
						Me.FocusedColumn = NTSGetColumnByName(Me.Columns(nCol).Name)
						Me.GridControl.FindForm.Cursor = Cursors.Default
						Me.Focus()
						Exit Sub
					End If
				Next
				Me.GridControl.FindForm.Cursor = Cursors.Default
				oApp.MsgBoxErr(oApp.Tr(Me, 127791943497968750, "Colonna di griglia non trovata"))
				Me.Focus()

				Exit Sub
			Else
				' The text is stored in upper case so that the comparison below ignores case.
				Me.strFindText = cp.strFindString.ToUpper
			End If

			cp.Dispose()
			cp = Nothing
		End If

		If Not strFindText = "" Then
			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
			' The scan starts after the focused row and does not wrap: with FocusedRowHandle 3 and
			' RowCount 10 it checks rows 4 to 9. If the focus is on a negative handle or on the
			' last row, nothing is scanned and "not found" is shown.
			If Me.FocusedRowHandle + 1 <= RowCount - 1 And Me.FocusedRowHandle >= 0 Then
				For nCol = Me.FocusedRowHandle + 1 To RowCount - 1
					If Not Me.GetRow(nCol) Is Nothing Then

						' The value is read from the DataRow by the focused column's FieldName, so
						' that name must exist in the underlying table; a match is any substring
						' of the upper-cased value.
						If DirectCast(Me.GetRow(nCol), System.Data.DataRowView).Row.Item(Me.FocusedColumn.FieldName).ToString.ToUpper.IndexOf(Me.strFindText) > -1 Then
							Me.FocusedRowHandle = nCol
							Me.GridControl.FindForm.Cursor = Cursors.Default
							Me.Focus()
							Exit Sub
						End If
					End If
				Next
			End If
			Me.GridControl.FindForm.Cursor = Cursors.Default
			oApp.MsgBoxErr(oApp.Tr(Me, 127791943755312500, "Testo non trovato"))
			Me.Focus()
		Else
			' The after-config event is raised only when there is no text to search for.
			RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("ShowFind", IIf(bVisForm, "VisForm", "").ToString))
		End If
	End Sub

   
	''' --------------------------------------------------------------------------------
	''' <summary> Restituisce la colonna della griglia associata a lo schema passati al metodo
	'''   </summary>
	''' <revisionHistory><revision date="11/02/2011"></revision></revisionHistory>
	''' --------------------------------------------------------------------------------
	Public Function NTSGetColumnByName(ByVal strName As String) As NTSGridColumn

		' The lookup compares column Name, not FieldName or Caption, and ignores case; Nothing is
		' returned when no column matches.
		strName = strName.ToUpper
		For i As Integer = 0 To Me.Columns.Count - 1

			If Me.Columns(i).Name.ToUpper = strName Then
				Return CType(Me.Columns(i), NTSGridColumn)
			End If
		Next
		Return Nothing
	End Function


	'''--------------------------------------------------------------------------------
	''' <summary> Restituisce la colonna della griglia associata a lo schema passati al metodo
	'''   </summary>
	''' <revisionHistory><revision date="11/02/2011"></revision></revisionHistory>
	''' --------------------------------------------------------------------------------
	Public Function NTSGetColumnByIndex(ByVal i As Integer) As NTSGridColumn

		' An out-of-range index gives Nothing instead of an exception.
		If i < 0 Or i > Me.Columns.Count - 1 Then
			Return Nothing
		Else
			Return CType(Me.Columns(i), NTSGridColumn)
		End If
	End Function


	''' <summary>
	''' Clears the error text and sets the Ignore mode, so no error message is shown for an invalid
	''' editor value.
	''' </summary>
	Private Sub Me_InvalidValueException(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs)
		e.ErrorText = ""
		e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.Ignore
	End Sub

	''' -------------------------------------------------------------------------------
	''' <summary> Vai nell'ultima riga della griglia e in inserisc.
	''' </summary>
	''' -------------------------------------------------------------------------------
	Public Sub NTSNuovo(Optional ByVal strPrimaColonna As String = "")
		' nColumn is the visible index being tried while looking for the first editable column.
		Dim i As Integer = 0
		Dim nColumn As Integer = 0
		Try
			'comunicare alla griglia che si stà inserendo un nuovo record
			If Me.GridControl.Visible Then
				If NTSAllowInsert Then
					Me.MoveLast()
					Me.GridControl.Focus()
					' Focus moves to the row identified by NUOVA_RIGA once the grid is on its last
					' row.
					Me.FocusedRowHandle = NUOVA_RIGA

					If strPrimaColonna = "" Then
						' For the current nColumn, the loop looks for the column shown at that
						' visible index. If that column is read-only, nColumn grows and i = -1
						' restarts the scan. Example: visible index 0 read-only, 1 editable →
						' restart once, then pick the column at visible index 1. Hidden columns
						' have VisibleIndex -1 and never match.
						For i = 0 To Me.Columns.Count - 1
							If Me.Columns(i).VisibleIndex = nColumn Then
								If Not Me.Columns(i).ReadOnly Then
									strPrimaColonna = Me.Columns(i).FieldName
									Exit For
								Else
									nColumn += 1
									i = -1
								End If
							End If
						Next
					End If

					Me.FocusedColumn = Me.Columns(strPrimaColonna)
				Else
					oApp.MsgBoxErr(oApp.Tr(Me, 127791222123593750, "Attenzione: la griglia è stata impostata per non accettare nuove righe"))
				End If
			End If
		Catch exErrMessage As Exception
			' Errors whose message contains the "cannot commit or quit a cell value change" text
			' are not shown to the user.
			If exErrMessage.Message.ToString.IndexOf("cannot commit or quit a cell value change") = -1 Then
				oApp.MsgBoxErr(oApp.Tr(Me, 127791222123750000, "Errore in NTSNuovo: |" + exErrMessage.Message + "|"))
			End If
		End Try
	End Sub


	''' -------------------------------------------------------------------------------
	''' <summary> Metodo per il ripristino della riga corente dell'oggetto griglia.
	'''   </summary>
	''' -------------------------------------------------------------------------------
	Public Function NTSRipristinaRigaCorrenteBefore(ByVal dcTable As System.Windows.Forms.BindingSource, ByVal bAsk As Boolean) As Boolean
		Try
			' NTSSalvaCella runs first, before the current row and its state are read.
			NTSSalvaCella()

			If NTSGetCurrentDataRow() Is Nothing Then Return False
			' An Unchanged row has nothing to restore. This method only asks and sets the flag;
			' NTSRipristinaRigaCorrenteAfter does the restore.
			If DirectCast(dcTable.Current, DataRowView).Row.RowState = DataRowState.Unchanged Then
				Return False
			Else
				If bAsk Then
					If oApp.MsgBoxInfoYesNo_DefYes(oApp.Tr(Me, 128933552801514357, "Ripristinare i valori originali della riga?")) = DialogResult.No Then
						Return False
					End If
				End If

				' Returning True with the flag set tells the caller to go on with
				' NTSRipristinaRigaCorrenteAfter.
				bRipristinoRigaInCorso = True

				Return True
			End If
		Catch exErrMessage As Exception
			oApp.MsgBoxErr(oApp.Tr(Me, 127791222122343750, "Errore in NTSRipristinaRigaCorrenteBefore: |" + exErrMessage.Message + "|"))
			bRipristinoRigaInCorso = False
		End Try

		Return False
	End Function


	Public Sub NTSRipristinaRigaCorrenteAfter()
		Try
			' A negative handle or an Added row has no original values to go back to, so the row
			' is deleted. A row that already existed is only refreshed in the grid.
			If Me.FocusedRowHandle < 0 Then
				Me.DeleteRow(Me.FocusedRowHandle)
			Else
				If Me.GetDataRow(Me.FocusedRowHandle).RowState = DataRowState.Added Then
					Me.DeleteRow(Me.FocusedRowHandle)
				Else
					Me.RefreshRow(Me.FocusedRowHandle)
				End If
			End If
			' The flag is cleared on both the success path and the error path, so a failed restore
			' does not leave it set.
			bRipristinoRigaInCorso = False
			AggiornaEdMemoDx(False)
		Catch exErrMessage As Exception
			bRipristinoRigaInCorso = False
			oApp.MsgBoxErr(oApp.Tr(Me, 127791222122500000, "Errore in NTSRipristinaRigaCorrenteAfter: |" + exErrMessage.Message + "|"))
		End Try
	End Sub


	''' -------------------------------------------------------------------------------
	''' <summary> Metodo per il salvataggio della riga corente dell'oggetto griglia.
	'''   </summary>
	''' -------------------------------------------------------------------------------
	Public Function NTSSalvaRigaCorrente(ByVal dcTable As System.Windows.Forms.BindingSource, ByVal bDatarowHasChanges As Boolean, ByVal bAsk As Boolean) As DialogResult
		' Result codes: Yes means go ahead and save. No comes from no current item, a refused
		' update or delete, or the user saying no. Cancel comes from a refused insert, the user
		' cancelling, or an error. Abort means there is no data row or nothing to save.
		Dim result As DialogResult

		Try
			If dcTable.Current Is Nothing Then Return DialogResult.No
			If NTSGetCurrentDataRow() Is Nothing Then Return DialogResult.Abort
			' Added rows count as changed even when bDatarowHasChanges is False.
			If bDatarowHasChanges Or (DirectCast(dcTable.Current, DataRowView).Row.RowState = DataRowState.Added) Then
				If (DirectCast(dcTable.Current, DataRowView).Row.RowState = DataRowState.Added) And Not bAllowInsert Then
					oApp.MsgBoxErr(oApp.Tr(Me, 127791222122656250, "L'utente non è abilitato ad aggiungere righe nella griglia"))
					Return DialogResult.Cancel
				End If

				If ((DirectCast(dcTable.Current, DataRowView).Row.RowState = DataRowState.Modified) And Not bAllowUpdate) Then
					oApp.MsgBoxErr(oApp.Tr(Me, 127791222122812500, "L'utente non è abilitato a modificare righe nella griglia"))
					Return DialogResult.No
				End If

				If (DirectCast(dcTable.Current, DataRowView).Row.RowState = DataRowState.Deleted) And Not bAllowDelete Then
					oApp.MsgBoxErr(oApp.Tr(Me, 127881820028125000, "L'utente non è abilitato a cancellare righe nella griglia"))
					Return DialogResult.No
				End If

				If Not bAsk Then
					Return DialogResult.Yes
				Else
					result = oApp.MsgBoxInfoYesNo_DefYes(oApp.Tr(Me, 127791946802656250, "Salvo la riga?"))

					If result = DialogResult.Cancel Then Return DialogResult.Cancel
					If result = DialogResult.Yes Then Return DialogResult.Yes
					If result = DialogResult.No Then Return DialogResult.No
				End If
			Else
				Return DialogResult.Abort
			End If

			' Reached only when the dialog returns something other than Yes, No or Cancel.
			Return DialogResult.Abort

		Catch exErrMessage As Exception
			oApp.MsgBoxErr(oApp.Tr(Me, 127791222123125000, "Errore in NTSSalvaRigaCorrente: |" + exErrMessage.Message + "|"))
			Return DialogResult.Cancel
		End Try
	End Function

	''' -------------------------------------------------------------------------------
	''' <summary> Metodo per la cancellazione della riga corente dell'oggetto griglia.
	'''   </summary>
	''' <history>
	'''   [Parametri: dcTable la DataCollection che contiene i dati mostrati nella griglia]
	''' </history>
	''' -------------------------------------------------------------------------------
	Public Function NTSDeleteRigaCorrente(ByVal dcTable As System.Windows.Forms.BindingSource, ByVal bAsk As Boolean, Optional ByRef dtrRigaCancellata As DataRow = Nothing) As Boolean
		Dim result As DialogResult
		Dim nRowHandle As Integer
		Try
			' Permission is checked before anything else, so a user without delete rights always
			' gets the message.
			If Not bAllowDelete Then
				oApp.MsgBoxErr(oApp.Tr(Me, 127791222121875000, "L'utente non è abilitato a cancellare righe nella griglia"))
				Return False
			End If
			If NTSGetCurrentDataRow() Is Nothing Then
				Return False
			Else
				If dcTable.Position < 0 Or dcTable.Position >= CType(dcTable.DataSource, System.Data.DataTable).Rows.Count Then
					Return False
				Else
					' Rows that were added but never saved are not removed here, and the method
					' returns False.
					If CType(dcTable.DataSource, System.Data.DataTable).Rows(dcTable.Position).RowState = DataRowState.Added Then
						Return False
					Else
						' Guards against the grid's focused row and the BindingSource's current
						' row being out of step. Without this check, RemoveAt could delete a
						' different row from the one the user sees.
						If Not NTSGetCurrentDataRow.Equals(DirectCast(dcTable.Current, System.Data.DataRowView).Row) Then
							oApp.MsgBoxErr(oApp.Tr(Me, 129792353956809109, "Attenzione: la riga corrente della griglia non corrisponde a quella che verrà effettivamente cancellata." & vbNewLine &
							"Spostarsi con il mouse su un altra riga, quindi riposizionarsisu quella effettivamente da cancellare"))
							Return False
						End If

						If bAsk Then
							result = oApp.MsgBoxInfoYesNo_DefYes(oApp.Tr(Me, 128933552879173589, "Cancello la riga?"))

							If result = DialogResult.No Then
								Return False
							End If
						End If

						' The row is copied into dtrRigaCancellata before RemoveAt, while
						' dcTable.Position still points at it.
						Call CLN__STD.CopiaDatarow(CType(dcTable.DataSource, System.Data.DataTable).DataSet, CType(dcTable.DataSource, System.Data.DataTable).TableName, dcTable.Position, dtrRigaCancellata)

						nRowHandle = -1

						' On a sorted grid the focused handle is saved before removal so that it
						' can be restored afterwards.
						If Me.SortedColumns.Count > 0 Then
							nRowHandle = Me.FocusedRowHandle
						End If

						dcTable.RemoveAt(dcTable.Position)

						' Example: sorted, 5 rows, handle 4 deleted → RowCount 4 equals 4, so
						' focus goes to 3. Handle 2 deleted → focus stays on handle 2, which now
						' shows the row that came after it.
						If Me.SortedColumns.Count > 0 AndAlso RowCount >= nRowHandle AndAlso nRowHandle > -1 Then
							If RowCount = nRowHandle Then
								Me.FocusedRowHandle = nRowHandle - 1
							Else
								Me.FocusedRowHandle = nRowHandle
							End If
						End If

						Return True
					End If
				End If
			End If
		Catch exErrMessage As Exception
			oApp.MsgBoxErr(oApp.Tr(Me, 127791222122031250, "Errore in NTSDeleteRigaCorrente: |" + exErrMessage.Message + "|"))
			Return False
		End Try
	End Function


	''' -------------------------------------------------------------------------------
	''' <summary> Ritonra una stringa con le colonne ODERBY dell'oggetto griglia.
	'''   </summary>
	''' -------------------------------------------------------------------------------
	Public Function NTSGetSortQuery() As String
		Dim nIndex As Integer
		Dim nOrder As Integer
		Dim strSort As String = ""

		nIndex = 0
		nOrder = 0

		' Columns are written in SortIndex order, whatever their order in SortedColumns. Example:
		' B (SortIndex 0, ascending) and A (SortIndex 1, descending) give "B ASC , A DESC ". With
		' no sorted columns the result is an empty string.
		If Me.SortedColumns.Count > 0 Then
			For nOrder = 0 To Me.SortedColumns.Count - 1
				For nIndex = 0 To Me.SortedColumns.Count - 1
					If Me.SortedColumns(nIndex).SortIndex = nOrder Then
						' FieldName is written as it is, so it must match a column name usable in
						' the query.
						strSort &= Me.SortedColumns(nIndex).FieldName

						If (Me.SortedColumns(nIndex).SortOrder = DevExpress.Data.ColumnSortOrder.Ascending) Then
							strSort &= " ASC "
						Else
							strSort &= " DESC "
						End If

						strSort &= ", "
					End If
				Next
			Next
			' This removes the final ", ", which is exactly 2 characters.
			strSort = strSort.Substring(0, strSort.Length - 2)
		End If

		Return strSort


	End Function

	Public Overridable Sub NTSMoveFirstRowColunn()
		Dim i As Integer = 0

		' The first row is focused only when the grid has rows. The column at visible index 0 is
		' focused in any case.
		If Me.RowCount > 0 Then Me.FocusedRowHandle = 0

		For i = 0 To Me.Columns.Count - 1
			If Me.Columns(i).VisibleIndex = 0 Then
				Me.FocusedColumn = Me.Columns(i)
			End If
		Next

		' The grid's scroll bars are found among its child controls by type name, and both are set
		' back to 0.
		For i = 0 To Me.GridControl.Controls.Count - 1

			If Me.GridControl.Controls(i).GetType().ToString.IndexOf("HCrkScrollBar") > -1 Then
				DirectCast(Me.GridControl.Controls(i), DevExpress.XtraGrid.Scrolling.HCrkScrollBar).Value = 0
			End If

			If Me.GridControl.Controls(i).GetType().ToString.IndexOf("VCrkScrollBar") > -1 Then
				DirectCast(Me.GridControl.Controls(i), DevExpress.XtraGrid.Scrolling.VCrkScrollBar).Value = 0
			End If
		Next
	End Sub

	Public Overridable Sub NTSMoveFirstColunn()
		Dim i As Integer = 0

		For i = 0 To Me.Columns.Count - 1
			If Me.Columns(i).VisibleIndex = 0 Then
				Me.FocusedColumn = Me.Columns(i)
			End If
		Next

		' Only the horizontal scroll bar is reset here; the row and the vertical position stay as
		' they are.
		For i = 0 To Me.GridControl.Controls.Count - 1
			If Me.GridControl.Controls(i).GetType().ToString.IndexOf("HCrkScrollBar") > -1 Then
				DirectCast(Me.GridControl.Controls(i), DevExpress.XtraGrid.Scrolling.HCrkScrollBar).Value = 0
			End If
		Next
	End Sub

	Public Overridable Sub NTSMoveNextColunn()
		Dim i As Integer = 0
		Dim nCurrent As Integer
		Dim nStep As Integer = 1

		' With no focused column nothing happens.
		If FocusedColumn Is Nothing Then Exit Sub

		nCurrent = Me.FocusedColumn.VisibleIndex

		For i = 0 To Me.Columns.Count - 1
			' The next column is the one at visible index + 1. If there is none and the index is
			' past the visible column count, focus wraps to the first column.
			If Me.Columns(i).VisibleIndex = (nCurrent + nStep) And Me.Columns(i).Visible Then
				Me.FocusedColumn = Me.Columns(i)
				Exit Sub
			End If
		Next

		'sono nell'ultima colonna, lo faccio ricominciare
		If nCurrent + nStep > Me.VisibleColumns.Count - 1 Then
			Call NTSMoveFirstColunn()
		Else
			If Me.FocusedColumn.VisibleIndex = nCurrent Then nStep += 1
		End If
	End Sub

	Public Overridable Sub NTSMovePreviousColunn()
		Dim i As Integer = 0
		Dim nCurrent As Integer
		Dim nStep As Integer = 1

		If FocusedColumn Is Nothing Then Exit Sub

		nCurrent = Me.FocusedColumn.VisibleIndex
		' A hidden focused column (VisibleIndex -1) or the first column gives no move; there is no
		' wrap to the last column.
		If nCurrent < 0 Then Exit Sub

		If Me.FocusedColumn.VisibleIndex = 0 Then
			Exit Sub
		End If

		For i = 0 To Me.Columns.Count - 1
			If Me.Columns(i).VisibleIndex = (nCurrent - nStep) And Me.Columns(i).Visible Then
				Me.FocusedColumn = Me.Columns(i)
				Exit Sub
			End If
		Next

		' When the target is visible index 0, this falls back to NTSMoveFirstColunn, which also
		' resets the horizontal scroll.
		If (nCurrent - nStep) = 0 Then
			Call NTSMoveFirstColunn()
		Else
			If Me.FocusedColumn.VisibleIndex = nCurrent Then nStep += 1
		End If

	End Sub

	Public Overridable Sub NTSMoveLastRow()
		Me.MoveLast()
		' When inserts are allowed, a Down key is sent to the grid window after MoveLast, so focus
		' moves one row further down.
		If NTSAllowInsert Then NTSSendKeys.Send(Me.GridControl.Handle, "{DOWN}")
	End Sub

	Public Sub NTSCurrentCellEdit(ByVal nRow As Integer, ByVal strColFieldName As String)
		' Only records the row and field being edited; nothing else is done with them here.
		Me.strColEdited = strColFieldName
		Me.nRowEditer = nRow
	End Sub

	Public Overrides Sub SetFocusedValue(ByVal value As Object)
		' A disabled NTSGridColumn ignores the value.
		If Not CType(Me.FocusedColumn, NTSGridColumn).Enabled Then Exit Sub

		' On a negative handle, the grid is focused and the focused column's editor is triggered
		' before the base call. Each recognised NTS editor type has its Me_EditValueChanging
		' called with a " " to " " change; any other editor gets a space keystroke through
		' SendWait.
		If Me.FocusedRowHandle < 0 Then
			Me.Focus()
			If TypeOf Me.FocusedColumn.ColumnEdit Is NTSRepositoryItemButtonEdit Then
				DirectCast(Me.FocusedColumn.ColumnEdit, NTSRepositoryItemButtonEdit).Me_EditValueChanging(Me.FocusedColumn.ColumnEdit, New DevExpress.XtraEditors.Controls.ChangingEventArgs(" ", " "))
			ElseIf TypeOf Me.FocusedColumn.ColumnEdit Is NTSRepositoryItemMemoEdit Then
				DirectCast(Me.FocusedColumn.ColumnEdit, NTSRepositoryItemMemoEdit).Me_EditValueChanging(Me.FocusedColumn.ColumnEdit, New DevExpress.XtraEditors.Controls.ChangingEventArgs(" ", " "))
			ElseIf TypeOf Me.FocusedColumn.ColumnEdit Is NTSRepositoryItemCheckEdit Then
				DirectCast(Me.FocusedColumn.ColumnEdit, NTSRepositoryItemCheckEdit).Me_EditValueChanging(Me.FocusedColumn.ColumnEdit, New DevExpress.XtraEditors.Controls.ChangingEventArgs(" ", " "))
			ElseIf TypeOf Me.FocusedColumn.ColumnEdit Is NTSRepositoryItemComboBox Then
				DirectCast(Me.FocusedColumn.ColumnEdit, NTSRepositoryItemComboBox).Me_EditValueChanging(Me.FocusedColumn.ColumnEdit, New DevExpress.XtraEditors.Controls.ChangingEventArgs(" ", " "))
			Else
				NTSSendKeys.SendWait(Me.GridControl.Handle, " ")
			End If
		End If
		' The value is set only after that step; the grid control then takes focus again.
		MyBase.SetFocusedValue(value)
		Me.GridControl.Focus()
	End Sub

End Class
