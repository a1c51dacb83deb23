' Defines an EventArgs subclass and a label helper. The EventArgs subclass carries an event type
' and a message to a handler and lets the handler write back a return value, an input value and a
' handled flag. A raiser that keeps the same args object can read those values after the handlers
' run. CLE__EVNT keeps a reference to a shared Windows Forms label and writes text to it. Before
' SetSharedLabel is called, reading LabelText returns an empty string and writes to it are
' dropped.
Imports System
Imports System.Windows.Forms

Public Class NTSEventArgs
    Inherits EventArgs
    Private strMessage As String = ""
    Private strEventType As String = ""
    Private strReturn As String = ""
    ''' <summary>
    ''' False by default. A handler sets it through ZoomHandled.
    ''' </summary>
    Private bZoomHandled As Boolean = False
    Public ReadOnly Property Message() As String
        Get
            Return strMessage
        End Get
    End Property
    ''' <summary>
    ''' Nuovo argomeno evento.
    ''' </summary>
    ''' <remarks>
    ''' Non vi sono formati predefiniti per i valori del primo parametro.
    ''' Il messaggio fornito verrà successivamente localizzato a cura del client che intercetta l'evento,
    ''' non utilizzare quindi caratteri riservati per segnalare ad esempio cambiamenti di contesto (es. CR, TAB, ...).
    ''' </remarks>
    Public Sub New(Optional ByVal strTipoEvento As String = "", Optional ByVal strMessaggio As String = "")
        ' Both parameters default to an empty string, so New() gives an empty TipoEvento and
        ' Message. Both stay read-only afterwards, unlike RetValue and InputValue.
        strEventType = strTipoEvento
        strMessage = strMessaggio
    End Sub
    Public ReadOnly Property TipoEvento() As String
        Get
            Return strEventType
        End Get
    End Property
    Public Property RetValue() As String
        Get
            Return strReturn
        End Get
        Set(ByVal Value As String)
            strReturn = Value
        End Set
    End Property

    Private strInputValue As String = ""
    Public Property InputValue() As String
        Get
            Return strInputValue
        End Get
        Set(ByVal Value As String)
            strInputValue = Value
        End Set
    End Property

    Public Property ZoomHandled() As Boolean
        Get
            Return bZoomHandled
        End Get
        Set(ByVal Value As Boolean)
            bZoomHandled = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds controls it does not create. Each SetShared call only stores the reference and replaces
''' any earlier one.
''' </summary>
Public Class CLE__EVNT
    Private strMessage As String = ""
    Private lbLabel As System.Windows.Forms.Label = Nothing
    Private stBarPanel As System.Windows.Forms.StatusBarPanel = Nothing
    Private pbBar As System.Windows.Forms.ProgressBar = Nothing

    Public Sub SetSharedLabel(ByVal SharedLabel As Label)
        lbLabel = SharedLabel
    End Sub
    Public Property LabelText() As String
        Get
            ' Without a registered label the getter returns an empty string instead of failing.
            If Not IsNothing(lbLabel) Then
                Return lbLabel.Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(lbLabel) Then
                lbLabel.Text = Value
                ' Refresh repaints the label at once, so the new text appears even while the UI
                ' thread stays busy in a long loop.
                lbLabel.Refresh()
            End If
        End Set
    End Property

    Public Sub SetSharedStatusBarPanel(ByVal SharedStatusBarPanel As StatusBarPanel)
        stBarPanel = SharedStatusBarPanel
    End Sub
    Public Property StatusBarPanelText() As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Sub SetSharedProgressBar(ByVal SharedProgressBar As ProgressBar)
        pbBar = SharedProgressBar
    End Sub
    Public Property ProgressBarMaximum() As Integer
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property
    Public Property ProgressBarValue() As Integer
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property
End Class
