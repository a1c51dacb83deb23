' Supplies shared behaviour for child forms: filling and filtering the autocomplete popup, moving
' its selected row, a data hook that derived forms override, an admin viewer for raw bound data,
' an upper-cased caption, and recursive BeginInit/EndInit over the form's controls.
' AutocompleteShow gets rows through NTSGetDataAutocompletamento and stores them, with the query
' text, in frmAuto.dsData. It then calls frmAuto.Visualizza with a row filter built from the typed
' text. AutocompletaSpostaSu and AutocompletaSpostaGiu move the focused row in the grid that this
' fills. InitControlsBeginEndInit is called on the form first with bEnd False and then with bEnd
' True, and the bBeginEndInit flag keeps these calls paired.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Control
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports SytaVan.CLN__STD

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm
    '-----Variabili private-----
#Region "Metodi per gestione Autocompletamento"
    ''' <summary>
    ''' strPrgZoom is upper-cased and "ZOOM" is removed to get the table name, so "zoomArtico"
    ''' becomes "ARTICO". Any exception ends the method, and only its message is kept in a local
    ''' variable.
    ''' </summary>
    Public Sub AutocompleteShow(ByRef oCtrl As Control, ByVal strPrgZoom As String, ByVal strTesto As String, ByVal lTop As Integer, ByVal lLeft As Integer, ByVal lCtrlCallLeft As Integer, ByVal lCtrlCallWidth As Integer)
        Dim strTableName As String = ""
        Dim dsAuto As New DataSet : Dim strFiltroQueryCorrente As String = ""
        Dim bCrmUser As Boolean = False
        Dim fontSave As Font = Nothing
        Dim strFieldForDescrContains As String = ""
        Dim dtrCur As DataRow
        Try

            ' When CLN__STD.IsBis is set, the method returns before any popup work.
            If CLN__STD.IsBis Then Exit Sub

            ' The popup is initialised with this form's menu on first use, when its oApp is still
            ' Nothing.
            If frmAuto.oApp Is Nothing Then frmAuto.Init(Me.oMenu)
            strTableName = strPrgZoom.ToUpper.Replace("ZOOM", "")
            If Me.Name = "FRMMENU" Then
                strTableName = "MENUPOP"
            End If
            ' Rows cached for a different table are cleared, so the popup never lists rows from
            ' the previous table.
            If Not frmAuto.dsData Is Nothing AndAlso frmAuto.dsData.Tables.Count > 0 Then
                If frmAuto.dsData.Tables(0).TableName <> strTableName Then
                    frmAuto.dsData.Tables(0).Clear()
                End If
            End If
            ' Past three characters a text that extends the last queried text refilters the cached
            ' rows in memory. A query runs when the text does not extend it or the cache holds no
            ' table or another table. For example, "abc" always queries, "abcd" refilters and a
            ' pasted "xyzw" queries. Text starting with "RECENT:" always queries.
            If strTesto.Length > 3 And Not strTesto.StartsWith("RECENT:") And Not frmAuto.bQuerySempreSuDb Then
                ' The prefix test ignores case, so a cached "abc" also serves a typed "ABCD".
                If strTesto.StartsWith(frmAuto.strFiltroQueryIniziale, StringComparison.CurrentCultureIgnoreCase) Then
                    ' The jump skips the fetch, the cache update and the popup sizing, so the rows
                    ' already in frmAuto.dsData are only filtered again.
                    If Not frmAuto.dsData.Tables.Count = 0 AndAlso strTableName = frmAuto.dsData.Tables(0).TableName Then GoTo VisualizzaAuto
                End If
            End If
            If strTableName = "LEADS" Then
                ' Only LEADS lookups check whether the user is a CRM user, and the result is
                ' passed on to the data fetch.
                bCrmUser = oMenu.IsCrmUser(DittaCorrente, False, "", "", "", "")
            End If
            If strTableName = "ANAGCA2" Then
                strTableName = "ANAGCA"
            End If
            ' If the overridable fetch fails, the method returns and the popup and cache keep
            ' their current state.
            If Not NTSGetDataAutocompletamento(strTableName, strTesto, bCrmUser, dsAuto) Then Exit Sub
            If oApp.oGvar.strZoomScartaDescrPrefix <> "" Then
                ' Delete only marks an unchanged row as deleted and does not remove it from the
                ' collection, so deleting inside this loop is allowed. AcceptChanges then drops
                ' the marked rows, so the row count below covers only the rows that are kept.
                For Each dtrCur In dsAuto.Tables(0).Rows
                    If NTSCStr(dtrCur("tb_desc")).StartsWith(oApp.oGvar.strZoomScartaDescrPrefix, StringComparison.CurrentCultureIgnoreCase) Then dtrCur.Delete()
                Next
                dsAuto.AcceptChanges()
            End If

            If dsAuto Is Nothing Then
                Exit Sub
            End If
            If dsAuto.Tables.Count = 0 Then
                Exit Sub
            End If
            ' The table is renamed so that the cache test above and the Tables(strTableName)
            ' lookup below both find it.
            dsAuto.Tables(0).TableName = strTableName
            ' The text stored here is the prefix the next call compares against to decide whether
            ' it can reuse the cache.
            frmAuto.strFiltroQueryIniziale = strTesto
            frmAuto.dsData = dsAuto
            frmAuto.strTableName = strTableName
            dsAuto.Dispose()
            ' When the result is empty, the popup is hidden only in always-query mode. In the
            ' other mode the popup keeps whatever it showed before.
            If frmAuto.dsData.Tables(strTableName).Rows.Count = 0 Then
                If frmAuto.bQuerySempreSuDb Then
                    frmAuto.Hide()
                End If
                Exit Sub
            End If
            frmAuto.Top = 20
            ' The popup takes half the working height of the screen that holds this form, so a
            ' 1040-pixel working area gives 520.
            frmAuto.Height = Screen.FromControl(Me).WorkingArea.Height / 2
            ' In big-character or touch mode, or when the calling control's font is larger than
            ' 10, rows are 30 pixels high. The row font becomes size 10 and keeps its face, style
            ' and unit.
            If oApp.bBigChar Or oApp.bTouchScreen Or oCtrl.Font.Size > 10 Then
                frmAuto.grvData.RowHeight = 30
                fontSave = frmAuto.grvData.Appearance.Row.Font
                frmAuto.grvData.Appearance.Row.Font = New System.Drawing.Font(fontSave.Name, 10, fontSave.Style, fontSave.Unit)
            End If

' Reached after a fresh fetch or directly from the cache jump above.
VisualizzaAuto:
            ' A "RECENT:" request shows every cached row, because like '%' matches any description
            ' that is not null.
            If strTesto.StartsWith("RECENT:") Then
                frmAuto.Visualizza(oCtrl, "tb_desc like '%'", lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                Exit Sub
            End If
            ' In always-query mode the database has already filtered the rows, so they are shown
            ' without a row filter. MENUPOP is the exception and goes on to the local filters
            ' below.
            If frmAuto.bQuerySempreSuDb AndAlso Not strTableName = "MENUPOP" Then
                frmAuto.Visualizza(oCtrl, "", lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                Exit Sub
            End If
            'ANAGRA e LEADS -------------------------------------------------------------------------------------------------------------------------------
            If oApp.oGvar.nAutocompleteAnagraSuCod <> 0 AndAlso (strTableName = "ANAGRA" Or strTableName = "LEADS") Then
                ' Text that contains a dot or a space, or a table without an xx_where column, is
                ' matched on tb_desc. Otherwise the match uses xx_where. For example, "ROSSI"
                ' matches on xx_where, while "ROSSI M." matches on tb_desc.
                If strTesto.Contains(".") OrElse strTesto.Contains(" ") OrElse dsAuto Is Nothing OrElse frmAuto.dsData.Tables.Count = 0 OrElse Not frmAuto.dsData.Tables(0).Columns.Contains("xx_where") Then
                    strFieldForDescrContains = "tb_desc"
                Else
                    strFieldForDescrContains = "xx_where"
                End If
                ' Every term wraps the text in % so that it matches anywhere in the field. Setting
                ' 1 adds the second description and the sigla columns. Setting 2 also adds address
                ' and city. Any other non-zero value searches only the chosen column.
                Select Case oApp.oGvar.nAutocompleteAnagraSuCod
                    Case 1
                        frmAuto.Visualizza(oCtrl, strFieldForDescrContains & " like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " &
                                           " xx_descr2 like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " &
                                           " xx_siglaric like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                    Case 2
                        'Ovvero anche indirizzo e citta
                        frmAuto.Visualizza(oCtrl, strFieldForDescrContains & " like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " &
                                           " xx_descr2 like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " &
                                           " xx_siglaric like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " &
                                           " xx_indir like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " &
                                           " xx_citta like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                    Case Else
                        frmAuto.Visualizza(oCtrl, strFieldForDescrContains & " like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                End Select
                Exit Sub
            End If

            '---Autocompletamento su ARTICO o continuo con esatto o da capo a tutto----------------------------------------------------------
            If oApp.oGvar.nAutocompleteArticoSuCod <> 0 AndAlso (strTableName = "ARTICO" OrElse strTableName = "RETAILARTICO" _
                OrElse strTableName = "DISTBAS") Then
                ' Setting -1 matches the code only. Setting 2 matches the code, the alternate code
                ' or the description. Setting 3 matches the description or xx_desint. Any other
                ' non-zero value matches the code or the description. For example, with setting 2
                ' and text "123", the filter is tb_cod like '%123%' OR xx_codalt like '%123%' OR
                ' tb_desc like '%123%'.
                Select Case oApp.oGvar.nAutocompleteArticoSuCod
                    Case -1
                        frmAuto.Visualizza(oCtrl, "tb_cod like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                    Case 2
                        frmAuto.Visualizza(oCtrl, "tb_cod like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " & _
                                           "xx_codalt like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " & _
                                           "tb_desc like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                    Case 3
                        frmAuto.Visualizza(oCtrl, "tb_desc like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " & _
                                        "xx_desint like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                    Case Else
                        frmAuto.Visualizza(oCtrl, "tb_cod like " & CLN__STD.CStrSQL("%" & strTesto & "%") & " OR " & _
                                                   "tb_desc like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
                End Select
                Exit Sub
            End If
            '-----------------------------------------------------------------------------------------------------------------------
            If strTesto.Contains(".") OrElse strTesto.Contains(" ") OrElse dsAuto Is Nothing OrElse frmAuto.dsData.Tables.Count = 0 OrElse Not frmAuto.dsData.Tables(0).Columns.Contains("xx_where") Then
                frmAuto.Visualizza(oCtrl, "tb_desc like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
            Else
                frmAuto.Visualizza(oCtrl, "xx_where like " & CLN__STD.CStrSQL("%" & strTesto & "%"), lLeft, lTop, lCtrlCallLeft, lCtrlCallWidth)
            End If

        Catch ex As Exception
            Dim strErr As String
            strErr = ex.Message
        End Try


    End Sub
    ''' <summary>
    ''' Focus moves up one row and stops at row 0. Any exception is ignored.
    ''' </summary>
    Public Sub AutocompletaSpostaSu()
        Try
            If frmAuto.grvData.FocusedRowHandle > 0 Then frmAuto.grvData.FocusedRowHandle -= 1

        Catch
        End Try
    End Sub
    Public Sub AutocompletaSpostaGiu()
        Try
            ' Focus moves only from a data row that is not the last one. With 5 rows (handles 0 to
            ' 4), it moves only from handles 0 to 3. Negative handles never move.
            If frmAuto.grvData.FocusedRowHandle >= 0 And frmAuto.grvData.FocusedRowHandle < frmAuto.grvData.RowCount - 1 Then frmAuto.grvData.FocusedRowHandle += 1

        Catch
        End Try
    End Sub
