Imports SytaVan.CLN__STD
Imports SytaVan.CLN__STR
Imports SytaVan.CLS__LOG
#Region " NTS_Grid "
Partial Public Class NTSGridView
  Inherits DevExpress.XtraGrid.Views.Grid.GridView

#Region "NTSBeforeRowUpdate - BEGIN"

#End Region

#Region "Variabili globali - BEGIN"
#End Region

#Region "Filtri in testata - BEGIN"
  ' Gestione attuale della sola colonna acquisita da tastiera. Nel click dopo il salva riga sarà da gestire anche la riga corrente (FocusedRowHandle)

#End Region

#Region "Pannello laterale - BEGIN"


#End Region


#Region "Fixing layout - BEGIN"

  Public Sub GrupBoxApplica(ByVal dtrIn As DataRow)
    Dim i As Integer
    Dim aCol() As String
    Dim ex As Exception
    Dim strErrore As String

    Try

      RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("LoadLayout", ""))

      ' The saved value holds the column list after the first "|", with ";" between entries. A
      ' value without "|" throws here, and the outer Catch then clears strGroupByBoxCorrente.
      aCol = dtrIn("ui_valprop").ToString().Split("|")(1).Split(";")

      If aCol.Length = 0 Then Exit Try
      ' Sorting and filtering on columns are enabled when "*TOT*" appears anywhere in the saved
      ' value, not only as a whole entry.
      EnableColumnSortFilter(IIf(dtrIn("ui_valprop").ToString.IndexOf("*TOT*") > -1, True, False))

      ' reset della configurazione
      GroupSummary.Clear()

      'Inpostazione footer
      ActiveFilterEnabled = False
      ' Existing grouping, group summaries and column totals are cleared first, so only the
      ' entries of this layout apply. A column missing from the list keeps no total from the
      ' previous layout.
      ClearGrouping()
      bColumnfilter = True
      For i = 0 To Columns.Count - 1
        Columns(i).SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.None
      Next

      OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Default
      OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
      OptionsView.ShowGroupPanel = True
      ' The footer starts hidden and is turned on only when a "*TOT*" entry is met in the loop
      ' below.
      OptionsView.ShowFooter = False           'Mostro il footer se in array ci sono *TOT mentre faccio il ciclo del raggruppamento
      GroupFooterShowMode = (DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.Hidden)

      ' Entry kinds: "*TOT*" shows footer and group footers. "*G*name§n" adds a group summary of
      ' type n on column name. "*T*name§n" sets the footer summary type of that column. Anything
      ' else is a column name to group by. Example: "*G*qta§1" gives GroupSummary.Add(1, "qta",
      ' Columns("qta")).
      For i = 0 To aCol.Length - 1
        ' Each entry has its own Try, so an unknown column or a missing "§" skips only that entry
        ' and the rest of the layout is still applied.
        Try
          If aCol(i) = "*TOT*" Then
            OptionsView.ShowFooter = True
            GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.VisibleAlways
          ElseIf aCol(i).StartsWith("*G*") Then
            GroupSummary.Add(CInt(aCol(i).Split("§")(1)), aCol(i).Split("§")(0).Substring(3), Columns(aCol(i).Split("§")(0).Substring(3)))
          ElseIf aCol(i).StartsWith("*T*") Then
            Columns(aCol(i).Split("§")(0).Substring(3)).SummaryItem.SummaryType = CInt(aCol(i).Split("§")(1))

          Else
            Columns(aCol(i)).Group()
          End If
        Catch ex
        End Try
      Next
      ' Stored only after the loop. It must be the exact saved string, because GroupBoxCancella
      ' finds the layout row by equality on ui_valprop.
      strGroupByBoxCorrente = dtrIn("ui_valprop").ToString
      ExpandAllGroups()
    Catch ex
      strGroupByBoxCorrente = ""
      strErrore = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
    Finally
      ' Raised in Finally, so every NTSBeforeGridConfig is followed by NTSAfterGridConfig,
      ' including on early exit and on error.
      RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("LoadLayout", ""))
    End Try

  End Sub
  Public Sub GroupBoxCancella()
    Dim drAr() As DataRow
    Dim dtr As New DataTable
    Dim dttNtsGridctl As DataTable
    Dim strNomeProp As String
    Dim strParent As String
    Dim ex As Exception
    Dim strErrore As String
    Try
      strNomeProp = ""
      strParent = ""
      dttNtsGridctl = Nothing

      RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("DeleteLayout", ""))

      ' Exit Try on "No" still runs Finally, so the layout list is reloaded and the After event is
      ' raised even when nothing is deleted.
      If oApp.MsgBoxInfoYesNo_DefNo(oApp.Tr(Me, 128373578930942000, "Confermi la cancellazione del layout corrente?")) = DialogResult.No Then Exit Try
      'Cerco il layout
      drAr = CType(CType(Me.GridControl, NTSGrid).FindForm, FRM__CHIL).dttGctl.Select("ui_valprop = '" & Replace(strGroupByBoxCorrente, "'", "''") & "'")
      If drAr.Length > 0 Then
        strNomeProp = drAr(0).Item("ui_nomprop").ToString
        ' The row is only marked deleted in dttGctl; it is persisted only through
        ' GctlSaveConfigGrid below.
        drAr(0).Delete()
        dtr.Columns.Add("ui_ctrlType", GetType(String))
        dtr.Columns.Add("ui_ctrlname", GetType(String))
        dtr.Columns.Add("ui_gridcol", GetType(String))
        dtr.Columns.Add("ui_nomprop", GetType(String))
        dtr.Columns.Add("ui_valprop", GetType(String))

        dttNtsGridctl = CType(CType(Me.GridControl, NTSGrid).FindForm, FRM__CHIL).dttGctl
        drAr = dttNtsGridctl.Select("ui_ctrlname = '" & Name & "'")
        If drAr.Length > 0 Then
          ' One row is sent with the deleted property name, "." as grid column and "*" as value.
          ' It is saved only when a row for this control exists in dttGctl.
          dtr.Rows.Add(New Object() {drAr(0).Item("ui_ctrltype").ToString, drAr(0).Item("ui_ctrlname").ToString, ".", strNomeProp, "*"})
          strParent = drAr(0).Item("ui_parent").ToString
          oMenu.GctlSaveConfigGrid(dtr, CType(CType(Me.GridControl, NTSGrid).FindForm, FRM__CHIL).strNomeFile, CType(Me.GridControl.FindForm, FRM__CHIL).Name, CType(CType(Me.GridControl.FindForm, FRM__CHIL), FRM__CHIL).GctlTipoDoc, strParent)
        End If
      End If
      'alla posizione dove hai cangellato imposta l'order by a 0

      ClearGrouping()

      strGroupByBoxCorrente = ""
    Catch ex
      strErrore = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
    Finally
      ' xxMenu may be Nothing here, so it is checked before the layout list is refreshed.
      If Not (CType(Me.GridControl, NTSGrid).xxMenu Is Nothing) Then CType(Me.GridControl, NTSGrid).xxMenu.CaricaListaLayout()

      RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("DeleteLayout", ""))
    End Try
  End Sub
