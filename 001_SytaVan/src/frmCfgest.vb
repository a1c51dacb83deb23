''' <summary>
''' Dialog that collects the settings for one new control: the caller sets the control type and a
''' suggested name, and gets back a validated name plus one encoded settings string. Init stores the
''' menu and application objects. Load fills the grid column type combo and sets the parameters of
''' every editor. The first activation shows the type and disables the editors that do not apply to
''' it. OK checks the name prefix for that type and the database field, then writes the name and the
''' settings string. Cancel clears both. The form closes only through these two buttons.
''' </summary>
Public Class frmCfgest

    Inherits SytaVan.FRM__CHIL

    ''' <summary>
    ''' Each of these starts at -1 and is exposed only through the matching read-only property
    ''' below.
    ''' </summary>
    Private Moduli_P As Integer = -1
    Private ModuliExt_P As Integer = -1
    Private ModuliSup_P As Integer = -1
    Private ModuliSupExt_P As Integer = -1
    Private ModuliPtn_P As Integer = -1
    Private ModuliPtnExt_P As Integer = -1

    ''' <summary>
    ''' Input and output: the caller puts a suggested name here before showing the form, and it is
    ''' copied into edName on first activation. OK replaces it with the trimmed name. Cancel sets it
    ''' to empty, so an empty value after the dialog closes means nothing was confirmed.
    ''' </summary>
    Public strNomeControllo As String = ""
    ''' <summary>
    ''' Input set by the caller before the form is shown. It chooses the prefix rule in cmdOk_Click
    ''' and which editors SettaControlli disables. It must match one of the Case strings exactly,
    ''' such as "NTSGridColumn" or "NTSLabel".
    ''' </summary>
    Public strTipoControllo As String = ""
    ''' <summary>
    ''' Output only: after OK it holds the pipe-separated KEY:value settings string built in
    ''' cmdOk_Click. Cancel sets it to empty.
    ''' </summary>
    Public strCtrlValueOut As String = ""

    ''' <summary>
    ''' Set to True only by the OK and Cancel paths, just before Close. frmCfgest_FormClosing
    ''' cancels any close attempted while it is still False.
    ''' </summary>
    Private bClose As Boolean = False

    Public ReadOnly Property Moduli() As Integer
        Get
            Return Moduli_P
        End Get
    End Property

    Public ReadOnly Property ModuliExt() As Integer
        Get
            Return ModuliExt_P
        End Get
    End Property

    Public ReadOnly Property ModuliSup() As Integer
        Get
            Return ModuliSup_P
        End Get
    End Property

    Public ReadOnly Property ModuliSupExt() As Integer
        Get
            Return ModuliSupExt_P
        End Get
    End Property

    Public ReadOnly Property ModuliPtn() As Integer
        Get
            Return ModuliPtn_P
        End Get
    End Property

    Public ReadOnly Property ModuliPtnExt() As Integer
        Get
            Return ModuliPtnExt_P
        End Get
    End Property

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Keeps the menu and its App in oMenu and oApp and always returns True. Param, Ditta and
    ''' SharedControls are not read. It must be called before the form loads, because InitControls
    ''' passes oMenu to every NTSSetParam and every error handler reads oApp.
    ''' </summary>
    Public Function Init(ByRef Menu As CLE__MENU, _
                         ByRef Param As CLE__CLDP, _
                         Optional ByVal Ditta As String = "", _
                         Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean

        oMenu = Menu
        oApp = oMenu.App
        Return True

    End Function

    ''' <summary>
    ''' Builds the designer controls. It does not touch oMenu or oApp, so those stay unset until
    ''' Init is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()


        'Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent

    End Sub

