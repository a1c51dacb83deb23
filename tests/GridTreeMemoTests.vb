' SBS_MENU.ProcessMessage on a child program with a grid, a tree and a memo box, in the session SbsMenuTests builds (behind the licence check).

Partial Public Class SbsMenuTests
    ' The client's answers to the memo form the program opens; with none left it ends the modal loop, as a lost client does
    Private ReadOnly qRisposteMemo As New Queue(Of String)

    Private Sub ClienteMemo(ByRef strRequest As String, ByRef strRespond As String)
        strRespond = If(qRisposteMemo.Count > 0, qRisposteMemo.Dequeue, "***CHIUDI***")
    End Sub

    Private Function ApriAlbero() As FRMSBSALB
        Assert.StartsWith("CTRL:FORM;PARENT:;NAME:FRMSBSALB|", Richiesta("UI:BNSBSTST.FRMSBSALB"))
        Return CType(oBus.GetCurrentForm, FRMSBSALB)
    End Function

    <Fact>
    Public Sub TestoDelMemo()
        Dim frm As FRMSBSALB = ApriAlbero()
        ' the text typed in memo boxes that the server has not focused
        Richiesta("FRMSBSALB.1.edNote.Leave.Riga uno")
        Assert.Equal("Riga uno", frm.edNote.Text)
        Richiesta("FRMSBSALB.1.edTesto.Leave.Riga due")
        Assert.Equal("Riga due", frm.edTesto.Text)
        Richiesta("FRMSBSALB.1.edNote.Click.")
        Assert.Equal(1, frm.nClickNote)
        ' the memo form the program opens: the client types in it and closes it with OK
        AddHandler oBus.SentToSockClient, AddressOf ClienteMemo
        qRisposteMemo.Enqueue("FRM__MEMO.1.edMemo.Leave.Testo lungo")
        qRisposteMemo.Enqueue("FRM__MEMO.1.cmdOk.Click.")
        Richiesta("FRMSBSALB.1.cmdMemo.Click.")
        Assert.Contains("§FRM__MEMO.1|FRM__MEMO|UIMODAL|CTRL:FORM;PARENT:;NAME:FRM__MEMO|", lstPush(0))
        Assert.Contains("|FRM__MEMO|FORM|CLOSE|", lstPush(lstPush.Count - 1))
        Assert.Equal("Testo lungo", frm.strMemo)
    End Sub

    <Fact>
    Public Sub SelezioneEClickSuiNodi()
        Dim frm As FRMSBSALB = ApriAlbero()
        ' a select by the program before any request on the tree: its AfterSelect runs, the client is told
        Assert.Contains("§FRMSBSALB.1|trAlbero|TREECURRNODE|A1?", Richiesta("FRMSBSALB.1.cmdSeleziona.Click."))
        Assert.Equal("A1", frm.strNodoSel)
        ' a select before any Enter on the tree: the program's AfterSelect runs, the client is told
        Assert.Contains("§FRMSBSALB.1|trAlbero|TREECURRNODE|B1?A1ç", Richiesta("FRMSBSALB.1.trAlbero.TreeViewAfterSelect.B1?A1ç"))
        Assert.Equal("B1", frm.strNodoSel)
        ' a click names the node ("key?parentç", a root may leave out its empty parent part) and then the button
        Richiesta("FRMSBSALB.1.trAlbero.TreeViewNodeMouseClick.A1?Middle")
        Assert.Equal("A1 Middle", frm.strNodoClick)
        Richiesta("FRMSBSALB.1.trAlbero.TreeViewNodeMouseClick.B1?A1ç?Right")
        Assert.Equal("B1 Right", frm.strNodoClick)
    End Sub

    <Fact>
    Public Sub NodiDelProgramma()
        ApriAlbero()
        Assert.Equal("§FRMSBSALB.1|trAlbero|TREEDATA|RESET§FRMSBSALB.1|trAlbero|TREEDATA|NODEADDED?^0??A1??Radice?-1?-1§FRMSBSALB.1|trAlbero|TREEDATA|NODEADDED?A1??B1?A1ç?Figlio?-1?-1", Richiesta("FRMSBSALB.1.trAlbero.GetTreeViewNode."))
        ' a node the program adds reaches the client with the reply
        Assert.Contains("§FRMSBSALB.1|trAlbero|TREEDATA|NODEADDED?A1??B2?A1ç?Nuovo?-1?-1", Richiesta("FRMSBSALB.1.cmdNodo.Click."))
        ' and so does a node it removes under a collapsed node
        Assert.Contains("§FRMSBSALB.1|trAlbero|TREEDATA|NODEDELETE?B1?A1ç", Richiesta("FRMSBSALB.1.cmdTogli.Click."))
        ' a leaf does not stay expanded on the client
        Assert.Contains("§FRMSBSALB.1|trAlbero|TREENODECOLLAPSE|B2?A1ç", Richiesta("FRMSBSALB.1.trAlbero.CTRL_TreeView_AfterExpand.B2?A1ç"))
    End Sub

    <Fact>
    Public Sub DatiEModificaDellaGriglia()
        Dim frm As FRMSBSALB = ApriAlbero()
        Assert.Equal("§FRMSBSALB.1|grRighe|DATA|RESET§FRMSBSALB.1|grRighe|DATA|ROWADDED:0|xx_codice:R1|xx_descr:Prima§FRMSBSALB.1|grRighe|DATA|ROWADDED:1|xx_codice:R2|xx_descr:Seconda§FRMSBSALB.1|grRighe|CURRENTCELL|0:xx_codice", Richiesta("FRMSBSALB.1.grRighe.GetGridData."))
        Richiesta("FRMSBSALB.1.grRighe.Enter.")
        Assert.Contains("§FRMSBSALB.1|grRighe|DATA|ROWCHANGED:1|xx_descr:Nuova", Richiesta("FRMSBSALB.1.grRighe.CellValueChanged.1.xx_descr.Nuova"))
        Assert.Equal("Nuova", frm.dttRighe.Rows(1)!xx_descr)
    End Sub

    <Fact>
    Public Sub NuovaRigaEValoreDiUnaColonnaNonFocalizzata()
        Dim frm As FRMSBSALB = ApriAlbero()
        Richiesta("FRMSBSALB.1.grRighe.GetGridData.")
        ' a check column the focus is not on: the value converts by the column the message names
        frm.dttRighe.Columns.Add("xx_flag", GetType(String))
        Dim xx_flag As New NTSGridColumn With {.Name = "xx_flag", .Visible = True}
        frm.grvRighe.Columns.Add(xx_flag)
        xx_flag.NTSSetParamCHK(frm.oMenu, "Flag", "1", "0")
        Richiesta("FRMSBSALB.1.grRighe.CellValueChanged.1.xx_flag.S")
        Assert.Equal("1", frm.dttRighe.Rows(1)!xx_flag)
        ' under a sort, with R1 deleted: the new row alone is Added, and it has the focus
        CType(frm.grRighe.DataSource, BindingSource).Sort = "xx_codice"
        frm.dttRighe.AcceptChanges()
        frm.dttRighe.Rows(0).Delete()
        Richiesta("FRMSBSALB.1.grRighe.GridNewRow.")
        Assert.Equal({DataRowState.Deleted, DataRowState.Unchanged, DataRowState.Added}, frm.dttRighe.Rows.Cast(Of DataRow).Select(Function(r) r.RowState).ToArray)
        Assert.Equal(0, frm.grvRighe.FocusedRowHandle)
    End Sub

    <Fact>
    Public Sub OrdineDelleColonneDellUtente()
        ' the user's column order, with no other column rule, is applied at the open
        For Each strCol As String In {"'xx_descr', '0'", "'xx_codice', '1'"}
            f.Cld.Execute("INSERT INTO uiconf (ui_child, ui_form, ui_opnome, ui_ctrltype, ui_ctrlname, ui_nomprop, ui_gridcol, ui_valprop) VALUES ('SBS.Tests', 'FRMSBSALB', " & CLN__STD.CStrSQL(f.App.User.Nome) & ", 'SytaVan.NTSGridView', 'grvRighe', 'F2ZORDER', " & strCol & ")", CLE__APP.DBTIPO.DBPRC)
        Next
        Try
            Dim frm As FRMSBSALB = ApriAlbero()
            Assert.Equal(0, frm.xx_descr.VisibleIndex)
            ' the user then moves the code back in front: the column before the description is the code
            frm.xx_codice.VisibleIndex = 0
            frm.grvRighe.FocusedColumn = frm.xx_descr
            frm.grvRighe.NTSMovePreviousColunn()
            Assert.Same(frm.xx_codice, frm.grvRighe.FocusedColumn)
            ' with a hidden column, the one after the last shown is the first shown
            frm.grvRighe.Columns.Add(New NTSGridColumn With {.Name = "xx_nascosta", .Visible = False})
            frm.grvRighe.FocusedColumn = frm.xx_descr
            frm.grvRighe.NTSMoveNextColunn()
            Assert.Same(frm.xx_codice, frm.grvRighe.FocusedColumn)
        Finally
            f.Cld.Execute("DELETE FROM uiconf", CLE__APP.DBTIPO.DBPRC)
        End Try
    End Sub

    <Fact>
    Public Sub ComboDellaColonnaImpostatoDiNuovo()
        Dim frm As FRMSBSALB = ApriAlbero()
        Dim dtt As New DataTable
        dtt.Columns.Add("cod") : dtt.Columns.Add("val")
        dtt.Rows.Add("A", "Alfa") : dtt.Rows.Add("B", "Beta")
        ' the setup again with the same list, as to refresh it: the list keeps its items
        Dim xx_tipo As New NTSGridColumn With {.Name = "xx_tipo", .Visible = True}
        frm.grvRighe.Columns.Add(xx_tipo)
        xx_tipo.NTSSetParamCMB(frm.oMenu, "Tipo", dtt, "val", "cod")
        xx_tipo.NTSSetParamCMB(frm.oMenu, "Tipo", dtt, "val", "cod")
        Assert.Same(dtt, xx_tipo.NTSRepositoryComboBox.DataSource)
        Assert.Equal(2, dtt.Rows.Count)
        ' and so does a list given through a BindingSource
        Dim bsTipo As New BindingSource With {.DataSource = dtt}
        Dim xx_stato As New NTSGridColumn With {.Name = "xx_stato", .Visible = True}
        frm.grvRighe.Columns.Add(xx_stato)
        xx_stato.NTSSetParamCMB(frm.oMenu, "Stato", bsTipo, "val", "cod")
        xx_stato.NTSSetParamCMB(frm.oMenu, "Stato", bsTipo, "val", "cod")
        Assert.Same(bsTipo, xx_stato.NTSRepositoryComboBox.DataSource)
        Assert.Equal(2, dtt.Rows.Count)
    End Sub

    <Fact>
    Public Sub ImpostazioniDellaGrigliaAOgniChiusura()
        ' each close replaces the grid's settings the last one saved; a sort the client sends before a close comes back at each later open
        For n As Integer = 1 To 2
            ApriAlbero()
            If n = 1 Then Richiesta("FRMSBSALB.1.grRighe.GridColumnSort.xx_descr-DESC:xx_codice-ASC:")
            Assert.Contains("|FRMSBSALB|FORM|CLOSE|", Richiesta("FRMSBSALB." & n & ".cmdChiudi.Click."))
        Next
        Try
            Assert.Equal(1, CInt(f.Cld.OpenRecordset("SELECT count(*) FROM uiconf WHERE ui_nomprop = 'F2HEIGHT'", CLE__APP.DBTIPO.DBPRC).Rows(0)(0)))
            Assert.Equal(2, CInt(f.Cld.OpenRecordset("SELECT count(*) FROM uiconf WHERE ui_nomprop = 'F2SORT'", CLE__APP.DBTIPO.DBPRC).Rows(0)(0)))
            Dim strLayout As String = Richiesta("UI:BNSBSTST.FRMSBSALB")
            Assert.Matches("xx_descr;[^\r\n]*;SORT:0-2\r", strLayout)
            Assert.Matches("xx_codice;[^\r\n]*;SORT:0-1\r", strLayout)
        Finally
            f.Cld.Execute("DELETE FROM uiconf", CLE__APP.DBTIPO.DBPRC)
        End Try
    End Sub

    <Fact>
    Public Sub OrdinamentoFiltroEListaDellaGriglia()
        Dim frm As FRMSBSALB = ApriAlbero()
        Dim grv As NTSGridView = frm.grvRighe
        ' outside the server (there the grid never enables its own sort and filter), answers and messages without a client
        ImpostaBis(False)
        f.App.Batch = True
        f.Cld.Execute("INSERT INTO artico (ar_codart, ar_descr) VALUES ('R1', 'Prima'), ('R2', 'Seconda')", CLE__APP.DBTIPO.DBAZI)
        Try
            ' sort/filter without totals: no footer with the totals
            grv.AbilidaDisabilitaSortFilter(False)
            Assert.True(grv.NTSGetColumnFilterStatus)
            Assert.False(grv.OptionsView.ShowFooter)
            ' the sort as query text
            frm.xx_codice.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            Assert.Equal("xx_codice ASC", grv.NTSGetSortQuery.Trim)
            ' by two columns, the clauses of an ORDER BY
            frm.xx_descr.SortOrder = DevExpress.Data.ColumnSortOrder.Descending
            Assert.Equal("xx_codice ASC , xx_descr DESC", grv.NTSGetSortQuery.Trim)
            frm.xx_descr.SortOrder = DevExpress.Data.ColumnSortOrder.None
            ' the selection list holds the items the filtered grid shows
            CType(frm.grRighe.DataSource, BindingSource).Filter = "xx_codice = 'R2'"
            grv.FocusedRowHandle = 0
            grv.FocusedColumn = frm.xx_codice
            Assert.True(grv.GeneraListaSelez())
            Assert.Equal("R2", String.Join(" ", f.Cld.OpenRecordset("SELECT lsa_codart FROM listsar", CLE__APP.DBTIPO.DBAZI).Rows.Cast(Of DataRow).Select(Function(r) r(0))))
        Finally
            f.App.Batch = False
            ImpostaBis(True)
            f.Cld.Execute("DELETE FROM artico WHERE ar_codart IN ('R1', 'R2')", CLE__APP.DBTIPO.DBAZI)
            f.Cld.Execute("DELETE FROM tablsar", CLE__APP.DBTIPO.DBAZI)
            f.Cld.Execute("DELETE FROM listsar", CLE__APP.DBTIPO.DBAZI)
        End Try
    End Sub

    <Fact>
    Public Sub ValoreVietatoNellaGriglia()
        ' a rule that forbids "Nuova" in the description column: a row changed to that very value does not pass
        f.Cld.Execute("INSERT INTO uiconf (ui_child, ui_form, ui_ctrltype, ui_ctrlname, ui_gridcol, ui_comboitem, ui_nomprop, ui_valprop, ui_script) VALUES ('SBS.Tests', 'FRMSBSALB', 'SytaVan.NTSGridView', 'grvRighe', 'xx_descr', ' ', 'OUTNOTEQUAL', 'Nuova', '')", CLE__APP.DBTIPO.DBPRC)
        Try
            Dim frm As FRMSBSALB = ApriAlbero()
            frm.dttRighe.Rows(1)!xx_descr = "Nuova"
            Assert.False(frm.GctlControllaOutNotEqual("grvRighe"))
            Assert.Contains("Nella colonna 'Descrizione' il valore deve essere diverso", String.Join("", lstPush))
        Finally
            f.Cld.Execute("DELETE FROM uiconf", CLE__APP.DBTIPO.DBPRC)
        End Try
    End Sub

    <Fact>
    Public Sub ElementiScelti()
        ' the items selected in a bound list box are marked in the layout
        Assert.Contains("LIITEM:Uno|" & vbCrLf & "LIITEM:Dueç|" & vbCrLf & "LIITEM:Tre|", Controllo(Richiesta("UI:BNSBSTST.FRMSBSALB"), "liScelte"))
    End Sub

    <Fact>
    Public Sub FattoreDelComboEBottoneDellaData()
        Dim frm As FRMSBSALB = ApriAlbero()
        ' entering a combo box with no items leaves the interface factor as it was
        CLN__STD.dMoltiplicatoreInterfaccia = 1.25D
        Try
            Dim cb As New NTSComboBox
            cb.NTSComboBox_Enter(cb, EventArgs.Empty)
            Assert.Equal(1.25D, CLN__STD.dMoltiplicatoreInterfaccia)
            ' disposing the combo box closes and disposes its floating list
            Dim frmList As Form = CType(GetType(NTSComboBox).GetField("frmList", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(cb), Form)
            cb.Dispose()
            Assert.True(frmList.IsDisposed)
        Finally
            CLN__STD.dMoltiplicatoreInterfaccia = 1
        End Try
        ' a date field's calendar button follows the form's strVisButtonZoom from its first NTSSetParam
        Dim edData As New NTSTextBoxData
        frm.Controls.Add(edData)
        frm.strVisButtonZoom = "0"
        edData.NTSSetParam(f.Menu, "Data", False)
        Assert.False(edData.Properties.Buttons(0).Visible)
    End Sub
End Class

''' <summary>The child program of these tests: a grid on a DataTable, a tree, a memo box, a rich text box, a list box with one item selected, a button that opens the memo form, buttons that add, remove and select a node, one that closes the form; its Init applies the user's settings (GctlSetRoules) as a child program does.</summary>
Public Class FRMSBSALB
    Inherits FRM__CHIL

    Public grRighe As New NTSGrid With {.Name = "grRighe", .Location = New Point(10, 10), .Size = New Size(300, 120)}
    Public grvRighe As New NTSGridView With {.Name = "grvRighe"}
    Public xx_codice As New NTSGridColumn With {.Name = "xx_codice", .Caption = "Codice", .Visible = True, .VisibleIndex = 0}
    Public xx_descr As New NTSGridColumn With {.Name = "xx_descr", .Caption = "Descrizione", .Visible = True, .VisibleIndex = 1}
    Public WithEvents trAlbero As New NTSTreeView With {.Name = "trAlbero", .Location = New Point(10, 140), .Size = New Size(200, 100)}
    Public WithEvents edNote As New NTSMemoBox With {.Name = "edNote", .Location = New Point(220, 140), .Size = New Size(200, 60)}
    Public edTesto As New NTSRichTextBox With {.Name = "edTesto", .Location = New Point(220, 210), .Size = New Size(200, 30)}
    Public WithEvents cmdMemo As New NTSButton With {.Name = "cmdMemo", .Text = "Note", .Location = New Point(10, 250)}
    Public WithEvents cmdNodo As New NTSButton With {.Name = "cmdNodo", .Text = "Nodo", .Location = New Point(100, 250)}
    Public WithEvents cmdTogli As New NTSButton With {.Name = "cmdTogli", .Text = "Togli", .Location = New Point(190, 250)}
    Public WithEvents cmdSeleziona As New NTSButton With {.Name = "cmdSeleziona", .Text = "Seleziona", .Location = New Point(280, 250)}
    Public WithEvents cmdChiudi As New NTSButton With {.Name = "cmdChiudi", .Text = "Chiudi", .Location = New Point(370, 250)}
    Public liScelte As New NTSListBox With {.Name = "liScelte", .Location = New Point(430, 140), .Size = New Size(100, 60), .SelectionMode = SelectionMode.MultiSimple}
    Public dttRighe As New DataTable
    Public strMemo As String = "", strNodoSel As String = "", strNodoClick As String = "", nClickNote As Integer = 0

    Public Overloads Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        MyBase.Init(Menu, Param, Ditta)
        Name = Me.GetType.Name
        Text = "Albero"
        grRighe.MainView = grvRighe
        grRighe.ViewCollection.Add(grvRighe)
        grvRighe.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {xx_codice, xx_descr})
        Controls.AddRange(New Control() {grRighe, trAlbero, edNote, edTesto, cmdMemo, cmdNodo, cmdTogli, cmdSeleziona, cmdChiudi, liScelte})
        dttRighe.Columns.Add("xx_codice", GetType(String))
        dttRighe.Columns.Add("xx_descr", GetType(String))
        dttRighe.Rows.Add("R1", "Prima")
        dttRighe.Rows.Add("R2", "Seconda")
        dttRighe.AcceptChanges()
        grvRighe.NTSSetParam(oMenu, "Righe")
        xx_codice.NTSSetParamSTR(oMenu, "Codice", 10)
        xx_descr.NTSSetParamSTR(oMenu, "Descrizione", 40)
        grRighe.DataSource = New BindingSource With {.DataSource = dttRighe}
        edNote.NTSSetParam(oMenu, "Note", 0)
        Dim dttScelte As New DataTable
        dttScelte.Columns.Add("cod", GetType(String))
        dttScelte.Columns.Add("val", GetType(String))
        For Each strVal As String In {"Uno", "Due", "Tre"}
            dttScelte.Rows.Add(strVal.Substring(0, 1), strVal)
        Next
        liScelte.DataSource = dttScelte
        liScelte.DisplayMember = "val"
        liScelte.ClearSelected()
        liScelte.SetSelected(1, True)
        trAlbero.Nodes.Add("A1", "Radice").Nodes.Add("B1", "Figlio")
        GctlSetRoules()
        Return True
    End Function

    Private Sub trAlbero_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trAlbero.AfterSelect
        strNodoSel = e.Node.Name
    End Sub

    Private Sub trAlbero_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles trAlbero.NodeMouseClick
        strNodoClick = e.Node.Name & " " & e.Button.ToString
    End Sub

    Private Sub edNote_Click(ByVal sender As Object, ByVal e As EventArgs) Handles edNote.Click
        nClickNote += 1
    End Sub

    Private Sub cmdMemo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMemo.Click
        strMemo = NTSBigBox("", "Note", 0, True, False, False)
    End Sub

    Private Sub cmdNodo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNodo.Click
        trAlbero.Nodes(0).Nodes.Add("B2", "Nuovo")
    End Sub

    Private Sub cmdTogli_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTogli.Click
        trAlbero.Nodes(0).Nodes("B1").Remove()
    End Sub

    Private Sub cmdSeleziona_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSeleziona.Click
        trAlbero.SelectedNode = trAlbero.Nodes(0)
    End Sub

    Private Sub cmdChiudi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChiudi.Click
        Me.Close()
    End Sub
End Class
