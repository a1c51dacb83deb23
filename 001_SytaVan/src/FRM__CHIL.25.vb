' Builds a text description of the form's layout. On systems whose type starts with "WIN", it
' first moves the form's controls into a new panel placed below the caption label and the toolbar
' panel. It then recreates six tables keyed by control name, covering text, visibility,
' enablement, size, location and colours. For a form with no parent, it serialises the controls
' through IS_GetLayout_Control into a StringBuilder and adds a focus line and an end marker. Any
' exception is logged and gives an empty result.
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__STD

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Dichiarazioni"
    '************************************************************************************************
    'Interfaccia/Componenti
    '************************************************************************************************

    '''''''''''''''
    ' Tabelle x invio proprietà controlli
#End Region


    ''' <summary>
    ''' Returns the layout text ending in "§FINEFORM§", or "" when the form has a parent, when
    ''' serialisation returns False, or on error.
    ''' </summary>
    Public Function IS_GetLayout() As String

        Dim sRet As String = ""
        Dim oFocusCTRL As Control = Nothing

        Try

            ' The focused control is captured before any controls are moved, so that focus can be
            ' restored after they change container.
            oFocusCTRL = NTSFindControlFocused(Me)

            ' The missing-panel test stops a second call from wrapping the controls again. The
            ' message-box form is never wrapped.
            If Me.Controls("IS_PNFORM") Is Nothing And Me.Name <> "NTSUIMSGBOX" And oApp.SO_TYPE.StartsWith("WIN") Then
                Me.IS_PNFORM = New NTSPanel
                Me.IS_PNFORM.Name = "IS_PNFORM"
                Me.IS_PNFORM.Appearance.BackColor = Color.Transparent
                Me.IS_PNFORM.Appearance.Options.UseBackColor = True
                Me.IS_PNFORM.Left = 0
                If Me.IS_LBCAPTION IsNot Nothing Then Me.IS_PNFORM.Top = IS_LBCAPTION.Height
                ' The toolbar height is added only when a Manager exists, so the panel sits under
                ' both the caption and the toolbar.
                If Me.IS_PNTOOLBAR IsNot Nothing AndAlso Me.Manager IsNot Nothing Then Me.IS_PNFORM.Top += IS_PNTOOLBAR.Height
                Dim i As Integer
                Dim iNumObj As Integer
                Me.AutoSize() = False
                Me.AutoScroll() = False
                iNumObj = Me.Controls.Count
                i = 0
                Me.IS_PNFORM.Size = Size
                ' Adding a control to the panel removes it from Me.Controls, so the later controls
                ' shift down one index. For example, with 5 controls, moving index 0 leaves the
                ' count at 4 and i back at 0, so the control now at index 0 is checked next.
                While i < iNumObj

                    If TypeOf Me.Controls(i) Is DevExpress.XtraBars.BarDockControl Or Me.Controls(i).Name = "IS_LBCAPTION" Or Me.Controls(i).Name = "IS_PNTOOLBAR" Then

                        'Non sposto il manager, il label x la caption e il pannello x la toolbar (se utilizzata)

                    Else
                        Me.IS_PNFORM.Controls.Add(Me.Controls(i))
                        iNumObj -= 1

                        i -= 1
                    End If
                    i += 1
                End While
                ' The panel is added only after the loop, so it is never moved into itself.
                Me.Controls.Add(Me.IS_PNFORM)


                ' Focus is set again only if moving the controls took it away.
                If oFocusCTRL IsNot Nothing AndAlso oFocusCTRL.ContainsFocus = False Then
                    SetFocus(oFocusCTRL.Handle())
                    SetFocus(oFocusCTRL.Handle())
                End If

            End If


            ' The tables are rebuilt on every call, which discards earlier rows. The "name" key
            ' allows one row per control name.
            Me.IS_dttTextSend = New DataTable
            Me.IS_dttTextSend.Columns.Add("name", GetType(System.String))
            Me.IS_dttTextSend.Columns.Add("txt", GetType(System.String))
            Me.IS_dttTextSend.PrimaryKey = New DataColumn() {Me.IS_dttTextSend.Columns("name")}
            Me.IS_dttVisibleSend = New DataTable
            Me.IS_dttVisibleSend.Columns.Add("name", GetType(System.String))
            Me.IS_dttVisibleSend.Columns.Add("visible", GetType(System.String))
            Me.IS_dttVisibleSend.PrimaryKey = New DataColumn() {Me.IS_dttVisibleSend.Columns("name")}
            Me.IS_dttEnableSend = New DataTable
            Me.IS_dttEnableSend.Columns.Add("name", GetType(System.String))
            Me.IS_dttEnableSend.Columns.Add("enable", GetType(System.String))
            Me.IS_dttEnableSend.PrimaryKey = New DataColumn() {Me.IS_dttEnableSend.Columns("name")}
            Me.IS_dttSizeSend = New DataTable
            Me.IS_dttSizeSend.Columns.Add("name", GetType(System.String))
            Me.IS_dttSizeSend.Columns.Add("size", GetType(System.String))
            Me.IS_dttSizeSend.PrimaryKey = New DataColumn() {Me.IS_dttSizeSend.Columns("name")}
            Me.IS_dttLocationSend = New DataTable
            Me.IS_dttLocationSend.Columns.Add("name", GetType(System.String))
            Me.IS_dttLocationSend.Columns.Add("location", GetType(System.String))
            Me.IS_dttLocationSend.PrimaryKey = New DataColumn() {Me.IS_dttLocationSend.Columns("name")}
            Me.IS_dttBackColorSend = New DataTable
            Me.IS_dttBackColorSend.Columns.Add("name", GetType(System.String))
            Me.IS_dttBackColorSend.Columns.Add("backcolor", GetType(System.String))
            Me.IS_dttBackColorSend.Columns.Add("forecolor", GetType(System.String))
            Me.IS_dttBackColorSend.PrimaryKey = New DataColumn() {Me.IS_dttBackColorSend.Columns("name")}
            If Me.Parent Is Nothing Then
                Dim oSB As New System.Text.StringBuilder

                If IS_GetLayout_Control(Me, Nothing, oSB) = False Then

                    sRet = ""

                Else


                    If oFocusCTRL IsNot Nothing Then
                        ' The focus line has the form "SETFOCUS:" plus prefix and name, then "|"
                        ' and CRLF.
                        oSB.Append("SETFOCUS:" & IS_GetCtrlNamePrefix(oFocusCTRL) & oFocusCTRL.Name & "|" & vbCrLf)
                    End If

                    sRet = oSB.ToString & "§FINEFORM§"

                End If

                ' Events are attached only for a non-empty result and when no session resumption
                ' is in progress.
                If sRet <> "" And oMenu.oBusnet_IS.bInRipresaSessione = False Then
                    Me.IS_NTSUIControl_AttachEvents(Me, Me, False, Nothing)
                End If
                ' This flag is set even when serialisation failed, as long as the form has no
                ' parent.
                bLayoutSendToClient = True
            End If

        Catch ex As Exception
            CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)

            sRet = ""
        End Try

        Return sRet

    End Function

End Class
