' Turns the state of this form's grid and tree controls into pipe-separated text messages for a
' client, queued through IS_ChildRespondSBAppend, and renders grid cell values as text. Each event
' handler first passes the same guards: oMenu and oMenu.oBusnet_IS must exist, the form must not
' be loading, and bLayoutSendToClient must be True. The column enable and visible handlers keep
' the last sent state in IS_dttEnableSend and IS_dttVisibleSend, so a state the client already has
' is not sent again. The tree handler reads e.Clicks as an operation code and sends a full tree
' rebuild when e is Nothing.
Partial Public Class FRM__CHIL : Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns the text shown for column oCol of row nRow. A non-Nothing oValue replaces the stored
    ''' cell value. The value is formatted by the column's NTSTipoColonna: number, date, lookup,
    ''' check or plain text.
    ''' </summary>
    Public Function IS_NTSUIcontrol_NTSGrid_DataSourceListChanged_TrovaTesto(ByRef dtrRighe() As DataRow, ByRef oCol As NTSGridColumn, ByVal nRow As Integer, ByRef dttSource As DataTable, ByVal oValue As Object) As String
        Dim oDatRow As DataRow
        Dim strCella As String = ""
        Dim nCol As Integer
        Dim strValueMember As String
        Dim strDisplayMember As String

        ' nCol becomes 1 when there is no usable row: the array is Nothing, nRow is outside it, or
        ' the row's table lacks the column. For example, with 3 rows and nRow = 3, Length - 1 = 2
        ' < 3, so nCol = 1. OrElse short-circuits, so dtrRighe(nRow) is only read after these
        ' checks pass.
        If (dtrRighe Is Nothing OrElse nRow < 0 OrElse dtrRighe.Length - 1 < nRow) OrElse dtrRighe(nRow).Table.Columns.Contains(oCol.Name) = False Then
            nCol = 1
        Else
            nCol = 0
        End If

        ' The Integer is converted to Boolean, so nCol = 1 is True. With no usable row, oValue is
        ' ignored: check columns give "N" and every other type gives "".
        If nCol Then
            If oCol.NTSTipoColonna = "C" Then
                strCella = "N"
            Else
                strCella = ""
            End If
        Else
            Select Case oCol.NTSTipoColonna
                ' Numbers go through NTSCDec and dates through NTSCDate, then are formatted with
                ' the column's DisplayFormat.FormatString.
                Case "N"
                    If oValue Is Nothing Then
                        strCella = CLN__STD.NTSCDec(dtrRighe(nRow)(oCol.Name)).ToString(oCol.DisplayFormat.FormatString)
                    Else
                        strCella = CLN__STD.NTSCDec(oValue).ToString(oCol.DisplayFormat.FormatString)
                    End If
                Case "D"
                    If oValue Is Nothing Then
                        strCella = CLN__STD.NTSCDate(dtrRighe(nRow)(oCol.Name)).ToString(oCol.DisplayFormat.FormatString)
                    Else
                        strCella = CLN__STD.NTSCDate(oValue).ToString(oCol.DisplayFormat.FormatString)
                    End If
                ' Lookup column: the stored value is translated into its display text by searching
                ' the repository item's data source.
                Case "B"
                    strValueMember = CType(oCol.NTSRepositoryComboBox, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).ValueMember
                    ' A blank ValueMember defaults to "cod" and a blank DisplayMember to "val".
                    If strValueMember.Trim = "" Then strValueMember = "cod"
                    strDisplayMember = CType(oCol.NTSRepositoryComboBox, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).DisplayMember
                    If strDisplayMember.Trim = "" Then strDisplayMember = "val"

                    ' The search runs only when the data source is set and, once cast to
                    ' DataTable, contains the display column. Otherwise the raw value is returned
                    ' as a string.
                    If Not CType(oCol.NTSRepositoryComboBox, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).DataSource Is Nothing AndAlso CType(CType(oCol.NTSRepositoryComboBox, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).DataSource, DataTable).Columns.Contains(strDisplayMember) Then
                        ' Both sides pass through NTSCStr before comparing, and the first matching
                        ' row wins. If no row matches, strCella stays "".
                        For Each oDatRow In CType(CType(oCol.NTSRepositoryComboBox, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase).DataSource, DataTable).Rows
                            If oValue Is Nothing Then
                                If CLN__STD.NTSCStr(oDatRow(strValueMember)) = CLN__STD.NTSCStr(dtrRighe(nRow)(oCol.Name)) Then
                                    strCella = CLN__STD.NTSCStr(oDatRow(strDisplayMember))
                                    Exit For
                                End If
                            Else
                                If CLN__STD.NTSCStr(oDatRow(strValueMember)) = CLN__STD.NTSCStr(oValue) Then
                                    strCella = CLN__STD.NTSCStr(oDatRow(strDisplayMember))
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        If oValue Is Nothing Then
                            strCella = CLN__STD.NTSCStr(dtrRighe(nRow)(oCol.Name))
                        Else
                            strCella = CLN__STD.NTSCStr(oValue)
                        End If
                    End If
                ' Check column: the value's string form is compared with ValueChecked and gives
                ' "S" or "N".
                Case "C"
                    If oValue Is Nothing Then
                        If dtrRighe(nRow)(oCol.Name).ToString = oCol.NTSRepositoryItemCheck.ValueChecked Then
                            strCella = "S"
                        Else
                            strCella = "N"
                        End If
                    Else
                        If oValue.ToString = oCol.NTSRepositoryItemCheck.ValueChecked Then
                            strCella = "S"
                        Else
                            strCella = "N"
                        End If
                    End If
                Case Else
                    If oValue Is Nothing Then
                        ' A null char, "|" and "§" become the tokens *NTS0*, *NTS1* and *NTS2*, so
                        ' "a|b" comes back as "a*NTS1*b". This keeps the text apart from the "|"
                        ' separators used in the messages built in this class.
                        strCella = CLN__STD.NTSCStr(dtrRighe(nRow)(oCol.Name)).Replace(vbNullChar, "*NTS0*").Replace("|", "*NTS1*").Replace("§", "*NTS2*")
                    Else
                        strCella = CLN__STD.NTSCStr(oValue).Replace(vbNullChar, "*NTS0*").Replace("|", "*NTS1*").Replace("§", "*NTS2*")
                    End If
            End Select

        End If
        Return strCella
    End Function

    ''' <summary>
    ''' Sends "&lt;prefix&gt;&lt;grid&gt;|GRV_ALLOWINSERT|True" or "False", because the Boolean is
    ''' concatenated in its string form.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_NTSAllowInsertChanged(sender As Object, e As EventArgs)
        If oMenu Is Nothing Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        End If
        If bLayoutSendToClient = False Then
            Exit Sub
        End If

        Call IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridView).GridControl.Name & "|" & "GRV_ALLOWINSERT" & "|" & CType(sender, NTSGridView).NTSAllowInsert)
    End Sub
    ''' <summary>
    ''' Sends "&lt;prefix&gt;&lt;grid&gt;|CURRENTCELL|&lt;rowhandle&gt;:" and then, through a second
    ''' call that passes Nothing instead of Me, the focused column's prefixed name. The column part
    ''' is skipped when no column has focus.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)
        If oMenu Is Nothing Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        End If
        If bLayoutSendToClient = False Then
            Exit Sub
        End If
        ' Nothing is sent while oBusnet_IS.bInGridNewRow is set.
        If oMenu.oBusnet_IS.bInGridNewRow Then
            Exit Sub
        End If

        Call IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridView).GridControl.Name & "|" & "CURRENTCELL" & "|" & CType(sender, NTSGridView).FocusedRowHandle & ":")
        If Not CType(sender, NTSGridView).FocusedColumn Is Nothing Then
            Call IS_ChildRespondSBAppend(Nothing, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridView).FocusedColumn.Name)
        End If
    End Sub
    ''' <summary>
    ''' Sends the same CURRENTCELL message as a row change, so the client gets row and column
    ''' whichever one moved.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_FocusedColumnChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs)
        If oMenu Is Nothing Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        End If
        If bLayoutSendToClient = False Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS.bInGridNewRow Then
            Exit Sub
        End If

        Call IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridView).GridControl.Name & "|" & "CURRENTCELL" & "|" & CType(sender, NTSGridView).FocusedRowHandle & ":")
        If Not CType(sender, NTSGridView).FocusedColumn Is Nothing Then
            Call IS_ChildRespondSBAppend(Nothing, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridView).FocusedColumn.Name)
        End If
    End Sub
    ''' <summary>
    ''' Sends a column's enabled state only when it differs from the cached one. The cache key is
    ''' "&lt;prefix&gt;&lt;grid&gt;.&lt;column&gt;" and the value is "-1" or "0". For example, with
    ''' "0" cached and the column now enabled, the row is replaced with "-1" and
    ''' "...|CEN_&lt;prefix&gt;&lt;column&gt;|True" is sent.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_ColumnEnableChanged(sender As Object, e As EventArgs)
        Dim dtrRows() As DataRow
        Dim strName As String

        If oMenu Is Nothing Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        End If
        If bLayoutSendToClient = False Then
            Exit Sub
        End If

        ' Without the cache table, no enable message is sent at all.
        If IS_dttEnableSend Is Nothing Then Exit Sub

        strName = IS_GetCtrlNamePrefix(CType(sender, NTSGridColumn).View.GridControl) & CType(sender, NTSGridColumn).View.GridControl.Name & "." & CType(sender, NTSGridColumn).Name
        ' CStrSQL quotes the name so it can sit inside the Select filter expression.
        dtrRows = IS_dttEnableSend.Select("name = " & CLN__STD.CStrSQL(strName))
        If dtrRows.Length = 0 OrElse dtrRows(0)("enable").ToString <> IIf(CType(sender, NTSGridColumn).Enabled, "-1", "0").ToString Then
            'in the client
            If dtrRows.Length > 0 Then dtrRows(0).Delete()
            IS_dttEnableSend.Rows.Add(strName, IIf(CType(sender, NTSGridColumn).Enabled, "-1", "0").ToString)
            IS_dttEnableSend.AcceptChanges()
            Call IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridColumn).View.GridControl.Name & "|" & "CEN_" & IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridColumn).Name & "|" & CType(sender, NTSGridColumn).Enabled)
        End If
    End Sub
    ''' <summary>
    ''' Works the same way as the enable handler, using IS_dttVisibleSend and the CVI_ message tag.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_ColumnVisibileChanged(sender As Object, e As EventArgs)
        Dim dtrRows() As DataRow
        Dim strName As String

        If oMenu Is Nothing Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        End If
        If bLayoutSendToClient = False Then
            Exit Sub
        End If
        If IS_dttVisibleSend Is Nothing Then Exit Sub

        strName = IS_GetCtrlNamePrefix(CType(sender, NTSGridColumn).View.GridControl) & CType(sender, NTSGridColumn).View.GridControl.Name & "." & CType(sender, NTSGridColumn).Name
        dtrRows = IS_dttVisibleSend.Select("name = " & CLN__STD.CStrSQL(strName))
        If dtrRows.Length = 0 OrElse dtrRows(0)("visible").ToString <> IIf(CType(sender, NTSGridColumn).Visible, "-1", "0").ToString Then
            'in the client
            If dtrRows.Length > 0 Then dtrRows(0).Delete()
            IS_dttVisibleSend.Rows.Add(strName, IIf(CType(sender, NTSGridColumn).Visible, "-1", "0").ToString)
            IS_dttVisibleSend.AcceptChanges()
            Call IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridColumn).View.GridControl.Name & "|" & "CVI_" & IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridColumn).Name & "|" & CType(sender, NTSGridColumn).Visible)
        End If
    End Sub
    ''' <summary>
    ''' Sends "CCA_" with the new caption only when it differs from IS_strCaptionOld. The stored
    ''' caption is updated after sending, so the same caption is not repeated.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSGrid_ColumnChanged(sender As Object, e As EventArgs)
        If oMenu Is Nothing Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        End If
        If bLayoutSendToClient = False Then
            Exit Sub
        End If
        If CType(sender, NTSGridColumn).Caption <> CType(sender, NTSGridColumn).IS_strCaptionOld Then
            ' While IS_strCaptionOld holds ".@,", no caption message is sent and the stored value
            ' stays unchanged.
            If CType(sender, NTSGridColumn).IS_strCaptionOld <> ".@," Then
                Call IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridColumn).View.GridControl.Name & "|" & "CCA_" & IS_GetCtrlNamePrefix(sender) & CType(sender, NTSGridColumn).Name & "|" & CType(sender, NTSGridColumn).Caption)
                CType(sender, NTSGridColumn).IS_strCaptionOld = CType(sender, NTSGridColumn).Caption
            End If
        End If
    End Sub
    ''' <summary>
    ''' With e = Nothing, resends the whole tree. Otherwise e.Clicks picks the message: 1 sends the
    ''' node text, 2 its images, -1 a delete, and 0 re-adds the node with its subtree.
    ''' </summary>
    Sub IS_NTSUIcontrol_NTSTreeView_NodeChanged(sender As Object, e As Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim nImg As Integer
        Dim nImgSel As Integer
        Dim ctlTree As NTSTreeView
        Dim strPrefix As String
        Dim nRow As Integer

        If oMenu Is Nothing Then
            Exit Sub
        End If
        If oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        End If
        If bLayoutSendToClient = False Then
            Exit Sub
        End If
        If sender Is Nothing Then Exit Sub
        ' Besides the shared guards, nothing is sent for a missing sender or while the form is
        ' closing.
        If bInFormClosing = True Then Exit Sub

        ctlTree = CType(sender, NTSTreeView)
        strPrefix = IS_GetCtrlNamePrefix(ctlTree) & ctlTree.Name
        nImg = 0
        nImgSel = 0
        ' A RESET is sent first, then one NODEADDED per entry of ctlTree.Nodes; each entry's
        ' descendants go through DrawNode_GetNodes.
        If e Is Nothing Then
            'operations with methods called by client
            Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|RESET")
            'build treeview in the form
            For nRow = 0 To ctlTree.Nodes.Count - 1
                nImg = ctlTree.Nodes(nRow).ImageIndex
                nImgSel = ctlTree.Nodes(nRow).SelectedImageIndex
                ' A non-empty image key overrides the numeric index. ImageList IndexOfKey gives -1
                ' for a key not in the list.
                If ctlTree.Nodes(nRow).ImageKey <> "" Then
                    nImg = ctlTree.ImageList.Images.IndexOfKey(ctlTree.Nodes(nRow).ImageKey)
                End If
                If ctlTree.Nodes(nRow).SelectedImageKey <> "" Then
                    nImgSel = ctlTree.ImageList.Images.IndexOfKey(ctlTree.Nodes(nRow).SelectedImageKey)
                End If
                If ctlTree.Nodes(nRow).Parent Is Nothing Then
                    ' Root format: "NODEADDED?^<index>??<name>?<text>?<img>?<imgSel>", where "^"
                    ' plus the position fills the parent field. Child format:
                    ' "NODEADDED?<parent>?<name>?<text>?<img>?<imgSel>".
                    Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|NODEADDED?" & "^" & nRow.ToString & "??" & CType(ctlTree.Nodes(nRow).TreeView, NTSTreeView).IS_GetNodeName(ctlTree.Nodes(nRow)) & "?" & ctlTree.IS_GetNodeText(ctlTree.Nodes(nRow)) & "?" & nImg.ToString & "?" & nImgSel.ToString)
                Else
                    Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|NODEADDED?" & CType(ctlTree.Nodes(nRow).TreeView, NTSTreeView).IS_GetNodeName(ctlTree.Nodes(nRow).Parent) & "?" & CType(ctlTree.Nodes(nRow).TreeView, NTSTreeView).IS_GetNodeName(ctlTree.Nodes(nRow)) & "?" & ctlTree.IS_GetNodeText(ctlTree.Nodes(nRow)) & "?" & nImg.ToString & "?" & nImgSel.ToString)
                End If
                ' IS_SuspendEvent stays True only while this node's descendants are sent.
                ctlTree.IS_SuspendEvent = True
                Call IS_NTSUIcontrol_NTSTreeView_DrawNode_GetNodes(IS_GetCtrlNamePrefix(ctlTree), ctlTree.Nodes.Item(nRow))
                ctlTree.IS_SuspendEvent = False
            Next
            'oNodeRootTmp is used in order to detect changes and refresh the treeview in the client
            ' The snapshot is taken after sending, so it holds clones of the roots as the client
            ' now has them.
            ctlTree.IS_AggiornaNodiTmp()
        Else
            If e.Clicks = 1 Then
                Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|NODETEXT?" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeName(e.Node) & "?" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeText(e.Node))
            End If
            ' A double click sends "NODEIMAGE?<name>?<img>_<imgSel>", with the two indexes joined
            ' by an underscore.
            If e.Clicks = 2 Then
                nImg = e.Node.ImageIndex
                nImgSel = e.Node.SelectedImageIndex
                If e.Node.ImageKey <> "" Then
                    nImg = CType(e.Node.TreeView, NTSTreeView).ImageList.Images.IndexOfKey(e.Node.ImageKey)
                End If
                If e.Node.SelectedImageKey <> "" Then
                    nImgSel = CType(e.Node.TreeView, NTSTreeView).ImageList.Images.IndexOfKey(e.Node.SelectedImageKey)
                End If
                Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|NODEIMAGE?" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeName(e.Node) & "?" & nImg.ToString & "_" & nImgSel.ToString)
                'se aggiungo o elimino un nodo ridisegno l'albero lato client
            End If
            'This code must be outer the block delete
            If e.Clicks = -1 Then
                ' The name is taken through ctlTree rather than e.Node.TreeView, which WinForms
                ' returns as Nothing for a node that is not in a tree. The delete is followed by
                ' AfterSelect with Nothing, as the add case is.
                Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|NODEDELETE?" & ctlTree.IS_GetNodeName(e.Node))
                Call IS_NTSUIcontrol_NTSTreeView_AfterSelect(ctlTree, Nothing)
            End If
            If e.Clicks = 0 Then
                nImg = e.Node.ImageIndex
                nImgSel = e.Node.SelectedImageIndex
                If e.Node.ImageKey <> "" Then
                    nImg = CType(e.Node.TreeView, NTSTreeView).ImageList.Images.IndexOfKey(e.Node.ImageKey)
                End If
                If e.Node.SelectedImageKey <> "" Then
                    nImgSel = CType(e.Node.TreeView, NTSTreeView).ImageList.Images.IndexOfKey(e.Node.SelectedImageKey)
                End If
                If e.Node.Parent Is Nothing Then
                    ' For a root node, e.Node.Index gives its position after "^", matching the
                    ' full rebuild format.
                    Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|NODEADDED?" & "^" & e.Node.Index.ToString & "??" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeName(e.Node) & "?" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeText(e.Node) & "?" & nImg.ToString & "?" & nImgSel.ToString)
                Else
                    Call IS_ChildRespondSBAppend(Me, strPrefix & "|" & "TREEDATA|NODEADDED?" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeName(e.Node.Parent) & "?" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeName(e.Node) & "?" & CType(e.Node.TreeView, NTSTreeView).IS_GetNodeText(e.Node) & "?" & nImg.ToString & "?" & nImgSel.ToString)
                End If
                'riaggiungo il nodo attivo al treeview nel client
                Call IS_NTSUIcontrol_NTSTreeView_DrawNode_GetNodes(IS_GetCtrlNamePrefix(ctlTree), e.Node)
                Call IS_NTSUIcontrol_NTSTreeView_AfterSelect(ctlTree, Nothing)
            End If
        End If
    End Sub
End Class
