''' <summary>
''' A fixed DevExpress toolbar or menu bar: quick customization, the drag border and closing are all
''' turned off, and it fills its whole row. Each link added or removed is reported to the owning
''' FRM__CHIL form through IS_ControlAdded and IS_ControlRemoved. The form is reached through the
''' link's manager, which must be an NTSBarManager, and then its Form's FindForm. NTSSetToolTip is
''' called separately to turn captions into hints. The handlers attached in the constructor are
''' detached in Dispose.
''' </summary>
Public Class NTSBar
    Inherits DevExpress.XtraBars.Bar

    Public Sub New()
        MyBase.New()
        With Me.OptionsBar
            .AllowQuickCustomization = False ' gestione della personalizzazione non permessa
            .DrawDragBorder = False
            .UseWholeRow = True
            .DisableClose = True
        End With
        AddHandler Me.LinkAdded, AddressOf Me_LinkAdded
        AddHandler Me.LinkDeleted, AddressOf Me_LinkDeleted
    End Sub

    Private Sub Me_LinkAdded(ByVal sender As Object, ByVal e As DevExpress.XtraBars.LinkEventArgs)
        ' gestione dell'aggiunta di un item di toolbar (o di menu)
        If e.Link.Item.GetType().ToString().ToUpper().IndexOf("NTS") = -1 And Me.DesignMode() Then
            MsgBox("ATTENZIONE: il nuovo item di toolbar (o menu) '" & e.Link.Item.GetType().ToString() & "' non è di tipo NTS: SOSTITUIRLO!!!!!!!!!!", MsgBoxStyle.Exclamation)
        End If
        ' The form is notified only when both the manager's Form and its containing form exist.
        ' The casts require an NTSBarManager and an FRM__CHIL form.
        If Not (DirectCast(e.Link.Manager, NTSBarManager).Form Is Nothing) Then
            If Not (DirectCast(e.Link.Manager, NTSBarManager).Form.FindForm Is Nothing) Then
                CType(DirectCast(e.Link.Manager, NTSBarManager).Form.FindForm, FRM__CHIL).IS_ControlAdded(e.Link.Item)
            End If
        End If
    End Sub

    Private Sub Me_LinkDeleted(ByVal sender As Object, ByVal e As DevExpress.XtraBars.LinkEventArgs)
        If Not (e.Link.Manager Is Nothing) Then
            If Not (CType(e.Link.Manager, NTSBarManager).Form Is Nothing) Then
                If Not (CType(e.Link.Manager, NTSBarManager).Form.FindForm Is Nothing) Then
                    CType(CType(e.Link.Manager, NTSBarManager).Form.FindForm, FRM__CHIL).IS_ControlRemoved(e.Link.Item, sender)
                End If
            End If
        End If
    End Sub

    Public Sub NTSSetToolTip()
        Me.EndUpdate()
        Dim nCont As Integer

        For nCont = 0 To Me.ItemLinks.Count - 1
            'abilita l'hint (tooltip) per gli item della toolbar (o di menu) impostando l'hint al testo dell'item
            Me.ItemLinks(nCont).Item.Hint = Me.ItemLinks(nCont).Item.Caption
            'abilita l'Unified Interface impostando il tasto + comunemente utilizzato comunemente
            With Me.ItemLinks(nCont).Item
                ' An item with any shortcut key keeps just its caption as hint. For example, a
                ' "Zoom" item with no shortcut gets "Zoom (F5)", and unlisted captions get nothing
                ' appended.
                If .ItemShortcut.Key = Keys.None Then
                    Select Case .Caption
                        Case "Zoom"
                            .Hint = .Hint & " (F5)"
                        Case "Guida", "Help"
                            .Hint = .Hint & " (F1)"
                        Case "Esci"
                            .Hint = .Hint & " (Esc)"
                    End Select
                End If
            End With
        Next
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler MyBase.LinkAdded, AddressOf Me_LinkAdded
            RemoveHandler MyBase.LinkDeleted, AddressOf Me_LinkDeleted
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
