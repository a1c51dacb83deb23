' A dialog that lets the user pick up to ten reports, one checkbox per slot of arReports. The
' caller fills arReports with "caption|flag" entries and calls Init before the form loads. On
' load, filled slots set the caption and checked state of ckRep1 to ckRep10, and the first empty
' slot hides its checkbox and shrinks the frame and form. OK writes each slot back as "X|S" or
' "X|N" from its checkbox, and Cancel sets every slot to "X|N".
Partial Public Class FRM__CRPE
    Inherits FRM__CHIL
    Public dsPaga As DataSet
    Public oCallParams As CLE__CLDP
    'Array utente
    Public arReports(10) As String
    ''' <summary>
    ''' Must run before the form is shown, because InitControls and every error handler use oMenu
    ''' and oApp; an empty Ditta falls back to the application's company.
    ''' </summary>
    Public Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        'Inizializazion
        oMenu = Menu
        oApp = oMenu.App
        oCallParams = Param
        'Setta la ditta di default
        If Ditta <> "" Then
            DittaCorrente = Ditta
        Else
            DittaCorrente = oApp.Ditta
        End If
        GctlTipoDoc = ""
        'Inizializza il FORM
        InitializeComponent()
        Return True
    End Function

    Public Overridable Sub InitControls()
        Try
            'CAMPI UTENTE
            ckRep1.NTSSetParam(oMenu, "Report 1", "S", "N")
            ckRep2.NTSSetParam(oMenu, "Report 2", "S", "N")
            ckRep3.NTSSetParam(oMenu, "Report 3", "S", "N")
            ckRep4.NTSSetParam(oMenu, "Report 4", "S", "N")
            ckRep5.NTSSetParam(oMenu, "Report 5", "S", "N")
            ckRep6.NTSSetParam(oMenu, "Report 6", "S", "N")
            ckRep7.NTSSetParam(oMenu, "Report 7", "S", "N")
            ckRep8.NTSSetParam(oMenu, "Report 8", "S", "N")
            ckRep9.NTSSetParam(oMenu, "Report 9", "S", "N")
            ckRep10.NTSSetParam(oMenu, "Report 10", "S", "N")
            ' Runs only after all ten checkboxes have been configured.
            NTSScriptExec("InitControls", Me, Nothing)
        Catch Err As Exception
            Dim Msg As String = CLN__STD.GestError(Err, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub FRM__CRPE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ino As Integer = 0
        Dim bFirst As Boolean = True
        Dim sParam() As String
        Try
            InitControls()
            'CONTROLLO DISPONIBILITA'
            ino = 0
            Do While ino <= 9
                If Not arReports(ino) = "" Then
                    ' The flag after "|" decides the checked state, and only "S" checks the box;
                    ' an entry without "|" makes sParam(1) out of range, and the catch then skips
                    ' the remaining slots.
                    sParam = arReports(ino).Split(CChar("|"))
                    CType(Me.NTSFindControlByName(fmReports, "ckRep" & (ino + 1).ToString), NTSCheckBox).Text = sParam(0)
                    CType(Me.NTSFindControlByName(fmReports, "ckRep" & (ino + 1).ToString), NTSCheckBox).Checked = CBool(IIf(sParam(1) = "S", True, False))
                Else
                    CType(Me.NTSFindControlByName(fmReports, "ckRep" & (ino + 1).ToString), NTSCheckBox).Visible = False
                    ' Only the first empty slot resizes the layout. For example, if slots 0 to 3
                    ' are filled, ino is 4 and the frame ends 20 pixels below ckRep4's top;
                    ' Math.Max keeps ino 0 from naming a nonexistent ckRep0.
                    If bFirst = True Then
                        fmReports.Height = CType(NTSFindControlByName(fmReports, "ckRep" & Math.Max(ino, 1).ToString), NTSCheckBox).Top + 20
                        ' The form height follows the new frame bottom plus a 35-pixel margin.
                        Me.Height = fmReports.Top + fmReports.Height + 35
                        bFirst = False
                    End If
                End If
                ino += 1
            Loop
            GctlSetRoules()
        Catch Err As Exception
            Dim Msg As String = CLN__STD.GestError(Err, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim ino As Integer = 0
        Try
            ino = 0
            Do While ino <= 9
                ' Captions are dropped and every flag is cleared, so the caller sees no report
                ' selected after Cancel.
                arReports(ino) = "X|N"
                ino += 1
            Loop
            Me.Close()
        Catch Err As Exception
            Dim Msg As String = CLN__STD.GestError(Err, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim ino As Integer = 0
        Try
            ino = 0
            Do While ino <= 9
                If CType(Me.NTSFindControlByName(fmReports, "ckRep" & (ino + 1).ToString), NTSCheckBox).Checked = True Then
                    ' After OK, only the flag part of each entry is meaningful, because the
                    ' caption is replaced by "X".
                    arReports(ino) = "X|S"
                Else
                    arReports(ino) = "X|N"
                End If
                ino += 1
            Loop
            Me.DialogResult = DialogResult.OK
        Catch Err As Exception
            Dim Msg As String = CLN__STD.GestError(Err, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Public Overridable Sub FRM__CRPE_ActivatedFirst(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ActivatedFirst
        Dim ino As Integer = 0
        Dim bFirst As Boolean = True
        Dim sParam() As String
        Try
            'Scorre i report per vedere se ce ne sono per questo record
            ino = 0
            Do While ino <= 9
                ' Reapplies only the captions, leaving the checked state set during Load
                ' untouched.
                If Not arReports(ino) = "" Then
                    sParam = arReports(ino).Split(CChar("|"))
                    CType(Me.NTSFindControlByName(fmReports, "ckRep" & (ino + 1).ToString), NTSCheckBox).Text = sParam(0)
                End If
                ino += 1
            Loop
            ' Pending window messages are processed before the focus moves to OK.
            Application.DoEvents()
            'Posiziona il focus su Ok
            cmdOk.Focus()
        Catch Err As Exception
            Dim Msg As String = CLN__STD.GestError(Err, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

End Class
