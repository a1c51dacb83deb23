' Extends the DevExpress grid view with its own cell enter and leave events, filtering of combo
' lookup lists, a configuration and export entry point, row height scaled by an interface factor,
' a text dump of column state and hidden helper columns. ShowingEditor, ShownEditor and
' ValidatingEditor run in that order around each edit and hand control to subscribers or the
' parent FRM__CHIL form. ConfiguraGriglia and IS_GetColumns both rely on the owning form being a
' FRM__CHIL and on every column being an NTSGridColumn. The file also defines the delegate and
' arguments for row and column change notifications.
Imports SytaVan.CLN__STD
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPrinting
Imports System.Windows.Forms
Imports DevExpress.XtraGrid
Imports DevExpress.Utils
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Partial Public Class NTSGridView
    Inherits DevExpress.XtraGrid.Views.Grid.GridView
    Public Event NTSCellEnter As System.ComponentModel.CancelEventHandler
    Public Event NTSCellLeave As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventHandler
    Public Event NTSBeforeGridConfig As NTSEventHandler
    Public Event NTSAfterGridConfig As NTSEventHandler
    Protected Friend oMenu As CLE__MENU
    Protected Friend oApp As CLE__APP
    Public liListCmb As ListBox
    ''' <summary>
    ''' For "B" columns with a non-blank NTSComboValueOk, the editor's list is narrowed to the
    ''' allowed keys and positioned on the current value; any exception is passed to GestError with
    ''' the application's error settings.
    ''' </summary>
    Public Overridable Sub Me_ShownEditor(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ShownEditor
        Try
            If CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "B" AndAlso ((CType(sender, NTSGridView).ActiveEditor Is Nothing) = False) Then
                If CType(Me.FocusedColumn, NTSGridColumn).NTSComboValueOk.Trim <> "" Then
                    If Not CType(CType(Me.FocusedColumn, NTSGridColumn).ColumnEdit, NTSRepositoryItemComboBox).DataSource Is Nothing Then
                        Dim strFilter As String = ""
                        Dim oDtM As New DataTable
                        Dim dvM As New BindingSource
                        Dim arrStr() As String = Nothing
                        Dim keyColumn As DataColumn = Nothing
                        ' The combo's source table is copied, so deleting rows here leaves the
                        ' list used by other cells intact.
                        oDtM = CType(CType(CType(Me.FocusedColumn, NTSGridColumn).ColumnEdit, NTSRepositoryItemComboBox).DataSource, DataTable).Copy
                        If oDtM.Columns.Contains("cod") Then
                            keyColumn = oDtM.Columns("cod")
                        Else
                            keyColumn = oDtM.Columns(0)
                        End If

                        For Each rigaDati As DataRow In oDtM.Rows
                            ' Allowed keys are a §-separated list wrapped in § on both sides so
                            ' only whole keys match: with "A§B", key "A" finds "§A§" in "§A§B§"
                            ' and stays, while "C" is deleted.
                            If Not ("§" & CType(Me.FocusedColumn, NTSGridColumn).NTSComboValueOk & "§").Contains("§" & NTSCStr(rigaDati(keyColumn.ColumnName)) & "§") Then
                                rigaDati.Delete()
                            End If
                        Next
                        ' Committing the deletions removes the rejected rows from what the
                        ' BindingSource exposes.
                        oDtM.AcceptChanges()
                        dvM.DataSource = oDtM
                        ' Steps Current forward until its key equals the editor value, ignoring
                        ' case; if nothing matches, the last MoveNext leaves it on the final row.
                        For posizione As Integer = 0 To dvM.List.Count - 1
                            If NTSCStr(CType(dvM.Current, DataRowView).Row(keyColumn.ColumnName)).ToUpper <> NTSCStr(CType(sender, NTSGridView).ActiveEditor.EditValue).ToUpper Then
                                dvM.MoveNext()
                            Else
                                Exit For
                            End If
                        Next
                        CType(CType(sender, NTSGridView).ActiveEditor, DevExpress.XtraEditors.LookUpEdit).Properties.DataSource = dvM
                        ' With StyleVisComboList set to "-1", the filtered list is also shown in
                        ' liListCmb, unless it is already visible.
                        If CType(Me.GridControl.FindForm, FRM__CHIL).oApp.StyleVisComboList = "-1" Then
                            If liListCmb.Visible = True Then
                            Else
                                liListCmb.DataSource = dvM
                                liListCmb.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Dim StrRit As String
            StrRit = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    Public Sub Me_ShowingEditor(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ShowingEditor
        ' Stores the entry time as a UTC file time on the column before subscribers run.
        CType(Me.FocusedColumn, NTSGridColumn).lTimeEnter = DateTime.Now.ToFileTimeUtc
        ' Subscribers receive the cancel arguments and may stop the editor; the touch-screen
        ' keyboard call below runs whether or not they cancel.
        RaiseEvent NTSCellEnter(sender, e)
        ' Only "S", "N", "D" and "M" columns trigger the touch keyboard, and only when the form's
        ' oApp has bTouchScreen set.
        If CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "S" Or CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "N" Or CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "D" Or CType(Me.FocusedColumn, NTSGridColumn).NTSTipoColonna = "M" Then
            If Not Me.GridControl.FindForm Is Nothing Then
                Dim oFrmParent As FRM__CHIL = Me.GridControl.FindForm
                If Not oFrmParent.oApp Is Nothing Then
                    If oFrmParent.oApp.bTouchScreen Then
                        oFrmParent.TouchModeGestisciTastiera(Me, "cellenter")
                    End If
                End If
                oFrmParent = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Passes validation straight to NTSCellLeave so subscribers can inspect or reject the edited
    ''' value.
    ''' </summary>
    Public Sub Me_ValidatingEditor(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles Me.ValidatingEditor
        RaiseEvent NTSCellLeave(sender, e)
    End Sub
    ''' <summary>
    ''' Opens either the export chooser or the column configuration and applies the result. Because
    ''' the return type is Boolean, each Return Nothing yields False. The Finally block raises
    ''' NTSAfterGridConfig on every path, early returns included.
    ''' </summary>
    Public Function ConfiguraGriglia(ByRef fmParent As Control) As Boolean
        Dim nDefIndex As Integer = 0
        Dim StrAu As String = ""
        Dim StrRit As String = ""
        Try
            RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("ColumnsConfig", ""))
            If CLN__STD.FRIENDLY Then
                Return Nothing
            End If
            If IsBis() Then
                Dim oFrmChoice As New FRMISGREX
                oFrmChoice.Init(oMenu, Nothing, "", Nothing)
                oFrmChoice.ShowDialog()
                StrRit = oFrmChoice.strOut
                oFrmChoice.Dispose()
                oFrmChoice = Nothing
                ' An empty choice means the dialog was closed, and that counts as success;
                ' "CONFIG" falls through to column configuration below.
                If StrRit = "" Then
                    Return True
                Else
                    If Not StrRit = "CONFIG" Then
                        If StrRit = "XLS" Then
                            If RowCount > 65530 Then
                                oApp.MsgBoxInfo(oApp.Tr(Me, 130422037621546304, "Export annullato: nella griglia sono presenti più di 65536 righe. Excel non supporta più di 65536 righe"))
                                Return False
                            End If
                        End If
                        If Not oMenu Is Nothing Then
                            ' A true GridDisableExport setting for the user blocks every export
                            ' format.
                            If oMenu.GetSettingBus("OPZIONIUT", ".", ".", "GridDisableExport", "0", " ", "0") Then
                                oApp.MsgBoxInfo(oApp.Tr(Me, 130422037723039323, "Stampa annullata: l'utente non è abilitato per l'export dati"))
                                Return Nothing
                            End If
                        End If
                        ' The export file is named after the view: view "grvRighe" with choice
                        ' "CSV" gives AscDir\grvRighe.csv, deleted first so no previous output is
                        ' shown.
                        StrAu = oApp.AscDir & "\" & Me.Name & "." & StrRit.ToLower
                        System.IO.File.Delete(StrAu)
                        Select Case StrRit
                            Case "XLS"
                                Me.NTSExportXLS(StrAu, False)
                            Case "HTML"
                                Me.NTSExportHTML(StrAu, False)
                            Case "CSV"
                                Me.NTSExportCSV(StrAu, False)
                            ' Other choices write no file, so the Exists check fails and the
                            ' method still returns True.
                            Case Else

                        End Select
                        If System.IO.File.Exists(StrAu) Then
                            CType(fmParent, FRM__CHIL).IS_ShowFileOnSbc(StrAu)
                            System.IO.File.Delete(StrAu)
                        End If
                        Return True
                    End If
                End If
            End If
            ' Configuration is refused as soon as any column is fixed (frozen).
            For nDefIndex = 0 To Me.Columns.Count - 1
                If Me.Columns(nDefIndex).Fixed <> DevExpress.XtraGrid.Columns.FixedStyle.None Then
                    oApp.MsgBoxErr(oApp.Tr(Me, 129352448832753906, "ATTENZIONE: non è possibile configurare la griglia quando sono presenti delle colonne 'congelate'"))
                    Return Nothing
                End If
            Next
            ' The current layout is saved before the configuration dialog can change it.
            CType(fmParent, FRM__CHIL).GctlSaveConfigGrid()
            If Not CType(fmParent, FRM__CHIL).NTSGestConfigGrid(Me) Then
                Return Nothing
            End If
            If (oApp.MsgBoxInfoYesNo_DefYes(oApp.Tr(Me, 127791947363281250, "Applico le modifiche?"))) = DialogResult.No Then
                Return True
            End If
            ' RowHeight is read before GctlSetRoules and GctlInitFormDefault run and written back
            ' after them, so any height those calls set is replaced by the earlier value.
            nDefIndex = Me.RowHeight
            CType(fmParent, FRM__CHIL).GctlSetRoules()
            CType(fmParent, FRM__CHIL).GctlInitFormDefault()
            Me.RowHeight = nDefIndex
            Return True
        Catch exc As Exception
            ' Errors are logged through GestError and still return True.
            StrAu = CLN__STD.GestError(exc, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Return True
        Finally
            RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("ColumnsConfig", ""))
        End Try
    End Function
    ''' <summary>
    ''' Hides the base property so callers work in unscaled units: with dMoltiplicatoreInterfaccia
    ''' 1.25, setting 20 stores 25 in the base view, and reading 25 gives back 20. CInt rounding
    ''' means some values may differ by one after a round trip.
    ''' </summary>
    Public Shadows Property RowHeight() As Integer
        Get
            Return CInt(MyBase.RowHeight / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal value As Integer)
            MyBase.RowHeight = CInt(value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property
    ''' <summary>
    ''' Builds one text record per column. Fields are semicolon-separated KEY:value pairs, and each
    ''' record is followed by CRLF, then "|" and CRLF. The loop also rebuilds IS_strColumnsSend as
    ''' the column names each followed by a dot and keeps each caption in IS_strCaptionOld.
    ''' </summary>
    Public Function IS_GetColumns(ByVal strGriNamePrefix As String) As String
        Me.IS_strColumnsSend = ""
        Dim objCol As NTSGridColumn = Nothing
        Dim strStatus As New System.Text.StringBuilder
        For Each objCol In Me.Columns
            objCol.IS_strCaptionOld = objCol.Caption

            Me.IS_strColumnsSend &= objCol.Name & "."
            strStatus.Append(("COLTYPE:" & objCol.NTSTipoColonna & ";" & "NAME:" & strGriNamePrefix) & objCol.Name & ";" & "ORDER:" & objCol.VisibleIndex & ";" & "WIDTH:" & objCol.Width & ";" & "TEXT:" & objCol.Caption)
            ' ZOOM is "-1" when the column has a zoom program or NTSForzaVisZoom is set, and "0"
            ' otherwise.
            strStatus.Append(";" & "ENABLE:" & objCol.Enabled.ToString & ";" & "VIS:" & objCol.Visible.ToString & ";" & "ZOOM:" & IIf(objCol.strPrgZoom.Trim <> "" Or objCol.NTSForzaVisZoom = True, "-1", "0").ToString)
            If objCol.strPrgZoom.Trim <> "" Then

                ' On a WIN operating system type, smart-art columns append a code directly after
                ' the ZOOM value: "1" for ZOOMARTICO or ZOOMARTFASI prefixes, "2" for ZOOMANAGRA,
                ' "0" otherwise. "-N", "-O", "-R" or "-M" is then added for each disabled option,
                ' e.g. "ZOOM:-11-N".
                If Not Me.GridControl.FindForm Is Nothing AndAlso CType(Me.GridControl.FindForm, FRM__CHIL).oApp.SO_TYPE.StartsWith("WIN") Then
                    If objCol.NTSSmartArt AndAlso CType(Me.GridControl.FindForm, FRM__CHIL).NTSZOOM.GetNomeProgForGest(objCol.strPrgZoom.Trim).Trim <> "" Then
                        If objCol.strPrgZoom.Trim.StartsWith("ZOOMARTICO") Or objCol.strPrgZoom.Trim.StartsWith("ZOOMARTFASI") Then
                            strStatus.Append("1")
                        ElseIf objCol.strPrgZoom.Trim.StartsWith("ZOOMANAGRA") Then
                            strStatus.Append("2")
                        Else
                            strStatus.Append("0")
                        End If
                        If Not objCol.NTSSmartArt_New Then
                            strStatus.Append("-N")
                        End If
                        If Not objCol.NTSSmartArt_Open Then
                            strStatus.Append("-O")
                        End If
                        If Not objCol.NTSSmartArt_Recent Then
                            strStatus.Append("-R")
                        End If
                        If Not objCol.NTSSmartArt_Menu Then
                            strStatus.Append("-M")
                        End If
                    End If
                End If
            End If
            strStatus.Append(";" & "MAXL:" & objCol.nMaxLen)
            ' IS_ColumnSort holds name-value pairs separated by colons. With "col1-A:col2-D:",
            ' ":col2-" is found at 7 in the colon-prefixed copy, so nPosInj is 7+4+1=12, which is
            ' the value's position in the unprefixed string. The text up to the next colon (13)
            ' gives "D".
            If (":" & CType(objCol.View, NTSGridView).IS_ColumnSort).Contains(":" & objCol.Name & "-") Then
                Dim nPosInj As Integer = (":" & CType(objCol.View, NTSGridView).IS_ColumnSort).IndexOf(":" & objCol.Name & "-")
                nPosInj = nPosInj + objCol.Name.Length + 1
                Dim nPosIn As Integer = CType(objCol.View, NTSGridView).IS_ColumnSort.IndexOf(":", nPosInj)
                strStatus.Append(";" & "SORT:" & CType(objCol.View, NTSGridView).IS_ColumnSort.Substring(nPosInj, nPosIn - nPosInj))
            Else
                strStatus.Append(";" & "SORT:" & "-")
            End If
            strStatus.Append(vbCrLf)
            strStatus.Append("|" & vbCrLf)
        Next
        Return strStatus.ToString
    End Function
    ''' <summary>
    ''' Adds a hidden, read-only, non-editable column for back-colour data, named after the field in
    ''' lower case. A blank name returns False; an existing column returns True without changes.
    ''' </summary>
    Public Overridable Function AddColumnBackColor(ByVal strColName As String) As Boolean
        If strColName.Trim = "" Then
            Return False
        End If
        If Not Me.Columns(strColName) Is Nothing Then
            Return True
        End If
        Dim oCol As New NTSGridColumn
        oCol.Name = strColName.ToLower
        oCol.FieldName = strColName.ToLower
        oCol.AppearanceCell.Options.UseBackColor = True
        oCol.AppearanceCell.Options.UseTextOptions = True
        oCol.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap

        oCol.Enabled = False
        oCol.Visible = False
        oCol.NTSRepositoryComboBox = Nothing
        oCol.NTSRepositoryItemCheck = Nothing
        oCol.NTSRepositoryItemMemo = Nothing
        oCol.NTSRepositoryItemText = Nothing
        oCol.OptionsColumn.AllowEdit = False
        oCol.OptionsColumn.ReadOnly = True
        Me.Columns.Add(oCol)
        oCol.NTSSetParamNUM(oMenu, ".", "0", 15)
        Return True
    End Function
