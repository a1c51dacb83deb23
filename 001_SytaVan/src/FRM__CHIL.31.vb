' Runs modal dialogs and file transfers for a form whose screen is drawn by a remote client.
' Instead of opening windows locally, the methods append pipe-delimited commands to the shared
' child-response buffer. Each command holds the form name, a verb and a payload. IS_MSGBOX_P and
' IS_SHOWFORMDIALOG follow the same order: register the form in the form table, prepare it, queue
' its layout under UIMODAL, then loop. Each turn of the loop sends the buffer through
' SendMsgBoxOrModalFormClient, empties it and passes the client's reply to ProcessMessage, until a
' close marker appears. IS_AGGCONTROLREALTIME alone sends directly, bypassing the buffer.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Drawing

Imports System.IO


Partial Public Class FRM__CHIL

    Inherits DevExpress.XtraEditors.XtraForm

#Region "Variabili"

    '<UserDesigned>serve per disegnare un FORM MODALE</UserDesigned>

#End Region

    ''' <summary>
    ''' Shows a message box on the client and blocks until it closes, returning the box's
    ''' strValueOut, or "" when skipped or when the link fails. nTipo picks the buttons: -1 is an
    ''' input box with OK, 0/1 OK only, 2/3 Yes/No, 4-6 Yes/No/Cancel, 7/8 OK/Cancel, 9/10
    ''' RETRY/Cancel, 11-13 ABORT/RETRY/IGNORE. Values in one group differ only in which button
    ''' receives focus.
    ''' </summary>
    Public Function IS_MSGBOX_P(ByVal strMsg As String, ByVal nTipo As Integer, ByVal strDefault As String, ByVal strTipoDato As String, ByVal bMask As Boolean) As String

        ' While the form is loading, no box is shown and the caller gets "", the same value as an
        ' empty answer.
        If bInFormLoad Then Return ""

        Dim strRitorno As String = ""

        Dim nNewWidth As Integer

        Dim bCloseForm As Boolean = False

        ' The box is a new FRMMSGBOX sharing this form's application, menu and company context;
        ' each exit from the loop below disposes it.
        Dim oForm As New FRMMSGBOX
        '<ADD>28-03-2016</ADD>
        oForm.oApp = oApp
        oForm.oMenu = oMenu

        oForm.DittaCorrente = DittaCorrente
        oForm.Text = "Messaggio da " & oApp.NomeProcedura
        oForm.bModal = True
        oForm.Name = "NTSUIMSGBOX"

        '<NB>viene calcolato dinamicamente</NB>
        Dim nNewWidthMax As Integer = 768
        '<ADD>22-07-2013</ADD>
        Dim oGraphic As Graphics = Graphics.FromImage(New Bitmap(1, 1))
        '</ADD>
        Dim oFont As Font
        ' On "WIN" the box is 450 px wide and the font is measured at the label size divided by
        ' 1.2 (12 pt measures as 10 pt). On any other SO_TYPE the wrap limit stays 768 px at the
        ' label's own size.
        If oApp.SO_TYPE = "WIN" Then
            oForm.Width = 450
            nNewWidthMax = 450
            '<UPD>04-01-2011</UPD>
            oFont = New Font(oForm.lbMsg.Font.FontFamily, CSng(oForm.lbMsg.Font.Size / 1.2))
        Else
            oFont = New Font(oForm.lbMsg.Font.FontFamily, oForm.lbMsg.Font.Size)
        End If

        '<ADD>09-11-2012</ADD>
        '<UPD>04-10-2018</UPD>
        Dim StringaCon_R As String
        '<UPD>19-04-2019</UPD>
        Dim StringaFinale As String = ""
        '                        
        For Each MiaRiga As String In strMsg.Replace(vbCrLf, "§").Split("§".ToCharArray())
            ' Each message line is measured separately; the split happens at CrLf and also at any
            ' literal "§" in the text. Lines within nNewWidthMax pass through unchanged, and every
            ' emitted line ends in CrLf, so the label text always ends with a line break.
            StringaCon_R = MiaRiga
            '<ADD>22-07-2013</ADD>
            'calcolo
            Dim oSize As SizeF = oGraphic.MeasureString(StringaCon_R, oFont)
            ' MeasureString returns a Single; assigning it to Integer rounds to whole pixels.
            Dim BASE_WIDTH As Integer = oSize.Width 'in pixel
            '<ADD>19-04-2019</ADD>
            If BASE_WIDTH > nNewWidthMax Then
                '</ADD>
                '</ADD>'
                Dim Rapporto As Integer = CLN__STD.NTSCInt(StringaCon_R.Length / BASE_WIDTH * nNewWidthMax)
                ' Rapporto estimates how many characters fit: length / width * limit, so 200
                ' characters measuring 900 px against 450 px gives 100. Each turn cuts at the last
                ' space at or before that index, or at index Rapporto itself when there is none.
                ' The loop ends once the remainder is no longer than Rapporto.
                While True
                    Dim lastIndex As Integer = StringaCon_R.LastIndexOf(" ", Rapporto)
                    If lastIndex = -1 Then
                        lastIndex = Rapporto
                    End If
                    StringaFinale &= (StringaCon_R.Substring(0, lastIndex) & vbCrLf)
                    ' With Rapporto 100 and a space at 95, the chunk is characters 0-94 and the
                    ' remainder starts at 96, so the space is dropped.
                    StringaCon_R = StringaCon_R.Substring(lastIndex + 1)
                    If StringaCon_R.Length <= Rapporto Then
                        StringaFinale &= (StringaCon_R & vbCrLf)
                        Exit While
                    End If
                End While
                '<ADD>19-04-2019</ADD>
            Else
                StringaFinale &= (StringaCon_R & vbCrLf)
            End If
            '</ADD>
            '</ADD>          
        Next
        '</ADD>
        oForm.lbMsg.Text = StringaFinale

        ' The box is not made a top-level window; what the user sees is the layout queued for the
        ' client below.
        oForm.TopLevel = False

        Dim nLeft As Integer = 100
        Dim nTop As Integer = 20 '15
        Dim nRight As Integer = 40
        Dim ctrlF As Control = Nothing

        'quanto è alta la finestra ???
        'costante su X righe ???
        Select Case nTipo
            ' Single-button layouts center OK on the wrap width: with 450 px and an 80 px button,
            ' Left = 225 - 40 = 185. Multi-button layouts start at x = 100 with 50 px gaps. Any
            ' nTipo outside -1..13 leaves the buttons as the designer set them.
            Case -1
                oForm.cmdOk.Visible = True
                oForm.cmdYes.Visible = False
                oForm.cmdNo.Visible = False
                oForm.cmdCancel.Visible = False

                oForm.cmdOk.Left = nNewWidthMax / 2 - oForm.cmdOk.Width / 2
                oForm.cmdOk.Focus()

                SetFocus(oForm.cmdOk.Handle)
                SetFocus(oForm.cmdOk.Handle)
            Case 0, 1
                oForm.cmdOk.Visible = True
                oForm.cmdYes.Visible = False
                oForm.cmdNo.Visible = False
                oForm.cmdCancel.Visible = False

                oForm.cmdOk.Left = nNewWidthMax / 2 - oForm.cmdOk.Width / 2
                oForm.cmdOk.Focus()

                SetFocus(oForm.cmdOk.Handle)
                SetFocus(oForm.cmdOk.Handle)
            Case 2
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = False

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50

                oForm.cmdYes.Focus()

                SetFocus(oForm.cmdYes.Handle)
                SetFocus(oForm.cmdYes.Handle)
            Case 3
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = False

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50

                oForm.cmdNo.Focus()

                SetFocus(oForm.cmdNo.Handle)
                SetFocus(oForm.cmdNo.Handle)
            Case 4
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = True

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50
                oForm.cmdCancel.Left = oForm.cmdNo.Left + oForm.cmdNo.Width + 50

                oForm.cmdYes.Focus()

                SetFocus(oForm.cmdYes.Handle)
                SetFocus(oForm.cmdYes.Handle)
            Case 5
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = True

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50
                oForm.cmdCancel.Left = oForm.cmdNo.Left + oForm.cmdNo.Width + 50

                oForm.cmdNo.Focus()

                SetFocus(oForm.cmdNo.Handle)
                SetFocus(oForm.cmdNo.Handle)
            Case 6
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = True

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50
                oForm.cmdCancel.Left = oForm.cmdNo.Left + oForm.cmdNo.Width + 50

                oForm.cmdCancel.Focus()

                SetFocus(oForm.cmdCancel.Handle)
                SetFocus(oForm.cmdCancel.Handle)
            Case 7
                oForm.cmdOk.Visible = True
                oForm.cmdYes.Visible = False
                oForm.cmdNo.Visible = False
                oForm.cmdCancel.Visible = True

                oForm.cmdOk.Left = 100
                oForm.cmdCancel.Left = oForm.cmdOk.Left + oForm.cmdOk.Width + 50

                oForm.cmdOk.Focus()

                SetFocus(oForm.cmdOk.Handle)
                SetFocus(oForm.cmdOk.Handle)
            Case 8
                oForm.cmdOk.Visible = True
                oForm.cmdYes.Visible = False
                oForm.cmdNo.Visible = False
                oForm.cmdCancel.Visible = True

                oForm.cmdOk.Left = 100
                oForm.cmdCancel.Left = oForm.cmdOk.Left + oForm.cmdOk.Width + 50

                oForm.cmdCancel.Focus()

                SetFocus(oForm.cmdCancel.Handle)
                SetFocus(oForm.cmdCancel.Handle)
            Case 9
                oForm.cmdOk.Visible = True
                oForm.cmdYes.Visible = False
                oForm.cmdNo.Visible = False
                oForm.cmdCancel.Visible = True

                ' Types 9 and 10 reuse the OK button relabelled RETRY; 9 focuses RETRY and 10
                ' focuses Cancel.
                oForm.cmdOk.Text = "RETRY"
                oForm.cmdOk.Left = 100
                oForm.cmdCancel.Left = oForm.cmdOk.Left + oForm.cmdOk.Width + 50

                oForm.cmdOk.Focus()

                SetFocus(oForm.cmdOk.Handle)
                SetFocus(oForm.cmdOk.Handle)
            Case 10
                oForm.cmdOk.Visible = True
                oForm.cmdYes.Visible = False
                oForm.cmdNo.Visible = False
                oForm.cmdCancel.Visible = True

                oForm.cmdOk.Text = "RETRY"
                oForm.cmdOk.Left = 100
                oForm.cmdCancel.Left = oForm.cmdOk.Left + oForm.cmdOk.Width + 50

                oForm.cmdCancel.Focus()

                SetFocus(oForm.cmdCancel.Handle)
                SetFocus(oForm.cmdCancel.Handle)
            Case 11
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = True

                ' Types 11-13 keep the Yes/No/Cancel buttons but relabel them ABORT/RETRY/IGNORE
                ' for the client.
                oForm.cmdYes.Text = "ABORT"
                oForm.cmdNo.Text = "RETRY"
                oForm.cmdCancel.Text = "IGNORE"

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50
                oForm.cmdCancel.Left = oForm.cmdNo.Left + oForm.cmdNo.Width + 50

                oForm.cmdOk.Focus()

                SetFocus(oForm.cmdOk.Handle)
                SetFocus(oForm.cmdOk.Handle)
            Case 12
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = True

                oForm.cmdYes.Text = "ABORT"
                oForm.cmdNo.Text = "RETRY"
                oForm.cmdCancel.Text = "IGNORE"

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50
                oForm.cmdCancel.Left = oForm.cmdNo.Left + oForm.cmdNo.Width + 50

                oForm.cmdCancel.Focus()

                SetFocus(oForm.cmdCancel.Handle)
                SetFocus(oForm.cmdCancel.Handle)
            Case 13
                oForm.cmdOk.Visible = False
                oForm.cmdYes.Visible = True
                oForm.cmdNo.Visible = True
                oForm.cmdCancel.Visible = True

                oForm.cmdYes.Text = "ABORT"
                oForm.cmdNo.Text = "RETRY"
                oForm.cmdCancel.Text = "IGNORE"

                oForm.cmdYes.Left = 100
                oForm.cmdNo.Left = oForm.cmdYes.Left + oForm.cmdYes.Width + 50
                oForm.cmdCancel.Left = oForm.cmdNo.Left + oForm.cmdNo.Width + 50

                oForm.cmdNo.Focus()

                SetFocus(oForm.cmdNo.Handle)
                SetFocus(oForm.cmdNo.Handle)
        End Select

        ' The input editor is set up for every type but shown only for -1. There it is prefilled
        ' with strDefault and, when bMask is set, displays "*" for each character.
        oForm.edInput.NTSSetParam(oMenu, "", 0, True)
        If nTipo = -1 Then
            oForm.edInput.Text = strDefault
            oForm.edInput.Focus()

            SetFocus(oForm.edInput.Handle)
            SetFocus(oForm.edInput.Handle)

            If bMask Then
                oForm.edInput.Properties.PasswordChar = "*"
            End If

        Else
            oForm.edInput.Visible = False
        End If

        '<UPD>07-01-2014</UPD>
        oApp.oMenu.oBusnet_IS.AddFormToDatatable(oForm, "", "", True)

        '<UPD>30-12-2010</UPD>
        ctrlF = oForm.NTSFindControlFocused(oForm)

        ' The control focused before these two calls is captured in ctrlF and refocused once they
        ' have run.
        oForm.IS_FORM_Shown(oForm)

        oForm.IS_NTSPreparaForm(True)

        SetFocus(ctrlF.Handle)
        SetFocus(ctrlF.Handle)


        Dim str0 As String
        Dim strAck As String = ""

        ' Queues the opening command: this form's name, UIMODAL, the box layout and the §FINEFORM§
        ' terminator. Nothing reaches the client until the loop's first send.
        IS_ChildRespondSBAppend(Me, Me.Name & "|UIMODAL|" & oForm.IS_GetLayout() & "§FINEFORM§|")

        ' Each turn sends and empties the buffer, then hands the client's reply to ProcessMessage,
        ' whose output becomes the next message. Output containing |FORM|CLOSE| or equal to
        ' DISCONNETTI sets bCloseForm. The close message is therefore still delivered on the
        ' following send before the value is read and the loop ends.
        While (True)
            str0 = IS_ChildRespondSBToString()
            IS_ChildRespondSBReset()
            ' On a failed send, strRitorno stays "" and the box is disposed without reading
            ' strValueOut.
            If Not oApp.oMenu.oBusnet_IS.SendMsgBoxOrModalFormClient(str0, strAck) Then
                'SERVER QUI PER UN RAIN-BLUES (è saltato il collegamneto tra i PC)
                ' The box leaves the table of forms, so that a resume finds the form under it.
                oApp.oMenu.oBusnet_IS.RemoveFormFromDatatable(oForm.Name, oForm.nIstance)
                If Not oForm Is Nothing Then oForm.Dispose()
                oForm = Nothing
                Exit While
            Else
                IS_ChildRespondSBReset()
                If bCloseForm Then
                    ' The answer must be read before Dispose, which follows.
                    strRitorno = oForm.strValueOut

                    If Not oForm Is Nothing Then oForm.Dispose()
                    oForm = Nothing
                    Exit While
                End If

                str0 = ""
                oApp.oMenu.oBusnet_IS.ProcessMessage(strAck, str0)

                IS_ChildRespondSBAppend(Me, str0)

                If Not (IS_ChildRespondSBToString().Contains("|FORM|CLOSE|") Or IS_ChildRespondSBToString() = "DISCONNETTI") Then
                    Continue While '********************************************************
                Else
                    bCloseForm = True
                End If
            End If
        End While
        ' Leaves the buffer empty for whatever queues the next command.
        IS_ChildRespondSBReset()

        Return strRitorno

    End Function

    ''' <summary>
    ''' Runs the same send-and-process loop as IS_MSGBOX_P for any child form, without a return
    ''' value and without disposing oCtrlForm. IS_NTSPreparaForm is called on this form, not on
    ''' oCtrlForm. When it returns False, the form is only added to the table and nothing is sent.
    ''' </summary>
    Public Sub IS_SHOWFORMDIALOG(ByRef oCtrlForm As FRM__CHIL)
        '<UPD>07-01-2014</UPD>
        oMenu.oBusnet_IS.AddFormToDatatable(oCtrlForm, "", "", True)


        If Not IS_NTSPreparaForm(False) Then
            'SERVER
        Else
            oCtrlForm.bModal = True

            Dim bCloseForm As Boolean = False

            ' If IS_FORM_Shown reports False, the method leaves before anything is queued, though
            ' the form stays registered.
            If Not oCtrlForm.IS_FORM_Shown(oCtrlForm) Then Exit Sub

            Dim strAck As String = ""
            Dim strr0 As String = ""

            'END PROCESS É CHIUSO l'HANDLE DELLA CLIENTPIPE        
            IS_ChildRespondSBAppend(Me, Me.Name & "|UIMODAL|" & oCtrlForm.IS_GetLayout() & "§FINEFORM§")

            ' strAck carries the outgoing text on send and then holds ProcessMessage's output. The
            ' buffer is emptied right after each send, so it holds only what this turn adds.
            While (True)
                strAck = IS_ChildRespondSBToString()
                IS_ChildRespondSBReset()

                If Not oMenu.oBusnet_IS.SendMsgBoxOrModalFormClient(strAck, strr0) Then
                    Exit While
                End If

                IS_ChildRespondSBReset()
                strAck = ""
                If bCloseForm Then
                    Exit While
                End If

                oMenu.oBusnet_IS.ProcessMessage(strr0, strAck)

                ' strAck is not appended when it is empty or when the buffer already ends with it,
                ' so a reply already in the buffer is not sent twice.
                If strAck = "" OrElse IS_ChildRespondSBToString().EndsWith(strAck) Then
                Else
                    IS_ChildRespondSBAppend(Nothing, strAck)
                End If


                ' Unlike IS_MSGBOX_P, only |FORM|CLOSE| ends this loop, after one more send; a
                ' failed send also ends it.
                If Not (IS_ChildRespondSBToString().Contains("|FORM|CLOSE|")) Then
                    Continue While '********************************************************
                Else
                    bCloseForm = True
                End If

            End While
            IS_ChildRespondSBReset()

        End If

    End Sub

    ''' <summary>
    ''' Sends strText straight to the client, bypassing the buffer and ignoring the reply. With a
    ''' form, the text is prefixed "§*RT*" followed by the form's name, a dot, its instance number
    ''' and "|". With Nothing, the text goes out untagged.
    ''' </summary>
    Public Sub IS_AGGCONTROLREALTIME(ByRef oForm As FRM__CHIL, ByVal strText As String)
        Dim strR0 As String = ""

        If Not oForm Is Nothing Then
            Dim oFormParent As FRM__CHIL
            oFormParent = IS_FormTrovaFormParent(oForm)
            strText = "§*RT*" & oFormParent.Name & "." & oFormParent.nIstance & "|" & strText
        End If

        oMenu.oBusnet_IS.SendMsgBoxOrModalFormClient(strText, strR0)

    End Sub

    ''' <summary>
    ''' Returns the form it receives, so the tag above names oForm itself.
    ''' </summary>
    Private Function IS_FormTrovaFormParent(ByRef oForm As FRM__CHIL) As FRM__CHIL
        Return oForm
    End Function

