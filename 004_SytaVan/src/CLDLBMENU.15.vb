' Three data routines, each building SQL text through the CStrSQL, CDataSQL and CDblSQL helpers
' and turning any failure into an NTSException through GestError together with the SQL text.
' GetAbiBonifSepaRiferim reads scaden rows that share one row's payment and bank data within a
' given distribution. SalvaListino stores a dated price in listini. If no row is valid on the new
' date, it adds a row; if a row starts on that date, it changes that row's price; otherwise it
' shortens the row in force and adds a new one after it. LegOrgaDitt loads one organig record
' joined to tabcont into a DataSet.
Imports System.IO.Directory
Imports System.IO.File

Imports Microsoft.VisualBasic
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP.DBTIPO


Partial Public Class CLDLBMENU
  Inherits CLD__BASE


#Region " ABI - Area BonificiSEPA (generazione distinte di pagamento)"


	''' <summary>
	''' Verifica per ciascuna entrata da bonificare
	''' se esistono altre entrate con gruppo di bonifico affine
	''' </summary>
	Public Overridable Function GetAbiBonifSepaRiferim(ByVal strDitta As String, _
																										 ByVal bFiltraDatSca As Boolean, _
																										 ByVal nAnndist As Integer, _
																										 ByVal nNumdist As Integer, _
																										 ByVal strPnint As String, _
																										 ByRef dtrT As DataRow, _
																										 ByRef dttOut As DataTable) As Boolean

		' Declared outside the Try so that the Catch can pass the last built statement to
		' GestError.
		Dim strSQL As String = ""

		' A row matches only if it is flagged with sc_fldis = 'S', has the same integration value,
		' lies in the same year and number of distribution, and has every payment and bank column
		' equal to dtrT's. sc_conto, sc_abi, sc_cab and sc_coddest go in unquoted through NTSCStr,
		' so they must hold numeric text. sc_cup and sc_cig are wrapped in isnull, so a NULL in
		' the table matches an empty value in dtrT.
		Try
			'Costruisco Query
			strSQL = "SELECT sc_numdoc, sc_alfdoc, sc_numpar, sc_alfpar, sc_datdoc " & _
							 " FROM scaden " & _
							 " WHERE codditt = " & CStrSQL(strDitta) & _
							 " AND sc_fldis = 'S' AND sc_integr = " & CStrSQL(strPnint) & _
							 " And sc_tippaga = " & CStrSQL(dtrT.Item("sc_tippaga")) & _
							 " AND sc_anndist = " & nAnndist.ToString & _
							 " AND sc_numdist = " & nNumdist.ToString & _
							 " AND sc_conto = " & NTSCStr(dtrT.Item("sc_conto")) & _
							 " AND sc_abi = " & NTSCStr(dtrT.Item("sc_abi")) & _
							 " AND sc_cab = " & NTSCStr(dtrT.Item("sc_cab")) & _
							 " AND sc_banc1 = " & CStrSQL(dtrT.Item("sc_banc1")) & _
							 " AND sc_banc2 = " & CStrSQL(dtrT.Item("sc_banc2")) & _
							 " AND sc_numcc = " & CStrSQL(dtrT.Item("sc_numcc")) & _
							 " AND sc_coddest = " & NTSCStr(dtrT.Item("sc_coddest")) & _
							 " AND sc_cin = " & CStrSQL(dtrT.Item("sc_cin")) & _
							 " AND isnull(sc_cup, '') = " & CStrSQL(NTSCStr(dtrT.Item("sc_cup"))) & _
							 " AND isnull(sc_cig, '') = " & CStrSQL(NTSCStr(dtrT.Item("sc_cig"))) & _
							 " AND sc_prefiban = " & CStrSQL(dtrT.Item("sc_prefiban")) & _
							 " AND sc_swift = " & CStrSQL(dtrT.Item("sc_swift"))

			' When bFiltraDatSca is set, the match also needs the same due date as dtrT. Without
			' it, entries with different due dates are grouped together.
			If bFiltraDatSca Then strSQL &= " AND sc_datsca = " & CDataSQL(NTSCDate(dtrT.Item("sc_datsca")))

			'Apro recordset
			dttOut = OpenRecordset(strSQL)

			' Returns True on every path that does not throw. The matches, which may be none, are
			' in dttOut; dtrT is only read.
			Return True

		Catch ex As Exception
			' Wraps the error together with the SQL text that was last built.
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try

	End Function

