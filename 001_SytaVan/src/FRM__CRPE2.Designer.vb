Partial Class FRM__CRPE2
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Richiesto da Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents cmdOk As SytaVan.NTSButton
    Public WithEvents cmdCancel As SytaVan.NTSButton
    Public WithEvents grParam As SytaVan.NTSGrid
    Public WithEvents grvParam As SytaVan.NTSGridView
    Public WithEvents prompt As SytaVan.NTSGridColumn
    Public WithEvents valueout As SytaVan.NTSGridColumn
    Public WithEvents Nome As SytaVan.NTSGridColumn
    Public WithEvents edData As SytaVan.NTSTextBoxData
    Public WithEvents edNum As SytaVan.NTSTextBoxNum
    Public WithEvents edStr As SytaVan.NTSTextBoxStr
    Public WithEvents cbVal As SytaVan.NTSComboBox
    Public WithEvents lbValore As SytaVan.NTSLabel
    'NOTA: la procedura che segue è richiesta da Windows Form Designer
    'può essere modificata in Windows Form Designer.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOk = New SytaVan.NTSButton
        Me.cmdCancel = New SytaVan.NTSButton
        Me.grParam = New SytaVan.NTSGrid
        Me.grvParam = New SytaVan.NTSGridView
        Me.Nome = New SytaVan.NTSGridColumn
        Me.prompt = New SytaVan.NTSGridColumn
        Me.valueout = New SytaVan.NTSGridColumn
        Me.lbValore = New SytaVan.NTSLabel
        Me.edData = New SytaVan.NTSTextBoxData
        Me.edNum = New SytaVan.NTSTextBoxNum
        Me.edStr = New SytaVan.NTSTextBoxStr
        Me.cbVal = New SytaVan.NTSComboBox
        CType(Me.grParam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grvParam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edData.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edNum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.edStr.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbVal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.cmdOk.ImageText = ""
        Me.cmdOk.Location = New System.Drawing.Point(440, 119)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(87, 26)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "&Ok"
        '
        'cmdCancel
        '
        Me.cmdCancel.ImageText = ""
        Me.cmdCancel.Location = New System.Drawing.Point(440, 151)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(87, 26)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Annulla"
        '
        'grParam
        '
        Me.grParam.EmbeddedNavigator.Name = ""
        Me.grParam.Location = New System.Drawing.Point(8, 8)
        Me.grParam.MainView = Me.grvParam
        Me.grParam.Name = "grParam"
        Me.grParam.Size = New System.Drawing.Size(426, 169)
        Me.grParam.TabIndex = 6
        Me.grParam.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grvParam})
        '
        'grvParam
        '
        Me.grvParam.ActiveFilterEnabled = False
        Me.grvParam.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.Nome, Me.prompt, Me.valueout})
        Me.grvParam.CustomizationFormBounds = New System.Drawing.Rectangle(680, 326, 208, 170)
        Me.grvParam.Enabled = True
        Me.grvParam.GridControl = Me.grParam
        Me.grvParam.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.Hidden
        Me.grvParam.MinRowHeight = 14
        Me.grvParam.Name = "grvParam"
        Me.grvParam.NTSAllowDelete = True
        Me.grvParam.NTSAllowInsert = True
        Me.grvParam.NTSAllowUpdate = True
        Me.grvParam.NTSMenuContext = Nothing
        Me.grvParam.OptionsCustomization.AllowRowSizing = True
        Me.grvParam.OptionsFilter.AllowFilterEditor = False
        Me.grvParam.OptionsNavigation.EnterMoveNextColumn = True
        Me.grvParam.OptionsNavigation.UseTabKey = False
        Me.grvParam.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.grvParam.OptionsView.ColumnAutoWidth = False
        Me.grvParam.OptionsView.EnableAppearanceEvenRow = True
        Me.grvParam.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.grvParam.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
        Me.grvParam.OptionsView.ShowGroupPanel = False
        Me.grvParam.RowHeight = 16
        '
        'Nome
        '
        Me.Nome.AppearanceCell.Options.UseBackColor = True
        Me.Nome.AppearanceCell.Options.UseTextOptions = True
        Me.Nome.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.Nome.Caption = "Nome"
        Me.Nome.Enabled = False
        Me.Nome.FieldName = "Nome"
        Me.Nome.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.DisplayText
        Me.Nome.Name = "Nome"
        Me.Nome.NTSRepositoryComboBox = Nothing
        Me.Nome.NTSRepositoryItemCheck = Nothing
        Me.Nome.NTSRepositoryItemMemo = Nothing
        Me.Nome.NTSRepositoryItemText = Nothing
        Me.Nome.OptionsColumn.AllowEdit = False
        Me.Nome.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        Me.Nome.OptionsColumn.ReadOnly = True
        Me.Nome.OptionsFilter.AllowFilter = False
        Me.Nome.Width = 70
        '
        'prompt
        '
        Me.prompt.AppearanceCell.Options.UseBackColor = True
        Me.prompt.AppearanceCell.Options.UseTextOptions = True
        Me.prompt.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.prompt.Caption = "Testo"
        Me.prompt.Enabled = False
        Me.prompt.FieldName = "prompt"
        Me.prompt.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.DisplayText
        Me.prompt.Name = "prompt"
        Me.prompt.NTSRepositoryComboBox = Nothing
        Me.prompt.NTSRepositoryItemCheck = Nothing
        Me.prompt.NTSRepositoryItemMemo = Nothing
        Me.prompt.NTSRepositoryItemText = Nothing
        Me.prompt.OptionsColumn.AllowEdit = False
        Me.prompt.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        Me.prompt.OptionsColumn.ReadOnly = True
        Me.prompt.OptionsFilter.AllowFilter = False
        Me.prompt.Visible = True
        Me.prompt.VisibleIndex = 0
        Me.prompt.Width = 70
        '
        'valueout
        '
        Me.valueout.AppearanceCell.Options.UseBackColor = True
        Me.valueout.AppearanceCell.Options.UseTextOptions = True
        Me.valueout.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.valueout.Caption = "valore scelto"
        Me.valueout.Enabled = False
        Me.valueout.FieldName = "valueout"
        Me.valueout.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.DisplayText
        Me.valueout.Name = "valueout"
        Me.valueout.NTSRepositoryComboBox = Nothing
        Me.valueout.NTSRepositoryItemCheck = Nothing
        Me.valueout.NTSRepositoryItemMemo = Nothing
        Me.valueout.NTSRepositoryItemText = Nothing
        Me.valueout.OptionsColumn.AllowEdit = False
        Me.valueout.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        Me.valueout.OptionsColumn.ReadOnly = True
        Me.valueout.OptionsFilter.AllowFilter = False
        Me.valueout.Visible = True
        Me.valueout.VisibleIndex = 1
        '
        'lbValore
        '
        Me.lbValore.AutoSize = True
        Me.lbValore.BackColor = System.Drawing.Color.Transparent
        Me.lbValore.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbValore.Location = New System.Drawing.Point(440, 8)
        Me.lbValore.Name = "lbValore"
        Me.lbValore.NTSDbField = ""
        Me.lbValore.Size = New System.Drawing.Size(50, 16)
        Me.lbValore.TabIndex = 7
        Me.lbValore.Text = "Valore"
        Me.lbValore.Tooltip = ""
        Me.lbValore.UseMnemonic = False
        '
        'edData
        '
        Me.edData.Cursor = System.Windows.Forms.Cursors.Default
        Me.edData.Location = New System.Drawing.Point(440, 51)
        Me.edData.Name = "edData"
        Me.edData.NTSDbField = ""
        Me.edData.NTSForzaVisZoom = False
        Me.edData.NTSOldValue = ""
        Me.edData.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        Me.edData.Properties.AppearanceDisabled.Options.UseForeColor = True
        Me.edData.Properties.AutoHeight = False
        Me.edData.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edData.Properties.MaxLength = 65536
        Me.edData.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edData.Size = New System.Drawing.Size(87, 20)
        Me.edData.TabIndex = 9
        '
        'edNum
        '
        Me.edNum.Cursor = System.Windows.Forms.Cursors.Default
        Me.edNum.Location = New System.Drawing.Point(440, 25)
        Me.edNum.Name = "edNum"
        Me.edNum.NTSDbField = ""
        Me.edNum.NTSFormat = "0"
        Me.edNum.NTSForzaVisZoom = False
        Me.edNum.NTSOldValue = ""
        Me.edNum.Properties.Appearance.Options.UseTextOptions = True
        Me.edNum.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.edNum.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        Me.edNum.Properties.AppearanceDisabled.Options.UseForeColor = True
        Me.edNum.Properties.AutoHeight = False
        Me.edNum.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edNum.Properties.MaxLength = 65536
        Me.edNum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edNum.Size = New System.Drawing.Size(87, 20)
        Me.edNum.TabIndex = 10
        '
        'edStr
        '
        Me.edStr.Cursor = System.Windows.Forms.Cursors.Default
        Me.edStr.Location = New System.Drawing.Point(440, 77)
        Me.edStr.Name = "edStr"
        Me.edStr.NTSDbField = ""
        Me.edStr.NTSForzaVisZoom = False
        Me.edStr.NTSOldValue = ""
        Me.edStr.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        Me.edStr.Properties.AppearanceDisabled.Options.UseForeColor = True
        Me.edStr.Properties.AutoHeight = False
        Me.edStr.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.edStr.Properties.MaxLength = 65536
        Me.edStr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edStr.Size = New System.Drawing.Size(87, 20)
        Me.edStr.TabIndex = 11
        '
        'cbVal
        '
        Me.cbVal.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbVal.DataSource = Nothing
        Me.cbVal.DisplayMember = ""
        Me.cbVal.Location = New System.Drawing.Point(440, 103)
        Me.cbVal.Name = "cbVal"
        Me.cbVal.NTSDbField = ""
        Me.cbVal.Properties.AutoHeight = False
        Me.cbVal.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbVal.Properties.DropDownRows = 30
        Me.cbVal.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cbVal.SelectedValue = ""
        Me.cbVal.Size = New System.Drawing.Size(87, 20)
        Me.cbVal.TabIndex = 12
        Me.cbVal.ValueMember = ""
        '
        'FRM__CRPE2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 185)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cbVal)
        Me.Controls.Add(Me.edStr)
        Me.Controls.Add(Me.edNum)
        Me.Controls.Add(Me.edData)
        Me.Controls.Add(Me.lbValore)
        Me.Controls.Add(Me.grParam)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FRM__CRPE2"
        Me.Text = "IMPOSTAZIONE PARAMETRI REPORT"
        CType(Me.grParam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grvParam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edData.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edNum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.edStr.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbVal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