#End Region

#Region "Customizzazione Stampa - Footer (totali in testata di gruppo solo in visualizzazione)"

  Private Sub NTSGridView_CustomDrawFooterCell(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.FooterCellCustomDrawEventArgs) Handles Me.CustomDrawFooterCell
    ' Every column of this view must be an NTSGridColumn, otherwise the cast throws while drawing.
    ' Numeric totals are re-rendered through NTSCDec with the column's own DisplayFormat string.
    If CType(e.Column, NTSGridColumn).NTSTipoColonna = "N" Then e.Info.DisplayText = CLN__STD.NTSCDec(e.Info.Value).ToString(e.Column.DisplayFormat.FormatString)
  End Sub
  ''Esempio nel caso ci fosse bisogno stampare anche a livello riga 
  Private Sub NTSGridView_CustomDrawRowFooterCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.FooterCellCustomDrawEventArgs) Handles Me.CustomDrawRowFooterCell
    If CType(e.Column, NTSGridColumn).NTSTipoColonna = "N" Then e.Info.DisplayText = CLN__STD.NTSCDec(e.Info.Value).ToString(e.Column.DisplayFormat.FormatString)
  End Sub

#End Region

#Region "EndGrouping - BEGIN"
  Private Sub NTSGridView_EndGrouping(sender As Object, e As System.EventArgs) Handles Me.EndGrouping
    If (GroupCount = 0) Then
      OptionsView.ShowGroupPanel = False
      ' Tag holds the baseline Top of xxMenu. With no groups the menu returns to it, and it is
      ' assigned only when it differs.
      If CType(Me.GridControl, NTSGrid).xxMenu IsNot Nothing AndAlso CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Top <> NTSCInt(CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Tag) Then CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Top = NTSCInt(CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Tag)
    Else
      OptionsView.ShowGroupPanel = True
      If CType(Me.GridControl, NTSGrid).xxMenu Is Nothing Then Exit Sub
      If GroupCount = 1 Then
        ' With one group the menu is moved 21 below the baseline.
        CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Top = NTSCInt(CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Tag) + 21
      Else
        ' Example with Tag 0: 2 groups give 12 + 21 = 33. 3 groups give 12 + 31.5 = 43.5, which
        ' becomes 44 when stored in the Integer Top (round half to even).
        CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Top = NTSCInt(CType(CType(Me.GridControl, NTSGrid).xxMenu, Control).Tag) + 12 + (GroupCount * 10.5)
      End If
    End If
  End Sub
