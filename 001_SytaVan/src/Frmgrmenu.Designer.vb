<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRMGRMENU
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbTrova = New System.Windows.Forms.Label
        Me.lbConfigura = New System.Windows.Forms.Label
        Me.lbExcel = New System.Windows.Forms.Label
        Me.lbEsci = New System.Windows.Forms.Label
        Me.lbHtml = New System.Windows.Forms.Label
        Me.lbSort = New System.Windows.Forms.Label
        Me.lbEsplodi = New System.Windows.Forms.Label
        Me.lbGruppoSalva = New System.Windows.Forms.Label
        Me.lbCancellaGruppo = New System.Windows.Forms.Label
        Me.lbRtf = New System.Windows.Forms.Label
        Me.lbPdf = New System.Windows.Forms.Label
        Me.lbAnteprima = New System.Windows.Forms.Label
        Me.cbGruppo = New System.Windows.Forms.ComboBox
        Me.lbSortEx = New System.Windows.Forms.Label
        Me.lbCsv = New System.Windows.Forms.Label
        Me.lbFreez = New System.Windows.Forms.Label
        Me.lbStampa = New System.Windows.Forms.Label
        Me.lbLista = New System.Windows.Forms.Label
        Me.lbVaiAcolonna = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lbTrova
        '
        Me.lbTrova.Location = New System.Drawing.Point(-1, 27)
        Me.lbTrova.Name = "lbTrova"
        Me.lbTrova.Size = New System.Drawing.Size(254, 18)
        Me.lbTrova.TabIndex = 0
        Me.lbTrova.Text = " Trova                                                (Ctrl+Alt+F)"
        Me.lbTrova.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbConfigura
        '
        Me.lbConfigura.Location = New System.Drawing.Point(-1, 146)
        Me.lbConfigura.Name = "lbConfigura"
        Me.lbConfigura.Size = New System.Drawing.Size(254, 18)
        Me.lbConfigura.TabIndex = 1
        Me.lbConfigura.Text = " Configura                                           (Ctrl+Alt+Click)"
        Me.lbConfigura.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbExcel
        '
        Me.lbExcel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbExcel.Location = New System.Drawing.Point(-1, 178)
        Me.lbExcel.Name = "lbExcel"
        Me.lbExcel.Size = New System.Drawing.Size(254, 18)
        Me.lbExcel.TabIndex = 2
        Me.lbExcel.Text = " Genera file Excel   su Desktop"
        Me.lbExcel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbEsci
        '
        Me.lbEsci.Location = New System.Drawing.Point(-1, 315)
        Me.lbEsci.Name = "lbEsci"
        Me.lbEsci.Size = New System.Drawing.Size(254, 18)
        Me.lbEsci.TabIndex = 3
        Me.lbEsci.Text = "ESCI"
        Me.lbEsci.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbHtml
        '
        Me.lbHtml.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbHtml.Location = New System.Drawing.Point(-1, 196)
        Me.lbHtml.Name = "lbHtml"
        Me.lbHtml.Size = New System.Drawing.Size(254, 18)
        Me.lbHtml.TabIndex = 4
        Me.lbHtml.Text = " Genera file Html    su Desktop"
        Me.lbHtml.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbSort
        '
        Me.lbSort.Location = New System.Drawing.Point(-1, 74)
        Me.lbSort.Name = "lbSort"
        Me.lbSort.Size = New System.Drawing.Size(254, 18)
        Me.lbSort.TabIndex = 5
        Me.lbSort.Text = " Abilita/blocca Sort/Filter                   (Alt+\)"
        Me.lbSort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbEsplodi
        '
        Me.lbEsplodi.Location = New System.Drawing.Point(-1, 9)
        Me.lbEsplodi.Name = "lbEsplodi"
        Me.lbEsplodi.Size = New System.Drawing.Size(254, 18)
        Me.lbEsplodi.TabIndex = 7
        Me.lbEsplodi.Text = " Esplodi cella str.                                (Alt+F1)"
        Me.lbEsplodi.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbGruppoSalva
        '
        Me.lbGruppoSalva.Location = New System.Drawing.Point(-1, 373)
        Me.lbGruppoSalva.Name = "lbGruppoSalva"
        Me.lbGruppoSalva.Size = New System.Drawing.Size(254, 18)
        Me.lbGruppoSalva.TabIndex = 8
        Me.lbGruppoSalva.Text = " Salva 'Group By Box' layout"
        Me.lbGruppoSalva.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbCancellaGruppo
        '
        Me.lbCancellaGruppo.Location = New System.Drawing.Point(-1, 396)
        Me.lbCancellaGruppo.Name = "lbCancellaGruppo"
        Me.lbCancellaGruppo.Size = New System.Drawing.Size(254, 18)
        Me.lbCancellaGruppo.TabIndex = 9
        Me.lbCancellaGruppo.Text = " Cancella 'Group By Box' layout corrente"
        Me.lbCancellaGruppo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbRtf
        '
        Me.lbRtf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbRtf.Location = New System.Drawing.Point(-1, 438)
        Me.lbRtf.Name = "lbRtf"
        Me.lbRtf.Size = New System.Drawing.Size(254, 18)
        Me.lbRtf.TabIndex = 10
        Me.lbRtf.Text = " Genera file Rtf       su Desktop (beta)"
        Me.lbRtf.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbPdf
        '
        Me.lbPdf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbPdf.Location = New System.Drawing.Point(-1, 420)
        Me.lbPdf.Name = "lbPdf"
        Me.lbPdf.Size = New System.Drawing.Size(254, 18)
        Me.lbPdf.TabIndex = 11
        Me.lbPdf.Text = " Genera file Pdf       su Desktop (beta)"
        Me.lbPdf.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbAnteprima
        '
        Me.lbAnteprima.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbAnteprima.Location = New System.Drawing.Point(-1, 267)
        Me.lbAnteprima.Name = "lbAnteprima"
        Me.lbAnteprima.Size = New System.Drawing.Size(254, 18)
        Me.lbAnteprima.TabIndex = 12
        Me.lbAnteprima.Text = " Anteprima di stampa"
        Me.lbAnteprima.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbGruppo
        '
        Me.cbGruppo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbGruppo.FormattingEnabled = True
        Me.cbGruppo.Location = New System.Drawing.Point(2, 351)
        Me.cbGruppo.Name = "cbGruppo"
        Me.cbGruppo.Size = New System.Drawing.Size(251, 21)
        Me.cbGruppo.TabIndex = 13
        '
        'lbSortEx
        '
        Me.lbSortEx.Location = New System.Drawing.Point(-1, 92)
        Me.lbSortEx.Name = "lbSortEx"
        Me.lbSortEx.Size = New System.Drawing.Size(254, 18)
        Me.lbSortEx.TabIndex = 14
        Me.lbSortEx.Text = " Abilita/blocca Sort/Filter con totali"
        Me.lbSortEx.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbCsv
        '
        Me.lbCsv.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbCsv.Location = New System.Drawing.Point(-1, 214)
        Me.lbCsv.Name = "lbCsv"
        Me.lbCsv.Size = New System.Drawing.Size(254, 18)
        Me.lbCsv.TabIndex = 15
        Me.lbCsv.Text = " Genera file Csv     su Desktop"
        Me.lbCsv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbFreez
        '
        Me.lbFreez.Location = New System.Drawing.Point(-1, 119)
        Me.lbFreez.Name = "lbFreez"
        Me.lbFreez.Size = New System.Drawing.Size(254, 18)
        Me.lbFreez.TabIndex = 16
        Me.lbFreez.Text = " Congela/libera col. corrente"
        Me.lbFreez.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbStampa
        '
        Me.lbStampa.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbStampa.Location = New System.Drawing.Point(-1, 285)
        Me.lbStampa.Name = "lbStampa"
        Me.lbStampa.Size = New System.Drawing.Size(254, 18)
        Me.lbStampa.TabIndex = 17
        Me.lbStampa.Text = " Stampa (su stampante predefinita di windows)"
        Me.lbStampa.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbLista
        '
        Me.lbLista.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbLista.Location = New System.Drawing.Point(-1, 232)
        Me.lbLista.Name = "lbLista"
        Me.lbLista.Size = New System.Drawing.Size(254, 18)
        Me.lbLista.TabIndex = 18
        Me.lbLista.Text = " Genera lista selezionata cli/forn/articoli"
        Me.lbLista.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbVaiAcolonna
        '
        Me.lbVaiAcolonna.Location = New System.Drawing.Point(-1, 45)
        Me.lbVaiAcolonna.Name = "lbVaiAcolonna"
        Me.lbVaiAcolonna.Size = New System.Drawing.Size(254, 18)
        Me.lbVaiAcolonna.TabIndex = 19
        Me.lbVaiAcolonna.Text = " Vai alla colonna                                (CTRL+\)"
        Me.lbVaiAcolonna.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FRMGRMENU
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(253, 416)
        Me.Controls.Add(Me.lbVaiAcolonna)
        Me.Controls.Add(Me.lbLista)
        Me.Controls.Add(Me.lbStampa)
        Me.Controls.Add(Me.lbFreez)
        Me.Controls.Add(Me.lbCsv)
        Me.Controls.Add(Me.lbSortEx)
        Me.Controls.Add(Me.cbGruppo)
        Me.Controls.Add(Me.lbAnteprima)
        Me.Controls.Add(Me.lbPdf)
        Me.Controls.Add(Me.lbRtf)
        Me.Controls.Add(Me.lbCancellaGruppo)
        Me.Controls.Add(Me.lbGruppoSalva)
        Me.Controls.Add(Me.lbEsplodi)
        Me.Controls.Add(Me.lbSort)
        Me.Controls.Add(Me.lbHtml)
        Me.Controls.Add(Me.lbEsci)
        Me.Controls.Add(Me.lbExcel)
        Me.Controls.Add(Me.lbConfigura)
        Me.Controls.Add(Me.lbTrova)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRMGRMENU"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "      Gestione griglia"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lbTrova As System.Windows.Forms.Label
    Public WithEvents lbConfigura As System.Windows.Forms.Label
    Public WithEvents lbExcel As System.Windows.Forms.Label
    Public WithEvents lbEsci As System.Windows.Forms.Label
    Public WithEvents lbHtml As System.Windows.Forms.Label
    Public WithEvents lbSort As System.Windows.Forms.Label
    Public WithEvents lbEsplodi As System.Windows.Forms.Label
    Public WithEvents lbGruppoSalva As System.Windows.Forms.Label
    Public WithEvents lbCancellaGruppo As System.Windows.Forms.Label
    Public WithEvents lbRtf As System.Windows.Forms.Label
    Public WithEvents lbPdf As System.Windows.Forms.Label
    Public WithEvents lbAnteprima As System.Windows.Forms.Label
    Public WithEvents cbGruppo As System.Windows.Forms.ComboBox
    Public WithEvents lbSortEx As System.Windows.Forms.Label
    Public WithEvents lbCsv As System.Windows.Forms.Label
    Public WithEvents lbFreez As System.Windows.Forms.Label
    Public WithEvents lbStampa As System.Windows.Forms.Label
    Public WithEvents lbLista As System.Windows.Forms.Label
    Public WithEvents lbVaiAcolonna As System.Windows.Forms.Label
End Class
