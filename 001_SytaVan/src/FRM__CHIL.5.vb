' Binds the form's NTS controls to a BindingSource, copies current-row values back into them,
' clears their bindings, handles custom system-menu messages in WndProc and writes a starter
' script file. A top-level call to NTSFormAddDataBinding with the form itself subscribes
' NTSDataBindingPositionChanged, binds each matching control, runs the table's position-changed
' script hook and refreshes the controls. After that, every position change refreshes the controls
' through NTSFormRefreshDataBinding and then runs the same script hook. WndProc handles its own
' command IDs before base processing and records the focused form when the application is
' deactivated.
#Region "Imports"

Imports SytaVan.CLN__STD
Imports System.Data.SqlClient
Imports System.IO

#End Region
Partial Public Class FRM__CHIL
  Inherits DevExpress.XtraEditors.XtraForm

#Region "Variables"

  'Attributi Statici

  'Costanti
  Public Const WM_ACTIVATEAPP As Integer = &H1C


  'Attributi Privati


  ''' <summary>
  ''' Cancella tutti i bindingsource dagli ntscontrols recursivamente
  ''' </summary>
  Public Sub NTSFormClearDataBinding(ByVal ctrlIn As Control)
    ' Walks the control tree depth-first. A nested call that throws is caught by each enclosing
    ' level, so the error is wrapped again by GestError on the way up.
    Try
      For Each ctrl As Control In ctrlIn.Controls
        ' Types are matched by their full name string, so only controls whose exact type is
        ' NTSGrid are detached. Grids with an empty Ext_DataSoruce keep their data source.
        If ctrl.GetType.ToString = "SytaVan.NTSGrid" Then
          If CType(ctrl, SytaVan.NTSGrid).Ext_DataSoruce <> "" Then
            CType(ctrl, SytaVan.NTSGrid).DataSource = Nothing
          End If
        End If
        If ctrl.DataBindings.Count > 0 Then
          ctrl.DataBindings.Clear()
        End If
        If ctrl.Controls.Count > 0 Then
          NTSFormClearDataBinding(ctrl)
        End If
      Next
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
    End Try

  End Sub


  ''' <summary>
  ''' Associa un bindingsource (del form) ai controlli del form stesso
  ''' </summary>
  ''' <param name="objSource">nome variabile a cui fare la binding (data table)</param>
  ''' <param name="ctrlIn">negli altri rami è di solito il nome del pellino dentro a cui si fa il recupero dei figli</param>
  Public Sub NTSFormAddDataBinding(ByRef objSource As BindingSource, ByVal ctrlIn As Control)
    ' Only the top-level call passes the form itself. Removing the handler before adding it keeps
    ' repeated calls from subscribing twice; removing a handler that was never added does nothing.
    If ctrlIn.Name = Me.Name Then
      RemoveHandler objSource.PositionChanged, AddressOf NTSDataBindingPositionChanged
      AddHandler objSource.PositionChanged, AddressOf NTSDataBindingPositionChanged
    End If

    ' Each child has its own Try with an empty Catch, so a control that fails to bind is skipped
    ' and the loop goes on with the next one.
    For Each ctrl As Control In ctrlIn.Controls
      Try
        ' A control is bound only when its field name is set. Check boxes and radio buttons bind
        ' through their NTSText member, not through the control itself.
        Select Case ctrl.GetType.ToString
          Case "SytaVan.NTSTextBoxNum"
            If CType(ctrl, SytaVan.NTSTextBoxNum).NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSTextBoxNum).NTSBinding(objSource)
            End If
          Case "SytaVan.NTSTextBoxStr"
            If CType(ctrl, SytaVan.NTSTextBoxStr).NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSTextBoxStr).NTSBinding(objSource)
            End If
          Case "SytaVan.NTSTextBoxData"
            If CType(ctrl, SytaVan.NTSTextBoxData).NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSTextBoxData).NTSBinding(objSource)
            End If
          Case "SytaVan.NTSMemoBox"
            If CType(ctrl, SytaVan.NTSMemoBox).NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSMemoBox).NTSBinding(objSource)
            End If
          Case "SytaVan.NTSLabel"
            If CType(ctrl, SytaVan.NTSLabel).NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSLabel).NTSBinding(objSource)
            End If
          Case "SytaVan.NTSCheckBox"
            If CType(ctrl, SytaVan.NTSCheckBox).NTSText.NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSCheckBox).NTSText.NTSBinding(objSource)
            End If
          Case "SytaVan.NTSRadioButton"
            If CType(ctrl, SytaVan.NTSRadioButton).NTSText.NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSRadioButton).NTSText.NTSBinding(objSource)
            End If
          Case "SytaVan.NTSComboBox"
            If CType(ctrl, SytaVan.NTSComboBox).NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSComboBox).NTSBinding(objSource)
            End If
          Case "SytaVan.NTSListBox"
            If CType(ctrl, SytaVan.NTSListBox).NTSDbField <> "" Then
              CType(ctrl, SytaVan.NTSListBox).NTSBinding(objSource)
            End If
          Case "SytaVan.NTSGrid"
            If CType(ctrl, SytaVan.NTSGrid).Ext_DataSoruce <> "" Then
              ' objSource.DataSource must be a DataTable. If it is not, the cast throws and the
              ' empty Catch skips this grid.
              Dim strTexNome As String = CType(objSource.DataSource, DataTable).TableName.ToUpper

              ' Names are compared in upper case, so an Ext_DataSoruce of "testa" matches a table
              ' named "TESTA".
              If CType(ctrl, SytaVan.NTSGrid).Ext_DataSoruce.ToUpper = strTexNome Then
                CType(ctrl, SytaVan.NTSGrid).DataSource = objSource
              End If
            End If
          ' Only types not listed above are searched for children. A matched control, such as a
          ' grid, is never descended into.
          Case Else
            If ctrl.Controls.Count > 0 Then
              NTSFormAddDataBinding(objSource, ctrl)
            End If
        End Select
      Catch ex As Exception
      End Try
    Next

    If ctrlIn.Name = Me.Name Then
      ' The hook name is the table name plus a suffix: table "TESTA" gives
      ' "TESTA_NTSDataBindingPositionChanged", and the current Position is passed with it. This
      ' line is outside the Try, so its errors propagate without being wrapped by GestError.
      NTSScriptExec(CType(objSource.DataSource, DataTable).TableName.ToString & "_NTSDataBindingPositionChanged", Me, objSource.Position)
    End If
    Try
      If ctrlIn.Name = Me.Name Then
        ' An empty source, where Current is Nothing, skips the initial refresh.
        If Not objSource.Current Is Nothing Then
          NTSFormRefreshDataBinding(Me)
        End If
      End If
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
    End Try
  End Sub

  ''' <summary>
  ''' Carica tutti le binding dei figli 
  ''' </summary>
  Public Sub NTSFormRefreshDataBinding(ByVal ctrlIn As Control)
    Dim strValore As String = ""
    Dim strCampo As String = ""
    Try
      For Each ctrl As Control In ctrlIn.Controls

        'Resync sui campi
        If ctrl.DataBindings.Count > 0 And Not ctrl.Visible And ctrl.Name <> "" Then
          ' Only controls that have bindings, are not visible and have a name are rewritten from
          ' the current row. Only their first binding is read.
          Dim strLabel As String = ctrl.Name
          ' The binding's DataSource is assigned to a BindingSource variable. If it is another
          ' kind of object, the conversion throws and the outer Catch wraps the error.
          Dim srcNTSBinding As System.Windows.Forms.BindingSource = ctrl.DataBindings(0).DataSource
          If Not srcNTSBinding.Current Is Nothing Then
            Dim objVoceBinding As BindingMemberInfo = ctrl.DataBindings(0).BindingMemberInfo
            strCampo = objVoceBinding.BindingField
            Try
              ' Reading a column that the table lacks throws. For controls flagged EXT, the Catch
              ' then adds the missing column: Decimal for numeric boxes, Date for date boxes and
              ' String for the other listed types.
              strValore = NTSCStr(srcNTSBinding.Current(strCampo))
            Catch ex As Exception
              Select Case ctrl.GetType.ToString
                Case "SytaVan.NTSTextBoxStr"
                  If CType(ctrl, SytaVan.NTSTextBoxStr).EXT Then
                    CType(srcNTSBinding.DataSource, DataTable).Columns.Add(strCampo, GetType(String))
                  End If
                Case "SytaVan.NTSTextBoxNum"
                  If CType(ctrl, SytaVan.NTSTextBoxNum).EXT Then
                    CType(srcNTSBinding.DataSource, DataTable).Columns.Add(strCampo, GetType(Decimal))
                  End If
                Case "SytaVan.NTSTextBoxData"
                  If CType(ctrl, SytaVan.NTSTextBoxData).EXT Then
                    CType(srcNTSBinding.DataSource, DataTable).Columns.Add(strCampo, GetType(Date))
                  End If
                Case "SytaVan.NTSMemoBox"
                  If CType(ctrl, SytaVan.NTSMemoBox).EXT Then
                    CType(srcNTSBinding.DataSource, DataTable).Columns.Add(strCampo, GetType(String))
                  End If
                Case "SytaVan.NTSLabel"
                  If CType(ctrl, SytaVan.NTSLabel).EXT Then
                    CType(srcNTSBinding.DataSource, DataTable).Columns.Add(strCampo, GetType(String))
                  End If
                Case "SytaVan.NTSComboBox"
                  If CType(ctrl, SytaVan.NTSComboBox).EXT Then
                    CType(srcNTSBinding.DataSource, DataTable).Columns.Add(strCampo, GetType(String))
                  End If
                Case "SytaVan.NTSListBox"
                  If CType(ctrl, SytaVan.NTSListBox).EXT Then
                    CType(srcNTSBinding.DataSource, DataTable).Columns.Add(strCampo, GetType(String))
                  End If
              End Select
            End Try
            ' When the column is still missing (a non-EXT control of a listed type), the read
            ' below throws again and goes to the outer Catch. Check boxes and radio buttons have
            ' no case here and are left unchanged.
            Select Case ctrl.GetType.ToString
              Case "SytaVan.NTSTextBoxStr"
                CType(ctrl, SytaVan.NTSTextBoxStr).Text = NTSCStr(srcNTSBinding.Current(strCampo))
              Case "SytaVan.NTSTextBoxNum"
                Dim dec As Decimal = NTSCDec(srcNTSBinding.Current(strCampo))
                ' Numbers are formatted with the control's strFormat. For example, 12.5 with
                ' "0.00" becomes "12.50", using the current culture's decimal separator.
                CType(ctrl, SytaVan.NTSTextBoxNum).Text = dec.ToString(CType(ctrl, SytaVan.NTSTextBoxNum).strFormat)
              Case "SytaVan.NTSTextBoxData"
                CType(ctrl, SytaVan.NTSTextBoxData).Text = NTSCStr(srcNTSBinding.Current(strCampo))
              Case "SytaVan.NTSMemoBox"
                CType(ctrl, SytaVan.NTSMemoBox).Text = NTSCStr(srcNTSBinding.Current(strCampo))
              Case "SytaVan.NTSLabel"
                CType(ctrl, SytaVan.NTSLabel).Text = NTSCStr(srcNTSBinding.Current(strCampo))
              Case "SytaVan.NTSComboBox"
                ' Combo and list boxes get the value as a string through SelectedValue, not
                ' through Text.
                CType(ctrl, SytaVan.NTSComboBox).SelectedValue = NTSCStr(srcNTSBinding.Current(strCampo))
              Case "SytaVan.NTSListBox"
                CType(ctrl, SytaVan.NTSListBox).SelectedValue = NTSCStr(srcNTSBinding.Current(strCampo))
            End Select
          End If

        End If

        ' A control whose type name contains any of these substrings is not descended into, even
        ' when it has children. Every other container with children is refreshed recursively.
        If ctrl.Controls.Count > 0 AndAlso (ctrl.GetType.ToString.IndexOf("NTSTextBox") <> -1 _
 OrElse ctrl.GetType.ToString.IndexOf("NTSMemoBox") <> -1 _
 OrElse ctrl.GetType.ToString.IndexOf("NTSLabel") <> -1 _
 OrElse ctrl.GetType.ToString.IndexOf("NTSComboBox") <> -1 _
 OrElse ctrl.GetType.ToString.IndexOf("NTSTextBox") <> -1 _
 OrElse ctrl.GetType.ToString.IndexOf("NTSListBox") <> -1 _
 OrElse ctrl.GetType.ToString.IndexOf("NTSGrid") <> -1) Then

        ElseIf ctrl.Controls.Count > 0 Then
          NTSFormRefreshDataBinding(ctrl)
        End If
      Next
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
    End Try
  End Sub

  ''' <summary>
  ''' Controls are refreshed before the script hook runs. The hook still runs when Current is
  ''' Nothing, and only the refresh is skipped.
  ''' </summary>
  Public Sub NTSDataBindingPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      If Not CType(sender, System.Windows.Forms.BindingSource).Current Is Nothing Then
        NTSFormRefreshDataBinding(Me)
      End If
      NTSScriptExec(CType(CType(sender, System.Windows.Forms.BindingSource).DataSource, DataTable).TableName.ToString & "_NTSDataBindingPositionChanged", Me, CType(sender, System.Windows.Forms.BindingSource).Position)
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
    End Try
  End Sub

  <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
  Protected Overloads Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
    Dim strParam() As String
    Dim oParamChild As CLE__CLDP

    ' The pending grid is disposed on the first message of any kind and the field is cleared, so
    ' disposal happens once.
    If Not oGridToDestroy Is Nothing Then
      oGridToDestroy.Dispose()
      oGridToDestroy = Nothing
    End If

    If m.Msg = WM_SYSCOMMAND Then
      Dim wpar As IntPtr
      wpar = m.WParam
      Select Case wpar.ToInt32
        Case WM_RUNCHILDVB6
          ' Only the form named FRMMENU acts on this. The parameter string must hold at least six
          ' '|'-separated fields, or indexing throws; "A|B|C|D|E|F" passes A to D first and E, F
          ' later. The string is cleared before RunChild, so it is consumed once.
          If Not oMenu Is Nothing And Me.Name = "FRMMENU" Then
            If oMenu.strVb6Param <> "" Then
              strParam = oMenu.strVb6Param.Split("|"c)
              oMenu.strVb6Param = ""
              oMenu.RunChild(strParam(0), strParam(1), strParam(2), strParam(3), "", "", Nothing, strParam(4), strParam(5), True)
            End If
          End If
        Case SC_CLOSE
          ' Exit Sub skips MyBase.WndProc, so the default handling of this close command does not
          ' also run.
          Close()
          Exit Sub
        Case IDM_SHOWMENU
          If Not oMenu Is Nothing Then
            oMenu.ShowMenu()
          End If
        Case IDM_SHOWKEYBOARD
          'Prova ad utilizzare la tastiera virtuale
          Try
            ' TabTip is tried first. If starting it throws, osk is tried, and a failure there is
            ' ignored.
            System.Diagnostics.Process.Start("TabTip")
          Catch
            Try
              System.Diagnostics.Process.Start("osk")
            Catch
            End Try
          End Try

        Case IDM_ARROTOLA
          ' A zero bArrotolato calls Arrotola; any other value calls Srotola.
          If bArrotolato = 0 Then
            Arrotola()
          Else
            Srotola()
          End If

        Case IDM_GREG
          If UserIsAdmin(oApp.User.Gruppo) Then
            oParamChild = New CLE__CLDP
            oParamChild.Ditta = DittaCorrente
            ' The parameter is "BS" plus strNomeFile without its first two characters, with '_'
            ' changed to '-'. For example, "XY__ABCD" gives "BS--ABCD".
            oParamChild.strPar1 = "BS" & strNomeFile.Substring(2).Replace("_", "-")
            oMenu.RunChild("SytaVan", "FRM__GREG", "", DittaCorrente, "", _
                           "BN__GREG", oParamChild, "", True, True)
          Else
            oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222127812500, "L'accesso al 'Registro di Business' è consentito solo agli amministratori"))
          End If
          ' Both the admin and non-admin branches leave without calling MyBase.WndProc.
          Exit Sub

        Case IDM_UICF
          If UserIsAdmin(oApp.User.Gruppo) Then
            oParamChild = New CLE__CLDP
            oParamChild.Ditta = DittaCorrente
            ' Unlike the IDM_GREG case, the file name is passed unchanged.
            oParamChild.strPar1 = strNomeFile
            oMenu.RunChild("SytaVan", "FRM__UICF", "", DittaCorrente, "", _
                           "BN__UICF", oParamChild, "", True, True)
          Else
            oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128401168759200000, "L'accesso al 'Configuratore user interface' è consentito solo agli amministratori"))
          End If
          Exit Sub

        Case IDM_VERFILE
          GetFileVersion(False)
        Case IDM_EDITING
          ' Sends Shift+Ctrl+Alt+F10 to this form's own handle.
          NTSSendKeys.SendWait(Me.Handle, "+^%{F10}")
        Case IDM_SHOWDATATABLE
          ShowDatatable()
        Case IDM_SHOWQUERY
          ' A non-admin gets the message and returns before base processing.
          If Not UserIsAdmin(oApp.User.Gruppo) Then
            oApp.MsgBoxErr(oApp.Tr(Me, 129054315200048828, "Funzione abilitata solo per amministratori"))
            Exit Sub
          End If
          ' When queries are not already logged to file, each in-memory buffer is written out.
          ' Each file is deleted first, so opening it in append mode leaves only the buffer's
          ' contents. File.Delete does not throw when the file is missing.
          If Not oApp.bWriteQueryInLogFile Then
            File.Delete(oApp.Dir & "\QueryPrc_" & oApp.User.Nome & ".log")
            Dim sw As New StreamWriter(oApp.Dir & "\QueryPrc_" & oApp.User.Nome & ".log", True)
            sw.Write(oApp.strQueryLogFilePrc)
            sw.Flush()
            sw.Close()
            File.Delete(oApp.Dir & "\QueryAz_" & oApp.User.Nome & ".log")
            Dim sw2 As New StreamWriter(oApp.Dir & "\QueryAz_" & oApp.User.Nome & ".log", True)
            sw2.Write(oApp.strQueryLogFile)
            sw2.Flush()
            sw2.Close()
          End If
          ' Both logs are opened whether or not they were just rewritten.
          NTSProcessStart("notepad", oApp.Dir & "\QueryPrc_" & oApp.User.Nome & ".log")
          NTSProcessStart("notepad", oApp.Dir & "\QueryAz_" & oApp.User.Nome & ".log")
        Case IDM_HELP
          Dim strHelp As String = ""
          ' Lists the mouse and key gestures for control configuration, editing layout and
          ' creating the ui.NTS structure.
          strHelp = "Sul controllo CTRL+SHIFT+CLICK SX:                    configuraz. controllo" & vbCrLf & _
          "In griglia       CTRL+CLICK SX:                                menu configuraz. griglia " & vbCrLf & _
          "In editing      CLICK SX in alto a SX del controllo:    sposta " & vbCrLf & _
          "In editing      CLICK SX in basso a DX del controllo: ridimensiona " & vbCrLf & _
          "In editing      CTRL + CLICK SX:                               layout controllo " & vbCrLf & _
          "Sviluppatori  CTRL+ALT+SHIFT+F11:                    crea struttura file ui.NTS"
          oApp.MsgBoxInfo(strHelp)
        Case Else
      End Select
    End If

    ' Every message reaches base processing unless a case above returned early.
    MyBase.WndProc(m)

    If m.Msg = WM_ACTIVATEAPP Then
      Dim wpar As IntPtr
      wpar = m.WParam
      ' For WM_ACTIVATEAPP, a zero WParam means the application is losing activation. The focused
      ' non-menu form is then stored as "strNomeFile|Name|nIstance".
      If Not CBool(wpar.ToInt64) Then
        If Not oMenu Is Nothing Then
          If Me.Name <> "FRMMENU" And Me.ContainsFocus Then
            oMenu.strFormActiveWhenAppLostFocus = strNomeFile & "|" & Me.Name & "|" & nIstance.ToString
          End If
        End If
      End If
    End If

  End Sub

  Private Sub NTSMakeScriptFile()
    Dim strScript As String = ""
    Dim strNomeFileScriptFile As String
    Try

      ' The file is named after the form's assembly name in upper case with extension .NTS, placed
      ' in oApp.AscDir.
      strNomeFileScriptFile = oApp.AscDir & "\" & Me.GetType.Assembly.GetName.Name.ToString.ToUpper & ".NTS"

      ' Builds an XML wrapper whose CDATA section holds VB script source. The second reference
      ' replaces the first two characters of the assembly name with "BE", so "ABCD" gives
      ' "BECD.dll". The script class is named after the assembly plus "VBS". Its Exec dispatches
      ' only "InitControls" and returns Nothing.
      strScript = "<nts>" & vbCrLf & _
"<use_ assembly=""BN__SCTE.DLL""/>" & vbCrLf & _
vbCrLf & _
"<reference assembly=""" & Me.GetType.Assembly.GetName.Name.ToString.ToUpper & ".dll"" />" & vbCrLf & _
"<reference assembly=""BE" & Me.GetType.Assembly.GetName.Name.ToString.ToUpper.Substring(2) & ".dll"" />" & vbCrLf & _
vbCrLf & _
"<scriptCode><![CDATA[" & vbCrLf & _
vbCrLf & _
"Imports Microsoft.VisualBasic" & vbCrLf & _
"Imports System" & vbCrLf & _
"Imports System.Data" & vbCrLf & _
"Imports SytaVan.CLN__STD" & vbCrLf & _
"Imports SytaVan" & vbCrLf & _
"Imports SytaVan." & Me.GetType.Name & vbCrLf & _
"'Imports System.Data.SqlClient" & vbCrLf & _
vbCrLf & _
"Public Class " & Me.GetType.Assembly.GetName.Name.ToString.ToUpper & "VBS " & vbCrLf & _
"    Implements INT__SCRIPT" & vbCrLf & _
vbCrLf & _
"  Dim frmParent as FRM__CHIL '" & Me.GetType.Name & vbCrLf & _
vbCrLf & _
"  Public Function Exec(ByVal strCommand As String, byref oApp as Object, ByRef oIn As Object, ByRef oParam As Object) as Object Implements INT__SCRIPT.Exec" & vbCrLf & _
"    Try" & vbCrLf & _
vbTab & "    Select Case strCommand" & vbCrLf & _
"           Case ""InitControls"":         InitControls(oIn, oApp)" & vbCrLf & _
"           'Case ""edProva_Validated"": return edProva_Validated(oIn, oApp)" & vbCrLf & _
vbCrLf & _
vbTab & "    End Select" & vbCrLf & _
vbTab & "    Return Nothing" & vbCrLf & _
vbCrLf & _
"    Catch ex As Exception" & vbCrLf & _
"       Dim strErr As String = CLN__STD.GestError(ex, nothing, """", oApp.InfoError, oApp.ErrorLogFile, True)" & vbCrLf & _
"       Return Nothing" & vbCrLf & _
"    End Try" & vbCrLf & _
"  End Function" & vbCrLf & _
vbCrLf & _
" Sub InitControls(ByRef oIn As Object, ByRef oApp As Object)" & vbCrLf & _
"  Try" & vbCrLf & _
vbTab & "    frmParent = oIn" & vbCrLf & _
"     oapp.MsgboxInfo(""File " & Me.GetType.Assembly.GetName.Name.ToString.ToUpper & ".NTS istanziato"")" & vbCrLf & _
vbCrLf & _
"    Catch ex As Exception" & vbCrLf & _
"       Dim strErr As String = CLN__STD.GestError(ex, nothing, """", oApp.InfoError, oApp.ErrorLogFile, True)" & vbCrLf & _
"    End Try" & vbCrLf & _
"  End Sub" & vbCrLf & _
vbCrLf & _
"End Class" & vbCrLf & _
vbCrLf & _
"]]></scriptCode>" & vbCrLf & _
"</nts>"

      ' Append set to False overwrites any existing script file.
      Dim sw As New StreamWriter(strNomeFileScriptFile, False)
      sw.Write(strScript)
      sw.Flush()
      sw.Close()
      ' The file path is embedded in the text passed to oApp.Tr, so the confirmation message shows
      ' the full file name.
      oApp.MsgBoxInfo(oApp.Tr(Me, 128607544936406250, "File |" & strNomeFileScriptFile & "| creato correttamente"))
    Catch ex As Exception
      ' Errors are passed to GestError and not rethrown, unlike the binding methods, which wrap
      ' them in NTSException.
      Dim strErr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
    End Try
  End Sub


#End Region

End Class
