' Extends the DevExpress grid view so that moving between cells drives helper overlays and
' notifications. When the focused column or row changes, it places a list box over combo-type
' cells and shows a zoom popup next to the focused cell. It also raises its own events and runs
' the host form's scripts, passing the previous column and row. Scrolling and the mouse wheel hide
' these overlays. The bListInVis flag stops the list from writing into the cell while code refills
' it, and strLastCol and nLastrow are updated only after each notification so handlers receive the
' previous position.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports SytaVan.CLN__STD

Partial Public Class NTSGridView
    Inherits DevExpress.XtraGrid.Views.Grid.GridView

    '************************* EVENTI *******************************
    Public Event NTSCellValueChanged As DevExpress.XtraGrid.Views.Base.CellValueChangedEventHandler
    Public Event NTSBeforeRowUpdate As DevExpress.XtraGrid.Views.Base.RowAllowEventHandler
    Public Event NTSRowUpdated As DevExpress.XtraGrid.Views.Base.RowObjectEventHandler
    Public Event NTSFocusedRowChanged As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventHandler
    Public Event NTSFocusedColumnChanged As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventHandler
    Public Event EnableChanged As System.EventHandler
    Public Event NTSNewRow As System.EventHandler
    ''' <summary>
    ''' Raised with the previous column and row (strLastCol, nLastrow) and the current ones, after
    ''' either a column or a row focus change.
    ''' </summary>
    Public Event NTSRowColChange As NTSRowColChangeEventHandler
    Public Event NTSAllowInsertChanged As EventHandler

    '************************* DICHIARAZIONI VARIABILI *******************************


    Protected Friend rgbCampoCorrente As System.Drawing.Color
    Protected Friend rgbRigaCorrente As System.Drawing.Color



    Public imgCkon As System.Drawing.Bitmap
    Public imgCkoff As System.Drawing.Bitmap


    Public strCellaCambiataDaTastiera As String
    Public oCellaCambiataDaTastieraPrecValue As Object
    Public oCellaCambiataDaTastieraNewProposedValue As Object


    Private pnFill As NTSPanel
    Private pnDx As NTSPanel
    Private liMemoDx As NTSListBox
    Private edFiltroDx As NTSTextBoxStr
    Private _frmPopup As BNTXTPOP
    ''' <summary>
    ''' Lazily takes the popup from the host form on first access and caches it; the grid must sit
    ''' on an FRM__CHIL form or the cast fails. If the form's popup is Nothing, the lookup repeats
    ''' on every access.
    ''' </summary>
    Private ReadOnly Property frmPopup As BNTXTPOP
        Get
            If _frmPopup Is Nothing Then
                _frmPopup = CType(Me.GridControl.FindForm, FRM__CHIL).frmPopup
            End If
            Return _frmPopup
        End Get
    End Property
    Private _frmAuto As FRM__AUTO
    Private ReadOnly Property frmAuto As FRM__AUTO
        Get
            If _frmAuto Is Nothing Then
                _frmAuto = CType(Me.GridControl.FindForm, FRM__CHIL).frmAuto
            End If
            Return _frmAuto
        End Get
    End Property

    '************************* DICHIARAZIONI HANDELER PER COMBOLISTA *******************************

    Public Sub liListCmb_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If liListCmb.Visible Then
            If Not CType(Me.oApp.StyleVisComboList, Boolean) Then
                liListCmb.Visible = False
                Return
            End If

            Dim oComboAux As NTSRepositoryItemComboBox, bIsBinding As Boolean

            oComboAux = CType(CType(Me.FocusedColumn, NTSGridColumn).ColumnEdit, NTSRepositoryItemComboBox)

            If oComboAux.DataSource Is Nothing Then
                Exit Sub
            End If

            ' The source kind is decided from the text of ToString. Any source that does not match
            ' is treated as a DataTable, so combo sources must be one of these two types.
            bIsBinding = oComboAux.DataSource.ToString.IndexOf("BindingSource") > -1

            If bIsBinding Then
                If CType(oComboAux.DataSource, BindingSource).Count <= 1 Then
                    liListCmb.Visible = False
                End If
            Else
                If CType(oComboAux.DataSource, DataTable).Rows.Count <= 1 Then
                    liListCmb.Visible = False
                End If
            End If

            If liListCmb.Height < 50 Then
                liListCmb.Height = liListCmb.PreferredHeight
                ' Caps the height to the parent's height below the list's top plus 10. Example:
                ' parent 300, Top 100 gives a cap of 210, so a preferred height of 260 becomes
                ' 210.
                If liListCmb.Height > liListCmb.Parent.Height - liListCmb.Top + 10 Then
                    liListCmb.Height = liListCmb.Parent.Height - liListCmb.Top + 10
                End If
            End If

        End If
    End Sub
    Public Sub CloseliListCmb(ByVal sender As Object, ByVal e As System.EventArgs)

        If liListCmb IsNot Nothing Then liListCmb.Visible = False
        bListInVis = False

    End Sub
    ''' <summary>
    ''' While bListInVis is set, the list is being filled by code and its selection must not
    ''' overwrite the cell. Otherwise the chosen value is written to the focused cell, then the
    ''' "&lt;view&gt;_&lt;column&gt;_Validating" script runs with the column name.
    ''' </summary>
    Public Sub liListCmb_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not bListInVis Then
            Me.SetFocusedValue(liListCmb.SelectedValue)
            Dim frm As System.Windows.Forms.Form = Me.GridControl.FindForm

            If Not frm Is Nothing Then
                CType(frm, FRM__CHIL).NTSScriptExec(Me.Name & "_" & Me.FocusedColumn.Name & "_Validating", Me, Me.FocusedColumn.Name)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Shadows the base method so that callers always get a string: "" for Nothing or on any
    ''' exception, otherwise ToString (an integer 5 gives "5"). The list preselection below
    ''' therefore compares values as text.
    ''' </summary>
    Public Function GetFocusedRowCellValue(ByVal column As GridColumn) As Object
        Try
            Dim oData As Object
            oData = CType(MyBase.GetFocusedRowCellValue(column), Object)
            If oData Is Nothing Then
                Return ""
            Else
                Return oData.ToString()
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    '************************* DICHIARAZIONI HANDELER *******************************


    Friend Sub Me_FocusedColumnChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs)
        ' mio codice 
        Dim nLeft As Integer = 0, nTop As Integer = 0
        Dim i As Integer

        If Me.FocusedColumn Is Nothing Then
            Exit Sub
        Else
            ' Accepts only columns whose runtime type name contains "NTSGridColumn", which guards
            ' the casts that follow.
            If Me.FocusedColumn.GetType().ToString().IndexOf("NTSGridColumn") = -1 Then
                Exit Sub
            End If

            If CType(Me.FocusedColumn, SytaVan.NTSGridColumn).ColumnEdit Is Nothing Then
                Exit Sub
            End If

            ' da testare molto
            CType(Me.GridControl, SytaVan.NTSGrid).CalcolaPagina()

            ' Negative handles (group and new-item rows in DevExpress) never get the list.
            If Me.FocusedRowHandle >= 0 Then

                ' visualizza la lista solo se visibile il gruppo
                If Not OptionsView.ShowGroupPanel Then

                    ' già presente sulla versione principale
                    If CType(Me.oApp.StyleVisComboList, Boolean) _
                            AndAlso CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "B" _
                            AndAlso Not Me.FocusedColumn.ReadOnly AndAlso Me.GridControl.ContainsFocus AndAlso Enabled Then

                        Dim oComboAux As NTSRepositoryItemComboBox, bIsBinding As Boolean
                        oComboAux = CType(CType(Me.FocusedColumn, NTSGridColumn).ColumnEdit, NTSRepositoryItemComboBox)

                        If Not oComboAux.DataSource Is Nothing Then

                            bIsBinding = oComboAux.DataSource.ToString.IndexOf("BindingSource") > -1

                            ' Only a BindingSource with at most one item is filtered out here. A
                            ' DataTable with at most one row is shown and then hidden again by
                            ' liListCmb_VisibleChanged.
                            If Not (bIsBinding AndAlso CType(oComboAux.DataSource, BindingSource).Count <= 1) Then

                                ' Raised around the rebinding so that the SelectedValue changes it
                                ' triggers do not reach SetFocusedValue.
                                bListInVis = True

                                ' Clearing DataSource first makes the list rebind even when the
                                ' same source object is assigned again.
                                liListCmb.DataSource = Nothing
                                liListCmb.DataSource = oComboAux.DataSource
                                liListCmb.ValueMember = oComboAux.ValueMember
                                liListCmb.DisplayMember = oComboAux.DisplayMember
                                liListCmb.SelectedValue = GetFocusedRowCellValue(Me.FocusedColumn)

                                If liListCmb.PreferredHeight > liListCmb.Parent.Height - liListCmb.Top + 10 Then
                                    liListCmb.Height = liListCmb.Parent.Height - liListCmb.Top + 10
                                Else
                                    liListCmb.Height = liListCmb.PreferredHeight
                                End If

                                liListCmb.Width = 130

                                ' Computes the list's position from the focused cell; see
                                ' CalcolaTopLeft.
                                CalcolaTopLeft(nTop, nLeft)

                                liListCmb.Top = nTop
                                liListCmb.Left = nLeft

                                liListCmb.Visible = True
                                bListInVis = False
                            End If
                        End If
                    Else
                        liListCmb.Visible = False
                        bListInVis = False
                    End If

                End If

            End If

            If Me.strNomeCampo <> "" Then

                VisualizzaZoomApriNuovo()

                AggiornaEdMemoDx(True)

                RaiseEvent NTSFocusedColumnChanged(sender, e)
                ' Both events and the script receive the old column and row; strLastCol and
                ' nLastrow are updated only afterwards, so this order must be kept.
                RaiseEvent NTSRowColChange(sender, New NTSRowColChangeEventArgs(strLastCol, Me.FocusedColumn.Name, nLastrow, Me.FocusedRowHandle))

                Dim frm As System.Windows.Forms.Form = Me.GridControl.FindForm

                If Not frm Is Nothing Then
                    ' The script argument is "column;row", for example "COD;3".
                    CType(frm, FRM__CHIL).NTSScriptExec(Me.Name.ToString + "_NTSRowColChange", Me, strLastCol & ";" & nLastrow)
                End If

                strLastCol = Me.FocusedColumn.Name
                nLastrow = Me.FocusedRowHandle

            End If

        End If

    End Sub

    ''' <summary>
    ''' Horizontal scrolling moves the cells under the overlays, so the list, the popup and the auto
    ''' form are all hidden. The mouse-wheel handler below leaves the auto form visible.
    ''' </summary>
    Private Sub Me_LeftCoordChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not liListCmb Is Nothing Then liListCmb.Visible = False
        bListInVis = False
        If Not frmPopup Is Nothing Then frmPopup.Hide()
        If Not frmAuto Is Nothing Then frmAuto.Hide()
    End Sub
    Private Sub Me_TopRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not liListCmb Is Nothing Then liListCmb.Visible = False
        bListInVis = False
        If Not frmPopup Is Nothing Then frmPopup.Hide()
        If Not frmAuto Is Nothing Then frmAuto.Hide()
    End Sub
    Private Sub Me_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Not liListCmb Is Nothing Then liListCmb.Visible = False
        bListInVis = False
        If Not frmPopup Is Nothing Then frmPopup.Hide()
    End Sub

    ''' <summary>
    ''' Returns, through ByRef, the offset of the focused cell inside the grid. As a side effect it
    ''' raises RowHeight to nMinRowHeight when the row height is smaller. With no focused data row,
    ''' the last row is used. The per-row step is RowHeight plus a spacing that grows for lower
    ''' rows: +1 at 19 or more, +2 at 18, +3 at 17, +6 below.
    ''' </summary>
    Public Sub CalcolaTopLeft(ByRef nTop As Integer, ByRef nLeft As Integer)
        Dim i As Integer, t As Integer
        t = Me.FocusedRowHandle
        If t < 0 Then t = Me.RowCount - 1
        nTop = 0
        nLeft = 0
        If RowHeight < nMinRowHeight Then
            RowHeight = nMinRowHeight
        End If
        If RowHeight >= 19 Then
            ' Example: RowHeight 20, focused row 7, TopRowIndex 3 gives (7-3)*21 = 84, and then
            ' 109 after adding 25.
            nTop = (t - Me.TopRowIndex) * (RowHeight + 1)
        Else
            If RowHeight = 18 Then
                nTop = (t - Me.TopRowIndex) * (RowHeight + 2)
            Else
                If RowHeight = 17 Then
                    nTop = (t - Me.TopRowIndex) * (RowHeight + 3)
                Else
                    nTop = (t - Me.TopRowIndex) * (RowHeight + 6)
                End If
            End If
        End If
        nTop = nTop + 25
        ' Sums the widths of the visible columns up to and including the focused one, so nLeft is
        ' the focused cell's right edge. Example: widths 100 and 80, second column focused,
        ' LeftCoord 30 gives 180-30+18 = 168.
        For i = 0 To Me.Columns.Count - 1
            If Me.Columns(i).VisibleIndex <= Me.FocusedColumn.VisibleIndex And Me.Columns(i).VisibleIndex > -1 Then
                nLeft = nLeft + Me.Columns(i).Width
            End If
        Next
        nLeft = nLeft - Me.LeftCoord
        nLeft = nLeft + 18
    End Sub

    Public Sub VisualizzaZoomApriNuovo()
        Dim oPopup As BNTXTPOP
        Dim nLeft As Integer = 0, nTop As Integer = 0
        Dim x As Control, frm As BNTXTPOP

        ' The popup is always hidden first, so it disappears whenever one of the later checks
        ' rejects the cell.
        If IsBis() Then Exit Sub

        If Not Me.GridControl.ContainsFocus Then
            Exit Sub
        End If

        oPopup = Me.frmPopup

        ' The popup is initialised against this grid the first time it is used.
        If oPopup.oApp Is Nothing Then oPopup.Init(Me.GridControl, Me.oApp)

        oPopup.Hide()
        Me.frmAuto.Hide()
        If Me.FocusedColumn Is Nothing Then Exit Sub
        ' CONTROLLO PER EVITARE CHE IL POPUP APPAIA AL MOMENTO DELLO SALVATAGGIO DELLA CELLA
        If bInSalvaCella Then Exit Sub
        ' Only columns flagged NTSSmartArt that have a zoom program get the popup, and only when
        ' the form's strVisButtonZoom is "-1" or "2".
        If Me.FocusedColumn Is Nothing OrElse (TypeOf Me.FocusedColumn Is SytaVan.NTSGridColumn AndAlso CType(Me.FocusedColumn, SytaVan.NTSGridColumn).NTSSmartArt) Then
            If CType(Me.GridControl.FindForm, FRM__CHIL).strVisButtonZoom = "-1" OrElse CType(Me.GridControl.FindForm, FRM__CHIL).strVisButtonZoom = "2" Then

                If CType(Me.FocusedColumn, SytaVan.NTSGridColumn).strPrgZoom <> "" Then
                    Call CalcolaTopLeft(nTop, nLeft)

                    oPopup.Top = nTop
                    oPopup.Left = nLeft

                    x = Me.GridControl
                    ' Walks up from the grid, adding each control's offset within its parent,
                    ' until it reaches the top-level control. The form's own Left and Top are
                    ' added afterwards to get screen coordinates.
                    While TypeOf x.Parent Is Object

                        oPopup.Left = oPopup.Left + x.Left
                        oPopup.Top = oPopup.Top + x.Top

                        x = x.Parent
                    End While

                    oPopup.Left = oPopup.Left + Me.GridControl.FindForm.Left
                    oPopup.Top = oPopup.Top + Me.GridControl.FindForm.Top

                    oPopup.TopMost = True

                    ' The popup is opened in mode 0 for editable columns and mode 2 for read-only
                    ' ones.
                    oPopup.Visualizza(IIf(Not (CType(Me.FocusedColumn, SytaVan.NTSGridColumn)).ReadOnly, 0, 2), Me.FocusedColumn)

                    ' Returns focus to the grid so that the TopMost popup does not keep the
                    ' keyboard.
                    Me.Focus()

                End If
            End If
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Skips all notifications while IS_bInGridNewRow is set. Otherwise it raises the row events
    ''' with the old position, then refreshes the zoom popup and runs the script before recording
    ''' the new position.
    ''' </summary>
    Public Sub Me_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)

        ' gestione dei campi Zoom per renderli visibili
        If Me.strNomeCampo <> "" Then

            If IS_bInGridNewRow Then Exit Sub

            ' evento aggiunto
            RaiseEvent NTSFocusedRowChanged(sender, e)
            RaiseEvent NTSRowColChange(sender, New NTSRowColChangeEventArgs(strLastCol, If(Me.FocusedColumn Is Nothing, "", Me.FocusedColumn.Name), nLastrow, Me.FocusedRowHandle))

            VisualizzaZoomApriNuovo()

            Dim frm As System.Windows.Forms.Form = Me.GridControl.FindForm

            If Not frm Is Nothing Then
                CType(frm, FRM__CHIL).NTSScriptExec(Me.Name.ToString + "_NTSRowColChange", Me, strLastCol & ";" & nLastrow)
            End If

            If Not Me.FocusedColumn Is Nothing Then
                strLastCol = Me.FocusedColumn.Name
            Else
                ' A row can change with no focused column, so an empty name is stored and sent
                ' next time.
                strLastCol = ""
            End If
            nLastrow = Me.FocusedRowHandle

            ' gestito dall'ascolto degli eventi
            AggiornaEdMemoDx(False)


        End If
    End Sub

End Class