#End Region

#Region "Filtro date tastiera [InizializeDateFilter - SetupDateFilter - NTSGetColumnFilterStatus - RowUpdated - OnLoadingComplete - DropDown - FocusedRowChanged - Validating] - BEGIN"

  Public ReadOnly Property NTSGetColumnFilterStatus() As Boolean
    Get
      Return bColumnfilter
    End Get

  End Property
  Private Sub Me_BeforeLeaveRow(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowAllowEventArgs)
    ' Order of exits: single row, restore in progress, new row and non-data handles all leave
    ' without saving the cell or raising NTSBeforeRowUpdate.
    If Me.RowCount <= 1 Then Exit Sub

    If NTSRipristinoRigaInCorso Then Exit Sub

    If IS_bInGridNewRow Then
      ' Le griglie normali il focus lo lasciano su quella appena inserita, mentre le lookup se non erano in edting ( e questo è il caso), lo spostano automaticamente sulla state row.
      ' Se non lo considero così ha lo stesso comportamento delle griglie normali Ma deve avvisare tutti gli eventi che è nella
      ' new row, anche per non dare problemi al postback. (es: rowleave e rowupdating)
      Exit Sub
    End If

    ' Negative handles (group rows, new item row) have no data row to check.
    If Me.FocusedRowHandle < 0 Then Exit Sub

    ' The cell is saved before the form checks run, so the checks see the current edit.
    NTSSalvaCella()
    If Me.GridControl.FindForm IsNot Nothing AndAlso Not CType(Me.GridControl.FindForm, FRM__CHIL).GctlControllaOutNotEqual(Name) Then
      ' When a check fails the focus stays on the row and NTSBeforeRowUpdate is not raised.
      e.Allow = False ' Un controllo è fallito; non può uscire dalla riga
      Exit Sub
    End If

    RaiseEvent NTSBeforeRowUpdate(sender, e)

  End Sub
  Private Sub NTSGridView_RowUpdated(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowObjectEventArgs)
    RaiseEvent NTSRowUpdated(sender, e)
    AggiornaEdMemoDx(False)
  End Sub

  Private Sub Me_CellValueChanging(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)

    ' Memorizzo lo stato della cella che ha iniziato un processo di modifica. 
    ' La verità è la utilizzo con filtro
    strCellaCambiataDaTastiera = e.Column.Name
    ' Qui ho il valore della cella prima della modifica, utilizzabile per un rollback
    oCellaCambiataDaTastieraPrecValue = GetRowCellValue(Me.FocusedRowHandle, e.Column.Name)


    ' E il valore della cella che sto cambiando
    ' RichEdit, quando il campo è obbligatorio ed è vuoto, mi torna un Nothing.
    ' Ma così posso mettere null anche alle numeriche. Estetica della cella vuota meno soddisfacente, ma percorso così più pulito.
    Select Case CType(e.Column, NTSGridColumn).NTSTipoColonna
      ' For types other than N, D, S and M the proposed value keeps whatever the previous edit
      ' left.
      Case "N"
        oCellaCambiataDaTastieraNewProposedValue = NTSCDec(e.Value)
      Case "D"
        oCellaCambiataDaTastieraNewProposedValue = NTSCDate(e.Value)
      Case "S"
        oCellaCambiataDaTastieraNewProposedValue = e.Value
      Case "M"
        oCellaCambiataDaTastieraNewProposedValue = e.Value
    End Select

  End Sub
  Private Sub Me_CellValueChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
    ' Raised before the reset below, so handlers can still read the column name and the previous
    ' and proposed values.
    RaiseEvent NTSCellValueChanged(sender, e)
    ' Reset delle variabili appena utilizzate
    strCellaCambiataDaTastiera = ""
    oCellaCambiataDaTastieraPrecValue = Nothing
    oCellaCambiataDaTastieraNewProposedValue = Nothing
    ' The side memo list is refreshed after every committed cell change and after every row
    ' update.
    AggiornaEdMemoDx(False)
  End Sub

