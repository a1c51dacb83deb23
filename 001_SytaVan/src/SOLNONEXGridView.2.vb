' Adds export and printing of the grid's contents to the NTSGridView grid view. NTSExport checks
' the user's permissions and settings and builds a file name on the desktop from the bound table.
' It can ask the user for a path, then hands the file to one writer per format, and it can open
' the result afterwards. Each writer shows a wait cursor, writes the file and can show a
' completion message. Writers pass their own errors to GestError and restore the cursor in
' Finally. The print preview and the print methods build a landscape A4 DevExpress printable link
' of the GridControl with a header and a footer. Every public entry point raises
' NTSBeforeGridConfig first and NTSAfterGridConfig in Finally.
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Data.OleDb

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports DevExpress.XtraEditors.Repository
Imports SytaVan.CLE__CLASS
Imports DevExpress.XtraGrid.Export
Imports DevExpress.XtraPrinting

Partial Public Class NTSGridView
	Inherits DevExpress.XtraGrid.Views.Grid.GridView

	' *** Funzione per esportare
	Public Overridable Function NTSExport(ByVal lTipo As Integer) As Boolean
		' Path-prompt setting: only the value -1 opens the save dialog, and any other value keeps
		' the desktop path built below.
		Dim nStampaPath As Integer
		' Every export starts from the desktop folder, and the name and extension are appended
		' below, e.g. table T1 exported with lTipo 3 becomes the desktop folder plus "\T1.xls".
		Dim strFileExport As String = oApp.DesktopDir & "\"

		Try
			' This is raised inside Try, so the matching after-event in Finally fires on every
			' exit, including the early Return False paths.
			RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("ExportGrid", CStr(lTipo)))

			' Only the Excel kind (3) is capped, and a grid with more than 65530 rows is refused
			' before any name or dialog is produced.
			If lTipo = 3 Then
				If Me.RowCount > 65530 Then
					oApp.MsgBoxInfo(oApp.Tr(Me, 128690800256718750, "Export annullato: nella griglia sono presenti più di 65536 righe. Excel non supporta più di 65536 righe"))
					Return False
				End If
			End If

			If Not oMenu Is Nothing Then
				' CBool on the stored text means a nonzero number such as 1 or -1 blocks the
				' export for this user, while the default "0" allows it.
				If CBool(oMenu.GetSettingBus("OPZIONIUT", ".", ".", "GridDisableExport", "0", " ", "0")) Then
					oApp.MsgBoxInfo(oApp.Tr(Me, 128933551773818645, "Stampa annullata: l'utente non è abilitato per l'export dati"))
					Return False
				End If
			End If

			' The user-level value wins unless it is 1, the default, in which case the general
			' option is read; so a user value of -1 or 0 overrides the general setting.
			nStampaPath = NTSCInt(oMenu.GetSettingBus("OPZIONIUT", ".", ".", "EsportazioneDaGrigliaChiediPercorso", "1", ".", "1"))
			If nStampaPath = 1 Then
				nStampaPath = NTSCInt(oMenu.GetSettingBus("OPZIONI", ".", ".", "EsportazioneDaGrigliaChiediPercorso", "1", ".", "1"))
			End If

			' Checked before the file name is built, because the name comes from the bound table.
			If Me.GridControl.DataSource Is Nothing Then
				oApp.MsgBoxErr(oApp.Tr(Me, 130910200961878183, "La griglia non è collegata a nessun dato. Prima eseguire una ricerca per alimentare la griglia"))
				Return False
			End If

			' The grid must be bound through a BindingSource that wraps a DataTable, and a blank
			' table name falls back to the view's Name.
			If CType(CType(Me.GridControl.DataSource, BindingSource).DataSource, DataTable).TableName.Trim = "" Then
				strFileExport = strFileExport & Me.Name
			Else
				strFileExport = strFileExport & CType(CType(Me.GridControl.DataSource, BindingSource).DataSource, DataTable).TableName
			End If

			' Kinds other than 3, 4, 9, 10 and 12 get no extension and match no writer below.
			Select Case lTipo
				Case 3
					strFileExport = strFileExport & ".xls"
				Case 4
					strFileExport = strFileExport & ".html"
				Case 9
					strFileExport = strFileExport & ".rtf"
				Case 10
					strFileExport = strFileExport & ".pdf"
				Case 12
					strFileExport = strFileExport & ".csv"
			End Select

			If nStampaPath = -1 Then

				' The proposed desktop path pre-fills the dialog, and cancelling returns False
				' before any file is written.
				Dim sfd As New NTSSaveFileDialog
				sfd.FileName = strFileExport
				sfd.oMenu = oMenu

				If sfd.ShowDialog() = DialogResult.OK Then
					strFileExport = sfd.FileName
				Else
					Return False
				End If

			End If

			' Each writer is asked to show its own completion message, and because the writers
			' catch their own errors, a failed write does not stop the launch step below.
			Select Case lTipo
				Case 3
					NTSExportXLS(strFileExport, True)
				Case 4
					NTSExportHTML(strFileExport, True)
				Case 9
					NTSExportRTF(strFileExport, True)
				Case 10
					NTSExportPDF(strFileExport, True)
				Case 12
					NTSExportCSV(strFileExport, True)
			End Select

			' Same two-level lookup as the path setting, and -1 opens the written file through the
			' shell with its associated program.
			Dim nEsporrta As Integer = NTSCInt(oMenu.GetSettingBus("OPZIONIUT", ".", ".", "EsportazioneDaGrigliaAvviaFile", "1", ".", "1"))
			If nEsporrta = 1 Then
				nEsporrta = NTSCInt(oMenu.GetSettingBus("OPZIONI", ".", ".", "EsportazioneDaGrigliaAvviaFile", "1", ".", "1"))
			End If

			If nEsporrta = -1 Then
				System.Diagnostics.Process.Start(strFileExport)
			End If

			Return True
		Catch ex As Exception
			' After an error the Function runs to its end without a Return, so it yields the
			' Boolean default, False.
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("ExportGrid", CStr(lTipo)))
		End Try
	End Function

	' *** Funzione per esportare su Excel
	Public Overridable Sub NTSExportXLS(ByVal strFileExport As String, ByVal bvisMsgEnd As Boolean)
		' The link is built by the view's CreateExportLink around an XLS provider that writes
		' straight to the given path.
		Dim oExportLink As GridViewExportLink = Nothing
		Try
			Dim strRitorno As String
			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor

			'Create an instance of link
			oExportLink = CreateExportLink(New DevExpress.XtraExport.ExportXlsProvider(strFileExport))

			'Setting Up Options, for example
			oExportLink.ExportCellsAsDisplayText = False
			' Underlying values are written rather than display text, unlike the HTML writer.
			oExportLink.ExportAll = True

			oExportLink.ExportTo(True)

			' The cursor is reset before the message box so the user does not wait on a busy
			' cursor, and Finally resets it again on the error path.
			Me.GridControl.FindForm.Cursor = Cursors.Default

			If bvisMsgEnd Then
				oApp.MsgBoxInfo(oApp.Tr(Me, 128933552365091349, "Elaborazione terminata. Generato file |" & strFileExport & "|"))
			End If
		Catch ex As Exception
			' ex.ToString includes inner exceptions, so an overflow anywhere in the chain gets a
			' specific message, the partial file is deleted and GestError is skipped. If the
			' message or the delete fails, the empty Catch drops through to the generic handler.
			If ex.ToString.ToUpper.IndexOf("OVERFLOWEXCEPTION") > -1 Then
				Try
					oApp.MsgBoxErr(oApp.Tr(Me, 129780199695302702, "Errore interno al motore di export su Excel: Numero di celle troppo elevato da esportare." & vbCrLf _
		& "Si consiglia di ridurre il numero di righe da esportare o di scegliere alternativamente il formato csv"))

					IO.File.Delete(strFileExport)
					Exit Sub
				Catch
				End Try
			End If
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			Me.GridControl.FindForm.Cursor = Cursors.Default
		End Try
	End Sub

	' *** Funzione per esportare su HTML
	Public Overridable Sub NTSExportHTML(ByVal strFileExport As String, ByVal bvisMsgEnd As Boolean)
		Dim oExportLink As GridViewExportLink = Nothing
		Try
			Dim strRitorno As String
			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor

			'Create an instance of link
			oExportLink = CreateExportLink(New DevExpress.XtraExport.ExportHtmlProvider(strFileExport))

			'Setting Up Options, for example
			oExportLink.ExportCellsAsDisplayText = True
			' Display text is exported here, so values appear formatted as in the grid.
			oExportLink.ExportAll = True

			oExportLink.ExportTo(True)

			Me.GridControl.FindForm.Cursor = Cursors.Default

			If bvisMsgEnd Then
				oApp.MsgBoxInfo(oApp.Tr(Me, 128933552426499957, "Elaborazione terminata. Generato file |" & strFileExport & "|"))
			End If
		Catch ex As Exception
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			Me.GridControl.FindForm.Cursor = Cursors.Default
		End Try
	End Sub

	' *** Funzione per esportare su RTF
	Public Overridable Sub NTSExportRTF(ByVal strFileExport As String, ByVal bvisMsgEnd As Boolean)
		Try
			Dim strRitorno As String
			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor

			' Uses the view's own RTF export, with no export link or options.
			Me.ExportToRtf(strFileExport)

			Me.GridControl.FindForm.Cursor = Cursors.Default

			If bvisMsgEnd Then
				oApp.MsgBoxInfo(oApp.Tr(Me, 128933552478533205, "Elaborazione terminata. Generato file |" & strFileExport & "|"))
			End If
		Catch ex As Exception
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			Me.GridControl.FindForm.Cursor = Cursors.Default
		End Try
	End Sub

	' *** Funzione per esportare su PDF
	Public Overridable Sub NTSExportPDF(ByVal strFileExport As String, ByVal bvisMsgEnd As Boolean)
		Try
			Dim strRitorno As String
			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor

			' Uses the view's own PDF export, with no export link or options.
			Me.ExportToPdf(strFileExport)

			Me.GridControl.FindForm.Cursor = Cursors.Default
			If bvisMsgEnd Then
				oApp.MsgBoxInfo(oApp.Tr(Me, 128933552534941621, "Elaborazione terminata. Generato file |" & strFileExport & "|"))
			End If
		Catch ex As Exception
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			Me.GridControl.FindForm.Cursor = Cursors.Default
		End Try
	End Sub

	' *** Funzione per esportare su CSV
	Public Overridable Sub NTSExportCSV(ByVal strFileExport As String, ByVal bvisMsgEnd As Boolean)
		Dim nRow As Integer = 0
		Dim nColumn As Integer = 0

		Dim strRigaIntestazione As String = ""
		Dim strRigaDati As String = ""
		' Opened with append False, so an existing file is overwritten. The writer is created
		' before Try, so a failure to open the path goes to the caller; NTSExport catches it
		' there.
		Dim sw As New StreamWriter(strFileExport, False)
		Try
			Dim strRitorno As String
			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor


			' Only visible columns are written, in the Columns collection order, and each caption
			' is followed by ';', so every line ends with a separator.
			For nColumn = 0 To Me.Columns.Count - 1
				If Me.Columns(nColumn).Visible Then
					strRigaIntestazione = strRigaIntestazione & Me.Columns(nColumn).Caption & ";"
				End If
			Next
			sw.WriteLine(strRigaIntestazione)

			' Walks the data row handles 0 to DataRowCount-1 and reads each visible column by
			' FieldName.
			For nRow = 0 To Me.DataRowCount - 1
				strRigaDati = ""

				For nColumn = 0 To Me.Columns.Count - 1
					If Me.Columns(nColumn).Visible Then
						' Semicolons inside a value become commas so they cannot split a field,
						' e.g. "a;b" is written as "a,b;".
						strRigaDati = strRigaDati & NTSCStr(Me.GetRowCellValue(nRow, Me.Columns(nColumn).FieldName)).Replace(";", ",") & ";"
					End If
				Next

				' Rows whose visible cells are all blank are skipped: two empty cells give ";;",
				' which is empty once the separators are removed and trimmed.
				If strRigaDati.Replace(";", "").Trim <> "" Then
					' CR and LF are removed so a multi-line cell stays on one CSV line, e.g. "x",
					' CR, LF, "y" becomes "xy".
					sw.WriteLine(strRigaDati.Replace(vbCr, "").Replace(vbLf, ""))
				End If
			Next

			' Flushed and closed before the completion message so the file is complete when the
			' user is told, and Finally closes it again on both paths.
			sw.Flush()
			sw.Close()

			Me.GridControl.FindForm.Cursor = Cursors.Default

			If bvisMsgEnd Then
				oApp.MsgBoxInfo(oApp.Tr(Me, 128933552584631029, "Elaborazione terminata. Generato file |" & strFileExport & "|"))
			End If
		Catch ex As Exception
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			sw.Close()
			Me.GridControl.FindForm.Cursor = Cursors.Default
		End Try
	End Sub

	' *** Lancia l'anteprima della stampa
	Public Overridable Sub NTSPrintPreview()
		Try
			' An empty header makes the overload prompt for a title, and an empty footer leaves
			' the footer's left slot blank.
			Call NTSPrintPreview("", "")
		Catch ex As Exception
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			Me.GridControl.FindForm.Cursor = Cursors.Default
		End Try
	End Sub

	' *** Lancia l'anteprima della stampa
	Public Overridable Sub NTSPrintPreview(ByVal strHeader As String, ByVal strFooter As String)
		Dim strReport As String
		Try
			RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("PreviewPrint", ""))

			' When IsBis is set the function is refused, but Exit Sub still runs Finally, so the
			' after-event fires.
			If CLN__STD.IsBis Then
				oApp.MsgBoxErr(oApp.Tr(Me, 130252706352553665, "Funzione non abilitata da SBC." & vbCrLf & "Utilizzare l'apposita funzione nel menu a sinistra della griglia"))
				Exit Sub
			End If

			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor

			' When this is false, the message below is shown instead of a preview.
			If Me.GridControl.IsPrintingAvailable Then

				' Columns keep their own widths instead of being fitted to the page, and even rows
				' print on white.
				Me.OptionsPrint.AutoWidth = False
				Me.OptionsPrint.UsePrintStyles = True
				Me.OptionsPrint.EnableAppearanceEvenRow = True
				Me.AppearancePrint.EvenRow.BackColor = Color.White

				strReport = ""

				' chiede in input il titolo per la stampa
				If strHeader = "" Then
					' The default title is the form's caption, and a blank answer cancels the
					' preview.
					strReport = Me.GridControl.FindForm.Text
					strReport = oApp.InputBoxNew(oApp.Tr(Me, 128581902831093750, "Intestazione per la stampa"), strReport)
					If strReport.Trim = "" Then Exit Sub
				Else
					strReport = strHeader
				End If

				' costruzione della stampa
				Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
				' A new PrintingSystem and link are built on each call, and the link renders the
				' whole GridControl.
				Dim pcl As New DevExpress.XtraPrinting.PrintableComponentLink()

				ps.Links.AddRange(New Object() {pcl})

				'Set the Template's Component property to the 
				'DevExpress.XtraGrid.GridControl component.
				pcl.Component = Me.GridControl

				'Set header and footer to print
				pcl.PageHeaderFooter = New DevExpress.XtraPrinting.PageHeaderFooter( _
					New DevExpress.XtraPrinting.PageHeaderArea(New String() {strReport, "", Date.Now.ToShortDateString}, New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte)), DevExpress.XtraPrinting.BrickAlignment.Near), _
					New DevExpress.XtraPrinting.PageFooterArea(New String() {strFooter, "", "[Pagina #]"}, New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte)), DevExpress.XtraPrinting.BrickAlignment.Near))

				' Margins are in hundredths of an inch: 20 left, 20 right, 70 top and 30 bottom.
				' The header above fills the left, centre and right slots with the title, nothing
				' and today's short date. The footer holds the footer text, nothing and the
				' "[Pagina #]" page field.
				pcl.Margins = New System.Drawing.Printing.Margins(20, 20, 70, 30)

				' Orientamento pagina
				pcl.Landscape = True

				' Posiziona il sistema di stampa 
				pcl.PaperKind = PaperKind.A4
				' CreateDocument comes after the PrintingSystem and all page settings are
				' assigned, because the document is built from them.
				pcl.PrintingSystem = ps

				'  Build the document that will be previewed. 
				pcl.CreateDocument()

				'  Display the document. 
				pcl.ShowPreview()
			Else
				oApp.MsgBoxInfo(oApp.Tr(Me, 128357955083648000, "Stampa griglia non abilitata. File DevExpress.XtraPrinting non trovato"))
			End If

		Catch ex As Exception
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			' Restores the cursor and raises the after-event even when the title prompt is
			' cancelled.
			Me.GridControl.FindForm.Cursor = Cursors.Default

			RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("PreviewPrint", ""))
		End Try
	End Sub

	' *** Lancia la stampa
	Public Overridable Sub NTSPrint()
		Dim ps As DevExpress.XtraPrinting.PrintingSystem
		Dim pcl As DevExpress.XtraPrinting.PrintableComponentLink
		Dim prnDoc As System.Drawing.Printing.PrintDocument
		Dim strReport As String

		Try
			RaiseEvent NTSBeforeGridConfig(Me, New NTSEventArgs("Print", ""))

			' Same refusal as the preview, and the after-event still fires from Finally.
			If CLN__STD.IsBis Then
				oApp.MsgBoxErr(oApp.Tr(Me, 130252709390878776, "Funzione non abilitata da SBC." & vbCrLf & "Utilizzare l'apposita funzione nel menu a sinistra della griglia"))
				Exit Sub
			End If

			Me.GridControl.FindForm.Cursor = Cursors.WaitCursor

			If Me.GridControl.IsPrintingAvailable Then

				Me.OptionsPrint.AutoWidth = False
				Me.OptionsPrint.UsePrintStyles = True
				Me.OptionsPrint.EnableAppearanceEvenRow = True
				Me.AppearancePrint.EvenRow.BackColor = Color.White


				strReport = ""
				' chiede in input il titolo per la stampa
				strReport = Me.GridControl.FindForm.Text
				' Unlike the preview, the title is always asked for and the footer's left slot is
				' always empty.
				strReport = oApp.InputBoxNew(oApp.Tr(Me, 130420423218310312, "Intestazione per la stampa"), strReport)
				If strReport.Trim = "" Then Exit Sub

				' costruzione della stampa
				ps = New DevExpress.XtraPrinting.PrintingSystem()
				pcl = New DevExpress.XtraPrinting.PrintableComponentLink()

				ps.Links.AddRange(New Object() {pcl})

				'Set the Template's Component property to the 
				'DevExpress.XtraGrid.GridControl component.
				pcl.Component = Me.GridControl

				'Set header and footer to print
				pcl.PageHeaderFooter = New DevExpress.XtraPrinting.PageHeaderFooter( _
					New DevExpress.XtraPrinting.PageHeaderArea(New String() {strReport, "", Date.Now.ToShortDateString}, New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte)), DevExpress.XtraPrinting.BrickAlignment.Near), _
					New DevExpress.XtraPrinting.PageFooterArea(New String() {"", "", "[Pagina #]"}, New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte)), DevExpress.XtraPrinting.BrickAlignment.Near))

				pcl.Margins = New System.Drawing.Printing.Margins(20, 20, 70, 30)

				' Orientamento pagina
				pcl.Landscape = True

				' Posiziona il sistema di stampa 
				pcl.PaperKind = PaperKind.A4
				pcl.PrintingSystem = ps

				' Build the document that will be printed. 
				pcl.CreateDocument()

				' A new PrintDocument is used only to read the default printer's name, so the grid
				' prints there with no printer dialog; the PrintDocument is then disposed.
				prnDoc = New PrintDocument

				pcl.Print(prnDoc.PrinterSettings.PrinterName)
				prnDoc.Dispose()
			Else
				oApp.MsgBoxInfo(oApp.Tr(Me, 129473478383925781, "Stampa griglia non abilitata. File DevExpress.XtraPrinting non trovato"))
			End If
		Catch ex As Exception
			Dim strRitorno As String
			strRitorno = GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
		Finally
			Me.GridControl.FindForm.Cursor = Cursors.Default

			' Fires on every exit, including the refused, cancelled and failed paths.
			RaiseEvent NTSAfterGridConfig(Me, New NTSEventArgs("Print", ""))
		End Try
	End Sub

End Class
