' Hosts a vertical strip of small labels attached to a grid view, turning each click into a
' command on that grid. The constructor hooks hover and click handlers onto every child label and
' collapses the strip so only lbVs and lbPage remain. VisNascondi expands or collapses it; on
' expand it calls CaricaListaLayout(True), which loads the icons once from the owning form's image
' folder and shows up to nine layout labels built from that form's dttGctl rows. Clicking a layout
' label finds its row again by Tag and hands it to GrupBoxApplica. Nothing acts until grvParent is
' assigned.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports BaseEntry

Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.Data

Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.Win32

Imports DevExpress.Utils.Win

Partial Public Class NTSGrMenuVert

    ''' <summary>
    ''' Every click and every layout load returns at once while this is Nothing.
    ''' </summary>
    Public grvParent As NTSGridView = Nothing
    ''' <summary>
    ''' Updated only at the end of VisNascondi, holding the state last requested there.
    ''' </summary>
    Public bVisibile As Boolean = True
    Sub New()
        InitializeComponent()
        Me.TabStop = False
        ' Only controls that exist after InitializeComponent get the handlers; controls added
        ' later get no hover or click behaviour.
        For Each oCntrl As Control In Me.Controls
            AddHandler oCntrl.MouseEnter, AddressOf Me_MouseEnter
            AddHandler oCntrl.MouseLeave, AddressOf Me_MouseLeave
            AddHandler oCntrl.Click, AddressOf Me_Click
        Next
        ' Starts collapsed: every control except lbVs and lbPage is hidden, and any exception here
        ' is ignored.
        Try
            For Each oCntrl As Control In Me.Controls
                If oCntrl.Name <> "lbVs" And oCntrl.Name <> "lbPage" Then
                    oCntrl.Visible = False
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Me_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender is typed Object, so BackColor is set through late binding, which needs Option
        ' Strict Off.
        sender.BackColor = Color.White
    End Sub

    Private Sub Me_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Restores the strip's own background, undoing the white hover colour.
        sender.BackColor = Me.BackColor
    End Sub

    Private Sub Me_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clicks do nothing until the strip is bound to a grid.
        If grvParent Is Nothing Then Exit Sub

        Dim oArr() As DataRow
        ' Assumes the sender is a Label, because every child control shares this handler; the
        ' control name picks the command.
        Select Case CType(sender, Label).Name
            Case "lbVs"
                ' lbMn's visibility serves as the expanded flag, so lbVs always flips the current
                ' state.
                VisNascondi(Not lbMn.Visible)
            Case "lbMn"
                grvParent.VisFormMenu()
            Case "lbVc"
                ' Sends the keystroke Ctrl+Alt+\ to the strip's own window handle, using SendKeys
                ' notation where ^ is Ctrl and % is Alt.
                NTSSendKeys.SendWait(Me.Handle, "^%\")
            Case "lbEs"
                grvParent.NTSEsplodiCella()
            Case "lbTr"
                grvParent.VisualizzaFind(True)
            Case "lbSf"
                ' lbSf passes False and lbSft passes True to the same grid method.
                grvParent.AbilidaDisabilitaSortFilter(False)
            Case "lbSft"
                grvParent.AbilidaDisabilitaSortFilter(True)
            Case "lbBc"
                grvParent.FreezColumn()
            Case "lbEx"
                ' Each export label passes its own fixed code (3, 4 or 12) to NTSExport.
                grvParent.NTSExport(3)
            Case "lbEh"
                grvParent.NTSExport(4)
            Case "lbEc"
                grvParent.NTSExport(12)
            Case "lbSv"
                ' The user option GridDisableExport defaults to "0", which converts to False, so
                ' printing goes ahead when the option is unset or oMenu is Nothing.
                If Not grvParent.oMenu Is Nothing AndAlso CType(grvParent.oMenu.GetSettingBus("OPZIONIUT", ".", ".", "GridDisableExport", "0", " ", "0"), Boolean) Then
                    grvParent.oApp.MsgBoxInfo(grvParent.oApp.Tr(Me, 129484608069560547, "Stampa annullata: l'utente non è abilitato per l'export dati"))
                    Exit Sub
                End If
                grvParent.NTSPrintPreview()
            Case "lbSc"
                ' Same export-permission check as the preview button, applied before direct
                ' printing.
                If Not grvParent.oMenu Is Nothing AndAlso CType(grvParent.oMenu.GetSettingBus("OPZIONIUT", ".", ".", "GridDisableExport", "0", " ", "0"), Boolean) Then
                    grvParent.oApp.MsgBoxInfo(grvParent.oApp.Tr(Me, 129484608049248047, "Stampa annullata: l'utente non è abilitato per l'export dati"))
                    Exit Sub
                End If
                grvParent.NTSPrint()
            ' The label's Tag holds the ui_nomprop value stored by CaricaListaLayout; the first
            ' matching row for this grid is applied, and any failure, such as a host form that is
            ' not FRM__CHIL, is silently ignored.
            Case "lbL1", "lbL2", "lbL3", "lbL4", "lbL5", "lbL6", "lbL7", "lbL8", "lbL9"
                Try
                    oArr = CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).dttGctl.Select("ui_ctrlname = '" & grvParent.Name & "' AND ui_nomprop = '" & CType(sender, NTSLabel).Tag & "'")
                    If oArr.Length > 0 Then grvParent.GrupBoxApplica(oArr(0))
                Catch ex As Exception

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Passes bVis = False, so layout labels are refreshed only if the strip is already expanded.
    ''' </summary>
    Public Overridable Sub CaricaListaLayout()
        CaricaListaLayout(False)
    End Sub
    Public Overridable Sub CaricaListaLayout(ByVal bVis As Boolean)
        ' Hides all nine first, so labels left over from an earlier load vanish when fewer rows
        ' now exist.
        lbL1.Visible = False
        lbL2.Visible = False
        lbL3.Visible = False
        lbL4.Visible = False
        lbL5.Visible = False
        lbL6.Visible = False
        lbL7.Visible = False
        lbL8.Visible = False
        lbL9.Visible = False
        If grvParent Is Nothing Then Exit Sub
        ' lbMn.Image marks that icons were loaded. If lbVs's file fails, lbMn stays empty and
        ' loading retries next call; if a later file fails, lbMn already has an image, no retry
        ' happens, and the remaining labels keep their text.
        If lbMn.Image Is Nothing Then
            Try
                lbVs.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grvs.gif")
                lbVs.Text = ""
                lbMn.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grmn.gif")
                lbMn.Text = ""
                lbVc.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grvc.gif")
                lbVc.Text = ""
                lbTr.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grtr.gif")
                lbTr.Text = ""
                lbEs.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\gres.gif")
                lbEs.Text = ""
                lbSf.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grsf.gif")
                lbSf.Text = ""
                lbSft.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grsft.gif")
                lbSft.Text = ""
                lbBc.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grbc.gif")
                lbBc.Text = ""
                lbEx.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grex.gif")
                lbEx.Text = ""
                lbEh.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\greh.gif")
                lbEh.Text = ""
                lbEc.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grec.gif")
                lbEc.Text = ""
                lbSv.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grsv.gif")
                lbSv.Text = ""
                lbSc.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grsc.gif")
                lbSc.Text = ""

                lbL1.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl1.gif")
                lbL1.Text = ""
                lbL2.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl2.gif")
                lbL2.Text = ""
                lbL3.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl3.gif")
                lbL3.Text = ""
                lbL4.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl4.gif")
                lbL4.Text = ""
                lbL5.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl5.gif")
                lbL5.Text = ""
                lbL6.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl6.gif")
                lbL6.Text = ""
                lbL7.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl7.gif")
                lbL7.Text = ""
                lbL8.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl8.gif")
                lbL8.Text = ""
                lbL9.Image = Image.FromFile(CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).oApp.ChildImageDir & "\grl9.gif")
                lbL9.Text = ""
            Catch ex As Exception
            End Try
        End If


        ' When collapsed and not forced, only the icon step runs.
        If Not lbMn.Visible And Not bVis Then
            Exit Sub
        End If
        ' A table without columns has no layout data, and filtering on ui_ctrlname would fail.
        If CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).dttGctl.Columns.Count = 0 Then
            Exit Sub
        End If

        Dim oArr() As DataRow
        Dim nInd As Integer = 0
        ' Rows are sorted as strings by ui_nomprop, so GROUPBOX10 would come before GROUPBOX2.
        oArr = CType(CType(grvParent.GridControl, Control).FindForm, FRM__CHIL).dttGctl.Select("ui_ctrlname = '" & grvParent.Name & "' AND ui_nomprop like 'GROUPBOX*'", "ui_nomprop")
        For nInd = 0 To oArr.Length - 1
            ' Row index 0 maps to lbL1, 1 to lbL2, and so on.
            Me.Controls("lbL" & (nInd + 1).ToString).Visible = True
            Me.Controls("lbL" & (nInd + 1).ToString).Tag = oArr(nInd)("ui_nomprop").ToString
            ' The tooltip is the text before the first '|' in ui_valprop, e.g. "Sales|x|y" gives
            ' "Sales"; with no '|' the whole value is used.
            CType(Me.Controls("lbL" & (nInd + 1).ToString), NTSLabel).Tooltip = oArr(nInd)("ui_valprop").ToString.Split("|"c)(0)
            ' Stops after the ninth row (nInd = 8), so extra rows get no label.
            If nInd = 8 Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' bVis = True expands the strip and reloads the layout labels; False collapses it to lbVs and
    ''' lbPage.
    ''' </summary>
    Public Overridable Sub VisNascondi(ByVal bVis As Boolean)
        If bVis = False Then
            For Each oCntrl As Control In Me.Controls
                If oCntrl.Name <> "lbVs" And oCntrl.Name <> "lbPage" Then
                    oCntrl.Visible = False
                End If
            Next
        Else
            For Each oCntrl As Control In Me.Controls
                ' Labels lbL1..lbL9 are shown here too; CaricaListaLayout(True) then hides them
                ' and shows again only those that have a row.
                If oCntrl.Name <> "lbVs" And oCntrl.Name <> "lbPage" _
                    And oCntrl.Name <> "lb1" And oCntrl.Name <> "lb2" And oCntrl.Name <> "lb3" And oCntrl.Name <> "lb4" And oCntrl.Name <> "lb5" And oCntrl.Name <> "lb6" And oCntrl.Name <> "lb7" And oCntrl.Name <> "lb8" And oCntrl.Name <> "lb9" Then
                    oCntrl.Visible = True
                End If
            Next
            ' Forces a reload even though lbMn was hidden before this call.
            CaricaListaLayout(True)

        End If
        ' Set last, after the visibility changes and the layout reload.
        bVisibile = bVis
    End Sub

End Class
