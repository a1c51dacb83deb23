Partial Public Class FRM__PRND

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "InitDesign"

    Public WithEvents cmdOk As SytaVan.NTSButton
    Public WithEvents cmdCancel As SytaVan.NTSButton
    Public WithEvents cbPrinter As SytaVan.NTSComboBox
    Public WithEvents lbPrinter As SytaVan.NTSLabel
    Public WithEvents lbCopie As SytaVan.NTSLabel
    Public WithEvents lbCarta As SytaVan.NTSLabel
    Public WithEvents edCopie As SytaVan.NTSTextBoxNum
    Public WithEvents cbCarta As SytaVan.NTSComboBox
    Public WithEvents ckColori As SytaVan.NTSCheckBox
    Public WithEvents ckOrizzontale As SytaVan.NTSCheckBox
    Public WithEvents lbCassetto As SytaVan.NTSLabel
    Public WithEvents cbCassetto As SytaVan.NTSComboBox
    Public WithEvents pnSx As SytaVan.NTSPanel
    Public WithEvents lbFronteretro As SytaVan.NTSLabel
    Public WithEvents cbFronteretro As SytaVan.NTSComboBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOk = New SytaVan.NTSButton
        Me.cmdCancel = New SytaVan.NTSButton
        Me.cbPrinter = New SytaVan.NTSComboBox
        Me.lbPrinter = New SytaVan.NTSLabel
        Me.lbCopie = New SytaVan.NTSLabel
        Me.lbCarta = New SytaVan.NTSLabel
        Me.edCopie = New SytaVan.NTSTextBoxNum
        Me.cbCarta = New SytaVan.NTSComboBox
        Me.ckColori = New SytaVan.NTSCheckBox
        Me.ckOrizzontale = New SytaVan.NTSCheckBox
        Me.lbCassetto = New SytaVan.NTSLabel
        Me.cbCassetto = New SytaVan.NTSComboBox
        Me.pnSx = New SytaVan.NTSPanel
        Me.cbFronteretro = New SytaVan.NTSComboBox
        Me.lbFronteretro = New SytaVan.NTSLabel
        CType(Me.dttSmartArt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbPrinter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edCopie.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbCarta.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckColori.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckOrizzontale.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbCassetto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnSx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnSx.SuspendLayout()
        CType(Me.cbFronteretro.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'cmdOk
        '
        Me.cmdOk.ImagePath = ""
        Me.cmdOk.ImageText = ""
        Me.cmdOk.Location = New System.Drawing.Point(323, 3)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.NTSContextMenu = Nothing
        Me.cmdOk.Size = New System.Drawing.Size(75, 24)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "&Ok"
        '
        'cmdCancel
        '
        Me.cmdCancel.ImagePath = ""
        Me.cmdCancel.ImageText = ""
        Me.cmdCancel.Location = New System.Drawing.Point(323, 33)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.NTSContextMenu = Nothing
        Me.cmdCancel.Size = New System.Drawing.Size(75, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Annulla"
        '
        'cbPrinter
        '
        Me.cbPrinter.DataSource = Nothing
        Me.cbPrinter.DisplayMember = ""
        Me.cbPrinter.Location = New System.Drawing.Point(97, 3)
        Me.cbPrinter.Name = "cbPrinter"
        Me.cbPrinter.NTSDbField = ""
        Me.cbPrinter.Properties.AutoHeight = False
        Me.cbPrinter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbPrinter.Properties.DropDownRows = 30
        Me.cbPrinter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbPrinter.SelectedValue = ""
        Me.cbPrinter.Size = New System.Drawing.Size(213, 20)
        Me.cbPrinter.TabIndex = 3
        Me.cbPrinter.ValueMember = ""
        '
        'lbPrinter
        '
        Me.lbPrinter.AutoSize = True
        Me.lbPrinter.BackColor = System.Drawing.Color.Transparent
        Me.lbPrinter.Location = New System.Drawing.Point(3, 6)
        Me.lbPrinter.Name = "lbPrinter"
        Me.lbPrinter.NTSDbField = ""
        Me.lbPrinter.Size = New System.Drawing.Size(59, 13)
        Me.lbPrinter.TabIndex = 4
        Me.lbPrinter.Text = "Stampante"
        Me.lbPrinter.Tooltip = ""
        Me.lbPrinter.UseMnemonic = False
        '
        'lbCopie
        '
        Me.lbCopie.AutoSize = True
        Me.lbCopie.BackColor = System.Drawing.Color.Transparent
        Me.lbCopie.Location = New System.Drawing.Point(3, 32)
        Me.lbCopie.Name = "lbCopie"
        Me.lbCopie.NTSDbField = ""
        Me.lbCopie.Size = New System.Drawing.Size(83, 13)
        Me.lbCopie.TabIndex = 5
        Me.lbCopie.Text = "Numero di copie"
        Me.lbCopie.Tooltip = ""
        Me.lbCopie.UseMnemonic = False
        '
        'lbCarta
        '
        Me.lbCarta.AutoSize = True
        Me.lbCarta.BackColor = System.Drawing.Color.Transparent
        Me.lbCarta.Location = New System.Drawing.Point(3, 58)
        Me.lbCarta.Name = "lbCarta"
        Me.lbCarta.NTSDbField = ""
        Me.lbCarta.Size = New System.Drawing.Size(75, 13)
        Me.lbCarta.TabIndex = 6
        Me.lbCarta.Text = "Formato carta"
        Me.lbCarta.Tooltip = ""
        Me.lbCarta.UseMnemonic = False
        '
        'edCopie
        '
        Me.edCopie.Location = New System.Drawing.Point(97, 29)
        Me.edCopie.Name = "edCopie"
        Me.edCopie.NTSDbField = ""
        Me.edCopie.NTSFormat = "0"
        Me.edCopie.NTSForzaVisZoom = False
        Me.edCopie.NTSOldValue = ""
        Me.edCopie.Properties.Appearance.Options.UseTextOptions = True
        Me.edCopie.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.edCopie.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        Me.edCopie.Properties.AppearanceDisabled.Options.UseForeColor = True
        Me.edCopie.Properties.AutoHeight = False
        Me.edCopie.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edCopie.Properties.MaxLength = 65536
        Me.edCopie.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edCopie.Size = New System.Drawing.Size(54, 20)
        Me.edCopie.TabIndex = 7
        '
        'cbCarta
        '
        Me.cbCarta.DataSource = Nothing
        Me.cbCarta.DisplayMember = ""
        Me.cbCarta.Location = New System.Drawing.Point(97, 55)
        Me.cbCarta.Name = "cbCarta"
        Me.cbCarta.NTSDbField = ""
        Me.cbCarta.Properties.AutoHeight = False
        Me.cbCarta.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbCarta.Properties.DropDownRows = 30
        Me.cbCarta.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbCarta.SelectedValue = ""
        Me.cbCarta.Size = New System.Drawing.Size(54, 20)
        Me.cbCarta.TabIndex = 8
        Me.cbCarta.ValueMember = ""
        '
        'ckColori
        '
        Me.ckColori.Location = New System.Drawing.Point(6, 163)
        Me.ckColori.Name = "ckColori"
        Me.ckColori.NTSCheckValue = "S"
        Me.ckColori.NTSUnCheckValue = "N"
        Me.ckColori.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckColori.Properties.Appearance.Options.UseBackColor = True
        Me.ckColori.Properties.AutoHeight = False
        Me.ckColori.Properties.Caption = "Stampa a colori"
        Me.ckColori.Size = New System.Drawing.Size(145, 21)
        Me.ckColori.TabIndex = 9
        '
        'ckOrizzontale
        '
        Me.ckOrizzontale.Location = New System.Drawing.Point(6, 136)
        Me.ckOrizzontale.Name = "ckOrizzontale"
        Me.ckOrizzontale.NTSCheckValue = "S"
        Me.ckOrizzontale.NTSUnCheckValue = "N"
        Me.ckOrizzontale.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckOrizzontale.Properties.Appearance.Options.UseBackColor = True
        Me.ckOrizzontale.Properties.AutoHeight = False
        Me.ckOrizzontale.Properties.Caption = "Stampa orizzontale"
        Me.ckOrizzontale.Size = New System.Drawing.Size(145, 21)
        Me.ckOrizzontale.TabIndex = 10
        '
        'lbCassetto
        '
        Me.lbCassetto.AutoSize = True
        Me.lbCassetto.BackColor = System.Drawing.Color.Transparent
        Me.lbCassetto.Location = New System.Drawing.Point(3, 84)
        Me.lbCassetto.Name = "lbCassetto"
        Me.lbCassetto.NTSDbField = ""
        Me.lbCassetto.Size = New System.Drawing.Size(73, 13)
        Me.lbCassetto.TabIndex = 11
        Me.lbCassetto.Text = "Alimentazione"
        Me.lbCassetto.Tooltip = ""
        Me.lbCassetto.UseMnemonic = False
        '
        'cbCassetto
        '
        Me.cbCassetto.DataSource = Nothing
        Me.cbCassetto.DisplayMember = ""
        Me.cbCassetto.Location = New System.Drawing.Point(97, 81)
        Me.cbCassetto.Name = "cbCassetto"
        Me.cbCassetto.NTSDbField = ""
        Me.cbCassetto.Properties.AutoHeight = False
        Me.cbCassetto.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbCassetto.Properties.DropDownRows = 30
        Me.cbCassetto.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbCassetto.SelectedValue = ""
        Me.cbCassetto.Size = New System.Drawing.Size(213, 20)
        Me.cbCassetto.TabIndex = 12
        Me.cbCassetto.ValueMember = ""
        '
        'pnSx
        '
        Me.pnSx.AllowDrop = True
        Me.pnSx.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.pnSx.Appearance.Options.UseBackColor = True
        Me.pnSx.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnSx.Controls.Add(Me.cbFronteretro)
        Me.pnSx.Controls.Add(Me.lbFronteretro)
        Me.pnSx.Controls.Add(Me.lbPrinter)
        Me.pnSx.Controls.Add(Me.cbCassetto)
        Me.pnSx.Controls.Add(Me.cbPrinter)
        Me.pnSx.Controls.Add(Me.lbCassetto)
        Me.pnSx.Controls.Add(Me.lbCopie)
        Me.pnSx.Controls.Add(Me.ckOrizzontale)
        Me.pnSx.Controls.Add(Me.lbCarta)
        Me.pnSx.Controls.Add(Me.ckColori)
        Me.pnSx.Controls.Add(Me.edCopie)
        Me.pnSx.Controls.Add(Me.cbCarta)
        Me.pnSx.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnSx.Location = New System.Drawing.Point(0, 0)
        Me.pnSx.Name = "pnSx"
        Me.pnSx.NTSActiveTrasparency = True
        Me.pnSx.Size = New System.Drawing.Size(317, 188)
        Me.pnSx.TabIndex = 13
        Me.pnSx.Text = "NtsPanel1"
        '
        'cbFronteretro
        '
        Me.cbFronteretro.DataSource = Nothing
        Me.cbFronteretro.DisplayMember = ""
        Me.cbFronteretro.Location = New System.Drawing.Point(97, 107)
        Me.cbFronteretro.Name = "cbFronteretro"
        Me.cbFronteretro.NTSDbField = ""
        Me.cbFronteretro.Properties.AutoHeight = False
        Me.cbFronteretro.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbFronteretro.Properties.DropDownRows = 30
        Me.cbFronteretro.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbFronteretro.SelectedValue = ""
        Me.cbFronteretro.Size = New System.Drawing.Size(213, 20)
        Me.cbFronteretro.TabIndex = 14
        Me.cbFronteretro.ValueMember = ""
        '
        'lbFronteretro
        '
        Me.lbFronteretro.AutoSize = True
        Me.lbFronteretro.BackColor = System.Drawing.Color.Transparent
        Me.lbFronteretro.Location = New System.Drawing.Point(3, 110)
        Me.lbFronteretro.Name = "lbFronteretro"
        Me.lbFronteretro.NTSDbField = ""
        Me.lbFronteretro.Size = New System.Drawing.Size(67, 13)
        Me.lbFronteretro.TabIndex = 13
        Me.lbFronteretro.Text = "Fronte/retro"
        Me.lbFronteretro.Tooltip = ""
        Me.lbFronteretro.UseMnemonic = False
        '
        'FRM__PRND
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 188)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnSx)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FRM__PRND"
        Me.Text = "SELEZIONA STAMPANTE"
        CType(Me.dttSmartArt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbPrinter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edCopie.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbCarta.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckColori.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckOrizzontale.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbCassetto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnSx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnSx.ResumeLayout(False)
        Me.pnSx.PerformLayout()
        CType(Me.cbFronteretro.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
