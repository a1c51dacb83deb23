' Extends the grid column so one call to an NTSSetParam* method configures it as a text,
' multiline, numeric, date/time, check-box or combo column: each such method lower-cases Name and
' binds FieldName to it, stores the menu object and field label, sets strTipoColonna, installs a
' repository editor and, except on a repeated combo setup, sizes the column through
' CalcoloDimensioneColonna. The same methods create edZoomGest, a hidden NTSTextBoxStr that Nuovo,
' Apri and Zoom later feed with the focused cell's value after raising NTSZoomGest, so an
' NTSSetParam* call has to come before those three and before NTSSetParamZoom. CheckDate and
' CheckTime turn typed text into formatted date or time text and fall back to strOldValue on
' error; they rely on oApp, which only NTSSetParamDATA sets. Visible, Enabled and Width add
' repositioning, read-only colouring and scaling on top of the base column, and Dispose releases
' the editors, images and the hidden box.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Public Class NTSGridColumn
    Inherits DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' Enabled here goes through this class's own Enabled property, which makes the column
    ''' editable, sets the cell colour to BackColor2 and raises EnableChanged; the filter mode
    ''' chosen here is later switched to Value by SetRepository for columns that use the button text
    ''' editor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        AppearanceCell.Options.UseBackColor = True
        AppearanceCell.Options.UseTextOptions = True
        FilterMode = ColumnFilterMode.DisplayText

        Me.Enabled = True
        AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap

        bSizeWidthChanged = False
    End Sub
    ''' <summary>
    ''' The editor instances are kept in fields so a repeated NTSSetParam* call reuses an existing
    ''' editor instead of creating another, and so Dispose can release whichever ones were created.
    ''' </summary>
    Public WithEvents NTSRepositoryItemCheck As NTSRepositoryItemCheckEdit
    Public WithEvents NTSRepositoryItemText As NTSRepositoryItemButtonEdit
    Public WithEvents NTSRepositoryComboBox As NTSRepositoryItemComboBox
    Public WithEvents NTSRepositoryItemMemo As NTSRepositoryItemMemoEdit
    ''' <summary>
    ''' Raised by Nuovo with action "NEW" and by Apri with "OPEN"; a handler that sets ZoomHandled
    ''' makes Apri return at once and makes Nuovo skip edZoomGest.Nuovo, though Nuovo still runs its
    ''' clipboard step afterwards.
    ''' </summary>
    Public Event NTSZoomGest As NTSEventHandler
    ''' <summary>
    ''' Column kind letter set by the setup methods: "S" text, "M" multiline text, "N" numeric, "C"
    ''' check, "B" combo and "D" date/time; it selects the width rule in CalcoloDimensioneColonna,
    ''' gates IS_NTSComboGetItems and decides whether Dispose frees check images.
    ''' </summary>
    Private strTipoColonna As String = "S"
    Protected Friend oMenu As CLE__MENU
    ''' <summary>
    ''' Field label shown in error messages; while it is empty, CheckDate shows no message, the
    ''' Visible setter skips repositioning and disabling the column leaves its colour unchanged.
    ''' </summary>
    Public strNomeCampo As String = ""
    ''' <summary>
    ''' Zero means no length was given; a zero passed to the setup methods keeps the previous value,
    ''' and NTSSetParamZoom then falls back to the hidden box's own MaxLength.
    ''' </summary>
    Public nMaxLen As Integer = 0
    ''' <summary>
    ''' Value CheckDate and CheckTime hand back when input is rejected; CheckDate keeps the part
    ''' before its first space and CheckTime the part after it, so a date-and-time text yields the
    ''' matching half.
    ''' </summary>
    Protected Friend strOldValue As String = ""
    Protected Friend bKeydown As Boolean = False
    ''' <summary>
    ''' Zoom program name, stored trimmed and upper-case by NTSSetParamZoom and passed to
    ''' CLN__STD.NTSSetParam by the table-based setup methods; a non-empty name adds 15 units of
    ''' width, "ZOOMARTICO" selects a separate width rule, and "ZOOMARTICO" or "ZOOMANAGRA" enable
    ''' the clipboard step in Nuovo.
    ''' </summary>
    Protected Friend strPrgZoom As String = ""
    Public ReadOnly Property NTSProgZoom() As String
        Get
            Return strPrgZoom
        End Get
    End Property
    Protected Friend bRichiesto As Boolean = False
    ''' <summary>
    ''' The required colour comes from the grid's parent form, which must be an FRM__CHIL, otherwise
    ''' the cast throws.
    ''' </summary>
    Public Sub NTSSetRichiesto()
        bRichiesto = True
        Me.AppearanceCell.BackColor = CType(Me.View.GridControl.FindForm(), FRM__CHIL).rgbRichiesto
    End Sub
    ''' <summary>
    ''' The colour depends on ReadOnly at the moment of the call: editable columns return to
    ''' BackColor2 and read-only ones take the form's read-only colour; later changes of editability
    ''' go through Enabled, which sets its own colour.
    ''' </summary>
    Public Sub NTSResetRichiesto()
        bRichiesto = False
        ' APPEARANCE
        If Not Me.ReadOnly Then
            Me.AppearanceCell.BackColor = AppearanceCell.BackColor2
        Else
            Me.AppearanceCell.BackColor = CType(Me.View.GridControl.FindForm(), FRM__CHIL).rgbReadOnly
        End If
    End Sub
    ''' <summary>
    ''' Hidden text box that runs the NEW, OPEN and zoom actions for the column; it stays Nothing
    ''' until an NTSSetParam* method creates it.
    ''' </summary>
    Private edZoomGest As NTSTextBoxStr = Nothing
    ''' <summary>
    ''' Parks the hidden box inside the grid control, out of view at Top -100000 and out of the tab
    ''' order, so it can run its zoom logic without showing; it is configured with nMaxLen, or with
    ''' its own MaxLength when nMaxLen is still 0.
    ''' </summary>
    Public Sub NTSSetParamZoom(ByVal NomeProgrammaZoom As String)
        strPrgZoom = NomeProgrammaZoom.Trim.ToUpper
        edZoomGest.Parent = CType(Me.View.GridControl, System.Windows.Forms.Control)
        edZoomGest.TabStop = False
        edZoomGest.Visible = False
        edZoomGest.Top = -100000
        If nMaxLen = 0 Then
            edZoomGest.NTSSetParam(oMenu, strNomeCampo, edZoomGest.Properties.MaxLength)
        Else
            edZoomGest.NTSSetParam(oMenu, strNomeCampo, nMaxLen)
        End If
        edZoomGest.NTSSetParamZoom(strPrgZoom)
    End Sub
    Public NTSForzaVisZoom As Boolean = False
    Public EXT As Boolean = False
    Public AbsoluteIndexSTD As Integer = -1

    ''' <summary>
    ''' Passed through to edZoomGest before each NEW or OPEN action and released in Dispose.
    ''' </summary>
    Public CliePerDestdiv As Object = Nothing
    Public ArtiPerFase As Object = Nothing


    Public Sub Nuovo()
        CType(Me.View, NTSGridView).ValidateEditor()
        Dim PrgzoomOrig As String
        Dim NewArticolo() As String
        Dim Testo As String
        ' scateno evento
        Dim arg As New NTSEventArgs("NEW", NTSCStr(Me.View.EditingValue))
        RaiseEvent NTSZoomGest(Me, arg)
        ' When no handler takes the action, the hidden box receives the current editing text and
        ' the two pass-through objects and runs its own NEW action; it is given a fixed name the
        ' first time.
        If Not arg.ZoomHandled Then
            If edZoomGest.Name = "" Then
                edZoomGest.Name = "edZoomGest"
            End If
            edZoomGest.CliePerDestdiv = CliePerDestdiv
            edZoomGest.ArtiPerFase = ArtiPerFase
            edZoomGest.Text = NTSCStr(Me.View.EditingValue)
            edZoomGest.Nuovo()
        End If
        If Not IsBis() Then
            ' Padding to 10 then taking 10 characters keeps Substring from throwing on short names
            ' and compares only the first ten characters, e.g. an empty name becomes ten spaces
            ' and matches neither.
            PrgzoomOrig = Me.strPrgZoom.PadRight(10).Substring(0, 10)

            If PrgzoomOrig = "ZOOMARTICO" Or PrgzoomOrig = "ZOOMANAGRA" Then

                Testo = CType(Me.View, NTSGridView).oApp.NTSClipboard.PadRight(50)

                ' The clipboard text was padded to 50 characters so this seven-character test
                ' cannot throw on short text; for a clipboard holding "NTSNEW:X:ABC", Split gives
                ' "NTSNEW", "X" and "ABC" plus padding, and the trimmed "ABC" is written to the
                ' focused cell.
                If Testo.Substring(0, 7) = "NTSNEW:" Then
                    NewArticolo = Testo.Split(":")
                    If NewArticolo.Length > 2 Then

                        ' A negative row handle means the focus is not on a data row, so the grid
                        ' is focused and a "0" keystroke is sent to its window before the value is
                        ' written.
                        If Me.View.FocusedRowHandle < 0 Then
                            Me.View.Focus()
                            NTSSendKeys.SendWait(CInt(CType(Me.View.GridControl, System.Windows.Forms.Control).Handle), "0")
                        End If
                        Me.View.SetFocusedValue(NewArticolo(2).Trim)
                    End If
                    ' The clipboard is emptied whenever the prefix matched, even with too few
                    ' parts, so the marker is consumed once.
                    CType(Me.View, NTSGridView).oApp.NTSClipboard = ""
                End If

            End If
        End If
        ' Focus returns to the grid whether or not a handler took the action.
        Me.View.Focus()
    End Sub

    Public Sub Apri()

        Dim arg As NTSEventArgs
        Dim sApri As String
        CType(Me.View, NTSGridView).ValidateEditor()
        ' The value to open is the editor text by default.
        sApri = NTSCStr(Me.View.EditingValue)
        If Me.View.EditingValue Is Nothing And IsBis() Then
            ' With no editor value and IsBis() true, the value is read from the focused row's cell
            ' using the column Name as the field, which works because setup made FieldName equal
            ' to Name.
            sApri = Me.View.GetRowCellValue(Me.View.FocusedRowHandle, Me.View.FocusedColumn.Name)
        End If
        arg = New NTSEventArgs("OPEN", sApri)

        ' scateno evento
        RaiseEvent NTSZoomGest(Me, arg)
        ' A handler that sets ZoomHandled fully replaces the default open.
        If arg.ZoomHandled Then
            Exit Sub
        End If
        CType(Me.View, NTSGridView).ValidateEditor()
        If edZoomGest.Name = "" Then
            edZoomGest.Name = "edZoomGest"
        End If
        edZoomGest.CliePerDestdiv = CliePerDestdiv
        edZoomGest.ArtiPerFase = ArtiPerFase
        edZoomGest.Text = sApri
        ' The condition is true when the focused column is read-only or the view is disabled; in
        ' that case the focused cell's value replaces the editor text given to the hidden box.
        If Not ((Not Me.View.FocusedColumn.ReadOnly) And CType(Me.View, NTSGridView).Enabled) Then
            edZoomGest.Text = NTSCStr(Me.View.FocusedValue)
        End If
        edZoomGest.Apri(False)
    End Sub

    ''' <summary>
    ''' The hidden box runs the zoom with the view's bRunZoom and strTextZoom; the result is written
    ''' back to the focused cell only when the text changed or bRunZoom is set, so a zoom returning
    ''' the unchanged text with bRunZoom False leaves the cell alone and just refocuses the grid.
    ''' </summary>
    Public Sub Zoom()
        Dim StrOld As String

        If edZoomGest.Name = "" Then
            edZoomGest.Name = "edZoomGest"
        End If
        ' When the focused cell holds no value the zoom starts from an empty string; otherwise
        ' from the editor text.
        If Me.View.FocusedValue Is Nothing Then
            edZoomGest.Text = ""
        Else
            edZoomGest.Text = NTSCStr(Me.View.EditingValue)
        End If


        StrOld = edZoomGest.Text
        edZoomGest.bRunZoom = CType(Me.View, NTSGridView).bRunZoom
        edZoomGest.strTextZoom = CType(Me.View, NTSGridView).strTextZoom
        edZoomGest.Zoom()
        If edZoomGest.Text <> StrOld Or CType(Me.View, NTSGridView).bRunZoom Then
            ' Off a data row, the column's editor gets a synthetic EditValueChanging call before
            ' the value is set: editors are told apart by a substring of their type name, the
            ' button, memo and check editors get " " and the combo gets "0", and any other editor
            ' is replaced by a "0" keystroke sent to the grid window.
            If Me.View.FocusedRowHandle < 0 Then
                Me.View.Focus()
                If ColumnEdit.GetType().ToString.IndexOf("NTSRepositoryItemButtonEdit") > -1 Then
                    CType(ColumnEdit, NTSRepositoryItemButtonEdit).Me_EditValueChanging(ColumnEdit, New Controls.ChangingEventArgs(" ", " "))
                ElseIf ColumnEdit.GetType().ToString.IndexOf("NTSRepositoryItemMemoEdit") > -1 Then
                    CType(ColumnEdit, NTSRepositoryItemMemoEdit).Me_EditValueChanging(ColumnEdit, New Controls.ChangingEventArgs(" ", " "))
                ElseIf ColumnEdit.GetType().ToString.IndexOf("NTSRepositoryItemCheckEdit") > -1 Then
                    CType(ColumnEdit, NTSRepositoryItemCheckEdit).Me_EditValueChanging(ColumnEdit, New Controls.ChangingEventArgs(" ", " "))
                ElseIf ColumnEdit.GetType().ToString.IndexOf("NTSRepositoryItemComboBox") > -1 Then
                    CType(ColumnEdit, NTSRepositoryItemComboBox).Me_EditValueChanging(ColumnEdit, New Controls.ChangingEventArgs("0", "0"))
                Else
                    NTSSendKeys.SendWait(CInt(CType(Me.View.GridControl, System.Windows.Forms.Control).Handle), "0")
                End If
            End If
            Me.View.SetFocusedValue(edZoomGest.Text)

            ' salvo il valore nella lista dei recents se il campo è di ricerca
            If Not Me.ColumnEdit Is Nothing AndAlso ColumnEditName = "NTSRepositoryItemText" Then
                DirectCast(ColumnEdit, NTSRepositoryItemButtonEdit).ControlRecentsSalva(edZoomGest.Text)
            End If
        End If
        Me.View.Focus()
    End Sub
    ''' <summary>
    ''' Returns the kind letter described at strTipoColonna.
    ''' </summary>
    Public ReadOnly Property NTSTipoColonna() As String
        Get
            Return strTipoColonna
        End Get
    End Property

    ''' <summary>
    ''' Date/time subtype: "D" date, "O" time with seconds, "M" hours and minutes, "X" date plus
    ''' time, set by NTSSetParamDATA; non-date columns keep the default "D", which
    ''' CalcoloDimensioneColonna reads only for date columns and CheckTime uses to choose its
    ''' message.
    ''' </summary>
    Protected Friend strTipo As String = "D"
    Public ReadOnly Property NTSTipoColonnaDateTime() As String
        Get
            Return strTipo
        End Get
    End Property
    ''' <summary>
    ''' Cached from the form the first time the Visible setter finds a visible predecessor; once
    ''' True it is not read again.
    ''' </summary>
    Private bFormNTSActiveFirstOccured As Boolean = False
    ''' <summary>
    ''' Installs the button text editor used by text, table, numeric and date columns. Its
    ''' EditFormat copies the column's DisplayFormat string at call time, which is why the numeric
    ''' and date setups set DisplayFormat before calling here. Filtering switches to raw values.
    ''' When the view has an NTSMenuContext, empty context menus are attached only if the editor has
    ''' none yet, so repeated calls keep existing menus.
    ''' </summary>
    Public Sub SetRepository()
        Me.ShowButtonMode = ShowButtonModeEnum.ShowOnlyInEditor

        If NTSRepositoryItemText Is Nothing Then NTSRepositoryItemText = New NTSRepositoryItemButtonEdit(Me)
        NTSRepositoryItemText.AutoHeight = False
        NTSRepositoryItemText.Name = "NTSRepositoryItemText"

        NTSRepositoryItemText.EditFormat.FormatType = FormatType.Custom
        NTSRepositoryItemText.EditFormat.FormatString = Me.DisplayFormat.FormatString
        NTSRepositoryItemText.NullText = "" 'non devo scrivere il valore null dentro
        Me.AppearanceCell.Options.UseBackColor = True
        Me.ColumnEdit = NTSRepositoryItemText
        Me.FilterMode = ColumnFilterMode.Value
        If Not CType(Me.View, NTSGridView).NTSMenuContext Is Nothing Then
            If NTSRepositoryItemText.ContextMenu Is Nothing Then
                NTSRepositoryItemText.ContextMenu = New ContextMenu
            End If
            If NTSRepositoryItemText.ContextMenuStrip Is Nothing Then
                NTSRepositoryItemText.ContextMenuStrip = New ContextMenuStrip
            End If
        End If

    End Sub
    Public Sub NTSSetParamSTR(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal LunghezzaMassima As Integer)
        ' Goes straight to the five-argument overload with nulls allowed and multiline off, so the
        ' "_note" rule of the four-argument overload does not apply here.
        NTSSetParamSTR(Menu, NomeCampo, LunghezzaMassima, True, False)
    End Sub

    Public Sub NTSSetParamSTR(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal LunghezzaMassima As Integer, ByVal AccettaNull As Boolean)
        ' Multiline is chosen only when no length is given, nulls are allowed and the column name
        ' ends with "_note" in any letter case: "xx_NOTE" with length 0 becomes multiline, the
        ' same name with length 40 stays single-line.
        If LunghezzaMassima = 0 AndAlso AccettaNull Then
            If Me.Name.EndsWith("_note", StringComparison.CurrentCultureIgnoreCase) Then
                NTSSetParamSTR(Menu, NomeCampo, LunghezzaMassima, AccettaNull, True)
                Exit Sub
            End If
        End If
        NTSSetParamSTR(Menu, NomeCampo, LunghezzaMassima, AccettaNull, False)
    End Sub

    Public Sub NTSSetParamSTR(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal LunghezzaMassima As Integer, ByVal AccettaNull As Boolean, ByVal bMemoMultiline As Boolean)
        ' The hidden box is created first so later zoom calls have an object to use.
        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        strTipoColonna = "S"
        If bMemoMultiline Then
            strTipoColonna = "M"
        End If

        ' FieldName follows the lower-cased Name, which is also what Apri uses to read a cell by
        ' column name.
        Me.Name = Me.Name.ToLower
        Me.FieldName = Me.Name
        Me.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
        ' Single-line columns stop wrapping; multiline ones keep the word wrap set in the
        ' constructor.
        If Not bMemoMultiline Then
            Me.AppearanceCell.TextOptions.WordWrap = WordWrap.NoWrap
        End If
        strNomeCampo = NomeCampo.Trim
        If LunghezzaMassima <> 0 Then nMaxLen = LunghezzaMassima
        oMenu = Menu
        ' Width is computed after nMaxLen and before the editor is chosen; strPrgZoom is whatever
        ' it already held, so the 15-unit zoom allowance applies only if a zoom program was set
        ' earlier.
        CalcoloDimensioneColonna()

        bAllowNull = AccettaNull

        If strTipoColonna = "M" Then 'TESTO MULTILINEA
            ' The memo editor mirrors SetRepository's text setup but keeps the column's current
            ' filter mode and carries its own name.
            If NTSRepositoryItemMemo Is Nothing Then NTSRepositoryItemMemo = New NTSRepositoryItemMemoEdit(Me)
            NTSRepositoryItemMemo.AutoHeight = False
            NTSRepositoryItemMemo.Name = "NTSRepositoryItemMemoEdit"

            NTSRepositoryItemMemo.EditFormat.FormatType = FormatType.Custom
            NTSRepositoryItemMemo.EditFormat.FormatString = Me.DisplayFormat.FormatString
            NTSRepositoryItemMemo.NullText = "" 'non devo scrivere il valore null dentro
            Me.AppearanceCell.Options.UseBackColor = True
            Me.ColumnEdit = NTSRepositoryItemMemo
            If Not CType(Me.View, NTSGridView).NTSMenuContext Is Nothing Then
                If NTSRepositoryItemMemo.ContextMenu Is Nothing Then
                    NTSRepositoryItemMemo.ContextMenu = New ContextMenu
                End If
                If NTSRepositoryItemMemo.ContextMenuStrip Is Nothing Then
                    NTSRepositoryItemMemo.ContextMenuStrip = New ContextMenuStrip
                End If
            End If


        Else
            Me.SetRepository()
        End If

    End Sub

    Public Sub NTSSetParamSTRTabe(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal nConstTabe As Integer, ByVal AccettaNull As Boolean)
        Dim lenCamp As Integer
        Dim strFormato As String
        Dim nMin As Decimal
        Dim nMax As Decimal
        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        strTipoColonna = "S"
        Me.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
        Me.AppearanceCell.TextOptions.WordWrap = WordWrap.NoWrap
        Me.Name = Me.Name.ToLower
        Me.FieldName = Me.Name

        oMenu = Menu
        strNomeCampo = NomeCampo.Trim
        bAllowNull = AccettaNull
        lenCamp = 0
        strFormato = ""
        nMin = 0
        nMax = 0
        ' Length and zoom program for the table constant come from this call; the locals are
        ' zeroed first and lenCamp is read afterwards, with zero leaving nMaxLen unchanged.
        CLN__STD.NTSSetParam(nConstTabe, lenCamp, strFormato, nMin, nMax, strPrgZoom)
        If lenCamp <> 0 Then nMaxLen = lenCamp
        ' Width is computed after the table call so a zoom program name can add its allowance,
        ' then the hidden box and the editor are set up.
        CalcoloDimensioneColonna()
        NTSSetParamZoom(strPrgZoom)
        SetRepository()
    End Sub

    Public Sub NTSSetParamNUM(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal Formato As String, ByVal LunghezzaMassima As Integer)
        ' Uses plus and minus 9999999999999 as the range when none is given.
        NTSSetParamNUM(Menu, NomeCampo, Formato, LunghezzaMassima, -9999999999999D, 9999999999999D)
    End Sub
    Public Sub NTSSetParamNUM(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal Formato As String, ByVal LunghezzaMassima As Integer, ByVal Minimo As Decimal, ByVal Massimo As Decimal)

        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        strTipoColonna = "N"
        ' Numeric cells are right-aligned and keep the constructor's word wrap; DisplayFormat gets
        ' Formato before SetRepository so the editor's EditFormat copies the same string.
        Me.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
        Me.Name = Me.Name.ToLower
        Me.FieldName = Me.Name
        strNomeCampo = NomeCampo.Trim
        dValoreMin = Minimo
        dValoreMax = Massimo
        oMenu = Menu
        If LunghezzaMassima <> 0 Then nMaxLen = LunghezzaMassima
        CalcoloDimensioneColonna()
        Me.DisplayFormat.FormatType = FormatType.Custom
        Me.DisplayFormat.FormatString = Formato
        SetRepository()
    End Sub

    Public Sub NTSSetParamNUMTabe(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal nConstTabe As Integer)
        Dim lenCamp As Integer
        Dim strFormato As String
        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        strTipoColonna = "N"
        Me.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
        Me.Name = Me.Name.ToLower
        Me.FieldName = Me.Name
        oMenu = Menu
        strNomeCampo = NomeCampo.Trim
        lenCamp = 0
        strFormato = ""
        ' The table call receives dValoreMin and dValoreMax directly, so the column's limits are
        ' whatever they hold afterwards; strFormato becomes the display format before
        ' SetRepository copies it into the editor.
        CLN__STD.NTSSetParam(nConstTabe, lenCamp, strFormato, dValoreMin, dValoreMax, strPrgZoom)
        If lenCamp <> 0 Then nMaxLen = lenCamp
        CalcoloDimensioneColonna()
        Me.DisplayFormat.FormatType = FormatType.Custom
        Me.DisplayFormat.FormatString = strFormato
        NTSSetParamZoom(strPrgZoom)
        SetRepository()
    End Sub

    Public dValoreMin As Decimal = -9999999999999D
    Public dValoreMax As Decimal = 9999999999999D
    ''' <summary>
    ''' Fixed Italian culture used to read the day-first literals below and in NTSSetParamDATA
    ''' independently of the thread culture; strTimeSep comes from the same culture and is the
    ''' separator CheckTime converts typed time separators into.
    ''' </summary>
    Dim ci As New System.Globalization.CultureInfo("it-IT")
    Dim strTimeSep As String = ci.DateTimeFormat.TimeSeparator
    ''' <summary>
    ''' Initial bounds; NTSSetParamDATA replaces both.
    ''' </summary>
    Public dtValoreMin As DateTime = DateTime.Parse("01/01/2000 12" & strTimeSep & "00" & strTimeSep & "00", ci)
    Public dtValoreMax As DateTime = DateTime.Parse("31/12/3000 12" & strTimeSep & "00" & strTimeSep & "00", ci)
    Private strDateSeparator As String = "/"
    ''' <summary>
    ''' Filled by NewSetupColumnDataOra and NTSSetParamDATA; strDateFormat is widened to a
    ''' four-digit year and is the target format of CheckDate.
    ''' </summary>
    Protected Friend strDateFormat As String
    Protected Friend strTimeFormat As String
    Protected Friend strDateTimeFormat As String
    ''' <summary>
    ''' Replaced in NTSSetParamDATA by a message that lists the formats accepted for the column's
    ''' subtype.
    ''' </summary>
    Protected Friend strErrorFormatData As String = "Inserire solo date reali nel formato "
    Public bSizeWidthChanged As Boolean = False
    ''' <summary>
    ''' Set only by NTSSetParamDATA; CheckDate and CheckTime use it to build messages, so they need
    ''' that setup to have run.
    ''' </summary>
    Private oApp As CLE__APP
    Public pn As New Panel
    Public lTimeEnter As Long = 0
    Public bAllowNull As Boolean = False
    Public Sub NewSetupColumnDataOra()
        strTipoColonna = "D"
        Me.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
        ' In a .NET custom format ":" is replaced by the current culture's time separator; under
        ' it-IT the separator from ci is written in literally instead.
        strTimeFormat = "HH:mm:ss"
        If Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
            strTimeFormat = "HH" & strTimeSep & "mm" & strTimeSep & "ss"
        End If
        strDateFormat = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
        ' The short date pattern is widened to a four-digit year: "dd/MM/yy" turns into
        ' "dd/MM/yyyy", while a pattern already holding "yyyy" is left alone.
        If strDateFormat.IndexOf("yyyy") = -1 Then
            strDateFormat = strDateFormat.Replace("yy", "yyyy")
        End If
        ' Date and time formats are joined by a space, matching how CheckDate and CheckTime split
        ' an old value at its first space.
        strDateTimeFormat = strDateFormat & " " & strTimeFormat
    End Sub
    Public Sub NTSSetParamDATA(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal AccettaNull As Boolean)
        NTSSetParamDATA(Menu, NomeCampo, AccettaNull, "D", DateTime.Parse("01/01/1900", ci), DateTime.Parse("31/12/3000", ci))
    End Sub
    Public Sub NTSSetParamDATA(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal AccettaNull As Boolean, ByVal Tipo As String, ByVal dtMin As DateTime, ByVal dtMax As DateTime)
        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        ' Runs first so strTimeFormat and strDateTimeFormat exist before the subtype picks a
        ' display format.
        NewSetupColumnDataOra()
        oApp = CType(Me.View, NTSGridView).oApp
        Me.Name = Me.Name.ToLower
        Me.FieldName = Me.Name
        strNomeCampo = NomeCampo.Trim
        dtValoreMin = dtMin
        dtValoreMax = dtMax
        bAllowNull = AccettaNull
        oMenu = Menu
        ' An unknown subtype shows an error and leaves strTipo as it was, so the column carries on
        ' with the previous subtype, the default "D" on first setup.
        If Tipo <> "D" AndAlso Tipo <> "O" AndAlso Tipo <> "M" AndAlso Tipo <> "X" Then
            oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222118281250, "Il tipo di dato per il campo '|" & strNomeCampo.ToUpper & "| non è corretto. Può assumere solo valori 'D' o 'O' o 'M' o 'X'"))
        Else
            strTipo = Tipo
        End If

        strDateFormat = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
        If strDateFormat.IndexOf("yyyy") = -1 Then
            strDateFormat = strDateFormat.Replace("yy", "yyyy")
        End If
        ' The separator comes from the thread culture; CheckDate uses it to split typed digits and
        ' to rebuild the date.
        strDateSeparator = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator

        Me.DisplayFormat.FormatType = FormatType.Custom
        ' nMaxLen per subtype: 11 for a date, 9 for time with seconds, 6 for hours and minutes, 20
        ' for date plus time.
        Select Case strTipo
            Case "D"
                Me.DisplayFormat.FormatString = strDateFormat
                nMaxLen = 11
            Case "O"
                Me.DisplayFormat.FormatString = strTimeFormat
                nMaxLen = 9
            Case "M"
                ' "M" reduces strTimeFormat to hours and minutes; strDateTimeFormat was built
                ' earlier and keeps the seconds.
                strTimeFormat = "HH" & strTimeSep & "mm"
                Me.DisplayFormat.FormatString = strTimeFormat
                nMaxLen = 6
            Case "X"
                Me.DisplayFormat.FormatString = strDateTimeFormat
                nMaxLen = 20
        End Select
        ' For this kind CalcoloDimensioneColonna picks 70 for "D", "O" and "M" and 120 for "X" by
        ' way of strTipo.
        CalcoloDimensioneColonna()
        If strTipo = "D" Then
            If Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                strErrorFormatData = oMenu.oApp.Tr(Me, 127792295209843750, "Inserire solo date reali nel formato |ggmm, gg/mm/aa, ggmmaa, gg/mm/aaaa, ggmmaaaa|")
            Else
                ' For other cultures the message lists four variants built from the date format:
                ' with "dd/MM/yyyy" and "/" it reads "dd/MM/yyyy, ddMMyyyy, dd/MM/yy, ddMMyy".
                strErrorFormatData = oMenu.oApp.Tr(Me, 127792295242343750, "Inserire solo date reali nel formato |" & strDateFormat & ", " & strDateFormat.Replace(strDateSeparator, "") & ", " & strDateFormat.Replace("yyyy", "yy") & ", " & strDateFormat.Replace(strDateSeparator, "").Replace("yyyy", "yy") & "|")
            End If
        ElseIf strTipo = "O" Then
            If Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                strErrorFormatData = oMenu.oApp.Tr(Me, 127792295267968750, "Inserire solo tempi reali nel formato |hh.mm.ss o hhmmss o hh:mm:ss|")
            Else
                strErrorFormatData = oMenu.oApp.Tr(Me, 127792295290156250, "Inserire solo tempi reali nel formato |hh:mm:ss o hhmmss o hhmmss|")
            End If
        ElseIf strTipo = "M" Then
            If Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                strErrorFormatData = oMenu.oApp.Tr(Me, 128515318916254000, "Inserire solo tempi reali nel formato |hh.mm o hhmm|")
            Else
                strErrorFormatData = oMenu.oApp.Tr(Me, 128515318931230000, "Inserire solo tempi reali nel formato |hh:mm o hhmm|")
            End If
        Else
            If Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                strErrorFormatData = oMenu.oApp.Tr(Me, 127792295317968750, "Inserire solo date reali nel formato |gg/mm/aa, ggmmaa, gg/mm/aaaa, ggmmaaaa| seguite da uno spazio e da tempi nel formato |hh.mm.ss o hhmmss o hh:mm:ss|")
            Else
                strErrorFormatData = oMenu.oApp.Tr(Me, 127792295335625000, "Inserire solo date e tempi reali nel formato |" & strDateFormat & ", " & strDateFormat.Replace(strDateSeparator, "") & ", " & strDateFormat.Replace("yyyy", "yy") & ", " & strDateFormat.Replace(strDateSeparator, "").Replace("yyyy", "yy") & "| seguite da uno spazio e da tempi nel formato |hh:mm:ss o hhmmss|")
            End If
        End If
        ' SetRepository copies the display format just chosen into the editor's EditFormat.
        SetRepository()

    End Sub
    ''' <summary>
    ''' Returns the typed date rebuilt in strDateFormat, or the old date on rejection. bNoErr turns
    ''' False only when a message is shown; with an empty strNomeCampo no message appears, bNoErr
    ''' stays True and the old value is still returned.
    ''' </summary>
    Protected Friend Function CheckDate(ByVal dtIn As String, ByRef bNoErr As Boolean) As String
        Dim dtOld As String = strOldValue
        Dim dtNew As String
        Dim strDate As DateTime
        ' Only the date part of the old value is kept, so an old date-time text falls back to its
        ' date.
        If dtOld.Trim.Length > 0 Then
            If dtOld.IndexOf(" ") > -1 Then dtOld = dtOld.Substring(0, dtOld.IndexOf(" "))
        End If


        bNoErr = True
        'Se devono entrare solo 4 cifre, allora sono nell'anno 
        If dtIn.IndexOf(" ") > -1 Then dtIn = dtIn.Substring(0, dtIn.IndexOf(" "))
        ' Four digits are taken as day and month and get the current year appended, making eight
        ' digits; formats starting "M/d/" skip this.
        If dtIn.Length = 4 And IsNumeric(dtIn) Then
            If Not strDateFormat.StartsWith("M/d/") Then
                dtIn = dtIn & Now.Year.ToString
            End If
        End If

        If strDateFormat.IndexOf("yyyy") = -1 Then
            strDateFormat = strDateFormat.Replace("yy", "yyyy")
        End If
        ' Formats shorter than 10 characters, such as "d/M/yyyy", accept 4 to 10 characters;
        ' longer ones accept exactly 6, 8 or 10.
        If strDateFormat.Length < 10 Then
            If dtIn.Length < 4 OrElse dtIn.Length > 10 Then
                If strNomeCampo <> "" Then
                    oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222118437500, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & dtIn & "|')  non  corretto. |" & strErrorFormatData & "|"))
                    bNoErr = False
                End If
                Return dtOld
            End If
        Else
            If dtIn.Length <> 6 AndAlso dtIn.Length <> 8 AndAlso dtIn.Length <> 10 Then
                If strNomeCampo <> "" Then
                    oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222118593750, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & dtIn & "|')  non  corretto. |" & strErrorFormatData & "|"))
                    bNoErr = False
                End If
                Return dtOld
            End If
        End If
        ' Separator-free input in a short format: if the two characters four from the end are
        ' "20", the last four digits are the year, otherwise the last two; the rest is split as
        ' 1+1, 1+2 or 2+2 digits. "12345" gives year "45" and rest "123", which becomes "1/23/45"
        ' with a "/" separator; other remaining lengths go to parsing unsplit.
        If strDateFormat.Length < 10 Then
            If dtIn.IndexOf(strDateSeparator) < 0 Then
                If dtIn.Substring(dtIn.Length - 4, 2) = "20" Then
                    dtNew = strDateSeparator & dtIn.Substring(dtIn.Length - 4)
                    dtIn = dtIn.Substring(0, dtIn.Length - 4)
                Else
                    dtNew = strDateSeparator & dtIn.Substring(dtIn.Length - 2)
                    dtIn = dtIn.Substring(0, dtIn.Length - 2)
                End If
                Select Case dtIn.Length - 2
                    Case 0
                        dtIn = dtIn.Substring(0, 1) & strDateSeparator & dtIn.Substring(1, 1) & dtNew
                    Case 2
                        dtIn = dtIn.Substring(0, 2) & strDateSeparator & dtIn.Substring(2, 2) & dtNew
                    Case 1
                        dtIn = dtIn.Substring(0, 1) & strDateSeparator & dtIn.Substring(1, 2) & dtNew
                End Select

            End If
        Else
            ' Long format: eight separator-free digits become 2/2/4 and any six-character input
            ' becomes 2/2/2, e.g. "123456" turns into "12/34/56"; ten-character input is parsed as
            ' typed.
            If dtIn.Length = 8 Then
                If dtIn.IndexOf(strDateSeparator) < 0 Then
                    dtIn = dtIn.Substring(0, 2) & strDateSeparator & dtIn.Substring(2, 2) & strDateSeparator & dtIn.Substring(4, 4)
                End If
            End If
            If dtIn.Length = 6 Then
                dtIn = dtIn.Substring(0, 2) & strDateSeparator & dtIn.Substring(2, 2) & strDateSeparator & dtIn.Substring(4, 2)
            End If
        End If
        ' DateTime.Parse uses the thread culture, so day and month order follow it, and the parsed
        ' date is written back in strDateFormat; a parse failure returns the old date.
        Try
            strDate = DateTime.Parse(dtIn)
            dtNew = strDate.ToString(strDateFormat)
        Catch ex As Exception
            If strNomeCampo <> "" Then
                oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222118750000, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & dtIn & "|')  non  corretto. |" & strErrorFormatData & "|"))
                bNoErr = False
            End If
            Return dtOld
        End Try
        Return dtNew
    End Function
    ''' <summary>
    ''' Returns the time as hours, minutes and optional seconds joined by strTimeSep, or the old
    ''' time part on rejection; unlike CheckDate, messages are shown and bNoErr cleared even when
    ''' strNomeCampo is empty.
    ''' </summary>
    Protected Friend Function CheckTime(ByVal tmIn As String, ByRef bNoErr As Boolean) As String
        Dim tmOld As String = strOldValue
        Dim fValore As Decimal
        Dim nLen1 As Integer
        Dim nLen2 As Integer
        Dim nNewHour As Integer
        Dim nNewMinute As Integer
        Dim nNewSeconds As Integer
        If tmOld.Trim.Length > 0 Then
            If tmOld.IndexOf(" ") > -1 Then tmOld = tmOld.Substring(tmOld.IndexOf(" ") + 1)
        End If

        bNoErr = True

        Try
            ' Comma, colon and dot are all turned into strTimeSep. The numeric parse that follows
            ' keeps the first separator as a decimal point and drops later ones; it rejects text
            ' that is not a number, such as letters or an empty string, which leads to the message
            ' and the old value.
            tmIn = tmIn.Replace(",", strTimeSep).Replace(":", strTimeSep).Replace(".", strTimeSep)

            nLen1 = tmIn.IndexOf(strTimeSep)
            If nLen1 > 0 Then
                fValore = CDec(Double.Parse(tmIn.Substring(0, nLen1 + 1).Replace(strTimeSep, ".") & tmIn.Substring(nLen1).Replace(strTimeSep, "")))
            Else
                fValore = CDec(Double.Parse(tmIn))
            End If
        Catch ex As Exception
            oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222118906250, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non  corretto. Inserire solo ore, minuti e secondi reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
            bNoErr = False
            Return tmOld
        End Try

        ' Digits without separator are split by length: "9" becomes "9<sep>00", "1430" becomes
        ' "14<sep>30" and "143005" becomes "14<sep>30<sep>05"; seven or more digits are left as
        ' they are and fail the length check.
        If tmIn.IndexOf(strTimeSep) < 0 Then
            If tmIn.Length < 3 Then
                tmIn = tmIn & strTimeSep & "00"
            ElseIf tmIn.Length < 5 Then
                tmIn = tmIn.Substring(0, 2) & strTimeSep & tmIn.Substring(2)
            ElseIf tmIn.Length < 7 Then
                tmIn = tmIn.Substring(0, 2) & strTimeSep & tmIn.Substring(2, 2) & strTimeSep & tmIn.Substring(4)
            End If
        End If
        ' A one-digit hour gets a leading zero, so "9<sep>30" becomes "09<sep>30".
        If tmIn.Substring(1, 1) = strTimeSep Then
            tmIn = "0" & tmIn
        End If

        ' Only lengths 5 (hours, minutes) and 8 (hours, minutes, seconds) pass; the message lists
        ' the formats of the subtype, with seconds for "O".
        If tmIn.Length <> 5 AndAlso tmIn.Length <> 8 Then
            If strTipo = "O" Then
                oMenu.App.MsgBoxErr(oApp.Tr(Me, 128933550057022027, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
            Else
                oMenu.App.MsgBoxErr(oApp.Tr(Me, 128933550612679031, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HH:MM|"))
            End If
            bNoErr = False
            Return tmOld
        End If
        ' Index 2 must hold the separator, which rejects shapes like "123<sep>4".
        If tmIn.Substring(2, 1) <> strTimeSep Then

            If strTipo = "O" Then
                oMenu.App.MsgBoxErr(oApp.Tr(Me, 128933550124369656, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
            Else
                oMenu.App.MsgBoxErr(oApp.Tr(Me, 128933550667057163, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HH:MM|"))
            End If
            bNoErr = False
            Return tmOld
        End If

        ' Hours must be 0 to 23 and minutes 0 to 59; the leading-zero step and the checks above
        ' keep these substrings two characters long.
        nNewHour = Int32.Parse(tmIn.Substring(0, 2))
        If nNewHour < 0 OrElse nNewHour > 23 Then
            oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222119375000, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. L'ORA non è corretta"))
            bNoErr = False
            Return tmOld
        End If
        nNewMinute = Int32.Parse(tmIn.Substring(3, 2))
        If nNewMinute < 0 OrElse nNewMinute > 59 Then
            oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222119531250, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. I MINUTI non sono corretti"))
            bNoErr = False
            Return tmOld
        End If
        ' The character before the seconds is compared with a literal "." or ":", not strTimeSep,
        ' and since typed separators were converted to strTimeSep, seconds are accepted only when
        ' strTimeSep is one of those two; seconds must then be 0 to 59.
        If tmIn.Length > 5 Then
            If tmIn.Substring(5, 1) <> "." AndAlso tmIn.Substring(5, 1) <> ":" Then
                If strTipo = "O" Then
                    oMenu.App.MsgBoxErr(oApp.Tr(Me, 128933550288910383, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
                Else
                    oMenu.App.MsgBoxErr(oApp.Tr(Me, 128933550765967445, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HH:MM|"))
                End If
                bNoErr = False
                Return tmOld
            End If
            nNewSeconds = Int32.Parse(tmIn.Substring(6, 2))
            If nNewSeconds < 0 OrElse nNewSeconds > 59 Then
                oMenu.App.MsgBoxErr(oApp.Tr(Me, 127791222119843750, "Il valore inserito nel campo '|" & strNomeCampo.ToUpper & "|' (valore '|" & tmIn & "|')  non è corretto. I SECONDI non sono corretti"))
                bNoErr = False
                Return tmOld
            End If
        End If
        ' The accepted text is returned as normalized, not reformatted with strTimeFormat.
        Return tmIn
    End Function
    ''' <summary>
    ''' Same value as NTSTipoColonnaDateTime.
    ''' </summary>
    Public ReadOnly Property NTSGetTipoData() As String
        Get
            Return strTipo
        End Get
    End Property
    Public ReadOnly Property NTSGetFormatData() As String
        Get
            Return strDateFormat
        End Get
    End Property
    Public Sub NTSSetParamCHK(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal ValoreCheck As Object, ByVal ValoreUnCheck As Object)
        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        strTipoColonna = "C"
        strNomeCampo = NomeCampo.Trim
        Me.Name = Me.Name.ToLower()
        Me.FieldName = Me.Name
        oMenu = Menu
        ' Width is computed before the editor exists and uses the fixed 60 for "C".
        CalcoloDimensioneColonna()
        If NTSRepositoryItemCheck Is Nothing Then NTSRepositoryItemCheck = New NTSRepositoryItemCheckEdit(Me)
        NTSRepositoryItemCheck.AutoHeight = False

        Try
            ' Images from the view are preferred; otherwise they are loaded from ckon.gif and
            ' ckoff.gif in the child image folder, and a load failure there falls back to the
            ' standard check style.
            If Not CType(View, NTSGridView).imgCkon Is Nothing Then
                NTSRepositoryItemCheck.PictureChecked = CType(View, NTSGridView).imgCkon
                NTSRepositoryItemCheck.PictureUnchecked = CType(View, NTSGridView).imgCkoff
            Else
                NTSRepositoryItemCheck.PictureChecked = System.Drawing.Bitmap.FromFile(oMenu.oApp.ChildImageDir & "\ckon.gif")
                NTSRepositoryItemCheck.PictureUnchecked = System.Drawing.Bitmap.FromFile(oMenu.oApp.ChildImageDir & "\ckoff.gif")
            End If
            NTSRepositoryItemCheck.CheckStyle = CheckStyles.UserDefined
        Catch ex As Exception
            NTSRepositoryItemCheck.PictureChecked = Nothing
            NTSRepositoryItemCheck.PictureUnchecked = Nothing
            NTSRepositoryItemCheck.CheckStyle = CheckStyles.Standard
        End Try

        NTSRepositoryItemCheck.Name = "NTSRepositoryItemCheck"

        ' Cell values equal to ValoreCheck show as checked and values equal to ValoreUnCheck as
        ' unchecked; toggling writes these values back to the field.
        NTSRepositoryItemCheck.ValueChecked = ValoreCheck
        NTSRepositoryItemCheck.ValueUnchecked = ValoreUnCheck
        Me.AppearanceCell.Options.UseBackColor = True
        Me.ColumnEdit = NTSRepositoryItemCheck
    End Sub

    ''' <summary>
    ''' Reuses the combo editor. Clear empties the rows of the table bound by the previous call,
    ''' unless the same DataTable object is passed again, which keeps its rows.
    ''' </summary>
    Public Sub NTSSetParamCMB(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal dttValue As DataTable, ByVal strColDisplay As String, ByVal strColValue As String)
        Dim bNew As Boolean
        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        strTipoColonna = "B"
        strNomeCampo = NomeCampo.Trim
        oMenu = Menu
        Me.Name = Me.Name.ToLower()
        Me.FieldName = Me.Name
        bNew = False
        ' bNew marks a first-time creation; only then is the width computed, so rebinding later to
        ' longer texts keeps the old width.
        If NTSRepositoryComboBox Is Nothing Then
            NTSRepositoryComboBox = New NTSRepositoryItemComboBox(Me)
            bNew = True
        End If
        NTSRepositoryComboBox.AutoHeight = False
        ' The text part is hidden and one click opens the list, so the cell is edited by picking
        ' from the list rather than typing.
        NTSRepositoryComboBox.TextEditStyle = TextEditStyles.HideTextEditor
        NTSRepositoryComboBox.ShowDropDown = ShowDropDown.SingleClick
        NTSRepositoryComboBox.DropDownRows = 30
        If Not NTSRepositoryComboBox.DataSource Is Nothing Then
            If Not NTSRepositoryComboBox.DataSource Is dttValue Then DirectCast(NTSRepositoryComboBox.DataSource, DataTable).Clear()
            NTSRepositoryComboBox.DataSource = Nothing
            NTSRepositoryComboBox.DisplayMember = ""
            NTSRepositoryComboBox.ValueMember = ""
        End If
        ' Old lookup columns are removed so only the display column added below remains.
        If Not NTSRepositoryComboBox.Columns Is Nothing Then
            If NTSRepositoryComboBox.Columns.Count > 0 Then
                NTSRepositoryComboBox.Columns.Clear()
            End If
        End If
        NTSRepositoryComboBox.DataSource = dttValue
        NTSRepositoryComboBox.DisplayMember = strColDisplay
        NTSRepositoryComboBox.ValueMember = strColValue
        NTSRepositoryComboBox.ShowHeader = False
        NTSRepositoryComboBox.ShowFooter = False
        NTSRepositoryComboBox.NullText = ""
        '(aggiungere la LookUpColum alla repository)
        NTSRepositoryComboBox.DropDownRows = dttValue.Rows.Count
        If NTSRepositoryComboBox.DropDownRows > 10 Then
            NTSRepositoryComboBox.DropDownRows = 10
        End If
        ' One lookup column shows the display field, with header and footer turned off above.
        NTSRepositoryComboBox.Columns.Add(New Controls.LookUpColumnInfo(strColDisplay))
        If bNew Then CalcoloDimensioneColonna()
        Me.AppearanceCell.Options.UseBackColor = True
        Me.ColumnEdit = NTSRepositoryComboBox
    End Sub
    ''' <summary>
    ''' Differs from the DataTable overload in that the list never drops down on its own, a replaced
    ''' BindingSource is cleared, and the row count for the list height is read from the
    ''' BindingSource's DataSource, which has to be a DataTable for the cast to succeed.
    ''' </summary>
    Public Sub NTSSetParamCMB(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal dttValue As BindingSource, ByVal strColDisplay As String, ByVal strColValue As String)
        Dim bNew As Boolean
        If edZoomGest Is Nothing Then edZoomGest = New NTSTextBoxStr
        strTipoColonna = "B"
        strNomeCampo = NomeCampo.Trim
        oMenu = Menu
        Me.Name = Me.Name.ToLower()
        Me.FieldName = Me.Name
        bNew = False
        If NTSRepositoryComboBox Is Nothing Then
            NTSRepositoryComboBox = New NTSRepositoryItemComboBox(Me)
            bNew = True
        End If
        NTSRepositoryComboBox.AutoHeight = False
        NTSRepositoryComboBox.TextEditStyle = TextEditStyles.HideTextEditor
        NTSRepositoryComboBox.ShowDropDown = ShowDropDown.Never
        NTSRepositoryComboBox.DropDownRows = 30
        If Not NTSRepositoryComboBox.DataSource Is Nothing Then
            If Not NTSRepositoryComboBox.DataSource Is dttValue Then DirectCast(NTSRepositoryComboBox.DataSource, BindingSource).Clear()
            NTSRepositoryComboBox.DataSource = Nothing
            NTSRepositoryComboBox.DisplayMember = ""
            NTSRepositoryComboBox.ValueMember = ""
        End If
        If Not NTSRepositoryComboBox.Columns Is Nothing Then
            If NTSRepositoryComboBox.Columns.Count > 0 Then
                NTSRepositoryComboBox.Columns.Clear()
            End If
        End If
        NTSRepositoryComboBox.DataSource = dttValue
        NTSRepositoryComboBox.DisplayMember = strColDisplay
        NTSRepositoryComboBox.ValueMember = strColValue
        NTSRepositoryComboBox.ShowHeader = False
        NTSRepositoryComboBox.ShowFooter = False
        NTSRepositoryComboBox.NullText = ""
        '(aggiungere la LookUpColum alla repository)
        NTSRepositoryComboBox.DropDownRows = CType(dttValue.DataSource, DataTable).Rows.Count
        If NTSRepositoryComboBox.DropDownRows > 10 Then
            NTSRepositoryComboBox.DropDownRows = 10
        End If
        NTSRepositoryComboBox.Columns.Add(New Controls.LookUpColumnInfo(strColDisplay))
        If bNew Then CalcoloDimensioneColonna()
        Me.AppearanceCell.Options.UseBackColor = True
        Me.ColumnEdit = NTSRepositoryComboBox
    End Sub
    ''' <summary>
    ''' The caption sets a starting width of 6.3 units per character; a candidate width is derived
    ''' from the column kind, scaled by DPI over 96 and applied only if wider, and any exception
    ''' leaves the width already set. Example: caption "Codice" gives 38; a text column with nMaxLen
    ''' 10 gives 63, plus 15 for a zoom program is 78, and at 144 DPI becomes 117, which replaces
    ''' 38.
    ''' </summary>
    Private Sub CalcoloDimensioneColonna()
        Dim nNewWidth As Integer
        Dim dPercentual As Decimal = 6.3D
        Try
            ' Width here is the scaled Width of this class, so the stored base width also carries
            ' dMoltiplicatoreInterfaccia.
            Me.Width = Convert.ToInt32(Caption.Length * dPercentual)

            Select Case strTipoColonna
                Case "S", "M", "N"
                    Select Case strPrgZoom
                        Case "ZOOMARTICO"
                            ' Columns with the "ZOOMARTICO" program size to
                            ' nMaxLunghezzaUsataArtico at 7.3 units per character and skip the 60
                            ' minimum and the caps.
                            nNewWidth = Convert.ToInt32(oMenu.oApp.oGvar.nMaxLunghezzaUsataArtico * (dPercentual + 1))
                        Case Else
                            Dim nMaxWidth As Integer
                            nMaxWidth = 140
                            If strTipoColonna = "N" Then nMaxWidth = 100
                            ' Other text columns: nMaxLen 5 gives 31.5, rounded to 32 and raised
                            ' to 60; nMaxLen 40 gives 252, capped at 140, or 100 for numeric;
                            ' nMaxLen 0 takes the cap directly.
                            If nMaxLen <> 0 Then
                                nNewWidth = Convert.ToInt32(nMaxLen * dPercentual)
                                If nNewWidth < 60 Then
                                    nNewWidth = 60
                                ElseIf nNewWidth > nMaxWidth Then
                                    nNewWidth = nMaxWidth
                                End If
                            Else
                                nNewWidth = nMaxWidth
                            End If
                    End Select
                    If strPrgZoom <> "" Then
                        nNewWidth = nNewWidth + 15
                    End If
                Case "C"
                    nNewWidth = 60
                ' Combo width follows the longest display text: 12 characters give 12 × 6.3 + 10 =
                ' 85.6, stored as 86, with 40 as the floor; a BindingSource is unwrapped to its
                ' DataTable first, and a combo with no source gets 100.
                Case "B"
                    Dim dts As Object
                    dts = Me.NTSRepositoryComboBox.DataSource
                    If Not dts Is Nothing Then
                        If dts.GetType Is GetType(BindingSource) Then
                            dts = CType(dts, BindingSource).DataSource
                        End If
                        Dim strDisplayMemberOfCombo As String = Me.NTSRepositoryComboBox.DisplayMember
                        Dim nNew As Integer
                        For Each dtr As DataRow In CType(dts, DataTable).Rows
                            nNew = NTSCStr(dtr(strDisplayMemberOfCombo)).Length
                            If nNew > nNewWidth Then nNewWidth = nNew
                        Next
                        nNewWidth = nNewWidth * dPercentual + 10
                        If nNewWidth < 40 Then nNewWidth = 40
                    Else
                        nNewWidth = 100
                    End If
                ' Date columns size by subtype via strTipo.
                Case Else
                    Select Case strTipo
                        Case "D", "O", "M"
                            nNewWidth = 70
                        Case "X"
                            nNewWidth = 120
                    End Select
            End Select

            ' IsBis() chooses between oMenu.oApp.SO_DPI and nDpi as the DPI; at 120 DPI a width of
            ' 70 becomes 87.5, stored as 88.
            If IsBis() Then
                nNewWidth = nNewWidth * (oMenu.oApp.SO_DPI / 96)
            Else
                nNewWidth = nNewWidth * (nDpi / 96)
            End If

            ' The computed width only widens the caption-based width set above, never narrows it.
            If Width < nNewWidth Then
                Width = nNewWidth
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Property Visible() As Boolean
        'Voluto perchè:
        'Appena che viene reso visibile deve posizionarsi nella prima colonna visibile antecedente a lui
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            Dim nInd As Integer = 0
            Dim nOf As Integer = 1
            Dim b As Boolean = False
            Dim bOldValue As Boolean = Me.Visible
            Try
                ' Exceptions from the base setter and from repositioning are swallowed, so the
                ' event below is still raised.
                Try
                    MyBase.Visible = value
                Catch ex As Exception
                    Dim m As String = ""
                End Try
                ' On a change from hidden to shown, the loop steps back through absolute indexes
                ' until it meets a visible column and places this one just after it; with none, it
                ' goes first. Example: AbsoluteIndex 5, column 4 hidden, column 3 at VisibleIndex
                ' 2: nOf becomes 2, column 3 is found and this column gets VisibleIndex 3.
                If value AndAlso Not bOldValue Then
                    ' A column without strNomeCampo returns here, before VisibileChanged is
                    ' raised.
                    If strNomeCampo = "" Then Exit Property
                    'spostare
                    Do While AbsoluteIndex - nOf > -1
                        For nInd = 0 To Me.View.Columns.Count - 1
                            If Me.View.Columns(nInd).AbsoluteIndex = AbsoluteIndex - nOf Then
                                If Me.View.Columns(nInd).Visible Then
                                    If Not bFormNTSActiveFirstOccured Then
                                        bFormNTSActiveFirstOccured = CType(Me.View.GridControl.FindForm(), FRM__CHIL).NTSActiveFirstOccured
                                    End If
                                    If VisibleIndex <> Me.View.Columns(nInd).VisibleIndex + 1 Then
                                        If VisibleIndex <> Me.View.Columns(nInd).VisibleIndex + 1 Then
                                            VisibleIndex = Me.View.Columns(nInd).VisibleIndex + 1
                                        End If
                                    End If
                                    b = True
                                    Exit Do
                                Else
                                    nOf = nOf + 1
                                    Continue Do
                                End If
                            End If
                        Next
                        ' If no column carries the wanted absolute index the search stops and the
                        ' column moves to the first position.
                        Exit Do
                    Loop
                    If Not b Then
                        VisibleIndex = 0
                    End If
                End If
            Catch ex As Exception
                Dim m As String = ""
            End Try
            ' Raised on every completed set, whether or not visibility changed.
            RaiseEvent VisibileChanged(Me, Nothing)
        End Set
    End Property

    Public Event EnableChanged As EventHandler
    Public Event VisibileChanged As EventHandler
    Public IS_strCaptionOld As String = ".@,"
    ''' <summary>
    ''' "§"-separated whitelist for IS_NTSComboGetItems; wrapping both sides in "§" makes matching
    ''' exact, so "A§B" admits "A" and "B" but not "AB"; blank means no filtering.
    ''' </summary>
    Public NTSComboValueOk As String = ""

    Public NTSSmartArt As Boolean = True
    Public NTSSmartArt_New As Boolean = True
    Public NTSSmartArt_Open As Boolean = True
    Public NTSSmartArt_Zoom As Boolean = True
    Public NTSSmartArt_Recent As Boolean = True
    Public NTSSmartArt_Menu As Boolean = True

    ''' <summary>
    ''' Read back as the inverse of OptionsColumn.ReadOnly; setting it flips AllowEdit and ReadOnly
    ''' together, recolours the cell and raises EnableChanged on every set. A disabled column takes
    ''' the form's read-only colour only once strNomeCampo is set, so disabling before setup does
    ''' not reach for the form.
    ''' </summary>
    Public Overloads Property Enabled() As Boolean
        Get
            Return Not Me.OptionsColumn.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            Me.OptionsColumn.AllowEdit = value
            Me.OptionsColumn.ReadOnly = Not value
            If value Then
                Me.AppearanceCell.BackColor = Me.AppearanceCell.BackColor2
            Else
                If strNomeCampo <> "" Then
                    Me.AppearanceCell.BackColor = CType(Me.View.GridControl.FindForm(), FRM__CHIL).rgbReadOnly
                End If
            End If
            RaiseEvent EnableChanged(Me, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' For check columns, images are disposed only when they are not the view's shared imgCkon or
    ''' imgCkoff, or when there is no view, since the view's images may still be shown by other
    ''' columns. The form is told the column is gone through IS_ControlRemoved when view, grid and
    ''' form are all reachable, before the references are cleared.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            CliePerDestdiv = Nothing
            ArtiPerFase = Nothing
            If strTipoColonna = "C" Then
                If Not NTSRepositoryItemCheck Is Nothing Then
                    If Not NTSRepositoryItemCheck.PictureChecked Is Nothing Then
                        If View Is Nothing OrElse Not NTSRepositoryItemCheck.PictureChecked Is CType(View, NTSGridView).imgCkon Then NTSRepositoryItemCheck.PictureChecked.Dispose()
                        NTSRepositoryItemCheck.PictureChecked = Nothing
                    End If
                    If Not NTSRepositoryItemCheck.PictureUnchecked Is Nothing Then
                        If View Is Nothing OrElse Not NTSRepositoryItemCheck.PictureUnchecked Is CType(View, NTSGridView).imgCkoff Then NTSRepositoryItemCheck.PictureUnchecked.Dispose()
                        NTSRepositoryItemCheck.PictureUnchecked = Nothing
                    End If
                    NTSRepositoryItemCheck.Dispose()
                    NTSRepositoryItemCheck = Nothing
                End If
            End If
            If Not NTSRepositoryItemText Is Nothing Then
                NTSRepositoryItemText.Dispose()
                NTSRepositoryItemText = Nothing
            End If
            If Not NTSRepositoryComboBox Is Nothing Then
                NTSRepositoryComboBox.Dispose()
                NTSRepositoryComboBox = Nothing
            End If
            If Not NTSRepositoryItemMemo Is Nothing Then
                NTSRepositoryItemMemo.Dispose()
                NTSRepositoryItemMemo = Nothing
            End If

            If Not View Is Nothing AndAlso Not View.GridControl Is Nothing AndAlso Not CType(View.GridControl, System.Windows.Forms.Control).FindForm Is Nothing Then
                CType(CType(View.GridControl, System.Windows.Forms.Control).FindForm, FRM__CHIL).IS_ControlRemoved(Me, View.GridControl)
            End If

            oMenu = Nothing
            oApp = Nothing
            strNomeCampo = Nothing
            strOldValue = Nothing
            If Not edZoomGest Is Nothing Then
                edZoomGest.Dispose()
                edZoomGest = Nothing
            End If
            strTimeSep = Nothing
            strTipo = Nothing
            strDateSeparator = Nothing
            strDateFormat = Nothing
            strTimeFormat = Nothing
            strDateTimeFormat = Nothing
            strErrorFormatData = Nothing
            If Not pn Is Nothing Then
                pn.Dispose()
                pn = Nothing
            End If

        End If
        ' Base disposal runs last on both the disposing and the non-disposing path.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Starts a fresh response buffer on the form even when it then exits for a non-combo, a
    ''' disabled view or a disabled column, so those cases leave an empty response. Otherwise the
    ''' display texts of current, non-deleted rows, filtered by NTSComboValueOk, are joined by "|"
    ''' and appended as "name|COMBOITEMS|items", e.g. "col|COMBOITEMS|A|B".
    ''' </summary>
    Public Sub IS_NTSComboGetItems()
        Dim Frm As FRM__CHIL = CType(View.GridControl.FindForm(), FRM__CHIL)
        Frm.IS_ChildRespondSB = New Text.StringBuilder
        Dim dtt As DataTable
        Dim strItems As String
        Dim dtr As DataRow
        If strTipoColonna <> "B" Then Exit Sub
        If Not CType(View, NTSGridView).Enabled Then Exit Sub
        If Not Me.Enabled Then Exit Sub

        ' ColumnEdit is taken to be the combo editor, which holds for kind "B" set up through
        ' NTSSetParamCMB; a BindingSource source is unwrapped to its DataTable.
        If Not CType(ColumnEdit, NTSRepositoryItemComboBox).DataSource Is Nothing Then
            If TypeOf CType(ColumnEdit, NTSRepositoryItemComboBox).DataSource Is BindingSource Then
                dtt = CType(CType(CType(ColumnEdit, NTSRepositoryItemComboBox).DataSource, BindingSource).DataSource, DataTable)
            Else
                dtt = CType(CType(ColumnEdit, NTSRepositoryItemComboBox).DataSource, DataTable)
            End If
            strItems = ""
            For Each dtr In dtt.Select("", "", DataViewRowState.CurrentRows)
                If NTSComboValueOk.Trim <> "" Then
                    If ("§" & NTSComboValueOk & "§").Contains("§" & NTSCStr(dtr(CType(ColumnEdit, NTSRepositoryItemComboBox).ValueMember)) & "§") Then
                        strItems = strItems + dtr(CType(ColumnEdit, NTSRepositoryItemComboBox).DisplayMember).ToString() & "|"
                    End If
                Else
                    strItems = strItems + dtr(CType(ColumnEdit, NTSRepositoryItemComboBox).DisplayMember).ToString() & "|"
                End If
            Next
            ' The trailing "|" is removed; with no matching rows the item list is empty and the
            ' reply ends with "COMBOITEMS|".
            If strItems.Length > 0 Then
                strItems = strItems.Substring(0, strItems.Length - 1)
            End If
            Frm.IS_ChildRespondSBAppend(Frm, Me.Name & "|" & "COMBOITEMS" & "|" & strItems)
        End If
    End Sub


    ''' <summary>
    ''' Shadows the base width: the stored width is the given value times dMoltiplicatoreInterfaccia
    ''' and reads back divided by it, e.g. with a factor of 1.25, setting 100 stores 125 and reads
    ''' 100. Code reaching the column through a GridColumn reference uses the unscaled base Width.
    ''' </summary>
    Public Shadows Property Width() As Integer
        Get
            Return Convert.ToInt32(MyBase.Width / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal value As Integer)
            MyBase.Width = Convert.ToInt32(value * dMoltiplicatoreInterfaccia)
        End Set
    End Property


End Class
