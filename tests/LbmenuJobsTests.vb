' The jobs of CLELBMENU (part 008, BELBMENU.DLL) and CLDLBMENU (part 004) on the databases create.sh makes, and the
' framework's tables (uiconf, eszoom, ttkeys), partly through SBS_MENU.ProcessMessage; the tests make rows, never tables or
' columns.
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
            f.Cld.Execute(strSql, If({" regprop", " operat", " gdprconf", " abi", " proced"}.Any(Function(t) strSql.Contains(t)), DBTIPO.DBPRC, DBTIPO.DBAZI))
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

    ''' <summary>
    ''' Lot ids made by the program (anaditac.ac_lotti2 'S'): numbered for the company by TABNUMA 'LX', found again
    ''' by article and lot code; a lot code is the company's only once.
    ''' </summary>
    <Fact>
    Public Sub IdDeiLottiDellaDitta()
        Sql("INSERT INTO anaditac (ac_lotti2) VALUES ('S')",
            "INSERT INTO artico (ar_codart, ar_descr, ar_geslotti) VALUES ('LXA', 'Primo', 'S'), ('LXB', 'Secondo', 'S')")
        Try
            Dim lId As Integer, strErr As String = "", strData As String = New Date(2024, 3, 15).ToShortDateString
            Assert.True(cld.CreaAnalottiDaLottox("DITTA1", "LXA", strData, "L-7", "IT", lId, strErr))
            Assert.True(cld.CreaAnalottiDaLottox("DITTA1", "LXB", strData, "L-8", "IT", lId, strErr))
            Assert.Equal("LXA:1:L-7 LXB:2:L-8", String.Join(" ", Leggi("SELECT alo_codart, alo_lotto, alo_lottox FROM analotti ORDER BY alo_lotto").Rows.Cast(Of DataRow).Select(
                Function(r) String.Join(":", r.ItemArray))))
            Assert.True(cld.LottoxGetID("DITTA1", "LXB", "L-8", lId))
            Assert.Equal(2, lId)
            Assert.False(cld.LottoxGetID("DITTA1", "LXA", "L-8", lId))
            Dim strCodart As String = ""
            Assert.True(cld.LottoxCheckLottoUnivoco("DITTA1", "LXA", "L-7", strCodart))
            Assert.False(cld.LottoxCheckLottoUnivoco("DITTA1", "LXA", "L-8", strCodart))
            Assert.Equal("LXB", strCodart)
        Finally
            Sql("DELETE FROM anaditac", "DELETE FROM artico WHERE ar_codart IN ('LXA', 'LXB')", "DELETE FROM analotti", "DELETE FROM tabnuma WHERE tb_numtipo = 'LX'")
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
            ' the article's own code after 241, last in the code, so no separator follows it
            Assert.True(o.TrascodificaBarcodeEan128("DITTA1", "BSVEBOLL", "241GSART", "2§4§1§G§S§A§R§T", dtt))
            Assert.Equal("GSART PZ", Dato("Articolo") & " " & Dato("UnitaMisura"))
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

    ''' <summary>Discounts written from a date close the earlier ones; the conditions of a date read the one in force; level E (the article's row for every account) only while TrattaScE is not "N".</summary>
    <Fact>
    Public Sub ScontiPerData()
        Sql("DELETE FROM sconti")
        Dim strTrattaScE As String = f.App.oGvar.strTrattaScE, strPriorSconti As String = f.App.oGvar.strPriorSconti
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
            ' levels A to F for account 6, which has no rows of its own: only E finds the article's row
            Assert.True(cld.ScriviSconto("DITTA1", "SCART", 0, 0, 0, 0, 0, 0D, 9999D, New Date(2024, 1, 1), Date.MinValue, "PZ", 10D, 0D, 0D, 0D, 0D, 0D, False, 0))
            oCond.Input.lConto = 6
            Dim Livelli = Function(strE As String)
                              f.App.oGvar.strTrattaScE = strE
                              oCond.OutputSconti = Nothing
                              oCond.OutputSconti.strTipoval = " "
                              Assert.True(cld.CercaCondCommerciali_CercaSconti_EseguiA(oCond, cld.CercaCondCommerciali_RitornaListaSconti(oCond), False))
                              Return oCond.OutputSconti.dSconto1.ToString("0") & oCond.OutputSconti.strTipoval
                          End Function
            Assert.Equal("10E", Livelli("S"))
            Assert.Equal("0 ", Livelli("N"))
            ' in "ACBDFE" order F is the level before E: asked for F alone, E does not run
            f.App.oGvar.strPriorSconti = "ACBDFE"
            oCond.Input.strTipoval = "F"
            Assert.Equal("0 ", Livelli("S"))
        Finally
            f.App.oGvar.strTrattaScE = strTrattaScE
            f.App.oGvar.strPriorSconti = strPriorSconti
            Sql("DELETE FROM sconti", "DELETE FROM anagra WHERE an_conto = 5")
        End Try
    End Sub

    ''' <summary>The promotions of a card type, read from tabrepr, give points on the articles of their selection list; a customer's promotion counts the uses within its link's dates.</summary>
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
            ' promotion 23 (one use a document) linked to account 8 from March 2024: the January use falls before the link
            Sql("INSERT INTO tabrepr (tb_codrepr, tb_desrepr, tb_tipopr, tb_nprclie) VALUES (23, 'Cliente', 'T', 5)",
                "INSERT INTO relinkpc (rel_progr, rel_codrepr, rel_conto, rel_datini, rel_datfin) VALUES (1, 23, 8, '2024-03-01', '2099-12-31')",
                "INSERT INTO testmagc (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_retail, tm_datpromo) VALUES ('B', 2024, ' ', 1, 'S', '2024-01-10'), ('B', 2024, ' ', 2, 'S', '2024-04-10')",
                "INSERT INTO testmag (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_conto) VALUES ('B', 2024, ' ', 1, 8), ('B', 2024, ' ', 2, 8)",
                "INSERT INTO movmag (mm_tipork, mm_anno, mm_serie, mm_numdoc, mm_riga, mm_codrepr1) VALUES ('B', 2024, ' ', 1, 1, 23), ('B', 2024, ' ', 2, 1, 23)")
            Dim dttCli As DataTable = Nothing
            Assert.True(cld.CaricaPromoSpecificheCliente("DITTA1", 8, 0, Date.Today, 0D, dttCli))
            Assert.True(cld.TrovaNumeroUsiPromo(dttCli.Rows(0), Nothing, 8))
            Assert.Equal(1, CLN__STD.NTSCInt(dttCli.Rows(0)("xx_nprclie")))
        Finally
            Sql("DELETE FROM tabrepr", "DELETE FROM relinkpt", "DELETE FROM listsar", "DELETE FROM relinkpc", "DELETE FROM testmagc", "DELETE FROM testmag", "DELETE FROM movmag")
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

    ''' <summary>A document's PDF attached to it, numbered by TABNUMA 'OO', then the link moved to another file.</summary>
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

    ''' <summary>
    ''' The data-warehouse analysis of the sales scenario: the saved analysis with its dimensions (the customer, the
    ''' description of the article's class), its measures (packs, invoiced quantity, summed) and filters on them (HAVING:
    ''' packs, and either of two invoiced quantities), run on the fact rows.
    ''' </summary>
    <Fact>
    Public Sub AnalisiDelDataWarehouse()
        Sql("INSERT INTO tabdime (tb_coddimd, tb_desdimd, tb_scenario, tb_alias, tb_fieldname, tb_tipo, tb_gruppo) VALUES " &
            "(1, 'Cliente', 1, 'Cliente_forn', 'anagra.an_descr1', 'S', 1), (400, 'Colli', 1, 'Colli', 'dwarehe.dw_colli', 'N', 5), " &
            "(120, 'Classe', 1, 'Classificazione_art_liv1', 'busvw_artico_cla1.ar_codcla1', 'S', 1), (401, 'Fatturato', 1, 'Qta_fatt', 'dwarehe.dw_quantfatt', 'N', 5)",
            "UPDATE tabdime SET tb_flcombo = 'S', tb_fieldnamd = 'busvw_artico_cla1.acl_descla1' WHERE tb_coddimd = 120",
            "INSERT INTO artclas1 (acl_codcla1, acl_descla1) VALUES ('C1', 'Viteria')",
            "INSERT INTO dwselect (ds_coddwim, ds_coddimd, ds_valcombo) VALUES (4, 120, 'D')",
            "INSERT INTO tabdwim (tb_coddwim, tb_desdwim, tb_dwscenario) VALUES (4, 'Colli per cliente', 1)",
            "INSERT INTO dwfilt (fi_coddwim, fi_coddimd, fi_progr, fi_tipocond, fi_val1) VALUES (4, 400, 1, '>', '3'), (4, 401, 2, '=', '7'), (4, 401, 3, '=', '9')",
            "INSERT INTO anagra (an_conto, an_descr1) VALUES (5, 'Alfa'), (6, 'Beta')",
            "INSERT INTO artico (ar_codart, ar_descr, ar_codcla1) VALUES ('DWA', 'A', 'C1'), ('DWB', 'B', 'C1')",
            "INSERT INTO dwarehe (dw_scenario, dw_codart, dw_conto, dw_colli, dw_quantfatt) VALUES (1, 'DWA', 5, 2, 3), (1, 'DWB', 5, 3, 4), (1, 'DWA', 6, 1, 9), (2, 'DWA', 6, 9, 0)")
        Try
            Dim ds As DataSet = Nothing, dsTmp As DataSet = Nothing
            Assert.True(cld.GetTabdwim("DITTA1", 4, 1, False, dsTmp))
            Assert.Equal("Colli per cliente", dsTmp.Tables("TABDWIM").Rows(0)("tb_desdwim"))
            Assert.True(cld.GetTabdime(1, ds))
            For Each dtr As DataRow In ds.Tables("TABDIME").Rows : dtr("xx_selez") = "S" : Next
            Assert.True(cld.GetDwselect("DITTA1", 4, dsTmp))
            ds.Tables.Add(dsTmp.Tables("DWSELECT").Copy)
            Assert.True(cld.CaricaFiltri("DITTA1", 4, dsTmp))
            ds.Tables.Add(dsTmp.Tables("DWFILT").Copy)
            Dim dttPar As New DataTable
            dttPar.Columns.Add("nome") : dttPar.Columns.Add("valore")
            For Each strPar As String In {"nTipoScenario=1", "strDitta=DITTA1", "lCoddwim=4", "bCellDblClick=0", "strAlimSolofsel=S", "bEscludiValZero=0",
                                          "bTop0=0", "strAlimMultid=N", "bGestAnaextC=0", "bGestJoinMov=0", "bGestJoinMov2=0"}
                cld.ScrividttPar(dttPar, strPar.Split("="c)(0), strPar.Split("="c)(1))
            Next
            Dim dsOut As DataSet = Nothing
            Assert.True(cld.CreaQuery(ds, dsOut, dttPar))
            Assert.Equal("Alfa:Viteria:5", String.Join(" ", dsOut.Tables("DWAREHE").Rows.Cast(Of DataRow).Select(
                Function(r) r("Cliente_forn").ToString & ":" & r("Classificazione_art_liv1").ToString & ":" & CLN__STD.NTSCDec(r("Colli")).ToString("0"))))
        Finally
            Sql("DELETE FROM tabdime", "DELETE FROM tabdwim", "DELETE FROM dwfilt", "DELETE FROM anagra WHERE an_conto IN (5, 6)",
                "DELETE FROM artico WHERE ar_codart IN ('DWA', 'DWB')", "DELETE FROM dwarehe", "DELETE FROM artclas1", "DELETE FROM dwselect")
        End Try
    End Sub

    ''' <summary>
    ''' A program with a grid that applies the form rules (uiconf) when it starts: opened and closed without an error box,
    ''' the close saving the grid's settings (uiconf); Autocomplete of a zoom (eszoom).
    ''' </summary>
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
                ' the close saved the grid's settings for the program and the operator
                Assert.Equal("FRMLBGRID grvRighe F2HEIGHT admin", String.Join(" ", Leggi("SELECT ui_form, ui_ctrlname, ui_nomprop, ui_opnome FROM uiconf ORDER BY ui_progr", DBTIPO.DBPRC).Rows(0).ItemArray))
            Finally
                Sql("DELETE FROM tabumis WHERE tb_codumis IN ('PZ', 'PA', 'KG')", "DELETE FROM eszoom")
                f.Cld.Execute("DELETE FROM uiconf", DBTIPO.DBPRC)
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' The checks before a journal entry is deleted: due dates that another entry settled, definitive VAT rows,
    ''' analytic rows of a closed period; the declaration of intent it closed reopened.
    ''' </summary>
    <Fact>
    Public Sub ControlliPrimaDellaCancellazioneRegistrazione()
        Dim strData As String = New Date(2024, 3, 10).ToShortDateString
        Sql("INSERT INTO scaden (sc_conto, sc_annpar, sc_alfpar, sc_numpar, sc_numrata, sc_datreg, sc_numreg, sc_flsaldato, sc_dtsaldato, sc_rgsaldato) " &
            "VALUES (100, 2024, 'A', 7, 1, '2024-03-10', 5, 'S', '2024-03-10', 5), (100, 2024, 'A', 7, 2, '2024-03-10', 5, 'N', NULL, 0)",
            "INSERT INTO moviva (mi_datreg, mi_numreg, mi_integr, mi_riga, mi_prodef) VALUES ('2024-03-10', 5, 'N', 1, 'P')",
            "INSERT INTO priana2 (pa2_progr, pa2_datreg, pa2_numreg) VALUES (3, '2024-03-10', 5)")
        Try
            ' the due date settled by the entry itself does not stop it
            Dim dtt As DataTable = Nothing
            Assert.False(cld.TestPreCancellaRegInScaden("DITTA1", strData, 5, dtt))
            Sql("UPDATE scaden SET sc_flsaldato = 'S', sc_dtsaldato = '2024-04-01', sc_rgsaldato = 9 WHERE sc_numrata = 2")
            Assert.True(cld.TestPreCancellaRegInScaden("DITTA1", strData, 5, dtt))
            Assert.Equal(New Object() {2}, dtt.Rows.Cast(Of DataRow).Select(Function(r) CObj(CLN__STD.NTSCInt(r("sc_numrata")))).ToArray)
            Assert.False(cld.TestPreCancellaRegInRI("DITTA1", strData, 5, "N"))
            Sql("UPDATE moviva SET mi_prodef = 'D'")
            Assert.True(cld.TestPreCancellaRegInRI("DITTA1", strData, 5, "N"))
            Assert.False(cld.TestPreCancellaRegInPriana2("DITTA1", strData, 5))
            Sql("UPDATE tabanaz SET tb_dtulaca = '2024-06-30'")
            Assert.True(cld.TestPreCancellaRegInPriana2("DITTA1", strData, 5))
            ' the declaration of intent the entry closed is reopened
            Sql("INSERT INTO dichint (di_tipo, di_anno, di_numero, di_chiusa) VALUES ('C', 2024, 1, 'S')")
            Assert.True(cld.GestisciFlagChiusura("C", "DITTA1", "C", 2024, 1, Nothing))
            Assert.Equal("N", Leggi("SELECT di_chiusa FROM dichint").Rows(0)(0))
        Finally
            Sql("DELETE FROM scaden", "DELETE FROM moviva", "DELETE FROM priana2", "UPDATE tabanaz SET tb_dtulaca = NULL", "DELETE FROM dichint")
        End Try
    End Sub

    ''' <summary>
    ''' A normal entry deleted: its rows, VAT and analytic rows, the due date it made; the one it settled reopened, the
    ''' document and the supplier's document it booked no longer booked, the VAT settlements from its month on not valid.
    ''' </summary>
    <Fact>
    Public Sub CancellaRegistrazioneNormale()
        Sql("INSERT INTO tabpecg (tb_codpecg) VALUES (1)", "INSERT INTO tabcauc (tb_codcauc, tb_descauc) VALUES (10, 'Fattura')",
            "INSERT INTO prinot (pn_datreg, pn_numreg, pn_riga, pn_conto, pn_causale, pn_scadenz, pn_annpar, pn_alfpar, pn_numpar, pn_tmtipork, pn_tmanno, " &
            "pn_tmserie, pn_tmnumdoc, pn_tmtipreg) VALUES ('2024-03-10', 5, 1, 100, 10, 'S', 2024, 'A', 7, 'A', 2024, 'A', 1, 'F'), " &
            "('2024-03-10', 5, 2, 200, 10, 'N', 0, ' ', 0, 'A', 2024, 'A', 2, 'I')",
            "INSERT INTO scaden (sc_conto, sc_annpar, sc_alfpar, sc_numpar, sc_numrata, sc_causale, sc_datreg, sc_numreg, sc_flsaldato, sc_dtsaldato, sc_rgsaldato) " &
            "VALUES (100, 2024, 'A', 7, 1, 10, '2024-03-10', 5, 'N', NULL, 0), (100, 2024, 'A', 7, 2, 10, '2024-02-01', 3, 'S', '2024-03-10', 5)",
            "INSERT INTO moviva (mi_datreg, mi_numreg, mi_riga) VALUES ('2024-03-10', 5, 1)",
            "INSERT INTO priana2 (pa2_progr, pa2_datreg, pa2_numreg) VALUES (3, '2024-03-10', 5)", "INSERT INTO pria2comp (pac_progr) VALUES (3)",
            "INSERT INTO testmag (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_flcont, tm_datregef, tm_numregef) VALUES ('A', 2024, 'A', 1, 'S', '2024-03-10', 5)",
            "INSERT INTO testpar (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_flcont, tm_datregin, tm_numrgin) VALUES ('A', 2024, 'A', 2, 'S', '2024-03-10', 5)",
            "INSERT INTO liqiva (lq_anno, lq_periodo) VALUES (2024, 2), (2024, 3), (2024, 6)")
        Try
            Assert.True(cld.CancellaRegistrazione("DITTA1", New Date(2024, 3, 10).ToShortDateString, 5, "N", False))
            Assert.Equal(0, Leggi("SELECT * FROM prinot").Rows.Count + Leggi("SELECT * FROM moviva").Rows.Count + Leggi("SELECT * FROM priana2").Rows.Count +
                         Leggi("SELECT * FROM pria2comp").Rows.Count)
            Assert.Equal("2:N:0", String.Join(" ", Leggi("SELECT sc_numrata, sc_flsaldato, sc_rgsaldato FROM scaden").Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray))))
            Assert.Equal("N 0", String.Join(" ", Leggi("SELECT tm_flcont, tm_numregef FROM testmag").Rows(0).ItemArray))
            Assert.Equal("N 0", String.Join(" ", Leggi("SELECT tm_flcont, tm_numrgin FROM testpar").Rows(0).ItemArray))
            Assert.Equal("2:S 3:N 6:N", String.Join(" ", Leggi("SELECT lq_periodo, lq_valida FROM liqiva ORDER BY lq_periodo").Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray))))
        Finally
            Sql("DELETE FROM tabpecg", "DELETE FROM tabcauc", "DELETE FROM prinot", "DELETE FROM scaden", "DELETE FROM moviva", "DELETE FROM priana2", "DELETE FROM pria2comp",
                "DELETE FROM testmag", "DELETE FROM testpar", "DELETE FROM liqiva")
        End Try
    End Sub

    ''' <summary>
    ''' A bank list of payments: its due dates grouped by account and date with their bank details, the rows of each group,
    ''' the 770 code of a foreign supplier's state.
    ''' </summary>
    <Fact>
    Public Sub DistintaDiPagamento()
        Sql("INSERT INTO scaden (sc_conto, sc_annpar, sc_alfpar, sc_numpar, sc_numrata, sc_integr, sc_datsca, sc_importoda, sc_fldis, sc_tippaga, " &
            "sc_anndist, sc_numdist, sc_abi, sc_cab, sc_numdoc) VALUES (900, 2024, 'F', 1, 1, 'N', '2024-05-31', 100, 'S', 2, 2024, 3, 1005, 3200, 11), " &
            "(900, 2024, 'F', 2, 1, 'N', '2024-05-31', 50, 'S', 2, 2024, 3, 1005, 3200, 12), (901, 2024, 'F', 3, 1, 'N', '2024-05-31', 70, 'S', 2, 2024, 4, 0, 0, 13)",
            "INSERT INTO anagra (an_conto, an_tipo, an_descr1, an_stato) VALUES (900, 'F', 'Fornitore', 'CH')",
            "INSERT INTO tabstat (tb_codstat, tb_desstat, tb_cod770) VALUES ('CH', 'Svizzera', 71)")
        Try
            Dim dtt As DataTable = Nothing, dttRighe As DataTable = Nothing
            Assert.True(cld.GetDataScadenDistinta("DITTA1", "2", 2024, 3, "N", True, dtt))
            Assert.Equal("2 900 150", String.Join(" ", dtt.Rows(0)("nrec"), dtt.Rows(0)("sc_conto"), CLN__STD.NTSCDec(dtt.Rows(0)("sc_importoda")).ToString("0")))
            Assert.True(cld.GetAbiBonifSepaRiferim("DITTA1", True, 2024, 3, "N", dtt.Rows(0), dttRighe))
            Assert.Equal("11 12", String.Join(" ", dttRighe.Rows.Cast(Of DataRow).Select(Function(r) r("sc_numdoc").ToString).OrderBy(Function(n) n)))
            Assert.Equal(71, cld.GenAnagraCod770BonifEst("DITTA1", 900))
        Finally
            Sql("DELETE FROM scaden", "DELETE FROM anagra WHERE an_conto = 900", "DELETE FROM tabstat WHERE tb_codstat = 'CH'")
        End Try
    End Sub

    ''' <summary>
    ''' The weighted average cost from the last closing: the stock is valued first on the loads since then, the rest at
    ''' the value of the closing stock (artdefx).
    ''' </summary>
    <Fact>
    Public Sub CostoMedioPonderatoDallaChiusura()
        Dim bNoStorico As Boolean = f.App.oGvar.bCostoMedioPondNoStorico
        Sql("UPDATE tabanaz SET tb_dtulap = '2024-01-01'", "INSERT INTO tabmaga (tb_codmaga, tb_desmaga) VALUES (1, 'Sede')",
            "INSERT INTO tabcaum (tb_codcaum, tb_descaum, tb_valoriz, tb_vvaloriz) VALUES (1, 'Carico', 1, 1)",
            "INSERT INTO artpro (ap_codart, ap_magaz, ap_esist) VALUES ('CMART', 1, 10)",
            "INSERT INTO keymag (km_tipork, km_anno, km_serie, km_numdoc, km_riga, km_codart, km_magaz, km_causale, km_carscar, km_aammgg) " &
            "VALUES ('C', 2024, 'A', 1, 1, 'CMART', 1, 1, 1, '2024-05-01')",
            "INSERT INTO movmag (mm_tipork, mm_anno, mm_serie, mm_numdoc, mm_riga, mm_codart, mm_quant, mm_valore) VALUES ('C', 2024, 'A', 1, 1, 'CMART', 4, 28)",
            "INSERT INTO artdefx (adx_codart, adx_esist, adx_valesi) VALUES ('CMART', 10, 50)")
        Try
            f.App.oGvar.bCostoMedioPondNoStorico = True
            ' (4 * 7 + 6 * 5) / 10
            Assert.Equal(5.8D, cld.CercaCostoMedioPond("DITTA1", "CMART", 0, 0, 1D))
            ' the in-memory tables hold both the stock (MAGAPRO) and the valued movements (ARTPROX)
            Sql("INSERT INTO artico (ar_codart, ar_descr) VALUES ('CMART', 'Costo')")
            Dim ds As DataSet = Nothing
            Assert.True(cld.PreparaDatatableCostoMedioPond("DITTA1", 0, "", ds))
            Assert.Equal("10 4", CLN__STD.NTSCDec(ds.Tables("MAGAPRO").Rows(0)("somma")).ToString("0") & " " & CLN__STD.NTSCDec(ds.Tables("ARTPROX").Rows(0)("Quant")).ToString("0"))
        Finally
            f.App.oGvar.bCostoMedioPondNoStorico = bNoStorico
            Sql("UPDATE tabanaz SET tb_dtulap = NULL", "DELETE FROM tabmaga", "DELETE FROM tabcaum", "DELETE FROM artpro", "DELETE FROM keymag",
                "DELETE FROM movmag", "DELETE FROM artdefx", "DELETE FROM artico WHERE ar_codart = 'CMART'")
        End Try
    End Sub

    ''' <summary>
    ''' Picking: delivery notes gathered under a picking id, the barcodes of their articles, the lines saved under
    ''' the list (tabpick made once) numbered one after the other, then the list removed.
    ''' </summary>
    <Fact>
    Public Sub Picking()
        Sql("INSERT INTO artico (ar_codart, ar_descr, ar_unmis, ar_gestmatr) VALUES ('PKART', 'Pannello', 'PZ', 'S')",
            "INSERT INTO barcode (bc_code, bc_codart, bc_unmis, bc_datins) VALUES ('800123', 'PKART', 'PZ', '2024-01-01')",
            "INSERT INTO tabvett (tb_codvett, tb_desvett) VALUES (2, 'Corriere')",
            "INSERT INTO testprb (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_vettor) VALUES ('B', 2024, 'A', 1, 2)",
            "INSERT INTO movprb (mm_tipork, mm_anno, mm_serie, mm_numdoc, mm_riga, mm_codart) VALUES ('B', 2024, 'A', 1, 1, 'PKART')",
            "INSERT INTO movmatr (mma_tipork, mma_anno, mma_serie, mma_numdoc, mma_riga, mma_matric) VALUES ('B', 2024, 'A', 1, 1, 'SN1')")
        Try
            Dim dtt As DataTable = Nothing
            Assert.True(cld.CreaPickingAggIdpickNota("DITTA1", "B", 2024, "A", 1, 77))
            Assert.True(cld.CreaPickingLeggiNota("DITTA1", "B", 2024, "A", 1, dtt))
            Assert.Equal("77 T Corriere", String.Join(" ", dtt.Rows(0)("tm_idpick"), dtt.Rows(0)("tm_vistato"), dtt.Rows(0)("tb_desvett")))
            Assert.True(cld.CreaPickingLeggiRigheNota("DITTA1", "B", 2024, "A", 1, dtt))
            Assert.Equal("PKART S", dtt.Rows(0)("mm_codart").ToString & " " & dtt.Rows(0)("ar_gestmatr").ToString)
            Assert.True(cld.CreaPickingGetMatricole("DITTA1", "B", 2024, "A", 1, 1, dtt))
            Assert.Equal("SN1", dtt.Rows(0)("mma_matric"))
            ' the article's barcodes and its code itself
            Assert.True(cld.CreaPickingGetAllBarcode("DITTA1", 77, dtt))
            Assert.Equal("800123 PKART", String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) r("bc_code").ToString).OrderBy(Function(c) c)))
            Dim dttTp As New DataTable, dttMp As New DataTable
            For Each strCol As String In {"codditt", "tp_idpick", "tp_rigapick"} : dttTp.Columns.Add(strCol) : Next
            For Each strCol As String In {"codditt", "mp_idpick", "mp_rigapick"} : dttMp.Columns.Add(strCol) : Next
            dttTp.Rows.Add("DITTA1", 77, 0) : dttMp.Rows.Add("DITTA1", 77, 0)
            Assert.True(cld.CreaPickingSalvaDati("DITTA1", 77, "admin", dttTp, dttMp))
            Assert.True(cld.CreaPickingSalvaDati("DITTA1", 77, "admin", dttTp, dttMp))
            Assert.Equal("1 2", String.Join(" ", Leggi("SELECT mp_rigapick FROM movpic ORDER BY mp_rigapick").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
            Assert.Equal("G admin", String.Join(" ", Leggi("SELECT tb_chiuso, tb_opnomest FROM tabpick").Rows(0).ItemArray))
            Assert.True(cld.CreaPickingCancellaVecchio("DITTA1", 77))
            Assert.True(cld.CreaPickingControllaEsiste("DITTA1", 77, dtt))
            Assert.Equal(0, dtt.Rows.Count + Leggi("SELECT * FROM movpic").Rows.Count)
        Finally
            Sql("DELETE FROM artico WHERE ar_codart = 'PKART'", "DELETE FROM barcode", "DELETE FROM tabvett", "DELETE FROM testprb", "DELETE FROM movprb",
                "DELETE FROM movmatr", "DELETE FROM tabpick", "DELETE FROM testpic", "DELETE FROM movpic")
        End Try
    End Sub

    ''' <summary>
    ''' An article made from a supplier's catalogue: its code from the supplier's initials and code, barcode,
    ''' supplier's code and list price; the same row a second time is refused.
    ''' </summary>
    <Fact>
    Public Sub ArticoloDaCatalogoFornitore()
        Sql("INSERT INTO artest (ae_codartf, ae_forn, ae_codmarc, ae_siglaforn, ae_descr, ae_descrl1, ae_unmis, ae_codeump, ae_prezzopu, ae_dataggpu) " &
            "VALUES ('X-100', 300, 0, 'AB', 'Vite', 'Screw', 'PZ', '8000000000017', 2.5, '2024-01-01')")
        Try
            Dim strCodart As String = "", strErr As String = ""
            Assert.True(cld.CreaArticoDaArtest("DITTA1", "X-100", "300", "0", strCodart, strErr, 0, 0, 0, 0, 0, 0, 1, 2))
            Assert.Equal("ABX-100", strCodart)
            Assert.Equal("Vite 300 S", String.Join(" ", Leggi("SELECT ar_descr, ar_forn, ar_stalist FROM artico WHERE ar_codart = 'ABX-100'").Rows(0).ItemArray))
            Assert.Equal("ABX-100", Leggi("SELECT bc_codart FROM barcode WHERE bc_code = '8000000000017'").Rows(0)(0))
            Assert.Equal(2.5D, CLN__STD.NTSCDec(Leggi("SELECT lc_prezzo FROM listini WHERE lc_codart = 'ABX-100' AND lc_listino = 1").Rows(0)(0)))
            Assert.Equal("ABX-100", cld.TrovaCodartDaCodarfo("X-100", 300, "DITTA1", strErr))
            Dim strDescr As String = "", strDesint As String = "", strNote As String = ""
            Assert.True(cld.TrovaCodartDescrLingua("DITTA1", "ABX-100", 1, strDescr, strDesint, strNote))
            Assert.Equal("Screw", strDescr)
            Assert.False(cld.CreaArticoDaArtest("DITTA1", "X-100", "300", "0", strCodart, strErr, 0, 0, 0, 0, 0, 0, 1, 2))
            Assert.Contains("già importato", strErr)
        Finally
            Sql("DELETE FROM artest", "DELETE FROM artico WHERE ar_codart = 'ABX-100'", "DELETE FROM barcode", "DELETE FROM codarfo", "DELETE FROM artval",
                "DELETE FROM listini")
        End Try
    End Sub

    ''' <summary>
    ''' Commissions: a new one closes the earlier the day before; an agent gets his by article and customer, an
    ''' agent paid by discount bands the band of the net discount on the last cost.
    ''' </summary>
    <Fact>
    Public Sub ProvvigioniDegliAgenti()
        Sql("INSERT INTO tabcage (tb_codcage, tb_descage, tb_tiptab) VALUES (1, 'Rossi', ' '), (2, 'Bianchi', 'T')",
            "INSERT INTO tabscpr (tb_codscpr, tb_dasco_1, tb_asco_1, tb_pprov_1, tb_dasco_2, tb_asco_2, tb_pprov_2) VALUES (3, 0, 5, 5, 5.01, 15, 2)",
            "INSERT INTO artprox (apx_codart, apx_ultcos) VALUES ('PVART', 100)")
        Try
            Assert.True(cld.ScriviProvvig("DITTA1", "PVART", 1, 5, 0, 0, 0, New Date(2024, 1, 1), Date.MinValue, 3D, 0D, "PZ", False, 0))
            Assert.True(cld.ScriviProvvig("DITTA1", "PVART", 1, 5, 0, 0, 0, New Date(2024, 7, 1), Date.MinValue, 4D, 0D, "PZ", False, 0))
            Assert.Equal(New Date(2024, 6, 30), CDate(Leggi("SELECT per_datscad FROM perprov WHERE per_provv = 3").Rows(0)(0)).Date)
            Dim oCond As New NTSCondCommerciali
            With oCond.Input
                .strDitta = "DITTA1" : .strCodart = "PVART" : .lConto = 5 : .nCodage1 = 1 : .nCodage2 = 2 : .dtDatdoc = New Date(2024, 6, 15)
                .dPrezzo = 100D : .dSconto1 = 10D : .nClprar = 3 : .strTipoval = ""
            End With
            Assert.True(cld.CercaCondCommerciali_CercaProvvigioni(oCond))
            Assert.Equal("3 A", oCond.OutputProvvAgente1.dProvv.ToString("0") & " " & oCond.OutputProvvAgente1.strTipoval)
            Assert.Equal("2 ", oCond.OutputProvvAgente2.dProvv.ToString("0") & " " & oCond.OutputProvvAgente2.strError)
            ' the agent level also takes the row written for every agent (agent 0)
            Assert.True(cld.ScriviProvvig("DITTA1", " ", 0, 0, 0, 0, 0, New Date(2024, 1, 1), Date.MinValue, 6D, 0D, "PZ", False, 0))
            oCond.Input.strTipoval = "G"
            Assert.True(cld.CercaCondCommerciali_CercaProvvigioni(oCond))
            Assert.Equal("6 G", oCond.OutputProvvAgente1.dProvv.ToString("0") & " " & oCond.OutputProvvAgente1.strTipoval)
        Finally
            Sql("DELETE FROM tabcage", "DELETE FROM tabscpr", "DELETE FROM artprox", "DELETE FROM perprov")
        End Try
    End Sub

    ''' <summary>The stock of one size of an article: the column of the size's place in its scale.</summary>
    <Fact>
    Public Sub EsistenzaPerTaglia()
        Sql("INSERT INTO artico (ar_codart, ar_descr, ar_codtagl) VALUES ('TCART', 'Maglia', 5)",
            "INSERT INTO tabtagl (tb_codtagl, tb_destagl, tb_dest01, tb_dest02) VALUES (5, 'Taglie', 'S', 'M')",
            "INSERT INTO artprotc (apt_codart, apt_magaz, apt_esist01, apt_esist02, apt_ordin02) VALUES ('TCART', 1, 4, 7, 2)")
        Try
            Dim dOrdin As Decimal
            Assert.Equal(7D, cld.TrovaEsistDaXproTC("DITTA1", "TCART", 1, "M", dOrdin:=dOrdin))
            Assert.Equal(2D, dOrdin)
        Finally
            Sql("DELETE FROM artico WHERE ar_codart = 'TCART'", "DELETE FROM tabtagl", "DELETE FROM artprotc")
        End Try
    End Sub

    ''' <summary>
    ''' CRM: a new activity numbered by TABNUMA 'C7' with who works it, in the operator's next activities; who may see it through the lead and the
    ''' operator in charge; a relation between two users, made both ways and made active again.
    ''' </summary>
    <Fact>
    Public Sub AttivitaERelazioniCrm()
        Sql("INSERT INTO accdito (opdi_opnome, opdi_abilit, opdi_crmvis, opdi_crmmod) VALUES ('admin', 'S', 'S', 'S')",
            "INSERT INTO acccrm (opcr_opnome, opcr_alopnome, opcr_crmvis, opcr_crmmod) VALUES ('admin', 'mario', 'S', 'N')",
            "INSERT INTO acclead (opcr_opnome, opcr_codlead, opcr_crmvis, opcr_crmmod) VALUES ('mario', 8, 'S', 'S')",
            "INSERT INTO tabtaco (tb_codtaco, tb_destaco, tb_color) VALUES (1, 'Telefonata', 255)", "INSERT INTO operat (OpNome, OpSuTipoUser) VALUES ('mario', 'S')", "UPDATE operat SET OpSuTipoUser = 'S' WHERE OpNome = 'admin'")
        Try
            Dim dttCract As New DataTable
            For Each strCol As String In {"codditt", "ca_codcrac", "ca_codlead", "ca_opnome", "ca_opnomeinc", "ca_oggetto", "ca_codtaco", "ca_status", "ca_dataes", "ca_oraes", "ca_dataprev"}
                dttCract.Columns.Add(strCol, If(strCol.StartsWith("ca_data"), GetType(Date), GetType(String)))
            Next
            dttCract.Rows.Add("DITTA1", 0, 8, "admin", "mario", "Telefonata", 1, "D", New Date(2024, 5, 2), "10.3", Date.Today.AddDays(2))
            Assert.True(cld.SalvaNuovaAttivita(dttCract))
            Dim lAtt As Integer = CLN__STD.NTSCInt(dttCract.Rows(0)("ca_codcrac"))
            Assert.Equal(lAtt, cld.LegNuma("DITTA1", "C7", " ", 0, False, Nothing) - 1)
            Assert.Equal("admin E", String.Join(" ", Leggi("SELECT cap_opcrmincpr, cap_status FROM cractopp WHERE cap_codcrac = " & lAtt).Rows(0).ItemArray))
            ' among the operator's next activities, with the colour of its kind
            Dim dtt As DataTable = Nothing
            Assert.True(f.Cld.SocialListaProssimeAttivit(dtt))
            Assert.Equal("Telefonata 255", dtt.Rows(0)("ca_oggetto").ToString & " " & dtt.Rows(0)("tb_color").ToString)
            ' admin sees mario's activities but may not change them
            Dim bMod As Boolean = True
            Assert.True(f.Cld.CercaAccessiCrmDaCract("DITTA1", lAtt, bMod))
            Assert.False(bMod)
            Assert.True(cld.CreaRelazione("admin", "mario"))
            Assert.Equal("admin>mario mario>admin", String.Join(" ", Leggi("SELECT sur_opnome || '>' || sur_opnome2 FROM surelaz ORDER BY sur_relid").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
            Sql("UPDATE surelaz SET sur_attiva = 'N'")
            Assert.True(cld.CreaRelazione("mario", "admin"))
            Assert.Equal(2, Leggi("SELECT * FROM surelaz WHERE sur_attiva = 'S'").Rows.Count)
            Assert.False(cld.CreaRelazione("admin", "nessuno"))
        Finally
            Sql("DELETE FROM accdito", "DELETE FROM acccrm", "DELETE FROM acclead", "DELETE FROM operat WHERE OpNome = 'mario'",
                "UPDATE operat SET OpSuTipoUser = 'N'", "DELETE FROM tabtaco", "DELETE FROM cract", "DELETE FROM cractopp", "DELETE FROM surelaz",
                "DELETE FROM tabnuma WHERE tb_numtipo = 'C7'")
        End Try
    End Sub

    ''' <summary>The keys a session marked (ttkeys) are removed when it ends: only those of the operator and of this process.</summary>
    <Fact>
    Public Sub ChiaviDellaSessione()
        Dim nPid As Integer = Process.GetCurrentProcess.Id
        Sql("INSERT INTO ttkeys (instid, ke_codart, ke_rigaa) VALUES (-1, 'admin', " & nPid & "), (-1, 'admin', " & (nPid + 1) & "), (-1, 'mario', " & nPid & ")")
        Try
            Assert.True(f.Cld.ResetTtkeys())
            Assert.Equal("admin mario", String.Join(" ", Leggi("SELECT ke_codart FROM ttkeys ORDER BY ke_codart").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Finally
            Sql("DELETE FROM ttkeys")
        End Try
    End Sub

    ''' <summary>The model budget of the job kind copied to a new job.</summary>
    <Fact>
    Public Sub BudgetDellaCommessa()
        Sql("INSERT INTO probudget (pb_tipork, pb_riga, pb_conto, pb_darave, pb_unmis) VALUES ('C', 1, 400, 'D', 'H'), ('C', 2, 500, 'A', 'H')",
            "INSERT INTO probudgetd (pbd_tipork, pbd_riga, pbd_rigaa, pbd_codart, pbd_desart) VALUES ('C', 1, 1, 'ORE', 'Ore uomo')")
        Try
            Assert.True(cld.GeneraNumcommeca_CreaBudget("DITTA1", 12))
            Assert.Equal("12:400 12:500", String.Join(" ", Leggi("SELECT bu_commeca, bu_conto FROM budget ORDER BY bu_riga").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & ":" & r(1).ToString)))
            Assert.Equal("12 ORE", String.Join(" ", Leggi("SELECT bud_commeca, bud_codart FROM budgetd").Rows(0).ItemArray))
        Finally
            Sql("DELETE FROM probudget", "DELETE FROM probudgetd", "DELETE FROM budget", "DELETE FROM budgetd")
        End Try
    End Sub

    ''' <summary>Lookups the document programs make: a bank's BIC by ABI and CAB (else by ABI), a customer's payment by kind of document, the location of an article in a warehouse, the scripts to preload, a person of the organization with the kind of contact.</summary>
    <Fact>
    Public Sub RicercheDiAppoggio()
        Sql("INSERT INTO abicab (AbcAbi, AbcCab, AbcSwift) VALUES (1005, 3200, 'BNLIITRR')",
            "INSERT INTO abi (AbiAbi, AbiCodalf) VALUES (1005, 'BNLIITRRXXX'), (3069, 'BCITITMM')",
            "INSERT INTO clitipb (ctp_conto, ctp_codtpbf, ctp_codpaga) VALUES (5, 2, 30)",
            "INSERT INTO artico (ar_codart, ar_descr) VALUES ('UBART', 'Scaffalato')",
            "INSERT INTO artmaga (am_codart, am_codmaga, am_ubicaz) VALUES ('UBART', 1, 'A-01')",
            "INSERT INTO proced (pr_testo, pr_preload) VALUES ('Sub A()', 'S'), ('Sub B()', 'N')",
            "INSERT INTO confproc (pr_context, pr_testo) VALUES ('F', 'Sub C()')",
            "INSERT INTO organig (og_progr, og_descont, og_codcont) VALUES (3, 'Verdi', 2)", "INSERT INTO tabcont (tb_codcont, tb_descont) VALUES (2, 'Acquisti')")
        Try
            Assert.Equal("BNLIITRR BCITITMM ", cld.GenAbiBIC(1005, 3200) & " " & cld.GenAbiBIC(3069, 1) & " " & cld.GenAbiBIC(9999, 1))
            Assert.Equal(30, cld.LeggiCodpagaCltipb("DITTA1", 5, 2))
            Assert.Equal("A-01", cld.TrovaUbicazionePerMagazzino("DITTA1", "UBART", 1))
            Dim dtt As DataTable = Nothing
            Assert.True(cld.GetProcedPreload(dtt))
            Assert.Equal("Sub A()", String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
            Assert.True(cld.GetConfPrcPreload("DITTA1", dtt))
            Assert.Equal("Sub C()", dtt.Rows(0)(0))
            Dim ds As DataSet = Nothing
            Assert.True(cld.LegOrgaDitt("DITTA1", "3", False, "", "", ds))
            Assert.Equal("Verdi Acquisti", ds.Tables("ORGANIG").Rows(0)("og_descont").ToString & " " & ds.Tables("ORGANIG").Rows(0)("tb_descont").ToString)
        Finally
            Sql("DELETE FROM abicab", "DELETE FROM abi", "DELETE FROM clitipb", "DELETE FROM artico WHERE ar_codart = 'UBART'", "DELETE FROM artmaga",
                "DELETE FROM proced", "DELETE FROM confproc", "DELETE FROM organig", "DELETE FROM tabcont")
        End Try
    End Sub
End Class

''' <summary>
''' A child program with a grid, registered as child programs register theirs (NTSSetParam), and a zoom text box; it
''' applies the form rules (GctlSetRoules) when it starts.
''' </summary>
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
        grvRighe.NTSSetParam(oMenu, "Righe")
        GctlSetRoules()
        Return True
    End Function
End Class
