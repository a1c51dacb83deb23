' A DevExpress memo-edit repository item bound to one grid column, held in ColParent, that passes
' its key, click, mouse-move and right-click events on to the owning grid view or grid control.
' While typing it enforces the column's nMaxLen. Typing on the new-item row becomes a real added
' row. NTSValidating is not wired here and must be called from outside with the editor as sender.
' It truncates to nMaxLen, starts a zoom when the text ends with a comma, rejects empty values
' through CheckStr, and then runs the form script for the column.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports BaseFunz.Commons

Imports NTSRepositoryItemTextEdit = DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
Imports NTSFlowLayoutPanel = System.Windows.Forms.FlowLayoutPanel
Imports NTSColumn = DevExpress.XtraGrid.Columns.GridColumn
Imports NTSGridColumnStyleCollection = System.Windows.Forms.GridColumnStylesCollection
Imports NTSDataViewRowState = System.Data.DataViewRowState
Imports NTSFormStartPosition = System.Windows.Forms.FormStartPosition
Imports NTSKeys = System.Windows.Forms.Keys
Imports NTSGridColumnStyle = System.Windows.Forms.DataGridColumnStyle
Imports NTSFlowDirection = System.Windows.Forms.FlowDirection

<CLSCompliant(False)> Public Class NTSRepositoryItemMemoEdit
    Inherits DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit


    ''' <summary>
    ''' Owning column through which every handler reaches the view and grid; set in the constructor
    ''' and cleared on Disposed.
    ''' </summary>
    Public ColParent As NTSGridColumn

    Public Sub New(ByVal Parent As NTSGridColumn)

        ColParent = Nothing

        ColParent = Parent

        ' Handlers are attached to the repository item, so they fire for each editor the grid
        ' creates from it for this column.
        AddHandler KeyDown, AddressOf Me_KeyDown
        AddHandler KeyPress, AddressOf Me_KeyPress
        AddHandler EditValueChanging, AddressOf Me_EditValueChanging
        AddHandler Click, AddressOf Me_Click
        AddHandler MouseDown, AddressOf Me_MouseDown

    End Sub

    ''' <summary>
    ''' Forwards to the view's own KeyDown logic with the view as sender, so column navigation
    ''' behaves the same inside the editor.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        '*** 19/03/2013 Gestione sullo spostamento tra le colonne qualora non sia in editazione
        CType(ColParent.View, NTSGridView).Me_KeyDown(ColParent.View, e)
    End Sub

    Private Sub Me_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Enter (13) is marked handled so the memo does not receive the character.
        If Asc(e.KeyChar) = 13 Then
            e.Handled = True
        End If
        ' Blocks any key but Backspace (8) once the kept length reaches the limit; the kept length
        ' is the editing value's length minus the selected part. With nMaxLen 10 and 10
        ' characters, 3 of them selected, 7 < 10 lets typing replace the selection. nMaxLen 0
        ' means no limit.
        If ColParent.nMaxLen <> 0 AndAlso
           ColParent.View.EditingValue IsNot Nothing AndAlso
           ColParent.View.EditingValue.ToString.Length - CType(sender, DevExpress.XtraEditors.MemoEdit).SelectionLength >= ColParent.nMaxLen AndAlso
           Asc(e.KeyChar) <> 8 Then
            e.Handled = True
        End If
    End Sub

    Private Sub Me_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            If ColParent Is Nothing OrElse CType(ColParent.View, NTSGridView).NTSMenuContext Is Nothing Then Exit Sub
            ' Lets pending window messages run before the view's context menu opens.
            System.Windows.Forms.Application.DoEvents()
            CType(ColParent.View, NTSGridView).NTSShowContextMenu()
        End If
    End Sub

    Public Sub Me_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(ColParent.View, NTSGridView).Me_Click(ColParent.View, e)
    End Sub

    Public Sub Me_EditValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs)

        ' A negative handle means a non-data row such as the new-item row; if the view shows no
        ' new-item row, the change goes through unchanged.
        If ColParent.View.FocusedRowHandle < 0 Then
            If CType(ColParent.View, NTSGridView).OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None Then Exit Sub

            ' The change on the placeholder row is cancelled; the typed value is put into the
            ' editor of the real row added below.
            e.Cancel = True

            ColParent.View.CloseEditor()
            ColParent.View.AddNewRow()
            ColParent.View.UpdateCurrentRow()
            ' Focuses the last list-source row, which is the one just added.
            ColParent.View.FocusedRowHandle = ColParent.View.GetRowHandle(ColParent.View.DataController.ListSourceRowCount - 1)

            'associa il repositoryItem presente in gridControl (se non tolgo lo riassociandolo va a null)
            ColParent.ColumnEdit = Nothing
            ColParent.ColumnEdit = Me

            CType(ColParent.View, DevExpress.XtraGrid.Views.Base.BaseView).ShowEditorByMouse()

            If Not ColParent.View.ActiveEditor Is Nothing Then
                CType(ColParent.View.ActiveEditor, DevExpress.XtraEditors.TextEdit).Text = e.NewValue
                ' Caret moved to the end so further typing appends to the carried-over value.
                CType(ColParent.View.ActiveEditor, DevExpress.XtraEditors.TextEdit).SelectionStart = CType(ColParent.View.ActiveEditor, DevExpress.XtraEditors.TextEdit).Text.Length
            End If
            CType(ColParent.View, NTSGridView).Me_NewRow()
        End If

    End Sub

    Public Sub NTSValidating(ByVal sender As System.Object)
        ' Validation runs only on data rows, and the view is told first which cell is being
        ' edited.
        If ColParent.View.FocusedRowHandle < 0 Then Exit Sub
        CType(ColParent.View, NTSGridView).NTSCurrentCellEdit(ColParent.View.FocusedRowHandle, ColParent.FieldName)

        Dim strPassZoom As String = ""

        ' Hard truncation to the limit, e.g. 12 characters with nMaxLen 10 keep the first 10.
        If ColParent.nMaxLen <> 0 Then
            If CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Length > ColParent.nMaxLen Then
                CType(sender, DevExpress.XtraEditors.MemoEdit).Text = CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Substring(0, ColParent.nMaxLen)
            End If
        End If

        If CType(sender, DevExpress.XtraEditors.MemoEdit).Text IsNot Nothing Then
            If CType(sender, DevExpress.XtraEditors.MemoEdit).Text <> "" Then
                If CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Length > 0 Then
                    ' A trailing comma with a zoom program set starts a zoom: for "ABC," the view
                    ' gets strTextZoom "ABC" and bRunZoom, and F5 is sent to the grid control.
                    ' Errors from sending are ignored. The text is then cleared and the method
                    ' exits, skipping the empty check and the script.
                    If CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Substring(CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Length - 1) = "," And ColParent.strPrgZoom.Trim <> "" Then

                        CType(ColParent.View, NTSGridView).strTextZoom = CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Substring(0, CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Length - 1)
                        CType(ColParent.View, NTSGridView).bRunZoom = True

                        Try
                            NTSSendKeys.SendWait(CInt(CType(ColParent.View, DevExpress.XtraGrid.Views.Base.BaseView).GridControl.Handle), "{F5}")
                        Catch ex As Exception
                        End Try
                        CType(ColParent.View, NTSGridView).strTextZoom = ""

                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Failure here means an empty value in a column that does not allow nulls; the old value
        ' is restored when it is not blank.
        If Not CheckStr(CType(sender, DevExpress.XtraEditors.MemoEdit).Text, ColParent) Then
            If CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.MemoEdit).OldEditValue) <> "" Then
                CType(sender, DevExpress.XtraEditors.MemoEdit).Text = CType(sender, DevExpress.XtraEditors.MemoEdit).OldEditValue
            Else
                '*** 13/11/2012 (non va bene .text = "", perchè in validating value diventa stringa null
                ' rimanda messaggio di null non previsto ed errore successivo perchè non trova riga
                CType(sender, DevExpress.XtraEditors.MemoEdit).Text = "."
            End If
        End If

        ' The script name is built as view name, underscore, column name, "_Validating", with this
        ' item and the column name passed along.
        Dim frmForm As System.Windows.Forms.Form = CType(ColParent.View, DevExpress.XtraGrid.Views.Base.BaseView).GridControl.FindForm
        If frmForm Is Nothing = False Then
            '*** 08/01/2013 Aggiunta :Columnname nella chiamata alle procedure UseEvent
            CType(frmForm, FRM__CHIL).NTSScriptExec(CType(ColParent.View, DevExpress.XtraGrid.Views.Base.BaseView).Name + "_" + ColParent.Name + "_Validating", Me, ColParent.Name)
        End If


    End Sub

    ''' <summary>
    ''' Returns False only for an empty string when the column disallows nulls, after showing a
    ''' translated error naming the field. In VB a Nothing string compares equal to "", so Nothing
    ''' fails too.
    ''' </summary>
    Public Function CheckStr(ByVal strIn As String, ByVal dtrCol As NTSGridColumn) As Boolean
        If strIn = "" Then
            If dtrCol.bAllowNull = False Then
                Call dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 128933551312707189, "Inserire un valore nel campo '|" & dtrCol.strNomeCampo.ToUpper & "|'"))
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub NTSRepositoryItemMemoEdit_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Drops the column reference when the item is disposed.
        ColParent = Nothing

    End Sub

    '*** 20/02/2013 Gestione tool tip associato
    Private Sub NTSRepositoryItemMemoEdit_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Forwards mouse moves to the grid control's handler, with the grid as sender, for its
        ' tooltip handling.
        CType(CType(ColParent.View, DevExpress.XtraGrid.Views.Base.BaseView).GridControl, NTSGrid).NTSGrid_MouseMove(CType(ColParent.View, DevExpress.XtraGrid.Views.Base.BaseView).GridControl, e)
    End Sub

End Class
