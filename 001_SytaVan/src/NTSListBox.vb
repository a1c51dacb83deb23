' A DevExpress ListBoxControl subclass that works with its host FRM__CHIL form. It colours its
' background to show disabled, required and focused states, and runs form scripts when the
' selection changes and when focus leaves. While the form is in editing mode, mouse gestures move,
' resize or configure the control. The host form is looked up lazily and refreshed on
' ParentChanged. NTSSetParam should run before the colour handlers, because it captures the
' standard background and copies the form's colours. Position and size properties multiply by
' dMoltiplicatoreInterfaccia on set and divide on get, so callers work in unscaled units.
Imports DevExpress
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports System.ComponentModel.DesignerCategoryAttribute
Imports System.ComponentModel
Imports System.ComponentModel.Design

Public Class NTSListBox
    Inherits ListBoxControl

#Region " Dichiarazioni di variabili private per il funzionamento interno "
    ''' <summary>
    ''' Background that Leave restores. Enter saves it, and NTSSetRichiesto or NTSResetRichiesto
    ''' replace it.
    ''' </summary>
    Private ColoreSfondo As Color
    ''' <summary>
    ''' Standard background captured by NTSSetParam; used when the field is enabled and not
    ''' required.
    ''' </summary>
    Protected ColoreSfondoStd As Color
    ''' <summary>
    ''' Required flag; makes EnabledChanged and Leave choose rgbRichiesto over the standard
    ''' background.
    ''' </summary>
    Protected Friend bRichiesto As Boolean = False
    Protected Friend rgbRichiesto As Color
    ''' <summary>
    ''' Focus highlight, LightYellow until NTSSetParam copies the form's colour.
    ''' </summary>
    Protected Friend rgbCampoCorrente As Color = Color.LightYellow
#End Region

#Region " Dichiarazioni delle proprietà pubbliche "
    Public strNomeCampo As String = ""
    ''' <summary>
    ''' Expected as "TABLE.COLUMN"; NTSBinding compares the part before the dot with the bound table
    ''' name.
    ''' </summary>
    Public strDbField As String = ""
    ''' <summary>
    ''' Passed to GestControlProp when properties are opened with Ctrl+click in editing mode.
    ''' </summary>
    Public EXT As Boolean = False
    'NTS_MODIFICHE_STZ_LITE
    Public NO_SBC_TABLET As Boolean = False
#End Region

    Private _frmBase As FRM__CHIL
    ''' <summary>
    ''' Resolved on first use via FindForm. The result stays Nothing while the control has no form,
    ''' so later reads try again. A form that is not a FRM__CHIL makes CType throw.
    ''' </summary>
    Private Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then
                _frmBase = CType(Me.FindForm(), FRM__CHIL)
            End If

            Return _frmBase
        End Get
        Set(ByVal value As FRM__CHIL)
            _frmBase = value
        End Set
    End Property
  
#Region " Inizializzazione "
    Public Sub New()
        ' Row height follows the current font height.
        Me.ItemHeight = Me.Font.Height
    End Sub