#End Region
    ''' <summary>
    ''' Gives each editor its caption, maximum length and value rules. It is called from Load after
    ''' cbGridColType has been bound.
    ''' </summary>
    Private Sub InitControls()
        Try
            Me.edValueUnCheck.NTSSetParam(oMenu, "Valore UnCheck", 2, False)
            Me.edValueCheck.NTSSetParam(oMenu, "Valore Check", 2, False)
            ' A length of 0 is passed for the format editor, unlike the fixed limits given to the
            ' other text editors.
            Me.edFormat.NTSSetParam(oMenu, "Formato numero (es #,##0.00, 0.00, 0, ...)", 0, False)
            Me.edMax.NTSSetParam(oMenu, "Valore massimo", 20, False)
            Me.edMin.NTSSetParam(oMenu, "Valore minimo", 20, False)
            Me.edNomeCampo.NTSSetParam(oMenu, "Nome Campo per messaggi", 255, False)
            Me.edText.NTSSetParam(oMenu, "Text/Caption", 255, False)
            Me.edName.NTSSetParam(oMenu, "Nome nuovo controllo", 30, False)
            ' The checkbox is given the string values "-1" and "0". cmdOk_Click later reads its
            ' NTSText value into the NULL entry.
            Me.ckAllowNull.NTSSetParam(oMenu, "Accetta campo vuoto", "-1", "0")
            Me.cbGridColType.NTSSetParam("Tipo colonna nella griglia")
            ' The max length editor is numeric: it uses the "#,##0" format, 20 characters, and
            ' accepts values from 0 to 999999999999999.
            Me.edMaxLen.NTSSetParam(oMenu, "Lunghezza massima", "#,##0", 20, 0D, 999999999999999D)
            Me.edPrgZoom.NTSSetParam(oMenu, "Programma per lo zoom", 30, True)
            Me.edDatabase.NTSSetParam(oMenu, "Collegamento con il database", 50, True)
            ' The item list editor is multi-line input. cmdOk_Click joins its lines with "§"
            ' before writing the ITEM entry.
            Me.edCombo.NTSSetParam(oMenu, "Elementi per ComboBox/ListBox", 0)


            ' The script hook runs last, after every control above already has its parameters.
            Me.NTSScriptExec("InitControls", Me, Nothing)
        Catch ex As Exception
            ' An error here is reported through GestError and does not propagate, so the form
            ' still opens with whatever parameters were applied before the failure.
            Dim sTmp As String = CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, Me.oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears both outputs so the caller sees a cancelled dialog, then sets bClose so FormClosing
    ''' lets the window close.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        strNomeControllo = ""
        strCtrlValueOut = ""
        bClose = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates and then publishes the result. On a validation failure the method returns before
    ''' bClose is set, so the form stays open for the user to correct the input.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' An empty or all-blank name stops here with an error, whatever the control type.
        If edName.Text.Trim().Trim() = "" Then
            oApp.MsgBoxErr(oApp.Tr(Me, 127791222134531250, "Operazione annullata (oppure non è stato indicato il nome da assegnare al nuovo controllo)"))
        Else
            'SWITCH di controllo
            Select Case strTipoControllo
                ' Each single-line If covers both the message and the Return after the colon, so a
                ' name with the wrong prefix stops at once and a correct prefix falls through to
                ' the database check. Left returns the whole string when it is shorter than the
                ' count, so "e" fails the "ed" test.
                Case "NTSTextBoxNum"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "ed" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 128933553302627349, "Il nome del controllo deve iniziare per 'ed'")) : Return
                Case "NTSTextBoxStr"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "ed" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 128933553397318485, "Il nome del controllo deve iniziare per 'ed'")) : Return
                Case "NTSTextBoxData"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "ed" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 128933553442476469, "Il nome del controllo deve iniziare per 'ed'")) : Return
                Case "NTSMemoBox"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "ed" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 128933553488259477, "Il nome del controllo deve iniziare per 'ed'")) : Return
                Case "NTSLabel"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "lb" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222135156250, "Il nome del controllo deve iniziare per 'lb'")) : Return
                Case "NTSComboBox"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "cb" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222135312500, "Il nome del controllo deve iniziare per 'cb'")) : Return
                Case "NTSListBox"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "li" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222135468750, "Il nome del controllo deve iniziare per 'li'")) : Return
                Case "NTSCheckBox"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "ck" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222135625000, "Il nome del controllo deve iniziare per 'ck'")) : Return
                ' Some prefixes are three characters long, so the count passed to Left must match
                ' the prefix length. For example, "optSi" passes the "opt" test.
                Case "NTSRadioButton"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 3) <> "opt" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222135781250, "Il nome del controllo deve iniziare per 'opt'")) : Return
                Case "NTSButton"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 3) <> "cmd" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222135937500, "Il nome del controllo deve iniziare per 'cmd'")) : Return
                Case "NTSPanel"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "pn" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222136093750, "Il nome del controllo deve iniziare per 'pn'")) : Return
                Case "NTSPictureBox"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "pc" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222136250000, "Il nome del controllo deve iniziare per 'pc'")) : Return
                Case "NTSGroupBox"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "fm" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222136406250, "Il nome del controllo deve iniziare per 'fm'")) : Return
                ' NTSBarButtonItem, NTSBarMenuItem and NTSBarSubItem all require the same "tlb"
                ' prefix.
                Case "NTSBarButtonItem"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 3) <> "tlb" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222136562500, "Il nome del controllo deve iniziare per 'tlb'")) : Return
                Case "NTSBarMenuItem"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 3) <> "tlb" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222136718750, "Il nome del controllo deve iniziare per 'tlb'")) : Return
                Case "NTSBarSubItem"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 3) <> "tlb" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127874085889513544, "Il nome del controllo deve iniziare per 'tlb'")) : Return
                Case "NTSTabPage"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 3) <> "tbp" Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 127791222136875000, "Il nome del controllo deve iniziare per 'tbp'")) : Return
                ' A grid must also have a plain table name in edDatabase: any dot is rejected. For
                ' example, "artico" passes and "artico.codice" does not.
                Case "NTSGrid"
                    If Microsoft.VisualBasic.Left(edName.Text.Trim(), 2) <> "gr" Then _
                    oApp.MsgBoxErr(oApp.Tr(Me, 130519643382675007, "Il nome del controllo deve iniziare per 'gr'")) : Return
                    If edDatabase.Text.Trim().Contains(".") Then _
                        oApp.MsgBoxErr(oApp.Tr(Me, 130519646914041935, "Nella creazione di griglie il nome della tabella NON deve contenere il nome di nessun campo")) : Return
                ' No prefix check is applied to grid columns.
                Case "NTSGridColumn"
                    ' niente da fare! è il controllo base
                Case Else
                    ' No Return follows this message, so an unknown type still continues to the
                    ' database check and the output step.
                    oApp.MsgBoxErr(oApp.Tr(Me, 127791222137031250, "Per il controllo di tipo '|" + strTipoControllo + "|' non è stato specificato il prefisso"))
            End Select


            ' Only the text after the first dot is checked. For example, "tab.campo" splits into
            ' {"tab","campo"} and passes, because "campo" has 5 characters. In "a.b.c" only "b" is
            ' measured. A value with no dot is not checked at all.
            If edDatabase.Text.Trim() <> "" Then
                Dim vet As String()
                vet = edDatabase.Text.Split(CType(".", Char))

                If vet.Length > 1 Then
                    If vet(1).Length > 30 Then
                        oApp.MsgBoxErr(oApp.Tr(Me, 129418051319284217, "Il nome del campo del database non deve essere più lungo di 30 caratteri."))
                        Exit Sub
                    End If
                End If
            End If

            ' Both outputs are written only after every check above has passed.
            strNomeControllo = edName.Text.Trim()
            ' The string uses fixed four-letter keys joined by "|". GRIC is the cod of the
            ' selected combo row, and NULL comes from the checkbox's NTSText. DBAS uses the
            ' database text when GRIC is "0" and the control name otherwise. For example, cod 1
            ' with the name "edPrezzo" gives "DBAS:edPrezzo". ITEM turns each CrLf into "§", so
            ' "A", CrLf, "B" becomes "A§B". Values are not escaped, so a "|" inside any field
            ' becomes part of the separators.
            strCtrlValueOut = "GRIC:" & Me.cbGridColType.SelectedValue.ToString & _
                                "|TEXT:" & Me.edText.Text & _
                                "|NOME:" & Me.edNomeCampo.Text & _
                                "|VMIN:" & Me.edMin.Text.Trim & _
                                "|VMAX:" & Me.edMax.Text.Trim & _
                                "|MLEN:" & Me.edMaxLen.Text.Trim & _
                                "|FORM:" & Me.edFormat.Text.Trim & _
                                "|NULL:" & Me.ckAllowNull.NTSText.Text & _
                                "|CHEC:" & Me.edValueCheck.Text.Trim & _
                                "|UNCH:" & Me.edValueUnCheck.Text.Trim & _
                                "|DBAS:" & IIf(Me.cbGridColType.SelectedValue.ToString() = "0", Me.edDatabase.Text.Trim, Me.edName.Text.Trim).ToString() & _
                                "|ZOOM:" & Me.edPrgZoom.Text.Trim & _
                                "|ITEM:" & Me.edCombo.Text.Trim.Replace(vbCrLf, "§")
            ' bClose must be set before Close, or FormClosing would cancel the close.
            bClose = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds the list of grid column types and binds it before InitControls runs.
    ''' </summary>
    Private Sub frmCfgest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Each row pairs an Int32 cod with a display label. The cod ends up in GRIC through
            ' SelectedValue. The label is what SettaControlli and
            ' cbGridColType_SelectedIndexChanged compare against, so changing a label here also
            ' means changing those Case strings.
            Dim dtcb As New DataTable
            dtcb.Columns.Add("cod", GetType(Int32))
            dtcb.Columns.Add("val", GetType(String))

            ' Row 0, with the dashed label, marks "no type chosen yet". The selection handler
            ' keeps the editor panel disabled while it is selected.
            dtcb.Rows.Add(New Object() {0, "--------"})
            dtcb.Rows.Add(New Object() {1, "Numero"})
            dtcb.Rows.Add(New Object() {2, "Stringa"})
            dtcb.Rows.Add(New Object() {3, "Data"})
            dtcb.Rows.Add(New Object() {4, "CheckBox"})
            dtcb.Rows.Add(New Object() {5, "ComboBox"})
            dtcb.Rows.Add(New Object() {6, "Stringa Multiline"})


            ' Commits the added rows so the table starts with no pending changes.
            dtcb.AcceptChanges()

            ' ValueMember "cod" makes SelectedValue return the integer code. DisplayMember "val"
            ' makes Text return the label.
            Me.cbGridColType.DataSource = dtcb
            Me.cbGridColType.ValueMember = "cod"
            Me.cbGridColType.DisplayMember = "val"

            ' Runs after the combo is bound, so its NTSSetParam call applies to the bound list.
            Me.InitControls()

        Catch exc As Exception
            ' A binding error is reported and does not propagate, so the form still opens.
            Dim sTmp As String = CLN__STD.GestError(exc, Me, "", Me.oApp.InfoError, Me.oApp.ErrorLogFile, True)

        End Try
    End Sub

    ''' <summary>
    ''' Runs once, after Load, when the caller's strTipoControllo and strNomeControllo are already
    ''' set.
    ''' </summary>
    Private Sub frmCfgest_ActivatedFirst(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ActivatedFirst
        Try
            Me.lbCtrlType.Text = strTipoControllo
            ' A grid column needs a column type first, so the combo is enabled and the editor
            ' panel stays off until cbGridColType_SelectedIndexChanged turns it on.
            If strTipoControllo = "NTSGridColumn" Then
                Me.cbGridColType.Enabled = True
                Me.SolnonexPanel1.Enabled = False
            Else
                ' Other types do not use the combo, so it is locked and the editors are adjusted
                ' for the type right away. GRIC then carries the value of whichever row binding
                ' selected.
                Me.cbGridColType.Enabled = False
                Me.SolnonexPanel1.Enabled = True
                Me.SettaControlli()
            End If
            ' The suggested name is copied in last, after the editors have been enabled or
            ' disabled.
            Me.edName.Text = strNomeControllo
        Catch ex As Exception
            Dim sTmp As String = CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, Me.oApp.ErrorLogFile, True)

        End Try
    End Sub

    ''' <summary>
    ''' Disables the editors that do not apply to the current type, and for numeric and date types
    ''' it also fills in default min and max values. It only ever sets Enabled to False and never
    ''' back to True, so it relies on being called once per form. The combo is locked as soon as a
    ''' column type is picked, which keeps it to one call.
    ''' </summary>
    Public Sub SettaControlli()
        Try
            'SWITCH di controllo
            Select Case strTipoControllo
                Case "NTSGridColumn"
                    ' For grid columns the choice is driven by the combo's display label, not its
                    ' cod, so these strings must match the labels added in Load.
                    Select Case Me.cbGridColType.Text
                        Case "Numero"
                            Me.ckAllowNull.Enabled = False
                            Me.edValueCheck.Enabled = False
                            Me.edValueUnCheck.Enabled = False
                            ' The numeric defaults are plus and minus 999999999999999999 as text,
                            ' written into the editors and not just disabled.
                            Me.edMin.Text = CStr(-999999999999999999L)
                            Me.edMax.Text = CStr(999999999999999999L)
                            Me.edCombo.Enabled = False

                        Case "Stringa", "Stringa Multiline"
                            Me.edMin.Enabled = False
                            Me.edMax.Enabled = False
                            Me.edFormat.Enabled = False
                            Me.edValueCheck.Enabled = False
                            Me.edValueUnCheck.Enabled = False
                            Me.edCombo.Enabled = False
                            ' The multiline variant shares the string case and also disables the
                            ' zoom program editor.
                            If Me.cbGridColType.Text = "Stringa Multiline" Then Me.edPrgZoom.Enabled = False

                        Case "Data"
                            Me.edValueCheck.Enabled = False
                            Me.edValueUnCheck.Enabled = False
                            Me.edMaxLen.Enabled = False
                            Me.edFormat.Enabled = False
                            ' Date limits are built from day/month/year literals through
                            ' CLN__STD.IntSetDate.
                            Me.edMin.Text = CLN__STD.IntSetDate("01/01/1900")
                            Me.edMax.Text = CLN__STD.IntSetDate("31/12/2099")
                            Me.edPrgZoom.Enabled = False
                            Me.edCombo.Enabled = False


                        Case "CheckBox"
                            Me.edMin.Enabled = False
                            Me.edMax.Enabled = False
                            Me.edFormat.Enabled = False
                            Me.edMaxLen.Enabled = False
                            Me.ckAllowNull.Enabled = False
                            Me.edPrgZoom.Enabled = False
                            Me.edCombo.Enabled = False


                        Case "ComboBox"
                            Me.edMin.Enabled = False
                            Me.edMax.Enabled = False
                            Me.edFormat.Enabled = False
                            Me.edMaxLen.Enabled = False
                            Me.edValueCheck.Enabled = False
                            Me.edValueUnCheck.Enabled = False
                            Me.ckAllowNull.Enabled = False
                            Me.edPrgZoom.Enabled = False
                    End Select

                ' Each control type below disables its own set of editors. An editor left enabled
                ' here is one whose value is meant to carry over into strCtrlValueOut.
                Case "NTSTextBoxNum"
                    Me.edText.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.edMin.Text = CStr(-999999999999999999L)
                    Me.edMax.Text = CStr(999999999999999999L)
                    Me.edCombo.Enabled = False

                Case "NTSTextBoxStr"
                    Me.edText.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.edCombo.Enabled = False

                Case "NTSTextBoxData"
                    Me.edText.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edMin.Text = CLN__STD.IntSetDate("01/01/1900")
                    Me.edMax.Text = CLN__STD.IntSetDate("31/12/2099")
                    Me.edCombo.Enabled = False

                Case "NTSMemoBox"
                    Me.edText.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edCombo.Enabled = False


                ' A label keeps only the name, the text and the database link. The prefix check in
                ' cmdOk_Click requires "lb".
                Case "NTSLabel"
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edCombo.Enabled = False


                Case "NTSComboBox"
                    Me.edText.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False


                Case "NTSListBox"
                    Me.edText.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False


                Case "NTSCheckBox"
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edCombo.Enabled = False

                Case "NTSRadioButton"
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edCombo.Enabled = False

                ' Buttons and the bar, tab and group types also disable the database link, so
                ' their DBAS entry comes from whatever edDatabase already held.
                Case "NTSButton"
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False


                Case "NTSPanel"
                    Me.edText.Enabled = False
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False

                Case "NTSPictureBox"
                    Me.edText.Enabled = False
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False

                Case "NTSGroupBox"
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False

                Case "NTSBarButtonItem"
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False
                    ' This message is shown each time SettaControlli runs for a bar button, which
                    ' happens on first activation.
                    oMenu.App.MsgBoxInfo("Per assegnare una icona salvare il file .gif nella subdir 'BNImages' con nome file uguale al nome del nuovo controllo")

                Case "NTSBarMenuItem"
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False

                Case "NTSBarSubItem"
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False

                Case "NTSTabPage"
                    Me.edNomeCampo.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edDatabase.Enabled = False
                    Me.edCombo.Enabled = False

                ' A grid keeps the database editor enabled. cmdOk_Click requires a table name
                ' without a dot for it.
                Case "NTSGrid"
                    Me.edText.Enabled = False
                    Me.edMin.Enabled = False
                    Me.edMax.Enabled = False
                    Me.edFormat.Enabled = False
                    Me.edMaxLen.Enabled = False
                    Me.edValueCheck.Enabled = False
                    Me.edValueUnCheck.Enabled = False
                    Me.ckAllowNull.Enabled = False
                    Me.edPrgZoom.Enabled = False
                    Me.edCombo.Enabled = False

            End Select

        Catch exc As Exception
            ' Errors while toggling editors are reported, and the editors keep whatever state they
            ' had already reached.
            Dim sTmp As String = CLN__STD.GestError(exc, Me, "", Me.oApp.InfoError, Me.oApp.ErrorLogFile, True)

        End Try
    End Sub

    ''' <summary>
    ''' Handles the column type choice for grid columns: picking a real type locks the combo and
    ''' applies SettaControlli, while the placeholder row keeps the editors off.
    ''' </summary>
    Private Sub cbGridColType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbGridColType.SelectedIndexChanged
        Try

            ' The test uses the display label, so it depends on row 0's label set in Load.
            If Me.cbGridColType.Text <> "--------" Then
                ' Disabling the combo right after a real choice means SettaControlli, which only
                ' disables editors, runs for at most one column type per form.
                Me.cbGridColType.Enabled = False
                Me.SolnonexPanel1.Enabled = True
                Me.SettaControlli()
            Else
                Me.cbGridColType.Enabled = True
                Me.SolnonexPanel1.Enabled = False

            End If

        Catch exc As Exception
            Dim sTmp As String = CLN__STD.GestError(exc, Me, "", Me.oApp.InfoError, Me.oApp.ErrorLogFile, True)

        End Try
    End Sub

    ''' <summary>
    ''' Blocks any close that did not come from OK or Cancel, such as the window's close box, by
    ''' cancelling the event while bClose is False.
    ''' </summary>
    Private Sub frmCfgest_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not bClose Then e.Cancel = True
    End Sub
End Class
