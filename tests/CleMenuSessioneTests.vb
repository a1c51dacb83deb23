' CLE__MENU behind the licence check: the operator check of the login, the company switch, Start, and the session's jobs over CLD__MENU.
Imports SytaVan.CLE__APP

<Collection("Db")>
Public Class CleMenuSessioneTests
    Implements IDisposable

    Private ReadOnly f As DbFixture
    Private ReadOnly m As CLE__MENU
    ' what a login check leaves in the session's user
    Private ReadOnly nCodGruppo As Integer, strGruppo As String, nLingua As Integer

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        m = fix.Menu
        nCodGruppo = f.App.User.CodGruppo : strGruppo = f.App.User.Gruppo : nLingua = f.App.User.Lingua
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        f.App.User.CodGruppo = nCodGruppo : f.App.User.Gruppo = strGruppo : f.App.User.Lingua = nLingua
    End Sub

    Private Sub Sql(ByVal strSQL As String, Optional ByVal tipoDb As DBTIPO = DBTIPO.DBPRC)
        f.Cld.Execute(strSQL, tipoDb)
    End Sub

    ''' <summary>An operator as the shipped admin (no expiry, group 1), with the columns of strSet changed.</summary>
    Friend Shared Sub Operatore(ByVal c As CLD__MENU, ByVal strNome As String, ByVal strPwd As String, Optional ByVal strSet As String = "")
        c.Execute("DELETE FROM operat WHERE OpNome = " & CLN__STD.CStrSQL(strNome), DBTIPO.DBPRC)
        c.Execute("INSERT INTO operat (OpNome, OpPasswd, OpAbil, OpDatscad, OpAzienda, OpCodling, OpGruppo, OpSulimiti, OpDatulac, OpLoginErrati, OpTipoAuth) " &
                  "VALUES (" & CLN__STD.CStrSQL(strNome) & ", " & CLN__STD.CStrSQL(strPwd) & ", 'S', '1900-01-01 00:00:00', 'AZIENDA', 0, 1, 'N', '1900-01-01 00:00:00', 0, 'P')", DBTIPO.DBPRC)
        If strSet <> "" Then c.Execute("UPDATE operat SET " & strSet & " WHERE OpNome = " & CLN__STD.CStrSQL(strNome), DBTIPO.DBPRC)
    End Sub

    ''' <summary>InitEx's first step for user/password/database: "result name password database" as it leaves them.</summary>
    Private Function Accesso(ByVal strOp As String, ByVal strPwd As String, Optional ByVal strDb As String = "AZIENDA") As String
        Dim strDbStd As String = "", strGruppo As String = "", nLingua As Integer
        Dim u As CLE__USER = f.App.User
        Try
            u.Nome = strOp : u.Pwd = strPwd : f.App.Db.Nome = strDb
            Dim bOk As Boolean = m.TestMenuAvviabile(strDbStd, strGruppo, nLingua)
            Return bOk & " " & u.Nome & " " & u.Pwd & " " & f.App.Db.Nome
        Finally
            u.Nome = "admin" : u.Pwd = "admin" : f.App.Db.Nome = "AZIENDA"
        End Try
    End Function

    <Fact>
    Public Sub AccessoOperatore()
        Assert.Equal("True admin admin AZIENDA", Accesso("admin", "admin"))
        ' no database given: the operator's own
        Assert.Equal("True ADMIN ADMIN AZIENDA", Accesso("ADMIN", "ADMIN", ""))
        ' the codes SBS_MENU.Start turns into its messages
        Assert.Equal("False ..-1  AZIENDA", Accesso("admin", "altra"))
        Assert.Equal("False ..-1  AZIENDA", Accesso("nessuno", "admin"))
        Operatore(f.Cld, "tsdisab", "x", "OpAbil = 'N'")
        Assert.Equal("False ..-2  AZIENDA", Accesso("tsdisab", "x"))
        Operatore(f.Cld, "tsscad", "x", "OpDatscad = '" & Today.AddDays(-1).ToString("yyyy-MM-dd") & " 00:00:00'")
        Assert.Equal("False ..1  AZIENDA", Accesso("tsscad", "x"))
        Operatore(f.Cld, "tsinscad", "x", "OpDatscad = '" & Today.AddDays(10).ToString("yyyy-MM-dd") & " 00:00:00'")
        Assert.Equal("True ..2tsinscad x AZIENDA", Accesso("tsinscad", "x"))
        ' the temporary password of a reset asks for a new one
        Operatore(f.Cld, "tsreset", "x", "OpPwdtmp = 'tmp1'")
        Assert.Equal("True ..9tsreset tmp1 AZIENDA", Accesso("tsreset", "tmp1"))
        ' a database the operator may not open, or none at all
        Operatore(f.Cld, "tsnoaz", "x", "OpAzienda = ''")
        Sql("INSERT INTO accazi VALUES ('tsnoaz', 0, 'AZIENDA', 'N')")
        Assert.Equal("False ..3 x AZIENDA", Accesso("tsnoaz", "x"))
        Assert.Equal("False ..3 x ", Accesso("tsnoaz", "x", ""))
        ' the operator's company list leaves out the databases denied to them
        Dim dsAziende As DataSet = Nothing
        Assert.True(m.LeggiAziendeOperatore(dsAziende, "admin", "admin"))
        Assert.Single(dsAziende.Tables("AZIENDE").Select("AzCodaz = 'AZIENDA'"))
        Assert.True(m.LeggiAziendeOperatore(dsAziende, "tsnoaz", "x"))
        Assert.Empty(dsAziende.Tables("AZIENDE").Select("AzCodaz = 'AZIENDA'"))
        ' also when the operator signs in with his e-mail address
        Sql("UPDATE operat SET OpSumail = 'noaz@posta.it' WHERE OpNome = 'tsnoaz'")
        Assert.True(m.LeggiAziendeOperatore(dsAziende, "noaz@posta.it", "x"))
        Assert.Empty(dsAziende.Tables("AZIENDE").Select("AzCodaz = 'AZIENDA'"))
    End Sub

    <Fact>
    Public Sub GdprTentativiBloccoEPasswordOscurata()
        Operatore(f.Cld, "tsgdpr", "Giusta")
        Operatore(f.Cld, "tsinattivo", "x", "OpDatulac = '" & Today.AddDays(-60).ToString("yyyy-MM-dd") & " 00:00:00'")
        Sql("INSERT INTO gdprconf (gd_id, gd_attivagdpr, gd_gestscadpwd, gd_maxtentativi, gd_ggbloccoutente) VALUES (1, 'S', 'S', 2, 30)")
        Try
            ' the right password clears the count of wrong ones, and is hidden from the session
            Assert.Equal("False ..-1  AZIENDA", Accesso("tsgdpr", "errata"))
            Assert.Equal("False ..-1  AZIENDA", Accesso("tsgdpr", "errata"))
            Assert.Equal("True tsgdpr -- GDPR ATTIVO, PASSWORD OSCURATA -- AZIENDA", Accesso("tsgdpr", "Giusta"))
            ' beyond the attempts allowed the operator is disabled, the right password no longer helps
            For i As Integer = 1 To 2
                Assert.Equal("False ..-1  AZIENDA", Accesso("tsgdpr", "errata"))
            Next
            Assert.Equal("False ..-2  AZIENDA", Accesso("tsgdpr", "errata"))
            Assert.Equal("False ..-2  AZIENDA", Accesso("tsgdpr", "Giusta"))
            ' unused for longer than the days allowed
            Assert.Equal("False ..-2  AZIENDA", Accesso("tsinattivo", "x"))
            Assert.Equal("N", f.Cld.OpenRecordset("SELECT OpAbil FROM operat WHERE OpNome = 'tsinattivo'", DBTIPO.DBPRC).Rows(0)(0))
        Finally
            Sql("DELETE FROM gdprconf")
        End Try
    End Sub

    <Fact>
    Public Sub CheckOperatoreScriveIlLogDegliAccessi()
        Dim strOut As String = ""
        Operatore(f.Cld, "tsmail", "x", "OpSumail = 'ts@posta.it'")
        Operatore(f.Cld, "tsdisab2", "x", "OpAbil = 'N'")
        m.SaveSettingBus("OPZIONI", ".", ".", "ScriviActLogL", "-1", " ", "NNN", "NNN", "NNN")
        Try
            ' the operator's e-mail address stands for the name
            Assert.Equal(0, m.CheckOperatore("ts@posta.it", "x", strOut))
            Assert.Equal("tsmail", strOut)
            Assert.Equal(-1, m.CheckOperatore("tsmail", "y"))
            Assert.Equal(-2, m.CheckOperatore("tsdisab2", "x"))
            ' the same operator again is no change of operator
            Assert.Equal(0, m.CheckOperatore("admin", "admin"))
            Dim strLog As String = ""
            For Each r As DataRow In f.Cld.OpenRecordset("SELECT al_desogglog FROM actlog WHERE al_tipoop = 'LFU' ORDER BY al_data", DBTIPO.DBPRC).Rows
                strLog &= r(0).ToString & vbLf
            Next
            Assert.Equal("Eseguito l'accesso come ts@posta.it." & vbLf &
                         "Tentativo di accesso fallito con l'operatore tsmail." & vbLf &
                         "Tentativo di accesso con l'operatore disabilitato tsdisab2." & vbLf, strLog)
        Finally
            m.SaveSettingBus("OPZIONI", ".", ".", "ScriviActLogL", "0", " ", "NNN", "NNN", "NNN")
        End Try
    End Sub

    <Fact>
    Public Sub CambioPasswordRegole()
        Dim strErr As String = ""
        Operatore(f.Cld, "tspwd", "Vecchia1")
        ' without privacy rules: no spaces, not the same password
        Assert.False(m.CheckSaveNewPwd("tspwd", "Vecchia1", "due parole", strErr))
        Assert.Contains("spazi", strErr)
        Assert.False(m.CheckSaveNewPwd("tspwd", "Vecchia1", "Vecchia1", strErr))
        Assert.Contains("uguale", strErr)
        ' expiry off: the new password never expires
        Assert.True(m.CheckSaveNewPwd("tspwd", "Vecchia1", "Senza1", strErr))
        Assert.Equal(New Date(2099, 12, 31), CLN__STD.NTSCDate(f.Cld.OpenRecordset("SELECT OpDatscad FROM operat WHERE OpNome = 'tspwd'", DBTIPO.DBPRC).Rows(0)(0)).Date)
        Sql("INSERT INTO gdprconf (gd_id, gd_attivagdpr, gd_pwdcomplessa, gd_gestscadpwd, gd_ggscadpwd, gd_minlungpwd) VALUES (1, 'S', '3', 'S', 90, 8)")
        Try
            Assert.False(m.CheckSaveNewPwd("tspwd", "Vecchia1", "Corta1", strErr))
            Assert.Contains("lunghezza", strErr)
            Assert.False(m.CheckSaveNewPwd("tspwd", "Vecchia1", "tuttominuscolo", strErr))
            Assert.Contains("3 elementri", strErr)
            ' saved one-way, expiring after the days of the rules; the login takes it
            Assert.True(m.CheckSaveNewPwd("tspwd", "Vecchia1", "Nuova2024", strErr))
            Dim r As DataRow = f.Cld.OpenRecordset("SELECT OpPasswd, OpDatscad FROM operat WHERE OpNome = 'tspwd'", DBTIPO.DBPRC).Rows(0)
            Assert.Equal(CLN__STD.CodificaPasswordOneWay("tspwd", "Nuova2024"), r("OpPasswd"))
            Assert.Equal(Today.AddDays(90), CLN__STD.NTSCDate(r("OpDatscad")).Date)
            Assert.Equal(0, m.CheckOperatore("tspwd", "Nuova2024"))
            ' a password used before is refused
            Assert.True(m.CheckSaveNewPwd("tspwd", "Nuova2024", "Nuova2025", strErr))
            Assert.False(m.CheckSaveNewPwd("tspwd", "Nuova2025", "Nuova2024", strErr))
            Assert.Contains("già stata usata", strErr)
            ' a caret counts as the special character
            Assert.True(m.CheckSaveNewPwd("tspwd", "Nuova2025", "nuova^2026", strErr))
        Finally
            Sql("DELETE FROM gdprconf")
        End Try
    End Sub

    <Fact>
    Public Sub CambioDittaEDatabase()
        Dim strErr As String = ""
        Sql("INSERT INTO tabanaz (codditt, tb_azrags1) VALUES ('DITTA2', 'Seconda')", DBTIPO.DBAZI)
        Try
            Assert.True(m.SetAziendaDitta("AZIENDA", "DITTA2", strErr))
            Assert.Equal("DITTA2", f.App.Ditta)
            Assert.Equal("", strErr)
            ' an unknown company gives the first of the database, without a message (SBS_MENU.Start refuses it)
            Assert.True(m.SetAziendaDitta("AZIENDA", "NESSUNA", strErr))
            Assert.Equal("DITTA1", f.App.Ditta)
            Assert.Equal("", strErr)
            ' no company: the last one used on the database
            m.SaveSettingBus("BS--MENU", "RECENT", ".", "UltDittaAZIENDA", "DITTA2", " ", "SSS", "NNN", "NNN")
            Assert.True(m.SetAziendaDitta("AZIENDA", "", strErr))
            Assert.Equal("DITTA2", f.App.Ditta)
            ' a database not listed, or one the operator may not open
            Assert.Contains("Non trovato", Assert.Throws(Of NTSException)(Function() m.SetAziendaDitta("NESSUNO", "", strErr)).Message)
            Sql("INSERT INTO accazi VALUES ('admin', 0, 'AZIENDA', 'N')")
            Assert.Throws(Of NTSException)(Function() m.SetAziendaDitta("AZIENDA", "DITTA1", strErr))
            ' DITTA2 was never set up: no module of it is enabled
            Assert.Equal(0, m.ModuliDittaDitt("DITTA2"))
            ' the menu's company zoom (FRM__HLDI below) chooses DITTA2: the change goes to the access log only with ScriviActLogL on
            IO.File.Copy(GetType(FRM__HLDI).Assembly.Location, IO.Path.Combine(f.App.NetDir, "BN__HLDI.DLL"), True)
            For Each strLog As String In {"-1", "0"}
                m.SaveSettingBus("OPZIONI", ".", ".", "ScriviActLogL", strLog, " ", "NNN", "NNN", "NNN")
                m.LeggiOpzioniRegistroGlobali()
                m.SaveSettingBus("BS--MENU", "RECENT", ".", "UltDittaAZIENDA", "DITTA1", " ", "SSS", "NNN", "NNN")
                Assert.Equal("DITTA2", m.CambioDitta(Nothing, "DITTA1", "BN__MENU", "", 0, 0, 0, 0, 0, 0, False, False))
            Next
            Assert.Equal(1, f.Cld.OpenRecordset("SELECT al_tipoop FROM actlog WHERE al_tipoop = 'LCD'", DBTIPO.DBPRC).Rows.Count)
        Finally
            Sql("DELETE FROM accazi WHERE opaz_opnome = 'admin'")
            Sql("DELETE FROM tabanaz WHERE codditt = 'DITTA2'", DBTIPO.DBAZI)
            m.SaveSettingBus("BS--MENU", "RECENT", ".", "UltDittaAZIENDA", "", " ", "SSS", "NNN", "NNN")
            m.SetAziendaDitta("AZIENDA", "DITTA1", strErr)
        End Try
    End Sub

    <Fact>
    Public Sub StartValutaEDittaUnica()
        Dim strErr As String = ""
        Sql("UPDATE tabinsg SET tb_opz_1 = 'U'", DBTIPO.DBAZI)
        Try
            Assert.True(m.Start(strErr))
            Assert.Equal("USD", f.App.ValutaCorrente)
            Assert.Equal("", strErr)
            ' the only company of the database is not the default of codditt
            Sql("UPDATE tabanaz SET codditt = 'ALTRA'", DBTIPO.DBAZI)
            Assert.True(m.Start(strErr))
            Assert.Contains("unica ditta", strErr)
        Finally
            Sql("UPDATE tabanaz SET codditt = 'DITTA1'", DBTIPO.DBAZI)
            Sql("UPDATE tabinsg SET tb_opz_1 = 'E'", DBTIPO.DBAZI)
        End Try
    End Sub

    <Fact>
    Public Sub MenuPersonalizzatoDellOperatore()
        Dim dtt As New DataTable
        For Each strC As String In {"progr", "livello", "liv1", "liv2", "liv3"}
            dtt.Columns.Add(strC)
        Next
        Sql("INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnparam) VALUES (3, 2, 4, 1, 'Nuovo', 'BNHANUOV', 'FRMHANUOV')")
        ' a program of another code (not BN/BS) that the options name as the new program
        m.SaveSettingBus("OPZIONI", ".", ".", "CHILD_BNHANUOV", "XXHAVECC", " ", "NNN", "NNN", "NNN")
        dtt.Rows.Add("XXHAVECC", "9", "9", "9", "9")
        dtt.Rows.Add("BNHANUOV", "9", "9", "9", "9")
        dtt.Rows.Add("BSHAALTRO", "1", "2", "3", "4")
        Assert.True(m.SetMnuOperatCustom("tsmnu", dtt))
        Dim dttOut As DataTable = Nothing
        Assert.True(m.GetMnuOperatCustom("tsmnu", dttOut))
        Dim strMnu As String = ""
        For Each r As DataRow In dttOut.Rows
            strMnu &= String.Join(" ", r.ItemArray) & "|"
        Next
        ' levels from the menu, else the row's own
        Assert.Equal("BNHANUOV.FRMHANUOV 3 2 4 1|BNHANUOV 3 2 4 1|BSHAALTRO 1 2 3 4|", strMnu)
    End Sub

    <Fact>
    Public Sub VersioneArchivi()
        Dim strAz As String = "", strPrc As String = "", strAzmod As String = "", strPrcmod As String = ""
        Dim lstEventi As New List(Of String)
        Dim h As NTSEventHandler = Sub(sender As Object, ByRef e As NTSEventArgs) lstEventi.Add(e.Message)
        Sql("UPDATE release SET rel_minor = 5, rel_pers = 'P1'", DBTIPO.DBAZI)
        AddHandler m.RemoteEvent, h
        Try
            Assert.True(m.GetVerArchivi(strAz, strPrc, strAzmod, strPrcmod))
            Assert.Equal("21.05 P1 21.26 ", strAz & " " & strAzmod & " " & strPrc & " " & strPrcmod)
            ' no release row: the message goes to the client
            Sql("DELETE FROM release", DBTIPO.DBAZI)
            Assert.False(m.GetVerArchivi(strAz, strPrc, strAzmod, strPrcmod))
            Assert.Equal({"Versione degli archivi non trovata nella tabella release"}, lstEventi)
        Finally
            RemoveHandler m.RemoteEvent, h
            Sql("DELETE FROM release", DBTIPO.DBAZI)
            Sql("INSERT INTO release (rel_sw, rel_maior, rel_minor) VALUES ('Business', 21, 26)", DBTIPO.DBAZI)
        End Try
    End Sub

    <Fact>
    Public Sub DatiDalCodiceFiscale()
        Dim strCodcomu As String = "", strComune As String = "", strProv As String = "", strStato As String = "", strSesso As String = "", strDtNasc As String = ""
        Dim Dati = Function(strCf As String) m.GetDatiFromCodFiscEx(strCf, strCodcomu, strComune, strProv, strStato, strSesso, strDtNasc) & " " &
                                               String.Join(" ", strSesso, strDtNasc, strCodcomu, strComune, strProv, strStato)
        Sql("INSERT INTO comuni VALUES (15146, 'Milano', 'MI', 'F205')", DBTIPO.DBAZI)
        Sql("INSERT INTO tabstat (tb_codstat, tb_desstat, tb_codpercf) VALUES (215, 'Svizzera', 'Z133')", DBTIPO.DBAZI)
        Assert.Equal("True M 05/08/80 15146 Milano MI ", Dati("RSSMRA80M05F205X"))
        ' women have 40 added to the day; a foreign state gives the state only
        Assert.Equal("True F 05/12/80    215", Dati("RSSMRA80T45Z133X"))
        ' wrong length, month letter or place
        Assert.Equal("False      ", Dati("RSSMRA80M05F205"))
        Assert.Equal("False      ", Dati("RSSMRA80Z05F205X"))
        Assert.Equal("False M 05/08/80    ", Dati("RSSMRA80M05A000X"))
    End Sub

    <Fact>
    Public Sub ContoConMastro()
        Sql("INSERT INTO anagra (an_conto, an_tipo, an_descr1, an_codmast) VALUES (11010003, 'C', 'Primo', 1101)", DBTIPO.DBAZI)
        Try
            ' a short customer code gets the control account of the customers, padded
            Assert.Equal(11010025, m.AggiungiMastroCF("DITTA1", "C", 25))
            ' too long for the account, or no supplier account yet: unchanged
            Assert.Equal(12345, m.AggiungiMastroCF("DITTA1", "C", 12345))
            Assert.Equal(25, m.AggiungiMastroCF("DITTA1", "F", 25))
        Finally
            Sql("DELETE FROM anagra WHERE an_conto = 11010003", DBTIPO.DBAZI)
        End Try
    End Sub

    <Fact>
    Public Sub RicercaDocumentiDaTesto()
        Dim dtt As DataTable = Nothing
        Dim Trovati = Function(strTesto As String) As String
                          Assert.True(m.SocialRicercaDocumenti(strTesto, dtt))
                          Return String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) r("tm_tipork").ToString & r("tm_numdoc").ToString))
                      End Function
        For Each strSQL As String In {"INSERT INTO anagra (an_conto, an_descr1) VALUES (7001, 'Rossi Srl')",
                                      "INSERT INTO anagra (an_conto, an_descr1) VALUES (7002, 'Bianchi Spa')",
                                      "INSERT INTO testmag (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_datdoc, tm_conto) VALUES ('DITTA1', 'B', 2024, ' ', 1, '2024-03-05', 7001)",
                                      "INSERT INTO testmag (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_datdoc, tm_conto) VALUES ('DITTA1', 'B', 2024, ' ', 2, '2024-03-06', 7002)",
                                      "INSERT INTO testmag (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_datdoc, tm_conto) VALUES ('DITTA1', 'M', 2024, ' ', 3, '2024-03-05', 7001)",
                                      "INSERT INTO testmag (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_datdoc, tm_conto) VALUES ('DITTA1', 'A', 2024, ' ', 4, '2024-03-05', 7001)"}
            Sql(strSQL, DBTIPO.DBAZI)
        Next
        Try
            ' words naming document types, then the customer, then a date
            Assert.Equal("B2 B1", Trovati("ddt emessi"))
            Assert.Equal("B1 M3", Trovati("ddt rossi"))
            Assert.Equal("B1", Trovati("ddt emessi rossi 2024-03-05"))
            Assert.Equal("A4 B1 M3", Trovati("rossi"))
        Finally
            Sql("DELETE FROM testmag", DBTIPO.DBAZI)
            Sql("DELETE FROM anagra WHERE an_conto IN (7001, 7002)", DBTIPO.DBAZI)
        End Try
    End Sub

    <Fact>
    Public Sub NuovoDatabaseAzienda()
        Assert.True(m.AddNewDitt("srv1", "sa", "pw", "AZNUOVA", "Nuova"))
        Assert.Equal("Server=srv1;Database=AZNUOVA;UID=sa;PWD=pw;", f.Cld.OpenRecordset("SELECT az_adoconnect FROM aziende WHERE AzCodaz = 'AZNUOVA'", DBTIPO.DBPRC).Rows(0)(0))
        ' the operator may log on to it
        Assert.Equal("True admin admin AZNUOVA", Accesso("admin", "admin", "AZNUOVA"))
        ' and it is in the list of the companies the operator may open
        Dim dsAziende As DataSet = Nothing
        Assert.True(m.LeggiAziendeOperatore(dsAziende, "admin", "admin"))
        Assert.Single(dsAziende.Tables("AZIENDE").Select("AzCodaz = 'AZNUOVA'"))
    End Sub

    <Fact>
    Public Sub ProgrammaVb6DalMenu()
        Dim lstEventi As New List(Of String)
        Dim h As NTSEventHandler = Sub(sender As Object, ByRef e As NTSEventArgs) lstEventi.Add(e.TipoEvento)
        IO.File.WriteAllText(IO.Path.Combine(f.App.NetDir, "BNHAVB6.DLL"), "")
        AddHandler m.RemoteEvent, h
        Try
            ' the .NET program exists: the menu starts the VB6 one through the client
            Assert.True(m.RunChildDaVB6("BSHAVB6", "FRMHAVB6", "Prova", "DITTA1", "p1", True))
            Assert.Equal("BSHAVB6|FRMHAVB6|Prova|DITTA1|p1|-1", m.strVb6Param)
            Assert.Equal({"RUNCHILDVB6"}, lstEventi)
            ' unless its menu entry keeps the VB6 program, or there is no .NET program
            Sql("INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnparam, mnmantieni) VALUES (2, 9, 1, 0, 'Vb6', 'BSHAVB6', 'FRMHAVB6', 'S')")
            Assert.False(m.RunChildDaVB6("BSHAVB6", "FRMHAVB6", "Prova", "DITTA1", "p1", True))
            Assert.False(m.RunChildDaVB6("BSHANO", "FRMHANO", "Prova", "DITTA1", "p1", True))
            Assert.Single(lstEventi)
        Finally
            RemoveHandler m.RemoteEvent, h
            m.strVb6Param = ""
        End Try
    End Sub

    <Fact>
    Public Sub AccessoCrmAiLead()
        Dim bMod As Boolean
        For Each strSQL As String In {"INSERT INTO accdito (opdi_opnome, opdi_abilit, opdi_crmvis, opdi_crmmod) VALUES ('tscrm', 'S', 'S', 'S')",
                                      "INSERT INTO acccrm (opcr_opnome, opcr_alopnome, opcr_crmvis, opcr_crmmod) VALUES ('tscrm', 'tsvend', 'S', 'S')",
                                      "INSERT INTO acccrm (opcr_opnome, opcr_alopnome, opcr_crmvis, opcr_crmmod) VALUES ('tscrm', 'tsvend2', 'S', 'S')",
                                      "INSERT INTO acclead (opcr_opnome, opcr_codlead, opcr_crmvis, opcr_crmmod) VALUES ('tsvend', 10, 'S', 'S')",
                                      "INSERT INTO acclead (opcr_opnome, opcr_codlead, opcr_crmvis, opcr_crmmod) VALUES ('tsvend', 11, 'S', 'N')",
                                      "INSERT INTO acclead (opcr_opnome, opcr_codlead, opcr_crmvis, opcr_crmmod) VALUES ('tsvend', 13, 'S', 'N')",
                                      "INSERT INTO acclead (opcr_opnome, opcr_codlead, opcr_crmvis, opcr_crmmod) VALUES ('tsvend2', 13, 'S', 'S')"}
            Sql(strSQL, DBTIPO.DBAZI)
        Next
        Dim Lead = Function(lLead As Integer) m.CercaAccessiCrmDaLeadOp("DITTA1", "tscrm", lLead, bMod) & " " & bMod
        Assert.Equal("True True", Lead(10))
        Assert.Equal("True False", Lead(11))
        Assert.Equal("False False", Lead(12))
        ' a lead of two operators: the right to modify of either is enough
        Assert.Equal("True True", Lead(13))
        ' no lead yet; no access to the company
        Assert.Equal("True True", m.CercaAccessiCrmDaLeadOp("DITTA1", "tscrm", 0, bMod) & " " & bMod)
        Sql("UPDATE accdito SET opdi_abilit = 'N'", DBTIPO.DBAZI)
        Assert.Equal("False False", Lead(10))
    End Sub
    ''' <summary>
    ''' The lead of an account and destination in a company with the CRM (module 36 of the company, bought as extended module 32),
    ''' whose operator is a CRM user unless OpIscrmus is 'N'; none without the CRM.
    ''' </summary>
    <Fact>
    Public Sub LeadDelContoConIlCrm()
        ' CLE__ACTK takes only its first InitActKey: the purchased modules are set and put back as they were
        Dim fiModuliExt As Reflection.FieldInfo = GetType(CLE__ACTK).GetField("xModuliExtAcquistati", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim nModuliExt As Integer = f.App.ActKey.ModuliExtAcquistati
        For Each strSQL As String In {"INSERT INTO leads (le_codlead, le_descr1, le_conto, le_coddest) VALUES (8, 'Rossi', 5, 0), (9, 'Rossi filiale', 5, 2)",
                                      "INSERT INTO anagra (an_conto, an_tipo, an_descr1) VALUES (5, 'C', 'Rossi')"}
            Sql(strSQL, DBTIPO.DBAZI)
        Next
        Try
            Assert.Equal(0, m.CercaLeadDaConto("DITTA1", 5, 2))
            fiModuliExt.SetValue(f.App.ActKey, nModuliExt Or 32)
            Sql("UPDATE anazmod SET am_abilit = 'S' WHERE am_modulo = 36", DBTIPO.DBAZI)
            Assert.Equal(9, m.CercaLeadDaConto("DITTA1", 5, 2))
            Assert.True(m.IsCrmUser("DITTA1"))
            Sql("UPDATE operat SET OpIscrmus = 'N' WHERE OpNome = 'admin'")
            Assert.False(m.IsCrmUser("DITTA1"))
            ' the supplementary module 8 of the other form; an account of another kind
            Assert.Equal(8, f.Cld.CercaLeadDaConto("DITTA1", "C", 5, 0, 0, 0, 8))
            Assert.Equal(0, f.Cld.CercaLeadDaConto("DITTA1", "F", 5, 0, 0, 32))
        Finally
            fiModuliExt.SetValue(f.App.ActKey, nModuliExt)
            Sql("UPDATE anazmod SET am_abilit = 'N' WHERE am_modulo = 36", DBTIPO.DBAZI)
            Sql("UPDATE operat SET OpIscrmus = 'S'")
            Sql("DELETE FROM leads WHERE le_codlead IN (8, 9)", DBTIPO.DBAZI)
            Sql("DELETE FROM anagra WHERE an_conto = 5", DBTIPO.DBAZI)
        End Try
    End Sub

    ''' <summary>The agenda of a user: the activities planned in the days asked that the user made, has in charge or works, in the states asked.</summary>
    <Fact>
    Public Sub AgendaDellUtente()
        For Each strSQL As String In {"INSERT INTO tabtaco (tb_codtaco, tb_destaco, tb_color) VALUES (1, 'Visita', 255)",
                                      "INSERT INTO cract (ca_codcrac, ca_codtaco, ca_oggetto, ca_opnome, ca_opnomeinc, ca_status, ca_dataprev, ca_oraprev) VALUES " &
                                      "(1, 1, 'Mia', 'admin', 'admin', 'D', '2024-05-02', 10), (2, 1, 'In carico', 'mario', 'admin', 'E', '2024-05-03', 9), " &
                                      "(3, 1, 'Lavorata', 'mario', 'mario', 'A', '2024-05-04', 9), (4, 1, 'Di altri', 'mario', 'mario', 'D', '2024-05-02', 8), " &
                                      "(5, 1, 'Dopo', 'admin', 'admin', 'D', '2024-06-01', 8)",
                                      "INSERT INTO cractopp (cap_codcrac, cap_opcrmincpr) VALUES (3, 'admin'), (4, 'luca')"}
            Sql(strSQL, DBTIPO.DBAZI)
        Next
        Try
            Dim dtt As DataTable = Nothing
            Dim Agenda = Function(bAnnullate As Boolean) As String
                             Assert.True(m.SocialGetDataAgenda("DITTA1", New Date(2024, 5, 1).ToShortDateString, New Date(2024, 5, 31).ToShortDateString, "admin", True, True, bAnnullate, dtt))
                             Return String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) r("ca_oggetto").ToString & ":" & r("tb_color").ToString))
                         End Function
            Assert.Equal("Mia:255 In carico:255", Agenda(False))
            Assert.Equal("Mia:255 In carico:255 Lavorata:255", Agenda(True))
        Finally
            Sql("DELETE FROM tabtaco", DBTIPO.DBAZI)
            Sql("DELETE FROM cract", DBTIPO.DBAZI)
            Sql("DELETE FROM cractopp", DBTIPO.DBAZI)
        End Try
    End Sub
End Class

''' <summary>The company zoom CLE__MENU.CambioDitta opens (BN__HLDI.DLL, a program not in the repository): it chooses DITTA2.</summary>
Public Class FRM__HLDI
    Public Top As Integer, dtStartMenu As Date

    Public Sub Init(ByVal Menu As CLE__MENU, ByVal strNomeZoom As String, ByVal Param As CLE__CLDP, ByVal strDitta As String)
        Param.Ditta = "DITTA2"
    End Sub

    Public Sub ShowDialog()
    End Sub

    Public Sub Dispose()
    End Sub
End Class