#End Region

    ''' <summary>
    ''' Uses ContainsFocus, so this is also true when a child of the control holds focus.
    ''' </summary>
    Public ReadOnly Property Focused() As Boolean
        Get
            Return Me.ContainsFocus
        End Get
    End Property

    ''' <summary>
    ''' Dereferences frmBase without a check, so the control must already sit on a FRM__CHIL form.
    ''' The current BackColor becomes the standard colour, so call this before any state colour is
    ''' applied.
    ''' </summary>
    Public Sub NTSSetParam(ByVal NomeCampo As String)
        ColoreSfondoStd = Me.BackColor
        rgbRichiesto = frmBase.rgbRichiesto
        rgbCampoCorrente = frmBase.rgbCampoCorrente
        strNomeCampo = NomeCampo
        If Me.Enabled = False Then
            Me.BackColor = frmBase.rgbReadOnly
        End If
    End Sub

    ''' <summary>
    ''' Disabled uses the form's read-only colour, or ButtonFace when there is no form. Enabled uses
    ''' the required or standard colour.
    ''' </summary>
    Public Sub NTSComboBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        If Me.Enabled = False Then
            If frmBase IsNot Nothing Then
                Me.BackColor = frmBase.rgbReadOnly
            Else
                Me.BackColor = SystemColors.ButtonFace
            End If
            Exit Sub

        End If
        If Me.bRichiesto = True Then
            Me.BackColor = Me.rgbRichiesto
        Else
            Me.BackColor = Me.ColoreSfondoStd
        End If
    End Sub

    ''' <summary>
    ''' BackColor changes only if it currently shows the standard colour, so a focus highlight or
    ''' read-only colour is kept. ColoreSfondo is updated so that Leave later restores the required
    ''' colour.
    ''' </summary>
    Public Sub NTSSetRichiesto()
        bRichiesto = True
        ColoreSfondo = rgbRichiesto
        If Me.BackColor = ColoreSfondoStd Then
            Me.BackColor = rgbRichiesto
        End If
    End Sub

    ''' <summary>
    ''' Mirrors NTSSetRichiesto: only a background that shows the required colour goes back to
    ''' standard.
    ''' </summary>
    Public Sub NTSResetRichiesto()
        bRichiesto = False
        ColoreSfondo = ColoreSfondoStd
        If Me.BackColor = rgbRichiesto Then
            Me.BackColor = ColoreSfondoStd
        End If
    End Sub

    ''' <summary>
    ''' Runs the form script named after the control, e.g. a control named lbxTest triggers
    ''' "lbxTest_Changed".
    ''' </summary>
    Public Sub NTSListBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedValueChanged
        If Not frmBase Is Nothing Then
            frmBase.NTSScriptExec(Me.Name.ToString & "_Changed", Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Saves the current colour before highlighting, so Leave can put it back. On touch-screen apps
    ''' the form also handles the on-screen keyboard.
    ''' </summary>
    Public Sub NTSListBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ColoreSfondo = Me.BackColor
        Me.BackColor = rgbCampoCorrente
        If Not frmBase Is Nothing Then
            With frmBase
                If Not .oApp Is Nothing Then
                    If .oApp.bTouchScreen Then
                        .TouchModeGestisciTastiera(Me, "enter")
                    End If
                End If
            End With
        End If
    End Sub

   
    ''' <summary>
    ''' Bare PageUp and PageDown (Keys.Prior and Keys.Next) are marked handled. With Shift, Ctrl or
    ''' Alt held they pass through.
    ''' </summary>
    Public Sub NTSListBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.Shift = False And e.Control = False And e.Alt = False Then
            If e.KeyCode = Keys.Prior Then
                e.Handled = True
            End If
            If e.KeyCode = Keys.Next Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records this control as the form's last focused control and runs its "_Leave" script before
    ''' restoring the colour. If the saved colour is itself the highlight (e.g. Enter ran twice
    ''' through IS_NTSEnter), the required or standard colour is used instead.
    ''' </summary>
    Public Sub NTSListBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If Not frmBase Is Nothing Then
            frmBase.NTSLastControlFocussed = Me
            frmBase.NTSScriptExec(Me.Name.ToString & "_Leave", Me, Nothing)
        End If
        Me.BackColor = ColoreSfondo
        If Me.BackColor = rgbCampoCorrente Then
            If Me.bRichiesto Then
                Me.BackColor = Me.rgbRichiesto
            Else
                Me.BackColor = Me.ColoreSfondoStd
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Shift+click without Alt opens the form's configuration for this control.
    ''' </summary>
    Private Sub NTSListBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        If (Control.ModifierKeys And Keys.Alt) <> Keys.Alt _
                   And (Control.ModifierKeys And Keys.Control) = Keys.Control _
                   And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            frmBase.GestConfig(Me)
        End If
    End Sub

    'NTS__ STD CONTROK PER GESTIONE RIDIMENSIONAMENTO DRAG E DROP NOME CONTROLLO
    Public Sub NTSListBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        ' Acts only in the form's editing mode, and ResizeControlDragDrop runs on every move.
        ' Corner zones are 7 px: on a 100x80 control, a pointer at (95,75) gives 80-75=5 and
        ' 100-95=5, both under 7, so it shows the resize cursor. The top-left zone shows a hand
        ' instead.
        If frmBase Is Nothing Then
        Else
            If frmBase.bInEditingForm = False Then Exit Sub

            Call frmBase.ResizeControlDragDrop()

            If (Control.ModifierKeys And Keys.Control) <> Keys.Control _
            And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then

                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then

                    Me.Cursor = System.Windows.Forms.Cursors.SizeNWSE
                ElseIf e.Y < 7 And e.X < 7 Then
                    Me.Cursor = System.Windows.Forms.Cursors.Hand
                Else

                    Me.Cursor = System.Windows.Forms.Cursors.Default

                End If

            Else
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End If
        End If
    End Sub

    Public Sub NTSListBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' In single-selection mode, any button press selects the item under the pointer, so a
        ' right click also moves the selection.
        If Me.SelectionMode = SelectionMode.One Then
            Me.SelectedIndex = Me.IndexFromPoint(New System.Drawing.Point(e.X, e.Y))
        End If

        If frmBase Is Nothing Then
        Else

            ' A left press in the bottom-right zone starts a resize (True), and in the top-left
            ' zone a move (False). These are the same zones that MouseMove marks. Ctrl alone opens
            ' the property editor.
            If frmBase.bInEditingForm = False Then Exit Sub

            '---------------RESIZE--------------------
            If (Control.ModifierKeys And Keys.Control) <> Keys.Control _
                       And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
                'resize bottom right
                If e.Button = MouseButtons.Left Then

                    If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then

                        Call frmBase.StartDragDrop(Me, True)
                    ElseIf e.Y < 7 And e.X < 7 Then

                        Call frmBase.StartDragDrop(Me, False)

                    End If

                End If

            End If

            '------------------------PROPERTIES---------------------------------
            If (Control.ModifierKeys And Keys.Control) = Keys.Control _
                   And (Control.ModifierKeys And Keys.Shift) <> Keys.Shift _
                   And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then

                Call frmBase.GestControlProp(Me, Me.EXT, Nothing, Nothing)

            End If
            '------------------------------------------------------------------
        End If

    End Sub

    ''' <summary>
    ''' In editing mode, releasing the button ends any drag started in MouseDown.
    ''' </summary>
    Public Sub NTSListBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        If frmBase Is Nothing Then
        Else
            If frmBase.bInEditingForm = False Then Exit Sub

            Call frmBase.StopDragDrop(Nothing, 0, 0)

        End If
    End Sub


    ''' <summary>
    ''' Sets SelectedValue and also writes into the current row of the first binding, which must use
    ''' a BindingSource. The string is converted to the type of the value already there: if it holds
    ''' an Int32, "12" is stored via NTSCInt. A DBNull value falls to Case Else and receives the raw
    ''' string.
    ''' </summary>
    Public WriteOnly Property NTSSelectedValueDB() As String
        Set(ByVal Value As String)

            MyBase.SelectedValue = Value

            If Me.DataBindings.Count > 0 Then
                Dim myBS As BindingSource = CType(Me.DataBindings(0).DataSource, BindingSource)

                Select Case myBS.Current(Me.DataBindings(0).BindingMemberInfo.BindingField).GetType.ToString
                    Case "System.Int16", "System.Int32", "System.Int64"
                        myBS.Current( _
                            Me.DataBindings(0).BindingMemberInfo.BindingField) = NTSCInt(Value)
                    Case "System.Double", "System.Decimal"
                        myBS.Current( _
                            Me.DataBindings(0).BindingMemberInfo.BindingField) = NTSCDec(Value)
                    Case "System.DateTime"
                        myBS.Current( _
                            Me.DataBindings(0).BindingMemberInfo.BindingField) = NTSCDate(Value)
                    Case Else
                        myBS.Current( _
                            Me.DataBindings(0).BindingMemberInfo.BindingField) = Value
                End Select
            End If

        End Set
    End Property

    Public Property NTSDbField() As String
        Get
            Return strDbField
        End Get
        Set(ByVal Value As String)
            strDbField = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs a BindingSource over a DataTable. For table "ARTICO" and strDbField
    ''' "artico.ar_codart", P is "ARTICO.", the prefix matches and SelectedValue binds to
    ''' "ar_codart". A strDbField shorter than P makes Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub NTSBinding(ByVal objSource As Object)
        Dim P As String = (CType(CType(objSource, BindingSource).DataSource, System.Data.DataTable).TableName & ".").ToUpper


        If strDbField.Substring(0, P.Length).ToUpper = P Then
            Dim myBinding As New Binding("SelectedValue", objSource, strDbField.Substring(P.Length))
            Me.DataBindings.Add(myBinding)
        End If
    End Sub


    ''' <summary>
    ''' Any DataTable source, including a typed one whose type name contains "DataTable", has its
    ''' pending row changes accepted when it is assigned.
    ''' </summary>
    Private Sub NTSListBox_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataSourceChanged
        If Not Me.DataSource Is Nothing Then
            If Me.DataSource.GetType.ToString.IndexOf("DataTable") > -1 Then
                CType(Me.DataSource, System.Data.DataTable).AcceptChanges()
            End If
        End If
    End Sub


#Region "Visible"
    ''' <summary>
    ''' When IsBis() is true, OnVisibleChanged is raised again after the base setter.
    ''' </summary>
    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            'NTS_NewXP
            MyBase.Visible = Value
            '<<20060414-001 - Modifica teoricamente puntuale per ottenere lo scrollbar>>
            If IsBis() Then
                MyBase.OnVisibleChanged(EventArgs.Empty)
            End If
        End Set
    End Property
#End Region

    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' When IsBis() is true and the control is visible, the Win32 SetFocus call is also made twice
    ''' on the control's handle.
    ''' </summary>
    Public Overloads Sub Focus()
        MyBase.Focus()
        If IsBis() And Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub
    
#Region "IS_NTSEnterLeave"
    ''' <summary>
    ''' Calling the base OnEnter and OnLeave raises Enter and Leave, so the handlers above run
    ''' without a real focus change. They ignore the Nothing arguments.
    ''' </summary>
    Public Sub IS_NTSEnter()
        MyBase.OnEnter(Nothing)
    End Sub

    Public Sub IS_NTSLeave()
        MyBase.OnLeave(Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Keeps the cached form current; it becomes Nothing when the control leaves every form.
    ''' </summary>
    Private Sub NTSListBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        Dim x As FRM__CHIL = CType(Me.FindForm, FRM__CHIL)

        Me.frmBase = x
    End Sub




    ''' <summary>
    ''' The stored value is scaled. With a factor of 1.25, setting 80 stores 100 and reading gives
    ''' 80. CInt rounds, so some values may not round-trip exactly.
    ''' </summary>
    Public Shadows Property Height() As Integer
        Get
            Dim s As Integer = MyBase.Height
            Return CInt(s / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property

    Public Shadows Property Width() As Integer
        Get
            Dim s As Integer = MyBase.Width
            Return CInt(s / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property

    ''' <summary>
    ''' Built from the shadowing Width and Height, so it scales the same way. Code that reaches the
    ''' control through a base-class reference gets raw, unscaled values.
    ''' </summary>
    Public Shadows Property Size() As System.Drawing.Size
        Get
            Dim s As New System.Drawing.Size
            s.Width = Me.Width
            s.Height = Me.Height
            Return s
        End Get
        Set(ByVal Value As System.Drawing.Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property

    Public Overloads Property Top() As Integer
        Get
            Dim s As Integer = MyBase.Top
            Return CInt(s / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property

    Public Overloads Property Left() As Integer
        Get
            Dim s As Integer = MyBase.Left
            Return CInt(s / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property

    ''' <summary>
    ''' Built from the scaled Left and Top, as Size is built from Width and Height.
    ''' </summary>
    Public Shadows Property Location() As System.Drawing.Point
        Get
            Dim s As New System.Drawing.Point
            s.X = Me.Left
            s.Y = Me.Top
            Return s
        End Get
        Set(ByVal Value As System.Drawing.Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property


End Class
