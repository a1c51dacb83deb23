' Reports runtime changes to the form's control tree as layout text, runs the commands of a
' caption combo, and scales the form's size properties. IS_ControlAdded and IS_ControlRemoved act
' only when IsBis() is true and bLayoutSendToClient is set. An added control is serialized by
' IS_GetLayout_Control and sent with IS_ChildRespondSBAppend as a CTRL_ADD message; a removed
' control is sent as a CTRL_REMOVE or REM_ message. IS_CheckInParentChanged sets
' IS_bInChangeParent when a removal happens inside an Add, so the next IS_ControlAdded call sends
' nothing and clears the flag.
Imports SytaVan.CLN__STD
Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports DevExpress.Utils

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    '*******************************************************************************
    'Funzione che intercetta l'evento di aggiunta di un controllo sul form
    '*******************************************************************************
    Public Overridable Function IS_ControlAdded(ByRef oCtrl As Object) As Boolean
        ' Holds the dock control found by the loop below, and is reused when events are attached
        ' to a bar item.
        Dim oDockControl As BarDockControl = Nothing
        Dim oCurCtrl As Object
        ' oCtrl is ByRef and TouchModeBis may replace it, so the caller's original reference is
        ' kept here and put back afterwards.
        oCurCtrl = oCtrl
        Try
            If IsBis() = False Then
                Return True
            End If
            If Me.bLayoutSendToClient = False Then
                Return True
            End If
            If Me.IS_bInChangeParent = True Then
                Return True
            End If

            Dim strLayoutNew As New System.Text.StringBuilder

            ' Bar items are not form controls, so their layout is taken from the first dock
            ' control whose Manager is the item's own; if none matches, strLayoutNew stays empty
            ' and nothing is sent.
            If oCtrl.GetType.ToString = "SytaVan.NTSBarButtonItem" Or oCtrl.GetType.ToString = "SytaVan.NTSBarSubItem" Or oCtrl.GetType.ToString = "SytaVan.NTSBarMenuItem" Then
                For i As Integer = 0 To CType(oCtrl.Manager.DockControls, DevExpress.XtraBars.Helpers.Docking.BarDockControls).Count - 1
                    oDockControl = CType(oCtrl.Manager.DockControls, DevExpress.XtraBars.Helpers.Docking.BarDockControls)(i)
                    If oDockControl.Manager.Equals(oCtrl.Manager) Then
                        If IS_GetLayout_Control(oDockControl, oCtrl, strLayoutNew) = False Then
                            Return False
                        Else
                            Exit For
                        End If
                    End If
                Next
            Else
                If IsBis() = True Then
                    TouchModeBis(oCtrl, True)
                    oCtrl = oCurCtrl
                End If
                If oCtrl.GetType.ToString = "SytaVan.NTSTabPage" Then
                    ' Sizes the tab page to its parent's PageClientBounds before serializing, so
                    ' the layout carries the real page size; this assumes the parent is an
                    ' NTSTabControl.
                    oCtrl.size = New System.Drawing.Size(CType(oCtrl.parent, NTSTabControl).PageClientBounds.Width, CType(oCtrl.parent, NTSTabControl).PageClientBounds.Height)
                End If
                If IS_GetLayout_Control(oCtrl, Nothing, strLayoutNew) = False Then
                    Return False
                End If
            End If
            ' With an empty layout, or while a session is being resumed, no message is sent and no
            ' events are attached.
            If strLayoutNew.ToString <> "" And oMenu.oBusnet_IS.bInRipresaSessione = False Then
                ' Message shape: form name, then "|CTRL_ADD|", then the serialized layout.
                Me.IS_ChildRespondSBAppend(Me, Me.Name & "|CTRL_ADD|" & strLayoutNew.ToString)
                If oCtrl.GetType.ToString = "SytaVan.NTSBarButtonItem" Or oCtrl.GetType.ToString = "SytaVan.NTSBarSubItem" Or oCtrl.GetType.ToString = "SytaVan.NTSBarMenuItem" Then
                    Me.IS_NTSUIControl_AttachEvents(Me, oDockControl, True, oCtrl)
                Else
                    Me.IS_NTSUIControl_AttachEvents(Me, oCtrl, True, Nothing)
                End If
            End If

            Return True
        Catch ex As Exception
            ' After an error the function falls through and returns the default value, False.
            Dim strErr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            ' Runs on every exit, early returns included, so a skip caused by a parent change
            ' lasts for exactly one call.
            Me.IS_bInChangeParent = False
        End Try
    End Function

    '*******************************************************************************
    'Funzione che intercetta l'evento di rimozione di un controllo dal form
    '*******************************************************************************
    Public Overridable Function IS_ControlRemoved(ByRef oCtrl As Object, ByRef oCtrlParent As Object) As Boolean
        Try
            If IsBis() = False Then
                Return True
            End If
            If Me.bLayoutSendToClient = False Then
                Return True
            End If
            ' Removals that happen while the form is closing or being disposed are not reported.
            If bInFormClosing = True Then
                Return True
            End If
            If bInFormDispose = True Then
                Return True
            End If
            ' A removal that is part of moving a control to a new parent is not reported; the
            ' check also sets the flag that makes the matching add be skipped.
            If IS_CheckInParentChanged() = True Then
                Return True
            End If
            If oCtrl.GetType.ToString = "SytaVan.NTSGridColumn" Then
                ' For a grid column, the grid is reached through the column's view, and the
                ' message is the parent prefix plus the grid name, "|REM_", the column prefix plus
                ' the column name, and a final "|".
                Dim oGrid As NTSGrid = CType(CType(oCtrl, NTSGridColumn).View, DevExpress.XtraGrid.Views.Base.BaseView).GridControl
                Me.IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(oCtrlParent) & oGrid.Name & "|REM_" & IS_GetCtrlNamePrefix(oCtrl) & CType(oCtrl, NTSGridColumn).Name & "|")
            Else
                Me.IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(oCtrlParent) & oCtrl.Name & "|CTRL_REMOVE|")
            End If

            Return True
        Catch ex As Exception
            Dim strErr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function

    '*******************************************************************************
    'Funzione che verifica se il controllo ï evento di Add o Remove è aggiunto a 
    ' un Parent non Disposed
    '*******************************************************************************
    Public Overridable Function IS_CheckInParentChanged() As Boolean
        ' Walks the current call stack from the innermost frame outwards.
        Dim oStackTrace As StackTrace = New StackTrace
        Dim i As Integer = 0
        Dim strCurTrace As String = ""
        Dim strPreviousTrace As String = ""
        Try
            Do While i < oStackTrace.FrameCount
                strCurTrace = oStackTrace.GetFrame(i).GetMethod.ToString
                ' Matches an Add(Control) frame whose callee frame is Remove(Control), which means
                ' a control is being detached from its old parent while it is added to another.
                If strCurTrace = "Void Add(System.Windows.Forms.Control)" And strPreviousTrace = "Void Remove(System.Windows.Forms.Control)" Then
                    'Controllo : ParentChanged
                    Me.IS_bInChangeParent = True
                    Return True
                End If
                strPreviousTrace = strCurTrace
                i += 1
            Loop
            ' Also returns False when an error occurs, because the Catch block falls through.
            Return False
        Catch ex As Exception
            Dim strErr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Function

    Private Sub IS_CBCAPTION_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim nIndice As Integer

        ' The value is read before the combo is reset to 0; the event that the reset may raise
        ' matches no case and does nothing.
        nIndice = NTSCInt(IS_CBCAPTION.SelectedValue)
        Try

            'Resetta la combo per la selezione successiva
            IS_CBCAPTION.SelectedValue = 0

            Select Case nIndice
                Case 1
                    Dim oPar As New CLE__CLDP
                    oPar.Ditta = Me.DittaCorrente
                    ' The parameter is "BS" plus the file name from its third character, with
                    ' underscores turned into hyphens; "FRM__CHIL" becomes "BSM--CHIL".
                    oPar.strPar1 = "BS" & Me.strNomeFile.Substring(2).Replace("_", "-")
                    oMenu.RunChild("SytaVan", "FRM__GREG", "", DittaCorrente, "", "BN__GREG", oPar, "", True, True)
                Case 2
                    Dim oPar As New CLE__CLDP
                    oPar.Ditta = Me.DittaCorrente
                    oPar.strPar1 = Me.strNomeFile
                    oMenu.RunChild("SytaVan", "FRM__UICF", "", DittaCorrente, "", "BN__UICF", oPar, "", True, True)
                Case 3
                    ' When queries are not already written to a log file, the in-memory query text
                    ' is saved into two files per user. Each file is deleted first so that the
                    ' append-mode writer starts with an empty file.
                    If oApp.bWriteQueryInLogFile = False Then
                        System.IO.File.Delete(oApp.Dir & "\QueryPrc_" & oApp.User.Nome & ".log")
                        Dim w As StreamWriter = New StreamWriter(oApp.Dir & "\QueryPrc_" & oApp.User.Nome & ".log", True)
                        w.Write(oApp.strQueryLogFilePrc)
                        w.Flush()
                        w.Close()
                        System.IO.File.Delete(oApp.Dir & "\QueryAz_" & oApp.User.Nome & ".log")
                        w = New StreamWriter(oApp.Dir & "\QueryAz_" & oApp.User.Nome & ".log", True)
                        w.Write(oApp.strQueryLogFile)
                        w.Flush()
                        w.Close()
                    End If
                    ' Both files are opened in notepad whether they were just written or not.
                    NTSProcessStart("notepad", Me.oApp.Dir & "\QueryPrc_" & oApp.User.Nome & ".log")
                    NTSProcessStart("notepad", Me.oApp.Dir & "\QueryAz_" & oApp.User.Nome & ".log")
                Case 4
                    GetFileVersion(False)
            End Select
        Catch ex As Exception
            Dim strErr As String = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    '**************************************************************************
    ' Procedura di intercettazione dell'evento Activated
    '**************************************************************************
    Public Sub NTSEnter()

        ' Raises the Activated event in code, running the same handlers as a real activation.
        OnActivated(EventArgs.Empty)

    End Sub

