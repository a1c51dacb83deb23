' The framework's jobs on the tables and columns the shipped schema holds for them (companies per program, Autocomplete,
' dock menu, order proposals, social features, recents, selection lists, the operator's data, the zooms of the mail) on
' the databases create.sh makes; the tests make rows, never tables or columns.
Imports SytaVan.CLE__APP

<Collection("Db")>
Public Class TabelleDelFrameworkTests
    Private ReadOnly f As DbFixture
    Private ReadOnly m As CLE__MENU

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        m = fix.Menu
    End Sub

    Private Sub Sql(ByVal tipoDb As DBTIPO, ByVal ParamArray arSql() As String)
        For Each strSQL As String In arSql
            f.Cld.Execute(strSQL, tipoDb)
        Next
    End Sub

    'the rows of dtt as "a:b c:d" for the columns asked
    Private Shared Function Righe(ByVal dtt As DataTable, ByVal ParamArray arCol() As String) As String
        Return String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", arCol.Select(Function(c) r(c).ToString))))
    End Function

    ''' <summary>
    ''' The companies where the operator may open a program: not those where the program (accditt) or its module (accditm) is
    ''' taken away from him, nor those whose access is disabled (accdito) read from the shared cache.
    ''' </summary>
    <Fact>
    Public Sub DitteAbilitateAlProgramma()
        Dim Ditte = Function() As String
                        Dim ds As DataSet = Nothing
                        Assert.True(f.Cld.GetDitteAbilitatePrg("", "", "BSVEBOLL", "", "1", ds))
                        Return Righe(ds.Tables("DITTE"), "tb_codice")
                    End Function
        Sql(DBTIPO.DBAZI, "UPDATE anazmod SET am_abilit = 'S' WHERE am_modulo = 1")
        Try
            Assert.Equal("DITTA1", Ditte())
            Sql(DBTIPO.DBAZI, "INSERT INTO accditt (opdi_opnome, opdi_nomprog, opdi_abilit) VALUES ('admin', 'BSVEBOLL', 'N')")
            Assert.Equal("", Ditte())
            Sql(DBTIPO.DBAZI, "DELETE FROM accditt", "INSERT INTO accditm (opdi_opnome, opdi_modulo, opdi_abilit) VALUES ('admin', 1, 'N')")
            Assert.Equal("", Ditte())
            Sql(DBTIPO.DBAZI, "DELETE FROM accditm", "INSERT INTO accdito (opdi_opnome, opdi_abilit) VALUES ('admin', 'N')")
            f.App.bDSShared = True
            f.App.strDSShared = "accdito"
            Assert.True(f.Cld.GetDSChache())
            Assert.Equal("", Ditte())
        Finally
            f.App.bDSShared = False
            f.App.DSShared.Tables.Clear()
            Sql(DBTIPO.DBAZI, "UPDATE anazmod SET am_abilit = 'N'", "DELETE FROM accditt", "DELETE FROM accditm", "DELETE FROM accdito WHERE opdi_opnome = 'admin'")
        End Try
    End Sub

    ''' <summary>
    ''' Autocomplete of the tables with their own query: payees named by their registry or account, accounts of the company's
    ''' chart, articles with a bill of materials, accounts less those the company leaves out and found by address too, leads
    ''' by town, document kinds with their document types, causals of the company's chart or of all.
    ''' </summary>
    <Fact>
    Public Sub AutocompletamentoDelleTabelle()
        Dim nModo As Integer = f.App.oGvar.nAutocompleteAnagraSuCod, nModoArt As Integer = f.App.oGvar.nAutocompleteArticoSuCod
        Dim Auto = Function(strTab As String, strTesto As String, strCol As String) As String
                       Dim ds As New DataSet
                       Assert.True(f.Cld.GetDataAutocompletamento("DITTA1", strTab, strTesto, False, "", ds))
                       Return Righe(ds.Tables(0), "tb_cod", strCol)
                   End Function
        Sql(DBTIPO.DBAZI, "UPDATE tabanaz SET tb_azcodpcon = 'P1'",
            "INSERT INTO anagen (ag_codanag, ag_descr1) VALUES (1, 'Quarzi Luigi')",
            "INSERT INTO anagra (an_conto, an_descr1, an_indir) VALUES (8500, 'Quarzo Spa', ' '), (8501, 'Quarzite Srl', ' '), (8502, 'Verdi', 'Via Quarzo 1')",
            "INSERT INTO d7percip (pe_7codperc, pe_7codanag, pe_7conto) VALUES (10, 1, 0), (11, 0, 8500)",
            "INSERT INTO anagpc (pc_codpcon, pc_conto, pc_descr1, pc_descr2) VALUES ('P1', 1001, 'Cassa', 'contanti'), ('P2', 1002, 'Cassa', 'altra')",
            "INSERT INTO artico (ar_codart, ar_descr) VALUES ('DBQA', 'Telaio quarzo'), ('DBQB', 'Telaio quarzo sciolto')",
            "INSERT INTO distbas (db_coddb) VALUES ('DBQA')", "INSERT INTO esconti (es_conto, es_coddit) VALUES (8501, 'DITTA1')",
            "INSERT INTO leads (le_codlead, le_descr1, le_citta) VALUES (8700, 'Neri', 'Quarzina')",
            "INSERT INTO tabtpbf (tb_codtpbf, tb_destpbf, tb_tiporkok) VALUES (1, 'Fattura quarzo', 'AB')",
            "INSERT INTO tabcauc (tb_codcauc, tb_descauc, tb_codpcon) VALUES (70, 'Quarzo tutti', ' '), (71, 'Quarzo P1', 'P1'), (72, 'Quarzo P2', 'P2')")
        Try
            Assert.Equal("10:Quarzi Luigi 11:Quarzo Spa", Auto("D7PERCIP", "Quarz", "tb_desc"))
            Assert.Equal("1001:Cassa contanti", Auto("ANAGPC", "cass", "tb_desc"))
            Assert.Equal("DBQA:Telaio quarzo", Auto("DISTBAS", "quarzo", "tb_desc"))
            Assert.Equal("1:AB", Auto("TABTPBF", "quarzo", "xx_hidden_tb_tiporkok"))
            Assert.Equal("70:Quarzo tutti 71:Quarzo P1", Auto("TABCAUC", "quarzo", "tb_desc"))
            f.App.oGvar.nAutocompleteAnagraSuCod = CLD__MENU.enumTipoRicercaAnagra.InDescrizione1CodAltSiglRicInd
            Assert.Equal("8500:Quarzo Spa 8502:Verdi", Auto("ANAGRA", "quarz", "tb_desc"))
            Assert.Equal("8700:Neri", Auto("LEADS", "quarz", "tb_desc"))
            ' articles by the start of their code
            f.App.oGvar.nAutocompleteArticoSuCod = CLD__MENU.enumTipoRicercaArticolo.InizioCodice
            Assert.Equal("", Auto("DISTBAS", "QA", "tb_desc"))
        Finally
            f.App.oGvar.nAutocompleteAnagraSuCod = nModo : f.App.oGvar.nAutocompleteArticoSuCod = nModoArt
            Sql(DBTIPO.DBAZI, "UPDATE tabanaz SET tb_azcodpcon = NULL", "DELETE FROM anagen", "DELETE FROM anagra WHERE an_conto IN (8500, 8501, 8502)",
                "DELETE FROM d7percip", "DELETE FROM anagpc", "DELETE FROM artico WHERE ar_codart IN ('DBQA', 'DBQB')", "DELETE FROM distbas", "DELETE FROM esconti",
                "DELETE FROM leads WHERE le_codlead = 8700", "DELETE FROM tabtpbf", "DELETE FROM tabcauc")
        End Try
    End Sub

    ''' <summary>The operator's dock menu: its four headers made once, an entry of the menu added at the next place, a quick start, renamed and removed.</summary>
    <Fact>
    Public Sub MenuDockDellOperatore()
        Dim dtt As DataTable = Nothing
        Sql(DBTIPO.DBPRC, "INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr) VALUES (3, 5, 1, 2, 'Bolle', 'BSDKBOLL')")
        Try
            Assert.True(m.GetVociMenuDock(dtt))
            Assert.True(m.GetVociMenuDock(dtt))
            Assert.Equal("1:Menu 1 2:Menu 2 3:Progr 1 4:Progr 2", Righe(dtt, "MnoLiv1pr", "MnoDescr"))
            Assert.True(m.AddItemMenuDock(1, m.GetNewItemDock(1) + 1, "Bolle", "3", "05", "01", "02"))
            Assert.Equal(1, m.GetNewItemDock(1))
            Assert.True(m.GetSubMenuDock(1, dtt))
            Assert.Equal("1:BSDKBOLL", Righe(dtt, "MnoLiv2pr", "mnprogr"))
            ' the quick start 3 replaced by the program, its caption cut to 13 characters
            Assert.True(m.DeleteRecordDock(3))
            Assert.True(m.AddItemMenuDock(3, 0, "Bolle di vendita", "3", "05", "01", "02"))
            Assert.True(m.GetAvvioVeloceMenuDock(3, dtt))
            Assert.Equal("BSDKBOLL", Righe(dtt, "mnprogr"))
            Assert.True(m.RenameMenuDock(1, "Vendite"))
            Assert.True(m.DeleteItemDock(1, "Bolle"))
            Assert.True(m.GetVociMenuDock(dtt))
            Assert.Equal("Vendite Menu 2 Bolle di vend Progr 2", Righe(dtt, "MnoDescr"))
            Assert.True(m.GetSubMenuDock(1, dtt))
            Assert.Equal(0, dtt.Rows.Count)
        Finally
            Sql(DBTIPO.DBPRC, "DELETE FROM menuop", "DELETE FROM menupop WHERE mnprogr = 'BSDKBOLL'")
        End Try
    End Sub

    ''' <summary>The order proposals of an article and phase, by delivery date, with their kind whatever the case of the type.</summary>
    <Fact>
    Public Sub ProposteDOrdine()
        Sql(DBTIPO.DBAZI, "INSERT INTO artico (ar_codart, ar_descr) VALUES ('POART', 'Pompa')", "INSERT INTO anagra (an_conto, an_descr1) VALUES (8600, 'Fornitore')",
            "INSERT INTO ordlist (ol_tipork, ol_codart, ol_quant, ol_datcons, ol_conto) VALUES ('O', 'POART', 5, '2024-05-10', 8600), ('H', 'POART', 3, '2024-05-01', 0), " &
            "('O', 'POART', 2, '2024-05-02', 0)",
            "UPDATE ordlist SET ol_fase = 1 WHERE ol_datcons = '2024-05-02'")
        Try
            Dim dtt As DataTable = Nothing
            Assert.True(m.GetPropOrd("DITTA1", "POART", 0, dtt))
            Assert.Equal("ord. prod:3:Pompa: ord. forn.:5:Pompa:Fornitore", Righe(dtt, "Tipo", "Qta", "Descr. Articolo", "Descr. Conto"))
        Finally
            Sql(DBTIPO.DBAZI, "DELETE FROM artico WHERE ar_codart = 'POART'", "DELETE FROM anagra WHERE an_conto = 8600", "DELETE FROM ordlist")
        End Try
    End Sub

    ''' <summary>The social preferences of the user: the defaults until saved, then the saved ones, changed in place.</summary>
    <Fact>
    Public Sub PreferenzeSocial()
        Try
            Dim dtt As DataTable = Nothing
            Assert.True(m.SocialLeggiDefault(dtt))
            Assert.Equal("admin:S:N", Righe(dtt, "spt_coperat", "spt_notifypost", "spt_notifylike"))
            Assert.True(m.SocialSalvaDefault(dtt))
            dtt.Rows(0)("spt_notifylike") = "S"
            Assert.True(m.SocialSalvaDefault(dtt))
            Assert.True(m.SocialLeggiDefault(dtt))
            Assert.Equal("admin:S:S", Righe(dtt, "spt_coperat", "spt_notifypost", "spt_notifylike"))
        Finally
            Sql(DBTIPO.DBAZI, "DELETE FROM sudefault")
        End Try
    End Sub

    ''' <summary>
    ''' Lists of users: new ones numbered and private to their owner, the public ones of others; the users related to the
    ''' user in a list, in none, in any; a relation ended both ways and out of its lists.
    ''' </summary>
    <Fact>
    Public Sub ListeERelazioniSocial()
        Sql(DBTIPO.DBPRC, "INSERT INTO operat (OpNome, OpAbil, OpSuTipoUser) VALUES ('tssoc1', 'S', 'S'), ('tssoc2', 'S', 'S')")
        Sql(DBTIPO.DBAZI, "DELETE FROM surelaz", "INSERT INTO tabsuli (tb_codsuli, tb_dessuli, tb_listapriv, tb_coperat) VALUES (1, 'Pubblica', 'N', 'tssoc1'), (2, 'Privata', 'S', 'tssoc1')",
            "INSERT INTO surelaz (sur_relid, sur_opnome, sur_opnome2) VALUES (1, 'admin', 'tssoc1'), (2, 'tssoc1', 'admin'), (3, 'admin', 'tssoc2'), (4, 'tssoc2', 'admin')")
        Try
            Assert.True(m.SocialCreaNuovaLista())
            Dim dtt As DataTable = Nothing
            Assert.True(m.SocialCercaListe(dtt))
            Assert.Equal("1:Pubblica 3:Nuova Lista", Righe(dtt, "tb_codsuli", "tb_dessuli"))
            Sql(DBTIPO.DBAZI, "INSERT INTO suliste (sul_codsuli, sul_relid) VALUES (3, 1)")
            Dim Relazioni = Function(lLista As Integer) As String
                                Assert.True(m.SocialCercaRelazioni("", False, lLista, dtt))
                                Return Righe(dtt, "OpNome")
                            End Function
            Assert.Equal("tssoc1", Relazioni(3))
            Assert.Equal("tssoc2", Relazioni(-1))
            Assert.Equal("tssoc1 tssoc2", Relazioni(0))
            Assert.True(m.SocialCancellaRelaz("admin", "tssoc1"))
            Assert.Equal("1:N 2:N 3:S 4:S", Righe(f.Cld.OpenRecordset("SELECT sur_relid, sur_attiva FROM surelaz ORDER BY sur_relid"), "sur_relid", "sur_attiva"))
            Assert.Equal(0, f.Cld.OpenRecordset("SELECT * FROM suliste").Rows.Count)
        Finally
            Sql(DBTIPO.DBPRC, "DELETE FROM operat WHERE OpNome IN ('tssoc1', 'tssoc2')")
            Sql(DBTIPO.DBAZI, "DELETE FROM tabsuli", "DELETE FROM suliste", "DELETE FROM surelaz")
        End Try
    End Sub

    ''' <summary>The news of the user and of those related to the user, newest first, of the kinds asked, the first ones.</summary>
    <Fact>
    Public Sub NotizieSocial()
        Sql(DBTIPO.DBAZI, "DELETE FROM surelaz", "INSERT INTO surelaz (sur_relid, sur_opnome, sur_opnome2) VALUES (1, 'admin', 'tssoc1')",
            "INSERT INTO sunotiz (sun_id, sun_opnome, sun_tipo, sun_dtins) VALUES (1, 'admin', 'P', '2024-05-01'), (2, 'tssoc1', 'F', '2024-05-02'), (3, 'tssoc2', 'P', '2024-05-03')")
        Try
            Dim dtt As DataTable = Nothing
            Dim dttFiltri As New DataTable
            dttFiltri.Columns.Add("tipo")
            Assert.True(m.SocialGetNotizie(0, Nothing, dtt))
            Assert.Equal("2 1", Righe(dtt, "sun_id"))
            Assert.True(m.SocialGetNotizie(1, Nothing, dtt))
            Assert.Equal("2", Righe(dtt, "sun_id"))
            dttFiltri.Rows.Add("P")
            Assert.True(m.SocialGetNotizie(0, dttFiltri, dtt))
            Assert.Equal("1", Righe(dtt, "sun_id"))
        Finally
            Sql(DBTIPO.DBAZI, "DELETE FROM surelaz", "DELETE FROM sunotiz")
        End Try
    End Sub

    ''' <summary>
    ''' An internet user new to the social features gets a person of the organization in every company (role PEOP, made
    ''' once) and a relation with the user both ways; the next time nothing is made again.
    ''' </summary>
    <Fact>
    Public Sub UtenteInternetInRelazione()
        Sql(DBTIPO.DBPRC, "INSERT INTO operat (OpNome, OpAbil, OpSuTipoUser) VALUES ('tsweb', 'S', 'I')")
        Sql(DBTIPO.DBAZI, "DELETE FROM surelaz")
        Try
            Assert.True(m.SocialGetData())
            Assert.Equal("PEOP", Righe(f.Cld.OpenRecordset("SELECT tb_codruaz FROM tabruaz"), "tb_codruaz"))
            Assert.Equal("I:PEOP", Righe(f.Cld.OpenRecordset("SELECT og_tipork, og_codruaz FROM organig WHERE og_coperat = 'tsweb'"), "og_tipork", "og_codruaz"))
            Assert.True(m.SocialGetData())
            Assert.Equal("admin:tsweb tsweb:admin", Righe(f.Cld.OpenRecordset("SELECT sur_opnome, sur_opnome2 FROM surelaz ORDER BY sur_relid"), "sur_opnome", "sur_opnome2"))
        Finally
            Sql(DBTIPO.DBPRC, "DELETE FROM operat WHERE OpNome = 'tsweb'", "DELETE FROM regprop WHERE rp_nomprop = 'UtentiEsistenti'")
            Sql(DBTIPO.DBAZI, "DELETE FROM tabruaz", "DELETE FROM organig WHERE og_coperat = 'tsweb'", "DELETE FROM surelaz", "DELETE FROM tabnuma WHERE tb_numtipo = 'OG'")
        End Try
    End Sub

    ''' <summary>The values typed in a field kept per form, control and previous value, each once, offered again from the most recent.</summary>
    <Fact>
    Public Sub ValoriRecentiDiUnCampo()
        Dim strChiave As String = "AZIENDA|DITTA1|admin|BSVEBOLL|FRMVEBOLL|edConto||"
        Try
            Assert.True(m.ControlRecentsSave(strChiave, "500"))
            Assert.True(m.ControlRecentsSave(strChiave, "501"))
            Sql(DBTIPO.DBPRC, "UPDATE recents SET rt_ultagg = '2024-01-01 10:00:00'")
            Assert.True(m.ControlRecentsSave(strChiave, "500"))
            Assert.True(m.ControlRecentsSave(strChiave.Replace("edConto", "edAltro"), "9"))
            Dim strRecenti As String = ""
            Assert.True(m.ControlRecentsGet(strChiave, strRecenti))
            Assert.Equal("500,501", strRecenti)
        Finally
            Sql(DBTIPO.DBPRC, "DELETE FROM recents")
        End Try
    End Sub

    ''' <summary>A selection list of the articles of a grid: each article once, numbered, in the phase of the article.</summary>
    <Fact>
    Public Sub ListaDiSelezioneDegliArticoli()
        Sql(DBTIPO.DBAZI, "INSERT INTO artico (ar_codart, ar_descr, ar_ultfase) VALUES ('LSA1', 'Uno', 0), ('LSA2', 'Due', 3)")
        Try
            Dim dtt As New DataTable
            dtt.Columns.Add("codart")
            For Each strCod As String In {"LSA1", "LSA2", "LSA1"}
                dtt.Rows.Add(strCod)
            Next
            Assert.True(m.GeneraListaSel("DITTA1", "A", "Prova", 5, "codart", "", dtt))
            Assert.Equal("5:Prova", Righe(f.Cld.OpenRecordset("SELECT tb_codlsar, tb_deslsar FROM tablsar"), "tb_codlsar", "tb_deslsar"))
            Assert.Equal("1:LSA1:0 2:LSA2:3", Righe(f.Cld.OpenRecordset("SELECT lsa_riga, lsa_codart, lsa_fase FROM listsar WHERE lsa_codlsar = 5 ORDER BY lsa_riga"),
                                                     "lsa_riga", "lsa_codart", "lsa_fase"))
        Finally
            Sql(DBTIPO.DBAZI, "DELETE FROM artico WHERE ar_codart IN ('LSA1', 'LSA2')", "DELETE FROM tablsar", "DELETE FROM listsar")
        End Try
    End Sub

    ''' <summary>
    ''' What the session reads of the operators and the company: the users of handhelds, the picture of a user, the person of
    ''' the organization of the operator with its agent, a customized database, the provinces.
    ''' </summary>
    <Fact>
    Public Sub DatiDelloperatoreEDellaDitta()
        Sql(DBTIPO.DBPRC, "INSERT INTO operat (OpNome, OpAbil, OpPalmare) VALUES ('tspalm', 'S', 'S'), ('tspalm2', 'N', 'S')")
        Sql(DBTIPO.DBAZI, "DELETE FROM organig", "INSERT INTO organig (og_progr, og_descont, og_coperat, og_codcage) VALUES (90, 'Agente', 'admin', 4)",
            "INSERT INTO tabprov (tb_codprov, tb_desprov) VALUES ('RM', 'Roma'), ('MI', 'Milano')")
        Try
            Dim dtt As DataTable = Nothing
            Assert.True(m.GetUserPalmari(dtt))
            Assert.Equal("tspalm", Righe(dtt, "OpNome"))
            Assert.True(m.SocialSaveUserImage("admin", "immagine"))
            Assert.Equal("immagine", f.Cld.OpenRecordset("SELECT OpSuImage FROM operat WHERE OpNome = 'admin'", DBTIPO.DBPRC).Rows(0)(0))
            Dim nAgente As Integer
            Assert.Equal(90, m.RitornaCodorgaDaOpnome("DITTA1", nAgente))
            Assert.Equal(4, nAgente)
            Assert.False(m.GetPersDB(False))
            Sql(DBTIPO.DBPRC, "UPDATE release SET rel_dbpers = 'S'")
            Assert.True(m.GetPersDB(True))
            Assert.True(m.GetProvince(dtt))
            Assert.Equal("MI:Milano RM:Roma", Righe(dtt, "tb_codprov", "tb_desprov"))
        Finally
            Sql(DBTIPO.DBPRC, "DELETE FROM operat WHERE OpNome IN ('tspalm', 'tspalm2')", "UPDATE operat SET OpSuImage = NULL", "UPDATE release SET rel_dbpers = 'N'")
            Sql(DBTIPO.DBAZI, "DELETE FROM organig WHERE og_progr = 90", "DELETE FROM tabprov")
        End Try
    End Sub

    ''' <summary>The zooms of the mail: documents by type, account and reference; orders not delivered; offers by subject.</summary>
    <Fact>
    Public Sub ZoomDellaPosta()
        Dim c As CLDXXWMAI = CType(f.NuovaCld("BDXXWMAI"), CLDXXWMAI)
        Sql(DBTIPO.DBAZI, "INSERT INTO testmag (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_conto, tm_datdoc, tm_datcons, tm_riferim) VALUES " &
            "('B', 2024, 'A', 1, 8800, '2024-05-02', '2024-05-03', 'Cantiere nord'), ('B', 2024, 'A', 2, 8800, '2024-05-02', '2024-05-09', 'Sede')",
            "INSERT INTO testord (td_tipork, td_anno, td_serie, td_numord, td_conto, td_datord, td_flevas) VALUES ('R', 2024, 'A', 5, 8800, '2024-04-01', 'S'), " &
            "('R', 2024, 'A', 6, 8800, '2024-04-02', 'N')",
            "INSERT INTO testoff (td_tipork, td_anno, td_serie, td_numord, td_conto, td_datord, td_oggetto) VALUES ('!', 2024, 'A', 7, 8800, '2024-03-01', 'Fornitura pompe')")
        Try
            Assert.Equal("1", Righe(c.ZoomSedo("B", 2024, "A", 8800, 8800, "", "", "", "", "", "cantiere", "DITTA1").Tables("TESTMAG"), "tm_numdoc"))
            ' a range of dates holds its first and its last day
            Assert.Equal("1", Righe(c.ZoomSedo("B", 2024, "A", 0, 0, "", "", "2024-05-03", "2024-05-03", "", "", "DITTA1").Tables("TESTMAG"), "tm_numdoc"))
            Assert.Equal("6", Righe(c.ZoomSedo("R", 2024, "", 0, 0, "", "", "", "", "N", "", "DITTA1").Tables("TESTORD"), "td_numord"))
            Assert.Equal("7", Righe(c.ZoomSeor(0, "", 0, 0, "", "", "", "", "pompe", "DITTA1").Tables("TESTOFF"), "td_numord"))
        Finally
            Sql(DBTIPO.DBAZI, "DELETE FROM testmag", "DELETE FROM testord", "DELETE FROM testoff")
        End Try
    End Sub
End Class
