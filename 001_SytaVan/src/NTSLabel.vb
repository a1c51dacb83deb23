' A WinForms label for FRM__CHIL forms that binds its text to a "TABLE.FIELD" name and can show a
' hover tooltip. While the form's bInEditingForm is set, hovering highlights the label, and its
' top-left and bottom-right corners start drag operations handled by the form. Position and size
' are exposed in logical units scaled by CLN__STD.dMoltiplicatoreInterfaccia. In BIS mode,
' IS_NTSClick simulates clicks at given coordinates, NTSClickPositionXY reads them back, and
' Visible and Focus do extra work. The owner form is cached in frmBase and refreshed when the
' parent changes.
Imports System.Runtime.InteropServices

Public Class NTSLabel
    Inherits System.Windows.Forms.Label

    'Memorizza il nome del campo del database al quale è agganciato il controllo
    Private strDbField As String = ""
    ''' <summary>
    ''' Passed to GestControlProp on a Ctrl-only press.
    ''' </summary>
    Public EXT As Boolean = False
    Public NO_SBC_TABLET As Boolean = False
    Private bFirstPaint As Boolean = True
    Private strToolTip As String = ""
    Private toolTip1 As System.Windows.Forms.ToolTip = Nothing
    ''' <summary>
    ''' Colour saved on MouseEnter in editing mode and restored on MouseLeave.
    ''' </summary>
    Private colBackPrima As System.Drawing.Color = System.Drawing.Color.Transparent

    ''' <summary>
    ''' Coordinates of the last simulated click, returned by NTSClickPositionXY in BIS mode.
    ''' </summary>
    Private nISx As Integer = 0
    Private nISy As Integer = 0

    Private bIsAggRealTime As Boolean = False

    Private _frmBase As FRM__CHIL

    ''' <summary>
    ''' Resolved lazily from FindForm and cached. DirectCast requires the containing form to be an
    ''' FRM__CHIL. A label not yet on a form yields Nothing, which the hover handlers check for.
    ''' </summary>
    Private Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then
                _frmBase = DirectCast(FindForm(), FRM__CHIL)
            End If

            Return _frmBase
        End Get
        Set(ByVal value As FRM__CHIL)
            _frmBase = value
        End Set
    End Property


    Public Sub New()
        MyBase.New()
        AddHandler Me.Click, AddressOf NTSLabel_Click
        AddHandler Me.MouseDown, AddressOf NTSLabel_MouseDown
        AddHandler Me.MouseUp, AddressOf NTSLabel_MouseUp
        AddHandler Me.StyleChanged, AddressOf NTSLabel_StyleChanged
        AddHandler Me.MouseMove, AddressOf NTSLabel_MouseMove
        AddHandler Me.MouseEnter, AddressOf NTSLabel_MouseEnter
        AddHandler Me.MouseLeave, AddressOf NTSLabel_MouseLeave
        AddHandler Me.ParentChanged, AddressOf NTSLabel_ParentChanged
        ' Above 96 DPI, the font is made one point smaller, keeping its name and style.
        If CLN__STD.nDpi > 96 Then
            Me.Font = New Font(Me.Font.Name, Me.Font.Size - 1, Me.Font.Style)
        End If
        Me.BackColor = System.Drawing.Color.Transparent

        ' Ampersands in the text are shown as they are instead of marking an access key.
        Me.UseMnemonic = False
    End Sub

    Public Sub NTSLabel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        'Evento implementato nell'ambiente di sviluppo BIS
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm Then
            colBackPrima = Me.BackColor
            Me.BackColor = System.Drawing.Color.Violet
        End If
    End Sub

    Public Sub NTSLabel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        'Evento implementato nell'ambiente di sviluppo BIS
        If frmBase Is Nothing Then Exit Sub
        If frmBase.bInEditingForm Then
            Me.BackColor = colBackPrima
        End If
    End Sub

    Public Sub NTSLabel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Evento implementato nell'ambiente di sviluppo BIS
        If frmBase Is Nothing Then Exit Sub 'Evita le Routins in caso di utilizzo in altri ambienti
        If Not (frmBase.bInEditingForm) Then Exit Sub
        frmBase.ResizeControlDragDrop()
        If (Control.ModifierKeys And Keys.Control) <> Keys.Control And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
            ' The hot zones are 7 pixels into two corners. On a 100x20 label, point (95,15) is 5
            ' from the right and 5 from the bottom, giving the resize cursor, and (3,4) gives the
            ' hand. Holding Ctrl or Alt always gives the default cursor.
            If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                Me.Cursor = Cursors.SizeNWSE
            ElseIf e.Y < 7 And e.X < 7 Then
                Me.Cursor = Cursors.Hand
            Else
                Me.Cursor = Cursors.Default
            End If
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub
    Private Sub NTSLabel_StyleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Evento implementato nell'ambiente di sviluppo BIS
        If Me.BorderStyle = BorderStyle.None Then
            Me.AutoSize = True
        Else
            Me.AutoSize = False
        End If
    End Sub

    Private Sub NTSLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'Evento implementato nell'ambiente di sviluppo BIS
        If (((Control.ModifierKeys And Keys.Alt) <> Keys.Alt) AndAlso ((Control.ModifierKeys And Keys.Control) = Keys.Control) AndAlso ((Control.ModifierKeys And Keys.Shift) = Keys.Shift)) Then
            frmBase.GestConfig(Me)
        End If
    End Sub

    Sub NTSLabel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Evento implementato nell'ambiente di sviluppo BIS
        If Not (frmBase.bInEditingForm) Then Exit Sub
        If (Control.ModifierKeys And Keys.Control) <> Keys.Control And (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' These are the same corner zones as MouseMove, for the left button only and with
                ' no Ctrl or Alt. The bottom-right corner starts the form's drag with True, and
                ' the top-left with False.
                If MyBase.Height - e.Y < 7 And MyBase.Width - e.X < 7 Then
                    frmBase.StartDragDrop(Me, True)
                ElseIf e.Y < 7 And e.X < 7 Then
                    frmBase.StartDragDrop(Me, False)
                End If
            End If
        End If

        ' Ctrl without Shift or Alt opens control properties. Ctrl+Shift without Alt is handled in
        ' the Click handler as configuration instead.
        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) And _
          Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) And _
          Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            frmBase.GestControlProp(Me, Me.EXT, Nothing, Nothing)
        End If
    End Sub

    Public Sub NTSLabel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Evento implementato nell'ambiente di sviluppo BIS
        If Not (frmBase.bInEditingForm) Then Exit Sub
        ' Ends whatever drag the form started on MouseDown.
        frmBase.StopDragDrop(Nothing, 0, 0)
    End Sub

    'Proprietà che gestiscono i campi del database collegato al controllo
    Public Property NTSDbField() As String
        Get
            Return strDbField
        End Get
        Set(ByVal value As String)
            strDbField = value
        End Set
    End Property
    'Metodo che esegue il legame dei dati del controllo con la tabella del DataSet
    Public Sub NTSBinding(ByVal objSource As Object)
        ' For example, a BindingSource over table "ARTICO" gives the prefix "ARTICO.". With
        ' NTSDbField "artico.ar_descr", the first seven characters match case-insensitively and
        ' Text is bound to "ar_descr". The source must be a BindingSource whose DataSource is a
        ' DataTable.
        Dim stringName As String
        stringName = (CType(CType(objSource, BindingSource).DataSource, DataTable).TableName & ".").ToUpper() 'CType crea il nome della tabella nell'ambiente ADO
        If strDbField.Substring(0, stringName.Length).ToUpper() = stringName Then
            DataBindings.Add(New System.Windows.Forms.Binding("Text", objSource, strDbField.Substring(stringName.Length)))
        End If
    End Sub

    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            ' In BIS mode, VisibleChanged is raised explicitly after the base setter, even when
            ' the value did not change.
            MyBase.Visible = value

            If CLN__STD.IsBis() Then
                Me.OnVisibleChanged(EventArgs.Empty)
            End If
        End Set
    End Property


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler MyBase.Click, AddressOf NTSLabel_Click
            RemoveHandler MyBase.MouseDown, AddressOf NTSLabel_MouseDown
            RemoveHandler MyBase.MouseUp, AddressOf NTSLabel_MouseUp
            RemoveHandler MyBase.StyleChanged, AddressOf NTSLabel_StyleChanged
            RemoveHandler MyBase.MouseMove, AddressOf NTSLabel_MouseMove
            RemoveHandler MyBase.MouseEnter, AddressOf NTSLabel_MouseEnter
            RemoveHandler MyBase.MouseLeave, AddressOf NTSLabel_MouseLeave
            RemoveHandler MyBase.ParentChanged, AddressOf NTSLabel_ParentChanged
            If Not toolTip1 Is Nothing Then toolTip1.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Gestione gestione del suggerimento in roll-over
    Public Property Tooltip() As String
        Get
            Return strToolTip
        End Get
        Set(ByVal Val As String)
            strToolTip = Val
            ' The previous ToolTip is disposed on every assignment. A new one is built only for
            ' non-blank text: it appears after 300 ms, hides after 5 seconds and shows even when
            ' the form is inactive.
            If Not toolTip1 Is Nothing Then toolTip1.Dispose()
            If Not (strToolTip.Trim = "") Then
                toolTip1 = New System.Windows.Forms.ToolTip
                toolTip1.AutoPopDelay = 5000
                toolTip1.InitialDelay = 300
                toolTip1.ReshowDelay = 500
                toolTip1.ShowAlways = True

                toolTip1.SetToolTip(Me, strToolTip)
            End If
        End Set
    End Property


    <DllImport("user32.dll", EntryPoint:="SetFocus", ExactSpelling:=True, CharSet:=Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SetFocus(ByVal hwnd As IntPtr) As IntPtr
    End Function

    Public Overloads Sub Focus()
        MyBase.Focus()
        ' In BIS mode, the native SetFocus is also called twice on the label's window handle after
        ' the managed Focus.
        If CLN__STD.IsBis() And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub

    Private Sub NTSLabel_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'verifica il form di appartenenza
        frmBase = DirectCast(FindForm(), FRM__CHIL)
    End Sub

    Public Sub IS_NTSClick()
        Try
            ' Simulates a click at (0,0); errors are swallowed.
            IS_NTSClick(0, 0)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub IS_NTSClick(nX As Integer, nY As Integer)
        Try
            nISx = nX
            nISy = nY
            ' The coordinates are stored before Click is raised, so handlers can read them through
            ' NTSClickPositionXY.
            Me.OnClick(Nothing)
        Catch ex As Exception

        End Try
    End Sub

    <System.ComponentModel.Browsable(False)> _
      <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Property IS_AggRealTime() As Boolean
        Get
            Return bIsAggRealTime
        End Get
        Set(value As Boolean)
            bIsAggRealTime = value
        End Set
    End Property


    Public Function NTSClickPositionXY() As Drawing.Point


        ' Outside BIS mode, the real cursor position is converted to the label's client
        ' coordinates.
        If CLN__STD.IsBis() Then
            Return New Drawing.Point(nISx, nISy)
        Else
            Return Me.PointToClient(System.Windows.Forms.Cursor.Position)
        End If

    End Function

    'Gestione delle proprietà per la corretta gestione delle dimensioni e della posizione delle label
    'in relazione al moltriplicatore 
    Public Overloads Property Height() As Integer
        Get
            ' Reads divide by the interface multiplier and writes multiply by it, with VB rounding
            ' to Integer. With a multiplier of 1.25, a base height of 25 reads as 20, and setting
            ' 20 stores 25.
            Return MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Val As Integer)
            MyBase.Height = Val * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Width() As Integer
        Get
            Return MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Val As Integer)
            MyBase.Width = Val * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Overloads Property Size() As Drawing.Size
        Get
            ' Built from the scaled Width and Height, so Size uses the same logical units.
            Return New Drawing.Size(Me.Width, Me.Height)
        End Get
        Set(ByVal Value As Drawing.Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property

    Public Overloads Property Top() As Integer
        Get
            Return MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia
        End Get

        Set(ByVal Val As Integer)
            MyBase.Top = Val * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Left() As Integer
        Get
            Return MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Val As Integer)
            MyBase.Left = Val * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Location() As Drawing.Point
        Get
            ' Goes through the scaled Left and Top, so Location is in logical units as well.
            Return New Drawing.Point(Me.Left, Me.Top)
        End Get
        Set(ByVal Value As Drawing.Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property

End Class