#End Region

#Region "Configurazione colonne NTS - Standard Setup Columns [NTSStandardSetupColumnsLoad - NTSStandardSetupColumnsSave - NTSStandardSetupColumnsRestore - NTSUtilizzaNewItemRow - NTSSaveColumnsSize - NTSLoadColumnsSize] - BEGIN"

  Public Sub NTSStandardSetupColumnsSave()
    Dim i As Integer
    ' dttProp must already exist. Rows and columns are both cleared, so repeated calls rebuild the
    ' same schema. Values are added in the same order as the columns.
    dttProp.Clear()
    dttProp.Columns.Clear()
    dttProp.Columns.Add("ui_colname", GetType(String))
    dttProp.Columns.Add("ui_descr", GetType(String))
    dttProp.Columns.Add("ui_visible", GetType(Boolean))
    dttProp.Columns.Add("ui_enable", GetType(Boolean))
    dttProp.Columns.Add("ui_tag", GetType(Object))
    dttProp.Columns.Add("ui_order", GetType(Integer))
    dttProp.Columns.Add("ui_orderOld", GetType(Integer))

    For i = 0 To Me.Columns.Count - 1
      ' Assegno a AbsoluteIndex il suo indice assoluto, per reimpostarlo in fase di ripristino
      CType(Me.Columns(i), NTSGridColumn).AbsoluteIndexSTD = Me.Columns(i).AbsoluteIndex
      dttProp.Rows.Add(Me.Columns(i).Name, Me.Columns(i).Caption, CType(Me.Columns(i), NTSGridColumn).Visible, CType(Me.Columns(i), NTSGridColumn).Enabled, Me.Columns(i).Tag, Me.Columns(i).VisibleIndex, CType(Me.Columns(i), NTSGridColumn).AbsoluteIndex)
    Next i

  End Sub

  Public Sub NTSStandardSetupColumnsRestore()
    Dim i As Integer
    Dim ngCol As NTSGridColumn
    Dim ex As Exception
    Dim strErrore As String

    Try
      For i = 0 To dttProp.Rows.Count - 1
        ' The lookup uses the lower-cased saved name, so column names must match in lower case.
        ' The first failing row stops the loop and later rows are not restored.
        ngCol = CType(Me.Columns(dttProp.Rows(i).Item("ui_colname").ToString.ToLower), NTSGridColumn)
        ngCol.Caption = dttProp.Rows(i).Item("ui_descr")
        If ngCol.Visible <> dttProp.Rows(i).Item("ui_visible") Then ngCol.Visible = dttProp.Rows(i).Item("ui_visible")
        If ngCol.Enabled <> dttProp.Rows(i).Item("ui_enable") Then ngCol.Enabled = dttProp.Rows(i).Item("ui_enable")
        ' VisibleIndex is restored before AbsoluteIndex, in the same pass over the rows.
        ngCol.VisibleIndex = dttProp.Rows(i).Item("ui_order")
        ngCol.AbsoluteIndex = dttProp.Rows(i).Item("ui_orderOld")
        ngCol.AbsoluteIndexSTD = dttProp.Rows(i).Item("ui_orderOld")
      Next i
    Catch ex
      ' i still holds the row that failed, so the message names that column.
      strErrore = GestError(ex, Me, "Colonna con errore: " + dttProp.Rows(i).Item("ui_colname").ToString.ToLower & vbCrLf & "(Probabilmente il nome della colonna non corrisponde al FieldName, oppure più colonne con lo stesso FieldName)", oApp.InfoError, oApp.ErrorLogFile, True)
    End Try
  End Sub

