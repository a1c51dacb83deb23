' CLDLBBASE's jobs through CLD__BASE's forwarders of a CLD__MENU made as the login makes it (DbFixture).
Imports System.Data.Common
Imports SytaVan.CLE__APP

<Collection("Db")>
Public Class CldlbbaseTests
    Private ReadOnly f As DbFixture
    Private ReadOnly c As CLD__MENU

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        ' The CLD__MENU the fixture built, as at login; every forwarder under test is called on
        ' it.
        c = fix.Cld
    End Sub

    ''' <summary>
    ''' Reads into a DataTable. Unlike the execute calls, it defaults to the company database
    ''' (DBAZI).
    ''' </summary>
    Private Function Leggi(ByVal strSQL As String, Optional ByVal tipoDb As DBTIPO = DBTIPO.DBAZI) As DataTable
        Return c.OpenRecordset(strSQL, tipoDb)
    End Function

    <Fact>
    Public Sub ImpostazioniPerUtenteEDitta()
        ' A new directory prog/form/. takes the flags of its second level: "NS." = per user, per company.
        c.SaveSettingBusDitt("DITTA1", "BSHATEST", "FRMHA", ".", "Size", "10", " ", "NS.", "NS.", "NN.")
        ' Saving again with "NN." does not change those flags. The 12 replaces the 10 in the same
        ' slot, as the DITTA2 read and the read as user "altro" show.
        c.SaveSettingBusDitt("DITTA1", "BSHATEST", "FRMHA", ".", "Size", "12", " ", "NN.", "NN.", "NN.")
        ' The last argument is the value returned when nothing is stored.
        Assert.Equal("12", c.GetSettingBusDitt("DITTA1", "BSHATEST", "FRMHA", ".", "Size", "", " ", "def"))
        Assert.Equal("def", c.GetSettingBusDitt("DITTA2", "BSHATEST", "FRMHA", ".", "Size", "", " ", "def"))
        Dim dtt As DataTable = Nothing
        ' This overload lists every entry of the directory for the company. One row holding 12
        ' shows the second save updated the entry rather than adding one.
        Assert.True(c.GetSettingBusDitt("DITTA1", "BSHATEST", "FRMHA", ".", " ", dtt))
        Assert.Equal(1, dtt.Rows.Count)
        Assert.Equal("12", dtt.Rows(0)("rp_valprop").ToString)
        ' The same key read as another user gives the default. The Finally puts the user back.
        f.App.User.Nome = "altro"
        Try
            Assert.Equal("def", c.GetSettingBusDitt("DITTA1", "BSHATEST", "FRMHA", ".", "Size", "", " ", "def"))
        Finally
            f.App.User.Nome = "admin"
        End Try
        ' a directory shared by all (no flags) is read the same by any company
        c.SaveSettingBus("OPZIONI", ".", ".", "HaProva", "S", " ", "NNN", "NNN", "NNN")
        ' Stored under OPZIONI with NNN flags, the value is read back unchanged from DITTA2.
        Assert.Equal("S", c.GetSettingBusDitt("DITTA2", "OPZIONI", ".", ".", "HaProva", "", " ", "N"))
    End Sub

    <Fact>
    Public Sub NumeratoriPerDittaEGenerali()
        ' With no counter row yet, reading without the flag gives 0 and with it gives 1.
        Assert.Equal(0, c.LegNuma("DITTA1", "HA", " ", 0, False))
        ' The flagged read does not store its result, as the reads after DelNuma show.
        Assert.Equal(1, c.LegNuma("DITTA1", "HA", " ", 0, True))
        ' AggNuma stores the number given and returns it.
        Assert.Equal(1, c.AggNuma("DITTA1", "HA", " ", 0, 1, False, False, "", Nothing))
        Assert.Equal(2, c.AggNuma("DITTA1", "HA", " ", 0, 2, False, False, "", Nothing))
        ' Counters are kept per company, so DITTA2 still starts at 1.
        Assert.Equal(1, c.LegNuma("DITTA2", "HA", " ", 0, True))
        ' freeing the last number moves the counter back, freeing another one does not
        c.DelNuma("DITTA1", "HA", " ", 0, 1, Nothing)
        Assert.Equal(3, c.LegNuma("DITTA1", "HA", " ", 0, True))
        c.DelNuma("DITTA1", "HA", " ", 0, 2, Nothing)
        Assert.Equal(2, c.LegNuma("DITTA1", "HA", " ", 0, True))
        ' The general counters take no company. A different third argument keeps a separate
        ' counter, so 6 still starts at 1.
        Assert.Equal(1, c.LegNumg("HG", " ", 5, True))
        ' 7 is above the stored value, so it is stored and returned, and the next number becomes
        ' 8.
        Assert.Equal(7, c.AggNumg("HG", " ", 5, 7, True, False, "", Nothing))
        Assert.Equal(8, c.LegNumg("HG", " ", 5, True))
        Assert.Equal(1, c.LegNumg("HG", " ", 6, True))
    End Sub

    <Fact>
    Public Sub AggNumaControllaNonRiassegnaUnNumeroUsato()
        Dim strMsg As String = ""
        ' With the check on, 5 is stored with no message.
        c.AggNuma("DITTA1", "HC", " ", 0, 5, True, False, strMsg, Nothing)
        Assert.Equal("", strMsg)
        ' 4 is below the stored 5, so with the check on it is not reassigned. The call returns 6
        ' and puts "|4|" in strMsg.
        Assert.Equal(6, c.AggNuma("DITTA1", "HC", " ", 0, 4, True, False, strMsg, Nothing))
        Assert.Contains("|4|", strMsg)
        ' A higher number is accepted, and the call clears the "|4|" left in strMsg.
        Assert.Equal(9, c.AggNuma("DITTA1", "HC", " ", 0, 9, True, False, strMsg, Nothing))
        Assert.Equal("", strMsg)
        ' without the check the number given is stored even if lower
        Assert.Equal(3, c.AggNuma("DITTA1", "HC", " ", 0, 3, False, False, strMsg, Nothing))
        Assert.Equal(4, c.LegNuma("DITTA1", "HC", " ", 0, False))
    End Sub

    <Fact>
    Public Sub TabellaSempliceScriveLeggeECancella()
        Dim dtt As DataTable = Nothing
        Dim strDes As String = ""
        ' The structure comes back as an empty DataTable. The database defaults then applied give
        ' a new row codditt DITTA1 before any value is set.
        c.GetTableStructure("tabumis", False, dtt)
        c.SetTableDefaultValueFromDB("tabumis", dtt.TableName, dtt.DataSet)
        Dim dtr As DataRow = dtt.Rows.Add()
        Assert.Equal("DITTA1", dtr("codditt").ToString)
        dtr("tb_codumis") = "HA" : dtr("tb_desumis") = "Prova"
        ' Writes the table's pending rows. BSHATUMI is the program name that later shows up in
        ' actlog's al_nomprog.
        c.ScriviTabellaSemplice("DITTA1", "TABUMIS", dtt, "BSHATUMI", "TABUMIS", "Unità")
        ' ValCodiceDb looks the code up in the given company's table and returns its description
        ' in strDes. DITTA2 does not have it.
        Assert.True(c.ValCodiceDb("HA", "DITTA1", "TABUMIS", "S", strDes))
        Assert.Equal("Prova", strDes)
        Assert.False(c.ValCodiceDb("HA", "DITTA2", "TABUMIS", "S"))

        Dim ds As DataSet = Nothing
        ' Reads back by filter into a new DataSet, in a table named after the second argument.
        c.LeggiTabellaSemplice("DITTA1", "TABUMIS", ds, False, "tb_codumis = 'HA'")
        Dim dttLetta As DataTable = ds.Tables("TABUMIS")
        Assert.Equal(1, dttLetta.Rows.Count)
        dttLetta.Rows(0)("tb_desumis") = "Prova2"
        c.ScriviTabellaSemplice("DITTA1", "TABUMIS", dttLetta, "BSHATUMI", "TABUMIS", "Unità")
        c.ValCodiceDb("HA", "DITTA1", "TABUMIS", "S", strDes)
        Assert.Equal("Prova2", strDes)
        ' Delete only marks the row; the next write removes it from the database.
        dttLetta.Rows(0).Delete()
        c.ScriviTabellaSemplice("DITTA1", "TABUMIS", dttLetta, "BSHATUMI", "TABUMIS", "Unità")
        Assert.False(c.ValCodiceDb("HA", "DITTA1", "TABUMIS", "S"))

        ' There is one log row per write, in order, giving "IAC" for the insert, the change and
        ' the delete. The delete's row carries a WHERE built from the company and the key.
        Dim dttLog As DataTable = Leggi("SELECT al_tipoop, al_sqlwhere FROM actlog WHERE al_nomprog = 'BSHATUMI' ORDER BY rowid", DBTIPO.DBPRC)
        Assert.Equal("IAC", String.Concat(dttLog.Rows.Cast(Of DataRow).Select(Function(r) r("al_tipoop").ToString)))
        Assert.Equal(" WHERE codditt = 'DITTA1' AND tb_codumis = 'HA'", dttLog.Rows(2)("al_sqlwhere").ToString)
    End Sub

    <Fact>
    Public Sub QueryDaUnaRigaEDitte()
        Dim dtt As New DataTable
        dtt.Columns.Add("codditt", GetType(String)) : dtt.Columns.Add("ar_codart", GetType(String))
        dtt.Columns.Add("ar_descr", GetType(String)) : dtt.Columns.Add("xx_nota", GetType(String))
        ' The key holds a quote. The built INSERT succeeds and ValCodiceDb then finds the code, so
        ' the quote reaches the database escaped.
        Dim dtr As DataRow = dtt.Rows.Add("DITTA1", "HA'1", "Art", "fuori")
        Dim strDes As String = ""
        c.Execute("INSERT INTO artico " & c.GetQueryInsertField(dtt, "ar_") & " VALUES " & c.GetQueryInsertValue(dtt, dtr, "ar_"), DBTIPO.DBAZI)
        Assert.True(c.ValCodiceDb("HA'1", "DITTA1", "ARTICO", "S", strDes))
        Assert.Equal("Art", strDes)
        dtr("ar_descr") = "Art2"
        ' The SET list is built from the row's current values. The WHERE is written by hand, with
        ' the quote doubled.
        c.Execute("UPDATE artico SET " & c.GetQueryUpdate(dtt, dtr, "ar_") & " WHERE codditt = 'DITTA1' AND ar_codart = 'HA''1'", DBTIPO.DBAZI)
        c.ValCodiceDb("HA'1", "DITTA1", "ARTICO", "S", strDes)
        Assert.Equal("Art2", strDes)

        ' artico counts as split by company; tabinsg does not, nor does regprop when passed with
        ' False.
        Assert.True(c.IsPerDitta(True, "artico"))
        Assert.False(c.IsPerDitta(True, "tabinsg"))
        Assert.False(c.IsPerDitta(False, "regprop"))
        Dim strUnica As String = ""
        ' The test database holds one company, so the check returns False and gives back that
        ' company in strUnica.
        Assert.False(c.IsDbMultiDitta(strUnica))
        Assert.Equal("DITTA1", strUnica)
        ' a failed check gives the database's own error
        c.Execute("ALTER TABLE tabanaz RENAME TO tabanazha", DBTIPO.DBAZI)
        Try
            Assert.Contains("no such table: tabanaz", Assert.Throws(Of NTSException)(Function() c.IsDbMultiDitta(strUnica)).Message)
        Finally
            c.Execute("ALTER TABLE tabanazha RENAME TO tabanaz", DBTIPO.DBAZI)
        End Try
        Dim strSQL As String = ""
        ' The translated clause runs against the database and matches the one row written above.
        c.TraduciWhere("isnull(ar_descr, '') = 'Art2'", strSQL)
        Assert.Equal(1, Leggi("SELECT * FROM artico WHERE " & strSQL).Rows.Count)
        ' A semicolon list becomes a quoted, comma-separated list. An empty list falls back to the
        ' company passed.
        Assert.Equal("'A', 'B'", c.CorreggiFiltroDitteGruppoPerQuery("DITTA1", "A;B"))
        Assert.Equal("'DITTA1'", c.CorreggiFiltroDitteGruppoPerQuery("DITTA1", ""))
    End Sub

    <Fact>
    Public Sub IdDiIstanzaDelleTabelleDiLavoro()
        c.Execute("CREATE TABLE hainst (instid INTEGER)", DBTIPO.DBPRC)
        ' Two calls in a row hand out consecutive ids for the same table.
        Dim id1 As Integer = c.GetTblInstId("HAINST", True)
        Dim id2 As Integer = c.GetTblInstId("HAINST", True)
        Assert.Equal(id1 + 1, id2)
        c.Execute("INSERT INTO hainst VALUES (" & id1 & ")", DBTIPO.DBPRC)
        c.Execute("INSERT INTO hainst VALUES (" & id2 & ")", DBTIPO.DBPRC)
        ' Resetting id1 deletes only the hainst rows of id1 and its tblinstid entry, which is kept
        ' under the lower-case table name. The next id still follows id2, so the freed id is not
        ' handed out again.
        c.ResetTblInstId("HAINST", True, id1)
        Assert.Equal(1, Leggi("SELECT * FROM hainst", DBTIPO.DBPRC).Rows.Count)
        Assert.Equal(0, Leggi("SELECT * FROM tblinstid WHERE ti_nomtab = 'hainst' AND ti_instid = " & id1, DBTIPO.DBPRC).Rows.Count)
        Assert.Equal(id2 + 1, c.GetTblInstId("HAINST", True))
    End Sub

    <Fact>
    Public Sub StoricoDopoUnaRigaCancellata()
        Dim ds As New DataSet
        Dim dtt As DataTable = ds.Tables.Add("ORDINI")
        dtt.Columns.Add("codice") : dtt.Columns.Add("descr")
        dtt.PrimaryKey = New DataColumn() {dtt.Columns(0)}
        ' AcceptChanges leaves both rows unchanged before the history copy is made.
        dtt.Rows.Add("A", "uno") : dtt.Rows.Add("B", "due") : ds.AcceptChanges()
        ' Afterwards the DataSet also holds a table named ORDINI_STORICO.
        c.StoricizzaTabelleSuDataSet(ds)
        dtt.Rows(0).Delete()
        ' After A is deleted and the changes are applied, the history table holds only B.
        Assert.True(c.ApplicaModificheSuTabelleStoricizzate(ds))
        Assert.Equal("B", ds.Tables("ORDINI_STORICO").Select().Single()("codice"))
    End Sub

    <Fact>
    Public Sub ActivityLogEDataUltimoAggiornamento()
        ' The assert below shows where each argument lands: al_database, al_codditt, al_desogglog,
        ' al_tipoop and al_nomepc. al_opnome comes from the current user, admin.
        c.ScriviActLogAccesso("AZIENDA", "DITTA1", "Accesso HA", "LIN", "PCHA")
        ' Outside a transaction, al_progtrans is stored as 0.
        c.ScriviActLog("DITTA1", "BSHALOG", "ARTICO", "artico", " WHERE ar_codart = 'X'", "A", "D", "modifica", False)
        Dim dtt As DataTable = Leggi("SELECT * FROM actlog WHERE al_desogglog IN ('Accesso HA', 'modifica') ORDER BY rowid", DBTIPO.DBPRC)
        Assert.Equal(2, dtt.Rows.Count)
        Assert.Equal("LIN|PCHA|admin|AZIENDA|DITTA1", String.Join("|", {dtt.Rows(0)("al_tipoop"), dtt.Rows(0)("al_nomepc"), dtt.Rows(0)("al_opnome"), dtt.Rows(0)("al_database"), dtt.Rows(0)("al_codditt")}))
        Assert.Equal("BSHALOG|ARTICO|artico| WHERE ar_codart = 'X'|A|D|0", String.Join("|", {dtt.Rows(1)("al_nomprog"), dtt.Rows(1)("al_nomogglog"), dtt.Rows(1)("al_nomtab"), dtt.Rows(1)("al_sqlwhere"), dtt.Rows(1)("al_tipoop"), dtt.Rows(1)("al_tipoogg"), dtt.Rows(1)("al_progtrans")}))
        Assert.True(Math.Abs((CLN__STD.NTSCDate(dtt.Rows(1)("al_data")) - Now).TotalMinutes) < 5)
        ' The date is kept as a company setting under DATAULTAGG, the upper-cased table name and
        ' DataUltAgg, so DITTA2 has none.
        c.ScriviDataUltAgg("DITTA1", "artico", "2024-01-01", Nothing)
        Assert.Equal("2024-01-01", c.GetSettingBusDitt("DITTA1", "DATAULTAGG", "ARTICO", ".", "DataUltAgg", "", " ", ""))
        Assert.Equal("", c.GetSettingBusDitt("DITTA2", "DATAULTAGG", "ARTICO", ".", "DataUltAgg", "", " ", ""))
    End Sub

    <Fact>
    Public Sub CacheAvvisataSoloPerLeTabelleInCache()
        f.App.bDSShared = True
        ' Only the tables named in this list update Recent/DBCacheDateUpd. The list is matched
        ' whatever the case and despite the ", " separator, so TABUMIS counts and artico does not.
        f.App.strDSShared = "tabanaz, tabumis"
        Try
            c.DBCacheAggDBCacheDate("artico")
            Assert.Equal("", c.GetSettingBus("Recent", ".", ".", "DBCacheDateUpd", "", " ", ""))
            c.DBCacheAggDBCacheDate("TABUMIS")
            ' as CLE__MENU.timerDSCache_Elapsed reads it
            Dim dt As Date = CLN__STD.NTSCDate(c.GetSettingBus("Recent", ".", ".", "DBCacheDateUpd", "", " ", ""))
            Assert.True(Math.Abs((dt - Now).TotalMinutes) < 5)
        Finally
            f.App.bDSShared = False
        End Try
    End Sub

    <Fact>
    Public Sub ValuteCambiEIva()
        ' VAT code 922 at 22%. Currency 90 carries the 3 and 4 that TrovaNdec and TrovaNdecSuPrzUn
        ' return later when NdecDaTabvalu is on.
        c.Execute("INSERT INTO tabciva VALUES (922, 'Iva 22', 22)", DBTIPO.DBAZI)
        c.Execute("INSERT INTO tabvalu VALUES (90, 'USD', 3, 4)", DBTIPO.DBAZI)
        Assert.Equal(22D, c.AliquotaIva(922))
        ' 100.5 × 22% = 22.11, rounded to 2 decimals.
        Assert.Equal(22.11D, c.CalcolaIva(100.5D, 922, 2))
        Dim dImp, dIva As Decimal
        ' Splits 122 gross into 100 taxable and 22 tax.
        c.Scorporo(122D, 922, dImp, dIva, 2)
        Assert.Equal("100/22", dImp & "/" & dIva)

        c.AggiornaCambio(90, New Date(2024, 1, 2).ToShortDateString, 1.1D, False)
        ' A second rate on the same date with False does not overwrite the first, so 1.1 is the
        ' rate found a week later. Before any rate, the lookup gives 0.
        c.AggiornaCambio(90, New Date(2024, 1, 2).ToShortDateString, 1.2D, False)
        Assert.Equal(1.1D, c.CercaCambioDiOggi(90, New Date(2024, 1, 9).ToShortDateString))
        Assert.Equal(0D, c.CercaCambioDiOggi(90, New Date(2024, 1, 1).ToShortDateString))
        ' With True the stored rate is replaced by 1.25. The rate set on day 10 applies from then
        ' on.
        c.AggiornaCambio(90, New Date(2024, 1, 2).ToShortDateString, 1.25D, True)
        c.AggiornaCambio(90, New Date(2024, 1, 10).ToShortDateString, 2D, False)
        Assert.Equal(1.25D, c.CercaCambioDiOggi(90, New Date(2024, 1, 9).ToShortDateString))
        Assert.Equal(2D, c.CercaCambioDiOggi(90, New Date(2024, 1, 15).ToShortDateString))

        Dim dCambio As Decimal = 0
        ' 125 at rate 1.25 gives 100, and the rate used comes back in dCambio. ConvImpValuta goes
        ' the other way, 100 to 125.
        Assert.Equal(100D, c.ConvImpEur(False, 125D, 90, New Date(2024, 1, 3), dCambio))
        Assert.Equal(1.25D, dCambio)
        Assert.Equal(125D, c.ConvImpValuta("DITTA1", False, 100D, 90, New Date(2024, 1, 3), 0D))
        Dim bCancel As Boolean = False
        ' For a date before any rate, the result is 0 and bCancel is set.
        Assert.Equal(0D, c.ConvImpValuta("DITTA1", False, 100D, 90, New Date(2023, 12, 31), 0D, bCancel))
        Assert.True(bCancel)

        ' decimals: of the account currency, or of the currency table with the NdecDaTabvalu option
        Assert.Equal(f.App.NDecImporti, c.TrovaNdec(90))
        f.App.NdecDaTabvalu = True
        Try
            Assert.Equal(3, c.TrovaNdec(90))
            Assert.Equal(4, c.TrovaNdecSuPrzUn(90))
            ' 33.3333 × 1.25 = 41.666625, rounded to the currency's 3 decimals gives 41.667.
            Assert.Equal(41.667D, c.ConvImpValuta("DITTA1", False, 33.3333D, 90, New Date(2024, 1, 3), 0D))
        Finally
            f.App.NdecDaTabvalu = False
        End Try
    End Sub

    <Fact>
    Public Sub RicercheDiContiEserciziEAnagrafiche()
        ' Two accounts share the VAT number 0123 but differ in type, so the type picks between
        ' them.
        c.Execute("INSERT INTO anagra (codditt, an_conto, an_tipo, an_descr1, an_pariva, an_codfis, an_codanag, an_codcontr) VALUES " &
                  "('DITTA1', 90001, 'C', 'Cliente', '0123', 'CF1', 7, 55), ('DITTA1', 90002, 'F', 'Fornitore', '0123', 'CF2', 0, 0)", DBTIPO.DBAZI)
        Assert.Equal(90001, c.TrovaContoCFDaPivaCodfisAnagen("DITTA1", "C", "0123", "", 0))
        Assert.Equal(90002, c.TrovaContoCFDaPivaCodfisAnagen("DITTA1", "F", "0123", "", 0))
        Assert.Equal(90002, c.TrovaContoCFDaPivaCodfisAnagen("DITTA1", "F", "", "CF2", 0))
        ' The number 9999 matches no account, yet the anagraphic code 7 in the last argument still
        ' finds 90001.
        Assert.Equal(90001, c.TrovaContoCFDaPivaCodfisAnagen("DITTA1", "C", "9999", "", 7))
        Assert.Equal(0, c.TrovaContoCFDaPivaCodfisAnagen("DITTA2", "C", "0123", "", 0))
        Assert.Equal(90001, c.TrovaContoDaCodcontr("DITTA1", 55))
        ' With account 0 the lookup goes by the code 55. A non-zero account is returned as given.
        Assert.Equal(90001, c.TrovaContoDaContrEConto("DITTA1", 55, 0))
        Assert.Equal(123, c.TrovaContoDaContrEConto("DITTA1", 55, 123))
        Assert.Equal("F", c.RitornaTipoConto(90002, "DITTA1"))

        c.Execute("INSERT INTO operat (OpNome, OpSumail) VALUES ('hatest', 'ha@prova.it')", DBTIPO.DBPRC)
        Assert.Equal("ha@prova.it", c.GetEmailBusUser("DITTA1", "hatest"))

        c.Execute("INSERT INTO esercizi VALUES ('DITTA1', 2024, '2024-01-01', '2024-12-31')", DBTIPO.DBAZI)
        Dim nEs As Integer, dttEs As DataTable = Nothing
        ' The last day of the year still falls in 2024. With 2023 given, the date is checked
        ' against that year, which does not exist.
        Assert.True(c.EscompFromDate("DITTA1", New Date(2024, 12, 31), nEs, dttEs))
        Assert.Equal(2024, nEs)
        Assert.True(c.DataInEsercizio("DITTA1", New Date(2024, 6, 1)))
        Assert.False(c.DataInEsercizio("DITTA1", New Date(2025, 1, 1)))
        Assert.False(c.DataInEsercizio("DITTA1", New Date(2024, 6, 1), 2023))

        c.Execute("INSERT INTO tabumis VALUES ('DITTA1', 'HZ', 'Hertz'), ('DITTA2', 'HY', 'Altra')", DBTIPO.DBAZI)
        Dim dtt As DataTable = Nothing
        ' Only DITTA1's units are loaded; the DITTA2 row is left out.
        Assert.True(c.CaricaUmMis("DITTA1", dtt))
        Assert.Equal(1, dtt.Select("tb_codumis = 'HZ'").Length)
        Assert.Equal(0, dtt.Select("codditt <> 'DITTA1'").Length)
        Assert.True(c.GetBusRelease(dtt))
        ' dtt is reused for the release row, whose rel_maior is 21 in the test database.
        Assert.Equal(21, CInt(dtt.Rows(0)("rel_maior")))
        ' chronological register numbers run per year
        Assert.Equal(1, c.LegAggRegcDitt("DITTA1", New Date(2031, 5, 1).ToShortDateString))
        Assert.Equal(2, c.LegAggRegcDitt("DITTA1", New Date(2031, 5, 2).ToShortDateString))
        Assert.Equal(1, c.LegAggRegcDitt("DITTA1", New Date(2032, 1, 1).ToShortDateString))
    End Sub

    <Fact>
    Public Sub DocumentoBloccatoDaUnAltraSessione()
        ' The two times stand for two sessions of the same user.
        Dim t1 As New Date(2024, 1, 1, 10, 0, 0), t2 As New Date(2024, 1, 1, 11, 0, 0)
        Dim strMsg As String = ""
        ' Locks DITTA1 number 1 for the session of t1.
        c.DocumentLockAdd("DITTA1", t1, "A", 2024, " ", 1, 0)
        Assert.True(c.DocumentLockCheck("DITTA1", t1, "A", 2024, " ", 1, 0, strMsg))
        ' The other session is refused, and strMsg names admin as the holder.
        Assert.False(c.DocumentLockCheck("DITTA1", t2, "A", 2024, " ", 1, 0, strMsg))
        Assert.Contains("admin", strMsg)
        ' Another number, or another company, is not covered by the lock.
        Assert.True(c.DocumentLockCheck("DITTA1", t2, "A", 2024, " ", 2, 0, strMsg))
        Assert.True(c.DocumentLockCheck("DITTA2", t2, "A", 2024, " ", 1, 0, strMsg))
        ' After the t1 lock is removed, the t2 session passes and strMsg is cleared.
        c.DocumentLockRemove("DITTA1", t1)
        Assert.True(c.DocumentLockCheck("DITTA1", t2, "A", 2024, " ", 1, 0, strMsg))
        Assert.Equal("", strMsg)
    End Sub

    <Fact>
    Public Sub TransazioneNumeraELeggeEScriveSuAltreConnessioni()
        ' Inside ApriTrans/ChiudiTrans the numbering runs on the transaction's connection, while
        ' the table structure (own connection) and the activity log (other database) run beside it.
        Dim strData As String = New Date(2040, 1, 1).ToShortDateString
        ' ApriDB opens a connection just for this test; the Finally closes it.
        Dim cn As DbConnection = c.ApriDB(DBTIPO.DBAZI)
        Try
            c.ApriTrans(cn)
            ' The register number is read and advanced on the transaction's connection.
            Assert.Equal(1, c.LegAggRegcDitt("DITTA1", strData, cn))
            Assert.True(c.IsPerDitta(True, "tabnuma"))
            c.ScriviActLog("DITTA1", "BSHATRAN", "TABNUMA", "tabnuma", "", "A", "D", "annullata", False)
            ' The rollback undoes the numbering, so the next transaction gets 1 again. The
            ' activity log row lives in the other database and stays.
            c.AnnullaTrans()
            c.ApriTrans(cn)
            Assert.Equal(1, c.LegAggRegcDitt("DITTA1", strData, cn))
            ' Log rows count from 1 within each transaction.
            c.ScriviActLog("DITTA1", "BSHATRAN", "TABNUMA", "tabnuma", "", "A", "D", "confermata", False)
            c.ScriviActLog("DITTA1", "BSHATRAN", "TABNUMA", "tabnuma", "", "A", "D", "confermata", False)
            c.ChiudiTrans()
        Finally
            ' If an assert fails inside the transaction, it is rolled back so the shared object
            ' does not stay in one.
            If c.IsInTrans Then c.AnnullaTrans()
            cn.Close()
        End Try
        c.ScriviActLog("DITTA1", "BSHATRAN", "TABNUMA", "tabnuma", "", "A", "D", "dopo", False)
        ' Only the committed transaction advanced the register, so the next number is 2.
        Assert.Equal(2, c.LegAggRegcDitt("DITTA1", strData))
        Dim dtt As DataTable = Leggi("SELECT al_progtrans FROM actlog WHERE al_nomprog = 'BSHATRAN' ORDER BY rowid", DBTIPO.DBPRC)
        ' The rolled-back row gets 1, the two committed rows get 1 and 2, and the row written
        ' outside any transaction gets 0.
        Assert.Equal("1120", String.Concat(dtt.Rows.Cast(Of DataRow).Select(Function(r) r("al_progtrans").ToString)))
    End Sub
End Class