#Region "Form Legati a CHILCONN per lo scarico dei file e report"

    ''' <summary>
    ''' Both public overloads pass bIsRpt as False, so they take the plain-file path.
    ''' </summary>
    Public Sub IS_ShowFileOnSbc(ByVal strFileName As String)
        IS_ShowFileOnSbc(strFileName, False, bOnlyDownload:=False)
    End Sub

    Public Sub IS_ShowFileOnSbc(ByVal strFileName As String, ByVal bOnlyDownload As Boolean)
        IS_ShowFileOnSbc(strFileName, False, bOnlyDownload)
    End Sub
    Private Sub IS_ShowFileOnSbc(ByVal strFileName As String, ByVal bIsRpt As Boolean, ByVal bOnlyDownload As Boolean)
        Dim SbExt As String = ""

        Try
            If bIsRpt Then
                If strFileName.Contains("/printer=") Then
                    SbExt = "*" & strFileName.Substring(strFileName.IndexOf("/printer=")) & "*END*"
                    strFileName = strFileName.Substring(0, strFileName.IndexOf("/printer=")).Trim
                End If
            End If


            If System.IO.File.Exists(strFileName) Then
                If bIsRpt Then
                    If SbExt <> "" Then
                        IS_ChildRespondSBAppend(Me, Me.Name & "|PDFP|" & SbExt & IS_PdfToString(strFileName))
                    Else
                        IS_ChildRespondSBAppend(Me, Me.Name & "|PDF|" & IS_PdfToString(strFileName))
                    End If
                    ' The report's content is already in the buffer as text when the file is
                    ' deleted.
                    System.IO.File.Delete(strFileName)
                Else
                    Dim oFileInfo As New System.IO.FileInfo(strFileName)
                    ' Files above 1,000,000 bytes need confirmation, with No as the default. The
                    ' size shown is divided by 1,024,000, so 2,048,000 bytes appears as 2.0 MB.
                    ' Answering No queues nothing.
                    If oFileInfo.Length > 1000000 Then
                        If (oApp.MsgBoxInfoYesNo_DefNo(oApp.Tr(Me, 130486899880923585, "File |" & strFileName & "| da scaricare molto grande (dimensione: |" & (oFileInfo.Length / 1024000.0).ToString("#,##0.0") & " MB|): proseguire?")) = System.Windows.Forms.DialogResult.No) Then
                            Exit Sub
                        End If
                    End If
                    'FrmChilConn.ricevoPdf
                    If bOnlyDownload Then
                        ' Only the file name, not its directory, goes before the "*" separator.
                        ' DOWNLOADFILE and SHOWFILE differ only in the verb.
                        IS_ChildRespondSBAppend(Me, Me.Name & "|DOWNLOADFILE|" & System.IO.Path.GetFileName(strFileName) & "*" & IS_PdfToString(strFileName))
                    Else
                        IS_ChildRespondSBAppend(Me, Me.Name & "|SHOWFILE|" & System.IO.Path.GetFileName(strFileName) & "*" & IS_PdfToString(strFileName))
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception, including a failed read or delete, is passed to GestError together
            ' with the log settings.
            CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try

    End Sub
    ''' <summary>
    ''' Queues EXECPRG with the program and its parameters separated by "*"; the command is placed
    ''' in the buffer, not sent from here.
    ''' </summary>
    Public Overridable Sub IS_ExecOnSbc(ByVal strPrg As String, ByVal strParam As String)
        Try
            IS_ChildRespondSBAppend(Me, Me.Name & "|EXECPRG|" & strPrg & "*" & strParam)
        Catch ex As Exception
            CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' Queues UPLOAD with the target directory; like EXECPRG, it waits in the buffer.
    ''' </summary>
    Public Overridable Sub IS_ShowUploadFromSbc(ByVal strDir As String)
        Try
            IS_ChildRespondSBAppend(Me, Me.Name & "|UPLOAD|" & strDir)
        Catch ex As Exception
            CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' IS_UpLoadFileName holds the path only while IS_UploadComplete handlers run, since RaiseEvent
    ''' calls them synchronously, and is cleared afterwards. On an exception the function returns
    ''' False, the Boolean default, and the name is left set.
    ''' </summary>
    Public Overridable Function IS_UploadFile(ByVal strUpload As String) As Boolean
        Try
            IS_UpLoadFileName = strUpload

            RaiseEvent IS_UploadComplete(Me, EventArgs.Empty)
            IS_UpLoadFileName = ""
            Return True
        Catch ex As Exception
            CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function
#End Region


#Region "METODI ChildControlCollection"

    ''' <summary>
    ''' With no Handles clause, these two handlers run only where attached with AddHandler. Each
    ''' added control is forwarded to IS_ControlAdded.
    ''' </summary>
    Private Sub FRM__CHIL_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        IS_ControlAdded(e.Control)
    End Sub

    ''' <summary>
    ''' Removal also passes the sender along with the removed control.
    ''' </summary>
    Private Sub FRM__CHIL_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        IS_ControlRemoved(e.Control, sender)
    End Sub

#End Region

End Class
