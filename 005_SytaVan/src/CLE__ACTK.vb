' Holds licence activation data: demo flag, expiry date, user count, release, serial number, an
' enabled-module string and six purchased-module counters, all fixed by InitActKey. Six
' company-module counters are set by InitModuliAziendaDitta. Before InitActKey runs, readers see
' the field defaults. InitModuliAziendaDitta inspects the call stack and throws instead of storing
' anything when the calling frames do not match the names it expects. Everything else is exposed
' through read-only properties, except the few setters the summary names.
Option Strict Off
Option Explicit On

Imports System.Security.Permissions

''' <summary>
''' Licence activation data. Purchased values and the other InitActKey values are fixed by the first
''' InitActKey call. Company values change only through InitModuliAziendaDitta. MultiKey, bRive and
''' UteFinSOLNONEX have plain setters.
''' </summary>
<Serializable()> _
<SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.AllFlags)> _
<PermissionSet(SecurityAction.Deny)> _
Public Class CLE__ACTK

    ' Molto Importante abbiamo il settaggio sia dei moduli acquistati sia dei moduli dell'azienda
    ' per capire al momento della abilitazione del modulo sei moduli fanno parte dell'acquisto 
    ' e se fanno parte dell'Azienda. In attesa di casi particolari (N moduli acquistati/M moduli Azienda)
    ' per gestirli ad oggi un modulo se è stato acquistato lo è per tutte le aziende per cui tutti i 
    ' moduli acquistati fanno parte dell'Azienda

    Private strDemo As String = "N"
    Private strRive As String = "N"
    Private strModuliAbilitati As String = "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN"
    Private xModuliAcquistati As Integer = 0
    Private xModuliExtAcquistati As Integer = 0
    Private xModuliSupAcquistati As Integer = 0
    Private xModuliSupExtAcquistati As Integer = 0
    Private xModuliPtnAcquistati As Integer = 0
    Private xModuliPtnExtAcquistati As Integer = 0
    Private lModuliAzienda As Integer = 0
    Private lModuliExtAzienda As Integer = 0
    Private lModuliSupAzienda As Integer = 0
    Private lModuliSupExtAzienda As Integer = 0
    Private lModuliPtnAzienda As Integer = 0
    Private lModuliPtnExtAzienda As Integer = 0
    ''' <summary>
    ''' Parsed with the Italian culture and then formatted with ToShortDateString, which uses the
    ''' current thread culture, so the default text follows the machine's regional settings.
    ''' InitActKey later stores DataScadenza exactly as passed, with no reformatting.
    ''' </summary>
    Private strDataScad As String = System.DateTime.Parse("01/01/1900", New System.Globalization.CultureInfo("it-IT")).ToShortDateString()
    Private nUtenti As Integer = 1
    Private strRelease As String = "13"
    ''' <summary>
    ''' This default stays visible through Matricola until InitActKey replaces it.
    ''' </summary>
    Private lMatricola As Integer = 99999
    ''' <summary>
    ''' True until the first InitActKey call and never set back to True in this class. That makes
    ''' the activation values write-once per instance.
    ''' </summary>
    Private bNotSetActk As Boolean = True
    Private strMultiKey As String = "N"
    Private bUteFinSOLNONEX As Boolean = False
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies all twelve arguments into the fields only on the first call; any later call returns
    ''' without error and keeps the first values. No argument is validated, including the length or
    ''' content of ModuliAbilitati.
    ''' </summary>
    Public Sub InitActKey(ByVal Release As String, ByVal NumeroUtenti As Integer, ByVal Demo As String, ByVal DataScadenza As String, ByVal Matricola As Integer, ByVal ModuliAbilitati As String, ByVal ModuliAcquistati As Integer, ByVal ModuliExtAcquistati As Integer, ByVal ModuliSupAcquistati As Integer, ByVal ModuliSupExtAcquistati As Integer, ByVal ModuliPtnAcquistati As Integer, ByVal ModuliPtnExtAcquistati As Integer)

        If bNotSetActk = True Then
            bNotSetActk = False
            xModuliAcquistati = ModuliAcquistati
            xModuliExtAcquistati = ModuliExtAcquistati
            xModuliSupAcquistati = ModuliSupAcquistati
            xModuliSupExtAcquistati = ModuliSupExtAcquistati
            xModuliPtnAcquistati = ModuliPtnAcquistati
            xModuliPtnExtAcquistati = ModuliPtnExtAcquistati
            strDemo = Demo
            strDataScad = DataScadenza
            nUtenti = NumeroUtenti
            strRelease = Release
            lMatricola = Matricola
            strModuliAbilitati = ModuliAbilitati
        End If
    End Sub

    Property UteFinSOLNONEX() As Boolean
        Get
            Return bUteFinSOLNONEX
        End Get
        Set(ByVal Value As Boolean)
            bUteFinSOLNONEX = Value
        End Set
    End Property

    Property bRive() As String
        Get
            Return strRive
        End Get
        Set(ByVal Value As String)
            ' The setter upper-cases, so assigning "s" reads back as "S"; assigning Nothing raises
            ' a NullReferenceException at ToUpper.
            strRive = Value.ToUpper
        End Set
    End Property

    ''' <summary>
    ''' Stores the six company-module values only after every stack check passes; any failed check
    ''' jumps to the label and throws, so no field is written partially.
    ''' </summary>
    Public Sub InitModuliAziendaDitta(ByVal ModuliAzienda As Integer, ByVal ModuliExtAzienda As Integer, ByVal ModuliSupAzienda As Integer, ByVal ModuliSupExtAzienda As Integer, ByVal ModuliPtnAzienda As Integer, ByVal ModuliPtnExtAzienda As Integer)
        ' Captures the current thread's stack at this point; frame 0 is this method and higher
        ' frames are its callers in turn.
        Dim stackTraceobject As New StackTrace

        ' At least four frames are required because frames 0 through 3 are read below; a shorter
        ' stack goes straight to the exception.
        If stackTraceobject.FrameCount < 4 Then
            GoTo errInitModuliAziendaDitta
        End If

        If stackTraceobject.GetFrame(0).GetMethod.ToString.IndexOf("InitModuliAziendaDitta") = -1 Then
            GoTo errInitModuliAziendaDitta
        End If

        ' The immediate caller's method signature text must also contain "InitModuliAziendaDitta",
        ' so a direct call from code with any other name is refused.
        If stackTraceobject.GetFrame(1).GetMethod.ToString.IndexOf("InitModuliAziendaDitta") = -1 Then
            GoTo errInitModuliAziendaDitta
        End If

        ' The caller's caller must have "Start" somewhere in its method signature text.
        If stackTraceobject.GetFrame(2).GetMethod.ToString.IndexOf("Start") = -1 Then
            GoTo errInitModuliAziendaDitta
        End If

        If stackTraceobject.GetFrame(3).GetMethod.ToString.IndexOf("InitMen") = -1 And stackTraceobject.GetFrame(3).GetMethod.ToString.IndexOf("") = -1 Then
            GoTo errInitModuliAziendaDitta
        End If

        ' Reached only when all the checks above pass.
        lModuliAzienda = ModuliAzienda
        lModuliExtAzienda = ModuliExtAzienda
        lModuliSupAzienda = ModuliSupAzienda
        lModuliSupExtAzienda = ModuliSupExtAzienda
        lModuliPtnAzienda = ModuliPtnAzienda
        lModuliPtnExtAzienda = ModuliPtnExtAzienda
        ' Prevents falling through into the label after a successful store.
        Exit Sub

