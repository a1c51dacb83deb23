<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NTSXXKEYB
    Inherits NTSUserControl

    'UserControl esegue l'override del metodo dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NTSXXKEYB))
    Me.pcImage = New System.Windows.Forms.PictureBox
    Me.pcCtrl = New System.Windows.Forms.PictureBox
    Me.pcAlt = New System.Windows.Forms.PictureBox
    Me.pcBack = New System.Windows.Forms.PictureBox
    Me.pcWin = New System.Windows.Forms.PictureBox
    CType(Me.pcImage, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.pcCtrl, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.pcAlt, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.pcBack, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.pcWin, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'pcImage
    '
    Me.pcImage.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pcImage.Image = CType(resources.GetObject("pcImage.Image"), System.Drawing.Image)
    Me.pcImage.Location = New System.Drawing.Point(0, 0)
    Me.pcImage.Name = "pcImage"
    Me.pcImage.Size = New System.Drawing.Size(784, 227)
    Me.pcImage.TabIndex = 1
    Me.pcImage.TabStop = False
    '
    'pcCtrl
    '
    Me.pcCtrl.Location = New System.Drawing.Point(0, 181)
    Me.pcCtrl.Name = "pcCtrl"
    Me.pcCtrl.Size = New System.Drawing.Size(71, 44)
    Me.pcCtrl.TabIndex = 2
    Me.pcCtrl.TabStop = False
    '
    'pcAlt
    '
    Me.pcAlt.Location = New System.Drawing.Point(125, 181)
    Me.pcAlt.Name = "pcAlt"
    Me.pcAlt.Size = New System.Drawing.Size(53, 44)
    Me.pcAlt.TabIndex = 3
    Me.pcAlt.TabStop = False
    '
    'pcBack
    '
    Me.pcBack.Location = New System.Drawing.Point(588, 0)
    Me.pcBack.Name = "pcBack"
    Me.pcBack.Size = New System.Drawing.Size(196, 44)
    Me.pcBack.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.pcBack.TabIndex = 4
    Me.pcBack.TabStop = False
    '
    'pcWin
    '
    Me.pcWin.Location = New System.Drawing.Point(0, 0)
    Me.pcWin.Name = "pcWin"
    Me.pcWin.Size = New System.Drawing.Size(53, 44)
    Me.pcWin.TabIndex = 5
    Me.pcWin.TabStop = False
    '
    'NTSXXKEYB
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CausesValidation = False
    Me.Controls.Add(Me.pcWin)
    Me.Controls.Add(Me.pcBack)
    Me.Controls.Add(Me.pcAlt)
    Me.Controls.Add(Me.pcCtrl)
    Me.Controls.Add(Me.pcImage)
    Me.Name = "NTSXXKEYB"
    Me.Size = New System.Drawing.Size(784, 227)
    CType(Me.pcImage, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.pcCtrl, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.pcAlt, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.pcBack, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.pcWin, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents pcCtrl As System.Windows.Forms.PictureBox
  Friend WithEvents pcAlt As System.Windows.Forms.PictureBox
  Friend WithEvents pcImage As System.Windows.Forms.PictureBox
  Friend WithEvents pcBack As System.Windows.Forms.PictureBox
  Friend WithEvents pcWin As System.Windows.Forms.PictureBox

End Class
