' A dialog form that reports the user's answer through strValueOut and then closes itself. When
' the input box is visible, OK returns the typed text and Cancel returns an empty string.
' Otherwise each button returns its own caption in upper case. strValueOut is set before Close, so
' it can be read once the form has closed.
Partial Public Class FRMMSGBOX
Inherits FRM__CHIL

    ''' <summary>
    ''' Starts empty, so closing the form without pressing a button leaves it as "".
    ''' </summary>
    Public strValueOut As String = ""

    Public Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If Me.edInput.Visible Then
            Me.strValueOut = Me.edInput.Text
        Else
            Me.strValueOut = Me.cmdOk.Text.ToUpper
        End If
        Me.Close()
    End Sub

    Public Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        Me.strValueOut = Me.cmdYes.Text.ToUpper
        Me.Close()
    End Sub

    Public Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        Me.strValueOut = Me.cmdNo.Text.ToUpper
        Me.Close()
    End Sub

    Public Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If Me.edInput.Visible Then
            Me.strValueOut = ""
        Else
            Me.strValueOut = Me.cmdCancel.Text.ToUpper
        End If
        Me.Close()
    End Sub


    Private Sub cmdStack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStack.Click
        Dim st As System.Diagnostics.StackTrace
        Dim stSplit() As String
        Dim c As String
        Dim i As Integer
        Try
            st = New System.Diagnostics.StackTrace(True)
            c = st.ToString
            stSplit = c.Split(vbCr)
            c = ""
            ' Skips the first 20 trace lines. It then keeps only frames mentioning SytaVan,
            ' matched case-insensitively, and drops those matching "SytaVan.FrmMsgBox" exactly.
            For i = 20 To stSplit.Length - 1
                If stSplit(i).ToUpper.IndexOf("SYTAVAN") > -1 Then
                    If stSplit(i).IndexOf("SytaVan.FrmMsgBox") = -1 Then
                        c &= stSplit(i) & vbCrLf
                    End If
                End If
            Next
            MsgBox(c)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FRMMSGBOX_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The stack button stays out of the tab order and is shown only when oApp.SO_NAME equals
        ' the machine name.
        Me.cmdStack.TabStop = False
        'solo quando lo stiamo sviluppando
        If oApp.SO_NAME <> System.Environment.MachineName Then Me.cmdStack.Visible = False
    End Sub

End Class