#End Region

#Region "Metodi da reimplementare nei FORM derivati"
    ''' <summary>
    ''' Derived forms override this to supply their own rows. The base version asks oMenu for rows
    ''' of the current company, passing the form name. It returns False if that call fails, if it
    ''' yields Nothing, or if an exception occurs; an exception is first passed to GestError and
    ''' then the default False is returned.
    ''' </summary>
    Public Overridable Function NTSGetDataAutocompletamento(ByVal strTabName As String, ByVal strDescr As String, ByVal IsCrmUser As Boolean, ByRef dsOut As DataSet) As Boolean
        Try
            If Not Me.oMenu.GetDataAutocompletamento(strDittaCorrente, strTabName, strDescr, IsCrmUser, Me.Name, dsOut) Then Return False
            If dsOut Is Nothing Then Return False
            '----------------- Filtro Tipork su zoom tabella TABTPBF (ST_XXTPBF)
            If dsOut.Tables.Contains("TABTPBF") And NTSGetDataAutocompletamentoTipork.Trim() <> "" Then
                For Each dtrTmp As DataRow In dsOut.Tables("TABTPBF").Rows
                    If NTSCStr(dtrTmp("xx_hidden_tb_tiporkok")) <> "" Then
                        If Not NTSCStr(dtrTmp("xx_hidden_tb_tiporkok")).Contains(NTSGetDataAutocompletamentoTipork) Then dtrTmp.Delete()
                    End If
                Next
                dsOut.AcceptChanges()
            End If
            Return True
        Catch ex As Exception

            Dim strErr As String
            strErr = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function

