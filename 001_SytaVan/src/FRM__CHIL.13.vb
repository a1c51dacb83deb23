' Applies saved grid-layout rows from dttGctl to this form's grid views. Rows are filtered by
' ui_nomprop, by ui_tipodoc equal to GctlTipoDoc, and by operator or role. The same layout can
' then be sent to a client as text messages. One loop applies widths, row heights, menu visibility
' and sort order. A While loop then runs two passes: enable/visible rules first, then column
' z-order, which is applied twice. Grids touched in those passes are gathered in grvLocal so their
' column width-changed flags can be cleared. GctlSetConfigGrid runs after all local changes and
' before the client messages.
Option Strict Off
Option Explicit On
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports SytaVan.CLN__STD

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region "GRIDCONTROL CONFIG E SET TIPO DOCUMENTO collegati tramite colonna CWI_ della griglia"

#Region "GRIDCONTROL COLWIDTH"

    ''' <summary>
    ''' Rows are matched only on the current document type (GctlTipoDoc) and on the user name or
    ''' group. An error on a single row is caught and ignored so the other rows still apply. Any
    ''' other error shows the active grid again and is rethrown as an NTSException.
    ''' </summary>
    Friend Sub GctlSetConfigGrid_P()
        Dim arrGCtl As DataRow() = Nothing
        Dim dttGridControl As New DataTable
        Dim dttGridCtrlZOrd As New DataTable
        Dim nRighe As Integer
        Dim nRiga As Integer = 0
        Dim nIdx As Integer = 0
        Dim nIdxGrid As Integer = 0
        Dim GctlGridColName As String = ""

        Dim oCtrl As Object = Nothing
        Dim gvwActive As NTSGridView = Nothing
        Dim CtrlNamePrec As String = ""
        Dim nPass As Integer = 0
        Dim nZOrder As Integer = 0
        Dim bColSet As Boolean = False

        Try

            ' With an empty settings table nothing is applied, and GctlSetConfigGrid is not called
            ' either.
            If dttGctl.Rows.Count = 0 Then Exit Sub

            ' This first query reads the user's own rows only, with no fallback to the group.
            ' Sorting by ui_ctrlname keeps all rows of one grid together, which lets the lookup
            ' below be reused.
            arrGCtl = dttGctl.Select("(ui_nomprop like 'F2WIDTH' OR ui_nomprop like 'F2HEIGHT' OR ui_nomprop like 'F2VISMEN' OR ui_nomprop like 'F2SORT') AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome), "ui_ctrlname, ui_gridcol, ui_comboitem, ui_valprop")

            ' oCtrl keeps the last view found, so NTSFindControlByName runs only when the control
            ' name changes from one row to the next.
            For nRiga = 0 To arrGCtl.Length - 1
                If IsNothing(oCtrl) Then
                    oCtrl = NTSFindControlByName(Me, arrGCtl(nRiga)("ui_ctrlname").ToString)
                Else
                    If CType(oCtrl, NTSGridView).Name <> arrGCtl(nRiga)("ui_ctrlname").ToString Then
                        oCtrl = NTSFindControlByName(Me, arrGCtl(nRiga)("ui_ctrlname").ToString)
                    End If
                End If
                ' A name that matches no control sets oCtrl to Nothing, so the row is skipped and
                ' the next row searches again.
                If IsNothing(oCtrl) Then Continue For
                Try
                    Select Case arrGCtl(nRiga)("ui_nomprop").ToString
                        Case "F2WIDTH"
                            CType(CType(oCtrl, NTSGridView).Columns(arrGCtl(nRiga)("ui_gridcol").ToString), NTSGridColumn).Width = CInt(arrGCtl(nRiga)("ui_valprop"))
                        Case "F2HEIGHT"
                            ' A saved height below the view's MinRowHeight is ignored completely,
                            ' including the touch-screen adjustment.
                            If CInt(arrGCtl(nRiga)("ui_valprop")) >= CType(oCtrl, NTSGridView).MinRowHeight Then
                                CType(oCtrl, NTSGridView).RowHeight = CInt(arrGCtl(nRiga)("ui_valprop"))
                                ' Example: a saved 30 without bBigChar becomes 14. On a touch
                                ' screen the lines below then raise it to 30 again.
                                If CType(oCtrl, NTSGridView).RowHeight = 30 And oApp.bBigChar = False Then CType(oCtrl, NTSGridView).RowHeight = 14
                                'PatchTOUCH
                                If oApp.bTouchScreen Then
                                    'PatchOPENG2
                                    If IsBis() Then
                                        ' In IsBis mode a touch screen keeps any height of 30 or
                                        ' more, so a saved 40 stays 40.
                                        If CType(oCtrl, NTSGridView).RowHeight < 30 Then CType(oCtrl, NTSGridView).RowHeight = 30
                                    Else
                                        ' Outside IsBis mode a touch screen always gets 30,
                                        ' whatever height was saved.
                                        CType(oCtrl, NTSGridView).RowHeight = 30
                                    End If
                                End If
                            End If

                        Case "F2VISMEN"
                            ' Only the value "-1" passes True to VisNascondi; any other value
                            ' passes False.
                            If arrGCtl(nRiga)("ui_valprop") = "-1" Then
                                CType(CType(oCtrl, NTSGridView).GridControl, NTSGrid).xxMenu.VisNascondi(True)
                            Else
                                CType(CType(oCtrl, NTSGridView).GridControl, NTSGrid).xxMenu.VisNascondi(False)
                            End If

                        Case "F2SORT"
                            ' In IsBis mode the sort is not applied to the column. On a WIN system
                            ' it is appended to IS_ColumnSort as "column-0-value:". For example,
                            ' column COD with value 2 adds "COD-0-2:".
                            If IsBis() Then
                                If oApp.SO_TYPE.StartsWith("WIN") Then
                                    CType(oCtrl, NTSGridView).IS_ColumnSort &= arrGCtl(nRiga)("ui_gridcol").ToString & "-0-" & CLN__STD.NTSCInt(arrGCtl(nRiga)("ui_valprop")).ToString & ":"
                                End If
                            ElseIf CType(oCtrl, NTSGridView).NTSAllowInsert = False Then
                                ' Values 0, 1 and 2 map to no sort, ascending and descending. Any
                                ' other value leaves SortOrder unchanged, but MoveFirst still
                                ' runs.
                                Select Case CLN__STD.NTSCInt(arrGCtl(nRiga)("ui_valprop"))
                                    Case 0 'SORT FALSO
                                        CType(CType(oCtrl, NTSGridView).Columns(arrGCtl(nRiga)("ui_gridcol").ToString), NTSGridColumn).SortOrder = DevExpress.Data.ColumnSortOrder.None
                                    Case 1 'SORT CRESC
                                        CType(CType(oCtrl, NTSGridView).Columns(arrGCtl(nRiga)("ui_gridcol").ToString), NTSGridColumn).SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
                                    Case 2 'SORT DECR
                                        CType(CType(oCtrl, NTSGridView).Columns(arrGCtl(nRiga)("ui_gridcol").ToString), NTSGridColumn).SortOrder = DevExpress.Data.ColumnSortOrder.Descending
                                End Select
                                CType(oCtrl, NTSGridView).MoveFirst()
                            End If
                    End Select
                Catch ex1 As Exception
                End Try
            Next nRiga

            ' Pass 0 handles every other F2 property, such as F2ENABLE and F2VISIBLE. Pass 1
            ' handles F2ZORDER. Pass 2 only marks the repeat run of the z-order rows.
            nPass = 0
            While True
                If nPass = 0 Then
                    ' Sorting includes ui_comboitem and ui_nomprop, so rows with the same key
                    ' become adjacent and the duplicate check further down can compare each row
                    ' with the one before it.
                    arrGCtl = dttGctl.Select("ui_nomprop like 'F2%' AND ui_nomprop <> 'F2WIDTH' AND ui_nomprop <> 'F2ZORDER' AND ui_nomprop <> 'F2HEIGHT'  AND ui_nomprop <> 'F2VISMEN' AND ui_nomprop <> 'F2SORT' AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome), "ui_ctrlname, ui_gridcol, ui_comboitem, ui_nomprop, ui_valprop")
                    ' Group rows are used only when the user has no rows of these properties at
                    ' all. They are not merged with the user's rows.
                    If arrGCtl.Length = 0 Then arrGCtl = dttGctl.Select("ui_nomprop like 'F2%' AND ui_nomprop <> 'F2WIDTH' AND ui_nomprop <> 'F2ZORDER' AND ui_nomprop <> 'F2HEIGHT'  AND ui_nomprop <> 'F2VISMEN' AND ui_nomprop <> 'F2SORT' AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_ruolo = '" & oApp.User.Gruppo & "'", "ui_ctrlname, ui_gridcol, ui_comboitem, ui_nomprop, ui_valprop")
                Else
                    '-------------------------------------------------------------------------
                    'ZOrder delle colonne
                    '-------------------------------------------------------------------------
                    CtrlNamePrec = ""
                    ' Z-order rows are also read for the user first, falling back to the group
                    ' only when the user has none.
                    arrGCtl = dttGctl.Select("ui_nomprop like 'F2ZORDER' AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome), "ui_ctrlname, ui_gridcol, ui_comboitem, ui_valprop")
                    If arrGCtl.Length = 0 Then arrGCtl = dttGctl.Select("ui_nomprop like 'F2ZORDER' AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_ruolo = '" & oApp.User.Gruppo & "'", "ui_ctrlname, ui_gridcol, ui_comboitem, ui_valprop")
                    If arrGCtl.Length > 0 Then
                        'Memorizzo nel datatable TEMP le grid aventi almeno 1 colonna le cui proprieta si devono incapsulare
                        dttGridControl.Columns.Add("grid", GetType(System.String))
                        ' dttGridControl records whether each ordered column was visible before
                        ' any reordering. The F2ZORDER case uses it to decide which columns get a
                        ' consecutive VisibleIndex.
                        dttGridControl.Columns.Add("ctrl", GetType(System.String))
                        dttGridControl.Columns.Add("visible", GetType(System.Int32))
                        For nRiga = 0 To arrGCtl.Length - 1
                            If arrGCtl(nRiga)("ui_ctrlname").ToString <> CtrlNamePrec Then
                                oCtrl = NTSFindControlByName(Me, arrGCtl(nRiga)("ui_ctrlname").ToString)
                                gvwActive = CType(oCtrl, NTSGridView)
                                CtrlNamePrec = arrGCtl(nRiga)("ui_ctrlname").ToString
                                ' CtrlNamePrec is updated before the Nothing check, so later rows
                                ' of a missing view do not search again. Their Rows.Add fails and
                                ' is caught.
                                If IsNothing(gvwActive) Then Continue For
                            End If
                            Try
                                ' Visibility is captured here, before any AbsoluteIndex or
                                ' VisibleIndex change is made below.
                                dttGridControl.Rows.Add(gvwActive.Name.ToString, arrGCtl(nRiga)("ui_gridcol").ToString, gvwActive.Columns(arrGCtl(nRiga)("ui_gridcol").ToString).Visible)
                            Catch ex1 As Exception
                            End Try
                        Next nRiga

                        ' The copy stores ui_valprop as Int32 so the sort is numeric. As text,
                        ' "10" would sort before "2"; as integers, 2 comes before 10. ui_ctrltype
                        ' is copied because the duplicate check reads it.
                        dttGridCtrlZOrd.Columns.Add("ui_ctrltype", GetType(System.String))
                        dttGridCtrlZOrd.Columns.Add("ui_ctrlname", GetType(System.String))
                        dttGridCtrlZOrd.Columns.Add("ui_gridcol", GetType(System.String))
                        dttGridCtrlZOrd.Columns.Add("ui_comboitem", GetType(System.String))
                        dttGridCtrlZOrd.Columns.Add("ui_nomprop", GetType(System.String))
                        dttGridCtrlZOrd.Columns.Add("ui_valprop", GetType(System.Int32))
                        For nRiga = 0 To arrGCtl.Length - 1
                            Dim drGCtl As DataRow = arrGCtl(nRiga)
                            dttGridCtrlZOrd.Rows.Add(drGCtl("ui_ctrltype").ToString, drGCtl("ui_ctrlname").ToString, drGCtl("ui_gridcol").ToString, drGCtl("ui_comboitem").ToString, drGCtl("ui_nomprop").ToString, CLN__STD.NTSCInt(drGCtl("ui_valprop")))
                            drGCtl = Nothing
                        Next nRiga
                        ' The result is ordered by grid name, then by saved position, so each
                        ' grid's columns are visited from position 0 upward.
                        arrGCtl = dttGridCtrlZOrd.Select("", "ui_ctrlname, ui_valprop ASC")
                    End If
                End If

                ' The pass-0 rules run even with no rows, so the pass counter still advances to
                ' the z-order pass. In pass 1 an empty result ends the loop.
                If arrGCtl.Length > 0 OrElse nPass = 0 Then
                    Do While True
                        For nRiga = 0 To arrGCtl.Length - 1
                            ' Rows removed from their table in the meantime are skipped.
                            If arrGCtl(nRiga).RowState = DataRowState.Detached Then Continue For
                            If nRiga > 0 Then
                                ' A row identical to the previous one in property, type, control,
                                ' column and combo item is skipped. Only the first of the adjacent
                                ' duplicates takes effect.
                                If arrGCtl(nRiga)("ui_nomprop").ToString = arrGCtl(nRiga - 1)("ui_nomprop").ToString And _
                                    arrGCtl(nRiga)("ui_ctrltype").ToString = arrGCtl(nRiga - 1)("ui_ctrltype").ToString And _
                                    arrGCtl(nRiga)("ui_ctrlname").ToString = arrGCtl(nRiga - 1)("ui_ctrlname").ToString And _
                                    arrGCtl(nRiga)("ui_gridcol").ToString = arrGCtl(nRiga - 1)("ui_gridcol").ToString And _
                                    arrGCtl(nRiga)("ui_comboitem").ToString = arrGCtl(nRiga - 1)("ui_comboitem").ToString Then
                                    Continue For
                                End If
                            End If
                            ' On every change of grid the position counter nZOrder restarts at 0.
                            ' The view is added to grvLocal once, and LeftCoord is reset.
                            If oCtrl Is Nothing Or arrGCtl(nRiga)("ui_ctrlname").ToString <> CtrlNamePrec Then
                                nZOrder = 0
                                oCtrl = NTSFindControlByName(Me, arrGCtl(nRiga)("ui_ctrlname").ToString)
                                gvwActive = CType(oCtrl, NTSGridView)
                                If IsNothing(gvwActive) Then Continue For
                                bColSet = False
                                If grvLocal.Count <> 0 Then
                                    For nIdxGrid = 0 To grvLocal.Count - 1
                                        If CType(grvLocal(nIdxGrid), NTSGridView).Name = gvwActive.Name Then
                                            bColSet = True
                                            Exit For
                                        End If
                                    Next nIdxGrid
                                End If
                                If Not bColSet Then grvLocal.Add(oCtrl)
                                gvwActive.LeftCoord = 0
                                CtrlNamePrec = arrGCtl(nRiga)("ui_ctrlname").ToString
                            End If

                            ' Each Select Case below only targets NTSGridColumn members of this
                            ' column. An unknown column name throws, and the error is caught for
                            ' this row alone.
                            GctlGridColName = arrGCtl(nRiga)("ui_gridcol").ToString
                            Try
                                Select Case arrGCtl(nRiga)("ui_nomprop").ToString
                                    Case "F2ENABLE"
                                        ' Any value other than "-1" disables the column, whatever
                                        ' its Tag contains.
                                        If arrGCtl(nRiga)("ui_valprop") <> "-1" Then
                                            CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Enabled = False
                                        Else
                                            ' A column without a Tag is enabled. If it has no
                                            ' visible position, it is also shown and placed at the
                                            ' last index.
                                            If gvwActive.Columns(GctlGridColName).Tag Is Nothing Then
                                                CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Enabled = True
                                                If CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).VisibleIndex < 0 Then
                                                    CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Visible = True
                                                    CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).VisibleIndex = gvwActive.Columns.Count - 1
                                                End If
                                            Else
                                                ' A Tag containing "E" keeps the column disabled
                                                ' even when the saved value is "-1".
                                                If NTSCStr(gvwActive.Columns(GctlGridColName).Tag).IndexOf("E") = -1 Then
                                                    CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Enabled = True
                                                End If
                                            End If
                                        End If

                                    Case "F2VISIBLE"
                                        ' Hiding also clears the column's sort order, so a hidden
                                        ' column does not keep sorting the grid.
                                        If arrGCtl(nRiga)("ui_valprop") <> "-1" Then
                                            If CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Visible = True Then
                                                CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Visible = False
                                                CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).SortOrder = DevExpress.Data.ColumnSortOrder.None
                                            End If
                                        Else
                                            ' A column is shown only if it has no Tag, or if its
                                            ' Tag lacks "V".
                                            If gvwActive.Columns(GctlGridColName).Tag Is Nothing Then
                                                If CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Visible = False Then
                                                    CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Visible = True
                                                End If
                                            Else
                                                If NTSCStr(gvwActive.Columns(GctlGridColName).Tag).IndexOf("V") = -1 Then
                                                    If CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Visible = False Then
                                                        CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).Visible = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                    Case "F2ZORDER"
                                        ' AbsoluteIndex takes the saved position directly.
                                        ' VisibleIndex instead counts only the columns that were
                                        ' visible. Example: A at 0 visible, B at 1 hidden, C at 2
                                        ' visible gives A index 0 and C index 1.
                                        CType(gvwActive.Columns(GctlGridColName), NTSGridColumn).AbsoluteIndex = CInt(arrGCtl(nRiga)("ui_valprop"))

                                        'Setto ZIndex della colonna x le colonne visibili partendo da 0...
                                        If CBool(dttGridControl.Select("grid = '" & gvwActive.Name & "' AND ctrl = '" & GctlGridColName & "'")(0)("visible")) Then
                                            ' The Select assumes the column was recorded in
                                            ' dttGridControl. A missing entry throws, and the row
                                            ' is skipped by the Catch.
                                            If gvwActive.Columns(GctlGridColName).VisibleIndex <> nZOrder Then
                                                gvwActive.Columns(GctlGridColName).VisibleIndex = nZOrder
                                            End If
                                            nZOrder += 1
                                        End If
                                End Select

                            Catch ex1 As Exception
                            End Try
                        Next nRiga
                        ' After pass 0, Continue While returns to the top to load the z-order
                        ' rows.
                        If nPass = 0 Then
                            nPass = 1
                            Continue While
                        ElseIf nPass = 1 Then
                            ' Clearing CtrlNamePrec makes the repeat run look up each grid again
                            ' and restart nZOrder at 0. The same z-order rows are then applied a
                            ' second time.
                            nPass = 2
                            CtrlNamePrec = ""
                        Else
                            ' After the second z-order run the inner loop ends.
                            Exit Do
                        End If
                    Loop
                    ' Only the grid of the last view handled is refreshed.
                    If Not IsNothing(gvwActive) Then
                        CType(gvwActive.GridControl, Control).Refresh()
                    End If
                    dttGridControl.Clear()
                    ' Every grid collected in grvLocal has its columns' bSizeWidthChanged reset to
                    ' False, so widths set here are not treated as user changes. This is reached
                    ' only when z-order rows existed.
                    For nRiga = 0 To grvLocal.Count - 1
                        For nIdx = 0 To CType(grvLocal.Item(nRiga), NTSGridView).Columns.Count - 1
                            CType(CType(grvLocal.Item(nRiga), NTSGridView).Columns(nIdx), NTSGridColumn).bSizeWidthChanged = False
                        Next nIdx
                    Next nRiga
                End If
                ' The While loop always ends here. Repeats happen only through the Continue While
                ' above.
                Exit While
            End While
            ' GctlSetConfigGrid is called only after all local changes above are done.
            GctlSetConfigGrid()
            ' Client messages are built only in IsBis mode, when bLayoutSendToClient is set and
            ' bFirstGCTLSetRoules is not. Only the user's rows are sent, never group rows.
            If IsBis() And Not bFirstGCTLSetRoules And bLayoutSendToClient Then
                arrGCtl = dttGctl.Select("ui_nomprop like 'F2WIDTH' AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome), "ui_ctrlname, ui_gridcol")
                For nRiga = 0 To arrGCtl.Length - 1
                    ' The grid name is "gr" plus the view name from its fourth character on. For
                    ' example, a view named "grvAbc" gives "grAbc".
                    Dim ogrd As NTSGrid = NTSFindControlByName(Me, "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3))
                    If ogrd Is Nothing Then Continue For
                    If CType(ogrd.DefaultView, NTSGridView).Columns(arrGCtl(nRiga)("ui_gridcol").ToString) Is Nothing Then Continue For
                    Dim ctrlColName As String = Me.IS_GetCtrlNamePrefix(ogrd) & ogrd.Name & "." & arrGCtl(nRiga)("ui_gridcol").ToString
                    Dim dr() As DataRow = IS_dttSizeSend.Select("name = " & CLN__STD.CStrSQL(ctrlColName))
                    ' IS_dttSizeSend keeps the last width sent per column as "0;width". An
                    ' unchanged width, for example "0;120" again, produces no message.
                    If Not (dr.Length <> 0 AndAlso dr(0)("size").ToString = "0;" & arrGCtl(nRiga)("ui_valprop").ToString) Then
                        If dr.Length > 0 Then
                            ' An existing row for the column is deleted and replaced, so each
                            ' column keeps a single entry.
                            dr(0).Delete()
                        End If
                        IS_dttSizeSend.Rows.Add(ctrlColName, "0;" & arrGCtl(nRiga)("ui_valprop").ToString)
                        ' AcceptChanges commits the delete and the add before the next Select on
                        ' the table.
                        IS_dttSizeSend.AcceptChanges()
                        ' The message format is "prefix+grid|CWI_prefix+column|width".
                        Me.IS_ChildRespondSBAppend(Me, Me.IS_GetCtrlNamePrefix(ogrd) & "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3) & "|CWI_" & Me.IS_GetCtrlNamePrefix(ogrd) & arrGCtl(nRiga)("ui_gridcol").ToString & "|" & arrGCtl(nRiga)("ui_valprop").ToString)
                    End If
                Next nRiga

                arrGCtl = dttGctl.Select("ui_nomprop like 'F2HEIGHT' AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome), "ui_ctrlname")
                ' GrdPreced holds the last grid sent. Since rows are sorted by ui_ctrlname, only
                ' the first height row of each grid is sent as ROW_HEIGHT.
                Dim GrdPreced As String = ""
                For nRiga = 0 To arrGCtl.Length - 1
                    Dim ogrd As NTSGrid = NTSFindControlByName(Me, "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3))
                    If ogrd Is Nothing Then Continue For
                    If GrdPreced <> Me.IS_GetCtrlNamePrefix(ogrd) & "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3) Then
                        Me.IS_ChildRespondSBAppend(Me, Me.IS_GetCtrlNamePrefix(ogrd) & "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3) & "|ROW_HEIGHT|" & arrGCtl(nRiga)("ui_valprop").ToString)
                        GrdPreced = Me.IS_GetCtrlNamePrefix(ogrd) & "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3)
                    End If
                Next nRiga

                ' The saved positions are copied with ui_valprop converted to Int32, so the next
                ' sort is numeric. Each column name gets the "CZO_" prefix.
                arrGCtl = dttGctl.Select("ui_nomprop like 'F2ZORDER' AND ui_tipodoc = '" & GctlTipoDoc & "' AND ui_opnome = " & CLN__STD.CStrSQL(oApp.User.Nome), "ui_ctrlname, ui_valprop ASC")
                Dim dttGrdByOrder As New DataTable
                dttGrdByOrder.Columns.Add("ui_ctrlname", GetType(System.String))
                dttGrdByOrder.Columns.Add("ui_gridcol", GetType(System.String))
                dttGrdByOrder.Columns.Add("ui_valprop", GetType(System.Int32))
                For nRiga = 0 To arrGCtl.Length - 1
                    dttGrdByOrder.Rows.Add(arrGCtl(nRiga)("ui_ctrlname").ToString, "CZO_" & arrGCtl(nRiga)("ui_gridcol").ToString, CLN__STD.NTSCInt(arrGCtl(nRiga)("ui_valprop")))
                Next nRiga

                ' This sort is by position alone, across all grids. Messages go out in ascending
                ' position order, and different grids can interleave.
                arrGCtl = dttGrdByOrder.Select("", "ui_valprop ASC")
                For nRiga = 0 To arrGCtl.Length - 1
                    Dim ogrd As NTSGrid = NTSFindControlByName(Me, "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3))
                    ' The message format is "prefix+grid|prefix+CZO_column|position".
                    Me.IS_ChildRespondSBAppend(Me, Me.IS_GetCtrlNamePrefix(ogrd) & "gr" & arrGCtl(nRiga)("ui_ctrlname").ToString.Substring(3) & "|" & Me.IS_GetCtrlNamePrefix(ogrd) & arrGCtl(nRiga)("ui_gridcol").ToString & "|" & arrGCtl(nRiga)("ui_valprop").ToString)
                Next nRiga
            End If


        Catch ex As Exception
            ' The last active grid is made visible again before the error is rethrown.
            If Not gvwActive Is Nothing Then CType(gvwActive.GridControl, Control).Visible = True
            ' GestError's result is wrapped in an NTSException and thrown to the caller.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Sub

#End Region

#End Region

End Class
