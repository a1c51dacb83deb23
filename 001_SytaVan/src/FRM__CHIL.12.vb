' Checks "out not equal" rules held in the form's dttGctlRestore table, where each rule names a
' control and a value that the control must not contain. GctlControllaOutNotEqual selects the
' active rules and asks GctlUiValue for each forbidden value, which is either the stored property
' value or a script result. It then compares that value with the control's current content, using
' a comparison chosen by control type. The first match shows a translated error and returns False;
' otherwise the result is True. Errors in either method are rethrown as NTSException through
' CLN__STD.GestError.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Threading

Imports DevExpress
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Repository
Imports DevExpress.XtraEditors.Repository

Imports BusinessLogic
Imports SytaVan.CLN__STD
Imports SytaVan.CLªDataBase

#End Region

Partial Public Class FRM__CHIL
  Inherits DevExpress.XtraEditors.XtraForm

#Region " Codice "
  '--------------------------------------------------------------------------------------------------
  ' GctlControllaOutNotEqual
  '--------------------------------------------------------------------------------------------------
  Public Function GctlControllaOutNotEqual(ByVal strCtrlName As String) As Boolean
        Dim dtrCtrl() As DataRow = Nothing, dtrRow() As DataRow
        Dim strValoreCtrlNew As String = "", intIndex As Integer = 0
        Dim grvCtrl As NTSGridView = Nothing, intFor As Integer = 0, strValoreAttuale As String = ""
    Try

            'se configurazione gestita da foxpro esco
            If CLN__STD.FRIENDLY = True Then Return True

            'verifico che nei controlli sia presente il controllo con valore attivo OUTNOTEQUAL
            If Me.dttGctlRestore.Rows.Count = 0 Then Return True

            ' A blank name checks the rules of every control, and a given name limits the check to
            ' that control's rules; rules whose ui_comboitem is STANDARD are always excluded.
            If strCtrlName.Trim = "" Then
                dtrCtrl = Me.dttGctlRestore.Select("ui_nomprop = 'OUTNOTEQUAL' AND ui_comboitem <> '" & "STANDARD" & "'")
            Else
                dtrCtrl = Me.dttGctlRestore.Select("ui_nomprop = 'OUTNOTEQUAL' AND ui_comboitem <> '" & "STANDARD" & "' AND ui_ctrlname = " & CLN__STD.CStrSQL(strCtrlName))
            End If

            'se non ci sono righe vuol dire che non è impostato il controllo: esco con esito positivo
            If dtrCtrl.Length = 0 Then Return True


            ' Rules are checked in the order Select returns them, and the loop stops at the first
            ' violation, so each call shows at most one message.
            For intIndex = 0 To dtrCtrl.Length - 1

                ' The forbidden value is ui_valprop, or the script result when ui_usascript is S;
                ' ui_ctrlname is passed only for the error text shown on a missing script result.
                strValoreAttuale = Me.GctlUiValue(dtrCtrl(intIndex)("ui_ctrlname").ToString(), dtrCtrl(intIndex)("ui_valprop").ToString(), dtrCtrl(intIndex)("ui_usascript").ToString(), dtrCtrl(intIndex)("ui_script").ToString())

                'Check valori non validi sul controllo con impostazione "Out NOT EQUAL"

                If dtrCtrl(intIndex)("ui_ctrlType").ToString().IndexOf("NTSGridView") > -1 Then
                    ' The grid rule applies only when the stored grid object's Name equals
                    ' ui_ctrlname; otherwise the rule is passed over.
                    If CType(dtrCtrl(intIndex)("ui_ctrl"), NTSGridView).Name = dtrCtrl(intIndex)("ui_ctrlname").ToString() Then
                        grvCtrl = CType(dtrCtrl(intIndex)("ui_ctrl"), NTSGridView)
                        ' A grid with no bound DataTable ends the whole check with True, so any
                        ' rules after it are not evaluated.
                        If CType(CType(grvCtrl.DataSource, BindingSource).DataSource, DataTable) Is Nothing Then Return True

                        ' Only rows added or modified since the last AcceptChanges are inspected;
                        ' unchanged and deleted rows are never tested.
                        dtrRow = CType(CType(grvCtrl.DataSource, BindingSource).DataSource, DataTable).Select(Nothing, Nothing, DataViewRowState.Added Or DataViewRowState.ModifiedCurrent)

                        For intFor = 0 To dtrRow.Length - 1
                            ' ui_gridcol is lowercased to find the grid column, and that column's
                            ' Name then indexes the DataRow.
                            strValoreCtrlNew = dtrRow(intFor)(grvCtrl.Columns(dtrCtrl(intIndex)("ui_gridcol").ToString.ToLower).Name).ToString
                            ' In columns whose strTipo is not N, an empty cell becomes null so it
                            ' can match a rule value of null; empty numeric cells stay empty.
                            If CType(grvCtrl.Columns(dtrCtrl(intIndex)("ui_gridcol").ToString.ToLower), NTSGridColumn).strTipo <> "N" And strValoreCtrlNew = "" Then
                                strValoreCtrlNew = "null"
                            End If
                            ' The grid comparison ignores case on both sides, e.g. a rule value of
                            ' NULL and an empty text cell both reduce to null and match.
                            If strValoreAttuale.ToLower = strValoreCtrlNew.ToLower Then
                                ' The message shows an empty string in place of the null marker.
                                oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222128281250, "Nella colonna '|" & grvCtrl.Columns(dtrCtrl(intIndex)("ui_gridcol").ToString.ToLower).Caption & "|' il valore deve essere diverso da '|" & IIf(strValoreAttuale = "null", "", strValoreAttuale).ToString & "|'"))
                                Return False
                            End If
                        Next
                    End If
                ElseIf dtrCtrl(intIndex)("ui_ctrlType").ToString().IndexOf("NTSMemo") > -1 Then

                    strValoreCtrlNew = CType(dtrCtrl(intIndex)("ui_ctrl"), NTSMemoBox).Text

                    ' Empty memo text becomes null, and the rule value is lowercased only when it
                    ' reads null in any case, so NULL matches an empty memo while other values
                    ' compare case-sensitively.
                    If strValoreCtrlNew = "" Then strValoreCtrlNew = "null"
                    If strValoreAttuale.ToLower = "null" Then strValoreAttuale = strValoreAttuale.ToLower

                    If strValoreAttuale = strValoreCtrlNew Then
                        oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128933545094488484, "Nel campo |'" & CType(dtrCtrl(intIndex)("ui_ctrl"), NTSMemoBox).strNomeCampo & "|' il valore deve essere diverso da '|" & IIf(strValoreAttuale = "null", "", strValoreAttuale).ToString & "|'"))
                        Return False
                    End If

                ElseIf dtrCtrl(intIndex)("ui_ctrlType").ToString().IndexOf("NTSComboBox") > -1 Then

                    ' The message is built before the test and used only on a match; the
                    ' comparison uses SelectedValue, not the displayed text.
                    strValoreCtrlNew = CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128933545333887996, "Nel campo |'" & CType(dtrCtrl(intIndex)("ui_ctrl"), NTSComboBox).strNomeCampo & "|' il valore deve essere diverso da '|" & strValoreAttuale & "|'")

                    If strValoreAttuale = CType(dtrCtrl(intIndex)("ui_ctrl"), NTSComboBox).SelectedValue Then oApp.MsgBoxErr(strValoreCtrlNew) : Return False

                ElseIf dtrCtrl(intIndex)("ui_ctrlType").ToString().IndexOf("NTSCheckBox") > -1 Then

                    strValoreCtrlNew = CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128933545414677518, "Nel campo |'" & CType(dtrCtrl(intIndex)("ui_ctrl"), NTSCheckBox).Text & "|' il valore deve essere diverso da '|" & strValoreAttuale & "|'")

                    ' The checkbox state is mapped to its NTSCheckValue or NTSUnCheckValue, and
                    ' that mapped value is what gets compared with the rule value.
                    If CType(dtrCtrl(intIndex)("ui_ctrl"), NTSCheckBox).Checked = True Then
                        If strValoreAttuale = CType(dtrCtrl(intIndex)("ui_ctrl"), NTSCheckBox).NTSCheckValue Then oApp.MsgBoxErr(strValoreCtrlNew) : Return False
                    Else
                        If strValoreAttuale = CType(dtrCtrl(intIndex)("ui_ctrl"), NTSCheckBox).NTSUnCheckValue Then oApp.MsgBoxErr(strValoreCtrlNew) : Return False
                    End If

                Else

                    ' All remaining controls are cast to NTSTextBox and dispatched on the full
                    ' runtime type name, so any type not listed here falls into Case Else.
                    Select Case dtrCtrl(intIndex)("ui_ctrl").GetType.ToString

                        Case "SytaVan.NTSTextBoxNum"
                            ' Both strings go through separator replacements and then NTSCDec, so
                            ' the two sides are compared as numbers, not as text.
                            If CLN__STD.NTSCDec(strValoreAttuale.Replace(",", ".").Replace(".", "")) = CLN__STD.NTSCDec(CType(dtrCtrl(intIndex)("ui_ctrl"), NTSTextBox).Text.Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator, ".").Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyGroupSeparator, "")) Then oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128934123050106115, "Nel campo |'" & CType(dtrCtrl(intIndex)("ui_ctrl"), NTSTextBox).strNomeCampo & "|' il valore deve essere diverso da '|" & IIf(strValoreAttuale = "null", "", strValoreAttuale).ToString & "|'")) : Return False

                        Case "SytaVan.NTSTextBoxData"

                            strValoreCtrlNew = CType(dtrCtrl(intIndex)("ui_ctrl"), NTSTextBox).Text
                            ' An empty date field matches a rule value that is empty, or null in
                            ' any letter case.
                            If strValoreCtrlNew = "" Then
                                If strValoreAttuale.ToLower = "null" Then strValoreAttuale = ""
                                If strValoreCtrlNew = strValoreAttuale Then oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128934124919009935, "Nel campo |'" & CType(dtrCtrl(intIndex)("ui_ctrl"), NTSTextBox).strNomeCampo & "|' il valore deve essere diverso da '|" & IIf(strValoreAttuale = "null", "", strValoreAttuale).ToString & "|'")) : Return False
                            End If
                            ' Fields not already rejected are compared as dates after NTSCDate
                            ' converts both strings.
                            If CLN__STD.NTSCDate(strValoreAttuale) = CLN__STD.NTSCDate(strValoreCtrlNew) Then oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128934123039071665, "Nel campo |'" & CType(dtrCtrl(intIndex)("ui_ctrl"), NTSTextBox).strNomeCampo & "|' il valore deve essere diverso da '|" & IIf(strValoreAttuale = "null", "", strValoreAttuale).ToString & "|'")) : Return False

                        Case Else

                            ' Any other text box gets the same null mapping as memo fields.
                            strValoreCtrlNew = CType(dtrCtrl(intIndex)("ui_ctrl"), NTSTextBox).Text
                            If strValoreCtrlNew = "" Then strValoreCtrlNew = "null"
                            If strValoreAttuale.ToLower = "null" Then strValoreAttuale = strValoreAttuale.ToLower
                            If strValoreAttuale = strValoreCtrlNew Then oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 128934123021475135, "Nel campo |'" & CType(dtrCtrl(intIndex)("ui_ctrl"), NTSTextBox).strNomeCampo & "|' il valore deve essere diverso da '|" & IIf(strValoreAttuale = "null", "", strValoreAttuale).ToString & "|'")) : Return False
                    End Select
                End If

        Next

        ' No selected rule was violated.
        Return True

    Catch ex As Exception

      ' Any error, including a failed cast of ui_ctrl to the expected control type, is passed to
      ' GestError and rethrown as NTSException.
      Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

    End Try

  End Function

  '--------------------------------------------------------------------------------------------------
  ' GctlUiValue
  '--------------------------------------------------------------------------------------------------
  Private Function GctlUiValue(ByVal strUiControl As String, ByVal strUiValprop As String, ByVal strUsaScript As String, ByVal strScript As String) As String
    Dim strRet As String
    Try
      ' The result defaults to the stored property value, which is kept when no script applies or
      ' when the script yields Nothing.
      strRet = strUiValprop

      ' The script runs only when the flag is exactly S, the script text is not blank and oScript
      ' is assigned.
      If strUsaScript = "S" Then
        If strScript.Trim <> "" Then
          If (Not Me.oScript Is Nothing) Then
            ' Exec receives oApp and this form, and its result is converted to String.
            Dim value As String = CStr(Me.oScript.Exec(strScript, Me.oApp, Me, Nothing))
            ' A Nothing result is reported to the user but is not raised as an error; the stored
            ' property value is returned instead.
            If value Is Nothing Then
              oApp.MsgBoxErr(CType(FindForm, FRM__CHIL).oApp.Tr(Me, 127791222130781250, "BN__CHILD.GctlUiValue:" & vbNewLine & _
                                            "E' stata impostata una opzione di configurazione del controllo '|" & strUiControl & "|' che richiama lo script '|" & strScript & "|':" & vbNewLine & _
                                            "tale script non è stato trovato oppure la funzione ha restituito 'Nothing'." & vbNewLine & _
                                            "Lo script verrà ignorato."))
            Else
              strRet = value
            End If
          End If
        End If
      End If

      Return strRet

    Catch ex As Exception

      Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

    End Try

  End Function

#End Region

End Class
