Partial Public Class FRM__CRPE

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'This method is required for Windows Form Designer support.
    'Do not change the method contents inside the source code editor. The Forms designer might
    'not be able to load this method if it was changed manually.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.fmReports = New SytaVan.NTSGroupBox
        Me.ckRep10 = New SytaVan.NTSCheckBox
        Me.ckRep9 = New SytaVan.NTSCheckBox
        Me.ckRep8 = New SytaVan.NTSCheckBox
        Me.ckRep7 = New SytaVan.NTSCheckBox
        Me.ckRep6 = New SytaVan.NTSCheckBox
        Me.ckRep5 = New SytaVan.NTSCheckBox
        Me.ckRep4 = New SytaVan.NTSCheckBox
        Me.ckRep3 = New SytaVan.NTSCheckBox
        Me.ckRep2 = New SytaVan.NTSCheckBox
        Me.ckRep1 = New SytaVan.NTSCheckBox
        Me.cmdOk = New SytaVan.NTSButton
        Me.cmdCancel = New SytaVan.NTSButton
        CType(Me.fmReports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fmReports.SuspendLayout()
        CType(Me.ckRep10.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep9.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep8.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep7.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep6.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep5.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckRep1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmPopup
        '
        Me.frmPopup.Appearance.BackColor = System.Drawing.SystemColors.Info
        Me.frmPopup.Appearance.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.frmPopup.Appearance.Options.UseBackColor = True
        Me.frmPopup.Appearance.Options.UseImage = True
        '
        'fmReports
        '
        Me.fmReports.AllowDrop = True
        Me.fmReports.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.fmReports.Appearance.Options.UseBackColor = True
        Me.fmReports.Controls.Add(Me.ckRep10)
        Me.fmReports.Controls.Add(Me.ckRep9)
        Me.fmReports.Controls.Add(Me.ckRep8)
        Me.fmReports.Controls.Add(Me.ckRep7)
        Me.fmReports.Controls.Add(Me.ckRep6)
        Me.fmReports.Controls.Add(Me.ckRep5)
        Me.fmReports.Controls.Add(Me.ckRep4)
        Me.fmReports.Controls.Add(Me.ckRep3)
        Me.fmReports.Controls.Add(Me.ckRep2)
        Me.fmReports.Controls.Add(Me.ckRep1)
        Me.fmReports.Cursor = System.Windows.Forms.Cursors.Default
        Me.fmReports.Location = New System.Drawing.Point(12, 12)
        Me.fmReports.Name = "fmReports"
        Me.fmReports.Size = New System.Drawing.Size(332, 227)
        Me.fmReports.TabIndex = 0
        Me.fmReports.Text = "Report da stampare"
        '
        'ckRep10
        '
        Me.ckRep10.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep10.Location = New System.Drawing.Point(5, 200)
        Me.ckRep10.Name = "ckRep10"
        Me.ckRep10.NTSCheckValue = "S"
        Me.ckRep10.NTSUnCheckValue = "N"
        Me.ckRep10.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep10.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep10.Properties.Caption = "Report 10 (Senza descrizione)"
        Me.ckRep10.Size = New System.Drawing.Size(322, 19)
        Me.ckRep10.TabIndex = 9
        '
        'ckRep9
        '
        Me.ckRep9.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep9.Location = New System.Drawing.Point(5, 180)
        Me.ckRep9.Name = "ckRep9"
        Me.ckRep9.NTSCheckValue = "S"
        Me.ckRep9.NTSUnCheckValue = "N"
        Me.ckRep9.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep9.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep9.Properties.Caption = "Report 9 (Senza descrizione)"
        Me.ckRep9.Size = New System.Drawing.Size(322, 19)
        Me.ckRep9.TabIndex = 8
        '
        'ckRep8
        '
        Me.ckRep8.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep8.Location = New System.Drawing.Point(5, 160)
        Me.ckRep8.Name = "ckRep8"
        Me.ckRep8.NTSCheckValue = "S"
        Me.ckRep8.NTSUnCheckValue = "N"
        Me.ckRep8.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep8.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep8.Properties.Caption = "Report 8 (Senza descrizione)"
        Me.ckRep8.Size = New System.Drawing.Size(322, 19)
        Me.ckRep8.TabIndex = 7
        '
        'ckRep7
        '
        Me.ckRep7.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep7.Location = New System.Drawing.Point(5, 140)
        Me.ckRep7.Name = "ckRep7"
        Me.ckRep7.NTSCheckValue = "S"
        Me.ckRep7.NTSUnCheckValue = "N"
        Me.ckRep7.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep7.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep7.Properties.Caption = "Report 7 (Senza descrizione)"
        Me.ckRep7.Size = New System.Drawing.Size(322, 19)
        Me.ckRep7.TabIndex = 6
        '
        'ckRep6
        '
        Me.ckRep6.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep6.Location = New System.Drawing.Point(5, 120)
        Me.ckRep6.Name = "ckRep6"
        Me.ckRep6.NTSCheckValue = "S"
        Me.ckRep6.NTSUnCheckValue = "N"
        Me.ckRep6.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep6.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep6.Properties.Caption = "Report 6 (Senza descrizione)"
        Me.ckRep6.Size = New System.Drawing.Size(322, 19)
        Me.ckRep6.TabIndex = 5
        '
        'ckRep5
        '
        Me.ckRep5.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep5.Location = New System.Drawing.Point(5, 100)
        Me.ckRep5.Name = "ckRep5"
        Me.ckRep5.NTSCheckValue = "S"
        Me.ckRep5.NTSUnCheckValue = "N"
        Me.ckRep5.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep5.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep5.Properties.Caption = "Report 5 (Senza descrizione)"
        Me.ckRep5.Size = New System.Drawing.Size(322, 19)
        Me.ckRep5.TabIndex = 4
        '
        'ckRep4
        '
        Me.ckRep4.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep4.Location = New System.Drawing.Point(5, 80)
        Me.ckRep4.Name = "ckRep4"
        Me.ckRep4.NTSCheckValue = "S"
        Me.ckRep4.NTSUnCheckValue = "N"
        Me.ckRep4.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep4.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep4.Properties.Caption = "Report 4 (Senza descrizione)"
        Me.ckRep4.Size = New System.Drawing.Size(322, 19)
        Me.ckRep4.TabIndex = 3
        '
        'ckRep3
        '
        Me.ckRep3.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep3.Location = New System.Drawing.Point(5, 60)
        Me.ckRep3.Name = "ckRep3"
        Me.ckRep3.NTSCheckValue = "S"
        Me.ckRep3.NTSUnCheckValue = "N"
        Me.ckRep3.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep3.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep3.Properties.Caption = "Report 3 (Senza descrizione)"
        Me.ckRep3.Size = New System.Drawing.Size(322, 19)
        Me.ckRep3.TabIndex = 2
        '
        'ckRep2
        '
        Me.ckRep2.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep2.Location = New System.Drawing.Point(5, 40)
        Me.ckRep2.Name = "ckRep2"
        Me.ckRep2.NTSCheckValue = "S"
        Me.ckRep2.NTSUnCheckValue = "N"
        Me.ckRep2.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep2.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep2.Properties.Caption = "Report 2 (Senza descrizione)"
        Me.ckRep2.Size = New System.Drawing.Size(322, 19)
        Me.ckRep2.TabIndex = 1
        '
        'ckRep1
        '
        Me.ckRep1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ckRep1.Location = New System.Drawing.Point(5, 20)
        Me.ckRep1.Name = "ckRep1"
        Me.ckRep1.NTSCheckValue = "S"
        Me.ckRep1.NTSUnCheckValue = "N"
        Me.ckRep1.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckRep1.Properties.Appearance.Options.UseBackColor = True
        Me.ckRep1.Properties.Caption = "Report 1 (Senza descrizione)"
        Me.ckRep1.Size = New System.Drawing.Size(322, 19)
        Me.ckRep1.TabIndex = 0
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(350, 12)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 23)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "&Ok"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(350, 41)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Annulla"
        '
        'FRM__CRPE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 245)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.fmReports)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FRM__CRPE"
        Me.Text = "SELEZIONE MULTI-REPORT"
        CType(Me.fmReports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fmReports.ResumeLayout(False)
        Me.fmReports.PerformLayout()
        CType(Me.ckRep10.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep9.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep8.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep7.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep6.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep5.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckRep1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents fmReports As SytaVan.NTSGroupBox
    Public WithEvents ckRep7 As SytaVan.NTSCheckBox
    Public WithEvents ckRep6 As SytaVan.NTSCheckBox
    Public WithEvents ckRep5 As SytaVan.NTSCheckBox
    Public WithEvents ckRep4 As SytaVan.NTSCheckBox
    Public WithEvents ckRep3 As SytaVan.NTSCheckBox
    Public WithEvents ckRep2 As SytaVan.NTSCheckBox
    Public WithEvents ckRep1 As SytaVan.NTSCheckBox
    Public WithEvents cmdOk As SytaVan.NTSButton
    Public WithEvents cmdCancel As SytaVan.NTSButton
    Public WithEvents ckRep9 As SytaVan.NTSCheckBox
    Public WithEvents ckRep8 As SytaVan.NTSCheckBox
    Public WithEvents ckRep10 As SytaVan.NTSCheckBox

End Class
