' Two DevExpress repository editors, a check box and a lookup list, are each bound to one
' NTSGridColumn and route their events through that column's view, grid and form. Both turn an
' edit made on a non-data row into a committed new row when the view shows a new-item row, and
' then reopen the editor on it. On right click they show the view's context menu. Validation runs
' a form script named after the view and column, and mouse moves are passed on to the grid. The
' shared column reference is set in the constructor and cleared when the item is disposed.
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports System.Data.SqlTypes
Imports SytaVan.CFGCLIENT

Public Class NTSRepositoryItemCheckEdit
    Inherits DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit

    ''' <summary>
    ''' Every handler below reads the view, grid and form through this column, so it must stay set
    ''' while the editor is in use.
    ''' </summary>
    Public ColParent As NTSGridColumn

    Sub New(ByVal Parent As NTSGridColumn)
        ColParent = Nothing
        ColParent = Parent

        AddHandler Me.EditValueChanging, AddressOf Me_EditValueChanging
        AddHandler Me.MouseDown, AddressOf Me_MouseDown
        AddHandler Me.Validating, AddressOf Me_Validating
    End Sub

    ''' <summary>
    ''' A negative focused handle means the user is on a non-data row such as the new-item row. If
    ''' the view hides its new-item row, the edit goes ahead unchanged.
    ''' </summary>
    Public Sub Me_EditValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs)
        If Me.ColParent.View.FocusedRowHandle < 0 Then
            If CType(Me.ColParent.View, SytaVan.NTSGridView).OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None Then
                Exit Sub
            Else
                ' The pending change is discarded and the editor closed, so the click is not
                ' applied to the placeholder row. AddNewRow followed by UpdateCurrentRow commits a
                ' real row first.
                Me.CancelUpdate()
                Me.ColParent.View.CloseEditor()
                Me.ColParent.View.AddNewRow()
                Me.ColParent.View.UpdateCurrentRow()
                ' The row that was just added, last in the data source, is focused by its
                ' handle. From here the focused handle is not negative, so the value set
                ' below does not re-enter this branch.
                Me.ColParent.View.FocusedRowHandle = Me.ColParent.View.GetRowHandle(Me.ColParent.View.DataController.ListSourceRowCount - 1)
                ' Clearing ColumnEdit and assigning it again rebinds this item to the column
                ' before the editor is reopened on the new row.
                Me.ColParent.ColumnEdit = Nothing
                Me.ColParent.ColumnEdit = Me
                Me.ColParent.View.ShowEditorByMouse()
                ' Setting False and then True forces a real change, so the committed row always
                ' ends up checked, whatever the clicked value was. The view's Me_NewRow then runs
                ' for the new row.
                CType(Me.ColParent.View.ActiveEditor, DevExpress.XtraEditors.CheckEdit).Checked = False
                CType(Me.ColParent.View.ActiveEditor, DevExpress.XtraEditors.CheckEdit).Checked = True
                CType(Me.ColParent.View, SytaVan.NTSGridView).Me_NewRow()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu objects are created only when missing, so repeated right clicks reuse them. If the
    ''' view has no NTSMenuContext, both are cleared and no menu appears.
    ''' </summary>
    Private Sub Me_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            If Not ColParent Is Nothing Then
                If Not CType(ColParent.View, SytaVan.NTSGridView).NTSMenuContext Is Nothing Then
                    If Me.ContextMenu Is Nothing Then
                        Me.ContextMenu = New System.Windows.Forms.ContextMenu
                    End If
                    If Me.ContextMenuStrip Is Nothing Then
                        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip
                    End If

                    CType(Me.ColParent.View, SytaVan.NTSGridView).NTSShowContextMenu()
                Else
                    Me.ContextMenu = Nothing
                    Me.ContextMenuStrip = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The column reference is released on disposal; handlers that run after this would find
    ''' ColParent empty.
    ''' </summary>
    Private Sub NTSRepositoryItemCheckEdit_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        Me.ColParent = Nothing

    End Sub

    Public Sub Me_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim f As Form
        Dim oForm As FRM__CHIL

        ' If the grid is not on a form, no script runs. Otherwise the form is cast to FRM__CHIL,
        ' so the grid is expected to sit on that form type.
        f = Me.ColParent.View.GridControl.FindForm

        If Not f Is Nothing Then
            oForm = CType(f, FRM__CHIL)

            ' For a view named gv and a column named chk, the script name is gv_chk_Validating.
            ' The item itself and the column name are passed along with it.
            oForm.NTSScriptExec(Me.ColParent.View.Name & "_" & Me.ColParent.Name & "_Validating", Me, (Me.ColParent.Name))
        End If
    End Sub

    ''' <summary>
    ''' The grid itself is passed as sender, so the grid handles pointer movement over the editor as
    ''' it would movement over the grid.
    ''' </summary>
    Private Sub NTSRepositoryItemCheckEdit_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        CType(Me.ColParent.View.GridControl, SytaVan.NTSGrid).NTSGrid_MouseMove(Me.ColParent.View.GridControl, e)
    End Sub
