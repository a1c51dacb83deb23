' Two design-time generators for this child form, both of which walk its control tree recursively.
' NTSMakeFunction finds the DataTables behind bound text editors and grids, builds Visual Basic
' source text for Before/After column-change handlers per table, and writes it to a .LOG file
' under oApp.AscDir. NTSMakeHelp lists controls in on-screen reading order, along with their combo
' items, tab pages, grid columns and bar menu items, as an XML help skeleton and writes it to an
' .xml file. Each must first be called with the form itself, because the messages and the XML
' header and footer only happen when ctrlStart is Me; nested calls share the accumulator passed
' ByRef.
Option Strict Off
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region " NTSMakeFunctions "
  ''' <summary>
  ''' Builds handler source for every distinct table bound under ctrlStart. strOldTab is ByRef and
  ''' holds table names each followed by "§", so a table met again at any recursion depth is
  ''' skipped.
  ''' </summary>
  Private Sub NTSMakeFunction(ByRef ctrlStart As System.Windows.Forms.Control, ByRef strOldTab As String)
    Dim i As Integer = 0
    Dim BindingS As System.Windows.Forms.BindingSource
    Dim myTab As New System.Data.DataTable("Tmp")
    Dim strFunctionBeforeColumn As String = ""
    Dim strFunctionAfterColumn As String = ""
    ' Local to each call, so every recursion level that finds new tables writes its own file.
    Dim strFunction As String = ""

    ' Descends into any container except those whose type name contains these substrings, so
    ' composite editors and bar docks are treated as leaves even though they own inner controls.
    For Each ctrl As System.Windows.Forms.Control In ctrlStart.Controls
      If ctrl.Controls.Count > 0 And ctrl.GetType().ToString.IndexOf("BarDock") = -1 And ctrl.GetType().ToString.IndexOf("CheckBox") = -1 And ctrl.GetType().ToString.IndexOf("ComboBox") = -1 And ctrl.GetType().ToString.IndexOf("TextBox") = -1 And ctrl.GetType().ToString.IndexOf("RadioButton") = -1 Then
        NTSMakeFunction(ctrl, strOldTab)
      End If
      ' And binds tighter than Or, so this reads as (bound and type name contains "Text") or any
      ' NTSGrid, and a grid qualifies even with no DataBindings.
      If ctrl.DataBindings.Count > 0 And ctrl.GetType().ToString.IndexOf("Text") > -1 Or ctrl.GetType().ToString.IndexOf("NTSGrid") > -1 Then
        If ctrl.DataBindings.Count > 0 Then
          ' Bound editors take the data source of their first binding; grids take their own
          ' DataSource. Either one is expected to be a BindingSource.
          BindingS = CType(ctrl.DataBindings.Item(0).DataSource, System.Windows.Forms.BindingSource)
        Else
          BindingS = CType(CType(ctrl, NTSGrid).DataSource, System.Windows.Forms.BindingSource)
        End If
        ' A qualifying control with no BindingSource is skipped, and the loop goes on with its
        ' siblings.
        If BindingS Is Nothing Then Continue For

        ' The BindingSource must wrap a DataTable, whose TableName becomes part of every generated
        ' method name.
        myTab = CType(BindingS.DataSource, System.Data.DataTable)
        ' The leading "§" lets the first entry match too. With strOldTab = "TTORD§", the test
        ' looks for "§TTORD§" in "§TTORD§" and finds it, so TTORD is not emitted twice.
        If ("§" & strOldTab).IndexOf("§" & myTab.TableName & "§") = -1 Then
          ' Plain assignment restarts the dispatcher text for this table.
          strFunctionBeforeColumn = "Public Overridable Sub BeforeColUpdate_" & myTab.TableName & "(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)" & ControlChars.CrLf
          strFunctionBeforeColumn &= ControlChars.CrLf
          strFunctionBeforeColumn &= " Try" & ControlChars.CrLf
          ' Generated guard: when the proposed value equals the current one, the Before handler
          ' leaves "COLNAME;" in strPrevCelValue and returns, and the After handler later consumes
          ' that marker.
          strFunctionBeforeColumn &= "   If ValoriUguali(e.ProposedValue.ToString, e.Row(e.Column.ColumnName).ToString) Then " & ControlChars.CrLf
          strFunctionBeforeColumn &= "     strPrevCelValue = e.Column.ColumnName.ToUpper & "";""" & ControlChars.CrLf
          strFunctionBeforeColumn &= "     Return" & ControlChars.CrLf
          strFunctionBeforeColumn &= "   End If" & ControlChars.CrLf
          strFunctionBeforeColumn &= ControlChars.CrLf
          strFunctionBeforeColumn &= "   Select Case e.Column.ColumnName.ToUpper" & ControlChars.CrLf

          For i = 0 To myTab.Columns.Count - 1
            ' Columns whose name starts with XX, and the TS column, get neither a Case line nor a
            ' stub. For columns CODART, XXDESC and TS, only CODART is dispatched.
            If Not myTab.Columns(i).ColumnName.ToUpper.StartsWith("XX") And
              myTab.Columns(i).ColumnName.ToUpper <> "TS" Then
              ' The Case label is uppercased to match the generated Select on ColumnName.ToUpper,
              ' while the stub name keeps the column's own casing.
              strFunctionBeforeColumn &= "     Case """ & myTab.Columns(i).ColumnName.ToUpper & """: " & "BeforeColUpdate_" & myTab.TableName & "_" & myTab.Columns(i).ColumnName & "(sender, e)" & ControlChars.CrLf

              ' Per-column stubs have an empty Try body and are named Before here; the Replace
              ' below also gives them their After names.
              strFunctionAfterColumn &= "Public Overridable Sub BeforeColUpdate_" & myTab.TableName & "_" & myTab.Columns(i).ColumnName & "(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)" & ControlChars.CrLf
              strFunctionAfterColumn &= " Try" & ControlChars.CrLf
              strFunctionAfterColumn &= "" & ControlChars.CrLf
              strFunctionAfterColumn &= "" & ControlChars.CrLf
              ' Generated Catch either throws an NTSException or raises a remote event, depending
              ' on GestErrorCallThrow; the dispatcher uses the same pattern.
              strFunctionAfterColumn &= " Catch ex As Exception" & ControlChars.CrLf
              strFunctionAfterColumn &= "   '--------------------------------------------------------------" & ControlChars.CrLf
              strFunctionAfterColumn &= "   If GestErrorCallThrow() Then " & ControlChars.CrLf
              strFunctionAfterColumn &= "     Throw New NTSException(GestError(ex, Me, """", oApp.InfoError, """", False))" & ControlChars.CrLf
              strFunctionAfterColumn &= "   Else " & ControlChars.CrLf
              strFunctionAfterColumn &= "     ThrowRemoteEvent(New NTSEventArgs("""", GestError(ex, Me, """", oApp.InfoError, """", False)))" & ControlChars.CrLf
              strFunctionAfterColumn &= "   End If " & ControlChars.CrLf
              strFunctionAfterColumn &= "   '--------------------------------------------------------------" & ControlChars.CrLf
              strFunctionAfterColumn &= " End Try" & ControlChars.CrLf
              strFunctionAfterColumn &= "End Sub" & ControlChars.CrLf & ControlChars.CrLf
            End If
          Next

          strFunctionBeforeColumn &= "   End Select" & ControlChars.CrLf
          strFunctionBeforeColumn &= " Catch ex As Exception" & ControlChars.CrLf
          strFunctionBeforeColumn &= "   '--------------------------------------------------------------" & ControlChars.CrLf
          strFunctionBeforeColumn &= "   If GestErrorCallThrow() Then " & ControlChars.CrLf
          strFunctionBeforeColumn &= "     Throw New NTSException(GestError(ex, Me, """", oApp.InfoError, """", False))" & ControlChars.CrLf
          strFunctionBeforeColumn &= "   Else " & ControlChars.CrLf
          strFunctionBeforeColumn &= "     ThrowRemoteEvent(New NTSEventArgs("""", GestError(ex, Me, """", oApp.InfoError, """", False)))" & ControlChars.CrLf
          strFunctionBeforeColumn &= "   End If " & ControlChars.CrLf
          strFunctionBeforeColumn &= "   '--------------------------------------------------------------" & ControlChars.CrLf
          strFunctionBeforeColumn &= " End Try" & ControlChars.CrLf
          strFunctionBeforeColumn &= "End Sub" & ControlChars.CrLf

          ' The Before dispatcher and its stubs are joined, then copied to serve as the template
          ' for the After half.
          strFunctionBeforeColumn &= ControlChars.CrLf & ControlChars.CrLf & strFunctionAfterColumn
          strFunctionAfterColumn = strFunctionBeforeColumn

          ' Renames every occurrence, including the Case dispatch calls and the stub declarations.
          strFunctionAfterColumn = strFunctionAfterColumn.Replace("BeforeColUpdate_", "AfterColUpdate_")
          ' Swaps the equality guard for the After logic: consume the "COLNAME;" marker and
          ' return, or otherwise set bPrinIvaHasChanges, raise GRIAGG with "Table§Column" and end
          ' the row edit. The search text must match the lines built for the Before guard exactly,
          ' spacing included, or the guard is left as is.
          strFunctionAfterColumn = strFunctionAfterColumn.Replace("   If ValoriUguali(e.ProposedValue.ToString, e.Row(e.Column.ColumnName).ToString) Then " & ControlChars.CrLf &
                                                                  "     strPrevCelValue = e.Column.ColumnName.ToUpper & "";""" & ControlChars.CrLf &
                                                                  "     Return" & ControlChars.CrLf &
                                                                  "   End If" & ControlChars.CrLf,
                                                                  "   If strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & "";"") > -1 Then" & ControlChars.CrLf &
                                                                  "       strPrevCelValue = strPrevCelValue.Remove(strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & "";""), e.Column.ColumnName.ToUpper.Length + 1)" & ControlChars.CrLf &
                                                                  "       Return" & ControlChars.CrLf &
                                                                  "   End If" & ControlChars.CrLf & ControlChars.CrLf &
                                                                  "   bPrinIvaHasChanges = True" & ControlChars.CrLf &
                                                                  "   ThrowRemoteEvent(New NTSEventArgs(""GRIAGG"", e.Column.Table.TableName & ""§"" & e.Column.ColumnName))" & ControlChars.CrLf &
                                                                  "   e.Row.EndEdit()" & ControlChars.CrLf &
                                                                  "   e.Row.EndEdit()")
          ' Final per-table layout: Before dispatcher, Before stubs, dashed separator, After
          ' dispatcher, After stubs.
          strFunctionBeforeColumn &= ControlChars.CrLf & ControlChars.CrLf & "'-------------------------------------" & ControlChars.CrLf & ControlChars.CrLf & strFunctionAfterColumn

          strFunction &= strFunctionBeforeColumn
          ' Registers the table so that later siblings and deeper calls skip it.
          strOldTab &= myTab.TableName & "§"
        End If
      End If
    Next
    ' The file is named after myTab, which is the table last read in this call's loop.
    If strFunction <> "" Then
      ' False makes the writer overwrite any previous file of the same name.
      Dim objSW As New IO.StreamWriter(oApp.AscDir & "\NTSCREAFUNZIONI_" & myTab.TableName & ".LOG", False)
      objSW.Write(strFunction)
      objSW.Flush()
      objSW.Close()
      oApp.MsgBoxErr(oApp.Tr(Me, 127791414069375000, "Finito. Scritto |" & oApp.AscDir & "\NTSCREAFUNZIONI_" & myTab.TableName & ".LOG|"))
    Else
      ' Only the top-level call reports that nothing was found; nested calls with no tables stay
      ' silent.
      If ctrlStart.Equals(Me) Then
        oApp.MsgBoxErr(oApp.Tr(Me, 127791413808437500, "Finito. Non è stata trovata nessuna tabella nel Child."))
      End If
    End If
  End Sub
  ''' <summary>
  ''' Appends one XML element per recognised control to strTesto, which is ByRef and shared with the
  ''' recursive calls. Only the top-level call, where ctrlStart is Me, writes the header, the
  ''' closing tags and the file.
  ''' </summary>
  Private Sub NTSMakeHelp(ByVal ctrlStart As System.Windows.Forms.Control, ByRef strTesto As String)
    Dim myTab As New System.Data.DataTable()
    Dim myRows() As System.Data.DataRow
    Dim i As Integer = 0
    Dim ii As Integer
    Dim z As Integer = 0
    Dim objSW As IO.StreamWriter
    Dim objGridView As NTSGridView
    Dim strControlText As String = ""
    Dim strNoteManuali As String = ""
    Dim strTextItem As String = ""
    Dim tabItem As New DataTable
    Dim isChildForm As Boolean = False

    If ctrlStart.Equals(Me) Then
      oApp.MsgBoxInfo(CType(Me.FindForm(), FRM__CHIL).oApp.Tr(Me, 127791222127968750, "Attenzione: questo comando deve essere eseguito senza aver impostato configurazioni particolari con la GCTL, diversamente può dare errore"))
      strControlText = Me.Text
      ' Anything from the first "<" in the form caption onward is cut off before it goes into the
      ' text element.
      If strControlText.IndexOf("<") > -1 Then strControlText = strControlText.Substring(0, strControlText.IndexOf("<"))

      strTesto = "<?xml version=""1.0""?>" & ControlChars.CrLf
      strTesto &= "<?xml-stylesheet type=""text/xsl"" href=""style.xsl""?>" & ControlChars.CrLf

      strTesto &= "<doc>" & ControlChars.CrLf
      strTesto &= "<name>" & strClasse & "</name>" & ControlChars.CrLf
      strTesto &= "<text>" & strControlText & "</text>" & ControlChars.CrLf
      strTesto &= "<id></id>" & ControlChars.CrLf
      strTesto &= "<image>./images/" & strNomeFile & "_" & strClasse & ".jpg</image>" & ControlChars.CrLf
      strTesto &= "<value> </value>" & ControlChars.CrLf
      strTesto &= "<controls>" & ControlChars.CrLf
    End If


    ' Scratch table used only to sort this container's direct children by position.
    myTab.Columns.Add("Top", GetType(Integer))
    myTab.Columns.Add("Left", GetType(Integer))
    myTab.Columns.Add("Ctrl", GetType(System.Windows.Forms.Control))
    myTab.Columns.Add("Name", GetType(String))
    ' Children of checkbox or DataGridView containers are not listed.
    If ctrlStart.GetType().ToString.IndexOf("CheckBox") > -1 Or ctrlStart.GetType().ToString.IndexOf("DataGridView") > -1 Then
    Else
      For i = 0 To ctrlStart.Controls.Count - 1
        If (ctrlStart.Controls(i).GetType().ToString = "DevExpress.XtraBars.BarDockControl") Then
          ' Menu items come from Manager rather than the dock, so only the first BarDockControl
          ' per call is kept, which stops the menu from being listed once per dock.
          If isChildForm = False Then
            isChildForm = True
            ' Positions are rounded to tens so that controls a few pixels apart count as one row.
            ' Math.Round rounds halves to even: Top 47 gives 50, Top 44 gives 40, and Top 45 (4.5)
            ' gives 40.
            myTab.Rows.Add(Math.Round(CDbl(CDec(ctrlStart.Controls(i).Top / 10))) * 10, Math.Round(CDbl(CDec(ctrlStart.Controls(i).Left / 10))) * 10, ctrlStart.Controls(i), ctrlStart.Controls(i).Name)
          End If
        Else
          myTab.Rows.Add(Math.Round(CDbl(CDec(ctrlStart.Controls(i).Top / 10))) * 10, Math.Round(CDbl(CDec(ctrlStart.Controls(i).Left / 10))) * 10, ctrlStart.Controls(i), ctrlStart.Controls(i).Name)
        End If
      Next
      myTab.AcceptChanges()

      Dim sSubTipo As String

      ' Sorting by Top, then Left, gives top-to-bottom, left-to-right reading order.
      myRows = myTab.Select(Nothing, "Top, Left")

      For i = 0 To myRows.Length - 1
        sSubTipo = CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType().ToString
        ' Matches the exact full type name, so other types fall to Case Else and are only recursed
        ' into.
        Select Case sSubTipo

          Case "SytaVan.NTSTextBoxNum", "SytaVan.NTSTextBoxStr", "SytaVan.NTSTextBoxData", "SytaVan.NTSCheckBox", "SytaVan.NTSRadioButton", "SytaVan.NTSButton", "SytaVan.NTSMemoBox"
            ' Buttons use their caption, radio buttons and checkboxes use NTSText.strNomeCampo,
            ' and the remaining editors use strNomeCampo.
            If CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType().ToString.IndexOf("NTSButton") > -1 Then
              strControlText = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSButton).Text
            Else
              If CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType().ToString.IndexOf("NTSRadioButton") > -1 Then
                strControlText = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSRadioButton).NTSText.strNomeCampo
              Else
                If CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType().ToString.IndexOf("NTSCheckBox") > -1 Then
                  strControlText = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSCheckBox).NTSText.strNomeCampo
                Else
                  If CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType().ToString.IndexOf("NTSMemoBox") > -1 Then
                    strControlText = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSMemoBox).strNomeCampo
                  Else
                    strControlText = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSTextBox).strNomeCampo
                  End If
                End If
              End If
            End If
            ' Only angle brackets are replaced in label text; combo and list items below go
            ' through SecurityElement.Escape instead.
            strControlText = strControlText.Replace("<", "?").Replace(">", "?")
            strTesto &= "<control name=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).Name & """ type=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType.ToString & """ text=""" & strControlText & """>" & ControlChars.CrLf
            strTesto &= "<value> </value>" & ControlChars.CrLf
            strTesto &= "</control>" & ControlChars.CrLf
          Case "SytaVan.NTSComboBox"
            strControlText = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSComboBox).strNomeCampo
            strControlText = strControlText.Replace("<", "?").Replace(">", "?")
            strTesto &= "<control name=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).Name & """ type=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType.ToString & """ text=""" & strControlText & """>" & ControlChars.CrLf
            strTesto &= "<value> </value>" & ControlChars.CrLf
            ' The combo's DataSource is read as a table with "cod" and "val" columns, which give
            ' each item's code and its quoted display text.
            tabItem = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSComboBox).DataSource
            For ii = 0 To tabItem.Rows.Count - 1
              strTesto &= "<item cod=""" & System.Security.SecurityElement.Escape(tabItem.Rows(ii)("cod").ToString) & """ text=""'" & System.Security.SecurityElement.Escape(tabItem.Rows(ii)("val").ToString) & "'"">" & ControlChars.CrLf
              strTesto &= "<value> </value>" & ControlChars.CrLf
              strTesto &= "</item>" & ControlChars.CrLf
            Next
            strTesto &= "</control>" & ControlChars.CrLf
          Case "SytaVan.NTSListBox"
            strControlText = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSListBox).strNomeCampo
            strControlText = strControlText.Replace("<", "?").Replace(">", "?")
            strTesto &= "<control name=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).Name & """ type=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType.ToString & """ text=""" & strControlText & """>" & ControlChars.CrLf
            strTesto &= "<value> </value>" & ControlChars.CrLf
            tabItem = CType(CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSListBox).DataSource, DataTable)
            For ii = 0 To tabItem.Rows.Count - 1
              strTesto &= "<item cod=""" & System.Security.SecurityElement.Escape(tabItem.Rows(ii)("cod").ToString) & """ text=""'" & System.Security.SecurityElement.Escape(tabItem.Rows(ii)("val").ToString) & "'"">" & ControlChars.CrLf
              strTesto &= "<value> </value>" & ControlChars.CrLf
              strTesto &= "</item>" & ControlChars.CrLf
            Next
            strTesto &= "</control>" & ControlChars.CrLf
          Case "System.Windows.Forms.TabControl"
            strTesto &= "<control name=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).Name & """ type=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType.ToString & """ text=""Cartelle di navigazione"">" & ControlChars.CrLf
            strTesto &= "<value> </value>" & ControlChars.CrLf
            ' Each tab page's text is used both as the item code and as its text.
            For ii = 0 To CType(myRows(i)("Ctrl"), System.Windows.Forms.TabControl).TabCount - 1
              strTesto &= "<item cod=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.TabControl).TabPages(ii).Text & """ text=""'" & CType(myRows(i)("Ctrl"), System.Windows.Forms.TabControl).TabPages(ii).Text() & "'"">" & ControlChars.CrLf
              strTesto &= "<value> </value>" & ControlChars.CrLf
              strTesto &= "</item>" & ControlChars.CrLf
            Next
            strTesto &= "</control>" & ControlChars.CrLf
          Case "DevExpress.XtraBars.BarDockControl"
            ' Menu entries go into strNoteManuali, which is local to this call, so only the
            ' top-level call's menu text reaches the output.
            For ii = 0 To Manager.Bars.Count - 1
              For z = 0 To Manager.Bars(ii).ItemLinks.Count - 1
                ' Removing "&" drops the access-key marker from captions, so "&File" becomes
                ' "File".
                strNoteManuali &= "<control name=""" & Manager.Bars(ii).ItemLinks(z).Item.Name & """ text=""" & Manager.Bars(ii).ItemLinks(z).Caption.Replace("&", "") & """>" & ControlChars.CrLf &
                                  "<value> </value>" & ControlChars.CrLf & "</control>" & ControlChars.CrLf
                ' Submenus are expanded by NTSMakeHelp_MenuLoop with a "Menu caption SubM. "
                ' prefix, appending to the same notes text.
                If Manager.Bars(ii).ItemLinks(z).Item.GetType().ToString.IndexOf("BarSubItem") > -1 Then _
                  NTSMakeHelp_MenuLoop(CType(Manager.Bars(ii).ItemLinks(z).Item, BarSubItem), "Menu " & Manager.Bars(ii).ItemLinks(z).Caption.Replace("&", "") & " SubM. ", strNoteManuali)
              Next
            Next

          Case "SytaVan.NTSGrid"
            ' The grid element is named after its default view, and the view's columns are listed
            ' inside it.
            objGridView = CType(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), NTSGrid).DefaultView
            strTesto &= "<control name=""" & objGridView.Name & """ type=""" & CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType.ToString & """ text=""Griglia " & objGridView.strNomeCampo & """>" & ControlChars.CrLf
            strTesto &= "<value> </value>" & ControlChars.CrLf
            For ii = 0 To objGridView.Columns.Count - 1
              ' Columns with a blank caption or a name starting with XX are left out.
              If objGridView.Columns(ii).Caption.Trim <> "" And Not objGridView.Columns(ii).Name.ToUpper.StartsWith("XX") Then
                If CType(objGridView.Columns(ii), NTSGridColumn).NTSTipoColonna = "B" Then
                  tabItem = New DataTable
                  ' The column text is built in strControlText first, so if reading the combo
                  ' items fails partway, no half-written column reaches strTesto and a plain
                  ' column element is written instead.
                  Try
                    strControlText = "<column cod=""" & objGridView.Columns(ii).Name & """ text=""'" & objGridView.Columns(ii).Caption & "'"">" & ControlChars.CrLf
                    strControlText &= "<value> </value>" & ControlChars.CrLf
                    tabItem = CType(CType(CType(objGridView.Columns(ii), NTSGridColumn).ColumnEdit, NTSRepositoryItemComboBox).DataSource, DataTable)
                    For z = 0 To tabItem.Rows.Count - 1
                      strControlText &= "<item cod=""" & objGridView.Columns(ii).Name & "_" & System.Security.SecurityElement.Escape(tabItem.Rows(z)("cod").ToString) & """ text=""'" & System.Security.SecurityElement.Escape(tabItem.Rows(z)("val").ToString) & "'"">" & ControlChars.CrLf
                      strControlText &= "<value> </value>" & ControlChars.CrLf
                      strControlText &= "</item>" & ControlChars.CrLf
                    Next
                    strControlText &= "</column>" & ControlChars.CrLf
                    strTesto &= strControlText
                  Catch ex As Exception
                    strTesto &= "<column cod=""" & objGridView.Columns(ii).Name & """ text=""'" & objGridView.Columns(ii).Caption & "'"">" & ControlChars.CrLf
                    strTesto &= "<value> </value>" & ControlChars.CrLf
                    strTesto &= "</column>" & ControlChars.CrLf
                  End Try

                Else

                  strTesto &= "<column cod=""" & objGridView.Columns(ii).Name & """ text=""'" & objGridView.Columns(ii).Caption & "'"">" & ControlChars.CrLf
                  strTesto &= "<value> </value>" & ControlChars.CrLf
                  strTesto &= "</column>" & ControlChars.CrLf

                End If
              End If
            Next
            strTesto &= "</control>" & ControlChars.CrLf

          Case Else


        End Select
        ' Every container except grids is walked with the same strTesto, so nested controls appear
        ' after their parent's element rather than inside it.
        If CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).HasChildren _
            And CType(myRows(i)("Ctrl"), System.Windows.Forms.Control).GetType().ToString <> "SytaVan.NTSGrid" Then
          NTSMakeHelp(CType(myRows(i)("Ctrl"), System.Windows.Forms.Control), strTesto)
        End If
      Next

      If ctrlStart.Equals(Me) Then
        ' The file is only written if something was added after the opening controls tag or menu
        ' notes were collected.
        If Not strTesto.EndsWith("<controls>" & ControlChars.CrLf) OrElse strNoteManuali <> "" Then
          strTesto &= strNoteManuali & ControlChars.CrLf

          ' A fixed note_manuali entry always closes the list.
          strTesto &= "<control name=""note_manuali"" text=""ATTENZIONE"">" & ControlChars.CrLf
          strTesto &= "<value> </value>" & ControlChars.CrLf
          strTesto &= "</control>" & ControlChars.CrLf
          strTesto &= "</controls>" & ControlChars.CrLf
          strTesto &= "</doc>" & ControlChars.CrLf

          ' Overwrites AscDir\strNomeFile_strClasse.xml, the same base name the header uses for
          ' its image path.
          objSW = New IO.StreamWriter(oApp.AscDir & "\" & strNomeFile & "_" & strClasse & ".xml", False)
          objSW.Write(strTesto)
          objSW.Flush()
          objSW.Close()

          oApp.MsgBoxInfo(oApp.Tr(Me, 127791940686562500, "Finito. Scritto |" & oApp.AscDir & "\" & strNomeFile & "_" & strClasse & ".xml|"))
        Else
          oApp.MsgBoxInfo(oApp.Tr(Me, 127791941008125000, "Finito. Non è stato trovato nessun controllo nel Child."))
        End If
      End If
    End If

  End Sub
#End Region

End Class
