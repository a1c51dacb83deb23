<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRMMSGBOX
    Inherits SytaVan.FRM__CHIL

#Region "Rappresentazione schermate"
    Public WithEvents lbMsg As SytaVan.NTSLabel
    Public WithEvents cmdYes As SytaVan.NTSButton
    Public WithEvents cmdNo As SytaVan.NTSButton
    Public WithEvents cmdOk As SytaVan.NTSButton
    Public WithEvents cmdCancel As SytaVan.NTSButton
    Public WithEvents edInput As SytaVan.NTSTextBoxStr
    Friend WithEvents pnMsg As SytaVan.NTSPanel
    Public WithEvents cmdStack As SytaVan.NTSButton

    Private Sub InitializeComponent()
        Me.lbMsg = New SytaVan.NTSLabel
        Me.cmdOk = New SytaVan.NTSButton
        Me.cmdYes = New SytaVan.NTSButton
        Me.cmdNo = New SytaVan.NTSButton
        Me.cmdCancel = New SytaVan.NTSButton
        Me.edInput = New SytaVan.NTSTextBoxStr
        Me.pnMsg = New SytaVan.NTSPanel
        Me.cmdStack = New SytaVan.NTSButton
        CType(Me.dttSmartArt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edInput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnMsg.SuspendLayout()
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
        'lbMsg
        '
        Me.lbMsg.BackColor = System.Drawing.Color.Transparent
        Me.lbMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.lbMsg.Location = New System.Drawing.Point(0, 0)
        Me.lbMsg.Margin = New System.Windows.Forms.Padding(0)
        Me.lbMsg.MinimumSize = New System.Drawing.Size(1, 40)
        Me.lbMsg.Name = "lbMsg"
        Me.lbMsg.NTSDbField = ""
        Me.lbMsg.Size = New System.Drawing.Size(775, 309)
        Me.lbMsg.TabIndex = 0
        Me.lbMsg.Text = "Messaggio"
        Me.lbMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMsg.Tooltip = ""
        Me.lbMsg.UseMnemonic = False
        '
        'cmdOk
        '
        Me.cmdOk.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.Appearance.Options.UseFont = True
        Me.cmdOk.ImagePath = ""
        Me.cmdOk.ImageText = ""
        Me.cmdOk.Location = New System.Drawing.Point(471, 381)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdOk.MinimumSize = New System.Drawing.Size(1, 32)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.NTSContextMenu = Nothing
        Me.cmdOk.Size = New System.Drawing.Size(91, 32)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "OK"
        '
        'cmdYes
        '
        Me.cmdYes.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdYes.Appearance.Options.UseFont = True
        Me.cmdYes.ImagePath = ""
        Me.cmdYes.ImageText = ""
        Me.cmdYes.Location = New System.Drawing.Point(363, 381)
        Me.cmdYes.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdYes.MinimumSize = New System.Drawing.Size(1, 32)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.NTSContextMenu = Nothing
        Me.cmdYes.Size = New System.Drawing.Size(96, 32)
        Me.cmdYes.TabIndex = 3
        Me.cmdYes.Text = "YES"
        '
        'cmdNo
        '
        Me.cmdNo.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNo.Appearance.Options.UseFont = True
        Me.cmdNo.ImagePath = ""
        Me.cmdNo.ImageText = ""
        Me.cmdNo.Location = New System.Drawing.Point(572, 381)
        Me.cmdNo.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdNo.MinimumSize = New System.Drawing.Size(1, 32)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.NTSContextMenu = Nothing
        Me.cmdNo.Size = New System.Drawing.Size(106, 32)
        Me.cmdNo.TabIndex = 4
        Me.cmdNo.Text = "NO"
        '
        'cmdCancel
        '
        Me.cmdCancel.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Appearance.Options.UseFont = True
        Me.cmdCancel.ImagePath = ""
        Me.cmdCancel.ImageText = ""
        Me.cmdCancel.Location = New System.Drawing.Point(687, 381)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdCancel.MinimumSize = New System.Drawing.Size(1, 32)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.NTSContextMenu = Nothing
        Me.cmdCancel.Size = New System.Drawing.Size(106, 32)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "CANCEL"
        '
        'edInput
        '
        Me.edInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.edInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.edInput.Location = New System.Drawing.Point(18, 332)
        Me.edInput.Margin = New System.Windows.Forms.Padding(0)
        Me.edInput.MinimumSize = New System.Drawing.Size(1, 40)
        Me.edInput.Name = "edInput"
        Me.edInput.NTSDbField = ""
        Me.edInput.NTSForzaVisZoom = False
        Me.edInput.NTSOldValue = ""
        Me.edInput.Properties.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.edInput.Properties.Appearance.Options.UseFont = True
        Me.edInput.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        Me.edInput.Properties.AppearanceDisabled.Options.UseForeColor = True
        Me.edInput.Properties.AutoHeight = False
        CType(Me.edInput.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).MaxLength = 65536
        Me.edInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edInput.Size = New System.Drawing.Size(775, 40)
        Me.edInput.TabIndex = 6
        '
        'pnMsg
        '
        Me.pnMsg.AllowDrop = True
        Me.pnMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnMsg.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.pnMsg.Appearance.Options.UseBackColor = True
        Me.pnMsg.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnMsg.Controls.Add(Me.lbMsg)
        Me.pnMsg.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnMsg.Location = New System.Drawing.Point(18, 23)
        Me.pnMsg.Name = "pnMsg"
        Me.pnMsg.NTSActiveTrasparency = True
        Me.pnMsg.Size = New System.Drawing.Size(775, 309)
        Me.pnMsg.TabIndex = 7
        Me.pnMsg.Text = "NtsPanel1"
        '
        'cmdStack
        '
        Me.cmdStack.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.cmdStack.Appearance.Options.UseFont = True
        Me.cmdStack.ImagePath = ""
        Me.cmdStack.ImageText = ""
        Me.cmdStack.Location = New System.Drawing.Point(800, 2)
        Me.cmdStack.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdStack.MinimumSize = New System.Drawing.Size(1, 1)
        Me.cmdStack.Name = "cmdStack"
        Me.cmdStack.NTSContextMenu = Nothing
        Me.cmdStack.Size = New System.Drawing.Size(5, 5)
        Me.cmdStack.TabIndex = 8
        '
        'FRMMSGBOX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(812, 426)
        Me.Controls.Add(Me.cmdStack)
        Me.Controls.Add(Me.pnMsg)
        Me.Controls.Add(Me.edInput)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdYes)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FRMMSGBOX"
        CType(Me.dttSmartArt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edInput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnMsg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnMsg.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
