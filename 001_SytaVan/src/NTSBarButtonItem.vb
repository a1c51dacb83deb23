''' <summary>
''' A DevExpress toolbar button that adds modifier-key shortcuts, change events and a scripted
''' click. On each press, Ctrl+Shift opens configuration and Ctrl alone opens control properties on
''' the form given by the NTSBarManager's FrmParent. After that, a focused NTSGrid's first view runs
''' its Leave handler. Enabled and Visible raise their change events only on real transitions, and
''' Visible follows the item's first link. IS_NTSClick either opens a help address for the item
''' named TLBGUIDA or raises the ordinary click.
''' </summary>
Public Class NTSBarButtonItem
    Inherits DevExpress.XtraBars.BarButtonItem
    Public EXT As Boolean = False
    Public Event VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
    Private strGlyphPath As String = ""
    Public Sub New()
        MyBase.New()
        AddHandler Me.ItemPress, AddressOf Me_ItemPress
    End Sub

    Private Sub Me_ItemPress(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Alt is not tested here, so Ctrl+Shift+Alt also opens configuration. The next branch
        ' excludes Shift, so both branches never fire on the same press.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            DirectCast(Manager, NTSBarManager).FrmParent.GestConfig(Me)
        End If

        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) And _
          Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) And _
          Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
            DirectCast(Manager, NTSBarManager).FrmParent.GestControlProp(Me, Me.EXT, Nothing, Nothing)
        End If

        'CALCOLO FILTRO SULL'ULTIMO CONTROLLO CHE HA AVUTO IL FOCUS IN MODALITA' LIST NELL'ULTIMO FORM AD ESSERE STATO ATTIVATO
        Dim ctrl As Control = DirectCast(Manager, NTSBarManager).FrmParent.NTSFindControlFocused(DirectCast(Manager, NTSBarManager).FrmParent)
        ' This runs on every press, whatever the modifiers. It only touches a control whose type
        ' name contains "NTSGrid" and that has at least one view.
        If Not (ctrl Is Nothing) Then
            If ctrl.GetType().ToString.IndexOf("NTSGrid") > -1 Then
                If DirectCast(ctrl, NTSGrid).Views.Count > 0 Then
                    DirectCast(DirectCast(ctrl, NTSGrid).Views(0), NTSGridView).Me_Leave(DirectCast(DirectCast(ctrl, NTSGrid).Views(0), NTSGridView), Nothing)
                End If
            End If
        End If

    End Sub

    Public Overrides Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            If Not (MyBase.Enabled = value) Then
                MyBase.Enabled = value
                RaiseEvent EnabledChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visibility is kept on the first link, not on the item. An item with no links reads as
    ''' visible.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            If (Me.Links.Count > 0) Then
                Return Me.Links.Item(0).Visible
            End If
            Return True
        End Get
        Set(ByVal value As Boolean)
            If (Me.Links.Count > 0) Then
                If Not (Me.Links.Item(0).Visible = value) Then
                    Me.Links.Item(0).Visible = value
                    RaiseEvent VisibleChanged(Me, EventArgs.Empty)
                End If
            ElseIf Not (Me.Manager Is Nothing) AndAlso Me.Manager.Bars.Count > 0 Then ' caso in cui l'item non è ancora stato aggiunto alla toolbar
                With Me.Manager.Bars.Item(0)
                    For i As Integer = 0 To .LinksPersistInfo.Count - 1
                        If .LinksPersistInfo.Item(i).Item.Id = Me.Id AndAlso .LinksPersistInfo.Item(i).Item.Caption = Me.Caption Then
                            .LinksPersistInfo.Item(i).Visible = value 'con versioni Motore 6.2  non è mai settato
                            Exit For
                        End If
                    Next
                End With
            End If
        End Set
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' LargeGlyph is disposed and Hint cleared only when a Glyph is present.
            If Not (Me.Glyph Is Nothing) Then
                Me.Glyph.Dispose()
                Me.Glyph = Nothing
                If Not (Me.LargeGlyph Is Nothing) Then
                    Me.LargeGlyph.Dispose()
                End If
                Me.LargeGlyph = Nothing
                Me.Hint = ""
            End If
            RemoveHandler MyBase.ItemPress, AddressOf Me_ItemPress
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Property GlyphPath() As String
        Get
            Return Me.strGlyphPath
        End Get
        Set(ByVal Val As String)
            Me.strGlyphPath = Val
            ' The path is stored even if it is blank or missing. Glyph changes only when the file
            ' exists, and Image.FromFile keeps that file open until the image is disposed.
            If Not (Me.strGlyphPath.Trim = "") Then
                If System.IO.File.Exists(Me.strGlyphPath) Then
                    Me.Glyph = System.Drawing.Image.FromFile(Me.strGlyphPath)
                End If
            End If
        End Set
    End Property

    Public Sub IS_NTSClick() ' metodo che simula il comportamento del NTSClick
        Try
            ' Visible here is the first-link visibility defined above. Any exception in the whole
            ' routine is swallowed.
            If Me.Enabled And Me.Visible Then
                If Me.Name.ToUpper = "TLBGUIDA" Then ' scelta della funzione da eseguire (in questo caso è la guida)

                    Dim frmBase As FRM__CHIL = CType(DirectCast(Me.Manager, NTSBarManager).FrmParent, FRM__CHIL)
                    Dim strCodice As String = frmBase.HelpContext
                    Dim st As New CLE__CLDP
                    st.strPar1 = strCodice
                    st.strPar2 = "bs" & CType(frmBase, System.Windows.Forms.Control).Name.Substring(3).Replace("_", "-").ToLower() & ".htm"
                    st.strPar3 = "bs" & frmBase.strNomeFile.Substring(2).Replace("_", "-").ToLower() & ".htm"
                    ' A help context of "*" is replaced by a page name built from strNomeFile. For
                    ' example, "XXAB_CD" loses two characters, has underscores turned into hyphens
                    ' and is lowercased, giving "bsab-cd.htm".
                    If strCodice = "*" Then
                        strCodice = "bs" & frmBase.strNomeFile.Substring(2).Replace("_", "-").ToLower() & ".htm"
                    End If

                    Dim strURL_HelpSrv As String = ""
                    ' One of two fixed help servers is picked by whether the lowercased
                    ' HelpRemotoURL setting names the first one. The address then gets a number
                    ' computed from the application version, "/html/" and the help code.
                    Dim strHelpRemotoURL As String = frmBase.oMenu.GetSettingBus("OPZIONI", ".", ".", "HelpRemotoURL", "", " ", "").ToLower()
                    If (strHelpRemotoURL.Contains("www.support-eu.example")) Then
                        If strURL_HelpSrv = "" Then strURL_HelpSrv = "https://www.support-eu.example/BusHelpWs/helpnet"
                    Else
                        If strURL_HelpSrv = "" Then strURL_HelpSrv = "https://www.support.example/BusHelpWs/helpnet"
                    End If
                    strURL_HelpSrv = strURL_HelpSrv & (1994 + frmBase.oApp.BUSNET_VERSION).ToString & "/html/" & strCodice

                    frmBase.IS_ExecOnSbc("", strURL_HelpSrv)

                Else
                    ' Every other item raises the ordinary click for itself.
                    MyBase.OnClick(Nothing)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
