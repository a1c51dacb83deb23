Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports BaseEntry

Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class NTSGrMenuVert
    Inherits DevExpress.XtraEditors.XtraUserControl

    Public WithEvents lbVs As SytaVan.NTSLabel
    Public WithEvents lbMn As SytaVan.NTSLabel
    Public WithEvents lbVc As SytaVan.NTSLabel
    Public WithEvents lbTr As SytaVan.NTSLabel
    Public WithEvents lbSf As SytaVan.NTSLabel
    Public WithEvents lbSft As SytaVan.NTSLabel
    Public WithEvents lbEs As SytaVan.NTSLabel
    Public WithEvents lbBc As SytaVan.NTSLabel
    Public WithEvents lbEx As SytaVan.NTSLabel
    Public WithEvents lbEh As SytaVan.NTSLabel
    Public WithEvents lbEc As SytaVan.NTSLabel
    Public WithEvents lbSv As SytaVan.NTSLabel
    Public WithEvents lbSc As SytaVan.NTSLabel

    Private components As System.ComponentModel.IContainer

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

    Public WithEvents lbL1 As SytaVan.NTSLabel
    Public WithEvents lbL2 As SytaVan.NTSLabel
    Public WithEvents lbL3 As SytaVan.NTSLabel
    Public WithEvents lbL4 As SytaVan.NTSLabel
    Public WithEvents lbL5 As SytaVan.NTSLabel
    Public WithEvents lbL6 As SytaVan.NTSLabel
    Public WithEvents lbL7 As SytaVan.NTSLabel
    Public WithEvents lbL8 As SytaVan.NTSLabel
    Public WithEvents lbL9 As SytaVan.NTSLabel

    'NOTA: la procedura che segue è richiesta da Progettazione componenti di Windows Form
    'Può essere modificata in Progettazione componenti di Windows Form.  
    'Non modificarla nell'editor del codice.
    Sub InitializeComponent()
        Me.lbVs = New SytaVan.NTSLabel()
        Me.lbL9 = New SytaVan.NTSLabel()
        Me.lbL8 = New SytaVan.NTSLabel()
        Me.lbL7 = New SytaVan.NTSLabel()
        Me.lbL6 = New SytaVan.NTSLabel()
        Me.lbL5 = New SytaVan.NTSLabel()
        Me.lbL4 = New SytaVan.NTSLabel()
        Me.lbL3 = New SytaVan.NTSLabel()
        Me.lbL2 = New SytaVan.NTSLabel()
        Me.lbL1 = New SytaVan.NTSLabel()
        Me.lbSc = New SytaVan.NTSLabel()
        Me.lbSv = New SytaVan.NTSLabel()
        Me.lbEc = New SytaVan.NTSLabel()
        Me.lbEh = New SytaVan.NTSLabel()
        Me.lbEx = New SytaVan.NTSLabel()
        Me.lbBc = New SytaVan.NTSLabel()
        Me.lbEs = New SytaVan.NTSLabel()
        Me.lbSft = New SytaVan.NTSLabel()
        Me.lbSf = New SytaVan.NTSLabel()
        Me.lbTr = New SytaVan.NTSLabel()
        Me.lbVc = New SytaVan.NTSLabel()
        Me.lbMn = New SytaVan.NTSLabel()
        Me.SuspendLayout()
        '
        'lbVs
        '
        Me.lbVs.BackColor = System.Drawing.Color.Transparent
        Me.lbVs.ForeColor = System.Drawing.Color.Red
        Me.lbVs.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbVs.Location = New System.Drawing.Point(0, 27)
        Me.lbVs.Name = "lbVs"
        Me.lbVs.NTSDbField = ""
        Me.lbVs.Size = New System.Drawing.Size(21, 18)
        Me.lbVs.TabIndex = 23
        Me.lbVs.Text = "Vs"
        Me.lbVs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbVs.Tooltip = "Visualizza/Nascondi menu"
        Me.lbVs.UseMnemonic = False
        '
        'lbL9
        '
        Me.lbL9.BackColor = System.Drawing.Color.Transparent
        Me.lbL9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL9.Location = New System.Drawing.Point(0, 449)
        Me.lbL9.Name = "lbL9"
        Me.lbL9.NTSDbField = ""
        Me.lbL9.Size = New System.Drawing.Size(21, 18)
        Me.lbL9.TabIndex = 22
        Me.lbL9.Text = "L9"
        Me.lbL9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL9.Tooltip = ""
        Me.lbL9.UseMnemonic = False
        '
        'lbL8
        '
        Me.lbL8.BackColor = System.Drawing.Color.Transparent
        Me.lbL8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL8.Location = New System.Drawing.Point(0, 431)
        Me.lbL8.Name = "lbL8"
        Me.lbL8.NTSDbField = ""
        Me.lbL8.Size = New System.Drawing.Size(21, 18)
        Me.lbL8.TabIndex = 21
        Me.lbL8.Text = "L8"
        Me.lbL8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL8.Tooltip = ""
        Me.lbL8.UseMnemonic = False
        '
        'lbL7
        '
        Me.lbL7.BackColor = System.Drawing.Color.Transparent
        Me.lbL7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL7.Location = New System.Drawing.Point(0, 413)
        Me.lbL7.Name = "lbL7"
        Me.lbL7.NTSDbField = ""
        Me.lbL7.Size = New System.Drawing.Size(21, 18)
        Me.lbL7.TabIndex = 20
        Me.lbL7.Text = "L7"
        Me.lbL7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL7.Tooltip = ""
        Me.lbL7.UseMnemonic = False
        '
        'lbL6
        '
        Me.lbL6.BackColor = System.Drawing.Color.Transparent
        Me.lbL6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL6.Location = New System.Drawing.Point(0, 395)
        Me.lbL6.Name = "lbL6"
        Me.lbL6.NTSDbField = ""
        Me.lbL6.Size = New System.Drawing.Size(21, 18)
        Me.lbL6.TabIndex = 19
        Me.lbL6.Text = "L6"
        Me.lbL6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL6.Tooltip = ""
        Me.lbL6.UseMnemonic = False
        '
        'lbL5
        '
        Me.lbL5.BackColor = System.Drawing.Color.Transparent
        Me.lbL5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL5.Location = New System.Drawing.Point(0, 377)
        Me.lbL5.Name = "lbL5"
        Me.lbL5.NTSDbField = ""
        Me.lbL5.Size = New System.Drawing.Size(21, 18)
        Me.lbL5.TabIndex = 18
        Me.lbL5.Text = "L5"
        Me.lbL5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL5.Tooltip = ""
        Me.lbL5.UseMnemonic = False
        '
        'lbL4
        '
        Me.lbL4.BackColor = System.Drawing.Color.Transparent
        Me.lbL4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL4.Location = New System.Drawing.Point(0, 359)
        Me.lbL4.Name = "lbL4"
        Me.lbL4.NTSDbField = ""
        Me.lbL4.Size = New System.Drawing.Size(21, 18)
        Me.lbL4.TabIndex = 17
        Me.lbL4.Text = "L4"
        Me.lbL4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL4.Tooltip = ""
        Me.lbL4.UseMnemonic = False
        '
        'lbL3
        '
        Me.lbL3.BackColor = System.Drawing.Color.Transparent
        Me.lbL3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL3.Location = New System.Drawing.Point(0, 341)
        Me.lbL3.Name = "lbL3"
        Me.lbL3.NTSDbField = ""
        Me.lbL3.Size = New System.Drawing.Size(21, 18)
        Me.lbL3.TabIndex = 16
        Me.lbL3.Text = "L3"
        Me.lbL3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL3.Tooltip = ""
        Me.lbL3.UseMnemonic = False
        '
        'lbL2
        '
        Me.lbL2.BackColor = System.Drawing.Color.Transparent
        Me.lbL2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL2.Location = New System.Drawing.Point(0, 323)
        Me.lbL2.Name = "lbL2"
        Me.lbL2.NTSDbField = ""
        Me.lbL2.Size = New System.Drawing.Size(21, 18)
        Me.lbL2.TabIndex = 15
        Me.lbL2.Text = "L2"
        Me.lbL2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL2.Tooltip = ""
        Me.lbL2.UseMnemonic = False
        '
        'lbL1
        '
        Me.lbL1.BackColor = System.Drawing.Color.Transparent
        Me.lbL1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL1.Location = New System.Drawing.Point(0, 305)
        Me.lbL1.Name = "lbL1"
        Me.lbL1.NTSDbField = ""
        Me.lbL1.Size = New System.Drawing.Size(21, 18)
        Me.lbL1.TabIndex = 14
        Me.lbL1.Text = "L1"
        Me.lbL1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbL1.Tooltip = ""
        Me.lbL1.UseMnemonic = False
        '
        'lbSc
        '
        Me.lbSc.BackColor = System.Drawing.Color.Transparent
        Me.lbSc.ForeColor = System.Drawing.Color.Blue
        Me.lbSc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSc.Location = New System.Drawing.Point(0, 276)
        Me.lbSc.Name = "lbSc"
        Me.lbSc.NTSDbField = ""
        Me.lbSc.Size = New System.Drawing.Size(21, 18)
        Me.lbSc.TabIndex = 13
        Me.lbSc.Text = "Sc"
        Me.lbSc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSc.Tooltip = "Stampa su carta"
        Me.lbSc.UseMnemonic = False
        '
        'lbSv
        '
        Me.lbSv.BackColor = System.Drawing.Color.Transparent
        Me.lbSv.ForeColor = System.Drawing.Color.Blue
        Me.lbSv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSv.Location = New System.Drawing.Point(0, 258)
        Me.lbSv.Name = "lbSv"
        Me.lbSv.NTSDbField = ""
        Me.lbSv.Size = New System.Drawing.Size(21, 18)
        Me.lbSv.TabIndex = 12
        Me.lbSv.Text = "Sv"
        Me.lbSv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSv.Tooltip = "Stampa a video"
        Me.lbSv.UseMnemonic = False
        '
        'lbEc
        '
        Me.lbEc.BackColor = System.Drawing.Color.Transparent
        Me.lbEc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEc.Location = New System.Drawing.Point(0, 227)
        Me.lbEc.Name = "lbEc"
        Me.lbEc.NTSDbField = ""
        Me.lbEc.Size = New System.Drawing.Size(21, 18)
        Me.lbEc.TabIndex = 11
        Me.lbEc.Text = "Ec"
        Me.lbEc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEc.Tooltip = "Export su csv"
        Me.lbEc.UseMnemonic = False
        '
        'lbEh
        '
        Me.lbEh.BackColor = System.Drawing.Color.Transparent
        Me.lbEh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEh.Location = New System.Drawing.Point(0, 209)
        Me.lbEh.Name = "lbEh"
        Me.lbEh.NTSDbField = ""
        Me.lbEh.Size = New System.Drawing.Size(21, 18)
        Me.lbEh.TabIndex = 10
        Me.lbEh.Text = "Eh"
        Me.lbEh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEh.Tooltip = "Export su html"
        Me.lbEh.UseMnemonic = False
        '
        'lbEx
        '
        Me.lbEx.BackColor = System.Drawing.Color.Transparent
        Me.lbEx.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEx.Location = New System.Drawing.Point(0, 192)
        Me.lbEx.Name = "lbEx"
        Me.lbEx.NTSDbField = ""
        Me.lbEx.Size = New System.Drawing.Size(21, 18)
        Me.lbEx.TabIndex = 9
        Me.lbEx.Text = "Ex"
        Me.lbEx.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEx.Tooltip = "Export su excel"
        Me.lbEx.UseMnemonic = False
        '
        'lbBc
        '
        Me.lbBc.BackColor = System.Drawing.Color.Transparent
        Me.lbBc.ForeColor = System.Drawing.Color.Blue
        Me.lbBc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbBc.Location = New System.Drawing.Point(0, 162)
        Me.lbBc.Margin = New System.Windows.Forms.Padding(0)
        Me.lbBc.Name = "lbBc"
        Me.lbBc.NTSDbField = ""
        Me.lbBc.Size = New System.Drawing.Size(21, 18)
        Me.lbBc.TabIndex = 7
        Me.lbBc.Text = "Bc"
        Me.lbBc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbBc.Tooltip = "Congela/libera colonna"
        Me.lbBc.UseMnemonic = False
        '
        'lbEs
        '
        Me.lbEs.BackColor = System.Drawing.Color.Transparent
        Me.lbEs.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEs.Location = New System.Drawing.Point(0, 99)
        Me.lbEs.Name = "lbEs"
        Me.lbEs.NTSDbField = ""
        Me.lbEs.Size = New System.Drawing.Size(21, 18)
        Me.lbEs.TabIndex = 6
        Me.lbEs.Text = "Es"
        Me.lbEs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEs.Tooltip = "Esplodi cella"
        Me.lbEs.UseMnemonic = False
        '
        'lbSft
        '
        Me.lbSft.BackColor = System.Drawing.Color.Transparent
        Me.lbSft.ForeColor = System.Drawing.Color.Blue
        Me.lbSft.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSft.Location = New System.Drawing.Point(0, 144)
        Me.lbSft.Name = "lbSft"
        Me.lbSft.NTSDbField = ""
        Me.lbSft.Size = New System.Drawing.Size(21, 18)
        Me.lbSft.TabIndex = 5
        Me.lbSft.Text = "Sft"
        Me.lbSft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSft.Tooltip = "Abilita/disabilita sort/filter con totali"
        Me.lbSft.UseMnemonic = False
        '
        'lbSf
        '
        Me.lbSf.BackColor = System.Drawing.Color.Transparent
        Me.lbSf.ForeColor = System.Drawing.Color.Blue
        Me.lbSf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSf.Location = New System.Drawing.Point(0, 126)
        Me.lbSf.Name = "lbSf"
        Me.lbSf.NTSDbField = ""
        Me.lbSf.Size = New System.Drawing.Size(21, 18)
        Me.lbSf.TabIndex = 4
        Me.lbSf.Text = "Sf"
        Me.lbSf.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSf.Tooltip = "Abilita/disabilita sort/filter   (ALT+\)"
        Me.lbSf.UseMnemonic = False
        '
        'lbTr
        '
        Me.lbTr.BackColor = System.Drawing.Color.Transparent
        Me.lbTr.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTr.Location = New System.Drawing.Point(0, 81)
        Me.lbTr.Name = "lbTr"
        Me.lbTr.NTSDbField = ""
        Me.lbTr.Size = New System.Drawing.Size(21, 18)
        Me.lbTr.TabIndex = 3
        Me.lbTr.Text = "Tr"
        Me.lbTr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTr.Tooltip = "Trova"
        Me.lbTr.UseMnemonic = False
        '
        'lbVc
        '
        Me.lbVc.BackColor = System.Drawing.Color.Transparent
        Me.lbVc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbVc.Location = New System.Drawing.Point(0, 63)
        Me.lbVc.Name = "lbVc"
        Me.lbVc.NTSDbField = ""
        Me.lbVc.Size = New System.Drawing.Size(21, 18)
        Me.lbVc.TabIndex = 2
        Me.lbVc.Text = "Vc"
        Me.lbVc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbVc.Tooltip = "Visualizza/nascondi Pannello DX"
        Me.lbVc.UseMnemonic = False
        '
        'lbMn
        '
        Me.lbMn.BackColor = System.Drawing.Color.Transparent
        Me.lbMn.ForeColor = System.Drawing.Color.Red
        Me.lbMn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMn.Location = New System.Drawing.Point(0, 45)
        Me.lbMn.Name = "lbMn"
        Me.lbMn.NTSDbField = ""
        Me.lbMn.Size = New System.Drawing.Size(21, 18)
        Me.lbMn.TabIndex = 1
        Me.lbMn.Text = "Mn"
        Me.lbMn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMn.Tooltip = "Menu"
        Me.lbMn.UseMnemonic = False
        '
        'NTSGrMenuVert
        '
        Me.Controls.Add(Me.lbVs)
        Me.Controls.Add(Me.lbL9)
        Me.Controls.Add(Me.lbL8)
        Me.Controls.Add(Me.lbL7)
        Me.Controls.Add(Me.lbL6)
        Me.Controls.Add(Me.lbL5)
        Me.Controls.Add(Me.lbL4)
        Me.Controls.Add(Me.lbL3)
        Me.Controls.Add(Me.lbL2)
        Me.Controls.Add(Me.lbL1)
        Me.Controls.Add(Me.lbSc)
        Me.Controls.Add(Me.lbSv)
        Me.Controls.Add(Me.lbEc)
        Me.Controls.Add(Me.lbEh)
        Me.Controls.Add(Me.lbEx)
        Me.Controls.Add(Me.lbBc)
        Me.Controls.Add(Me.lbEs)
        Me.Controls.Add(Me.lbSft)
        Me.Controls.Add(Me.lbSf)
        Me.Controls.Add(Me.lbTr)
        Me.Controls.Add(Me.lbVc)
        Me.Controls.Add(Me.lbMn)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "NTSGrMenuVert"
        Me.Size = New System.Drawing.Size(20, 471)
        Me.ResumeLayout(False)

    End Sub

End Class
