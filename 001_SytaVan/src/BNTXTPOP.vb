''' <summary>
''' Small popup shown by the desktop client beside a lookup field or grid column: Zoom, Apri
''' (open the record) and Nuovo (new record) act on that field. Never shown by the server.
''' </summary>
Public Class BNTXTPOP
    Inherits DevExpress.XtraEditors.XtraForm

    Public oApp As CLE__APP = Nothing
    Private oCtrl As Object = Nothing
    Private lbZoom As New System.Windows.Forms.Label
    Private lbApri As New System.Windows.Forms.Label
    Private lbNuovo As New System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Size = New System.Drawing.Size(150, 20)
        lbZoom.Name = "lbl_ZOOM" : lbZoom.Text = "Zoom" : lbZoom.SetBounds(0, 0, 50, 20)
        lbApri.Name = "lbl_APRI" : lbApri.Text = "Apri" : lbApri.SetBounds(50, 0, 50, 20)
        lbNuovo.Name = "lbl_NUOVO" : lbNuovo.Text = "Nuovo" : lbNuovo.SetBounds(100, 0, 50, 20)
        Me.Controls.AddRange(New Control() {lbZoom, lbApri, lbNuovo})
        AddHandler lbZoom.Click, AddressOf lb_Click
        AddHandler lbApri.Click, AddressOf lb_Click
        AddHandler lbNuovo.Click, AddressOf lb_Click
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub Init(ByVal ctrlIn As Object, ByVal App As CLE__APP)
        oCtrl = ctrlIn
        oApp = App
    End Sub

    ''' <summary>
    ''' nModo 0: the field can be changed, all three choices; 2: read-only, only Apri.
    ''' </summary>
    Public Sub Visualizza(ByVal nModo As Integer, ByVal ctrlIn As Object)
        oCtrl = ctrlIn
        lbZoom.Enabled = (nModo <> 2)
        lbNuovo.Enabled = (nModo <> 2)
        Me.Show()
    End Sub

    Private Sub lb_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Hide()
        If oCtrl Is Nothing Then Exit Sub
        ' Text boxes open with Apri(bNew); grid columns have Apri and Nuovo.
        Dim bColonna As Boolean = oCtrl.GetType.ToString = "SytaVan.NTSGridColumn"
        If sender Is lbZoom Then
            oCtrl.Zoom()
        ElseIf sender Is lbApri Then
            If bColonna Then oCtrl.Apri() Else oCtrl.Apri(False)
        ElseIf bColonna Then
            oCtrl.Nuovo()
        Else
            oCtrl.Apri(True)
        End If
    End Sub

End Class
