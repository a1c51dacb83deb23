' CLDLBMENU (BDLBMENU) price lookups on price rows the test writes, and CLD__MENU.GeneraListaSel grouping with CLEGROUPBY.NTSGroupBy.
<Collection("Db")>
Public Class CldlbmenuTests
    Private ReadOnly f As DbFixture
    Private ReadOnly cld As CLDLBMENU
    Private ReadOnly dtGiugno As New Date(2024, 6, 15)

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        cld = CType(f.NuovaCld("BDLBMENU"), CLDLBMENU)
        ' Article ART1 in list 1: 10 until June 2024, 12 from July; account 5 has its own price 9
        ' and, for its destination 2, 7.
        For Each strSQL As String In {"DELETE FROM listini",
                "INSERT INTO listini (lc_progr, lc_codart, lc_listino, lc_datagg, lc_datscad, lc_prezzo) VALUES (1, 'ART1', 1, '2024-01-01', '2024-06-30', 10)",
                "INSERT INTO listini (lc_progr, lc_codart, lc_listino, lc_datagg, lc_prezzo) VALUES (2, 'ART1', 1, '2024-07-01', 12)",
                "INSERT INTO listini (lc_progr, lc_codart, lc_conto, lc_datagg, lc_prezzo) VALUES (3, 'ART1', 5, '2024-01-01', 9)",
                "INSERT INTO listini (lc_progr, lc_codart, lc_conto, lc_coddest, lc_datagg, lc_prezzo) VALUES (4, 'ART1', 5, 2, '2024-01-01', 7)"}
            f.Cld.Execute(strSQL)
        Next
    End Sub

    ''' <summary>CercaPrezzo (the overload without bNoPrelist, which passes it False): price, which list gave it ("S" account, "G" list), pre-list price.</summary>
    Private Function Prezzo(ByVal lConto As Integer, ByVal strTipoval As String, ByVal dtDoc As Date, Optional ByRef dPrelist As Decimal = 0) As String
        Dim dPrezzo As Decimal, nCodpromo As Integer, strPrzNet As String = "", strTipoOut As String = ""
        Dim nPerqta As Integer, dDa As Decimal, dA As Decimal, dPerqta As Decimal, strUnmis As String = "", strTipovalout As String = ""
        Assert.True(cld.CercaPrezzo("DITTA1", "ART1", 0, lConto, 1, "", 0, strTipoval, False, 0, 0, dtDoc, 0, 1D, dPrezzo, dPrelist, nCodpromo,
                                    strPrzNet, strTipoOut, nPerqta, dDa, dA, dPerqta, strUnmis, strTipovalout))
        Return dPrezzo.ToString("0") & strTipovalout
    End Function

    <Fact>
    Public Sub CercaPrezzoDateContoTipo()
        ' The list price of the document's date, not the newest one.
        Assert.Equal("10G", Prezzo(0, "", dtGiugno))
        Assert.Equal("12G", Prezzo(0, "", New Date(2024, 8, 1)))
        ' The account's own price wins over the list, whose price stays the pre-list price.
        Dim dPrelist As Decimal
        Assert.Equal("9S", Prezzo(5, "", dtGiugno, dPrelist))
        Assert.Equal(10D, dPrelist)
        ' "G" only the list, "S" only the account's prices (none for account 6).
        Assert.Equal("10G", Prezzo(5, "G", dtGiugno))
        Assert.Equal("0", Prezzo(6, "S", dtGiugno))
        ' The same rows loaded in memory for list 1 and account 5 (of the articles in artico): the three in force in June,
        ' each with its destination.
        f.Cld.Execute("INSERT INTO artico (ar_codart, ar_descr) VALUES ('ART1', 'Articolo')")
        Try
            Dim ds As DataSet = Nothing
            Assert.True(cld.PreparaDatatableListini("DITTA1", 1, 5, 0, dtGiugno, 1D, " ", 0, 0, "", ds))
            Assert.Equal("1:0 3:0 4:2", String.Join(" ", ds.Tables("LISTINI").Select("", "lc_progr").Select(Function(r) r("lc_progr") & ":" & r("lc_coddest"))))
        Finally
            f.Cld.Execute("DELETE FROM artico WHERE ar_codart = 'ART1'")
        End Try
    End Sub

    <Fact>
    Public Sub CondCommercialiDestinazione()
        Dim oCond As New NTSCondCommerciali
        With oCond.Input
            .strDitta = "DITTA1" : .strCodart = "ART1" : .lConto = 5 : .nListino = 1 : .dtDatdoc = dtGiugno
            .dQuant = 1 : .strCodCas = " " : .strTipoval = ""
            .lDestdiv = 2
        End With
        ' False: a price was found (True only when the search must go on).
        Assert.False(cld.CercaCondCommerciali_Listino(oCond, Nothing, ""))
        Assert.Equal(7D, oCond.OutputPrezzo.dPrezzo)
        Assert.Equal("S", oCond.OutputPrezzo.strTipoval)
        Assert.Equal(4, oCond.OutputPrezzo.lProgr)

        ' Another destination: the account's price for every destination.
        oCond.Input.lDestdiv = 3
        oCond.OutputPrezzo = Nothing
        Assert.False(cld.CercaCondCommerciali_Listino(oCond, Nothing, ""))
        Assert.Equal(9D, oCond.OutputPrezzo.dPrezzo)
    End Sub

    ''' <summary>GeneraListaSel "C": the accounts of the rows, once each and without 0, become selection list 3.</summary>
    <Fact>
    Public Sub ListaSelezioneRaggruppata()
        Dim dttIn As New DataTable
        dttIn.Columns.Add("an_conto", GetType(Integer))
        For Each l As Integer In {7, 0, 4, 7}
            dttIn.Rows.Add(l)
        Next
        Assert.True(f.Cld.GeneraListaSel("DITTA1", "C", "Clienti", 3, "an_conto", "", dttIn))
        Dim dtt As DataTable = f.Cld.OpenRecordset("SELECT lse_conto FROM listsel WHERE lse_codlsel = 3 ORDER BY lse_conto")
        Assert.Equal({4, 7}, dtt.Rows.Cast(Of DataRow).Select(Function(r) CLN__STD.NTSCInt(r(0))).ToArray)
        Assert.Equal("Clienti", f.Cld.OpenRecordset("SELECT tb_deslsel FROM tablsel WHERE tb_codlsel = 3").Rows(0)(0))
    End Sub
End Class
