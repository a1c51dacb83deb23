Imports SOLNONEXLocalizer

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    '----------------------------------------------
    ' x tabella di "appappoggio" x il restore

    ''' <summary>
    ''' Applies one display-text rule (dtrT) to oCtrl. When bPerRestore is True, the current text is
    ''' first saved to dttGctlRestore. When it is False, list-backed controls call RejectChanges and
    ''' strValue is not written. Returns True on success; any failure is rethrown as
    ''' SOLNONEXException, so False is never returned.
    ''' </summary>
    Private Function GctlApplicaRegoleText(ByVal dtrT As DataRow, ByVal oCtrl As Object, ByVal bPerRestore As Boolean, ByVal strValue As String) As Boolean
        Dim oGridview As SOLNONEXGridView = Nothing
        Dim cboLista As SOLNONEXComboBox = Nothing
        Dim dttCbo As DataTable
        Dim i As Integer = 0
        Dim n As Integer
        Dim lstLista As SOLNONEXListBox = Nothing

        Try
            ' Control kinds are matched by type-name substring. Bar items and grid views are not
            ' Controls, so these checks must stay ahead of the Control cast below or that cast
            ' would throw.
            If oCtrl.GetType.ToString.IndexOf("SOLNONEXBar") > -1 Then
                If oCtrl.GetType.ToString.IndexOf("SOLNONEXBarButtonItem") > -1 Then
                    If bPerRestore = True Then
                        ' Restore row layout: type name, object, grid column, combo item,
                        ' property, original text, control name. "." marks a field that does not
                        ' apply.
                        dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", CType(oCtrl, SOLNONEXBarButtonItem).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    CType(oCtrl, SOLNONEXBarButtonItem).Caption = strValue
                ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXBarMenuItem") > -1 Then
                    If bPerRestore = True Then
                        dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", CType(oCtrl, SOLNONEXBarMenuItem).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    CType(oCtrl, SOLNONEXBarMenuItem).Caption = strValue
                ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXBarSubItem") > -1 Then
                    If bPerRestore = True Then
                        dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", CType(oCtrl, SOLNONEXBarSubItem).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    CType(oCtrl, SOLNONEXBarSubItem).Caption = strValue
                End If
            ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXGridView") > -1 Then
                oGridview = CType(oCtrl, SOLNONEXGridView)
                ' "." means the rule renames the column itself. Any other value is the "cod" of an
                ' entry in the column's combo editor list.
                If dtrT("ui_comboitem") = "." Then
                    If bPerRestore = True Then
                        dttGctlRestore.Rows.Add(oGridview.GetType.ToString, oCtrl, dtrT("ui_gridcol"), ".", "TEXT", CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower), SOLNONEXGridColumn).Caption, dtrT("ui_ctrlname").ToString)
                    End If
                    ' The column is looked up by the lowercased ui_gridcol. If no column matches,
                    ' the cast yields Nothing and the exception handler reports the rule.
                    CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower), SOLNONEXGridColumn).Caption = strValue
                    CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower), SOLNONEXGridColumn).strNomeCampo = strValue
                Else
                    dttCbo = CType(oGridview.Columns(dtrT("ui_gridcol").ToString.ToLower).ColumnEdit, SOLNONEXRepositoryItemComboBox).DataSource
                    If bPerRestore = True Then
                        For i = 0 To dttCbo.Rows.Count - 1
                            ' Fields of deleted DataRows cannot be read, so those rows are
                            ' skipped.
                            If dttCbo.Rows(i).RowState <> DataRowState.Deleted Then
                                If dttCbo.Rows(i).Item("cod").ToString = dtrT("ui_comboitem").ToString Then
                                    dttGctlRestore.Rows.Add(oGridview.GetType.ToString, oCtrl, dtrT("ui_gridcol"), dtrT("ui_comboitem").ToString, "TEXT", dttCbo.Rows(i).Item("val"), dtrT("ui_ctrlname").ToString)
                                    dttCbo.Rows(i).Item("val") = strValue
                                    ' Only the first row with a matching "cod" is changed.
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        ' This rolls back every uncommitted change in the list, not just this
                        ' rule's edit. It reverts correctly only if AcceptChanges has not run
                        ' since the texts were applied.
                        dttCbo.RejectChanges()
                    End If
                End If
            ElseIf CType(oCtrl, Control).Parent Is Nothing Then
                If bPerRestore = True Then
                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", oCtrl.Text, dtrT("ui_ctrlname").ToString)
                End If
                oCtrl.Text = strValue
            ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXComboBox") > -1 Then
                If dtrT("ui_comboitem").ToString <> "." Then
                    dttCbo = CType(oCtrl, SOLNONEXComboBox).DataSource
                    If bPerRestore = True Then
                        For i = 0 To dttCbo.Rows.Count - 1
                            If dttCbo.Rows(i).RowState <> DataRowState.Deleted Then
                                If dttCbo.Rows(i).Item("cod").ToString = dtrT("ui_comboitem").ToString Then
                                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", dttCbo.Rows(i).Item("val"), dtrT("ui_ctrlname").ToString)
                                    Dim bAssegna_ImageTEXT As Boolean = False
                                    ' If the combo is showing the old caption, its Text is updated
                                    ' too so the display stays in step with the list.
                                    If CType(oCtrl, SOLNONEXComboBox).Text = dttCbo.Rows(i).Item("val") Then
                                        bAssegna_ImageTEXT = True
                                    End If
                                    dttCbo.Rows(i).Item("val") = strValue
                                    If bAssegna_ImageTEXT = True Then CType(oCtrl, SOLNONEXComboBox).Text = strValue
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        dttCbo.RejectChanges()
                    End If
                End If
            ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXListBox") > -1 Then
                dttCbo = CType(oCtrl, SOLNONEXListBox).DataSource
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
            ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXTabControl") > -1 Then
                If bPerRestore = True Then
                    ' For tabs, ui_comboitem names the tab page.
                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", dtrT("ui_comboitem").ToString, "TEXT", CType(oCtrl, SOLNONEXTabControl)(dtrT("ui_comboitem").ToString).Text, dtrT("ui_ctrlname").ToString)
                End If
                CType(oCtrl, SOLNONEXTabControl)(dtrT("ui_comboitem").ToString).Text = strValue

                If bPerRestore = False Then
                    CType(oCtrl, SOLNONEXTabControl)(dtrT("ui_comboitem").ToString).Text = strValue
                End If
            ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXButton") > -1 Then
                If bPerRestore = True Then
                    ' When Text is blank, ImageText is saved, which matches the property written
                    ' below.
                    dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", "TEXT", IIf(oCtrl.Text.trim = "", oCtrl.ImageText, oCtrl.Text), dtrT("ui_ctrlname").ToString)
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
                If oCtrl.GetType.ToString.IndexOf("SOLNONEXCheckBox") > -1 Then
                    CType(oCtrl, SOLNONEXCheckBox).strNomeCampo = strValue
                ElseIf oCtrl.GetType.ToString.IndexOf("SOLNONEXRadioButton") > -1 Then
                    CType(oCtrl, SOLNONEXRadioButton).strNomeCampo = strValue
                End If
            End If
            Return True
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Dim StrError As String = "dettaglio errore " & vbCrLf & vbCrLf
            ' Every column of the rule row is added to the error detail.
            For n = 0 To dtrT.Table.Columns.Count - 1
                StrError += "Colonna: " & dtrT.Table.Columns(n).ColumnName & " - Valore: " & dtrT(dtrT.Table.Columns(n).ToString) & vbCrLf
            Next

            Throw New SOLNONEXException(CLN__STD.GestError(ex, Me, StrError, oApp.InfoError, "", False))
        End Try
    End Function

End Class
