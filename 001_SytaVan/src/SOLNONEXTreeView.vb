''' <summary>
''' A TreeView for forms of type FRM__CHIL that does three jobs. When the owning form is in editing
''' mode, mouse events drive that form's drag, resize and property handling. Position and size are
''' read and written through CLN__STD.dMoltiplicatoreInterfaccia. When CLN__STD.IsBis() is true, it
''' keeps oNodeRootTmp as a cloned snapshot of the root nodes and checks the live tree against it
''' whenever certain messages, invalidations or collection changes arrive. Each check raises
''' IS_NodeAdded, IS_NodeDeleted, IS_NodeTextChanged or IS_NodeImageChanged for the differences
''' found, and refreshes the snapshot whenever a change was detected.
''' </summary>
Public Class NTSTreeView
    Inherits System.Windows.Forms.TreeView

#Region "Variabili"
    ''' <summary>
    ''' Passed as the second argument to frmBase.GestControlProp on a Ctrl-click.
    ''' </summary>
    Public EXT As Boolean = False
    Public NO_SBC_TABLET As Boolean = False

    ''' <summary>
    ''' Cache behind frmBase: filled lazily from FindForm and refreshed on ParentChanged.
    ''' </summary>
    Private _frmBase As FRM__CHIL
#End Region

#Region "Proprieta"
    Friend Property frmBase() As FRM__CHIL
        Get
            If _frmBase Is Nothing Then
                _frmBase = Me.FindForm
            End If
            Return _frmBase
        End Get
        Set(ByVal Value As FRM__CHIL)
            _frmBase = Value
        End Set
    End Property
#End Region

#Region "Funzioni per Ridimensionamento.."
    Public Sub NTSTreeView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' This handler acts only while the form is in editing mode.
        If Me.frmBase Is Nothing OrElse Not Me.frmBase.bInEditingForm Then Exit Sub
        frmBase.ResizeControlDragDrop()

        ' With neither Ctrl nor Alt held, the 7-pixel square at the bottom-right corner shows a
        ' resize cursor and the one at the top-left shows a hand, matching the zones MouseDown
        ' uses to start a drag.
        If (Control.ModifierKeys And System.Windows.Forms.Keys.Control) <> System.Windows.Forms.Keys.Control And (Control.ModifierKeys And System.Windows.Forms.Keys.Alt) <> System.Windows.Forms.Keys.Alt Then
            If Me.Height - e.Y < 7 And Me.Width - e.X < 7 Then
                Me.Cursor = System.Windows.Forms.Cursors.SizeNWSE
            ElseIf e.Y < 7 And e.X < 7 Then
                Me.Cursor = System.Windows.Forms.Cursors.Hand
            Else
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End If
        Else
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Public Sub NTSTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If Me.frmBase Is Nothing OrElse Not Me.frmBase.bInEditingForm Then Exit Sub

        ' Ctrl or Alt suppresses dragging. With the left button, the bottom-right corner starts a
        ' drag with True and the top-left corner a drag with False.
        If (Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control OrElse (Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt Then
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            If Me.Height - e.Y < 7 AndAlso Me.Width - e.X < 7 Then
                frmBase.StartDragDrop(Me, True)
            ElseIf e.Y < 7 AndAlso e.X < 7 Then
                frmBase.StartDragDrop(Me, False)
            End If
        End If

        ' The empty branch takes every other case, so GestControlProp runs only when Ctrl is held
        ' and neither Shift nor Alt is.
        If (Control.ModifierKeys And System.Windows.Forms.Keys.Control) <> System.Windows.Forms.Keys.Control OrElse (Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift OrElse (Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt Then
        Else
            Me.frmBase.GestControlProp(Me, Me.EXT, Nothing, Nothing)
        End If
    End Sub

    Public Sub NTSTreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        If Not Me.frmBase Is Nothing AndAlso Me.frmBase.bInEditingForm Then
            Me.frmBase.StopDragDrop(Nothing, 0, 0)
        End If
    End Sub

    Private Sub NTSTreeView_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' The control may be moved to another form, so the cached form is re-read rather than
        ' kept.
        Me.frmBase = Me.FindForm
    End Sub

    Public ReadOnly Property Focused() As Boolean
        Get
            ' ContainsFocus is also true when a child window has the focus, not just this control.
            Return Me.ContainsFocus
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Detaches the same handlers that the Handles clauses attach.
            RemoveHandler Me.MouseDown, AddressOf NTSTreeView_MouseDown
            RemoveHandler Me.MouseUp, AddressOf NTSTreeView_MouseUp
            RemoveHandler Me.MouseMove, AddressOf NTSTreeView_MouseMove
            RemoveHandler Me.ParentChanged, AddressOf NTSTreeView_ParentChanged
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

    Friend oNodeRootTmp As New ArrayList 'Per evitare che duplichi il treeview

    'Evento per catturare il click di quando si espande il tree...
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' The base call runs first so that m.Result holds the result the tree view produced, which
        ' the test below reads.
        MyBase.WndProc(m)
        ' The check is told that nodes changed only for these exact combinations of message,
        ' parameters and result. For any other message it still runs, but it only recounts when
        ' IS_SuspendEvent is set.
        IS_ControllaNodi((m.Msg = &H110F And m.WParam = 0 And m.LParam = 0 And m.Result = 0) Or _
                (m.Msg = &H1101 And m.WParam = 0 And m.Result = 1) Or _
                (m.Msg = &HB And m.WParam = 0 And m.LParam = 0 And m.Result = 0) Or _
                (m.Msg = &H113F And m.WParam = 0 And m.LParam <> 0 And m.Result = 1))
    End Sub

    ' Mono's TreeView gets none of those messages: it repaints after each change of its nodes but the removal
    ' of one out of sight (under a collapsed node), which it tells only its UI Automation, by an internal event
    Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
        MyBase.OnInvalidated(e)
        IS_ControllaNodi(True)
    End Sub

    Public Sub New()
        ' Looks up a non-public static field of TreeView by reflection. When it exists, its value
        ' is used as a key in this control's Events list, so raising that event runs the node
        ' check.
        Events.AddHandler(GetType(System.Windows.Forms.TreeView).GetField("UIACollectionChangedEvent", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic)?.GetValue(Nothing), New System.ComponentModel.CollectionChangeEventHandler(Sub() IS_ControllaNodi(True)))
    End Sub

    ''' <summary>
    ''' Takes the snapshot of the root nodes. It holds clones, so later edits to the live nodes
    ''' show up as differences against it.
    ''' </summary>
    Friend Sub IS_AggiornaNodiTmp()
        Me.oNodeRootTmp.Clear()
        For x As Integer = 0 To Me.Nodes.Count - 1
            ' TreeNode.Clone copies child nodes too, which the count check and CompareNode rely
            ' on.
            Me.oNodeRootTmp.Add(Me.Nodes(x).Clone)
        Next
    End Sub

    Private Sub IS_ControllaNodi(ByVal bNodiCambiati As Boolean)
        ' Outside IsBis, while the form is loading, or with no form, nothing is tracked or raised.
        If (Not CLN__STD.IsBis()) Then Exit Sub

        Dim x As Integer = 0 : Dim i As Integer = 0
        Dim bNodeChange As Boolean = False

        If frmBase Is Nothing Then Exit Sub
        Try
            If frmBase.NTSInFormLoad Then Exit Sub
            If Me.IS_SuspendEvent Then
                ' Suspended mode raises no events. It subtracts each snapshot root and its
                ' descendants from the live total, for example 7 live nodes against 2 roots with 2
                ' and 3 descendants gives 0, meaning no change.
                i = Me.GetNodeCount(True)
                For x = 0 To Me.oNodeRootTmp.Count - 1
                    i -= 1
                    i -= CType(Me.oNodeRootTmp(x), System.Windows.Forms.TreeNode).GetNodeCount(True)
                Next
                If (Not i = 0) Then 'Se non sono identici prendo in considerazione il cambio...
                    bNodeChange = True
                End If
            Else
                If bNodiCambiati Then

                    'Controllo aggiunta di un NODE
                    If Me.Nodes.Count > Me.oNodeRootTmp.Count Then
                        ' Roots are matched by name at the same index. The first position whose
                        ' name differs, or that lies past the snapshot's end, is raised as added,
                        ' and control jumps straight to refreshing the snapshot, so one addition
                        ' is reported per check. With snapshot A,B and live A,X,B, X is raised.
                        For x = 0 To Me.Nodes.Count - 1
                            If Me.oNodeRootTmp.Count > x AndAlso Me.Nodes(x).Name = CType(Me.oNodeRootTmp(x), System.Windows.Forms.TreeNode).Name Then
                                Continue For
                            End If
                            RaiseEvent IS_NodeAdded(Me, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Me.Nodes(x), Windows.Forms.MouseButtons.None, 0, 0, 0))
                            bNodeChange = True
                            GoTo AggiornaNodi
                        Next
                    End If

                    'Controllo eliminazione di un NODE
                    If Me.Nodes.Count < Me.oNodeRootTmp.Count Then
                        ' Unlike additions, this loop continues after a match fails: each snapshot
                        ' position whose name differs from the live one, or lies beyond the live
                        ' count, is raised as deleted. With snapshot A,B,C and live A,B, only C is
                        ' raised.
                        For x = 0 To Me.oNodeRootTmp.Count - 1
                            If Me.Nodes.Count > x AndAlso Me.Nodes(x).Name = CType(Me.oNodeRootTmp(x), System.Windows.Forms.TreeNode).Name Then
                                Continue For
                            End If
                            RaiseEvent IS_NodeDeleted(Me, New System.Windows.Forms.TreeNodeMouseClickEventArgs(CType(Me.oNodeRootTmp(x), System.Windows.Forms.TreeNode), Windows.Forms.MouseButtons.None, -1, 0, 0))
                            bNodeChange = True
                        Next
                    End If

                    ' Remaining roots are compared pairwise by index. CompareNode raises its own
                    ' events, and the loop stops at the first root that differs.
                    For x = 0 To Me.Nodes.Count - 1
                        If Not Me.CompareNode(Me.Nodes(x), CType(Me.oNodeRootTmp(x), System.Windows.Forms.TreeNode)) Then
                            bNodeChange = True
                            Exit For
                        End If
                    Next
                End If
            End If

AggiornaNodi:
            ' Refreshing only on a detected change keeps the next check measuring against the last
            ' reported state.
            If bNodeChange Then
                Me.IS_AggiornaNodiTmp()
            End If

        Catch ex As Exception
            ' Any exception during the check is swallowed.
            Dim strErrore As String = ex.ToString
        End Try
    End Sub

#Region "Variabili"
    'Variabile che mi identifica l'ultimo nodo che ha avuto il fuoco (per i controlli CSTREE e CSSTREE)
    Public IS_strLastNodeFocus As String = ""
    ''' <summary>
    ''' While True, checks only recount nodes and refresh the snapshot, without raising events.
    ''' </summary>
    Public IS_SuspendEvent As Boolean = False
    'Definisco gli eventi che utilizzero nella MDT del CSSTREE come Impostato il txtNome
    Public Event IS_NodeAdded As System.Windows.Forms.TreeNodeMouseClickEventHandler
    ''' <summary>
    ''' The event argument's clicks field tells the kind of change: 0 for added, -1 for deleted, 1
    ''' for text, 2 for image. The button is always None.
    ''' </summary>
    Public Event IS_NodeDeleted As System.Windows.Forms.TreeNodeMouseClickEventHandler
    Public Event IS_NodeTextChanged As System.Windows.Forms.TreeNodeMouseClickEventHandler
    Public Event IS_NodeImageChanged As System.Windows.Forms.TreeNodeMouseClickEventHandler
