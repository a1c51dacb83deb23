''' <summary>
''' A palette form whose labels each start a drag of one control kind. A mouse press on a label
''' calls StartDrag with a fixed kind name, and StartDrag puts the text "NTSControlExt:" plus that
''' name on the system clipboard before starting the drag. The drag data itself is only the label
''' control, so the kind name is carried by the clipboard text alone. The handlers do not check
''' which mouse button was pressed, so any button starts a drag.
''' </summary>
Public Class FRMCTLEXT

    Private Sub lbTextBoxNum_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbTextBoxNum.MouseDown
        StartDrag(lbTextBoxNum, "NTSTextBoxNum")
    End Sub

    Private Sub lbTextBoxStr_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbTextBoxStr.MouseDown
        StartDrag(lbTextBoxStr, "NTSTextBoxStr")
    End Sub

    Private Sub lbTextBoxData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbTextBoxData.MouseDown
        StartDrag(lbTextBoxData, "NTSTextBoxData")
    End Sub
    Private Sub lbMemoBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbMemoBox.MouseDown
        StartDrag(lbMemoBox, "NTSMemoBox")
    End Sub
    Private Sub lbLabel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbLabel.MouseDown
        StartDrag(lbLabel, "NTSLabel")
    End Sub

    Private Sub lbComboBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbComboBox.MouseDown
        StartDrag(lbComboBox, "NTSComboBox")
    End Sub

    Private Sub lbListBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbListBox.MouseDown
        StartDrag(lbListBox, "NTSListBox")
    End Sub

    Private Sub lbCheckBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbCheckBox.MouseDown
        StartDrag(lbCheckBox, "NTSCheckBox")
    End Sub

    Private Sub lbRadioButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbRadioButton.MouseDown
        StartDrag(lbRadioButton, "NTSRadioButton")
    End Sub

    Private Sub lbButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbButton.MouseDown
        StartDrag(lbButton, "NTSButton")
    End Sub

    Private Sub lbGroupBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbGroupBox.MouseDown
        StartDrag(lbGroupBox, "NTSGroupBox")
    End Sub

    Private Sub lbPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbPanel.MouseDown
        StartDrag(lbPanel, "NTSPanel")
    End Sub

    Private Sub lbPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbPictureBox.MouseDown
        StartDrag(lbPictureBox, "NTSPictureBox")
    End Sub

    Private Sub lbMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbMenu.MouseDown
        ' The kind names do not always match the label names: the menu label sends NTSBarMenuItem,
        ' the toolbar label NTSBarButtonItem, the tab control label NTSTabPage and lbGriTextn
        ' NTSGridColumn.
        StartDrag(lbMenu, "NTSBarMenuItem")
    End Sub

    Private Sub lbToolbar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbToolbar.MouseDown
        StartDrag(lbToolbar, "NTSBarButtonItem")
    End Sub

    Private Sub lbTabcontrol_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbTabcontrol.MouseDown
        StartDrag(lbTabcontrol, "NTSTabPage")
    End Sub
    Private Sub lbGriTextn_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbGriTextn.MouseDown
        StartDrag(lbGriTextn, "NTSGridColumn")
    End Sub
    Private Sub lbGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbGrid.MouseDown
        StartDrag(lbGrid, "NTSGrid")
    End Sub

    ''' <summary>
    ''' For example, lbCheckBox leaves "NTSControlExt:NTSCheckBox" on the clipboard. SetText
    ''' replaces whatever the clipboard held before.
    ''' </summary>
    Public Sub StartDrag(ByVal ctlIn As System.Windows.Forms.Control, ByVal strCtrl As String)

        ' This must run before DoDragDrop, because DoDragDrop does not return until the drop ends
        ' or is cancelled, so the clipboard has to hold the token for the whole drag.
        System.Windows.Forms.Clipboard.SetText("NTSControlExt:" & strCtrl)
        ' DragDropEffects.All offers every effect, so the target decides whether the drop is
        ' treated as copy, move or link.
        ctlIn.DoDragDrop(ctlIn, System.Windows.Forms.DragDropEffects.All)

    End Sub

    Private Sub FRMCTLEXT_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' For a top-level form, Top and Left are screen coordinates, so the palette opens at the
        ' top-left corner of the screen.
        Me.Top = 0
        Me.Left = 0
    End Sub
End Class
