' CLELBMENU (part 008, BELBMENU.DLL beside the program), made and used late-bound as CLE__MENU does: Init, promotion points, GS1-128 barcode reading, tax code checks.
Imports System.IO

Public Class CleLbmenuTests

    ' CLE__MENU.4: NTSIstanziaDll(ServerDir, NetDir, "BE__MENU", "BELBMENU", …) then Init(oApp, oScript, Nothing, "", False, "", 0).
    Private Shared Function NuovoCleLbmenu() As Object
        Dim strNet As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        Dim app As CLE__APP = CleAppTests.NuovaApp(Path.Combine(Path.GetTempPath, "hc" & Guid.NewGuid.ToString("N")), strNet)
        Dim oTmp As Object = Nothing
        Dim strErr As String = ""
        If Not CLN__STD.NTSIstanziaDll(app.ServerDir, app.NetDir, "BE__MENU", "BELBMENU", oTmp, strErr, False, "", "") Then Throw New Exception(strErr)
        If Not oTmp.Init(app, Nothing, Nothing, "", False, "", 0) Then Throw New Exception("Init")
        Return oTmp
    End Function

    <Fact>
    Public Sub CreatoDallaDllEInizializzato()
        Dim o As Object = NuovoCleLbmenu()
        Assert.Equal("BELBMENU", o.GetType.Assembly.GetName.Name)
        Assert.Equal("SytaVan.CLELBMENU", o.GetType.FullName)
        Assert.IsType(Of CLDLBMENU)(o.oCldComm)
    End Sub

    ' A document (order, type O) with a points-per-quantity promotion on B and a points-per-value promotion on A.
    <Fact>
    Public Sub PuntiDellePromozioni()
        Dim o As Object = NuovoCleLbmenu()
        Dim p As New NTSPromozioni
        p.dttEt = New DataTable
        p.dttEt.Columns.Add("et_tipork")
        p.dttEt.Columns.Add("xx_totpunti", GetType(Integer))
        p.dttEt.Rows.Add("O", 0)
        p.dttPromo = New DataTable
        For Each strCol As String In New String() {"tb_codrepr", "tb_tipopr", "tb_valmin", "tb_fltutti", "tb_codart", "tb_valric", "tb_qtaric"}
            p.dttPromo.Columns.Add(strCol)
        Next
        p.dttPromo.Rows.Add(7, "Q", 0, "N", "B", 0, 3)
        p.dttPromo.Rows.Add(8, "V", 0, "N", "A", 10, 0)
        p.dttEc = New DataTable
        For Each strCol As String In New String() {"ec_riga", "ec_codart", "ec_stasino", "ec_valore", "ec_quant", "ec_codrepr1", "ec_codrepr2", "ec_codrepr3", "ec_codrepr4", "ec_codrepr5", "ec_codrepr6"}
            p.dttEc.Columns.Add(strCol, If(strCol.StartsWith("ec_codrepr") OrElse strCol = "ec_riga", GetType(Integer), GetType(String)))
        Next
        p.dttEc.Rows.Add(1, "A", "S", "25", "1", 0, 0, 0, 0, 0, 0)
        p.dttEc.Rows.Add(2, "A", "S", "18", "1", 0, 0, 0, 0, 0, 0)
        p.dttEc.Rows.Add(3, "B", "S", "5", "7", 0, 0, 0, 0, 0, 0)
        p.dttEc.Rows.Add(4, "B", "N", "5", "9", 0, 0, 0, 0, 0, 0)
        Assert.True(o.CalcolaPromozioni(p))
        ' floor(7 / 3) + floor((25 + 18) / 10); the row not in promotion (ec_stasino N) counts nothing
        Assert.Equal(6, p.dttEt.Rows(0)("xx_totpunti"))
        Assert.Equal(New Object() {8, 8, 7, 0}, p.dttEc.Rows.Cast(Of DataRow).Select(Function(r) r("ec_codrepr1")).ToArray)
    End Sub

    ' Where each GS1-128 element starts and ends: fixed lengths, 4-character codes, variable ones up to the scanner's separator.
    <Fact>
    Public Sub MarcatoriDelBarcodeGS1()
        Dim o As Object = NuovoCleLbmenu()
        Dim strLetto As String = "0108012345678901" & "17251200" & "10LOT1|" & "3102001250"
        Dim arParti() As String = strLetto.Select(Function(c) c.ToString).ToArray
        Dim strBarcode As String = strLetto.Replace("|", "")
        o.strMarcatoreEan128 = "|"
        Dim nFine, nFineDato, nSep As Integer
        For Each t As Integer() In {New Integer() {0, 2, 16, 0}, New Integer() {16, 18, 24, 0}, New Integer() {24, 26, 30, 1}, New Integer() {30, 34, 40, 1}}
            o.TrascodificaBarcodeEan128_IdentificaTipoMarcatore(strBarcode, arParti, t(0), nFine, nFineDato, nSep)
            Assert.Equal(New Integer() {t(1), t(2), t(3)}, New Integer() {nFine, nFineDato, nSep})
        Next
        ' a variable element without separator runs to the end
        nSep = 0
        o.TrascodificaBarcodeEan128_IdentificaTipoMarcatore("10LOT1", New String() {"1", "0", "L", "O", "T", "1"}, 0, nFine, nFineDato, nSep)
        Assert.Equal(New Integer() {2, 6, 0}, New Integer() {nFine, nFineDato, nSep})
    End Sub

    ' What each element becomes in the output table, and the final checks.
    <Fact>
    Public Sub DatiDelBarcodeGS1()
        Dim o As Object = NuovoCleLbmenu()
        Dim dtt As New DataTable
        dtt.Columns.Add("tipo")
        dtt.Columns.Add("valore")
        dtt.Rows.Add("Quantita", "1")
        o.TrascodificaBarcodeEan128_AssociaDato("10", "LOT1", dtt)
        o.TrascodificaBarcodeEan128_AssociaDato("11", "250200", dtt)
        o.TrascodificaBarcodeEan128_AssociaDato("17", "240200", dtt)
        o.TrascodificaBarcodeEan128_AssociaDato("3102", "001250", dtt)
        o.TrascodificaBarcodeEan128_AssociaDato("01", "08012345678901", dtt)
        Assert.Equal(12.5D, CDec(dtt.Rows(0)("valore")))
        Assert.Equal(New String() {"Quantita", "Lotto=LOT1", "DataProduzione=" & New Date(2025, 2, 1).ToShortDateString, "DataScadenza=" & New Date(2024, 2, 29).ToShortDateString},
                     dtt.Rows.Cast(Of DataRow).Select(Function(r) r("tipo").ToString & If(r("tipo").ToString = "Quantita", "", "=" & r("valore").ToString)).ToArray)
        Assert.True(o.TrascodificaBarcodeEan128_ControlliFinaliDati(dtt, ""))
        dtt.Rows.Add("DataScadenza", "")
        Assert.False(o.TrascodificaBarcodeEan128_ControlliFinaliDati(dtt, ""))
    End Sub

    ' CLELBMENU.CalcolaCodFiscEx, which CLE__MENU.CalcolaCodFiscEx forwards to: what is refused before the town is looked up.
    <Fact>
    Public Sub CodiceFiscaleConDatiMancanti()
        Dim o As Object = NuovoCleLbmenu()
        Dim strErr As String = ""
        Assert.Equal("", o.CalcolaCodFiscEx("Rossi", "Mario", "X", "10/12/1985", "A562", "", strErr, "", ""))
        Assert.Contains("Sesso", strErr)
        Assert.Equal("", o.CalcolaCodFiscEx("Rossi", "Mario", "M", "31/02/1985", "A562", "", strErr, "", ""))
        Assert.Contains("Data di nascita", strErr)
    End Sub

End Class
