' Partial NTSGridView, a DevExpress GridView, holding its cell-painting, filter, column-width and
' keyboard handlers, plus the expanded-text editor. Me_RowCellStyle colours cells from hidden
' "backcolor_" columns or from the read-only and required colours of the host FRM__CHIL form, and
' toggles each column's zoom button. Me_KeyDown moves focus out of the grid with Tab, PageUp and
' PageDown through NTSSendKeys. It also sends shortcuts to NTSGridColumn members (Zoom, Nuovo,
' Apri), to dialogs and to NTSEsplodiCella, and pages across columns by the pixel page values kept
' on the NTSGrid control. KeyUp and KeyDown share the liListCmb combo list, and the go-to-column
' dialog keeps its last search in strCol.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports BaseEnum

Partial Public Class NTSGridView
    Inherits GridView

#Region "Dichiarazione Variabili"

#End Region

    ''' <summary>
    ''' Runs for every painted cell. A cell colour comes first from a "backcolor_&lt;field&gt;"
    ''' column, then from a row-wide "backcolor_row" column, and otherwise from the column's
    ''' read-only or required state.
    ''' </summary>
    Private Sub Me_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        ' With strNomeCampo empty the handler does nothing. The early exits avoid reading colours
        ' from a form that is missing or being torn down, since later casts need the FRM__CHIL
        ' form.
        If Not strNomeCampo = "" Then
            If e.Column.View.GridControl.FindForm Is Nothing Then Exit Sub
            If e.Column.View.GridControl.FindForm.Disposing Then Exit Sub

            ' A colour column only counts when it exists in the view and its value is neither -1
            ' nor empty. The stored integer is read as a packed ARGB value.
            If Not Me.Columns("backcolor_" & e.Column.FieldName) Is Nothing AndAlso NTSCInt(GetRowCellValue(e.RowHandle, "backcolor_" & e.Column.FieldName)) <> -1 _
                 AndAlso NTSCStr(GetRowCellValue(e.RowHandle, "backcolor_" & e.Column.FieldName)) <> "" Then
                e.Appearance.BackColor = Color.FromArgb(NTSCInt(GetRowCellValue(e.RowHandle, "backcolor_" & e.Column.FieldName)))
                e.Appearance.BackColor2 = e.Appearance.BackColor
                ' Light backgrounds force black text. A channel must be above 200 and the R+G+B
                ' sum above 400. For example, 250,250,0 gives a sum of 500, so the text turns
                ' black. For 210,100,80 the sum is 390, so the foreground is left alone.
                If (e.Appearance.BackColor.R > 200 OrElse e.Appearance.BackColor.G > 200 OrElse e.Appearance.BackColor.B > 200) _
                     AndAlso NTSCInt(e.Appearance.BackColor.R) + NTSCInt(e.Appearance.BackColor.G) + NTSCInt(e.Appearance.BackColor.B) > 400 Then
                    e.Appearance.Options.UseForeColor = True
                    e.Appearance.ForeColor = Color.Black
                End If
            ElseIf Not Me.Columns("backcolor_row") Is Nothing AndAlso NTSCInt(GetRowCellValue(e.RowHandle, "backcolor_row")) <> -1 _
                 AndAlso NTSCStr(GetRowCellValue(e.RowHandle, "backcolor_row")) <> "" Then
                e.Appearance.BackColor = Color.FromArgb(NTSCInt(GetRowCellValue(e.RowHandle, "backcolor_row")))
                e.Appearance.BackColor2 = e.Appearance.BackColor
                If (e.Appearance.BackColor.R > 200 OrElse e.Appearance.BackColor.G > 200 OrElse e.Appearance.BackColor.B > 200) _
                     AndAlso NTSCInt(e.Appearance.BackColor.R) + NTSCInt(e.Appearance.BackColor.G) + NTSCInt(e.Appearance.BackColor.B) > 400 Then
                    e.Appearance.Options.UseForeColor = True
                    e.Appearance.ForeColor = Color.Black
                End If
            Else
                ' These branches change the column-level AppearanceCell, not just this cell's
                ' appearance, so the colour applies to every cell of the column on later paints.
                ' They also keep AllowEdit in step with ReadOnly.
                If e.Column.ReadOnly Then
                    If e.Column.OptionsColumn.AllowEdit Then e.Column.OptionsColumn.AllowEdit = False
                    ' The read-only colour is skipped when any format condition applies to whole
                    ' rows or to this column, so the condition's styling is not overwritten.
                    ' OrElse avoids touching oCond.Column for row-wide conditions.
                    If Me.FormatConditions.Count > 0 Then
                        Dim bTrovato As Boolean = False
                        For Each oCond As DevExpress.XtraGrid.StyleFormatCondition In Me.FormatConditions
                            If oCond.ApplyToRow OrElse oCond.Column.Name = e.Column.Name Then
                                bTrovato = True
                                Exit For
                            End If
                        Next
                        ' The form must be an FRM__CHIL, or the cast throws.
                        If Not bTrovato Then e.Column.AppearanceCell.BackColor = CType(e.Column.View.GridControl.FindForm, FRM__CHIL).rgbReadOnly
                    Else
                        e.Column.AppearanceCell.BackColor = CType(e.Column.View.GridControl.FindForm, FRM__CHIL).rgbReadOnly
                    End If
                Else
                    If Not e.Column.OptionsColumn.AllowEdit Then e.Column.OptionsColumn.AllowEdit = True
                    ' The check is a case-insensitive match on the type name containing "NTSGRID".
                    ' Required columns get the form's rgbRichiesto colour. Other editable columns
                    ' get BackColor reset to their BackColor2.
                    If e.Column.GetType.ToString.ToUpper.IndexOf("NTSGRID") > -1 Then
                        If CType(e.Column, NTSGridColumn).bRichiesto Then
                            e.Column.AppearanceCell.BackColor = CType(e.Column.View.GridControl.FindForm, FRM__CHIL).rgbRichiesto
                        Else
                            e.Column.AppearanceCell.BackColor = e.Column.AppearanceCell.BackColor2
                        End If
                    End If
                End If
            End If

            ' Even-row shading is turned on only when the WindowsXP style is active while
            ' UseWindowsXPTheme is off.
            If Not Me.GridControl.LookAndFeel.UseWindowsXPTheme AndAlso Me.GridControl.LookAndFeel.ActiveStyle = DevExpress.LookAndFeel.ActiveLookAndFeelStyle.WindowsXP Then
                OptionsView.EnableAppearanceEvenRow = True
            Else
                OptionsView.EnableAppearanceEvenRow = False
            End If

            If e.Column.GetType.ToString.ToUpper.IndexOf("NTSGRID") > -1 Then
                Dim oCol As NTSGridColumn = CType(e.Column, NTSGridColumn)
                If Not oCol.NTSRepositoryItemText Is Nothing Then
                    If oCol.NTSRepositoryItemText.Buttons.Count > 0 Then
                        ' The first editor button is the zoom button. It is shown for columns with
                        ' a zoom program, forced zoom, or date-only ("D"/"D") type, and only when
                        ' the form's strVisButtonZoom is "-1" or "1". Otherwise it is hidden,
                        ' except on "M" columns.
                        If oCol.strPrgZoom <> "" OrElse oCol.NTSForzaVisZoom OrElse (oCol.NTSTipoColonna = "D" AndAlso oCol.NTSTipoColonnaDateTime = "D") Then
                            If CType(Me.GridControl.FindForm, FRM__CHIL).strVisButtonZoom = "-1" OrElse CType(Me.GridControl.FindForm, FRM__CHIL).strVisButtonZoom = "1" Then oCol.NTSRepositoryItemText.Buttons(0).Visible = True
                        Else
                            If Not oCol.NTSTipoColonna = "M" Then oCol.NTSRepositoryItemText.Buttons(0).Visible = False
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a filter change, focus goes to NESSUNA_RIGA and then to row 0, so the assignment of
    ''' row 0 is a real focus change even when row 0 was already focused. Errors go to GestError
    ''' with oApp's error info and log file.
    ''' </summary>
    Private Sub Me_ColumnFilterChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Me.DataSource Is Nothing Then Exit Sub

            Me.FocusedRowHandle = NESSUNA_RIGA
            Me.FocusedRowHandle = 0
        Catch ex As Exception
            Dim strErr As String
            strErr = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try

    End Sub

    ''' <summary>
    ''' Marks the column as resized by the user. The empty Catch makes columns that are not
    ''' NTSGridColumn a silent no-op.
    ''' </summary>
    Private Sub NTSGridView_ColumnWidthChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.ColumnEventArgs)
        Try
            CType(e.Column, NTSGridColumn).bSizeWidthChanged = True
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub Me_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Plain Left/Right on an editable combo column ("B") opens its editor. This needs the grid
        ' enabled, the liListCmb list hidden and NTSComboValueOk set. Or is not short-circuiting,
        ' so both key tests are always evaluated.
        If e.KeyValue = Keys.Right Or e.KeyValue = Keys.Left Then
            If Not e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
                If Not liListCmb Is Nothing AndAlso CType(FocusedColumn, NTSGridColumn).NTSTipoColonna = "B" AndAlso FocusedColumn.ReadOnly = False AndAlso liListCmb.Visible = False _
                     AndAlso Enabled = True AndAlso Not CType(FocusedColumn, NTSGridColumn).NTSComboValueOk = "" Then
                    ShowEditor()
                End If
            End If
        End If
    End Sub

    Protected Friend Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If (Not Me.FocusedColumn Is Nothing) Then
            If Me.FocusedColumn.ReadOnly Then
                ' On read-only columns, Ctrl+C copies the displayed text of the focused cell and
                ' stops all further key handling. If SetText fails, for instance on an empty
                ' string, the exception is swallowed and the clipboard stays cleared.
                If e.Control AndAlso Not e.Alt AndAlso Not e.Shift AndAlso e.KeyCode = Keys.C Then
                    e.Handled = True
                    System.Windows.Forms.Clipboard.Clear()
                    Try
                        System.Windows.Forms.Clipboard.SetText(Me.GetFocusedDisplayText())
                    Catch cp As System.Exception
                    End Try
                    Exit Sub
                End If
            End If
        End If

        ' This is an exact type-name match, so subclasses of NTSGridColumn and other column types
        ' skip all the handling below.
        If FocusedColumn Is Nothing OrElse FocusedColumn.GetType.ToString = "SytaVan.NTSGridColumn" Then
            If e.KeyCode = Keys.Tab AndAlso Not e.Control AndAlso Not e.Alt Then
                e.Handled = True
                If Not e.Shift Then
                    'uscito con il tab arriva fino all'ultimo campo (salva e ritorna al primo controllo)
                    NTSSendKeys.Send(Me.GridControl.Handle, "^{TAB}")
                Else
                    ' Shift+Tab walks backwards through the form's tab order from the grid. The
                    ' loop stops at the first control that really takes focus, skipping those that
                    ' refuse it, and stops when no earlier control is returned.
                    Dim ctrl As Control
                    Dim ctrlSuccessor As Control = Me.GridControl
                    Do
                        ctrl = Nothing
                        ctrl = CType(Me.GridControl.FindForm, FRM__CHIL).NTSFindNextControlTabindex(ctrlSuccessor, True)
                        If Not ctrl Is Nothing Then
                            ctrl.Focus()
                            'appena riesco escono prima
                            If ctrl.ContainsFocus Then Exit Do
                            ctrlSuccessor = ctrl
                        Else
                            Exit Do
                        End If
                    Loop While Not ctrl Is Nothing
                End If
            Else
                ' PageUp on the first row, or on the new row when it is the only row, sends
                ' Shift+Tab to leave the grid backwards. The key is not marked handled.
                If e.KeyCode = Keys.PageUp Then
                    If (Me.FocusedRowHandle = 0) Then
                        NTSSendKeys.Send(Me.GridControl.Handle, "+{TAB}")
                    ElseIf Me.FocusedRowHandle = NUOVA_RIGA And Me.RowCount = 1 Then
                        NTSSendKeys.Send(Me.GridControl.Handle, "+{TAB}")
                    End If
                End If

                ' PageDown leaves the grid forwards unless the focused row is between 0 and
                ' RowCount-3. With 10 rows, row 7 stays in the grid, while row 8 or a negative
                ' handle such as the new row sends Tab.
                If e.KeyCode = Keys.PageDown AndAlso Not (Me.FocusedRowHandle <= Me.RowCount - 3 AndAlso Me.FocusedRowHandle >= 0) Then
                    NTSSendKeys.Send(Me.GridControl.Handle, "{TAB}")
                End If

                If (Not Me.FocusedColumn Is Nothing) Then
                    ' Every key that reaches this point flags the focused column through bKeydown.
                    CType(Me.FocusedColumn, NTSGridColumn).bKeydown = True


                    ' F5 runs Zoom only for an editable column with a zoom program while the view
                    ' is focused and enabled. The key is always marked handled and focus is
                    ' returned to the grid control.
                    If e.KeyValue = Keys.F5 AndAlso Not e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
                        If Not CType(Me.FocusedColumn, NTSGridColumn).strPrgZoom = "" AndAlso FocusedColumn.ReadOnly = False AndAlso Me.Focused AndAlso Enabled Then CType(Me.FocusedColumn, NTSGridColumn).Zoom()
                        e.Handled = True
                        Me.GridControl.Focus()
                    End If

                    ' The Alt block below requires Ctrl up, so Ctrl+Alt with
                    ' this key only toggles the panel.
                    If e.Alt And e.Control And e.KeyValue = Keys.Oem5 Then
                        VisHidePnDX()
                    End If

                    ' Alt without Ctrl: Alt+F1 is marked handled only when NTSEsplodiCella
                    ' accepted the column. Alt+Oem5 calls AbilidaDisabilitaSortFilter(False).
                    ' Alt+F2 and Alt+F3 call Nuovo and Apri, and do nothing when oApp is Nothing
                    ' or DisableAltF2AltF3 is set.
                    If e.Alt AndAlso Not e.Control Then
                        If e.KeyValue = Keys.F1 Then
                            If NTSEsplodiCella() Then
                                e.Handled = True
                            End If
                        End If

                        If e.KeyValue = Keys.Oem5 Then
                            AbilidaDisabilitaSortFilter(False)
                        End If

                        ' Nuovo additionally requires an editable column. Apri below works on
                        ' read-only columns too.
                        If e.KeyValue = Keys.F2 AndAlso Not Me.FocusedColumn.ReadOnly Then
                            If Not oApp Is Nothing Then
                                If Not oApp.DisableAltF2AltF3 Then
                                    CType(Me.FocusedColumn, NTSGridColumn).Nuovo()
                                    e.Handled = True
                                End If
                            End If
                        End If

                        If e.KeyValue = Keys.F3 Then
                            If Not oApp Is Nothing Then
                                If Not oApp.DisableAltF2AltF3 Then
                                    CType(Me.FocusedColumn, NTSGridColumn).Apri()
                                    e.Handled = True
                                End If
                            End If
                        End If
                    End If

                    ' With Ctrl and without Shift, Ctrl+Alt+F opens the find panel as
                    ' VisualizzaFind(True) and Ctrl+F as VisualizzaFind(False).
                    If e.Control AndAlso Not e.Shift Then
                        If e.Alt AndAlso e.KeyValue = Keys.F Then
                            VisualizzaFind(True)
                            e.Handled = True
                        End If

                        If Not e.Alt AndAlso e.KeyValue = Keys.F Then
                            VisualizzaFind(False)
                            e.Handled = True
                        End If

                        If Not e.Alt AndAlso e.KeyValue = Keys.Oem5 Then

                            ' Ctrl+Oem5 opens the modal go-to-column dialog between the GoToColumn
                            ' before and after events. The dialog is seeded with strCol, and its
                            ' trimmed text is stored back so the next opening shows the last
                            ' search.
                            RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("GoToColumn", ""))
                            e.Handled = True

                            Dim oForm As frmGoColumn
                            oForm = New frmGoColumn
                            oForm.Init(oMenu, Nothing, "", Nothing)
                            oForm.grvGrid = Me
                            oForm.edFind.Text = strCol.Trim
                            oForm.ShowDialog()
                            strCol = oForm.edFind.Text.Trim
                            oForm.Dispose()
                            oForm = Nothing

                            Me.GridControl.Focus()

                            RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("GoToColumn", ""))
                        End If
                    End If

                    ' Enter is turned into a move to the right. An active non-memo editor first
                    ' selects all its text. In a MemoEdit, plain Enter calls NTSMoveNextColunn,
                    ' while Ctrl+Enter is marked handled without moving.
                    If e.KeyCode = Keys.Enter Then
                        'controllo se sono in editing
                        If Not Me.ActiveEditor Is Nothing Then
                            'sono in editing
                            If Not Me.ActiveEditor.GetType.ToString = "DevExpress.XtraEditors.MemoEdit" Then
                                If Me.ActiveEditor.IsEditorActive Then Me.ActiveEditor.SelectAll()
                                NTSSendKeys.Send(Me.GridControl.Handle, "{RIGHT}")
                                e.Handled = True
                            Else
                                If Not e.Control Then NTSMoveNextColunn()
                                e.Handled = True
                            End If
                        Else
                            NTSSendKeys.Send(Me.GridControl.Handle, "{RIGHT}")
                            e.Handled = True
                        End If
                    End If

                    ' KeyData equality means only unmodified Up/Down count. While the combo list
                    ' is visible on an editable "B" column, they move the list selection, clamped
                    ' to its first and last item.
                    If e.KeyData = Keys.Up OrElse e.KeyData = Keys.Down Then
                        If CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "B" AndAlso FocusedColumn.ReadOnly = False AndAlso liListCmb.Visible Then
                            e.Handled = True
                            If e.KeyData = Keys.Down Then
                                If liListCmb.SelectedIndex < liListCmb.Items.Count - 1 Then
                                    liListCmb.SelectedIndex += 1
                                End If
                            End If
                            If e.KeyData = Keys.Up Then
                                If liListCmb.SelectedIndex > 0 Then
                                    liListCmb.SelectedIndex -= 1
                                End If
                            End If
                        End If
                    End If

                    ' Escape is always swallowed here.
                    If e.KeyCode = Keys.Escape Then
                        e.Handled = True
                    End If

                    If e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
                        If e.KeyValue = Keys.Right Then
                            e.Handled = True
                            '*** GESTIONE PAGINA AVANTI ***

                            Dim nInizioPagina As Integer = 0
                            Dim nFinePagina As Integer = 0

                            Dim nBase As Integer = 0
                            Dim i As Integer = 0

                            Dim oColonnaProxFocus As NTSGridColumn = Nothing

                            'x in fase di design e' ovviamente vuota il grid view
                            With CType(Me.GridControl, NTSGrid)
                                'visual pagecorr esteso anche prima pagina
                                nFinePagina = (.nPageSize * (.nPagecorr + 1))
                                nInizioPagina = (.nPageSize * (.nPagecorr))
                                If .nPagecorr = .nPageTot Then Exit Sub
                            End With

                            ' Column widths are summed. The column after the first one whose right
                            ' edge passes the page start is the target. The column whose right
                            ' edge passes the page end is focused first, which brings that part of
                            ' the grid into view. Example: page size 500, page 1, four columns of
                            ' 300. The target is column 2, column 3 is focused first, and focus
                            ' ends on column 2.
                            For i = 0 To Me.VisibleColumns.Count - 1
                                nBase += Me.VisibleColumns(i).Width
                                If nBase > nInizioPagina And oColonnaProxFocus Is Nothing Then oColonnaProxFocus = CType(Me.VisibleColumns(Math.Min(i + 1, Me.VisibleColumns.Count - 1)), NTSGridColumn)
                                If nBase > nFinePagina Then
                                    Me.FocusedColumn = Me.VisibleColumns(i)
                                    Exit For
                                End If
                            Next i

                            If Not oColonnaProxFocus Is Nothing Then
                                ' When the loop ends without Exit For, i equals Count, so the last
                                ' column is focused before the target.
                                If i = Me.VisibleColumns.Count Then Me.FocusedColumn = Me.VisibleColumns(i - 1)

                                'visual pagecorr esteso anche prima pagina
                                Me.FocusedColumn = oColonnaProxFocus
                            End If
                        End If


                        If e.KeyValue = Keys.Left Then
                            e.Handled = True

                            '*** GESTIONE PAGINA INDIETRO ***

                            Dim nInizioPagina As Integer = 0
                            Dim nFinePagina As Integer = 0

                            Dim nBase As Integer = 0

                            Dim oColonnaProxFocus As NTSGridColumn = Nothing

                            'x in fase di design e' ovviamente vuota il grid view
                            With CType(Me.GridControl, NTSGrid)
                                nInizioPagina = (.nPageSize * (.nPagecorr - 1))
                                nFinePagina = (.nPageSize * (.nPagecorr - 2))
                                'visual pagecorr esteso anche prima pagina
                            End With

                            ' The first column passing the lower bound is the target: column 0
                            ' itself, or else the next column. At the column passing the start,
                            ' the target becomes the next column unless that one is already
                            ' focused. Example: size 500, page 2, columns of 300. Column 0 is the
                            ' target, then the scan stops at column 1. Focus moves to column 2, or
                            ' stays on column 0 if column 2 was focused.
                            For i As Integer = 0 To Me.VisibleColumns.Count - 1
                                nBase += Me.VisibleColumns(i).Width
                                If nBase > nFinePagina And oColonnaProxFocus Is Nothing Then
                                    If i = 0 Then
                                        oColonnaProxFocus = CType(Me.VisibleColumns(i), NTSGridColumn)
                                    Else
                                        oColonnaProxFocus = CType(Me.VisibleColumns(Math.Min(i + 1, Me.VisibleColumns.Count - 1)), NTSGridColumn)
                                    End If
                                End If
                                If nBase > nInizioPagina Then
                                    If Me.FocusedColumn.Name = Me.VisibleColumns(Math.Min(i + 1, Me.VisibleColumns.Count - 1)).Name Then
                                        'se ho la colonna 
                                    Else
                                        oColonnaProxFocus = CType(Me.VisibleColumns(Math.Min(i + 1, Me.VisibleColumns.Count - 1)), NTSGridColumn)
                                    End If
                                    Exit For
                                End If
                            Next i

                            If Not oColonnaProxFocus Is Nothing Then
                                Me.FocusedColumn = oColonnaProxFocus
                            End If
                        End If
                    End If

                End If

            End If
        End If
    End Sub

