Imports System.Reflection
Imports SytaVan.CLN__STD

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    ' Separates the "name=value" pairs of RecentsGetPrecCtrlValue
    Private Const CARSEPCAMPI As String = ";"

    Public Sub New()
        MyBase.New()
        dtStart = DateTime.Now
        bActiveFirst = True
        bTraduciControlli = True
        bFirstGCTLSetRoules = True
        nTopOk = -999999999
        dttGctl = New DataTable
        dttGctlRestore = New DataTable
        For Each strCol As String In New String() {"ui_ctrlType", "ui_ctrl", "ui_gridcol", "ui_comboitem", "ui_nomprop", "ui_valprop", "ui_ctrlname", "ui_usascript", "ui_script"}
            dttGctlRestore.Columns.Add(strCol, If(strCol = "ui_ctrl", GetType(Object), GetType(String)))
        Next
        dttTabIndex = New DataTable
        dttSmartArt = New DataTable
        grvLocal = New ArrayList
        grvTotal = New ArrayList
        arDisable = New ArrayList
        IS_ChildRespondSB = New System.Text.StringBuilder
        frmPopup = New BNTXTPOP
        frmAuto = New FRM__AUTO

        AddHandler Me.KeyDown, AddressOf FRM__CHIL_KeyDown
        AddHandler Me.KeyUp, AddressOf FRM__CHIL_KeyUp
        AddHandler Me.Click, AddressOf FRM__CHIL_Click
        AddHandler Me.MouseDown, AddressOf FRM__CHIL_MouseDown
        AddHandler Me.FormClosing, AddressOf FRM__CHIL_FormClosing
        AddHandler Me.FormClosed, AddressOf FRM__CHIL_FormClosed
        AddHandler Me.Load, AddressOf FRM__CHIL_Load
        AddHandler Me.DragDrop, AddressOf FRM__CHIL_DragDrop
        AddHandler Me.DragEnter, AddressOf FRM__CHIL_DragEnter
        AddHandler Me.Activated, AddressOf FRM__CHIL_Activated
        AddHandler Me.Shown, AddressOf FRM__CHIL_Shown
        AddHandler Me.Deactivate, AddressOf FRM__CHIL_Deactivated
        AddHandler Me.Resize, AddressOf FRM__CHIL_Resize
        AddHandler Me.Move, AddressOf FRM__CHIL_Move
        AddHandler Me.ClientSizeChanged, AddressOf FRM__CHIL_ClientSizeChanged
        AddHandler Me.GotFocus, AddressOf FRM__CHIL_GotFocus
        AddHandler Me.TextChanged, AddressOf FRM__CHIL_TextChanged
        AddHandler Me.ControlAdded, AddressOf FRM__CHIL_ControlAdded
        AddHandler Me.ControlRemoved, AddressOf FRM__CHIL_ControlRemoved
        AddHandler Me.Disposed, AddressOf IS_FRM__CHIL_Disposed
    End Sub

    ''' <summary>
    ''' Base initialisation of a form opened by the framework: menu, application and company (an
    ''' empty Ditta uses the application's company).
    ''' </summary>
    Public Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        oMenu = Menu
        oApp = oMenu.App
        If Ditta <> "" Then DittaCorrente = Ditta Else DittaCorrente = oApp.Ditta
        GctlTipoDoc = ""
        Return True
    End Function

    Private Sub FRM__CHIL_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' KeyUp acts only on a key pressed while this form had the focus.
        bKeyPres = True
    End Sub

    Private Sub FRM__CHIL_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        e.Effect = DragDropEffects.All
    End Sub

    Private Sub FRM__CHIL_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        StopDragDrop(Me, e.X, e.Y)
    End Sub

    ''' <summary>
    ''' Runs the validation of the focused control; in a grid the value of the open editor is
    ''' written into the current row.
    ''' </summary>
    Public Sub ValidaLastControl()
        Dim ctrl As Control = NTSFindControlFocused(Me)
        If Not ctrl Is Nothing AndAlso ctrl.GetType.ToString = "SytaVan.NTSGrid" Then
            CType(CType(ctrl, NTSGrid).DefaultView, NTSGridView).CloseEditor()
            CType(CType(ctrl, NTSGrid).DefaultView, NTSGridView).UpdateCurrentRow()
        End If
        Me.Validate()
    End Sub

    ''' <summary>
    ''' Module check of this program (oApp.CanExecute) and, for another company, the same check
    ''' against that company's modules.
    ''' </summary>
    Private Function CanExecuteDitt_P(ByVal strDitta As String, ByVal bVisErrorMessage As Boolean) As Boolean
        Dim strErr As String = ""
        Dim lMod, lModExt, lModSup, lModSupExt, lModPtn, lModPtnExt As Integer
        If oApp.CanExecute(Me, strNomeFile, strErr, lMod, lModExt, lModSup, lModSupExt, lModPtn, lModPtnExt) Then
            If strDitta Is Nothing OrElse strDitta = "" OrElse strDitta.ToUpper = oApp.Ditta.ToUpper Then Return True
            If Me.GetType.GetProperty("Moduli", GetType(System.Int32)) Is Nothing Then Return True
            If lMod = &H3FFFFFFF Or lModExt = &H3FFFFFFF Or lModSup = &H3FFFFFFF Or lModSupExt = &H3FFFFFFF Or lModPtn = &H3FFFFFFF Or lModPtnExt = &H3FFFFFFF Then Return True
            If (oMenu.ModuliDittaDitt(strDitta) And lMod) <> 0 Or (oMenu.ModuliExtDittaDitt(strDitta) And lModExt) <> 0 Or _
               (oMenu.ModuliSupDittaDitt(strDitta) And lModSup) <> 0 Or (oMenu.ModuliSupExtDittaDitt(strDitta) And lModSupExt) <> 0 Or _
               (oMenu.ModuliPtnDittaDitt(strDitta) And lModPtn) <> 0 Or (oMenu.ModuliPtnExtDittaDitt(strDitta) And lModPtnExt) <> 0 Then Return True
            strErr = "Il programma '" & strNomeFile & "' non è eseguibile per la ditta '" & strDitta & "' in quanto non fa parte di almeno uno dei moduli acquistati"
        End If
        If bVisErrorMessage Then oApp.MsgBoxErr(strErr)
        Return False
    End Function

#Region "Gctl"

    ''' <summary>
    ''' Hook run after the user's grid settings are applied (GctlSetConfigGrid_P); derived forms
    ''' override it.
    ''' </summary>
    Public Overridable Sub GctlSetConfigGrid()
    End Sub

    ''' <summary>
    ''' Saves the user's settings of every grid of the form: row height, menu shown, sort and the
    ''' widths of the columns resized since they were last applied (read back by
    ''' GctlSetConfigGrid_P).
    ''' </summary>
    Public Sub GctlSaveConfigGrid()
        Dim grv As NTSGridView
        Dim dtt As DataTable
        Try
            If CLN__STD.FRIENDLY OrElse oMenu Is Nothing Then Exit Sub
            For Each oGrid As NTSGrid In grvTotal
                grv = TryCast(oGrid.DefaultView, NTSGridView)
                If grv Is Nothing Then Continue For
                dtt = New DataTable
                For Each strCol As String In New String() {"ui_ctrlType", "ui_ctrlname", "ui_gridcol", "ui_nomprop", "ui_valprop"}
                    dtt.Columns.Add(strCol, GetType(String))
                Next
                ' The F2HEIGHT row comes first: it makes the save replace the F2HEIGHT, F2SORT and
                ' F2VISMEN rows of the grid.
                dtt.Rows.Add("SytaVan.NTSGridView", grv.Name, ".", "F2HEIGHT", grv.RowHeight.ToString)
                If Not oGrid.xxMenu Is Nothing Then dtt.Rows.Add("SytaVan.NTSGridView", grv.Name, ".", "F2VISMEN", IIf(oGrid.xxMenu.bVisibile, "-1", "0").ToString)
                If IsBis() Then
                    ' The client's sort, "col-ASC:"/"col-DESC:" entries, or "col-0-n:" as GctlSetConfigGrid_P
                    ' rebuilds it, is stored as the number of the sort order that it reads (1 ASC, 2 DESC)
                    For Each strSort As String In grv.IS_ColumnSort.Split(":"c)
                        If strSort.IndexOf("-") > 0 Then dtt.Rows.Add("SytaVan.NTSGridView", grv.Name, strSort.Substring(0, strSort.IndexOf("-")), "F2SORT", strSort.Substring(strSort.LastIndexOf("-") + 1).Replace("DESC", "2").Replace("ASC", "1"))
                    Next
                Else
                    For Each oCol As NTSGridColumn In grv.Columns
                        If oCol.SortOrder <> DevExpress.Data.ColumnSortOrder.None Then dtt.Rows.Add("SytaVan.NTSGridView", grv.Name, oCol.Name, "F2SORT", CInt(oCol.SortOrder).ToString)
                    Next
                End If
                For Each oCol As NTSGridColumn In grv.Columns
                    If oCol.bSizeWidthChanged Then
                        dtt.Rows.Add("SytaVan.NTSGridView", grv.Name, oCol.Name, "F2WIDTH", oCol.Width.ToString)
                        oCol.bSizeWidthChanged = False
                    End If
                Next
                oMenu.GctlSaveConfigGrid(dtt, strNomeFile, Me.Name, GctlTipoDoc, IIf(oGrid.Parent Is Nothing, "", oGrid.Parent.Name).ToString)
            Next
        Catch ex As Exception
            Dim strErr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' Puts back what GctlApplicaRegole changed (dttGctlRestore), last change first, so the rules
    ''' can be applied again. Layout rules (Z...) are applied only once, so they are kept unless
    ''' GCTL_DISPONI_CONTROLLI_PER_TIPORK applies them again.
    ''' </summary>
    Public Sub GctlRestoreStandardValue()
        Dim dtr As DataRow
        Dim oCtrl As Object
        Dim strVal As String
        Dim strProp As String
        Try
            For i As Integer = dttGctlRestore.Rows.Count - 1 To 0 Step -1
                dtr = dttGctlRestore.Rows(i)
                oCtrl = dtr("ui_ctrl")
                strVal = NTSCStr(dtr("ui_valprop"))
                strProp = NTSCStr(dtr("ui_nomprop"))
                If strProp.StartsWith("Z") AndAlso Not GCTL_DISPONI_CONTROLLI_PER_TIPORK Then Continue For
                Try
                    Select Case strProp
                        Case "ZZPARENT" : oCtrl.Parent = NTSFindControlByName(Me, strVal)
                        Case "ZTOP" : oCtrl.Top = CInt(strVal)
                        Case "ZLEFT" : oCtrl.Left = CInt(strVal)
                        Case "ZHEIGHT" : oCtrl.Height = CInt(strVal)
                        Case "ZWIDTH" : oCtrl.Width = CInt(strVal)
                        Case "ZANCHOR" : oCtrl.Anchor = CInt(strVal)
                        Case "ZDOCK" : oCtrl.Dock = CInt(strVal)
                        Case "BOLD"
                            If oCtrl.GetType.ToString.IndexOf("NTSGridView") > -1 Then
                                CType(CType(oCtrl, NTSGridView).Columns(NTSCStr(dtr("ui_gridcol")).ToLower), NTSGridColumn).NTSResetRichiesto()
                            ElseIf oCtrl.GetType.ToString.IndexOf("NTSTextBox") > -1 Or oCtrl.GetType.ToString.IndexOf("NTSMemoBox") > -1 Or _
                                   oCtrl.GetType.ToString.IndexOf("NTSComboBox") > -1 Or oCtrl.GetType.ToString.IndexOf("NTSListBox") > -1 Then
                                oCtrl.NTSResetRichiesto()
                            Else
                                oCtrl.Font = New System.Drawing.Font(CType(oCtrl, Control).Font, FontStyle.Regular)
                            End If
                        Case "FORMAT"
                            If oCtrl.GetType.ToString.IndexOf("NTSGridView") > -1 Then
                                With CType(CType(oCtrl, NTSGridView).Columns(NTSCStr(dtr("ui_gridcol")).ToLower), NTSGridColumn)
                                    .DisplayFormat.FormatString = strVal
                                    .ColumnEdit.DisplayFormat.FormatString = strVal
                                    .ColumnEdit.EditFormat.FormatString = strVal
                                End With
                            Else
                                CType(oCtrl, NTSTextBoxNum).NTSFormat = strVal
                            End If
                        Case "ERRORTEXT" : oCtrl.strNomeCampo = strVal
                        Case "TEXT" : GctlApplicaRegoleText(dtr, oCtrl, False, strVal)
                        Case "ALLOWNEW" : CType(oCtrl, NTSGridView).NTSAllowInsert = True
                        Case "ALLOUPDATE" : CType(oCtrl, NTSGridView).NTSAllowUpdate = True
                        Case "ALLOWDELETE" : CType(oCtrl, NTSGridView).NTSAllowDelete = True
                        Case "VISIBLE", "ENABLE"
                            If oCtrl.GetType.ToString.IndexOf("NTSGridView") > -1 Then
                                Dim oCol As NTSGridColumn = CType(CType(oCtrl, NTSGridView).Columns(NTSCStr(dtr("ui_gridcol")).ToLower), NTSGridColumn)
                                If strProp = "VISIBLE" Then oCol.Visible = (strVal = "-1") Else oCol.Enabled = (strVal = "-1")
                                oCol.Tag = NTSCStr(oCol.Tag).Replace(IIf(strProp = "VISIBLE", "V", "E").ToString, "")
                            ElseIf strProp = "VISIBLE" Then
                                oCtrl.Visible = (strVal = "-1")
                            Else
                                oCtrl.Enabled = (strVal = "-1")
                            End If
                    End Select
                Catch ex1 As Exception
                End Try
            Next
            dttGctlRestore.Clear()
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Sub

    ''' <summary>
    ''' VISIBLE and ENABLE rules: the control (or the grid column ui_gridcol) gets bValore. A grid
    ''' column turned off is marked V or E in its Tag, so the user's grid settings cannot turn it
    ''' on again.
    ''' </summary>
    Private Sub GctlApplicaRegoleVisibleEnable(ByVal dtrR As DataRow, ByVal oCtrl As Object, ByVal bValore As Boolean, ByVal bPerRestore As Boolean)
        Dim strProp As String = dtrR("ui_nomprop").ToString
        Dim bVecchio As Boolean
        If oCtrl.GetType.ToString.IndexOf("NTSGridView") > -1 Then
            Dim oCol As NTSGridColumn = CType(CType(oCtrl, NTSGridView).Columns(dtrR("ui_gridcol").ToString.ToLower), NTSGridColumn)
            If strProp = "VISIBLE" Then bVecchio = oCol.Visible Else bVecchio = oCol.Enabled
            If bPerRestore Then dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, dtrR("ui_gridcol").ToString, ".", strProp, IIf(bVecchio, "-1", "0"), dtrR("ui_ctrlname").ToString)
            If strProp = "VISIBLE" Then oCol.Visible = bValore Else oCol.Enabled = bValore
            Dim strMarca As String = IIf(strProp = "VISIBLE", "V", "E").ToString
            If Not bValore AndAlso NTSCStr(oCol.Tag).IndexOf(strMarca) = -1 Then oCol.Tag = NTSCStr(oCol.Tag) & strMarca
        Else
            If strProp = "VISIBLE" Then bVecchio = oCtrl.Visible Else bVecchio = oCtrl.Enabled
            If bPerRestore Then dttGctlRestore.Rows.Add(oCtrl.GetType.ToString, oCtrl, ".", ".", strProp, IIf(bVecchio, "-1", "0"), dtrR("ui_ctrlname").ToString)
            If strProp = "VISIBLE" Then oCtrl.Visible = bValore Else oCtrl.Enabled = bValore
        End If
    End Sub

    ''' <summary>
    ''' DEFAULT rules of a grid: the new (focused) row takes the configured values, except in the
    ''' column being typed in.
    ''' </summary>
    Public Sub GctlApplicaDefaultValueGrid(ByVal grv As NTSGridView)
        For Each dtr As DataRow In dttGctlRestore.Select("ui_nomprop = 'DEFAULT'")
            If Not dtr("ui_ctrl") Is grv Then Continue For
            Dim oCol As DevExpress.XtraGrid.Columns.GridColumn = grv.Columns(NTSCStr(dtr("ui_gridcol")).ToLower)
            If oCol Is Nothing OrElse oCol Is grv.FocusedColumn Then Continue For
            grv.SetRowCellValue(grv.FocusedRowHandle, oCol.Name, dtr("ui_valprop"))
        Next
    End Sub

    ''' <summary>
    ''' Opens the grid configuration; True when the user confirmed it.
    ''' </summary>
    Public Function NTSGestConfigGrid(ByVal grv As NTSGridView) As Boolean
        Return oMenu.GestGctlConfigGrid(grv, strNomeFile, strTipoDoc)
    End Function

