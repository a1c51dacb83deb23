' Extends the DevExpress ComboBoxEdit so it can be filled from a DataTable, using one column for
' the shown text and another for the value. The item list is rebuilt from the table's non-deleted
' rows, and SelectedValue maps between the two columns by string comparison. The control colours
' itself for focus, required and read-only states. In design mode on its FRM__CHIL host, it relays
' drag, resize and property requests to that form. On Enter it can also open a floating topmost
' list beside itself, which is hidden when the host form moves, resizes, closes, loses activation
' or the control loses focus. Position and size properties are scaled by
' dMoltiplicatoreInterfaccia.
Option Strict Off
Option Explicit On

Public Class NTSComboBox
    Inherits DevExpress.XtraEditors.ComboBoxEdit

	Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr
	
	''' <summary>
	''' Bound table. Once assigned, the control listens to its RowChanged and RowDeleting events,
	''' and NTSComboBox_Disposed clears and disposes it.
	''' </summary>
	Private dt As DataTable = Nothing
	Private strDisplayMember As String = ""
	Private strValueMember As String = ""
	
	''' <summary>
	''' Colour saved on Enter and restored on Leave. NTSSetRichiesto and NTSResetRichiesto also
	''' update it, so Leave restores the right colour.
	''' </summary>
	Private ColoreSfondo As System.Drawing.Color
	''' <summary>
	''' Captured in the constructor, before any state colour is applied, as the baseline colour.
	''' </summary>
	Protected ColoreSfondoStd As System.Drawing.Color
	Protected Friend bRichiesto As Boolean = False
    Protected Friend rgbRichiesto As System.Drawing.Color
    Protected Friend rgbCampoCorrente As System.Drawing.Color
    Public strNomeCampo As String = ""
	Public strDbField As String = ""
	Public EXT As Boolean = False
    Public NO_SBC_TABLET As Boolean = False
	
	''' <summary>
	''' Borderless topmost window holding liList. It is created once in the constructor, shown from
	''' Enter and hidden by most focus and host-form events.
	''' </summary>
	Private frmList As System.Windows.Forms.Form = Nothing
	Private liList As System.Windows.Forms.ListBox = Nothing
	''' <summary>
	''' True only while Enter shows frmList, so that MainForm_Deactivate ignores the deactivation
	''' that showing the window causes.
	''' </summary>
	Private bInVisfList As Boolean = False
	''' <summary>
	''' Zero means the popup keeps its default item height; likewise nItemFontHeight keeps the
	''' default font.
	''' </summary>
	Private nItemHeight As Integer = 0
	Private nItemFontHeight As Integer = 0
	''' <summary>
	''' Index that dt_RowChanged restores when a rebuild leaves nothing selected; -1 disables that.
	''' </summary>
	Public nOldIndexInt As Integer = -1
	
	Private _frmBase As FRM__CHIL
	Private Property frmBase() As FRM__CHIL
		Get
			' The host is looked up lazily and cached; MainForm_ParentChanged refreshes it when
			' the control is moved to another form.
			If _frmBase Is Nothing Then
				_frmBase = CType(Me.FindForm, FRM__CHIL)
			End If
			frmBase = _frmBase
		End Get
		Set(ByVal Value As FRM__CHIL)
			_frmBase = Value
		End Set
	End Property
	
	Private Sub dt_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
		Dim i As Integer
		If dt Is Nothing Then Exit Sub
		
		If strDisplayMember = "" Then Exit Sub
					
		i = 0
		' Every row change rebuilds the whole list, so item positions always match non-deleted row
		' positions.
		Me.Properties.Items.Clear()
		For i = 0 To dt.Rows.Count - 1
			If dt.Rows(i).RowState <> DataRowState.Deleted Then
				Me.Properties.Items.Add(dt.Rows(i).Item(strDisplayMember).ToString)
			End If
		Next i
        ' Clearing the items drops the selection, so the last known index is put back when one is
        ' recorded.
        If (dt.Rows.Count > 0) And (Me.SelectedIndex = -1) Then
            If (Me.nOldIndexInt <> -1) Then
                Me.SelectedIndex = Me.nOldIndexInt
            Else

            End If
        End If

		
	End Sub
	
	Private Sub dt_RowDeleting(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
		Dim i As Integer
		If dt Is Nothing Then Exit Sub
		
		i = 0
		While (i < Me.Properties.Items.Count)
			' The deleting row's current text is compared with every item, and each match is
			' removed from the visible list.
			If Me.Properties.Items(i).ToString = e.Row.Item(strDisplayMember, DataRowVersion.Default).ToString Then
				Me.Properties.Items.RemoveAt(i)
			End If
			i = i + 1
		End While
	End Sub

	Public Property DataSource() As DataTable
		Get
			DataSource = dt
		End Get
		Set(ByVal Value As DataTable)
            ' Resetting both member names means DisplayMember and ValueMember must be set again
            ' after each DataSource assignment, or the list stays empty.
            Me.Properties.Items.Clear()
			strDisplayMember = ""
			strValueMember = ""
			dt = Value
            If Not Value Is Nothing Then
                ' Commits pending changes on the caller's table, so later RowChanged events start
                ' from unchanged rows.
                Value.AcceptChanges()
                AddHandler dt.RowDeleting, AddressOf dt_RowDeleting
                AddHandler dt.RowChanged, AddressOf dt_RowChanged
            End If
		End Set
	End Property
	
	Public Property DisplayMember() As String
		Set(ByVal Value As String)
			Dim i As Integer
			strDisplayMember = Value
			If dt Is Nothing Then Exit Property
			
			' The list is filled only once both names are set, so the second of the two setters to
			' run is the one that fills it.
			If (strDisplayMember <> "") And (strValueMember <> "") Then
                Me.Properties.Items.Clear()
				i = 0
				For i = 0 To dt.Rows.Count - 1
					If dt.Rows(i).RowState <> DataRowState.Deleted Then
                        Me.Properties.Items.Add(dt.Rows(i).Item(strDisplayMember).ToString)
					End If
				Next i
			End If
			' Index 0 is selected whenever the table has rows, even if the list was not filled
			' because the other member name is still empty.
			If dt.Rows.Count > 0 Then
				Me.SelectedIndex = 0
			End If
		End Set
		Get
			DisplayMember = strDisplayMember
		End Get
	End Property
	Public Property ValueMember() As String
		Set(ByVal Value As String)
			Dim i As Integer
			strValueMember = Value
			If dt Is Nothing Then Exit Property
			
			If (strDisplayMember <> "") And (strValueMember <> "") Then
                Me.Properties.Items.Clear()
				i = 0
				For i = 0 To dt.Rows.Count - 1
					If dt.Rows(i).RowState <> DataRowState.Deleted Then
                        Me.Properties.Items.Add(dt.Rows(i).Item(strDisplayMember).ToString)
					End If
				Next i
			End If
			If dt.Rows.Count > 0 Then
				Me.SelectedIndex = 0
			End If
		End Set
		Get
			ValueMember = strValueMember
		End Get
	End Property
	Public Property SelectedValue() As String
		Set(ByVal Value As String)
			Dim i As Integer = 0
			
			If dt Is Nothing Then Exit Property
			If (strDisplayMember = "") Or (strValueMember = "") Then frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 128933553908275605, "Nell' NTSCombobox '|" & Me.Parent.Name & "|' non sono state settate le proprietà 'strDisplayMember' e/o 'strValueMember': Provvedere il prima possibile"))
			For i = 0 To dt.Rows.Count - 1
				If dt.Rows(i).RowState <> DataRowState.Deleted Then
					' Values are compared as strings. The first non-deleted row whose value column
					' matches supplies the display text to select.
					If dt.Rows(i).Item(strValueMember).ToString = Value Then
						Me.SelectedItem = dt.Rows(i).Item(strDisplayMember).ToString
						Exit Property
					End If
				End If
			Next i
			' No match normally clears the selection. When IsBis is true and the value is Nothing,
			' the current selection is kept.
			If IsBis() And (Value = Nothing) Then
            Else
                Me.SelectedIndex = -1
            End If
			
		End Set
		<DebuggerStepThrough()> Get
			Dim i As Integer
			' A missing table returns an empty string, while a table with no matching row returns
			' Nothing.
			If dt Is Nothing Then
				SelectedValue = ""
				Exit Property
			End If
			If (strDisplayMember = "") Or (strValueMember = "") Then
				frmBase.oApp.MsgBoxErr(frmBase.oApp.Tr(Me, 128933553838272917, "Nell' NTSCombobox '|" & Me.Parent.Name & "|' non sono state settate le proprietà 'strDisplayMember' e/o 'strValueMember': Provvedere il prima possibile"))
				SelectedValue = Nothing
			Else
				For i = 0 To dt.Rows.Count - 1
					If dt.Rows(i).RowState <> DataRowState.Deleted Then
						' The lookup runs from the shown text back to the row, so when display
						' texts repeat, the value of the first matching row is returned.
						If dt.Rows(i).Item(strDisplayMember).ToString = Me.Text Then
							SelectedValue = dt.Rows(i).Item(strValueMember).ToString
							Exit Property
						End If
					End If
				Next i
				SelectedValue = Nothing
			End If
		End Get
	End Property
	
	''' <summary>
	''' Must run after the control sits on an FRM__CHIL form, because it reads that form's colours
	''' and subscribes to its events so the floating list hides when the form moves, resizes,
	''' closes, deactivates or leaves.
	''' </summary>
	Public Sub NTSSetParam(ByVal NomeCampo As String)
		rgbRichiesto = frmBase.rgbRichiesto
        rgbCampoCorrente = frmBase.rgbCampoCorrente
		strNomeCampo = NomeCampo
		Me.Properties.DropDownRows = 20
		Me.Properties.AppearanceDisabled.ForeColor = System.Drawing.Color.Black
        AddHandler frmBase.Move, AddressOf MainForm_Move
        AddHandler frmBase.Resize, AddressOf MainForm_Resize
        AddHandler frmBase.FormClosing, AddressOf MainForm_FormClosing
        AddHandler frmBase.Deactivate, AddressOf MainForm_Deactivate
        AddHandler frmBase.Leave, AddressOf MainForm_FormLeave
        AddHandler frmBase.ParentChanged, AddressOf MainForm_ParentChanged
        If Not Me.Enabled Then
            Me.BackColor = frmBase.rgbReadOnly
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        AddHandler Me.Enter, AddressOf NTSComboBox_Enter
        AddHandler Me.Leave, AddressOf NTSComboBox_Leave
        AddHandler Me.KeyDown, AddressOf NTSComboBox_KeyDown
        AddHandler Me.Click, AddressOf NTSComboBox_Click
        AddHandler Me.MouseDown, AddressOf NTSComboBox_MouseDown
        AddHandler Me.MouseUp, AddressOf NTSComboBox_MouseUp
        AddHandler Me.MouseMove, AddressOf NTSComboBox_MouseMove
        AddHandler Me.MouseEnter, AddressOf NTSComboBox_MouseEnter
        AddHandler Me.MouseLeave, AddressOf NTSComboBox_MouseLeave
        AddHandler Me.SelectedIndexChanged, AddressOf NTSComboBox_SelectedIndexChanged
        AddHandler Me.SelectedValueChanged, AddressOf NTSComboBox_SelectedValueChanged
        AddHandler Me.Disposed, AddressOf NTSComboBox_Disposed
        AddHandler Me.EnabledChanged, AddressOf NTSComboBox_EnabledChanged

        ' With text editing disabled, Me.Text can only be one of the item strings, which the
        ' SelectedValue getter relies on.
        Me.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.Properties.DropDownRows = 30
        Me.Properties.AutoHeight = False
        
		ColoreSfondoStd = Me.BackColor

        ' WinListView
        frmList = New System.Windows.Forms.Form()
        frmList.Name = "CB"
        frmList.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        frmList.Opacity = 0.8
        frmList.TopMost = True
        frmList.ShowInTaskbar = False
        frmList.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        liList = New System.Windows.Forms.ListBox()
        liList.Name = "LI"
        liList.Parent = frmList
        liList.Dock = System.Windows.Forms.DockStyle.Fill
        liList.BackColor = System.Drawing.SystemColors.Info
        bInVisfList = False
        AddHandler frmList.Click, AddressOf frmList_Click
        AddHandler liList.Click, AddressOf frmList_Click
    End Sub
	
	
	''' <summary>
	''' These colour changes and the drag handling below apply only while the host form is in
	''' editing mode.
	''' </summary>
	Public Sub NTSComboBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
		If frmBase Is Nothing Then Exit Sub
		
		If frmBase.bInEditingForm Then
			Me.BackColor = System.Drawing.Color.Violet
		End If
	End Sub
	Public Sub NTSComboBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
		If frmBase Is Nothing Then Exit Sub
		
		If frmBase.bInEditingForm Then
			Me.BackColor = System.Drawing.Color.Transparent
		End If
	End Sub
	
	
	Public Sub NTSComboBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		Dim x As Integer
		Dim y As Integer
		
		If frmBase Is Nothing Then Exit Sub
		If Not frmBase.bInEditingForm Then Exit Sub
		
		x = e.X
		y = e.Y
		
		' Events forwarded from a child control are shifted by the child's position into this
		' control's coordinates.
		If Not sender.Equals(Me) Then
			y = y + CType(sender, System.Windows.Forms.Control).Top
			x = x + CType(sender, System.Windows.Forms.Control).Left
		End If
		
		frmBase.ResizeControlDragDrop()
		If Not ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control) And Not ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt) Then
			' The bottom-right 7-pixel corner shows a resize cursor and the top-left corner a move
			' cursor. For example, a 120x20 box with the cursor at (115,16) gives 5 and 4, both
			' below 7, so the resize cursor appears.
			If Me.Height - y < 7 And Me.Width - x < 7 Then
				Me.Cursor = System.Windows.Forms.Cursors.SizeNWSE
			ElseIf y < 7 And x < 7 Then 
				Me.Cursor = System.Windows.Forms.Cursors.Hand
			Else
				Me.Cursor = System.Windows.Forms.Cursors.Default
			End If
		Else
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	
	Public Sub NTSComboBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		Dim x As Integer
		Dim y As Integer
		
		If frmBase Is Nothing Then Exit Sub
		If Not frmBase.bInEditingForm Then Exit Sub
		
		x = e.X
		y = e.Y
		If Not sender.Equals(Me) Then
			y = y + CType(sender, System.Windows.Forms.Control).Top
			x = x + CType(sender, System.Windows.Forms.Control).Left
		End If
		' A left press in a corner starts a resize (True) or a move (False), but only with neither
		' Ctrl nor Alt held.
		If Not ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control) And Not ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt) Then
			If e.Button = System.Windows.Forms.MouseButtons.Left Then
				If Me.Height - y < 7 And Me.Width - x < 7 Then
					frmBase.StartDragDrop(Me, True)
				ElseIf y < 7 And x < 7 Then 
					frmBase.StartDragDrop(Me, False)
				End If
			End If
		End If
        ' Ctrl without Shift or Alt asks the host to handle this control's properties, passing
        ' EXT.
        If ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control) And Not ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift) And Not ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt) Then
            frmBase.GestControlProp(Me, EXT, Nothing, Nothing)
        End If
	End Sub
	
	
	Public Sub NTSComboBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		If frmBase Is Nothing Then Exit Sub
		If Not frmBase.bInEditingForm Then Exit Sub
		
		frmBase.StopDragDrop(Nothing, 0, 0)
	End Sub
	
	Private Sub NTSComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not frmList Is Nothing Then
            frmList.Visible = False
        End If
        ' Ctrl+Shift without Alt asks the host to configure this control.
        If Not ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt) And ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control) And ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift) Then
            frmBase.GestConfig(Me)
        End If
	End Sub
    Public ReadOnly Property Focused() As Boolean
        Get
            ' True also when a child of the control holds focus.
            Return Me.ContainsFocus
        End Get
    End Property
	
	Private Sub NTSComboBox_Disposed(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not (frmList Is Nothing) Then
			frmList.Visible = False
			frmList.Close()
			liList.Dispose()
			liList = Nothing
			frmList.Dispose()
			frmList = Nothing
		End If
		
		' The table passed to DataSource is emptied and disposed here, so other users of the same
		' table see it cleared.
		If Not dt Is Nothing Then
			dt.Clear()
			dt.Dispose()
			dt = Nothing
		End If
		strDisplayMember = Nothing
		strValueMember = Nothing
		strNomeCampo = Nothing
		strDbField = Nothing
	End Sub
	
	Public Sub NTSComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		' Runs the host form's script named after the control plus "_Changed", for example
		' "cbTipo_Changed".
		If Not frmBase Is Nothing Then frmBase.NTSScriptExec((Me.Name.ToString & "_Changed"), Me, Nothing)
	End Sub
	
	Public Sub NTSSetRichiesto()
		bRichiesto = True
        ColoreSfondo = rgbRichiesto
        ' The current colour is replaced only if it is the standard one, so a focus or read-only
        ' colour is left alone.
        If Me.BackColor = ColoreSfondoStd Then
            Me.BackColor = rgbRichiesto
        End If
	End Sub
	Public Sub NTSResetRichiesto()
		bRichiesto = False
		ColoreSfondo = ColoreSfondoStd
		If Me.BackColor = rgbRichiesto Then
			Me.BackColor = ColoreSfondoStd
		End If
	End Sub
	
	Public Sub NTSComboBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim cltrl As System.Windows.Forms.Control
		Dim xList As Integer
		Dim yList As Integer
		Dim i As Integer
		Dim xMouse As Integer
		Dim yMouse As Integer
		
		' With the multiplier forced to 1, Me.Top, Me.Left and Me.Width return raw pixel values
		' during positioning. Finally restores it, including after the early Exit Sub calls inside
		' Try.
		Dim dSaveMoltiplicatoreInterfaccia As Decimal = dMoltiplicatoreInterfaccia
		dMoltiplicatoreInterfaccia = 1
		Try
			ColoreSfondo = Me.BackColor
			Me.BackColor = rgbCampoCorrente
			If Me.Properties.Items.Count = 0 Then
				Exit Sub
			End If
			cltrl = Me
			xMouse = 0
			yMouse = 0
			yList = Me.Top
			xList = Me.Left + Me.Width
			' Adding the Top and Left of every parent, up to and including the top-level form,
			' turns the combo's right edge into an approximate screen position.
			Do While Not (cltrl.Parent Is Nothing)
				yList = yList + cltrl.Parent.Top
				xList = xList + cltrl.Parent.Left
				cltrl = cltrl.Parent
			Loop 
			Dim point As Point = System.Windows.Forms.Cursor.Position
			xMouse = point.X
			point = System.Windows.Forms.Cursor.Position
			yMouse = point.Y
			' Adds the host's non-client size minus 4. For example, a combo at Left 100 and Width
			' 120 on a panel at Left 10, on a form at Left 200 whose width exceeds its client
			' width by 16, gives xList 442.
			yList = CInt(yList + (frmBase.Height * dMoltiplicatoreInterfaccia - frmBase.ClientSize.Height - 4))
			xList = CInt(xList + (frmBase.Width * dMoltiplicatoreInterfaccia - frmBase.ClientSize.Width - 4))
			' If the mouse is over the combo itself, focus came from a click, so no floating list
			' is shown. A list with fewer than two items is never shown either.
			If ((yMouse > yList) And (xMouse > xList - Me.Width) And (yMouse < yList + Me.Height)) And (xMouse < xList) Then
				Exit Sub
            ElseIf Me.Properties.Items.Count < 2 Then
                Exit Sub
            End If
			' WinListView
			frmList.Height = 30
			frmList.Width = Me.Width
			frmList.Top = yList
			frmList.Left = xList
            ' Without a bound table, the item strings are copied. With one, the list box binds to
            ' the same table and member names.
            If DataSource Is Nothing Then
                liList.Items.Clear()
                For i = 0 To Me.Properties.Items.Count - 1
                    liList.Items.Add(Me.Properties.Items.Item(i).ToString)
                Next i
            Else
                liList.DataSource = Nothing
                liList.DataSource = DataSource
                liList.ValueMember = ValueMember
                liList.DisplayMember = DisplayMember
            End If
			liList.SelectedIndex = Me.SelectedIndex
			' Sizes the window to the list's preferred height, minus 3 pixels.
			frmList.Height = liList.PreferredHeight - 3
			bInVisfList = True
            ' The list window is shown only when the application style setting is "-1".
            If frmBase.oApp.StyleVisComboList = "-1" Then
                frmList.Show()
            End If
			bInVisfList = False
            If Not frmBase Is Nothing Then
                With frmBase
                    If Not .oApp Is Nothing Then
                        If .oApp.bTouchScreen Then
                            .TouchModeGestisciTastiera(Me, "enter")
                        End If
                    End If
                End With
            End If
			
			' Focus is moved away from the control and back to it, so that the combo keeps focus
			' after the topmost window is shown.
			frmBase.Focus()
			Me.Focus()
			
		Catch ex As Exception
		Finally
			dMoltiplicatoreInterfaccia = dSaveMoltiplicatoreInterfaccia
		End Try
	End Sub
	
	Public Sub NTSComboBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not frmList Is Nothing Then
			frmList.Visible = False
		End If
		If Not frmBase Is Nothing Then
			frmBase.NTSLastControlFocussed = Me
		End If
		
		' If the saved colour is still the current-field colour, the required or standard colour
		' is used instead.
		Me.BackColor = ColoreSfondo
		If Me.BackColor = rgbCampoCorrente Then
			If bRichiesto Then
				Me.BackColor = rgbRichiesto
			Else
				Me.BackColor = ColoreSfondoStd
			End If
		End If
	End Sub
	
	Public Sub NTSComboBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		' Disabling the control hides the list. The colour then switches to the host's read-only
		' colour, or to ButtonFace when no host is found.
		If Not frmBase Is Nothing And Not Me.Enabled Then
			If Not frmList Is Nothing Then
				frmList.Visible = False
			End If
		End If
		
		If Not Me.Enabled Then
			If Not frmBase Is Nothing Then
				Me.BackColor = frmBase.rgbReadOnly
			Else
				Me.BackColor = System.Drawing.SystemColors.ButtonFace
			End If
		Else
			If bRichiesto Then
				Me.BackColor = rgbRichiesto
			Else
				Me.BackColor = ColoreSfondoStd
			End If
		End If
	End Sub
	
	Public Sub NTSComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		' Unmodified PageUp and PageDown are swallowed so they do not move the selection.
		If Not e.Shift And Not e.Control And Not e.Alt Then
			If e.KeyCode = System.Windows.Forms.Keys.PageUp Then
				e.Handled = True
			End If
			If e.KeyCode = System.Windows.Forms.Keys.PageDown Then
				e.Handled = True
			End If
		End If
	End Sub
	
	''' <summary>
	''' Values are read in the Popup handler the next time the drop-down opens.
	''' </summary>
	Public Sub NTSSetItemHeight(ByVal nHeight As Integer, ByVal nFontHeight As Integer)
		nItemHeight = nHeight
		nItemFontHeight = nFontHeight
	End Sub
	
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A disabled control ignores the mouse wheel, so its selection cannot change that way.
        If Me.Enabled Then
            MyBase.OnMouseWheel(e)
        End If
    End Sub

    Private Sub frmList_Click(ByVal sender As Object, ByVal e As EventArgs)
        frmList.Visible = False
    End Sub
    Public Sub NascontiLista()
        If Not frmList Is Nothing Then
            frmList.Visible = False
        End If
    End Sub

	Public WriteOnly Property NTSSelectedValueDB() As String
		Set(ByVal Value As String)
			' Sets the selection first, then writes Value into the bound field of the current row,
			' converted to that field's present runtime type.
			Me.SelectedValue = Value
			If Me.DataBindings.Count > 0 Then
				With CType(Me.DataBindings.Item(0).DataSource, System.Windows.Forms.BindingSource)
					If Not .Current Is Nothing Then
						' For example, an Int32 field with Value "12" stores NTSCInt("12"). A
						' DBNull field falls to Case Else and stores the string. This assumes the
						' first binding's source is a BindingSource.
						Select Case .Current(Me.DataBindings.Item(0).BindingMemberInfo.BindingField).GetType.ToString
							Case "System.Int16", "System.Int32", "System.Int64"
								.Current(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = NTSCInt(Value)
							Case "System.Double", "System.Decimal"
								.Current(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = NTSCDec(Value)
							Case "System.DateTime"
								.Current(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = NTSCDate(Value)
							Case Else
								.Current(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = Value
						End Select
					End If
				End With
			End If
		End Set
	End Property
	
	Public Property NTSDbField() As String
		Get
			NTSDbField = strDbField
		End Get
		Set(ByVal Value As String)
			strDbField = Value
		End Set
	End Property
	
	Public Sub NTSBinding(ByVal objSource As Object)
		Dim strtmp As String
		Dim bind As System.Windows.Forms.Binding
		' strDbField is expected to look like "TABLE.FIELD". Its prefix is compared without regard
		' to case with the source table's name, and SelectedValue is bound to the remaining field
		' name. For example, "ORDERS.CODE" on table ORDERS binds "CODE".
		strtmp = (CType(CType(objSource, System.Windows.Forms.BindingSource).DataSource, System.Data.DataTable).TableName & ".").ToUpper()
		' strDbField must be at least as long as the table name plus the dot, or Substring throws.
		If strDbField.Substring(0, strtmp.Length).ToUpper = strtmp Then
			bind = New System.Windows.Forms.Binding("SelectedValue", objSource, strDbField.Substring(strtmp.Length))
			Me.DataBindings.Add(bind)
		End If
	End Sub
	
Private Sub NTSComboBox_SelectedIndexChanged(sender As object, e As System.EventArgs)
    If Not frmList Is Nothing Then
        If frmList.Visible Then
            ' Keeps the floating list's highlight in step with keyboard or wheel changes while it
            ' is visible.
            liList.SelectedIndex = Me.SelectedIndex
        End If
    End If
End Sub


Private Sub NTSComboBox_Popup(sender As object, e As System.EventArgs) Handles MyBase.Popup
    ' Applies the sizes set by NTSSetItemHeight. The popup height is capped at 15 rows plus 5
    ' pixels. For example, ItemHeight 20 gives 305 for 30 items and 85 for 4.
    If Me.nItemFontHeight <> 0 Then
        Me.PopupForm.ListBox.Font = New Font(Me.PopupForm.ListBox.Font.Name, Me.nItemFontHeight, Me.PopupForm.ListBox.Font.Style, Me.PopupForm.ListBox.Font.Unit)
    End If
    If Me.nItemHeight <> 0 Then
        Me.PopupForm.ListBox.ItemHeight = Me.nItemHeight
        If Me.PopupForm.ListBox.DataSource.Count > 15 Then
            Me.PopupForm.Height = 15 * Me.nItemHeight + 5
        Else
            Me.PopupForm.Height = Me.PopupForm.ListBox.DataSource.Count * Me.nItemHeight + 5
        End If
    End If
End Sub


	''' <summary>
	''' Each of these host-form handlers only hides the floating list, since its position would no
	''' longer match the combo.
	''' </summary>
	Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not frmList Is Nothing Then
			frmList.Visible = False
		End If
	End Sub
	
	Private Sub MainForm_Move(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not frmList Is Nothing Then
			frmList.Visible = False
		End If
	End Sub
	
	Private Sub MainForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs)
		' Clicking the floating list deactivates the host form, so the row under the cursor is
		' selected here. Example: ItemHeight 13, cursor 40 px below the top of the first row gives
		' row 3 (0-based, 39 to 51 px). A point on no row gives -1, which becomes 0.
		If Not bInVisfList And Not frmList Is Nothing Then
			If (System.Windows.Forms.Cursor.Position.X > frmList.Left And System.Windows.Forms.Cursor.Position.X < frmList.Left + frmList.Width) And System.Windows.Forms.Cursor.Position.Y > frmList.Top And System.Windows.Forms.Cursor.Position.Y < frmList.Top + frmList.Height And frmList.Visible Then
				Dim idx As Integer = liList.IndexFromPoint(liList.PointToClient(System.Windows.Forms.Cursor.Position))
				If idx < 0 Then
					idx = 0
				End If
				Me.SelectedIndex = idx
			End If
			frmList.Visible = False
		End If
	End Sub
	
	Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
		If Not frmList Is Nothing Then
			frmList.Visible = False
		End If
	End Sub
	
	Private Sub MainForm_FormLeave(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not frmList Is Nothing Then
			frmList.Visible = False
		End If
	End Sub
	
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Detaches the handlers added in the constructor, DataSource and NTSSetParam. Reading
            ' frmBase here may still look up the form.
            If Not (frmList Is Nothing) Then
                RemoveHandler frmList.Click, AddressOf frmList_Click
            End If
            If Not (liList Is Nothing) Then
                RemoveHandler liList.Click, AddressOf frmList_Click
            End If
            If Not (dt Is Nothing) Then
                RemoveHandler dt.RowDeleting, AddressOf dt_RowDeleting
                RemoveHandler dt.RowChanged, AddressOf dt_RowChanged
            End If
            RemoveHandler Me.Enter, AddressOf NTSComboBox_Enter
            RemoveHandler Me.Leave, AddressOf NTSComboBox_Leave
            RemoveHandler Me.KeyDown, AddressOf NTSComboBox_KeyDown
            RemoveHandler Me.Click, AddressOf NTSComboBox_Click
            RemoveHandler Me.MouseDown, AddressOf NTSComboBox_MouseDown
            RemoveHandler Me.MouseUp, AddressOf NTSComboBox_MouseUp
            RemoveHandler Me.MouseMove, AddressOf NTSComboBox_MouseMove
            RemoveHandler Me.MouseEnter, AddressOf NTSComboBox_MouseEnter
            RemoveHandler Me.MouseLeave, AddressOf NTSComboBox_MouseLeave
            RemoveHandler Me.SelectedIndexChanged, AddressOf NTSComboBox_SelectedIndexChanged
            RemoveHandler Me.SelectedValueChanged, AddressOf NTSComboBox_SelectedValueChanged
            RemoveHandler Me.EnabledChanged, AddressOf NTSComboBox_EnabledChanged
            If Not frmBase Is Nothing Then
                RemoveHandler frmBase.Resize, AddressOf MainForm_Resize
                RemoveHandler frmBase.FormClosing, AddressOf MainForm_FormClosing
                RemoveHandler frmBase.Deactivate, AddressOf MainForm_Deactivate
                RemoveHandler frmBase.Leave, AddressOf MainForm_FormLeave
                RemoveHandler frmBase.ParentChanged, AddressOf MainForm_ParentChanged
            End If
        End If

        MyBase.Dispose(disposing)
        ' Detached only once the base has raised Disposed, so NTSComboBox_Disposed still runs.
        RemoveHandler Me.Disposed, AddressOf NTSComboBox_Disposed
    End Sub
	
	
	Public Shadows Property Visible() As Boolean
		Get
			Visible = MyBase.Visible
		End Get
		Set(ByVal Value As Boolean)
			MyBase.Visible = Value
            ' When IsBis is true, VisibleChanged is raised explicitly after setting the base
            ' value.
            If IsBis() Then
                Me.OnVisibleChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Raises Enter or Leave with no arguments, which runs NTSComboBox_Enter or NTSComboBox_Leave
    ''' and any other subscribers.
    ''' </summary>
    Public Sub IS_NTSEnter()
        Me.OnEnter(Nothing)
    End Sub
    Public Sub IS_NTSLeave()
        Me.OnLeave(Nothing)
    End Sub
    ''' <summary>
    ''' Replaces the host's response buffer and appends the display text of each current row, each
    ''' followed by "|". For example, rows A and B give "Name|COMBOITEMS|A|B|". Nothing is appended
    ''' without a table.
    ''' </summary>
    Public Sub IS_NTSComboGetItems()
        Dim childForm As FRM__CHIL
        If Not Me.Enabled Then Exit Sub
        childForm = CType(Me.FindForm(), FRM__CHIL)
        childForm.IS_ChildRespondSB = New System.Text.StringBuilder
        If Not Me.DataSource Is Nothing Then
            Dim st As String = ""
            For Each riga As DataRow In DataSource.Select("", "", DataViewRowState.CurrentRows)
                st &= riga(Me.DisplayMember).ToString & "|"
            Next
            childForm.IS_ChildRespondSBAppend(childForm, Me.Name & "|COMBOITEMS|" & st)
        End If
    End Sub
    ''' <summary>
    ''' When IsBis is true and the control is visible, the Win32 SetFocus call is made twice on the
    ''' control's handle after the normal focus.
    ''' </summary>
    Public Overloads Sub Focus()
        MyBase.Focus()
        If IsBis() And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the cached host after the form's parent changes.
    ''' </summary>
    Private Sub MainForm_ParentChanged(sender As Object, e As System.EventArgs)
        frmBase = CType(Me.FindForm, FRM__CHIL)
    End Sub

    ''' <summary>
    ''' Size and position are exposed in logical units. For example, with a multiplier of 1.25,
    ''' setting Width 100 stores 125 pixels, and reading it back gives 100. CInt rounds the result.
    ''' </summary>
    Public Property Height() As Integer
        Get
            Return CInt(MyBase.Height / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Property Width() As Integer
        Get
            Return CInt(MyBase.Width / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property
    ''' <summary>
    ''' Size and Location go through the scaled properties above, so they use logical units too.
    ''' </summary>
    Public Property Size() As System.Drawing.Size
        Get
            Return New Size(Me.Width, Me.Height)
        End Get
        Set(ByVal Value As Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property
    Public Property Top() As Integer
        Get
            Return CInt(MyBase.Top / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Property Left() As Integer
        Get
            Return CInt(MyBase.Left / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Property Location() As System.Drawing.Point
        Get
            Return New Point(Me.Left, Me.Top)
        End Get
        Set(ByVal Value As Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property


End Class