#Region "Esplodi Cella"
    ''' <summary>
    ''' For string ("S") or memo ("M") columns, opens the form's NTSBigBox on the focused cell and
    ''' writes the result back, returning True. Other types return False. The edited value is used
    ''' when an edit is pending, otherwise the stored value. The after-event in Finally always pairs
    ''' with the before-event, even on errors.
    ''' </summary>
    Public Function NTSEsplodiCella() As Boolean
        Dim strValOrg As String = ""
        Dim bReadOnly As Boolean = False

        Try
            RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("ShowStringField", ""))
            With CType(FocusedColumn, NTSGridColumn)
                If .NTSTipoColonna = "S" Or .NTSTipoColonna = "M" Then
                    If Me.EditingValueModified Then
                        strValOrg = NTSCStr(Me.EditingValue)
                    Else
                        strValOrg = NTSCStr(FocusedValue)
                    End If

                    bReadOnly = Me.FocusedColumn.ReadOnly
                    ' The box is read-only when the column is read-only or the view is disabled.
                    ' nMaxLen and bAllowNull pass the column's limits to the box.
                    If Not Me.Enabled Then bReadOnly = True

                    Dim strValEd As String
                    strValEd = CType(Me.GridControl.FindForm, FRM__CHIL).NTSBigBox(strValOrg, Me.FocusedColumn.Caption, .nMaxLen, .bAllowNull, bReadOnly, False)

                    ' String columns are single-line, so any line breaks typed in the box become
                    ' spaces.
                    If .NTSTipoColonna = "S" Then strValEd = strValEd.Replace(vbCrLf, " ")

                    If Me.FocusedRowHandle = NUOVA_RIGA Then
                        'ho aggiunto uno spazio per non far si che un utente ritenga vuoto il campo dopo aver accodato dopo la testa 
                        NTSSendKeys.SendWait(Me.GridControl.Handle, " ")
                    End If

                    Me.SetFocusedValue(strValEd)

                    NTSEsplodiCella = True
                Else
                    NTSEsplodiCella = False
                End If
            End With
        Catch ex As Exception
            ' An error is reported to the user and the method returns False.
            oApp.MsgBoxErr(oApp.Tr(Me, 127918898390156250, "Errore in NTSEsplodiCella: |" + ex.Message + "|"))
            NTSEsplodiCella = False
        Finally
            RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("ShowStringField", ""))
        End Try

    End Function
#End Region

End Class
