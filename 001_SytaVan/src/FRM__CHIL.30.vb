' Reports tree view, smart art and autocomplete state back to a client as delimited text messages,
' each queued through IS_ChildRespondSBAppend with a control-name prefix and a verb such as
' TREEDATA, TREECURRNODE, SMARTARTMENU or ACOMP. Tree nodes are walked recursively, so a parent's
' NODEADDED record always comes before its children's. The tree event handlers share one set of
' guards on oMenu, oBusnet_IS and the form's load, layout, grid-new-row and closing flags.
' Autocomplete works out a zoom command from the control, loads the matching rows, filters and
' serializes them as XML with schema, and escapes delimiter characters before sending.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.IO.Compression
imports System.Windows.Forms
Imports System.Data

Imports Microsoft.VisualBasic

Imports DevExpress.XtraCharts

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraNavBar.ViewInfo
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports DevExpress.Utils

Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks

Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.CLED_CHIL
Imports SytaVan.CLED_GRID

Imports SytaVan.CLE__CLDP


Partial Public Class FRM__CHIL

    Inherits DevExpress.XtraEditors.XtraForm

    '-----------------------------------

    '--------------------------------

    '----------------------------------------------------------------------
    Public Function IS_NTSUIcontrol_NTSTreeView_DrawNode_GetNodes(ByVal strPrefixName As String, ByRef oNodeStart As System.Windows.Forms.TreeNode) As String
        ' The result stays empty. Node records go out through IS_ChildRespondSBAppend, so callers
        ' get nothing from the return value.
        Dim strResult As String = ""

        Dim nImgIndex As Integer
        Dim nSelImgIndex As Integer
        Dim nNt As Integer

        Dim strImagePath As String = ""
        nImgIndex = 0
        nSelImgIndex = 0
        ' Children are visited in index order, and the recursion below makes the walk depth-first
        ' preorder. Each parent record is sent before its children, so the receiver can attach a
        ' child by its parent's name.
        For nNt = 0 To oNodeStart.Nodes.Count - 1
            ' Numeric indexes are the default. When a key is set, it is resolved through the
            ' tree's ImageList instead, and IndexOfKey gives -1 for a key that is not there.
            nImgIndex = oNodeStart.Nodes(nNt).ImageIndex
            nSelImgIndex = oNodeStart.Nodes(nNt).SelectedImageIndex
            If oNodeStart.Nodes(nNt).ImageKey <> "" Then nImgIndex = CType(oNodeStart.Nodes(nNt).TreeView, SytaVan.NTSTreeView).ImageList.Images.IndexOfKey(oNodeStart.Nodes(nNt).ImageKey)
            If oNodeStart.Nodes(nNt).SelectedImageKey <> "" Then nSelImgIndex = CType(oNodeStart.Nodes(nNt).TreeView, SytaVan.NTSTreeView).ImageList.Images.IndexOfKey(oNodeStart.Nodes(nNt).SelectedImageKey)

            ' A root node has no parent name, so its position goes in that field with a caret. For
            ' example, the third root node sends "NODEADDED?^2??name?text?img?selimg", where an
            ' empty field follows the position.
            If oNodeStart.Nodes(nNt).Parent Is Nothing Then
                IS_ChildRespondSBAppend(Me, strPrefixName & oNodeStart.TreeView.Name & "|TREEDATA|NODEADDED?" & "^" & CStr(nNt) & "??" & CType(oNodeStart.Nodes(nNt).TreeView, SytaVan.NTSTreeView).IS_GetNodeName(oNodeStart.Nodes(nNt)) & "?" & CType(oNodeStart.Nodes(nNt).TreeView, SytaVan.NTSTreeView).IS_GetNodeText(oNodeStart.Nodes(nNt)) & "?" & nImgIndex.ToString & "?" & nSelImgIndex.ToString)
            Else
                IS_ChildRespondSBAppend(Me, strPrefixName & oNodeStart.TreeView.Name & "|TREEDATA|NODEADDED?" & CType(oNodeStart.Nodes(nNt).TreeView, SytaVan.NTSTreeView).IS_GetNodeName(oNodeStart.Nodes(nNt).Parent) & "?" & CType(oNodeStart.Nodes(nNt).TreeView, SytaVan.NTSTreeView).IS_GetNodeName(oNodeStart.Nodes(nNt)) & "?" & CType(oNodeStart.Nodes(nNt).TreeView, SytaVan.NTSTreeView).IS_GetNodeText(oNodeStart.Nodes(nNt)) & "?" & nImgIndex.ToString & "?" & nSelImgIndex.ToString)
            End If


            ' Recursion happens only for nodes that have children, and the returned string is
            ' ignored.
            If oNodeStart.Nodes(nNt).Nodes.Count > 0 Then
                IS_NTSUIcontrol_NTSTreeView_DrawNode_GetNodes(strPrefixName, oNodeStart.Nodes(nNt))
            End If
        Next nNt

        Return strResult
    End Function
    Private Sub IS_NTSUIcontrol_NTSTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' These same guards open the expand and collapse handlers, so no message is sent before
        ' the menu and its business object exist.
        If oMenu Is Nothing Then
            Exit Sub
        ElseIf oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        ' Messages are held back during form load and closing, while a grid row is being added,
        ' and until the layout has been sent to the client.
        If bInFormLoad Then
            Exit Sub
        ElseIf Not bLayoutSendToClient Then
            Exit Sub
        ElseIf oMenu.oBusnet_IS.bInGridNewRow Then
            Exit Sub
        ElseIf Me.bInFormClosing Then
            Exit Sub
        End If

        ' With no selection, an empty TREECURRNODE is sent, but only if a last focused node name
        ' is recorded. This lets the client clear its current node.
        If CType(sender, SytaVan.NTSTreeView).SelectedNode Is Nothing Then
            If CType(sender, SytaVan.NTSTreeView).IS_strLastNodeFocus <> "" Then
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, SytaVan.NTSTreeView).Name & "|TREECURRNODE|")
            End If
        Else
            ' A message is sent only when the selected node's name differs from
            ' IS_strLastNodeFocus, which avoids repeating the same selection. This handler does
            ' not update that field itself.
            If CType(sender, SytaVan.NTSTreeView).IS_strLastNodeFocus <> CType(sender, SytaVan.NTSTreeView).IS_GetNodeName(CType(sender, SytaVan.NTSTreeView).SelectedNode) Then
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, SytaVan.NTSTreeView).Name & "|TREECURRNODE|" & CType(sender, SytaVan.NTSTreeView).IS_GetNodeName(CType(sender, SytaVan.NTSTreeView).SelectedNode))
            End If
        End If
    End Sub
    Private Sub IS_NTSUIcontrol_NTSTreeView_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If oMenu Is Nothing Then
            Exit Sub
        ElseIf oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        ElseIf Not bLayoutSendToClient Then
            Exit Sub
        ElseIf oMenu.oBusnet_IS.bInGridNewRow Then
            Exit Sub
        ElseIf Me.bInFormClosing Then
            Exit Sub
        End If

        ' The node name is read through the tree that owns e.Node.
        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, SytaVan.NTSTreeView).Name & "|TREENODEEXPAND|" & CType(e.Node.TreeView, SytaVan.NTSTreeView).IS_GetNodeName(e.Node))
    End Sub
    Public Sub IS_NTSUIcontrol_NTSTreeView_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If oMenu Is Nothing Then
            Exit Sub
        ElseIf oMenu.oBusnet_IS Is Nothing Then
            Exit Sub
        End If
        If bInFormLoad Then
            Exit Sub
        ElseIf Not bLayoutSendToClient Then
            Exit Sub
        ElseIf oMenu.oBusnet_IS.bInGridNewRow Then
            Exit Sub
        ElseIf Me.bInFormClosing Then
            Exit Sub
        End If

        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, SytaVan.NTSTreeView).Name & "|TREENODECOLLAPSE|" & CType(e.Node.TreeView, SytaVan.NTSTreeView).IS_GetNodeName(e.Node))
    End Sub
    Public Sub IS_GetSmartArtImages()
        ' Only the direct children of frmPopup are scanned. A control counts when its type name
        ' contains "Label" and it has an image. Its image is then pushed by calling
        ' IS_NTSUIcontrol_ImageChanged with no event arguments.
        For Each oCtrl As Control In frmPopup.Controls
            If oCtrl.GetType.ToString.Contains("Label") Then
                If Not CType(oCtrl, System.Windows.Forms.Label).Image Is Nothing Then IS_NTSUIcontrol_ImageChanged(oCtrl, Nothing)
            End If
        Next
    End Sub
    Public Sub IS_GetSmartArtMenus()
        Dim strSmartArtMenus As String = ""

        For Each row As DataRow In dttSmartArt.Rows
            ' Each row becomes Type£Name£Program£Param followed by a caret. For example, two rows
            ' give "a£b£c£d^e£f£g£h^", and an empty table sends an empty payload.
            strSmartArtMenus = strSmartArtMenus & row("Type").ToString & "£" & row("Name").ToString & "£" & row("Program").ToString & "£" & row("Param").ToString & "^"
        Next

        IS_ChildRespondSBAppend(Me, Me.Name & "|SMARTARTMENU|" & strSmartArtMenus)
    End Sub

    Public Sub IS_ShowAutocomplete(ByRef oCtrl As Control, ByVal strValue As String)
        Dim strZoom As String = ""
        Dim nPos As Integer

        Dim strKey As String
        Dim strZoomProgCommand As String = ""

        Dim bAllRecents As Boolean = False
        Dim dtrRow As DataRow

        Dim dstDati As New DataSet

        Dim strXmlDataSchema As String

        ' A text box always uses the zoom name "." and its own NTSProgZoom. edEsegui in pnEsegui
        ' and edEseguiProg in pnBusMenuTop fall back to MENUPOP when that command is blank.
        If oCtrl.GetType.ToString.Contains("NTSTextBox") Then
            '-------------------------------------------------------------------------------------------------------------------
            strZoom = "."
            strZoomProgCommand = CType(oCtrl, SytaVan.NTSTextBox).NTSProgZoom
            If strZoomProgCommand = "" And CType(oCtrl, SytaVan.NTSTextBox).Name = "edEsegui" And CType(oCtrl, SytaVan.NTSTextBox).Parent.Name = "pnEsegui" Then strZoomProgCommand = "MENUPOP"
            If strZoomProgCommand = "" And CType(oCtrl, SytaVan.NTSTextBox).Name = "edEseguiProg" And CType(oCtrl, SytaVan.NTSTextBox).Parent.Name = "pnBusMenuTop" Then strZoomProgCommand = "MENUPOP"
            '-------------------------------------------------------------------------------------------------------------------
        Else
            ' For a grid, strValue arrives as "column.text" and is split at the first dot. For
            ' example, "x£col.abc" gives the zoom "x£col" and the value "abc", and the zoom then
            ' becomes "col". A value with no dot makes Substring receive -1 and throw.
            strZoom = strValue.Substring(0, strValue.IndexOf("."c))
            strValue = strValue.Substring(strZoom.Length + 1)

            If strZoom.Contains("£") Then
                strZoom = strZoom.Substring(strZoom.IndexOf("£"c) + 1)
            End If
            ' The command comes from the grid column of that name in the default view.
            strZoomProgCommand = CType(CType(CType(oCtrl, SytaVan.NTSGrid).DefaultView, SytaVan.NTSGridView).Columns(strZoom), SytaVan.NTSGridColumn).NTSProgZoom
        End If

        ' When AutocompleteCheck rejects the command, nothing is sent.
        If Not AutocompleteCheck(strZoomProgCommand) Then
            Exit Sub
        End If

        ' Every "ZOOM" is removed, so "ZOOMANAGCA" becomes "ANAGCA". A command that is blank after
        ' removal means the column has no zoom.
        strZoomProgCommand = strZoomProgCommand.Replace("ZOOM", "")

        If strZoomProgCommand.Trim = "" Then
            Exit Sub
            'Zoom non attivo sulla colonna
        End If

        ' "*RECENTS*" asks for stored recent values instead of a search. Nothing is sent when the
        ' recent style is "N" or no state is stored.
        If strValue = "*RECENTS*" Then
            '--------------------------------------------------------------------
            If oMenu.oApp.StyleAutocompleteRecent <> "N" Then
                Dim strRecentState As String = ""
                Dim strKeyFields As String = ""
                ' The key joins database, company, user, file, form, control and zoom names with
                ' "|". The trailing key-fields part is empty here.
                strKey = CType(oMenu.oApp.Db, CLA__DBAS).Nome + "|" + DittaCorrente + "|" + oMenu.oApp.User.Nome + "|" + strNomeFile + "|" + Me.Name + "|" + oCtrl.Name + "|" + strZoom + "|" + strKeyFields

                oMenu.ControlRecentsGet(strKey, strRecentState)
                If strRecentState = "" Then
                    Exit Sub
                Else
                    strValue = "RECENT:" + strRecentState
                End If
            Else
                Exit Sub
            End If
            '--------------------------------------------------------------------
        Else
            ' For LEADS, all recents are requested when the user is a CRM user of the current
            ' company. ANAGCA2 is looked up as ANAGCA.
            If strZoomProgCommand = "LEADS" Then
                bAllRecents = oMenu.IsCrmUser(DittaCorrente)
            End If

            If strZoomProgCommand = "ANAGCA2" Then strZoomProgCommand = "ANAGCA"
        End If

        NTSGetDataAutocompletamento(strZoomProgCommand, strValue, bAllRecents, dstDati)
        ' Rows whose tb_desc starts with the configured prefix are deleted, comparing
        ' case-insensitively in the current culture. AcceptChanges then commits the deletions
        ' before serialization.
        If Not oApp.oGvar.strZoomScartaDescrPrefix = "" Then
            For Each dtrRow In dstDati.Tables(0).Rows
                If NTSCStr(dtrRow.Item("tb_desc")).StartsWith(oApp.oGvar.strZoomScartaDescrPrefix, StringComparison.CurrentCultureIgnoreCase) Then
                    dtrRow.Delete()
                End If
            Next
            dstDati.AcceptChanges()
        End If

        ' The xx_where column is removed so it is not part of the XML sent.
        If Not dstDati Is Nothing AndAlso dstDati.Tables.Count > 0 AndAlso dstDati.Tables(0).Columns.Contains("xx_where") Then
            dstDati.Tables(0).Columns.Remove("xx_where")
        End If

        ' Tables(0) must exist here, and nothing is sent when it has no rows.
        If Not dstDati Is Nothing AndAlso dstDati.Tables(0).Rows.Count > 0 Then
            Dim oMemStream As New System.IO.MemoryStream
            ' The schema is written with the data so the receiver can rebuild the typed table.
            dstDati.WriteXml(oMemStream, XmlWriteMode.WriteSchema)
            '-----------------------------------------------------------
            strXmlDataSchema = System.Text.UTF8Encoding.UTF8.GetString(oMemStream.GetBuffer, 0, oMemStream.Length)
            ' The message uses "|" as its field separator, so null, "|" and "§" are replaced with
            ' *NTS0*, *NTS1* and *NTS2* markers.
            strXmlDataSchema = strXmlDataSchema.Replace(vbNullChar, "*NTS0*").Replace("|", "*NTS1*").Replace("§", "*NTS2*")
            '-----------------------------------------------------------
            Dim strAlternative As New System.Text.StringBuilder
            For nPos = 0 To strXmlDataSchema.Length - 1
                ' Convert.ToChar on each Char yields the same character, and the escaping is then
                ' applied again to the copy.
                strAlternative.Append(System.Convert.ToChar(strXmlDataSchema.Chars(nPos)))
            Next
            strXmlDataSchema = strAlternative.ToString
            strXmlDataSchema = strXmlDataSchema.Replace(vbNullChar, "*NTS0*").Replace("|", "*NTS1*").Replace("§", "*NTS2*")

            '-----------------------------------------------------------
            oMemStream.Close()
            oMemStream.Dispose()
            oMemStream = Nothing
            ' The message is prefix+name|ACOMP|nAutocompleteArticoSuCod|xml. The escaped XML keeps
            ' the number in its own field.
            IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(oCtrl) & oCtrl.Name & "|ACOMP|" & CType(oApp.oGvar.nAutocompleteArticoSuCod, String) & "|" & strXmlDataSchema)
        End If
    End Sub

    '<---------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'BEGIN Subs ereditate che vanno personalizzate per il client
    '<---------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Public Function IS_MSGBOX_P(ByVal strMsg As String, ByVal nTipo As Integer) As String
        'MsgBox
        Return IS_MSGBOX_P(strMsg, nTipo, "", "S", False)
    End Function


    '<---------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'END Subs ereditate che vanno personalizzate per il client
    '<---------------------------------------------------------------------------------------------------------------------------------------------------------------------------

End Class
