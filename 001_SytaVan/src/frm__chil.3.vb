' Handles the first display and later window events of a child form. On the first Shown event,
' bActiveFirst gates a one-time setup: translate controls, register modal forms with oMenu,
' position the form, check CanExecuteChild, add system-menu items, create a zero-size text box,
' hook the remote event, apply touch mode, restore the saved size, raise ActivatedFirst and pin
' fixed borders to the current size. Later Shown and GotFocus events only clear TopMost on modal
' forms. Resize, Move and Deactivated hide the frmPopup and frmAuto helper forms.
' dMoltiplicatoreInterfaccia is held at 1 during Shown and restored in its Finally block.
Imports System.ComponentModel
Imports SytaVan.CLN__STD


Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm


#Region " Dichiarazioni "

#Region " Costanti "

#End Region


#End Region

#Region " Variabili "

    ' ***************************** Moduli per processo pricipale ***************************** '
    ' *****                                                                                  ***** '
    ' ***************************************************************************************** '

#End Region

    Private Sub FRM__CHIL_Shown(sender As Object, e As System.EventArgs)
        ' The multiplier is forced to 1 for the whole handler and put back in Finally, which also
        ' runs on every Exit Sub and on any exception.
        Dim nMoltiplicatoreTemp As Decimal = dMoltiplicatoreInterfaccia
        dMoltiplicatoreInterfaccia = 1

        Dim c As Cursor = Nothing
        Try

            ' The current cursor is kept so Finally can replace the wait cursor with it, whatever
            ' path leaves the method.
            c = Me.Cursor
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


            ' Exit Sub inside the Try still runs Finally, so the multiplier and cursor are
            ' restored even here.
            If oApp Is Nothing Then Exit Sub

            ' bActiveFirst is set False only further down, after the position work and before
            ' CanExecuteChild. Any later Shown event therefore takes the Else branch.
            If bActiveFirst Then
                ' ***************************** Moduli per processo pricipale ***************************** '
                ' *****                                                                                  ***** '
                ' ***************************************************************************************** '
                If bTraduciControlli Then
                    bTraduciControlli = False   ' Serve per evitare che, nella gestione del tab control, venga tradotto più volte un control
                    InitControlsBeginEndInit(Me, False)
                    oApp.TraduciControlli(Me)
                    InitControlsBeginEndInit(Me, True)
                End If
                If Not oMenu Is Nothing Then
                    ' For forms where IsBis() is true, the bModal field decides registration in
                    ' oMenu.oChildModal. Other forms use the form's own Modal property.
                    If IsBis() Then
                        If bModal Then oMenu.oChildModal.Add(Me)
                    Else
                        If Me.Modal Then oMenu.oChildModal.Add(Me) ' mi serve per la gestione del toolstrip che non va in espandere-comprimere
                    End If

                End If

                ' The BN__MENU form, IsBis forms and touch-screen mode keep their position. Every
                ' other form is centered in its screen's working area. Example: working height
                ' 1040 and form height 600 give Top = 220.
                If strNomeFile.ToUpper = "BN__MENU" OrElse IsBis() OrElse oApp.bTouchScreen Then
                    ' riposizionamento sotto per Finestra non menu! nero bianco verde
                Else
                    Me.Top = (Screen.FromControl(Me).WorkingArea.Height - Me.Height) / 2
                    Me.Left = (Screen.FromControl(Me).WorkingArea.Width - Me.Width) / 2
                End If

                bInFormLoad = False
                ' With no CancelButton, Escape closes nothing by default. KeyPreview lets the form
                ' see keys before its controls.
                Me.CancelButton = Nothing
                Me.KeyPreview = True ' questo serve per implementare eventi globali
                If oApp Is Nothing Then
                    MessageBox.Show("ERROR Occured: object Application (oApp) cannot be null", CLN__STD.TTL_MSG, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    Me.Close()
                Else
                    bActiveFirst = False

                    ' This runs after centering, so a stored nTopOk replaces the centered Top. The
                    ' two listed values leave the centered position as it is.
                    If Not nTopOk = -10000 And Not nTopOk = -999999999 Then
                        Me.Top = nTopOk
                    End If

                    ' When CanExecuteChild returns False, the form closes and all setup below is
                    ' skipped. bActiveFirst is already False, so it is not retried.
                    If Not CanExecuteChild() Then
                        Me.Close()
                        Exit Sub
                    End If
                End If


                If Not IsBis() Then
                    ' ********************CARICAMENTO DEL NUOVO MENU**************************** '
                    ' *****                                                                  ***** '
                    ' ***************************************************************************** '
                    Dim ptrMenu As IntPtr = SytaVan.FRM__CHIL.GetSystemMenu(Me.Handle, False)
                    ' Insertion only happens while the system menu has fewer than 10 items, so a
                    ' menu with 10 or more entries is left unchanged.
                    Dim nItem As Int32 = SytaVan.FRM__CHIL.GetMenuItemCount(ptrMenu)
                    ' n stays 0 and nIta starts at -1 and is incremented before each insert, so
                    ' items fill positions 0, 1, 2 and so on. Example: non-modal with FRIENDLY
                    ' true gives keyboard 0, menu 1, compress 2, separator 3, datatable 4, queries
                    ' 5, separator 6.
                    Dim nIta As Integer = -1
                    Dim n As Integer = 0
                    If nItem < 10 Then

                        n = 0
                        nIta += 1
                        ' split maschere
                        SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_SHOWKEYBOARD, "Visualizza tastiera")
                        ' Only non-modal forms get the show-menu and compress/expand entries with
                        ' their separator.
                        If Not Me.Modal Then
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_SHOWMENU, "Visualizza Menu " + oApp.NomeProcedura)
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_ARROTOLA, "Comprimi/Espandi WIN_SX + CTRL")
                            nIta += 1
                            ' MF_SEPARATOR inserts a separator with no id and no text.
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION Or SytaVan.FRM__CHIL.MF_SEPARATOR, Nothing, String.Empty)
                        End If

                        If Not FRIENDLY Then ' split maschere
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_GREG, "Apri registro di Business")
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_UICF, "Apri Configuratore user interface")
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_EDITING, "Abilita/Disabilita editing")
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION Or SytaVan.FRM__CHIL.MF_SEPARATOR, Nothing, String.Empty)
                        End If

                        nIta += 1
                        SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_SHOWDATATABLE, "Visualizza Datatable")
                        nIta += 1
                        SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_SHOWQUERY, "Visualizza ultime query eseguite")

                        If Not FRIENDLY Then ' split maschere MENU-DIN
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION Or SytaVan.FRM__CHIL.MF_SEPARATOR, Nothing, String.Empty)
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_HELP, "Help Comandi particolari")
                            nIta += 1
                            SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION, SytaVan.FRM__CHIL.IDM_VERFILE, "Versione programma")
                        End If
                        nIta += 1
                        SytaVan.FRM__CHIL.InsertMenu(ptrMenu, n + nIta, SytaVan.FRM__CHIL.MF_BYPOSITION Or SytaVan.FRM__CHIL.MF_SEPARATOR, Nothing, String.Empty)

                    End If
                End If


                ' The box is created only once, thanks to the Nothing check. It is visible but
                ' zero-sized at the origin and out of the tab order, so it takes no space and Tab
                ' never reaches it.
                If edValidate Is Nothing Then
                    edValidate = New System.Windows.Forms.TextBox
                    edValidate.Visible = True
                    edValidate.Parent = Me
                    edValidate.Top = 0
                    edValidate.Left = 0
                    edValidate.Height = 0
                    edValidate.Width = 0
                    edValidate.TabStop = False
                End If


                If Not IsBis() Then
                    Srotola()
                    SetForegroundWindow(Me.Handle)
                    ' Setting TopMost True and then False brings the modal form to the front of
                    ' the z-order without leaving it pinned above other windows. FRMMENU and
                    ' FRMMEN2 are excluded.
                    If Me.Modal AndAlso Not Me.Name = "FRMMENU" AndAlso Not Me.Name = "FRMMEN2" Then Me.TopMost = True : Me.TopMost = False
                    ' Modal forms lose the minimize box.
                    If Me.Modal Then Me.MinimizeBox = False
                End If

                ' This sits inside the first-show block, so the remote-event subscription is added
                ' once per form here.
                CollegaRemoteEventBasn()

                ' IsBis forms hosted in a parent control skip touch mode. Other forms get
                ' TouchMode when InputMode is not "STD" and the name is not FRMMENU, FRMMEN2 or
                ' FRM__SPLA. IsBis forms without a parent get it in either branch.
                If IsBis() AndAlso Not Me.Parent Is Nothing Then
                Else
                    If Not (oApp.InputMode = "STD" OrElse Me.Name.ToUpper = "FRMMENU" OrElse Me.Name.ToUpper = "FRMMEN2" OrElse Me.Name.ToUpper = "FRM__SPLA") Then
                        ' ****************INIZIO DEL NUOVO MENU SOPRA L APPLICAZIONE********************* '
                        ' *****                                                                  ***** '
                        ' ***************************************************************************** '
                        TouchMode()
                    Else
                        If IsBis() Then TouchMode()
                    End If
                End If

                ' Restoring the saved size through oMenu.InitSizeGet is skipped for IsBis forms,
                ' batch runs, or when bNoRipristinoPosizioneDimensioniForm is set.
                If Not IsBis() AndAlso Not oApp.Batch AndAlso Not bNoRipristinoPosizioneDimensioniForm Then
                    If Not oMenu Is Nothing Then oMenu.InitSizeGet(strNomeFile, Me)
                End If

                ' Raised after the translation, positioning and size restore above, so handlers
                ' and the script see the form in its final layout.
                ChiamaActivatedFirst()

                ' ************************* BLOCCO IMPOSTAZIONI RIDIMENSIONABILITA*********************************** '
                ' *                                                                                                  * '
                ' **************************************************************************************************** '

                If Not oApp Is Nothing AndAlso Not Me.Name.StartsWith("FRMRM", StringComparison.CurrentCultureIgnoreCase) Then

                    ' A fixed border becomes sizable, but the minimum and maximum sizes are pinned
                    ' to the current size, so the dimensions still cannot change. Forms whose
                    ' names start with FRMRM keep their border.
                    If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle Or _
                        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog Or _
                        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D Then
                        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                        Me.MinimumSize = Me.Size
                        Me.MaximumSize = Me.Size
                    End If
                    If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow Then
                        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
                        Me.MinimumSize = Me.Size
                        Me.MaximumSize = Me.Size
                    End If

                End If
                ' **************************** FINE BLOCCO IMPOSTAZIONI RIDIMENSIONABILITA*************************** '

            Else
                ' On later Shown events, a modal form other than the menu forms and IsBis forms
                ' has TopMost cleared again.
                If Me.Modal AndAlso Not Me.Name = "FRMMENU" AndAlso Not Me.Name = "FRMMEN2" AndAlso Not IsBis() Then
                    Me.TopMost = False
                End If
            End If
        Catch ex As System.Exception
        Finally
            dMoltiplicatoreInterfaccia = nMoltiplicatoreTemp
            Me.Cursor = c
        End Try
    End Sub


    ''' <summary>
    ''' Casts oMenu.oCleComm to CLE__BASN and routes its RemoteEvent to GestisciEventiEntity. Each
    ''' call adds another subscription, so two calls make the handler run twice per event.
    ''' </summary>
    Public Sub CollegaRemoteEventBasn()
        If Not oMenu Is Nothing Then
            If Not oMenu.oCleComm Is Nothing Then
                AddHandler CType(oMenu.oCleComm, CLE__BASN).RemoteEvent, AddressOf GestisciEventiEntity
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises ActivatedFirst first, then runs the script named after the form plus
    ''' "_ActivatedFirst"; a form named FRMX runs FRMX_ActivatedFirst.
    ''' </summary>
    Public Sub ChiamaActivatedFirst()
        RaiseEvent ActivatedFirst(Me, Nothing)
        NTSScriptExec(Me.Name.ToString & "_ActivatedFirst", Me, Nothing)
    End Sub

    Private Sub FRM__CHIL_ClientSizeChanged(sender As Object, e As System.EventArgs)
        Try
            ' Switches the form to font auto-scaling with a 6 x 13 base on the first client size
            ' change. Once the mode is Font, later calls do nothing.
            If Not Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font Then
                Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
                Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            End If
        Catch ex As System.Exception
            Dim s As String = ex.Message

        End Try

    End Sub

    Private Sub FRM__CHIL_GotFocus(sender As Object, e As System.EventArgs)
        ' Any time a modal form other than the menu forms gets focus, TopMost is cleared, just as
        ' in the later Shown path.
        If Me.Modal And Not Me.Name = "FRMMENU" And Not Me.Name = "FRMMEN2" Then Me.TopMost = False
    End Sub

    Private Sub FRM__CHIL_Resize(sender As Object, e As System.EventArgs)
        ' ********************************************************************************** '
        ' **** GESTISCO OPERAZIONE RESIZE CLICK SU MENU'(ONDA) IN ESERCUZIONE GENERALE ****** '
        ' ********************************************************************************** '

        If frmPopup.Visible Then frmPopup.Hide()

        If frmAuto.Visible Then frmAuto.Hide()

        ' IsBis forms are never left maximized. They return to Normal and fill the primary
        ' screen's working area. The resulting Resize sees Normal, so this branch does not repeat.
        If IsBis() Then
            If Me.WindowState = System.Windows.Forms.FormWindowState.Maximized Then
                WindowState = System.Windows.Forms.FormWindowState.Normal
                Me.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                Me.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
            End If
        Else
            ' Minimizing a bordered, non-sizable form other than FRMMENU saves its style in
            ' nOldBorderStyle and switches to Sizable. A later resize restores the saved style and
            ' resets the field to None, which marks "nothing saved". Example: FixedDialog is
            ' stored, Sizable is applied, then FixedDialog comes back.
            If Not Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None AndAlso Not Me.Name = "FRMMENU" Then
                If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized AndAlso Not Me.FormBorderStyle = FormBorderStyle.Sizable Then
                    ' The None check keeps an already saved style from being overwritten by
                    ' Sizable.
                    If nOldBorderStyle = System.Windows.Forms.FormBorderStyle.None Then
                        nOldBorderStyle = Me.FormBorderStyle
                        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                    End If
                Else
                    If Not nOldBorderStyle = System.Windows.Forms.FormBorderStyle.None Then
                        Me.FormBorderStyle = nOldBorderStyle
                        nOldBorderStyle = System.Windows.Forms.FormBorderStyle.None
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub FRM__CHIL_Move(sender As Object, e As System.EventArgs)

        ' Moving the form hides both helper forms, exactly as a resize does.
        If frmPopup.Visible Then frmPopup.Hide()
        If frmAuto.Visible Then frmAuto.Hide()

    End Sub

    Private Sub FRM__CHIL_Deactivated(sender As Object, e As System.EventArgs) ' Ex lostFocus
        ' The flag is cleared first, then each helper form is kept only if the mouse pointer is
        ' strictly inside its bounds.
        NTSFormFocused = False
        Dim x, y, p_y, p_x As Integer


        x = System.Windows.Forms.Control.MousePosition.X
        y = System.Windows.Forms.Control.MousePosition.Y

        With frmPopup
            p_y = .Top
            p_x = .Left
        End With

        ' The bounds are exclusive. With Left 100 and Width 200, x = 150 keeps the popup open,
        ' while x = 100 or x = 300 hides it.
        If x > p_x And x < p_x + frmPopup.Width And y > p_y And y < p_y + frmPopup.Height Then
        Else
            If frmPopup.Visible Then frmPopup.Hide()
        End If

        ' frmAuto uses the same exclusive bounds test, but only while it is visible.
        If frmAuto.Visible Then
            If x > frmAuto.Left And x < frmAuto.Left + frmAuto.Width And y > frmAuto.Top And y < frmAuto.Top + frmAuto.Height Then
            Else
                frmAuto.Hide()
            End If
        End If

    End Sub

#Region " Moduli per processo pricipale "

    ''' <summary>
    ''' Delegates to CanExecuteDitt_P with no ditta and error messages shown. After GestError
    ''' handles an exception, the function falls through and returns the default False.
    ''' </summary>
    Public Function CanExecuteChild() As Boolean
        Try
            Return CanExecuteDitt_P(Nothing, True)
        Catch ex As Exception
            GestError(ex, Me, String.Empty, oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function
    ''' <summary>
    ''' Same path as CanExecuteChild, but the ditta and the message flag come from the caller. An
    ''' exception also ends in GestError and a False result.
    ''' </summary>
    Public Function CanExecuteDitt(ByVal strDitta As String, ByVal bVisErrorMessage As Boolean) As Boolean
        Try
            Return CanExecuteDitt_P(strDitta, bVisErrorMessage)
        Catch ex As Exception
            GestError(ex, Me, String.Empty, oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function

#End Region

End Class
