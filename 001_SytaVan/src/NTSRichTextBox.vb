''' <summary>
''' Rich text box of the forms; sent to the client as a MEMOBOX.
''' </summary>
Public Class NTSRichTextBox
    Inherits System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' A click forwarded by the client. Any exception is ignored.
    ''' </summary>
    Public Sub IS_NTSClick()
        Try
            Me.OnClick(Nothing)
        Catch ex As Exception
        End Try
    End Sub

End Class
