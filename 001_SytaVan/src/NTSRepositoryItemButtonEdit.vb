' Provides the button editor used by NTSGridColumn cells of an NTSGridView. It adds keyboard
' handling by column type, maximum-length limits, autocomplete and recent-value popups, a date
' picker, creation of new rows and validation. The constructor subscribes the item's own handlers,
' and each handler reaches the view, the grid and the hosting FRM__CHIL form (which owns the
' popup) through ColParent. Typing runs Me_KeyDown and Me_KeyPress. Leaving the cell runs
' NTSValidating, which checks the value with CheckNum, CheckStr or CheckData, stores accepted
' values through ControlRecentsSalva and runs the form script. Entering the cell sets bSelAll and
' strRecentPrecFilters, which later clicks and the recents key read.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls

''' <summary>
''' Each handler below receives the live cell editor as sender, so it casts sender to ButtonEdit, or
''' to MemoEdit for "M" columns, instead of using this repository item.
''' </summary>
Public Class NTSRepositoryItemButtonEdit
    Inherits DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit

    ''' <summary>
    ''' Column this editor serves and the route to its view, grid and hosting form; the Disposed
    ''' handler sets it back to Nothing.
    ''' </summary>
    Public ColParent As NTSGridColumn = Nothing
    ''' <summary>
    ''' Date picker built by Me_ButtonClick for "D" columns; only one is kept, because the previous
    ''' one is unhooked and disposed before a new one is created.
    ''' </summary>
    Private dtEdit As DateEdit
    ''' <summary>
    ''' Set on Enter so that the next Me_Click selects the whole text; a key press or a button click
    ''' clears it first, so the selection only happens for a click that directly follows entering
    ''' the cell.
    ''' </summary>
    Private bSelAll As Boolean = False
    ''' <summary>
    ''' Value of the preceding control, captured on Enter; it is the last segment of the recents key
    ''' in both AvviaPropostaRecent and ControlRecentsSalva, so recent values are kept apart for
    ''' each preceding value.
    ''' </summary>
    Private strRecentPrecFilters As String = ""

    ''' <summary>
    ''' Hooks the handlers to the repository item's events, which DevExpress raises with each cell
    ''' editor it creates as the sender.
    ''' </summary>
    Public Sub New(ByVal Parent As NTSGridColumn)
        MyBase.New()
        ' A RepositoryItemButtonEdit starts with one default button; hiding it leaves the cell
        ' without a visible button.
        If Buttons.Count > 0 Then
            Buttons(0).Visible = False
        End If
        ColParent = Parent
        AddHandler KeyDown, AddressOf Me_KeyDown
        AddHandler KeyPress, AddressOf Me_KeyPress
        AddHandler ButtonClick, AddressOf Me_ButtonClick
        AddHandler EditValueChanging, AddressOf Me_EditValueChanging
        AddHandler Click, AddressOf Me_Click
        AddHandler DoubleClick, AddressOf Me_DoubleClick
        AddHandler Enter, AddressOf NTSRepositoryItemButtonEdit_Enter
        AddHandler Validating, AddressOf NTSRepositoryItemButtonEdit_Validating
        AddHandler MouseDown, AddressOf Me_MouseDown
    End Sub

    ''' <summary>
    ''' Handles date shortcuts first, then popup navigation. It then rebuilds the text the keystroke
    ''' will produce, shows or hides the autocomplete popup and finally forwards the key to the
    ''' view. Keys that exit early (date shortcuts, and Up or Down while the popup is visible) never
    ''' reach the view's Me_KeyDown.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Any key cancels the pending select-all, so a click after typing leaves the caret where
        ' it is.
        bSelAll = False
        If ColParent.NTSTipoColonna = "D" Then
            Select Case e.KeyCode
                Case Keys.I
                    If DirectCast(sender, ButtonEdit).EditValue.ToString().Trim() = "" Then
                        DirectCast(sender, ButtonEdit).EditValue = CLN__STD.NTSCDate(Date.Now.ToShortDateString()).AddDays(-1)
                    Else
                        ' Stepping back is clamped to the fixed lower bound in the code: a value
                        ' at or below it is set to the bound instead of moving further back.
                        If CLN__STD.NTSCDate(DirectCast(sender, ButtonEdit).EditValue) > New Date(1900, 1, 1) Then
                            DirectCast(sender, ButtonEdit).EditValue = CLN__STD.NTSCDate(DirectCast(sender, ButtonEdit).EditValue).AddDays(-1)
                        Else
                            DirectCast(sender, ButtonEdit).EditValue = New Date(1900, 1, 1)
                        End If
                    End If
                    ' Marking the key handled stops the letter from also being typed into the date
                    ' text.
                    e.Handled = True
                    Exit Sub
                Case Keys.D
                    If DirectCast(sender, ButtonEdit).EditValue.ToString().Trim() = "" Then
                        DirectCast(sender, ButtonEdit).EditValue = CLN__STD.NTSCDate(Date.Now.ToShortDateString()).AddDays(1)
                    Else
                        ' Same clamp at the fixed upper bound when moving forward.
                        If CLN__STD.NTSCDate(DirectCast(sender, ButtonEdit).EditValue) < New Date(2099, 12, 31) Then
                            DirectCast(sender, ButtonEdit).EditValue = CLN__STD.NTSCDate(DirectCast(sender, ButtonEdit).EditValue).AddDays(1)
                        Else
                            DirectCast(sender, ButtonEdit).EditValue = New Date(2099, 12, 31)
                        End If
                    End If
                    e.Handled = True
                    Exit Sub
                Case Keys.O ' TODAY
                    DirectCast(sender, ButtonEdit).EditValue = CLN__STD.NTSCDate(Date.Now.ToShortDateString())
                    e.Handled = True
                    Exit Sub
            End Select

        End If
        ' Up, Down and Enter drive the autocomplete popup only when no modifier is held and
        ' frmAuto is visible; otherwise they fall through like any other key.
        If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
            Select Case e.KeyCode
                Case Keys.Down
                    If CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).frmAuto.Visible = True Then
                        CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).AutocompletaSpostaGiu()
                        e.Handled = True
                        Exit Sub
                    End If
                Case Keys.Up
                    If CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).frmAuto.Visible = True Then
                        CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).AutocompletaSpostaSu()
                        e.Handled = True
                        Exit Sub
                    End If
                ' Enter copies the highlighted popup value into the editor and hides the popup.
                ' The key is marked handled, which skips the autocomplete block below, but it is
                ' still forwarded to the view at the end.
                Case Keys.Enter
                    If CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).frmAuto.Visible = True Then
                        Try
                            CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).frmAuto.GetCurrentValue
                        Catch ex As Exception
                            'errore a caso
                        End Try
                        CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).frmAuto.Hide()
                        e.Handled = True
                    End If
            End Select
        End If

        ' KeyDown fires before the editor text changes, so this block rebuilds in NewValue the
        ' text the keystroke will produce and filters the popup with it. It runs only for enabled
        ' columns with a zoom program that AutocompleteCheck accepts, and any exception is
        ' ignored.
        If ColParent.Enabled AndAlso Not ColParent.strPrgZoom = "" AndAlso Not e.Handled Then
            If CType(ColParent.View.GridControl.FindForm, FRM__CHIL).AutocompleteCheck(ColParent.strPrgZoom) Then
                Try
                    Dim NewValue As String = CStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).EditValue)
                    Dim lTop As Integer = 0
                    Dim lLeft As Integer = 0

                    ' With Control held NewValue stays as it is, so shortcuts such as copy do not
                    ' alter it.
                    If Not e.Control Then
                        Select Case e.KeyCode
                            ' Selected text is removed; otherwise the character before the caret.
                            ' "ABCD" with the caret at 2 becomes "ACD".
                            Case Keys.Back
                                If Not CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectedText.Length = 0 Then
                                    NewValue = NewValue.Remove(CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart, CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionLength)
                                ElseIf Not CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart = CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).EditValue).Length Then
                                    NewValue = NewValue.Substring(0, CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart - 1) + NewValue.Substring(CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart)
                                Else
                                    NewValue = NewValue.Substring(0, NewValue.Length - 1)
                                End If
                            ' Delete removes the selected text, then the character at the caret
                            ' when the caret is not at the end.
                            Case Keys.Delete
                                If Not CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectedText.Length = 0 Then
                                    NewValue = NewValue.Replace(CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectedText, "")
                                End If
                                If CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart < CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).EditValue).Length Then
                                    NewValue = NewValue.Substring(0, CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart) + NewValue.Substring(CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart + 1)
                                End If
                            ' Navigation keys leave the text unchanged.
                            Case Keys.End, Keys.Home, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                            ' Any other key removes selected text and then inserts the character
                            ' returned by TrovaCarattere at the caret: "AB" with the caret at 1
                            ' and key C gives "ACB".
                            Case Else
                                If Not CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectedText.Length = 0 Then
                                    NewValue = NewValue.Replace(CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectedText, "")
                                End If
                                If Not CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart = CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).EditValue).Length Then
                                    NewValue = NewValue.Substring(0, CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart) + CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).TrovaCarattere(e) + NewValue.Substring(CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionStart)
                                Else
                                    NewValue = NewValue + CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).TrovaCarattere(e)
                                End If
                        End Select
                    End If

                    ' The popup opens only when the predicted text is longer than two characters
                    ' and the grid holds focus. The text must also be non-numeric, unless the zoom
                    ' is one of the three listed. For example, "AB" plus C gives "ABC" and opens
                    ' it, while "12" plus 3 gives "123" and hides it for other zooms.
                    If (NewValue.Length > 2 AndAlso ColParent.View.GridControl.ContainsFocus) AndAlso
                        ((Not IsNumeric(NewValue)) OrElse
                        ColParent.strPrgZoom = "ZOOMARTICO" OrElse ColParent.strPrgZoom = "ZOOMRETAILARTICO" OrElse
                        ColParent.strPrgZoom = "ZOOMTABCFAM") Then
                        Dim lCtrlLeft As Integer = 0
                        Dim lCtrlWidth As Integer = 0

                        AutocompleteCalcTopLeft(lTop, lLeft, lCtrlLeft, lCtrlWidth)

                        CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).AutocompleteShow(ColParent.View.GridControl, ColParent.strPrgZoom, NewValue, lTop, lLeft, lCtrlLeft, lCtrlWidth)
                        ' Focus goes to the grid and then back to the editor so typing continues
                        ' in the cell after the popup is shown.
                        ColParent.View.GridControl.Focus()
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Focus()
                    Else
                        CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).frmAuto.Hide()
                    End If
                Catch

                End Try
            End If
        End If
        ' Every key that did not exit early reaches the view's own key handling, carrying whatever
        ' Handled value was set above.
        DirectCast(ColParent.View, NTSGridView).Me_KeyDown(ColParent.View, e)
    End Sub

    ''' <summary>
    ''' Computes screen coordinates for the popup. It starts from the cell position given by
    ''' CalcolaTopLeft and adds 30 to Top. It adds the Top and Left of the grid and of each ancestor
    ''' except the outermost (the loop stops at the control with no parent), then the form's own Top
    ''' and Left. With lLeft 400 and column width 120, lCtrlLeft is 280 and lCtrlWidth is 133.
    ''' </summary>
    Private Sub AutocompleteCalcTopLeft(ByRef lTop As Integer, ByRef lLeft As Integer, ByRef lCtrlLeft As Integer, ByRef lCtrlWidth As Integer)
        Dim ctlG As Control = ColParent.View.GridControl
        DirectCast(ColParent.View, NTSGridView).CalcolaTopLeft(lTop, lLeft)

        lTop += 30
        While ctlG.Parent IsNot Nothing
            lTop += ctlG.Top
            lLeft += ctlG.Left
            ctlG = ctlG.Parent
        End While
        lTop += ColParent.View.GridControl.FindForm().Top
        lLeft += (CType(ColParent.View.GridControl.FindForm, FRM__CHIL)).Left
        lCtrlLeft = lLeft - ColParent.Width
        lCtrlWidth = ColParent.Width + 13
    End Sub

    ''' <summary>
    ''' Blocks typing beyond ColParent.nMaxLen, counting selected characters as replaceable, and
    ''' maps the decimal point for the it-IT culture. Backspace (code 8) always passes, so an
    ''' over-long value can still be shortened.
    ''' </summary>
    Private Sub Me_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        ' The numeric limit applies only while the current value is above zero. With nMaxLen 5,
        ' "12345" and nothing selected, 5 - 0 >= 5 blocks the key; selecting two digits gives 3,
        ' which lets it through.
        If ColParent.NTSTipoColonna = "N" And ColParent.nMaxLen <> 0 Then
            If Not ColParent.View.EditingValue Is Nothing AndAlso ColParent.View.EditingValue.ToString.Length - CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionLength >= ColParent.nMaxLen Then
                If Val(ColParent.View.EditingValue.ToString) > 0 Then
                    If Not Asc(e.KeyChar) = 8 Then
                        e.Handled = True
                    End If
                End If
            End If
        End If
        If ColParent.NTSTipoColonna = "N" Then
            ' Under it-IT the period key becomes a comma, the decimal separator there, but only
            ' while the current text already parses as a number.
            If e.KeyChar = "." Then
                If System.Threading.Thread.CurrentThread.CurrentCulture.ToString() = "it-IT" And IsNumeric(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) Then
                    e.KeyChar = ","c
                End If
            End If
        End If
        If (ColParent.NTSTipoColonna = "S" Or ColParent.NTSTipoColonna = "D") And ColParent.nMaxLen <> 0 Then
            If Not ColParent.View.EditingValue Is Nothing Then
                ' For date columns the string form of the value has ':' turned into '.' and
                ' "0.00.00" removed before measuring, so a zero time part printed with the date
                ' does not count toward nMaxLen.
                If ColParent.NTSTipoColonna = "D" Then
                    If ColParent.View.EditingValue.ToString().Replace(":", ".").Replace("0.00.00", "").Length - CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionLength >= ColParent.nMaxLen Then
                        If Not Asc(e.KeyChar) = 8 Then
                            e.Handled = True
                        End If
                    End If
                Else
                    If ColParent.View.EditingValue.ToString().Length - CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionLength >= ColParent.nMaxLen Then
                        If Not Asc(e.KeyChar) = 8 Then
                            e.Handled = True
                        End If
                    End If
                End If
            End If
        End If
        ' Memo columns apply the same rule with the sender cast to MemoEdit.
        If ColParent.NTSTipoColonna = "M" And ColParent.nMaxLen <> 0 Then
            If Not ColParent.View.EditingValue Is Nothing AndAlso ColParent.View.EditingValue.ToString().Length - CType(sender, DevExpress.XtraEditors.MemoEdit).SelectionLength >= ColParent.nMaxLen Then
                If Not Asc(e.KeyChar) = 8 Then
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right click opens the view's context menu when one is set; DoEvents lets pending window
    ''' messages be processed before the menu is shown.
    ''' </summary>
    Private Sub Me_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Not ColParent Is Nothing Then
                If Not (CType(ColParent.View, NTSGridView).NTSMenuContext Is Nothing) Then
                    Application.DoEvents()
                    CType(ColParent.View, NTSGridView).NTSShowContextMenu()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards the click to the view. If this is the first click after Enter, it selects all the
    ''' text unless a selection already exists. When the active editor is not a ButtonEdit the cast
    ''' throws, and SelectAll runs in the Catch instead.
    ''' </summary>
    Public Sub Me_Click(ByVal sender As Object, ByVal e As EventArgs)

        DirectCast(ColParent.View, NTSGridView).Me_Click(ColParent.View, e)
        If Me.bSelAll Then
            Me.bSelAll = False
            If Not (DirectCast(ColParent.View, NTSGridView).ActiveEditor Is Nothing) Then
                Try 'qua sel andava (che era giusto) ma selectall puntava alla cella prima della corrente (che sbagliava)
                    If (CType(DirectCast(ColParent.View, NTSGridView).ActiveEditor, DevExpress.XtraEditors.ButtonEdit)).SelectionLength = 0 Then
                        DirectCast(ColParent.View, NTSGridView).ActiveEditor.SelectAll()
                    End If
                Catch ex As Exception
                    DirectCast(ColParent.View, NTSGridView).ActiveEditor.SelectAll()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double click opens the recent-values popup for this cell.
    ''' </summary>
    Public Sub Me_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        AvviaPropostaRecent(sender)
    End Sub


    ''' <summary>
    ''' Builds the recents key by joining database name, current company, user name, file name, form
    ''' name, grid name, column name and strRecentPrecFilters with "|". It reads the stored list and
    ''' shows it in the autocomplete popup prefixed with "RECENT:". The key must match the one in
    ''' ControlRecentsSalva, or saved values are never found. Any failure is swallowed.
    ''' </summary>
    Public Sub AvviaPropostaRecent(ByVal sender As Object)
        Dim strAutCmp As String = ""
        Dim lTop As Integer = 0
        Dim lLeft As Integer = 0
        Dim f As FRM__CHIL

        'AutoComplete
        Try
            f = CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL)
            ' StyleAutocompleteRecent "N" turns the feature off, leaving strAutCmp empty so the
            ' popup is hidden.
            If f.oApp.StyleAutocompleteRecent <> "N" Then
                Dim strKey As String = CType(f.oMenu.oApp.Db, CLA__DBAS).Nome & "|" & f.DittaCorrente & "|" & f.oMenu.oApp.User.Nome & "|" & f.strNomeFile & "|" & f.Name & "|" & ColParent.View.GridControl.Name & "|" & ColParent.Name & "|" & strRecentPrecFilters
                f.oMenu.ControlRecentsGet(strKey, strAutCmp)
                If strAutCmp <> "" Then strAutCmp = "RECENT:" & strAutCmp
            End If

            ' The prefix alone has seven characters, so any non-empty list passes this test, and
            ' an empty list hides the popup.
            If strAutCmp.Length > 2 Then
                Dim lCtrlLeft As Integer = 0
                Dim lCtrlWidth As Integer = 0

                AutocompleteCalcTopLeft(lTop, lLeft, lCtrlLeft, lCtrlWidth)

                CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).AutocompleteShow(ColParent.View.GridControl, ColParent.strPrgZoom, strAutCmp, lTop, lLeft, lCtrlLeft, lCtrlWidth)
                ColParent.View.GridControl.Focus()
                ' When sender is Nothing only the grid receives focus.
                If Not sender Is Nothing Then
                    CType(sender, DevExpress.XtraEditors.ButtonEdit).Focus()
                End If
            Else
                CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).frmAuto.Hide()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Ignores clicks that come too soon after the cell was entered. Otherwise it opens a date
    ''' picker for date columns or sends F5 to the grid for other columns.
    ''' </summary>
    Public Sub Me_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Dim lTimeButtonClick As Long
        Try
            'su evento ONBUTTONCLICK leva il focus (col mouse) dal grid e l'escape sul filtro lo riporta subito al grid e non chiude il filtro
            'qua abbiamo messo il timer, ma perlomeno non causa problemi vari, anziché causare grane (perché il fatto si verifica solo se premi rapido l'escape)
            'è come se il doppio click esce e entra (a livello di sistema operativo) dalla finestra grid
            If Not ColParent Is Nothing Then
                ' ToFileTimeUtc counts 100-nanosecond units, so if lTimeEnter uses the same clock
                ' the threshold of 1,500,000 is 0.15 seconds. If this check throws, the click is
                ' processed normally.
                lTimeButtonClick = DateTime.Now.ToFileTimeUtc - ColParent.lTimeEnter
                If lTimeButtonClick < 1500000 Then
                    Exit Sub
                End If
            End If
        Catch
        End Try
        ' A button click cancels the pending select-all.
        Me.bSelAll = False
        If ColParent.NTSTipoColonna = "D" Then
            ' Sums the Top and Left of the grid and every ancestor, plus 50 on Top, and subtracts
            ' them from the cursor's screen position to place the zero-size picker under the
            ' cursor inside the grid.
            Dim iTop As Integer = 50
            Dim iLeft As Integer = 0
            Dim c As Control = ColParent.View.GridControl

            While Not c Is Nothing
                iTop += c.Top
                iLeft += c.Left
                c = c.Parent
            End While
            ' The previous picker is unhooked before disposal so its DateTimeChanged can no longer
            ' write into the cell.
            If Not Me.dtEdit Is Nothing Then
                RemoveHandler Me.dtEdit.DateTimeChanged, AddressOf Me.dtEdit_DateTimeChanged
                Me.dtEdit.Dispose()
            End If
            Me.dtEdit = New DateEdit()
            ' Zero size keeps the control itself invisible; only its dropdown calendar shows.
            Me.dtEdit.Height = 0
            Me.dtEdit.Width = 0
            Me.dtEdit.Top = System.Windows.Forms.Cursor.Position.Y - iTop
            Me.dtEdit.Left = System.Windows.Forms.Cursor.Position.X - iLeft
            ' The column header font is reused for the box, the dropdown and the dropdown header
            ' so the calendar matches the grid.
            Me.dtEdit.Properties.Appearance.Font = Me.ColParent.AppearanceHeader.Font
            Me.dtEdit.Properties.Appearance.Options.UseFont = True
            Me.dtEdit.Properties.AppearanceDropDown.Font = Me.ColParent.AppearanceHeader.Font
            Me.dtEdit.Properties.AppearanceDropDown.Options.UseFont = True
            Me.dtEdit.Properties.AppearanceDropDownHeader.Font = Me.ColParent.AppearanceHeader.Font
            Me.dtEdit.Properties.AppearanceDropDownHeader.Options.UseFont = True
            Me.dtEdit.Parent = ColParent.View.GridControl
            Me.dtEdit.TabStop = False
            ' An empty cell is first set to today, so the calendar opens on the current date.
            If ColParent.View.EditingValue Is Nothing Then
                ColParent.View.EditingValue = CLN__STD.NTSCDate(Date.Now.ToShortDateString())
                Me.dtEdit.Text = CStr(CLN__STD.NTSCDate(Date.Now.ToShortDateString()))
            Else
                Me.dtEdit.Text = ColParent.View.EditingValue.ToString()
            End If
            ' The handler is attached only after Text is set, so seeding the picker cannot push a
            ' value back into the cell.
            AddHandler Me.dtEdit.DateTimeChanged, AddressOf Me.dtEdit_DateTimeChanged
            Me.dtEdit.ShowPopup()
        Else
            ' Non-date columns send F5 to the grid's window handle, the same keystroke
            ' NTSValidating sends to run a zoom.
            NTSSendKeys.SendWait(ColParent.View.GridControl.Handle.ToInt32, "{F5}")
        End If
    End Sub

    ''' <summary>
    ''' A change typed into a row with a negative handle, such as the new-item row, becomes a real
    ''' new row that keeps the typed text. Nothing happens when the view shows no new-item row.
    ''' </summary>
    Public Sub Me_EditValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs)

        If ColParent.View.FocusedRowHandle < 0 Then
            If CType(ColParent.View, NTSGridView).OptionsView.NewItemRowPosition = NewItemRowPosition.None Then
                Exit Sub
            End If
            With ColParent
                ' These steps must run in this order. Cancel the keystroke on the new-item row and
                ' close the editor. Add and commit the row, then focus it, last in the data source.
                ' Reassign ColumnEdit so a fresh editor is built, and open it. The typed
                ' text is then copied in with the caret at the end.
                Me.CancelUpdate()
                .View.CloseEditor()
                .View.AddNewRow()
                .View.UpdateCurrentRow()
                ' The new row is taken to be last in the data source, so focus goes to the handle
                ' of source row count - 1; with 10 rows that is source row 9.
                .View.FocusedRowHandle = .View.GetRowHandle(.View.DataController.ListSourceRowCount - 1)
                .ColumnEdit = Nothing
                .ColumnEdit = Me
                .View.ShowEditorByMouse()
                If Not .View.ActiveEditor Is Nothing Then
                    CType(.View.ActiveEditor, DevExpress.XtraEditors.TextEdit).Text = CStr(e.NewValue)
                    CType(.View.ActiveEditor, DevExpress.XtraEditors.TextEdit).SelectionStart = CType(.View.ActiveEditor, DevExpress.XtraEditors.TextEdit).Text.Length
                End If

                ' Lets the view run its own new-row logic once the editor already holds the typed
                ' text.
                DirectCast(.View, NTSGridView).Me_NewRow()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Copies the picked date into the cell when it differs from the current value. For an empty,
    ''' editable cell a space is sent to the grid first and then the value is assigned; empty
    ''' read-only cells are left alone.
    ''' </summary>
    Private Sub dtEdit_DateTimeChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not Me.dtEdit Is Nothing Then
            If Not ColParent.View.EditingValue Is Nothing AndAlso ColParent.View.EditingValue.ToString() <> Me.dtEdit.Text Then
                ColParent.View.EditingValue = Me.dtEdit.Text
            ElseIf ColParent.View.EditingValue Is Nothing AndAlso ColParent.ReadOnly = False Then
                NTSSendKeys.SendWait(ColParent.View.GridControl.Handle.ToInt32, " ")
                ColParent.View.EditingValue = Me.dtEdit.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on entering the cell. It enables the first button of the column's NTSRepositoryItemText
    ''' and arms select-all. When the recent-values style is "S" and IsBis is false, it also
    ''' captures the preceding control's value for the recents key; otherwise strRecentPrecFilters
    ''' keeps its previous value. Errors are ignored.
    ''' </summary>
    Private Sub NTSRepositoryItemButtonEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        ColParent.NTSRepositoryItemText.Buttons(0).Enabled = True
        bSelAll = True
        Try
            If Me.Enabled And Not ColParent.strPrgZoom = "" And Not CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).oMenu Is Nothing Then
                If CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).AutocompleteCheck(ColParent.strPrgZoom) And CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).oApp.StyleAutocompleteRecent = "S" And Not CLN__STD.IsBis() Then
                    strRecentPrecFilters = CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).RecentsGetPrecCtrlValue(CInt(DirectCast(ColParent.View, NTSGridView).GridControl.TabIndex), ColParent.View.GridControl, ColParent.Name)
                End If
            End If
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' The Cancel flag is never set here, so focus leaves the cell even after an error message.
    ''' </summary>
    Public Sub NTSRepositoryItemButtonEdit_Validating(ByVal sender As Object, ByVal e As CancelEventArgs)
        NTSValidating(sender)
    End Sub

    ''' <summary>
    ''' Checks and normalizes the sender's text by column type when the cell is left, replacing
    ''' rejected input with the old value or a default. Accepted "N" and "S" values are saved as
    ''' recents. The form script runs last, unless a zoom request or an account lookup exits first.
    ''' </summary>
    Public Sub NTSValidating(ByVal sender As Object)
        Dim f As Form
        Dim strDataValore As String
        Dim nCont As Integer
        Dim decValue As Decimal

        ' Group rows and the new-item row have negative handles and are not validated.
        If ColParent.View.FocusedRowHandle < 0 Then
            Exit Sub
        End If

        'Controlliamo la lunghezza max (se <= 9999 (ZoomArticolo-> -999999999)
        CType(ColParent.View, NTSGridView).NTSCurrentCellEdit(ColParent.View.FocusedRowHandle, ColParent.FieldName)
        strDataValore = ""
        ' Over-long text is cut to nMaxLen: with nMaxLen 4, "ABCDE" becomes "ABCD". Numeric text
        ' is cut only when Val gives a non-zero number.
        If ColParent.nMaxLen <> 0 Then
            If CType(sender, DevExpress.XtraEditors.TextEdit).Text.Length > ColParent.nMaxLen Then
                If ColParent.NTSTipoColonna = "N" Then
                    If Val(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) <> 0 Then
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Substring(0, ColParent.nMaxLen)
                    End If
                ElseIf ColParent.NTSTipoColonna = "M" Then
                    CType(sender, DevExpress.XtraEditors.MemoEdit).Text = CType(sender, DevExpress.XtraEditors.MemoEdit).Text.Substring(0, ColParent.nMaxLen)
                Else
                    CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Substring(0, ColParent.nMaxLen)
                End If
            End If
        End If
        Select Case ColParent.NTSTipoColonna
            Case "N"
                If Not CType(sender, DevExpress.XtraEditors.ButtonEdit).Text Is Nothing Then
                    If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text <> "" Then
                        If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length > 0 Then
                            ' A trailing comma requests a zoom search. The text before the comma
                            ' goes to strTextZoom and bRunZoom is set; F5 is sent, and strTextZoom
                            ' is cleared after SendWait returns. For "ABC," the search text is
                            ' "ABC". The method then exits, so no check, recents save or script
                            ' runs.
                            If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Substring(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length - 1) = "," And ColParent.strPrgZoom.Trim <> "" Then
                                DirectCast(ColParent.View, NTSGridView).strTextZoom = CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Substring(0, CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length - 1)
                                DirectCast(ColParent.View, NTSGridView).bRunZoom = True
                                Try
                                    NTSSendKeys.SendWait(ColParent.View.GridControl.Handle.ToInt32, "{F5}")
                                Catch ex As Exception
                                    'qua ci va in errore perché fa vedere l'edit, ma è a caso
                                End Try
                                DirectCast(ColParent.View, NTSGridView).strTextZoom = ""
                                Exit Sub
                            ElseIf ColParent.strPrgZoom.Length > 9 And CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length < 7 And IsNumeric(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) Then
                                If (ColParent.strPrgZoom.Substring(0, 10).ToUpper() = "ZOOMANAGRA") And CInt(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) <> 0 Then
                                    If Not DirectCast(ColParent.View, NTSGridView).GridControl.FindForm() Is Nothing Then
                                        If Not CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).oMenu Is Nothing Then
                                            nCont = CInt(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text)
                                            If CInt(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) <> 0 Then
                                                If CInt(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) > 0 Then
                                                    ' A leading "+" looks the number up with
                                                    ' TrovaContoDaCodcontr. Other positive numbers go to
                                                    ' AggiungiMastroCF with "C", and negative numbers
                                                    ' with "F" and the absolute value, so "-15" passes
                                                    ' 15.
                                                    If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Substring(0, 1) = "+" Then
                                                        nCont = CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).oMenu.TrovaContoDaCodcontr(CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).DittaCorrente, nCont)
                                                    Else
                                                        nCont = (CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).oMenu.AggiungiMastroCF(CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).DittaCorrente, "C", nCont))
                                                    End If
                                                Else
                                                    nCont = (CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).oMenu.AggiungiMastroCF(CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).DittaCorrente, "F", nCont * -1))
                                                End If
                                                ' When the lookup changed the number, the new code
                                                ' replaces the text and is saved as a recent value.
                                                ' Validation stops there, without CheckNum or the
                                                ' script.
                                                If Not (nCont = CType(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text, Integer)) Then
                                                    CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = nCont.ToString
                                                    ControlRecentsSalva(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text)
                                                    Exit Sub
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If Not CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) = "" Then
                        ' Text is passed ByRef, so VB copies the rounded value from CheckNum back
                        ' into the editor. On rejection the old value is restored if it parses as
                        ' a decimal; otherwise dValoreMin is used.
                        If Not CheckNum(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text, ColParent) Then
                            If Not Decimal.TryParse(CStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).OldEditValue), decValue) Then
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = ColParent.dValoreMin.ToString()
                            Else
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).OldEditValue)
                            End If
                        End If
                        'Salva
                        ControlRecentsSalva(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text)
                    End If
                End If
            Case "S"
                If Not CType(sender, DevExpress.XtraEditors.ButtonEdit).Text Is Nothing Then
                    If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text <> "" Then
                        If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length > 0 Then

                            If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Substring(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length - 1) = "," And ColParent.strPrgZoom.Trim <> "" Then
                                DirectCast(ColParent.View, NTSGridView).strTextZoom = CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Substring(0, CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length - 1)
                                DirectCast(ColParent.View, NTSGridView).bRunZoom = True
                                Try
                                    NTSSendKeys.SendWait(ColParent.View.GridControl.Handle.ToInt32, "{F5}")
                                Catch ex As Exception
                                    'qua ci va in errore perché fa vedere l'edit, ma è a caso
                                End Try
                                DirectCast(ColParent.View, NTSGridView).strTextZoom = ""
                                Exit Sub
                            End If
                        End If
                    End If
                    ' An empty string fails only when the column disallows nulls. The old value is
                    ' then restored, or "." when there was none.
                    If Not CheckStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text, ColParent) Then
                        If Not CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).OldEditValue) = "" Then
                            CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).OldEditValue)
                        Else
                            CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = "."
                        End If
                    End If
                    'Salva
                    ControlRecentsSalva(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text)
                End If
            Case "M"
                ' Memo columns follow the same rule but are not saved as recents.
                If Not CheckStr(CType(sender, DevExpress.XtraEditors.MemoEdit).Text, ColParent) Then
                    If Not CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.MemoEdit).OldEditValue) = "" Then
                        CType(sender, DevExpress.XtraEditors.MemoEdit).Text = CStr(CType(sender, DevExpress.XtraEditors.MemoEdit).OldEditValue)
                    Else
                        CType(sender, DevExpress.XtraEditors.MemoEdit).Text = "."
                    End If
                End If
            Case "D"
                ' CheckData returns the expanded date text in strDataValore. On failure the old
                ' value is restored, or dtValoreMin as a short date when there was none.
                If Not CheckData(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text, ColParent, strDataValore) Then
                    If Not CLN__STD.NTSCStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).OldEditValue) = "" Then
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CStr(CType(sender, DevExpress.XtraEditors.ButtonEdit).OldEditValue)
                    Else
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = ColParent.dtValoreMin.ToShortDateString()
                    End If
                Else
                    ' After a successful check, a non-empty result replaces the text when the
                    ' typed text is not a date or names a different date; an empty result or empty
                    ' text clears the cell.
                    If Not strDataValore = "" And Not CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = "" Then
                        If IsDate(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) Then
                            If Not Date.Parse(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) = Date.Parse(strDataValore) Then
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = strDataValore
                            End If
                        Else
                            If strDataValore = "" Then
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = vbNullString
                            Else
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = strDataValore
                            End If
                        End If
                    Else
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = vbNullString
                    End If
                End If
        End Select
        ' The script name joins the view and column names, for example "gvMain_colA_Validating",
        ' and the script receives this repository item.
        f = ColParent.View.GridControl.FindForm()
        If Not f Is Nothing Then
            CType(f, FRM__CHIL).NTSScriptExec(ColParent.View.Name & "_" & ColParent.Name & "_Validating", Me, ColParent.Name)
            'nelEditor è NTSRepositoryItemButtonEdit
        End If
    End Sub

#Region "Controllo Inserimento valore"
    ''' <summary>
    ''' Parses strIn as a number and rounds it to the decimals shown in the column's DisplayFormat.
    ''' It then checks the result against dValoreMin and dValoreMax, and on success writes the
    ''' rounded value back to strIn. Each rejection shows a translated message and returns False. An
    ''' unexpected exception also ends with False, the function's default value.
    ''' </summary>
    Public Function CheckNum(ByRef strIn As String, ByVal dtrCol As NTSGridColumn) As Boolean
        Dim dValue As Decimal = Nothing
        Dim lCifreDecimali As Integer = 0
        Dim strFormatString As String = ""

        Try
            strFormatString = dtrCol.DisplayFormat.FormatString
            Try
                dValue = New Decimal(CDbl(strIn))
            Catch exArg As Exception
                dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 127791222120937500, "Nel campo '|" & dtrCol.strNomeCampo & "|' è possibile inserire solo numeri"))
                Return False
            End Try
            ' The decimals are the characters after the first '.' in the format: "#,##0.00" gives
            ' 2, so 3.14159 becomes 3.14. A format without '.' rounds to a whole number.
            If strFormatString.IndexOf(".") > -1 Then
                lCifreDecimali = strFormatString.Substring(strFormatString.IndexOf(".")).Length - 1
                dValue = CType(Math.Round(System.Convert.ToDouble(dValue), lCifreDecimali), Decimal)
            Else
                dValue = CType(Math.Round(System.Convert.ToDouble(dValue), 0), Decimal)
            End If

            If (Decimal.Compare(dValue, dtrCol.dValoreMin) < 0) Or (Decimal.Compare(dValue, dtrCol.dValoreMax) > 0) Then
                dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 127791222121093750, "Nel campo '|" & dtrCol.strNomeCampo & "|' il numero inserito è fuori dal range (minimo/massimo): |" & CStr(dtrCol.dValoreMin.ToString(strFormatString)) & "/" & CStr(dtrCol.dValoreMax.ToString(strFormatString)) & "|"))
                Return False
            Else
                ' strIn receives the rounded value formatted for the current culture.
                strIn = dValue.ToString()
                Return True
            End If
        Catch exArg As Exception
            dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 127791222121250000, "Errore in NTSRepositoryItemButtonEdit-CheckNum: |" & exArg.Message & "|"))
        End Try
    End Function

    ''' <summary>
    ''' The only rule: an empty string fails, with a message, when bAllowNull is false; every other
    ''' string passes.
    ''' </summary>
    Public Function CheckStr(ByVal strIn As String, ByVal dtrCol As NTSGridColumn) As Boolean

        If strIn = "" Then
            If Not dtrCol.bAllowNull Then
                dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 128933551239423125, "Inserire un valore nel campo '|" & dtrCol.strNomeCampo.ToUpper & "|'"))
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validates strIn for the column's strTipo and returns the expanded form in strOut. Empty
    ''' input passes, with strOut empty, when nulls are allowed. "D" uses CheckDate, "O" and "M" use
    ''' CheckTime, and "X" needs a date and a time separated by a space and checks both parts. Any
    ''' other strTipo leaves bRes False, so non-empty input fails without a message.
    ''' </summary>
    Public Function CheckData(ByVal strIn As String, ByVal dtrCol As NTSGridColumn, ByRef strOut As String) As Boolean

        Dim bRes As Boolean = False
        Dim strExpandedIn As String = ""

        Dim strTime As String = ""
        ' Position of the first space in the trimmed input, used to split "X" values into their
        ' date and time parts.
        Dim i As Integer = strIn.Trim().IndexOf(" ")

        If strIn.Trim() = "" Then
            If Not dtrCol.bAllowNull Then
                dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 127791222121406250, "Inserire una data nel campo '|" & dtrCol.strNomeCampo.ToUpper & "|'"))
                Return False
            End If
        Else
            'Le date datetime devono essere in questo formato: "DATA ORA" (tutto maiuscolo)
            If dtrCol.strTipo = "X" And i = -1 Then
                dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 127791222121562500, "Il valore inserito nel campo '|" & dtrCol.strNomeCampo.ToUpper & "|' (valore '|" & strIn & "|') non è corretto. |" & dtrCol.strErrorFormatData & "|"))
                Return False
            End If

            'Controllo del valore inserito
            strExpandedIn = strIn
            Select Case dtrCol.strTipo
                Case "D"
                    strExpandedIn = dtrCol.CheckDate(strExpandedIn, bRes)
                Case "O"
                    strExpandedIn = dtrCol.CheckTime(strExpandedIn, bRes)
                Case "M"
                    strExpandedIn = dtrCol.CheckTime(strExpandedIn, bRes)
                Case "X" 'Le date datetime devono essere in questo formato: "DATA ORA" (tutto maiuscolo)
                    If i = -1 Then
                    Else
                        ' For "X" the text after the first space is the time and the text before
                        ' it is the date. Both checks must pass, and the parts are rejoined with a
                        ' single space.
                        strTime = strExpandedIn.Substring(i + 1)
                        strExpandedIn = strExpandedIn.Substring(0, i)
                        strExpandedIn = dtrCol.CheckDate(strExpandedIn, bRes)
                        Dim bResTime As Boolean = False
                        strTime = dtrCol.CheckTime(strTime, bResTime)
                        bRes = bRes AndAlso bResTime
                        strExpandedIn = strExpandedIn & " " & strTime
                    End If
            End Select
            If Not bRes Then
                Return False
            End If
        End If


        ' The expanded value must lie between dtValoreMin and dtValoreMax inclusive; outside that
        ' range a message is shown.
        If Not strExpandedIn.Trim = "" Then
            If (System.DateTime.Compare(CLN__STD.NTSCDate(strExpandedIn), dtrCol.dtValoreMin) < 0) Or
                    (System.DateTime.Compare(CLN__STD.NTSCDate(strExpandedIn), dtrCol.dtValoreMax) > 0) Then
                dtrCol.oMenu.oApp.MsgBoxErr(dtrCol.oMenu.oApp.Tr(Me, 127791222121718750, "Nel campo '|" & dtrCol.strNomeCampo.ToUpper & "|' occorre inserire una data compresa tra |" & dtrCol.dtValoreMin.ToShortDateString() & "| e |" & dtrCol.dtValoreMax.ToShortDateString() & "|!"))
                Return False
            End If
            'Sino lo lasciamo cosi com'è e restituiamo il valore
        End If
        strOut = strExpandedIn
        Return True
    End Function

#End Region

    Private Sub NTSRepositoryItemButtonEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

    End Sub

    ''' <summary>
    ''' Breaks the link to the column and releases the picker, unhooking its handler before
    ''' disposing it.
    ''' </summary>
    Private Sub NTSRepositoryItemButtonEdit_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ColParent = Nothing
        If Not Me.dtEdit Is Nothing Then
            Try
                RemoveHandler dtEdit.DateTimeChanged, AddressOf Me.dtEdit_DateTimeChanged
            Catch

            End Try
            Me.dtEdit.Dispose()
            Me.dtEdit = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Mouse moves over the editor are forwarded to the grid so its own hover handling still runs.
    ''' </summary>
    Private Sub NTSRepositoryItemButtonEdit_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        CType(ColParent.View.GridControl, NTSGrid).NTSGrid_MouseMove(ColParent.View.GridControl, e)
    End Sub

    ''' <summary>
    ''' Saves strText under the same key that AvviaPropostaRecent reads. It saves only when the
    ''' recent-values style is not "N", the item is enabled and the column has a zoom program that
    ''' AutocompleteCheck accepts. Numbers are stored through CDblSQL and strings through CStrSQL.
    ''' Blank strings and other column types are not stored.
    ''' </summary>
    Public Sub ControlRecentsSalva(ByVal strText As String)
        Dim f As FRM__CHIL
        'AutoComplete
        If CType(DirectCast(ColParent.View, NTSGridView).GridControl.FindForm(), FRM__CHIL).oApp.StyleAutocompleteRecent = "N" Then
            'non salva
        Else
            If Me.Enabled And Not ColParent.strPrgZoom = "" Then
                f = CType(ColParent.View.GridControl.FindForm, FRM__CHIL)
                Select Case ColParent.NTSTipoColonna
                    Case "N" 'Numero
                        ' Comparing a Decimal with Nothing compares it with zero, so a value of 0
                        ' is not saved.
                        If Not CLN__STD.NTSCDec(strText) = Nothing Then
                            If Not (CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).AutocompleteCheck(ColParent.strPrgZoom)) Then
                                Exit Sub
                            End If
                            f.oMenu.ControlRecentsSave(CType(f.oMenu.oApp.Db, CLA__DBAS).Nome & "|" & f.DittaCorrente & "|" & f.oMenu.oApp.User.Nome & "|" & f.strNomeFile & "|" & f.Name & "|" & ColParent.View.GridControl.Name & "|" & ColParent.Name & "|" & strRecentPrecFilters, CLN__STD.CDblSQL(CLN__STD.NTSCDec(strText)))
                        End If
                    Case "S" 'Stringa
                        If Not strText.Trim = "" Then
                            If Not (CType(ColParent.View.GridControl.FindForm(), FRM__CHIL).AutocompleteCheck(ColParent.strPrgZoom)) Then
                                Exit Sub
                            End If
                            f.oMenu.ControlRecentsSave(CType(f.oMenu.oApp.Db, CLA__DBAS).Nome & "|" & f.DittaCorrente & "|" & f.oMenu.oApp.User.Nome & "|" & f.strNomeFile & "|" & f.Name & "|" & ColParent.View.GridControl.Name & "|" & ColParent.Name & "|" & strRecentPrecFilters, CLN__STD.CStrSQL(strText))
                        End If
                End Select

                f = Nothing
            End If
        End If
    End Sub

End Class
