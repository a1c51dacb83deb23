''' <summary>
''' Error dialog of the desktop client: the message above, the details (trace, "More
''' informations") below. oFrmChild is the form the error came from.
''' </summary>
Public Class FRM__ERRO
    Inherits System.Windows.Forms.Form

    Public oFrmChild As Object = Nothing
    Public edErrore As New System.Windows.Forms.TextBox
    Public edDettagli As New System.Windows.Forms.TextBox
    Private cmdOk As New System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        Me.Text = "Errore"
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.StartPosition = FormStartPosition.CenterParent
        edErrore.Multiline = True
        edErrore.ReadOnly = True
        edErrore.ScrollBars = ScrollBars.Vertical
        ' Fixed 100-pixel height and no bottom anchor, so resizing only widens the message and the
        ' extra height goes to the details.
        edErrore.SetBounds(8, 8, 584, 100)
        edErrore.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        edDettagli.Multiline = True
        edDettagli.ReadOnly = True
        edDettagli.ScrollBars = ScrollBars.Both
        ' No wrapping keeps each trace line on one row, scrolled sideways.
        edDettagli.WordWrap = False
        ' Starts 8 pixels below the message (8 + 100 + 8 = 116).
        edDettagli.SetBounds(8, 116, 584, 240)
        edDettagli.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cmdOk.Text = "OK"
        ' When shown modally, the button closes the dialog with OK, and AcceptButton below gives
        ' Enter the same effect.
        cmdOk.DialogResult = DialogResult.OK
        ' Right edge at 517 + 75 = 592, matching the text boxes' 8-pixel margin.
        cmdOk.SetBounds(517, 366, 75, 25)
        cmdOk.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.AcceptButton = cmdOk
        Me.Controls.AddRange(New Control() {edErrore, edDettagli, cmdOk})
    End Sub

End Class
