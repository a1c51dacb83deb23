Option Explicit On

Imports DevExpress.XtraTab
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel.Design

<System.ComponentModel.Designer(GetType(SytaVan.TabControlDesigner))> _
Public Class NTSTabControl
    Inherits DevExpress.XtraTab.XtraTabControl

    Public EXT As Boolean = False
    Private nVisibileSetFromCode As Integer = 2

    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    <System.ComponentModel.Editor(GetType(TabpageCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Shadows ReadOnly Property TabPages() As DevExpress.XtraTab.XtraTabPageCollection
        Get

            Return MyBase.TabPages

        End Get
    End Property

    Public Sub New()
        MyBase.New()
        AddHandler Me.ControlAdded, AddressOf Me.NTSTabControl_ControlAdded
        AddHandler Me.MouseDown, AddressOf Me.NTSTabControl_MouseDown
        AddHandler Me.Click, AddressOf Me.NTSTabControl_Click
        AddHandler Me.SelectedPageChanged, AddressOf Me.NTSTabControl_SelectedPageChanged
        AddHandler Me.Enter, AddressOf Me.NTSTabControl_Enter
        AddHandler Me.Leave, AddressOf Me.NTSTabControl_Leave
    End Sub

    Public ReadOnly Property Focused() As Boolean
        Get
            Return Me.ContainsFocus
        End Get
    End Property

    Public Sub NTSTabControl_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs)

        If e.Page Is Nothing Then Exit Sub

        Dim i As Integer

        SetFontPageFocuses(e.Page, True)
        SetFontPageFocuses(e.PrevPage, False)

        Dim nControlliCanPossibilmenteAvereFocusContenutiDirettamenteNellaTabPage As Integer = 0

        For i = 0 To e.Page.Controls.Count - 1
            If e.Page.Controls(i).TabStop Then
                nControlliCanPossibilmenteAvereFocusContenutiDirettamenteNellaTabPage += 1
            End If
        Next

        If nControlliCanPossibilmenteAvereFocusContenutiDirettamenteNellaTabPage > 0 Then
            If Not CType(Me.FindForm(), FRM__CHIL).oApp Is Nothing Then
                CType(Me.FindForm(), FRM__CHIL).oApp.MsgBoxErr(CType(Me.FindForm(), FRM__CHIL).oApp.Tr(Me, 127798286010000000, "ATTENZIONE: nel TabPage selezionato sono presenti controlli contenuti direttamente nel TabPage: inserire un NTSPanel nel Tabpage che contenga tutti gli oggetti che possano avere il Focus"))
            End If
        Else
            If e.Page.Controls.Count > 0 Then
                If e.Page.Controls(0).Controls.Count > 0 And Me.Focused Then
                    If Not ((Control.ModifierKeys And (Keys.Shift)) <> 0 Or _
                            (Control.ModifierKeys And (Keys.Control)) <> 0 Or _
                            (Control.ModifierKeys And (Keys.Alt)) <> 0) Then
                        If Not CLN__STD.IsBis Then NTSSendKeys.Send(Me.Handle, "{TAB}")
                    End If
                End If
            End If
        End If

        If Not e.PrevPage Is Nothing Then
            CType(Me.FindForm(), FRM__CHIL).NTSScriptExec(Me.Name.ToString & "_SelectedPageChanged", e.PrevPage, Nothing)
        End If

    End Sub
    Public Sub NTSTabControl_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        SetFontPageFocuses(Me.SelectedTabPage, True)
    End Sub
    Public Sub NTSTabControl_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        SetFontPageFocuses(Me.SelectedTabPage, False)
    End Sub

    Public Sub NTSTabControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        If Me.Controls(Me.Controls.Count - 1).GetType.ToString.IndexOf("TabPage") > -1 Then
            AddHandler Me.Controls(Me.Controls.Count - 1).Leave, AddressOf NTSTabControlItem_Leave
            AddHandler Me.Controls(Me.Controls.Count - 1).Enter, AddressOf NTSTabControlItem_Enter
            CType(Me.Controls(Me.Controls.Count - 1), NTSTabPage).Appearance.Header.Font _
                           = New Font(CType(Me.Controls(Me.Controls.Count - 1), NTSTabPage).Appearance.Header.Font, FontStyle.Regular)
        End If

        If Not Me.FindForm() Is Nothing Then
            CType(Me.FindForm(), FRM__CHIL).IS_ControlAdded(e.Control)
        End If
    End Sub

    Private Sub NTSTabControl_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        If Not Me.FindForm() Is Nothing Then
            CType(Me.FindForm(), FRM__CHIL).IS_ControlRemoved(e.Control, sender)
        End If
    End Sub
    Public Sub NTSTabControlItem_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        SetFontPageFocuses(Me.SelectedTabPage, False)
    End Sub
    Public Sub NTSTabControlItem_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        SetFontPageFocuses(Me.SelectedTabPage, True)
        If Me.Focused Then
            Dim frm As System.Windows.Forms.Form = Me.FindForm

            If Not frm Is Nothing Then
                CType(frm, FRM__CHIL).NTSLastControlFocussed = Me
                CType(frm, FRM__CHIL).NTSScriptExec(Me.Name.ToString & "_Leave", Me, Nothing)
            End If
        End If
    End Sub
    Private Sub NTSTabControl_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) And ((Control.ModifierKeys And Keys.Control) = Keys.Control) And ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) Then
            CType(Me.FindForm(), FRM__CHIL).GestConfig(Me)
        End If


        If Not Me.FindForm Is Nothing Then
            Dim oFrm As FRM__CHIL = DirectCast(Me.FindForm, FRM__CHIL)

            If Not oFrm.oApp Is Nothing Then
                If oFrm.oApp.bTouchScreen = True Then

                    oFrm.TouchModeGestisciTastiera(Me, "enter")

                End If

            End If

            oFrm = Nothing

        End If

    End Sub


    Public Sub NTSTabControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (((Control.ModifierKeys And Keys.Control) = Keys.Control) And Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) And Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt)) Then
            If Not Me.FindForm Is Nothing Then
                Try
                    'apro gestione control
                    CType(Me.FindForm(), FRM__CHIL).GestControlProp(Nothing, CType(Me.SelectedTabPage, NTSTabPage).EXT, Nothing, Me.SelectedTabPage)
                Catch ex As Exception
                    If CType(Me.FindForm(), FRM__CHIL).oApp Is Nothing Then
                        MsgBox("Inserire solo TabPage di tipo NTSTabPage")
                    Else
                        CType(Me.FindForm(), FRM__CHIL).oApp.MsgBoxErr(CType(Me.FindForm(), FRM__CHIL).oApp.Tr(Me, 127791222137500000, "Il TabPage selezionato non è di tipo 'NTSTabPage'. Visualizzazione della form di configurazione del controllo annullata"))
                    End If
                End Try
            End If
        End If
    End Sub


    <System.Diagnostics.DebuggerNonUserCode()> _
    Default Public ReadOnly Property NTSTabPages(ByVal strName As String) As XtraTabPage
        Get
            Try
                strName = strName.ToUpper
                Dim pageX As NTSTabPage
                For Each pageX In Me.TabPages
                    If pageX.Name.ToUpper = strName Then Return pageX
                Next
                Return Nothing
            Catch ex As Exception
                CType(FindForm(), FRM__CHIL).oApp.MsgBoxErr(CType(FindForm(), FRM__CHIL).oApp.Tr(Me, 127855995727986404, "Nel TabControl '|" & Name & "|' non è stata trovata nessuna pagina con nome '|" & strName & "|'."))
                Return Nothing
            End Try
        End Get
    End Property

    Default Public ReadOnly Property NTSTabPages(ByVal i As Integer) As XtraTabPage
        Get
            Try
                Return Me.TabPages.Item(i)
            Catch ex As Exception
                CType(FindForm(), FRM__CHIL).oApp.MsgBoxErr(CType(FindForm(), FRM__CHIL).oApp.Tr(Me, 127856007618142654, "Nel TabControl '|" & Name & "|' non è stata trovata nessuna pagina con indice '|" & i.ToString & "|'."))
                Return Nothing
            End Try
        End Get
    End Property

    Public Property NTSEnable(ByVal strTabPageName As String) As Boolean
        Get
            Return Me.NTSTabPages(strTabPageName).PageEnabled
        End Get
        Set(ByVal Value As Boolean)
            CType(Me.NTSTabPages(strTabPageName), NTSTabPage).PageEnabled = Value
            If CLN__STD.IsBis Then OnEnabledChanged(New System.EventArgs())
        End Set
    End Property

    Public Property NTSVisible(ByVal strTabPageName As String) As Boolean
        Get
            Return Me.NTSTabPages(strTabPageName).PageVisible
        End Get
        Set(ByVal Value As Boolean)
            CType(Me.NTSTabPages(strTabPageName), NTSTabPage).PageVisible = Value
        End Set
    End Property


    Private Sub SetFontPageFocuses(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal bFocus As Boolean)
        If page Is Nothing Then Exit Sub

        If bFocus Then
            page.Appearance.Header.Font = New Font(page.Appearance.Header.Font, FontStyle.Underline Or FontStyle.Bold)
        Else
            page.Appearance.Header.Font = New Font(page.Appearance.Header.Font, FontStyle.Regular)
        End If
    End Sub

    Public Shadows Property Visible() As Boolean
        Get
            If nVisibileSetFromCode = 2 Then nVisibileSetFromCode = -1
            If CLN__STD.IsBis Then
                Return nVisibileSetFromCode
            Else
                Return MyBase.Visible
            End If
        End Get
        Set(ByVal Value As Boolean)
            Dim bFiredFromSetCode As Boolean = False
            If Not nVisibileSetFromCode = MyBase.Visible And CLN__STD.IsBis And Not nVisibileSetFromCode = 2 Then bFiredFromSetCode = True
            'devo metterlo per primo prima che arrivi l'evento
            nVisibileSetFromCode = Value
            MyBase.Visible = Value
            If bFiredFromSetCode Then OnVisibleChanged(EventArgs.Empty)
        End Set
    End Property


    Public Sub IS_NTSEnter()
        OnEnter(Nothing)
    End Sub
    Public Sub IS_NTSLeave()
        OnLeave(Nothing)
    End Sub


    Public Sub IS_NTSSelectedIndexChanged(ByVal strTabName As String)
        Dim page As XtraTabPage
        For Each page In Me.TabPages
            If page.Name.ToUpper = strTabName.ToUpper Then
                Me.SelectedTabPage = page
                Exit For
            End If
        Next
    End Sub

    Private Sub IS_NTSUITabControl_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles MyBase.SelectedPageChanged
        If sender Is Nothing Then Return
        If e Is Nothing Then Return
        If e.Page Is Nothing Then Return

        If Not (e.Page.Appearance.HeaderActive.Font.Height = CType(sender, NTSTabControl).AppearancePage.Header.Font.Height) Then
            e.Page.Appearance.HeaderActive.Font = CType(sender, NTSTabControl).AppearancePage.Header.Font
            e.Page.Appearance.Header.Font = CType(sender, NTSTabControl).AppearancePage.Header.Font
            e.Page.Appearance.HeaderDisabled.Font = CType(sender, NTSTabControl).AppearancePage.Header.Font
            e.Page.Appearance.PageClient.Font = CType(sender, NTSTabControl).AppearancePage.Header.Font
        End If

    End Sub