#Region "Proprietà ridefinite per la gestione della Scala Massima"

    ''' <summary>
    ''' Callers work in unscaled units. With dMoltiplicatoreInterfaccia = 1.25, setting 400 stores
    ''' 500 on the base form and reading gives back 500 / 1.25 = 400. CInt rounding can shift odd
    ''' values by one.
    ''' </summary>
    Public Overloads Property Height() As Integer
        Get
            Return CInt(MyBase.Height / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Height = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property
    Public Overloads Property Width() As Integer
        Get
            Return CInt(MyBase.Width / dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = CInt(Value * dMoltiplicatoreInterfaccia)
        End Set
    End Property
    ''' <summary>
    ''' Goes through the scaled Width and Height above, so it is scaled only once.
    ''' </summary>
    Public Overloads Property Size() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(Me.Width, Me.Height)
        End Get
        Set(ByVal Value As System.Drawing.Size)
            Me.Width = Value.Width
            Me.Height = Value.Height
        End Set
    End Property
    ''' <summary>
    ''' Minimum and maximum limits are scaled the same way as Width and Height, so limits and size
    ''' stay in the same units.
    ''' </summary>
    Public Overloads Property MinimumSize() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(CInt(MyBase.MinimumSize.Width / dMoltiplicatoreInterfaccia), CInt(MyBase.MinimumSize.Height / dMoltiplicatoreInterfaccia))
        End Get
        Set(ByVal Value As System.Drawing.Size)
            MyBase.MinimumSize = New System.Drawing.Size(CInt(Value.Width * dMoltiplicatoreInterfaccia), CInt(Value.Height * dMoltiplicatoreInterfaccia))
        End Set
    End Property
    Public Overloads Property MaximumSize() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(CInt(MyBase.MaximumSize.Width / dMoltiplicatoreInterfaccia), CInt(MyBase.MaximumSize.Height / dMoltiplicatoreInterfaccia))
        End Get
        Set(ByVal Value As System.Drawing.Size)
            MyBase.MaximumSize = New System.Drawing.Size(CInt(Value.Width * dMoltiplicatoreInterfaccia), CInt(Value.Height * dMoltiplicatoreInterfaccia))
        End Set
    End Property
    ''' <summary>
    ''' Only the client area is scaled here; borders and the caption are added by the base form.
    ''' </summary>
    Public Overloads Property ClientSize() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(CInt(MyBase.ClientSize.Width / dMoltiplicatoreInterfaccia), CInt(MyBase.ClientSize.Height / dMoltiplicatoreInterfaccia))
        End Get
        Set(ByVal Value As System.Drawing.Size)
            MyBase.ClientSize = New System.Drawing.Size(CInt(Value.Width * dMoltiplicatoreInterfaccia), CInt(Value.Height * dMoltiplicatoreInterfaccia))
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Empty handler: location changes cause no action.
    ''' </summary>
    Private Sub FRM__CHIL_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Signature for handlers of a first-activation event with standard sender and EventArgs
    ''' parameters.
    ''' </summary>
    Public Delegate Sub ActivatedFirstEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

End Class
