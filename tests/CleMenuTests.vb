' Part 007: CLE__GESC, the menu's registry of open child windows (as CLE__MENU.RunChild uses it), CLE__BASN, the base of the entities, GetVarGlobali over the profile's connect string, and the built-in table definitions of RiempiDalConf read through LeggiTabellaSemplice.
Imports System.IO

<Collection("Db")>
Public Class CleMenuTests
    Private ReadOnly f As DbFixture

    Public Sub New(ByVal fix As DbFixture)
        f = fix
    End Sub

    ''' <summary>A child window: only the member the registry calls.</summary>
    Public Class Finestra
        Public nAttivazioni As Integer
        Public Sub Activate()
            nAttivazioni += 1
        End Sub
    End Class

    ' RunChild registers with the class padded to 3 characters, then sets and closes it with the name as given.
    <Fact>
    Public Sub RegistroDelleFinestreFiglie()
        Dim oMenu As New CLE__MENU
        Dim g As CLE__GESC = oMenu.oCld
        Dim n1, n2, n As Integer
        Assert.Equal(0, g.AddChild("BNMGARTI", "FR".PadRight(3), True, n1, False, True))
        Assert.Equal(0, g.AddChild("BNMGARTI", "FR".PadRight(3), True, n2, False, True))
        Assert.Equal(1, n1)
        Assert.Equal(2, n2)
        ' a given instance already open
        n = 1
        Assert.Equal(1, g.AddChild("bnmgarti", "fr", True, n, False, True))
        Dim oFin As New Finestra
        g.SetObjChild("BNMGARTI", "FR", oFin, 2)
        g.PassaAChild("BNMGARTI", "FR", 2)
        Assert.Equal(1, oFin.nAttivazioni)
        Dim lista As ArrayList = Nothing
        Assert.True(g.GetChildsOpen(lista))
        Assert.Equal(New Object() {"BNMGARTI.FR", "BNMGARTI.FR"}, lista.ToArray)
        g.CloseChild("BNMGARTI", "FR", 1)
        Assert.Equal(1, g.GetNChildOpen)
        ' the lowest free number comes back
        n = 0
        g.AddChild("BNMGARTI", "FR ", True, n, False, True)
        Assert.Equal(1, n)
    End Sub

    ' An entity's Init makes its data class by name (BD__BASE, or the name the entity sets); a failure reaches the form through RemoteEvent.
    <Fact>
    Public Sub InitDelleEntitaEdEventi()
        Dim strDir As String = Path.Combine(Path.GetTempPath, "hc" & Guid.NewGuid.ToString("N"))
        Dim app As CLE__APP = CleAppTests.NuovaApp(strDir, strDir)
        Dim oBasn As New CLE__BASN
        Assert.True(oBasn.Init(app, Nothing, Nothing, "", False, "", ""))
        Assert.Equal(GetType(CLD__BASE), oBasn.ocldBase.GetType)
        oBasn = New CLE__BASN With {.strNomeDal = "BDXXWMAI"}
        Assert.True(oBasn.Init(app, Nothing, Nothing, "", False, "", ""))
        Assert.IsType(Of CLDXXWMAI)(oBasn.ocldBase)
        Dim strMsg As String = Nothing
        oBasn = New CLE__BASN With {.strNomeDal = "BDNESSUN"}
        AddHandler oBasn.RemoteEvent, Sub(sender As Object, ByRef e As NTSEventArgs)
                                          strMsg = e.Message
                                          e.RetValue = "YES"
                                      End Sub
        Assert.False(oBasn.Init(app, Nothing, Nothing, "", False, "", ""))
        Assert.StartsWith("ERRORE in fase di istanziazione Dll:" & vbCrLf, strMsg)
        Assert.Contains("CLDNESSUN", strMsg)
        ' the handler's answer comes back to the raiser
        Dim ev As New NTSEventArgs("MSGBOX", "Procedere?")
        oBasn.ThrowRemoteEvent(ev)
        Assert.Equal("YES", ev.RetValue)
    End Sub

    ' GetVarGlobali takes the procedures database's name from the profile's connect string: the Database entry may end it, or (SQLite) be absent.
    <Fact>
    Public Sub VarGlobaliNomeDelDbDiProcedura()
        Dim strConn As String = CLN__STD.PrcConn   ' the fixture's "Data Source=<dir>/arcproc.db;Database=ARCPROC;"
        Dim m As New CLE__MENU, app As New CLE__APP, strErr As String = ""
        app.oMenu = m : m.oApp = app
        app.InitParametri("admin", "admin", "AZIENDA", "DEMO", "", False, "", False)
        Try
            CLN__STD.PrcConn = strConn.TrimEnd(";"c)
            Assert.True(m.GetVarGlobali(strErr), strErr)
            Assert.Equal("ARCPROC", app.DbAp.Nome)
            CLN__STD.PrcConn = strConn.Substring(0, strConn.IndexOf(";"))
            Assert.True(m.GetVarGlobali(strErr), strErr)
            Assert.Equal("", app.DbAp.Nome)
        Finally
            CLN__STD.PrcConn = strConn
        End Try
    End Sub

    ' The built-in DALCONF rows of MOVDICHI and SALDIC name a column of their own table as description, so a read of keys and description runs.
    <Fact>
    Public Sub DalConfCampoDescrizioneDellaTabella()
        f.Cld.Execute("CREATE TABLE IF NOT EXISTS movdichi (codditt TEXT, mdc_coddb TEXT, mdc_riga INTEGER, mdc_codchia TEXT, mdc_valchia TEXT)", CLE__APP.DBTIPO.DBAZI)
        f.Cld.Execute("CREATE TABLE IF NOT EXISTS saldic (codditt TEXT, sa_numbil INTEGER, sa_sezbil INTEGER, sa_segnogruppo TEXT, sa_gruppo INTEGER, sa_classe INTEGER, sa_mastro INTEGER, sa_sotcon INTEGER)", CLE__APP.DBTIPO.DBAZI)
        For Each strNome As String In New String() {"MOVDICHI", "SALDIC"}
            Dim ds As DataSet = Nothing
            Assert.True(f.Cld.LeggiTabellaSemplice("DITTA1", strNome, ds, True, ""))
        Next
    End Sub

End Class
