' Shows a modal message dialog whose form and controls are built in code on each call to Show. An
' integer type from 0 to 13 chooses the buttons, their captions, the image and the first focused
' button. Show stores that type in TipoMsg, builds the controls through InitializeComponent, sizes
' and lays out the form from the message text, then blocks in ShowDialog. The click handlers turn
' the pressed button, read together with TipoMsg, into a DialogResult held in msgOut and close the
' form, while FormClosing refuses any close as long as msgOut is still None. Once the dialog
' returns, Show disposes the controls and returns msgOut.
Imports DevExpress.XtraEditors
Imports System.Runtime.InteropServices

''' <summary>
''' Each Show call builds a new XtraForm, so one instance can be reused for several messages; the
''' fields below hold only the state of the current dialog.
''' </summary>
Public Class MsgBoxNew
    <DllImport("user32.dll", EntryPoint:="SetForegroundWindow", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
Public Shared Function SetForegroundWindow(ByVal handle As IntPtr) As Boolean
    End Function
    ' --------------------------------------------------------------
    Private WithEvents MsgBox As DevExpress.XtraEditors.XtraForm
    ''' <summary>
    ''' The controls are declared WithEvents, so the Handles clauses on the four click handlers
    ''' attach to whichever buttons InitializeComponent last assigned to these fields.
    ''' </summary>
    Private WithEvents pnBottom As System.Windows.Forms.Panel
    Private WithEvents cmdCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents cmdNo As DevExpress.XtraEditors.SimpleButton
    Private WithEvents cmdYes As DevExpress.XtraEditors.SimpleButton
    Private WithEvents cmdOk As DevExpress.XtraEditors.SimpleButton
    Private WithEvents pnImage As System.Windows.Forms.Panel
    Private WithEvents pcImage As System.Windows.Forms.PictureBox
    Private WithEvents pnMsg As System.Windows.Forms.Panel
    Private WithEvents lbMsg As System.Windows.Forms.Label
    ''' <summary>
    ''' Stays None until a button is clicked; FormClosing relies on this to refuse other ways of
    ''' closing, and Show returns whatever the click handler stored here.
    ''' </summary>
    Private msgOut As DialogResult = DialogResult.None
    ''' <summary>
    ''' Copy of the nTipo passed to Show; Activated reads it to pick the focused button, and the
    ''' click handlers read it to choose between the usual results and Retry, Abort or Ignore.
    ''' </summary>
    Private TipoMsg As Integer = 0
    ''' <summary>
    ''' Set in Show from oApp.oGvar.bNoFocusMsgBox; when True, Activated aims focus at the label
    ''' rather than at any button.
    ''' </summary>
    Private bNoFocus As Boolean = False
    '------------------------------------------------------------------------
    Private Sub InitializeComponent()
        ' 
        ' MsgBox
        ' 
        Me.MsgBox = New DevExpress.XtraEditors.XtraForm
        ' 
        ' pnBottom
        ' 
        Me.pnBottom = New System.Windows.Forms.Panel
        Me.cmdCancel = New DevExpress.XtraEditors.SimpleButton
        Me.cmdNo = New DevExpress.XtraEditors.SimpleButton
        Me.cmdYes = New DevExpress.XtraEditors.SimpleButton
        Me.cmdOk = New DevExpress.XtraEditors.SimpleButton
        Me.pnImage = New System.Windows.Forms.Panel
        Me.pcImage = New System.Windows.Forms.PictureBox
        Me.pnMsg = New System.Windows.Forms.Panel
        Me.lbMsg = New System.Windows.Forms.Label
        '
        Me.pnBottom.SuspendLayout()
        Me.pnImage.SuspendLayout()
        CType(Me.pcImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnMsg.SuspendLayout()
        Me.MsgBox.SuspendLayout()
        '
        Me.pnBottom.Controls.Add(Me.cmdCancel)
        Me.pnBottom.Controls.Add(Me.cmdNo)
        Me.pnBottom.Controls.Add(Me.cmdYes)
        Me.pnBottom.Controls.Add(Me.cmdOk)
        Me.pnBottom.Dock = DockStyle.Bottom
        Me.pnBottom.Location = New System.Drawing.Point(0, 56)
        Me.pnBottom.Name = "pnBottom"
        Me.pnBottom.Size = New System.Drawing.Size(174, 33)
        Me.pnBottom.TabIndex = 1
        '
        ' cmdCancel
        ' 
        Me.cmdCancel.Location = New System.Drawing.Point(255, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Annulla"
        ' 
        ' cmdNo
        ' 
        Me.cmdNo.Location = New System.Drawing.Point(174, 3)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(75, 25)
        Me.cmdNo.TabIndex = 4
        Me.cmdNo.Text = "&No"
        ' 
        ' cmdYes
        ' 
        Me.cmdYes.Location = New System.Drawing.Point(93, 3)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(75, 25)
        Me.cmdYes.TabIndex = 3
        Me.cmdYes.Text = "&Si"
        ' 
        ' cmdOk
        ' 
        Me.cmdOk.Location = New System.Drawing.Point(12, 3)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "&Ok"
        ' 
        ' pnImage
        ' 
        Me.pnImage.Controls.Add(Me.pcImage)
        Me.pnImage.Dock = DockStyle.Left
        Me.pnImage.Location = New System.Drawing.Point(0, 0)
        Me.pnImage.Name = "pnImage"
        Me.pnImage.Size = New System.Drawing.Size(64, 56)
        Me.pnImage.TabIndex = 3
        ' 
        ' pcImage
        ' 
        Me.pcImage.Location = New System.Drawing.Point(3, 3)
        Me.pcImage.Name = "pcImage"
        Me.pcImage.Size = New System.Drawing.Size(58, 52)
        Me.pcImage.TabIndex = 0
        Me.pcImage.TabStop = False
        ' 
        ' pnMsg
        ' 
        Me.pnMsg.Controls.Add(Me.lbMsg)
        Me.pnMsg.Dock = DockStyle.Fill
        Me.pnMsg.Location = New System.Drawing.Point(64, 0)
        Me.pnMsg.Name = "pnMsg"
        Me.pnMsg.Size = New System.Drawing.Size(110, 56)
        Me.pnMsg.TabIndex = 4
        ' 
        ' lbMsg
        ' 
        Me.lbMsg.BorderStyle = BorderStyle.None
        Me.lbMsg.TextAlign = ContentAlignment.MiddleLeft
        Me.lbMsg.AutoSize = True
        Me.lbMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbMsg.Location = New System.Drawing.Point(0, 0)
        Me.lbMsg.Name = "lbMsg"
        Me.lbMsg.Size = New System.Drawing.Size(110, 56)
        Me.lbMsg.BackColor = System.Drawing.Color.Transparent
        Me.lbMsg.TabIndex = 0
        Me.lbMsg.Text = ""
        ' 
        ' MsgBoxNew
        ' 
        Me.MsgBox.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.MsgBox.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.MsgBox.ClientSize = New System.Drawing.Size(174, 89)
        Me.MsgBox.Controls.Add(Me.pnMsg)
        Me.MsgBox.Controls.Add(Me.pnImage)
        Me.MsgBox.Controls.Add(Me.pnBottom)
        Me.MsgBox.Controls.Add(New System.Windows.Forms.TextBox)
        Me.MsgBox.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MsgBox.MaximizeBox = False
        Me.MsgBox.MinimizeBox = False
        Me.MsgBox.MinimumSize = New System.Drawing.Size(180, 115)
        Me.MsgBox.Name = "MsgBoxNew"
        Me.MsgBox.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.MsgBox.Text = "Messaggio di Business NET"
        Me.MsgBox.ShowInTaskbar = True
        '
        Me.pnBottom.ResumeLayout(False)
        Me.pnImage.ResumeLayout(False)
        CType(Me.pcImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnMsg.ResumeLayout(False)
        Me.MsgBox.ResumeLayout(False)
    End Sub
    '------------------------------------------------------------------------
    Private Sub MsgBox_Activated(ByVal sender As Object, ByVal e As EventArgs)

        ' Activated runs once the form is on screen, where Focus can take effect; the Focus calls
        ' inside Show run before ShowDialog, while the buttons cannot yet take focus.
        If bNoFocus Then
            lbMsg.TabIndex = 0
            lbMsg.Focus()
        Else
            ' First button by type: OK for 0, 1, 7 and 9; Yes for 2, 4 and 11; No for 3, 5 and 13;
            ' Cancel for 6, 8, 10 and 12. For 11 to 13 these buttons carry the Annulla, Riprova
            ' and Ignora captions set in Show, and any other value focuses nothing.
            Select Case TipoMsg
                Case 0
                    cmdOk.Focus()
                Case 1
                    cmdOk.Focus()

                Case 2
                    cmdYes.Focus()

                Case 3
                    cmdNo.Focus()

                Case 4
                    cmdYes.Focus()
                Case 5
                    cmdNo.Focus()

                Case 6
                    cmdCancel.Focus()

                Case 7
                    cmdOk.Focus()

                Case 8
                    cmdCancel.Focus()

                Case 9
                    cmdOk.Focus()

                Case 10
                    cmdCancel.Focus()

                Case 11
                    cmdYes.Focus()

                Case 12
                    cmdCancel.Focus()

                Case 13
                    cmdNo.Focus()

            End Select
        End If
        ' Show set Opacity to 0 before ShowDialog, so the form only becomes visible after focus
        ' has been placed.
        MsgBox.Opacity = 100
    End Sub
    '------------------------------------------------------------------------
    Private Sub MsgBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' KeyPreview is enabled in Show, so the form sees keys before the buttons do; any key
        ' pressed while Ctrl, Alt and Shift are all held shows the call stack.
        If (e.Control And e.Alt And e.Shift) Then
            ' Built with file information, so frames include file names and line numbers where
            ' debug symbols exist.
            Dim oTrace As New System.Diagnostics.StackTrace(True)
            Dim strMsg As String = oTrace.ToString
            ' Split on carriage return alone, so each piece after the first still begins with the
            ' line feed of its line break.
            Dim strArr() As String = strMsg.Split(ControlChars.Cr)

            strMsg = ""
            ' Frames are taken from index 20 onward, keeping only those in SytaVan outside this
            ' class. With 20 or fewer lines the message box is empty.
            For j As Integer = 20 To strArr.Length - 1
                ' The SytaVan test ignores case by upper-casing the frame, while the exclusion of
                ' this class matches case-sensitively.
                If strArr(j).ToUpper.IndexOf("SYTAVAN") > -1 Then
                    If strArr(j).IndexOf("SytaVan.MsgBoxNew") = -1 Then
                        strMsg = strMsg & strArr(j) & vbCrLf
                    End If
                End If
            Next

            MessageBox.Show(strMsg)
        End If
    End Sub
    '------------------------------------------------------------------------
    Private oOldCursor As Cursor

    ''' <summary>
    ''' Attached in Show to the form built by InitializeComponent.
    ''' </summary>
    Private Sub MsgBox_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Puts back the cursor that Show saved before forcing the default arrow.
        MsgBox.Cursor = oOldCursor
        ' Closing by the title-bar button, Alt+F4 or the system menu is cancelled, because only
        ' the click handlers set msgOut before calling Close.
        If msgOut = DialogResult.None Then e.Cancel = True
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------- Procedura Principale della Classe
    Public Function Show(ByRef oApp As CLE__APP, ByVal strMsg As String, _
            ByVal nTipo As Integer, ByVal strCaption As String) As DialogResult

        ' leftB is the spare width added around the button row when enforcing a minimum form
        ' width; leftD is the extra width for two buttons and leftT the extra width for three.
        Dim leftB As Integer = 100
        Dim leftD As Integer = 20
        Dim leftT As Integer = 40
        Dim num As Integer = 0

        TipoMsg = nTipo
        ' Reset so that a second Show on the same instance neither inherits the previous answer
        ' nor lets FormClosing through early.
        msgOut = DialogResult.None

        InitializeComponent()

        MsgBox.Text = strCaption
        MsgBox.KeyPreview = True
        ' Trimmed so that leading or trailing spaces and line breaks do not enlarge the label's
        ' preferred size used for sizing below.
        lbMsg.Text = strMsg.Trim
        '------------------------------------- Patch con oggetto cursor
        oOldCursor = MsgBox.Cursor
        MsgBox.Cursor = System.Windows.Forms.Cursors.Default
        '------------------------------------ Stile Pulsanti
        If oApp.bTouchScreen Or oApp.bBigChar Then
            ' Touch or large-text mode makes the buttons 28 high instead of the designer's 25.
            cmdOk.Height = 28
            cmdCancel.Height = 28
            cmdYes.Height = 28
            cmdNo.Height = 28
        End If

        ' Type 0 loads error.gif, type 1 info.gif and every other type question.gif. If loading
        ' throws, the error is swallowed before pnImage is widened, so the panel keeps its
        ' designer width of 64 and shows no picture.
        Try
            If nTipo = 0 Then
                pcImage.BackgroundImage = Image.FromFile(oApp.ChildImageDir & "\error.gif")
            ElseIf nTipo = 1 Then
                pcImage.BackgroundImage = Image.FromFile(oApp.ChildImageDir & "\info.gif")
            Else
                pcImage.BackgroundImage = Image.FromFile(oApp.ChildImageDir & "\question.gif")
            End If
            pnImage.Width = 80
            pcImage.BackgroundImageLayout = ImageLayout.Center
        Catch ex As Exception
        End Try
        '------------------------------------------ Label e buttons
        AddHandler Me.MsgBox.Activated, AddressOf MsgBox_Activated
        AddHandler Me.MsgBox.KeyDown, AddressOf MsgBox_KeyDown
        AddHandler Me.MsgBox.FormClosing, AddressOf MsgBox_FormClosing

        ' Captions come from oApp.Tr, which is given this object, a numeric key and the default
        ' caption; types 9 to 13 later replace some of these.
        cmdYes.Text = oApp.Tr(Me, 129161576636601953, "&Si")
        cmdNo.Text = oApp.Tr(Me, 129161576783164453, "&No")
        cmdCancel.Text = oApp.Tr(Me, 129161576796523828, "&Annulla")
        cmdOk.Text = oApp.Tr(Me, 129161576809805078, "&Ok")
        '----------------------------------------------------------------
        ' Accessibilita handicap visivi (bigchar)
        '----------------------------------------------------------------
        If oApp.bBigChar Then
            ' Each font is rebuilt at its size times BigCharResizeFactor, keeping name, style and
            ' unit, so a factor of 1.5 turns a 10-point font into 15 points. This runs before
            ' sizing, so the larger text also widens the form.
            lbMsg.Font = New Font(lbMsg.Font.Name, lbMsg.Font.Size * Convert.ToSingle(oApp.BigCharResizeFactor), lbMsg.Font.Style, lbMsg.Font.Unit)
            cmdYes.Font = New Font(cmdYes.Font.Name, cmdYes.Font.Size * Convert.ToSingle(oApp.BigCharResizeFactor), cmdYes.Font.Style, cmdYes.Font.Unit)
            cmdNo.Font = New Font(cmdNo.Font.Name, cmdNo.Font.Size * Convert.ToSingle(oApp.BigCharResizeFactor), cmdNo.Font.Style, cmdNo.Font.Unit)
            cmdCancel.Font = New Font(cmdCancel.Font.Name, cmdCancel.Font.Size * Convert.ToSingle(oApp.BigCharResizeFactor), cmdCancel.Font.Style, cmdCancel.Font.Unit)
            cmdOk.Font = New Font(cmdOk.Font.Name, cmdOk.Font.Size * Convert.ToSingle(oApp.BigCharResizeFactor), cmdOk.Font.Style, cmdOk.Font.Unit)
        End If
        '----------------------------------- Dimensionamento finestra
        MsgBox.Width = lbMsg.PreferredSize.Width + pnImage.Width + 20
        ' Width is the label's preferred unwrapped width plus the image panel plus 20 (e.g. 300 +
        ' 80 + 20 = 400). It is then capped at 100 pixels less than the primary screen width.
        If MsgBox.Width > (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - 100) Then
            MsgBox.Width = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - 100)
        End If
        ' Height adds the label's preferred height, the 33-pixel button panel, one pixel per 15
        ' characters, and 50. A one-line, 150-character message with preferred height 13 gives 13
        ' + 33 + 10 + 50 = 106, which the form's 115 minimum height then raises.
        MsgBox.Height = lbMsg.PreferredSize.Height + pnBottom.Height + CInt(lbMsg.Text.Length / 15) + 50

        If MsgBox.Height > (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - 100) Then
            MsgBox.Height = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - 100)
        End If

        ' Turned off after the preferred size has been read, so the label, docked to fill pnMsg,
        ' keeps the panel's size instead of resizing to its text.
        lbMsg.AutoSize = False
        '--------------------------------------------------- Dimensionamento x Palmare
        If CLN__STD.IsPalmare Then
            ' On a handheld the computed size is replaced by a fixed 240 by 240 form with narrower
            ' buttons and margins. With these values the minimum-width checks below stay under
            ' 240; three buttons need 60 * 3 + 10 + 20 = 210.
            MsgBox.Height = 240
            MsgBox.Width = 240
            cmdOk.Width = 60
            cmdYes.Width = 60
            cmdNo.Width = 60
            cmdCancel.Width = 60
            leftB = 20
            leftD = 20
            leftT = 10
        End If
        ' Read here and used by Activated once the form is shown.
        bNoFocus = oApp.oGvar.bNoFocusMsgBox
        '----------------------------------------------------------------
        ' Focus Buttons
        '----------------------------------------------------------------
        Select Case nTipo
            ' OK
            Case 0
                ' Types 0 and 1 differ only in their image and show a single centred OK button;
                ' with client width 300 and button width 75, Left comes to about 112. For a type
                ' outside 0 to 13 no branch runs, so all four buttons stay visible at their
                ' designer positions.
                cmdOk.Visible = True
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = False

                ' cmdOk.Width stands for any button's width, since all four share it, even in
                ' types where OK is hidden.
                If MsgBox.Width < (cmdOk.Width + leftB) Then
                    MsgBox.Width = cmdOk.Width + leftB
                End If
                cmdOk.Left = (MsgBox.ClientRectangle.Width / 2 - cmdOk.Width / 2)
                cmdOk.Focus()

                ' OK
            Case 1
                cmdOk.Visible = True
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = False

                If MsgBox.Width < (cmdOk.Width + leftB) Then
                    MsgBox.Width = cmdOk.Width + leftB
                End If
                cmdOk.Left = (MsgBox.ClientRectangle.Width / 2 - cmdOk.Width / 2)
                cmdOk.Focus()
                ' YES - NO
            Case 2
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = False

                ' Two-button minimum: 75 * 2 + 20 + 100 = 270.
                If MsgBox.Width < (cmdOk.Width * 2 + leftD + leftB) Then
                    MsgBox.Width = cmdOk.Width * 2 + leftD + leftB
                End If
                ' Yes ends 10 pixels left of centre and No starts 10 pixels right of it. With
                ' width 75 and leftD 20, Yes.Left = centre - 85, so the pair sits centred with a
                ' 20-pixel gap.
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - (cmdYes.Width + cmdNo.Width + leftD) / 2)
                cmdNo.Left = (MsgBox.ClientRectangle.Width / 2 + 10)
                cmdYes.Focus()
                ' NO - YES 
            Case 3
                ' Same layout as type 2, with Yes still on the left; only the first focus moves to
                ' No.
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = False

                If MsgBox.Width < (cmdOk.Width * 2 + leftD + leftB) Then
                    MsgBox.Width = cmdOk.Width * 2 + leftD + leftB
                End If
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - (cmdYes.Width + cmdNo.Width + leftD) / 2)
                cmdNo.Left = (MsgBox.ClientRectangle.Width / 2 + 10)
                cmdNo.Focus()
                ' YES - NO - CANCEL 
            Case 4
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = True

                ' Three-button minimum: 75 * 3 + 40 + 100 = 365.
                If MsgBox.Width < (cmdOk.Width * 3 + leftT + leftB) Then
                    MsgBox.Width = cmdOk.Width * 3 + leftT + leftB
                End If
                ' No is centred on the form's outer Width, while Yes and Cancel are placed from
                ' the client width. With client width 349 and button width 75, Yes.Left is about
                ' 174.5 - 122.5 = 52 and Cancel.Left about 174.5 + 57.5 = 232.
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - cmdYes.Width - 10 - cmdNo.Width / 2)
                cmdNo.Left = (MsgBox.Width / 2 - cmdNo.Width / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10 + cmdNo.Width / 2 + 10)
                cmdYes.Focus()
                ' NO - YES - CANCEL
            Case 5
                ' Types 5 and 6 repeat the type 4 layout; only the first focused button changes,
                ' to No and to Cancel.
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = True

                If MsgBox.Width < (cmdOk.Width * 3 + leftT + leftB) Then
                    MsgBox.Width = cmdOk.Width * 3 + leftT + leftB
                End If
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - cmdYes.Width - 10 - cmdNo.Width / 2)
                cmdNo.Left = (MsgBox.Width / 2 - cmdNo.Width / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10 + cmdNo.Width / 2 + 10)
                cmdNo.Focus()
                ' CANCEL - YES - NO
            Case 6
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = True

                If MsgBox.Width < (cmdOk.Width * 3 + leftT + leftB) Then
                    MsgBox.Width = cmdOk.Width * 3 + leftT + leftB
                End If
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - cmdYes.Width - 10 - cmdNo.Width / 2)
                cmdNo.Left = (MsgBox.Width / 2 - cmdNo.Width / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10 + cmdNo.Width / 2 + 10)
                cmdCancel.Focus()
                ' OK - CANCEL
            Case 7
                ' Type 7 uses the two-button layout, with OK in the Yes position and Cancel in the
                ' No position; type 8 differs only in focusing Cancel.
                cmdOk.Visible = True
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = True

                If MsgBox.Width < (cmdOk.Width * 2 + leftD + leftB) Then
                    MsgBox.Width = cmdOk.Width * 2 + leftD + leftB
                End If
                cmdOk.Left = (MsgBox.ClientRectangle.Width / 2 - (cmdOk.Width + cmdCancel.Width + leftD) / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10)
                cmdOk.Focus()
                ' CANCEL - OK
            Case 8
                cmdOk.Visible = True
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = True

                If MsgBox.Width < (cmdOk.Width * 2 + leftD + leftB) Then
                    MsgBox.Width = cmdOk.Width * 2 + leftD + leftB
                End If
                cmdOk.Left = (MsgBox.ClientRectangle.Width / 2 - (cmdOk.Width + cmdCancel.Width + leftD) / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10)
                cmdCancel.Focus()
                ' RETRY - ANNULLA
            Case 9
                cmdOk.Visible = True
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = True
                ' Types 9 and 10 relabel OK as Riprova, and cmdOk_Click then returns Retry instead
                ' of OK; type 10 differs only in starting on Cancel.
                cmdOk.Text = oApp.Tr(Me, 129161575717578516, "Riprova")

                If MsgBox.Width < (cmdOk.Width * 2 + leftD + leftB) Then
                    MsgBox.Width = cmdOk.Width * 2 + leftD + leftB
                End If
                cmdOk.Left = (MsgBox.ClientRectangle.Width / 2 - (cmdOk.Width + cmdCancel.Width + leftD) / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10)
                cmdOk.Focus()
            Case 10
                cmdOk.Visible = True
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = True
                cmdOk.Text = oApp.Tr(Me, 130420398993155272, "Riprova")

                If MsgBox.Width < (cmdOk.Width * 2 + leftD + leftB) Then
                    MsgBox.Width = cmdOk.Width * 2 + leftD + leftB
                End If
                cmdOk.Left = (MsgBox.ClientRectangle.Width / 2 - (cmdOk.Width + cmdCancel.Width + leftD) / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10)
                cmdCancel.Focus()
                ' ANNULLA - RIPROVA - IGNORA
            Case 11
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = True

                ' Types 11 to 13 reuse the three-button layout with new captions, and the click
                ' handlers map Yes to Abort, No to Retry and Cancel to Ignore. They differ only in
                ' the Tr keys and in the button Activated focuses: Annulla, Ignora, Riprova.
                cmdYes.Text = oApp.Tr(Me, 129161575226943750, "Annulla")
                cmdNo.Text = oApp.Tr(Me, 129161575239502344, "Riprova")
                cmdCancel.Text = oApp.Tr(Me, 129161575253096094, "Ignora")

                If MsgBox.Width < (cmdOk.Width * 3 + leftT + leftB) Then
                    MsgBox.Width = cmdOk.Width * 3 + leftT + leftB
                End If
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - cmdYes.Width - 10 - cmdNo.Width / 2)
                cmdNo.Left = (MsgBox.Width / 2 - cmdNo.Width / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10 + cmdNo.Width / 2 + 10)
                cmdOk.Focus()
                ' Tentativi1 ----- ANNULLA - RIPROVA - IGNORA
            Case 12
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = True

                cmdYes.Text = oApp.Tr(Me, 130420410216820853, "Annulla")
                cmdNo.Text = oApp.Tr(Me, 130420410737136683, "Riprova")
                cmdCancel.Text = oApp.Tr(Me, 130420413427466401, "Ignora")

                If MsgBox.Width < (cmdOk.Width * 3 + leftT + leftB) Then
                    MsgBox.Width = cmdOk.Width * 3 + leftT + leftB
                End If
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - cmdYes.Width - 10 - cmdNo.Width / 2)
                cmdNo.Left = (MsgBox.Width / 2 - cmdNo.Width / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10 + cmdNo.Width / 2 + 10)
                cmdCancel.Focus()
                ' Tentativi2 -----  ANNULLA - RIPROVA - IGNORA
            Case 13
                cmdOk.Visible = False
                cmdYes.Visible = True
                cmdNo.Visible = True
                cmdCancel.Visible = True

                cmdYes.Text = oApp.Tr(Me, 130420410254164842, "Annulla")
                cmdNo.Text = oApp.Tr(Me, 130420410767918130, "Riprova")
                cmdCancel.Text = oApp.Tr(Me, 130420413469497920, "Ignora")

                If MsgBox.Width < (cmdOk.Width * 3 + leftT + leftB) Then
                    MsgBox.Width = cmdOk.Width * 3 + leftT + leftB
                End If
                cmdYes.Left = (MsgBox.ClientRectangle.Width / 2 - cmdYes.Width - 10 - cmdNo.Width / 2)
                cmdNo.Left = (MsgBox.Width / 2 - cmdNo.Width / 2)
                cmdCancel.Left = (MsgBox.ClientRectangle.Width / 2 + 10 + cmdNo.Width / 2 + 10)
                cmdNo.Focus()
        End Select
        '------------------------------------------------ Centratura TOUCH SCREEN
        If oApp.bTouchScreen Then
            ' Touch screens get manual placement, centred horizontally on the primary working area
            ' and 150 pixels above its vertical centre; a 200-high form on a 768-high area gets
            ' Top = 284 - 150 = 134.
            MsgBox.StartPosition = FormStartPosition.Manual
            MsgBox.Top = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - MsgBox.Height) / 2 - 150
            MsgBox.Left = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - MsgBox.Width) / 2
        End If
        Try
            ' Cleared first; the file chosen depends on CLN__STD.FRIENDLY, and if loading throws,
            ' the error is swallowed and the icon stays cleared.
            MsgBox.Icon = Nothing
            If CLN__STD.FRIENDLY Then
                MsgBox.Icon = New Icon(oApp.ChildImageDir & "\friend.ico")
            Else
                MsgBox.Icon = New Icon(oApp.ChildImageDir & "\child.ico")
            End If
        Catch
        End Try

        ' The form starts invisible until Activated raises its opacity, and ShowDialog blocks
        ' until a click handler has set msgOut and closed the form.
        MsgBox.Opacity = 0
        MsgBox.ShowDialog()


        lbMsg.Dispose()
        ' The loaded image is disposed explicitly, since Image.FromFile keeps its file open until
        ' then.
        If pcImage.BackgroundImage IsNot Nothing Then pcImage.BackgroundImage.Dispose()
        pcImage.Dispose()
        cmdOk.Dispose()
        cmdCancel.Dispose()
        cmdYes.Dispose()
        cmdCancel.Dispose()
        pnBottom.Dispose()
        pnImage.Dispose()
        pnMsg.Dispose()
        MsgBox.Dispose()

        ' msgOut is a field, so the answer survives the disposal above; it is OK, Yes, No, Cancel,
        ' Retry, Abort or Ignore, depending on the button and TipoMsg.
        Show = msgOut
    End Function
    '------------------------------------------------------------------------
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
        ' Only types 9 and 10 give this button the Riprova caption, so only they answer Retry.
        If TipoMsg = 9 Or TipoMsg = 10 Then
            msgOut = DialogResult.Retry
        Else
            msgOut = DialogResult.OK
        End If
        ' Close now passes FormClosing, because msgOut is no longer None.
        MsgBox.Close()
    End Sub
    Private Sub cmdYes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdYes.Click
        ' For types 11 to 13 this button reads Annulla and answers Abort.
        If TipoMsg = 11 Or TipoMsg = 12 Or TipoMsg = 13 Then
            msgOut = DialogResult.Abort
        Else
            msgOut = DialogResult.Yes
        End If
        MsgBox.Close()
    End Sub

    Private Sub cmdNo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNo.Click
        ' For types 11 to 13 this button reads Riprova and answers Retry.
        If TipoMsg = 11 Or TipoMsg = 12 Or TipoMsg = 13 Then
            msgOut = DialogResult.Retry
        Else
            msgOut = DialogResult.No
        End If
        MsgBox.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' For types 11 to 13 this button reads Ignora and answers Ignore.
        If TipoMsg = 11 Or TipoMsg = 12 Or TipoMsg = 13 Then
            msgOut = DialogResult.Ignore
        Else
            msgOut = DialogResult.Cancel
        End If
        MsgBox.Close()
    End Sub
End Class
