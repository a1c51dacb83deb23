' Hooks a form into a rule-driven configuration system. GestConfig finds the control under the
' mouse and passes it, with strNomeFile and strTipoDoc, to oMenu.GestGctlConfig, and fills a
' pnFastVis panel with confirm and undo buttons the first time. GctlSetRoules loads the stored
' rules for DittaCorrente, the file, the form and the document type, and applies them. When the
' user's language is not 0 it applies a second rule set for that language, then marks grid columns
' through GctlGestisciEnableGrid. The methods share form fields such as bFirstGCTLSetRoules,
' bInvFastVis, dttGctl, grvLocal and grvTotal, and the first GctlSetRoules call does one-time
' setup that later calls skip.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Container
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views


Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Codice non modificabile "

#End Region
    ''' <summary>
    ''' Narrows ctrl to the child under the cursor, passes it to oMenu.GestGctlConfig, then builds
    ''' the fast-edit panel buttons; any error while locating the child is swallowed and the
    ''' original ctrl is used.
    ''' </summary>
    Public Sub GestConfig(ByVal ctrl As Object)


        Dim ctrlFastVis As System.Windows.Forms.Control = Nothing

        ' bInvFastVis is set below once the panel buttons exist, so every later call returns here
        ' and the buttons are never added twice.
        If bInvFastVis Then Exit Sub
        If CLN__STD.FRIENDLY Then Exit Sub

        If Me.Name = "FRMESEGUI" _
        Or Me.Name = "FRMMENU" _
        Or Me.Name = "FRM__SCOP" _
        Or Me.Name = "FRMINFO" _
        Or Me.Name = "FRMSTYLE" Then Exit Sub

        Try
            'per considerare il punto in cui clicco
            'sottraggo la posizione precedente
            Dim GCTLPoint As System.Drawing.Point
            ' Cursor.Position is in screen coordinates.
            GCTLPoint = System.Windows.Forms.Cursor.Position

            Dim ctl As System.Windows.Forms.Control
            ctl = ctrl
            ' Subtracting Left and Top of ctrl and each ancestor up to the form makes the point
            ' relative to ctrl; e.g. cursor X 500, form Left 100, panel Left 50, ctrl Left 30
            ' gives 320.
            Do While ctl IsNot Nothing
                GCTLPoint.X -= ctl.Left
                GCTLPoint.Y -= ctl.Top
                ctl = ctl.Parent
            Loop
            'determina altezza barre Form / MDIClien
            GCTLPoint.Y -= Me.Height - Me.ClientSize.Height - 7
            ' GetChildAtPoint looks only at direct children of ctrl.
            ctl = ctrl.GetChildAtPoint(GCTLPoint)


            ' A control whose type name contains MASK is replaced by its parent, so the hosting
            ' editor is the one configured.
            If ctl.GetType().ToString().ToUpper.Contains("MASK") Then ctl = ctl.Parent
            If ctl IsNot Nothing Then
                ' Only types from the SytaVan namespace replace the clicked control.
                If ctl.GetType().ToString().Contains("SytaVan") Then
                    ctrl = ctl
                End If
            End If
        Catch ex As Exception
        End Try

        ' Runs with either the narrowed child or the original ctrl, also when locating the child
        ' failed.
        oMenu.GestGctlConfig(ctrl, strNomeFile, strTipoDoc)

        If Me.Name = "FRM__GCTL" Then Exit Sub

        ' When the form has no pnFastVis nothing is added and bInvFastVis stays False, so the next
        ' call repeats this search.
        ctrlFastVis = NTSFindControlByName(Me, "pnFastVis")
        If ctrlFastVis IsNot Nothing Then
            bInvFastVis = True
            Dim dttTmpField As New System.Data.DataTable
            oMenu.GetTableStruct("UICONF", True, dttTmpField)
            ctrlFastVis.Tag = dttTmpField

            ' Controls(0) and Controls(1) address the new buttons by position, which presumes the
            ' panel has no other children; the second button starts at Left 60, one pixel right of
            ' the first one's 59-pixel width.
            ctrlFastVis.Controls.Add(New NTSButton)
            ctrlFastVis.Controls(0).Name = "cmdFsClose"
            ctrlFastVis.Controls(0).Text = "Conferma"
            ctrlFastVis.Controls(0).Parent = ctrlFastVis
            ctrlFastVis.Controls(0).Top = 0
            ctrlFastVis.Controls(0).Left = 0
            ctrlFastVis.Controls(0).Height = 17
            ctrlFastVis.Controls(0).Width = 59
            AddHandler ctrlFastVis.Controls(0).Click, AddressOf GestConfig_CmdFastVisClose_Click

            ctrlFastVis.Controls.Add(New NTSButton)
            ctrlFastVis.Controls(1).Name = "cmdFsCanc"
            ctrlFastVis.Controls(1).Text = "Annulla ultimo"
            ctrlFastVis.Controls(1).Parent = ctrlFastVis
            ctrlFastVis.Controls(1).Top = 0
            ctrlFastVis.Controls(1).Left = 60
            ctrlFastVis.Controls(1).Height = 17
            ctrlFastVis.Controls(1).Width = 89
            AddHandler ctrlFastVis.Controls(1).Click, AddressOf GestConfig_CmdFastVisUndo_Click
        End If

    End Sub

    ''' <summary>
    ''' A value longer than 3 characters is still stored; the setter only shows an error message.
    ''' </summary>
    Public Property GctlTipoDoc() As String
        Get
            '********  GCTLFORMPROPDEFAULT  ********
            Return strTipoDoc
        End Get
        Set(ByVal Value As String)
            strTipoDoc = Value
            If strTipoDoc.Length > 3 Then
                oApp.MsgBoxErr(oApp.Tr(Me, 128685506632656250, "Il tipo documento per la |GctlTipoDoc| non può essere più grande di 3 caratteri (|" & strTipoDoc & "|)"))
            End If
        End Set
    End Property

    'abilita-disabilita colonne grid
    Public Sub GctlGestisciEnableGrid(ByVal ctlStart As Control, ByVal bReset As Boolean)

        Dim objGrd As NTSGrid
        Dim objGrv As NTSGridView
        Dim objCol As NTSGridColumn

        Try
            ' Each grid in grvTotal has its own Try, so an error on one grid does not stop the
            ' others.
            For Each objGrd In grvTotal
                Try
                    objGrv = CType(objGrd.DefaultView, NTSGridView)
                    If objGrv IsNot Nothing Then
                        ' Marks each read-only column with an E in its Tag, only once: Nothing
                        ' becomes "E", "X" becomes "XE", "XE" stays as it is.
                        If Not bReset Then
                            For Each objCol In objGrv.Columns
                                If objCol.ReadOnly Then
                                    If objCol.Tag Is Nothing Then
                                        objCol.Tag = "E"
                                    Else
                                        If NTSCStr(objCol.Tag).IndexOf("E") = -1 Then
                                            objCol.Tag += "E"
                                        End If
                                    End If
                                End If
                            Next

                        Else
                            ' Reset turns only empty-string tags into DBNull; tags holding text,
                            ' including E marks, are left unchanged.
                            For Each objCol In objGrv.Columns
                                If objCol.Tag IsNot Nothing AndAlso NTSCStr(objCol.Tag) = "" Then
                                    objCol.Tag = DBNull.Value
                                End If
                            Next
                        End If
                    End If

                    ' The layout list is reloaded in both modes for every grid that has an xxMenu.
                    If Not objGrd.xxMenu Is Nothing Then
                        objGrd.xxMenu.CaricaListaLayout()
                    End If

                Catch ex As Exception
                End Try
            Next


        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Applies the stored rules to the form; the first call also sets form defaults and tab order,
    ''' and later calls first undo the previous values.
    ''' </summary>
    Public Overridable Sub GctlSetRoules()

        '12-04-2013: impostazione delle regole di gctl
        Dim dttGctlTemp As New Data.DataTable
        Dim Cur As Cursor = Nothing

        Try

            ' First-activation translation runs only once because bTraduciControlli is cleared
            ' first; InitControlsBeginEndInit is called with False before it and True after it.
            If bActiveFirst AndAlso bTraduciControlli Then
                bTraduciControlli = False
                InitControlsBeginEndInit(Me, False)
                oApp.TraduciControlli(Me)
                InitControlsBeginEndInit(Me, True)
            End If

            Cur = Me.Cursor
            ' The previous cursor is put back in Finally, also after any Exit Sub.
            Me.Cursor = Cursors.WaitCursor

            ' On later calls, standard values and grid column setups saved earlier are restored
            ' before the rules are applied again; grvLocal is emptied either way.
            If Not bFirstGCTLSetRoules Then GctlRestoreStandardValue()

            If grvLocal.Count > 0 Then
                If Not bFirstGCTLSetRoules Then
                    Dim x As Integer
                    For x = 0 To grvLocal.Count - 1
                        CType(grvLocal(x), NTSGridView).NTSStandardSetupColumnsRestore()
                    Next
                End If
                grvLocal.Clear()
            End If

            'Abilita-disabilita i campi di input nelle grid
            GctlGestisciEnableGrid(Me, True)

            If bFirstGCTLSetRoules Then GctlInitFormDefault()

            dttGctl.Clear()
            ' Language 0 rules fill dttGctl; a False result stops here, while Finally still clears
            ' bFirstGCTLSetRoules.
            If Not oMenu.GetGctlConfig(DittaCorrente, strNomeFile, Me.Name, strTipoDoc, 0, dttGctl) Then Exit Sub

            '*** GESTIONE CALCOLO LARGHEZZA E ALTEZZA FORM DA GCTL *** 23-09-2010
            If dttGctl.Rows.Count > 0 Then

                ' The base CorreggiTouchMode returns True, so only an override returning False
                ' skips rule application.
                If GctlSetRoules_CorreggiTouchMode() = False Then Exit Sub

                ' On the first call, unless the form is already Normal at its minimum size, rules
                ' with a ui_nomprop starting with Z are applied while the hidden form is Normal at
                ' MinimumSize; Finally restores size, state and visibility even on Exit Sub or
                ' error.
                If Not Me.WindowState = FormWindowState.Normal Or Me.Size <> Me.MinimumSize Then

                    If dttGctl.Select("ui_nomprop like 'Z*'").Length > 0 And bFirstGCTLSetRoules Then

                        Dim sizeCurrent As System.Drawing.Size = Me.Size
                        Dim sizeState As FormWindowState = Me.WindowState
                        Me.Visible = False
                        Try
                            Me.WindowState = FormWindowState.Normal
                            Me.Size = Me.MinimumSize
                            If GctlApplicaRegole(dttGctl) = False Then Exit Sub
                        Finally
                            Me.Size = sizeCurrent
                            Me.WindowState = sizeState
                            Me.Visible = True
                        End Try
                    Else
                        If GctlApplicaRegole(dttGctl) = False Then Exit Sub
                    End If

                Else
                    If GctlApplicaRegole(dttGctl) = False Then Exit Sub
                End If
            End If

            'vuol dire che non c'è stato neanche un intervento a programma,
            'quindi in passato non si è usato l'INITRECORDDEFAULT
            'quindi non ho tabelle impostate
            If oApp Is Nothing Then Exit Sub

            If oApp.User.Lingua <> 0 Then
                If Not oMenu.GetGctlConfig(DittaCorrente, strNomeFile, Me.Name, strTipoDoc, oApp.User.Lingua, dttGctlTemp) Then Exit Sub
                ' The user's language rules are applied after, and over, the language 0 rules.
                If GctlApplicaRegole(dttGctlTemp) = False Then Exit Sub
            End If

            If bFirstGCTLSetRoules Then NTSCorreggiTabIndex(Me)

            If DittaCorrente <> "" Then Me.Text = oMenu.SetCaptionDitt(DittaCorrente, Me.Text)
            ' Runs after every rule set, so the E marks follow the columns' final ReadOnly state.
            GctlGestisciEnableGrid(Me, False)

            GctlSetConfigGrid_P()

            ' Outside first activation the containing form is translated here, with the cursor
            ' saved and restored around it.
            If oApp.User.Lingua <> 0 AndAlso Not bActiveFirst Then
                If Me.FindForm IsNot Nothing Then
                    Dim CurTrad As Cursor = Me.Cursor
                    InitControlsBeginEndInit(Me, False)
                    oApp.TraduciControlli(Me.FindForm)
                    InitControlsBeginEndInit(Me, True)
                    Me.Cursor = CurTrad
                End If

            End If

        Catch Err As Exception
            ' Any error is wrapped in an NTSException built by CLN__STD.GestError and thrown
            ' again.
            Throw New NTSException(CLN__STD.GestError(Err, Me, "", oApp.InfoError, "", False))
        Finally

            'gestione mouse
            If Not Cur Is Nothing Then Me.Cursor = Cur

            'almeno eseguendo la _New avrò tutto il posseduto settato
            bFirstGCTLSetRoules = False

        End Try

    End Sub

    ''' <summary>
    ''' Overridable hook; the base version always returns True.
    ''' </summary>
    Public Overridable Function GctlSetRoules_CorreggiTouchMode() As Boolean

        Dim intProp As Integer = 0

        Try
            Return True
        Catch ex As Exception
            Dim strMsg As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Exit Try
        End Try

    End Function

End Class
