' Report printing behind the licence through the report engine stand-in (BE__CRPE.DLL, loaded by CLE__MENU.LoadCrpe): a child program's print reaching the client as a PDF, the PDF of a document recorded as its attachment.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports PdfSharp.Pdf.Content.Objects
Imports SytaVan.CLE__APP

''' <summary>
''' The SBS session of SbsMenuTests (SBS_MENU.ProcessMessage on DbFixture's menu), with the licence's
''' module for the 64-bit report server that CLE__MENU.Init asks before LoadCrpe (CLE__MENU.4) and
''' the engine loaded by the code's own LoadCrpe from NetDir.
''' </summary>
<Collection("Db")>
Public Class ReportTests
    Implements IDisposable

    Private Const MODULO_CRPE64 As Integer = 134217728
    Private ReadOnly f As DbFixture
    Private ReadOnly s As SbsMenuTests
    ' CLE__ACTK takes only its first InitActKey: the purchased modules are set and put back as they were
    Private ReadOnly fiModuliSup As FieldInfo = GetType(CLE__ACTK).GetField("xModuliSupAcquistati", BindingFlags.Instance Or BindingFlags.NonPublic)
    Private ReadOnly nModuliSup As Integer

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        s = New SbsMenuTests(f)
        nModuliSup = f.App.ActKey.ModuliSupAcquistati
        fiModuliSup.SetValue(f.App.ActKey, nModuliSup Or MODULO_CRPE64)
        ' the engine and CLELBMENU in NetDir, where the program loads them by name
        For Each strDll As String In New String() {"BE__CRPE.DLL", "BELBMENU.DLL"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strDll), Path.Combine(f.App.NetDir, strDll), True)
        Next
        f.Menu.LoadCrpe("")
    End Sub

    ''' <summary>The text drawn on the pages of a PDF, a line per string shown.</summary>
    Private Shared Function TestoPdf(ByVal aPdf As Byte()) As String
        Dim sb As New StringBuilder
        Using doc As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(New MemoryStream(aPdf), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            For Each pg As PdfSharp.Pdf.PdfPage In doc.Pages
                For Each o As CObject In PdfSharp.Pdf.Content.ContentReader.ReadContent(pg)
                    If TypeOf o Is COperator Then
                        For Each a As CString In CType(o, COperator).Operands.OfType(Of CString)()
                            sb.Append(a.Value).Append(vbLf)
                        Next
                    End If
                Next
            Next
        End Using
        Return sb.ToString
    End Function

    ' The program prints on screen (destination 0) as child programs do through CLE__MENU; under SBS
    ' the report goes to a PDF in AscDir, its path to the form as BUSNET_RPT and the file to the client.
    <Fact>
    Public Sub StampaDiUnProgrammaFiglioAlClient()
        s.Richiesta("UI:BNSBSTST.FRMSBSRPT")
        Dim strRisp As String = s.Richiesta("FRMSBSRPT.1.cmdStampa.Click.")
        Dim nPdf As Integer = strRisp.IndexOf("FRMSBSRPT|PDF|")
        Assert.True(nPdf >= 0, strRisp)
        ' IS_PdfToString: a character a byte, with its three markers
        Dim strPdf As String = strRisp.Substring(nPdf + "FRMSBSRPT|PDF|".Length).Split("§"c)(0)
        strPdf = strPdf.Replace("*NTS0*", vbNullChar).Replace("*NTS1*", "|").Replace("*NTS2*", "§")
        Dim strTesto As String = TestoPdf(strPdf.Select(Function(c) CByte(AscW(c))).ToArray)
        Assert.Equal("Report: BSSBSRPT.RPT" & vbLf & "Selezione: {TESTMAG.tm_tipork} = 'B' And {TESTMAG.tm_anno} = 2024" & vbLf &
                     "TITOLO = 'Bolle (prova)'" & vbLf, strTesto)
        ' the file in AscDir is gone once sent
        Assert.Empty(Directory.GetFiles(f.App.AscDir, "BSSBSRPT_*.pdf"))
    End Sub

    ' To the printer (destination 1): the client's printers arrive after the login (the Printers event,
    ' into SO_PRINTERS) and the engine takes the first; the PDF goes to the client for that printer.
    <Fact>
    Public Sub StampaSullaStampanteDelClient()
        s.Richiesta("UI:BNSBSTST.FRMSBSRPT")
        s.Richiesta("FRMSBSRPT.1.FRMSBSRPT.Printers.SBC_Ufficio:C1:P9:S15:D1:PS:15 - Automatico^SBC_Magazzino:C1:P9:S15:D1:PS:^")
        Assert.Contains("FRMSBSRPT|PDFP|*/printer=""Ufficio"" /password="""" /no_prn_dlg /copies=1 /color=0 /collate=0 /paperbin=15 /duplex=1 /delete_file_after*END*%PDF-",
                        s.Richiesta("FRMSBSRPT.1.cmdStampante.Click."))
    End Sub

    ' CLELBMENU.CreazionePDFDocumento for a delivery note (B), PDF allowed for it: AvviaStampa with the
    ' report and selection formula NomeReportPerPDF chose, the file named by CalcolaNomefile in
    ' AscDir\Pdf, and the attachment of the document (allole, ao_tipo M).
    <Fact>
    Public Sub PdfDelDocumentoRegistratoComeAllegato()
        s.Richiesta("UI:BNSBSTST.FRMSBSRPT")
        f.Cld.Execute("DELETE FROM allole", DBTIPO.DBAZI)
        f.Cld.Execute("INSERT INTO testmag (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_conto) VALUES ('B', 2024, 'A', 15, 1001)", DBTIPO.DBAZI)
        f.Menu.SaveSettingBus("OPZIONI", ".", ".", "ElencoDocumentiPDF", "B", " ", "NNN", "NNN", "NNN")
        Dim strPdf As String = Path.Combine(f.App.AscDir, "Pdf", "DDTEmesso2024A0000151001.PDF")
        Try
            Dim oTmp As Object = Nothing
            Dim strErr As String = ""
            Assert.True(CLN__STD.NTSIstanziaDll(f.App.ServerDir, f.App.NetDir, "BE__MENU", "BELBMENU", oTmp, strErr, False, "", ""), strErr)
            oTmp.Init(f.App, Nothing, Nothing, "", False, "", 0)
            oTmp.oMenu = f.Menu
            Assert.True(oTmp.CreazionePDFDocumento("DITTA1", "B", 2024, "A", 15, 0))
            Dim strTesto As String = TestoPdf(File.ReadAllBytes(strPdf))
            ' (lines of the page wrap at 100 characters)
            Assert.StartsWith("Report: BSVEBOLL.RPT" & vbLf, strTesto)
            Assert.Contains("Selezione: {TESTMAG.codditt} = 'DITTA1' And {TESTMAG.tm_tipork} = 'B' And {TESTMAG.tm_anno} = 2024 And {TESTMAG.tm_serie} = 'A' And {TESTMAG.tm_numdoc} = 15", strTesto.Replace(vbLf, ""))
            Dim dtt As DataTable = f.Cld.OpenRecordset("SELECT ao_tipo, ao_tipodoc, ao_annodoc, ao_seriedoc, ao_numdoc, ao_codice, ao_tipork, ao_nomedoc FROM allole", DBTIPO.DBAZI)
            Assert.Equal(New Object() {"M", "B", 2024L, "A", 15L, 1001L, "F", "DDTEmesso2024A0000151001.PDF"}, Assert.Single(dtt.Rows).ItemArray)
            ' an invoice (S) with prices including VAT (tm_scorpo S): its own report, and a selection that finds it
            f.Cld.Execute("INSERT INTO testmag (tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_conto, tm_scorpo) VALUES ('S', 2024, 'A', 16, 1001, 'S')", DBTIPO.DBAZI)
            Dim strReport As String = "", strReportsX As String = "", strCrpe As String = ""
            Assert.True(oTmp.NomeReportPerPDF("DITTA1", "S", 2024, "A", 16, 0, strReport, strReportsX, strCrpe))
            Assert.Equal("BSVEFRFC.RPT Reports2", strReport & " " & strReportsX)
            Assert.DoesNotContain("{TESTMAG.tm_scorpo} = 'N'", strCrpe)
            ' an internal document (D) filed in the subfolder of the program that prints it, BSVEFDIN, not that of the orders
            f.Cld.SaveSettingBus("BSVEFDIN", "OPZIONI", ".", "Nomesottocartella", "INTERNI", " ", "NNN", "NNN", "NNN")
            f.Cld.SaveSettingBus("BSORGSOR", "OPZIONI", ".", "Nomesottocartella", "ORDINI", " ", "NNN", "NNN", "NNN")
            Assert.EndsWith("\INTERNI\", CStr(oTmp.NomeCartellaPDF("D")))
        Finally
            f.Cld.Execute("DELETE FROM testmag", DBTIPO.DBAZI)
            f.Cld.Execute("DELETE FROM allole", DBTIPO.DBAZI)
            f.Cld.Execute("DELETE FROM regprop WHERE rp_nomprop IN ('ElencoDocumentiPDF', 'Nomesottocartella')", DBTIPO.DBPRC)
            File.Delete(strPdf)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        s.Dispose()
        f.App.SO_PRINTERS = ""
        f.Menu.oCrpe = Nothing
        fiModuliSup.SetValue(f.App.ActKey, nModuliSup)
    End Sub
End Class

''' <summary>A child program that prints a report through CLE__MENU, on screen or on the printer.</summary>
Public Class FRMSBSRPT
    Inherits FRMSBSTST

    Public WithEvents cmdStampa As New NTSButton With {.Name = "cmdStampa", .Text = "Stampa", .Location = New Point(200, 40)}
    Public WithEvents cmdStampante As New NTSButton With {.Name = "cmdStampante", .Text = "Stampante", .Location = New Point(300, 40)}

    Public Sub New()
        Controls.AddRange(New Control() {cmdStampa, cmdStampante})
    End Sub

    Private Sub cmdStampa_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStampa.Click, cmdStampante.Click
        Dim arJob As Object = oMenu.ReportPEInit(DittaCorrente, Me, "BSSBSRPT", "Reports1", "B", 0, If(sender Is cmdStampante, 1, 0), "BSSBSRPT.RPT", False, Text, False)
        oMenu.PESetSelectionFormula(arJob(0, 1), "{TESTMAG.tm_tipork} = 'B' And {TESTMAG.tm_anno} = 2024")
        oMenu.PESetFormula(arJob(0, 1), "TITOLO", "'Bolle (prova)'")
        oMenu.ReportPEVai(arJob(0, 1))
    End Sub
End Class
