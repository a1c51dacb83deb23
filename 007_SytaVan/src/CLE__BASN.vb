Option Strict Off
Option Explicit On

''' <summary>
''' Base of the entities (CLELBMENU, CLEXXWMAI). Init keeps the application context and creates the
''' data class named by strNomeDal; a derived class sets its own name before calling MyBase.Init.
''' RemoteEvent is hooked by the forms (FRM__CHIL.GestisciEventiEntity).
''' </summary>
Public Class CLE__BASN

    Public oApp As CLE__APP
    Public oMenu As Object = Nothing
    Public ocldBase As CLD__BASE = Nothing
    Public strNomeDal As String = "BD__BASE"
    Public strDittaCorrente As String = ""
    Public strPrevCelValue As String = ""
    Public CustomClass As Boolean = False

    Public Event RemoteEvent As NTSEventHandler

    Public Overridable Function Init(ByRef App As CLE__APP, ByRef oScriptEngine As INT__SCRIPT, ByRef oCleLbmenu As Object, ByVal strTabella As String, ByVal bRemoting As Boolean, ByVal strRemoteServer As String, ByVal strRemotePort As String) As Boolean
        Dim oTmp As Object = Nothing
        Dim strErr As String = ""
        oApp = App
        ' The caller name follows the DLL name rule: BE__BASN is the DLL of SytaVan.CLE__BASN.
        If Not CLN__STD.NTSIstanziaDll(oApp.ServerDir, oApp.NetDir, "BE__BASN", strNomeDal, oTmp, strErr, bRemoting, strRemoteServer, strRemotePort) Then
            ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128480830865991500L, "ERRORE in fase di istanziazione Dll:") & vbCrLf & strErr))
            Return False
        End If
        ocldBase = CType(oTmp, CLD__BASE)
        Return True
    End Function

    Public Sub ThrowRemoteEvent(ByRef e As NTSEventArgs)
        RaiseEvent RemoteEvent(Me, e)
    End Sub

    Public Overridable Sub Dispose()
        ocldBase = Nothing
    End Sub

End Class
