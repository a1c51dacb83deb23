Partial Class fmGriFind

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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdTrova = New SytaVan.NTSButton
        Me.cmdCancel = New SytaVan.NTSButton
        Me.edFind = New SytaVan.NTSTextBoxStr
        Me.label1 = New SytaVan.NTSLabel
        Me.label2 = New SytaVan.NTSLabel
        Me.liColumn = New SytaVan.NTSListBox
        Me.lbRighe = New SytaVan.NTSLabel
        CType(Me.edFind.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.liColumn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmPopup
        '
        Me.frmPopup.Appearance.BackColor = System.Drawing.SystemColors.Info
        Me.frmPopup.Appearance.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.frmPopup.Appearance.Options.UseBackColor = True
        Me.frmPopup.Appearance.Options.UseImage = True
        '
        'cmdTrova
        '
        Me.cmdTrova.Location = New System.Drawing.Point(157, 262)
        Me.cmdTrova.Name = "cmdTrova"
        Me.cmdTrova.Size = New System.Drawing.Size(76, 23)
        Me.cmdTrova.TabIndex = 1
        Me.cmdTrova.Text = "&Trova"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(239, 262)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Annulla"
        '
        'edFind
        '
        Me.edFind.Cursor = System.Windows.Forms.Cursors.Default
        Me.edFind.Location = New System.Drawing.Point(14, 234)
        Me.edFind.Name = "edFind"
        Me.edFind.NTSDbField = ""
        Me.edFind.NTSForzaVisZoom = False
        Me.edFind.NTSOldValue = ""
        Me.edFind.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edFind.Properties.Appearance.Options.UseBackColor = True
        Me.edFind.Properties.MaxLength = 65536
        Me.edFind.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edFind.Size = New System.Drawing.Size(301, 20)
        Me.edFind.TabIndex = 0
        '
        'label1
        '
        Me.label1.BackColor = System.Drawing.Color.Transparent
        Me.label1.Location = New System.Drawing.Point(13, 206)
        Me.label1.Name = "label1"
        Me.label1.NTSDbField = ""
        Me.label1.Size = New System.Drawing.Size(302, 36)
        Me.label1.TabIndex = 4
        Me.label1.Text = "Testo da cercare nella colonna corrente: " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(CTRL+" & _
            "F per proseguire la ricerca)"
        '
        'label2
        '
        Me.label2.BackColor = System.Drawing.Color.Transparent
        Me.label2.Location = New System.Drawing.Point(12, 9)
        Me.label2.Name = "label2"
        Me.label2.NTSDbField = ""
        Me.label2.Size = New System.Drawing.Size(95, 126)
        Me.label2.TabIndex = 7
        Me.label2.Text = ("Vai alla colonna:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(pe" & _
        "r ricerca rapida" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)) & "CTRL+\ " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "con focus su griglia: " & _
        Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "la ricerca parte da" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "colonna corr" & _
            "ente)"
        '
        'liColumn
        '
        Me.liColumn.Appearance.BackColor = System.Drawing.Color.White
        Me.liColumn.Appearance.Options.UseBackColor = True
        Me.liColumn.Cursor = System.Windows.Forms.Cursors.Default
        Me.liColumn.ItemHeight = 14
        Me.liColumn.Location = New System.Drawing.Point(105, 10)
        Me.liColumn.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.liColumn.Name = "liColumn"
        Me.liColumn.NTSDbField = ""
        Me.liColumn.Size = New System.Drawing.Size(210, 186)
        Me.liColumn.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.liColumn.TabIndex = 5
        '
        'lbRighe
        '
        Me.lbRighe.BackColor = System.Drawing.Color.Transparent
        Me.lbRighe.Location = New System.Drawing.Point(13, 270)
        Me.lbRighe.Name = "lbRighe"
        Me.lbRighe.NTSDbField = ""
        Me.lbRighe.Size = New System.Drawing.Size(133, 12)
        Me.lbRighe.TabIndex = 8
        Me.lbRighe.Text = "N° righe: 0"
        '
        'fmGriFind
        '
        Me.AcceptButton = Me.cmdTrova
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(327, 291)
        Me.Controls.Add(Me.lbRighe)
        Me.Controls.Add(Me.edFind)
        Me.Controls.Add(Me.liColumn)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdTrova)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "fmGriFind"
        Me.Text = "Gestione griglia: trova"
        CType(Me.edFind.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.liColumn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdTrova As NTSButton
    Public WithEvents cmdCancel As NTSButton
    Public WithEvents edFind As NTSTextBoxStr
    Public WithEvents label1 As NTSLabel
    Public WithEvents label2 As NTSLabel
    Public WithEvents liColumn As NTSListBox
    Public WithEvents lbRighe As NTSLabel
End Class