#End Region
    Public Property HelpContext() As String
        Get
            Return strHelpContext
        End Get
        Set(ByVal Value As String)
            strHelpContext = Value
        End Set
    End Property

#Region "Procedure per ricavare informazioni sul programma corrente"
    ''' <summary>
    ''' GetServerClasseName runs before the version lookup. The message is shown only when bCustom
    ''' is False. An exception is passed to GestError and the function returns False.
    ''' </summary>
    Public Function GetFileVersion(ByVal bCustom As Boolean) As Boolean
        Dim strMsg As String = ""
        Try
            GetFileVersion = False
            GetServerClasseName()
            GetFileVersion = CLN__STD.GetFileVersion(bCustom, Me, oApp.ServerDir, strMsg)
            If Not bCustom Then oApp.MsgBoxInfo(strMsg)
        Catch ex As Exception
            Dim strErr As String
            strErr = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)

        End Try
    End Function
    Public Function GetReference(ByVal strDir As String, ByRef asm As Assembly, ByRef arOut As ArrayList) As Boolean
        Dim i As Integer = 0
        Dim strAppPath As String
        Dim strAppName As String = ""
        Dim strDllName As String = ""
        Try
            ' Any exception is passed to GestError, and the function then returns its default
            ' False.
            GetReference = CLN__STD.GetReference(strDir, asm, arOut)
        Catch ex As Exception
            Dim strErr As String
            strErr = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Opens a read-only, modal grid over the data behind the focused text box or grid, for
    ''' administrators only. Every early exit still passes through Finally, which disposes the
    ''' temporary grid and form.
    ''' </summary>
    Public Sub ShowDatatable()
        Dim controlFocused As Control = Nothing
        Dim frmTmp As New Form
        Dim dtgTmp As DataGridView
        dtgTmp = New DataGridView
        Try
            If Not CLN__STD.UserIsAdmin(oApp.User.Gruppo) Then
                oApp.MsgBoxErr(oApp.Tr(Me, 128678412104531250, "Funzione abilitata solo per amministratori"))
                Exit Sub
            End If
            controlFocused = NTSFindControlFocused(Me)
            If controlFocused Is Nothing Then
                oApp.MsgBoxErr(oApp.Tr(Me, 128933546457752221, "Posizionarsi prima su una griglia o su un campo testo"))
                Exit Sub
            End If
            ' The test is on the lower-cased type name, so every type whose full name contains
            ' "ntstextbox" or "ntsgrid" qualifies. This includes the numeric, string and date text
            ' boxes.
            If controlFocused.GetType.ToString.ToLower.IndexOf("ntstextbox") > -1 Or controlFocused.GetType.ToString.ToLower.IndexOf("ntsgrid") > -1 Then

            Else
                oApp.MsgBoxErr(oApp.Tr(Me, 128933546599322875, "Posizionarsi prima su una griglia o su un campo testo"))
                Exit Sub
            End If

            If controlFocused.DataBindings Is Nothing Then
                oApp.MsgBoxErr(oApp.Tr(Me, 128933549498708620, "Il controllo '|" & controlFocused.Name & "|' non è collegato ad un DataTable"))
                Exit Sub
            End If

            dtgTmp.Dock = DockStyle.Fill
            dtgTmp.AutoGenerateColumns = True
            dtgTmp.AllowUserToOrderColumns = True
            dtgTmp.ReadOnly = True
            If controlFocused.GetType.ToString.ToLower.IndexOf("ntstextbox") > -1 Then
                If controlFocused.DataBindings.Count = 0 Then
                    oApp.MsgBoxErr(oApp.Tr(Me, 128933549581369631, "Il controllo '|" & controlFocused.Name & "|' non è collegato ad un DataTable"))
                    Exit Sub
                End If
                ' A text box shows the data source of its first binding. A grid shows its own
                ' DataSource.
                dtgTmp.DataSource = controlFocused.DataBindings(0).DataSource

            Else
                dtgTmp.DataSource = CType(controlFocused, SytaVan.NTSGrid).DataSource

            End If
            AddHandler dtgTmp.DataError, AddressOf ShowDatatable_dtgTmp_DataError
            frmTmp.Text = "Dati grezzi contenuti nel Datatable "

            If dtgTmp.DataSource Is Nothing Then
                oApp.MsgBoxErr("Il controllo non è collegato a nessuna tabella")
                RemoveHandler dtgTmp.DataError, AddressOf ShowDatatable_dtgTmp_DataError
                Exit Sub
            End If
            ' The cast expects the grid's source to be a BindingSource. The caption gets the table
            ' name only when that BindingSource wraps a DataTable.
            If DirectCast(dtgTmp.DataSource, BindingSource).DataSource.GetType.ToString.ToLower.IndexOf("datatable") > -1 Then
                frmTmp.Text += "'" & DirectCast(DirectCast(dtgTmp.DataSource, BindingSource).DataSource, DataTable).TableName & "'"
            End If
            frmTmp.Controls.Add(dtgTmp)
            frmTmp.StartPosition = FormStartPosition.CenterScreen
            frmTmp.Left = 0
            frmTmp.Width = Screen.FromControl(Me).WorkingArea.Width
            ' The window is as wide as the screen's working area and three quarters of its height,
            ' so a height of 1040 gives 780.
            frmTmp.Height = Screen.FromControl(Me).WorkingArea.Height / 4 * 3

            ' The dialog is modal and owned by this form, so the handler is removed only after the
            ' user closes it.
            frmTmp.ShowDialog(Me)
            RemoveHandler dtgTmp.DataError, AddressOf ShowDatatable_dtgTmp_DataError

        Catch ex As Exception
            Dim strErr As String
            strErr = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)

        Finally
            dtgTmp.Dispose()
            dtgTmp = Nothing
            frmTmp.Dispose()
            frmTmp = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Handling DataError, even with an empty body, stops DataGridView from showing its default
    ''' error dialog for cells it cannot display.
    ''' </summary>
    Private Sub ShowDatatable_dtgTmp_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)

    End Sub
    ''' <summary>
    ''' Captions are stored upper-cased, so "Ordini" becomes "ORDINI". The two literal values tested
    ''' below are kept exactly as given.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            If Value = "@&§°" Or Value = "Business NET" Then
                MyBase.Text = Value
            Else
                MyBase.Text = Value.ToUpper
            End If
        End Set

    End Property

    Public Sub InitControlsBeginEndInit(ByRef ctrlStart As Control, ByVal bEnd As Boolean)
        Dim nCtrl As Integer
        Dim strTypeOfControl As String
        ' When called on the form itself, the flag allows a begin only after an end and an end
        ' only after a begin, so a repeated call of either kind does nothing. Recursive calls pass
        ' containers, whose names differ from the form's, so they skip this guard.
        If ctrlStart.Name = Me.Name And Not bEnd Then Me.Cursor = Windows.Forms.Cursors.WaitCursor
        If ctrlStart.Name = Me.Name Then
            If Not bEnd Then
                If Not bBeginEndInit Then
                    bBeginEndInit = True
                Else
                    Exit Sub
                End If
            Else
                If bBeginEndInit Then
                    bBeginEndInit = False
                Else
                    Exit Sub
                End If
            End If
        End If

        For nCtrl = 0 To ctrlStart.Controls.Count - 1
            ' Dispatch is on the exact full type name, so a control of any other type, derived
            ' ones included, falls to Case Else and is left untouched. The three text box type
            ' names are all cast to NTSTextBox.
            strTypeOfControl = ctrlStart.Controls(nCtrl).GetType.ToString
            Select Case strTypeOfControl
                Case "SytaVan.NTSGrid"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSGrid).EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSGrid).BeginInit()
                    End If
                Case "SytaVan.NTSCheckBox"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSCheckBox).Properties.EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSCheckBox).Properties.BeginInit()
                    End If
                Case "SytaVan.NTSTextBoxNum", "SytaVan.NTSTextBoxStr", "SytaVan.NTSTextBoxData"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSTextBox).Properties.EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSTextBox).Properties.BeginInit()
                    End If
                Case "SytaVan.NTSMemoBox"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSMemoBox).Properties.EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSMemoBox).Properties.BeginInit()
                    End If
                Case "SytaVan.NTSComboBox"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSComboBox).Properties.EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSComboBox).Properties.BeginInit()
                    End If
                Case "SytaVan.NTSRadioButton"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSRadioButton).Properties.EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSRadioButton).Properties.BeginInit()
                    End If
                Case "SytaVan.NTSPanel"
                    ' A panel named pnXXExt is skipped completely: neither it nor its children are
                    ' initialised.
                    If ctrlStart.Controls(nCtrl).Name = "pnXXExt" Then Continue For
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSPanel).EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSPanel).BeginInit()
                    End If
                    ' Panels, group boxes, tab controls and tab pages are walked recursively, so
                    ' nested controls receive the same call. Tab pages themselves get no BeginInit
                    ' or EndInit.
                    InitControlsBeginEndInit(ctrlStart.Controls(nCtrl), bEnd)
                Case "SytaVan.NTSGroupBox"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSGroupBox).EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSGroupBox).BeginInit()
                    End If
                    InitControlsBeginEndInit(ctrlStart.Controls(nCtrl), bEnd)
                Case "SytaVan.NTSTabControl"
                    If bEnd Then
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSTabControl).EndInit()
                    Else
                        DirectCast(ctrlStart.Controls(nCtrl), SytaVan.NTSTabControl).BeginInit()
                    End If
                    InitControlsBeginEndInit(ctrlStart.Controls(nCtrl), bEnd)
                Case "SytaVan.NTSTabPage"
                    InitControlsBeginEndInit(ctrlStart.Controls(nCtrl), bEnd)
                Case "DevExpress.XtraBars.BarDockControl", "DevExpress.XtraBars.Controls.DockedBarControl"
                Case "SytaVan.NTSLabel", "SytaVan.NTSButton"
                Case Else
            End Select
        Next
        ' After the first form-level end, a one-pixel label is docked at the top, only once while
        ' lbCol is Nothing. The text-changed handler then runs with no event arguments.
        If ctrlStart.Name = Me.Name And bEnd AndAlso lbCol Is Nothing Then
            lbCol = New NTSLabel
            lbCol.Name = "lbCol"
            lbCol.Parent = Me
            lbCol.Dock = DockStyle.Top
            lbCol.Height = 1
            FRM__CHIL_TextChanged(Me, Nothing)
        End If

        ' The wait cursor set at a form-level begin is cleared only at a form-level end.
        If ctrlStart.Name = Me.Name And bEnd Then Me.Cursor = Windows.Forms.Cursors.Default
    End Sub

End Class