End Class

''' <summary>
''' In spite of its name, this is a lookup editor. It follows the same new-row, menu and validation
''' flow as the check box, but keeps its column reference private.
''' </summary>
Public Class NTSRepositoryItemComboBox
    Inherits DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit

    Private ColParent As NTSGridColumn

    Sub New(ByVal Parent As NTSGridColumn)
        ColParent = Nothing
        ColParent = Parent

        AddHandler Me.EditValueChanging, AddressOf Me_EditValueChanging
        AddHandler Me.QueryPopUp, AddressOf Me_QueryPopUp
        AddHandler Me.Click, AddressOf Me_Click
        AddHandler Me.MouseDown, AddressOf Me_MouseDown
        AddHandler Me.Validating, AddressOf Me_Validating
    End Sub

    ''' <summary>
    ''' Same placeholder-row handling as the check box, except that the committed row receives the
    ''' value the user chose, e.NewValue.
    ''' </summary>
    Public Sub Me_EditValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs)
        If Me.ColParent.View.FocusedRowHandle < 0 Then
            If CType(Me.ColParent.View, SytaVan.NTSGridView).OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None Then
                Exit Sub
            Else
                Me.CancelUpdate()
                Me.ColParent.View.CloseEditor()
                Me.ColParent.View.AddNewRow()
                Me.ColParent.View.UpdateCurrentRow()
                Me.ColParent.View.FocusedRowHandle = Me.ColParent.View.GetRowHandle(Me.ColParent.View.DataController.ListSourceRowCount - 1)
                Me.ColParent.ColumnEdit = Nothing
                Me.ColParent.ColumnEdit = Me
                Me.ColParent.View.ShowEditorByMouse()
                ' Nothing then the chosen value forces a change. The new row ends with the
                ' value the user picked.
                CType(Me.ColParent.View.ActiveEditor, DevExpress.XtraEditors.LookUpEdit).EditValue = Nothing
                CType(Me.ColParent.View.ActiveEditor, DevExpress.XtraEditors.LookUpEdit).EditValue = e.NewValue
                CType(Me.ColParent.View, SytaVan.NTSGridView).Me_NewRow()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opening the dropdown hides the view's liListCmb, so only one list is visible at a time.
    ''' </summary>
    Private Sub Me_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        CType(Me.ColParent.View, SytaVan.NTSGridView).liListCmb.Visible = False
    End Sub

    ''' <summary>
    ''' A click on the editor hides liListCmb as well, even when no dropdown opens.
    ''' </summary>
    Private Sub Me_Click(ByVal sender As Object, ByVal e As EventArgs)
        CType(Me.ColParent.View, SytaVan.NTSGridView).liListCmb.Visible = False
    End Sub

    Private Sub Me_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            If Not ColParent Is Nothing Then
                If Not CType(ColParent.View, SytaVan.NTSGridView).NTSMenuContext Is Nothing Then
                    If Me.ContextMenu Is Nothing Then
                        Me.ContextMenu = New System.Windows.Forms.ContextMenu
                    End If
                    If Me.ContextMenuStrip Is Nothing Then
                        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip
                    End If

                    CType(Me.ColParent.View, SytaVan.NTSGridView).NTSShowContextMenu()
                Else
                    Me.ContextMenu = Nothing
                    Me.ContextMenuStrip = Nothing
                End If
            End If
        End If
    End Sub

    Private Sub Me_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim f As Form
        Dim oForm As FRM__CHIL

        f = Me.ColParent.View.GridControl.FindForm

        If Not f Is Nothing Then
            oForm = CType(f, FRM__CHIL)

            oForm.NTSScriptExec(Me.ColParent.View.Name & "_" & Me.ColParent.Name & "_Validating", Me, (Me.ColParent.Name))
        End If
    End Sub

    ''' <summary>
    ''' Sets the dropdown row height and rebuilds the dropdown font with the same name, style and
    ''' unit but a new size, because a Font's size cannot be changed in place. For example, (20, 10)
    ''' gives 20-pixel rows with a size-10 font in the existing unit.
    ''' </summary>
    Public Sub NTSSetItemHeight(ByVal nHeight As Integer, ByVal nFontHeight As Integer)
        Me.DropDownItemHeight = nHeight
        Me.AppearanceDropDown.Font = New Font(Me.AppearanceDropDown.Font.Name, nFontHeight, Me.AppearanceDropDown.Font.Style, Me.AppearanceDropDown.Font.Unit)
    End Sub

    ''' <summary>
    ''' Releases the column reference, as the check box does.
    ''' </summary>
    Private Sub NTSRepositoryItemComboBox_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        Me.ColParent = Nothing

    End Sub

    ''' <summary>
    ''' Forwards pointer movement to the grid, the same way the check box does.
    ''' </summary>
    Private Sub NTSRepositoryItemComboBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        CType(Me.ColParent.View.GridControl, SytaVan.NTSGrid).NTSGrid_MouseMove(Me.ColParent.View.GridControl, e)
    End Sub
End Class
