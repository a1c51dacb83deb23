''' <summary>
''' Shows a small menu form whose clickable labels each stand for one grid action; clicking a label
''' stores that action's integer code in nResult and closes the form, so the choice can be read once
''' the form has closed. The public fields bColumnfilter, oApp, dttGroup and strFocusedColumnName
''' must be set before the form loads, because the Load handler reads them once to word the sort and
''' freeze captions, size the form, bind the group combo and adjust export captions. Picking a saved
''' group in the combo closes the form with 100 plus that group's code. The MouseEnter and
''' MouseLeave handlers give each label a hover highlight.
''' </summary>
Public Class FRMGRMENU
    ''' <summary>
    ''' Starts at 0, the same code lbEsci sets, so closing the window without choosing anything
    ''' reads the same as choosing exit.
    ''' </summary>
    Public nResult As Integer = 0
    'valorizzi a True se prevedi la condizione per sort/filter
    Public bColumnfilter As Boolean = False
    ''' <summary>
    ''' May stay Nothing; Load checks it before touching the desktop-folder captions or the
    ''' title-bar icon.
    ''' </summary>
    Public oApp As CLE__APP = Nothing
    ''' <summary>
    ''' Must provide the columns "cod" (value) and "val" (display text) for cbGruppo. The Disposed
    ''' handler clears it, so a table a caller assigned here is emptied too.
    ''' </summary>
    Public dttGroup As New DataTable
    ''' <summary>
    ''' Only used to build the freeze caption; left empty, the caption ends in "()".
    ''' </summary>
    Public strFocusedColumnName As String = ""

    Private Sub FRMGRMENU_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing removes the rows from the table object itself, not just this form's reference
        ' to it.
        dttGroup.Clear()
        dttGroup = Nothing
    End Sub

    Private Sub FRMGRMENU_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The same lbSort and lbSortEx clicks return codes 5 and 15 in both modes; only the
        ' wording and the form height depend on bColumnfilter.
        If bColumnfilter Then ' col filter
            lbSort.Text = " BLOCCA sort/filter                             (Alt+'\')"
            lbSortEx.Text = " BLOCCA sort/filter con totali"
            ' Height is the bottom edge of lbCancellaGruppo plus a 30-pixel margin; for example,
            ' Top 400 and Height 20 give a form height of 450. Anything laid out below that edge
            ' is cut off.
            Me.Height = (lbCancellaGruppo.Top + lbCancellaGruppo.Height) + 30
        Else
            lbSort.Text = " ABILITA sort/filter                             (Alt+'\')"
            lbSortEx.Text = " ABILITA sort/filter con totali"
            ' The form is cut off 10 pixels below lbGruppoSalva, so controls placed lower, such as
            ' lbCancellaGruppo if it sits there, fall outside the visible area in this mode.
            Me.Height = (lbGruppoSalva.Top + lbGruppoSalva.Height) + 10
        End If

        lbFreez.Text = " Congela/libera col. corrente (" & strFocusedColumnName & ")"

        ' DataSource is bound before ValueMember and DisplayMember, then the row with cod "0" is
        ' selected. The selection handler ignores value 0, so this preselection does not close the
        ' form during Load.
        cbGruppo.DataSource = Me.dttGroup
        cbGruppo.ValueMember = "cod"
        cbGruppo.DisplayMember = "val"
        cbGruppo.SelectedValue = "0"
        'Impostazione percorso utenti standard
        If Not oApp Is Nothing Then
            ' Captions change only when the configured folder differs from the user's real
            ' desktop. In that case each occurrence of the word "Desktop" in the five export
            ' captions becomes the configured path, for example C:\Export. Replace is
            ' case-sensitive, so "desktop" in lower case would stay as it is.
            If Not oApp.DesktopDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) Then
                lbExcel.Text = lbExcel.Text.Replace("Desktop", oApp.DesktopDir)
                lbHtml.Text = lbHtml.Text.Replace("Desktop", oApp.DesktopDir)
                lbPdf.Text = lbPdf.Text.Replace("Desktop", oApp.DesktopDir)
                lbRtf.Text = lbRtf.Text.Replace("Desktop", oApp.DesktopDir)
                lbCsv.Text = lbCsv.Text.Replace("Desktop", oApp.DesktopDir)
            End If
        End If
        'Visualizzazione icona nel titolo del menu
        If Not oApp Is Nothing Then Me.Icon = New Drawing.Icon(oApp.ChildImageDir & "\" & "child.ico")
        ' When CLN__STD.FRIENDLY is True the configure label is hidden, so code 1 cannot be chosen
        ' from this form.
        If CLN__STD.FRIENDLY Then lbConfigura.Visible = False
    End Sub

    ''' <summary>
    ''' The click handlers below differ only in the code they store. Each code is distinct but not
    ''' sequential: CSV is 12 and PDF is 10, for example.
    ''' </summary>
    Private Sub lbEsci_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbEsci.Click
        nResult = 0
        Me.Close()
    End Sub

    Private Sub lbConfigura_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbConfigura.Click
        nResult = 1
        Me.Close()
    End Sub

    Private Sub lbTrova_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbTrova.Click
        nResult = 2
        Me.Close()
    End Sub
    Private Sub lbExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbExcel.Click
        nResult = 3
        Me.Close()
    End Sub

    Private Sub lbHtml_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbHtml.Click
        nResult = 4
        Me.Close()
    End Sub

    Private Sub lbCsv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbCsv.Click
        nResult = 12
        Me.Close()
    End Sub

    Private Sub lbPdf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbPdf.Click
        nResult = 10
        Me.Close()
    End Sub


    ''' <summary>
    ''' Code 5 toggles sort/filter; the caption set in Load tells the user whether the toggle will
    ''' block or enable it.
    ''' </summary>
    Private Sub lbSort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSort.Click
        nResult = 5
        Me.Close()
    End Sub

    ''' <summary>
    ''' Code 15 is the variant of the sort toggle that also includes totals.
    ''' </summary>
    Private Sub lbSortEx_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSortEx.Click
        nResult = 15
        Me.Close()
    End Sub

    ''' <summary>
    ''' Code 16 acts on the focused column named in the caption built in Load.
    ''' </summary>
    Private Sub lbFreez_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFreez.Click
        nResult = 16
        Me.Close()
    End Sub

    Private Sub lbEsplodi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbEsplodi.Click
        nResult = 6
        Me.Close()
    End Sub

    ''' <summary>
    ''' Codes 7 and 8 cover saving and deleting groups. The loaded groups are picked through
    ''' cbGruppo rather than a label.
    ''' </summary>
    Private Sub lbGruppoSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbGruppoSalva.Click
        nResult = 7
        Me.Close()
    End Sub
    Private Sub lbCancellaGruppo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbCancellaGruppo.Click
        nResult = 8
        Me.Close()
    End Sub

    Private Sub lbAnteprima_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAnteprima.Click
        nResult = 11
        Me.Close()
    End Sub

    Private Sub lbStampa_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbStampa.Click
        nResult = 13
        Me.Close()
    End Sub

    ''' <summary>
    ''' This fires for every selection change, including changes made while binding in Load. Only a
    ''' nonzero value closes the form.
    ''' </summary>
    Private Sub cbGruppo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbGruppo.SelectedValueChanged
        ' Val reads the leading number of the value's text, so a cod of "0" or one with no leading
        ' digits counts as 0 and is ignored. For example, cod "3" gives nResult 103, which keeps
        ' group choices clear of the label codes, all of which are below 100.
        If Not Val(cbGruppo.SelectedValue.ToString) = 0 Then
            nResult = 100 + CInt(cbGruppo.SelectedValue)
            Me.Close()
        End If
    End Sub

    Private Sub lbRtf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbRtf.Click
        nResult = 9
        Me.Close()
    End Sub

    Private Sub lbLista_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbLista.Click
        nResult = 17
        Me.Close()
    End Sub

    Private Sub lbVaiAcolonna_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbVaiAcolonna.Click
        nResult = 18
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each label has a pair of hover handlers: entering paints it with the menu-highlight color
    ''' and leaving restores SystemColors.Control. This assumes Control is each label's normal
    ''' background; a label designed with another color would not get it back after a hover.
    ''' </summary>
    Private Sub lbTrova_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbTrova.MouseEnter
        lbTrova.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbTrova_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbTrova.MouseLeave
        lbTrova.BackColor = SystemColors.Control
    End Sub


    Private Sub lbVaiAcolonna_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbVaiAcolonna.MouseEnter
        lbVaiAcolonna.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbVaiAcolonna_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbVaiAcolonna.MouseLeave
        lbVaiAcolonna.BackColor = SystemColors.Control
    End Sub

    Private Sub lbConfigura_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbConfigura.MouseEnter
        lbConfigura.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbConfigura_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbConfigura.MouseLeave
        lbConfigura.BackColor = SystemColors.Control
    End Sub

    Private Sub lbExcel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbExcel.MouseEnter
        lbExcel.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbExcel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbExcel.MouseLeave
        lbExcel.BackColor = SystemColors.Control
    End Sub

    Private Sub lbHtml_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbHtml.MouseEnter
        lbHtml.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbHtml_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbHtml.MouseLeave
        lbHtml.BackColor = SystemColors.Control
    End Sub

    Private Sub lbCsv_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbCsv.MouseEnter
        lbCsv.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbCsv_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbCsv.MouseLeave
        lbCsv.BackColor = SystemColors.Control
    End Sub

    Private Sub lbRtf_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbRtf.MouseEnter
        lbRtf.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbRtf_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbRtf.MouseLeave
        lbRtf.BackColor = SystemColors.Control
    End Sub

    Private Sub lbSort_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSort.MouseEnter
        lbSort.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbSort_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSort.MouseLeave
        lbSort.BackColor = SystemColors.Control
    End Sub

    Private Sub lbSortEx_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSortEx.MouseEnter
        lbSortEx.BackColor = SystemColors.MenuHighlight
    End Sub
    Private Sub lbSortEx_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSortEx.MouseLeave
        lbSortEx.BackColor = SystemColors.Control
    End Sub

    Private Sub lbFreez_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFreez.MouseEnter
        lbFreez.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbFreez_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFreez.MouseLeave
        lbFreez.BackColor = SystemColors.Control
    End Sub

    Private Sub lbEsci_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbEsci.MouseEnter
        lbEsci.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbEsci_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbEsci.MouseLeave
        lbEsci.BackColor = SystemColors.Control
    End Sub

    Private Sub lbEsplodi_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbEsplodi.MouseEnter
        lbEsplodi.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbEsplodi_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbEsplodi.MouseLeave
        lbEsplodi.BackColor = SystemColors.Control
    End Sub


    ''' <summary>
    ''' The handler names lbNuovo and lbGestione do not match the labels they serve. Their Handles
    ''' clauses attach them to lbGruppoSalva and lbCancellaGruppo, so renaming those labels means
    ''' updating these clauses.
    ''' </summary>
    Private Sub lbNuovo_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbGruppoSalva.MouseEnter
        lbGruppoSalva.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbNuovo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbGruppoSalva.MouseLeave
        lbGruppoSalva.BackColor = SystemColors.Control
    End Sub

    Private Sub lbGestione_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbCancellaGruppo.MouseEnter
        lbCancellaGruppo.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbGestione_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbCancellaGruppo.MouseLeave
        lbCancellaGruppo.BackColor = SystemColors.Control
    End Sub


    Private Sub lbPdf_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbPdf.MouseEnter
        lbPdf.BackColor = SystemColors.MenuHighlight
    End Sub


    Private Sub lbPdf_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbPdf.MouseLeave
        lbPdf.BackColor = SystemColors.Control
    End Sub

    Private Sub lbAnteprima_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAnteprima.MouseEnter
        lbAnteprima.BackColor = SystemColors.MenuHighlight
    End Sub


    Private Sub lbAnteprima_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAnteprima.MouseLeave
        lbAnteprima.BackColor = SystemColors.Control
    End Sub

    Private Sub lbStampa_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbStampa.MouseEnter
        lbStampa.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbStampa_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbStampa.MouseLeave
        lbStampa.BackColor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' Codes 17 and 18 (list and go-to-column) have their own hover pairs here; a new menu label
    ''' needs both a click handler with an unused code and its own hover pair.
    ''' </summary>
    Private Sub lbLista_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbLista.MouseEnter
        lbLista.BackColor = SystemColors.MenuHighlight
    End Sub

    Private Sub lbLista_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbLista.MouseLeave
        lbLista.BackColor = SystemColors.Control
    End Sub
End Class
