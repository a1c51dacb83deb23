' Declares three serializable classes that extend CLA__DBAS, none of which runs logic of its own.
' CLE__DB adds a Ditta value, a ModuliInsg string that starts as a run of 'N' characters, and an
' order DataTable. CLE__DBAP adds one DataTable, and CLE__DBCMB adds no members. Callers fill the
' public tables and assign the properties directly, and every value keeps its default until they
' do.
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Marked Serializable, so binary serialization of an instance writes its private fields, including
''' the order DataTable, along with those it inherits.
''' </summary>
<Serializable(), _
 System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Deny)> Public Class CLE__DB
    Inherits CLA__DBAS

    ''' <summary>
    ''' The ModuliInsg setter replaces this string whole, so a caller that wants to change a single
    ''' character must rebuild and assign the entire string.
    ''' </summary>
    Private strModuliInsg As String = "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN"
    ''' <summary>
    ''' Starts empty rather than Nothing, so Ditta returns a string until a caller assigns Nothing.
    ''' </summary>
    Private strDitta As String = ""
    ''' <summary>
    ''' Created with each instance. The class never replaces it, so callers add columns and rows to
    ''' this same table.
    ''' </summary>
    Public dttOrderTbl As New DataTable

    ''' <summary>
    ''' Pass-through with no length or content check, so a shorter string or Nothing is stored
    ''' exactly as given.
    ''' </summary>
    Property ModuliInsg() As String
        Get
            Return strModuliInsg
        End Get
        Set(ByVal Value As String)
            strModuliInsg = Value
        End Set
    End Property
    ''' <summary>
    ''' Pass-through over strDitta with no trimming or validation.
    ''' </summary>
    Property Ditta() As String
        Get
            Return strDitta
        End Get
        Set(ByVal Value As String)
            strDitta = Value
        End Set
    End Property

End Class
'***********************************************************************************************************************
'***********************************************************************************************************************
'***********************************************************************************************************************
'***********************************************************************************************************************
'***********************************************************************************************************************
'***********************************************************************************************************************
'***********************************************************************************************************************
<Serializable(), _
 System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Deny)> Public Class CLE__DBAP
    Inherits CLA__DBAS

    ''' <summary>
    ''' Created empty with each CLE__DBAP instance. Its columns and rows come only from callers.
    ''' </summary>
    Public dttDalconf As New DataTable
End Class
'***********************************************************************************************************************
<Serializable(), _
 System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Deny)> Public Class CLE__DBCMB
    Inherits CLA__DBAS
End Class
