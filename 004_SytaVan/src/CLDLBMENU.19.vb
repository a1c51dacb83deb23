' Keeps agent commission records in perprov as date-bounded periods, and reads and writes the
' picking data built from documents. ScriviProvvig finds the end date for a new commission,
' inserts it, then shortens earlier periods that overlap it, calling UpdateTimeStampConto whenever
' an account is involved. The picking methods read a document's header, rows, serial numbers and
' barcodes, link documents to a picking id, and save or delete picking headers and rows. Only
' CreaPickingCancellaVecchio and CreaPickingSalvaDati open their own connection and transaction;
' the other picking methods run without a passed connection.
Option Strict Off
Option Explicit On

Imports System.Collections
Imports System.Data
Imports System.Data.Common
Imports System.Reflection
Imports ADODB
Imports SOLNONEX.Base.Framework
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__CLIENTE.CLE__CLIENTE
Imports SytaVan.CLE__APP.CLE__APP

Partial Public Class CLDLBMENU
	Inherits CLD__BASE
	
	''' <summary>
	''' Writes one commission for the key made of company, article, agent, price classes, account,
	''' destination and promotion type, starting on dtDatAgg. If a row already starts on that exact
	''' date, it is either left alone or has its amounts updated. Otherwise a new row is inserted,
	''' and earlier rows still valid on dtDatAgg are closed the day before. Returns True on every
	''' path that does not throw.
	''' </summary>
	Public Overridable Function ScriviProvvig(ByVal strDitta As String, ByVal strCodart As String, ByVal lCodcage As Integer, ByVal lConto As Integer, ByVal nClpran As Integer, ByVal nClprar As Integer, ByVal nCodtpro As Integer, ByVal dtDatAgg As Date, ByVal dtDatscadPromo As Date, ByVal dProvv As Decimal, ByVal dVprovv As Decimal, ByVal strUnmis As String, ByVal bUpdateexistingrk As Boolean, ByVal lCoddest As Integer, Optional ByVal dbConn As DbConnection = Nothing) As Boolean
		'++
		'Code:		"Scrive una provvigione: le provvigioni precedenti ancora valide vengono chiuse
		' 			con data scadenza = data agg - 1."
		'--
		Dim rsData As New DataTable
		Dim strDatscad As String = ""
		Dim strQuery As String = ""
		Try
			'*
			Dim oRet As Object = Nothing
			' When a custom override handles the call, its result is returned and none of the
			' logic below runs.
			If CheckInvokeCustomFunction(CustomClass, Me, MethodBase.GetCurrentMethod, New ArrayList(New Object() {strDitta, strCodart, lCodcage, lConto, nClpran, nClprar, nCodtpro, dtDatAgg, dtDatscadPromo, dProvv, dVprovv, strUnmis, bUpdateexistingrk, lCoddest, dbConn}), oRet) Then Return CBool(oRet)
			'*
			If lConto = 0 Then lCoddest = 0

			' Destination is zeroed just above when there is no account, so rows without an
			' account are always keyed with per_coddest = 0.
			strQuery = "SELECT per_provv FROM perprov" _
							& " WHERE codditt = " & CStrSQL(strDitta) _
							& " AND per_codart = " & CStrSQL(strCodart) _
							& " AND per_codcage = " & lCodcage _
							& " AND per_clpran = " & nClpran _
							& " AND per_clprar = " & nClprar _
							& " AND per_conto = " & lConto _
							& " AND per_coddest = " & lCoddest _
							& " AND per_codtpro = " & nCodtpro _
							& " AND per_datagg = " & CDataSQL(dtDatAgg)
			rsData = OpenRecordset(strQuery, , dbConn)
			' A row with the same key and the same start date makes this an edit, not a new
			' period. Validity dates are never touched in this branch.
			If rsData.Rows.Count > 0 Then		' Se esiste la provvigione con lo stesso tipo promo, esco o aggiorno
				' Without bUpdateexistingrk, the existing amounts win and nothing is written.
				If Not bUpdateexistingrk Then
					rsData.Clear()
					Return True
				Else
					rsData.Clear()
					strQuery = "UPDATE perprov SET per_provv = " & CDblSQL(dProvv) _
										& ", per_vprovv = " & CDblSQL(dVprovv) _
										& ", per_ultagg = " & CDataOraSQL(Now) _
										& " WHERE codditt = " & CStrSQL(strDitta) _
										& " AND per_codart = " & CStrSQL(strCodart) _
										& " AND per_codcage = " & lCodcage _
										& " AND per_clpran = " & nClpran _
										& " AND per_clprar = " & nClprar _
										& " AND per_conto = " & lConto _
										& " AND per_coddest = " & lCoddest _
										& " AND per_codtpro = " & nCodtpro _
										& " AND per_datagg = " & CDataSQL(dtDatAgg)
					' Only per_provv, per_vprovv and per_ultagg change; per_unmis and per_datscad
					' keep their stored values.
					Execute(strQuery, , dbConn)

					' Accounts are positive codes; account 0 means no specific customer, so there
					' is no anagra row to touch.
					If lConto > 0 Then
						'Aggiorno contaminuti conto
						UpdateTimeStampConto(strDitta, lConto, dbConn)
					End If
					Return True
				End If
			End If
			rsData.Clear()

			' Se voce da saltare e stesse provvigioni di un altra voce del listino esco
			If CBool(GetSettingBusDitt(strDitta, "BSVECOPA", "OPZIONI", ".", "SaltaProvvUguali", "0", " ", "0")) Then
				' Looks for any period of the same key that covers dtDatAgg, for example one
				' starting on day 1 and ending on day 31 for a dtDatAgg of day 15.
				strQuery = "SELECT TOP 1 per_provv, per_vprovv FROM perprov" _
									& " WHERE codditt = " & CStrSQL(strDitta) _
									& " AND per_codart = " & CStrSQL(strCodart) _
									& " AND per_codcage = " & lCodcage _
									& " AND per_clpran = " & nClpran _
									& " AND per_clprar = " & nClprar _
									& " AND per_conto = " & lConto _
									& " AND per_coddest = " & lCoddest _
									& " AND per_codtpro = " & nCodtpro _
									& " AND per_datagg <= " & CDataSQL(dtDatAgg) _
									& " AND per_datscad >= " & CDataSQL(dtDatAgg)
				rsData = OpenRecordset(strQuery, , dbConn)
				If rsData.Rows.Count > 0 Then		' Se esiste una provvigione valida con gli stessi valori, esco
					' Both the percentage and the value must match; if only one differs, a new
					' period is still written.
					If (NTSCDec(rsData.Rows(0).Item("per_provv")) = dProvv) And (NTSCDec(rsData.Rows(0).Item("per_vprovv")) = dVprovv) Then
						rsData.Clear()
						Return True
					End If
				End If
				rsData.Clear()
			End If

			' The account timestamp is touched before the insert, on the same connection.
			If lConto > 0 Then
				'Aggiorno contaminuti conto
				UpdateTimeStampConto(strDitta, lConto, dbConn)
			End If

			' Se voce da non saltare
			strDatscad = ""
			' Leggo la data di scadenza della prossima provvigione o pongo default
			strQuery = "SELECT TOP 1 per_datagg FROM perprov" _
								& " WHERE codditt = " & CStrSQL(strDitta) _
								& " AND per_codart = " & CStrSQL(strCodart) _
								& " AND per_codcage = " & lCodcage _
								& " AND per_clpran = " & nClpran _
								& " AND per_clprar = " & nClprar _
								& " AND per_conto = " & lConto _
								& " AND per_coddest = " & lCoddest _
								& " AND per_codtpro = " & nCodtpro _
								& " AND per_datagg > " & CDataSQL(dtDatAgg) _
								& " ORDER BY codditt, per_codcage, per_codart, per_conto, per_coddest, per_clpran, per_clprar, per_codtpro, per_datagg ASC"
			' Every ORDER BY column except per_datagg is fixed by the WHERE clause, so TOP 1
			' returns the earliest start after dtDatAgg.
			rsData = OpenRecordset(strQuery, , dbConn)
			' A next period starting on day 20 gives an end of day 19, so the new row fills the
			' gap exactly. For a promotion type (nCodtpro > 0), this result is replaced right
			' after by dtDatscadPromo.
			If rsData.Rows.Count > 0 Then
				strDatscad = DateAdd("d", -1, NTSCDate(rsData.Rows(0).Item("per_datagg"))).ToShortDateString
			Else
				' With no later period, the row gets the fixed default end returned by IntSetDate.
				strDatscad = IntSetDate("31/12/2099")
			End If
			' Se ho promo, la uso
			If nCodtpro > 0 Then strDatscad = dtDatscadPromo.ToShortDateString
			rsData.Clear()

			' Inserisco data agg, mettendo data scad default e poi la aggiorno alla data di inserimento della prossima promo
			strQuery = "INSERT INTO perprov (codditt, per_codcage, per_codart, per_conto, per_clpran, per_clprar, " _
									& " per_provv, per_datagg, per_datscad, per_codtpro, per_vprovv, per_unmis, per_ultagg, per_coddest) VALUES (" _
									& CStrSQL(strDitta) _
									& ", " & lCodcage _
									& ", " & CStrSQL(strCodart) _
									& ", " & lConto _
									& ", " & nClpran _
									& ", " & nClprar _
									& ", " & CDblSQL(dProvv) _
									& ", " & CDataSQL(dtDatAgg) _
									& ", " & CDataSQL(strDatscad) _
									& ", " & nCodtpro _
									& ", " & CDblSQL(dVprovv) _
									& ", " & CStrSQL(strUnmis) _
									& ", " & CDataOraSQL(Now) _
									& "," & lCoddest & ")"
			' The new row's per_datscad comes from strDatscad, which is a short date string here,
			' not a Date.
			Execute(strQuery, , dbConn)

			' Closes only rows that start before dtDatAgg and are still open on it. For example, a
			' row from day 1 with the default end becomes day 1 to day 14 when the new row starts
			' on day 15. The new row is not affected, because its per_datagg equals dtDatAgg.
			strDatscad = DateAdd("d", -1, dtDatAgg).ToShortDateString
			' aggiorno le eventuali provvigioni precedenti già scadute
			strQuery = "UPDATE perprov SET per_datscad = " & CDataSQL(strDatscad) _
								& ", per_ultagg = " & CDataOraSQL(Now) _
								& " WHERE codditt = " & CStrSQL(strDitta) _
								& " AND per_codart = " & CStrSQL(strCodart) _
								& " AND per_codcage = " & lCodcage _
								& " AND per_clpran = " & nClpran _
								& " AND per_clprar = " & nClprar _
								& " AND per_conto = " & lConto _
								& " AND per_coddest = " & lCoddest _
								& " AND per_codtpro = " & nCodtpro _
								& " AND per_datagg < " & CDataSQL(dtDatAgg) _
								& " AND per_datscad >= " & CDataSQL(dtDatAgg)
			Execute(strQuery, , dbConn)

			Return True
		Catch ex As Exception
			' Every failure is rethrown as NTSException, carrying the last query text built.
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		Finally
			' Also runs after the early Return statements, so the table is always cleared.
			rsData.Clear()
		End Try
	End Function
	
	''' <summary>
	''' Marks the account record as changed. an_ultagg is set by the database server's GETDATE(),
	''' while perprov rows use the client's Now through CDataOraSQL.
	''' </summary>
	Public Overridable Function UpdateTimeStampConto(ByVal strDitta As String, ByVal lconto As Integer, Optional ByVal dbConn As DbConnection = Nothing) As Boolean
		'++
		'Code:		"Forzo l'update dell'anagrafica del conto"
		'--
		Dim strQuery As String = ""
		Try
			strQuery = "UPDATE anagra SET an_ultagg = GETDATE()" _
								& " WHERE codditt = " & CStrSQL(strDitta) _
								& " AND an_conto = " & lconto
			Execute(strQuery, , dbConn)

			Return True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function
	
	''' <summary>
	''' Loads the header of one document, identified by type, year, series and number, into dttOut.
	''' The LEFT JOIN keeps the header even when the carrier is missing from tabvett; tb_desvett is
	''' then null. An unknown document gives an empty table and still returns True.
	''' </summary>
	Public Overridable Function CreaPickingLeggiNota(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByRef dttOut As DataTable) As Boolean
		Dim strQuery As String = ""

		Try
			strQuery = "SELECT testprb.*, tb_desvett " _
								& " FROM testprb" _
								& " LEFT JOIN tabvett ON testprb.codditt = tabvett.codditt AND testprb.tm_vettor = tabvett.tb_codvett" _
								& " WHERE testprb.codditt = " & CStrSQL(strDitta) _
								& " AND tm_tipork = " & CStrSQL(strTipork) _
								& " AND tm_anno = " & nAnno _
								& " AND tm_serie = " & CStrSQL(strSerie) _
								& " AND tm_numdoc = " & lNumdoc

			dttOut = OpenRecordset(strQuery)

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Loads every row of the same document in row order. The INNER JOIN drops rows whose article
	''' is not in artico. The LEFT JOIN adds any matching movmagtc columns, and leaves them null
	''' when none exist.
	''' </summary>
	Public Overridable Function CreaPickingLeggiRigheNota(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByRef dttOut As DataTable) As Boolean
		Dim strQuery As String = ""

		Try
			strQuery = "SELECT movprb.*, movmagtc.*, " _
							& " ar_gestmatr, ar_geslotti, ar_unmis2, ar_conver, ar_confez2, ar_qtacon2, ar_gesubic, ar_ubicaz, ar_codtagl " _
							& " FROM movprb" _
							& " INNER JOIN artico ON movprb.codditt = artico.codditt AND movprb.mm_codart = artico.ar_codart" _
							& " LEFT JOIN movmagtc ON movprb.codditt = movmagtc.codditt AND movprb.mm_tipork = movmagtc.mm_tipork" _
								& " AND movprb.mm_anno = movmagtc.mm_anno " _
								& " AND movprb.mm_serie = movmagtc.mm_serie" _
								& " AND movprb.mm_numdoc = movmagtc.mm_numdoc" _
								& " AND movprb.mm_riga = movmagtc.mm_riga " _
								& " WHERE movprb.codditt = " & CStrSQL(strDitta) _
								& " AND movprb.mm_tipork = " & CStrSQL(strTipork) _
								& " AND movprb.mm_anno = " & nAnno _
								& " AND movprb.mm_serie = " & CStrSQL(strSerie) _
								& " AND movprb.mm_numdoc = " & lNumdoc _
								& " ORDER BY movprb.codditt, movprb.mm_tipork, movprb.mm_anno, movprb.mm_serie, movprb.mm_numdoc, movprb.mm_riga"

			dttOut = OpenRecordset(strQuery)

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Returns at most one barcode for the article, the one with the latest bc_datins. An empty
	''' unit of measure removes the unit filter, so a barcode of any unit can be returned.
	''' </summary>
	Public Overridable Function CreaPickingGetFirstBarcode(ByVal strDitta As String, ByVal strCodart As String, ByVal strUnmis As String, ByRef dttOut As DataTable) As Boolean
		'++
		'Code:		"Ultimo Barcode articolo (più recente)"
		'--

		Dim strQuery As String = ""

		Try

			' When the article has no barcode, dttOut comes back empty; callers must check the row
			' count.
			strQuery = "SELECT TOP 1 bc_code FROM barcode WHERE codditt = " & CStrSQL(strDitta) _
								& " AND bc_codart = " & CStrSQL(strCodart)
			If Not strUnmis = "" Then
				strQuery = strQuery & " AND bc_unmis = " & CStrSQL(strUnmis)
			End If
			strQuery = strQuery & " ORDER BY bc_datins DESC"

			dttOut = OpenRecordset(strQuery)

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Loads the serial numbers recorded for one document row; it is keyed like
	''' CreaPickingLeggiRigheNota plus the row number.
	''' </summary>
	Public Overridable Function CreaPickingGetMatricole(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lRiga As Integer, ByRef dttOut As DataTable) As Boolean
		Dim strQuery As String = ""

		Try
			strQuery = "SELECT movmatr.* FROM movmatr" _
								& " WHERE codditt = " & CStrSQL(strDitta) _
								& " AND mma_tipork = " & CStrSQL(strTipork) _
								& " AND mma_anno = " & nAnno _
								& " AND mma_serie = " & CStrSQL(strSerie) _
								& " AND mma_numdoc = " & lNumdoc _
								& " AND mma_riga = " & lRiga

			dttOut = OpenRecordset(strQuery)

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Links the document to picking lIdpick and sets tm_vistato to 'T' in the same statement, so
	''' both fields always change together.
	''' </summary>
	Public Overridable Function CreaPickingAggIdpickNota(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lIdpick As Integer) As Boolean
		Dim strQuery As String = ""

		Try
			strQuery = "UPDATE testprb SET tm_idpick = " & lIdpick & ", tm_vistato = 'T' WHERE codditt = " & CStrSQL(strDitta) _
								& " AND tm_tipork = " & CStrSQL(strTipork) _
								& " AND tm_anno = " & nAnno _
								& " AND tm_serie = " & CStrSQL(strSerie) _
								& " AND tm_numdoc = " & lNumdoc

			Execute(strQuery)

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function


	''' <summary>
	''' Returns the real barcodes of every article in the documents linked to lIdpick. It also
	''' returns one extra row per article that uses the article code itself as the barcode, with
	''' quantity 1 and phase ar_ultfase. This lets an article with no barcode still be matched by
	''' its code. UNION also removes rows that come out identical in both parts.
	''' </summary>
	Public Overridable Function CreaPickingGetAllBarcode(ByVal strDitta As String, ByVal lIdpick As Integer, ByRef dttOut As DataTable) As Boolean
		Dim strQuery As String = ""

		Try
			strQuery = "SELECT codditt, bc_code, bc_codart, bc_fase, bc_unmis, bc_quant FROM barcode WHERE codditt = " & CStrSQL(strDitta) _
								& " AND bc_codart IN (SELECT mm_codart FROM movprb" _
								& " INNER JOIN testprb ON " _
								& " testprb.codditt = movprb.codditt AND testprb.tm_tipork = movprb.mm_tipork AND testprb.tm_anno = movprb.mm_anno AND " _
								& " testprb.tm_serie = movprb.mm_serie AND testprb.tm_numdoc = movprb.mm_numdoc " _
								& " WHERE testprb.codditt = " & CStrSQL(strDitta) _
								& " AND tm_idpick = " & lIdpick _
								& ")" _
								& " UNION " _
								& " SELECT artico.codditt, ar_codart, ar_codart, ar_ultfase, ar_unmis, 1 " _
								& " FROM (movprb INNER JOIN testprb ON " _
								& " testprb.codditt = movprb.codditt AND testprb.tm_tipork = movprb.mm_tipork AND testprb.tm_anno = movprb.mm_anno AND  " _
								& " testprb.tm_serie = movprb.mm_serie AND testprb.tm_numdoc = movprb.mm_numdoc) " _
								& " INNER JOIN artico ON artico.codditt = movprb.codditt AND artico.ar_codart = movprb.mm_codart " _
								& " WHERE testprb.codditt = " & CStrSQL(strDitta) _
								& " AND tm_idpick = " & lIdpick _
								& " GROUP BY artico.codditt, ar_codart, ar_codart, ar_ultfase, ar_unmis"

			dttOut = OpenRecordset(strQuery)

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function
	
	''' <summary>
	''' Fills dttOut with any headers already saved for the picking id; a non-empty result means the
	''' picking exists.
	''' </summary>
	Public Overridable Function CreaPickingControllaEsiste(ByVal strDitta As String, ByVal lIdPick As Integer, ByRef dttOut As DataTable) As Boolean
		Dim strQuery As String = ""

		Try
			strQuery = "SELECT * FROM testpic WHERE codditt = " & CStrSQL(strDitta) _
								& " AND tp_idpick = " & lIdPick
			dttOut = OpenRecordset(strQuery)

			Return True

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Deletes the headers and rows of a picking inside one transaction, so either both deletions
	''' happen or neither does.
	''' </summary>
	Public Overridable Function CreaPickingCancellaVecchio(ByVal strDitta As String, ByVal lIdPick As Integer) As Boolean
		Dim dbConn As DbConnection = Nothing
		Dim strQuery As String = ""

		Try
			dbConn = ApriDB()
			ApriTrans(dbConn)

			strQuery = "DELETE FROM testpic WHERE codditt = " & CStrSQL(strDitta) _
								& " AND tp_idpick = " & lIdPick
			Execute(strQuery, , dbConn)

			strQuery = "DELETE FROM movpic WHERE codditt = " & CStrSQL(strDitta) _
								& " AND mp_idpick = " & lIdPick
			Execute(strQuery, , dbConn)

			ChiudiTrans()
			dbConn.Close()

			Return True

		Catch ex As Exception
			' Rolls back the partial deletion before closing the connection and rethrowing.
			If IsInTrans Then AnnullaTrans()
			If dbConn IsNot Nothing Then dbConn.Close()
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Saves one header and its rows for picking lIdPick under a new tp_rigapick number, creating
	''' the tabpick entry first when it is missing. The caller's DataTables are changed in place:
	''' the new number is written into them.
	''' </summary>
	Public Overridable Function CreaPickingSalvaDati(ByVal strDitta As String, ByVal lIdPick As Integer, ByVal strNome As String, ByVal dttTestPic As DataTable, ByVal dttMovPic As DataTable) As Boolean
		Dim dbConn As DbConnection = Nothing
		Dim rsData As New DataTable
		Dim nI, nNewNum As Integer
		Dim strQuery As String = ""
		Try
			dbConn = ApriDB()
			ApriTrans(dbConn)

			'Carico l'ultimo numero di riga disponibile
			strQuery = "SELECT MAX(tp_rigapick) as xx_riga FROM testpic WHERE codditt = " & CStrSQL(strDitta) _
								& " AND tp_idpick = " & lIdPick
			' MAX without GROUP BY returns one row even when no header exists, so the number comes
			' from NTSCInt of that value plus one; a current maximum of 3 gives 4.
			rsData = OpenRecordset(strQuery, , dbConn)
			If rsData.Rows.Count = 0 Then
				nNewNum = 1
			Else
				nNewNum = NTSCInt(rsData.Rows(0).Item("xx_riga")) + 1
			End If

			strQuery = "SELECT * FROM tabpick WHERE codditt = " & CStrSQL(strDitta) _
								& " AND tb_codpick = " & lIdPick
			rsData = OpenRecordset(strQuery, , dbConn)
			' A new tabpick entry gets a blank description, tb_chiuso 'G' and strNome as the
			' operator.
			If rsData.Rows.Count = 0 Then
				strQuery = "INSERT INTO tabpick (codditt, tb_codpick, tb_despick, tb_chiuso, tb_opnomest) VALUES (" _
									& CStrSQL(strDitta) _
									& ", " & lIdPick _
									& ", " & CStrSQL(" ") _
									& ", " & CStrSQL("G") _
									& ", " & CStrSQL(strNome) _
									& ")"
				Execute(strQuery, , dbConn)
			End If

			'Inserisco testata e righe
			dttTestPic.Rows(0).Item("tp_rigapick") = nNewNum
			' Only row 0 of dttTestPic is inserted. The column list and values are built from that
			' table by GetQueryInsertField and GetQueryInsertValue.
			strQuery = "INSERT INTO testpic " _
						& GetQueryInsertField(dttTestPic, "tp_", "") _
						& " VALUES " _
						& GetQueryInsertValue(dttTestPic, dttTestPic.Rows(0), "tp_", "")
			Execute(strQuery, , dbConn)

			' Every movpic row gets the same tp_rigapick number, which links the rows to the
			' header inserted just above.
			For nI = 0 To dttMovPic.Rows.Count - 1
				dttMovPic.Rows(nI).Item("mp_rigapick") = nNewNum
				strQuery = "INSERT INTO movpic " _
							& GetQueryInsertField(dttMovPic, "mp_", "") _
							& " VALUES " _
							& GetQueryInsertValue(dttMovPic, dttMovPic.Rows(nI), "mp_", "")
				Execute(strQuery, , dbConn)
			Next

			' Commits all the inserts together; any failure before this point rolls back the
			' header, the rows and a new tabpick entry.
			ChiudiTrans()
			dbConn.Close()

			Return True

		Catch ex As Exception
			If IsInTrans Then AnnullaTrans()
			If dbConn IsNot Nothing Then dbConn.Close()
			Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
		End Try
	End Function

End Class
