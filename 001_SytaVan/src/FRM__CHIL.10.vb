' Applies a table of UI rules to the controls of a FRM__CHIL form, one rule row at a time,
' changing layout, borders, formats, required-field marking, error captions and grid edit
' permissions. Each rule row names a control, optionally with a grid column or combo item, plus a
' property and a value. The value is resolved through GctlUiValue before use. Before most changes
' the current value is appended to dttGctlRestore, and the DEFAULT, OUTNOTEQUAL and CHECKED rules
' are only appended there without touching the control. Layout rules whose property starts with
' "Z" run only on the first call unless GCTL_DISPONI_CONTROLLI_PER_TIPORK is set, because the
' Finally block sets bGctlApplicaRegole after every call.
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__STD
Imports SytaVan.CLE__APP
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo


Partial Public Class FRM__CHIL
	Inherits DevExpress.XtraEditors.XtraForm

	''' <summary>
	''' Returns True once the rows are processed, including when CLN__STD.FRIENDLY short-circuits
	''' the work. A failure in one row is only printed to the debug output, while an error escaping
	''' the loop is rethrown as an NTSException. Only adjacent duplicate rows are skipped, so rules
	''' for the same target must sit next to each other for the first one to win.
	''' </summary>
	Private Function GctlApplicaRegole(ByRef dttRegole As DataTable) As Boolean

		Dim i As Integer = 0
		Dim k As Integer = 0
		Dim dtrRegoleCtrl As DataRow = Nothing
		' Control found for the previous row; it is reused while consecutive rows name the same
		' control, so grouping rows by control name avoids repeated lookups.
		Dim cControllo As Object = Nothing
		Dim sControllo As String = ""
		' True when the resolved value is "-1". It decides whether BOLD applies, blocks
		' VISIBLE/ENABLE, and is the value written to the grid Allow flags.
		Dim bDisableControllo As Boolean = False
		Dim gvGriglia As NTSGridView = Nothing
		Dim sTmpUiValue As String = ""
		Try
			' This return still runs the Finally block, so bGctlApplicaRegole becomes True even
			' when nothing is applied.
			If CLN__STD.FRIENDLY Then Return True

			Dim objControllo As System.Windows.Forms.Control

			For i = 0 To dttRegole.Rows.Count - 1
				' Each row has its own Try. An exception in one rule is printed and the next row
				' is processed, for example when the control is not found (cControllo stays
				' Nothing) or when an empty ui_nomprop fails in Substring.
				Try
					dtrRegoleCtrl = dttRegole.Rows.Item(i)


					' A row whose property, control type, control name, grid column and combo item
					' all match the previous row is skipped. Of several adjacent rules for the
					' same target only the first takes effect; a matching row further down is
					' applied again.
					If (i > 0) Then
						If dtrRegoleCtrl.Item("ui_nomprop").ToString() <> dttRegole.Rows(i - 1)("ui_nomprop").ToString() OrElse _
						 dtrRegoleCtrl.Item("ui_ctrltype").ToString() <> dttRegole.Rows(i - 1)("ui_ctrltype").ToString() OrElse _
						 dtrRegoleCtrl.Item("ui_ctrlname").ToString() <> dttRegole.Rows(i - 1)("ui_ctrlname").ToString() OrElse _
						 dtrRegoleCtrl.Item("ui_gridcol").ToString() <> dttRegole.Rows(i - 1)("ui_gridcol").ToString() OrElse _
						 dtrRegoleCtrl.Item("ui_comboitem").ToString() <> dttRegole.Rows(i - 1)("ui_comboitem").ToString() Then
						Else
							GoTo ControlloSuccessivo
						End If
					End If

					' The "§" marker in ui_comboitem is rewritten to a single space in the row
					' itself, so the caller's DataTable is changed.
					If dtrRegoleCtrl.Item("ui_comboitem").ToString() = "§" Then dtrRegoleCtrl("ui_comboitem") = " "

					'Prelevo il valore da applicare
					sTmpUiValue = GctlUiValue(dtrRegoleCtrl.Item("ui_ctrlname").ToString(), dtrRegoleCtrl.Item("ui_valprop").ToString(), CStr(dtrRegoleCtrl("ui_usascript")), CStr(dtrRegoleCtrl("ui_script")))
					' Example: a VISIBLE rule resolving to "0" leaves this False and reaches
					' GctlApplicaRegoleVisibleEnable, while "-1" makes that rule do nothing.
					bDisableControllo = (sTmpUiValue = "-1")

					' Layout rules, whose names start with "Z", are skipped on every call after
					' the first, because bGctlApplicaRegole is set in Finally.
					' GCTL_DISPONI_CONTROLLI_PER_TIPORK lets them be applied again.
					If dtrRegoleCtrl.Item("ui_nomprop").ToString().ToUpper().Substring(0, 1) = "Z" AndAlso _
					bGctlApplicaRegole AndAlso GCTL_DISPONI_CONTROLLI_PER_TIPORK = False Then
						GoTo ControlloSuccessivo
					End If

					' The lookup runs again when the control name changes or when the previous
					' lookup returned Nothing.
					If cControllo Is Nothing Or sControllo <> dtrRegoleCtrl.Item("ui_ctrlname").ToString() Then
						cControllo = NTSFindControlByName(Me, dtrRegoleCtrl.Item("ui_ctrlname").ToString())
						sControllo = dtrRegoleCtrl.Item("ui_ctrlname").ToString
					End If

					Select Case dtrRegoleCtrl.Item("ui_nomprop").ToString()
						' Moves the control into the container named in ui_valprop. The old
						' parent's name is stored for restore, and Tag records the new parent as
						' "G-" plus its name. If that container cannot be found, an error message
						' is shown and the control stays where it was.
						Case "ZZPARENT"
							objControllo = Nothing
							objControllo = CType(NTSFindControlByName(Me, dtrRegoleCtrl("ui_valprop").ToString()), System.Windows.Forms.Control)
							If objControllo Is Nothing Then
								oApp.MsgBoxErr(CType(Me.FindForm, FRM__CHIL).oApp.Tr(Me, 127791222128125000, CStr("Attenzione: impossibile cambiare contenitore al controllo '|" & _
								 cControllo.Name.ToCharArray & "|' in quanto non è stato possibile trovare il nuovo controllo contenitore (|" & _
								 dtrRegoleCtrl("ui_valprop").ToString() & "|)")))
							Else
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, DirectCast(cControllo, Control), _
								 ".", ".", "ZZPARENT", cControllo.Parent.Name.ToString, "")

								cControllo.Parent = objControllo
								cControllo.Tag = "G-" & cControllo.Parent.Name.ToString
							End If
						' Each position and size case stores the current value as text in
						' dttGctlRestore before overwriting it with the integer in ui_valprop, so
						' a later restore can put back the original.
						Case "ZTOP"
							dttGctlRestore.Rows.Add( _
							 cControllo.GetType.ToString, DirectCast(cControllo, Control), _
							 ".", ".", "ZTOP", cControllo.Top.ToString, "")
							cControllo.Top = CInt(dtrRegoleCtrl("ui_valprop"))
							'Solo per gli uhc dettaglio isbis, perché gli lbcaption hanno il segno '-' per indicare la possibilità di scomparire dopo un load, ma in realtà sono sempre visibili
							If IsBis Then
								If bLbCaptionLoadRuntime And cControllo.parent.name = Me.Name Then
									cControllo.Top += IS_LBCAPTION.Height
								End If
							End If
						Case "ZLEFT"
							dttGctlRestore.Rows.Add( _
							 cControllo.GetType.ToString, DirectCast(cControllo, Control), _
							 ".", ".", "ZLEFT", cControllo.Left.ToString, "")
							cControllo.Left = CInt(dtrRegoleCtrl("ui_valprop"))
						Case "ZHEIGHT"
							dttGctlRestore.Rows.Add( _
							 cControllo.GetType.ToString, DirectCast(cControllo, Control), _
							 ".", ".", "ZHEIGHT", cControllo.Height.ToString, "")
							cControllo.Height = CInt(dtrRegoleCtrl("ui_valprop"))
						Case "ZWIDTH"
							dttGctlRestore.Rows.Add( _
							 cControllo.GetType.ToString, DirectCast(cControllo, Control), _
							 ".", ".", "ZWIDTH", cControllo.Width.ToString, "")
							cControllo.Width = CInt(dtrRegoleCtrl("ui_valprop"))
						' Anchor and Dock are stored as their integer enum values and set from the
						' integer in ui_valprop.
						Case "ZANCHOR"
							dttGctlRestore.Rows.Add( _
							 cControllo.GetType.ToString, DirectCast(cControllo, Control), _
							 ".", ".", "ZANCHOR", CLN__STD.NTSCInt(cControllo.Anchor).ToString, "")
							cControllo.Anchor = CInt(dtrRegoleCtrl("ui_valprop"))
						Case "ZDOCK"
							dttGctlRestore.Rows.Add( _
							 cControllo.GetType.ToString, DirectCast(cControllo, Control), _
							 ".", ".", "ZDOCK", CLN__STD.NTSCInt(cControllo.Dock).ToString, "")
							cControllo.Dock = CInt(dtrRegoleCtrl("ui_valprop"))
						' A ZZMULTILINE rule is matched but changes nothing.
						Case "ZZMULTILINE"
						' AutoSize is set only for the three listed control types, and no restore
						' row is written, so the change is not undone through dttGctlRestore.
						Case "ZZAUTOSIZE"
							Select Case cControllo.GetType.ToString
								Case "SytaVan.NTSLabel"
									DirectCast(cControllo, NTSLabel).AutoSize = CBool(dtrRegoleCtrl("ui_valprop"))
								Case "SytaVan.NTSCheckBox"
									DirectCast(cControllo, NTSCheckBox).AutoSize = CBool(dtrRegoleCtrl("ui_valprop"))
								Case "SytaVan.NTSRadioButton"
									DirectCast(cControllo, NTSRadioButton).AutoSize = CBool(dtrRegoleCtrl("ui_valprop"))
							End Select
						' A true value gives labels a Fixed3D border and panels or picture boxes a
						' Flat border; false removes the border. No restore row is written.
						Case "ZBORDER"
							Select Case cControllo.GetType.ToString
								Case "SytaVan.NTSLabel"
									If CBool(dtrRegoleCtrl("ui_valprop")) Then
										DirectCast(cControllo, System.Windows.Forms.Label).BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
									Else
										DirectCast(cControllo, System.Windows.Forms.Label).BorderStyle = System.Windows.Forms.BorderStyle.None
									End If
								Case "SytaVan.NTSPanel"
									If CBool(dtrRegoleCtrl("ui_valprop")) Then
										DirectCast(cControllo, NTSPanel).BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
									Else
										DirectCast(cControllo, NTSPanel).BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
									End If
								Case "SytaVan.NTSPictureBox"
									If CBool(dtrRegoleCtrl("ui_valprop")) Then
										DirectCast(cControllo, NTSPictureBox).BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
									Else
										DirectCast(cControllo, NTSPictureBox).BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
									End If
							End Select
						' Runs only when the resolved value is not "-1", so the helper always
						' receives bDisableControllo as False here.
						Case "VISIBLE", "ENABLE"
							If Not bDisableControllo Then
								GctlApplicaRegoleVisibleEnable(dtrRegoleCtrl, cControllo, bDisableControllo, True)
							End If
						Case "BOLD"
							' The reverse of VISIBLE/ENABLE: BOLD acts only when the value is
							' "-1".
							If Not bDisableControllo Then GoTo ControlloSuccessivo

							' Type checks match substrings of the type name, so their order
							' matters: any type whose name contains "NTSTextBox" takes this first
							' branch. Edit controls and grid columns are marked as required
							' through NTSSetRichiesto, while other controls just get a bold font.
							' Each branch records "0" as the value to restore.
							If cControllo.GetType.ToString.IndexOf("NTSTextBox") > -1 Then
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, cControllo, _
								 ".", ".", "BOLD", "0", "")
								CType(cControllo, NTSTextBox).NTSSetRichiesto()
							ElseIf cControllo.GetType.ToString.IndexOf("NTSMemoBox") > -1 Then
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, cControllo, _
								 ".", ".", "BOLD", "0", "")
								CType(cControllo, NTSMemoBox).NTSSetRichiesto()

							ElseIf cControllo.GetType.ToString.IndexOf("NTSComboBox") > -1 Then
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, cControllo, _
								 ".", ".", "BOLD", "0", "")
								CType(cControllo, NTSComboBox).NTSSetRichiesto()
							ElseIf cControllo.GetType.ToString.IndexOf("NTSListBox") > -1 Then
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, cControllo, _
								 ".", ".", "BOLD", "0", "")
								CType(cControllo, NTSListBox).NTSSetRichiesto()

							ElseIf cControllo.GetType.ToString.IndexOf("NTSGridView") > -1 Then
								gvGriglia = CType(cControllo, NTSGridView)
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, gvGriglia, _
								 dtrRegoleCtrl("ui_gridcol"), ".", "BOLD", "0", "")
								' Grid columns are looked up by the lower-cased ui_gridcol value.
								CType(gvGriglia.Columns(dtrRegoleCtrl("ui_gridcol").ToString.ToLower()), NTSGridColumn).NTSSetRichiesto()
							Else
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, cControllo, _
								 ".", ".", "BOLD", "0", "")
								cControllo.Font = New System.Drawing.Font(CType(cControllo, System.Windows.Forms.Control).Font, FontStyle.Bold)
							End If
						Case "FORMAT"
							If cControllo.GetType.ToString.IndexOf("NTSTextBox") > -1 Then
								Dim txtController As NTSTextBoxNum = CType(cControllo, NTSTextBoxNum)
								' The old format is recorded only when it differs from the new
								' one, so repeated calls with the same format add no restore rows.
								If txtController.NTSFormat <> sTmpUiValue Then
									dttGctlRestore.Rows.Add( _
									 CObj(txtController).GetType.ToString, txtController, _
									 ".", ".", "FORMAT", txtController.NTSFormat, "")
								End If
								txtController.NTSFormat = sTmpUiValue
								' Calls the Validated handler directly so the current value is
								' redisplayed with the new format.
								txtController.NTSTextBoxNum_Validated(txtController, Nothing)
							ElseIf cControllo.GetType.ToString.IndexOf("NTSGridView") > -1 Then
								gvGriglia = CType(cControllo, NTSGridView)
								If CType(gvGriglia.Columns(dtrRegoleCtrl("ui_gridcol").ToString.ToLower()), NTSGridColumn).DisplayFormat.FormatString <> sTmpUiValue Then
									dttGctlRestore.Rows.Add( _
									 CObj(gvGriglia).GetType.ToString, gvGriglia, _
									 dtrRegoleCtrl("ui_gridcol"), ".", "FORMAT", CType(gvGriglia.Columns(dtrRegoleCtrl("ui_gridcol").ToString.ToLower()), NTSGridColumn).DisplayFormat.FormatString, "")
								End If
								' For grids the format is written to the column's display format
								' and to its editor's display and edit formats.
								CType(gvGriglia.Columns(dtrRegoleCtrl("ui_gridcol").ToString.ToLower()), NTSGridColumn).DisplayFormat.FormatString = sTmpUiValue
								CType(gvGriglia.Columns(dtrRegoleCtrl("ui_gridcol").ToString.ToLower()), NTSGridColumn).ColumnEdit.DisplayFormat.FormatString = sTmpUiValue
								CType(gvGriglia.Columns(dtrRegoleCtrl("ui_gridcol").ToString.ToLower()), NTSGridColumn).ColumnEdit.EditFormat.FormatString = sTmpUiValue
							Else
								' Other control types are only reported on the debug output.
								Debug.Print(dtrRegoleCtrl("ui_ctrlname").ToString & ":" & cControllo.GetType.ToString)
							End If
						' These rules change nothing on the control here. They only append a row
						' to dttGctlRestore with the resolved value and the control name, and for
						' grids also the column name.
						Case "DEFAULT", "OUTNOTEQUAL", "CHECKED"
							Dim dttTmpValue As DataTable = Nothing
							Dim bOnlyIfValueIsChanged As Boolean = False

							If dtrRegoleCtrl("ui_nomprop").ToString() <> "OUTNOTEQUAL" Then bOnlyIfValueIsChanged = True

							If cControllo.GetType.ToString.IndexOf("NTSGridView") > -1 Then
								gvGriglia = CType(cControllo, NTSGridView)
								dttGctlRestore.Rows.Add( _
								 CObj(gvGriglia).GetType.ToString, gvGriglia, _
								 dtrRegoleCtrl("ui_gridcol").ToString, ".", dtrRegoleCtrl("ui_nomprop").ToString, sTmpUiValue, dtrRegoleCtrl("ui_ctrlname").ToString)
							Else
								dttGctlRestore.Rows.Add( _
								 cControllo.GetType.ToString, cControllo, _
								 ".", ".", dtrRegoleCtrl("ui_nomprop").ToString, sTmpUiValue, dtrRegoleCtrl("ui_ctrlname").ToString)
							End If
						' An empty resolved value leaves the text untouched; any other value is
						' applied by GctlApplicaRegoleText.
						Case "TEXT"
							If sTmpUiValue <> "" Then
								GctlApplicaRegoleText(dtrRegoleCtrl, cControllo, True, sTmpUiValue)
							End If
						Case "ERRORTEXT"
							'Se il testo è vuoto---> il campo è gestito automaticamente  StrNomeCampo = .Text
							If sTmpUiValue <> "" Then
								' Only these four edit types get strNomeCampo set, and the old
								' name is recorded only when it actually changes.
								If cControllo.GetType.ToString.IndexOf("NTSTextBox") > -1 Then
									Dim txtController As NTSTextBox = CType(cControllo, NTSTextBox)
									If txtController.strNomeCampo <> sTmpUiValue Then
										dttGctlRestore.Rows.Add( _
										 CObj(txtController).GetType.ToString, txtController, _
										 ".", ".", "ERRORTEXT", txtController.strNomeCampo, "")
									End If
									txtController.strNomeCampo = sTmpUiValue
								ElseIf cControllo.GetType.ToString.IndexOf("NTSMemoBox") > -1 Then
									Dim txtController As NTSMemoBox = CType(cControllo, NTSMemoBox)
									If txtController.strNomeCampo <> sTmpUiValue Then
										dttGctlRestore.Rows.Add( _
										 CObj(txtController).GetType.ToString, txtController, _
										 ".", ".", "ERRORTEXT", txtController.strNomeCampo, "")
									End If
									txtController.strNomeCampo = sTmpUiValue

								ElseIf cControllo.GetType.ToString.IndexOf("NTSComboBox") > -1 Then
									Dim txtController As NTSComboBox = CType(cControllo, NTSComboBox)
									If txtController.strNomeCampo <> sTmpUiValue Then
										dttGctlRestore.Rows.Add( _
										 CObj(txtController).GetType.ToString, txtController, _
										 ".", ".", "ERRORTEXT", txtController.strNomeCampo, "")
									End If
									txtController.strNomeCampo = sTmpUiValue
								ElseIf cControllo.GetType.ToString.IndexOf("NTSListBox") > -1 Then
									Dim txtController As NTSListBox = CType(cControllo, NTSListBox)
									If txtController.strNomeCampo <> sTmpUiValue Then
										dttGctlRestore.Rows.Add( _
										 CObj(txtController).GetType.ToString, txtController, _
										 ".", ".", "ERRORTEXT", txtController.strNomeCampo, "")
									End If
									txtController.strNomeCampo = sTmpUiValue
								End If
							End If
						' The three grid permission rules act only when ui_ctrltype names a grid
						' and that grid currently allows the operation. They set the flag to
						' bDisableControllo, so "-1" leaves it True and any other value turns it
						' off, and "-1" is recorded for restore. Example: ALLOWDELETE resolving to
						' "0" sets NTSAllowDelete to False.
						Case "ALLOWNEW"
							If dtrRegoleCtrl("ui_ctrltype").ToString() = "SytaVan.NTSGridView" Then
								If CType(cControllo, NTSGridView).NTSAllowInsert Then
									dttGctlRestore.Rows.Add( _
									 cControllo.GetType.ToString, CType(cControllo, NTSGridView), _
									 ".", ".", "ALLOWNEW", "-1", "")
									CType(cControllo, NTSGridView).NTSAllowInsert = bDisableControllo
								End If
							End If
						Case "ALLOUPDATE"
							If dtrRegoleCtrl("ui_ctrltype").ToString() = "SytaVan.NTSGridView" Then
								If CType(cControllo, NTSGridView).NTSAllowUpdate Then
									dttGctlRestore.Rows.Add( _
									 cControllo.GetType.ToString, CType(cControllo, NTSGridView), _
									 ".", ".", "ALLOUPDATE", "-1", "")
									CType(cControllo, NTSGridView).NTSAllowUpdate = bDisableControllo
								End If
							End If
						Case "ALLOWDELETE"
							If dtrRegoleCtrl("ui_ctrltype").ToString() = "SytaVan.NTSGridView" Then
								If CType(cControllo, NTSGridView).NTSAllowDelete Then
									dttGctlRestore.Rows.Add( _
									 cControllo.GetType.ToString, CType(cControllo, NTSGridView), _
									 ".", ".", "ALLOWDELETE", "-1", "")
									CType(cControllo, NTSGridView).NTSAllowDelete = bDisableControllo
								End If
							End If
					End Select
ControlloSuccessivo:
				Catch ex As Exception
					Debug.Print(ex.Message)
				End Try
			Next


			Return True

		Catch ex As Exception

			' Restores the default cursor, then builds a detail message listing every column name
			' and value of row i, the row reached when the error escaped.
			Me.Cursor = Cursors.Default
			Dim i1 As Integer
			Dim sMsg As String = "dettaglio errore " + ControlChars.CrLf + ControlChars.CrLf
			For i1 = 0 To dttRegole.Columns.Count - 1
				sMsg += "Colonna: " + dttRegole.Columns(i1).ColumnName & _
				 " - Valore: " & dttRegole.Rows(i).Item(dttRegole.Columns(i1).ToString) & ControlChars.CrLf
			Next

			' The error goes to GestError with that detail and is rethrown as an NTSException.
			Throw New NTSException(CLN__STD.GestError(ex, Me, sMsg, oApp.InfoError, "", False))
		Finally
			' Marks the rules as applied once, which turns off the "Z" layout rules on later
			' calls.
			bGctlApplicaRegole = True
		End Try
	End Function

End Class
