' Carries, in public fields only, the parameters and results exchanged with code that checks an
' account before a document is confirmed. These are the account and document identifiers, switches
' choosing which checks and messages apply, and decimal and integer amounts. With no methods,
' nothing keeps the amounts consistent with each other.
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable(), _
 System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Deny)> Public Class CLE__DCST

    Public lConto As Integer = 0
    Public nEscomp As Integer = 0
    ''' <summary>
    ''' This is a string, not a date, so its format is whatever the caller writes.
    ''' </summary>
    Public strData As String = ""
    'Importo di controllo Odierno(Stamani)
    Public dImpOdierno As Decimal = 0

    Public bVisForm As Boolean = False 'Visualizza dati finestra di confronto prima di confermare il documento
    'proprieta che servono per gestione ordini
    Public bControllaFido As Boolean = False
    Public bControllaInsoluti As Boolean = False
    Public bStatPagamenti As Boolean = False
    Public dSaldoContabile As Decimal = 0
    Public dRDinDistinta As Decimal = 0
    Public dRBRischio As Decimal = 0
    Public dRischioprimo As Decimal = 0
    Public dFattnonCont As Decimal = 0
    Public dBolledaFatt As Decimal = 0
    Public dOrdinidaEvad As Decimal = 0
    Public dRischioTotale As Decimal = 0
    Public dFido As Decimal = 0
    Public dSforamento As Decimal = 0
    Public dRDScadute As Decimal = 0
    Public dImpinsol12mesi As Decimal = 0
    Public dImpinsolinessere As Decimal = 0
    Public lNinsol12mesi As Integer = 0
    Public lNinsolinessere As Integer = 0
    Public lTMedioPagam As Integer = 0
    Public lTMedioritardo As Integer = 0

    Public dFattTotale As Decimal = 0
    ''' <summary>
    ''' These three switches start True, unlike the other Boolean fields, so a new instance has them
    ''' on until a caller clears them.
    ''' </summary>
    Public bBlocca As Boolean = True
    Public bVismess As Boolean = True
    Public bControllaRDScadute As Boolean = True

    ''' <summary>
    ''' A document identity that is never assigned stays type "B", year 1900, a one-space serie and
    ''' number 0.
    ''' </summary>
    Public strTipork As String = "B"
    Public nAnno As Integer = 1900
    Public strSerie As String = " "
    Public lNumdoc As Integer = 0
    Public bOpendoc As Boolean = False

    ''' <summary>
    ''' Both default to Nothing rather than an empty table, so readers must test for Nothing first.
    ''' </summary>
    Public dttMmtrans As DataTable = Nothing
    Public dttMotrans As DataTable = Nothing

    Public bClienteBloccatoOut As Boolean = False

End Class
