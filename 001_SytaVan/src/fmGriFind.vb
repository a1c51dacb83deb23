' A search dialog for a grid. The caller fills strNomiColonne with pipe-separated column names and
' strFindString with the last search text before showing the form. On load the form moves these
' into its list and text box and clears both fields. The same two fields then carry the result
' back when the form closes: search text, a chosen column, or both empty on cancel.
Option Explicit On 
Imports System.Windows.Forms

Partial Public Class fmGriFind
    Inherits FRM__CHIL

    '--------------------------------------------------------------------------------
    ' Ritorna le info di modularizzazione della maschera
    '--------------------------------------------------------------------------------
    Private Moduli_P As Integer = -1
    Private ModuliExt_P As Integer = -1
    Private ModuliSup_P As Integer = -1
    Private ModuliSupExt_P As Integer = -1
    Private ModuliPtn_P As Integer = -1
    Private ModuliPtnExt_P As Integer = -1

    ''' <summary>
    ''' These read-only properties expose fields that start at -1 and are never assigned in this
    ''' file.
    ''' </summary>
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

    '--------------------------------------------------------------------------------
    ' Eventi sulla maschera
    '--------------------------------------------------------------------------------
    Public strNomiColonne As String = ""
    ''' <summary>
    ''' Both fields are input before Load and output after Close. The caller should read them only
    ''' once the form has closed.
    ''' </summary>
    Public strFindString As String = ""

    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
    End Sub

    '--------------------------------------------------------------------------------
    ' Inizializzazione maschera
    ' impostazioni di testata della maschera
    ' Lancio dei servizi a seconda della classe di servizio
    '--------------------------------------------------------------------------------
    Public Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, _
                        Optional ByVal Ditta As String = "", _
                        Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        ' oMenu must be set before InitControls, which passes it to the search box. The return is
        ' True even if InitControls fails, because that method catches its own errors.
        oMenu = Menu : oApp = oMenu.App
        InitControls()
        Init = True
    End Function

    '--------------------------------------------------------------------------------
    Private Sub InitControls()
        Try
            Me.edFind.NTSSetParam(Me.oMenu, "Trova", 0)
            Me.liColumn.NTSSetParam("Lista campi")
            Me.NTSScriptExec("InitControls", Me, Nothing)
        Catch e As Exception
            ' The error is reported rather than thrown, so the form still opens with whatever
            ' setup succeeded.
            GestError(e, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancella le variabili pubbliche per la ricerca
        Me.strNomiColonne = "" : Me.strFindString = ""
        ' Chiude la maschetta di ricerca
        Me.Close()
    End Sub

    Private Sub fmGriFind_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.liColumn.Items.Clear()
        ' An empty strNomiColonne splits into one empty string, so the list then holds a single
        ' blank item.
        Dim lista() As String = Me.strNomiColonne.Split("|"c)
        ' Carica la lista delle colonne
        Dim I As Int32 = 0
        While I < lista.Length
            Me.liColumn.Items.Add(lista(I))
            I += 1
        End While
        ' carica se esiste l'ultima stringa da cercare svuotando l'ultima colonna cercata
        Me.edFind.Text = Me.strFindString
        ' Clearing here means closing the window any other way returns two empty fields, so no
        ' stale value is taken as a result.
        Me.strNomiColonne = "" : Me.strFindString = ""
        Call NTSCorreggiTabIndex(Me)
    End Sub

    ''' <summary>
    ''' Double-click returns only the column name and closes at once. strFindString stays empty from
    ''' Load.
    ''' </summary>
    Private Sub liColumn_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles liColumn.DoubleClick
        ' seleziona la colonna su cui proseguire la ricerca
        Me.strNomiColonne = Me.liColumn.Text : Me.Close()
    End Sub

    Private Sub cmdTrova_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTrova.Click
        ' Prepara per lanciare la ricerca
        If Me.edFind.Text.Trim <> "" Then
            Me.strNomiColonne = ""
            Me.strFindString = Me.edFind.Text.Trim
        Else
            Me.strFindString = ""
            ' If no row is selected, this may be empty too, giving the same result as cancel.
            Me.strNomiColonne = Me.liColumn.Text
        End If
        ' Chiude la maschetta di ricerca
        Me.Close()
    End Sub

End Class
