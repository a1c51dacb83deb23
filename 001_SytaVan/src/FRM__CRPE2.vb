''' <summary>
''' Shows a dialog where the user fills in values for a table of parameters supplied by the caller
''' in dttParam, one row per parameter, and writes each answer into that row's valueout column. Init
''' must run first because it calls InitializeComponent and sets the menu, application and company,
''' and the caller must assign dttParam before the form loads. Four editors share one spot on the
''' form, and each time the focused row changes only the one that fits the row's values list or Type
''' is shown and set up. grvParam_NTSBeforeRowUpdate copies the visible editor back into valueout.
''' OK returns DialogResult.OK only when every non-string parameter has a value, while Cancel strips
''' dttParam of its rows and columns.
''' </summary>
Public Class FRM__CRPE2
    Inherits SytaVan.FRM__CHIL

    Public oCallParams As CLE__CLDP

    ''' <summary>
    ''' The caller must set this before Load. The code reads its columns values, valueout, Type,
    ''' prompt, format, min and max, and Cancel empties it.
    ''' </summary>
    Public dttParam As DataTable 'questo è direttamente la fonte del datasource
    ''' <summary>
    ''' Sits between dttParam and grParam, so edits in the grid land directly in the caller's table.
    ''' </summary>
    Public dcParam As New BindingSource
    ''' <summary>
    ''' Two-column list (cod = stored value, val = shown text) behind cbVal. Load fills it and each
    ''' row change rebuilds it.
    ''' </summary>
    Public dttvalc As New DataTable

    ''' <summary>
    ''' Uses the given company code when it is not empty and falls back to oApp.Ditta otherwise.
    ''' InitializeComponent runs here rather than in a constructor, so the controls do not exist
    ''' until Init is called. Always returns True.
    ''' </summary>
    Public Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        oMenu = Menu
        oApp = oMenu.App
        oCallParams = Param

        If Ditta <> "" Then
            DittaCorrente = Ditta
        Else
            DittaCorrente = oApp.Ditta
        End If

        GctlTipoDoc = ""

        InitializeComponent()

        Return True
        ' --------------------------
    End Function
    ''' <summary>
    ''' Recreates dttvalc and binds cbVal to it before the captions are set. Any exception,
    ''' including one from the script hook at the end, goes to GestError instead of propagating to
    ''' Load.
    ''' </summary>
    Public Overridable Sub InitControls()
        Try

            dttvalc = New DataTable
            dttvalc.Columns.Add("cod", GetType(String))
            dttvalc.Columns.Add("val", GetType(String))
            dttvalc.AcceptChanges()

            cbVal.DataSource = dttvalc

            cbVal.ValueMember = "cod"
            cbVal.DisplayMember = "val"

            grvParam.NTSSetParam(oMenu, oApp.Tr(Me, 130301944645184563, "Griglia parametri"))
            Nome.NTSSetParamSTR(oMenu, oApp.Tr(Me, 130301944172756463, "Nome"), 0, True)
            prompt.NTSSetParamSTR(oMenu, oApp.Tr(Me, 130301944172912717, "Testo"), 205, True)
            valueout.NTSSetParamSTR(oMenu, oApp.Tr(Me, 130301975118182363, "Valore impostato"), 100, True)

            cbVal.NTSSetParam(oApp.Tr(Me, 130301985192840224, "Valore combo"))

            edStr.NTSSetParam(oMenu, oApp.Tr(Me, 130301985192996482, "Valore stringa"), 0, True)
            edNum.NTSSetParam(oMenu, oApp.Tr(Me, 130301985193152743, "Valore numero"), "0")
            edData.NTSSetParam(oMenu, oApp.Tr(Me, 130301985193309000, "Valore data"), True)

            NTSScriptExec("InitControls", Me, Nothing)
        Catch ex As Exception
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------------
    Public Overridable Sub FRM__CRPE2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' The date, string and combo editors take edNum's position and size so all four
            ' overlap. The focus handler keeps at most one of them visible.
            edData.Location = edNum.Location
            edStr.Location = edNum.Location
            cbVal.Location = edNum.Location
            edData.Size = edNum.Size
            edStr.Size = edNum.Size
            cbVal.Size = edNum.Size


            ' Runs after the editors are aligned and rebinds cbVal to a fresh dttvalc, which the
            ' lines below then fill.
            InitControls()

            dttvalc.Clear()

            ' A blank entry comes first so the combo can show no choice.
            dttvalc.Rows.Add("", "")

            Dim dr As DataRow
            ' Gathers the distinct entries from every row's §-separated values into one list. For
            ' example, rows "X§Y" and "Y§Z" give blank, X, Y, Z. Entries are taken whole here, not
            ' split on "|".
            For Each dr In dttParam.Rows

                If NTSCStr(dr("values")).Trim <> "" Then

                    Dim str() As String
                    Dim st As String

                    str = NTSCStr(dr("values")).Split("§")
                    For Each st In str
                        ' CStrSQL quotes the entry for the Select filter, so a value already
                        ' listed is skipped.
                        If (dttvalc.Select("val = " & CStrSQL(st))).Length = 0 Then
                            dttvalc.Rows.Add(st, st)
                        End If
                    Next
                End If
            Next
            dttvalc.AcceptChanges()

            dcParam.DataSource = dttParam
            grParam.DataSource = dcParam
            ' Rows can only be edited, never added or removed, so the parameter set stays the one
            ' the caller passed.
            grvParam.NTSAllowDelete = False
            grvParam.NTSAllowInsert = False
            GctlSetRoules()

        Catch ex As Exception
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------------
    Public Overridable Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            dttParam.Clear()
            dttParam.Columns.Clear()
            dttParam.AcceptChanges()
            Me.Close()

        Catch ex As Exception
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------------
    Public Overridable Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Try

            ' The handler is invoked directly with a Nothing argument so the visible editor's
            ' value reaches valueout even when the grid has not raised a row update for the last
            ' edit.
            Me.ValidaLastControl()
            grvParam_NTSBeforeRowUpdate(grvParam, Nothing)
            dttParam.AcceptChanges()

            Dim dr As DataRow
            For Each dr In dttParam.Rows

                ' StringField rows may stay empty. Any other row with an empty valueout shows the
                ' message and leaves without setting DialogResult, so the dialog stays open. A
                ' BooleanField left on the blank combo entry counts as empty.
                If NTSCStr(dr("valueout")) = "" And NTSCStr(dr("Type")) <> "StringField" Then
                    oApp.MsgBoxErr(oApp.Tr(Me, 130301940034666056, "Inserire un valore in tutti i campi parametro che non sono di tipo Stringa"))
                    Exit Sub
                End If

            Next

            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------------
    Public Overridable Sub grvParam_NTSBeforeRowUpdate(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowAllowEventArgs) Handles grvParam.NTSBeforeRowUpdate
        ' The argument is not read, which allows the Nothing call from cmdOk_Click. Only the
        ' editor shown for the current row is visible, so exactly one branch writes. If none is
        ' visible, valueout is left unchanged.
        Try

            If edNum.Visible Then
                grvParam.NTSGetCurrentDataRow.Item("valueout") = edNum.Text
            End If

            If edStr.Visible Then
                grvParam.NTSGetCurrentDataRow.Item("valueout") = edStr.Text
            End If

            If edData.Visible Then
                grvParam.NTSGetCurrentDataRow.Item("valueout") = edData.Text
            End If

            If cbVal.Visible Then
                ' Stores the cod column, not the displayed text.
                grvParam.NTSGetCurrentDataRow.Item("valueout") = cbVal.SelectedValue
            End If


        Catch ex As Exception
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------------
    Public Overridable Sub grvParam_NTSFocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles grvParam.NTSFocusedRowChanged
        Try


            ' All editors are hidden first, so a row with no current data row or an unmatched Type
            ' shows none.
            cbVal.Visible = False
            edNum.Visible = False
            edData.Visible = False
            edStr.Visible = False

            If (grvParam.NTSGetCurrentDataRow Is Nothing) Then
                Exit Sub
            End If

            ' Any values list containing § turns the row into a combo choice whatever its Type. A
            ' single value without § falls through to the Type switch.
            If NTSCStr(grvParam.NTSGetCurrentDataRow.Item("values")).Contains("§") Then

                cbVal.NTSSetParam(grvParam.NTSGetCurrentDataRow.Item("prompt").ToString())
                cbVal.Visible = True

                dttvalc.Clear()

                dttvalc.Rows.Add("", "")
                Dim st As String
                Dim st1(), st2() As String

                ' Each entry must have the form "code|text", and a blank text shows the code. For
                ' example, "A|Alpha§B|" gives ("A","Alpha") and ("B","B"). An entry without "|"
                ' throws, and the Catch sends the error to GestError with the list only partly
                ' built.
                st1 = NTSCStr(grvParam.NTSGetCurrentDataRow.Item("values")).Split("§")
                For Each st In st1
                    st2 = st.Split("|")
                    dttvalc.Rows.Add(st2(0), IIf(st2(1).Trim = "", st2(0), st2(1)).ToString)
                Next
                dttvalc.AcceptChanges()
                cbVal.SelectedValue = NTSCStr(grvParam.NTSGetCurrentDataRow.Item("valueout"))

            Else

                Select Case grvParam.NTSGetCurrentDataRow.Item("Type").ToString

                    Case "NumberField", "CurrencyField"
                        Dim format As String = ""
                        Dim min As Decimal
                        Dim max As Decimal
                        format = NTSCStr(grvParam.NTSGetCurrentDataRow.Item("format"))

                        ' With no format given, numbers display with thousands separators and two
                        ' decimals.
                        If format = "" Then
                            format = "#,##0.00"
                        End If

                        min = NTSCDec(grvParam.NTSGetCurrentDataRow.Item("min"))
                        max = NTSCDec(grvParam.NTSGetCurrentDataRow.Item("max"))
                        ' The conversion above runs anyway, and a DBNull bound is then replaced by
                        ' the wide fixed limit.
                        If (grvParam.NTSGetCurrentDataRow.Item("min").Equals(DBNull.Value)) Then
                            min = -99999999999999
                        End If
                        If (grvParam.NTSGetCurrentDataRow.Item("max").Equals(DBNull.Value)) Then
                            max = 99999999999999
                        End If

                        edNum.NTSSetParam(oMenu, grvParam.NTSGetCurrentDataRow.Item("prompt").ToString(), format, 15, min, max)
                        edNum.Visible = True
                        edNum.Text = NTSCDec(grvParam.NTSGetCurrentDataRow.Item("valueout"))

                    Case "StringField"
                        edStr.NTSSetParam(oMenu, grvParam.NTSGetCurrentDataRow.Item("prompt").ToString(), 0, True)
                        edStr.Visible = True
                        edStr.Text = NTSCStr(grvParam.NTSGetCurrentDataRow.Item("valueout"))

                    Case "DateField"
                        Dim min As Date
                        Dim max As Date
                        min = NTSCDate(grvParam.NTSGetCurrentDataRow.Item("min"))
                        max = NTSCDate(grvParam.NTSGetCurrentDataRow.Item("max"))
                        ' A missing date bound falls back to the fixed range 01/01/1900 to
                        ' 31/12/2099.
                        If (grvParam.NTSGetCurrentDataRow.Item("min").Equals(DBNull.Value)) Then
                            min = NTSCDate(IntSetDate("01/01/1900"))
                        End If
                        If (grvParam.NTSGetCurrentDataRow.Item("max").Equals(DBNull.Value)) Then
                            max = NTSCDate(IntSetDate("31/12/2099"))
                        End If

                        edData.NTSSetParam(oMenu, grvParam.NTSGetCurrentDataRow.Item("prompt").ToString(), True, "D", min, max)
                        edData.Visible = True
                        edData.Text = NTSCDate(grvParam.NTSGetCurrentDataRow.Item("valueout"))

                    ' Same bounds logic as DateField. Only the mode argument passed to edData
                    ' differs ("X" instead of "D").
                    Case "DateTimeField", "TimeField"
                        Dim min As Date
                        Dim max As Date
                        min = NTSCDate(grvParam.NTSGetCurrentDataRow.Item("min"))
                        max = NTSCDate(grvParam.NTSGetCurrentDataRow.Item("max"))
                        If (grvParam.NTSGetCurrentDataRow.Item("min").Equals(DBNull.Value)) Then
                            min = NTSCDate(IntSetDate("01/01/1900"))
                        End If
                        If (grvParam.NTSGetCurrentDataRow.Item("max").Equals(DBNull.Value)) Then
                            max = NTSCDate(IntSetDate("31/12/2099"))
                        End If
                        edData.NTSSetParam(oMenu, grvParam.NTSGetCurrentDataRow.Item("prompt").ToString(), True, "X", min, max)
                        edData.Visible = True
                        edData.Text = NTSCDate(grvParam.NTSGetCurrentDataRow.Item("valueout"))

                    ' The combo's cod is Boolean.TrueString or Boolean.FalseString, so valueout
                    ' ends up as that text once the row is committed.
                    Case "BooleanField"

                        ' The combo list is rebuilt here with a blank entry and the two boolean
                        ' values.
                        cbVal.NTSSetParam(grvParam.NTSGetCurrentDataRow.Item("prompt").ToString())
                        cbVal.Visible = True

                        dttvalc.Clear()
                        dttvalc.Rows.Add("", "")
                        dttvalc.Rows.Add(Boolean.TrueString, Boolean.TrueString)
                        dttvalc.Rows.Add(Boolean.FalseString, Boolean.FalseString)
                        dttvalc.AcceptChanges()

                        ' A valueout that matches none of the entries leaves no valid selection.
                        cbVal.SelectedValue = NTSCStr(grvParam.NTSGetCurrentDataRow.Item("valueout"))


                End Select

            End If


        Catch ex As Exception
            Dim strerr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------------
End Class
