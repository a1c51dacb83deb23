' Serializes a control tree into a line-based layout text and copies key control state into
' per-name send tables. IS_GetLayout_Control takes one control and appends one record to the
' shared StringBuilder, then recurses into the children, so a call on the form fills one buffer
' with the whole tree. Each record is a set of "KEY:value|" lines ending in CRLF, and its first
' line gives the kind, the parent and the prefixed name. Toolbars become a panel plus one button
' record per bar link, placed by a running offset. The text, location, size, colour, enable and
' visible tables are updated by deleting any row with the same name before adding the new one, and
' nested child forms are handed to oMenu.oBusnet_IS in the Finally block.
Imports System.Text
Imports System.Drawing
Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FRM__CHIL
	Inherits DevExpress.XtraEditors.XtraForm

#Region " Serializzazione "
	''' <summary>
	''' Returns False when the form is closing, when the control has no name, when
	''' IS_IgnoraControllo rejects it, or when an exception is logged. It returns True otherwise,
	''' including on the toolbar and bar-dock paths. When oMenuItem is set, toolbar output is
	''' limited to the bar item whose Name matches it.
	''' </summary>
	Private Function IS_GetLayout_Control(ByRef oCtrl As Windows.Forms.Control, ByRef oMenuItem As Object, ByRef sb As StringBuilder) As Boolean
		' This check sits before the Try, so this exit skips the Finally block and no child form
		' is attached while closing.
		If bInFormClosing Then Return False

		' Running horizontal position for toolbar buttons. It starts one step below zero because
		' the step added before each LOCATION line puts the first button at 0.
		Dim nPosOffSet As Integer : nPosOffSet = -30
		Dim mnManager As NTSBarManager : mnManager = Nothing
		Dim ctrlAncestor As Windows.Forms.Control
		Dim sTmp As String = ""
		Dim sThisCtrlPrefix As String = ""
		Dim sThisCtrlPrefixOri As String = ""

		Try

			'Modifico il nome del pannello della intesta
			sThisCtrlPrefix = IS_GetCtrlNamePrefix(oCtrl) : sThisCtrlPrefixOri = sThisCtrlPrefix
			' When the control's prefix is exactly its parent's name followed by "£", PARENT and
			' the table keys use the parent's own prefix instead. NAME keeps the original prefix
			' saved in sThisCtrlPrefixOri.
			If oCtrl.Parent IsNot Nothing Then
				If oCtrl.Parent.Name & "£" = sThisCtrlPrefix Then
					sThisCtrlPrefix = IS_GetCtrlNamePrefix(oCtrl.Parent)
				End If
			End If

			'Se è la toolbar principale salvo solo quella
			Dim bToolbar As Boolean = False
			' Type checks compare the full type name string, so subclasses of BarDockControl do
			' not match. The first case is a top-docked bar dock with a specific menu item
			' requested.
			If oCtrl.GetType().ToString() = "DevExpress.XtraBars.BarDockControl" AndAlso Not oMenuItem Is Nothing AndAlso oCtrl.Dock = DockStyle.Top Then
				mnManager = CType(CType(oCtrl, DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager)
				bToolbar = True
			ElseIf oCtrl.GetType().ToString() = "DevExpress.XtraBars.BarDockControl" AndAlso oCtrl.Parent.Name <> Name AndAlso Not (TypeOf oCtrl.Parent Is FRM__CHIL) AndAlso oCtrl.Dock = DockStyle.Top Then
				' Second case: a top-docked bar dock whose parent is neither this form (compared
				' by name) nor a FRM__CHIL. A PANEL record named IS_PNTOOLBAR is written first, 30
				' high and as wide as the parent. If the manager has no bars or its first bar is
				' floating, nothing is written and True is returned.
				mnManager = CType(CType(oCtrl, DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager)
				'Salvo le toolbar del form contenitore
				If Not mnManager Is Nothing AndAlso mnManager.Bars.Count > 0 AndAlso mnManager.Bars(0).DockStyle <> BarDockStyle.None Then
					sb.Append("CTRL:PANEL;PARENT:" & sThisCtrlPrefix & oCtrl.Parent.Name & ";NAME:" & sThisCtrlPrefix & "IS_PNTOOLBAR|" & vbCrLf &
											"SIZE:30;" & CStr(oCtrl.Parent.Width) & "|" & vbCrLf)
				Else
					Return True
				End If
				bToolbar = True
			End If

			' Only the first bar of the manager is serialized. Buttons are 40 apart when the bar's
			' form is this form and 30 apart otherwise.
			If bToolbar Then
				If mnManager.Form.Name = Name Then
					nPosOffSet = -40
				Else
					nPosOffSet = -30
				End If
				' With a requested item, each qualifying item whose Id is lower moves the offset
				' one step. Example on this form with two such items: -40 + 40 + 40 = 40, and the
				' step before LOCATION then gives 80.
				If Not oMenuItem Is Nothing Then
					For c = 0 To mnManager.Bars(0).LinksPersistInfo.Count - 1
						' These caption filters are applied again below, case-insensitively. An
						' item captioned "stampa" counts only when SO_TYPE starts with "WIN", and
						' one captioned "guida" only when SO_TYPE is exactly "WIN". And binds
						' tighter than Or, so the guida test reads (guida And WIN) Or not guida.
						If mnManager.Bars(0).LinksPersistInfo(c).Item.Id < oMenuItem.id And
								(mnManager.Bars(0).LinksPersistInfo(c).Item.Caption.ToLower() <> "stampa" OrElse oApp.SO_TYPE.StartsWith("WIN")) Then

							If mnManager.Bars(0).LinksPersistInfo(c).Item.Caption.ToLower() = "guida" And oApp.SO_TYPE = "WIN" Or
								 mnManager.Bars(0).LinksPersistInfo(c).Item.Caption.ToLower() <> "guida" Then

								If mnManager.Form.Name = Name Then
									nPosOffSet += 40
								Else
									nPosOffSet += 30
								End If
							End If
						End If
					Next
				End If

				'Salvo le voci del menu
				For c = 0 To mnManager.Bars(0).LinksPersistInfo.Count - 1
					If mnManager.Bars(0).LinksPersistInfo(c).Item.Caption.ToLower() <> "stampa" OrElse oApp.SO_TYPE.StartsWith("WIN") Then

						If mnManager.Bars(0).LinksPersistInfo(c).Item.Caption.ToLower() = "guida" And oApp.SO_TYPE = "WIN" Or
							 mnManager.Bars(0).LinksPersistInfo(c).Item.Caption.ToLower() <> "guida" Then

							' With no requested item, every link that passes the filters is
							' written. Otherwise only the link whose item Name equals
							' oMenuItem.Name is written, looked up late-bound because oMenuItem is
							' an Object.
							If oMenuItem Is Nothing OrElse oMenuItem.Name = mnManager.Bars(0).LinksPersistInfo(c).Item.Name Then
								sb.Append("CTRL:BUTTON;PARENT:" & sThisCtrlPrefix & "IS_PNTOOLBAR;NAME:" & sThisCtrlPrefix & mnManager.Bars(0).LinksPersistInfo(c).Item.Name & "|" & vbCrLf)

								If Not mnManager.Bars(0).LinksPersistInfo(c).Item.Enabled Then
									sb.Append("ENABLED:0|" & vbCrLf)
								End If
								' VISIBLE comes from the link's own flag, while ENABLED above
								' comes from the item.
								If Not mnManager.Bars(0).LinksPersistInfo(c).Visible Then
									sb.Append("VISIBLE:0|" & vbCrLf)
								End If

								' Only the exact NTSBarButtonItem type is checked for a pressed
								' state, which is written as DOWN:True.
								If (mnManager.Bars(0).LinksPersistInfo(c).Item).GetType().ToString() = "SytaVan.NTSBarButtonItem" Then
									If CType(CType(mnManager.Bars(0).LinksPersistInfo(c).Item, SytaVan.NTSBarButtonItem), BarBaseButtonItem).Down Then
										sb.Append("DOWN:True|" & vbCrLf)
									End If
								End If

								' The offset is advanced before LOCATION is written. With no
								' requested item on this form the buttons land at 0, 40, 80 and so
								' on, in the left part of LOCATION top;left.
								If mnManager.Form.Name = Name Then
									nPosOffSet += 40
								Else
									nPosOffSet += 30
								End If
								sb.Append("LOCATION:0;" & nPosOffSet.ToString & "|" & vbCrLf)
								' Height is always 30 and width follows the same 40/30 rule as the
								' spacing, so the buttons sit edge to edge. IIf returns Object,
								' hence the ToString.
								sb.Append("SIZE:30;" & IIf(mnManager.Form.Name = Name, "40", "30").ToString & "|" & vbCrLf &
										"FONTSIZE:" & CStr(Font.Size) & "|" & vbCrLf)
								' An image is sent as the value from IS_ImageGetHashCode, not as
								' image data. The caption is the fallback TEXT.
								If Not mnManager.Bars(0).LinksPersistInfo(c).Item.Glyph Is Nothing Then
									sb.Append("IMAGE:" & IS_ImageGetHashCode(mnManager.Bars(0).LinksPersistInfo(c).Item.Glyph) & "|" & vbCrLf)
								Else
									sb.Append("TEXT:" & mnManager.Bars(0).LinksPersistInfo(c).Item.Caption & "|" & vbCrLf)
								End If
								If oApp.SO_TYPE.StartsWith("WIN") Then
									sb.Append("TTIP:" & CLN__STD.NTSCStr(mnManager.Bars(0).LinksPersistInfo(c).Item.Caption) & "|" & vbCrLf)
								End If

								' Sub-item buttons get SUBMENU:-1. A sub-item whose only link is
								' "imposta stampante" on a non-WIN system keeps its button record
								' but gets no SUBMENU line.
								If (mnManager.Bars(0).LinksPersistInfo(c).Item).GetType().ToString().IndexOf("NTSBarSubItem") > -1 Then
									Dim a As SytaVan.NTSBarSubItem = CType(mnManager.Bars(0).LinksPersistInfo(c).Item, SytaVan.NTSBarSubItem)
									If a.ItemLinks.Count = 1 AndAlso a.ItemLinks(0).Caption.ToLower = "imposta stampante" AndAlso Not oApp.SO_TYPE.StartsWith("WIN") Then

									Else
										sb.Append("SUBMENU:-1|" & vbCrLf)
									End If
								End If

								' Every toolbar button ends with ENTER and CLICK event lines. The
								' method then returns without visiting any child controls.
								sb.Append("EVNT:ENTER|" & vbCrLf & "EVNT:CLICK|" & vbCrLf)
							End If
						End If
					End If
				Next

				Return True
			Else
				'Se non c'è il nome esco
				If oCtrl.Name = "" Then
					' Children are reached only through the recursion further down, so an unnamed
					' control drops out of the layout together with all its children.
					Return False
				End If

				'Scarto i controlli che non interessano o che non devono essere spostati
				If IS_IgnoraControllo(oCtrl) Then
					' A control rejected here loses its children as well.
					Return False
				End If

				'Scrivo tipo, layout, visibilità
				If oCtrl.Name = Name Then
					' Root record, chosen when the control's name equals this form's name. PARENT
					' is empty and ID is nIstance. In PERCZOOM any comma is replaced by a dot, so
					' a culture decimal comma is not sent. SIZE here and below is height;width.
					sb.Append("CTRL:FORM;PARENT:;NAME:" & sThisCtrlPrefix & Name & "|" & vbCrLf &
											"ID:" & CStr(nIstance) & "|" & vbCrLf &
											"MODAL:" & CStr(CType(oCtrl, FRM__CHIL).bModal) & "|" & vbCrLf &
											"SIZE:" & CStr(oCtrl.Height) & ";" & CStr(oCtrl.Width) & "|" & vbCrLf &
											"PERCZOOM:" & IS_BigCharResizeFactor.ToString.Replace(",", ".") & "|" & vbCrLf)

					' The marker "@&§°" is stripped from the TEXT line, but the text table stores
					' the raw Text under the unprefixed name.
					If oCtrl.Text.Replace("@&§°", "") <> "" Then
						sb.Append("TEXT:" & oCtrl.Text.Replace("@&§°", "") & "|" & vbCrLf)
						' Upsert pattern used for every send table: delete rows with this name,
						' add the current row, then call AcceptChanges. AcceptChanges removes the
						' rows marked deleted, so each table holds one row per name.
						Dim roText() As DataRow = IS_dttTextSend.Select("name = " & CLN__STD.CStrSQL(oCtrl.Name))
						For c123 = 0 To roText.Length - 1
							roText(c123).Delete()
						Next
						IS_dttTextSend.Rows.Add(New Object() {oCtrl.Name, oCtrl.Text})
						IS_dttTextSend.AcceptChanges()

					End If

				Else
					' Visibility is computed once and feeds both the VISIBLE line and the visible
					' table.
					Dim bVis As Boolean = IS_IsControlVisible(oCtrl)

					' The order of these tests matters. The three NTSXX types written as buttons
					' must be matched before the general NTSXX prefix turns every other one into a
					' panel.
					If oCtrl.GetType().ToString().StartsWith("SytaVan.NTSXXCRUS") Or oCtrl.GetType().ToString().StartsWith("SytaVan.NTSXXCHAR") Or oCtrl.GetType().ToString().StartsWith("SytaVan.NTSXXPIVT") Then
						sb.Append("CTRL:BUTTON")
					ElseIf oCtrl.GetType().ToString().StartsWith("SytaVan.NTSXX") Then
						sb.Append("CTRL:PANEL")
					ElseIf oCtrl.GetType().ToString().StartsWith("SytaVan.NTSPictureBox") Then
						sb.Append("CTRL:BUTTON")
					ElseIf oCtrl.GetType().ToString().StartsWith("SytaVan.NTSSplitter") Then
						' A splitter is sent as SPLITTER only when SO_TYPE is exactly "WIN"; other
						' systems receive a plain panel.
						If oApp.SO_TYPE = "WIN" Then
							sb.Append("CTRL:SPLITTER")
						Else
							sb.Append("CTRL:PANEL")
						End If
					ElseIf oCtrl.GetType().ToString().StartsWith("SytaVan.NTSFlowLayoutPanel") Then
						sb.Append("CTRL:PANEL")
					ElseIf oCtrl.GetType().ToString().StartsWith("SytaVan.NTSRichTextBox") Then
						sb.Append("CTRL:MEMOBOX")
					ElseIf oCtrl.GetType().ToString().StartsWith("SytaVan.NTSWebBrowser") Then
						' Serializing a web browser also changes it: script errors are suppressed
						' and navigation is allowed.
						CType(oCtrl, NTSWebBrowser).ScriptErrorsSuppressed = True
						CType(oCtrl, NTSWebBrowser).AllowNavigation = True
						sb.Append("CTRL:WEBBROWSER")
					ElseIf oCtrl.GetType().ToString().ToUpper.StartsWith("SYTAVAN.FR") AndAlso Not oCtrl.Parent Is Nothing Then
						sb.Append("CTRL:FORM")
					Else
						' Fallback kind: the upper-case type name without its namespace.
						' SytaVan.NTSLabel becomes "CTRL:LABEL" and System.Windows.Forms.Panel
						' becomes "CTRL:PANEL".
						sb.Append("CTRL:" & oCtrl.GetType().ToString().ToUpper.Replace("SYTAVAN.NTS", "").Replace("SYSTEM.WINDOWS.FORMS.", ""))
					End If
					' PARENT uses the possibly swapped prefix, while NAME keeps the original one.
					sb.Append(";PARENT:" & sThisCtrlPrefix & oCtrl.Parent.Name & ";")
					sb.Append("NAME:" & sThisCtrlPrefixOri & oCtrl.Name & "|" & vbCrLf)
					' Embedded forms also send their own instance id and zoom factor, formatted
					' like the root record.
					If oCtrl.GetType().ToString().ToUpper.StartsWith("SYTAVAN.FR") AndAlso Not oCtrl.Parent Is Nothing Then
						sb.Append("ID:" & CStr(CType(oCtrl, FRM__CHIL).nIstance) & "|" & vbCrLf &
								"PERCZOOM:" & CType(oCtrl, FRM__CHIL).IS_BigCharResizeFactor.ToString.Replace(",", ".") & "|" & vbCrLf)
					End If

					' LOCATION is top;left and SIZE is height;width, the same order used in the
					' location and size tables below.
					sb.Append("LOCATION:" & CStr(oCtrl.Top) & ";" & CStr(oCtrl.Left) & "|" & vbCrLf &
											"SIZE:" & CStr(oCtrl.Height) & ";" & CStr(oCtrl.Width))
					sb.Append("|" & vbCrLf &
											"TABINDEX:" & oCtrl.TabIndex.ToString & "|" & vbCrLf)

					' AUTOS:-1 is written only on WIN systems, only for the exact label, check box
					' and radio button types, and only when AutoSize is on.
					If oApp.SO_TYPE.StartsWith("WIN") Then
						If oCtrl.GetType().ToString() = "SytaVan.NTSLabel" Then
							If CType(oCtrl, NTSLabel).AutoSize Then
								sb.Append("AUTOS:-1|" & vbCrLf)
							End If

						ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSCheckBox" Then
							If CType(oCtrl, NTSCheckBox).AutoSize Then
								sb.Append("AUTOS:-1|" & vbCrLf)
							End If
						ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSRadioButton" Then
							If CType(oCtrl, NTSRadioButton).AutoSize Then
								sb.Append("AUTOS:-1|" & vbCrLf)
							End If
						End If
					End If

					'Ci metto i valori per il server
					Dim roLoc() As DataRow = IS_dttLocationSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name))
					For c123 = 0 To roLoc.Length - 1
						roLoc(c123).Delete()
					Next
					' Location and size rows are keyed by prefix plus name. The text table uses
					' the bare name instead.
					IS_dttLocationSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name, oCtrl.Top.ToString & ";" & oCtrl.Left.ToString})
					IS_dttLocationSend.AcceptChanges()
					Dim roSize() As DataRow = IS_dttSizeSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name))
					For c1234 = 0 To roSize.Length - 1
						roSize(c1234).Delete()
					Next
					IS_dttSizeSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name, oCtrl.Height.ToString & ";" & oCtrl.Width.ToString})
					IS_dttSizeSend.AcceptChanges()

					' DOCK sends the numeric DockStyle value. TABSTOP sends CInt of a Boolean,
					' which is -1 for True and 0 for False. Both lines are written only when
					' SO_TYPE is exactly "WIN".
					If oApp.SO_TYPE = "WIN" Then
						If oCtrl.Dock <> DockStyle.None Then
							sb.Append("DOCK:" & CInt(oCtrl.Dock) & "|" & vbCrLf)
						End If
						If oCtrl.GetType().ToString().Contains("NTSTextBox") Then
							sb.Append("TABSTOP:" & CInt(CType(oCtrl, NTSTextBox).bTabStop) & "|" & vbCrLf)
						End If
						If oCtrl.GetType().ToString().Contains("NTSButton") Then
							sb.Append("TABSTOP:" & CInt(CType(oCtrl, NTSButton).bTabStop) & "|" & vbCrLf)
						End If
					End If

					' FONTSIZE comes from where each control draws its text: the grid's row
					' appearance, the group box caption, the first tab header, or the control font
					' otherwise.
					If oCtrl.GetType().ToString() = "SytaVan.NTSGrid" Then
						sb.Append("FONTSIZE:" & CStr(CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).Appearance.Row.Font.Size) & "|" & vbCrLf)
					ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSGroupBox" Then
						sb.Append("FONTSIZE:" & CStr(CType(oCtrl, NTSGroupBox).AppearanceCaption.Font.Size) & "|" & vbCrLf)
						If Not CType(oCtrl, NTSGroupBox).ShowCaption Then
							sb.Append("SHOWCAPTION:0|" & vbCrLf)
						End If
					ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSTabControl" Then
						If CType(oCtrl, NTSTabControl).TabPages.Count > 0 Then
							sb.Append("FONTSIZE:" & CStr(CType(oCtrl, NTSTabControl).TabPages(0).Appearance.Header.Font.Size) & "|" & vbCrLf)
						Else
							sb.Append("FONTSIZE:" & CStr(oCtrl.Font.Size) & "|" & vbCrLf)
						End If
						' Side effect: every tab page other than the selected one is resized to
						' the selected page's size.
						For c = 0 To CType(oCtrl, NTSTabControl).TabPages.Count - 1
							If CType(oCtrl, NTSTabControl).TabPages(c).Name <> CType(oCtrl, NTSTabControl).SelectedTabPage.Name Then
								CType(oCtrl, NTSTabControl).TabPages(c).Size = CType(oCtrl, NTSTabControl).SelectedTabPage.Size
							End If
						Next
					ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSTabPage" Then
						sb.Append("FONTSIZE:" & CStr(CType(oCtrl, NTSTabPage).Appearance.Header.Font.Size) & "|" & vbCrLf)
					Else
						sb.Append("FONTSIZE:" & CStr(oCtrl.Font.Size) & "|" & vbCrLf)
					End If

					If oCtrl.GetType().ToString() = "SytaVan.NTSLabel" Or oCtrl.GetType().ToString() = "SytaVan.NTSPanel" Then
						' Labels and panels send a background colour only when it is not
						' transparent, not opaque 240,240,240 grey, and no background image is
						' set. The format is R:G:B:A, so opaque red is 255:0:0:255.
						If oCtrl.BackColor <> Color.Transparent AndAlso
								oCtrl.BackColor.ToArgb <> Color.FromArgb(255, 240, 240, 240).ToArgb AndAlso oCtrl.BackgroundImage Is Nothing Then

							sb.Append("COLORBACK:" & oCtrl.BackColor.R.ToString & ":" & oCtrl.BackColor.G.ToString & ":" & oCtrl.BackColor.B.ToString & ":" & oCtrl.BackColor.A.ToString & "|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString().StartsWith("SytaVan.NTSTextBox") Then
						' For text boxes, white rather than that grey is the colour that is not
						' sent.
						If oCtrl.BackColor <> Color.White AndAlso
								oCtrl.BackColor <> Color.Transparent AndAlso oCtrl.BackgroundImage Is Nothing Then

							sb.Append("COLORBACK:" & oCtrl.BackColor.R.ToString & ":" & oCtrl.BackColor.G.ToString & ":" & oCtrl.BackColor.B.ToString & ":" & oCtrl.BackColor.A.ToString & "|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSLabel" Or oCtrl.GetType().ToString().StartsWith("SytaVan.NTSTextBox") Then
						' The foreground colour is sent only when it differs from this form's
						' ForeColor.
						If oCtrl.ForeColor <> ForeColor Then
							sb.Append("COLORFORE:" & oCtrl.ForeColor.R.ToString & ":" & oCtrl.ForeColor.G.ToString & ":" & oCtrl.ForeColor.B.ToString & ":" & oCtrl.ForeColor.A.ToString & "|" & vbCrLf)
						End If
					End If
					' The colour table is updated for these types even when no COLOR line was
					' written. It stores both colours as Color.ToString text.
					If oCtrl.GetType().ToString() = "SytaVan.NTSLabel" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSPanel" OrElse oCtrl.GetType().ToString().StartsWith("SytaVan.NTSTextBox") Then
						Dim ro2() As DataRow = IS_dttBackColorSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name))
						For c = 0 To ro2.Length - 1
							ro2(c).Delete()
						Next
						IS_dttBackColorSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name, oCtrl.BackColor.ToString(), oCtrl.ForeColor.ToString()})
						IS_dttBackColorSend.AcceptChanges()
					End If
					' Buttons send their image's value from IS_ImageGetHashCode and mark an
					' attached context menu with SUBMENU:-1.
					If oCtrl.GetType().ToString() = "SytaVan.NTSButton" Then
						If Not CType(oCtrl, NTSButton).Image Is Nothing Then
							sb.Append("IMAGE:" & IS_ImageGetHashCode(CType(oCtrl, NTSButton).Image) & "|" & vbCrLf)
						End If
						If Not CType(oCtrl, NTSButton).NTSContextMenu Is Nothing Then
							sb.Append("SUBMENU:-1|" & vbCrLf)
						End If
					End If
					' For this exact type the image is taken from Tag, which is cast to Image.
					If oCtrl.GetType().ToString() = "SytaVan.NTSXXCHAR" Then
						If Not oCtrl.Tag Is Nothing Then
							sb.Append("IMAGE:" & IS_ImageGetHashCode(CType(oCtrl.Tag, Image)) & "|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSPanel" Then
						If Not CType(oCtrl, NTSPanel).BackgroundImage Is Nothing Then
							sb.Append("IMAGE:" & IS_ImageGetHashCode(CType(oCtrl, NTSPanel).BackgroundImage) & "|" & vbCrLf)
						End If
						' AUTOSCRL:-1 is written for panels with AutoScroll on, and always for
						' flow layout panels.
						If CType(oCtrl, SytaVan.NTSPanel).AutoScroll Then
							sb.Append("AUTOSCRL:-1|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSFlowLayoutPanel" Then
						sb.Append("AUTOSCRL:-1|" & vbCrLf)
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSListBox" Then
						' LISTITEMSEL is the numeric SelectionMode. Each row of the DataTable
						' source gives one LIITEM line from its "val" column, with "ç" appended
						' when that row index is selected. Rows A, B, C with index 1 selected give
						' LIITEM:A, LIITEM:Bç and LIITEM:C.
						sb.Append("LISTITEMSEL:" & CLN__STD.NTSCInt(CType(oCtrl, NTSListBox).SelectionMode).ToString & "|" & vbCrLf)
						If Not CType(oCtrl, NTSListBox).DataSource Is Nothing Then
							Dim dtt As DataTable : dtt = CType(CType(oCtrl, NTSListBox).DataSource, DataTable)
							For c = 0 To dtt.Rows.Count - 1
								sb.Append("LIITEM:" & dtt.Rows(c)("val").ToString)
								For c2 = 0 To CType(oCtrl, NTSListBox).SelectedIndices.Count - 1
									If CType(oCtrl, NTSListBox).SelectedIndices(c2) = c Then
										sb.Append("ç")
									End If
								Next
								sb.Append("|" & vbCrLf)
							Next
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSTreeView" Then
						If Not CType(oCtrl, NTSTreeView).ImageList Is Nothing Then
							' Each tree image is sent as index, underscore, hash, so the TRVWIMG
							' and TRVWIMGSEL indices can be matched to images.
							For c = 0 To CType(oCtrl, NTSTreeView).ImageList.Images.Count - 1
								sb.Append("IMAGE:" & c.ToString & "_" & IS_ImageGetHashCode(CType(oCtrl, NTSTreeView).ImageList.Images(c)) & "|" & vbCrLf)
							Next
						End If
						sb.Append("TRVWIMG:" & CType(oCtrl, NTSTreeView).ImageIndex.ToString & "|" & vbCrLf)
						sb.Append("TRVWIMGSEL:" & CType(oCtrl, NTSTreeView).SelectedImageIndex.ToString & "|" & vbCrLf)
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSPictureBox" Then
						If Not CType(oCtrl, NTSPictureBox).Image Is Nothing Then
							sb.Append("IMAGE:" & IS_ImageGetHashCode(CType(oCtrl, NTSPictureBox).Image) & "|" & vbCrLf)
						End If
						' A picture box with a context menu gets SUBMENU and CLICK here. The click
						' handler search further down can add another CLICK line.
						If Not CType(oCtrl, NTSPictureBox).NTSContextMenu Is Nothing Then
							sb.Append("SUBMENU:-1|" & vbCrLf)
							sb.Append("EVNT:CLICK|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSTabControl" Then
						If Not CType(oCtrl, NTSTabControl).SelectedTabPage Is Nothing Then
							' SELECTEDINDEX carries the selected page's Name, not a number.
							sb.Append("SELECTEDINDEX:" & CType(oCtrl, NTSTabControl).SelectedTabPage.Name & "|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSCheckBox" Then
						' CHECKED uses Boolean.ToString, so it is True or False, unlike the -1/0
						' flags used elsewhere.
						sb.Append("CHECKED:" & CType(oCtrl, NTSCheckBox).Checked.ToString & "|" & vbCrLf)
						If Not CType(oCtrl, NTSCheckBox).Properties.PictureChecked Is Nothing Then
							sb.Append("IMAGE_ON:" & IS_ImageGetHashCode(CType(oCtrl, NTSCheckBox).Properties.PictureChecked) & "|" & vbCrLf)
						End If
						If Not CType(oCtrl, NTSCheckBox).Properties.PictureUnchecked Is Nothing Then
							sb.Append("IMAGE_OFF:" & IS_ImageGetHashCode(CType(oCtrl, NTSCheckBox).Properties.PictureUnchecked) & "|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSRadioButton" Then
						sb.Append("CHECKED:" & CType(oCtrl, NTSRadioButton).Checked.ToString & "|" & vbCrLf)
						If Not CType(oCtrl, NTSRadioButton).Properties.PictureChecked Is Nothing Then
							sb.Append("IMAGE_ON:" & IS_ImageGetHashCode(CType(oCtrl, NTSRadioButton).Properties.PictureChecked) & "|" & vbCrLf)
						End If
						If Not CType(oCtrl, NTSRadioButton).Properties.PictureUnchecked Is Nothing Then
							sb.Append("IMAGE_OFF:" & IS_ImageGetHashCode(CType(oCtrl, NTSRadioButton).Properties.PictureUnchecked) & "|" & vbCrLf)
						End If
					End If

					' Combo boxes send only a non-empty selected item and do not touch the text
					' table. Every other control sends TEXT even when it is empty and updates the
					' text table by bare name.
					If oCtrl.GetType().ToString() = "SytaVan.NTSComboBox" Then
						If CLN__STD.NTSCStr(CType(oCtrl, NTSComboBox).SelectedItem) <> "" Then
							sb.Append("TEXT:" & CLN__STD.NTSCStr(CType(oCtrl, NTSComboBox).SelectedItem) & "|" & vbCrLf)
						End If

					ElseIf oCtrl.GetType().ToString().StartsWith("SytaVan.NTSRichTextBox") Then
						sb.Append("TEXT:" & oCtrl.Text.Replace("@&§°", "") & "|" & vbCrLf)
						Dim roText() As DataRow = IS_dttTextSend.Select("name = " & CLN__STD.CStrSQL(oCtrl.Name))
						For c123 = 0 To roText.Length - 1
							roText(c123).Delete()
						Next
						IS_dttTextSend.Rows.Add(New Object() {oCtrl.Name, oCtrl.Text})
						IS_dttTextSend.AcceptChanges()

					Else
						sb.Append("TEXT:" & oCtrl.Text.Replace("@&§°", "") & "|" & vbCrLf)
						Dim roText() As DataRow = IS_dttTextSend.Select("name = " & CLN__STD.CStrSQL(oCtrl.Name))
						For c123 = 0 To roText.Length - 1
							roText(c123).Delete()
						Next
						IS_dttTextSend.Rows.Add(New Object() {oCtrl.Name, oCtrl.Text})
						IS_dttTextSend.AcceptChanges()

					End If

					' Numeric and string text boxes send MAXL, plus a ZOOM line when a zoom
					' program is set or the zoom is forced.
					If oCtrl.GetType().ToString() = "SytaVan.NTSTextBoxNum" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSTextBoxStr" Then
						sb.Append("MAXL:" & CType(oCtrl, NTSTextBox).Properties.MaxLength.ToString & "|" & vbCrLf)
						If CType(oCtrl, NTSTextBox).strPrgZoom.Trim() <> "" Or CType(oCtrl, NTSTextBox).bForzaVisZoom Then

							' The ZOOM value is built in pieces. It starts with "-1". On WIN, when
							' a management program name exists and NTSSmartArt is on, a kind digit
							' follows (1 for ZOOMARTICO or ZOOMARTFASI, 2 for ZOOMANAGRA, 0
							' otherwise), then CRLF, then -N, -O, -R or -M for each disabled
							' option. ZOOMANAGRA with only New disabled gives "ZOOM:-12", CRLF,
							' "-N|".
							sb.Append("ZOOM:-1")
							If oApp.SO_TYPE.StartsWith("WIN") Then
								If NTSZOOM.GetNomeProgForGest(CType(oCtrl, NTSTextBox).strPrgZoom.Trim()).Trim() <> "" And CType(oCtrl, NTSTextBox).NTSSmartArt Then
									If CType(oCtrl, NTSTextBox).strPrgZoom.Trim().StartsWith("ZOOMARTICO") Or CType(oCtrl, NTSTextBox).strPrgZoom.Trim().StartsWith("ZOOMARTFASI") Then
										sb.Append("1" & vbCrLf)
									ElseIf CType(oCtrl, NTSTextBox).strPrgZoom.Trim().StartsWith("ZOOMANAGRA") Then
										sb.Append("2" & vbCrLf)
									Else
										sb.Append("0" & vbCrLf)
									End If

									If Not CType(oCtrl, NTSTextBox).NTSSmartArt_New Then
										sb.Append("-N")
									End If
									If Not CType(oCtrl, NTSTextBox).NTSSmartArt_Open Then
										sb.Append("-O")
									End If
									If Not CType(oCtrl, NTSTextBox).NTSSmartArt_Recent Then
										sb.Append("-R")
									End If
									If Not CType(oCtrl, NTSTextBox).NTSSmartArt_Menu Then
										sb.Append("-M")
									End If
								End If
							End If
							sb.Append("|" & vbCrLf)
						End If
					End If

					If oCtrl.GetType().ToString() = "SytaVan.NTSGrid" Then
						' Enabled is read from the default view for a grid and from the page
						' itself for a tab page. ENABLED:0 is written only when disabled, while
						' the enable table always gets -1 or 0.
						If Not CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).Enabled Then
							sb.Append("ENABLED:0|" & vbCrLf)
						End If
						' GRIMNUCONTEXT names the view's context menu and is written only when
						' SO_TYPE is exactly "WIN".
						If oApp.SO_TYPE = "WIN" And Not CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).NTSMenuContext Is Nothing Then
							sb.Append("GRIMNUCONTEXT:" & CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).NTSMenuContext.Name & "|" & vbCrLf)
						End If
					ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSTabPage" Then
						If Not CType(oCtrl, NTSTabPage).Enabled Then
							sb.Append("ENABLED:0|" & vbCrLf)
						End If
					Else
						If Not oCtrl.Enabled Then
							sb.Append("ENABLED:0|" & vbCrLf)
						End If
					End If

					Dim ro3() As DataRow = IS_dttEnableSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name))
					For c = 0 To ro3.Length - 1
						ro3(c).Delete()
					Next
					If oCtrl.GetType().ToString() = "SytaVan.NTSGrid" Then
						IS_dttEnableSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name, IIf(CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).Enabled, "-1", "0").ToString})
					ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSTabPage" Then
						IS_dttEnableSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name, IIf(CType(oCtrl, NTSTabPage).Enabled, "-1", "0").ToString})
					Else
						IS_dttEnableSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name, IIf(oCtrl.Enabled, "-1", "0").ToString})
					End If
					IS_dttEnableSend.AcceptChanges()
					' VISIBLE is written only when the control is hidden, so its value here is
					' always 0. The visible table is updated every time.
					If Not bVis Then
						sb.Append("VISIBLE:" & IIf(bVis, "-1", "0").ToString & "|" & vbCrLf)
					End If
					Dim roVisible() As DataRow = IS_dttVisibleSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name))
					For c123 = 0 To roVisible.Length - 1
						roVisible(c123).Delete()
					Next
					IS_dttVisibleSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name, IIf(bVis, "-1", "0").ToString})
					IS_dttVisibleSend.AcceptChanges()

					If oCtrl.GetType().ToString() = "SytaVan.NTSTextBoxStr" Then
						' BMASK:-1 marks a string box that has a password character.
						If CType(oCtrl, NTSTextBoxStr).Properties.PasswordChar <> vbNullChar Then
							sb.Append("BMASK:-1|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSLabel" Then
						If CType(oCtrl, NTSLabel).BorderStyle <> BorderStyle.None Then
							sb.Append("BORDER:-1|" & vbCrLf)
						End If
					End If
					If oCtrl.GetType().ToString() = "SytaVan.NTSLabel" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSCheckBox" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSRadioButton" Then
						If oCtrl.Font.Bold Then
							sb.Append("BOLD:-1|" & vbCrLf)
						End If
					End If

					If oCtrl.GetType().ToString() = "SytaVan.NTSGrid" Then
						If oApp.SO_TYPE.StartsWith("WIN") Then
							' GRV_EXP carries the GridDisableExport user option, read through
							' oMenu.GetSettingBus.
							sb.Append("GRV_EXP:" & oMenu.GetSettingBus("OPZIONIUT", ".", ".", "GridDisableExport", "0", " ", "0") & "|" & vbCrLf)
						End If
						sb.Append("ROW_HEIGHT:" & CStr(CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).RowHeight) & "|" & vbCrLf)

						' GRV_ALLOWINSERT is written only when insertion is off, so its value is
						' always False.
						If Not CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).NTSAllowInsert Then
							sb.Append("GRV_ALLOWINSERT:" & CStr(CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).NTSAllowInsert) & "|" & vbCrLf)
						End If
						For Each col As NTSGridColumn In CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).Columns
							' Only the first column of type "C" matters, and the loop stops there
							' either way. On non-WIN systems the view's checked and unchecked
							' images are sent once; on WIN nothing is written.
							If col.NTSTipoColonna = "C" Then
								If oApp.SO_TYPE.StartsWith("WIN") Then
								Else
									sb.Append("GRV_CK_ON:" & IS_ImageGetHashCode(CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).imgCkon) & "|" & vbCrLf)
									sb.Append("GRV_CK_OFF:" & IS_ImageGetHashCode(CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).imgCkoff) & "|" & vbCrLf)
								End If
								Exit For
							End If
						Next

						' The columns' own layout text comes from the view's IS_GetColumns, using
						' the same prefix.
						sb.Append(CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).IS_GetColumns(sThisCtrlPrefix))

						'visibilità e abilitazione delle colonne (per il server)
						For Each c As NTSGridColumn In CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).Columns
							' Each column is also stored in the visible, enable and size tables
							' under the prefix, the grid name, a dot and the column name. Its size
							' row holds height 0 and the column width.
							Dim roColVisible() As DataRow = IS_dttVisibleSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name & "." & c.Name))
							For c123 = 0 To roColVisible.Length - 1
								roColVisible(c123).Delete()
							Next
							IS_dttVisibleSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name & "." & c.Name, IIf(c.Visible, "-1", "0").ToString})
							IS_dttVisibleSend.AcceptChanges()

							Dim roColEnable() As DataRow = IS_dttEnableSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name & "." & c.Name))
							For c1234 = 0 To roColEnable.Length - 1
								roColEnable(c1234).Delete()
							Next
							IS_dttEnableSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name & "." & c.Name, IIf(c.Enabled, "-1", "0").ToString})
							IS_dttEnableSend.AcceptChanges()

							Dim roColSize() As DataRow = IS_dttSizeSend.Select("name = " & CLN__STD.CStrSQL(sThisCtrlPrefix & oCtrl.Name & "." & c.Name))
							For c12345 = 0 To roColSize.Length - 1
								roColSize(c12345).Delete()
							Next
							IS_dttSizeSend.Rows.Add(New Object() {sThisCtrlPrefix & oCtrl.Name & "." & c.Name, "0;" & c.Width.ToString})
							IS_dttSizeSend.AcceptChanges()
						Next
					End If
				End If

				' A pending URL with no document yet is sent as WEBNAVIGATING. After that, a blank
				' or about:blank pending URL sends the HTML as WEBDOCTEXT if there is any, and a
				' non-blank one sends WEBNAVIGATING. Otherwise the document's current address is
				' sent, so a pending URL without a document appears twice.
				If oCtrl.GetType().ToString().StartsWith("SytaVan.NTSWebBrowser") Then
					If Not CType(oCtrl, NTSWebBrowser).Document Is Nothing OrElse CType(oCtrl, NTSWebBrowser).UrlPending <> "" Then
						If CType(oCtrl, NTSWebBrowser).UrlPending <> "" And CType(oCtrl, NTSWebBrowser).Document Is Nothing Then
							' § and | are replaced with *NTS0* and *NTS1*, since | ends a value in
							' this format and would otherwise split the line.
							sb.Append("WEBNAVIGATING:" & CLN__STD.NTSCStr(CType(oCtrl, NTSWebBrowser).UrlPending).Replace("§", "*NTS0*").Replace("|", "*NTS1*") & "|" & vbCrLf)
						End If
						If CType(oCtrl, NTSWebBrowser).UrlPending.Trim() = "" Or CType(oCtrl, NTSWebBrowser).UrlPending.Trim().ToLower = "about:blank" Then
							' The emptiness test reads DocumentHtml, but the text that is sent is
							' DocumentText.
							If CType(oCtrl, NTSWebBrowser).DocumentHtml.Trim() <> "" Then
								sb.Append("WEBDOCTEXT:" & CLN__STD.NTSCStr(CType(oCtrl, NTSWebBrowser).DocumentText).Replace("§", "*NTS0*").Replace("|", "*NTS1*") & "|" & vbCrLf)
							End If
						ElseIf CType(oCtrl, NTSWebBrowser).UrlPending.Trim() <> "" Then
							sb.Append("WEBNAVIGATING:" & CLN__STD.NTSCStr(CType(oCtrl, NTSWebBrowser).UrlPending).Replace("§", "*NTS0*").Replace("|", "*NTS1*") & "|" & vbCrLf)
						Else
							sb.Append("WEBNAVIGATING:" & CLN__STD.NTSCStr(CType(oCtrl, NTSWebBrowser).Document.Url.AbsoluteUri).Replace("§", "*NTS0*").Replace("|", "*NTS1*") & "|" & vbCrLf)
						End If
					End If
				End If

				Dim met As MethodInfo : met = Nothing
				' Every control that reaches this point, including the root form, gets an ENTER
				' event line.
				sb.Append("EVNT:ENTER|" & vbCrLf)

				' Editable text controls also report LEAVE, and plain buttons report CLICK.
				If oCtrl.GetType().ToString() = "SytaVan.NTSTextBoxNum" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSTextBoxStr" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSTextBoxData" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSMemoBox" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSRichTextBox" Then
					sb.Append("EVNT:LEAVE|" & vbCrLf)

				ElseIf oCtrl.GetType().ToString() = "SytaVan.NTSButton" Then
					sb.Append("EVNT:CLICK|" & vbCrLf)

				End If

				If oCtrl.GetType().ToString() = "SytaVan.NTSLabel" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSPictureBox" Then
					' Labels and picture boxes report CLICK only when a public method named after
					' the control plus "_Click" exists. It is looked up on this form's type first,
					' then on NTSXX ancestors while walking up the parent chain until this form is
					' reached.
					met = Me.GetType().GetMethod(oCtrl.Name & "_Click")
					If Not met Is Nothing Then
						sb.Append("EVNT:CLICK|" & vbCrLf)
					Else
						ctrlAncestor = oCtrl.Parent
						Do While Not ctrlAncestor.Equals(Me)
							If ctrlAncestor.GetType().ToString.ToLower.StartsWith("sytavan.ntsxx") Then
								met = ctrlAncestor.GetType().GetMethod(oCtrl.Name & "_Click")
								If Not met Is Nothing Then
									sb.Append("EVNT:CLICK|" & vbCrLf)
									Exit Do
								End If
							End If
							ctrlAncestor = ctrlAncestor.Parent
						Loop
					End If
				End If
				' Check boxes, radio buttons, combo boxes, tab controls and grids each declare the
				' change or double-click event they raise.
				If oCtrl.GetType().ToString() = "SytaVan.NTSCheckBox" OrElse oCtrl.GetType().ToString() = "SytaVan.NTSRadioButton" Then
					sb.Append("EVNT:CHECKEDCHANGED|" & vbCrLf)
				End If
				If oCtrl.GetType().ToString() = "SytaVan.NTSComboBox" Then
					sb.Append("EVNT:SELECTEDINDEXCHANGED|" & vbCrLf)
				End If
				If oCtrl.GetType().ToString() = "SytaVan.NTSTabControl" Then
					sb.Append("EVNT:SELECTEDINDEXCHANGED|" & vbCrLf)
				End If
				If oCtrl.GetType().ToString() = "SytaVan.NTSGrid" Then
					sb.Append("EVNT:DOUBLECLICK|" & vbCrLf)
				End If

				' A panel named IS_PNTOOLBAR is expanded from its parent form's bar manager
				' instead of from its child controls. Its parent is cast to FRM__CHIL.
				If oCtrl.Name = "IS_PNTOOLBAR" Then
					Dim mnManager2 As NTSBarManager : mnManager2 = CType(oCtrl.Parent, FRM__CHIL).Manager
					If Not mnManager2 Is Nothing AndAlso mnManager2.Bars.Count > 0 Then
						Dim nPosOffSet2 As Integer : nPosOffSet2 = 0
						' When the parent form has a parent of its own, item names take that
						' form's name plus "£" as prefix. The previous prefix is kept in sTmp.
						If Not CType(oCtrl.Parent, FRM__CHIL).Parent Is Nothing Then
							sTmp = sThisCtrlPrefix : sThisCtrlPrefix = oCtrl.Parent.Name & "£"
						End If
						' Items come from ItemLinks here rather than LinksPersistInfo, with the
						' same stampa and guida filters. Each record is built in sSubMnTmp so it
						' can be dropped whole.
						For c = 0 To mnManager2.Bars(0).ItemLinks.Count - 1
							Dim sSubMnTmp As String = ""
							If mnManager2.Bars(0).ItemLinks(c).Caption.ToLower() <> "stampa" OrElse oApp.SO_TYPE.StartsWith("WIN") Then

								If mnManager2.Bars(0).ItemLinks(c).Caption.ToLower() = "guida" And oApp.SO_TYPE = "WIN" Or
									 mnManager2.Bars(0).ItemLinks(c).Caption.ToLower() <> "guida" Then

									sSubMnTmp = "CTRL:BUTTON;PARENT:" & sThisCtrlPrefix & "IS_PNTOOLBAR;NAME:" & sThisCtrlPrefix & mnManager2.Bars(0).ItemLinks(c).Item.Name & "|" & vbCrLf
									If Not mnManager2.Bars(0).ItemLinks(c).Enabled Then
										sSubMnTmp &= "ENABLED:0|" & vbCrLf
									End If
									If Not mnManager2.Bars(0).ItemLinks(c).Visible Then
										sSubMnTmp &= "VISIBLE:0|" & vbCrLf
									End If
									If (mnManager2.Bars(0).ItemLinks(c).Item).GetType().ToString() = "SytaVan.NTSBarButtonItem" Then
										If CType(CType(mnManager2.Bars(0).ItemLinks(c).Item, SytaVan.NTSBarButtonItem), BarBaseButtonItem).Down Then
											sSubMnTmp &= "DOWN:True|" & vbCrLf
										End If
									End If
									' The offset starts at 0 and grows only after a record is
									' kept. Kept items sit at 0, 40, 80 on WIN or in a nested
									' form, and at 0, 30, 60 otherwise, while SIZE stays 30;40.
									sSubMnTmp &= "LOCATION:0;" & nPosOffSet2.ToString & "|" & vbCrLf
									sSubMnTmp &= "SIZE:30;40|" & vbCrLf &
													"FONTSIZE:" & CStr(Font.Size) & "|" & vbCrLf
									If Not mnManager2.Bars(0).ItemLinks(c).Glyph Is Nothing Then
										sSubMnTmp &= "IMAGE:" & IS_ImageGetHashCode(mnManager2.Bars(0).ItemLinks(c).Glyph) & "|" & vbCrLf
									Else
										sSubMnTmp &= "TEXT:" & mnManager2.Bars(0).ItemLinks(c).Caption & "|" & vbCrLf
									End If
									If oApp.SO_TYPE.StartsWith("WIN") Then
										' The tooltip is the display caption plus the shortcut in
										' parentheses when one is set; "(none)" means no shortcut.
										sSubMnTmp &= "TTIP:" & CLN__STD.NTSCStr(mnManager2.Bars(0).ItemLinks(c).DisplayCaption)
										If CLN__STD.NTSCStr(mnManager2.Bars(0).ItemLinks(c).ShortCutDisplayText).Trim() <> "(none)" And CLN__STD.NTSCStr(mnManager2.Bars(0).ItemLinks(c).ShortCutDisplayText) <> "" Then
											sSubMnTmp &= " (" & CLN__STD.NTSCStr(mnManager2.Bars(0).ItemLinks(c).ShortCutDisplayText) & ")"
										End If
										sSubMnTmp &= "|" & vbCrLf
									End If

									If (mnManager2.Bars(0).ItemLinks(c)).GetType().ToString().IndexOf("BarSubItemLink") > -1 Then
										Dim a As SytaVan.NTSBarSubItem = CType(mnManager2.Bars(0).ItemLinks(c).Item, SytaVan.NTSBarSubItem)
										' A sub-item whose only link is "imposta stampante" on a
										' non-WIN system clears the whole record, so it takes no
										' position slot.
										If a.ItemLinks.Count = 1 AndAlso a.ItemLinks(0).Caption.ToLower = "imposta stampante" AndAlso Not oApp.SO_TYPE.StartsWith("WIN") Then
											sSubMnTmp = ""
										Else
											sSubMnTmp &= "SUBMENU:-1|" & vbCrLf
										End If
									End If

									If sSubMnTmp <> "" Then
										sSubMnTmp &= "EVNT:ENTER|" & vbCrLf & "EVNT:CLICK|" & vbCrLf
										If oApp.SO_TYPE = "WIN" Or Not CType(oCtrl.Parent, FRM__CHIL).Parent Is Nothing Then
											nPosOffSet2 += 40
										Else
											nPosOffSet2 += 30
										End If
									End If
								End If
							End If
							' Items that were filtered out append an empty string, which writes
							' nothing.
							sb.Append(sSubMnTmp)
						Next

						'Se win salvo le scorciatoie
						If oApp.SO_TYPE.StartsWith("WIN") And Not mnManager2 Is Nothing AndAlso mnManager2.Bars.Count > 0 Then
							' On WIN, shortcuts are sent as SCUT:item+shortcut for the bar's items
							' and for sub-items up to two levels deep. Deeper levels are not
							' visited.
							For c = 0 To mnManager2.Bars(0).ItemLinks.Count - 1
								If CLN__STD.NTSCStr(mnManager2.Bars(0).ItemLinks(c).ShortCutDisplayText).Trim() <> "(none)" And CLN__STD.NTSCStr(mnManager2.Bars(0).ItemLinks(c).ShortCutDisplayText).Trim() <> "" Then
									sb.Append("SCUT:" & mnManager2.Bars(0).ItemLinks(c).Item.Name & "+" & CLN__STD.NTSCStr(mnManager2.Bars(0).ItemLinks(c).ShortCutDisplayText) & "|" & vbCrLf)
								End If
								If (mnManager2.Bars(0).ItemLinks(c)).GetType().ToString().IndexOf("BarSubItemLink") > -1 Then
									Dim a As SytaVan.NTSBarSubItem = CType(mnManager2.Bars(0).ItemLinks(c).Item, SytaVan.NTSBarSubItem)
									For d = 0 To CType(a, BarCustomContainerItem).ItemLinks.Count - 1
										If CLN__STD.NTSCStr(a.ItemLinks(d).ShortCutDisplayText).Trim() <> "(none)" And CLN__STD.NTSCStr(a.ItemLinks(d).ShortCutDisplayText).Trim() <> "" Then
											sb.Append("SCUT:" & a.ItemLinks(d).Item.Name & "+" & CLN__STD.NTSCStr(a.ItemLinks(d).ShortCutDisplayText) & "|" & vbCrLf)
										End If
										If (a.ItemLinks(d)).GetType().ToString().IndexOf("BarSubItemLink") > -1 Then
											Dim a2 As SytaVan.NTSBarSubItem = CType(CType(a, BarCustomContainerItem).ItemLinks(d).Item, SytaVan.NTSBarSubItem)
											For d2 = 0 To CType(a2, BarCustomContainerItem).ItemLinks.Count - 1
												If CLN__STD.NTSCStr(a2.ItemLinks(d2).ShortCutDisplayText).Trim() <> "(none)" And CLN__STD.NTSCStr(a2.ItemLinks(d2).ShortCutDisplayText).Trim() <> "" Then
													sb.Append("SCUT:" & a2.ItemLinks(d2).Item.Name & "+" & CLN__STD.NTSCStr(a2.ItemLinks(d2).ShortCutDisplayText) & "|" & vbCrLf)
												End If
											Next
										End If
									Next
								End If
							Next
						End If

						If Not Parent Is Nothing Then
							sThisCtrlPrefix = sTmp
						End If
					Else
						'Ricorsione figli
						Dim nT As Integer : nT = 0
						' IS_PNTOOLBAR without bars: children are sorted by their current Top and
						' restacked at 0, 60, 120 before each is serialized, so the new Top is
						' what gets sent. Children at Top 20, 50 and 100 become 0, 60 and 120, and
						' the real controls are moved.
						Dim dtt As New DataTable
						Dim itm As DataRow
						Dim ctrl2 As Control
						dtt.Columns.Add("top", GetType(Integer))
						dtt.Columns.Add("ctrl", GetType(Windows.Forms.Control))
						For Each ctrl2 In oCtrl.Controls
							dtt.Rows.Add(ctrl2.Top, ctrl2)
						Next
						For Each itm In dtt.Select("", "top ASC")
							CType(itm("ctrl"), Windows.Forms.Control).Top = nT
							nT += 60
							IS_GetLayout_Control(CType(itm("ctrl"), Windows.Forms.Control), Nothing, sb)
						Next

						dtt.Clear() : dtt = Nothing
					End If
				Else
					Dim bplainControl As Boolean = False
					' Children are visited in collection order on WIN when SO_TYPE2 is empty, and
					' always for tab controls; otherwise they are visited in reverse order. This
					' order fixes the order of records in sb.
					If (oApp.SO_TYPE.StartsWith("WIN") And oApp.SO_TYPE2 = "") OrElse oCtrl.GetType().ToString() = "SytaVan.NTSTabControl" Then
						For Each ctrl As Control In oCtrl.Controls
							IS_GetLayout_Control(ctrl, Nothing, sb)
						Next
					Else
						For c = oCtrl.Controls.Count - 1 To 0 Step -1
							IS_GetLayout_Control(oCtrl.Controls(c), Nothing, sb)
						Next
					End If
				End If
			End If

			Return True

		Catch ex As Exception
			' Any exception is logged through GestError and reported as False. Text already
			' appended to sb is left in place.
			CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
			Return False

		Finally
			' The Finally runs on every exit from the Try, including the early returns inside it.
			' A FRM__CHIL that has a parent, outside session resume, gets its events attached, is
			' marked as sent and is passed to AttachFormToChildDatatable.
			If Not oCtrl Is Nothing AndAlso TypeOf oCtrl Is FRM__CHIL Then
				If oMenu.oBusnet_IS.bInRipresaSessione = False AndAlso Not CType(oCtrl, FRM__CHIL).Parent Is Nothing Then
					IS_NTSUIControl_AttachEvents(oCtrl, oCtrl, False, Nothing)
					CType(oCtrl, FRM__CHIL).bLayoutSendToClient = True
					'Inoltro il layout al client
					oMenu.oBusnet_IS.AttachFormToChildDatatable(CType(oCtrl, FRM__CHIL))
				End If
			End If

		End Try

	End Function
#End Region

End Class