#End Region

#Region "Valida cella - Inseriti controlli standard lunghezza, min e max valore, nulla ammesso [NTSValidaCella - NTSCellaCambiata] - BEGIN"

  Private Sub NTSGridView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
  End Sub

  Public Sub NTSValidaCella(ByVal strColumn As String)
    Dim nMaxLen As Integer
    Dim strValue As String = ""

    ' Stored before any check, so handlers reached during validation can tell which column is
    ' being validated.
    NTSValidaCellaName = strColumn

    nMaxLen = CType(Me.Columns(strColumn), NTSGridColumn).nMaxLen

    ' Date columns never take the length check.
    If CType(Me.Columns(strColumn), NTSGridColumn).NTSTipoColonna = "D" Then nMaxLen = 0

    strValue = NTSCStr(GetRowCellValue(Me.FocusedRowHandle, strColumn))
    If nMaxLen <> 0 Then
      ' Example: nMaxLen 5 and "ABCDEFG" become "ABCDE".
      If strValue.Length > nMaxLen Then
        ' Non posso solo cambiare il valore visuale, modifichei anche il valore della cella, ma non verrà salvato (non condiviso con l'editor). 
        ' Quindi se poi esci dalla griglia verrà salvato il valore della edit, ovvero la stringa lunga...
        strValue = strValue.Substring(0, nMaxLen)
        Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, strValue)
      End If
    End If


    ' Dipendente dal tipo e dalle caratteristiche aggiuntive (? da vedere) e tutto il resto
    ' 1,2,3,4 - Credevo di poter validare su input prime, ma visto che pensa di non avere non solo cambiato ma anche nessuna tastiera, li validerò qui con la force
    Select Case CType(Me.Columns(strColumn), NTSGridColumn).NTSTipoColonna

      Case "N"
        ' Mi aspetto un numero, e che al limite lo tronchi. Non arrotondi.
        ' E non voglio che parta il validating memo perché non  ho mai perso il focus
        If Not CType(Me.Columns(strColumn).ColumnEdit, NTSRepositoryItemButtonEdit).CheckNum(GetRowCellValue(Me.FocusedRowHandle, strColumn), CType(Me.Columns(strColumn), NTSGridColumn)) Then
          ' Se è errato riporto il value al valore di partenza
          Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, CType(Me.Columns(strColumn), NTSGridColumn).dValoreMin)
        End If

      Case "D"
        ' La data è differente, debo capire se solo data o incluso l'orario; se così metterò i controlli del caso
        If CType(Me.Columns(strColumn), NTSGridColumn).strTipo = "D" Or CType(Me.Columns(strColumn), NTSGridColumn).strTipo = "X" Then
          If Not CType(Me.Columns(strColumn).ColumnEdit, NTSRepositoryItemButtonEdit).CheckData(GetRowCellValue(Me.FocusedRowHandle, strColumn), CType(Me.Columns(strColumn), NTSGridColumn), strValue) Then
            Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, CType(Me.Columns(strColumn), NTSGridColumn).dtValoreMin)
          End If
        Else
          If Not CType(Me.Columns(strColumn).ColumnEdit, NTSRepositoryItemButtonEdit).CheckData(GetRowCellValue(Me.FocusedRowHandle, strColumn).ToShortTimeString, CType(Me.Columns(strColumn), NTSGridColumn), strValue) Then
            Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, CType(Me.Columns(strColumn), NTSGridColumn).dtValoreMin)
          End If
        End If
      Case "S"
        ' Mi aspetto una stringa o un test alfanumerico
        If Not CType(Me.Columns(strColumn).ColumnEdit, NTSRepositoryItemButtonEdit).CheckStr(GetRowCellValue(Me.FocusedRowHandle, strColumn).ToString, CType(Me.Columns(strColumn), NTSGridColumn)) Then
          ' An invalid text becomes "" when nulls are allowed, otherwise ".".
          If CType(Me.Columns(strColumn), NTSGridColumn).bAllowNull Then
            Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, "")
          Else
            Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, ".")
          End If
        End If

      Case "M"
        If Not CType(Me.Columns(strColumn).ColumnEdit, NTSRepositoryItemMemoEdit).CheckStr(GetRowCellValue(Me.FocusedRowHandle, strColumn).ToString, CType(Me.Columns(strColumn), NTSGridColumn)) Then
          If CType(Me.Columns(strColumn), NTSGridColumn).bAllowNull Then
            Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, "")
          Else
            Me.SetRowCellValue(Me.FocusedRowHandle, strColumn, ".")
          End If
        End If
    End Select

    ' Raised after every validation with the final cell value, whether or not a check changed it.
    RaiseEvent NTSCellValueChanged(Me, New DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs(Me.FocusedRowHandle, Me.Columns(strColumn), GetRowCellValue(Me.FocusedRowHandle, strColumn)))
  End Sub
