' The form's state on the client, through SBS_MENU.ProcessMessage after LOGIN (behind the licence
' check): what the form's code changes reaches the reply, combo and focus events from the client,
' the resume after a connection lost during a message box, a date box in a month-first culture,
' the lookups of the autocompletion list.

Partial Public Class SbsMenuTests

    Private Function ApriForm() As FRMSBSSTA
        Richiesta("UI:BNSBSTST.FRMSBSSTA")
        Dim frm As FRMSBSSTA = CType(oBus.GetCurrentForm, FRMSBSSTA)
        frm.lstEventi.Clear()
        Return frm
    End Function

    <Fact>
    Public Sub LeModificheDelFormArrivanoNellaRisposta()
        ApriForm()
        Dim strRisp As String = Richiesta("FRMSBSSTA.1.cmdCambia.Click.")
        For Each strVoce As String In {"edDescr|TEXT|Nuova", "lbStato|TEXT|Fatto", "ckAttivo|CHECKED|True", "cbTipo|TEXT|Beta",
                                       "pnDati|VISIBLE|0", "lbStato|COLORBACK|255:0:0:255", "tbDati|SELECTEDINDEX|tpDue"}
            Assert.Contains("§FRMSBSSTA.1|" & strVoce, strRisp)
        Next
        ' what the client already has is not sent again
        Assert.Equal("", Richiesta("FRMSBSSTA.1.cmdCambia.Click."))
        ' the text typed on the client is not sent back
        Richiesta("FRMSBSSTA.1.edCodice.Enter.")
        Assert.Equal("", Richiesta("FRMSBSSTA.1.edCodice.Leave.A1"))
    End Sub

    <Fact>
    Public Sub SelezioneDelComboDalClient()
        Dim frm As FRMSBSSTA = ApriForm()
        Richiesta("FRMSBSSTA.1.cbTipo.SelectedIndexChanged.Beta")
        Assert.Equal("B", frm.cbTipo.SelectedValue)
        Assert.Equal({"cbTipo.SelectedIndexChanged"}, frm.lstEventi)
        ' a click near the top of the second row of the floating list selects that row
        frm.cbTipo.SelectedIndex = 0
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim frmList As Form = CType(GetType(NTSComboBox).GetField("frmList", flags).GetValue(frm.cbTipo), Form)
        Dim liList As ListBox = CType(GetType(NTSComboBox).GetField("liList", flags).GetValue(frm.cbTipo), ListBox)
        liList.DataSource = frm.cbTipo.DataSource
        liList.DisplayMember = "val"
        frmList.Bounds = New Rectangle(100, 100, 120, 80)
        frmList.Show()
        Try
            Cursor.Position = liList.PointToScreen(liList.GetItemRectangle(1).Location + New Size(5, 1))
            GetType(NTSComboBox).GetMethod("MainForm_Deactivate", flags).Invoke(frm.cbTipo, New Object() {frm, EventArgs.Empty})
            Assert.Equal(1, frm.cbTipo.SelectedIndex)
        Finally
            frmList.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub FocusDalClient()
        Dim frm As FRMSBSSTA = ApriForm()
        Richiesta("FRMSBSSTA.1.edCodice.Enter.")
        frm.lstEventi.Clear()
        ' from a text box to a check box, then to another text box
        Richiesta("FRMSBSSTA.1.ckAttivo.Enter.")
        Assert.Equal({"edCodice.Leave", "edCodice.Validating", "edCodice.Validated", "ckAttivo.Enter"}, frm.lstEventi)
        frm.lstEventi.Clear()
        Richiesta("FRMSBSSTA.1.edDescr.Enter.")
        Assert.Equal({"ckAttivo.Leave", "ckAttivo.Validating", "ckAttivo.Validated", "edDescr.Enter"}, frm.lstEventi)
    End Sub

    <Fact>
    Public Sub RipresaDopoConnessionePersaInUnMessaggio()
        ApriForm()
        ' the client is gone: it answers the message box with the end of the connection
        AddHandler oBus.SentToSockClient, Sub(ByRef strReq As String, ByRef strResp As String) strResp = "***CHIUDI***"
        Richiesta("FRMSBSSTA.1.cmdAvvisa.Click.")
        Assert.StartsWith("0|CTRL:FORM;PARENT:;NAME:FRMSBSSTA|", Richiesta("CAMBIA_SESSIONE_GETLAYOUT|"))
    End Sub

    <Fact>
    Public Sub UnaVocePerControlloNellaRisposta()
        ApriForm()
        ' a later value replaces the label's earlier one, first in the reply and then last; each entry keeps its one "§"
        Assert.Equal("§FRMSBSSTA.1|edDescr|TEXT|nota§FRMSBSSTA.1|lbStato|TEXT|terzo", Richiesta("FRMSBSSTA.1.cmdTesti.Click."))
    End Sub

    <Fact>
    Public Sub MenuDelTastoDestro()
        Dim frm As FRMSBSSTA = ApriForm()
        Dim mnuCtx As New NTSBarSubItem With {.Name = "mnuCtx"}
        mnuCtx.ItemLinks.Add(New NTSBarButtonItem With {.Name = "mnuUno", .Caption = "Uno"})
        mnuCtx.ItemLinks.Add(New NTSBarButtonItem With {.Name = "mnuDue", .Caption = "Due"})
        Dim fldPopup As Func(Of Type, Object, NTSPopupMenu) = Function(t, o) CType(t.GetField("mnuPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(o), NTSPopupMenu)
        ' a right-click on a picture box shows the items of its context item
        Dim pbFoto As New NTSPictureBox With {.Name = "pbFoto", .NTSContextMenu = mnuCtx}
        frm.Controls.Add(pbFoto)
        pbFoto.NTSPictureBox_MouseDown(pbFoto, New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        Assert.Equal(2, fldPopup(GetType(NTSPictureBox), pbFoto).ItemLinks.Count)
        ' and so does one on a button, in form editing
        frm.cmdCambia.NTSContextMenu = mnuCtx
        Dim fldEditing As Reflection.FieldInfo = GetType(FRM__CHIL).GetField("bInEditingForm", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        fldEditing.SetValue(frm, True)
        Try
            frm.cmdCambia.NTSButton_MouseDown(frm.cmdCambia, New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        Finally
            fldEditing.SetValue(frm, False)
        End Try
        Assert.Equal(2, fldPopup(GetType(NTSButton), frm.cmdCambia).ItemLinks.Count)
    End Sub

    <Fact>
    Public Sub RadiceAggiuntaDalProgramma()
        Dim frm As FRMSBSALB = ApriAlbero()
        Richiesta("FRMSBSALB.1.trAlbero.GetTreeViewNode.")
        ' a second root the program adds goes to the client at its own position
        AddHandler frm.edNote.Click, Sub() frm.trAlbero.Nodes.Add("A2", "Seconda")
        Assert.Contains("§FRMSBSALB.1|trAlbero|TREEDATA|NODEADDED?^1??A2??Seconda?", Richiesta("FRMSBSALB.1.edNote.Click."))
    End Sub

    <Fact>
    Public Sub VoceAggiuntaAllaBarra()
        Richiesta("UI:BNSBSTST.FRMSBSBAR")
        ' on a WIN client the new item follows the three before it on the form's bar
        Assert.Contains("NAME:tlb4|" & vbCrLf & "LOCATION:0;120|", Richiesta("FRMSBSBAR.1.cmdAggiungi.Click."))
    End Sub

    <Fact>
    Public Sub DataInCulturaColMesePrima()
        Dim frm As FRMSBSSTA = ApriForm()
        Dim ciPrima As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Dim edData As New NTSTextBoxData With {.Name = "edData"}
            frm.Controls.Add(edData)
            edData.NTSSetParam(f.Menu, "Data", False)
            ' three digits without separators, then another field: the format message, the date stays
            Richiesta("FRMSBSSTA.1.edData.Enter.")
            Richiesta("FRMSBSSTA.1.edData.Leave.105")
            Richiesta("FRMSBSSTA.1.edDescr.Enter.")
            Assert.Contains("Inserire solo date reali nel formato M/d/yyyy", String.Join("", lstPush))
            Assert.Equal("1/1/1900", edData.Text)
            ' D moves a February date to the next day
            edData.Text = "2/15/2024"
            edData.NTSTextBoxData_KeyDown(edData, New KeyEventArgs(Keys.D))
            Assert.Equal("2/16/2024", edData.Text)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = ciPrima
        End Try
    End Sub

    <Fact>
    Public Sub AutocompletamentoConUnTestoNuovo()
        Dim frm As FRMSBSSTA = ApriForm()
        ImpostaBis(False)
        Try
            ' "abcd" filters the rows found for "abc"; a pasted text that does not extend it is looked up
            frm.AutocompleteShow(frm.edCodice, "ZOOMARTICO", "abc", 0, 0, 0, 0)
            frm.AutocompleteShow(frm.edCodice, "ZOOMARTICO", "abcd", 0, 0, 0, 0)
            frm.AutocompleteShow(frm.edCodice, "ZOOMARTICO", "xyzw", 0, 0, 0, 0)
            Assert.Equal({"Autocompletamento:abc", "Autocompletamento:xyzw"}, frm.lstEventi)
        Finally
            ImpostaBis(True)
            frm.frmAuto.Hide()
        End Try
    End Sub
End Class

''' <summary>
''' A child program whose code changes its controls (cmdCambia), shows a message (cmdAvvisa) and
''' records its focus and combo events and its autocompletion lookups in lstEventi.
''' </summary>
Public Class FRMSBSSTA
    Inherits FRM__CHIL

    Public edCodice As New NTSTextBoxStr With {.Name = "edCodice", .Location = New Point(80, 10)}
    Public edDescr As New NTSTextBoxStr With {.Name = "edDescr", .Location = New Point(80, 40)}
    Public ckAttivo As New NTSCheckBox With {.Name = "ckAttivo", .Text = "Attivo", .Location = New Point(10, 70)}
    Public WithEvents cbTipo As New NTSComboBox With {.Name = "cbTipo", .Location = New Point(80, 70)}
    Public lbStato As New NTSLabel With {.Name = "lbStato", .Text = "Stato", .Location = New Point(10, 100)}
    Public pnDati As New NTSPanel With {.Name = "pnDati", .Location = New Point(10, 130)}
    Public tbDati As New NTSTabControl With {.Name = "tbDati", .Location = New Point(10, 160)}
    Public tpDue As New NTSTabPage With {.Name = "tpDue", .Text = "Due"}
    Public WithEvents cmdCambia As New NTSButton With {.Name = "cmdCambia", .Text = "Cambia", .Location = New Point(10, 260)}
    Public WithEvents cmdAvvisa As New NTSButton With {.Name = "cmdAvvisa", .Text = "Avvisa", .Location = New Point(100, 260)}
    Public WithEvents cmdTesti As New NTSButton With {.Name = "cmdTesti", .Text = "Testi", .Location = New Point(190, 260)}
    Public ReadOnly lstEventi As New List(Of String)

    Public Overloads Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        MyBase.Init(Menu, Param, Ditta)
        Name = Me.GetType.Name
        Dim dtt As New DataTable
        dtt.Columns.Add("cod") : dtt.Columns.Add("val")
        dtt.Rows.Add("A", "Alfa") : dtt.Rows.Add("B", "Beta")
        cbTipo.DataSource = dtt : cbTipo.ValueMember = "cod" : cbTipo.DisplayMember = "val"
        tbDati.TabPages.AddRange(New NTSTabPage() {New NTSTabPage With {.Name = "tpUno", .Text = "Uno"}, tpDue})
        Controls.AddRange(New Control() {edCodice, edDescr, ckAttivo, cbTipo, lbStato, pnDati, tbDati, cmdCambia, cmdAvvisa, cmdTesti})
        For Each oCtrl As Control In New Control() {edCodice, edDescr, ckAttivo}
            Dim strNome As String = oCtrl.Name
            AddHandler oCtrl.Enter, Sub() lstEventi.Add(strNome & ".Enter")
            AddHandler oCtrl.Leave, Sub() lstEventi.Add(strNome & ".Leave")
            AddHandler oCtrl.Validating, Sub() lstEventi.Add(strNome & ".Validating")
            AddHandler oCtrl.Validated, Sub() lstEventi.Add(strNome & ".Validated")
        Next
        Return True
    End Function

    Private Sub cmdCambia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCambia.Click
        edDescr.Text = "Nuova"
        lbStato.Text = "Fatto"
        ckAttivo.Checked = True
        cbTipo.SelectedValue = "B"
        pnDati.Visible = False
        lbStato.BackColor = Color.Red
        tbDati.SelectedTabPage = tpDue
    End Sub

    Private Sub cmdAvvisa_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAvvisa.Click
        oApp.MsgBoxInfo("Avviso")
    End Sub

    Private Sub cmdTesti_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTesti.Click
        lbStato.Text = "primo" : edDescr.Text = "nota" : lbStato.Text = "secondo" : lbStato.Text = "terzo"
    End Sub

    Private Sub cbTipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbTipo.SelectedIndexChanged
        lstEventi.Add("cbTipo.SelectedIndexChanged")
    End Sub

    Public Overrides Function NTSGetDataAutocompletamento(ByVal strTabName As String, ByVal strDescr As String, ByVal IsCrmUser As Boolean, ByRef dsOut As DataSet) As Boolean
        lstEventi.Add("Autocompletamento:" & strDescr)
        dsOut = New DataSet
        dsOut.Tables.Add(New DataTable)
        dsOut.Tables(0).Columns.Add("tb_cod") : dsOut.Tables(0).Columns.Add("tb_desc")
        dsOut.Tables(0).Rows.Add("A1", strDescr & " uno")
        Return True
    End Function
End Class

''' <summary>A program with its own toolbar (items 1 to 3) and a button that adds item 4 to it.</summary>
Public Class FRMSBSBAR
    Inherits FRM__CHIL

    Public bmBarra As New NTSBarManager
    Public tbBarra As New NTSBar
    Public WithEvents cmdAggiungi As New NTSButton With {.Name = "cmdAggiungi", .Text = "Aggiungi", .Location = New Point(10, 40)}

    Public Overloads Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        MyBase.Init(Menu, Param, Ditta)
        Name = Me.GetType.Name
        Controls.Add(cmdAggiungi)
        bmBarra.Bars.Add(tbBarra)
        bmBarra.Form = Me
        For n As Integer = 1 To 3
            tbBarra.LinksPersistInfo.Add(New DevExpress.XtraBars.LinkPersistInfo(New NTSBarButtonItem With {.Id = n, .Name = "tlb" & n, .Caption = "Voce " & n}))
        Next
        bmBarra.EndInit()
        Return True
    End Function

    Private Sub cmdAggiungi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAggiungi.Click
        Dim tlb4 As New NTSBarButtonItem With {.Id = 4, .Name = "tlb4", .Caption = "Voce 4"}
        tbBarra.LinksPersistInfo.Add(New DevExpress.XtraBars.LinkPersistInfo(tlb4))
        tbBarra.ItemLinks.Add(tlb4)
    End Sub
End Class
