Partial Class FRM__MEMO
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

    Public WithEvents pnBottom As NTSPanel
    Public WithEvents pnTop As NTSPanel
    Public WithEvents cmdOk As NTSButton
    Public WithEvents edMemo As NTSMemoBox
    Public WithEvents edTmp As NTSTextBoxStr

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnBottom = New SytaVan.NTSPanel
        Me.cmdOk = New SytaVan.NTSButton
        Me.pnTop = New SytaVan.NTSPanel
        Me.edTmp = New SytaVan.NTSTextBoxStr
        Me.edMemo = New SytaVan.NTSMemoBox
        CType(Me.dttSmartArt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnBottom.SuspendLayout()
        CType(Me.pnTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnTop.SuspendLayout()
        CType(Me.edTmp.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'pnBottom
        '
        Me.pnBottom.AllowDrop = True
        Me.pnBottom.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.pnBottom.Appearance.Options.UseBackColor = True
        Me.pnBottom.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnBottom.Controls.Add(Me.cmdOk)
        Me.pnBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnBottom.Location = New System.Drawing.Point(0, 154)
        Me.pnBottom.Name = "pnBottom"
        Me.pnBottom.NTSActiveTrasparency = True
        Me.pnBottom.Size = New System.Drawing.Size(535, 31)
        Me.pnBottom.TabIndex = 0
        '
        'cmdOk
        '
        Me.cmdOk.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmdOk.ImageText = ""
        Me.cmdOk.Location = New System.Drawing.Point(0, 0)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.NTSContextMenu = Nothing
        Me.cmdOk.Size = New System.Drawing.Size(535, 30)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "Chiudi"
        '
        'pnTop
        '
        Me.pnTop.AllowDrop = True
        Me.pnTop.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.pnTop.Appearance.Options.UseBackColor = True
        Me.pnTop.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnTop.Controls.Add(Me.edTmp)
        Me.pnTop.Controls.Add(Me.edMemo)
        Me.pnTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnTop.Location = New System.Drawing.Point(0, 0)
        Me.pnTop.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat
        Me.pnTop.LookAndFeel.UseDefaultLookAndFeel = False
        Me.pnTop.Name = "pnTop"
        Me.pnTop.NTSActiveTrasparency = True
        Me.pnTop.Size = New System.Drawing.Size(535, 154)
        Me.pnTop.TabIndex = 1
        '
        'edTmp
        '
        Me.edTmp.EditValue = ""
        Me.edTmp.Location = New System.Drawing.Point(0, 0)
        Me.edTmp.Name = "edTmp"
        Me.edTmp.NTSDbField = ""
        Me.edTmp.NTSForzaVisZoom = False
        Me.edTmp.NTSOldValue = ""
        Me.edTmp.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        Me.edTmp.Properties.AppearanceDisabled.Options.UseForeColor = True
        Me.edTmp.Properties.AutoHeight = False
        Me.edTmp.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.edTmp.Properties.MaxLength = 65536
        Me.edTmp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edTmp.Size = New System.Drawing.Size(0, 0)
        Me.edTmp.TabIndex = 1
        Me.edTmp.TextStr = ""
        '
        'edMemo
        '
        Me.edMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.edMemo.Location = New System.Drawing.Point(0, 0)
        Me.edMemo.Name = "edMemo"
        Me.edMemo.NTSDbField = ""
        Me.edMemo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edMemo.Size = New System.Drawing.Size(535, 154)
        Me.edMemo.TabIndex = 0
        '
        'FRM__MEMO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 185)
        Me.Controls.Add(Me.pnTop)
        Me.Controls.Add(Me.pnBottom)
        Me.MinimizeBox = False
        Me.Name = "FRM__MEMO"
        Me.Text = "NTSBIGBOX"
        CType(Me.dttSmartArt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnBottom.ResumeLayout(False)
        CType(Me.pnTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnTop.ResumeLayout(False)
        CType(Me.edTmp.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
