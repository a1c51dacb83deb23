' Stand-in for the report engine CLE__CRPE of BE__CRPE.DLL (a report renderer, not rebuilt here).
' CLE__MENU.LoadCrpe creates it by name and hands it every print late-bound through oCrpe. It keeps
' per print job what the program gives it (report, selection and group selection formulas,
' formulas, sort fields, group conditions, section formats) and writes as the job's output a PDF,
' with PDFsharp, listing the report's name, its selection formula and its formulas. No report file
' is read or rendered. The printer is the one chosen in the destination dialog (FRM__PRND) or the
' first the client sends.
Imports System.IO
Imports System.Text
Imports PdfSharp.Pdf

Public Class CLE__CRPE

    ' Sort directions and the group header area, as the callers hand them back to
    ' PESetNthSortField, PESetGroupCondition and PESetSectionFormat.
    Public ReadOnly PE_SF_DESC As Integer = 0
    Public ReadOnly PE_SF_ASC As Integer = 1
    Public ReadOnly PE_GROUPHEADER As Integer = 3
    ' The eleven options of a section (PESetSectionFormat), four bytes each.
    Public ReadOnly PE_SIZEOF_SECTION_OPTIONS As Integer = 44
    ' No engine version: nothing is rendered.
    Public ReadOnly CrpeVersion As Integer = 0

    Public strPcName As String = ""
    ' Company of the last ReportPEInit, and the one of the standard formulas (SetDittaformuleStd).
    Public strDittaReportPeInit As String = ""
    Public strDittaFormuleStd As String = ""
    ' Parent form of the last ReportPEInit.
    Public oFrmParent As Object = Nothing
    ' The open print jobs: job, report file, PDF file (ReportPDF).
    Public dttRepPrint As New DataTable("REPPRINT")
    ' No .NET engine and no preview window here: the callers take the PDF path.
    Public oCrpeNet As Object = Nothing
    Public lLastHandlerPreview As Integer = 0
    ' Pages of the last PDF written.
    Public ReportPEGetNPages As Integer = 0
    ' To the printer (nDestin 1 of the last ReportPEInit, unless only to PDF), and which printer, with
    ' the defaults of the destination dialog (one copy, tray 15, no duplex, no colour).
    Public ReportbPDF As Boolean = False
    Public DestinPrinter As Boolean = False
    Public gstrLastPrinterName As String = ""
    Public gnLastCopies As Integer = 1
    Public gnLastColor As Integer = CLN__STD.DMCOLOR_MONOCHROME
    Public gnLastCollate As Integer = CLN__STD.DMCOLLATE_FALSE
    Public gnLastPaperBin As Integer = 15
    Public gnLastDuplex As Integer = 1
    ' Options the program sets and that are only kept here: one report per job, no dialog of its own.
    Public ReportbSetprinter As Boolean = False
    Public ReportUseLastPrinter As Boolean = False
    Public ReportbSolo1Multireport As Boolean = False
    Public ChiamatoPerSalva As Boolean = False
    Public PrinterNameOnlyNextJob As String = ""

    Private oApp As CLE__APP
    Private nUltimoJob As Integer = 0
    Private ReadOnly dicLavori As New Dictionary(Of Integer, Lavoro)

    ' What the program set on one print job.
    Private Class Lavoro
        Public strSelezione As String = ""
        Public strSelezioneGruppo As String = ""
        Public ReadOnly dicFormule As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly dicOrdinamenti As New Dictionary(Of Integer, Object())
        Public ReadOnly dicCondGruppo As New Dictionary(Of Integer, Object())
        Public ReadOnly dicSezioni As New Dictionary(Of Integer, Integer())
    End Class

    Public Sub New()
        dttRepPrint.Columns.Add("job", GetType(Integer))
        dttRepPrint.Columns.Add("rptname", GetType(String))
        dttRepPrint.Columns.Add("pdfname", GetType(String))
        dttRepPrint.PrimaryKey = New DataColumn() {dttRepPrint.Columns("job")}
    End Sub

    Public Function Init(ByVal App As CLE__APP, ByVal oCldMenu As Object, ByVal strPrinter As String) As Boolean
        oApp = App
        gstrLastPrinterName = strPrinter
        Return True
    End Function

    ''' <summary>The database changed (CLE__MENU.SetAziendaDitta): the jobs opened on the previous one are closed.</summary>
    Public Sub LoadCrpe()
        dicLavori.Clear()
        dttRepPrint.Clear()
    End Sub

    ''' <summary>
    ''' Opens one print job for the report strNomeRpt and returns the jobs as the callers read them: a
    ''' two-dimensional array whose row 0 holds the job handles from column 1 on (one report here).
    ''' </summary>
    Public Function ReportPEInit(ByVal strCodditt As String, ByVal frmParent As Object, ByVal strKey1 As String, _
                                 ByVal strKey2 As String, ByVal strTipoDoc As String, ByVal nRptType As Integer, _
                                 ByVal nDestin As Integer, ByVal strNomeRpt As String, _
                                 ByVal bOpenSubReport As Boolean, ByVal strCaptionWin As String, ByVal bArcproc As Boolean) As Object
        Dim arJob(0, 1) As Integer
        strDittaReportPeInit = strCodditt
        ' Without a form of its own (CLELBMENU.AvviaStampa) the job belongs to the form the client is on.
        oFrmParent = frmParent
        If oFrmParent Is Nothing AndAlso Not oApp.oBusIS Is Nothing Then oFrmParent = oApp.oBusIS.GetCurrentForm
        DestinPrinter = nDestin = 1 AndAlso Not ReportbPDF
        nUltimoJob += 1
        dicLavori.Add(nUltimoJob, New Lavoro)
        dttRepPrint.Rows.Add(nUltimoJob, strNomeRpt, "")
        arJob(0, 1) = nUltimoJob
        Return arJob
    End Function

#Region "Formule, ordinamenti, sezioni del job: -1 fatto, 0 job non aperto"

    Private Function Imposta(ByVal printJob As Integer, ByVal Azione As Action(Of Lavoro)) As Integer
        Dim l As Lavoro = Nothing
        If Not dicLavori.TryGetValue(printJob, l) Then Return 0
        Azione(l)
        Return -1
    End Function

    Private Function Leggi(ByVal printJob As Integer, ByVal Valore As Func(Of Lavoro, String)) As String
        Dim l As Lavoro = Nothing
        If Not dicLavori.TryGetValue(printJob, l) Then Return ""
        Return Valore(l)
    End Function

    Public Function PESetSelectionFormula(ByVal printJob As Integer, ByVal formulaString As String) As Integer
        Return Imposta(printJob, Sub(l) l.strSelezione = formulaString)
    End Function

    Public Function PEGetSelectionFormula(ByVal printJob As Integer) As String
        Return Leggi(printJob, Function(l) l.strSelezione)
    End Function

    Public Function PESetGroupSelectionFormula(ByVal printJob As Integer, ByVal formulaString As String) As Integer
        Return Imposta(printJob, Sub(l) l.strSelezioneGruppo = formulaString)
    End Function

    Public Function PEGetGroupSelectionFormula(ByVal printJob As Integer) As String
        Return Leggi(printJob, Function(l) l.strSelezioneGruppo)
    End Function

    Public Function PESetFormula(ByVal printJob As Integer, ByVal formulaName As String, ByVal formulaString As String) As Integer
        Return Imposta(printJob, Sub(l) l.dicFormule(formulaName) = formulaString)
    End Function

    Public Function PEGetFormula(ByVal printJob As Integer, ByVal formulaName As String) As String
        Return Leggi(printJob, Function(l) If(l.dicFormule.ContainsKey(formulaName), l.dicFormule(formulaName), ""))
    End Function

    ''' <summary>No report file is read, so there is no query of its own.</summary>
    Public Function PEGetSQLQuery(ByVal printJob As Integer) As String
        Return ""
    End Function

    Public Function PESetNthSortField(ByVal printJob As Integer, ByVal SortNumber As Integer, ByVal SortFieldName As String, ByVal Direction As Integer) As Integer
        Return Imposta(printJob, Sub(l) l.dicOrdinamenti(SortNumber) = New Object() {SortFieldName, Direction})
    End Function

    Public Function PESetGroupCondition(ByVal printJob As Integer, ByVal sectionCode As Integer, ByVal ConditionField As String, ByVal Condition As Integer, ByVal SortDirection As Integer) As Integer
        Return Imposta(printJob, Sub(l) l.dicCondGruppo(sectionCode) = New Object() {ConditionField, Condition, SortDirection})
    End Function

    Public Function PESetSectionFormat(ByVal printJob As Integer, ByVal sectionCode As Integer, ByVal nVisible As Integer, _
                                       ByVal nNewPageBefore As Integer, ByVal nNewPageAfter As Integer, _
                                       ByVal nKeepTogether As Integer, ByVal nSuppressBlankSection As Integer, _
                                       ByVal nResetPageNAfter As Integer, ByVal nPrintAtBottomOfPage As Integer, _
                                       ByVal lBackgroundColor As Integer, ByVal nUnderlaySection As Integer, _
                                       ByVal nShowArea As Integer, ByVal nFreeFormPlacement As Integer) As Integer
        Return Imposta(printJob, Sub(l) l.dicSezioni(sectionCode) = New Integer() {nVisible, nNewPageBefore, nNewPageAfter, nKeepTogether, nSuppressBlankSection, _
                                                                               nResetPageNAfter, nPrintAtBottomOfPage, lBackgroundColor, nUnderlaySection, nShowArea, nFreeFormPlacement})
    End Function

    ''' <summary>The options last set on the section; 0 and the arguments unchanged when none were.</summary>
    Public Function PEGetSectionFormat(ByVal printJob As Integer, ByRef sectionCode As Integer, ByRef nVisible As Integer, _
                                       ByRef nNewPageBefore As Integer, ByRef nNewPageAfter As Integer, _
                                       ByRef nKeepTogether As Integer, ByRef nSuppressBlankSection As Integer, _
                                       ByRef nResetPageNAfter As Integer, ByRef nPrintAtBottomOfPage As Integer, _
                                       ByRef lBackgroundColor As Integer, ByRef nUnderlaySection As Integer, _
                                       ByRef nShowArea As Integer, ByRef nFreeFormPlacement As Integer) As Integer
        Dim l As Lavoro = Nothing
        Dim ar As Integer() = Nothing
        If Not dicLavori.TryGetValue(printJob, l) OrElse Not l.dicSezioni.TryGetValue(sectionCode, ar) Then Return 0
        nVisible = ar(0) : nNewPageBefore = ar(1) : nNewPageAfter = ar(2) : nKeepTogether = ar(3)
        nSuppressBlankSection = ar(4) : nResetPageNAfter = ar(5) : nPrintAtBottomOfPage = ar(6)
        lBackgroundColor = ar(7) : nUnderlaySection = ar(8) : nShowArea = ar(9) : nFreeFormPlacement = ar(10)
        Return -1
    End Function

    Public Function CrpeConvDataRpt(ByVal strDt As String) As String
        Return CLN__STD.ConvDataRpt(strDt)
    End Function

    Public Sub SetDittaformuleStd(ByVal strDitta As String)
        strDittaFormuleStd = strDitta
    End Sub

#End Region

#Region "Esecuzione: il PDF del job"

    ''' <summary>The file the job's PDF goes to (ReportPEVaiPDF).</summary>
    Public Function ReportPDF(ByVal nPjob As Integer, ByVal strFileName As String) As Integer
        Dim dtr As DataRow = dttRepPrint.Rows.Find(nPjob)
        If dtr Is Nothing Then Return 0
        dtr("pdfname") = strFileName
        Return -1
    End Function

    Public Function ReportPEVaiPDF(ByVal nPjob As Integer) As Integer
        Dim dtr As DataRow = dttRepPrint.Rows.Find(nPjob)
        If dtr Is Nothing OrElse dtr("pdfname").ToString = "" Then Return 0
        ScriviPdf(nPjob, dtr("pdfname").ToString)
        Return -1
    End Function

    ''' <summary>
    ''' The print outside SBS (preview or printer): the job's PDF, named after the report in AscDir
    ''' when ReportPDF gave no file.
    ''' </summary>
    Public Function ReportPEVai(ByVal nPjob As Integer) As Integer
        Dim dtr As DataRow = dttRepPrint.Rows.Find(nPjob)
        If dtr Is Nothing Then Return 0
        If dtr("pdfname").ToString = "" Then dtr("pdfname") = Path.Combine(oApp.AscDir, Path.GetFileNameWithoutExtension(dtr("rptname").ToString) & ".pdf")
        Return ReportPEVaiPDF(nPjob)
    End Function

    Public Function ReportPEVaiScript(ByVal nPjob As Integer) As Integer
        Return ReportPEVai(nPjob)
    End Function

    Public Function ReportPEExportPreviewToPdf(ByVal nPjob As Integer, ByVal strFileName As String) As Boolean
        If Not dicLavori.ContainsKey(nPjob) Then Return False
        ScriviPdf(nPjob, strFileName)
        Return True
    End Function

    ''' <summary>Closes the job: its PDF is already written and closed. A job already closed is left as it is.</summary>
    Public Function ReportPEClosePrintJob(ByVal nPjob As Integer) As Integer
        Dim dtr As DataRow = dttRepPrint.Rows.Find(nPjob)
        If dtr Is Nothing Then Return 0
        dttRepPrint.Rows.Remove(dtr)
        dicLavori.Remove(nPjob)
        Return -1
    End Function

    Public Function ReportPEClosePDF(ByVal nPjob As Integer) As Integer
        Return ReportPEClosePrintJob(nPjob)
    End Function

    ''' <summary>
    ''' The job's pages: the report's name, its selection formula and its formulas, one to a line (long
    ''' ones wrap at 100 characters, 60 lines a page), in Helvetica, a standard PDF font with nothing
    ''' to embed.
    ''' </summary>
    Private Sub ScriviPdf(ByVal nJob As Integer, ByVal strFile As String)
        Dim l As Lavoro = dicLavori(nJob)
        Dim lstTesto As New List(Of String)
        Dim lstRighe As New List(Of String)
        lstTesto.Add("Report: " & dttRepPrint.Rows.Find(nJob)("rptname").ToString)
        lstTesto.Add("Selezione: " & l.strSelezione)
        For Each kv As KeyValuePair(Of String, String) In l.dicFormule
            lstTesto.Add(kv.Key & " = " & kv.Value)
        Next
        For Each strTesto As String In lstTesto
            Do
                lstRighe.Add(strTesto.Substring(0, Math.Min(100, strTesto.Length)))
                strTesto = strTesto.Substring(Math.Min(100, strTesto.Length))
            Loop While strTesto <> ""
        Next

        Using doc As New PdfDocument
            Dim font As New PdfDictionary(doc)
            font.Elements("/Type") = New PdfName("/Font")
            font.Elements("/Subtype") = New PdfName("/Type1")
            font.Elements("/BaseFont") = New PdfName("/Helvetica")
            font.Elements("/Encoding") = New PdfName("/WinAnsiEncoding")
            doc.Internals.AddObject(font)
            For nRiga As Integer = 0 To lstRighe.Count - 1 Step 60
                Dim pg As PdfPage = doc.AddPage
                Dim fonts As New PdfDictionary(doc)
                fonts.Elements("/F1") = font.Reference
                pg.Resources.Elements("/Font") = fonts
                Dim sb As New StringBuilder("BT /F1 9 Tf 12 TL 40 800 Td")
                For Each strRiga As String In lstRighe.GetRange(nRiga, Math.Min(60, lstRighe.Count - nRiga))
                    sb.Append(" (" & strRiga.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") Tj T*")
                Next
                sb.Append(" ET")
                pg.Contents.AppendContent().CreateStream(Encoding.GetEncoding(1252).GetBytes(sb.ToString))
            Next
            ReportPEGetNPages = doc.PageCount
            doc.Save(strFile)
        End Using
    End Sub

