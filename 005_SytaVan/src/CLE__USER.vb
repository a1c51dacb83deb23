''' <summary>
''' Holds one signed-in user's details: name, password, group name and numeric code, language number
''' and culture code, a net-only flag, a social-user marker and a fiduciary operator. The class is a
''' plain property bag marked Serializable, with one coupling: assigning Nome clears
''' OperatoreFiduciario. Any code that sets both must therefore set Nome first.
''' </summary>
<Serializable(), _
 System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Deny), _
 System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags)> _
    Public Class CLE__USER
    ''' <summary>
    ''' Starts with a non-empty default name, so a fresh instance never reports a blank Nome.
    ''' </summary>
    Private strNome As String = "Bruno"
    Private strOperatoreFiduciario As String = ""

    Private strPwd As String = ""
    Private strGruppo As String = ""
    Private nGruppo As Integer = 0
    ''' <summary>
    ''' Lingua and CodLingua are stored separately and nothing here keeps them in step; changing one
    ''' leaves the other as it was.
    ''' </summary>
    Private lLingua As Integer = 0
    Private bOnlyNet As Boolean = False
    ''' <summary>
    ''' Default culture code used until a caller assigns CodLingua.
    ''' </summary>
    Private strCodLingua As String = "it-IT"
    Private strSocialUser As String = "I"


    Public Property Nome() As String
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return strNome
        End Get
        Set(ByVal Value As String)
            strNome = Value
            ' Any name change, even to the same value, wipes the fiduciary operator, so
            ' OperatoreFiduciario must be assigned after Nome or it is lost.
            strOperatoreFiduciario = ""
        End Set
    End Property
    Public Property Pwd() As String
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return strPwd
        End Get
        Set(ByVal Value As String)
            strPwd = Value
        End Set
    End Property
    Public Property Gruppo() As String
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return strGruppo
        End Get
        Set(ByVal Value As String)
            strGruppo = Value
        End Set
    End Property
    Public Property CodGruppo() As Integer
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return nGruppo
        End Get
        Set(ByVal Value As Integer)
            nGruppo = Value
        End Set
    End Property
    Public Property Lingua() As Integer
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return lLingua
        End Get
        Set(ByVal Value As Integer)
            lLingua = Value
        End Set
    End Property
    Public Property CodLingua() As String
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return strCodLingua
        End Get
        Set(ByVal Value As String)
            strCodLingua = Value
        End Set
    End Property
    Public Property NetOnly() As Boolean
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return bOnlyNet
        End Get
        Set(ByVal Value As Boolean)
            bOnlyNet = Value
        End Set
    End Property

    Public Property SocialUser() As String
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return strSocialUser
        End Get
        Set(ByVal Value As String)
            strSocialUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Only this setter gives the field a value; the Nome setter resets it to empty.
    ''' </summary>
    Public Property OperatoreFiduciario() As String
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return strOperatoreFiduciario
        End Get
        Set(ByVal Value As String)
            strOperatoreFiduciario = Value
        End Set
    End Property


End Class