#End Region

#Region "NTSGetCurrentDataRow - BEGIN"
  Public Function NTSGetCurrentDataRow() As DataRow
    Return GetDataRow(Me.FocusedRowHandle)
  End Function

#End Region

#Region "Disposing - BEGIN"

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)

    If disposing Then
      ' Visto l'uso delle variabili in punti non locali meglio gestire il dispose a livello di form più alto, e se non è possibile allora a livello più basso.

      ' Devo andare a togliere gli eventi assegnati alle colonne, altrimenti non andrà mai il dispose quello delle colonne che chiama arriverà sempre
      For i As Integer = 0 To Me.Columns.Count - 1
        Me.Columns(0).Dispose()
      Next
      ' The side panel controls exist only when pnFill was created. Their handlers are removed
      ' before they are disposed.
      If pnFill IsNot Nothing Then
        RemoveHandler liMemoDx.SelectedIndexChanged, AddressOf liMemoDx_SelectedIndexChanged
        RemoveHandler liMemoDx.DrawItem, AddressOf liMemoDx_DrawItem
        RemoveHandler edFiltroDx.Enter, AddressOf edFiltroDx_Enter
        RemoveHandler edFiltroDx.Leave, AddressOf edFiltroDx_Leave
        RemoveHandler edFiltroDx.TextChanged, AddressOf edFiltroDx_TextChanged

        liMemoDx.Dispose()
        liMemoDx = Nothing
        edFiltroDx.Dispose()
        edFiltroDx = Nothing
        pnDx.Dispose()
        pnDx = Nothing
        pnFill.Dispose()
        pnFill = Nothing
      End If

      ' Le variabili d'appoggio stringa le cancello senza fare nothing per fare andare il garbage collector.
      ' La dim funzionerà solo se queste sono nulle e lette diverse volte, altrimenti impatterà e richiederne altre più e più volte.

      oMenu = Nothing
      oApp = Nothing
      strNomeCampo = Nothing
      strFindText = Nothing
      If mnuPop IsNot Nothing Then
        mnuPop.Dispose()
        mnuPop = Nothing
      End If
      strTextZoom = Nothing
      If liListCmb IsNot Nothing Then
        RemoveHandler liListCmb.VisibleChanged, AddressOf liListCmb_VisibleChanged
        RemoveHandler liListCmb.Click, AddressOf CloseliListCmb
        RemoveHandler liListCmb.SelectedValueChanged, AddressOf liListCmb_SelectedValueChanged
        ' The Click handler on the view was added together with liListCmb, so it is removed in the
        ' same block.
        RemoveHandler Me.Click, AddressOf CloseliListCmb
        liListCmb.Dispose()
        liListCmb = Nothing
      End If

      strColEdited = Nothing
      If Not dttProp Is Nothing Then
        dttProp.Clear()
        dttProp.Dispose()
        dttProp = Nothing
      End If

      ' Logo del filtro date in tastiera
      If oCellaCambiataDaTastieraPrecValue IsNot Nothing Then oCellaCambiataDaTastieraPrecValue = Nothing
      If oCellaCambiataDaTastieraNewProposedValue IsNot Nothing Then oCellaCambiataDaTastieraNewProposedValue = Nothing
      NTSValidaCellaName = Nothing

      strGroupByBoxCorrente = Nothing
      strCol = Nothing
      strLastCol = Nothing

      RemoveHandler Me.GotFocus, AddressOf Me_Enter
      RemoveHandler RowCellStyle, AddressOf Me_RowCellStyle

      RemoveHandler Me.KeyDown, AddressOf Me_KeyDown
      RemoveHandler Me.KeyUp, AddressOf Me_KeyUp
      RemoveHandler Me.Click, AddressOf Me_Click
      RemoveHandler Me.MouseDown, AddressOf Me_MouseDown
      RemoveHandler Me.InvalidValueException, AddressOf Me_InvalidValueException
      RemoveHandler Me.BeforeLeaveRow, AddressOf Me_BeforeLeaveRow
      RemoveHandler Me.FocusedRowChanged, AddressOf Me_FocusedRowChanged
      RemoveHandler Me.FocusedColumnChanged, AddressOf Me_FocusedColumnChanged
      RemoveHandler Me.CellValueChanged, AddressOf Me_CellValueChanged
      RemoveHandler Me.CellValueChanging, AddressOf Me_CellValueChanging
      RemoveHandler Me.RowUpdated, AddressOf NTSGridView_RowUpdated
      RemoveHandler LeftCoordChanged, AddressOf Me_LeftCoordChanged
      RemoveHandler TopRowChanged, AddressOf Me_TopRowChanged
      RemoveHandler Me.MouseWheel, AddressOf Me_MouseWheel
      RemoveHandler ColumnWidthChanged, AddressOf NTSGridView_ColumnWidthChanged

    End If
    ' Called in every case, including when disposing is False.
    MyBase.Dispose(disposing)
  End Sub 'Dispose

#End Region

  Public Overridable Sub NTSGridView_CustomFilterDialog(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomFilterDialogEventArgs) Handles Me.CustomFilterDialog
  End Sub

End Class
#End Region