#Region " INVOCO UNO SPECIFICO FISSO "
    Public Overloads Sub Focus()
        MyBase.Focus()
        If CLN__STD.IsBis And Me.Visible Then
            SetFocus(Me.Handle)
            SetFocus(Me.Handle)
        End If
    End Sub

#Region " DIVIDO IL TOP E IL LEFT PER IL MOLTIPLICATORE "
    Public Overloads Property Height() As Integer
        Get
            Return MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia

        End Get

        Set(ByVal Value As Integer)
            MyBase.Height = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property
    Public Overloads Property Width() As Integer
        Get
            Return MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia

        End Get

        Set(ByVal Value As Integer)
            MyBase.Width = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Size() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(Me.Width, Me.Height)
        End Get

        Set(ByVal Value As System.Drawing.Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property

    Public Overloads Property Top() As Integer
        Get
            Return MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Top = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Left() As Integer
        Get
            Return MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal Value As Integer)
            MyBase.Left = Value * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Overloads Property Location() As Point
        Get
            Return New Point(Me.Left, Me.Top)
        End Get
        Set(ByVal Value As Point)
            Me.Left = Value.X
            Me.Top = Value.Y
        End Set
    End Property

#End Region

#End Region


#Region " OVERRIDE INVOCATI DALLA SERIALIZZAZIONE "

    Friend Class TabpageCollectionEditor
        Inherits CollectionEditor
        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

        Protected Overrides Function CreateCollectionItemType() As Type
            Return GetType(SytaVan.NTSTabPage)
        End Function

    End Class

#End Region

End Class
