' Implements a print-options dialog: the caller can preset the public nRPT and strRPTPrinterName
' fields, show the form, and read the same fields back after it closes. On load, InitControls
' fills the printer list and the fixed option tables. The printer handler then loads that
' printer's own defaults, and Load overlays any values the caller preset. The printer list comes
' from two sources: entries in oApp.SO_PRINTERS, whose names start with "SBC_" and whose settings
' are parsed from that string, and Windows printers, whose settings are read through
' PrinterSettings. OK writes the chosen options back to the fields; Cancel empties the printer
' name, which is how a caller can tell the dialog was cancelled.
Imports SytaVan.CLN__STD
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors.Controls

Partial Public Class FRM__PRND
    Inherits SytaVan.FRM__CHIL

#Region "Dichiarazione variabili"

    ' Variabili da prelevare alla uscita
    Public strRPTPrinterName As String = ""
    ''' <summary>
    ''' Orientation and color use 2 for on and anything else for off, duplex uses the 1–3 codes of
    ''' cbFronteretro, and a copies value of 0 or less is shown as 1.
    ''' </summary>
    Public nRPTCopies As Integer = 0
    Public nRPTOrientation As Integer = 0
    Public nRPTDuplex As Integer = 0
    Public nRPTColor As Integer = 0
    Public nRPTPaperSize As Integer = 0
    Public nRPTPaperBin As Integer = 0

    ' Datatables
    Public dttPrinters As New DataTable
    ''' <summary>
    ''' The paper and tray tables are cleared and refilled each time a different printer is chosen,
    ''' so the combo boxes bound to them change with the printer.
    ''' </summary>
    Public dttCarta As New DataTable
    Public dttCassetto As New DataTable
    Public dttFronteretro As New DataTable

    ''' <summary>
    ''' Stays True until InitControls finishes, so the printer handler does nothing while the tables
    ''' are being bound to the combo boxes.
    ''' </summary>
    Public bInLoad As Boolean = True

#End Region

#Region "Inizializzazione maschera"

    ''' <summary>
    ''' Sets up the menu, application and company context; InitializeComponent must run here, after
    ''' these are assigned. It always returns True.
    ''' </summary>
    Public Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean

        ' Inizializzazioni base e caricamento informazioni generali
        oMenu = Menu
        oApp = oMenu.App
        ' An empty Ditta falls back to the application's current company.
        If Ditta <> "" Then
            DittaCorrente = Ditta
        Else
            DittaCorrente = oApp.Ditta
        End If

        ' Informazioni generali di navigazione
        GctlTipoDoc = ""

        ' Inizializzazione controlli (NON TOCCARE LA RIGA SEGUENTE SENNO' IL DISEGNO DA ERRORE)
        InitializeComponent()

        Return True

    End Function

#End Region

