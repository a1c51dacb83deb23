' Shared fixture: the shipped databases and the session objects the login builds on them behind the licence check.
Imports System.IO
Imports System.Reflection

''' <summary>
''' Makes the DEMO profile and its two databases with the shipped create.sh in a folder of its own
''' (SbsProcess makes its own in the output folder), then builds the session as CLE__MENU.Init,
''' GetVarGlobali and SetAziendaDitta do: CLE__APP, CLD__MENU by NTSIstanziaDll and Init, the
''' DALCONF definitions, the company database AZIENDA with company DITTA1. CheckActKey is not
''' called: nothing here stands in for it. Test classes share one instance through the "Db"
''' collection (so they never run at the same time: the code keeps state in shared fields).
''' </summary>
Public Class DbFixture
    Public Shared ReadOnly Dir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dbfix")
    Public ReadOnly App As CLE__APP
    Public ReadOnly Menu As CLE__MENU
    Public ReadOnly Cld As CLD__MENU

    Public Sub New()
        Directory.CreateDirectory(Dir)
        CreaDb(Dir)
        ' The code loads System.Data.SQLite.dll by name from the current folder and looks for
        ' <profile>.cfg in its start folder.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        CLN__STD.Application_StartupPath = Dir
        Dim strErr As String = ""
        Menu = New CLE__MENU
        App = New CLE__APP
        App.oMenu = Menu
        Menu.oApp = App
        ' What SpezzaParametri gives for the LOGIN's "user password database profile".
        App.InitParametri("admin", "admin", "AZIENDA", "DEMO", "", False, "", False)
        If Not Menu.GetVarGlobali(strErr) Then Throw New Exception(strErr)
        Cld = CType(NuovaCld("BD__MENU"), CLD__MENU)
        GetType(CLE__MENU).GetField("oCldMenu", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Menu, Cld)
        If Not Menu.RiempiDalConf(strErr) Then Throw New Exception(strErr)
        If Not Menu.SetAziendaDitta("AZIENDA", "DITTA1", strErr) Then Throw New Exception(strErr)
    End Sub

    ''' <summary>The DEMO profile and its two databases, made in strDir by the shipped create.sh.</summary>
    Friend Shared Sub CreaDb(ByVal strDir As String)
        Esegui("bash", """" & CreateSh() & """ """ & strDir & """")
    End Sub

    ''' <summary>Puts a client package of version 2017.1.0.9 in the update folder (BusAggDir) under strDir; returns its Windows folder.</summary>
    Public Shared Function CreaAggiornamentoClient(ByVal strDir As String) As String
        Dim strWin As String = Path.Combine(strDir, "busagg/SBC/Windows")
        Directory.CreateDirectory(strWin)
        File.WriteAllText(Path.Combine(strWin, "p.cs"), "[assembly: System.Reflection.AssemblyFileVersion(""2017.1.0.9"")] class P { static void Main() {} }")
        Esegui("mcs", "-nologo -out:""" & Path.Combine(strWin, "SBCUPGRADE.EXE") & """ """ & Path.Combine(strWin, "p.cs") & """")
        Return strWin
    End Function

    ''' <summary>Runs a command and gives back what it writes on standard output; throws when it fails.</summary>
    Public Shared Function Esegui(ByVal strComando As String, ByVal strArgomenti As String) As String
        Using pr As Process = Process.Start(New ProcessStartInfo(strComando, strArgomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim strOut As String = pr.StandardOutput.ReadToEnd()
            pr.WaitForExit()
            If pr.ExitCode <> 0 Then Throw New Exception(strComando & " " & strArgomenti & " failed")
            Return strOut
        End Using
    End Function

    'create.sh beside this source file's folder (found the same wherever the tests are built)
    Private Shared Function CreateSh(<Runtime.CompilerServices.CallerFilePath> Optional ByVal strQui As String = "") As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(strQui), "../001_SytaVan/db/create.sh"))
    End Function

    ''' <summary>A data class created by its DLL name (e.g. "BDLBMENU") and Init'ed, as CLD__BASE users do.</summary>
    Public Function NuovaCld(ByVal strDll As String) As CLD__BASE
        Dim oTmp As Object = Nothing
        Dim strErr As String = ""
        If Not CLN__STD.NTSIstanziaDll(App.ServerDir, App.NetDir, "BE__MENU", strDll, oTmp, strErr, False, "", "") Then Throw New Exception(strErr)
        CType(oTmp, CLD__BASE).Init(App)
        Return CType(oTmp, CLD__BASE)
    End Function
End Class

<CollectionDefinition("Db")>
Public Class DbCollection
    Implements ICollectionFixture(Of DbFixture)
End Class
