' Provides the "smart art" command-bar launcher for child forms, plus the show, dialog and
' process-start overrides that switch between a normal Windows Forms window and a hosted mode when
' CLN__STD.IsBis is set. SmartArtRun reads a program code and decides whether to open a zoom,
' start another child program through oMenu.RunChild, or fill a DataTable that it then shows in a
' temporary read-only grid form. The Show and ShowDialog overloads share nIstance, bModal,
' TopLevel and IS_ChildRespondSB with the hosted layer. In that mode, responses from the
' previously current form are gathered before a dialog is shown.
Imports System.Drawing.Printing
Imports System.Text
Imports DevExpress.XtraGrid
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Smart Art: COMMAND BAR "

    ''' <summary>
    ''' Returns True once a command has been dispatched or its results shown. It returns False when
    ''' strProgram is blank or a lookup or validation fails. When strCodartPerFase is non-empty, it
    ''' holds the article code and strTxt is read as a phase number. Otherwise strTxt itself is the
    ''' account or article code.
    ''' </summary>
    Public Overridable Function SmartArtRun(ByRef oCtrl As Object, ByVal strTxt As String, ByVal strProgram As String, ByVal strTitle As String, ByVal strParam As String, ByVal strCodartPerFase As String) As Boolean
        Try
            Dim dtSmartArt As New DataTable
            Dim ctlPar As CLE__PATB
            Dim ctlPar2 As CLE__CLDP
            Dim ctlPar3 As CLE__DCST
            Dim rowsaffected As Integer = 0
            Dim bMostraRisultati As Boolean = False

            ' A blank or whitespace-only program code does nothing and reports failure to the
            ' caller.
            If strProgram.Trim = "" Then Return False

            ' A dot marks a program or command code handled by the Select below. Without a dot,
            ' strParam is run as a query and its rows are shown.
            If strProgram.Contains(".") = True Then
                '" PARTITARIO "
                Select Case strProgram.ToUpper
                    Case "P.A"
                        ctlPar = New CLE__PATB
                        ctlPar.lContoCF = CLN__STD.NTSCInt(strTxt)
                        '-------------------------------------------------------------------------
                        'Ricavo numero esercizi di competenza contabile per l'azienda specificata
                        '-------------------------------------------------------------------------
                        NTSZOOM.strIn = ""
                        ' Loads the current company's row into dtSmartArt, and row 0 is read at
                        ' once. Clearing the table afterwards leaves it empty of rows. This branch
                        ' never sets bMostraRisultati, so the table is not shown later.
                        oMenu.ValCodiceDb(DittaCorrente, DittaCorrente, "TABANAZ", "S", "", dtSmartArt, "", "", "")
                        ctlPar.nEscomp = CLN__STD.NTSCInt(dtSmartArt.Rows(0).Item("tb_escomp"))
                        dtSmartArt.Clear()

                        ctlPar.lNumpar = 0
                        ctlPar.strAlfpar = ""
                        ctlPar.nAnnpar = 0
                        ctlPar.dImporto = 0
                        ctlPar.dImportoval = 0
                        ctlPar.strDatreg = ""
                        ctlPar.lNumreg = 0
                        ctlPar.nValuta = 0
                        ctlPar.strIntegr = "N"
                        ctlPar.bStanziamenti = False
                        NTSZOOM.ZoomStrIn("ZOOMPARTITARI", DittaCorrente, ctlPar)

                        '" TAB. COL. PAR. E DATI AZIENDA "
                    Case "P.M" '( TAB.COL. DATI PARAM MAGAZZ)
                        ctlPar2 = New CLE__CLDP
                        ctlPar2.strPar1 = "BNMGARTI"
                        ' With an article in strCodartPerFase, for example "A1" with strTxt "3",
                        ' strPar2 becomes "A1" and dPar1 becomes 3. Without it, strTxt is the
                        ' article and the phase is 0.
                        If strCodartPerFase <> "" Then
                            ctlPar2.strPar2 = strCodartPerFase
                            ctlPar2.dPar1 = CLN__STD.NTSCInt(strTxt)
                        Else
                            ctlPar2.strPar2 = strTxt
                            ctlPar2.dPar1 = 0
                        End If
                        oMenu.RunChild("SytaVan", "FRMMGHLAP", "", DittaCorrente, "", "BNMGARMD", ctlPar2, "", True, True)
                        '" OFFERTE "
                    Case "O.O"
                        ctlPar = New CLE__PATB
                        ' The filter is plain SQL text joined to the lead code that oMenu finds
                        ' for the account number parsed from strTxt.
                        ctlPar.strDescr = " td_tipork = '!' AND td_annull = 'N' AND td_rilasciato = 'S' AND td_codlead = " & oMenu.CercaLeadDaConto(DittaCorrente, CLN__STD.NTSCInt(strTxt), 0)
                        ctlPar.lContoCF = CLN__STD.NTSCInt(strTxt)
                        ctlPar.strIntegr = "N"
                        NTSZOOM.ZoomStrIn("ZOOMTESTOFF", DittaCorrente, ctlPar)
                        '" Z.O.(ZOOM ORDINI VENDITA) "
                    Case "Z.O"
                        ctlPar2 = New CLE__CLDP
                        ctlPar2.Ditta = DittaCorrente
                        ctlPar2.strNomProg = "BNVEBOLL"
                        If strCodartPerFase <> "" Then
                            ' The article must exist in ARTICO before the list opens. A failed
                            ' check returns False and launches nothing.
                            If oMenu.ValCodiceDb(strCodartPerFase, DittaCorrente, "ARTICO", "S", "", Nothing, "", "", "") = False Then Return False
                            ctlPar2.strPar1 = strCodartPerFase
                            ctlPar2.dPar1 = CLN__STD.NTSCInt(strTxt)
                        Else
                            If oMenu.ValCodiceDb(strTxt, DittaCorrente, "ARTICO", "S", "", Nothing, "", "", "") = False Then Return False
                            ctlPar2.strPar1 = strTxt
                            ctlPar2.dPar1 = 0
                        End If
                        ' Passes today's date as a short date string, so its format follows the
                        ' current culture.
                        ctlPar2.strPar2 = DateTime.Now.ToShortDateString
                        ctlPar2.dPar3 = 0
                        ctlPar2.dPar4 = 0
                        ctlPar2.dPar5 = 0
                        ctlPar2.ctlPar1 = Nothing
                        oMenu.RunChild("SytaVan", "FRMMGLIST", "", DittaCorrente, "", "BNMGDOCU", ctlPar2, "", True, True)

                        '" PROGETTI? "
                    Case "O.P"
                        ctlPar = New CLE__PATB
                        ' Opens the zoom for the account in strTxt, with commessa 0 and the flag
                        ' set.
                        ctlPar.strTipo = "C"
                        ctlPar.lCommessa = 0
                        ctlPar.lContoCF = CLN__STD.NTSCInt(strTxt)
                        ctlPar.bFlag1 = True
                        NTSZOOM.ZoomStrIn("ZOOMORGANIG", DittaCorrente, ctlPar)

                        '" ORDINI APERTI DEL CONTO (CLIENTE o FORNITORE) "
                    Case "O.A", "O.C"
                        Dim strWhere As String = ""
                        ctlPar = New CLE__PATB

                        ' O.C filters on the account through td_conto and passes no article. O.A
                        ' filters only on company and, when a phase is given, on mo_fase. For
                        ' example, O.A with strCodartPerFase "X" and strTxt "2" appends " AND
                        ' mo_fase = 2", with strCodart "X" and nFase 2.
                        If strProgram.ToUpper = "O.C" Then
                            ' The company code goes through CStrSQL and the account through
                            ' NTSCInt, so the account part of the filter is always an integer.
                            strWhere = " movord.mo_flevas = 'C' AND movord.mo_tipork <> 'Q' AND movord.codditt = " & CLN__STD.CStrSQL(DittaCorrente) & " AND testord.td_conto = " & CLN__STD.NTSCInt(strTxt)
                            ctlPar.strCodart = ""
                            ctlPar.nFase = 0
                            ctlPar.lContoCF = CLN__STD.NTSCInt(strTxt)
                            ctlPar.nMastro = 10
                        Else
                            strWhere = " movord.mo_flevas = 'C' AND movord.mo_tipork <> 'Q' AND movord.codditt = " & CLN__STD.CStrSQL(DittaCorrente)
                            If strCodartPerFase <> "" Then
                                strWhere = strWhere & " AND mo_fase = " & CLN__STD.NTSCInt(strTxt)
                            End If

                            If strCodartPerFase <> "" Then
                                ctlPar.strCodart = strCodartPerFase
                                ctlPar.nFase = CLN__STD.NTSCInt(strTxt)
                            Else
                                ctlPar.strCodart = strTxt
                                ctlPar.nFase = 0
                            End If
                            ctlPar.lContoCF = 0
                            ctlPar.nMastro = 10
                        End If

                        ctlPar.strDescr = strWhere
                        ctlPar.strTipo = " "
                        ctlPar.dImporto = 0
                        ctlPar.nTipologia = 0
                        ctlPar.oParam = Nothing
                        NTSZOOM.ZoomStrIn("ZOOMMOVORD", DittaCorrente, ctlPar)

                    Case "P.O"
                        ' The wait cursor covers the data fetch. On success it is set back to the
                        ' default before the results are shown.
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        If strCodartPerFase <> "" Then
                            If oMenu.GetPropOrd(DittaCorrente, strCodartPerFase, CLN__STD.NTSCInt(strTxt), dtSmartArt) = False Then Return False
                        Else
                            If oMenu.GetPropOrd(DittaCorrente, strTxt, 0, dtSmartArt) = False Then Return False
                        End If
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                        ' Unlike the launch cases, this case fills dtSmartArt and sets the flag,
                        ' so the grid dialog further down displays the rows.
                        bMostraRisultati = True

                    Case "D.F"
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        If strCodartPerFase <> "" Then
                            If oMenu.GetDisponFutura(DittaCorrente, strCodartPerFase, CLN__STD.NTSCInt(strTxt), dtSmartArt) = False Then Return False
                            ' Extends the window title with the article and phase, for example "
                            ' Articolo A1 Fase 3" appended to the caption passed in.
                            strTitle = strTitle & " Articolo " & strCodartPerFase & " Fase " & strTxt
                        Else
                            If oMenu.GetDisponFutura(DittaCorrente, strTxt, 0, dtSmartArt) = False Then Return False
                            strTitle = strTitle & " Articolo " & strTxt
                        End If
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                        bMostraRisultati = True

                    Case "BSCGDCST.CLSCGDCST"

                        ctlPar2 = New CLE__CLDP
                        ctlPar3 = New CLE__DCST


                        ' Uses the same company lookup as the P.A case, only to read tb_escomp for
                        ' ctlPar3.
                        oMenu.ValCodiceDb(DittaCorrente, DittaCorrente, "TABANAZ", "S", "", dtSmartArt, "", "", "")

                        With ctlPar3
                            .lConto = CLN__STD.NTSCInt(strTxt)
                            .nEscomp = CLN__STD.NTSCInt(dtSmartArt.Rows(0).Item("tb_escomp"))
                            .strData = DateTime.Now.ToShortDateString
                            .bControllaFido = True
                            .bControllaInsoluti = True
                            .bStatPagamenti = True
                            .dttMotrans = Nothing
                            .dImpOdierno = 0
                            .bOpendoc = False
                            .strTipork = " "
                            .nAnno = 0
                            .strSerie = " "
                            .lNumdoc = 0
                            .bBlocca = False
                            .bVisForm = True
                            .bVismess = True
                        End With
                        dtSmartArt.Clear()

                        ' The CLE__DCST settings travel inside ctlPar1 of a CLE__CLDP, which is
                        ' the parameter type passed to RunChild here.
                        ctlPar2.ctlPar1 = ctlPar3
                        ctlPar2.Ditta = DittaCorrente
                        ctlPar2.strNomProg = "BN__CONS"


                        oMenu.RunChild("SytaVan", "FRMCGDCST", "", DittaCorrente, "", "BNCGDCST", ctlPar2, "", True, True)

                    Case "BSCRCRON.CLSCRCRON"

                        ctlPar2 = New CLE__CLDP
                        ' Only the number parsed from strTxt is passed to the child program.
                        ctlPar2.dPar1 = CLN__STD.NTSCInt(strTxt)


                        oMenu.RunChild("SytaVan", "FRMCRCRON", "", DittaCorrente, "", "BNCRCRON", ctlPar2, "", True, True)

                    Case Else
                        ' Any other dotted code is split at its dots. For example, "BSAAA.CLSAAA"
                        ' gives "BSAAA" and "CLSAAA" as the first two RunChild arguments, along
                        ' with strTitle and strParam. Parts after a second dot are ignored.
                        oMenu.RunChild(strProgram.Split("."c)(0), strProgram.Split("."c)(1), strTitle, DittaCorrente, "", "", Nothing, strParam, True, True)
                End Select
            Else

                '" QUERY "
                If oMenu.SmartArtRunQuery(strParam, dtSmartArt, rowsaffected) = False Then Return True
                ' Reached only when the query succeeded. A failed query returns True above without
                ' showing anything.
                bMostraRisultati = True
            End If

            ' Every launch case ends here with True, because only P.O, D.F and the query path ask
            ' for the results to be shown.
            If Not bMostraRisultati Then Return True

            ' With no table, only a message is shown, reporting the title and the count of rows
            ' affected.
            If dtSmartArt Is Nothing Then
                '" SMARTPART: Caso RUNPROG (non lancia QUERY) "
                oApp.MsgBoxInfo(oApp.Tr(Me, 130451442466049358, "Comando '|" & strTitle & "|' eseguito: trattati |" & rowsaffected.ToString & "| record"))
            Else


                ' A temporary FRM__CHIL hosts the result grid. Its name is set before Init is
                ' called with the current menu and company.
                Dim cmdTMP As New FRM__CHIL
                cmdTMP.Name = "NOINIT"
                cmdTMP.Init(oMenu, Nothing, DittaCorrente, Nothing)

                ' The grid is built in code, with insert, update and delete switched off and the
                ' view disabled, so the rows can only be read.
                Dim grTmp As New NTSGrid
                Dim grvTmp As New NTSGridView
                Dim bsTmp As New BindingSource

                grvTmp.Name = "grvTmp"
                grvTmp.NTSAllowDelete = False
                grvTmp.NTSAllowInsert = False
                grvTmp.NTSAllowUpdate = False
                grvTmp.Enabled = False
                grTmp.MainView = grvTmp

                grTmp.Name = "grTmp"
                grTmp.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {grvTmp})
                Dim xCol As NTSGridColumn
                Dim intColCount As Integer = 0

                ' Adds one read-only, word-wrapped column per DataTable column. Its caption, name
                ' and field are taken from the column name, and its visible index follows the
                ' table's column order: 0, 1, 2 and so on.
                For Each xDataCol As System.Data.DataColumn In dtSmartArt.Columns
                    xCol = New NTSGridColumn
                    xCol.Name = xDataCol.ColumnName
                    xCol.Caption = xDataCol.ColumnName
                    xCol.FieldName = xDataCol.ColumnName

                    xCol.AppearanceCell.Options.UseBackColor = True
                    xCol.AppearanceCell.Options.UseTextOptions = True
                    xCol.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
                    xCol.OptionsColumn.AllowEdit = False
                    xCol.OptionsColumn.ReadOnly = True

                    xCol.Visible = True
                    xCol.VisibleIndex = intColCount
                    intColCount += 1

                    grvTmp.Columns.Add(xCol)
                Next

                cmdTMP.Text = strTitle
                cmdTMP.Icon = Me.Icon
                cmdTMP.MinimizeBox = False
                grTmp.Dock = System.Windows.Forms.DockStyle.Fill
                grvTmp.Enabled = False
                ' The BindingSource wraps dtSmartArt, and the grid binds to the BindingSource
                ' rather than directly to the table.
                bsTmp.DataSource = dtSmartArt
                cmdTMP.Controls.Add(grTmp)

                grvTmp.NTSSetParam(oMenu, "Griglia risultati")
                grTmp.DataSource = bsTmp
                bsTmp.AllowNew = False
                cmdTMP.StartPosition = FormStartPosition.CenterScreen
                cmdTMP.Left = 0
                ' The window takes the full working-area width of the screen holding this form.
                cmdTMP.Width = Screen.FromControl(Me).WorkingArea.Width
                ' Sets the height to three quarters of the working area. For example, 1000 / 4 * 3
                ' = 750, and CInt rounds any fractional result.
                cmdTMP.Height = CInt(Screen.FromControl(Me).WorkingArea.Height / 4 * 3)
                ' The call blocks until the user closes the grid. Only then are the view, grid,
                ' form and binding source disposed and the table's rows cleared.
                cmdTMP.ShowDialog(Me)
                grvTmp.Dispose()
                grvTmp = Nothing
                grTmp.Dispose()
                grTmp = Nothing
                cmdTMP.Dispose()
                cmdTMP = Nothing
                bsTmp.Dispose()
                bsTmp = Nothing

                dtSmartArt.Clear()
            End If


            Return True

        Catch ex As Exception
            ' Errors are passed to GestError. The function then ends without a Return, so Visual
            ' Basic gives its default result, False.
            CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try

    End Function

