Imports Microsoft.VisualBasic
Imports System.Web

Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Parameter bag passed between screens, with five slots each of String, Decimal, Boolean and
''' Object. All are public fields with neutral defaults, so an unset slot reads as "", 0 or False.
''' </summary>
<Serializable(), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Deny), _
 System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags)> Public Class CLE__CLDP
    Public Ditta As String = ""
    Public strParam As String = ""
    Public strPar1 As String = ""
    Public strPar2 As String = ""
    Public strPar3 As String = ""
    Public strPar4 As String = ""
    Public strPar5 As String = ""
    Public dPar1 As Decimal = 0
    Public dPar2 As Decimal = 0
    Public dPar3 As Decimal = 0
    Public dPar4 As Decimal = 0
    Public dPar5 As Decimal = 0
    Public bPar1 As Boolean = False
    Public bPar2 As Boolean = False
    Public bPar3 As Boolean = False
    Public bPar4 As Boolean = False
    Public bPar5 As Boolean = False
    ''' <summary>
    ''' The object, toolbar and tab page slots default to Nothing, so a receiving screen must check
    ''' them before use.
    ''' </summary>
    Public ctlPar1 As Object 'Puntatore ad un controllo di formview
    Public ctlPar2 As Object 'Puntatore ad un controllo di formview
    Public ctlPar3 As Object 'Puntatore ad un controllo di formview
    Public ctlPar4 As Object 'Puntatore ad un controllo di formview
    Public ctlPar5 As Object 'Puntatore ad un controllo di formview
    Public tlbPar1 As DevExpress.XtraBars.Bar = Nothing 'Puntatore ad un controllo di formview
    Public tbpPar1 As DevExpress.XtraTab.XtraTabPage = Nothing 'Puntatore ad un controllo di formview
    Public bAddNew As Boolean = False
    Public strOpen As String = ""
    Public strNomProg As String = ""

End Class