errInitModuliAziendaDitta:
        ' A plain Exception carrying this message is the only failure signal; callers must catch
        ' it if the call is optional.
        Throw New Exception("InitModuliAziendaDitta: Moduli Azienda/Ditta NON SETTATI!")

    End Sub

    ReadOnly Property Demo() As String
        Get
            Return strDemo
        End Get
    End Property
    ReadOnly Property ModuliAbilitati() As String
        Get
            Return strModuliAbilitati
        End Get
    End Property
    ReadOnly Property ModuliAcquistati() As Integer
        Get
            Return xModuliAcquistati
        End Get
    End Property
    ReadOnly Property ModuliExtAcquistati() As Integer
        Get
            Return xModuliExtAcquistati
        End Get
    End Property
    ReadOnly Property ModuliSupAcquistati() As Integer
        Get
            Return xModuliSupAcquistati
        End Get
    End Property
    ReadOnly Property ModuliSupExtAcquistati() As Integer
        Get
            Return xModuliSupExtAcquistati
        End Get
    End Property
    ReadOnly Property ModuliPtnAcquistati() As Integer
        Get
            Return xModuliPtnAcquistati
        End Get
    End Property
    ReadOnly Property ModuliPtnExtAcquistati() As Integer
        Get
            Return xModuliPtnExtAcquistati
        End Get
    End Property
    ReadOnly Property DataScad() As String
        Get
            Return strDataScad
        End Get
    End Property
    ReadOnly Property Utenti() As Integer
        Get
            Return nUtenti
        End Get
    End Property
    ReadOnly Property Release() As String
        Get
            Return strRelease
        End Get
    End Property
    ReadOnly Property Matricola() As Integer
        Get
            Return lMatricola
        End Get
    End Property

    ReadOnly Property ModuliAzienda() As Integer
        Get
            Return lModuliAzienda
        End Get
    End Property

    ReadOnly Property ModuliExtAzienda() As Integer
        Get
            Return lModuliExtAzienda
        End Get
    End Property

    ReadOnly Property ModuliSupAzienda() As Integer
        Get
            Return lModuliSupAzienda
        End Get
    End Property

    ReadOnly Property ModuliSupExtAzienda() As Integer
        Get
            Return lModuliSupExtAzienda
        End Get
    End Property

    ReadOnly Property ModuliPtnAzienda() As Integer
        Get
            Return lModuliPtnAzienda
        End Get
    End Property

    ReadOnly Property ModuliPtnExtAzienda() As Integer
        Get
            Return lModuliPtnExtAzienda
        End Get
    End Property

    Property MultiKey() As String
        Get
            Return strMultiKey
        End Get
        Set(ByVal Value As String)
            ' Stored as given, with no case normalisation, unlike bRive.
            strMultiKey = Value
        End Set
    End Property

End Class