#End Region

#Region "IBRIDO"

    ''' <summary>
    ''' In hosted mode, the form takes an instance id, collects any pending message from the current
    ''' form into IS_ChildRespondSB, and is shown as a non-top-level modal through
    ''' IS_SHOWFORMDIALOG. Outside hosted mode it uses the standard modal dialog.
    ''' </summary>
    Public Overloads Function ShowDialog() As System.Windows.Forms.DialogResult
        If CLN__STD.IsBis Then
            nIstance = oMenu.oBusnet_IS.GetInstanceIdFormDialog(Me.Name)
            Dim frmOld As FRM__CHIL = oMenu.oBusnet_IS.GetCurrentForm
            If Not frmOld Is Nothing Then
                Dim strResponse As String = oMenu.oBusnet_IS.GetMessageFromForm(frmOld.Name, frmOld.nIstance)
                If strResponse.Trim <> "" Then
                    ' Only non-blank responses are appended, so the builder accumulates messages
                    ' from earlier forms until IS_ChildRespondSBReset replaces it.
                    IS_ChildRespondSB.Append(strResponse)
                End If


            End If

            bModal = True
            TopLevel = False
            IS_SHOWFORMDIALOG(Me)
            If Not frmOld Is Nothing Then

                ' Focus is handed back to the form that was current before this dialog opened.
                SetFocus(frmOld.Handle)
                SetFocus(frmOld.Handle)

            End If
            ' Returns whatever DialogResult the form holds after IS_SHOWFORMDIALOG finishes.
            Return DialogResult
        Else
            Return MyBase.ShowDialog()
        End If
    End Function

    ''' <summary>
    ''' Follows the same hosted steps as the parameterless overload. In hosted mode it always
    ''' returns DialogResult.None instead of the form's result, so callers cannot read the outcome
    ''' from the return value.
    ''' </summary>
    Public Overloads Function ShowDialog(ByRef sender As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        If CLN__STD.IsBis Then
            nIstance = oMenu.oBusnet_IS.GetInstanceIdFormDialog(Me.Name)
            Dim frmOld As FRM__CHIL = oMenu.oBusnet_IS.GetCurrentForm
            If Not frmOld Is Nothing Then
                Dim strResponse As String = oMenu.oBusnet_IS.GetMessageFromForm(frmOld.Name, frmOld.nIstance)
                If strResponse.Trim <> "" Then
                    IS_ChildRespondSB.Append(strResponse)
                End If
            End If

            bModal = True
            TopLevel = False
            IS_SHOWFORMDIALOG(Me)
            If Not frmOld Is Nothing Then
                SetFocus(frmOld.Handle)
                SetFocus(frmOld.Handle)

            End If

            Return System.Windows.Forms.DialogResult.None
        Else

            ' Outside hosted mode, the owner window is passed on to the standard ShowDialog.
            Return MyBase.ShowDialog(sender)
        End If
    End Function


    ''' <summary>
    ''' Chooses how to display the form. It may turn into a dialog when modal children are open,
    ''' register with the hosted layer, or fall back to the standard Show.
    ''' </summary>
    Public Overloads Sub Show()
        Dim strInfoForm As String

        If Not oMenu Is Nothing Then
            ' An instance id is requested only when none is set yet, so a form that already has
            ' one keeps it.
            If CLN__STD.IsBis() And nIstance = 0 Then
                nIstance = oMenu.oBusnet_IS.GetInstanceIdFormDialog(Me.Name)
            End If

            If SHOW_LIKE_XX Then
            Else
                ' Unless SHOW_LIKE_XX is set, any open modal child forces this form to open as a
                ' dialog too, and the non-modal path is skipped.
                If oMenu.oChildModal.Count > 0 Then
                    ShowDialog()
                    Exit Sub
                End If
            End If
        End If


        If CLN__STD.IsBis Then

            TopLevel = False
            ' Clears the stored layout first, so a failed preparation or display leaves it empty
            ' rather than holding an earlier form's layout.
            oMenu.strLayoutNewChildNoModal = ""

            strInfoForm = ""
            ' The form is registered with the hosted layer before it is prepared and shown. Either
            ' of the next two steps failing ends the call early.
            oMenu.oBusnet_IS.AddFormToDatatable(Me, IS_ChildRequest, strInfoForm, False)


            If Not IS_NTSPreparaForm(False) Then

                strInfoForm = ""
                Exit Sub

            End If

            If Not IS_FORM_Shown(Me) Then
                strInfoForm = ""
                Exit Sub
            End If

            ' The layout is recorded only after the form has been shown successfully.
            oMenu.strLayoutNewChildNoModal = IS_GetLayout()

        Else
            MyBase.Show()
        End If
    End Sub

    Public Event IS_UploadComplete As EventHandler

    ''' <summary>
    ''' Prepares the form for hosting: no border and not a top-level window, so it can be placed
    ''' inside another container.
    ''' </summary>
    Private Sub IS_InitializeComponent()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.TopLevel = False
    End Sub

    ''' <summary>
    ''' Replaces the response builder with a new empty one, discarding every response appended so
    ''' far.
    ''' </summary>
    Public Sub IS_ChildRespondSBReset()
        IS_ChildRespondSB = New StringBuilder
    End Sub

    ''' <summary>
    ''' Starts the process without waiting, and its result is discarded.
    ''' </summary>
    Public Overridable Sub NTSProcessStart(ByVal strFileName As String, ByVal strParms As String)
        Me.NTSProcessStart(strFileName, strParms, False)
    End Sub

    ''' <summary>
    ''' Returns the process exit code only when bWaitExitProcess is True outside hosted mode. Every
    ''' other path returns -1.
    ''' </summary>
    Public Overridable Function NTSProcessStart(ByVal strFileName As String, ByVal strParms As String, ByVal bWaitExitProcess As Boolean) As Integer
        Dim nExit As Integer = -1
        If CLN__STD.IsBis Then
            ' In hosted mode only "notepad" (any letter case) does anything. Its argument is
            ' converted by IS_PdfToString and sent as a TXTFILE response instead of starting a
            ' program. Any other program is not started at all.
            If strFileName.ToLower <> "notepad" Then
                nExit = -1
            Else
                Me.IS_ChildRespondSBAppend(Me, Me.Name & "|TXTFILE|" & IS_PdfToString(strParms))
            End If
        Else
            ' The Using block disposes the Process object when the block ends, including after
            ' WaitForExit.
            Using p As New System.Diagnostics.Process()
            p.StartInfo.FileName = strFileName
            p.StartInfo.Arguments = strParms
            p.Start()
            If bWaitExitProcess Then
                p.WaitForExit()
                nExit = p.ExitCode
            Else
                nExit = -1
            End If
            End Using
        End If
        Return nExit
    End Function

#End Region


End Class
