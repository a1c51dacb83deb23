''' <summary>
''' Lets the user type text and moves the focus of the grid view in grvGrid to the next visible
''' column whose caption contains that text, searching rightwards from the focused column. A list of
''' recent searches is loaded when the form opens and saved when it closes. Settings are stored
''' under a key built from the grid's owning form assembly name and the grid name, so each grid
''' keeps its own history. A search moves its text to the top of the list, and the arrow keys or a
''' selection in the list copy an entry back into the search box. grvGrid must be assigned before
''' the form loads.
''' </summary>
Public Class frmGoColumn

#Region " Dichiarazione variabili "

    Private Moduli_P As Integer = -1
    Private ModuliExt_P As Integer = -1
    Private ModuliSup_P As Integer = -1
    Private ModuliSupExt_P As Integer = -1
    Private ModuliPtn_P As Integer = -1
    Private ModuliPtnExt_P As Integer = -1

#End Region

    Public ReadOnly Property Moduli() As Integer
        Get
            Return Moduli_P
        End Get
    End Property

    Public ReadOnly Property ModuliExt() As Integer
        Get
            Return ModuliExt_P
        End Get
    End Property

    Public ReadOnly Property ModuliSup() As Integer
        Get
            Return ModuliSup_P
        End Get
    End Property

    Public ReadOnly Property ModuliSupExt() As Integer
        Get
            Return ModuliSupExt_P
        End Get
    End Property

    Public ReadOnly Property ModuliPtn() As Integer
        Get
            Return ModuliPtn_P
        End Get
    End Property

    Public ReadOnly Property ModuliPtnExt() As Integer
        Get
            Return ModuliPtnExt_P
        End Get
    End Property

#Region " Gestione Creazione / Distruzione "

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent

        InitControls()
    End Sub

    ''' <summary>
    ''' Only stores the menu and its application object and always returns True; the other
    ''' parameters are not used.
    ''' </summary>
    Public Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean

        Me.oMenu = Menu
        Me.oApp = Me.oMenu.App
        Return True

    End Function

    Private Sub InitControls()

        Dim ErrDescr As String

        Try
            Me.edFind.NTSSetParam(oMenu, "Vai a ...", 0)
            Me.liColumn.NTSSetParam("Recent")
            NTSScriptExec("InitControls", Me, Nothing)
        Catch ex As Exception
            ErrDescr = CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

#End Region

#Region " Gestione Dati "
    Public grvGrid As NTSGridView = Nothing
    Private Sub frmGoColumn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim szRecent As String = ""
            Dim ArAppo() As String
            Dim i As Integer

            ' The key is the assembly name of the form hosting the grid, then "_" and the grid
            ' name; FormClosing writes under the same key.
            szRecent = CLN__STD.NTSCStr(Me.oMenu.GetSettingBus("RECENT", ".", ".", Me.grvGrid.GridControl.FindForm.GetType.Assembly.GetName.Name & "_" & Me.grvGrid.Name, "", ".", ""))


            ' Entries are separated by "§"; only the first 16 (indexes 0 to 15) are read, and
            ' blank ones are skipped. Any error, such as grvGrid not being set, is swallowed.
            ArAppo = szRecent.Split("§"c)
            For i = 0 To ArAppo.Length - 1
                If i <= 15 Then
                    If ArAppo(i).Trim <> "" Then
                        Me.liColumn.Items.Add(ArAppo(i))
                    End If
                Else
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmGoColumn_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' Builds the saved string with the current search text first, then every other list
            ' entry. For example, the text "Cod" and the list [Des, Cod] give "Cod§Des", so the
            ' last search comes first on the next load.
            Dim szRecent As String = Me.edFind.Text.Trim
            Dim i As Integer


            For i = 0 To Me.liColumn.ItemCount - 1
                If Me.edFind.Text.Trim <> Me.liColumn.Items(i).ToString Then
                    szRecent &= "§" & Me.liColumn.Items(i).ToString
                End If
            Next

            Me.oMenu.SaveSettingBus("RECENT", ".", ".", Me.grvGrid.GridControl.FindForm.GetType.Assembly.GetName.Name & "_" & Me.grvGrid.Name, szRecent, ".", "S..", "S..", "...")

        Catch ex As Exception

        End Try
    End Sub

#End Region

    Private Sub cmdTrova_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTrova.Click

        '-- Se non è stato ancora immesso niente nella casella di ricerca,
        '   allora non si fa niente.
        If Me.edFind.Text.Trim = "" Then
            Exit Sub
        End If

        ' A search moves its text to the top of the recent list, unless it is already there, and
        ' removes any earlier copy so there are no duplicates.
        If Me.liColumn.ItemCount = 0 OrElse Me.liColumn.Items(0).ToString <> Me.edFind.Text.Trim Then
            ' Stops liColumn_SelectedIndexChanged from rewriting edFind while the list is being
            ' reordered.
            Me.bInAggRecent = True
            For i As Integer = 0 To Me.liColumn.ItemCount - 1
                If Me.liColumn.Items(i).ToString = Me.edFind.Text.Trim Then
                    Me.liColumn.Items.Remove(Me.edFind.Text.Trim)
                    Exit For
                End If
            Next
            Me.liColumn.Items.BeginUpdate()
            Me.liColumn.Items.Insert(0, Me.edFind.Text.Trim)
            Me.liColumn.Items.EndUpdate()
            Me.liColumn.SelectedIndex = 0
            Me.liColumn.Refresh()
            Me.bInAggRecent = False
        End If

        ' The target visible index is ActiveIndex - AggMolt + i_Aggiuntivo. It starts one column
        ' right of the focused column and grows by one while nothing matches.
        Dim ActiveIndex As Integer = grvGrid.FocusedColumn.VisibleIndex
        Dim i_Aggiuntivo As Integer = 1
        Dim AggMolt As Integer = 0

        '-- Possiamo effettuare la ricerca da sinistra verso destra ripartendo dalla
        '   prima colonna dopo l'ultima in cui c'è stato il match della stringa cercata
        Do
            For i As Integer = 0 To Me.grvGrid.VisibleColumns.Count - 1
                ' The match is a case-insensitive substring test on the caption, using the
                ' untrimmed search text.
                If Me.grvGrid.VisibleColumns(i).VisibleIndex = (ActiveIndex - AggMolt + i_Aggiuntivo) And _
                    Me.grvGrid.VisibleColumns(i).Caption.ToUpper.IndexOf(Me.edFind.Text.ToUpper) > -1 Then

                    '-- Troucco!
                    grvGrid.FocusedColumn = grvGrid.VisibleColumns(grvGrid.VisibleColumns.Count - 1)

                    ' Focus goes first to the last visible column, then to the column two before
                    ' the match (or the first column if i is 2 or less), and finally to the match.
                    If i > 2 Then
                        grvGrid.FocusedColumn = grvGrid.VisibleColumns(i - 2)
                    Else
                        grvGrid.FocusedColumn = grvGrid.VisibleColumns(0)
                    End If

                    grvGrid.FocusedColumn = grvGrid.VisibleColumns(i)

                    Exit Do
                End If

            Next

            ' Past the last column, the user may restart. Yes makes the target 0. For example,
            ' with ActiveIndex 4 and six columns, target 6 prompts, and then 4 - 5 + 1 = 0.
            If ActiveIndex + i_Aggiuntivo - AggMolt > grvGrid.Columns.Count - 1 Then
                If Me.oApp.MsgBoxInfoYesNo_DefNo(Me.oApp.Tr(Me, 128554072947788000, "Colonna non trovata." & vbCrLf & _
                                                            "Rieseguire la ricerca ripartendo dalla prima colonna di sinistra?")) = Windows.Forms.DialogResult.No Then
                    Exit Do
                Else
                    i_Aggiuntivo = 1
                    AggMolt = ActiveIndex + 1
                End If
            ElseIf Me.grvGrid.FocusedColumn.VisibleIndex = ActiveIndex Then
                ' The focus has not moved, so no match was found; try the next index.
                i_Aggiuntivo += 1
            Else
                Exit Do
            End If

        Loop

    End Sub

    Private Sub edFind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles edFind.KeyDown
        If e.KeyCode = Keys.Down Then
            ' Marks the key as handled so the arrows only move through the recent list. Down stops
            ' at the last entry.
            e.Handled = True
            If Me.liColumn.ItemCount > 0 Then
                If Me.liColumn.SelectedIndex = -1 Then
                    Me.liColumn.SelectedIndex = 0
                ElseIf Me.liColumn.SelectedIndex < Me.liColumn.ItemCount - 1 Then
                    Me.liColumn.SelectedIndex += 1
                End If
            End If
        End If
        If e.KeyCode = Keys.Up Then
            e.Handled = True
            If Me.liColumn.ItemCount > 0 Then
                If Me.liColumn.SelectedIndex = -1 Then
                    Me.liColumn.SelectedIndex = Me.liColumn.ItemCount - 1
                ElseIf Me.liColumn.SelectedIndex > -1 Then
                    ' Up from the first entry sets the index to -1, which clears the selection.
                    ' With no selection, Up jumps to the last entry.
                    Me.liColumn.SelectedIndex -= 1
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Set by cmdTrova_Click while it reorders the list.
    ''' </summary>
    Public bInAggRecent As Boolean = False
    Private Sub liColumn_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles liColumn.SelectedIndexChanged
        If bInAggRecent Then
            Exit Sub
        End If
        If Me.liColumn.SelectedIndex > -1 Then
            ' Copies the picked entry into the search box, but not during the reordering in
            ' cmdTrova_Click.
            Me.edFind.Text = Me.liColumn.SelectedValue.ToString
        End If
    End Sub
End Class
