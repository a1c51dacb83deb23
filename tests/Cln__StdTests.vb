' CLN__STD and CLE__ZIP (part 010): T-SQL to SQLite, conversions and SQL literals, password encoding, classes made by DLL name, error text, zip.
Imports System.IO
Imports System.Globalization
Imports System.Threading

Public Class Cln__StdTests

    Private Shared Function NuovaCartella() As String
        Dim strDir As String = Path.Combine(Path.GetTempPath, "hc" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strDir)
        Return strDir
    End Function

    ' The data layer's SQLite path: CLD__BASE.OpenRecordset/Execute pass every query through ParseSql(…, 1).
    <Fact>
    Public Sub ParseSqlTraduceLeQueryPerSQLite()
        Assert.Equal("select re_valprop from regedit where re_pc = 'PC(1), A' and ifnull(re_user, '')<> '' and length(re_nomprop)> 2 and re_detail = 'x' || re_profil and re_data >= '2008-03-05' limit 1 ;",
                     CLN__STD.ParseSql("SELECT TOP 1 re_valprop FROM regedit WHERE re_pc = 'PC(1), A' AND ISNULL(re_user, '') <> '' AND LEN(re_nomprop) > 2 AND re_detail = 'x' + re_profil AND re_data >= " & CLN__STD.CDataSQL(New Date(2008, 3, 5)), 1))
        ' CLD__MENU's cleanup of stale connections: DATEDIFF in seconds and GETDATE
        Assert.Equal("delete from conness where cn_ultagg <> '2099-12-31' and(strftime('%s',  datetime('now','localtime')) - strftime('%s',  cn_ultagg))> 40;",
                     CLN__STD.ParseSql("DELETE FROM CONNESS WHERE cn_ultagg <> '2099-12-31' AND DATEDIFF(ss, cn_ultagg, GETDATE()) > 40", 1))
        ' != stays one operator; DATEDIFF in days is given back as written, without hanging
        Assert.Equal("select a from b where a != 1;", CLN__STD.ParseSql("SELECT a FROM b WHERE a != 1", 1))
        Dim tGiorni As Tasks.Task(Of String) = Tasks.Task.Run(Function() CLN__STD.ParseSql("SELECT DATEDIFF(dd, a, b) FROM c", 1))
        Assert.True(tGiorni.Wait(10000))
        ' SQL Server (0) and *NOPARSE* are left alone
        Assert.Equal("SELECT TOP 1 a FROM b", CLN__STD.ParseSql("SELECT TOP 1 a FROM b", 0))
        Assert.Equal("SELECT TOP 1 a FROM b", CLN__STD.ParseSql("*NOPARSE*SELECT TOP 1 a FROM b", 1))
        ' what SQLite cannot take is refused
        Assert.Contains("SUBSTRING", Assert.Throws(Of Exception)(Function() CLN__STD.ParseSql("SELECT SUBSTRING(a, 0, 2) FROM b", 1)).Message)
        Assert.Contains("CONVERT", Assert.Throws(Of Exception)(Function() CLN__STD.ParseSql("SELECT CONVERT(int, a) FROM b", 1)).Message)
    End Sub

    ' Values read from the database: Nothing, DBNull, "" and text that is no number give the neutral value. ArrDbl with ArrDblTipo "-1" rounds halves of the Decimal away from zero.
    <Fact>
    Public Sub ConversioniDeiValoriLetti()
        For Each o As Object In New Object() {Nothing, DBNull.Value, "", "abc"}
            Assert.Equal(0, CLN__STD.NTSCInt(o))
            Assert.Equal(0D, CLN__STD.NTSCDec(o))
            Assert.Equal(0L, CLN__STD.NTSCLng(o))
            Assert.Equal(New Date(1900, 1, 1), CLN__STD.NTSCDate(o))
        Next
        Assert.Equal("", CLN__STD.NTSCStr(Nothing))
        Assert.Equal("", CLN__STD.NTSCStr(DBNull.Value))
        Assert.Equal(12, CLN__STD.NTSCInt("12"))
        Assert.Equal(2.5D, CLN__STD.NTSCDec(2.5D))
        Assert.Equal(New Date(2020, 2, 29), CLN__STD.NTSCDate(New Date(2020, 2, 29)))
        Dim strArr As String = CLN__STD.ArrDblTipo
        CLN__STD.ArrDblTipo = "-1"
        Try
            Assert.Equal({1.01D, 8.33D, 0.29D}, {1.005D, 8.325D, 0.285D}.Select(Function(d) CLN__STD.ArrDbl(d, 2)))
        Finally
            CLN__STD.ArrDblTipo = strArr
        End Try
        ' programs write dates the Italian way; IntSetDate gives them in the culture the process runs in
        Dim ciPrima As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Try
            Assert.Equal("12/31/2020", CLN__STD.IntSetDate("31/12/2020"))
        Finally
            Thread.CurrentThread.CurrentCulture = ciPrima
        End Try
    End Sub

    ' Code fields of grids and text boxes (NTSGridColumn) take length, format, range and zoom from the table they point to.
    <Fact>
    Public Sub ParametriDeiCampiCodice()
        Dim nLen As Integer = 0
        Dim strFormato As String = ""
        Dim dMin, dMax As Decimal
        Dim strZoom As String = ""
        CLN__STD.NTSSetParam(CLN__STD.tabanagra, nLen, strFormato, dMin, dMax, strZoom)
        Assert.Equal("9|0|0|999999999|ZOOMANAGRA", nLen & "|" & strFormato & "|" & dMin & "|" & dMax & "|" & strZoom)
        CLN__STD.NTSSetParam(CLN__STD.tabartico, nLen, strFormato, dMin, dMax, strZoom)
        Assert.Equal(CLN__STD.CodartMaxLen & "|ZOOMARTICO", nLen & "|" & strZoom)
        CLN__STD.NTSSetParam(CLN__STD.tabtpco, nLen, strFormato, dMin, dMax, strZoom)
        Assert.Equal("ZOOMTABTPCO", strZoom)
        CLN__STD.NTSSetParam(CLN__STD.tabtpce, nLen, strFormato, dMin, dMax, strZoom)
        Assert.Equal("ZOOMTABTPCE", strZoom)
        Assert.Contains("'-5'", Assert.Throws(Of Exception)(Sub() CLN__STD.NTSSetParam(-5, nLen, strFormato, dMin, dMax, strZoom)).Message)
    End Sub

    ' Literals of the SQL the data classes compose, in the Italian culture the program runs in.
    <Fact>
    Public Sub LetteraliSql()
        Dim ciPrima As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
        Try
            Assert.Equal("'O''Neil'", CLN__STD.CStrSQL("O'Neil"))
            Assert.Equal("Null", CLN__STD.CStrSQL(CObj(DBNull.Value)))
            Assert.Equal("'2008-3-5'", CLN__STD.CDataSQL("05/03/2008"))
            Assert.Equal("'2008-3-5'", CLN__STD.CDataSQL(New Date(2008, 3, 5)))
            Assert.Equal("null", CLN__STD.CDataSQL(""))
            Assert.Equal("null", CLN__STD.CDataSQL(Date.MinValue))
            Assert.Equal("'2008-3-5 07:08:09'", CLN__STD.CDataOraSQL(New Date(2008, 3, 5, 7, 8, 9)))
            Assert.Equal("1234.5", CLN__STD.CDblSQL(1234.5D))
            Assert.Equal("1234.5", CLN__STD.CDblSQL("1.234,5"))
        Finally
            Thread.CurrentThread.CurrentCulture = ciPrima
        End Try
    End Sub

    ' Connect strings in the profile and operator passwords (CLD__MENU.CheckOperatore, CLE__MENU's password reset).
    <Fact>
    Public Sub CodificaDellePassword()
        Dim s As String = "DATA SOURCE=arcproc.db"
        Assert.True(CLN__STD.Codifica(s))
        Assert.NotEqual("DATA SOURCE=arcproc.db", s)
        Assert.True(CLN__STD.Decodifica(s))
        Assert.Equal("DATA SOURCE=arcproc.db", s)
        ' one way: the operator's name ignores case; CheckOperatore knows these by a length over 80
        Dim strPwd As String = CLN__STD.CodificaPasswordOneWay("admin", "Segreta1")
        Assert.Equal(strPwd, CLN__STD.CodificaPasswordOneWay("ADMIN", "Segreta1"))
        Assert.NotEqual(strPwd, CLN__STD.CodificaPasswordOneWay("admin", "segreta1"))
        Assert.True(strPwd.Length > 80)
        Dim strTmp As String = CLN__STD.GeneraPasswordTemporanea(8)
        Assert.Equal(8, strTmp.Length)
        Assert.True(strTmp.All(Function(c) Char.IsLetterOrDigit(c)), strTmp)
    End Sub

    ' CLE__APP.Tr in the translation mode CLE__MENU sets by default (option TrMsgOld): entries "<id>:<text>*-*" in <server>/Script/<dll>_<language>.int.
    <Fact>
    Public Sub TraduzioneDeiMessaggi()
        Dim strServer As String = NuovaCartella()
        Directory.CreateDirectory(Path.Combine(strServer, "Script"))
        Dim strFile As String = Path.Combine(strServer, "Script", "SBS.Tests_en-US.int")
        File.WriteAllText(strFile, "128000000000000001:Row |n| missing in |doc|*-*" & vbCrLf)
        Dim app As CLE__APP = CleAppTests.NuovaApp(strServer, strServer)
        app.bTrMsgOld = True
        app.User.CodLingua = "en-US"
        Dim o As New CLEPROVA
        Assert.Equal("Row 5 missing in A", app.Tr(o, 128000000000000001, "Riga |5| mancante in |A|"))
        ' an unknown message is given back as it is and added to the file, to be translated
        Assert.Equal("Manca 3", app.Tr(o, 128000000000000002, "Manca |3|"))
        Assert.Contains("128000000000000002:Manca |3|*-*", File.ReadAllText(strFile))
    End Sub

    ' Data classes by DLL name: without the DLL file the class comes from the program itself (BD__MENU → CLD__MENU).
    <Fact>
    Public Sub IstanziaDllDalProgrammaEErrore()
        Dim strDir As String = NuovaCartella()
        Dim o As Object = Nothing
        Dim strErr As String = ""
        Assert.True(CLN__STD.NTSIstanziaDll(strDir, strDir, "BE__MENU", "BD__MENU", o, strErr))
        Assert.IsType(Of CLD__MENU)(o)
        Assert.Equal("", strErr)
        Assert.False(CLN__STD.NTSIstanziaDll(strDir, strDir, "BE__MENU", "BDNESSUN", o, strErr))
        Assert.Null(o)
        Assert.Contains("CLDNESSUN", strErr)
    End Sub

    ' DLLMAP.INI swaps in a customised class when its DLL is there (and marks it CustomClass), else keeps the standard one.
    <Fact>
    Public Sub IstanziaDllConDllMap()
        Dim strServer As String = NuovaCartella()
        Directory.CreateDirectory(Path.Combine(strServer, "Script"))
        File.WriteAllText(Path.Combine(strServer, "Script", "DLLMAP.INI"),
                          "BE__MENU|BD__MENU|BDCUSTOM|SytaVan.CLDCUSTOM" & vbCrLf & "*|BDXXWMAI|BELBMENU|SytaVan.CLELBMENU" & vbCrLf)
        Dim strNet As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        Dim o As Object = Nothing
        Dim strErr As String = ""
        Assert.True(CLN__STD.NTSIstanziaDll(strServer, strNet, "BE__MENU", "BD__MENU", o, strErr), strErr)
        Assert.IsType(Of CLD__MENU)(o)
        Assert.True(CLN__STD.NTSIstanziaDll(strServer, strNet, "BEXXWMAI", "BDXXWMAI", o, strErr), strErr)
        Assert.Equal("SytaVan.CLELBMENU", o.GetType.FullName)
        Assert.True(CType(o, CLE__BASN).CustomClass)
    End Sub

    ' Every layer rethrows GestError's text as NTSException: a user message stays as it is, a text already made is not repeated.
    <Fact>
    Public Sub GestErrorNeiPassaggiTraStrati()
        Assert.Equal("ATTENZIONE: ditta inesistente", CLN__STD.GestError(New NTSException("ATTENZIONE: ditta inesistente"), Me))
        Dim strPrima As String = ""
        Dim strDopo As String = ""
        Try
            Throw New InvalidOperationException("guasto nel dato")
        Catch ex As Exception
            strPrima = CLN__STD.GestError(ex, Me)
        End Try
        Try
            Throw New NTSException(strPrima)
        Catch ex As Exception
            strDopo = CLN__STD.GestError(ex, Me)
        End Try
        Assert.Contains("guasto nel dato  (error type: InvalidOperationException)", strPrima)
        Assert.Contains("Call from", strDopo)
        Assert.Equal(1, strDopo.Split(New String() {"guasto nel dato"}, StringSplitOptions.None).Length - 1)
    End Sub

    ' CLE__ZIP as SBS_CORE uses it to open a client package: what Zip packs, UnZip gives back, subfolders included.
    <Fact>
    Public Sub ZipEUnZip()
        Dim strIn As String = NuovaCartella()
        Directory.CreateDirectory(Path.Combine(strIn, "res"))
        File.WriteAllText(Path.Combine(strIn, "AndroidManifest.xml"), "manifest")
        File.WriteAllBytes(Path.Combine(strIn, "res", "a.bin"), New Byte() {0, 1, 2, 255})
        Dim strZip As String = Path.Combine(NuovaCartella(), "pacchetto.apk")
        Dim strOut As String = NuovaCartella() & "/"
        Dim z As New CLE__ZIP
        Assert.True(z.Zip(strZip, strIn))
        Assert.True(z.UnZip(strZip, strOut))
        Assert.Equal("manifest", File.ReadAllText(strOut & "AndroidManifest.xml"))
        Assert.Equal(New Byte() {0, 1, 2, 255}, File.ReadAllBytes(strOut & "res/a.bin"))
    End Sub

End Class
