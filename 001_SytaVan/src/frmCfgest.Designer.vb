<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCfgest
    Inherits SytaVan.FRM__CHIL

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
        Me.SolnonexLabel1 = New SytaVan.NTSLabel
        Me.SolnonexLabel2 = New SytaVan.NTSLabel
        Me.SolnonexLabel3 = New SytaVan.NTSLabel
        Me.SolnonexLabel4 = New SytaVan.NTSLabel
        Me.SolnonexLabel5 = New SytaVan.NTSLabel
        Me.SolnonexLabel6 = New SytaVan.NTSLabel
        Me.SolnonexLabel7 = New SytaVan.NTSLabel
        Me.ckAllowNull = New SytaVan.NTSCheckBox
        Me.cmdCancel = New SytaVan.NTSButton
        Me.cmdOk = New SytaVan.NTSButton
        Me.edName = New SytaVan.NTSTextBoxStr
        Me.edText = New SytaVan.NTSTextBoxStr
        Me.edNomeCampo = New SytaVan.NTSTextBoxStr
        Me.edMin = New SytaVan.NTSTextBoxStr
        Me.edMax = New SytaVan.NTSTextBoxStr
        Me.edFormat = New SytaVan.NTSTextBoxStr
        Me.edValueCheck = New SytaVan.NTSTextBoxStr
        Me.edValueUnCheck = New SytaVan.NTSTextBoxStr
        Me.lbCtrlType = New SytaVan.NTSLabel
        Me.cbGridColType = New SytaVan.NTSComboBox
        Me.SolnonexPanel1 = New SytaVan.NTSPanel
        Me.SolnonexLabel12 = New SytaVan.NTSLabel
        Me.edCombo = New SytaVan.NTSMemoBox
        Me.edDatabase = New SytaVan.NTSTextBoxStr
        Me.edPrgZoom = New SytaVan.NTSTextBoxStr
        Me.SolnonexLabel13 = New SytaVan.NTSLabel
        Me.SolnonexLabel11 = New SytaVan.NTSLabel
        Me.edMaxLen = New SytaVan.NTSTextBoxNum
        Me.NTSLabel10 = New SytaVan.NTSLabel
        Me.SolnonexLabel9 = New SytaVan.NTSLabel
        Me.SolnonexLabel8 = New SytaVan.NTSLabel
        CType(Me.ckAllowNull.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edNomeCampo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edMin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edMax.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edValueCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edValueUnCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbGridColType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SolnonexPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SolnonexPanel1.SuspendLayout()
        CType(Me.edCombo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edDatabase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edPrgZoom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edMaxLen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmPopup
        '
        Me.frmPopup.Appearance.BackColor = System.Drawing.SystemColors.Info
        Me.frmPopup.Appearance.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.frmPopup.Appearance.Options.UseBackColor = True
        Me.frmPopup.Appearance.Options.UseImage = True
        '
        'SolnonexLabel1
        '
        Me.SolnonexLabel1.AutoSize = True
        Me.SolnonexLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SolnonexLabel1.Location = New System.Drawing.Point(4, 6)
        Me.SolnonexLabel1.Name = "SolnonexLabel1"
        Me.SolnonexLabel1.NTSDbField = ""
        Me.SolnonexLabel1.Size = New System.Drawing.Size(92, 13)
        Me.SolnonexLabel1.TabIndex = 0
        Me.SolnonexLabel1.Text = "Nome controllo"
        '
        'SolnonexLabel2
        '
        Me.SolnonexLabel2.AutoSize = True
        Me.SolnonexLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel2.Location = New System.Drawing.Point(262, 6)
        Me.SolnonexLabel2.Name = "SolnonexLabel2"
        Me.SolnonexLabel2.NTSDbField = ""
        Me.SolnonexLabel2.Size = New System.Drawing.Size(70, 13)
        Me.SolnonexLabel2.TabIndex = 1
        Me.SolnonexLabel2.Text = "Text/Caption"
        '
        'SolnonexLabel3
        '
        Me.SolnonexLabel3.AutoSize = True
        Me.SolnonexLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel3.Location = New System.Drawing.Point(4, 33)
        Me.SolnonexLabel3.Name = "SolnonexLabel3"
        Me.SolnonexLabel3.NTSDbField = ""
        Me.SolnonexLabel3.Size = New System.Drawing.Size(169, 13)
        Me.SolnonexLabel3.TabIndex = 2
        Me.SolnonexLabel3.Text = "Nome campo per messaggi utente"
        '
        'SolnonexLabel4
        '
        Me.SolnonexLabel4.AutoSize = True
        Me.SolnonexLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel4.Location = New System.Drawing.Point(4, 62)
        Me.SolnonexLabel4.Name = "SolnonexLabel4"
        Me.SolnonexLabel4.NTSDbField = ""
        Me.SolnonexLabel4.Size = New System.Drawing.Size(72, 13)
        Me.SolnonexLabel4.TabIndex = 3
        Me.SolnonexLabel4.Text = "Valore minimo"
        '
        'SolnonexLabel5
        '
        Me.SolnonexLabel5.AutoSize = True
        Me.SolnonexLabel5.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel5.Location = New System.Drawing.Point(262, 65)
        Me.SolnonexLabel5.Name = "SolnonexLabel5"
        Me.SolnonexLabel5.NTSDbField = ""
        Me.SolnonexLabel5.Size = New System.Drawing.Size(80, 13)
        Me.SolnonexLabel5.TabIndex = 4
        Me.SolnonexLabel5.Text = "Valore massimo"
        '
        'SolnonexLabel6
        '
        Me.SolnonexLabel6.AutoSize = True
        Me.SolnonexLabel6.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel6.Location = New System.Drawing.Point(4, 96)
        Me.SolnonexLabel6.Name = "SolnonexLabel6"
        Me.SolnonexLabel6.NTSDbField = ""
        Me.SolnonexLabel6.Size = New System.Drawing.Size(47, 13)
        Me.SolnonexLabel6.TabIndex = 5
        Me.SolnonexLabel6.Text = "Formato"
        '
        'SolnonexLabel7
        '
        Me.SolnonexLabel7.AutoSize = True
        Me.SolnonexLabel7.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel7.Location = New System.Drawing.Point(4, 130)
        Me.SolnonexLabel7.Name = "SolnonexLabel7"
        Me.SolnonexLabel7.NTSDbField = ""
        Me.SolnonexLabel7.Size = New System.Drawing.Size(113, 13)
        Me.SolnonexLabel7.TabIndex = 6
        Me.SolnonexLabel7.Text = "Valore Check/Uncheck"
        '
        'ckAllowNull
        '
        Me.ckAllowNull.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckAllowNull.Location = New System.Drawing.Point(264, 128)
        Me.ckAllowNull.Name = "ckAllowNull"
        Me.ckAllowNull.NTSCheckValue = "S"
        Me.ckAllowNull.NTSUnCheckValue = "N"
        Me.ckAllowNull.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckAllowNull.Properties.Appearance.Options.UseBackColor = True
        Me.ckAllowNull.Properties.Caption = "Accetta campo vuoto"
        Me.ckAllowNull.Size = New System.Drawing.Size(145, 19)
        Me.ckAllowNull.TabIndex = 8
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(273, 286)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(86, 20)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "&Annulla"
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(423, 286)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(86, 20)
        Me.cmdOk.TabIndex = 10
        Me.cmdOk.Text = "&Conferma"
        '
        'edName
        '
        Me.edName.Cursor = System.Windows.Forms.Cursors.Default
        Me.edName.Location = New System.Drawing.Point(102, 3)
        Me.edName.Name = "edName"
        Me.edName.NTSDbField = ""
        Me.edName.NTSForzaVisZoom = False
        Me.edName.NTSOldValue = ""
        Me.edName.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edName.Properties.Appearance.Options.UseBackColor = True
        Me.edName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edName.Properties.MaxLength = 65536
        Me.edName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edName.Size = New System.Drawing.Size(138, 20)
        Me.edName.TabIndex = 11
        '
        'edText
        '
        Me.edText.Cursor = System.Windows.Forms.Cursors.Default
        Me.edText.EditValue = "."
        Me.edText.Location = New System.Drawing.Point(348, 3)
        Me.edText.Name = "edText"
        Me.edText.NTSDbField = ""
        Me.edText.NTSForzaVisZoom = False
        Me.edText.NTSOldValue = "."
        Me.edText.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edText.Properties.Appearance.Options.UseBackColor = True
        Me.edText.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edText.Properties.MaxLength = 65536
        Me.edText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edText.Size = New System.Drawing.Size(152, 20)
        Me.edText.TabIndex = 12
        '
        'edNomeCampo
        '
        Me.edNomeCampo.Cursor = System.Windows.Forms.Cursors.Default
        Me.edNomeCampo.EditValue = "."
        Me.edNomeCampo.Location = New System.Drawing.Point(179, 30)
        Me.edNomeCampo.Name = "edNomeCampo"
        Me.edNomeCampo.NTSDbField = ""
        Me.edNomeCampo.NTSForzaVisZoom = False
        Me.edNomeCampo.NTSOldValue = "."
        Me.edNomeCampo.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edNomeCampo.Properties.Appearance.Options.UseBackColor = True
        Me.edNomeCampo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edNomeCampo.Properties.MaxLength = 65536
        Me.edNomeCampo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edNomeCampo.Size = New System.Drawing.Size(321, 20)
        Me.edNomeCampo.TabIndex = 13
        '
        'edMin
        '
        Me.edMin.Cursor = System.Windows.Forms.Cursors.Default
        Me.edMin.EditValue = "0"
        Me.edMin.Location = New System.Drawing.Point(88, 62)
        Me.edMin.Name = "edMin"
        Me.edMin.NTSDbField = ""
        Me.edMin.NTSForzaVisZoom = False
        Me.edMin.NTSOldValue = "0"
        Me.edMin.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edMin.Properties.Appearance.Options.UseBackColor = True
        Me.edMin.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edMin.Properties.MaxLength = 65536
        Me.edMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edMin.Size = New System.Drawing.Size(152, 20)
        Me.edMin.TabIndex = 14
        '
        'edMax
        '
        Me.edMax.Cursor = System.Windows.Forms.Cursors.Default
        Me.edMax.EditValue = "999999999"
        Me.edMax.Location = New System.Drawing.Point(348, 59)
        Me.edMax.Name = "edMax"
        Me.edMax.NTSDbField = ""
        Me.edMax.NTSForzaVisZoom = False
        Me.edMax.NTSOldValue = "999999999"
        Me.edMax.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edMax.Properties.Appearance.Options.UseBackColor = True
        Me.edMax.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edMax.Properties.MaxLength = 65536
        Me.edMax.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edMax.Size = New System.Drawing.Size(152, 20)
        Me.edMax.TabIndex = 15
        '
        'edFormat
        '
        Me.edFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.edFormat.EditValue = "#,##0.00"
        Me.edFormat.Location = New System.Drawing.Point(88, 94)
        Me.edFormat.Name = "edFormat"
        Me.edFormat.NTSDbField = ""
        Me.edFormat.NTSForzaVisZoom = False
        Me.edFormat.NTSOldValue = "#,##0.00"
        Me.edFormat.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edFormat.Properties.Appearance.Options.UseBackColor = True
        Me.edFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edFormat.Properties.MaxLength = 65536
        Me.edFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edFormat.Size = New System.Drawing.Size(152, 20)
        Me.edFormat.TabIndex = 16
        '
        'edValueCheck
        '
        Me.edValueCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.edValueCheck.EditValue = "S"
        Me.edValueCheck.Location = New System.Drawing.Point(148, 127)
        Me.edValueCheck.Name = "edValueCheck"
        Me.edValueCheck.NTSDbField = ""
        Me.edValueCheck.NTSForzaVisZoom = False
        Me.edValueCheck.NTSOldValue = "S"
        Me.edValueCheck.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edValueCheck.Properties.Appearance.Options.UseBackColor = True
        Me.edValueCheck.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edValueCheck.Properties.MaxLength = 65536
        Me.edValueCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edValueCheck.Size = New System.Drawing.Size(38, 20)
        Me.edValueCheck.TabIndex = 17
        '
        'edValueUnCheck
        '
        Me.edValueUnCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.edValueUnCheck.EditValue = "N"
        Me.edValueUnCheck.Location = New System.Drawing.Point(202, 127)
        Me.edValueUnCheck.Name = "edValueUnCheck"
        Me.edValueUnCheck.NTSDbField = ""
        Me.edValueUnCheck.NTSForzaVisZoom = False
        Me.edValueUnCheck.NTSOldValue = "N"
        Me.edValueUnCheck.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edValueUnCheck.Properties.Appearance.Options.UseBackColor = True
        Me.edValueUnCheck.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edValueUnCheck.Properties.MaxLength = 65536
        Me.edValueUnCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edValueUnCheck.Size = New System.Drawing.Size(38, 20)
        Me.edValueUnCheck.TabIndex = 18
        '
        'lbCtrlType
        '
        Me.lbCtrlType.BackColor = System.Drawing.Color.Transparent
        Me.lbCtrlType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbCtrlType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCtrlType.Location = New System.Drawing.Point(12, 9)
        Me.lbCtrlType.Name = "lbCtrlType"
        Me.lbCtrlType.NTSDbField = ""
        Me.lbCtrlType.Size = New System.Drawing.Size(236, 20)
        Me.lbCtrlType.TabIndex = 19
        '
        'cbGridColType
        '
        Me.cbGridColType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbGridColType.DataSource = Nothing
        Me.cbGridColType.DisplayMember = ""
        Me.cbGridColType.Location = New System.Drawing.Point(273, 9)
        Me.cbGridColType.Name = "cbGridColType"
        Me.cbGridColType.NTSDbField = ""
        Me.cbGridColType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbGridColType.Properties.DropDownRows = 30
        Me.cbGridColType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbGridColType.SelectedValue = ""
        Me.cbGridColType.Size = New System.Drawing.Size(236, 20)
        Me.cbGridColType.TabIndex = 20
        Me.cbGridColType.ValueMember = ""
        '
        'SolnonexPanel1
        '
        Me.SolnonexPanel1.AllowDrop = True
        Me.SolnonexPanel1.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexPanel1.Appearance.Options.UseBackColor = True
        Me.SolnonexPanel1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel12)
        Me.SolnonexPanel1.Controls.Add(Me.edCombo)
        Me.SolnonexPanel1.Controls.Add(Me.edDatabase)
        Me.SolnonexPanel1.Controls.Add(Me.edPrgZoom)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel13)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel11)
        Me.SolnonexPanel1.Controls.Add(Me.edMaxLen)
        Me.SolnonexPanel1.Controls.Add(Me.NTSLabel10)
        Me.SolnonexPanel1.Controls.Add(Me.edValueUnCheck)
        Me.SolnonexPanel1.Controls.Add(Me.edValueCheck)
        Me.SolnonexPanel1.Controls.Add(Me.edFormat)
        Me.SolnonexPanel1.Controls.Add(Me.edMax)
        Me.SolnonexPanel1.Controls.Add(Me.edMin)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel7)
        Me.SolnonexPanel1.Controls.Add(Me.edNomeCampo)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel6)
        Me.SolnonexPanel1.Controls.Add(Me.edText)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel4)
        Me.SolnonexPanel1.Controls.Add(Me.edName)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel3)
        Me.SolnonexPanel1.Controls.Add(Me.ckAllowNull)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel1)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel5)
        Me.SolnonexPanel1.Controls.Add(Me.SolnonexLabel2)
        Me.SolnonexPanel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.SolnonexPanel1.Location = New System.Drawing.Point(9, 40)
        Me.SolnonexPanel1.Name = "SolnonexPanel1"
        Me.SolnonexPanel1.Size = New System.Drawing.Size(509, 230)
        Me.SolnonexPanel1.TabIndex = 21
        Me.SolnonexPanel1.Text = "SolnonexPanel1"
        '
        'SolnonexLabel12
        '
        Me.SolnonexLabel12.AutoSize = True
        Me.SolnonexLabel12.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel12.Location = New System.Drawing.Point(261, 164)
        Me.SolnonexLabel12.Name = "SolnonexLabel12"
        Me.SolnonexLabel12.NTSDbField = ""
        Me.SolnonexLabel12.Size = New System.Drawing.Size(78, 52)
        Me.SolnonexLabel12.TabIndex = 28
        Me.SolnonexLabel12.Text = "Valori combo" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(uno per riga)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "formato:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "codice;descriz."
        '
        'edCombo
        '
        Me.edCombo.Cursor = System.Windows.Forms.Cursors.Default
        Me.edCombo.Location = New System.Drawing.Point(348, 161)
        Me.edCombo.Name = "edCombo"
        Me.edCombo.NTSDbField = ""
        Me.edCombo.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edCombo.Properties.Appearance.Options.UseBackColor = True
        Me.edCombo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edCombo.Size = New System.Drawing.Size(148, 55)
        Me.edCombo.TabIndex = 27
        '
        'edDatabase
        '
        Me.edDatabase.Cursor = System.Windows.Forms.Cursors.Default
        Me.edDatabase.Location = New System.Drawing.Point(102, 193)
        Me.edDatabase.Name = "edDatabase"
        Me.edDatabase.NTSDbField = ""
        Me.edDatabase.NTSForzaVisZoom = False
        Me.edDatabase.NTSOldValue = ""
        Me.edDatabase.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edDatabase.Properties.Appearance.Options.UseBackColor = True
        Me.edDatabase.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edDatabase.Properties.MaxLength = 65536
        Me.edDatabase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edDatabase.Size = New System.Drawing.Size(137, 20)
        Me.edDatabase.TabIndex = 26
        '
        'edPrgZoom
        '
        Me.edPrgZoom.Cursor = System.Windows.Forms.Cursors.Default
        Me.edPrgZoom.Location = New System.Drawing.Point(102, 161)
        Me.edPrgZoom.Name = "edPrgZoom"
        Me.edPrgZoom.NTSDbField = ""
        Me.edPrgZoom.NTSForzaVisZoom = False
        Me.edPrgZoom.NTSOldValue = ""
        Me.edPrgZoom.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edPrgZoom.Properties.Appearance.Options.UseBackColor = True
        Me.edPrgZoom.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edPrgZoom.Properties.MaxLength = 65536
        Me.edPrgZoom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edPrgZoom.Size = New System.Drawing.Size(138, 20)
        Me.edPrgZoom.TabIndex = 24
        '
        'SolnonexLabel13
        '
        Me.SolnonexLabel13.AutoSize = True
        Me.SolnonexLabel13.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel13.Location = New System.Drawing.Point(4, 187)
        Me.SolnonexLabel13.Name = "SolnonexLabel13"
        Me.SolnonexLabel13.NTSDbField = ""
        Me.SolnonexLabel13.Size = New System.Drawing.Size(97, 26)
        Me.SolnonexLabel13.TabIndex = 23
        Me.SolnonexLabel13.Text = """TABELLA.CAMPO""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "del database (*)"
        '
        'SolnonexLabel11
        '
        Me.SolnonexLabel11.AutoSize = True
        Me.SolnonexLabel11.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel11.Location = New System.Drawing.Point(3, 164)
        Me.SolnonexLabel11.Name = "SolnonexLabel11"
        Me.SolnonexLabel11.NTSDbField = ""
        Me.SolnonexLabel11.Size = New System.Drawing.Size(83, 13)
        Me.SolnonexLabel11.TabIndex = 21
        Me.SolnonexLabel11.Text = "Progr. Zoom (*)"
        '
        'edMaxLen
        '
        Me.edMaxLen.Cursor = System.Windows.Forms.Cursors.Default
        Me.edMaxLen.EditValue = "0"
        Me.edMaxLen.Location = New System.Drawing.Point(348, 93)
        Me.edMaxLen.Name = "edMaxLen"
        Me.edMaxLen.NTSDbField = ""
        Me.edMaxLen.NTSFormat = "0"
        Me.edMaxLen.NTSForzaVisZoom = False
        Me.edMaxLen.NTSOldValue = ""
        Me.edMaxLen.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edMaxLen.Properties.Appearance.Options.UseBackColor = True
        Me.edMaxLen.Properties.Appearance.Options.UseTextOptions = True
        Me.edMaxLen.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.edMaxLen.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edMaxLen.Properties.MaxLength = 65536
        Me.edMaxLen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edMaxLen.Size = New System.Drawing.Size(152, 20)
        Me.edMaxLen.TabIndex = 20
        '
        'NTSLabel10
        '
        Me.NTSLabel10.AutoSize = True
        Me.NTSLabel10.BackColor = System.Drawing.Color.Transparent
        Me.NTSLabel10.Location = New System.Drawing.Point(261, 97)
        Me.NTSLabel10.Name = "NTSLabel10"
        Me.NTSLabel10.NTSDbField = ""
        Me.NTSLabel10.Size = New System.Drawing.Size(85, 13)
        Me.NTSLabel10.TabIndex = 19
        Me.NTSLabel10.Text = "Lunghezza max."
        '
        'SolnonexLabel9
        '
        Me.SolnonexLabel9.AutoSize = True
        Me.SolnonexLabel9.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel9.Location = New System.Drawing.Point(9, 269)
        Me.SolnonexLabel9.Name = "SolnonexLabel9"
        Me.SolnonexLabel9.NTSDbField = ""
        Me.SolnonexLabel9.Size = New System.Drawing.Size(203, 39)
        Me.SolnonexLabel9.TabIndex = 22
        Me.SolnonexLabel9.Text = "ATTENZIONE: per le colonne della griglia " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "il 'nome controllo' deve essere uguale" & _
            " al " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "nome della colonna nel database"
        '
        'SolnonexLabel8
        '
        Me.SolnonexLabel8.AutoSize = True
        Me.SolnonexLabel8.BackColor = System.Drawing.Color.Transparent
        Me.SolnonexLabel8.ForeColor = System.Drawing.Color.Red
        Me.SolnonexLabel8.Location = New System.Drawing.Point(276, 270)
        Me.SolnonexLabel8.Name = "SolnonexLabel8"
        Me.SolnonexLabel8.NTSDbField = ""
        Me.SolnonexLabel8.Size = New System.Drawing.Size(233, 13)
        Me.SolnonexLabel8.TabIndex = 23
        Me.SolnonexLabel8.Text = "TUTTI I CAMPI SENZA (*) SONO OBBLIGATORI"
        '
        'frmCfgest
        '
        Me.ClientSize = New System.Drawing.Size(521, 313)
        Me.Controls.Add(Me.SolnonexLabel8)
        Me.Controls.Add(Me.SolnonexLabel9)
        Me.Controls.Add(Me.SolnonexPanel1)
        Me.Controls.Add(Me.cbGridColType)
        Me.Controls.Add(Me.lbCtrlType)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCfgest"
        Me.Text = "INSERIMENTO NUOVO CONTROLLO"
        CType(Me.ckAllowNull.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edNomeCampo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edMin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edMax.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edValueCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edValueUnCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbGridColType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SolnonexPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SolnonexPanel1.ResumeLayout(False)
        Me.SolnonexPanel1.PerformLayout()
        CType(Me.edCombo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edDatabase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edPrgZoom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edMaxLen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents SolnonexLabel3 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel4 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel5 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel6 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel7 As SytaVan.NTSLabel
    Public WithEvents ckAllowNull As SytaVan.NTSCheckBox
    Public WithEvents cmdCancel As SytaVan.NTSButton
    Public WithEvents cmdOk As SytaVan.NTSButton
    Public WithEvents edName As SytaVan.NTSTextBoxStr
    Public WithEvents edText As SytaVan.NTSTextBoxStr
    Public WithEvents edNomeCampo As SytaVan.NTSTextBoxStr
    Public WithEvents edMin As SytaVan.NTSTextBoxStr
    Public WithEvents edMax As SytaVan.NTSTextBoxStr
    Public WithEvents edFormat As SytaVan.NTSTextBoxStr
    Public WithEvents edValueCheck As SytaVan.NTSTextBoxStr
    Public WithEvents edValueUnCheck As SytaVan.NTSTextBoxStr
    Public WithEvents lbCtrlType As SytaVan.NTSLabel
    Public WithEvents cbGridColType As SytaVan.NTSComboBox
    Public WithEvents SolnonexPanel1 As SytaVan.NTSPanel
    Public WithEvents SolnonexLabel2 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel1 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel9 As SytaVan.NTSLabel
    Public WithEvents edMaxLen As SytaVan.NTSTextBoxNum
    Public WithEvents NTSLabel10 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel8 As SytaVan.NTSLabel
    Public WithEvents edDatabase As SytaVan.NTSTextBoxStr
    Public WithEvents edPrgZoom As SytaVan.NTSTextBoxStr
    Public WithEvents SolnonexLabel13 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel11 As SytaVan.NTSLabel
    Public WithEvents SolnonexLabel12 As SytaVan.NTSLabel
    Public WithEvents edCombo As SytaVan.NTSMemoBox
End Class
