Partial Class FRMISGREX

#Region " Windows Form Designer generated code "

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Windows Form Designer
    'E' possibile modificarla utilizzando Windows Form Designer.  
    'Non utilizzare l'editor del codice.
    Public WithEvents cmdCancel As SytaVan.NTSButton
    Public WithEvents cmdConfig As SytaVan.NTSButton
    Public WithEvents cmdExpXLS As SytaVan.NTSButton
    Public WithEvents cmdExpHTML As SytaVan.NTSButton
    Public WithEvents cmdExpCSV As SytaVan.NTSButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdCancel = New SytaVan.NTSButton
        Me.cmdConfig = New SytaVan.NTSButton
        Me.cmdExpXLS = New SytaVan.NTSButton
        Me.cmdExpHTML = New SytaVan.NTSButton
        Me.cmdExpCSV = New SytaVan.NTSButton
        Me.SuspendLayout()
        '
        'frmPopup
        '
        Me.frmPopup.Appearance.BackColor = System.Drawing.SystemColors.Info
        Me.frmPopup.Appearance.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.frmPopup.Appearance.Options.UseBackColor = True
        Me.frmPopup.Appearance.Options.UseImage = True
        '
        'frmAuto
        '
        Me.frmAuto.Appearance.BackColor = System.Drawing.Color.Black
        Me.frmAuto.Appearance.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.frmAuto.Appearance.Options.UseBackColor = True
        Me.frmAuto.Appearance.Options.UseImage = True
        '
        'cmdCancel
        '
        Me.cmdCancel.ImageText = ""
        Me.cmdCancel.Location = New System.Drawing.Point(12, 204)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.NTSContextMenu = Nothing
        Me.cmdCancel.Size = New System.Drawing.Size(165, 26)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Annulla"
        '
        'cmdConfig
        '
        Me.cmdConfig.ImageText = ""
        Me.cmdConfig.Location = New System.Drawing.Point(12, 12)
        Me.cmdConfig.Name = "cmdConfig"
        Me.cmdConfig.NTSContextMenu = Nothing
        Me.cmdConfig.Size = New System.Drawing.Size(165, 26)
        Me.cmdConfig.TabIndex = 3
        Me.cmdConfig.Text = "Configura griglia"
        '
        'cmdExpXLS
        '
        Me.cmdExpXLS.ImageText = ""
        Me.cmdExpXLS.Location = New System.Drawing.Point(12, 69)
        Me.cmdExpXLS.Name = "cmdExpXLS"
        Me.cmdExpXLS.NTSContextMenu = Nothing
        Me.cmdExpXLS.Size = New System.Drawing.Size(165, 26)
        Me.cmdExpXLS.TabIndex = 4
        Me.cmdExpXLS.Text = "Esporta in formato XLS"
        '
        'cmdExpHTML
        '
        Me.cmdExpHTML.ImageText = ""
        Me.cmdExpHTML.Location = New System.Drawing.Point(12, 110)
        Me.cmdExpHTML.Name = "cmdExpHTML"
        Me.cmdExpHTML.NTSContextMenu = Nothing
        Me.cmdExpHTML.Size = New System.Drawing.Size(165, 26)
        Me.cmdExpHTML.TabIndex = 5
        Me.cmdExpHTML.Text = "Esporta in formato HTML"
        '
        'cmdExpCSV
        '
        Me.cmdExpCSV.ImageText = ""
        Me.cmdExpCSV.Location = New System.Drawing.Point(12, 151)
        Me.cmdExpCSV.Name = "cmdExpCSV"
        Me.cmdExpCSV.NTSContextMenu = Nothing
        Me.cmdExpCSV.Size = New System.Drawing.Size(165, 26)
        Me.cmdExpCSV.TabIndex = 6
        Me.cmdExpCSV.Text = "Esporta in formato CSV"
        '
        'FRMISGREX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(190, 242)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdExpCSV)
        Me.Controls.Add(Me.cmdExpHTML)
        Me.Controls.Add(Me.cmdExpXLS)
        Me.Controls.Add(Me.cmdConfig)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FRMISGREX"
        Me.Text = "GESTIONE GRIGLIA"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
