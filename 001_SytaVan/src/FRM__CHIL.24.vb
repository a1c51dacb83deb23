' Manages a child form's caption, toolbar and admin menu, runs its Load handlers in a controlled
' order, closes it along with any nested child forms, and keeps a text buffer (IS_ChildRespondSB)
' of UI changes meant for a client. IS_NTSPreparaForm adds whatever parts are missing and then
' calls IS_FORM_Load, which detaches each matching _Load method, shows the form and invokes those
' methods itself. IS_FORM_Shown then raises Shown, which OnShown holds back while the form is
' being made visible. Close first closes nested child forms through CallClose; in IsBis mode it
' then invokes the closing and closed handlers by reflection and queues a close entry in the
' buffer. bInFormClosing, set by Close, makes the preparation and Shown steps return False.
Imports System.Reflection
Imports SytaVan.CLN__STD

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    'Variabili globali *********************

#Region "NTS CAPTION RICHIAMO COMPONENTI UI"
#End Region

    ''' <summary>
    ''' Appends a "§Name.instance|value" entry to the buffer. If the value is one of six recognised
    ''' kinds and the buffer is under 10000 characters, an earlier entry with the same key is
    ''' removed first, so only the latest state for that key remains. Without a form, the value is
    ''' appended as it is, with no prefix and no dedup.
    ''' </summary>
    Public Sub IS_ChildRespondSBAppend(Optional ByRef oForm As FRM__CHIL = Nothing, Optional ByVal strValue As String = "")
        Dim nOpeType As Integer = 0
        Dim nPosIniTrova As Integer = 0, nPosFinTrova As Integer = 0
        Dim strTrova As String = ""
        Dim strSBApp As String

        ' A blank or whitespace-only value adds nothing.
        If strValue.Trim = "" Then Exit Sub

        If Not oForm Is Nothing Then

            strValue = "§" & oForm.Name & "." & oForm.nIstance.ToString & "|" & strValue

            ' The tests run in this order and the first hit wins, so a value containing both |CEN_
            ' and |TEXT| is type 1. Each later test only runs while nOpeType is still 0.
            nPosIniTrova = strValue.IndexOf("|CEN_") : If Not nPosIniTrova = -1 Then nOpeType = 1
            If nOpeType = 0 Then nPosIniTrova = strValue.IndexOf("|CVI_") : If Not nPosIniTrova = -1 Then nOpeType = 2
            If nOpeType = 0 Then nPosIniTrova = strValue.IndexOf("|DATA|ROWCHANGED:") : If Not nPosIniTrova = -1 Then nOpeType = 3
            If nOpeType = 0 Then nPosIniTrova = strValue.IndexOf("|VISIBLE|") : If Not nPosIniTrova = -1 Then nOpeType = 4
            If nOpeType = 0 Then nPosIniTrova = strValue.IndexOf("|ENABLED|") : If Not nPosIniTrova = -1 Then nOpeType = 5
            If nOpeType = 0 Then nPosIniTrova = strValue.IndexOf("|TEXT|") : If Not nPosIniTrova = -1 Then nOpeType = 6

            ' At 10000 characters or more, dedup is skipped and the entry is simply appended.
            If nOpeType > 0 And IS_ChildRespondSB.Length < 10000 Then
                Select Case nOpeType
                    Case 1, 2
                        ' Substring's second argument is a length, so a substring starting at 1
                        ' ends exactly on the separator found. The key therefore keeps its
                        ' trailing "|" or ":" but not the leading §. The search starts past the
                        ' marker (6 for the five-character |CEN_ or |CVI_, 18 for the 17-character
                        ' |DATA|ROWCHANGED:), so the marker's own characters are not matched.
                        strTrova = strValue.Substring(1, strValue.IndexOf("|", nPosIniTrova + 6))
                    Case 3
                        strTrova = strValue.Substring(1, strValue.IndexOf(":", nPosIniTrova + 18))

                    Case 4, 5, 6
                        ' Example: form FRMX, instance 1 and value "lbA|VISIBLE|True" give
                        ' "§FRMX.1|lbA|VISIBLE|True". The marker is at 11, the next "|" from 13 is
                        ' at 19, and Substring(1, 19) yields the key "FRMX.1|lbA|VISIBLE|".
                        strTrova = strValue.Substring(1, strValue.IndexOf("|", nPosIniTrova + 2))

                End Select

                strSBApp = IS_ChildRespondSB.ToString
                If Not strSBApp = "" Then
                    ' Only the first occurrence of the key in the buffer is removed.
                    nPosIniTrova = strSBApp.IndexOf(strTrova)
                    ' The entry starts at its own §, just before the key.
                    If nPosIniTrova > 0 Then nPosIniTrova -= 1
                    If Not nPosIniTrova = -1 Then
                        Select Case nOpeType
                            Case 1, 2, 3, 4, 5, 6
                                ' The removal runs up to the § of the following entry. The old entry
                                ' goes, and the entries before and after it stay separated by one §.
                                ' With no later entry, it runs to the end of the buffer.
                                nPosFinTrova = strSBApp.IndexOf("§", nPosIniTrova + strTrova.Length)
                                If nPosFinTrova = -1 Then nPosFinTrova = strSBApp.Length
                        End Select
                        ' The StringBuilder is edited in place before the new entry is appended,
                        ' so a replaced entry moves to the tail.
                        If Not nPosIniTrova = -1 And Not nPosFinTrova = 0 Then IS_ChildRespondSB.Remove(nPosIniTrova, nPosFinTrova - nPosIniTrova)
                    End If
                End If

            End If

        End If

        ' Runs for every non-blank value, whether it was deduplicated or not.
        IS_ChildRespondSB.Append(strValue)

    End Sub

    ''' <summary>
    ''' Returns the whole accumulated buffer without clearing it.
    ''' </summary>
    Public Function IS_ChildRespondSBToString() As String
        Return IS_ChildRespondSB.ToString
    End Function

    ''' <summary>
    ''' Prepares the form's layout parts and runs its Load handlers. Returns False if Close was
    ''' started during that work, True otherwise. Pass True to skip IS_InitializeComponent.
    ''' </summary>
    Public Function IS_NTSPreparaForm(ByVal bSaltaInitializeComponent As Boolean) As Boolean

        Dim strNomeform As String

        IS_Minsize = MinimumSize

        If Not bSaltaInitializeComponent Then

            ' The name is saved and restored so the form keeps its earlier name whatever
            ' IS_InitializeComponent assigns.
            strNomeform = Me.Name
            IS_InitializeComponent()
            Me.Name = strNomeform
            ' A caption label built in the designer supplies the window title.
            If Not Me.Controls("IS_LBCAPTION") Is Nothing Then Me.Text = Me.Controls("IS_LBCAPTION").Text
        End If

        TrovaBarManager()

        ' A top-docked toolbar panel is added only when none exists. It stays hidden when Manager
        ' is Nothing after TrovaBarManager.
        If Me.Controls("IS_PNTOOLBAR") Is Nothing Then
            IS_PNTOOLBAR = New NTSPanel
            With IS_PNTOOLBAR
                .Name = "IS_PNTOOLBAR"
                .Appearance.BackColor = Color.Transparent
                .Appearance.Options.UseBackColor = True
                .Cursor = Cursors.Default
                .Location = New System.Drawing.Point(0, 0)
                .Size = New System.Drawing.Size(1024, 30)
                .Dock = DockStyle.Top
                If Manager Is Nothing Then .Visible = False
                Me.Controls.Add(IS_PNTOOLBAR)
            End With
        End If

        ' bLbCaptionLoadRuntime records that the caption was not built in the designer. The label
        ' itself is created only for a form with no parent, so embedded forms get none.
        If Me.Controls("IS_LBCAPTION") Is Nothing Then
            bLbCaptionLoadRuntime = True
            If Me.Parent Is Nothing Then

                '*** Caption
                IS_LBCAPTION = New NTSLabel
                With IS_LBCAPTION
                    .Name = "IS_LBCAPTION"
                    .BackColor = System.Drawing.SystemColors.ActiveCaption
                    .Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
                    .Margin = New System.Windows.Forms.Padding(0)
                    .Size = New System.Drawing.Size(768, 23)
                    .Dock = DockStyle.Top
                    .BringToFront()

                    .Text = Me.Text
                End With
                With Me
                    '*** Sposto gli altri controlli
                    If Not oApp.SO_TYPE.StartsWith("WIN") Then
                        Dim oCtrlTemp As Control
                        For Each oCtrlTemp In Me.Controls
                            If oCtrlTemp.Dock = DockStyle.None Then
                                oCtrlTemp.Top += IS_LBCAPTION.Height

                            End If
                        Next
                    End If

                    ' On WIN, administrators get a small combo docked right inside the caption,
                    ' except on NTSUIMSGBOX. Row 0 is the empty entry selected at the start, and
                    ' the handler is attached only after that selection, so setting it does not
                    ' fire the handler.
                    If Not Me.Name = "NTSUIMSGBOX" AndAlso oApp.SO_TYPE.StartsWith("WIN") AndAlso CLN__STD.UserIsAdmin(oApp.User.Gruppo) Then

                        IS_CBCAPTION = New NTSComboBox
                        IS_CBCAPTION.Name = "IS_CBCAPTION"
                        Dim IS_dt As New DataTable

                        IS_dt.Columns.Add("cod", GetType(Integer))
                        IS_dt.Columns.Add("val", GetType(String))
                        IS_dt.Rows.Add(0, "")
                        IS_dt.Rows.Add(1, "Apri registro")
                        IS_dt.Rows.Add(2, "Apri configuratore user interface")
                        IS_dt.Rows.Add(3, "Visualizza ultime query")
                        IS_dt.Rows.Add(4, "Versione programma")

                        IS_dt.AcceptChanges()
                        IS_CBCAPTION.DataSource = IS_dt
                        IS_CBCAPTION.ValueMember = IS_dt.Columns(0).ColumnName
                        IS_CBCAPTION.DisplayMember = IS_dt.Columns(1).ColumnName
                        IS_CBCAPTION.SelectedValue = CInt(0)
                        IS_CBCAPTION.Size = New System.Drawing.Size(20, 20)
                        IS_CBCAPTION.Dock = DockStyle.Right
                        IS_CBCAPTION.Parent = IS_LBCAPTION
                        AddHandler IS_CBCAPTION.SelectedValueChanged, AddressOf IS_CBCAPTION_SelectedValueChanged
                    End If

                    ' On WIN with a bar manager, undocked controls move up by the toolbar height,
                    ' but never above 0.
                    If Not Manager Is Nothing Then
                        If oApp.SO_TYPE.StartsWith("WIN") Then
                            Dim oCtrlTemp As Control
                            For Each oCtrlTemp In Me.Controls
                                If oCtrlTemp.Dock = DockStyle.None Then
                                    oCtrlTemp.Top -= IS_PNTOOLBAR.Height
                                    If oCtrlTemp.Top < 0 Then oCtrlTemp.Top = 0
                                End If

                            Next
                        End If
                    End If

                    Me.Controls.Add(IS_LBCAPTION)

                End With
            End If
        End If

        If Not Manager Is Nothing AndAlso Manager.Bars.Count > 0 Then Manager.Bars(0).Visible = False

        ' Load handlers run after the caption, combo and toolbar exist.
        IS_FORM_Load(Me)

        If Not oApp Is Nothing Then

            nVisAutocomplete = oApp.styleVisAutocomplete

        End If

        ' A Load handler can call Close, which sets bInFormClosing; the caller then gets False.
        If bInFormClosing Then
            Return False
        Else
            Return True
        End If

    End Function

    ' Mono raises Shown inside Visible = True, before the Load handlers below; IS_FORM_Shown raises
    ' it after them, as under .NET. True only while IS_FORM_Load makes the form visible.
    Private bInFormLoadVisible As Boolean = False

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        If Not bInFormLoadVisible Then MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' Each public or non-public instance method whose name ends in _LOAD (any case) and takes
    ''' (Object, EventArgs) is detached from Load before the form is shown. Visible = True therefore
    ''' raises Load without them, and this loop then invokes each one directly, including methods
    ''' that were never attached.
    ''' </summary>
    Public Sub IS_FORM_Load(ByVal sender As Object)

        Try
            Dim arr_Metodes As New ArrayList
            Dim myEventInfo As EventInfo = Me.GetType.GetEvent("Load", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            Dim delegateType As Type = myEventInfo.EventHandlerType
            Dim iMetodi As MethodInfo() = Nothing
            iMetodi = Me.GetType().GetMethods(BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            For i As Integer = 0 To iMetodi.Length - 1
                If iMetodi(i).Name.ToUpper.EndsWith("_LOAD") Then
                    Dim params() As ParameterInfo = iMetodi(i).GetParameters
                    If params.Length = 2 AndAlso params(0).ParameterType.FullName = "System.Object" AndAlso params(1).ParameterType.FullName = "System.EventArgs" Then
                        Dim mydelegate As System.Delegate
                        ' A delegate for the same target and method compares equal to the attached
                        ' one, which is how RemoveEventHandler finds it. Removing one that was
                        ' never added does nothing.
                        mydelegate = System.Delegate.CreateDelegate(delegateType, Me, iMetodi(i))
                        arr_Metodes.Add(iMetodi(i).Name)
                        myEventInfo.RemoveEventHandler(Me, mydelegate)
                    End If
                End If
            Next
            bInFormLoadVisible = True
            Me.Visible = True
            bInFormLoadVisible = False
            ' Handlers run in the reverse of the order GetMethods returned them.
            For i As Integer = arr_Metodes.Count - 1 To 0 Step -1
                Dim oMethod As MethodInfo = Me.GetType().GetMethod(arr_Metodes(i), _
                Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.IgnoreCase)
                If Not oMethod Is Nothing Then
                    oMethod.Invoke(Me, New Object() {Me, EventArgs.Empty})
                End If
            Next
        Catch ex As Exception
            ' Any failure closes the form before the exception is rethrown.
            Me.Close()
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Raises Shown after preparation, outside the Visible = True step where OnShown holds it back.
    ''' Returns False if the form is closing before or after Shown, or if oApp is Nothing. FRMMSGBOX
    ''' skips Shown and returns True.
    ''' </summary>
    Public Function IS_FORM_Shown(ByVal sender As Object) As Boolean
        Try
            If bInFormClosing Then Return False
            If Me.Name = "FRMMSGBOX" Then Return True
            Me.OnShown(New System.EventArgs)

            If bInFormClosing Then Return False

            If oApp Is Nothing Then Return False

            Return True

        Catch ex As Exception
            Me.Close()
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Walks the control tree under oCtrlStart and closes every FRM__CHIL hosted there, recursing
    ''' into any control that has children. Returns True. If an exception is logged through
    ''' GestError, the function returns the default False, which stops Close.
    ''' </summary>
    Public Overridable Function CallClose(ByVal oCtrlStart As Control) As Boolean
        Try
            Dim oCtrlTemp As Control
            For Each oCtrlTemp In oCtrlStart.Controls
                If TypeOf oCtrlTemp Is FRM__CHIL Then CType(oCtrlTemp, FRM__CHIL).Close()
                If oCtrlTemp.Controls.Count > 0 Then CallClose(oCtrlTemp)
            Next
            Return True
        Catch ex As Exception
            Dim strErr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function

    ''' <summary>
    ''' Declared Shadows, so it runs only through a FRM__CHIL-typed reference. In IsBis mode the
    ''' close is carried out by hand rather than by Form.Close.
    ''' </summary>
    Public Shadows Sub Close()

        Dim oMeth As System.Reflection.MethodInfo
        Dim oEv As System.Windows.Forms.FormClosingEventArgs

        ' Nested child forms close first; a logged failure there stops this close.
        If Not CallClose(Me) Then Exit Sub

        ' Set before any handler runs, so the preparation and Shown steps return False from here
        ' on, even if a handler cancels below.
        bInFormClosing = True

        If IsBis() Then

            ' Without IS_dttEnableSend the close stops here, with bInFormClosing already set.
            If IS_dttEnableSend Is Nothing Then Exit Sub

            For Each oMeth In Me.GetType.GetMethods(BindingFlags.Public Or _
                                                     BindingFlags.Instance)
                ' Matching uses the lower-cased signature text. The event accessors and the base
                ' handler are excluded, and only the first other match is invoked.
                If oMeth.ToString.ToLower.Contains("_formclosing") Then
                    If Not oMeth.Name.ToLower = "add_formclosing" And _
                       Not oMeth.Name.ToLower = "remove_formclosing" And _
                       Not oMeth.Name = "FRM__CHIL_FormClosing" Then
                        oEv = New System.Windows.Forms.FormClosingEventArgs(CloseReason.None, False)
                        oMeth.Invoke(Me, New Object() {Me, oEv})
                        ' A handler that sets Cancel stops the close before the base handler runs.
                        If oEv.Cancel Then Exit Sub
                        Exit For
                    End If
                End If
            Next
            ' The base handlers receive Nothing as their event args.
            FRM__CHIL_FormClosing(Me, Nothing)
            For Each oMeth In Me.GetType.GetMethods(BindingFlags.Public Or _
                                                    BindingFlags.Instance)
                If oMeth.ToString.ToLower.Contains("_formclosed") Then
                    If Not oMeth.Name.ToLower = "add_formclosed" And _
                       Not oMeth.Name.ToLower = "remove_formclosed" And _
                       Not oMeth.Name = "FRM__CHIL_FormClosed" Then
                        oMeth.Invoke(Me, New Object() {Me, New System.Windows.Forms.FormClosedEventArgs(CloseReason.None)})
                        Exit For
                    End If
                End If
            Next
            FRM__CHIL_FormClosed(Me, Nothing)

            ' Removes this form's name and instance from oMenu.oBusnet_IS's table.
            oMenu.oBusnet_IS.RemoveFormFromDatatable(Me.Name, Me.nIstance)

            ' A modal form is not disposed here; a close entry is queued for the client instead. A
            ' non-modal form returns focus to edValidate and is disposed.
            If bModal Then
                If bLayoutSendToClient Then
                    IS_ChildRespondSBAppend(Me, Me.Name & "|FORM|CLOSE|")
                End If

            Else

                If Not edValidate Is Nothing Then SetFocus(edValidate.Handle)
                Me.Dispose()

            End If
        Else
            ' Outside IsBis, the normal WinForms close runs.
            MyBase.Close()

        End If

    End Sub
    ''' <summary>
    ''' Queues the same close entry as a modal Close, when the buffer exists and bLayoutSendToClient
    ''' is set.
    ''' </summary>
    Private Sub IS_FRM__CHIL_Disposed(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not IS_ChildRespondSB Is Nothing Then
            ' DISPOSERE LA Form DA XML LATO CLIENT
            If bLayoutSendToClient Then
                IS_ChildRespondSBAppend(Me, Me.Name & "|FORM|CLOSE|")
            End If
        End If

    End Sub

    ''' <summary>
    ''' In IsBis mode, setting a result also closes the form through the Shadows Close.
    ''' </summary>
    Public Overloads Property DialogResult() As System.Windows.Forms.DialogResult
        Get
            Return MyBase.DialogResult
        End Get
        Set(ByVal Value As System.Windows.Forms.DialogResult)
            MyBase.DialogResult = Value
            If IsBis() Then Me.Close()
        End Set
    End Property

    ''' <summary>
    ''' Returns True for a control to leave out and False for one to keep.
    ''' </summary>
    Private Function IS_IgnoraControllo(ByRef oCtrl As Control) As Boolean

        Dim sTypeNTS As String

        ' Controls whose type, base type or grandparent type is not in the SytaVan namespace are
        ' skipped. A control three levels away from a SytaVan type is skipped as well.
        If Not oCtrl.GetType.ToString.StartsWith("SytaVan.") And _
           Not oCtrl.GetType.BaseType.ToString.StartsWith("SytaVan.") And _
           Not oCtrl.GetType.BaseType.BaseType.ToString.StartsWith("SytaVan.") Then Return True

        ' A control named NTSText, any direct child of an NTSGrid, and unnamed controls are left
        ' out.
        If oCtrl.Name = "NTSText" Then Return True
        If Not oCtrl.Parent Is Nothing AndAlso oCtrl.Parent.GetType.ToString = "SytaVan.NTSGrid" Then Return True

        If oCtrl.Name.Trim = "" Then Return True

        ' lbCol is left out only when it sits directly on this form.
        If oCtrl.Name = "lbCol" Then If Not oCtrl.Parent Is Nothing Then If oCtrl.Parent.Name = Me.Name Then Return True

        sTypeNTS = oCtrl.GetType.ToString

        ' Select Case True takes the first case whose test holds. For the listed types the
        ' NO_SBC_TABLET flag decides, scrollbars and popup menus are always left out, and other
        ' types fall through.
        Select Case True
            Case sTypeNTS = "SytaVan.NTSLabel" : If CType(oCtrl, SytaVan.NTSLabel).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSTextBoxNum" : If CType(oCtrl, SytaVan.NTSTextBoxNum).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSTextBoxData" : If CType(oCtrl, SytaVan.NTSTextBoxData).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSTextBoxStr" : If CType(oCtrl, SytaVan.NTSTextBoxStr).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSMemoBox" : If CType(oCtrl, SytaVan.NTSMemoBox).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSButton" : If CType(oCtrl, SytaVan.NTSButton).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSCheckBox" : If CType(oCtrl, SytaVan.NTSCheckBox).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSRadioButton" : If CType(oCtrl, SytaVan.NTSRadioButton).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSComboBox" : If CType(oCtrl, SytaVan.NTSComboBox).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSListBox" : If CType(oCtrl, SytaVan.NTSListBox).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSGroupBox" : If CType(oCtrl, SytaVan.NTSGroupBox).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSPanel" : If CType(oCtrl, SytaVan.NTSPanel).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSPictureBox" : If CType(oCtrl, SytaVan.NTSPictureBox).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSTreeView" : If CType(oCtrl, SytaVan.NTSTreeView).NO_SBC_TABLET = True Then Return True
            Case sTypeNTS = "SytaVan.NTSHScrollBar" : Return True
            Case sTypeNTS = "SytaVan.NTSPopupMenu" : Return True
            Case sTypeNTS = "SytaVan.NTSVScrollBar" : Return True
            Case sTypeNTS = "SytaVan.NTSVScrollBarDvx" : Return True
        End Select

        ' Types whose name starts with SytaVan.NTSXX are left out unless their direct base is
        ' NTSUserControl.
        If oCtrl.GetType.ToString.StartsWith("SytaVan.NTSXX") Then If Not oCtrl.GetType.BaseType.ToString = "SytaVan.NTSUserControl" Then Return True

        Return False

    End Function

End Class
