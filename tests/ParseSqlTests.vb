' CLN__STD.ParseSql on the SQL the data classes build, run on the SQLite databases create.sh makes.
Imports System.Runtime.InteropServices
Imports SytaVan.CLE__APP

<Collection("Db")>
Public Class ParseSqlTests
    Private ReadOnly f As DbFixture

    Public Sub New(ByVal fix As DbFixture)
        f = fix
    End Sub

    'glibc reads TZ again only on tzset (SQLite's 'localtime' goes through localtime_r)
    <DllImport("libc")>
    Private Shared Sub tzset()
    End Sub

    Private Shared Sub FusoOrario(ByVal strTz As String)
        Environment.SetEnvironmentVariable("TZ", strTz)
        TimeZoneInfo.ClearCachedData()
        tzset()
    End Sub

    Private Sub Sql(ByVal ParamArray arSQL() As String)
        For Each strSQL As String In arSQL
            f.Cld.Execute(strSQL)
        Next
    End Sub

    ''' <summary>
    ''' CLD__MENU: the session row (text in quotes kept as it is, GETDATE the local time of a
    ''' server that is not on UTC), the conversations (WITH (NOLOCK)), the lead autocomplete that
    ''' joins description and alternative code with + ISNULL, and the future availability
    ''' (DATEADD(day, n, GETDATE())).
    ''' </summary>
    <Fact>
    Public Sub QueryDelMenu()
        Dim c As CLD__MENU = CType(f.NuovaCld("BD__MENU"), CLD__MENU)
        Dim strTzPrima As String = Environment.GetEnvironmentVariable("TZ")
        Dim strChilds As String = "BNMGARTI  (Articoli)" & vbCrLf & "BNVEBOLL"
        FusoOrario("Asia/Kolkata")
        Try
            Assert.True(c.AggPrcConness(f.App, "TSPARSE", strChilds, "", ""))
            Dim r As DataRow = c.OpenRecordset("SELECT cn_childs, cn_ultagg FROM conness WHERE cn_pc = 'TSPARSE'", DBTIPO.DBPRC).Rows(0)
            Assert.Equal(strChilds, r("cn_childs"))
            Assert.InRange(CLN__STD.NTSCDate(r("cn_ultagg")), Date.Now.AddMinutes(-2), Date.Now)
        Finally
            FusoOrario(strTzPrima)
        End Try

        Sql("DELETE FROM emails", "DELETE FROM emaildes",
            "INSERT INTO emails (em_id, em_tipo, em_ogprogr, em_dtorsent) VALUES (1, 'S', 7, '2024-05-02 10:00:00')",
            "INSERT INTO emaildes (emd_id, emd_riga, emd_tipodes, emd_opdest) VALUES (1, 1, 'B', 'admin')")
        Dim dtt As DataTable = Nothing
        Assert.True(c.SocialGetMessaggi(dtt))
        Assert.Equal(7, CLN__STD.NTSCInt(dtt.Rows.Cast(Of DataRow).Single()("ID")))

        Sql("DELETE FROM leads",
            "INSERT INTO leads (le_codlead, le_descr1, le_descr2, le_coddest) VALUES (1234, 'Rossi', 'Mario', 20)",
            "INSERT INTO leads (le_codlead, le_descr1) VALUES (1235, 'Rossini')")
        Dim nPrima As Integer = f.App.oGvar.nAutocompleteAnagraSuCod
        f.App.oGvar.nAutocompleteAnagraSuCod = CLD__MENU.enumTipoRicercaAnagra.InDescrizione1ConcNelCodAlt
        Try
            Dim ds As New DataSet
            Assert.True(c.GetDataAutocompletamento("DITTA1", "LEADS", "ssiMar", False, "", ds))
            Dim rl As DataRow = ds.Tables("LEADS").Rows.Cast(Of DataRow).Single()
            Assert.Equal("1234.20|RossiMario", rl("tb_cod").ToString & "|" & rl("tb_desc").ToString)
        Finally
            f.App.oGvar.nAutocompleteAnagraSuCod = nPrima
        End Try

        ' Stock 10; ordered 5 in two days, 4 in ten days, 2 overdue since yesterday.
        Sql("DELETE FROM artpro", "DELETE FROM tabmaga", "DELETE FROM movord", "DELETE FROM keyord",
            "INSERT INTO artpro (ap_codart, ap_magaz, ap_esist) VALUES ('A1', 1, 10)",
            "INSERT INTO tabmaga (tb_codmaga, tb_desmaga) VALUES (1, 'Centrale')")
        For Each o As Integer() In {New Integer() {1, 5, 2}, New Integer() {2, 4, 10}, New Integer() {3, 2, -1}}
            Sql("INSERT INTO movord (mo_tipork, mo_anno, mo_serie, mo_numord, mo_riga, mo_quant) VALUES ('O', 2024, 'A', 1, " & o(0) & ", " & o(1) & ")",
                "INSERT INTO keyord (ko_tipork, ko_anno, ko_serie, ko_numord, ko_riga, ko_codart, ko_magaz, ko_datcons, ko_ordin) VALUES ('O', 2024, 'A', 1, " & o(0) & ", 'A1', 1, " & CLN__STD.CDataSQL(Date.Today.AddDays(o(2))) & ", 1)")
        Next
        Assert.True(c.GetDisponFutura("DITTA1", "A1", 0, dtt))
        With dtt.Rows(0)
            Assert.Equal("Centrale 10 2 15 15 19 19", String.Join(" ", .Item("Descr. magaz."), .Item("Esistenza"), .Item("Scaduto"), .Item("Dispon 3 gg"), .Item("Dispon 7 gg"), .Item("Dispon 14 gg"), .Item("Dispon 365 gg")))
        End With
    End Sub

    ''' <summary>
    ''' The deletion of an advance's journal entry (CLDLBMENU.CancellaRegistrazione): UPDATE testmag ... FROM prinot INNER JOIN
    ''' testmag on the entry's date and number (tm_datregef, tm_numregef), and DELETE priana2 without FROM.
    ''' </summary>
    <Fact>
    Public Sub CancellazioneDiUnAnticipo()
        Dim cld As CLDLBMENU = CType(f.NuovaCld("BDLBMENU"), CLDLBMENU)
        Sql("INSERT INTO tabpecg (tb_codpecg) VALUES (1)",
            "INSERT INTO prinot (pn_datreg, pn_numreg, pn_riga, pn_conto, pn_tmtipork, pn_tmtipreg) VALUES ('2024-04-02', 8, 1, 100, 'C', 'F')",
            "INSERT INTO testmag (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_flcont, tm_datregef, tm_numregef) VALUES ('C', 2024, 'A', 4, 'S', '2024-04-02', 8), " &
            "('C', 2024, 'A', 5, 'S', '2024-04-02', 9)",
            "INSERT INTO priana2 (pa2_progr, pa2_datreg, pa2_numreg) VALUES (4, '2024-04-02', 8), (5, '2024-04-02', 9)")
        Try
            Assert.True(cld.CancellaRegistrazione("DITTA1", New Date(2024, 4, 2).ToShortDateString, 8, "N", False))
            Assert.Equal("4:N:0 5:S:9", String.Join(" ", f.Cld.OpenRecordset("SELECT tm_numdoc, tm_flcont, tm_numregef FROM testmag ORDER BY tm_numdoc").Rows.Cast(Of DataRow).Select(
                Function(r) String.Join(":", r.ItemArray))))
            Assert.Equal(5, CLN__STD.NTSCInt(f.Cld.OpenRecordset("SELECT pa2_progr FROM priana2").Rows.Cast(Of DataRow).Single()(0)))
        Finally
            Sql("DELETE FROM tabpecg", "DELETE FROM prinot", "DELETE FROM testmag", "DELETE FROM priana2")
        End Try
    End Sub

    ''' <summary>Files linked to a document (CLDLBMENU): found by LEFT(ao_redattore, 9), the "_save.pdf" ones deleted by RIGHT(ao_nomedoc, 9).</summary>
    <Fact>
    Public Sub AllegatiDelDocumento()
        Dim cld As CLDLBMENU = CType(f.NuovaCld("BDLBMENU"), CLDLBMENU)
        Sql("DELETE FROM allole")
        For Each strNome As String In {"offerta.pdf", "Offerta_Save.PDF"}
            Assert.True(cld.SalvaAllole("DITTA1", "O", 0, "", "O", 2024, "A", 7, 0, 0, 0, "", "Offerta", "/doc", strNome, "O", 0, 0, 0, 0, 0))
        Next
        Dim ds As New DataSet
        Assert.True(cld.GetAllole("DITTA1", "O", "O", "offerta.pdf", "", 0, 0, 0, "O", 2024, "A", 7, "", 0, 0, ds))
        Assert.Equal(1, ds.Tables("ALLOLE").Rows.Count)

        Assert.True(cld.CancellaAllolePDF("DITTA1", "O", "O", 2024, "A", 7, 0, "O"))
        Assert.Equal("offerta.pdf", f.Cld.OpenRecordset("SELECT ao_nomedoc FROM allole").Rows.Cast(Of DataRow).Single()(0))
    End Sub
End Class
