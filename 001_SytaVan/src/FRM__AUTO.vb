' Shows a borderless popup grid of autocomplete matches beside an input control and writes the
' picked value back into that control. Init must run first to read settings and set oApp. The
' caller then fills dsData (its first table is the one read) and strTableName before calling
' Visualizza, which binds, sizes and places the form. MouseDown stores the press Y. MouseMove
' turns a held-button drag into scrolling, and MouseUp treats a short press as a pick. Visualizza
' moves the cursor into the popup, and VisibleChanged puts it back when the popup hides.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Public Class FRM__AUTO


    Public oMenu As CLE__MENU
    Public oApp As CLE__APP = Nothing

    Public strTableName As String = ""
    Public dsData As New DataSet
    Public dcData As New BindingSource
    Public strFiltroQueryIniziale As String = ""
    Public bSelezionato As Boolean = False
    Public bQuerySempreSuDb As Boolean = False
    Public nRigheDimensiona As Integer = 0
    Private nIpadY As Integer = 0
    Private oParent As Control = Nothing
    Private oResize As Point

    Private nMouseX As Integer = 0
    Private nMouseY As Integer = 0

    Public Sub Init(ByVal objMenu As CLE__MENU)

        oMenu = objMenu
        oApp = oMenu.oApp
        ' Any non-zero numeric value of the setting sets the flag; the default "0" leaves it
        ' False.
        bQuerySempreSuDb = Not (Val(oMenu.GetSettingBus("OPZIONI", ".", ".", "AutoCompleteQuerySempreDB", "0", " ", "0")) = 0)
        ' The setting is converted implicitly to Integer. A value of 0 turns off the sampled
        ' sizing in Visualizza.
        nRigheDimensiona = oMenu.GetSettingBus("OPZIONI", ".", ".", "NumRigheControllaDimColonneAutoComplete", "30", " ", "30")

        Try
            ' Any failure setting the colour is ignored so Init still completes.
            Me.BackColor = Color.FromArgb(255, 255, 255, 231)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' lLeft is always recomputed below, so the value passed in is not used. nTop is treated as the
    ''' popup's bottom edge.
    ''' </summary>
    Public Sub Visualizza(ByRef ctrlParent As Control, ByVal strFilter As String, ByVal lLeft As Integer, ByVal nTop As Integer, ByVal lCtrlLeft As Integer, ByVal lCtrlWidth As Integer)

        Dim nColumn As Integer = 0
        Dim nWidth As Integer = 0
        Dim bNewFilter As Boolean = True
        Dim dtHidden As DataTable = Nothing
        Dim dwrHidden As DataRow()
        Dim nNumCalcolate As Integer

        Try

            oParent = ctrlParent
            grvData.OptionsCustomization.AllowRowSizing = False

            ' On a repeat call the grid is detached first. If the table changed, columns added
            ' earlier are removed, keeping only the tb_cod and tb_desc columns, and a fresh
            ' BindingSource is used. With the same table bNewFilter goes False and no columns are
            ' re-added.
            If Not dcData.DataSource Is Nothing Then
                grData.DataSource = Nothing
                ' This works even when the old source was the sampled clone, because Clone keeps
                ' the table name.
                If CType(dcData.DataSource, DataTable).TableName <> dsData.Tables(0).TableName Then
                    For nColumn = grvData.Columns.Count - 1 To 0 Step -1
                        If grvData.Columns(nColumn).Name <> "tb_cod" AndAlso grvData.Columns(nColumn).Name <> "tb_desc" Then grvData.Columns.Remove(grvData.Columns(nColumn))
                    Next
                    dcData = New BindingSource
                Else
                    bNewFilter = False
                End If
            End If
            ' For large tables only a sample of matching rows is bound while columns are
            ' best-fitted. With nRigheDimensiona = 30 and 500 rows, the loop runs 0 to 30 and
            ' copies up to 31 matching rows.
            If nRigheDimensiona > 0 AndAlso dsData.Tables(0).Rows.Count > nRigheDimensiona Then
                dtHidden = dsData.Tables(0).Clone
                dwrHidden = dsData.Tables(0).Select(strFilter)
                For nNumCalcolate = 0 To nRigheDimensiona
                    If nNumCalcolate < dwrHidden.Length Then
                        dtHidden.ImportRow(dwrHidden(nNumCalcolate))
                    End If
                Next
                dcData.DataSource = dtHidden
            Else
                dcData.DataSource = dsData.Tables(0)
            End If
            ' The filter is cleared before being set again so the new expression is always
            ' reapplied.
            dcData.Filter = ""
            dcData.Filter = strFilter
            grData.DataSource = dcData

            Me.MinimumSize = New Size(0, 0)
            Me.MaximumSize = New Size(0, 0)

            ' nColumn counts every table column, excluded ones included, so VisibleIndex follows
            ' table order. After the removal loop above it starts at -1, otherwise at 0.
            If dsData.Tables(0).TableName <> "MENUPOP" AndAlso bNewFilter Then
                Dim hcol As DataColumn
                For Each hcol In dsData.Tables(0).Columns
                    nColumn += 1
                    If hcol.ColumnName <> "tb_cod" AndAlso hcol.ColumnName <> "tb_desc" AndAlso hcol.ColumnName <> "xx_codalt" AndAlso hcol.ColumnName <> "xx_desint" AndAlso Not hcol.ColumnName.StartsWith("xx_hidden") AndAlso hcol.ColumnName <> "xx_where" AndAlso hcol.ColumnName <> "xx_descr2" AndAlso hcol.ColumnName <> "xx_siglaric" AndAlso hcol.ColumnName <> "xx_indir" AndAlso hcol.ColumnName <> "xx_citta" Then
                        Dim ogrvData As New DevExpress.XtraGrid.Columns.GridColumn
                        ogrvData.Caption = hcol.ColumnName
                        ogrvData.FieldName = hcol.ColumnName
                        ogrvData.Name = hcol.ColumnName
                        ogrvData.Visible = True
                        ogrvData.VisibleIndex = nColumn
                        ogrvData.Width = 10
                        grvData.Columns.Add(ogrvData)
                    End If
                Next
            End If

            ' Non-menu width is 140 plus each column's best width plus 10, skipping column 0, with
            ' a minimum of 350. Best widths 80 and 60 give 300, which is raised to 350.
            If dsData.Tables(0).TableName = "MENUPOP" Then
                nWidth = 350
            Else
                nWidth = 140
                For nColumn = 1 To grvData.Columns.Count - 1
                    nWidth = nWidth + grvData.Columns(nColumn).GetBestWidth + 10
                Next

                If nWidth < 350 Then
                    nWidth = 350
                End If

                AggiustaLarghezzaColonne()

            End If

            ' Once sizing is done the grid is rebound to the full table and the sample copy is
            ' disposed.
            If dtHidden IsNot Nothing Then
                dcData.DataSource = dsData.Tables(0)
                dtHidden.Dispose()
                dtHidden = Nothing
            End If

            ' Height is rows times 32 (touch or big characters) or 21, plus 2. Five normal rows
            ' give 107, or 133 once headers add 26. The result is capped at half the primary
            ' screen's working height.
            If oApp.bTouchScreen OrElse oApp.bBigChar Then
                Me.Height = (grvData.RowCount * 32) + 2
            Else
                Me.Height = (grvData.RowCount * 21) + 2
            End If
            If grvData.Columns.Count > 2 Then
                grvData.OptionsView.ShowColumnHeaders = True
                Me.Height = Me.Height + 26
            Else
                grvData.OptionsView.ShowColumnHeaders = False
            End If
            If Me.Height > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2 Then Me.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2

            Dim nDx As Integer = 0
            Dim nSn As Integer = 0

            ' The popup opens to the right of the control if it fits, else to the left, else on
            ' the wider side with its width shrunk to that space. With a 1920 screen, control left
            ' 1700 and width 150: right space is 70, left is 1700, so width 350 gives left 1350.
            nDx = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - (lCtrlLeft + lCtrlWidth)
            nSn = lCtrlLeft
            ' provo ad aprirlo verso dx
            If nWidth < nDx Then
                lLeft = lCtrlLeft + lCtrlWidth
            ElseIf nWidth < nSn Then
                lLeft = lCtrlLeft - nWidth
            ElseIf nDx > nSn Then
                nWidth = nDx
                lLeft = lCtrlLeft + lCtrlWidth
            Else
                nWidth = nSn
                lLeft = lCtrlLeft - nWidth
            End If

            Me.Left = lLeft
            Me.Width = nWidth
            Me.Top = nTop - Me.Height
            ' The popup grows upward from nTop but never rises above 20.
            If Me.Top < 20 Then Me.Top = 20

            ' With no matching rows the popup is hidden and nothing else is set up.
            If grvData.RowCount = 0 Then
                Me.Hide()
                Exit Sub
            End If

            grvData.FocusedRowHandle = 0
            ' Codes are right-aligned when the first row's code is numeric.
            If IsNumeric(grvData.GetRowCellValue(0, tb_cod)) Then
                tb_cod.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            Else
                tb_cod.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
            End If

            Me.TopMost = True
            Me.Text = ""
            Me.ControlBox = False
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            pnResize.BackColor = Color.Transparent
            Me.Show()

            ' The current mouse position is saved and the cursor is moved 5 pixels inside the
            ' popup's corner. VisibleChanged uses both points.
            nMouseX = System.Windows.Forms.Control.MousePosition.X
            nMouseY = System.Windows.Forms.Control.MousePosition.Y
            Dim nPosX As Integer = Me.Left + 5
            Dim nPosY As Integer = Me.Top + 5

            Dim oPoint As New Point(nPosX, nPosY)
            System.Windows.Forms.Cursor.Position = oPoint


        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' A release is a pick only if the cursor moved at most 20 pixels vertically since MouseDown;
    ''' larger moves were drag-scrolls. The popup hides in both pick and no-row cases.
    ''' </summary>
    Private Sub grData_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grData.MouseUp

        Dim nNewY As Integer = 0
        Dim strSend As String = ""

        nNewY = System.Windows.Forms.Cursor.Position.Y

        If nNewY > nIpadY Then
            If nNewY - nIpadY > 20 Then Exit Sub
        Else
            If nIpadY - nNewY > 20 Then Exit Sub
        End If

        Me.Hide()
        If grvData.FocusedRowHandle < 0 Then Exit Sub

        ' bSelezionato is True only while the value is being delivered.
        bSelezionato = True

        strSend = GetCurrentValue()
        oParent.Focus()
        ' Delivery depends on the parent's type name: a text box gets its Text set, a grid gets
        ' its focused cell set, and anything else gets the keys sent. Enter is sent in every case.
        If oParent.GetType.ToString.IndexOf("NTSTextBox") > -1 Then
            oParent.Text = strSend
        ElseIf oParent.GetType.ToString.IndexOf("NTSGrid") > -1 Then
            CType(CType(oParent, NTSGrid).Views(0), NTSGridView).SetFocusedValue(strSend)
        Else
            NTSSendKeys.Send(0, "^A")
            NTSSendKeys.SendWait(0, strSend)
        End If
        NTSSendKeys.SendWait(0, "{ENTER}")
        bSelezionato = False

    End Sub


    Private Sub grData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grData.MouseDown

        ' The press's screen Y is the reference for both drag scrolling and tap detection.
        nIpadY = System.Windows.Forms.Cursor.Position.Y

    End Sub

    Friend Sub grData_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grData.MouseMove

        Dim c As Integer
        Dim oScrollBar As DevExpress.XtraGrid.Scrolling.VCrkScrollBar = Nothing
        ' Scrolling only happens while the left button is held. The vertical scrollbar is found
        ' among the grid's child controls by type name.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            c = 0
            oScrollBar = Nothing
            For c = 0 To grData.Controls.Count - 1
                If grData.Controls(c).GetType.ToString.IndexOf("VCrkScrollBar") > -1 Then
                    oScrollBar = CType(grData.Controls(c), DevExpress.XtraGrid.Scrolling.VCrkScrollBar)
                End If
            Next

            Dim nNewX As Integer = 0
            Dim nNewY As Integer = 0
            nNewX = System.Windows.Forms.Cursor.Position.X
            nNewY = System.Windows.Forms.Cursor.Position.Y

            ' nIpadY is not updated during the drag, so each move scrolls by a quarter of the
            ' total distance from the press, once it exceeds 5 pixels. Dragging up from 300 to 260
            ' adds 10 to Value, clamped to Maximum; dragging down subtracts, clamped at 0.
            If nIpadY <> nNewY And Not oScrollBar Is Nothing Then
                If nIpadY > nNewY Then
                    If nIpadY - nNewY > 5 Then
                        If oScrollBar.Value < oScrollBar.Maximum Then
                            If oScrollBar.Maximum < oScrollBar.Value + ((nIpadY - nNewY) / 4) Then
                                oScrollBar.Value = oScrollBar.Maximum
                            Else
                                oScrollBar.Value = oScrollBar.Value + ((nIpadY - nNewY) / 4)
                            End If
                        End If
                    Else
                    End If
                Else
                    If nNewY - nIpadY > 5 Then
                        If oScrollBar.Value > 0 Then
                            If oScrollBar.Value - ((nNewY - nIpadY) / 4) < 0 Then
                                oScrollBar.Value = 0
                            Else
                                oScrollBar.Value = oScrollBar.Value - ((nNewY - nIpadY) / 4)
                            End If
                        End If
                    Else
                    End If
                End If
            Else
            End If
        Else

        End If

    End Sub

    ''' <summary>
    ''' Overridable so a derived form can size columns differently. Visualizza calls it only for
    ''' non-menu tables.
    ''' </summary>
    Public Overridable Sub AggiustaLarghezzaColonne()

        grvData.BestFitColumns()
        ' tocca aggiustare la colonna dei codici che se non e presente filtro la setta false
        tb_cod.BestFit()

    End Sub

    ''' <summary>
    ''' A row must be focused, since the cell value is converted with ToString.
    ''' </summary>
    Public Function GetCurrentValue() As String

        Dim strGet As String = ""


        ' strTableName is checked here, not the table name in dsData, so the caller must keep the
        ' two consistent.
        If strTableName = "MENUPOP" Then
            strGet = grvData.GetRowCellValue(grvData.FocusedRowHandle, "tb_desc").ToString
            ' The text after the first "|" is kept, without parentheses: "Open|(F5)" gives "F5".
            ' With no "|", IndexOf is -1, so the whole string is kept.
            strGet = strGet.Substring(strGet.IndexOf("|") + 1).Replace("(", "").Replace(")", "")
        Else
            strGet = grvData.GetRowCellValue(grvData.FocusedRowHandle, "tb_cod").ToString
            ' For LEADS, everything from the first "." is cut off, so "123.0" gives "123".
            If CType(CType(grvData.DataSource, BindingSource).DataSource, DataTable).TableName.ToUpper = "LEADS" Then
                If strGet.IndexOf(".") > -1 Then
                    strGet = strGet.Substring(0, strGet.IndexOf("."))
                End If
            End If
        End If

        Return strGet

    End Function

    Private Sub FRM__AUTO_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        Dim nMX As Integer
        Dim nMY As Integer

        ' If the cursor is still exactly where Visualizza placed it, it goes back to where the
        ' mouse was before the popup opened.
        If Me.Visible = False Then

            nMX = System.Windows.Forms.Control.MousePosition.X
            nMY = System.Windows.Forms.Control.MousePosition.Y
            If nMX = Me.Left + 5 And nMY = Me.Top + 5 Then
                Dim oPoint As New Point(nMouseX, nMouseY)
                System.Windows.Forms.Cursor.Position = oPoint
            End If
        End If

    End Sub


End Class
