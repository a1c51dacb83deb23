Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

''' <summary>
''' Builds its dialog in code on each call to Show rather than through a designer. The control
''' fields are bound to the handlers below through WithEvents and Handles, so the handlers attach
''' again each time InitializeComponent assigns new controls.
''' </summary>
Public Class InputBoxNew

    Private WithEvents InputBox As DevExpress.XtraEditors.XtraForm

    Private WithEvents cmdOk As DevExpress.XtraEditors.SimpleButton
    Private WithEvents cmdCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents edValue As DevExpress.XtraEditors.ButtonEdit
    Private WithEvents lbPrompt As System.Windows.Forms.Label

    ''' <summary>
    ''' Holds the result that Show returns. Only cmdOk_Click fills it from the editor, and Show
    ''' clears it beforehand.
    ''' </summary>
    Dim strOut As String = ""
    ''' <summary>
    ''' "D" turns on date normalisation in edValue_Validating, and "N" turns on the dot-to-comma
    ''' swap in edValue_KeyPress. Any other value, including the default "S", accepts the text as
    ''' typed.
    ''' </summary>
    Dim strTipoDato As String = "S"
    ''' <summary>
    ''' Filled only by Show when the type is "D", and read only by edValue_Validating. Each date
    ''' call to Show reloads these from the current culture.
    ''' </summary>
    Dim strDateFormat As String = ""
    Dim strDateSeparator As String = ""
    ''' <summary>
    ''' Must be set by the caller before a date prompt, because edValue_Validating calls it to
    ''' report bad input. The icon lookup in Show, by contrast, sits inside a Try.
    ''' </summary>
    Friend oApp As CLE__APP = Nothing

    ''' <summary>
    ''' Blocks until the dialog closes, then returns the confirmed text, or an empty string if the
    ''' user did not confirm. strTipo picks the validation mode, and bMask hides typed characters
    ''' behind asterisks.
    ''' </summary>
    Public Function Show(ByVal Prompt As String, ByVal Caption As String, ByVal DefaultValue As String, ByVal strTipo As String, ByVal bMask As Boolean) As String
        ' New controls are built on every call and disposed after the dialog closes, so each call
        ' starts clean.
        Me.InitializeComponent()
        strTipoDato = strTipo
        ' Cancel or closing the window returns an empty string, since only the Ok handler sets
        ' strOut.
        strOut = ""
        Me.InputBox.Text = Caption
        Me.lbPrompt.Text = Prompt
        Me.edValue.Text = DefaultValue
        If bMask Then
            edValue.Properties.PasswordChar = "*"c
        End If
        If strTipoDato = "D" Then
            strDateFormat = Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
            strDateSeparator = Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator
        End If
        ' When this flag is set, the form is narrowed to 240 pixels. Both buttons share one left
        ' edge, so they stay stacked at the right of the prompt.
        If CLN__STD.IsPalmare Then
            Me.InputBox.Width = 240
            lbPrompt.Left = 2
            lbPrompt.Width = 180
            edValue.Left = 3
            edValue.Width = 228
            cmdOk.Left = 183
            cmdOk.Width = 50
            cmdCancel.Left = 183
            cmdCancel.Width = 50
        End If
        ' A missing or unreadable icon file keeps the default icon.
        Try
            If CLN__STD.FRIENDLY Then
                Me.InputBox.Icon = New System.Drawing.Icon(oApp.ChildImageDir & "\friend.ico")
            Else
                Me.InputBox.Icon = New System.Drawing.Icon(oApp.ChildImageDir & "\child.ico")
            End If
        Catch
        End Try
        ' cmdCancel carries DialogResult.Cancel, so it closes the dialog by itself. cmdOk has no
        ' DialogResult, so its Click handler must close the form.
        Me.InputBox.ShowDialog()
        cmdOk.Dispose()
        cmdCancel.Dispose()
        lbPrompt.Dispose()
        edValue.Dispose()
        Me.InputBox.Dispose()
        Return strOut
    End Function

    Private Sub InitializeComponent()
        Me.InputBox = New DevExpress.XtraEditors.XtraForm
        Me.cmdOk = New DevExpress.XtraEditors.SimpleButton
        Me.cmdCancel = New DevExpress.XtraEditors.SimpleButton
        Me.edValue = New DevExpress.XtraEditors.ButtonEdit
        Me.lbPrompt = New System.Windows.Forms.Label
        CType(Me.edValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InputBox.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(279, 12)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(63, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "&Ok"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.Location = New System.Drawing.Point(279, 41)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(63, 25)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'edValue
        '
        Me.edValue.Location = New System.Drawing.Point(12, 92)
        Me.edValue.Name = "edValue"
        Me.edValue.Size = New System.Drawing.Size(330, 20)
        Me.edValue.TabIndex = 1
        '
        'lbPrompt
        '
        Me.lbPrompt.Location = New System.Drawing.Point(12, 12)
        Me.lbPrompt.Name = "lbPrompt"
        Me.lbPrompt.Size = New System.Drawing.Size(261, 77)
        Me.lbPrompt.TabIndex = 0
        '
        'InputBox
        '
        Me.InputBox.AcceptButton = Me.cmdOk
        Me.InputBox.CancelButton = Me.cmdCancel
        Me.InputBox.ClientSize = New System.Drawing.Size(354, 124)
        Me.InputBox.Controls.Add(Me.lbPrompt)
        Me.InputBox.Controls.Add(Me.edValue)
        Me.InputBox.Controls.Add(Me.cmdCancel)
        Me.InputBox.Controls.Add(Me.cmdOk)
        Me.InputBox.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.InputBox.MaximizeBox = False
        Me.InputBox.MinimizeBox = False
        Me.InputBox.Name = "InputBox"
        Me.InputBox.ShowInTaskbar = True
        Me.InputBox.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.InputBox.Text = "InputBox"
        CType(Me.edValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InputBox.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Copies the text only after edValue has passed validation. For a date, that text is already
    ''' rewritten in short date form.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        strOut = edValue.Text
        Me.InputBox.Close()
    End Sub

    ''' <summary>
    ''' The swap applies only when the thread culture is exactly "it-IT". It happens only when the
    ''' text typed so far is already numeric.
    ''' </summary>
    Private Sub edValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles edValue.KeyPress
        If e.KeyChar = "." And strTipoDato = "N" Then
            ' A leading dot stays a dot, because empty text is not numeric.
            If Thread.CurrentThread.CurrentCulture.ToString = "it-IT" And IsNumeric(edValue.Text) Then
                If IsNumeric(edValue.Text) Then
                    e.KeyChar = ","c
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the editor until a parseable date is entered. cmdCancel has
    ''' CausesValidation turned off, so the user can still cancel out of an invalid date.
    ''' </summary>
    Private Sub edValue_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles edValue.Validating
        If strTipoDato <> "D" Then Exit Sub
        Dim strVal As String = edValue.Text
        Dim strSep As String
        If strOut.Trim.Length > 0 Then
            If strOut.IndexOf(" ") > -1 Then
                strOut = strOut.Substring(0, strOut.IndexOf(" "))
            End If
        End If
        ' Anything after the first space, such as a time part, is dropped before parsing.
        If strVal.IndexOf(" ") > -1 Then
            strVal = strVal.Substring(0, strVal.IndexOf(" "))
        End If
        ' Four digits are read as day and month without a year, so the current year is appended.
        ' Month-first patterns are left alone.
        If strVal.Length = 4 And IsNumeric(strVal) Then
            If Not strDateFormat.StartsWith("M/d/") Then
                strVal &= Date.Now.Year.ToString
            End If
        End If
        ' A pattern shorter than 10 characters allows single-digit day or month, so any length
        ' from 3 to 10 is accepted. Full patterns need exactly 4, 6, 8 or 10.
        If strDateFormat.Length < 10 Then
            If strVal.Length < 3 Or strVal.Length > 10 Then
                ' A length outside the allowed range is rejected here, before any reshaping or
                ' parsing is tried.
                oApp.MsgBoxErr(oApp.Tr(Me, 127791222124531250, "Il valore inserito (valore '|" & strVal & "|') non è corretto."))
                e.Cancel = True
                Exit Sub
            End If
        Else
            If strVal.Length <> 4 And strVal.Length <> 6 And strVal.Length <> 8 And strVal.Length <> 10 Then
                oApp.MsgBoxErr(oApp.Tr(Me, 127791222124687500, "Il valore inserito (valore '|" & strVal & "|') non è corretto."))
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' Short patterns split off the year first and then place one separator between day and
        ' month. Text that already contains a separator is passed to the parser unchanged.
        If strDateFormat.Length < 10 Then
            If strVal.IndexOf(strDateSeparator) < 0 Then
                ' Four trailing characters starting with "20" are taken as a full year, anything
                ' else as a two-digit year. Example: "010524" splits into "0105" and "/24", then
                ' becomes "01/05/24".
                If strVal.Length >= 4 AndAlso strVal.Substring(strVal.Length - 4, 2) = "20" Then
                    strSep = strDateSeparator & strVal.Substring(strVal.Length - 4)
                    strVal = strVal.Substring(0, strVal.Length - 4)
                Else
                    strSep = strDateSeparator & strVal.Substring(strVal.Length - 2)
                    strVal = strVal.Substring(0, strVal.Length - 2)
                End If
                ' The remaining day-month part decides where the separator goes. Under a "M/d/"
                ' pattern, "1524" keeps its length of 4 and becomes "15/24", with the separator
                ' inserted after two digits. "10524" becomes "105" and "/24", giving "1/05/24".
                ' Other lengths are left for the parser to judge.
                Select Case strVal.Length
                    Case 2
                        strVal = strVal.Substring(0, 1) & strDateSeparator & strVal.Substring(1, 1) & strSep
                    Case 4
                        strVal = strVal.Substring(0, 2) & strDateSeparator & strVal.Substring(2, 2) & strSep
                    Case 3
                        strVal = strVal.Substring(0, 1) & strDateSeparator & strVal.Substring(1, 2) & strSep
                End Select
            End If
        Else
            ' An 8-character pattern-free entry is split as two, two and four digits. For example,
            ' "01052024" becomes "01/05/2024".
            If strVal.Length = 8 Then
                If strVal.IndexOf(strDateSeparator) < 0 Then
                    strVal = strVal.Substring(0, 2) & strDateSeparator & strVal.Substring(2, 2) & strDateSeparator & strVal.Substring(4, 4)
                End If
            End If
            ' A six-character entry gets a two-digit year, so "010524" becomes "01/05/24".
            If strVal.Length = 6 AndAlso strVal.IndexOf(strDateSeparator) < 0 Then
                strVal = strVal.Substring(0, 2) & strDateSeparator & strVal.Substring(2, 2) & strDateSeparator & strVal.Substring(4, 2)
            End If
        End If
        Try
            ' Parsing follows the current culture, and the editor is rewritten in its short date
            ' form.
            edValue.Text = DateTime.Parse(strVal).ToShortDateString
        Catch ex As Exception
            ' The message shows the reshaped string rather than the raw entry, so the user sees
            ' what was actually parsed.
            oApp.MsgBoxErr(oApp.Tr(Me, 127791222124843750, "Il valore inserito (valore '|" & strVal & "|')  non è corretto."))
            e.Cancel = True
        End Try
    End Sub

End Class
