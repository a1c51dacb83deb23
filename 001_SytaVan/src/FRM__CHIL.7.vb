' Generates developer aids from a form's controls: an XML-style help skeleton for menu items,
' suggested binding and parameter lines for NTS controls whose binding is not set, and DataTable
' default-value lines for the tables behind bound controls. Each generator walks a container tree
' recursively and builds its text in a string. NTSControlNoBind runs the control scan twice, first
' in bind mode and then in parameter mode, and writes the joined result to NTSCONTROLS.LOG in
' oApp.AscDir. NTSDatatableDefaultValue appends per-table blocks to NTSDATATABLEDEFAULTVALUE.LOG
' and uses the ByRef strOldTab list so each table is written once. NTSFindControlForZoom picks the
' control that a zoom or formula should return to.
Imports SytaVan.CLN__STD
Imports DevExpress.XtraBars

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Parte del codice generale che gestiste i controlli NTS in funzione dei dati di bind e non "

    Sub NTSMakeHelp_MenuLoop(ByVal oSubItem As DevExpress.XtraBars.BarSubItem, ByVal strPrefix As String, ByRef strTesto As String)
        'certamente migliorabile ricorsivamente, ma basta cosi'
        Dim i As Integer

        ' Walks the submenu's links in order and appends to the caller's strTesto through ByRef,
        ' so nested submenus add their entries to the same text.
        For i = 0 To DirectCast(oSubItem, BarCustomContainerItem).ItemLinks.Count - 1
            ' A link counts as a submenu when its item's full type name contains "BarSubItem"
            ' anywhere, and it is then descended into instead of being emitted.
            If DirectCast(oSubItem, BarCustomContainerItem).ItemLinks(i).Item.GetType.ToString.IndexOf("BarSubItem") > -1 Then
                ' Captions lose their "&" mnemonic markers. For example, prefix "Menu File" and
                ' submenu caption "&Export" give "Menu File SubM. Export" for every item beneath
                ' it.
                Dim strSubPrefix As String = strPrefix & " SubM. " & DirectCast(oSubItem, BarCustomContainerItem).ItemLinks(i).Caption.Replace("&", "")
                NTSMakeHelp_MenuLoop(DirectCast(DirectCast(oSubItem, BarCustomContainerItem).ItemLinks(i).Item, BarSubItem), strSubPrefix, strTesto)
            Else
                ' Each leaf item becomes a control element named after the item, with the prefixed
                ' caption as text and a single-space value for the help author to fill in.
                strTesto += "<control name=""" & DirectCast(oSubItem, BarCustomContainerItem).ItemLinks(i).Item.Name & _
                            """ text=""" & strPrefix & DirectCast(oSubItem, BarCustomContainerItem).ItemLinks(i).Caption.Replace("&", "") & """>" & vbCrLf & _
                            "<value> </value>" & vbCrLf & _
                            "</control>" & vbCrLf
            End If
        Next i
    End Sub
    Private Sub NTSControlNoBind(ByVal ctrlStart As Control)
        Dim strScrive As String = ""
        Dim strControlli As String = ""
        ' Bind-mode suggestions come first in the output, followed by parameter-mode suggestions.
        ' The empty strScrive is passed only as the third argument.
        strControlli = NTSControlNoBindLoop(ctrlStart, True, strScrive)
        strControlli += NTSControlNoBindLoop(ctrlStart, False, strScrive)
        If strControlli <> "" Then
            ' Opened with append False, so each run replaces the previous log. No file is written
            ' when both passes find nothing.
            Dim objWriter As New System.IO.StreamWriter(oApp.AscDir & "\" & "NTSCONTROLS.LOG", False)
            objWriter.Write(strControlli)
            objWriter.Flush()
            objWriter.Close()
            oApp.MsgBoxInfo(oApp.Tr(Me, 127791941371875000, "Finito. Scritto |" & oApp.AscDir & "\" & "NTSCONTROLS.LOG|"))
        Else
            oApp.MsgBoxInfo(oApp.Tr(Me, 127791941543125000, "Finito. Tutti i controlli NTS sono OK"))
        End If
    End Sub
    ''' <summary>
    ''' Returns the generated lines for ctrlStart and all its descendants. bBind True yields
    ''' NTSDbField assignments for unbound controls and parameter lines for grids. False yields
    ''' NTSSetParam lines for controls whose strNomeCampo is empty.
    ''' </summary>
    Private Function NTSControlNoBindLoop(ByVal ctrlStart As Control, ByVal bBind As Boolean, ByVal strDataBind As String) As String
        Dim strScrive As String = ""
        Dim strTipoDato As String = ""
        Dim i As Integer = 0
        Dim strTipoCampo As String = ""
        Dim strOldCaption As String = ""
        Dim strNewCaption As String = ""
        Try
            Dim ctrl As Control
            For Each ctrl In ctrlStart.Controls
                ' Spins until the UTC file-time value differs from the last one used. Each
                ' control, and later each grid column, then gets a distinct number, which is
                ' written as the first argument of the generated oApp.Tr call.
                Do
                    strNewCaption = System.DateTime.Now.ToFileTimeUtc().ToString
                Loop While strNewCaption = strOldCaption
                strOldCaption = strNewCaption
                ' Only types whose full name starts with "SytaVan.NTS" are examined. The Select
                ' matches exact names, so other NTS types produce no line but are still recursed
                ' into below.
                If ctrl.GetType().ToString().StartsWith("SytaVan.NTS") Then
                    Select Case ctrl.GetType.ToString
                        Case "SytaVan.NTSLabel"
                            If bBind Then
                                ' A label is reported only when it has no binding and has a
                                ' visible border, so plain borderless caption labels are skipped.
                                If CType(ctrl, NTSLabel).DataBindings.Count = 0 And CType(ctrl, Label).BorderStyle <> BorderStyle.None Then
                                    ' The field name is the control name minus its first two
                                    ' characters, lower-cased. For example, "lbCodice" gives
                                    ' "tabella.codice". A name shorter than two characters throws
                                    ' and ends up in the Catch below.
                                    strScrive += CType(ctrl, NTSLabel).Name & ".NTSDbField = ""tabella." & CType(ctrl, NTSLabel).Name.Substring(2).ToLower & """" & vbCrLf
                                End If
                            End If
                        Case "SytaVan.NTSCheckBox"
                            If bBind Then
                                ' For check boxes the binding and field name are read from the
                                ' NTSText member, not from the control itself.
                                If CType(ctrl, NTSCheckBox).NTSText.DataBindings.Count = 0 Then
                                    strScrive += CType(ctrl, NTSCheckBox).Name & ".NTSText.NTSDbField = ""tabella." & CType(ctrl, NTSCheckBox).Name.Substring(2).ToLower & """" & vbCrLf
                                End If
                            Else
                                If CType(ctrl, NTSCheckBox).NTSText.strNomeCampo = "" Then
                                    strScrive += CType(ctrl, NTSCheckBox).Name & ".NTSSetParam(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & CType(ctrl, NTSCheckBox).Text & """)" & vbCrLf
                                End If
                            End If
                        Case "SytaVan.NTSRadioButton"
                            If bBind Then
                                If CType(ctrl, NTSRadioButton).NTSText.DataBindings.Count = 0 Then
                                    strScrive += CType(ctrl, NTSRadioButton).Name & ".NTSText.NTSDbField = ""tabella." & CType(ctrl, NTSRadioButton).Name.Substring(2).ToLower & """" & vbCrLf
                                End If
                            Else
                                If CType(ctrl, NTSRadioButton).NTSText.strNomeCampo = "" Then
                                    strScrive += CType(ctrl, NTSRadioButton).Name & ".NTSSetParam(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & CType(ctrl, NTSRadioButton).Text & """)" & vbCrLf
                                End If
                            End If
                        Case "SytaVan.NTSComboBox"
                            If bBind Then
                                If CType(ctrl, NTSComboBox).DataBindings.Count = 0 Then
                                    strScrive += CType(ctrl, NTSComboBox).Name & ".NTSDbField = ""tabella." & CType(ctrl, NTSComboBox).Name.Substring(2).ToLower & """" & vbCrLf
                                End If
                            Else
                                If CType(ctrl, NTSComboBox).strNomeCampo = "" Then
                                    strScrive += CType(ctrl, NTSComboBox).Name & ".NTSSetParam(oApp.Tr(Me, " & strOldCaption & ", """ & vbCrLf
                                End If
                            End If
                        Case "SytaVan.NTSListBox"
                            If bBind Then
                                If CType(ctrl, NTSListBox).DataBindings.Count = 0 Then
                                    strScrive += CType(ctrl, NTSListBox).Name & ".NTSDbField = ""tabella." & CType(ctrl, NTSListBox).Name.Substring(2).ToLower & """" & vbCrLf
                                End If
                            Else
                                If CType(ctrl, NTSListBox).strNomeCampo = "" Then
                                    strScrive += CType(ctrl, NTSListBox).Name & ".NTSSetParam(oApp.Tr(Me, " & strOldCaption & ", """ & vbCrLf
                                End If
                            End If
                        Case "SytaVan.NTSTextBoxData", _
                        "SytaVan.NTSTextBoxNum", _
                        "SytaVan.NTSTextBoxStr"
                            ' Text boxes named "NTSText" are left out of both passes.
                            If CType(ctrl, NTSTextBox).Name <> "NTSText" Then
                                If bBind Then
                                    If CType(ctrl, NTSTextBox).DataBindings.Count = 0 Then
                                        If CType(ctrl, NTSTextBox).Name <> "" Then
                                            strScrive += CType(ctrl, NTSTextBox).Name & ".NTSDbField = ""tabella." & CType(ctrl, NTSTextBox).Name.Substring(2).ToLower & """" & vbCrLf
                                        End If
                                    End If
                                Else
                                    If CType(ctrl, NTSTextBox).strNomeCampo = "" And CType(ctrl, NTSTextBox).Name <> "NTSText" Then
                                        If CType(ctrl, NTSTextBox).Name <> "" Then
                                            strScrive += CType(ctrl, NTSTextBox).Name & ".NTSSetParam(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & vbCrLf
                                        End If
                                    End If
                                End If
                            End If
                        Case "SytaVan.NTSMemoBox"
                            If CType(ctrl, NTSMemoBox).Name <> "NTSText" Then
                                If bBind Then
                                    If CType(ctrl, NTSMemoBox).DataBindings.Count = 0 Then
                                        If CType(ctrl, NTSMemoBox).Name <> "" Then
                                            strScrive += CType(ctrl, NTSMemoBox).Name & ".NTSDbField = ""tabella." & CType(ctrl, NTSMemoBox).Name.Substring(2).ToLower & """" & vbCrLf
                                        End If
                                    End If
                                Else
                                    If CType(ctrl, NTSMemoBox).strNomeCampo = "" And CType(ctrl, NTSMemoBox).Name <> "NTSText" Then
                                        If CType(ctrl, NTSMemoBox).Name <> "" Then
                                            strScrive += CType(ctrl, NTSMemoBox).Name & ".NTSSetParam(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & vbCrLf
                                        End If
                                    End If
                                End If
                            End If
                        Case "SytaVan.NTSGrid"
                            If bBind Then
                                ' Grids are handled only in bind mode. The view gets a parameter
                                ' line when it has no field name, and then each column without a
                                ' field name gets a typed line.
                                With CType(CType(ctrl, NTSGrid).DefaultView, NTSGridView)
                                    If .strNomeCampo = "" Then
                                        strScrive += .Name & ".NTSSetParam(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & vbCrLf
                                    End If
                                    ' Column types can be read only when a data source is
                                    ' attached; otherwise the developer is told and no column
                                    ' lines are produced.
                                    If CType(ctrl, NTSGrid).DataSource Is Nothing = False Then
                                        Dim iColumn As Integer
                                        For iColumn = 0 To .Columns.Count - 1
                                            Do
                                                strNewCaption = System.DateTime.Now.ToFileTimeUtc().ToString
                                            Loop While strNewCaption = strOldCaption
                                            strOldCaption = strNewCaption
                                            If CType(.Columns(iColumn), NTSGridColumn).strNomeCampo = "" Then
                                                Try
                                                    ' Looks up the grid column's Name in the DataTable
                                                    ' behind the BindingSource. A missing column or a
                                                    ' data source of another shape throws, and the Catch
                                                    ' writes a placeholder line instead.
                                                    strTipoDato = CType(CType(CType(ctrl, NTSGrid).DataSource, BindingSource).DataSource, DataTable).Columns(.Columns(iColumn).Name).DataType.ToString
                                                    Select Case strTipoDato.ToLower
                                                        Case "system.string"
                                                            ' MaxLength is -1 for unlimited string columns, and
                                                            ' that case is written as length 0. A column with
                                                            ' MaxLength 30 and an empty default gives "..., 30,
                                                            ' True)".
                                                            i = CType(CType(CType(ctrl, NTSGrid).DataSource, BindingSource).DataSource, DataTable).Columns(.Columns(iColumn).Name).MaxLength
                                                            strTipoCampo = i.ToString
                                                            If strTipoCampo = "-1" Then
                                                                strTipoCampo = "0"
                                                            End If
                                                            strScrive += .Columns(iColumn).Name & ".NTSSetParamSTR(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & .Columns(iColumn).Caption & """), " & strTipoCampo & ", "
                                                            ' The last argument is True when the column's
                                                            ' default renders as an empty string, which includes
                                                            ' a DBNull default.
                                                            If CType(CType(CType(ctrl, NTSGrid).DataSource, BindingSource).DataSource, DataTable).Columns(.Columns(iColumn).Name).DefaultValue.ToString = "" Then
                                                                strScrive += "True) " & vbCrLf
                                                            Else
                                                                strScrive += "False) " & vbCrLf
                                                            End If
                                                        Case "system.datetime"
                                                            strScrive += .Columns(iColumn).Name & ".NTSSetParamDATA(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & .Columns(iColumn).Caption & """), "
                                                            ' For dates the last argument is True only when the
                                                            ' default is DBNull.
                                                            If CType(CType(CType(ctrl, NTSGrid).DataSource, BindingSource).DataSource, DataTable).Columns(.Columns(iColumn).Name).DefaultValue.Equals(System.DBNull.Value) Then
                                                                strScrive += "True) " & vbCrLf
                                                            Else
                                                                strScrive += "False) " & vbCrLf
                                                            End If
                                                        Case "system.int16"
                                                            ' Int16 columns get format "0", 4 digits and range 0
                                                            ' to 9999. Int32 columns get 9 digits and 0 to
                                                            ' 999999999.
                                                            strScrive += .Columns(iColumn).Name & ".NTSSetParamNUM(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & .Columns(iColumn).Caption & """), ""0"", 4, 0, 9999)" & vbCrLf
                                                        Case "system.int32"
                                                            strScrive += .Columns(iColumn).Name & ".NTSSetParamNUM(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & .Columns(iColumn).Caption & """), ""0"", 9, 0, 999999999)" & vbCrLf
                                                        Case Else
                                                            ' Every other type, including decimals and doubles,
                                                            ' gets the two-decimal format with 15 digits.
                                                            strScrive += .Columns(iColumn).Name & ".NTSSetParamNUM(oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & .Columns(iColumn).Caption & """), ""#,##0.00"", 15)" & vbCrLf
                                                    End Select
                                                Catch
                                                    strScrive += .Columns(iColumn).Name & ".NTSSetParam???( *** COLONNA NON PRESENTE IN DATASET *** oMenu, oApp.Tr(Me, " & strOldCaption & ", """ & .Columns(iColumn).Caption & """), " & vbCrLf
                                                End Try
                                            End If
                                        Next
                                    Else
                                        oApp.MsgBoxInfo(oApp.Tr(Me, 127911444795108902, "Impossibile elaborare le colonne della griglia '|" & ctrl.Name & "|': il suo DataSource risulta essere Nothing"))
                                    End If
                                End With
                            End If
                    End Select
                End If
                ' Recursion runs for every control with children, whether or not it matched a
                ' case, and appends the nested lines after the parent's own line.
                If ctrl.Controls.Count > 0 Then
                    strScrive += NTSControlNoBindLoop(ctrl, bBind, strDataBind)
                End If
            Next
            Return strScrive
        Catch ex As Exception
            ' The error goes through GestError. Whatever this level built before the exception is
            ' returned, and the remaining siblings at this level are not scanned.
            Dim strMsg As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Return strScrive
        End Try
    End Function
    ''' <summary>
    ''' Writes one block of DefaultValue lines for each DataTable reached through a bound text-type
    ''' control or a grid. strOldTab is a "§"-terminated list of table names shared by ByRef across
    ''' the whole recursion, for example "ANAGRA§ART§".
    ''' </summary>
    Protected Friend Sub NTSDatatableDefaultValue(ByRef ctrlStart As Control, ByRef strOldTab As String)
        Dim bsTest As BindingSource
        Dim dt As DataTable = Nothing
        Dim ctrl As Control
        Dim strScrive As String = ""
        For Each ctrl In ctrlStart.Controls
            ' Children are processed before the control itself, so tables used deeper in the tree
            ' are written first.
            If ctrl.Controls.Count > 0 Then
                NTSDatatableDefaultValue(ctrl, strOldTab)
            End If
            ' Qualifies when the control is bound and its type name contains "Text", or when its
            ' type name contains "NTSGrid". Bound controls take their source from the first
            ' binding, and grids from DataSource.
            If (ctrl.DataBindings.Count > 0 And ctrl.GetType.ToString.IndexOf("Text") > -1) Or (ctrl.GetType.ToString.IndexOf("NTSGrid") > -1) Then
                If ctrl.DataBindings.Count > 0 Then
                    bsTest = ctrl.DataBindings.Item(0).DataSource
                Else
                    bsTest = CType(ctrl, NTSGrid).DataSource
                End If
                If bsTest Is Nothing Then
                    ' A control without a binding source is skipped; the scan goes on with the
                    ' next control.
                    Continue For
                End If
                dt = CType(bsTest.DataSource, DataTable)
                ' Tables already written are found by whole-name search in the "§"-joined list.
                If ("§" & strOldTab).IndexOf("§" & dt.TableName & "§") = -1 Then
                    strScrive = "Tabella " & dt.TableName & vbCrLf
                    strScrive += "-------------------------------------------------------------------" & vbCrLf
                    Dim i As Integer
                    ' The default follows the .NET type. Integer and Double/Decimal columns get 0,
                    ' and DateTime gets IntSetDate("01/01/1900"). Everything else, such as Boolean
                    ' or Single, gets an empty string.
                    For i = 0 To dt.Columns.Count - 1
                        Select Case dt.Columns(i).DataType.ToString
                            Case "System.Int16", "System.Int32", "System.Int64"
                                strScrive += ".Columns(""" & dt.Columns(i).ColumnName & """).DefaultValue = 0"
                            Case "System.Double", "System.Decimal"
                                strScrive += ".Columns(""" & dt.Columns(i).ColumnName & """).DefaultValue = 0"
                            Case "System.DateTime"
                                strScrive += ".Columns(""" & dt.Columns(i).ColumnName & """).DefaultValue = IntSetDate(""01/01/1900"")"
                            Case Else
                                strScrive += ".Columns(""" & dt.Columns(i).ColumnName & """).DefaultValue = """""
                        End Select
                        strScrive += vbCrLf
                    Next
                    If strScrive <> "" Then
                        ' Opened in append mode, so blocks from successive tables and runs
                        ' accumulate in the same log. A message box follows each table written.
                        Dim objWriter As New System.IO.StreamWriter(oApp.AscDir & "\" & "NTSDATATABLEDEFAULTVALUE.LOG", True)
                        objWriter.Write(strScrive)
                        objWriter.Flush()
                        objWriter.Close()
                        oApp.MsgBoxInfo(oApp.Tr(Me, 127791941830312500, "Finito. Scritto |" & oApp.AscDir & "\" & "NTSDATATABLEDEFAULTVALUE.LOG|"))
                    End If
                    ' Recording the name here stops later controls bound to the same table from
                    ' writing it again during this scan.
                    strOldTab += dt.TableName & "§"
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the control a zoom should report back to, or Nothing when no focused control is
    ''' found.
    ''' </summary>
    Protected Friend Function NTSFindControlForZoom() As Control
        'uscita da una formula o da un qualsiasi altro zoom su campo specifico
        Dim ctlDaRitornare As Control
        Dim i As Integer
        ctlDaRitornare = NTSFindControlFocused(Me)
        If ctlDaRitornare Is Nothing Then
            Return Nothing
        End If
        ' When the focused control is an NTS button, up to the five innermost stack frames are
        ' checked. The button itself is returned only if one of their method names contains
        ' "KEYDOWN", case-insensitively.
        If ctlDaRitornare.GetType.ToString = "SytaVan.NTSButton" Then
            Dim objTrace As New System.Diagnostics.StackTrace
            Dim cgnt As Integer = objTrace.FrameCount
            If cgnt > 5 Then cgnt = 5
            For i = 0 To cgnt - 1
                If objTrace.GetFrame(i).GetMethod.ToString.ToUpper.IndexOf("KEYDOWN") > -1 Then
                    Return ctlDaRitornare
                End If
            Next
            ' Otherwise NTSLastControlFocussed is returned in place of the button, even if it is
            ' Nothing.
            ctlDaRitornare = NTSLastControlFocussed
        End If
        Return ctlDaRitornare
    End Function

#End Region

End Class