#End Region

	''' <summary>
	''' Salva il listino nel database
	''' </summary>
	Public Overridable Function SalvaListino(ByVal strDitta As String, _
																					 ByVal strCodart As String, _
																					 ByVal nFase As Integer, _
																					 ByVal strUnmis As String, _
																					 ByVal strTipoListino As String, _
																					 ByVal nListino As Integer, _
																					 ByVal lConto As Integer, _
																					 ByVal strDatIni As String, _
																					 ByVal nCodlavo As Integer, _
																					 ByVal nCodvalu As Integer, _
																					 ByVal nCodtpro As Integer, _
																					 ByVal dPerqta As Decimal, _
																					 ByVal dPrezzo As Decimal, _
																		   Optional ByRef dbConn As Data.Common.DbConnection = Nothing) As Boolean

		' Delegates to the full overload with lCoddest = 0, so it reads and writes only rows whose
		' lc_coddest is 0.
		Try
			Return SalvaListino(strDitta, strCodart, nFase, strUnmis, strTipoListino, nListino, lConto, _
				strDatIni, nCodlavo, nCodvalu, nCodtpro, dPerqta, dPrezzo, 0, dbConn)

		Catch ex As Exception
			' The SQL text is empty here because the delegated call raises its own NTSException
			' with its statement.
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
		End Try
	End Function

	''' <summary>
	''' Salva il listino nel database
	''' </summary>
	Public Overridable Function SalvaListino(ByVal strDitta As String, _
																					 ByVal strCodart As String, _
																					 ByVal nFase As Integer, _
																					 ByVal strUnmis As String, _
																					 ByVal strTipoListino As String, _
																					 ByVal nListino As Integer, _
																					 ByVal lConto As Integer, _
																					 ByVal strDatIni As String, _
																					 ByVal nCodlavo As Integer, _
																					 ByVal nCodvalu As Integer, _
																					 ByVal nCodtpro As Integer, _
																					 ByVal dPerqta As Decimal, _
																					 ByVal dPrezzo As Decimal, _
																					 ByVal lCoddest As Integer, _
																		   Optional ByRef dbConn As Data.Common.DbConnection = Nothing) As Boolean

		' Keeps the last statement for the error handler.
		Dim strSQL As String = ""
		Dim dttT As New DataTable
		Dim dttListino As New DataTable
		' Default expiry for a new row when no later row exists for the same key.
		Dim strDatAgg As String = IntSetDate("31/12/2099")

		Try
			Dim alParams As ArrayList
			Dim oReturn As Object = Nothing

			' The parameters must stay in the same order as the signature so that a custom
			' override receives them correctly.
			alParams = New ArrayList(New Object() {strDitta, _
																							strCodart, _
																							nFase, _
																							strUnmis, _
																							strTipoListino, _
																							nListino, _
																							lConto, _
																							strDatIni, _
																							nCodlavo, _
																							nCodvalu, _
																							nCodtpro, _
																							dPerqta, _
																							dPrezzo, _
																							lCoddest, _
																							dbConn})
			' When a custom class handles this method, its boolean result is returned and none of
			' the logic below runs.
			If CheckInvokeCustomFunction(Me.CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), alParams, oReturn) Then
				Return CBool(oReturn)
			End If

			' An empty type is stored and compared as a single space, so every lc_tipo filter
			' below uses " " rather than "".
			If strTipoListino = "" Then strTipoListino = " "

			'Controllo se ho un listino con data superiore o uguale a quella inserita
			strSQL = "SELECT TOP 1 * FROM busvw_listini " & _
												" WHERE codditt = " & CStrSQL(strDitta) & _
												" AND lc_codart = " & CStrSQL(strCodart) & _
												" AND lc_fase = " & nFase.ToString() & _
												" AND lc_codlavo = " & nCodlavo.ToString() & _
												" AND lc_conto = " & lConto.ToString() & _
												" AND lc_coddest = " & lCoddest.ToString() & _
												" AND lc_tipo = " & CStrSQL(strTipoListino) & _
												" AND lc_codvalu = " & nCodvalu.ToString() & _
												" AND lc_codtpro = " & nCodtpro.ToString() & _
												" AND lc_listino = " & nListino.ToString() & _
												" AND lc_datagg <= " & CDataSQL(strDatIni) & _
												" AND lc_datscad >= " & CDataSQL(strDatIni) & _
												" AND lc_daquant = 0 AND lc_unmis = " & CStrSQL(strUnmis) & _
												" ORDER BY lc_codart, lc_fase, lc_codlavo, lc_conto, lc_codvalu, lc_codtpro, " & _
												"lc_listino, lc_datagg DESC, lc_daquant"

			' The query finds the row that covers strDatIni (lc_datagg <= date <= lc_datscad) for
			' the same full key, using only rows with lc_daquant = 0. Because of ORDER BY
			' lc_datagg DESC with TOP 1, the latest start date wins when several rows cover the
			' date. It reads the busvw_listini view, while every write goes to the listini table.
			dttT = OpenRecordset(strSQL, , dbConn)

			' No row covers the date, so a new row is added. Its expiry is the day before the next
			' later start date, or 31/12/2099 when there is none.
			If dttT.Rows.Count = 0 Then
				'Verifico se esiste una data dell'entita successiva con data maggire di quella da inserire
				strSQL = "SELECT TOP 1 lc_datagg FROM listini " & _
													" WHERE codditt = " & CStrSQL(strDitta) & _
													" AND lc_codart = " & CStrSQL(strCodart) & _
													" AND lc_fase = " & nFase.ToString() & _
													" AND lc_codlavo = " & nCodlavo.ToString() & _
													" AND lc_conto = " & lConto.ToString() & _
													" AND lc_coddest = " & lCoddest.ToString() & _
													" AND lc_tipo = " & CStrSQL(strTipoListino) & _
													" AND lc_codvalu = " & nCodvalu.ToString() & _
													" AND lc_codtpro = " & nCodtpro.ToString() & _
													" AND lc_listino = " & nListino.ToString() & _
													" AND lc_datagg > " & CDataSQL(strDatIni) & _
													" AND lc_daquant = 0 AND lc_unmis = " & CStrSQL(strUnmis) & _
													" ORDER BY lc_datagg ASC"

				dttListino = OpenRecordset(strSQL, , dbConn)

				' Example: with strDatIni 01/03 and a later row starting 01/06, strDatAgg becomes
				' 31/05, so the two periods do not overlap.
				If dttListino.Rows.Count > 0 Then strDatAgg = NTSCDate(dttListino.Rows(0).Item("lc_datagg")).AddDays(-1).ToShortDateString

				dttListino.Clear()

				' The new row covers any quantity (0 to 9999999999). Its note is NULL, its
				' lc_netto is 'N', and lc_ultagg is set to the current time.
				strSQL = _
				 "INSERT INTO listini (codditt, lc_codart, lc_codlavo, lc_conto, lc_codvalu, lc_codtpro, " & _
				 "lc_listino, lc_datagg, lc_tipo, lc_prezzo, lc_datscad, lc_daquant, lc_aquant, " & _
				 "lc_perqta, lc_unmis, lc_note, lc_netto, lc_fase, lc_coddest, lc_ultagg) VALUES (" & _
				 CStrSQL(strDitta) & _
				 ", " & CStrSQL(strCodart) & _
				 ", " & nCodlavo.ToString & _
				 ", " & lConto.ToString & _
				 ", " & nCodvalu.ToString & _
				 ", " & nCodtpro.ToString & _
				 ", " & nListino.ToString & _
				 ", " & CDataSQL(strDatIni) & _
				 "," & CStrSQL(strTipoListino) & _
				 ", " & CDblSQL(dPrezzo) & _
				 ", " & CDataSQL(strDatAgg) & _
				 ", 0, 9999999999, " & CDblSQL(dPerqta) & _
				 ", " & CStrSQL(strUnmis) & _
				 ", NULL, 'N', " & nFase.ToString() &
				 ", " & lCoddest &
				 "," & CDataOraSQL(Now) & _
				 ")"

				Execute(strSQL, , dbConn)

				'Aggiorno la data dell'ultimo listino con data minore ed ancora valida
				strSQL = "UPDATE listini SET lc_datscad = " & CDataSQL(NTSCDate(strDatIni).AddDays(-1)) & _
												", lc_ultagg = " & CDataOraSQL(Now) & _
												" WHERE codditt = " & CStrSQL(strDitta) & _
												" AND lc_codart = " & CStrSQL(strCodart) & _
												" AND lc_fase = " & nFase.ToString() & _
												" AND lc_codlavo = " & nCodlavo.ToString() & _
												" AND lc_conto = " & lConto.ToString() & _
												" AND lc_coddest = " & lCoddest.ToString() & _
												" AND lc_tipo = " & CStrSQL(strTipoListino) & _
												" AND lc_codvalu = " & nCodvalu.ToString() & _
												" AND lc_codtpro = " & nCodtpro.ToString() & _
												" AND lc_listino = " & nListino.ToString() & _
												" AND lc_datagg < " & CDataSQL(strDatIni) & _
												" AND lc_daquant = 0 AND lc_unmis = " & CStrSQL(strUnmis)

				' Every earlier row of the same key (lc_datagg < strDatIni) gets its expiry set to
				' the day before strDatIni. Example: a new start of 01/03 sets 28/02 on all of
				' them, not only on the most recent one.
				Execute(strSQL, , dbConn)

			Else
				' The covering row starts on the same day, so only its price and lc_ultagg change.
				' lc_perqta and the expiry keep their old values.
				If NTSCDate(dttT.Rows(0).Item("lc_datagg")) = NTSCDate(strDatIni) Then
					'Aggiorno il prezzo del listino
					strSQL = "UPDATE listini SET lc_prezzo = " & CDblSQL(dPrezzo) & _
													", lc_ultagg = " & CDataOraSQL(Now) & _
													" WHERE codditt = " & CStrSQL(strDitta) & _
													" AND lc_codart = " & CStrSQL(strCodart) & _
													" AND lc_fase = " & nFase.ToString() & _
													" AND lc_codlavo = " & nCodlavo.ToString() & _
													" AND lc_conto = " & lConto.ToString() & _
													" AND lc_coddest = " & lCoddest.ToString() & _
													" AND lc_tipo = " & CStrSQL(strTipoListino) & _
													" AND lc_codvalu = " & nCodvalu.ToString() & _
													" AND lc_codtpro = " & nCodtpro.ToString() & _
													" AND lc_listino = " & nListino.ToString() & _
													" AND lc_datagg = " & CDataSQL(NTSCDate(dttT.Rows(0).Item("lc_datagg"))) & _
													" AND lc_daquant = 0 AND lc_unmis = " & CStrSQL(strUnmis)

					' The WHERE uses the found row's lc_datagg and the full key, so it changes
					' that one dated row and no others.
					Execute(strSQL, , dbConn)
				Else

					'Controllo se esiste un listino successivo
					strSQL = "SELECT TOP 1 lc_datagg FROM listini " & _
														" WHERE codditt = " & CStrSQL(strDitta) & _
														" AND lc_codart = " & CStrSQL(strCodart) & _
														" AND lc_fase = " & nFase.ToString() & _
														" AND lc_codlavo = " & nCodlavo.ToString() & _
														" AND lc_conto = " & lConto.ToString() & _
														" AND lc_coddest = " & lCoddest.ToString() & _
														" AND lc_tipo = " & CStrSQL(strTipoListino) & _
														" AND lc_codvalu = " & nCodvalu.ToString() & _
														" AND lc_codtpro = " & nCodtpro.ToString() & _
														" AND lc_listino = " & nListino.ToString() & _
														" AND lc_datagg > " & CDataSQL(NTSCDate(dttT.Rows(0).Item("lc_datagg"))) & _
														" AND lc_daquant = 0 AND lc_unmis = " & CStrSQL(strUnmis) & _
														" ORDER BY lc_datagg ASC"

					' Looks for the first row of the key that starts after the covering row.
					dttListino = OpenRecordset(strSQL, , dbConn)

					If dttListino.Rows.Count > 0 Then _
						strDatAgg = NTSCDate(dttListino.Rows(0).Item("lc_datagg")).AddDays(-1).ToShortDateString

					' Empties the lookup table before it is filled again below.
					dttListino.Clear()

					'Aggiorno la data dell'ultimo listino con data maggiore
					strSQL = "UPDATE listini SET lc_datscad = " & CDataSQL(NTSCDate(strDatIni).AddDays(-1)) & _
													", lc_ultagg = " & CDataOraSQL(Now) & _
													" WHERE codditt = " & CStrSQL(strDitta) & _
													" AND lc_codart = " & CStrSQL(strCodart) & _
													" AND lc_fase = " & nFase.ToString() & _
													" AND lc_codlavo = " & nCodlavo.ToString() & _
													" AND lc_conto = " & lConto.ToString() & _
													" AND lc_coddest = " & lCoddest.ToString() & _
													" AND lc_tipo = " & CStrSQL(strTipoListino) & _
													" AND lc_codvalu = " & nCodvalu.ToString() & _
													" AND lc_codtpro = " & nCodtpro.ToString() & _
													" AND lc_listino = " & nListino.ToString() & _
													" AND lc_datagg = " & CDataSQL(NTSCDate(dttT.Rows(0).Item("lc_datagg"))) & _
													" AND lc_daquant = 0 AND lc_unmis = " & CStrSQL(strUnmis)

					' Shortens the covering row so that it ends the day before strDatIni. Example:
					' a row valid 01/01–31/12 with a new start of 01/06 becomes 01/01–31/05.
					Execute(strSQL, , dbConn)

					'Verifico se esiste una data dell'entita successiva con data maggire di quella da inserire
					strDatAgg = IntSetDate("31/12/2099")
					strSQL = "SELECT TOP 1 lc_datagg FROM listini " & _
														" WHERE codditt = " & CStrSQL(strDitta) & _
														" AND lc_codart = " & CStrSQL(strCodart) & _
														" AND lc_fase = " & nFase.ToString() & _
														" AND lc_codlavo = " & nCodlavo.ToString() & _
														" AND lc_conto = " & lConto.ToString() & _
														" AND lc_coddest = " & lCoddest.ToString() & _
														" AND lc_tipo = " & CStrSQL(strTipoListino) & _
														" AND lc_codvalu = " & nCodvalu.ToString() & _
														" AND lc_codtpro = " & nCodtpro.ToString() & _
														" AND lc_listino = " & nListino.ToString() & _
														" AND lc_datagg > " & CDataSQL(NTSCDate(dttT.Rows(0).Item("lc_datagg"))) & _
														" AND lc_daquant = 0 AND lc_unmis = " & CStrSQL(strUnmis) & _
														" ORDER BY lc_datagg ASC"

					' Same lookup, run after the expiry default is reset, so strDatAgg is the day
					' before the next start after the covering row, or 31/12/2099.
					dttListino = OpenRecordset(strSQL, , dbConn)

					If dttListino.Rows.Count > 0 Then strDatAgg = _
						NTSCDate(dttListino.Rows(0).Item("lc_datagg")).AddDays(-1).ToShortDateString

					dttListino.Clear()

					strSQL = _
					 "INSERT INTO listini (codditt, lc_codart, lc_codlavo, lc_conto, lc_codvalu, lc_codtpro, " & _
					 "lc_listino, lc_datagg, lc_tipo, lc_prezzo, lc_datscad, lc_daquant, lc_aquant, " & _
					 "lc_perqta, lc_unmis, lc_note, lc_netto, lc_fase, lc_coddest, lc_ultagg) VALUES (" & _
					 CStrSQL(strDitta) & _
					 ", " & CStrSQL(strCodart) & _
					 ", " & nCodlavo.ToString & _
					 ", " & lConto.ToString & _
					 ", " & nCodvalu.ToString & _
					 ", " & nCodtpro.ToString & _
					 ", " & nListino.ToString & _
					 ", " & CDataSQL(strDatIni) & _
					 "," & CStrSQL(strTipoListino) & _
					 ", " & CDblSQL(dPrezzo) & _
					 ", " & CDataSQL(strDatAgg) & _
					 ", 0, 9999999999, " & CDblSQL(dPerqta) & _
					 ", " & CStrSQL(strUnmis) & _
					 ", NULL, 'N', " & nFase.ToString() &
					 ", " & lCoddest &
					 "," & CDataOraSQL(Now) & _
					 ")"

					' Adds the new row from strDatIni to strDatAgg. Continuing the example, this
					' is 01/06 up to the day before the next row's start, or up to 31/12/2099.
					Execute(strSQL, , dbConn)
				End If
			End If

			' Releases the rows of the first lookup.
			dttT.Clear()

			' Returns True on every path that does not throw, whichever branch ran.
			Return True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function

	''' <summary>
	''' Reads the organig record of the firm whose og_progr equals the number in strValuein.
	''' </summary>
	Public Overridable Function LegOrgaDitt(ByVal strDitta As String, _
																					ByVal strValuein As String, _
																					ByVal bObbl As Boolean, _
																					ByRef strOut As String, _
												 ByRef strError As String, _
												 ByRef ds As DataSet) As Boolean
		Dim strSQL As String = ""
		Try

			' Val followed by CLng turns non-numeric text into 0. The LEFT JOIN keeps the organig
			' row even when tabcont has no match; the tb_descont columns are then NULL.
			strSQL = " SELECT og_codcont, tb_descont, tb_descont2, og_descont, og_descont2 " & _
						" FROM (organig LEFT JOIN tabcont ON organig.codditt = tabcont.codditt AND organig.og_codcont = tabcont.tb_codcont) " & _
						" WHERE organig.codditt = " & CStrSQL(strDitta) & " And og_progr = " & CLng(Val(strValuein)).ToString

			' Fills ds from the DBAZI database under the table name "ORGANIG", so callers read
			' ds.Tables("ORGANIG").
			ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ORGANIG")

			' Returns True whether or not a record was found; callers must check the row count of
			' the table.
			Return True
		Catch ex As Exception
			' Passes the failing statement to GestError before rethrowing.
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try

	End Function

End Class
