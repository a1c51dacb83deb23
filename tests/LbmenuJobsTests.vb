' The jobs of CLELBMENU (part 008, BELBMENU.DLL) and CLDLBMENU (part 004) on the databases create.sh makes, and the
' framework's tables (uiconf, eszoom) through SBS_MENU.ProcessMessage; the tests make rows, never tables or columns.
Imports System.IO
Imports SytaVan.CLE__APP

<Collection("Db")>
Public Class LbmenuJobsTests
    Private ReadOnly f As DbFixture
    Private ReadOnly o As Object
    Private ReadOnly cld As CLDLBMENU
    ' The errors CLELBMENU reports through RemoteEvent
    Private ReadOnly lstErr As New List(Of String)

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        ' CLE__MENU.4: NTSIstanziaDll(ServerDir, NetDir, "BE__MENU", "BELBMENU", …) then Init(oApp, oScript, Nothing, "", False, "", 0)
        Dim strDll As String = Path.Combine(f.App.NetDir, "BELBMENU.DLL")
        If Not File.Exists(strDll) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BELBMENU.dll"), strDll)
        Dim strErr As String = ""
        If Not CLN__STD.NTSIstanziaDll(f.App.ServerDir, f.App.NetDir, "BE__MENU", "BELBMENU", o, strErr, False, "", "") Then Throw New Exception(strErr)
        o.Init(f.App, Nothing, Nothing, "", False, "", 0)
        AddHandler CType(o, CLE__BASN).RemoteEvent, Sub(sender As Object, ByRef e As NTSEventArgs) lstErr.Add(e.Message)
        cld = o.oCldComm
    End Sub

    Private Sub Sql(ByVal ParamArray arSql() As String)
        For Each strSql As String In arSql
            f.Cld.Execute(strSql, If(strSql.Contains(" regprop") Or strSql.Contains(" operat") Or strSql.Contains(" gdprconf"), DBTIPO.DBPRC, DBTIPO.DBAZI))
        Next
    End Sub

    Private Function Leggi(ByVal strSql As String, Optional ByVal tipoDb As DBTIPO = DBTIPO.DBAZI) As DataTable
        Return f.Cld.OpenRecordset(strSql, tipoDb)
    End Function

    ''' <summary>The login's step: an organization row with its mail account becomes a contact, the account moves to emailconf, the fictitious lead and the GDPR settings are made.</summary>
    <Fact>
    Public Sub ConfigurazioneTabelleEssenziali()
        Sql("DELETE FROM organig", "DELETE FROM contatti", "DELETE FROM emailconf", "DELETE FROM leads", "DELETE FROM gdprconf")
        Sql("INSERT INTO organig (og_progr, og_descont, og_descont2, og_email, og_coperat, og_telefpers, og_nomeserv, og_portaserv, og_useimap) " &
            "VALUES (1, 'Rossi', 'Mario', 'mario@example.com', 'admin', '0123', 'imap.example.com', 993, 'S')")
        Try
            o.ConfigurazioneTabelleEssenziali()
            Assert.Empty(lstErr)
            Dim dtrCo As DataRow = Leggi("SELECT * FROM contatti").Rows(0)
            Assert.Equal("Rossi Mario 0123", dtrCo("co_descont").ToString & " " & dtrCo("co_descont2").ToString & " " & dtrCo("co_telefpers").ToString)
            Dim dtrOg As DataRow = Leggi("SELECT * FROM organig").Rows(0)
            Assert.Equal(dtrCo("co_progr"), dtrOg("og_contatto"))
            ' the account is on emailconf now, no longer on the organization
            Assert.Equal("imap.example.com 993 S", String.Join(" ", Leggi("SELECT em_nomeserv, em_portaserv, em_useimap FROM emailconf WHERE em_user = 'admin'").Rows(0).ItemArray))
            Assert.Equal(DBNull.Value, dtrOg("og_nomeserv"))
            Assert.Equal("Lead Fittizio S", String.Join(" ", Leggi("SELECT le_descr1, le_privacy FROM leads WHERE codditt = 'DITTA1' AND le_codlead = -1").Rows(0).ItemArray))
            Assert.Equal("N 180", String.Join(" ", Leggi("SELECT gd_attivagdpr, gd_ggscadpwd FROM gdprconf WHERE gd_id = 1", DBTIPO.DBPRC).Rows(0).ItemArray))
        Finally
            Sql("DELETE FROM organig", "DELETE FROM contatti", "DELETE FROM emailconf", "DELETE FROM leads", "DELETE FROM gdprconf",
                "UPDATE operat SET OpDatulac = '1900-01-01 00:00:00'")
        End Try
    End Sub

    ''' <summary>Access rules: the rules of the operator and of every company, series '*' any, causal 0 any.</summary>
    <Fact>
    Public Sub RegoleDiAccesso()
        Dim bGest As Boolean = f.App.oGvar.bGestAccconf
        Sql("DELETE FROM accconf",
            "INSERT INTO accconf (codditt, ac_progr, ac_opnome, ac_tipork, ac_serie, ac_ins, ac_vis, ac_mod) VALUES ('DITTA1', 1, 'admin', 'B', 'A', 'S', 'S', 'N')",
            "INSERT INTO accconf (codditt, ac_progr, ac_opnome, ac_tipork, ac_mmcausale, ac_vis, ac_mod, ac_canc) VALUES ('*', 2, 'admin', '0', 5, 'S', 'S', 'S')",
            "INSERT INTO accconf (codditt, ac_progr, ac_opnome, ac_tipork, ac_ins) VALUES ('DITTA1', 3, 'altro', 'B', 'S')")
        Try
            f.App.oGvar.bGestAccconf = True
            Dim dtt As DataTable = Nothing
            Assert.True(o.AccconfGetBlocchi("DITTA1", "B", dtt))
            Assert.Equal(2, dtt.Rows.Count)
            Assert.True(o.AccconfCheck(dtt, "INS", "DITTA1", "B", "A", 0, 0, 0, 0))
            Assert.False(o.AccconfCheck(dtt, "INS", "DITTA1", "B", "B", 0, 0, 0, 0))
            ' changing and deleting only under causal 5
            Assert.True(o.AccconfCheck(dtt, "CANC", "DITTA1", "B", "B", 0, 0, 5, 0))
            Assert.False(o.AccconfCheck(dtt, "CANC", "DITTA1", "B", "B", 0, 0, 6, 0))
            Assert.Empty(lstErr)
        Finally
            f.App.oGvar.bGestAccconf = bGest
            Sql("DELETE FROM accconf")
        End Try
    End Sub

    ''' <summary>Offline shops: on the server the series of a shop that goes offline are refused; on a shop only its own.</summary>
    <Fact>
    Public Sub SerieDeiNegoziDisconnessi()
        Sql("INSERT INTO reoffline (codditt, ro_tipoinst) VALUES ('DITTA1', 'S')",
            "INSERT INTO tabstab (tb_codstab, tb_desstab, tb_seriedef) VALUES (2, 'Negozio', 'N')",
            "INSERT INTO reoffconf (rc_codstab, rc_tipo) VALUES (2, 'C')",
            "INSERT INTO tabrere (tb_codrere, tb_codstab) VALUES (7, 2)",
            "INSERT INTO tabrepc (tb_codrepc, tb_codrere) VALUES ('C1', 7)",
            "INSERT INTO repcrkconf (rc_codrepc, rc_serie) VALUES ('C1', 'K')")
        Try
            Assert.False(o.GPVDiscCheckSerieAbilitata("DITTA1", "n"))
            Assert.False(o.GPVDiscCheckSerieAbilitata("DITTA1", "K"))
            Assert.True(o.GPVDiscCheckSerieAbilitata("DITTA1", "A"))
            ' shop 2 goes offline: its own series (default or of its tills) only
            Assert.True(o.GPVDiscCheckSerieAbilitataSulNegozio("DITTA1", "K", 2))
            Assert.False(o.GPVDiscCheckSerieAbilitataSulNegozio("DITTA1", "A", 2))
            Assert.Empty(lstErr)
        Finally
            Sql("DELETE FROM reoffline", "DELETE FROM tabstab", "DELETE FROM reoffconf", "DELETE FROM tabrere", "DELETE FROM tabrepc", "DELETE FROM repcrkconf")
        End Try
    End Sub

    ''' <summary>Lots: the lot made from its code, and those to unload: not expired, loaded by the document's date, less what other rows took.</summary>
    <Fact>
    Public Sub LottiDaScaricare()
        Sql("INSERT INTO artico (ar_codart, ar_descr, ar_geslotti) VALUES ('LOTART', 'Con lotti', 'S')",
            "INSERT INTO lotcpro (lp_codart, lp_magaz, lp_lotto, lp_esist, lp_prenot) VALUES ('LOTART', 1, 11, 10, 0), ('LOTART', 1, 12, 8, 0), ('LOTART', 1, 13, 20, 0)",
            "INSERT INTO analotti (alo_codart, alo_lotto, alo_lottox, alo_dtscad, alo_dtcarbus) VALUES ('LOTART', 11, '11', '2024-12-31', '2024-01-10'), " &
            "('LOTART', 12, '12', '2024-02-28', '2024-01-10'), ('LOTART', 13, '13', '2025-12-31', '2024-06-01')")
        Try
            Dim lId As Integer, strErr As String = ""
            Assert.True(cld.CreaAnalottiDaLottox("DITTA1", "LOTART", New Date(2024, 3, 15).ToShortDateString, "14", "IT", lId, strErr))
            Assert.Equal("14 IT", String.Join(" ", Leggi("SELECT alo_lotto, alo_nazprov FROM analotti WHERE alo_lottox = '14'").Rows(0).ItemArray))
            Dim dttRighe As New DataTable
            dttRighe.Columns.Add("ec_codart") : dttRighe.Columns.Add("ec_fase", GetType(Integer))
            dttRighe.Columns.Add("ec_lotto", GetType(Integer)) : dttRighe.Columns.Add("ec_quant", GetType(Decimal))
            dttRighe.Rows.Add("LOTART", 0, 11, 4D)
            Dim dtt As DataTable = Nothing
            ' lot 12 expired, lot 13 loaded after the document; of lot 11 are left 6, fewer than 7
            Assert.True(o.ScaricaLottox_CercaLotti("DITTA1", "LOTART", 0, 0, "", New Date(2024, 3, 15).ToShortDateString, 1, 7D, "B", 0, 0, dttRighe, dtt, 0))
            Assert.Equal("11:6", String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) r("alo_lotto").ToString & ":" & CLN__STD.NTSCDec(r("lp_esist")).ToString("0"))))
            Assert.True(o.ScaricaLottox_CercaLotti("DITTA1", "LOTART", 0, 0, "U", New Date(2024, 3, 15).ToShortDateString, 1, 7D, "B", 0, 0, dttRighe, dtt, 0))
            Assert.Equal(0, dtt.Rows.Count)
            Assert.Single(lstErr) ' the warning that no lot was given
        Finally
            Sql("DELETE FROM artico WHERE ar_codart = 'LOTART'", "DELETE FROM lotcpro", "DELETE FROM analotti")
        End Try
    End Sub

    ''' <summary>A GS1-128 code read by the scanner (keys separated by §): the article of the GTIN's barcode, its unit, the lot.</summary>
    <Fact>
    Public Sub LetturaBarcodeGS1()
        Sql("INSERT INTO artico (ar_codart, ar_descr, ar_unmis, ar_confez2, ar_qtacon2) VALUES ('GSART', 'Scatole', 'PZ', 'CF', 6)",
            "INSERT INTO barcode (bc_code, bc_codart, bc_unmis, bc_quant) VALUES ('08012345678901', 'GSART', 'CF', 1)")
        Try
            Dim strLetto As String = "0108012345678901" & "10LOT1"
            Dim dtt As DataTable = Nothing
            Assert.True(o.TrascodificaBarcodeEan128("DITTA1", "BSVEBOLL", strLetto, String.Join("§", strLetto.Select(Function(c) c.ToString)), dtt))
            Dim Dato = Function(strTipo As String) dtt.Select("tipo = '" & strTipo & "'")(0)("valore").ToString
            Assert.Equal("GSART CF LOT1", Dato("Articolo") & " " & Dato("UnitaMisura") & " " & Dato("Lotto"))
            ' a GTIN with no barcode
            Assert.False(o.TrascodificaBarcodeEan128("DITTA1", "BSVEBOLL", "0112345678901231", "0112345678901231", dtt))
            Assert.Empty(lstErr)
        Finally
            Sql("DELETE FROM artico WHERE ar_codart = 'GSART'", "DELETE FROM barcode")
        End Try
    End Sub

    ''' <summary>Quantities in the article's units: pack, second unit, formula of the measures (VBCodeProvider).</summary>
    <Fact>
    Public Sub ConversioneUnitaDiMisura()
        Sql("INSERT INTO artico (ar_codart, ar_descr, ar_unmis, ar_confez2, ar_qtacon2, ar_unmis2, ar_conver, ar_um4, ar_formula) " &
            "VALUES ('UMART', 'Lastre', 'PZ', 'CF', 12, 'KG', 0.5, 'MQ', 'a * b')")
        Try
            Dim Conv = Function(strUm As String, dQta As Decimal, dMis1 As Decimal, dMis2 As Decimal) As String
                           Dim dOut As Decimal, bMisure As Boolean, strErr As String = ""
                           Dim bOk As Boolean = o.ConvQuantUMP("DITTA1", "umart", strUm, dQta, dMis1, dMis2, 0D, dOut, bMisure, strErr)
                           Return bOk & " " & dOut.ToString("0.##") & " " & bMisure & strErr
                       End Function
            Assert.Equal("True 24 False", Conv("CF", 2D, 0D, 0D))
            Assert.Equal("True 6 False", Conv("KG", 3D, 0D, 0D))
            Assert.Equal("True 7.5 True", Conv("mq", 1D, 2.5D, 3D).Replace(",", "."))
            Assert.StartsWith("False 0 False", Conv("LT", 1D, 0D, 0D))
        Finally
            Sql("DELETE FROM artico WHERE ar_codart = 'UMART'")
        End Try
    End Sub

    ''' <summary>Discounts written from a date close the earlier ones; the conditions of a date read the one in force.</summary>
    <Fact>
    Public Sub ScontiPerData()
        Sql("DELETE FROM sconti")
        Try
            Assert.True(cld.ScriviSconto("DITTA1", "SCART", 0, 5, 0, 0, 0, 0D, 9999D, New Date(2024, 1, 1), Date.MinValue, "PZ", 10D, 0D, 0D, 0D, 0D, 0D, False, 0))
            Assert.True(cld.ScriviSconto("DITTA1", "SCART", 0, 5, 0, 0, 0, 0D, 9999D, New Date(2024, 7, 1), Date.MinValue, "PZ", 15D, 5D, 0D, 0D, 0D, 0D, False, 0))
            Dim oCond As New NTSCondCommerciali
            With oCond.Input
                .strDitta = "DITTA1" : .strCodart = "SCART" : .lConto = 5 : .dQuant = 1D : .dtDatdoc = New Date(2024, 6, 15)
            End With
            Dim Sconto = Function() String.Join(" ", cld.CercaCondCommerciali_RitornaListaSconti(oCond).Rows.Cast(Of DataRow).Select(Function(r) CLN__STD.NTSCDec(r("so_scont1")).ToString("0")))
            Assert.Equal("10", Sconto())
            oCond.Input.dtDatdoc = New Date(2024, 8, 1)
            Assert.Equal("15", Sconto())
            Assert.Equal(New Date(2024, 6, 30), CDate(Leggi("SELECT so_datscad FROM sconti WHERE so_scont1 = 10").Rows(0)(0)).Date)
            ' the account's change time is updated
            Sql("INSERT INTO anagra (an_conto, an_descr1) VALUES (5, 'Cliente')")
            Assert.True(cld.ScriviSconto("DITTA1", "SCART", 0, 5, 0, 0, 0, 0D, 9999D, New Date(2024, 7, 1), Date.MinValue, "PZ", 20D, 0D, 0D, 0D, 0D, 0D, True, 0))
            Assert.Equal(20D, CLN__STD.NTSCDec(Leggi("SELECT so_scont1 FROM sconti WHERE so_datagg >= '2024-07-01'").Rows(0)(0)))
            Assert.NotEqual(DBNull.Value, Leggi("SELECT an_ultagg FROM anagra WHERE an_conto = 5").Rows(0)(0))
        Finally
            Sql("DELETE FROM sconti", "DELETE FROM anagra WHERE an_conto = 5")
        End Try
    End Sub

    ''' <summary>The promotions of a card type, read from tabrepr, give points on the articles of their selection list.</summary>
    <Fact>
    Public Sub PuntiDellePromozioniDellaTessera()
        Sql("INSERT INTO tabrepr (tb_codrepr, tb_desrepr, tb_tipopr, tb_fltutti, tb_codlsar, tb_valric) VALUES (21, 'Punti', 'V', 'N', 4, 10)",
            "INSERT INTO tabrepr (tb_codrepr, tb_desrepr, tb_tipopr, tb_qtaric) VALUES (22, 'Altra tessera', 'Q', 1)",
            "INSERT INTO relinkpt (rel_codrepr, rel_codrett, rel_prior) VALUES (21, 3, 1), (22, 9, 1)",
            "INSERT INTO listsar (lsa_codlsar, lsa_riga, lsa_codart) VALUES (4, 1, 'PRA'), (4, 2, 'PRB')")
        Try
            Dim p As New NTSPromozioni
            Assert.True(cld.CaricaPromoDaTipoTessera("DITTA1", 3, 0, 0, False, Date.Today, 0D, p.dttPromo))
            Assert.Equal(New Object() {21}, p.dttPromo.Rows.Cast(Of DataRow).Select(Function(r) CObj(CLN__STD.NTSCInt(r("tb_codrepr")))).ToArray)
            p.Parametri.strDitta = "DITTA1"
            p.dttEt = New DataTable
            p.dttEt.Columns.Add("et_tipork") : p.dttEt.Columns.Add("xx_totpunti", GetType(Integer))
            p.dttEt.Rows.Add("O", 0)
            p.dttEc = New DataTable
            For Each strCol As String In {"ec_riga", "ec_codart", "ec_stasino", "ec_valore", "ec_quant", "ec_codrepr1", "ec_codrepr2", "ec_codrepr3", "ec_codrepr4", "ec_codrepr5", "ec_codrepr6"}
                p.dttEc.Columns.Add(strCol, If(strCol.StartsWith("ec_codrepr") OrElse strCol = "ec_riga", GetType(Integer), GetType(String)))
            Next
            p.dttEc.Rows.Add(1, "PRA", "S", "25", "1", 0, 0, 0, 0, 0, 0)
            p.dttEc.Rows.Add(2, "PRB", "S", "18", "1", 0, 0, 0, 0, 0, 0)
            p.dttEc.Rows.Add(3, "PRC", "S", "50", "1", 0, 0, 0, 0, 0, 0)
            Assert.True(o.CalcolaPromozioni(p))
            ' floor((25 + 18) / 10): PRC is not in list 4
            Assert.Equal(4, p.dttEt.Rows(0)("xx_totpunti"))
            Assert.Empty(lstErr)
        Finally
            Sql("DELETE FROM tabrepr", "DELETE FROM relinkpt", "DELETE FROM listsar")
        End Try
    End Sub

    ''' <summary>The tax code with the town found by name (without case); a good code after a refused one comes back without the old error.</summary>
    <Fact>
    Public Sub CodiceFiscaleDalComune()
        Sql("INSERT INTO comuni (co_codcomu, co_denom, co_prov, co_codcom4) VALUES ('58091', 'Roma', 'RM', 'H501')")
        Try
            Dim strErr As String = ""
            Assert.Equal("", o.CalcolaCodFiscEx("Rossi", "Mario", "X", "01/01/1980", "", "Roma", strErr, "", ""))
            Assert.Contains("Sesso", strErr)
            Assert.Equal("RSSMRA80A01H501U", o.CalcolaCodFiscEx("Rossi", "Mario", "M", "01/01/1980", "", "ROMA", strErr, "RM", ""))
            Assert.Equal("", strErr)
            Assert.Equal("RSSMRA80A01H501U", o.CalcolaCodFiscEx("Rossi", "Mario", "M", "01/01/1980", "58091", "", strErr, "", ""))
            Assert.Equal("", o.CalcolaCodFiscEx("Rossi", "Mario", "M", "01/01/1980", "", "Milano", strErr, "RM", ""))
            Assert.Contains("Comuni", strErr)
        Finally
            Sql("DELETE FROM comuni WHERE co_codcomu = '58091'")
        End Try
    End Sub

    ''' <summary>
    ''' A document's PDF attached to it, numbered by TABNUMA 'OO', then the link moved to another file. (CLELBMENU.ScriviAllole
    ''' and CancellaAllolePDF go through SQL with LEFT and RIGHT, which ParseSql does not translate yet: issue 21.)
    ''' </summary>
    <Fact>
    Public Sub AllegatiDelDocumento()
        Sql("DELETE FROM allole")
        Try
            Assert.True(cld.SalvaAllole("DITTA1", "M", 7001, "", "B", 2024, "A", 15, 0, 0, 0, "", "", "\pdf\", "DDT15.PDF", "F", 0, 0, 0, 0, 0))
            Assert.True(cld.SalvaAllole("DITTA1", "M", 7001, "", "B", 2024, "A", 16, 0, 0, 0, "", "", "\pdf\", "DDT16.PDF", "F", 0, 0, 0, 0, 0))
            Dim dtt As DataTable = Leggi("SELECT ao_progress, ao_numdoc, ao_redattore FROM allole ORDER BY ao_progress")
            Assert.Equal("16 BUSINESS-admin", dtt.Rows(1)(1).ToString & " " & dtt.Rows(1)(2).ToString)
            Dim lProgr As Integer = CLN__STD.NTSCInt(dtt.Rows(0)(0))
            Assert.Equal(lProgr + 1, CLN__STD.NTSCInt(dtt.Rows(1)(0)))
            Assert.True(cld.SovrascriviAllole("DITTA1", True, "M", 7001, "", "B", 2024, "A", 15, 0, 0, 0, "", "", "\pdf2\", "DDT15_SAVE.PDF", "F", 0, 0, 0, 0, 0, lProgr))
            Assert.Equal("\pdf2\ DDT15_SAVE.PDF", String.Join(" ", Leggi("SELECT ao_cartella, ao_nomedoc FROM allole WHERE ao_progress = " & lProgr).Rows(0).ItemArray))
        Finally
            Sql("DELETE FROM allole")
        End Try
    End Sub

    ''' <summary>Data warehouse: the parameter rows of a query, the scenarios, the descriptions of the combo values of the extensions.</summary>
    <Fact>
    Public Sub AiutiDelDataWarehouse()
        Sql("INSERT INTO tabdime (tb_coddimd, tb_desdimd, tb_scenario, tb_alias) VALUES (101, 'Prodotto', 1, 'Prodotto'), (1, 'Cliente', 1, 'Cliente_forn'), (900, 'Altro', 3, 'X')",
            "INSERT INTO tabaext (tb_tipork, tb_helpcom2_A, tb_helpcom2_B) VALUES ('C', 'Grande', 'Piccolo')")
        Try
            Dim dttPar As New DataTable
            dttPar.Columns.Add("nome") : dttPar.Columns.Add("valore")
            cld.ScrividttPar(dttPar, "strDitta", "DITTA1")
            cld.AccodadttPar(dttPar, "strSQL", "SELECT ")
            cld.AccodadttPar(dttPar, "strSQL", "1")
            Assert.Equal("SELECT 1", cld.LeggidttPar(dttPar, "strSQL"))
            Assert.Equal("", cld.LeggidttPar(dttPar, "nessuno"))
            Assert.True(cld.ComponiCaseAnaext(dttPar, "anaext.ax_combo2", "Taglia"))
            Assert.Equal("CASE WHEN anaext.ax_combo2 = 'A' THEN 'Grande' WHEN anaext.ax_combo2 = 'B' THEN 'Piccolo' WHEN anaext.ax_combo2 = 'C' THEN '' " &
                         "WHEN anaext.ax_combo2 = 'D' THEN '' WHEN anaext.ax_combo2 = 'E' THEN '' END AS Taglia , ", cld.LeggidttPar(dttPar, "strTmpAnaext"))
            Dim ds As DataSet = Nothing
            Assert.True(cld.GetScenari(ds))
            Assert.Equal("1 3", String.Join(" ", ds.Tables("TABDIME").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
            Assert.True(cld.GetTabdime(1, ds))
            Assert.Equal("1 101", String.Join(" ", ds.Tables("TABDIME").Rows.Cast(Of DataRow).Select(Function(r) r("tb_coddimd").ToString)))
            Assert.True(cld.InsertTabscen("3", "Altro"))
            Assert.Equal("Altro S -60", String.Join(" ", Leggi("SELECT tb_desscen, tb_elabora, tb_da FROM tabscen WHERE tb_codscen = 3").Rows(0).ItemArray))
        Finally
            Sql("DELETE FROM tabdime", "DELETE FROM tabaext", "DELETE FROM tabscen")
        End Try
    End Sub

    ''' <summary>A program with a grid that applies the form rules (uiconf) when it starts: opened and closed without an error box; Autocomplete of a zoom (eszoom).</summary>
    <Fact>
    Public Sub GrigliaEAutocompletamento()
        Using ui As New SbsMenuTests(f)
            Assert.Contains("NAME:grRighe|", ui.Richiesta("UI:BNSBSTST.FRMLBGRID"))
            Sql("INSERT INTO tabumis (tb_codumis, tb_desumis) VALUES ('PZ', 'Pezzi'), ('PA', 'Paia'), ('KG', 'Chili')",
                "INSERT INTO eszoom (es_nome, es_escludi, es_cods) VALUES ('TABUMIS', 'S', '''PA''')")
            Try
                Dim strRisp As String = ui.Richiesta("FRMLBGRID.1.edUm.Autocomplete.p")
                Assert.Contains("edUm|ACOMP|", strRisp)
                Assert.Contains("Pezzi", strRisp)
                Assert.DoesNotContain("Paia", strRisp)
                Assert.Contains("§FRMLBGRID.1|FRMLBGRID|FORM|CLOSE|", ui.Richiesta("FRMLBGRID.1.cmdChiudi.Click."))
                Assert.Empty(ui.lstPush)
            Finally
                Sql("DELETE FROM tabumis WHERE tb_codumis IN ('PZ', 'PA', 'KG')", "DELETE FROM eszoom")
            End Try
        End Using
    End Sub
End Class

''' <summary>A child program with a grid and a zoom text box, that applies the form rules (GctlSetRoules) when it starts.</summary>
Public Class FRMLBGRID
    Inherits FRMSBSTST

    Public grRighe As New NTSGrid With {.Name = "grRighe", .Location = New Point(10, 100)}
    Public grvRighe As New NTSGridView With {.Name = "grvRighe"}
    Public edUm As New NTSTextBoxStr With {.Name = "edUm", .Location = New Point(200, 10)}

    Public Overloads Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        MyBase.Init(Menu, Param, Ditta)
        grRighe.MainView = grvRighe
        grRighe.ViewCollection.Add(grvRighe)
        edUm.NTSSetParamZoom("ZOOMTABUMIS")
        Controls.AddRange(New Control() {grRighe, edUm})
        GctlSetRoules()
        Return True
    End Function
End Class