#Region "Caricamento Maschera"

    ''' <summary>
    ''' Builds the data tables behind the combo boxes and sets their captions; it must run before
    ''' any selection is made in them.
    ''' </summary>
    Public Overridable Sub InitControls()
        Dim i As Integer = 0
        Dim n As Integer = 0
        Dim NomeModulo() As String
        Try
            ' PRINTER
            dttPrinters.Columns.Add("cod", GetType(String))
            dttPrinters.Columns.Add("val", GetType(String))
            ' SO_PRINTERS holds entries separated by "^", and each entry begins with its name
            ' followed by ":". That name is used as both the code and the display text, and blank
            ' entries are skipped.
            NomeModulo = oApp.SO_PRINTERS.Split("^"c)
            For i = 0 To NomeModulo.Length - 1
                If NomeModulo(i).Trim <> "" Then
                    n = NomeModulo(i).IndexOf(":")
                    dttPrinters.Rows.Add(NomeModulo(i).Substring(0, n), NomeModulo(i).Substring(0, n))
                End If
            Next
            ' Installed printers whose names contain "fax" or "pdf", in any letter case, are left
            ' out of the list.
            For i = 0 To PrinterSettings.InstalledPrinters.Count - 1
                ' Condizione di esclusione di stampanti particolari
                If Not PrinterSettings.InstalledPrinters(i).ToLower.Contains("fax") And
                    Not PrinterSettings.InstalledPrinters(i).ToLower.Contains("pdf") Then
                    dttPrinters.Rows.Add(PrinterSettings.InstalledPrinters(i), PrinterSettings.InstalledPrinters(i))
                End If
            Next
            dttPrinters.AcceptChanges()
            cbPrinter.DataSource = dttPrinters
            cbPrinter.ValueMember = "cod"
            cbPrinter.DisplayMember = "val"
            ' FORMATO CARTA
            dttCarta.Columns.Add("cod", GetType(Int16))
            dttCarta.Columns.Add("val", GetType(String))
            ' 9 and 8 are the System.Drawing.Printing PaperKind values for A4 and A3.
            dttCarta.Rows.Add(9, "A4")
            dttCarta.Rows.Add(8, "A3")
            dttCarta.AcceptChanges()
            cbCarta.DataSource = dttCarta
            cbCarta.ValueMember = "cod"
            cbCarta.DisplayMember = "val"
            ' CASSETTO ALIMENTAZIONE
            dttCassetto.Columns.Add("cod", GetType(Int16))
            dttCassetto.Columns.Add("val", GetType(String))
            ' A single blank row is a placeholder until the printer handler loads the real trays.
            dttCassetto.Rows.Add(0, " ")
            dttCassetto.AcceptChanges()
            cbCassetto.DataSource = dttCassetto
            cbCassetto.ValueMember = "cod"
            cbCassetto.DisplayMember = "val"
            ' FRONTE RETRO
            dttFronteretro.Columns.Add("cod", GetType(Int16))
            dttFronteretro.Columns.Add("val", GetType(String))
            ' The codes 1–3 match the Duplex enum values Simplex, Horizontal and Vertical.
            dttFronteretro.Rows.Add(1, "Normale")
            dttFronteretro.Rows.Add(2, "Fronte/retro orizzontale")
            dttFronteretro.Rows.Add(3, "Fronte/retro verticale")
            dttFronteretro.AcceptChanges()
            cbFronteretro.DataSource = dttFronteretro
            cbFronteretro.ValueMember = "cod"
            cbFronteretro.DisplayMember = "val"

            ' Caption controlli
            cbPrinter.NTSSetParam(oApp.Tr(Me, 130994038628477491, "Stampanti"))
            edCopie.NTSSetParam(oMenu, oApp.Tr(Me, 130994038628477492, "Copie"), "0", 2, 0, 99)
            cbCarta.NTSSetParam(oApp.Tr(Me, 130994038628477493, "Formato carta"))
            cbCassetto.NTSSetParam(oApp.Tr(Me, 130994038628477494, "Cassetto"))
            cbFronteretro.NTSSetParam(oApp.Tr(Me, 130994038628477495, "Fronte/retro"))
            ' The "2"/"1" pair matches the 2 = on, 1 = off codes written back in cmdOk_Click.
            ckOrizzontale.NTSSetParam(oMenu, oApp.Tr(Me, 130994038628477496, "Stampa orizzontale"), "2", "1")
            ckColori.NTSSetParam(oMenu, oApp.Tr(Me, 130994038628477497, "Stampa a colori"), "2", "1")

            NTSScriptExec("InitControls", Me, Nothing)

        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            ' Placed in Finally so the printer handler is enabled even if the setup above fails.
            bInLoad = False
        End Try

    End Sub

#End Region

