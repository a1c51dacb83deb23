' Applies one localized text rule to a form control and, in restore mode, first stores the
' control's current text in the form-level table dttGctlRestore so it can be put back later. The
' kind of control is chosen by substring match on its runtime type name. Each kind keeps its text
' in its own place: bar item captions, grid column captions, the val column of combo and list data
' tables, tab page text, button image text, or plain Text. Every restore row has the same
' seven-column layout, with "." in the slots a kind does not use.
Imports SOLNONEXLocalizer

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    '----------------------------------------------
    ' x tabella di "appappoggio" x il restore

    ''' <summary>
    ''' Applies one display-text rule (dtrT) to oCtrl. When bPerRestore is True, the current text is
    ''' first saved to dttGctlRestore. When it is False, list-backed controls call RejectChanges and
    ''' strValue is not written. Returns True on success; any failure is rethrown as
    ''' NTSException, so False is never returned.
    ''' </summary>
    Private Function GctlApplicaRegoleText(ByVal dtrT As DataRow, ByVal oCtrl As Object, ByVal bPerRestore As Boolean, ByVal strValue As String) As Boolean
        Dim oGridview As NTSGridView = Nothing
        Dim cboLista As NTSComboBox = Nothing
        Dim dttCbo As DataTable
        Dim i As Integer = 0
        Dim n As Integer
        Dim lstLista As NTSListBox = Nothing

        Try
            ' Branches are matched by substring of the full type name, so their order matters. A
            ' type containing NTSBar that matches none of the three item kinds falls through
            ' unchanged and still returns True.
            If oCtrl.GetType.ToString.IndexOf("NTSBar") > -1 Then
                If oCtrl.GetType.ToString.IndexOf("NTSBarButtonItem") > -1 Then
                    If bPerRestore = True Then
                        ' A restore row holds the type name, the control itself, the grid column,
                        ' the combo item code, the fixed kind "TEXT", the old text and the rule's
                        ' control name.
                        dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", CType(oCtrl, NTSBarButtonItem).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    CType(oCtrl, NTSBarButtonItem).Caption = strValue
                ElseIf oCtrl.GetType.ToString.IndexOf("NTSBarMenuItem") > -1 Then
                    If bPerRestore = True Then
                        dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", CType(oCtrl, NTSBarMenuItem).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    CType(oCtrl, NTSBarMenuItem).Caption = strValue
                ElseIf oCtrl.GetType.ToString.IndexOf("NTSBarSubItem") > -1 Then
                    If bPerRestore = True Then
                        dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", CType(oCtrl, NTSBarSubItem).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    CType(oCtrl, NTSBarSubItem).Caption = strValue
                End If
            ElseIf oCtrl.GetType.ToString.IndexOf("NTSGridView") > -1 Then
                oGridview = CType(oCtrl, NTSGridView)
                ' A combo item of "." means the rule targets the column header. Any other value is
                ' an item code in the column's combo editor list. Columns are looked up by the
                ' lower-cased ui_gridcol.
                If dtrT("ui_comboitem") = "." Then
                    If bPerRestore = True Then
                        dttGctlRestore.Rows.Add(oGridview.GetType.ToString, oCtrl, dtrT("ui_gridcol"), ".", "TEXT", CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower), NTSGridColumn).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower), NTSGridColumn).Caption = strValue
                    CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower), NTSGridColumn).strNomeCampo = strValue
                Else
                    dttCbo = CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower).ColumnEdit, NTSRepositoryItemComboBox).DataSource
                    If bPerRestore = True Then
                        ' Deleted rows are skipped because reading their fields throws. Only the
                        ' first row whose cod equals the item code is renamed; for example, with
                        ' rows coded 1, 2 and 3 and item "2", only the second row's val changes.
                        For i = 0 To dttCbo.Rows.Count - 1
                            If dttCbo.Rows(i).RowState <> DataRowState.Deleted Then
                                If dttCbo.Rows(i).Item("cod").ToString = dtrT("ui_comboitem").ToString Then
                                    dttGctlRestore.Rows.Add(oGridview.GetType.ToString, oCtrl, dtrT("ui_gridcol"), dtrT("ui_comboitem").ToString, "TEXT", dttCbo.Rows(i).Item("val"), dtrT("ui_ctrlname").ToString)
                                    dttCbo.Rows(i).Item("val") = strValue
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        ' Outside restore mode no text is written. RejectChanges rolls back every
                        ' uncommitted edit to the list, including val changes made by earlier
                        ' restore-mode calls, so the earlier item texts return.
                        dttCbo.RejectChanges()
                    End If
                End If
            ElseIf CType(oCtrl, Control).Parent Is Nothing Then
                If bPerRestore = True Then
                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", oCtrl.Text, dtrT("ui_ctrlname").ToString)
                End If
                oCtrl.Text = strValue
            ElseIf oCtrl.GetType.ToString.IndexOf("NTSComboBox") > -1 Then
                ' An item code of "." leaves a standalone combo box untouched in both modes.
                If dtrT("ui_comboitem").ToString <> "." Then
                    dttCbo = CType(oCtrl, NTSComboBox).DataSource
                    If bPerRestore = True Then
                        For i = 0 To dttCbo.Rows.Count - 1
                            If dttCbo.Rows(i).RowState <> DataRowState.Deleted Then
                                If dttCbo.Rows(i).Item("cod").ToString = dtrT("ui_comboitem").ToString Then
                                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", dttCbo.Rows(i).Item("val"), dtrT("ui_ctrlname").ToString)
                                    ' The combo's displayed Text follows the rename only if it
                                    ' currently shows that item. For example, Text "Old" on a row
                                    ' whose val is "Old" becomes "New" at once, while a combo
                                    ' showing another item keeps its text.
                                    Dim bAssegna_ImageTEXT As Boolean = False
                                    If CType(oCtrl, NTSComboBox).Text = dttCbo.Rows(i).Item("val") Then
                                        bAssegna_ImageTEXT = True
                                    End If
                                    dttCbo.Rows(i).Item("val") = strValue
                                    If bAssegna_ImageTEXT = True Then CType(oCtrl, NTSComboBox).Text = strValue
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        dttCbo.RejectChanges()
                    End If
                End If
            ElseIf oCtrl.GetType.ToString.IndexOf("NTSListBox") > -1 Then
                ' List boxes make no "." check. A row is renamed only when its cod equals
                ' ui_comboitem exactly.
                dttCbo = CType(oCtrl, NTSListBox).DataSource
                If bPerRestore = True Then
                    For i = 0 To dttCbo.Rows.Count - 1
                        If dttCbo.Rows(i).RowState <> DataRowState.Deleted Then
                            If dttCbo.Rows(i).Item("cod").ToString = dtrT("ui_comboitem").ToString Then
                                dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", dttCbo.Rows(i).Item("val"), dtrT("ui_ctrlname").ToString)
                                dttCbo.Rows(i).Item("val") = strValue
                                Exit For
                            End If
                        End If
                    Next
                Else
                    dttCbo.RejectChanges()
                End If
            ElseIf oCtrl.GetType.ToString.IndexOf("NTSTabControl") > -1 Then
                If bPerRestore = True Then
                    ' Here ui_comboitem is the key used to index the tab control. It is stored in
                    ' the combo item slot so the same page can be found on restore.
                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", dtrT("ui_comboitem").ToString, "TEXT", CType(oCtrl, NTSTabControl)(dtrT("ui_comboitem").ToString).Text, dtrT("ui_ctrlname").ToString)
                End If
                CType(oCtrl, NTSTabControl)(dtrT("ui_comboitem").ToString).Text = strValue

                If bPerRestore = False Then
                    CType(oCtrl, NTSTabControl)(dtrT("ui_comboitem").ToString).Text = strValue
                End If
            ElseIf oCtrl.GetType.ToString.IndexOf("NTSButton") > -1 Then
                If bPerRestore = True Then
                    ' When ImageText is not blank, ImageText is saved, which matches the property
                    ' written below.
                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", IIf(oCtrl.ImageText.Trim <> "", oCtrl.ImageText, oCtrl.Text), dtrT("ui_ctrlname").ToString)
                End If
                If oCtrl.ImageText.Trim <> "" Then
                    oCtrl.ImageText = strValue
                Else
                    oCtrl.Text = strValue
                End If
            Else
                If bPerRestore = True Then
                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", oCtrl.Text, dtrT("ui_ctrlname").ToString)
                End If
                oCtrl.Text = strValue
                ' After Text is set, check boxes and radio buttons also take the text as
                ' strNomeCampo. Text and ImageText are late-bound on Object, so a control lacking
                ' them fails at run time and lands in the catch block.
                If oCtrl.GetType.ToString.IndexOf("NTSCheckBox") > -1 Then
                    CType(oCtrl, NTSCheckBox).strNomeCampo = strValue
                ElseIf oCtrl.GetType.ToString.IndexOf("NTSRadioButton") > -1 Then
                    CType(oCtrl, NTSRadioButton).strNomeCampo = strValue
                End If
            End If
            Return True
        Catch ex As Exception
            ' The cursor is reset to default before the error is handled.
            Me.Cursor = Cursors.Default
            ' The message lists every column name and value of the rule row, so the failing rule
            ' can be identified.
            Dim StrError As String = "dettaglio errore " & vbCrLf & vbCrLf
            For n = 0 To dtrT.Table.Columns.Count - 1
                StrError += "Colonna: " & dtrT.Table.Columns(n).ColumnName & " - Valore: " & dtrT(dtrT.Table.Columns(n).ToString) & vbCrLf
            Next

            ' The result of GestError is wrapped in an NTSException and thrown, so callers must
            ' handle an exception rather than a False return.
            Throw New NTSException(CLN__STD.GestError(ex, Me, StrError, oApp.InfoError, "", False))
        End Try
    End Function

End Class