End Class
''' <summary>
''' Delegate for handlers that receive the previous and current column names and row indices.
''' </summary>
Public Delegate Sub NTSRowColChangeEventHandler(ByVal sender As Object, ByVal e As NTSRowColChangeEventArgs)
''' <summary>
''' Carries the previous and current focused column names and row indices, fixed once the arguments
''' are created. The defaults of "" and -1 are always overwritten by the constructor.
''' </summary>
Public Class NTSRowColChangeEventArgs
    Inherits EventArgs
    Private strPrevCol As String = ""
    Private strCurrCol As String = ""
    Private nPrevRow As Integer = -1
    Private nCurrRow As Integer = -1
    Public Sub New(ByVal PrevCol As String, ByVal CurrCol As String, ByVal PrevRow As Integer, ByVal CurrRow As Integer)
        Me.strPrevCol = PrevCol
        Me.strCurrCol = CurrCol
        Me.nPrevRow = PrevRow
        Me.nCurrRow = CurrRow
    End Sub
    Public ReadOnly Property PrevCol() As String
        Get
            Return Me.strPrevCol
        End Get
    End Property
    Public ReadOnly Property CurrCol() As String
        Get
            Return Me.strCurrCol
        End Get
    End Property
    Public ReadOnly Property PrevRow() As Integer
        Get
            Return Me.nPrevRow
        End Get
    End Property
    Public ReadOnly Property CurrRow() As Integer
        Get
            Return Me.nCurrRow
        End Get
    End Property
End Class
