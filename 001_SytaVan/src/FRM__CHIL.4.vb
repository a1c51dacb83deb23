' Base child-form behaviour: keyboard shortcuts, click and mouse-down configuration hooks, load
' and close handling. Load wires the form to oMenu and oApp, creates extra controls read from
' configuration, sets icon and caption, and logs timings. FormClosing either hides a preloaded
' form for reuse or releases the form's helper objects. FormClosed tells oMenu that the child is
' gone and pops the modal stack. The keyboard editing mode shares arDisable with ControlliBloccati
' and shares frmControls and formColor with FormClosing, so entering and leaving that mode must
' pair up.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports SytaVan.CLN__STD
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Variabili private "


	'disabilita il necessario alla gestione del consente a capo (ad esempio nei campi descrizione dei dettagli...

#End Region 'Variabili private

#Region " Dichiarazioni variabili Generate Proprietà messa a PRIVATE fuori dal designer per poterle usare ary__chil.Er__fm_mouseup e fm_click "

	'Variabili per gestione del send_textbox

#End Region

    ''' <summary>
    ''' Central KeyUp dispatcher. The help key and the editing-mode toggle run before the
    ''' active-control check, while Enter, PageUp/PageDown, Escape and the Ctrl+Shift+Alt
    ''' configuration keys need an active control.
    ''' </summary>
    Private Sub FRM__CHIL_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If IsBis() Then Exit Sub
        If Me.Name = "FRM__GCPR" OrElse Me.Name = "FRM__CGTL" Then Exit Sub

        ' Macro recording sees every key, even when the bKeyPres gate below stops further
        ' handling.
        If bRecMacro Then RecMacro(e)

        ' Handling goes on only when bKeyPres is set. It is reset here, so one set flag allows at
        ' most one pass through the shortcuts below.
        If Not bKeyPres Then Exit Sub
        bKeyPres = False

        Dim strControlType As String = ""
        If Not CType(sender, Form).ActiveControl Is Nothing Then
            strControlType = CType(sender, Form).ActiveControl.GetType.ToString
            ' For a type whose name contains ".NTSXX", the focused inner control's type is used
            ' instead. If the lookup fails, the outer type string is kept.
            If strControlType.IndexOf(".NTSXX") > -1 Then
                Try
                    strControlType = NTSCStr(NTSFindControlFocused(CType(sender, Form).ActiveControl).GetType)
                Catch ex As Exception

                End Try
            End If
        End If

        If Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt _
        AndAlso e.KeyCode = Keys.F1 AndAlso Not bKeyUpF1Disable Then
            'In Ultima Form tramatata
            Try
                'pubblica help 
                Dim oPar As New CLE__CLDP()
                oPar.strPar1 = strHelpContext								'help context
                ' Example: Me.Name "FRM__ABCD" gives Substring(3) "__abcd" after lowercasing, then
                ' "--abcd", then "bs--abcd.htm". strPar3 is built the same way from strNomeFile
                ' with two characters dropped.
                oPar.strPar2 = "bs" & Me.Name.Substring(3).Replace("_", "-").ToLower & ".htm"	'Nome file in caso di solo winform					
                oPar.strPar3 = "bs" & strNomeFile.Substring(2).Replace("_", "-").ToLower & ".htm"	'Nome file in caso di solo winform					
                ' The wildcard "*" is replaced by the page name built from strNomeFile. This
                ' replacement persists in strHelpContext for later F1 presses.
                If strHelpContext = "*" Then strHelpContext = "bs" & strNomeFile.Substring(2).Replace("_", "-").ToLower & ".htm"


                oMenu.RunChild("SytaVan", "FRM__HELP", "Help", oApp.Ditta, "", _
                    "BN__HELP", oPar, strHelpContext, False, True, 0)
            Catch

            End Try
        End If
        'invocazione del arrotolamento / srotolamento
        If e.KeyCode = Keys.LWin AndAlso e.Control AndAlso Not e.Shift AndAlso Not e.Alt Then
            ' bArrotolato works as a toggle. Zero calls Arrotola, and any other value calls
            ' Srotola.
            If bArrotolato = 0 Then
                Arrotola()
            Else
                Srotola()
            End If
        End If

        'abilita o disabilita le form in editing 
        If e.Control AndAlso e.Alt AndAlso e.Shift AndAlso e.KeyCode = Keys.F10 Then
            ' Exit Sub here also skips the Enter, Escape and configuration-key handling further
            ' down.
            If FRIENDLY Then Exit Sub
            If NTSFindControlByName(Me, "pnTouch") IsNot Nothing Then
                oApp.MsgBoxErr(oApp.Tr(Me, 129324631625869140, "Funzionalità non abilitata in modalità Touch Sceen"))
                Exit Sub
            End If

            If UserIsAdmin(oApp.User.Gruppo) And Me.Name <> "FRMMENU" Then
                'mette in nuova modalita 
                bInEditingForm = Not bInEditingForm
                ' The mode is flipped before the branch, so this branch runs on the press that
                ' turns editing on.
                If bInEditingForm Then
                    oApp.MsgBoxInfo(DirectCast(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222127343750, "Gestione editing controlli in form attivata." & vbCrLf & "ATTENZIONE: in questa modalità NON DEVONO essere eseguite operazioni che inseriscono, modificano o cancellano dati sul database."))
                    Me.WindowState = FormWindowState.Normal
                    Me.Size = Me.MinimumSize
                    Me.MaximumSize = Me.MinimumSize
                    ' The current BackColor is saved in formColor so the off branch can restore it
                    ' after the Info colour is applied.
                    formColor = BackColor
                    BackColor = System.Drawing.SystemColors.Info

                    frmControls = New FRMCTLEXT
                    frmControls.Top = 0
                    frmControls.Left = 0
                    frmControls.Show()
                    ' Re-enables every disabled control so it can be edited. The disabled ones are
                    ' recorded in arDisable, and ControlliBloccati(Me, False) restores them later.
                    ControlliBloccati(Me, True)
                Else
                    oApp.MsgBoxInfo(DirectCast(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222127500000, "Gestione editing controlli in form disattivata."))
                    Me.MaximumSize = New Size(0, 0)
                    BackColor = formColor
                    Cursor = System.Windows.Forms.Cursors.Default
                    ctlDrag = Nothing
                    ' frmControls is assumed to exist here because it was created when the mode
                    ' was switched on.
                    frmControls.Close()
                    frmControls.Dispose()
                    frmControls = Nothing
                    Me.ControlliBloccati(Me, False)
                End If
            Else
                oApp.MsgBoxErr(DirectCast(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222127656250, "L'accesso alla gestione editing controlli è consentito solo agli amministratori"))
            End If
        End If

        'Se il controllo attivo è nullo esce 
        If CType(sender, Form).ActiveControl Is Nothing Then Exit Sub

        'TASTI FUNZIONE EMULATI
        'CODICE X EMULAZIONE TASTO INVIO COME TAB  
        If Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            If e.KeyCode = Keys.Enter Then
                ' Inside a MaskBox, the type two parents up is used, so the Enter rules below see
                ' the editor control, not its inner box.
                If strControlType.IndexOf("MaskBox") > -1 Then
                    strControlType = CType(sender, Form).ActiveControl.Parent.Parent.GetType.ToString
                End If
                ' Enter becomes Tab only when bEnterComeTab is on, the one-shot skip flag is off,
                ' and focus is not in an NTSRichTextBox.
                If bEnterComeTab AndAlso Not bKeyDownEnterNotEmulateTabNow AndAlso strControlType.IndexOf("NTSRichTextBox") = -1 Then
                    'non emula l'enter come tab quando il focus è in un MEMOBOX
                    If strControlType.IndexOf("NTSTextBox") > -1 Or strControlType.IndexOf("NTSMemoBox") > -1 Then
                        NTSSendKeys.Send(Me.Handle, "{TAB}")
                    ElseIf strControlType.IndexOf("DataGrid") = -1 AndAlso strControlType.IndexOf("NTSGrid") = -1 Then
                        'non gestire un controllo di tipo grid 
                        'se è un lookupedit non gestire
                        If strControlType.IndexOf(".LookUpEdit") > -1 Then
                            'nulla da fare nei lookup in quanto l'utente
                            'per la gestione del tasto invio deve aprire il
                            'contenuto della combo 
                        Else
                            NTSSendKeys.Send(Me.Handle, "{TAB}")
                        End If
                    End If
                End If
                ' The skip flag is cleared after every unmodified Enter, so it suppresses tab
                ' emulation for one Enter only.
                bKeyDownEnterNotEmulateTabNow = False
            End If
            'CODICE X EMULAZIONE TASTI FUNZIONE PER NAVIGARE NEI DATAGRID CON NTSSENDKEYS
            If strControlType.IndexOf("DataGrid") = -1 AndAlso strControlType.IndexOf("NTSGrid") = -1 Then
                ' Outside grids, PageUp sends Shift+Tab and PageDown sends Tab, moving focus back
                ' or forward one field.
                Select Case e.KeyCode
                    Case Keys.PageUp
                        NTSSendKeys.Send(Me.Handle, "+{TAB}")
                    Case Keys.PageDown
                        NTSSendKeys.Send(Me.Handle, "{TAB}")
                End Select
            End If
            'CODICE X GESTIONE PULSANTE ESCAPE PER CHIUSURA FORM
            If e.KeyCode = Keys.Escape AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                ' The key is marked handled before the form closes.
                e.Handled = True
                Me.Close()
            End If
        End If

        'TASTI FUNZIONE X GESTIONE CONFIGURAIONE 
        If e.Shift AndAlso e.Control AndAlso e.Alt Then

            Select Case e.KeyCode

                Case Keys.F12 'F12
                    If UserIsAdmin(oApp.User.Gruppo) Then
                        NTSControlNoBind(Me)
                    End If
                Case Keys.F11 'F11
                    ' Under FRIENDLY, F11 does nothing. Exit Select leaves the Select only, not
                    ' the Sub.
                    If FRIENDLY Then Exit Select
                    If UserIsAdmin(oApp.User.Gruppo) Then
                        NTSMakeScriptFile()
                    Else
                        oApp.MsgBoxErr(DirectCast(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128606907457031250, "La creazione del file di script è consentito solo agli amministratori"))
                    End If
            End Select

        End If
    End Sub

	''' <summary>
	''' Recursive helper for editing mode. With True, it walks the whole control tree, enables each
	''' disabled control and records it in arDisable. With False, it disables the recorded controls
	''' again and empties the list. A False call with nothing recorded has no effect.
	''' </summary>
	Private Sub ControlliBloccati(ByRef ctrlIn As Control, ByVal bSblocca As Boolean)
		Dim ctl As Control
		If bSblocca Then
			' The list is cleared only on the top-level call, whose control is the form itself, so
			' nested recursive calls add to the same list.
			If ctrlIn.Name = Me.Name Then arDisable.Clear()
			For Each ctl In ctrlIn.Controls
				If Not ctl.Enabled Then
					arDisable.Add(ctl)
					ctl.Enabled = True
				End If
				If ctl.Controls.Count > 0 Then
					Me.ControlliBloccati(ctl, bSblocca)
				End If
			Next
		Else
			Dim i As Integer
			For i = 0 To arDisable.Count - 1
				CType(arDisable.Item(i), Control).Enabled = False
			Next
			arDisable.Clear()
		End If
	End Sub


    ''' <summary>
    ''' Hides the toolbar item "tlbEsci" on the bar manager of the first BarDockControl among the
    ''' form's direct controls. A missing or wrongly typed item is ignored. The function returns
    ''' True, or the default False if the outer block fails.
    ''' </summary>
    Public Overridable Function NascondiTlbEsci(ByVal strAltro As String) As Boolean
        Try
            If Not Me.Manager Is Nothing Then

                Dim ctlCurrent As Control
                For Each ctlCurrent In Me.Controls
                    If ctlCurrent.GetType.ToString() = "DevExpress.XtraBars.BarDockControl" Then
                        Dim mgrBarManager As NTSBarManager = CType(CType(ctlCurrent, BarDockControl).Manager, NTSBarManager)
                        Try
                            Dim barButtonEsci As NTSBarButtonItem = CType(mgrBarManager.Items("tlbEsci"), NTSBarButtonItem)
                            barButtonEsci.Visible = False
                        Catch ex As Exception

                        End Try
                        ' Only the first dock control found is handled. Each dock shares one
                        ' manager, so the rest are not checked.
                        Exit For
                    End If
                Next

            End If

            Return True

        Catch ex As Exception

            Dim strError As String
            strError = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)

        End Try
    End Function


	''' <summary>
	''' Ctrl+Shift held without Alt when the form is clicked opens GestConfig for the form.
	''' </summary>
	Private Sub FRM__CHIL_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		'attiva o disattiva l'edit control
		If (Control.ModifierKeys And Keys.Control) = Keys.Control _
		AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift _
		AndAlso (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
			GestConfig(Me)
		End If
	End Sub

	Private Sub FRM__CHIL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		'attiva o visualizza la configurazione del control

		If Me.Modal AndAlso Me.Name <> "FRMMENU" AndAlso Me.Name <> "FRMMEN2" Then
			' Modal forms other than the two menu forms stop being TopMost on any mouse press.
			Me.TopMost = False
		End If

		' Ctrl held alone, without Shift or Alt, opens the control properties via GestControlProp.
		If (Control.ModifierKeys And Keys.Control) = Keys.Control _
		AndAlso (Control.ModifierKeys And Keys.Shift) <> Keys.Shift _
		AndAlso (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
			GestControlProp(Me, False, Nothing, Nothing)
		End If
	End Sub

    ''' <summary>
    ''' Load sequence. The cursor is saved and set to wait, bar manager and server class are
    ''' located, FRIENDLY compatibility is checked against oMenu, configured extra controls and the
    ''' icon are set, the caption is built, and timings are logged. The saved cursor is restored in
    ''' Finally on every path.
    ''' </summary>
    Friend Sub FRM__CHIL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'mette cursore ad attesa 
        'trova barmanager sui figli 

        Dim dt As New DataTable()
        Dim ctrlCursore As System.Windows.Forms.Cursor
        Dim pnToRecord As NTSPanel = Nothing
        Dim ctrlToCreate As Object = Nothing
        ctrlCursore = Nothing
        Try
            ctrlCursore = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            ' Example: an assembly named "BNxyz" gives "BN", so CustomClass is False. "BUSNET_IS"
            ' is also False. Any other assembly name gives True.
            Me.CustomClass = Me.GetType.Assembly.GetName.Name.Substring(0, 2).ToUpper <> "BN" AndAlso Me.GetType.Assembly.GetName.Name <> "BUSNET_IS"

            Dim dtStartLoad As DateTime = DateTime.Now
            bInFormLoad = True

            If oApp Is Nothing AndAlso Me.Text <> "@&§°" AndAlso Me.Text <> "" Then
                MsgBox("ATTENZIONE: il programma che sta chiamando la form '" & _
                    Me.Name & "' non ha eseguito la INIT (quindi non ha passato alla form 'oApp')", MsgBoxStyle.Critical, "Messaggio per programmatore")
            End If

            'esegue inizializzazioni se l'applicazione non è in modalità ibrida
            If Not IsBis() Then

                ' bModal is stored here because FormClosed reads it instead of Me.Modal when
                ' IsBis() is true.
                bModal = Me.Modal

                'setta il look and feel ref ad oMenu
                If Not oApp Is Nothing Then
                    Me.SetLookAndFeeld1()
                End If

            End If

            'cerca il barmanager
            TrovaBarManager()

            'Richiamo la Routine per andare a cercare il nome della dll nella propria interfaccia se non è un form di Busnet
            If Not bPreload Then GetServerClasseName()

            If Not oMenu Is Nothing Then
                oMenu.SBSLog("A", Me.Name)

                ' FRIENDLY mode must agree with GetDesintTab. An empty value requires non-FRIENDLY
                ' mode, and a non-empty value requires FRIENDLY mode. On a mismatch the form shows
                ' an error and closes at once.
                If oMenu.GetDesintTab = "" AndAlso FRIENDLY Then
                    oApp.MsgBoxErr(oApp.Tr(Me, 130238128328420209, "Database non utilizzabile con FRIENDLY"))
                    Me.Close()
                    Exit Sub
                ElseIf oMenu.GetDesintTab <> "" AndAlso Not FRIENDLY Then
                    oApp.MsgBoxErr(oApp.Tr(Me, 130238128572514093, "Database utilizzabile solo con FRIENDLY"))
                    Me.Close()
                    Exit Sub
                End If

                'Se non sto precaricando
                If Not bPreload Then
                    'Mi blindo una sello di intercettazione di eventi da parte dell'utenza
                    AddHandler oMenu.RemoteEvent, New SytaVan.NTSEventHandler(AddressOf GestisciEventiEntity)
                    If Screen.AllScreens.Length > 1 AndAlso Not Me.Modal Then
                        If Not Me.Owner Is Nothing Then
                            Me.Location = Me.Owner.Location
                        End If
                    End If

                    If Not FRIENDLY Then
                        ' Extra controls come from configuration rows. Grids are created first, in
                        ' ui_progr order, so that grid columns created in the second pass can find
                        ' their parent grid by name.
                        If oMenu.GetGctlControlExtended(strNomeFile, Me.Name, dt, bNoRecordUiconf) Then
                            If dt.Rows.Count > 0 Then
                                pnToRecord = New NTSPanel
                                pnToRecord.Name = "pnXXExt"
                                pnToRecord.Visible = False
                                pnToRecord.Parent = Me
                                ' carica i controlli 
                                For Each rwP As DataRow In dt.Select("ui_ctrltype = 'SytaVan.NTSGrid'", "ui_progr")
                                    ctrlToCreate = pnToRecord
                                    ' Substring(8) drops the "SytaVan." prefix. For example,
                                    ' "SytaVan.NTSGrid" becomes "NTSGrid".
                                    GctlCreaControlloExt(rwP("ui_ctrltype").ToString.Substring(8), rwP("ui_ctrlname").ToString, ctrlToCreate, 0, 0, rwP("ui_parent").ToString, CStr(rwP("ui_valprop")))
                                Next
                                For Each rwP As DataRow In dt.Select("ui_ctrltype <> 'SytaVan.NTSGrid'", "ui_progr")
                                    ctrlToCreate = pnToRecord
                                    ' Grid columns are attached to the control named in ui_parent.
                                    ' Every other type goes onto the hidden pnXXExt panel.
                                    If rwP("ui_ctrltype").ToString.IndexOf("NTSGridColumn") > -1 Then
                                        ctrlToCreate = NTSFindControlByName(Me, CStr(rwP("ui_parent")))
                                    End If
                                    GctlCreaControlloExt(rwP("ui_ctrltype").ToString.Substring(8), rwP("ui_ctrlname").ToString, ctrlToCreate, 0, 0, rwP("ui_parent").ToString, CStr(rwP("ui_valprop")))
                                Next
                            End If
                        End If

                        Try

                            ' Icon fallback: childEx.ico or child.ico depending on
                            ' GetFileVersion(True). If loading fails, child.ico is tried, and if
                            ' that also fails the icon is left unchanged.
                            If Me.GetFileVersion(True) Then
                                Me.Icon = New Drawing.Icon(oApp.ChildImageDir & "\childEx.ico")
                            Else
                                Me.Icon = New Drawing.Icon(oApp.ChildImageDir & "\child.ico")
                            End If

                        Catch

                            Try
                                Me.Icon = New Drawing.Icon(oApp.ChildImageDir & "\child.ico")
                            Catch

                            End Try

                        End Try

                    Else
                        Try
                            Me.Icon = New Drawing.Icon(oApp.ChildImageDir & "\friend.ico")
                        Catch

                        End Try
                    End If

                End If

                ' The base caption is captured only once, so repeated FRM__CHIL_LOADEX calls do
                ' not stack instance suffixes.
                If strMeTextBase = "" Then
                    strMeTextBase = Text
                End If
                FRM__CHIL_LOADEX()

                Dim dtStart2 As DateTime = DateTime.Now
                oApp.strQueryLogFilePrc.AppendLine("----------")
                ' Each figure is milliseconds since dtStartMenu: at class instantiation (dtStart),
                ' at the start of this load, and at the end of it.
                oApp.strQueryLogFilePrc.AppendLine("AVVIO PROGRAMMA " & Me.Name & " (millisec da chiamata da menu): a classe istanziata: " & dtStart.Subtract(dtStartMenu).TotalMilliseconds.ToString("0") & ", ad inizio bn__chil.form_load (dopo " & Me.Name & ".Init e Initializecomponents): " & dtStartLoad.Subtract(dtStartMenu).TotalMilliseconds.ToString("0") & ", a fine bn__chil.form_load: " & dtStart2.Subtract(dtStartMenu).TotalMilliseconds.ToString("0"))
                oApp.strQueryLogFilePrc.AppendLine("----------")

                GetSmartArt()

            End If

            If Not oApp Is Nothing Then
                Try
                    If oApp.Batch Then
                        WriteMsgBoxToLog(Me.Name & ": FormLoad")
                    End If
                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception

            Dim strError As String
            strError = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)

        Finally
            Me.Cursor = ctrlCursore
        End Try

    End Sub

	''' <summary>
	''' Rebuilds the caption from the company name and strMeTextBase. Example: nIstance 1 adds
	''' nothing, and nIstance 3 appends " (3)". The caption label, if present, is synchronised too.
	''' </summary>
	Public Sub FRM__CHIL_LOADEX()
		If DittaCorrente <> "" AndAlso Not oMenu Is Nothing Then
            Me.Text = oMenu.SetCaptionDitt(DittaCorrente, strMeTextBase & IIf(nIstance < 2, "", " (" & nIstance.ToString & ")").ToString)
			If Not Me.Controls("IS_LBCAPTION") Is Nothing Then Me.Controls("IS_LBCAPTION").Text = Me.Text
		End If
	End Sub

    ''' <summary>
    ''' If the form is in oMenu's preload list for its modal kind, closing is cancelled and the form
    ''' is hidden, with FormClosed run by hand, so the instance can be reused. Otherwise the editing
    ''' window, lbCol and the IS_dtt* tables are released.
    ''' </summary>
    Private Sub FRM__CHIL_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim bSupFrmClose As Boolean = False
        Try
            If Not oMenu Is Nothing Then
                ' Grid layout and form size are saved before any cancel decision, so they are
                ' stored whether the form is hidden or really closed.
                GctlSaveConfigGrid()

                'Memorizzo le dimensioni della form che sta per essere chiusa nella collection
                If Not IsBis() Then
                    oMenu.InitSizeSet(strNomeFile, Me)
                End If

                oMenu.SBSLog("X", Me.Name)
            End If

            If Not IsBis() Then
                If Not oApp.Batch And Not oMenu Is Nothing Then
                    Dim ar As Collections.ArrayList = oMenu.oChildPreload
                    If Me.Modal Then ar = oMenu.oChildPreloadModal

                    Dim i As Integer = 0
                    For i = 0 To ar.Count - 1
                        ' Names are compared case-insensitively. The first match ends the scan.
                        If CType(ar(i), FRM__CHIL).Name.ToUpper = Me.Name.ToUpper Then
                            e.Cancel = True
                            Me.Visible = False

                            NTSActiveFirstReset()

                            ' FormClosed does not fire for a cancelled close, so it is called
                            ' directly to run the same close notifications.
                            Me.FRM__CHIL_FormClosed(Me, Nothing)
                            ' Marks the form as kept, so the release block below is skipped and
                            ' the instance keeps its tables.
                            bSupFrmClose = True
                            Exit For
                        End If
                    Next

                End If
            End If

            If Not bSupFrmClose Then
                If Not frmControls Is Nothing Then
                    frmControls.Close()
                    frmControls.Dispose()
                    frmControls = Nothing
                End If

                If Not lbCol Is Nothing Then
                    lbCol.Dispose()
                    lbCol = Nothing
                End If

                'Dimensiona le dataTable nella chiusura solo se il dispose della form
                If Not IS_dttTextSend Is Nothing Then
                    ' Each table's primary key is removed before its rows are cleared and the
                    ' reference is dropped.
                    IS_dttTextSend.PrimaryKey = Nothing
                    IS_dttTextSend.Clear()
                    IS_dttTextSend = Nothing
                End If
                If Not IS_dttVisibleSend Is Nothing Then
                    IS_dttVisibleSend.PrimaryKey = Nothing
                    IS_dttVisibleSend.Clear()
                    IS_dttVisibleSend = Nothing
                End If
                If Not IS_dttEnableSend Is Nothing Then
                    IS_dttEnableSend.PrimaryKey = Nothing
                    IS_dttEnableSend.Clear()
                    IS_dttEnableSend = Nothing
                End If
                If Not IS_dttSizeSend Is Nothing Then
                    IS_dttSizeSend.PrimaryKey = Nothing
                    IS_dttSizeSend.Clear()
                    IS_dttSizeSend = Nothing
                End If
                If Not IS_dttLocationSend Is Nothing Then
                    IS_dttLocationSend.PrimaryKey = Nothing
                    IS_dttLocationSend.Clear()
                    IS_dttLocationSend = Nothing
                End If
                If Not IS_dttBackColorSend Is Nothing Then
                    IS_dttBackColorSend.PrimaryKey = Nothing
                    IS_dttBackColorSend.Clear()
                    IS_dttBackColorSend = Nothing
                End If
            End If
        Catch ex As Exception
            Dim strError As String
            strError = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the "&lt;Name&gt;_FormClosed" script hook first. It then refreshes strClasse through
    ''' GetServerClasseName before CloseChild, so oMenu receives the current file, class and
    ''' instance, and removes the last entry of oChildModal for modal forms.
    ''' </summary>
    Public Sub FRM__CHIL_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        Try

            Me.NTSScriptExec(Me.Name.ToString & "_FormClosed", Me, Nothing)


            If Not oMenu Is Nothing Then
                GetServerClasseName()

                oMenu.CloseChild(strNomeFile, strClasse, nIstance)
                If IsBis() Then
                    ' The modal stack is treated as last-in, first-out. The last entry is removed
                    ' with no check that it belongs to this form, and the Count guard avoids
                    ' removing from an empty list.
                    If bModal And oMenu.oChildModal.Count > 0 Then oMenu.oChildModal.RemoveAt(oMenu.oChildModal.Count - 1)
                Else
                    If Me.Modal And oMenu.oChildModal.Count > 0 Then oMenu.oChildModal.RemoveAt(oMenu.oChildModal.Count - 1)
                End If

            End If

            If Not oApp Is Nothing Then
                Try
                    If oApp.Batch Then
                        WriteMsgBoxToLog(Me.Name & ": FormClosed")
                    End If
                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception

            Dim strError As String
            strError = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)

        End Try

    End Sub

End Class
