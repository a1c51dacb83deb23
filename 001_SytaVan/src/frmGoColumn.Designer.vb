Partial Class frmGoColumn
    Inherits FRM__CHIL

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Public WithEvents fmForm As SytaVan.NTSGroupBox
    Public WithEvents lbNota As SytaVan.NTSLabel
    Public WithEvents cmdTrova As SytaVan.NTSButton
    Public WithEvents edFind As SytaVan.NTSTextBoxStr
    Public WithEvents liColumn As SytaVan.NTSListBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.cmdTrova = New SytaVan.NTSButton()
        Me.edFind = New SytaVan.NTSTextBoxStr()
        Me.liColumn = New SytaVan.NTSListBox()
        Me.fmForm = New SytaVan.NTSGroupBox()
        Me.lbNota = New SytaVan.NTSLabel()
        CType(Me.edFind.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.liColumn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fmForm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fmForm.SuspendLayout()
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
        'cmdTrova
        '
        Me.cmdTrova.ImageText = ""
        Me.cmdTrova.Location = New System.Drawing.Point(3, 98)
        Me.cmdTrova.Name = "cmdTrova"
        Me.cmdTrova.Size = New System.Drawing.Size(159, 23)
        Me.cmdTrova.TabIndex = 1
        Me.cmdTrova.Text = "Cerca / continua a cercare"
        '
        'edFind
        '
        Me.edFind.Cursor = System.Windows.Forms.Cursors.Default
        Me.edFind.Location = New System.Drawing.Point(3, 30)
        Me.edFind.Name = "edFind"
        Me.edFind.NTSDbField = ""
        Me.edFind.NTSForzaVisZoom = False
        Me.edFind.NTSOldValue = ""
        Me.edFind.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.edFind.Properties.Appearance.Options.UseBackColor = True
        Me.edFind.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        Me.edFind.Properties.AppearanceDisabled.Options.UseForeColor = True
        CType(Me.edFind.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).MaxLength = 65536
        Me.edFind.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edFind.Size = New System.Drawing.Size(159, 20)
        Me.edFind.TabIndex = 0
        '
        'liColumn
        '
        Me.liColumn.Appearance.BackColor = System.Drawing.Color.White
        Me.liColumn.Appearance.Options.UseBackColor = True
        Me.liColumn.Cursor = System.Windows.Forms.Cursors.Default
        Me.liColumn.ItemHeight = 14
        Me.liColumn.Location = New System.Drawing.Point(3, 50)
        Me.liColumn.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.liColumn.Name = "liColumn"
        Me.liColumn.NTSDbField = ""
        Me.liColumn.Size = New System.Drawing.Size(159, 151)
        Me.liColumn.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.liColumn.TabIndex = 5
        '
        'fmForm
        '
        Me.fmForm.AllowDrop = True
        Me.fmForm.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.fmForm.Appearance.Options.UseBackColor = True
        Me.fmForm.Controls.Add(Me.edFind)
        Me.fmForm.Controls.Add(Me.lbNota)
        Me.fmForm.Controls.Add(Me.liColumn)
        Me.fmForm.Controls.Add(Me.cmdTrova)
        Me.fmForm.Cursor = System.Windows.Forms.Cursors.Default
        Me.fmForm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fmForm.Location = New System.Drawing.Point(0, 0)
        Me.fmForm.Name = "fmForm"
        Me.fmForm.Size = New System.Drawing.Size(165, 204)
        Me.fmForm.TabIndex = 7
        Me.fmForm.Text = "Vai alla colonna"
        '
        'lbNota
        '
        Me.lbNota.BackColor = System.Drawing.Color.Transparent
        Me.lbNota.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNota.Location = New System.Drawing.Point(3, 19)
        Me.lbNota.Name = "lbNota"
        Me.lbNota.NTSDbField = ""
        Me.lbNota.Size = New System.Drawing.Size(159, 11)
        Me.lbNota.TabIndex = 6
        Me.lbNota.Text = "ENTER: Cerca - ESC: Esci"
        Me.lbNota.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lbNota.Tooltip = ""
        Me.lbNota.UseMnemonic = False
        '
        'frmGoColumn
        '
        Me.AcceptButton = Me.cmdTrova
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(165, 204)
        Me.Controls.Add(Me.fmForm)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmGoColumn"
        Me.Text = "VAI ALLA COLONNA ..."
        CType(Me.edFind.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.liColumn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fmForm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fmForm.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