#End Region

#Region "Sincronizzazione con il client"

    ''' <summary>
    ''' Hooks the IS_NTSUIcontrol_* handlers of oForm, which push control changes to the client,
    ''' on oCtrl and the controls inside it (not inside an embedded form: that form hooks its own).
    ''' With oMenuItem only that toolbar item is hooked; for the whole form (bAggiunto False) the
    ''' items of its toolbar are hooked too. A handler already hooked is not hooked twice.
    ''' </summary>
    Public Sub IS_NTSUIControl_AttachEvents(ByVal oForm As Object, ByVal oCtrl As Object, ByVal bAggiunto As Boolean, ByVal oMenuItem As Object)
        Dim frm As FRM__CHIL = CType(oForm, FRM__CHIL)
        If Not oMenuItem Is Nothing Then
            frm.IS_AttachHandler(oMenuItem, "EnabledChanged", "IS_NTSUIcontrol_EnabledChanged")
            Exit Sub
        End If
        If Not bAggiunto AndAlso oCtrl Is frm AndAlso Not frm.Manager Is Nothing AndAlso frm.Manager.Bars.Count > 0 Then
            For Each oLink As DevExpress.XtraBars.BarItemLink In frm.Manager.Bars(0).ItemLinks
                frm.IS_AttachHandler(oLink.Item, "EnabledChanged", "IS_NTSUIcontrol_EnabledChanged")
            Next
        End If
        IS_NTSUIControl_AttachTree(frm, CType(oCtrl, Control))
    End Sub

    Private Sub IS_NTSUIControl_AttachTree(ByVal frm As FRM__CHIL, ByVal oCtrl As Control)
        Dim strTipo As String = oCtrl.GetType.ToString
        If Not oCtrl Is frm Then
            If TypeOf oCtrl Is FRM__CHIL Then Exit Sub
            If frm.IS_IgnoraControllo(oCtrl) Then Exit Sub
        End If
        frm.IS_AttachHandler(oCtrl, "Enter", "IS_NTSUIcontrol_Enter")
        frm.IS_AttachHandler(oCtrl, "LocationChanged", "IS_NTSUIcontrol_LocationChanged")
        frm.IS_AttachHandler(oCtrl, "SizeChanged", "IS_NTSUIcontrol_SizeChanged")
        frm.IS_AttachHandler(oCtrl, "ParentChanged", "IS_NTSUIcontrol_ParentChanged")
        frm.IS_AttachHandler(oCtrl, "EnabledChanged", "IS_NTSUIcontrol_EnabledChanged")
        frm.IS_AttachHandler(oCtrl, "TextChanged", "IS_NTSUIcontrol_TextChanged")
        If Not oCtrl Is frm Then frm.IS_AttachHandler(oCtrl, "VisibleChanged", "IS_NTSUIcontrol_VisibleChanged")
        ' The controls whose colours the layout sends
        If strTipo = "SytaVan.NTSLabel" OrElse strTipo = "SytaVan.NTSPanel" OrElse TypeOf oCtrl Is NTSTextBox Then
            frm.IS_AttachHandler(oCtrl, "BackColorChanged", "IS_NTSUIcontrol_ColorChanged")
            frm.IS_AttachHandler(oCtrl, "ForeColorChanged", "IS_NTSUIcontrol_ColorChanged")
        End If
        If TypeOf oCtrl Is DevExpress.XtraEditors.CheckEdit Then
            frm.IS_AttachHandler(oCtrl, "CheckedChanged", "IS_NTSUIcontrol_CheckedChanged")
        ElseIf strTipo = "SytaVan.NTSTabControl" Then
            frm.IS_AttachHandler(oCtrl, "SelectedPageChanged", "IS_NTSUIcontrol_SelectedPageChanged")
        ElseIf TypeOf oCtrl Is NTSTextBox Then
            frm.IS_AttachHandler(oCtrl, "NTSVisZoomChanged", "IS_NTSUIcontrol_NTSVisZoomChanged")
            frm.IS_AttachHandler(oCtrl, "NTSMaxLenChanged", "IS_NTSUIcontrol_NTSMaxLenChanged")
        ElseIf strTipo = "SytaVan.NTSButton" Then
            frm.IS_AttachHandler(oCtrl, "ImageChanged", "IS_NTSUIcontrol_ImageChanged")
        ElseIf strTipo = "SytaVan.NTSPanel" Then
            frm.IS_AttachHandler(oCtrl, "BackgroundImageChanged", "IS_NTSUIcontrol_ImageChanged")
        ElseIf strTipo = "SytaVan.NTSTreeView" Then
            For Each strEv As String In New String() {"IS_NodeAdded", "IS_NodeDeleted", "IS_NodeTextChanged", "IS_NodeImageChanged"}
                frm.IS_AttachHandler(oCtrl, strEv, "IS_NTSUIcontrol_NTSTreeView_NodeChanged")
            Next
            frm.IS_AttachHandler(oCtrl, "AfterSelect", "IS_NTSUIcontrol_NTSTreeView_AfterSelect")
            frm.IS_AttachHandler(oCtrl, "AfterExpand", "IS_NTSUIcontrol_NTSTreeView_AfterExpand")
            frm.IS_AttachHandler(oCtrl, "AfterCollapse", "IS_NTSUIcontrol_NTSTreeView_AfterCollapse")
            ' Under Mono a tree raises AfterSelect and sees the program's changes of its nodes only once it has
            ' its handle: it gets it here, after the snapshot of the nodes, as GetTreeViewNode leaves it
            CType(oCtrl, NTSTreeView).IS_AggiornaNodiTmp()
            If Not CType(oCtrl, NTSTreeView).IsHandleCreated Then Call CType(oCtrl, NTSTreeView).Handle.ToInt64()
        ElseIf strTipo = "SytaVan.NTSGrid" Then
            Dim grv As NTSGridView = TryCast(CType(oCtrl, NTSGrid).DefaultView, NTSGridView)
            If Not grv Is Nothing Then
                frm.IS_AttachHandler(grv, "CellValueChanged", "IS_NTSUIcontrol_NTSGrid_CellValueChanged")
                frm.IS_AttachHandler(grv, "FocusedRowChanged", "IS_NTSUIcontrol_NTSGrid_FocusedRowChanged")
                frm.IS_AttachHandler(grv, "FocusedColumnChanged", "IS_NTSUIcontrol_NTSGrid_FocusedColumnChanged")
                frm.IS_AttachHandler(grv, "NTSAllowInsertChanged", "IS_NTSUIcontrol_NTSGrid_NTSAllowInsertChanged")
                frm.IS_AttachHandler(grv, "ColumnChanged", "IS_NTSUIcontrol_NTSGrid_ColumnChanged")
                ' The view raises EnableChanged with the grid as sender
                frm.IS_AttachHandler(grv, "EnableChanged", "IS_NTSUIcontrol_EnabledChanged")
                For Each oCol As Object In grv.Columns
                    frm.IS_AttachHandler(oCol, "EnableChanged", "IS_NTSUIcontrol_NTSGrid_ColumnEnableChanged")
                    frm.IS_AttachHandler(oCol, "VisibileChanged", "IS_NTSUIcontrol_NTSGrid_ColumnVisibileChanged")
                Next
            End If
            If TypeOf CType(oCtrl, NTSGrid).DataSource Is BindingSource Then
                frm.IS_AttachHandler(CType(oCtrl, NTSGrid).DataSource, "ListChanged", "IS_NTSUIcontrol_NTSGrid_DataSourceListChanged")
            End If
            ' The grid's inner controls are not sent to the client
            Exit Sub
        End If
        For Each oFiglio As Control In oCtrl.Controls
            IS_NTSUIControl_AttachTree(frm, oFiglio)
        Next
    End Sub

    ''' <summary>
    ''' Hooks this form's handler strHandler on the event strEvent of oObj, once. Objects without
    ''' that event are left alone.
    ''' </summary>
    Private Sub IS_AttachHandler(ByVal oObj As Object, ByVal strEvent As String, ByVal strHandler As String)
        Dim tp As Type = oObj.GetType
        Dim evInfo As EventInfo = Nothing
        ' Searched from the most derived class, so an event redeclared with Shadows is the one hooked
        Do While evInfo Is Nothing AndAlso Not tp Is Nothing
            evInfo = tp.GetEvent(strEvent, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            tp = tp.BaseType
        Loop
        If evInfo Is Nothing Then Exit Sub
        Dim miHandler As MethodInfo = GetType(FRM__CHIL).GetMethod(strHandler, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim dlg As [Delegate] = [Delegate].CreateDelegate(evInfo.EventHandlerType, Me, miHandler)
        evInfo.RemoveEventHandler(oObj, dlg)
        evInfo.AddEventHandler(oObj, dlg)
    End Sub

    ''' <summary>
    ''' Sends the hash of the control's new image; the client asks for the image itself when it
    ''' does not have it. The labels of frmPopup are the smart-art images (SMARTART_ names).
    ''' </summary>
    Private Sub IS_NTSUIcontrol_ImageChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim img As Image = Nothing
        Dim strNome As String

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub
        If Not bLayoutSendToClient Then Exit Sub

        If TypeOf sender Is NTSButton Then
            img = CType(sender, NTSButton).Image
        ElseIf TypeOf sender Is NTSPanel Then
            img = CType(sender, NTSPanel).BackgroundImage
        ElseIf TypeOf sender Is System.Windows.Forms.Label Then
            img = CType(sender, System.Windows.Forms.Label).Image
        End If
        If Not frmPopup Is Nothing AndAlso CType(sender, Control).Parent Is frmPopup Then
            strNome = "SMARTART_" & CType(sender, Control).Name
        Else
            strNome = IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name
        End If
        IS_ChildRespondSBAppend(Me, strNome & "|IMAGE|" & IS_ImageGetHashCode(img))
    End Sub

#End Region

End Class
