' Builds one user-defined item at run time from a type name, a parent, a position and a
' pipe-separated parameter string, and attaches it to a container, a grid view, a tab control or a
' bar manager. Work runs in two stages: validation blocks refuse misplaced or duplicate-named
' items with a translated message and return False, then a Select Case on the exact type name
' creates and configures the object. Bar items depend on the validation stage having located
' oBarManager, and positional bar placement depends on the dock control it found at the point.
' Each branch that calls an NTSSetParam method does so only after the new item has been added to
' its parent. Exceptions are rethrown wrapped in an NTSException built by CLN__STD.GestError.
Option Strict Off
Option Explicit On 

Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' strTipoControllo selects the creation branch by exact match, while the grid-column and
    ''' bar-item checks match it by substring. oParent is late bound under Option Strict Off, so
    ''' Name, Parent, Controls and Top resolve at run time. lLeft doubles as a switch: above zero
    ''' the item is placed by position and passed to GestControlProp, otherwise bar items are
    ''' attached by mnuParentName. Returns True after creation or when FRIENDLY skips everything,
    ''' False after an error message.
    ''' </summary>
    Public Function GctlCreaControlloExt(ByVal strTipoControllo As String, ByVal strControlName As String, _
                                         ByVal oParent As Object, ByVal lTop As Integer, _
                                         ByVal lLeft As Integer, _
                                         ByVal mnuParentName As String, _
                                         ByVal strParams As String) As Boolean
        '------------------------------------------------
        Dim strTipo As String = ""
        Dim strControlOwner As String = ""
        ' Reused: during bar-item validation it holds the control hit at the given point, which
        ' the bar branches later hand to FindBar; in the other branches it receives the newly
        ' created control.
        Dim oControl As Control = Nothing
        Dim oControl1 As Control
        Dim oControl2 As Control
        Dim dtbComboValue As DataTable
        Dim lIndex As Integer
        Dim i As Integer
        Dim j As Integer
        Dim oButtonItem As NTSBarButtonItem
        Dim oMenuItem As NTSBarMenuItem
        Dim bOk As Boolean = False
        Dim oCustomMenuItem As NTSBarSubItem
        Dim iCustomSubMenu As Integer
        ' -1 means no matching link was found; otherwise it is an index into a bar's ItemLinks,
        ' later reused to point at the MENUCUSTOM sub-item.
        Dim lFoundButton As Integer = -1
        Dim lIndexSub As Integer = 0
        ' Stays Nothing unless the bar-item validation finds a dock control; the bar branches
        ' below use it directly, so they rely on that validation having run for the same type
        ' name.
        Dim oBarManager As NTSBarManager = Nothing
        Dim oBar As NTSBar
        Dim strValues() As String
        ' Entries of field 12 split on '§', each in the form code;text.
        Dim strT() As String
        Dim val As Decimal
        Dim minVal As Decimal
        Dim valData As Date
        Dim maxValData As Date
        Dim oCol As NTSGridColumn
        Dim oGridView As NTSGridView

        Try
            ' When FRIENDLY is set the method reports success without validating or creating
            ' anything, so callers see True although no item exists.
            If CLN__STD.FRIENDLY Then
                Return True
            End If

            'TextBoxNum, TextBoxStr, TextBoxData, Label, MemoBox, ComboBox, ListBox, CheckBox, RadioButton, Button
            'Panel, PictureBox, Grid, BarButtonItem, BarMenuItem, BarSubItem, TabPage

            strTipo = oParent.GetType.ToString
            strControlOwner = oParent.Name

            '-CONTROLLI CENTRALIZZATI---------------
            'per ora centralizzati, Inizio............

            If strTipoControllo = "NTSTextBoxNum" OrElse _
                strTipoControllo = "NTSTextBoxStr" OrElse _
                strTipoControllo = "NTSTextBoxData" OrElse _
                strTipoControllo = "NTSLabel" OrElse _
                strTipoControllo = "NTSMemoBox" OrElse _
                strTipoControllo = "NTSComboBox" OrElse _
                strTipoControllo = "NTSListBox" OrElse _
                strTipoControllo = "NTSCheckBox" OrElse _
                strTipoControllo = "NTSRadioButton" OrElse _
                strTipoControllo = "NTSButton" OrElse _
                strTipoControllo = "NTSPanel" OrElse _
                strTipoControllo = "NTSPictureBox" OrElse _
                strTipoControllo = "NTSGroupBox" OrElse _
                strTipoControllo = "NTSLabel" OrElse _
                strTipoControllo = "NTSGrid" Then

                '20/02/2007 ora i controlli sopra elencati
                'possono essere inseriti anche nei TabPage Form,
                'per migliorare le prestazioni.
                If strTipo = "SytaVan.NTSGroupBox" OrElse _
                    strTipo = "SytaVan.NTSPanel" OrElse _
                    strTipo = "SytaVan.NTSPictureBox" OrElse _
                    strTipo = "SytaVan.NTSTabPage" Then
                Else
                    ' A grid view is not a WinForms control, so instead of its own Parent the
                    ' check looks at the Parent of the GridControl that owns it.
                    If oParent.GetType.ToString.IndexOf("NTSGridView") > -1 Then
                        ' Refused when the owning grid control already sits inside another
                        ' control; a grid not yet sited anywhere is accepted.
                        If CType(oParent, NTSGridView).GridControl.Parent Is Nothing = False Then
                            oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222130937500, "TextBox, MemoBox, Label, ComboBox, ListBox, CheckBox, RadioButton, Button, Panel, PictureBox, GroupBox, Grid possono essere inseriti solo in GroupBox, Panel, PictureBox, TabPage Form. Creazione controllo annullata"))
                            Return False
                        End If
                    Else
                        ' Any other parent type is accepted only when it has no Parent of its own,
                        ' as a top-level form does. Example: passing the form itself passes,
                        ' passing a tab control placed on the form is refused.
                        If oParent.Parent Is Nothing = False Then
                            oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 130420420682669084, "TextBox, MemoBox, Label, ComboBox, ListBox, CheckBox, RadioButton, Button, Panel, PictureBox, GroupBox, Grid possono essere inseriti solo in GroupBox, Panel, PictureBox, TabPage Form. Creazione controllo annullata"))
                            Return False
                        End If
                    End If
                End If
            End If

            '--colonna di griglia
            If strTipoControllo.IndexOf("NTSGridColumn") > -1 Then
                ' A column needs a parent whose type name contains NTSGridView. Duplicate names
                ' are rejected by a case-insensitive match against the existing column
                ' names.
                If strTipo.IndexOf("NTSGridView") = -1 Then
                    oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222132031250, "Colonne di griglia possono essere inserite solo in una griglia. Creazione controllo annullata"))
                    Return False
                Else
                    For lIndex = 0 To CType(oParent, NTSGridView).Columns.Count - 1
                        ' Comparison lower-cases both sides, so an existing 'Col1' blocks a new
                        ' 'COL1'; the new column is later named in lower case as well.
                        If CType(oParent, NTSGridView).Columns(lIndex).Name.ToLower = strControlName.ToLower Then
                            oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222132187500, "Esiste già una colonna con nome '|" & strControlName & "|'. Creazione controllo annullata"))
                            Return False
                        End If
                    Next
                End If
            End If


            ' Substring tests, so any type name containing these words enters this validation, not
            ' only the three NTS bar types.
            If strTipoControllo.IndexOf("BarMenuItem") > -1 OrElse _
                strTipoControllo.IndexOf("BarSubItem") > -1 OrElse _
                strTipoControllo.IndexOf("BarButtonItem") > -1 Then
                ' Parent può essere un menù (dinamico o statico), 
                ' nel caso di un menù dinamico Parent è il form
                ' (o per altro il panello NTSPnXXExt, ricercato nel form)
                If CType(oParent, Control).Name = "pnXXExt" Then
                    '19/07/2005 nel layout spostato il ToolBarControl 
                    'in un LayoutControl, messo dentro la barra orizzontale
                    'occorre aggiornare la gestione del controllo ext sulla toolbar standard.
                    If mnuParentName.IndexOf(".") = -1 Then
                        ' A name without a dot targets this form's own toolbar: the first
                        ' BarDockControl among the form's direct children supplies the bar manager
                        ' and the position search below is skipped.
                        oParent = Me
                        For Each oControl1 In CType(oParent, Control).Controls
                            If oControl1.GetType.ToString.IndexOf("DevExpress.XtraBars.BarDockControl") > -1 Then
                                oBarManager = CType(CType(oControl1, DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager)
                                ' Jumping to VerificaNome skips the GetChildAtPoint lookup, so
                                ' oControl is not set on this path; the duplicate-name check still
                                ' runs.
                                GoTo VerificaNome
                            End If
                        Next
                    Else
                        ' With a dotted name the part before the first dot names the control
                        ' hosting the bars, found by NTSFindControlByName, and the rest becomes
                        ' the bar or submenu name used later. Example: 'pnA.mnuB' gives host 'pnA'
                        ' and mnuParentName 'mnuB'.
                        oParent = CType(Me.FindForm, FRM__CHIL).NTSFindControlByName(Me, mnuParentName.Substring(0, mnuParentName.IndexOf(".")))
                        mnuParentName = mnuParentName.Substring(mnuParentName.IndexOf(".") + 1)
                        ' If none of that control's direct children is a dock control, execution
                        ' falls through to the position search, now using the control found by
                        ' name as oParent.
                        For Each oControl2 In CType(oParent, Control).Controls
                            If oControl2.GetType.ToString.IndexOf("DevExpress.XtraBars.BarDockControl") > -1 Then
                                oBarManager = CType(CType(oControl2, DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager)
                                GoTo VerificaNome
                            End If
                        Next
                    End If
                End If

                'Gestione toolbar xxui
                oControl = CType(oParent, Control).GetChildAtPoint(New Point(lLeft, lTop))
                ' The point is in the parent's client coordinates. A hit that is not a dock
                ' control is replaced by a second lookup on the form itself.
                If Not oControl Is Nothing Then
                    If oControl.GetType.ToString.IndexOf("BarDockControl") > -1 Then
                    Else
                        'per distacchi da bende
                        oControl = Me.GetChildAtPoint(New Point(lLeft, lTop))
                    End If
                Else
                    ' Nothing hit inside the parent: the lookup is retried on the form, and that
                    ' hit must exist and be a BarDockControl or creation is refused.
                    oControl = Me.GetChildAtPoint(New Point(lLeft, lTop))
                    If oControl Is Nothing Then
                        oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128933546148502654, "Voci di menù/submenù e voci di toolbar possono essere inserite solo in un menù o in una toolbar esistente. Creazione controllo annullata"))
                        Return False
                    End If
                    If oControl.GetType.ToString.IndexOf("BarDockControl") = -1 Then
                        oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128933546222416472, "Voci di menù/submenù e voci di toolbar possono essere inserite solo in un menù o in una toolbar esistente. Creazione controllo annullata"))
                        Return False
                    End If
                End If
                ' The dock control's Manager is cast to NTSBarManager; a manager of another type
                ' makes the cast throw, which reaches the Catch below.
                oBarManager = CType(CType(oControl, DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager)
                'per toolbar general toolbar di progetto
VerificaNome:
                'Verifico se esiste già con lo stesso nome
                For i = 0 To oBarManager.Bars.Count - 1
                    ' Compares the item behind each top-level link of every bar, case-sensitively,
                    ' so 'btnA' does not clash with 'BTNA'; items held inside sub-items are not
                    ' part of this scan.
                    For j = 0 To oBarManager.Bars(i).ItemLinks.Count - 1
                        If oBarManager.Bars(i).ItemLinks(j).Item.Name = strControlName Then
                            oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127874191150294794, "Esiste già un controllo con nome '|" & strControlName & "|'. Creazione controllo annullata"))
                            Return False
                        End If
                    Next
                Next
            End If

            ' Tab pages ignore the passed parent and target the NTSTabControl returned by
            ' NTSFindControlByType on this form.
            If strTipoControllo = "NTSTabPage" Then
                oParent = NTSFindControlByType(Me, "SytaVan.NTSTabControl")
                If oParent Is Nothing Then
                    oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222133906250, "Pulsanti di TabControl possono essere inseriti solo in un TabControl. Creazione controllo annullata"))
                    Return False
                ElseIf (lTop < oParent.Top Or lTop > oParent.Top + 20) And lLeft > 0 Then
                    oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222134062500, "Pulsanti di TabControl  possono essere inseriti solo in un TabControl. Creazione controllo annullata"))
                    Return False
                End If
                ' Case-sensitive name check over the tab control's direct children, which are its
                ' pages.
                For i = 0 To oParent.Controls.Count - 1
                    If oParent.Controls(i).Name = strControlName Then
                        oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222134218750, "Esiste già una voce nel TabControl con nome '|" & strControlName & "|'. Creazione controllo annullata"))
                        Return False
                    End If
                Next
            End If

            ' Fields are read by fixed index, each from its sixth character on, so the first five
            ' characters of every field are discarded. Index use: 0 column kind, 1 caption, 2
            ' second NTSSetParam argument, 3 and 4 initial value and bound, 5 integer setting, 6
            ' numeric string setting, 7 boolean, 8 and 9 check values, 10 field or data source, 11
            ' zoom, 12 list entries. A missing index or a field shorter than five characters
            ' throws and reaches the Catch.
            strValues = strParams.Split("|")
            'TextBoxNum, TextBoxStr, TextBoxData, Label, MemoBox, ComboBox, ListBox, CheckBox, RadioButton, Button
            'Panel, PictureBox, Grid, BarButtonItem, BarMenuItem, BarSubItem, TabPage
            Select Case strTipoControllo
                ' Text box: field 10 trimmed becomes NTSDbField, then fields 2, 5 (as integer) and
                ' 7 (as boolean) go to NTSSetParam.
                Case "NTSTextBoxStr"
                    'imposto caratteristiche del controllo
                    oControl = New NTSTextBoxStr
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSTextBoxStr).EXT = True
                    'disabilito ricerca
                    CType(oControl, NTSTextBoxStr).Properties.Buttons(0).Visible = False
                    'aggiungo controllo a form corrente
                    CType(oControl, NTSTextBoxStr).NTSDbField = strValues(10).Substring(5).Trim
                    oParent.Controls.Add(oControl)
                    ' CBool accepts 'True'/'False' text or a numeric string; any other text in
                    ' field 7 throws an InvalidCastException handled by the Catch.
                    CType(oControl, NTSTextBoxStr).NTSSetParam(oMenu, strValues(2).Substring(5), CLN__STD.NTSCInt(strValues(5).Substring(5)), CBool(strValues(7).Substring(5)))
                    ' NTSSetParamZoom is called only when field 11 has text after its
                    ' five-character prefix.
                    If strValues(11).Substring(5) <> "" Then
                        CType(oControl, NTSTextBoxStr).NTSSetParamZoom(strValues(11).Substring(5))
                    End If
                    ' Only items placed by position (lLeft > 0) are passed to GestControlProp;
                    ' with lLeft zero or negative that call is skipped, here and in the branches
                    ' below.
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSTextBoxNum"
                    'imposto caratteristiche del controllo
                    oControl = New NTSTextBoxNum
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSTextBoxNum).EXT = True
                    ' Text starts at 0 and is replaced by the initial value below only under the
                    ' condition that follows.
                    oControl.Text = "0"
                    'disabilito ricerca
                    CType(oControl, NTSTextBoxNum).Properties.Buttons(0).Visible = False
                    'aggiungo controllo a form corrente
                    CType(oControl, NTSTextBoxNum).NTSDbField = strValues(10).Substring(5).Trim
                    oParent.Controls.Add(oControl)
                    ' Field 3 is the initial value and field 4 the lower bound, both converted by
                    ' NTSCDec.
                    val = CLN__STD.NTSCDec(strValues(3).Substring(5))
                    minVal = CLN__STD.NTSCDec(strValues(4).Substring(5))
                    ' Example: field 3 '12' sets the text to 12; '0' with bound '0' leaves the
                    ' initial '0'; '-2' with bound '-10' sets -2 because the negative bound admits
                    ' it.
                    If val > 0 OrElse minVal < 0 Then
                        CType(oControl, NTSTextBoxNum).Text = val
                    End If
                    ' NTSSetParam receives field 2, field 6 as a string, field 5 as an integer,
                    ' then the parsed initial value and lower bound.
                    CType(oControl, NTSTextBoxNum).NTSSetParam _
                        (oMenu, strValues(2).Substring(5), _
                         strValues(6).Substring(5), _
                         CLN__STD.NTSCInt(strValues(5).Substring(5)), val, minVal)
                    If strValues(11).Substring(5) <> "" Then
                        CType(oControl, NTSTextBoxNum).NTSSetParamZoom(strValues(11).Substring(5))
                    End If
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSTextBoxData"
                    'imposto caratteristiche del controllo
                    oControl = New NTSTextBoxData
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSTextBoxData).EXT = True
                    ' Both dates pass through GctlCreaControlloExt_TraduciData; the first becomes
                    ' the displayed value, the second is passed as the upper bound.
                    valData = GctlCreaControlloExt_TraduciData(strValues(3).Substring(5))
                    maxValData = GctlCreaControlloExt_TraduciData(strValues(4).Substring(5))
                    oControl.Text = valData.ToShortDateString
                    'disabilito ricerca
                    CType(oControl, NTSTextBoxData).Properties.Buttons(0).Visible = False
                    'aggiungo controllo a form corrente
                    CType(oControl, NTSTextBoxData).NTSDbField = strValues(10).Substring(5).Trim
                    oParent.Controls.Add(oControl)
                    ' Text is assigned before and again after the add, both times in the current
                    ' culture's short date format.
                    CType(oControl, NTSTextBoxData).Text = valData.ToShortDateString
                    ' 'D' is passed as a fixed argument together with field 2, the boolean in
                    ' field 7, and the initial and maximum dates.
                    CType(oControl, NTSTextBoxData).NTSSetParam(oMenu, strValues(2).Substring(5), CBool(strValues(7).Substring(5)), "D", valData, maxValData)
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSMemoBox"
                    'imposto caratteristiche del controllo
                    oControl = New NTSMemoBox
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    ' Fixed 40-pixel height; other dimensions come from the control's defaults.
                    oControl.Height = 40
                    CType(oControl, NTSMemoBox).EXT = True
                    'aggiungo controllo a form corrente
                    CType(oControl, NTSMemoBox).NTSDbField = strValues(10).Substring(5).Trim
                    oParent.Controls.Add(oControl)
                    CType(oControl, NTSMemoBox).NTSSetParam(oMenu, strValues(2).Substring(5), CLN__STD.NTSCInt(strValues(5).Substring(5)), CBool(strValues(7).Substring(5)))
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSLabel"
                    'imposto caratteristiche del controllo
                    oControl = New NTSLabel
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSLabel).EXT = True
                    ' AutoSize off, so the label's size does not follow the length of the caption
                    ' taken from field 1.
                    oControl.AutoSize = False
                    oControl.Text = strValues(1).Substring(5)
                    CType(oControl, NTSLabel).NTSDbField = strValues(10).Substring(5).Trim
                    CType(oControl, NTSLabel).BorderStyle = BorderStyle.Fixed3D
                    'aggiungo controllo a form corrente
                    oParent.Controls.Add(oControl)
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSComboBox"
                    'imposto caratteristiche del controllo
                    oControl = New NTSComboBox
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSComboBox).EXT = True
                    'aggiungo controllo a form corrente
                    CType(oControl, NTSComboBox).NTSDbField = strValues(10).Substring(5).Trim
                    oParent.Controls.Add(oControl)
                    CType(oControl, NTSComboBox).NTSSetParam(strValues(2).Substring(5))
                    'riempio combo con voci se disponibili
                    If strValues(12).Substring(5).Trim <> "" Then
                        ' Field 12 holds code;text entries separated by '§': 'A;Alpha§B;Beta'
                        ' gives rows (A, Alpha) and (B, Beta). Each entry splits at its first ';',
                        ' so the text may contain further semicolons; an entry without ';' makes
                        ' Substring throw because IndexOf returns -1.
                        strT = strValues(12).Substring(5).Split("§"c)
                        dtbComboValue = New DataTable
                        dtbComboValue.Columns.Add("cod", GetType(String))
                        dtbComboValue.Columns.Add("val", GetType(String))
                        For i = 0 To strT.Length - 1
                            dtbComboValue.Rows.Add(New String() _
                                    {strT(i).Substring(0, strT(i).IndexOf(";")), _
                                     strT(i).Substring(strT(i).IndexOf(";") + 1)})
                        Next
                        ' Binding: column cod supplies the value, column val the visible text;
                        ' without entries in field 12 the combo gets no data source.
                        CType(oControl, NTSComboBox).DataSource = dtbComboValue
                        CType(oControl, NTSComboBox).ValueMember = "cod"
                        CType(oControl, NTSComboBox).DisplayMember = "val"
                    End If
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSListBox"
                    'imposto caratteristiche del controllo
                    oControl = New NTSListBox
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSListBox).EXT = True
                    CType(oControl, NTSListBox).SelectionMode = SelectionMode.None
                    'aggiungo controllo a form corrente
                    CType(oControl, NTSListBox).NTSDbField = strValues(10).Substring(5).Trim
                    oParent.Controls.Add(oControl)
                    CType(oControl, NTSListBox).NTSSetParam(strValues(2).Substring(5))
                    'riempio listbox con voci se disponibili
                    If strValues(12).Substring(5).Trim <> "" Then
                        ' Same code;text parsing as the combo box, bound the same way.
                        strT = strValues(12).Substring(5).Split("§"c)
                        dtbComboValue = New DataTable
                        dtbComboValue.Columns.Add("cod", GetType(String))
                        dtbComboValue.Columns.Add("val", GetType(String))
                        For i = 0 To strT.Length - 1
                            dtbComboValue.Rows.Add(New String() _
                                    {strT(i).Substring(0, strT(i).IndexOf(";")), _
                                     strT(i).Substring(strT(i).IndexOf(";") + 1)})
                        Next
                        CType(oControl, NTSListBox).DataSource = dtbComboValue
                        CType(oControl, NTSListBox).ValueMember = "cod"
                        CType(oControl, NTSListBox).DisplayMember = "val"
                    End If
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSCheckBox"
                    'imposto caratteristiche del controllo
                    oControl = New NTSCheckBox
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSCheckBox).EXT = True
                    oControl.AutoSize = False
                    oControl.Text = strValues(1).Substring(5)
                    CType(oControl, NTSCheckBox).NTSCheckValue = "S"
                    CType(oControl, NTSCheckBox).NTSUnCheckValue = "N"
                    ' Field 10 is bound on the check box's NTSText member rather than on the check
                    ' box itself.
                    CType(oControl, NTSCheckBox).NTSText.NTSDbField = strValues(10).Substring(5).Trim
                    'aggiungo controllo a form corrente
                    oParent.Controls.Add(oControl)
                    ' Fields 8 and 9 are passed as strings after field 2.
                    CType(oControl, NTSCheckBox).NTSSetParam(oMenu, strValues(2).Substring(5), strValues(8).Substring(5), strValues(9).Substring(5))
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSRadioButton"
                    'imposto caratteristiche del controllo
                    oControl = New NTSRadioButton
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSRadioButton).EXT = True
                    oControl.AutoSize = False
                    oControl.Text = strValues(1).Substring(5)
                    ' Only a checked value is set here, and NTSSetParam receives field 8 but not
                    ' field 9, unlike the check box.
                    CType(oControl, NTSRadioButton).NTSCheckValue = "S"
                    CType(oControl, NTSRadioButton).NTSText.NTSDbField = strValues(10).Substring(5).Trim
                    'aggiungo controllo a form corrente
                    oParent.Controls.Add(oControl)
                    CType(oControl, NTSRadioButton).NTSSetParam(oMenu, strValues(2).Substring(5), strValues(8).Substring(5))
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSButton"
                    'imposto caratteristiche del controllo
                    oControl = New NTSButton
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSButton).EXT = True
                    oControl.Text = strValues(1).Substring(5)
                    'aggiungo controllo a form corrente
                    oParent.Controls.Add(oControl)
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSPanel"
                    'imposto caratteristiche del controllo
                    oControl = New NTSPanel
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSPanel).EXT = True
                    ' AllowDrop lets the panel accept drag-and-drop, as the picture box and group
                    ' box below also do.
                    oControl.AllowDrop = True
                    CType(oControl, NTSPanel).BorderStyle = BorderStyles.Flat
                    'aggiungo controllo a form corrente
                    oParent.Controls.Add(oControl)
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSPictureBox"
                    'imposto caratteristiche del controllo
                    oControl = New NTSPictureBox
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    'aggiungo controllo a form corrente
                    CType(oControl, NTSPictureBox).EXT = True
                    CType(oControl, NTSPictureBox).BorderStyle = BorderStyles.Flat
                    oControl.AllowDrop = True
                    oParent.Controls.Add(oControl)
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSGroupBox"
                    'imposto caratteristiche del controllo
                    oControl = New NTSGroupBox
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSGroupBox).EXT = True
                    CType(oControl, NTSGroupBox).AllowDrop = True
                    oControl.TabStop = False
                    oControl.Text = strValues(1).Substring(5)
                    'aggiungo controllo a form corrente
                    oParent.Controls.Add(oControl)
                    If lLeft > 0 Then GestControlProp(oControl, True, Nothing, Nothing)
                Case "NTSBarButtonItem"
                    ' Takes a fresh Id from the bar manager located during validation, so this
                    ' branch needs that step to have set oBarManager.
                    oButtonItem = New NTSBarButtonItem
                    oButtonItem.EXT = True
                    oButtonItem.Id = oBarManager.GetNewItemId()
                    oButtonItem.Name = strControlName
                    'inserisco il titolo
                    oButtonItem.Caption = strValues(1).Substring(5)
                    ' A glyph is loaded only if '<name>.gif' exists in oApp.ChildImageDir; any
                    ' failure reading it is swallowed and the button is created without an image.
                    Try
                        'leggo e inserisco solo se esiste immagine gif di supporto alla voce
                        If System.IO.File.Exists(Me.oApp.ChildImageDir & "\" & strControlName & ".gif") Then
                            oButtonItem.Glyph = Image.FromFile(Me.oApp.ChildImageDir & "\" & strControlName & ".gif")
                        End If
                    Catch
                    End Try
                    'aggiungo controllo alla toolbar in chiusura
                    oBarManager.Items.Add(oButtonItem)
                    ' The item is registered with the manager first; linking it into a bar or
                    ' sub-item follows.
                    oBarManager.EndUpdate()
                    If lLeft > 0 Then
                        ' FindBar receives lTop and the dock control found during validation;
                        ' FindBarButton receives lLeft and that bar and returns a link index or
                        ' -1.
                        oBar = FindBar(lTop, CType(oControl, DevExpress.XtraBars.BarDockControl))
                        If Not oBar Is Nothing Then
                            '19/07/2002 La voce di menu xxui va accodata se la barra è vuota,
                            'altrimenti bisogna accodarla solo se sull'ultima riga, quindi lTop 
                            'maggiore dell'ultima riga esistente + 20.
                            lFoundButton = FindBarButton(lLeft, oBar)
                            ' -1: no link at that position, so the button is appended at the end
                            ' of the bar.
                            If lFoundButton = -1 Then
                                '16/09/2002 Se si tratta di riga vuota, si vada ad accodare il pulsante
                                oBar.ItemLinks.Add(oButtonItem)
                                oBar.EndUpdate()
                            Else
                                ' When the matched link belongs to a sub-item, the button goes
                                ' inside that drop-down; otherwise it is appended to the bar
                                ' itself.
                                If CType(oBar.ItemLinks(lFoundButton), Object).GetType.ToString.IndexOf("BarSubItemLink") > -1 Then
                                    'seguiva voce di tipo dropdown
                                    CType(oBar.ItemLinks(lFoundButton).Item, NTSBarSubItem).ItemLinks.Add(oButtonItem)
                                    CType(oBar.ItemLinks(lFoundButton).Item, NTSBarSubItem).EndUpdate()
                                Else
                                    oBar.ItemLinks.Add(oButtonItem)
                                    oBar.EndUpdate()
                                End If
                            End If
                        End If
                        ' Runs even when FindBar returned Nothing, in which case the button is
                        ' registered with the manager but linked into no bar.
                        GestControlProp(oButtonItem, True, Nothing, Nothing)
                    Else
                        ' Attach by name: a bar whose BarName equals mnuParentName gets the button
                        ' directly and ends the search; otherwise that bar's top-level links are
                        ' searched for an item of that name, which is cast to NTSBarSubItem and
                        ' receives the button.
                        For j = 0 To oBarManager.Bars.Count - 1
                            If oBarManager.Bars(j).BarName = mnuParentName Then
                                'barra xxui
                                oBarManager.Bars(j).ItemLinks.Add(oButtonItem)
                                oBarManager.Bars(j).EndUpdate()
                                Exit For
                            Else
                                'ricerca di menù custom di una barra statica
                                For i = 0 To oBarManager.Bars(j).ItemLinks.Count - 1
                                    If oBarManager.Bars(j).ItemLinks(i).Item.Name = mnuParentName Then
                                        CType(oBarManager.Bars(j).ItemLinks(i).Item, NTSBarSubItem).ItemLinks.Add(oButtonItem)
                                        CType(oBarManager.Bars(j).ItemLinks(i).Item, NTSBarSubItem).EndUpdate()
                                        ' This Exit For ends only the link loop; the scan
                                        ' continues with the remaining bars.
                                        Exit For
                                    End If
                                Next
                            End If

                        Next j
                    End If
                Case "NTSBarMenuItem"
                    oMenuItem = New NTSBarMenuItem
                    oMenuItem.EXT = True
                    ' Created as a plain menu entry, not a checkable one.
                    oMenuItem.NTSIsCheckBox = False
                    oMenuItem.Id = oBarManager.GetNewItemId()
                    oMenuItem.Name = strControlName
                    'inserisco il titolo
                    oMenuItem.Caption = strValues(1).Substring(5)
                    'aggiungo controllo alla menu
                    oBarManager.Items.Add(oMenuItem)
                    oBarManager.EndUpdate()
                    ' bOk True means the item goes into the bar's MENUCUSTOM sub-item; False means
                    ' it goes into the sub-item link found at lLeft.
                    bOk = False
                    If lLeft > 0 Then
                        oBar = FindBar(lTop, CType(oControl, DevExpress.XtraBars.BarDockControl))
                        If Not oBar Is Nothing Then
                            lFoundButton = FindBarButton(lLeft, oBar)
                            If lFoundButton = -1 Then
                                'in coda alla voce xxui, devo accodare la voce di menu custom
                                bOk = True
                            Else
                                If CType(oBar.ItemLinks(lFoundButton), Object).GetType.ToString.IndexOf("BarSubItemLink") > -1 Then
                                    'devo cercare la voce custom
                                    bOk = False
                                Else
                                    bOk = True
                                End If
                            End If
                            If bOk Then
                                'la voce seguo è xxui non custom: devo prima creare la voce di menu custom
                                'e inserire una nuova menuitem in fondo alla voce custom
                                'cerco voce Menu Custom
                                lFoundButton = -1
                                ' Looks for an existing MENUCUSTOM link on the bar; lFoundButton
                                ' stays -1 if there is none.
                                For iCustomSubMenu = 0 To oBar.ItemLinks.Count - 1
                                    If oBar.ItemLinks(iCustomSubMenu).Item.Name = "MENUCUSTOM" Then
                                        lFoundButton = iCustomSubMenu
                                        Exit For
                                    End If
                                Next
                            End If
                            'non trovato: devo crearlo come NTSBarSubItem e aggiungere subito voce custom
                            If lFoundButton = -1 Then
                                ' Creates the MENUCUSTOM sub-item with caption 'Custom' and
                                ' appends it as the bar's last link, so its index is
                                ' ItemLinks.Count - 1.
                                oCustomMenuItem = New NTSBarSubItem
                                oCustomMenuItem.EXT = False
                                oCustomMenuItem.Id = oBarManager.GetNewItemId()
                                oCustomMenuItem.Name = "MENUCUSTOM"
                                oCustomMenuItem.Caption = "Custom"
                                'aggiungo controllo alla menu
                                oBarManager.Items.Add(oCustomMenuItem)
                                oBarManager.EndUpdate()
                                oBar.ItemLinks.Add(oCustomMenuItem)
                                oBar.EndUpdate()
                                lFoundButton = oBar.ItemLinks.Count - 1
                            End If
                            'accodo la nuova voce di menu custom
                            CType(oBar.ItemLinks(lFoundButton).Item, NTSBarSubItem).ItemLinks.Add(oMenuItem)
                            ' In the positional case the menu item always lands inside an
                            ' NTSBarSubItem: either the drop-down at lLeft or MENUCUSTOM.
                            CType(oBar.ItemLinks(lFoundButton).Item, NTSBarSubItem).EndUpdate()
                            GestControlProp(oMenuItem, True, Nothing, Nothing)
                        End If
                    Else
                        ' Attach by name: on the bar named mnuParentName the item goes into that
                        ' bar's MENUCUSTOM sub-item, created if missing, and the search ends; on
                        ' other bars a top-level link named mnuParentName receives the item
                        ' directly.
                        For lIndex = 0 To oBarManager.Bars.Count - 1
                            If oBarManager.Bars(lIndex).BarName = mnuParentName Then
                                'Voce sotto una menu dinamico
                                'cerco se esiste un menu custom xxui
                                lFoundButton = -1
                                For j = 0 To oBarManager.Bars(lIndex).ItemLinks.Count - 1
                                    If oBarManager.Bars(lIndex).ItemLinks(j).Item.Name = "MENUCUSTOM" Then
                                        lFoundButton = j
                                        Exit For
                                    End If
                                Next
                                If lFoundButton = -1 Then
                                    oCustomMenuItem = New NTSBarSubItem
                                    oCustomMenuItem.EXT = False
                                    oCustomMenuItem.Id = oBarManager.GetNewItemId()
                                    oCustomMenuItem.Name = "MENUCUSTOM"
                                    oCustomMenuItem.Caption = "Custom"
                                    oBarManager.Items.Add(oCustomMenuItem)
                                    oBarManager.EndUpdate()
                                    oBarManager.Bars(lIndex).ItemLinks.Add(oCustomMenuItem)
                                    oBarManager.Bars(lIndex).EndUpdate()
                                    lFoundButton = oBarManager.Bars(lIndex).ItemLinks.Count - 1
                                End If
                                CType(oBarManager.Bars(lIndex).ItemLinks(lFoundButton).Item, NTSBarSubItem).ItemLinks.Add(oMenuItem)
                                CType(oBarManager.Bars(lIndex).ItemLinks(lFoundButton).Item, NTSBarSubItem).EndUpdate()
                                Exit For
                            Else
                                'ricerco submenu
                                For iCustomSubMenu = 0 To oBarManager.Bars(lIndex).ItemLinks.Count - 1
                                    If oBarManager.Bars(lIndex).ItemLinks(iCustomSubMenu).Item.Name = mnuParentName Then
                                        CType(oBarManager.Bars(lIndex).ItemLinks(iCustomSubMenu).Item, NTSBarSubItem).ItemLinks.Add(oMenuItem)
                                        CType(oBarManager.Bars(lIndex).ItemLinks(iCustomSubMenu).Item, NTSBarSubItem).EndUpdate()
                                        Exit For
                                    End If
                                Next
                            End If
                        Next lIndex
                    End If
                ' The page takes the size of the tab control's first child, so the tab control
                ' must already hold at least one page or Controls(0) throws.
                Case "NTSTabPage"
                    oControl = New NTSTabPage
                    oControl.Name = strControlName
                    oControl.Text = strValues(1).Substring(5)
                    CType(oControl, NTSTabPage).EXT = True
                    oControl.Size = oParent.Controls(0).Size
                    CType(oParent, NTSTabControl).TabPages.Add(oControl)
                    ' GestControlProp receives the page in its fourth argument instead of the
                    ' first.
                    If lLeft > 0 Then GestControlProp(Nothing, True, Nothing, oControl)
                Case "NTSGrid"
                    oControl = New NTSGrid
                    oControl.Text = strValues(1).Substring(5)
                    oControl.Name = strControlName
                    oControl.Location = New Point(lLeft, lTop)
                    CType(oControl, NTSGrid).EXT = True
                    ' Field 10 is stored as the grid's Ext_DataSoruce rather than as a bound
                    ' field; default size is 200 by 100 pixels.
                    CType(oControl, NTSGrid).Ext_DataSoruce = strValues(10).Substring(5).Trim()
                    oControl.Height = 100
                    oControl.Width = 200
                    'creo la view associata alla grid
                    oGridView = New NTSGridView
                    CType(oControl, NTSGrid).EmbeddedNavigator.Name = ""
                    CType(oControl, NTSGrid).MainView = oGridView
                    ' The new view becomes MainView and is registered in ViewCollection before its
                    ' options are set and before the grid joins its parent.
                    CType(oControl, NTSGrid).ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {oGridView})
                    CType(oGridView, ColumnView).ActiveFilterEnabled = False
                    oGridView.Enabled = True
                    oGridView.OptionsBehavior.AutoPopulateColumns = False
                    oGridView.GridControl = CType(oControl, NTSGrid)
                    oGridView.GroupFooterShowMode = GroupFooterShowMode.Hidden
                    ' View name is 'grv' plus the control name without its first two characters,
                    ' e.g. 'grOrders' gives 'grvOrders'; a name shorter than two characters makes
                    ' Substring throw.
                    oGridView.Name = "grv" & oControl.Name.Substring(2)
                    oGridView.NTSAllowDelete = True
                    oGridView.NTSAllowInsert = True
                    oGridView.NTSAllowUpdate = True
                    oGridView.NTSMenuContext = Nothing
                    oGridView.OptionsCustomization.AllowRowSizing = True
                    oGridView.OptionsNavigation.EnterMoveNextColumn = True
                    oGridView.OptionsNavigation.UseTabKey = False
                    oGridView.OptionsSelection.EnableAppearanceFocusedRow = False
                    oGridView.OptionsView.ColumnAutoWidth = False
                    oGridView.OptionsView.EnableAppearanceEvenRow = True
                    oGridView.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
                    oGridView.OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Never
                    oGridView.OptionsView.ShowGroupPanel = False
                    oGridView.RowHeight = 16
                    ' Added to the parent and then to grvTotal before NTSSetParam runs on the
                    ' view.
                    oParent.Controls.Add(oControl)
                    '16/10/2007
                    'QUESTA RIGA ERA STATA TOLTA
                    'secondo me va messa, è utile non perde tempo nelle gest
                    'solo se la grid è stata caricata correttamente
                    grvTotal.Add(oControl)
                    oGridView.NTSSetParam(oMenu, strValues(2).Substring(5))
                    ' GestControlProp receives the view, not the grid control.
                    If lLeft > 0 Then GestControlProp(oGridView, True, Nothing, Nothing)
                    'Attenzione, al momento la grid viene eliminata se non associata ad alcuna user control
                    'va cancellato tutto se la grid non ha dei valori di daapater
                    If CType(oControl, NTSGrid).DefaultView Is Nothing Then
                        ' When the grid has no DefaultView after NTSSetParam, view and grid are
                        ' disposed; they were already added to the parent and grvTotal, and the
                        ' method still returns True.
                        oGridView.Dispose()
                        oGridView = Nothing
                        oControl.Dispose()
                        oControl = Nothing
                    End If
                Case "NTSGridColumn"
                    '19/03/2009 Gestione colonne grid in ExtendedMode
                    oCol = New NTSGridColumn
                    ' Name and FieldName are both the lower-cased control name, consistent with
                    ' the case-insensitive duplicate check.
                    oCol.Name = strControlName.ToLower
                    oCol.EXT = True
                    oCol.AppearanceCell.Options.UseBackColor = True
                    oCol.AppearanceCell.Options.UseTextOptions = True
                    oCol.Caption = strValues(1).Substring(5)
                    oCol.Enabled = True
                    oCol.FieldName = strControlName.ToLower
                    oCol.FilterMode = ColumnFilterMode.DisplayText
                    oCol.NTSRepositoryComboBox = Nothing
                    oCol.NTSRepositoryItemCheck = Nothing
                    oCol.NTSRepositoryItemText = Nothing
                    oCol.NTSRepositoryItemMemo = Nothing
                    oCol.Visible = True
                    oCol.Width = 100
                    ' VisibleIndex is the column count before the add, so the new column is shown
                    ' last.
                    oCol.VisibleIndex = CType(oParent, NTSGridView).Columns.Count
                    oCol.OptionsFilter.AllowFilter = False
                    oCol.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
                    oCol.SortOrder = DevExpress.Data.ColumnSortOrder.None
                    CType(oParent, NTSGridView).Columns.Add(oCol)
                    ' Field 0 selects the editor setup: 1 numeric, 2 text, 3 date, 4 check, 5
                    ' combo, 6 text with the last NTSSetParamSTR argument True; any other value
                    ' adds the column without calling an NTSSetParam method.
                    Select Case strValues(0).Substring(5)
                        Case "1"
                            oCol.NTSSetParamNUM(oMenu, strValues(2).Substring(5), strValues(6).Substring(5), CLN__STD.NTSCInt(strValues(5).Substring(5)), CLN__STD.NTSCDec(strValues(3).Substring(5)), CLN__STD.NTSCDec(strValues(4).Substring(5)))
                            If strValues(11).Substring(5) <> "" Then
                                oCol.NTSSetParamZoom(strValues(11).Substring(5))
                            End If
                        Case "2"
                            oCol.NTSSetParamSTR(oMenu, strValues(2).Substring(5), CLN__STD.NTSCInt(strValues(5).Substring(5)), CBool(strValues(7).Substring(5)), False)
                            If strValues(11).Substring(5) <> "" Then
                                oCol.NTSSetParamZoom(strValues(11).Substring(5))
                            End If
                        Case "3"
                            ' The date column converts fields 3 and 4 with NTSCDate, unlike the
                            ' date text box, which uses GctlCreaControlloExt_TraduciData.
                            oCol.NTSSetParamDATA(oMenu, strValues(2).Substring(5), CBool(strValues(7).Substring(5)), "D", CLN__STD.NTSCDate(strValues(3).Substring(5)), CLN__STD.NTSCDate(strValues(4).Substring(5)))
                        Case "4"
                            oCol.NTSSetParamCHK(oMenu, strValues(2).Substring(5), strValues(8).Substring(5), strValues(9).Substring(5))
                        Case "5"
                            ' The combo column is configured only when field 12 has entries,
                            ' parsed as code;text like the combo box, with 'val' as display and
                            ' 'cod' as value argument.
                            If strValues(12).Substring(5).Trim <> "" Then
                                strT = strValues(12).Substring(5).Split("§"c)
                                dtbComboValue = New DataTable
                                dtbComboValue.Columns.Add("cod", GetType(String))
                                dtbComboValue.Columns.Add("val", GetType(String))
                                For i = 0 To strT.Length - 1
                                    dtbComboValue.Rows.Add(New String() _
                                            {strT(i).Substring(0, strT(i).IndexOf(";")), _
                                             strT(i).Substring(strT(i).IndexOf(";") + 1)})
                                Next
                                oCol.NTSSetParamCMB(oMenu, strValues(2).Substring(5), dtbComboValue, "val", "cod")
                            End If
                        Case "6"
                            oCol.NTSSetParamSTR(oMenu, strValues(2).Substring(5), CLN__STD.NTSCInt(strValues(5).Substring(5)), CBool(strValues(7).Substring(5)), True)
                            If strValues(11).Substring(5) <> "" Then
                                oCol.NTSSetParamZoom(strValues(11).Substring(5))
                            End If
                    End Select
                    'il focus va cambiato
                    If bInEditingForm Then
                        ' Only in editing mode is the new column focused, looked up by the
                        ' original, not lower-cased, name through NTSGetColumnByName, and then
                        ' passed to GestControlProp when placed by position.
                        CType(oParent, NTSGridView).FocusedColumn = CType(oParent, NTSGridView).NTSGetColumnByName(strControlName)
                        If lLeft > 0 Then GestControlProp(CType(oParent, NTSGridView).FocusedColumn, True, Nothing, Nothing)
                    End If

                Case Else
                    ' Any type name without a branch ends here with False, including names that
                    ' passed the substring checks above without matching a Case exactly.
                    oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222134375000, "Da fare: creazione di controllo di tipo |" & strTipoControllo & "|"))
                    Return False
            End Select

            ' Reached after every successful branch, including a grid disposed for lacking a
            ' DefaultView.
            Return True
        Catch ex As Exception
            ' Any exception, including index or conversion errors from strParams, goes to
            ' CLN__STD.GestError and is rethrown as an NTSException, so errors never turn into a
            ' False return.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

End Class