#Region "Gestione controlli"

    ''' <summary>
    ''' The order matters: the printer handler first loads that printer's defaults, then the
    ''' caller's preset values override them.
    ''' </summary>
    Public Overridable Sub FRM__PRND_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            InitControls()
            edCopie.Text = "1"

            cbPrinter.SelectedValue = strRPTPrinterName
            ' If the requested printer is not in the list, or none was requested, the first
            ' printer is selected.
            If NTSCStr(cbPrinter.SelectedValue) = "" Then
                cbPrinter.SelectedIndex = 0
            End If
            ' Called directly because selecting a printer here may not raise SelectedIndexChanged,
            ' for example when the selection does not change.
            cbPrinter_SelectedIndexChanged(cbPrinter, Nothing)

            ' This replaces the copies count the handler just took from the printer: with
            ' nRPTCopies = 0 the box shows 1.
            edCopie.Text = IIf(nRPTCopies > 0, nRPTCopies, 1).ToString
            cbCarta.SelectedValue = nRPTPaperSize
            If NTSCStr(cbCarta.SelectedValue) = "" Then cbCarta.SelectedIndex = 0
            cbCassetto.SelectedValue = nRPTPaperBin
            If NTSCStr(cbCassetto.SelectedValue) = "" Then cbCassetto.SelectedIndex = 0
            ' Duplex codes of 1 or less, including the unset 0, become 1 ("Normale").
            cbFronteretro.SelectedValue = IIf(nRPTDuplex <= 1, 1, nRPTDuplex)
            If NTSCStr(cbFronteretro.SelectedValue) = "" Then cbFronteretro.SelectedIndex = 0
            ckOrizzontale.Checked = IIf(nRPTOrientation = 2, True, False)
            ckColori.Checked = IIf(nRPTColor = 2, True, False)

            GctlSetRoules()

        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads copies, paper, tray, duplex, orientation and color from the selected printer, and
    ''' applies fallbacks when a value is missing or not in the list.
    ''' </summary>
    Public Overridable Sub cbPrinter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPrinter.SelectedIndexChanged
        Dim PrnDef As PrinterSettings
        Dim i As Integer = 0
        Dim iSt As Integer = 0, iEn As Integer = 0, strSettings As String = ""
        Dim NomeModulo() As String
        Try
            If bInLoad Then Exit Sub
            If NTSCStr(cbPrinter.SelectedValue) = "" Then Exit Sub

            ' For "SBC_" printers the settings are read from the printer's own "^"-terminated
            ' section of SO_PRINTERS, for example "SBC_X:C3:P9:S15:D2:L2:C2:PS:15 - Auto" followed
            ' by "^". The name is matched without regard to case.
            If cbPrinter.SelectedValue.StartsWith("SBC_") Then
                ' Leggo le impostazioni specifiche per il modulo
                iSt = oApp.SO_PRINTERS.ToUpper.IndexOf(cbPrinter.SelectedValue.ToUpper & ":")
                iEn = oApp.SO_PRINTERS.IndexOf("^", iSt)
                strSettings = oApp.SO_PRINTERS.Substring(iSt, iEn - iSt)
                ' The text between ":C" and the next ":" is the copies count; in the example above
                ' that gives "3".
                iSt = strSettings.IndexOf(":C") + 2
                iEn = strSettings.IndexOf(":", iSt)
                edCopie.Text = strSettings.Substring(iSt, iEn - iSt)

                ' Riproduzione esatta del DB
                dttCarta.Clear()
                dttCarta.Rows.Add(9, "A4")
                dttCarta.Rows.Add(8, "A3")
                dttCarta.AcceptChanges()

                dttCassetto.Clear()
                ' Everything after ":PS:" is a comma-separated tray list, and each item's code is
                ' the text before " - ". For example "15 - Auto" gives code 15, with the whole
                ' item as its label.
                iSt = strSettings.IndexOf(":PS:") + 3
                iEn = strSettings.Length
                If iEn - iSt > 2 Then
                    NomeModulo = strSettings.Substring(iSt + 1, iEn - iSt - 1).Split(","c)
                    For i = 0 To NomeModulo.Length - 1
                        If NomeModulo(i).Trim <> "" Then
                            dttCassetto.Rows.Add(NomeModulo(i).Substring(0, NomeModulo(i).IndexOf(" - ")), NomeModulo(i))
                        End If
                    Next
                End If
                dttCassetto.AcceptChanges()

                ' Paper, tray and duplex each take the text between their marker (":P", ":S",
                ' ":D") and the next ":".
                iSt = strSettings.IndexOf(":P") + 2
                iEn = strSettings.IndexOf(":", iSt)
                cbCarta.SelectedValue = strSettings.Substring(iSt, iEn - iSt)
                iSt = strSettings.IndexOf(":S") + 2
                iEn = strSettings.IndexOf(":", iSt)
                cbCassetto.SelectedValue = strSettings.Substring(iSt, iEn - iSt)
                iSt = strSettings.IndexOf(":D") + 2
                iEn = strSettings.IndexOf(":", iSt)
                cbFronteretro.SelectedValue = strSettings.Substring(iSt, iEn - iSt)
                ckOrizzontale.Checked = IIf(strSettings.Contains(":L2:"), True, False)
                ' The ":C2:" search starts at the colon that ends the copies value, so a copies
                ' count of 2 (":C2:") is not read as color.
                ckColori.Checked = IIf(strSettings.IndexOf(":C2:", strSettings.IndexOf(":", strSettings.IndexOf(":C") + 2)) >= 0, True, False)

            Else

                ' Vado a pigliare le caratteristiche della stampante di windows
                PrnDef = New PrinterSettings
                ' Creating a PrinterSettings and setting its name gives access to that Windows
                ' printer's default settings.
                PrnDef.PrinterName = cbPrinter.SelectedValue
                edCopie.Text = PrnDef.Copies.ToString

                dttCarta.Clear()
                dttCarta.Rows.Add(9, "A4")
                dttCarta.Rows.Add(8, "A3")
                dttCarta.AcceptChanges()

                dttCassetto.Clear()
                For i = 0 To PrnDef.PaperSources.Count - 1
                    ' Each tray is stored under its RawKind code and shown as "RawKind -
                    ' SourceName".
                    dttCassetto.Rows.Add(PrnDef.PaperSources(i).RawKind, PrnDef.PaperSources(i).RawKind.ToString & " - " & PrnDef.PaperSources(i).SourceName)
                Next
                dttCassetto.AcceptChanges()

                cbCarta.SelectedValue = PrnDef.DefaultPageSettings.PaperSize.RawKind.ToString
                cbCassetto.SelectedValue = PrnDef.DefaultPageSettings.PaperSource.RawKind.ToString
                ' Duplex.Default converts to -1, which has no row in the table, so the fallback
                ' below selects "1" instead.
                cbFronteretro.SelectedValue = CInt(PrnDef.Duplex).ToString
                ckOrizzontale.Checked = PrnDef.DefaultPageSettings.Landscape
                ckColori.Checked = PrnDef.DefaultPageSettings.Color
            End If

            ' A printer that reports no trays gets a single default tray row with code 15, which
            ' is then selected.
            If dttCassetto.Rows.Count = 0 Then
                dttCassetto.Rows.Add(15, "Cassetto predefinito")
                dttCassetto.AcceptChanges()
                cbCassetto.SelectedValue = 15
            End If
            ' A paper size that is not A4 or A3 leaves no selection, so A4 (9) is chosen.
            If NTSCStr(cbCarta.SelectedValue) = "" Then cbCarta.SelectedValue = "9"
            If NTSCStr(cbFronteretro.SelectedValue) = "" Then cbFronteretro.SelectedValue = "1"
        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog does not close until a printer is selected, so an empty strRPTPrinterName after
    ''' closing can only mean Cancel.
    ''' </summary>
    Public Overridable Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Try
            If NTSCStr(cbPrinter.SelectedValue) = "" Then
                oApp.MsgBoxErr(oApp.Tr(Me, 130994234337175845, "Selezionare una stampante, oppure annullare la stampa"))
                Exit Sub

            End If
            strRPTPrinterName = NTSCStr(cbPrinter.SelectedValue)
            nRPTCopies = NTSCInt(edCopie.Text)
            ' The check boxes are stored as 2 when checked and 1 when not, the same codes Load
            ' reads back.
            nRPTOrientation = NTSCInt(IIf(ckOrizzontale.Checked, "2", "1"))
            nRPTDuplex = NTSCInt(cbFronteretro.SelectedValue)
            nRPTColor = NTSCInt(IIf(ckColori.Checked, "2", "1"))
            nRPTPaperSize = NTSCInt(cbCarta.SelectedValue)
            nRPTPaperBin = NTSCInt(cbCassetto.SelectedValue)

            Me.Close()

        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only the printer name is cleared; the other fields keep whatever values they had.
    ''' </summary>
    Public Overridable Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            strRPTPrinterName = ""
            Me.Close()

        Catch ex As Exception
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

#End Region

End Class
