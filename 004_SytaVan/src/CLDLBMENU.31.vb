' Builds and runs SQL for a promotions flow and a few upkeep tasks. The two loaders return promo
' rows from tabrepr: CaricaPromoDaTipoTessera filters through the card-type links in relinkpt,
' with optional department, plant, date, time and weekday checks, and CaricaPromoSpecificheCliente
' filters through the account links in relinkpc with fixed date and time checks. Both add zeroed
' xx_ columns, and TrovaNumeroUsiPromo fills xx_npromo or xx_nprclie from past retail documents,
' or adds per-article tables to a DataSet. Other helpers load gift article rows, load size rows,
' switch the dichint closure flag on a caller's connection, enable modules and delete saved PDF
' attachments. Every method turns a failure into an NTSException through GestError, passing the
' SQL it was running.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports SytaVan.CLN__STD


Partial Public Class CLDLBMENU
    Inherits CLD__BASE

	'Prende da tabrepr tutte le promo abilitate per il tipo passato in input
	'e i parametri di reparto/stabilimento
	'lReparto = 0  se non si ha il reparto del documento da controllare
	'lStabilimento = 0  se non si ha lo stabilimento associato al documento da controllare
	'Se bApplicabiliAdesso = true  prende solo quelle applicabili nella data e ora corrente
	'Se bApplicabiliAdesso = false  prende tutte quelle abilitate (che verranno valutate dppo rispetto
	'				al documento di riferimento

	Public Overridable Function CaricaPromoDaTipoTessera(ByVal strDitta As String, ByVal lTipoTessera As Integer, ByVal lReparto As Integer, ByVal lStabilimento As Integer, ByVal bApplicabiliAdesso As Boolean, ByVal dtDate As Date, ByVal dOra As Decimal, ByRef dttPromo As DataTable) As Boolean
		' Declared outside the Try so the Catch can hand the last built statement to GestError;
		' the same pattern is used in every method below.
		Dim strSQL As String = ""
		Try
			' The WHERE tests relinkpt columns, so the LEFT JOIN keeps only promos that have an
			' enabled link for lTipoTessera. xx_prior carries the link priority, backcolor_row
			' starts at -1 and the other xx_ columns start at 0.
			strSQL = "SELECT tabrepr.*, 0 AS xx_npromo, 0 AS xx_nprclie," & _
					 " 0 AS xx_contratto, 0 AS xx_agente, 0 AS xx_nagente, rel_prior AS xx_prior, " & _
					 "-1 AS backcolor_row " & _
					 " FROM tabrepr " & _
					 " LEFT JOIN relinkpt ON tabrepr.codditt = relinkpt.codditt AND tabrepr.tb_codrepr = relinkpt.rel_codrepr " & _
					 " WHERE tabrepr.codditt = " & CStrSQL(strDitta) & _
					 " AND relinkpt.rel_codrett = " & lTipoTessera & _
					 " AND rel_abilitato = 'S'"
			' Added only when a department or a plant is given. A promo passes if it has no
			' tb_codrere and no rereprom rows, or its tb_codrere equals lReparto, or a rereprom
			' row matches the department or the plant (with rp_codrere 0). Example with lReparto 3
			' and lStabilimento 5: tb_codrere 3 passes; tb_codrere 0 with a row rp_codstab 5,
			' rp_codrere 0 passes; tb_codrere 0 whose only row is rp_codstab 7, rp_codrere 0 is
			' dropped.
			If lReparto <> 0 Or lStabilimento <> 0 Then
				strSQL &= " AND ((tb_codrere = 0 AND (SELECT count(*) " & _
						  "                             FROM rereprom " & _
						  "                            WHERE rereprom.codditt = tabrepr.codditt " & _
						  "                              AND rp_codrepr = tb_codrepr) = 0) " & _
						  "       OR tb_codrere = " & lReparto & _
						  " OR (SELECT count(*) " & _
						  "                                              FROM rereprom " & _
						  "                                             WHERE rereprom.codditt = tabrepr.codditt " & _
						  "                                               AND rp_codrepr = tb_codrepr " & _
						  "                                               AND (rp_codrere = " & lReparto & _
						  "                                                OR (rp_codstab = " & lStabilimento & _
						  "                                                AND rp_codrere = 0))) > 0)"
			End If
			' Without this flag there is no date, time or weekday filter, and the caller must
			' judge each promo. With it, dtDate and dOra must fall inclusively within the promo's
			' date and hour ranges, and dOra goes through CDblSQL as a decimal.
			If bApplicabiliAdesso Then
				strSQL &= " AND " & CDataSQL(dtDate) & " BETWEEN tb_datini AND tb_datfin " & _
						  " AND " & CDblSQL(dOra) & " BETWEEN tb_orini AND tb_orfin "
				
				' Adds exactly one weekday test because all seven DayOfWeek values are covered;
				' for example, a Wednesday date requires tb_flmer = 'S'.
				Select Case dtDate.DayOfWeek
					Case DayOfWeek.Monday : strSQL &= " AND tb_fllun = 'S'"
					Case DayOfWeek.Tuesday : strSQL &= " AND tb_flmar = 'S'"
					Case DayOfWeek.Wednesday : strSQL &= " AND tb_flmer = 'S'"
					Case DayOfWeek.Thursday : strSQL &= " AND tb_flgio = 'S'"
					Case DayOfWeek.Friday : strSQL &= " AND tb_flven = 'S'"
					Case DayOfWeek.Saturday : strSQL &= " AND tb_flsab = 'S'"
					Case DayOfWeek.Sunday : strSQL &= " AND tb_fldom = 'S'"
				End Select
			End If
			
			' Rows come back in ascending link priority, the order the caller sees them in.
			strSQL &= " ORDER BY rel_prior "

			' The result reaches the caller only through ByRef dttPromo. The function returns True
			' or throws and never returns False.
			dttPromo = OpenRecordset(strSQL)
			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function

	'Prende da tabrepr tutte le promo abilitate per il contoe i parametri di reparto 
	'lReparto = 0  se non si ha il reparto del documento da controllare
	Public Overridable Function CaricaPromoSpecificheCliente(ByVal strDitta As String, ByVal lConto As Integer, ByVal lReparto As Integer, ByVal dtDate As Date, ByVal dOra As Decimal, ByRef dttPromo As DataTable) As Boolean
		Dim strSQL As String = ""
		Try
			' The computed tb_nprclie is the promo's tb_nprclie times the number of relinkpc rows
			' linking it to lConto; for example, 2 times 3 links gives 6. rel_datini and
			' rel_datfin are aliased as the promo date columns ahead of tabrepr.*, which also has
			' columns with those names. Unlike the card-type loader, this query adds no xx_agente,
			' xx_nagente or backcolor_row columns.
			strSQL = "SELECT (tb_nprclie *" & _
					 " (SELECT COUNT(codditt)" & _
					 " FROM relinkpc AS relinkpc_2 " & _
					 " WHERE(relinkpc_2.codditt = tabrepr.codditt" & _
					 " And relinkpc_2.rel_codrepr = tb_codrepr)  AND relinkpc_2.rel_conto = " & lConto & ")) AS tb_nprclie, " & _
					 "  rel_datini AS tb_datini, rel_datfin AS tb_datfin, " & _
					 " tabrepr.*, 0 AS xx_npromo, 0 AS xx_nprclie, 0 AS xx_contratto, 0 AS xx_prior " & _
					 " FROM tabrepr " & _
					 " LEFT JOIN relinkpc ON tabrepr.codditt = relinkpc.codditt AND tabrepr.tb_codrepr = relinkpc.rel_codrepr " & _
					 " WHERE tabrepr.codditt = " & CStrSQL(strDitta) & _
					 " AND relinkpc.rel_conto = " & lConto & _
					 " AND relinkpc.rel_progr IN (SELECT rel_progr FROM relinkpc AS relinkpc_3 " & _
					 "                           WHERE relinkpc_3.codditt = tabrepr.codditt And relinkpc_3.rel_codrepr = tb_codrepr " & _
					 "                           AND relinkpc_3.rel_conto = " & lConto & ") "
			' With Option Strict Off, any nonzero lReparto converts to True. The filter then keeps
			' promos with no department or with that department.
			If lReparto Then
				strSQL &= " AND (tb_codrere = 0 OR tb_codrere = " & lReparto & ")"
			End If
			'Condizione fissa sulla data
			strSQL &= " AND " & CDataSQL(dtDate) & " BETWEEN rel_datini AND rel_datfin " & _
					  " AND " & CDblSQL(dOra) & " BETWEEN tb_orini AND tb_orfin "

			' Always applied here: the date must fall in the link's rel_datini to rel_datfin,
			' while the hours and weekday flags come from the promo itself.
			Select Case dtDate.DayOfWeek
				Case DayOfWeek.Monday : strSQL &= " AND tb_fllun = 'S'"
				Case DayOfWeek.Tuesday : strSQL &= " AND tb_flmar = 'S'"
				Case DayOfWeek.Wednesday : strSQL &= " AND tb_flmer = 'S'"
				Case DayOfWeek.Thursday : strSQL &= " AND tb_flgio = 'S'"
				Case DayOfWeek.Friday : strSQL &= " AND tb_flven = 'S'"
				Case DayOfWeek.Saturday : strSQL &= " AND tb_flsab = 'S'"
				Case DayOfWeek.Sunday : strSQL &= " AND tb_fldom = 'S'"
			End Select

			' Same contract as the other loader: it returns True or throws.
			dttPromo = OpenRecordset(strSQL)
			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function


	'Lancia le query per recuperare i consumi locali (locale del conto per le promo cliente
	'locale di ditta per le promo ditta) della promo passata in input.
	Public Overridable Function TrovaNumeroUsiPromo(ByRef dtrRow As DataRow, ByRef dsPromoOmaggi As DataSet, ByVal lConto As Integer) As Boolean
		Dim dttInfo As DataTable
		Dim strSQL As String = ""
		Dim strSQLC As String
		Dim strWHERE As String

		Try
			' Matches movement lines where any of the six mm_codrepr slots holds this promo's
			' code. A nonzero lConto limits the count to that account's documents; zero counts
			' across the whole company.
			strWHERE = " WHERE " & NTSCInt(dtrRow("tb_codrepr")) & " IN (mm_codrepr1, mm_codrepr2, mm_codrepr3, mm_codrepr4, mm_codrepr5, mm_codrepr6)"
			If lConto Then
				strWHERE &= " AND tm_conto = " & lConto
			End If

			' Supplies the key columns of the company's retail documents (tm_retail 'S') of the
			' listed tm_tipork kinds. Every query below joins movmag to this as a derived table.
			strSQLC = " SELECT codditt, tm_anno, tm_tipork, tm_serie, tm_numdoc" & _
					  " FROM testmagc " & _
					  " WHERE codditt = " & CStrSQL(dtrRow("codditt")) & _
					  " AND tm_retail = 'S'" & _
					  " AND tm_tipork IN ('A', 'B', 'C', 'Z', 'N', 'F', 'S') "
			' Both counts are bounded by the row's tb_datini to tb_datfin window on tm_datpromo:
			' the promo's dates for the company, the link's for the customer.
			strSQLC &= " AND tm_datpromo BETWEEN " & CDataSQL(NTSCDate(dtrRow("tb_datini"))) & _
					   " AND " & CDataSQL(NTSCDate(dtrRow("tb_datfin")))

			' The promo type decides what counts as one use. Each branch reuses strSQLC and
			' strWHERE and differs only in the aggregate and in any extra line filter.
			Select Case NTSCStr(dtrRow("tb_tipopr"))
				Case "V"
					' Sums mm_valore per document, divides by tb_valric, floors, then adds up the
					' documents. With tb_valric 50 and two documents worth 120 and 40, the result
					' is 2 + 0 = 2.
					strSQL = "SELECT SUM(DOC.QTADOC) AS QUANT" & _
							 " FROM" & _
							 "           (SELECT FLOOR(SUM(mm_valore) / " & CDblSQL(NTSCDec(dtrRow("tb_valric"))) & ")" & _
							 " AS QTADOC FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE & _
							 " GROUP BY testmag.tm_anno, testmag.tm_tipork, testmag.tm_serie, testmag.tm_numdoc) AS DOC"

				' Floors each line before summing, so lines do not combine within a document. With
				' tb_qtaric 3 and two lines of 2 in one document, the result is 0 + 0 = 0, not 1.
				Case "Q"
					strSQL = "SELECT SUM(DOC.QTADOC) AS QUANT" & _
							 " FROM" & _
							 "           (SELECT SUM(FLOOR(mm_quant / " & CDblSQL(NTSCDec(dtrRow("tb_qtaric"))) & "))" & _
							 " AS QTADOC FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE & _
							 " GROUP BY testmag.tm_anno, testmag.tm_tipork, testmag.tm_serie, testmag.tm_numdoc) AS DOC"

				' Plain total of mm_quant over every matching line, with no threshold and no
				' mm_stasino filter.
				Case "P"
					strSQL = "SELECT SUM(mm_quant) AS QUANT FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE

				' Same total as the P branch: the summed quantity of matching lines.
				Case "L"
					strSQL = "SELECT SUM(mm_quant) AS QUANT FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE

				' Counts documents rather than lines: the inner GROUP BY leaves one row per
				' document key, so a receipt with three matching lines counts once.
				Case "T"
					strSQL = "SELECT COUNT(*) AS QUANT FROM (" & _
							 "  SELECT mm_tipork FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE & _
							 " GROUP BY mm_tipork, mm_anno, mm_serie, mm_numdoc) AS TMP"

				' Same document count as the T branch.
				Case "U"
					strSQL = "SELECT COUNT(*) AS QUANT FROM (" & _
							 "  SELECT mm_tipork FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE & _
							 " GROUP BY mm_tipork, mm_anno, mm_serie, mm_numdoc) AS TMP"

				' Sums quantities but leaves out lines with mm_stasino = 'S'.
				Case "M"
					strSQL = "SELECT SUM(mm_quant) AS QUANT FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE & _
							 " AND mm_stasino <> 'S'"

				' Same filtered sum as the M branch.
				Case "N"
					strSQL = "SELECT SUM(mm_quant) AS QUANT FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE & _
							 " AND mm_stasino <> 'S'"

				' Returns one row per article with its summed quantity, excluding mm_stasino 'S',
				' so the result can hold several rows.
				Case "F"
					strSQL = "SELECT mm_codart, SUM(mm_quant) AS QUANT FROM movmag " & _
							 "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							 "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							 "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							 "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							 strWHERE & _
							 " AND mm_stasino <> 'S' GROUP BY mm_codart"

				' Same per-article breakdown as the F branch.
				Case "A"
					strSQL = "SELECT mm_codart, SUM(mm_quant) AS QUANT FROM movmag " & _
							   "           INNER JOIN (" & strSQLC & ") AS testmagc ON movmag.codditt = testmagc.codditt AND mm_tipork = testmagc.tm_tipork " & _
							   "           AND mm_anno = testmagc.tm_anno AND mm_serie = testmagc.tm_serie AND mm_numdoc = testmagc.tm_numdoc " & _
							   "           INNER JOIN testmag ON movmag.codditt = testmagc.codditt AND mm_tipork = testmag.tm_tipork " & _
							   "           AND mm_anno = testmag.tm_anno AND mm_serie = testmag.tm_serie AND mm_numdoc = testmag.tm_numdoc " & _
							   strWHERE & _
							   " AND mm_stasino <> 'S' GROUP BY mm_codart"
			End Select

			dttInfo = OpenRecordset(strSQL)

			' Per-article results are stored as a table named P plus the promo code for company
			' counts, or C plus the code for customer counts. DataSet table names must be unique,
			' so adding the same name twice raises an error, which reaches the caller as
			' NTSException.
			If NTSCStr(dtrRow("tb_tipopr")) = "F" Or NTSCStr(dtrRow("tb_tipopr")) = "A" Then
				If lConto = 0 Then
					dttInfo.TableName = "P" & NTSCInt(dtrRow("tb_codrepr"))
				Else
					dttInfo.TableName = "C" & NTSCInt(dtrRow("tb_codrepr"))
				End If

				dsPromoOmaggi.Tables.Add(dttInfo.Copy())
			Else
				' The other types write the single QUANT value into the row, which the caller sees
				' because DataRow is a reference. SUM over no matching lines gives one NULL row,
				' so the column can receive DBNull; COUNT gives 0.
				If dttInfo.Rows.Count > 0 Then
					If lConto = 0 Then
						dtrRow("xx_npromo") = dttInfo.Rows(0).Item("QUANT")
					Else
						dtrRow("xx_nprclie") = dttInfo.Rows(0).Item("QUANT")
					End If
				End If
			End If

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function


	Public Overridable Function CaricaDatiOmaggioDaLista(ByVal strDitta As String, ByVal lCodlsar As Integer, ByRef dttOut As DataTable) As Boolean
		Dim strSQL As String = ""

		Try
			' Loads every article of list lCodlsar and preselects each one with xx_sel 'S'. Both
			' quantity columns start at lsa_esist, and the remaining xx_ columns are blank
			' placeholders.
			strSQL = "SELECT 'S' AS xx_sel, ar_codart, ar_descr, ar_unmis, ar_codtagl, " & _
					 " lsa_esist AS xx_quant, lsa_esist AS xx_maxquant, 0 AS xx_codrepr, ' ' AS xx_desrepr, ' ' AS xx_tipo, ' ' AS xx_taglia " & _
					 " FROM artico INNER JOIN listsar ON artico.codditt = listsar.codditt AND ar_codart = lsa_codart " & _
					 " WHERE artico.codditt = " & CStrSQL(strDitta) & _
					 " AND lsa_codlsar = " & lCodlsar

			dttOut = OpenRecordset(strSQL)
			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function


	'Carica i dati dell'articolo come se fossero arrivi dal database (li carica
	'dalla tabella degli articoli). Serve alla lista degli omaggi per inserire i dati dell'articolo
	'main'
	Public Overridable Function CaricaDatiOmaggioDaArticolo(ByVal strDitta As String, ByVal strCodart As String, _
															ByVal bSelect As Boolean, ByRef dttOut As DataTable) As Boolean
		Dim strSQL As String = ""

		Try
			' bSelect chooses 'S' or 'N' for xx_sel, and both quantities start at zero. The
			' columns match CaricaDatiOmaggioDaLista in name and order.
			strSQL = "SELECT '" & NTSCStr(IIf(bSelect, "S", "N")) & "' AS xx_sel, ar_codart, ar_descr, ar_unmis, ar_codtagl, " & _
					 " 0 AS xx_quant, 0 AS xx_maxquant, 0 AS xx_codrepr, ' ' AS xx_desrepr, ' ' AS xx_tipo, ' ' AS xx_taglia " & _
					 "  FROM artico " & _
					 " WHERE codditt = " & CStrSQL(strDitta) & " AND ar_codart = " & CStrSQL(strCodart)

			dttOut = OpenRecordset(strSQL)
			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function

	'Carica tutte le righe delle taglie associate all'articolo passato in input
	'Usato all'atto dell'apertura del cestino maxitg
	Public Overridable Function CaricaTaglieDaArticolo(ByVal strDitta As String, ByVal strCodart As String) As DataTable
		Dim strSQL As String = ""
		Try
			' Joins through the article's ar_codtagl and returns the columns of both tables. The
			' result is empty when the article has no matching tabtagl row, and it is returned
			' directly rather than through a ByRef parameter.
			strSQL = "SELECT * FROM tabtagl " & _
					 " INNER JOIN artico ON artico.codditt = tabtagl.codditt AND ar_codtagl = tb_codtagl " & _
					 " WHERE artico.codditt = " & CStrSQL(strDitta) & _
					 "   AND ar_codart = " & CStrSQL(strCodart)

			Return OpenRecordset(strSQL)

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function

	'Metodo temporaneo per gestici i flag di chiusura di dichint
	'secondo i criteri di NTSWin
	Public Overridable Function GestisciFlagChiusura(ByVal strState As String, ByVal strDitta As String, ByVal strTipo As String, _
													 ByVal nAnno As Integer, ByVal nNumero As Integer, ByRef dbConn As DbConnection) As Boolean
		Dim strSQL As String = ""
		Dim iDiRec As Integer
		Dim dttDiRec As New DataTable()

		Try
			' Nothing changes unless the document has a dichint row with di_tipodich '1';
			' otherwise the method returns True at once. The updates below have no di_tipodich
			' test and touch every row with this document key.
			strSQL = " SELECT * FROM dichint WHERE codditt = " & CStrSQL(strDitta) & _
					 " AND di_tipo = " & CStrSQL(strTipo) & _
					 " AND di_anno = " & nAnno & _
					 " AND di_numero = " & nNumero & _
					 " AND di_tipodich = '1'"
			' The SELECT and both UPDATEs run on the caller's dbConn, so they share that
			' connection and any transaction open on it.
			dttDiRec = OpenRecordset(strSQL, , dbConn)

			If dttDiRec.Rows.Count = 0 Then
				Return True
			End If

			' strState "C" writes di_chiusa 'N', and any other value writes 'S'. In both cases the
			' method returns False if the UPDATE affected no rows.
			If strState = "C" Then
				strSQL = " UPDATE dichint SET di_chiusa = 'N' WHERE codditt = " & CStrSQL(strDitta) & _
						 " AND di_tipo = " & CStrSQL(strTipo) & _
						 " AND di_anno = " & nAnno & _
						 " AND di_numero = " & nNumero
				iDiRec = Execute(strSQL, , dbConn)
				If iDiRec = 0 Then
					Return False
				End If
			Else
				strSQL = " UPDATE dichint SET di_chiusa = 'S' WHERE codditt = " & CStrSQL(strDitta) & _
						 " AND di_tipo = " & CStrSQL(strTipo) & _
						 " AND di_anno = " & nAnno & _
						 " AND di_numero = " & nNumero
				iDiRec = Execute(strSQL, , dbConn)
				If iDiRec = 0 Then
					Return False
				End If
			End If

			Return True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		Finally
			' Runs on every path, including the early Return True, so the local table is always
			' cleared and disposed.
			dttDiRec.Clear()
			dttDiRec.Dispose()
		End Try
	End Function

	'Metodo che attiva i moduli gestiti nella modalita' "friendly": il blocco amministraivo (39)
	'la modulistica / scadenzario specilizzato (45), la Guida Smart alla creazione Bilancio (143)
	Public Overridable Sub AttivaModuliFriendly()
		Dim strSQL As String = ""

		Try
			' The am_abilit = 'N' tests mean only disabled rows change, so a second run updates
			' nothing.
			strSQL = "UPDATE anazmod SET am_abilit = 'S' WHERE (am_modulo = 39 AND am_abilit = 'N')" & _
					 "    OR (am_modulo = 45 AND am_abilit = 'N')" & _
					 "    OR (am_modulo = 143 AND am_abilit = 'N')"
			Execute(strSQL)

			' Sets all three flags on a row as soon as any one of them is 'N'. There is no codditt
			' condition, so every tabinsg row is covered; like the statement above, it runs
			' without an explicit connection.
			strSQL = "UPDATE tabinsg SET tb_mod3_9 = 'S', tb_mod3_15 = 'S', tb_modsupext_13='S' " & _
					 " WHERE tb_mod3_9 = 'N' OR tb_mod3_15 = 'N' OR tb_modsupext_13 = 'N'"
			Execute(strSQL)

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Sub

	'Cancella gli allegati di tipo PDF nella tabella allole 
	'che hanno "_save" come estensione del nomefile
	Public Overridable Function CancellaAllolePDF(ByVal strDitta As String, ByVal strTipo As String, _
												  ByVal strTipoDoc As String, ByVal nAnnoDoc As Integer, _
												  ByVal strSerieDoc As String, ByVal lNumDoc As Integer, _
												  ByVal lRigaDoc As Integer, ByVal strTipork As String) As Boolean
		Dim strSQL As String = ""

		Try
			' Deletes by the full document and row key. The last nine characters of ao_nomedoc,
			' uppercased, must equal '_SAVE.PDF', so "Doc_Save.pdf" matches and "docsave.pdf" does
			' not. The method returns True even when no row is deleted.
			strSQL = "DELETE FROM allole" & _
					 " WHERE codditt = " & CStrSQL(strDitta) & _
					 " AND ao_tipo = " & CStrSQL(strTipo) & _
					 " AND ao_tipodoc = " & CStrSQL(strTipoDoc) & _
					 " AND ao_annodoc = " & nAnnoDoc & _
					 " AND ao_seriedoc = " & CStrSQL(strSerieDoc) & _
					 " AND ao_numdoc = " & lNumDoc & _
					 " AND ao_rigadoc = " & lRigaDoc & _
					 " AND ao_tipork = " & CStrSQL(strTipork) & _
					 " AND UPPER(RIGHT(ao_nomedoc, 9)) = '_SAVE.PDF'"

			Execute(strSQL)
			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
		End Try
	End Function

End Class
