''' <summary>
''' Shows a text in a memo editor on a 600 by 400 form centred on screen, either editable or
''' read-only. The caller first calls Init, which takes the menu and app and builds the controls,
''' and then sets the public fields before the form is shown. The Load handler reads those fields to
''' set up the editor and the caption. OK only closes the form.
''' </summary>
Public Class FRM__MEMO
    Inherits SytaVan.FRM__CHIL

    Public bReadOnly As Boolean = False
    Public strIn As String = ""
    Public strCaptionForm As String = ""
    Public nMaxLen As Integer = 0
    Public bAllowNull As Boolean = False

    Public Overloads Function Init( _
                            ByRef Menu As CLE__MENU, _
                            ByRef Param As CLE__CLDP, _
                            Optional ByVal Ditta As String = "", _
                            Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean

        oMenu = Menu
        oApp = oMenu.App
        ' An empty Ditta falls back to the application's own Ditta.
        If Ditta <> "" Then DittaCorrente = Ditta Else DittaCorrente = oApp.Ditta

        GctlTipoDoc = ""

        InitializeComponent()

        Return True
    End Function

    Private Sub FRM__MEMO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.ShowInTaskbar = False
            Me.MinimizeBox = False
            Me.Text = strCaptionForm
            Me.Height = 400
            Me.Width = 600
            edMemo.TabIndex = 0
            ' In read-only mode the memo editor is disabled, so it cannot take focus.
            edMemo.Enabled = Not bReadOnly
            edMemo.NTSSetParam(oMenu, strCaptionForm, nMaxLen, bAllowNull)
            edMemo.Text = NTSCStr(strIn)
            DittaCorrente = "*"
            Me.StartPosition = FormStartPosition.CenterScreen

            ' Read-only mode puts a zero-size, enabled edTmp at tab index 0 as the control that
            ' holds focus in place of the disabled memo. Otherwise edTmp is not needed and is
            ' disposed.
            If bReadOnly Then
                edTmp.Parent = Me
                edTmp.NTSSetParam(oMenu, "", 0, True)
                edTmp.Top = 0
                edTmp.Left = 0

                edTmp.Height = 0
                edTmp.Width = 0
                edTmp.Visible = True

                edTmp.Text = ""
                edTmp.TabIndex = 0
                edTmp.Enabled = True
            Else
                edTmp.Dispose()
            End If

        Catch ex As Exception
            Dim errCode As String
            ' Any failure while setting up the form goes to GestError with the app's error
            ' settings, so Load does not throw.
            errCode = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.Close()
    End Sub
End Class