#End Region

#Region "Stampante"

    Public ReadOnly Property GetPrinterName() As String
        Get
            Return gstrLastPrinterName
        End Get
    End Property

    ''' <summary>The destination dialog over the parent form of the last job: the printer chosen, "" when cancelled.</summary>
    Public ReadOnly Property ShowPrinterProperties() As String
        Get
            If oFrmParent Is Nothing OrElse Not ScegliStampante(oFrmParent) Then Return ""
            Return gstrLastPrinterName
        End Get
    End Property

    ''' <summary>Printer setup: the destination dialog over frmOwner.</summary>
    Public Sub ReportImposta(ByVal frmOwner As Object)
        ScegliStampante(frmOwner)
    End Sub

    ''' <summary>FRM__PRND through the form's CrpeShowPrintdialog; the printer and its settings are kept when confirmed.</summary>
    Private Function ScegliStampante(ByVal frm As Object) As Boolean
        Dim strStampante As String = gstrLastPrinterName, strDriver As String = "", strPorta As String = ""
        Dim lCampi, nCollate, nScala, nQualita, nRisY, nLungh, nLargh As Integer
        Dim nCopie As Short = CShort(gnLastCopies), nOrient As Short = CLN__STD.DMORIENT_PORTRAIT, nDuplex As Short = CShort(gnLastDuplex)
        Dim nColore As Short = CShort(gnLastColor), nCarta As Short = CLN__STD.DMPAPER_A4, nCassetto As Short = CShort(gnLastPaperBin)
        nCollate = gnLastCollate
        If Not frm.CrpeShowPrintdialog(strStampante, strDriver, strPorta, lCampi, nCopie, nOrient, nCollate, nDuplex, nScala, _
                                       nQualita, nRisY, nColore, nCarta, nLungh, nLargh, nCassetto, True) Then Return False
        gstrLastPrinterName = strStampante
        gnLastCopies = nCopie : gnLastDuplex = nDuplex : gnLastColor = nColore : gnLastPaperBin = nCassetto : gnLastCollate = nCollate
        Return True
    End Function

    ''' <summary>
    ''' The client's printers have arrived in oApp.SO_PRINTERS ("SBC_name:settings^…"): the first is
    ''' the printer when none has been chosen. Nothing here needs a thread of its own.
    ''' </summary>
    Public Sub StartThreadGetPrinters()
        If gstrLastPrinterName = "" AndAlso oApp.SO_PRINTERS.Contains(":") Then
            gstrLastPrinterName = oApp.SO_PRINTERS.Substring(0, oApp.SO_PRINTERS.IndexOf(":"))
        End If
    End Sub

#End Region

End Class