#End Region

#Region "Invocazione Esterna degli eventi dei TreeNode."
    Public Function IS_GetNodeName(ByVal oNode As System.Windows.Forms.TreeNode) As String
        ' Builds the node's name followed by "?", then each ancestor's name followed by "ç",
        ' walking up to the root, and finally strips every "§". Node C under B under A gives
        ' "C?BçAç".
        Dim str As String = oNode.Name & "?"
        While Not (oNode.Parent Is Nothing)
            oNode = oNode.Parent
            str &= oNode.Name & "ç"
        End While
        str = str.Replace("§", "")
        Return str
    End Function
    Public Function IS_GetNodeText(ByVal oNode As System.Windows.Forms.TreeNode) As String
        ' Every "?" in the text is replaced with "*NTS9*".
        Return oNode.Text.Replace("?", "*NTS9*")
    End Function

    Public Sub IS_NTSClick()
        Try
            ' Passes Nothing as the event arguments, and any exception from click handlers is
            ' discarded.
            Me.OnClick(Nothing)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub IS_NTSOnMouseClick(ByRef oNode As System.Windows.Forms.TreeNode, ByVal e As System.Windows.Forms.MouseButtons)
        ' Builds the click arguments with zero clicks at coordinates 0,0.
        Me.OnNodeMouseClick(New System.Windows.Forms.TreeNodeMouseClickEventArgs(oNode, e, 0, 0, 0))
    End Sub
    Public Sub IS_NTSEnter()
        ' Enter and Leave are raised with Nothing as their arguments.
        Me.OnEnter(Nothing)
    End Sub
    Public Sub IS_NTSLeave()
        Me.OnLeave(Nothing)
    End Sub
