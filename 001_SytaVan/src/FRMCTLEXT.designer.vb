<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRMCTLEXT
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbTextBoxNum = New System.Windows.Forms.Label
        Me.lbTextBoxStr = New System.Windows.Forms.Label
        Me.lbTextBoxData = New System.Windows.Forms.Label
        Me.lbLabel = New System.Windows.Forms.Label
        Me.lbComboBox = New System.Windows.Forms.Label
        Me.lbListBox = New System.Windows.Forms.Label
        Me.lbCheckBox = New System.Windows.Forms.Label
        Me.lbRadioButton = New System.Windows.Forms.Label
        Me.lbButton = New System.Windows.Forms.Label
        Me.lbGroupBox = New System.Windows.Forms.Label
        Me.lbPanel = New System.Windows.Forms.Label
        Me.lbPictureBox = New System.Windows.Forms.Label
        Me.lbTabcontrol = New System.Windows.Forms.Label
        Me.lbGriTextn = New System.Windows.Forms.Label
        Me.lbToolbar = New System.Windows.Forms.Label
        Me.lbMenu = New System.Windows.Forms.Label
        Me.lbMemoBox = New System.Windows.Forms.Label
        Me.lbGrid = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lbTextBoxNum
        '
        Me.lbTextBoxNum.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTextBoxNum.Location = New System.Drawing.Point(2, -1)
        Me.lbTextBoxNum.Name = "lbTextBoxNum"
        Me.lbTextBoxNum.Size = New System.Drawing.Size(123, 18)
        Me.lbTextBoxNum.TabIndex = 9
        Me.lbTextBoxNum.Text = "TextBox Numerico"
        Me.lbTextBoxNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbTextBoxStr
        '
        Me.lbTextBoxStr.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTextBoxStr.Location = New System.Drawing.Point(2, 17)
        Me.lbTextBoxStr.Name = "lbTextBoxStr"
        Me.lbTextBoxStr.Size = New System.Drawing.Size(123, 18)
        Me.lbTextBoxStr.TabIndex = 10
        Me.lbTextBoxStr.Text = "TextBox Stringa"
        Me.lbTextBoxStr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbTextBoxData
        '
        Me.lbTextBoxData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTextBoxData.Location = New System.Drawing.Point(2, 35)
        Me.lbTextBoxData.Name = "lbTextBoxData"
        Me.lbTextBoxData.Size = New System.Drawing.Size(123, 18)
        Me.lbTextBoxData.TabIndex = 11
        Me.lbTextBoxData.Text = "TextBox Data/ora"
        Me.lbTextBoxData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbLabel
        '
        Me.lbLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbLabel.Location = New System.Drawing.Point(2, 71)
        Me.lbLabel.Name = "lbLabel"
        Me.lbLabel.Size = New System.Drawing.Size(123, 18)
        Me.lbLabel.TabIndex = 12
        Me.lbLabel.Text = "Label"
        Me.lbLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbComboBox
        '
        Me.lbComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbComboBox.Location = New System.Drawing.Point(2, 89)
        Me.lbComboBox.Name = "lbComboBox"
        Me.lbComboBox.Size = New System.Drawing.Size(123, 18)
        Me.lbComboBox.TabIndex = 13
        Me.lbComboBox.Text = "ComboBox"
        Me.lbComboBox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbListBox
        '
        Me.lbListBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbListBox.Location = New System.Drawing.Point(2, 107)
        Me.lbListBox.Name = "lbListBox"
        Me.lbListBox.Size = New System.Drawing.Size(123, 18)
        Me.lbListBox.TabIndex = 14
        Me.lbListBox.Text = "ListBox"
        Me.lbListBox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbCheckBox
        '
        Me.lbCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCheckBox.Location = New System.Drawing.Point(2, 125)
        Me.lbCheckBox.Name = "lbCheckBox"
        Me.lbCheckBox.Size = New System.Drawing.Size(123, 18)
        Me.lbCheckBox.TabIndex = 15
        Me.lbCheckBox.Text = "CheckBox"
        Me.lbCheckBox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbRadioButton
        '
        Me.lbRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbRadioButton.Location = New System.Drawing.Point(2, 143)
        Me.lbRadioButton.Name = "lbRadioButton"
        Me.lbRadioButton.Size = New System.Drawing.Size(123, 18)
        Me.lbRadioButton.TabIndex = 16
        Me.lbRadioButton.Text = "RadioButton"
        Me.lbRadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbButton
        '
        Me.lbButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbButton.Location = New System.Drawing.Point(2, 161)
        Me.lbButton.Name = "lbButton"
        Me.lbButton.Size = New System.Drawing.Size(123, 18)
        Me.lbButton.TabIndex = 17
        Me.lbButton.Text = "Button"
        Me.lbButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbGroupBox
        '
        Me.lbGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbGroupBox.Location = New System.Drawing.Point(2, 189)
        Me.lbGroupBox.Name = "lbGroupBox"
        Me.lbGroupBox.Size = New System.Drawing.Size(123, 18)
        Me.lbGroupBox.TabIndex = 18
        Me.lbGroupBox.Text = "GroupBox"
        Me.lbGroupBox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbPanel
        '
        Me.lbPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPanel.Location = New System.Drawing.Point(2, 207)
        Me.lbPanel.Name = "lbPanel"
        Me.lbPanel.Size = New System.Drawing.Size(123, 18)
        Me.lbPanel.TabIndex = 19
        Me.lbPanel.Text = "Panel"
        Me.lbPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbPictureBox
        '
        Me.lbPictureBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPictureBox.Location = New System.Drawing.Point(2, 225)
        Me.lbPictureBox.Name = "lbPictureBox"
        Me.lbPictureBox.Size = New System.Drawing.Size(123, 18)
        Me.lbPictureBox.TabIndex = 20
        Me.lbPictureBox.Text = "PictureBox"
        Me.lbPictureBox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbTabcontrol
        '
        Me.lbTabcontrol.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTabcontrol.Location = New System.Drawing.Point(2, 302)
        Me.lbTabcontrol.Name = "lbTabcontrol"
        Me.lbTabcontrol.Size = New System.Drawing.Size(123, 18)
        Me.lbTabcontrol.TabIndex = 21
        Me.lbTabcontrol.Text = "TabControl Item"
        Me.lbTabcontrol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbGriTextn
        '
        Me.lbGriTextn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbGriTextn.Location = New System.Drawing.Point(2, 334)
        Me.lbGriTextn.Name = "lbGriTextn"
        Me.lbGriTextn.Size = New System.Drawing.Size(123, 18)
        Me.lbGriTextn.TabIndex = 22
        Me.lbGriTextn.Text = "Colonna di griglia"
        Me.lbGriTextn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbToolbar
        '
        Me.lbToolbar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbToolbar.Location = New System.Drawing.Point(2, 272)
        Me.lbToolbar.Name = "lbToolbar"
        Me.lbToolbar.Size = New System.Drawing.Size(123, 18)
        Me.lbToolbar.TabIndex = 27
        Me.lbToolbar.Text = "ToolBar Item"
        Me.lbToolbar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbMenu
        '
        Me.lbMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMenu.Location = New System.Drawing.Point(2, 254)
        Me.lbMenu.Name = "lbMenu"
        Me.lbMenu.Size = New System.Drawing.Size(123, 18)
        Me.lbMenu.TabIndex = 28
        Me.lbMenu.Text = "Menu Item"
        Me.lbMenu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbMemoBox
        '
        Me.lbMemoBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMemoBox.Location = New System.Drawing.Point(2, 53)
        Me.lbMemoBox.Name = "lbMemoBox"
        Me.lbMemoBox.Size = New System.Drawing.Size(123, 18)
        Me.lbMemoBox.TabIndex = 29
        Me.lbMemoBox.Text = "TextBox Memo"
        Me.lbMemoBox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbGrid
        '
        Me.lbGrid.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbGrid.Location = New System.Drawing.Point(2, 355)
        Me.lbGrid.Name = "lbGrid"
        Me.lbGrid.Size = New System.Drawing.Size(123, 18)
        Me.lbGrid.TabIndex = 30
        Me.lbGrid.Text = "Griglia"
        Me.lbGrid.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FRMCTLEXT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(127, 376)
        Me.Controls.Add(Me.lbGrid)
        Me.Controls.Add(Me.lbMemoBox)
        Me.Controls.Add(Me.lbMenu)
        Me.Controls.Add(Me.lbToolbar)
        Me.Controls.Add(Me.lbGriTextn)
        Me.Controls.Add(Me.lbTabcontrol)
        Me.Controls.Add(Me.lbPictureBox)
        Me.Controls.Add(Me.lbPanel)
        Me.Controls.Add(Me.lbGroupBox)
        Me.Controls.Add(Me.lbButton)
        Me.Controls.Add(Me.lbRadioButton)
        Me.Controls.Add(Me.lbCheckBox)
        Me.Controls.Add(Me.lbListBox)
        Me.Controls.Add(Me.lbComboBox)
        Me.Controls.Add(Me.lbLabel)
        Me.Controls.Add(Me.lbTextBoxData)
        Me.Controls.Add(Me.lbTextBoxStr)
        Me.Controls.Add(Me.lbTextBoxNum)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FRMCTLEXT"
        Me.Text = "       Controlli NTS"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lbTextBoxNum As System.Windows.Forms.Label
    Public WithEvents lbTextBoxStr As System.Windows.Forms.Label
    Public WithEvents lbTextBoxData As System.Windows.Forms.Label
    Public WithEvents lbLabel As System.Windows.Forms.Label
    Public WithEvents lbComboBox As System.Windows.Forms.Label
    Public WithEvents lbListBox As System.Windows.Forms.Label
    Public WithEvents lbCheckBox As System.Windows.Forms.Label
    Public WithEvents lbRadioButton As System.Windows.Forms.Label
    Public WithEvents lbButton As System.Windows.Forms.Label
    Public WithEvents lbGroupBox As System.Windows.Forms.Label
    Public WithEvents lbPanel As System.Windows.Forms.Label
    Public WithEvents lbPictureBox As System.Windows.Forms.Label
    Public WithEvents lbTabcontrol As System.Windows.Forms.Label
    Public WithEvents lbGriTextn As System.Windows.Forms.Label
    Public WithEvents lbToolbar As System.Windows.Forms.Label
    Public WithEvents lbMenu As System.Windows.Forms.Label
    Public WithEvents lbMemoBox As System.Windows.Forms.Label
    Public WithEvents lbGrid As System.Windows.Forms.Label
#End Region

End Class
