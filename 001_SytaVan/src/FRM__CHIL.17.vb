' Provides the design-time editing and report-printing helpers of a child form. In editing mode,
' drag-and-drop moves or resizes existing controls on a 5-pixel grid, or creates a new control
' when the clipboard holds a control-type marker; moved or configured controls get a "G-" plus
' parent-name tag. The fast-visibility handlers work on a DataTable kept in the Tag of a panel
' that holds two buttons: one pops the last hidden entry, the other saves the table and removes
' the panel. The Crpe functions resolve bracketed fields in report formulas and show the print,
' multi-report and parameter dialogs, returning the user's choices through ByRef arguments.
Imports System
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Imports SytaVan.CLN__STD

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Dichiarazioni "

    'Variabile che determina se la fast visibility è attiva
#End Region
#Region " Gestione bottoni FastVisibility "

    ''' <summary>
    ''' Finds the toolbar docked at vertical position lTop. The first standard bar of the dock
    ''' control's manager is returned whenever that cast and index succeed. Only if they throw does
    ''' the fallback run: it splits the dock height evenly by bar count and matches lTop against
    ''' each bar's DockRow band.
    ''' </summary>
    Private Function FindBar(ByVal lTop As Integer, ByVal DocControl As BarDockControl) As NTSBar

        Dim lHeight As Integer = 0
        Dim lHBar As Integer = 26

        Try
            Try
                ' prende la prima barra standard
                Return CType(DocControl.Manager, NTSBarManager).Bars(0)
            Catch ex As Exception
            End Try

            ' With no bars there is nothing to divide by, so the search stops before the height
            ' division.
            If Manager.Bars.Count = 0 Then Return Nothing
            ' Each dock row gets an equal slice. For example, a height of 52 with 2 bars gives 26.
            lHeight = DocControl.Height / Manager.Bars.Count

            For lCnt As Integer = 0 To Manager.Bars.Count - 1
                ' The band's lower edge is the slice times (DockRow + 1). For DockRow 1 and slice
                ' 26 this is 52, so the bar matches a strictly greater lTop from 27 to 51.
                lHBar = lHeight * (Manager.Bars(lCnt).DockRow + 1)
                If lTop < lHBar And lTop > lHBar - lHeight Then
                    Return Manager.Bars(lCnt)
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function
    ''' <summary>
    ''' Returns the index of the bar item link whose horizontal bounds strictly contain lLeft, or -1
    ''' when none does. With Left 10 and Width 20, values 11 to 29 match, while 10 and 30 fall on
    ''' the excluded edges.
    ''' </summary>
    Private Function FindBarButton(ByVal lLeft As Integer, ByVal Bar As NTSBar) As Integer
        Try
            For lCnt As Integer = 0 To Bar.ItemLinks.Count - 1
                If lLeft > Bar.ItemLinks(lCnt).Bounds.Left AndAlso lLeft < Bar.ItemLinks(lCnt).Bounds.Left + Bar.ItemLinks(lCnt).Bounds.Width Then
                    Return lCnt
                End If
            Next
            Return -1
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
    ''' <summary>
    ''' Handler for the panel's close button. The panel's Tag holds the table of fast-visibility
    ''' changes, which is saved before the panel is torn down.
    ''' </summary>
    Public Overridable Sub GestConfig_CmdFastVisClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim NTSParent As NTSPanel = Nothing
        Dim dttVis As DataTable = Nothing
        Try
            NTSParent = CType(CType(sender, NTSButton).Parent, NTSPanel)
            dttVis = CType(NTSParent.Tag, DataTable)
            oMenu.GctlSaveFastvis(dttVis)
            ' Both button handlers are unhooked before the buttons are disposed, so the disposed
            ' controls no longer reference this form's methods.
            RemoveHandler NTSParent.Controls(0).Click, AddressOf GestConfig_CmdFastVisClose_Click
            RemoveHandler NTSParent.Controls(1).Click, AddressOf GestConfig_CmdFastVisUndo_Click
            NTSParent.Controls(1).Dispose()
            NTSParent.Controls(0).Dispose()
            NTSParent.Tag = Nothing
            NTSParent.Dispose()
            ' Clears the flag for active fast visibility, so a later fast-visibility session can
            ' start again.
            bInvFastVis = False
            oApp.MsgBoxInfo(oApp.Tr(Me, 129500077108613281, "Per applicare definitivamente le impostazioni, uscire e rientrare dal Child"))
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for the panel's undo button. It acts like a stack: the last row of the Tag table is
    ''' the most recently hidden item, and its visibility is restored.
    ''' </summary>
    Public Overridable Sub GestConfig_CmdFastVisUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim NTSParent As NTSPanel = Nothing
        Dim dttVis As DataTable = Nothing
        Try
            NTSParent = CType(CType(sender, NTSButton).Parent, NTSPanel)
            dttVis = CType(NTSParent.Tag, DataTable)
            If dttVis.Rows.Count > 0 Then
                ' The value "." in ui_gridcol marks a whole control. Any other value names a
                ' column of the grid called ui_ctrlname, and that column is made visible again.
                If dttVis.Rows(dttVis.Rows.Count - 1).Item("ui_gridcol").ToString() <> "." Then
                    CType(NTSFindControlByName(Me, dttVis.Rows(dttVis.Rows.Count - 1).Item("ui_ctrlname").ToString()), NTSGrid).DefaultView.Columns.Item(dttVis.Rows(dttVis.Rows.Count - 1).Item("ui_gridcol")).Visible = True
                Else
                    NTSFindControlByName(Me, dttVis.Rows(dttVis.Rows.Count - 1).Item("ui_ctrlname").ToString()).Visible = True
                End If
                dttVis.Rows(dttVis.Rows.Count - 1).Delete()
                ' AcceptChanges physically removes the deleted row, so Rows.Count drops and the
                ' next undo reaches the previous entry.
                dttVis.AcceptChanges()
            End If


        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
#End Region
#Region " Procedure di drag&drop "

    ''' <summary>
    ''' Starts a move or a resize, only in form-editing mode. Resize mode only sets the cursor and
    ''' records the control, and ResizeControlDragDrop then applies the size. Move mode begins a
    ''' Windows Forms drag, which returns only when the drop completes.
    ''' </summary>
    Public Sub StartDragDrop(ByVal ctrlIn As Control, ByVal bResize As Boolean)

        If Not bInEditingForm Then Exit Sub

        ctlDrag = ctrlIn
        bDragOnlyResize = bResize

        If bDragOnlyResize Then
            Me.Cursor = Cursors.SizeNWSE
            Exit Sub
        Else
            Me.Cursor = Cursors.Hand
        End If
        ctlDrag.DoDragDrop(ctrlIn, DragDropEffects.Move)

    End Sub
    ''' <summary>
    ''' Resizes the control recorded by StartDragDrop so that its bottom-right corner follows the
    ''' mouse. It works only when bDragOnlyResize is set.
    ''' </summary>
    Public Sub ResizeControlDragDrop()

        Dim lX As Integer
        Dim lY As Integer

        Dim pntCursor As Point
        If bInEditingForm = False Then Exit Sub

        ' MousePosition is in screen coordinates. The loop below turns it into a size relative to
        ' the control's own top-left corner.
        pntCursor = MousePosition
        lY = pntCursor.Y
        pntCursor = MousePosition
        lX = pntCursor.X

        Dim ctlWin As Control = Nothing

        If ctlDrag Is Nothing Then Exit Sub

        If bDragOnlyResize Then
            ctlWin = ctlDrag
            ' Subtracts the Top/Left of the control and of each ancestor. The topmost ancestor's
            ' position, the form's screen position, is subtracted after the loop.
            While Not ctlWin.Parent Is Nothing
                lY -= ctlWin.Top
                lX -= ctlWin.Left
                ctlWin = ctlWin.Parent
            End While
            lY -= ctlWin.Top
            lX -= ctlWin.Left
            ' Fixed offsets of 31 and 5, the same ones StopDragDrop subtracts from the drop point.
            lY -= 31
            lX -= 5
            ctlDrag.Height = lY
            ctlDrag.Width = lX
            ' Snaps to multiples of 5. CInt rounds to the nearest integer, so a height of 123
            ' gives 24.6, then 25, then 125.
            ctlDrag.Height = CInt(ctlDrag.Height / 5) * 5
            ctlDrag.Width = CInt(ctlDrag.Width / 5) * 5
            ' Tags the resized control in the same "G-" plus parent-name form used by StopDragDrop
            ' and GestControlProp.
            ctlDrag.Tag = "G-" + ctlDrag.Parent.Name
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Handles a drop at screen point X, Y on ctrlIn. If the clipboard carries an "NTSControlExt"
    ''' marker, a new control of that type is created at the point after the user names it.
    ''' Otherwise the dragged control is moved into ctrlIn.
    ''' </summary>
    Public Sub StopDragDrop(ByVal ctrlIn As Object, ByVal X As Integer, ByVal Y As Integer)

        Dim lLeftOffset As Integer
        Dim lTopOffset As Integer
        Dim winControl As Control = Nothing
        Dim strGO As String = ""
        Dim winGO As Control = Nothing
        Dim strContrTypeGetText As String
        Dim strTipoControllo As String = ""

        Dim obj As Object
        Dim lTopComp As Integer
        Dim lLeftComp As Integer
        Dim winParent As Control
        Dim frmCfg As frmCfgest = Nothing

        Try
            Cursor = Cursors.Default

            If Not bInEditingForm Then Exit Sub

            lLeftOffset = 0
            lTopOffset = 0
            winControl = Nothing
            strGO = ""
            winGO = Nothing

            ' A drop with no target cancels the pending drag.
            If ctrlIn Is Nothing Then
                ctlDrag = Nothing
                Exit Sub
            End If

            ' Dropping a control onto itself is treated as a drop onto its parent, so it is never
            ' made its own parent.
            If ctrlIn.Equals(ctlDrag) = True Then
                ctrlIn = ctrlIn.Parent
            End If

            winControl = CType(ctrlIn, Control)
            ' Adds up the positions of the target and of its ancestors below the top level.
            ' Together with the form's Top/Left, this turns the screen point into target-relative
            ' coordinates.
            While Not winControl.Parent Is Nothing
                lTopOffset += winControl.Top
                lLeftOffset += winControl.Left
                winControl = winControl.Parent
            End While

            lTopOffset = Y - Me.Top - lTopOffset - 31
            lLeftOffset = X - Me.Left - lLeftOffset - 5

            strContrTypeGetText = Clipboard.GetText
            ' Clears the clipboard so the marker cannot trigger a second creation on a later drop.
            Clipboard.Clear()

            If strContrTypeGetText.IndexOf("NTSControlExt") > -1 Then

                ' The control type name is taken from index 14 of the marker text.
                strTipoControllo = strContrTypeGetText.Substring(14)

                ' Maps the type to the name prefix proposed in the naming dialog. An unlisted type
                ' leaves the prefix empty.
                If strTipoControllo = "NTSTextBoxNum" OrElse strTipoControllo = "NTSTextBoxStr" OrElse strTipoControllo = "NTSTextBoxData" OrElse strTipoControllo = "NTSMemoBox" Then
                    strGO = "ed"
                ElseIf strTipoControllo = "NTSLabel" Then
                    strGO = "lb"
                ElseIf strTipoControllo = "NTSComboBox" Then
                    strGO = "cb"
                ElseIf strTipoControllo = "NTSListBox" Then
                    strGO = "li"
                ElseIf strTipoControllo = "NTSCheckBox" Then
                    strGO = "ck"
                ElseIf strTipoControllo = "NTSRadioButton" Then
                    strGO = "opt"
                ElseIf strTipoControllo = "NTSButton" Then
                    strGO = "cmd"
                ElseIf strTipoControllo = "NTSPanel" Then
                    strGO = "pn"
                ElseIf strTipoControllo = "NTSPictureBox" Then
                    strGO = "pc"
                ElseIf strTipoControllo = "NTSGroupBox" Then
                    strGO = "fm"
                ElseIf strTipoControllo = "NTSBarButtonItem" Then
                    strGO = "tlb"
                ElseIf strTipoControllo = "NTSBarMenuItem" Then
                    strGO = "tlb"
                ElseIf strTipoControllo = "NTSBarSubItem" Then
                    strGO = "tlb"
                ElseIf strTipoControllo = "NTSTabPage" Then
                    strGO = "tbp"
                ElseIf strTipoControllo = "NTSGrid" Then
                    strGO = "gr"
                ElseIf strTipoControllo = "NTSGridColumn" Then
                    strGO = "??_"
                End If

                'Apro il form di dialog per l'inserimento del nome del controllo
                frmCfg = New frmCfgest
                frmCfg.strNomeControllo = strGO
                frmCfg.strTipoControllo = strContrTypeGetText.Substring(14)
                frmCfg.Init(oMenu, Nothing, "", Nothing)
                frmCfg.ShowDialog(Me)
                strGO = frmCfg.strNomeControllo
                ' An empty name returned from the dialog cancels the creation. The Finally block
                ' still disposes the dialog.
                If strGO = "" Then Exit Sub

                obj = NTSFindControlByName(Me, strGO)

                ' Names must be unique on the form, so an existing control with that name aborts
                ' the operation.
                If Not obj Is Nothing Then
                    oApp.MsgBoxErr(CType(Me.FindForm(), FRM__CHIL).oApp.Tr(Me, 127791222137187500, "Esiste già un controllo con il nome '|" + strGO + "|'. Operazione annullata"))
                    Exit Sub
                End If

                ' Looks for a visible grid inside the target that contains the drop point. If one
                ' is found, the new control is created on that grid's DefaultView instead of the
                ' container, as a column drop.
                For lCnt As Integer = 0 To grvTotal.Count - 1
                    lTopComp = CType(grvTotal.Item(lCnt), NTSGrid).Top
                    lLeftComp = CType(grvTotal.Item(lCnt), NTSGrid).Left
                    winParent = CType(grvTotal.Item(lCnt), NTSGrid).Parent
                    ' Climbs from the grid's parent, adding offsets, until it reaches a control
                    ' named like the target. Reaching Nothing means the grid is not inside the
                    ' target, and the grid is skipped.
                    While Not winParent Is Nothing
                        If winParent.Name = ctrlIn.name Then
                            Exit While
                        End If
                        lTopComp += winParent.Top
                        lLeftComp += winParent.Left
                        winParent = winParent.Parent
                    End While
                    If Not winParent Is Nothing Then
                        ' The containment test is inclusive on all four edges, and hidden grids
                        ' are ignored.
                        If _
                            (lTopComp <= lTopOffset And lLeftComp <= lLeftOffset And _
                             (CType(grvTotal.Item(lCnt), NTSGrid).Height + lTopComp) >= lTopOffset And _
                             (CType(grvTotal.Item(lCnt), NTSGrid).Width + lLeftComp) >= lLeftOffset) And _
                            CType(grvTotal.Item(lCnt), NTSGrid).Visible Then
                            ctrlIn = CType(grvTotal.Item(lCnt), NTSGrid).DefaultView
                            Exit For
                        End If
                    End If
                Next

                GctlCreaControlloExt(strContrTypeGetText.Substring(14), strGO, ctrlIn, lTopOffset, lLeftOffset, "", frmCfg.strCtrlValueOut)

            Else

                ' Move branch: the tag records the previous parent's name before the control is
                ' reparented.
                strGO = "G-" + ctlDrag.Parent.Name

                ctlDrag.Parent = CType(ctrlIn, Control)
                ctlDrag.Top = CInt(lTopOffset / 5) * 5
                ctlDrag.Left = CInt(lLeftOffset / 5) * 5

                ' An existing "G-" tag is kept, so the control stays tagged with its earlier
                ' parent over several moves.
                If ctlDrag.Tag Is Nothing Then
                    ctlDrag.Tag = strGO
                ElseIf NTSCStr(ctlDrag.Tag).IndexOf("G-") = -1 Then
                    ctlDrag.Tag = strGO
                End If

                ctlDrag = Nothing

                ' Tab order is recomputed because reparenting changes which container the control
                ' belongs to.
                NTSCorreggiTabIndex(Me)

            End If
        Catch ex As Exception
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            ' Runs on every exit path, including the early Exit Sub returns after the naming
            ' dialog was created.
            If Not frmCfg Is Nothing Then
                frmCfg.Dispose()
                frmCfg = Nothing
            End If
        End Try


    End Sub
#End Region

    ''' <summary>
    ''' Replaces each [field] in strIn with fmForm.ResolveField(field), which is late-bound. Date
    ''' values are converted with oMenu.CrpeConvDataRpt. Example: "a[X]b" gives lOpen 2 and lClose
    ''' 4, so "a" is added, then the value of X, and the loop ends when no "[" follows position 5,
    ''' appending "b".
    ''' </summary>
    Public Overridable Function CrpeResolveFormula(ByVal fmForm As Object, ByVal strIn As String, Optional ByVal strSFRep1 As String = "") As String
        Dim lStart As Integer
        Dim lOpen As Integer
        Dim lClose As Integer
        Dim strOut As String = ""
        lStart = 1
        Dim strValue As String

        If strIn Is Nothing Then strIn = ""

        ' The keyword "userep1selectionformula" (any case or padding) or an empty formula returns
        ' strSFRep1 unchanged.
        If strIn.Trim().ToLower() = "userep1selectionformula" Or strIn.Trim() = "" Then
            Return strSFRep1
        Else
            lOpen = InStr(strIn, "[")
            lClose = InStr(lOpen + 1, strIn, "]", CompareMethod.Text)
            ' InStr is 1-based and returns 0 when nothing is found. The loop ends as soon as
            ' either bracket is missing, and any remaining text is appended as-is on return.
            While lOpen > 0 And lClose > 0
                strOut += Mid(strIn, lStart, lOpen - lStart)
                If lOpen > 0 And lClose > 0 Then
                    strValue = CStr(fmForm.ResolveField(Mid(strIn, lOpen + 1, lClose - lOpen - 1)))
                    If IsDate(strValue) Then
                        strOut += oMenu.CrpeConvDataRpt(strValue)
                    Else
                        strOut += strValue
                    End If
                End If
                ' The next search starts after the closing bracket, so text between fields is
                ' copied by the next Mid call.
                lStart = lClose + 1
                lOpen = InStr(lStart, strIn, "[", CompareMethod.Text)
                lClose = InStr(lOpen + 1, strIn, "]", CompareMethod.Text)
            End While
            Return strOut + Mid(strIn, lStart)
        End If
    End Function

    ''' <summary>
    ''' In editing mode, tags the control with its parent's name and opens the configuration for it
    ''' through oMenu, using this form's file name. Outside editing mode nothing happens.
    ''' </summary>
    Public Sub GestControlProp(ByRef ctlIn As Object, ByVal bExt As Boolean, Optional ByRef _
                               tlbIn As DevExpress.XtraBars.Bar = Nothing, Optional ByRef _
                               tbpIn As DevExpress.XtraTab.XtraTabPage = Nothing)

        If Not bInEditingForm Then Exit Sub

        If Not ctlIn Is Nothing Then

            'in caso di config. tab order anche se è NTSGridView deve agire come grid
            If ctlIn.GetType().ToString().IndexOf("NTSGridView") > -1 Then
                ' A grid view tags its owning grid control, so it is treated like the grid itself,
                ' including for tab-order configuration.
                If Not CType(ctlIn, NTSGridView).GridControl.Parent Is Nothing Then _
                    CType(ctlIn, NTSGridView).GridControl.Tag = "G-" + CType(ctlIn, NTSGridView).GridControl.Parent.Name.ToString()
            ElseIf ctlIn.GetType().ToString().IndexOf("NTSBar") = -1 And ctlIn.GetType().ToString().IndexOf _
                ("NTSGrid") = -1 Then
                If Not ctlIn.Parent Is Nothing Then
                    ctlIn.Tag = "G-" + ctlIn.Parent.Name.ToString()
                End If
            End If
        End If

        oMenu.GestGctlConfigForm(ctlIn, strNomeFile, bExt, tlbIn, tbpIn)

    End Sub

#Region " Parametri di CrpeShowPrintdialog "

    ''' <summary>
    ''' Shows a printer dialog and writes the choices back through the ByRef arguments. Returns True
    ''' on confirmation and False on cancel or error.
    ''' </summary>
    Public Overridable Function CrpeShowPrintdialog _
        (ByRef strRPTPrinterName As String, ByRef strRPTDriverName As String, ByRef strRPTPortName As String, _
         ByRef lRPTFields As Integer, ByRef nRPTCopies As Short, ByRef nRPTOrientation As Short, ByRef _
         nRPTCollate As Integer, ByRef nRPTDuplex As Short, ByRef nRPTScale As Integer, _
         ByRef nRPTPrintQuality As Integer, ByRef nRPTYResolution As Integer, ByRef nRPTColor As Short, ByRef _
         nRPTPaperSize As Short, ByRef nRPTPaperLength As Integer, ByRef nRPTPaperWidth As Integer, ByRef _
         nRPTPaperBin As Short, ByVal bSetup As Boolean) As Boolean
        Dim dlgObj As FRM__PRND = Nothing

        Try
            ' This branch uses FRM__PRND, which exchanges only printer name, copies, orientation,
            ' duplex, colour, paper size and bin. The other ByRef values are left unchanged.
            If IsBis() = True Then
                dlgObj = New FRM__PRND
                dlgObj.Init(oMenu, Nothing, "", Nothing)
                dlgObj.strRPTPrinterName = strRPTPrinterName
                dlgObj.nRPTCopies = nRPTCopies
                dlgObj.nRPTOrientation = nRPTOrientation
                dlgObj.nRPTDuplex = nRPTDuplex
                dlgObj.nRPTColor = nRPTColor
                dlgObj.nRPTPaperSize = nRPTPaperSize
                dlgObj.nRPTPaperBin = nRPTPaperBin
                dlgObj.ShowDialog(Me)
                ' An empty printer name after the dialog closes is treated as cancel.
                If dlgObj.strRPTPrinterName = "" Then
                    Return False
                End If
                strRPTPrinterName = dlgObj.strRPTPrinterName
                nRPTCopies = CType(dlgObj.nRPTCopies, Short)
                nRPTOrientation = CType(dlgObj.nRPTOrientation, Short)
                nRPTDuplex = CType(dlgObj.nRPTDuplex, Short)
                nRPTColor = CType(dlgObj.nRPTColor, Short)
                nRPTPaperSize = CType(dlgObj.nRPTPaperSize, Short)
                nRPTPaperBin = CType(dlgObj.nRPTPaperBin, Short)
                Return True
            End If

            Dim bRet As Boolean

            bRet = ShowPrinterdialog(Me.Handle.ToInt32, strRPTPrinterName, strRPTDriverName, strRPTPortName, _
                                     lRPTFields, nRPTCopies, nRPTOrientation, nRPTCollate, _
                                     nRPTDuplex, nRPTScale, nRPTPrintQuality, _
                                     nRPTYResolution, nRPTColor, nRPTPaperSize, nRPTPaperLength, _
                                     nRPTPaperWidth, nRPTPaperBin, bSetup, False, False)

            If bRet = True Then

                'controllo delle lunghezze dei nomi stampante
                If bSetup = True And UsePrinterDialogNet = False Then
                    If strRPTPrinterName.Length > 32 Then
                        oApp.MsgBoxInfo(oApp.Tr(Me, 128545351932740000, "Attenzione: il nome della stampante selezionata '|" + strRPTPrinterName + "|' supera i 32 caratteri. La stampante non verrà proposta in fase di stampa"))
                    End If
                End If
            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            ' Errors are logged, and the function then falls through to Return False after Finally
            ' disposes the dialog.
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            If Not dlgObj Is Nothing Then
                dlgObj.Dispose()
                dlgObj = Nothing
            End If
        End Try

        Return False

    End Function

#End Region

#Region " Reports Multipli "

    ''' <summary>
    ''' Shows the report selection dialog for the arReports array and returns True only when it
    ''' closes with OK.
    ''' </summary>
    Public Overridable Function CrpeShowMultireportForm(ByRef arReports() As String) As Boolean
        Dim dlgObj As FRM__CRPE = Nothing
        Dim bRet As Boolean

        Try
            ' When FRIENDLY is set, no dialog is shown and False is returned.
            If FRIENDLY Then
                Return False
            End If

            dlgObj = New FRM__CRPE
            dlgObj.Init(oMenu, Nothing, "", Nothing)
            dlgObj.arReports = arReports
            dlgObj.ShowDialog(Me)
            bRet = (dlgObj.DialogResult = DialogResult.OK)

            dlgObj.Dispose()
            dlgObj = Nothing

        Catch ex As Exception
            ' An exception leaves bRet at its default False, after the error message is shown.
            oApp.MsgBoxErr(oApp.Tr(Me, 128193865366414584, "Errore in CrpeShowPrintdialog: |" + ex.Message + "|"))
        End Try

        Return bRet

    End Function

#End Region

    ''' <summary>
    ''' Shows the parameter dialog for the report named strRprtName, with the parameter table passed
    ''' in. Returns True only on OK.
    ''' </summary>
    Public Overridable Function CrpeShowFormParam(ByVal strRprtName As String, ByRef dttParam As DataTable) As Boolean
        Dim dlgObj As FRM__CRPE2 = Nothing
        Dim bRet As Boolean

        Try

            dlgObj = New FRM__CRPE2
            dlgObj.Init(oMenu, Nothing, "", Nothing)
            dlgObj.dttParam = dttParam
            dlgObj.Text = oApp.Tr(Me, 130302042279809048, "Parametri stampa ") + strRprtName
            dlgObj.ShowDialog(Me)
            bRet = (dlgObj.DialogResult = DialogResult.OK)
            ' Detaches the caller's table from the dialog before the dialog is disposed.
            dlgObj.dttParam = Nothing

            dlgObj.Dispose()
            dlgObj = Nothing

        Catch ex As Exception
            oApp.MsgBoxErr(oApp.Tr(Me, 130301929992965155, "Errore in CrpeShowFormParam: |" + ex.Message + "|"))
        End Try

        Return bRet

    End Function

End Class
