' The partial NTSGridView class turns mouse clicks, combined with the Ctrl, Alt and Shift keys
' read from Control.ModifierKeys, into grid actions, and runs a dialog menu of grid commands. When
' the host FRM__CHIL form has bInEditingForm set, Me_MouseDown starts drag-drop from the grid
' corners or opens property editing through GestControlProp. Otherwise a right-click shows mnuPop,
' and Me_Click routes Ctrl-clicks to configuration or to VisFormMenu. VisFormMenu fills an
' FRMGRMENU dialog with group-box layouts taken from the form's dttGctl table, then dispatches on
' the code it returns. The configuration actions raise NTSBeforeGridConfig and NTSAfterGridConfig
' around their work, each tagged with an action name.
Imports SytaVan.CLN__STD
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid

Partial Public Class NTSGridView
    Inherits DevExpress.XtraGrid.Views.Grid.GridView

    ''' <summary>
    ''' The first branch runs only when the host form's bInEditingForm flag is set; otherwise only a
    ''' right-click is handled. Any exception is caught by the empty Catch, so the click then has no
    ''' effect; this includes a failed cast when the form is not an FRM__CHIL.
    ''' </summary>
    Private Sub Me_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim nCount As Integer = 0
        Try
            ' FindForm returns Nothing while the grid is not placed on a form, so the method
            ' leaves before any cast to FRM__CHIL.
            If Me.GridControl.FindForm Is Nothing Then
                Exit Sub
            End If
            If CType(Me.GridControl.FindForm, FRM__CHIL).bInEditingForm = True Then
                ' The corner drag needs neither Ctrl nor Alt. Both distances must be under 7
                ' pixels: on a 300x200 grid, a click at (295,196) gives 5 and 4 and starts a drag
                ' with True, while (3,2) starts one with False.
                If (CType(Control.ModifierKeys, Keys) And Keys.Control) <> Keys.Control And (CType(Control.ModifierKeys, Keys) And Keys.Alt) <> Keys.Alt Then
                    If e.Button = MouseButtons.Left Then
                        If Me.GridControl.Height - e.Y < 7 And Me.GridControl.Width - e.X < 7 Then
                            CType(Me.GridControl.FindForm, FRM__CHIL).StartDragDrop(Me.GridControl, True)
                        ElseIf e.Y < 7 And e.X < 7 Then
                            CType(Me.GridControl.FindForm, FRM__CHIL).StartDragDrop(Me.GridControl, False)
                        End If
                    End If
                End If

                ' Exactly Ctrl must be held here. The top-left 20x20 pixel area edits the grid
                ' itself, and a click anywhere else edits the focused column.
                If (CType(Control.ModifierKeys, System.Windows.Forms.Keys) And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control And (CType(Control.ModifierKeys, System.Windows.Forms.Keys) And System.Windows.Forms.Keys.Shift) <> System.Windows.Forms.Keys.Shift And (CType(Control.ModifierKeys, System.Windows.Forms.Keys) And System.Windows.Forms.Keys.Alt) <> System.Windows.Forms.Keys.Alt Then
                    If e.X < 20 And e.Y < 20 Then
                        ' The "G-" marker is set before GestControlProp. When that call leaves
                        ' "DELETE" in Tag, the grid is removed from the form.
                        Me.GridControl.Tag = "G-"

                        Dim oForm As FRM__CHIL = CType(Me.GridControl.FindForm, FRM__CHIL)
                        ' The loop stops with nCount at this grid's position in grvTotal, and
                        ' RemoveAt below uses that index.
                        For nCount = 0 To oForm.grvTotal.Count - 1
                            If oForm.grvTotal.Item(nCount).Equals(Me.GridControl) Then
                                Exit For
                            End If
                        Next
                        CType(Me.GridControl.FindForm, FRM__CHIL).GestControlProp(Me, CType(Me.GridControl, NTSGrid).EXT, Nothing, Nothing)
                        If NTSCStr(Me.GridControl.Tag) = "DELETE" Then
                            ' The entry is removed from grvTotal before DestroyGrid is called.
                            ' Exit Sub follows because the grid no longer exists, so Tag is not
                            ' reset.
                            oForm.grvTotal.RemoveAt(nCount)
                            oForm.DestroyGrid(Me.GridControl)
                            oForm = Nothing
                            Exit Sub
                        End If
                        oForm = Nothing
                        ' Tag is cleared so the marker does not stay on the grid after editing.
                        Me.GridControl.Tag = Nothing
                    Else
                        If Not Me.FocusedColumn Is Nothing Then
                            ' The cast to NTSGridColumn throws if the focused column is of another
                            ' type, and the Catch below absorbs that.
                            CType(Me.GridControl.FindForm, FRM__CHIL).GestControlProp(Me.FocusedColumn, CType(Me.FocusedColumn, NTSGridColumn).EXT, Nothing, Nothing)
                        End If
                    End If
                End If
            Else
                ' Outside editing, only a right-click more than 20 pixels from both the top and
                ' left edges opens the menu. The same top-left corner is reserved for Ctrl-clicks
                ' while editing.
                If e.Button = MouseButtons.Right Then
                    If e.X > 20 And e.Y > 20 Then
                        NTSShowContextMenu()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Gives the grid focus first when neither it nor a child holds focus. It then shows mnuPop at
    ''' the cursor's screen position, and does nothing when mnuPop is Nothing.
    ''' </summary>
    Public Sub NTSShowContextMenu()
        If Not Me.GridControl.ContainsFocus Then
            Me.GridControl.Focus()
        End If
        If Not mnuPop Is Nothing Then
            mnuPop.ShowPopup(New Point(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y))
        End If
    End Sub


    Public Sub Me_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ctlParent As Control
        Dim nCount As Integer = 0
        Dim strTipo As String

        'inpostazione
        ctlParent = Me.GridControl.Parent

        ' Climbs the parent chain until a control whose type name starts with SytaVan.FRM or
        ' SytaVan.FRO is found. Failing that, it stops at the top-level control, which is then
        ' cast to FRM__CHIL.
        While Not ctlParent.Parent Is Nothing
            ctlParent = ctlParent.Parent
            strTipo = ctlParent.GetType.ToString()
            If strTipo.StartsWith("SytaVan.FRM") OrElse strTipo.StartsWith("SytaVan.FRO") Then
                Exit While
            End If
        End While

        ' The branch order matters because every branch needs Ctrl. Ctrl+Shift alone opens
        ' GestConfig, Ctrl+Alt alone reconfigures the grid, and any other Ctrl combination opens
        ' VisFormMenu, including Ctrl+Alt+Shift.
        If (CType(Control.ModifierKeys, Keys) And Keys.Alt) <> Keys.Alt And (CType(Control.ModifierKeys, Keys) And Keys.Control) = Keys.Control And (CType(Control.ModifierKeys, Keys) And Keys.Shift) = Keys.Shift Then
            CType(ctlParent, FRM__CHIL).GestConfig(Me)
        ElseIf (CType(Control.ModifierKeys, Keys) And Keys.Alt) = Keys.Alt And (CType(Control.ModifierKeys, Keys) And Keys.Control) = Keys.Control And (CType(Control.ModifierKeys, Keys) And Keys.Shift) <> Keys.Shift Then
            If ConfiguraGriglia(ctlParent) = False Then
                Exit Sub
            End If
            ' The focused-row handler is replayed with the same handle as both the old and the new
            ' row, so row-dependent handling runs again on the reconfigured grid.
            Me_FocusedRowChanged(Me, New FocusedRowChangedEventArgs(Me.FocusedRowHandle, Me.FocusedRowHandle))
        ElseIf (CType(Control.ModifierKeys, Keys) And Keys.Control) = Keys.Control Then
            Me.VisFormMenu()
        End If
    End Sub


    ''' <summary>
    ''' Does nothing while the host form is being edited. Any exception raised here, or by the
    ''' action the user picks, is passed to GestError.
    ''' </summary>
    Public Sub VisFormMenu()
        Dim ctlParent As Control
        Dim nCount As Integer = 0
        Dim drLoading() As DataRow = Nothing
        Dim strTipo As String
        Dim strErr As String
        Try

            ' Finds the host form by the same parent climb as Me_Click.
            ctlParent = Me.GridControl.Parent
            While Not ctlParent.Parent Is Nothing
                ctlParent = ctlParent.Parent
                strTipo = ctlParent.GetType.ToString()
                If strTipo.StartsWith("SytaVan.FRM") OrElse strTipo.StartsWith("SytaVan.FRO") Then
                    Exit While
                End If
            End While
            If CType(ctlParent, FRM__CHIL).bInEditingForm = True Then
                Exit Sub
            End If

            Dim frmMenu As FRMGRMENU
            frmMenu = New FRMGRMENU

            frmMenu.bColumnfilter = bColumnfilter

            frmMenu.oApp = oApp

            ' In DataTable.Select, the LIKE pattern 'GROUPBOX*' matches every saved layout
            ' property, and ui_nomprop gives the order.
            drLoading = CType(Me.GridControl.FindForm, FRM__CHIL).dttGctl.Select("ui_nomprop like 'GROUPBOX*'", "ui_nomprop")

            ' dttGroup is rebuilt from scratch with columns cod and val. The first row, with code
            ' "0", is a prompt rather than a real layout.
            frmMenu.dttGroup.Clear()
            frmMenu.dttGroup.Columns.Clear()
            frmMenu.dttGroup.Columns.Add("cod", GetType(String))
            frmMenu.dttGroup.Columns.Add("val", GetType(String))
            frmMenu.dttGroup.Rows.Add("0", "Seleziona 'Group By Box' layout ...")
            For nCount = 0 To drLoading.Length - 1
                ' The code keeps the part of ui_nomprop after its ninth character, one past the
                ' eight letters of GROUPBOX. The caption is the text before the first '|' of
                ' ui_valprop, so "Layout A|rest" gives "Layout A".
                frmMenu.dttGroup.Rows.Add(drLoading(nCount).Item("ui_nomprop").ToString().Substring(9), drLoading(nCount).Item("ui_valprop").ToString().Split("|"c)(0))
            Next

            ' AcceptChanges marks the added rows as unchanged before the dialog uses the table.
            frmMenu.dttGroup.AcceptChanges()

            frmMenu.strFocusedColumnName = ""
            If Not Me.FocusedColumn Is Nothing Then
                frmMenu.strFocusedColumnName = Me.FocusedColumn.Caption
            End If
            ' The dialog is modal, so nResult holds the user's choice once ShowDialog returns.
            frmMenu.ShowDialog()
            ' Codes 3, 4, 9, 10 and 12 are passed unchanged to NTSExport, which uses them to
            ' pick the output.
            Select Case frmMenu.nResult
                Case 1
                    ' Code 1 behaves like the Ctrl+Alt click in Me_Click: it reconfigures the
                    ' grid, then replays the focused-row handling.
                    If ConfiguraGriglia(ctlParent) = False Then
                        Exit Sub
                    End If
                    Me_FocusedRowChanged(Me, New FocusedRowChangedEventArgs(Me.FocusedRowHandle, Me.FocusedRowHandle))
                Case 2
                    VisualizzaFind(True)
                Case 3
                    NTSExport(frmMenu.nResult)
                Case 4
                    NTSExport(frmMenu.nResult)
                Case 5
                    ' Codes 5 and 15 run the same toggle; only 15 turns on the Sum totals and adds
                    ' "WithTotal" to the event arguments.
                    AbilidaDisabilitaSortFilter(False)
                Case 6
                    NTSEsplodiCella()
                Case 7
                    GroupBoxSalva()
                Case 8
                    GroupBoxCancella()
                Case 9
                    NTSExport(frmMenu.nResult)
                Case 10
                    NTSExport(frmMenu.nResult)
                Case 11
                    If Not oMenu Is Nothing Then
                        ' The GridDisableExport user setting blocks printing as well as export.
                        ' When oMenu is Nothing the check is skipped and printing goes ahead.
                        If CBool(oMenu.GetSettingBus("OPZIONIUT", ".", ".", "GridDisableExport", "0", " ", "0")) = True Then
                            oApp.MsgBoxInfo(oApp.Tr(Me, 128933551868978549, "Stampa annullata: l'utente non è abilitato per l'export dati"))
                            Exit Sub
                        End If
                    End If
                    NTSPrintPreview()
                Case 12
                    NTSExport(frmMenu.nResult)
                Case 13
                    If Not oMenu Is Nothing Then
                        If CBool(oMenu.GetSettingBus("OPZIONIUT", ".", ".", "GridDisableExport", "0", " ", "0")) = True Then
                            oApp.MsgBoxInfo(oApp.Tr(Me, 129473478688671875, "Stampa annullata: l'utente non è abilitato per l'export dati"))
                            Exit Sub
                        End If
                    End If
                    NTSPrint()
                Case 15
                    AbilidaDisabilitaSortFilter(True)
                Case 16
                    FreezColumn()
                Case 17
                    GeneraListaSelez()
                Case 18
                    'chiudi tab
                    NTSSendKeys.SendWait(CInt(Me.GridControl.Handle), "^\")
                Case Else
                    ' Codes 101 to 199 pick a saved layout: nResult minus 100 is compared with the
                    ' numeric suffix of each ui_nomprop. For example, 103 applies the first layout
                    ' whose suffix is 3.
                    If frmMenu.nResult > 100 And frmMenu.nResult < 200 Then
                        For nCount = 0 To drLoading.Length - 1
                            If CInt(drLoading(nCount).Item("ui_nomprop").ToString().Substring(9)) = frmMenu.nResult - 100 Then
                                GrupBoxApplica(drLoading(nCount))
                                Exit For
                            End If
                        Next
                    End If
            End Select
        Catch ex As Exception
            strErr = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' The current bColumnfilter value decides the direction. When it is False, sorting and
    ''' filtering are enabled, and bVisTot is passed on; when it is True, they are disabled and
    ''' bVisTot is ignored. The after-event is raised only when no exception occurs.
    ''' </summary>
    Public Overridable Sub AbilidaDisabilitaSortFilter(ByVal bVisTot As Boolean)
        Dim strInfoError As String
        Try
            RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("ColumnSortFilter", IIf(bVisTot, "WithTotal", "").ToString))
            If bColumnfilter = False Then
                EnableColumnSortFilter(bVisTot)
            Else
                DisableColumnSortFilter()
            End If

            RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("ColumnSortFilter", IIf(bVisTot, "WithTotal", "").ToString))
        Catch ex As Exception
            strInfoError = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub


    ''' <summary>
    ''' Only one column may be frozen at a time. Unfreezing returns the column to the position saved
    ''' in nPosColFixed, so a column frozen at visible index 4 goes back to index 4.
    ''' </summary>
    Public Overridable Sub FreezColumn()
        Dim nCount As Integer
        Try
            'before grid config
            RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("ColumnFreeze", ""))

            If Not Me.FocusedColumn Is Nothing Then
                For nCount = 0 To Me.Columns.Count - 1
                    ' The focused column itself may already be fixed, which is how a second call
                    ' unfreezes it.
                    If Me.Columns(nCount).Fixed <> FixedStyle.None Then
                        If Me.Columns(nCount).Name <> Me.FocusedColumn.Name Then
                            oApp.MsgBoxErr(oApp.Tr(Me, 129352494000087890, "E' possibile congelare solo una colonna per volta"))
                            Exit Sub
                        End If
                    End If
                Next
                If Me.FocusedColumn.Fixed = FixedStyle.None Then
                    nPosColFixed = Me.FocusedColumn.VisibleIndex
                    Me.FocusedColumn.Fixed = FixedStyle.Left
                Else
                    Me.FocusedColumn.Fixed = FixedStyle.None
                    Me.FocusedColumn.VisibleIndex = nPosColFixed
                End If
            End If
        Catch ex As Exception
            Dim strInfoError As String
            strInfoError = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            ' Because this is in Finally, the after-event also fires after the early Exit Sub
            ' taken when another column is already frozen.
            RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("ColumnFreeze", ""))
        End Try
    End Sub


    ''' <summary>
    ''' Builds a selection list from the focused column's values in the grid rows. The list is keyed
    ''' either by account codes checked against ANAGRA (criterion "C") or by article codes checked
    ''' against ARTICO (criterion "A"), with an optional phase column. It returns False on cancel,
    ''' on a validation failure, when GeneraListaSel fails or after a logged exception.
    ''' </summary>
    Public Overridable Function GeneraListaSelez() As Boolean
        Dim drLoading() As DataRow = Nothing
        Dim strTipoList As String = ""
        Dim strNomeTabella As String = ""
        Dim nNewIndice As Integer = 0
        Dim strKeyZoomCliFor As String = ""
        Dim strKeyZoomArti As String = ""
        Dim strKeyZoomFase As String = ""
        Dim strCodiceLista As String = ""
        Dim strCriterio As String = ""
        Dim DtbRigGrid As New DataTable
        Dim DtbArtiList As New DataTable
        Dim oColonna As NTSGridColumn
        Dim oColonnaNum As NTSGridColumn

        Dim nCount As Integer
        Dim oDS As New DataSet

        Try
            'before grid config
            RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("GenerateList", ""))

            'recupero dataset griglia
            If Me.NTSGetCurrentDataRow() Is Nothing Then
                oApp.MsgBoxErr(oApp.Tr(Me, 130347967503464262, "Posizionarsi prima su una riga della griglia contenente un conto cliente/fornitore o un articolo"))
                Return False
            End If
            ' The current row's table supplies the column definitions and the data used to probe
            ' the column's contents.
            DtbRigGrid = Me.NTSGetCurrentDataRow().Table

            'se colonna contiene sottoconto o codice articolo
            If CType(Me.FocusedColumn, NTSGridColumn).NTSProgZoom.StartsWith("ZOOMANAGRA") = True Then
                strKeyZoomCliFor = Me.FocusedColumn.Name
            End If
            If CType(Me.FocusedColumn, NTSGridColumn).NTSProgZoom.StartsWith("ZOOMARTICO") = True Then
                strKeyZoomArti = Me.FocusedColumn.Name
            End If

            ' Only the first non-empty string value or non-zero numeric value is sent to
            ' ValCodiceDb. The column counts as an article or account column when that single
            ' lookup returns rows.
            If strKeyZoomCliFor = "" And strKeyZoomArti = "" Then
                If CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "S" Then
                    'Verifico se stringa si tratta di un codice articolo eventualmente formattato
                    drLoading = DtbRigGrid.Select(Me.FocusedColumn.Name & " <> ''")            'verifico se colonna testo contiene un codice articolo
                    If drLoading.Length > 0 Then
                        oMenu.ValCodiceDb(CStr(drLoading(0).Item(Me.FocusedColumn.Name)), CType(Me.GridControl.FindForm, FRM__CHIL).DittaCorrente, "ARTICO", "S", "", DtbArtiList, "", "", "")
                        If DtbArtiList.Rows.Count > 0 Then
                            strKeyZoomArti = Me.FocusedColumn.Name
                        End If
                    End If
                End If
                If CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "N" Then
                    drLoading = DtbRigGrid.Select(Me.FocusedColumn.Name & " <> 0")            'verifico se colonna numerica contiene un codice anagrafico
                    If drLoading.Length > 0 Then
                        oMenu.ValCodiceDb(CStr(drLoading(0).Item(Me.FocusedColumn.Name)), CType(Me.GridControl.FindForm, FRM__CHIL).DittaCorrente, "ANAGRA", "N", "", DtbArtiList, "", "", "")
                        If DtbArtiList.Rows.Count > 0 Then
                            strKeyZoomCliFor = Me.FocusedColumn.Name
                        End If
                    End If
                End If
            End If

            If strKeyZoomCliFor = "" And strKeyZoomArti = "" Then
                oApp.MsgBoxErr(oApp.Tr(Me, 130347959565855205, "La colonna di griglia su cui si è posizionati non sembra essere ne una colonna codice Cliente/Fornitore/Sottoconto ne codice Articolo"))
                Return False
            End If

            'se arti da classe e prog fasi allora cerco se esiste una colonna collegata al campo articolo che contine il campo fase
            If strKeyZoomArti <> "" Then
                ' Columns are scanned in order. The first one tied to the focused column through
                ' ArtiPerFase, or zoomed with ZOOMARTFASI, becomes the phase column.
                For Each oColonna In Me.Columns
                    If Not oColonna.ArtiPerFase Is Nothing AndAlso oColonna.ArtiPerFase.name = Me.FocusedColumn.Name Then
                        strKeyZoomFase = oColonna.Name
                        Exit For
                    ElseIf oColonna.NTSProgZoom.StartsWith("ZOOMARTFASI") = True Then
                        strKeyZoomFase = oColonna.Name
                        Exit For
                    End If
                Next
                'se la key fase è vuota allora cerco se esiste una colonna di tipo numerico con know how fase uguale a 9999
                If strKeyZoomFase = "" Then
                    For Each oColonnaNum In Me.Columns
                        If oColonnaNum.Name.Contains("fase") = True And oColonnaNum.NTSTipoColonna = "N" And oColonnaNum.dValoreMax = 9999 Then
                            strKeyZoomFase = oColonnaNum.Name
                            Exit For
                        End If
                    Next
                End If
            End If
            If strKeyZoomCliFor <> "" Then
                strCriterio = "C"
            End If
            If strKeyZoomArti <> "" Then
                strCriterio = "A"
            End If

            DtbArtiList.Clear()
            DtbArtiList = New DataTable
            nNewIndice = 1

            ' The proposed code is one more than the highest existing list code, or 1 when the
            ' table is empty. Existing codes 5 and 12 propose 13.
            If strCriterio = "C" Then
                'recupero nuovo ID lista
                oMenu.LeggiTabellaSemplice(CType(Me.GridControl.FindForm, FRM__CHIL).DittaCorrente, "TABLSEL", oDS, True, "")
                If oDS.Tables(0).Rows.Count > 0 Then
                    drLoading = oDS.Tables(0).Select("", "tb_codlsel DESC")
                    nNewIndice = CLN__STD.NTSCInt(drLoading(0).Item("tb_codlsel")) + 1
                End If
            Else
                'recupero nuovo ID lista
                oMenu.LeggiTabellaSemplice(CType(Me.GridControl.FindForm, FRM__CHIL).DittaCorrente, "TABLSAR", oDS, True, "")
                If oDS.Tables(0).Rows.Count > 0 Then
                    drLoading = oDS.Tables(0).Select("", "tb_codlsar DESC")
                    nNewIndice = CLN__STD.NTSCInt(drLoading(0).Item("tb_codlsar")) + 1
                End If
            End If

            'chiedo il numero progressivo da attribuire alla nuova lista
            strCodiceLista = oApp.InputBoxNew(oApp.Tr(Me, 130347961877781653, "Indicare il codice della lista da creare (una eventuale lista con lo stesso codice verrà sovrascritta)"), nNewIndice.ToString)
            ' An empty answer cancels. Any other answer must be a number from 1 to 9999, and the
            ' code given overwrites any existing list with that code.
            If strCodiceLista = "" Then Return False
            If Not IsNumeric(strCodiceLista) OrElse CLN__STD.NTSCInt(strCodiceLista) < 1 OrElse CLN__STD.NTSCInt(strCodiceLista) > 9999 Then
                oApp.MsgBoxErr(oApp.Tr(Me, 130347962557436275, "Il codice della lista deve essere un numero compreso tra 1 e 9999"))
                Return False
            End If
            nNewIndice = CLN__STD.NTSCInt(strCodiceLista)

            'chiedo il nome della nuova lista
            strNomeTabella = oApp.InputBoxNew(oApp.Tr(Me, 130347963463798389, "Inserire il titolo da assegnare alla lista:"), oDS.Tables(0).TableName)
            If strNomeTabella = "" Then Return False
            If strNomeTabella.Trim = "" Then
                strNomeTabella = "Lista n. " & nNewIndice.ToString
            End If

            DtbArtiList.Clear()
            DtbArtiList = New DataTable
            ' The list table's columns take the grid column names. The account and phase columns
            ' hold Integer values and the article column holds String values.
            If strKeyZoomCliFor <> "" Then DtbArtiList.Columns.Add(DtbRigGrid.Columns.Item(strKeyZoomCliFor).ColumnName, GetType(Integer))
            If strKeyZoomArti <> "" Then DtbArtiList.Columns.Add(DtbRigGrid.Columns.Item(strKeyZoomArti).ColumnName, GetType(String))
            If strKeyZoomFase <> "" Then DtbArtiList.Columns.Add(DtbRigGrid.Columns.Item(strKeyZoomFase).ColumnName, GetType(Integer))

            DtbArtiList.AcceptChanges()
            ' Copies the key, and the phase when one was found, from each view data row by row
            ' handle, so the list follows the rows the view currently holds.
            For nCount = 0 To Me.DataRowCount - 1
                DtbArtiList.Rows.Add(DtbArtiList.NewRow)
                If strKeyZoomCliFor <> "" Then DtbArtiList.Rows(DtbArtiList.Rows.Count - 1).Item(strKeyZoomCliFor) = GetRowCellValue(nCount, strKeyZoomCliFor)
                If strKeyZoomArti <> "" Then DtbArtiList.Rows(DtbArtiList.Rows.Count - 1).Item(strKeyZoomArti) = GetRowCellValue(nCount, strKeyZoomArti)
                If strKeyZoomFase <> "" Then DtbArtiList.Rows(DtbArtiList.Rows.Count - 1).Item(strKeyZoomFase) = GetRowCellValue(nCount, strKeyZoomFase)
            Next

            DtbArtiList.AcceptChanges()
            'genero lista con codici articolo/cliente-fornitore
            If strCriterio = "C" Then
                ' Both criteria call GeneraListaSel, and a False result ends without the success
                ' message. For articles, the phase column name is passed as well.
                If oMenu.GeneraListaSel(CType(Me.GridControl.FindForm, FRM__CHIL).DittaCorrente, strCriterio, strNomeTabella, nNewIndice, strKeyZoomCliFor, "", DtbArtiList) = False Then
                    Return False
                End If
            Else
                If oMenu.GeneraListaSel(CType(Me.GridControl.FindForm, FRM__CHIL).DittaCorrente, strCriterio, strNomeTabella, nNewIndice, strKeyZoomArti, strKeyZoomFase, DtbArtiList) = False Then
                    Return False
                End If
            End If

            oApp.MsgBoxInfo(oApp.Tr(Me, 130347964097993861, "Lista creata correttamente"))
            Return True
        Catch ex As Exception
            Dim StrError As String
            StrError = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            '85198 - Gestione memory leak su query
            DtbArtiList.Clear()

            'after grid config
            RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("GenerateList", ""))
        End Try
    End Function


End Class
