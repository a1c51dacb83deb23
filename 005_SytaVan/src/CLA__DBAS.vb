' Holds the settings for reaching a database: name, connection string, server kind, server,
' credentials, integrated-security flag, directory, release, query timeout and server version.
' Each is a plain get/set property over a private field. Callers also set the open connection and
' a Unicode flag directly as public fields. Only the Connect getter adds behaviour; every other
' property returns exactly what was last stored or the field default.
Option Strict Off
Option Explicit On

Imports System.Security.Permissions

<Serializable()> _
<SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.AllFlags)> _
<PermissionSet(SecurityAction.Deny)> _
Public Class CLA__DBAS

    Private strNome As String = "PROVA"
    Private strConnect As String = ""
    Private strTipo As String = "SQLServer"
    Private strServerDB As String = ""
    Private strNomeUt As String = ""
    Private strPwdUt As String = ""
    Private bIntegrSec As Boolean
    Private strDir As String = ""
    Private strRelease As String = "13"
    ''' <summary>
    ''' No range check is made, so zero or negative values pass through QueryTimeOut unchanged to
    ''' whoever reads them.
    ''' </summary>
    Private nQueryTimeOut As Integer = 3600
    Private strSQLServerVersion As String = ""

    ''' <summary>
    ''' A public field rather than a property, so callers assign, open and dispose the connection
    ''' themselves; it stays Nothing until one does.
    ''' </summary>
    Public dbConn As System.Data.Common.DbConnection = Nothing
    Public SQLUnicode As Boolean = False

    Public Property Nome() As String
        Get
            Return strNome
        End Get
        Set(ByVal Value As String)
            strNome = Value
        End Set
    End Property
    Property Connect() As String
        Get
            ' Reading Connect writes back into strConnect when no "Connect Timeout" key is
            ' present, matched case-insensitively through ToUpper, so the suffix is added once and
            ' later reads find it. For example "Server=S1" becomes "Server=S1;Connect
            ' Timeout=30;", and an empty string becomes ";Connect Timeout=30;". A string that
            ' already carries its own timeout is returned untouched.
            If strConnect.ToUpper.IndexOf("CONNECT TIMEOUT") = -1 Then strConnect &= ";Connect Timeout=30;"
            Return strConnect
        End Get
        Set(ByVal Value As String)
            ' Stored as given; a newly set string without a timeout gets the suffix only on its
            ' next read.
            strConnect = Value
        End Set
    End Property
    Property Tipo() As String
        Get
            Return strTipo
        End Get
        Set(ByVal Value As String)
            strTipo = Value
        End Set
    End Property
    Public Property ServerDB() As String
        Get
            Return strServerDB
        End Get
        Set(ByVal Value As String)
            strServerDB = Value
        End Set
    End Property
    Public Property NomeUt() As String
        Get
            Return strNomeUt
        End Get
        Set(ByVal Value As String)
            strNomeUt = Value
        End Set
    End Property
    Public Property PwdUt() As String
        Get
            Return strPwdUt
        End Get
        Set(ByVal Value As String)
            strPwdUt = Value
        End Set
    End Property
    Public Property IntegrSec() As Boolean
        Get
            Return bIntegrSec
        End Get
        Set(ByVal Value As Boolean)
            bIntegrSec = Value
        End Set
    End Property
    Public Property Dir() As String
        Get
            Return strDir
        End Get
        Set(ByVal Value As String)
            strDir = Value
        End Set
    End Property
    Public Property Release() As String
        Get
            Return strRelease
        End Get
        Set(ByVal Value As String)
            strRelease = Value
        End Set
    End Property
    Public Property QueryTimeOut() As Integer
        Get
            Return nQueryTimeOut
        End Get
        Set(ByVal Value As Integer)
            nQueryTimeOut = Value
        End Set
    End Property
    Public Property SQLServerVersion() As String
        Get
            Return strSQLServerVersion
        End Get
        Set(ByVal Value As String)
            strSQLServerVersion = Value
        End Set
    End Property

End Class