#End Region

#Region "Funzioni V5 Per Treeview<->TreeTable"

    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    Public Shadows Sub Focus()
        MyBase.Focus()
        'Se sono su TW sicuramente non può usare WinApi...
        'Faccio ben 2 chiamata visto e considerato che poi non ci sta il Fuoco sul Controllo...Bug M/S con questi controlli..
        If CLN__STD.IsBis() And Me.Visible Then
            ' Reading Handle creates the window handle if it does not exist yet.
            NTSTreeView.SetFocus(Me.Handle)
            NTSTreeView.SetFocus(Me.Handle)
        End If
    End Sub

    Public Shadows Property Height() As Integer
        Get
            ' The getter divides by the multiplier and the setter multiplies by it. With 1.5, a
            ' base height of 150 reads as 100, and setting 100 stores 150. The same holds for
            ' Width, Top and Left.
            Return MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal iValue As Integer)
            MyBase.Height = iValue * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Shadows Property Width() As Integer
        Get
            Return MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal iValue As Integer)
            MyBase.Width = iValue * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Property Size() As System.Drawing.Size
        Get
            ' Built from the shadowed Width and Height, so both values are already divided by the
            ' multiplier.
            Return New System.Drawing.Size(Width, Height)
        End Get
        Set(ByVal ss As System.Drawing.Size)
            ' Width is set before Height, and each assignment goes through the multiplier
            ' separately.
            Width = ss.Width
            Height = ss.Height
        End Set
    End Property

    Public Shadows Property Top() As Integer
        Get
            Return MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal iValue As Integer)
            MyBase.Top = iValue * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property

    Public Shadows Property Left() As Integer
        Get
            Return MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia
        End Get
        Set(ByVal iValue As Integer)
            MyBase.Left = iValue * CLN__STD.dMoltiplicatoreInterfaccia
        End Set
    End Property


    Public Property Location() As System.Drawing.Point
        Get
            ' Combines the shadowed, scaled Left and Top. The setter assigns X and then Y.
            Return New System.Drawing.Point(Left, Top)
        End Get
        Set(ByVal ss As System.Drawing.Point)
            Left = ss.X
            Top = ss.Y
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True only if the node and its whole subtree match the snapshot node. Image, text and
    ''' added-child checks raise one event and return at once. Every deleted child is raised, and
    ''' the recursion into children still runs before False is returned. If an exception occurs, it
    ''' is caught and the function returns the default False.
    ''' </summary>
    Private Function CompareNode(ByVal oNodeStart As System.Windows.Forms.TreeNode, ByVal oNodeTmp As System.Windows.Forms.TreeNode) As Boolean
        Dim x As Integer = 0
        Dim bRestartCtrl As Boolean = False
        Try
            If Not oNodeStart.ImageIndex = oNodeTmp.ImageIndex Or _
            Not oNodeStart.SelectedImageIndex = oNodeTmp.SelectedImageIndex Or _
            oNodeStart.ImageKey <> oNodeTmp.ImageKey Or _
            oNodeStart.SelectedImageKey <> oNodeTmp.SelectedImageKey Then
                'Mi ha cambiato Immagine
                RaiseEvent IS_NodeImageChanged(Me, New System.Windows.Forms.TreeNodeMouseClickEventArgs(oNodeStart, Windows.Forms.MouseButtons.None, 2, 0, 0))
                Return False
            End If
            'Controllo cambio testo
            If oNodeStart.Text <> oNodeTmp.Text Then
                'Mi ha cambiato Testo
                RaiseEvent IS_NodeTextChanged(Me, New System.Windows.Forms.TreeNodeMouseClickEventArgs(oNodeStart, Windows.Forms.MouseButtons.None, 1, 0, 0))
                Return False
            End If

            'Controllo aggiunta di un NODE
            If oNodeStart.Nodes.Count > oNodeTmp.Nodes.Count Then
                For x = 0 To oNodeStart.Nodes.Count - 1
                    ' Children are matched by name at the same index, as at the root level, and
                    ' only the first mismatch is raised as added.
                    If oNodeTmp.Nodes.Count > x AndAlso oNodeStart.Nodes(x).Name = oNodeTmp.Nodes(x).Name Then
                        Continue For
                    End If
                    RaiseEvent IS_NodeAdded(Me, New System.Windows.Forms.TreeNodeMouseClickEventArgs(oNodeStart.Nodes(x), Windows.Forms.MouseButtons.None, 0, 0, 0))
                    Return False
                Next
            End If

            'Controllo eliminazione di un NODE
            If oNodeStart.Nodes.Count < oNodeTmp.Nodes.Count Then
                For x = 0 To oNodeTmp.Nodes.Count - 1
                    If oNodeStart.Nodes.Count > x AndAlso oNodeStart.Nodes(x).Name = oNodeTmp.Nodes(x).Name Then
                        Continue For
                    End If
                    RaiseEvent IS_NodeDeleted(Me, New System.Windows.Forms.TreeNodeMouseClickEventArgs(oNodeTmp.Nodes(x), Windows.Forms.MouseButtons.None, -1, 0, 0))
                    bRestartCtrl = True
                Next
            End If

            For x = 0 To oNodeStart.Nodes.Count - 1
                ' Children are paired by index. Recursion stops at the first subtree that differs,
                ' so only that subtree's event is raised.
                If Not Me.CompareNode(oNodeStart.Nodes(x), oNodeTmp.Nodes(x)) Then
                    Return False
                End If
            Next

            If bRestartCtrl Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Dim strErrore As String = ex.ToString
        End Try
    End Function


#Region "Funzioni per Ridefinire Ridimensionamento..."
    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
            ' Under IsBis, VisibleChanged handling is invoked explicitly after every assignment,
            ' even if the value did not change.
            If CLN__STD.IsBis() Then Me.OnVisibleChanged(System.EventArgs.Empty)
        End Set
    End Property

#End Region

End Class
