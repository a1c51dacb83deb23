' Adapts a form for touch-screen or enlarged-character use at runtime. It scales toolbar glyphs
' and fonts, and for a top-level touch form it fills the screen's working area, moves the content
' controls into a new panel and docks a second panel holding an NTSXXKEYB control at the bottom.
' TouchMode is the entry point and hands off to TouchModeBis when CLN__STD.IsBis is set;
' TouchModeBis caches IS_BigCharResizeFactor before calling TouchModeFont and TouchModeToolbar.
' Manager is filled by TrovaBarManager and read by TouchModeToolbar() and the panel offset. Each
' routine returns True on success, or passes an exception to CLN__STD.GestError and returns False.
Imports System.Drawing.Drawing2D
Imports System.Drawing


Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Stores in Manager the manager of the first direct child whose runtime type name equals
    ''' DevExpress.XtraBars.BarDockControl, cast to NTSBarManager; if there is no such child,
    ''' Manager keeps its previous value.
    ''' </summary>
    Public Sub TrovaBarManager()
        Dim i As Integer
        Dim oBarManager As NTSBarManager
        For i = 0 To Me.Controls.Count - 1
            If Me.Controls(i).GetType.ToString = "DevExpress.XtraBars.BarDockControl" Then
                oBarManager = CType(CType(Me.Controls(i), DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager)
                Manager = oBarManager
                Exit Sub
            End If
        Next
    End Sub

    Public Overridable Function TouchMode() As Boolean
        Dim oCeKeyb As NTSXXKEYB = Nothing
        Dim ctrlFocus As Control = Nothing
        Dim i As Integer = 0
        Dim oPnKeyb As NTSPanel = Nothing
        Dim oPnTouch As NTSPanel = Nothing
        Try
            If CLN__STD.IsBis Then
                Return TouchModeBis(Me, False)
            End If

            ' The focused control is captured here and focused again at the end, so reparenting
            ' and resizing do not leave focus elsewhere.
            ctrlFocus = NTSFindControlFocused(Me)

            If oApp.bTouchScreen Then
                ' A form that is not top-level only gets toolbar and font scaling, with no
                ' resizing or panels.
                If Not Me.TopLevel Then
                    TouchModeToolbar()
                    TouchModeFont(Me, oApp.BigCharResizeFactor, False)
                Else
                    ' Clearing MaximumSize removes any size cap, so the working-area size can be
                    ' applied.
                    Me.MaximumSize = New System.Drawing.Size(0, 0)
                    Me.Top = 0
                    Me.Left = 0
                    Me.Height = Screen.FromControl(Me).WorkingArea.Height
                    Me.Width = Screen.FromControl(Me).WorkingArea.Width
                    Me.FormBorderStyle = FormBorderStyle.FixedSingle
                    Me.MaximizeBox = False
                    If Not CLN__STD.FRIENDLY Then Me.MinimizeBox = False

                    TouchModeToolbar()
                    If oApp.bBigChar And Not bTouchModeManual Then
                        TouchModeFont(Me, oApp.BigCharResizeFactor, False)
                    End If

                    ' The size is applied again after the toolbar and font changes, so the form
                    ' ends at the working-area size.
                    Me.Height = Screen.FromControl(Me).WorkingArea.Height
                    Me.Width = Screen.FromControl(Me).WorkingArea.Width

                    oPnTouch = New NTSPanel
                    oPnTouch.Name = "pnTouch"
                    oPnTouch.Top = 0
                    ' The panel starts below the toolbar, at the first glyph's height plus 10; a
                    ' 26 px glyph gives Top 36, which Tag keeps.
                    If Not Manager Is Nothing AndAlso Manager.Items.Count > 0 Then
                        For i = 0 To Manager.Items.Count - 1
                            If Not Manager.Items(i).Glyph Is Nothing Then
                                oPnTouch.Top = CType(Manager.Items(i).Glyph, Bitmap).Height + 10
                                Exit For
                            End If
                        Next
                    End If
                    oPnTouch.Tag = oPnTouch.Top
                    oPnTouch.Left = 0
                    ' With a 768 px high form and Top 36, the panel height is 768 - 36 - 80 = 652.
                    oPnTouch.Height = Height - oPnTouch.Top - 80
                    oPnTouch.Width = Width - 15

                    ' i advances only when a bar dock control is skipped, because setting Parent
                    ' removes the control from Me.Controls and the next control moves into index
                    ' i. Tops are shifted up by the panel offset only when Manager is set.
                    i = 0
                    Do While i < Me.Controls.Count
                        If Me.Controls(i).GetType.ToString.IndexOf("DevExpress.XtraBars.BarDockControl") = -1 Then
                            If Not Manager Is Nothing Then
                                Me.Controls(i).Top -= oPnTouch.Top
                            End If
                            Me.Controls(i).Parent = oPnTouch
                        Else
                            i += 1
                        End If
                    Loop

                    ' The bottom panel takes its height from the NTSXXKEYB control, and that
                    ' control is widened to the panel only when the panel is over 800 px wide.
                    oPnKeyb = New NTSPanel
                    oPnKeyb.Name = "pnKeyb"
                    oPnKeyb.Width = Width
                    oPnKeyb.Parent = Me
                    oPnKeyb.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Style3D

                    oCeKeyb = New NTSXXKEYB
                    oCeKeyb.Name = "ceKeyb"
                    oCeKeyb.NTSSetparam(oMenu)
                    oCeKeyb.Parent = oPnKeyb
                    oPnKeyb.Height = oCeKeyb.Height
                    oCeKeyb.Left = 0
                    oPnKeyb.Dock = DockStyle.Bottom
                    oPnTouch.Parent = Me
                    If oPnKeyb.Width > 800 Then oCeKeyb.Width = oPnKeyb.Width
                    If Not oApp.bControlGestVirtualKey Then oCeKeyb.AbbassaTastiera()
                End If
            ElseIf oApp.bBigChar And Not bTouchModeManual Then
                TouchModeToolbar()
                TouchModeFont(Me, oApp.BigCharResizeFactor, False)
            End If

            If Not ctrlFocus Is Nothing Then ctrlFocus.Focus()

            Return True
        Catch ex As Exception
            Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' When oCtrlStart is the form itself, forms flagged as manual or whose name ends in _X (except
    ''' FRM__MENU_X) only record the factor and return without scaling. On a non-WIN SO_TYPE the _X
    ''' forms are also set to 984x768. NTSUIMSGBOX likewise only records the factor.
    ''' </summary>
    Public Overridable Function TouchModeBis(ByRef oCtrlStart As Control, ByVal bAncheControlloStart As Boolean) As Boolean
        Dim ctrl As Control
        Try
            If oCtrlStart.Name = Me.Name Then
                If (bTouchModeManual OrElse Me.Name.ToUpper.EndsWith("_X")) AndAlso Me.Name <> "FRM__MENU_X" Then
                    IS_BigCharResizeFactor = oApp.BigCharResizeFactor
                    If oApp.SO_TYPE <> "WIN" Then
                        Width = 984
                        Height = 768
                    End If
                    Return True
                End If
                If Me.Name = "NTSUIMSGBOX" Then
                    IS_BigCharResizeFactor = oApp.BigCharResizeFactor
                    Return True
                End If
            End If

            ' A factor of 0 means it is not yet computed, so it is set once per form. On a non-WIN
            ' SO_TYPE with Width over 700 it is divided by Width/700 and raised by 0.06. For
            ' example, 1.5 at Width 1400 gives 1.5 / 2 + 0.06 = 0.81.
            If IS_BigCharResizeFactor = 0 Then
                IS_BigCharResizeFactor = oApp.BigCharResizeFactor
                If oApp.SO_TYPE <> "WIN" And Width > 700 Then
                    IS_BigCharResizeFactor = CDec(Math.Round(CDbl(IS_BigCharResizeFactor) / Math.Round(Width / 700, 6), 6) + 0.06)
                    If oCtrlStart.Name = Me.Name Then
                        Me.MinimumSize = New System.Drawing.Size(0, 0)
                    End If
                End If
            End If

            ' While the toolbar panel is visible, any right-anchored direct child whose right edge
            ' passes into the toolbar strip is narrowed by the toolbar width. For example, with
            ' Width 1000 and a 100 px toolbar, a control at Left 500 with Width 450 ends at 950,
            ' past 900, and so becomes 350 wide.
            If IS_PNTOOLBAR.Visible And oApp.SO_TYPE <> "WIN" And oCtrlStart.Name = Me.Name Then
                For Each ctrl In oCtrlStart.Controls
                    If IS_PNTOOLBAR.Visible Then
                        If (ctrl.Anchor And AnchorStyles.Right) <> AnchorStyles.None Then
                            If ctrl.Left + ctrl.Width > Width - IS_PNTOOLBAR.Width Then
                                ctrl.Width -= IS_PNTOOLBAR.Width
                            End If
                        End If
                    End If
                Next
            End If

            ' Fonts are scaled with the cached factor rather than oApp's, and bAncheControlloStart
            ' is passed through unchanged.
            TouchModeFont(oCtrlStart, IS_BigCharResizeFactor, bAncheControlloStart)
            TouchModeToolbar()

            Return True
        Catch ex As Exception
            Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Applies the toolbar scaling to the form's own Manager.
    ''' </summary>
    Public Overridable Function TouchModeToolbar() As Boolean
        Try
            Return TouchModeToolbar(Manager)
        Catch ex As Exception
            Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Nothing is changed when oBarManager is Nothing or touch mode is manual.
    ''' </summary>
    Public Overridable Function TouchModeToolbar(ByRef oBarManager As NTSBarManager) As Boolean
        Dim oFont As System.Drawing.Font = Nothing
        Dim i As Integer = 0
        Dim imgGlyph As Image = Nothing
        Dim gr As Graphics
        Dim nDim As Integer
        Dim oSubItem As NTSBarSubItem
        Dim n As Integer
        Dim oSubItem2 As NTSBarSubItem
        Dim k As Integer
        Try
            If Not oBarManager Is Nothing And Not bTouchModeManual Then
                For i = 0 To oBarManager.Items.Count - 1
                    If Not oBarManager.Items(i).Glyph Is Nothing Then
                        ' Each glyph is redrawn on a square bitmap of side 20 times the factor,
                        ' never below 26, offset by 3 times the factor, and only the 20x20
                        ' top-left source area is drawn. A factor of 1.5 gives a 30 px bitmap with
                        ' a 4.5 px offset. The old glyph is disposed before it is replaced.
                        nDim = CInt(20 * oApp.BigCharResizeFactor)
                        If nDim < 26 Then nDim = 26
                        imgGlyph = New Bitmap(nDim, nDim)
                        gr = Graphics.FromImage(imgGlyph)
                        gr.DrawImage(oBarManager.Items(i).Glyph, CSng(3 * oApp.BigCharResizeFactor), CSng(3 * oApp.BigCharResizeFactor), New Rectangle(0, 0, 20, 20), GraphicsUnit.Pixel)
                        gr.Dispose()
                        oBarManager.Items(i).Glyph.Dispose()
                        oBarManager.Items(i).Glyph = Nothing
                        oBarManager.Items(i).Glyph = imgGlyph
                    End If
                Next

                ' Only Bars(0) is processed. Top-level links are rescaled only when their caption
                ' is not empty, while sub-item links two levels deep are rescaled regardless. A
                ' size-8.25 font at factor 1.5 becomes 12.375.
                For i = 0 To oBarManager.Bars(0).ItemLinks.Count - 1
                    If oBarManager.Bars(0).ItemLinks(i).Caption <> "" Then
                        oFont = oBarManager.Bars(0).ItemLinks(i).Font
                        oBarManager.Bars(0).ItemLinks(i).Item.UseOwnFont = True
                        oBarManager.Bars(0).ItemLinks(i).Item.OwnFont = New System.Drawing.Font(oFont.Name, oFont.Size * CSng(oApp.BigCharResizeFactor), oFont.Style, oFont.Unit)
                    End If
                    ' Sub-items are found by comparing the exact type name string, so a type
                    ' derived from NTSBarSubItem is not descended into.
                    If oBarManager.Bars(0).ItemLinks(i).Item.GetType.ToString = "SytaVan.NTSBarSubItem" Then
                        oSubItem = CType(oBarManager.Bars(0).ItemLinks(i).Item, NTSBarSubItem)
                        For n = 0 To oSubItem.ItemLinks.Count - 1
                            oFont = oSubItem.ItemLinks(n).Font
                            oSubItem.ItemLinks(n).Item.UseOwnFont = True
                            oSubItem.ItemLinks(n).Item.OwnFont = New System.Drawing.Font(oFont.Name, oFont.Size * CSng(oApp.BigCharResizeFactor), oFont.Style, oFont.Unit)
                            If oSubItem.ItemLinks(n).Item.GetType.ToString = "SytaVan.NTSBarSubItem" Then
                                oSubItem2 = CType(oSubItem.ItemLinks(n).Item, NTSBarSubItem)
                                For k = 0 To oSubItem2.ItemLinks.Count - 1
                                    oFont = oSubItem2.ItemLinks(k).Font
                                    oSubItem2.ItemLinks(k).Item.UseOwnFont = True
                                    oSubItem2.ItemLinks(k).Item.OwnFont = New System.Drawing.Font(oFont.Name, oFont.Size * CSng(oApp.BigCharResizeFactor), oFont.Style, oFont.Unit)
                                Next
                            End If
                        Next
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses oApp.BigCharResizeFactor and does not include the start control itself.
    ''' </summary>
    Public Overridable Function TouchModeFont(ByRef ctrlStart As Control) As Boolean
        Try
            Return TouchModeFont(ctrlStart, oApp.BigCharResizeFactor, False)
        Catch ex As Exception
            Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses the given factor and does not include the start control itself.
    ''' </summary>
    Public Overridable Function TouchModeFont(ByRef ctrlStart As Control, ByVal dBigCharResizeFactor As Decimal) As Boolean
        Try
            Return TouchModeFont(ctrlStart, dBigCharResizeFactor, False)
        Catch ex As Exception
            Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
        Return False
    End Function

End Class
