' Scales a form for touch or big-character use by moving, resizing and re-fonting every child
' control according to its anchors. It also opens and closes an on-screen keyboard panel as focus
' moves, and builds a list of field values for the controls that come before a given tab position.
' TouchModeFont walks the control tree from a start control downward, calling itself for each
' container, and enlarges the form only when the start control is the form itself.
' TouchModeGestisciTastiera expects controls named "pnKeyb", "pnTouch" and "ceKeyb" on the form,
' and expects pnTouch.Tag to hold pnTouch's resting Top. RecentsGetPrecCtrlValue reads the hosting
' form's dttTabIndex table, which must have tabindex, editable, ctrl and ctrlname columns.
Option Strict Off
Option Explicit On

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region "TOUCH"
    'Per gestione modalità touch.
    '******************************************************************************************
    Public Overridable Function TouchModeFont(ByRef ctrlStart As System.Windows.Forms.Control, _
                                              ByVal dBigCharResizeFactor As Decimal, _
                                              ByVal bAncheControlloStart As Boolean) As Boolean

        'ROUTINES CHE MODIFICA I FONT DEI CONTROLLI CHILD DELLA MASCHERA PER CARATTERI GRANDI.
        Dim nCont As Integer
        Dim oldFont As System.Drawing.Font
        Dim dFontFactor As Decimal
        Dim nTest As Integer
        ' Gap between the control's bottom edge and the container's bottom edge, scaled by the
        ' layout factor; bottom-anchored and top-plus-bottom-anchored controls are re-placed so
        ' that they keep this gap.
        Dim nMargine As Integer
        Dim nYDelta As Integer
        Dim nAltezzaXY As Integer
        Dim nXDelta As Integer
        ' nTest is the right-edge counterpart of nMargine: the scaled gap between the control's
        ' right edge and the container's right edge.
        Dim nLarghezzaXY As Integer
        Dim nAltezzaTestoBig As Integer
        Dim nAltezzaItem As Integer
        Dim nHeiOfRow As Integer

        ' Geometry always uses dBigCharResizeFactor, while fonts use dFontFactor, which can be
        ' raised further on high-DPI screens.
        dFontFactor = dBigCharResizeFactor
        Dim nLarghezzaTestoBig As Integer

        Dim strNomeCtrlStart As String = ""
        Dim strListaPosVert As String
        Dim arrPosVert() As String


        Dim nj As Integer, nK As Integer
        Dim indGriCol As DevExpress.XtraGrid.Columns.GridColumn
        Dim exErr As System.Exception
        Dim strRes As String

        Try

            ' A control named ceBackup is only docked to fill its parent; its children are neither
            ' scaled nor visited.
            If ctrlStart.Name = "ceBackup" Then
                ctrlStart.Dock = System.Windows.Forms.DockStyle.Fill
                Return True
            End If

            ' Above 96 dpi, fonts grow 1.2 times more than the layout: a factor of 1.5 gives a
            ' font factor of 1.8, while positions still scale by 1.5.
            If CLN__STD.nDpi > 96 Then
                dFontFactor = CDec(dBigCharResizeFactor * 1.2)
            End If

            ' The start control's name is kept before ctrlStart may be replaced. Because ctrlStart
            ' is ByRef, switching it to the parent also changes the caller's variable.
            strNomeCtrlStart = ctrlStart.Name
            If bAncheControlloStart Then
                ctrlStart = ctrlStart.Parent
            End If

            ' When bAncheControlloStart is set, this loop runs over the parent's children and
            ' skips every name except the start control's, so the start control itself is scaled
            ' together with its subtree.
            For nCont = 0 To ctrlStart.Controls.Count - 1
                If bAncheControlloStart Then
                    If ctrlStart.Controls.Item(nCont).Name <> strNomeCtrlStart Then Continue For
                End If

                ' The vertical menu and nested MDI child forms are skipped completely: they are
                ' not moved, re-fonted or visited.
                If ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSGrMenuVert" Then
                    Continue For
                ElseIf TypeOf ctrlStart.Controls.Item(nCont) Is FRM__CHIL Then
                    'CONTROLLI DELLE CHILD FORM DELL MDI
                    Continue For
                End If


                'MODIFICA POSIZIONE E DIMENSIONI DEL CONTROLLO IN BASE ALLE PROPRIETà "ANCOR****"
                nYDelta = CInt(Fix(CDec(ctrlStart.Controls.Item(nCont).Top) * dBigCharResizeFactor) - ctrlStart.Controls.Item(nCont).Top)
                ' Each delta is the growth, not the new value, and all deltas come from the
                ' control's original geometry before any change. For example, Left 100 at factor
                ' 1.25 gives Fix(125) - 100 = 25.
                nXDelta = CInt(Fix(CDec(ctrlStart.Controls.Item(nCont).Left) * dBigCharResizeFactor) - ctrlStart.Controls.Item(nCont).Left)

                ' IS_LBCAPTION keeps its height and its unscaled bottom gap. Its font is also left
                ' alone below.
                If ctrlStart.Controls.Item(nCont).Name <> "IS_LBCAPTION" Then
                    nAltezzaXY = CInt(Fix(CDec(ctrlStart.Controls.Item(nCont).Height) * dBigCharResizeFactor) - ctrlStart.Controls.Item(nCont).Height)
                    ' Example: container Height 300, control Top 200 and Height 50 give a gap of
                    ' 50, which becomes 75 at factor 1.5.
                    nMargine = CInt((ctrlStart.Height - (ctrlStart.Controls.Item(nCont).Top + ctrlStart.Controls.Item(nCont).Height)) * dBigCharResizeFactor)
                Else
                    nAltezzaXY = 0
                    nMargine = (ctrlStart.Height - (ctrlStart.Controls.Item(nCont).Top + ctrlStart.Controls.Item(nCont).Height))
                End If

                nLarghezzaXY = CInt(Fix(CDec(ctrlStart.Controls.Item(nCont).Width) * dBigCharResizeFactor) - ctrlStart.Controls.Item(nCont).Width)
                nTest = CInt((ctrlStart.Width - (ctrlStart.Controls.Item(nCont).Left + ctrlStart.Controls.Item(nCont).Width)) * dBigCharResizeFactor)

                ' The original font is captured once here. Every replacement font below is built
                ' from its name, style and unit, multiplied by the font factor.
                oldFont = ctrlStart.Controls.Item(nCont).Font
                If ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSLabel" Then
                    If ctrlStart.Controls.Item(nCont).Name <> "IS_LBCAPTION" Then
                        ' Labels get the font factor minus 0.05, so 1.5 becomes 1.45 times the
                        ' size. The preferred size is read after this change so that it reflects
                        ' the larger text.
                        ctrlStart.Controls.Item(nCont).Font = New System.Drawing.Font(oldFont.Name, CSng(oldFont.Size * (CDbl(dFontFactor) - 0.05)), oldFont.Style, oldFont.Unit)
                    End If
                    nLarghezzaTestoBig = CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSLabel).PreferredWidth
                    nAltezzaTestoBig = CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSLabel).PreferredHeight
                End If

                ' Anchored to Top only: the control moves down by its delta and grows by its
                ' height delta. A control with no anchor on an axis is neither moved nor resized
                ' on that axis.
                If CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Top) And Not CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Bottom) Then 'AggiustaPosY1.
                    With ctrlStart.Controls.Item(nCont)
                        .Top += nYDelta
                        .Height += nAltezzaXY
                    End With
                End If
                ' Anchored to Left only: the horizontal counterpart of the Top-only case.
                If CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Left) And Not CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Right) Then 'AggiustaPosX1.
                    With ctrlStart.Controls.Item(nCont)
                        .Left += nXDelta
                        .Width += nLarghezzaXY
                    End With
                End If
                ' Anchored to Bottom only: the height grows, then the control is pinned back to
                ' the container's bottom using the scaled gap. An auto-size label uses its
                ' preferred height instead. For example, container Height 450, preferred height 20
                ' and gap 75 give Top 355.
                If CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Bottom) And Not CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Top) Then 'AggiustaPosY2.
                    With ctrlStart.Controls.Item(nCont)
                        .Height += nAltezzaXY
                        nAltezzaTestoBig = ctrlStart.Controls.Item(nCont).Height
                        If ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSLabel" Then
                            If CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSLabel).AutoSize Then
                                nAltezzaTestoBig = CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSLabel).PreferredHeight
                            End If
                        End If
                        ctrlStart.Controls.Item(nCont).Top = ctrlStart.Height - nAltezzaTestoBig - nMargine
                    End With
                End If
                ' Anchored to Right only: the horizontal counterpart, re-pinned to the right edge
                ' using nTest.
                If CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Right) And Not CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Left) Then 'AggiustaPosX2.
                    With ctrlStart.Controls.Item(nCont)
                        .Width += nLarghezzaXY
                        nLarghezzaTestoBig = ctrlStart.Controls.Item(nCont).Width
                        If ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSLabel" Then
                            If CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSLabel).AutoSize Then
                                nLarghezzaTestoBig = CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSLabel).PreferredWidth
                            End If
                        End If
                        ctrlStart.Controls.Item(nCont).Left = ctrlStart.Width - nLarghezzaTestoBig - nTest
                    End With
                End If
                ' Anchored to both Top and Bottom: the control moves down, then stretches so that
                ' its bottom gap equals the scaled margin.
                If CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Top) And CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Bottom) Then 'AggiustaPosY1 e Altezza.
                    With ctrlStart.Controls.Item(nCont)
                        .Top += nYDelta
                        ctrlStart.Controls.Item(nCont).Height = ctrlStart.Height - ctrlStart.Controls.Item(nCont).Top - nMargine
                    End With
                End If
                ' Anchored to both Left and Right: the control moves right, then stretches so that
                ' its right gap equals nTest.
                If CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Left) And CBool(ctrlStart.Controls.Item(nCont).Anchor And System.Windows.Forms.AnchorStyles.Right) Then 'AggiustaPosX1 e Larghezza.
                    With ctrlStart.Controls.Item(nCont)
                        .Left += nXDelta
                        ctrlStart.Controls.Item(nCont).Width = ctrlStart.Width - ctrlStart.Controls.Item(nCont).Left - nTest
                    End With
                End If

                'MODIFICA DEI FONTS PER IL CORRETTO UTILIZZO IN CARATTERE GRANDE.
                If ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSLabel" Then
                    'N.B. NTSLABEL SI ADATTA GIà DI PER SE'. 
                ElseIf ctrlStart.Controls.Item(nCont).GetType.ToString.ToLower.StartsWith("sytavan.ntsxxplan") Then
                    ' This branch must stay ahead of the "sytavan.ntsxx" test below, which would
                    ' otherwise catch NTSXXPLAN types and leave their font unscaled.
                    ctrlStart.Controls.Item(nCont).Font = New System.Drawing.Font(oldFont.Name, oldFont.Size * CSng(dFontFactor), oldFont.Style, oldFont.Unit)
                ElseIf ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSTabControl" Or ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSTabPage" Or ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSPanel" Or _
                        ctrlStart.Controls.Item(nCont).GetType.ToString.ToLower.StartsWith("sytavan.ntsxx") Then
                    'NON TOCCA NULLA SU TABCONTROLS PERCHE' LE SUE LABEL EVENTUALI SI RIDIMENSIONANO DA SOLE E I BOTTONI OCCUPANO GIà MOLTO SPAZIO.
                    'NON TOCCA NULLA NEMMENO SU NTSXXPAN, NTSXXPAN INDICA UN PANNELLO DI CONTROLLI OPERATIVI, DA NON CONFONDERE CON NTSPANEL CHE è UN 
                    'PANNELLO CON FRECCIA PER IL NASCONDI.
                ElseIf ctrlStart.Controls.Item(nCont).GetType.ToString = "DevExpress.XtraBars.BarDockControl" Then 'Personalizza barra Toolbar.
                    ' A toolbar dock on the Top edge is passed to TouchModeToolbar only when its
                    ' container is not the form itself, compared by Name. The cast requires the
                    ' manager to be an NTSBarManager.
                    If ctrlStart.Name <> Me.Name And CType(ctrlStart.Controls.Item(nCont), DevExpress.XtraBars.BarDockControl).Dock = DockStyle.Top Then
                        TouchModeToolbar(CType(CType(ctrlStart.Controls.Item(nCont), DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager))
                    End If
                ElseIf ctrlStart.Controls.Item(nCont).GetType.ToString = "SytaVan.NTSGroupBox" Then
                    ' Only the group box's caption font is replaced, and it is built from the
                    ' group box's own Font. Changing the caption moves the inner controls, so
                    ' their Tops are saved first.
                    nAltezzaItem = CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGroupBox).AppearanceCaption.FontHeight
                    'problema del cambio font delle checkbox....
                    'METTO DA PARTE LE POSIZIONI DEGLI ELEMENTI INTERNI AL GB PER RIPRISTINARNE LE POSIZIONI
                    'IMMEDIATAMENTE DOPO AVER MODIFICATO IL FONT DEL TITOLO (PER VIA DELLA COLLISIONE SULL'ALTEZZA 
                    'DELLA CORNICE)
                    strListaPosVert = ""
                    ' The inner controls' Tops are saved as a ";"-separated string in child order.
                    ' Split later leaves an empty trailing element, which is never read because
                    ' the restore loop runs only up to the child count.
                    For nK = 0 To ctrlStart.Controls.Item(nCont).Controls.Count - 1
                        strListaPosVert = strListaPosVert & ctrlStart.Controls.Item(nCont).Controls.Item(nK).Top.ToString & ";"
                    Next
                    CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGroupBox).AppearanceCaption.Font = New System.Drawing.Font(oldFont.Name, oldFont.Size * CSng(dFontFactor), oldFont.Style, oldFont.Unit)
                    nAltezzaItem = CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGroupBox).AppearanceCaption.FontHeight - nAltezzaItem
                    arrPosVert = strListaPosVert.Split(CType(";", Char))
                    For nK = 0 To ctrlStart.Controls.Item(nCont).Controls.Count - 1
                        ' The saved Tops are restored by index, undoing the shift caused by the
                        ' new caption font.
                        ctrlStart.Controls.Item(nCont).Controls.Item(nK).Top = CLN__STD.NTSCInt(CObj(arrPosVert(nK)))
                    Next
                Else
                    ' Every other control type gets the full font factor.
                    ctrlStart.Controls.Item(nCont).Font = New System.Drawing.Font(oldFont.Name, oldFont.Size * CSng(dFontFactor), oldFont.Style, oldFont.Unit)
                End If

                ' Each tab page header is scaled from its own header font, not from the tab
                ' control's font.
                If ctrlStart.Controls.Item(nCont).GetType.ToString.IndexOf("NTSTabControl") > -1 Then
                    For nj = 0 To CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSTabControl).TabPages.Count - 1
                        oldFont = CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSTabControl).TabPages.Item(nj).Appearance.Header.Font
                        CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSTabControl).TabPages.Item(nj).Appearance.Header.Font = New System.Drawing.Font(oldFont.Name, oldFont.Size * CSng(dFontFactor), oldFont.Style, oldFont.Unit)
                    Next
                End If
                If ctrlStart.Controls.Item(nCont).GetType.ToString.IndexOf("NTSComboBox") > -1 Then
                    ' Combo item height is 17 times the font factor with a floor of 28: 1.5 gives
                    ' 25.5, which becomes 28, and 2 gives 34. The font-size argument goes through
                    ' CInt, so 8.25 × 1.5 = 12.375 becomes 12.
                    nAltezzaItem = CInt(17 * dFontFactor)
                    If nAltezzaItem < 28 Then nAltezzaItem = 28
                    CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSComboBox).NTSSetItemHeight(nAltezzaItem, CInt(8.25 * CDbl(dFontFactor)))
                End If
                If ctrlStart.Controls.Item(nCont).GetType.ToString.IndexOf("NTSListBox") > -1 Then
                    ' List box item height scales from its current value, with a floor of 22.
                    nAltezzaItem = CInt(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSListBox).ItemHeight * dFontFactor)
                    If nAltezzaItem < 22 Then nAltezzaItem = 22
                    CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSListBox).ItemHeight = nAltezzaItem
                End If
                If ctrlStart.Controls.Item(nCont).GetType.ToString.IndexOf("NTSGrid") > -1 Then
                    ' The grid row height scales MinRowHeight by oApp.BigCharResizeFactor, with a
                    ' floor of 30. RowHeight is only ever raised, never lowered.
                    nHeiOfRow = CInt(CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView).MinRowHeight * oApp.BigCharResizeFactor)
                    If nHeiOfRow < 30 Then nHeiOfRow = 30
                    ' oldFont now holds the row font, so the column header fonts below are sized
                    ' from the row font, not from the grid control's font.
                    oldFont = CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView).Appearance.Row.Font
                    If CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView).RowHeight < nHeiOfRow Then
                        CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView).RowHeight = nHeiOfRow
                    End If
                    CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView).Appearance.Row.Font = New System.Drawing.Font(oldFont.Name, oldFont.Size * CSng(dFontFactor), oldFont.Style, oldFont.Unit)
                    ' Users cannot resize rows unless the input mode is BIGCHAR.
                    If oApp.InputMode <> "BIGCHAR" Then
                        CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView).OptionsCustomization.AllowRowSizing = False
                    Else
                        'cbGMedia ha altezza pari a 100, potrebbe dare problemi ridimensionando la griglia.
                    End If
                    With CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView)
                        ' The column header panel height is scaled by oApp.BigCharResizeFactor and
                        ' rounded by CType to Integer.
                        .ColumnPanelRowHeight = CType(.ColumnPanelRowHeight * oApp.BigCharResizeFactor, Integer)
                    End With
                    'RIDIMENSIONO I FONT DELLE COLONNE
                    For Each indGriCol In CType(CType(ctrlStart.Controls.Item(nCont), SytaVan.NTSGrid).DefaultView, NTSGridView).Columns
                        indGriCol.AppearanceHeader.Font = New System.Drawing.Font(oldFont.Name, oldFont.Size * CSng(dFontFactor), oldFont.Style, oldFont.Unit)
                        If indGriCol.GetType.ToString = "SytaVan.NTSGridColumn" Then
                            ' Columns of type "B" get combo-style item heights with the same
                            ' 17-per-factor rule and floor of 28. Their ColumnEdit must be an
                            ' NTSRepositoryItemComboBox.
                            If CType(indGriCol, SytaVan.NTSGridColumn).NTSTipoColonna = "B" Then
                                nAltezzaItem = CInt(17 * oApp.BigCharResizeFactor)
                                If nAltezzaItem < 28 Then nAltezzaItem = 28
                                CType(indGriCol.ColumnEdit, SytaVan.NTSRepositoryItemComboBox).NTSSetItemHeight(nAltezzaItem, CInt(8.25 * CDbl(oApp.BigCharResizeFactor)))
                            End If
                        End If
                    Next
                End If
                ' The method calls itself on any container whose type name does not contain
                ' NTSTextBox, with False so that no filtering by name applies. The container has
                ' already been resized, so its children measure their gaps against its new size.
                If ctrlStart.Controls.Item(nCont).Controls.Count > 0 And ctrlStart.Controls.Item(nCont).GetType.ToString.IndexOf("NTSTextBox") = -1 Then TouchModeFont(ctrlStart.Controls.Item(nCont), dBigCharResizeFactor, False)
            Next
            ' The form itself is enlarged only when it was the start control, and only after all
            ' its children have been placed. In the first branch it gets a fixed 984×768 size.
            ' Otherwise it is scaled and MinimumSize is locked so that the form cannot shrink
            ' below the scaled size.
            If ctrlStart.Name = Me.Name Then
                If CLN__STD.IsBis() And oApp.SO_TYPE <> "WIN" Then
                    Me.Width = 984 : Me.Height = 768
                Else
                    ctrlStart.Width = CInt(ctrlStart.Width * dBigCharResizeFactor)
                    ctrlStart.Height = CInt(ctrlStart.Height * dBigCharResizeFactor)
                    ctrlStart.MinimumSize = ctrlStart.Size
                End If
            End If

            Return True
        Catch exErr
            ' An exception is passed to GestError, and the function then ends with the Boolean
            ' default, False. Success always returns True.
            strRes = CLN__STD.GestError(exErr, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try

    End Function
    '******************************************************************************************
    Public Overridable Function TouchModeGestisciTastiera(ByRef sender As Object, ByVal strEvent As String) As Boolean

        ' All decisions below test the sender's runtime type name by substring, so derived types
        ' whose names contain these words match too.
        Dim strClassSender As String = sender.GetType.ToString
        ' Despite its name, this variable holds a vertical position: the sender's bottom edge,
        ' converted step by step into form coordinates.
        Dim NewtabIndex As Integer = 0
        Dim oCtrlParent As System.Windows.Forms.Control = Nothing
        Try

            'SE NON IMPOSTATA TOUCH VIRTUAL KEYBOARD NON GESTISCO NULLA.
            If Not oApp.bControlGestVirtualKey Then Return True

            ' A keyboard panel Height of 42 means it is collapsed. Focus on a text or memo box, or
            ' a grid "cellenter" event, opens it to the height of its first child and hides
            ' pcBack.
            If Me.Controls.Item("pnKeyb").Height = 42 Then
                If strClassSender.IndexOf("NTSTextBox") > -1 Or _
                   strClassSender.IndexOf("NTSMemoBox") > -1 Or _
                   (strClassSender.IndexOf("NTSGrid") > -1 And strEvent = "cellenter") Then

                    Me.Controls.Item("pnKeyb").Height = Me.Controls.Item("pnKeyb").Controls.Item(0).Height
                    CType(Me.Controls.Item("pnKeyb").Controls.Item("ceKeyb"), SytaVan.NTSXXKEYB).pcBack.Visible = False

                End If

                If strClassSender.IndexOf("NTSTextBox") > -1 Or strClassSender.IndexOf("NTSMemoBox") > -1 Then

                    ' sender is late-bound under Option Strict Off, so Top and height are resolved
                    ' at run time.
                    NewtabIndex = CType(sender.Top + sender.height, Integer)

                    oCtrlParent = CType(sender.Parent, System.Windows.Forms.Control)
                    ' The loop climbs the parents and adds each one's Top until it reaches
                    ' pnTouch. If the sender is not inside pnTouch, Parent eventually becomes
                    ' Nothing and the exception handler returns True.
                    While oCtrlParent.Name <> "pnTouch"
                        NewtabIndex += oCtrlParent.Top
                        oCtrlParent = oCtrlParent.Parent
                    End While
                    NewtabIndex = NewtabIndex + Me.Controls.Item("pnTouch").Top
                    ' If the field's bottom falls below the keyboard's Top, pnTouch moves up 180
                    ' pixels. This happens only when pnTouch is at its resting position, so
                    ' repeated focus changes do not keep moving it.
                    If NewtabIndex > Me.Controls.Item("pnKeyb").Top Then

                        If Me.Controls.Item("pnTouch").Top = Me.Controls.Item("pnTouch").Tag Then
                            Me.Controls.Item("pnTouch").Top -= 180
                        End If
                    End If

                End If

            End If
            ' This is a separate If rather than an ElseIf, so the closing rule is checked in the
            ' same call. Tab controls, buttons and a grid "enter" event collapse the panel to 42,
            ' show pcBack and move pnTouch back to its Tag position.
            If Me.Controls.Item("pnKeyb").Height > 42 Then
                If strClassSender.IndexOf("NTSTabControl") > -1 Or _
                    strClassSender.IndexOf("NTSButton") > -1 Or _
                   (strClassSender.IndexOf("NTSGrid") > -1 And strEvent = "enter") Then

                    Me.Controls.Item("pnKeyb").Height = 42
                    CType(Me.Controls.Item("pnKeyb").Controls.Item("ceKeyb"), SytaVan.NTSXXKEYB).pcBack.Visible = True
                    Me.Controls.Item("pnTouch").Top = CType(Me.Controls.Item("pnTouch").Tag, Integer)

                End If

            End If
            Return True

        Catch ex As Exception
            ' Every path, including failure, returns True, so callers cannot tell from the result
            ' whether anything changed.
            Return True
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Returns "name=value" pairs joined by CARSEPCAMPI. Numbers are left unquoted and strings are
    ''' wrapped in single quotes, for example ko=5 followed by the separator and then ks='AB'.
    ''' </summary>
    Friend Function RecentsGetPrecCtrlValue(ByVal nTabindex As Integer, ByRef ctlIn As System.Windows.Forms.Control, ByVal strGriColName As String) As String

        Dim strRes As String = ""
        Dim arrdrwTemp As DataRow()
        Dim drwTemp As DataRow
        Dim i As Integer, k As Integer
        Dim strTipoCtrl As String

        Dim nGridControlIn_VisIdx As Integer
        Dim colTemp As SytaVan.NTSGridColumn
        Dim cColTipocolonna As String

        Try


            'PRELEVO I VALORI DEI TEXTBOXES A ORDINE DI TABINDEX.
            arrdrwTemp = CType(Me.FindForm, FRM__CHIL).dttTabIndex.Select("tabindex < " & nTabindex.ToString & " AND editable = true", "tabindex")
            ' Rows come from the form's dttTabIndex table, restricted to editable controls whose
            ' tab index is lower than nTabindex, and sorted by tab index so the pairs keep tab
            ' order.
            For i = 0 To arrdrwTemp.Length - 1
                drwTemp = arrdrwTemp(i)
                strTipoCtrl = CType(drwTemp("ctrl"), System.Windows.Forms.Control).GetType.ToString
                ' Only numeric and string text boxes with a non-blank strPrgZoom contribute. Their
                ' text is read through the common NTSTextBox type.
                If strTipoCtrl = "SytaVan.NTSTextBoxNum" Then
                    If CType(drwTemp("ctrl"), SytaVan.NTSTextBoxNum).strPrgZoom.Trim <> "" Then
                        strRes &= drwTemp("ctrlname").ToString & "=" & CType(drwTemp("ctrl"), SytaVan.NTSTextBox).Text & CARSEPCAMPI
                    End If
                ElseIf strTipoCtrl = "SytaVan.NTSTextBoxStr" Then
                    If CType(drwTemp("ctrl"), SytaVan.NTSTextBoxStr).strPrgZoom.Trim <> "" Then
                        strRes &= drwTemp("ctrlname").ToString & "='" & CType(drwTemp("ctrl"), SytaVan.NTSTextBox).Text & "'" & CARSEPCAMPI
                    End If
                End If
            Next


            'PRELEVO I VALORI DELLE COLONNE DI UNA GRIGLIA A ORDINE DI TABINDEX. 
            '- CONSIDERO ANCHE COLONNE NON VISIBILI, E CHE NELLA MARCATURA DI BUON FINE NON DOVREBBERO
            'AVERE MODIFICATO NUTTO.
            '- NON CONSIDERO VALORE COLONNE CON DEPENDS ON, SONO QUASI SICURAMENTE COLONNE CALCOLATE.
            If ctlIn.GetType.ToString.IndexOf("NTSGrid") > -1 And strGriColName <> "" Then
                ' The target column's VisibleIndex is the cut-off: only columns shown to its left
                ' are collected.
                nGridControlIn_VisIdx = CType(CType(ctlIn, SytaVan.NTSGrid).DefaultView, NTSGridView).Columns(strGriColName).VisibleIndex

                For k = 0 To CType(CType(ctlIn, SytaVan.NTSGrid).DefaultView, NTSGridView).Columns.Count - 1
                    colTemp = CType(CType(CType(ctlIn, SytaVan.NTSGrid).DefaultView, NTSGridView).Columns(k), SytaVan.NTSGridColumn)
                    ' A VisibleIndex of 0 or more, together with Visible, keeps hidden columns
                    ' out.
                    If colTemp.VisibleIndex < nGridControlIn_VisIdx And colTemp.Visible And colTemp.VisibleIndex >= 0 Then
                        cColTipocolonna = colTemp.NTSTipoColonna
                        If cColTipocolonna = "N" Then
                            If colTemp.strPrgZoom.Trim <> "" Then
                                ' Values are read from the focused row. If anything throws, the
                                ' string built so far is returned without the trailing separator
                                ' being removed.
                                strRes &= colTemp.Name & "=" & CType(CType(ctlIn, SytaVan.NTSGrid).DefaultView, NTSGridView).GetRowCellValue(CType(CType(ctlIn, SytaVan.NTSGrid).DefaultView, NTSGridView).FocusedRowHandle, colTemp.Name).ToString & CARSEPCAMPI
                            End If
                        ElseIf cColTipocolonna = "S" Then
                            If colTemp.strPrgZoom.Trim <> "" Then
                                strRes &= colTemp.Name & "='" & CType(CType(ctlIn, SytaVan.NTSGrid).DefaultView, NTSGridView).GetRowCellValue(CType(CType(ctlIn, SytaVan.NTSGrid).DefaultView, NTSGridView).FocusedRowHandle, colTemp.Name).ToString & "'" & CARSEPCAMPI
                            End If
                        End If
                    End If
                    colTemp = Nothing
                Next
            End If

            'RITRAY CARSEPCAMPI FINALE.
            If strRes.Length > 0 Then strRes = strRes.Substring(0, strRes.Length - 1)

        Catch ex As Exception
        End Try
        ' An empty result means no qualifying control or column was found, or nothing was
        ' collected before an error.
        Return strRes

    End Function
End Class
