Imports System
Imports System.Data.Common
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP

Partial Public Class CLD__MENU
    Inherits CLD__BASE

	'---------------------------------------------------------------------------------------
	' Data     : 23/03/2009
	' Ritorno  : TRUE se l'operatore può accedere all'offerta
	' Commento : Verifica l'accesso all'offerta tramite il lead e l'operatore incaricato;
	'			 in bAccmod restituisce se l'operatore può modificarla
	'---------------------------------------------------------------------------------------
	Public Overridable Function CercaAccessiCrmDaTestoff(ByVal strCodditt As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumord As Integer, ByVal lVers As Integer, _
	Optional ByRef bAccmod As Boolean = False) As Boolean

		Dim strSql As String = ""
		Dim RD As New DataTable

		Dim lCodlead As Integer = 0
		Dim bCrmLeadOk As Boolean = False

		Try
			CercaAccessiCrmDaTestoff = False
			' Reset before any query so every early exit reports no edit right.
			bAccmod = False
			
			' ************************* Conto per lead *************************
			' Leggo il lead
			strSql = "SELECT td_codlead FROM testoff " & _
					 " WHERE testoff.codditt = " & CStrSQL(strCodditt) & _
					 " AND testoff.td_tipork = " & CStrSQL(strTipork) & _
					 " AND testoff.td_anno = " & nAnno & _
					 " AND testoff.td_serie = " & CStrSQL(strSerie) & _
					 " AND testoff.td_numord = " & lNumord & _
					 " AND testoff.td_vers = " & lVers

			RD = OpenRecordset(strSql)

			' A missing offer returns no row, so Rows(0) throws and the caller gets an
			' NTSException instead of False.
			lCodlead = NTSCInt(RD.Rows(0).Item("td_codlead"))

			Call RD.Clear()

			' Provo a risalire ai diritti di entrata e modifica dal lead
			bCrmLeadOk = CercaAccessiCrmDaLead(strCodditt, oApp.User.Nome, lCodlead, bAccmod)

			If bCrmLeadOk = False Then
				bAccmod = False
				CercaAccessiCrmDaTestoff = False
				Exit Function
			End If

			' ************************* Conto per ditta/operatore *************************
			' Leggo l'autorizzazione
			strSql = "SELECT acccrm.opcr_crmvis As VisCrm, acccrm.opcr_crmmod As ModCrm, " & _
					"accdito.opdi_crmvis As VisDitt, accdito.opdi_crmmod As ModDitt " & _
					"FROM ((testoff INNER JOIN acccrm ON testoff.codditt = acccrm.codditt AND " & _
						"testoff.td_opnomeinc = acccrm.opcr_alopnome) " & _
					"INNER JOIN accdito ON acccrm.codditt = accdito.codditt AND " & _
						"acccrm.opcr_opnome = accdito.opdi_opnome) " & _
					"WHERE testoff.codditt = " & CStrSQL(strCodditt) & _
					" AND testoff.td_tipork = " & CStrSQL(strTipork) & _
					" AND testoff.td_anno = " & nAnno & _
					" AND testoff.td_serie = " & CStrSQL(strSerie) & _
					" AND testoff.td_numord = " & lNumord & _
					" AND testoff.td_vers = " & lVers & _
					" AND acccrm.opcr_opnome = " & CStrSQL(oApp.User.Nome) & _
					" AND accdito.opdi_abilit = 'S' AND acccrm.opcr_crmvis = 'S' " & _
					" ORDER BY VisCrm DESC, ModCrm DESC, VisDitt DESC, ModDitt DESC"

			' Descending order puts 'S' ahead of 'N' in each flag. When the operator is reached
			' through more than one row, the first row is the most permissive one, and it is the
			' only row read.
			RD = OpenRecordset(strSql)

			If RD.Rows.Count = 0 Then
				bAccmod = False
				CercaAccessiCrmDaTestoff = False
				Exit Function
			End If

			' The WHERE already forces VisCrm to 'S', and bCrmLeadOk is True once past the earlier
			' exit, so in practice VisDitt alone decides the result.
			If bCrmLeadOk = True And RD.Rows(0).Item("VisCrm").ToString = "S" And RD.Rows(0).Item("VisDitt").ToString = "S" Then CercaAccessiCrmDaTestoff = True
			' The value of bAccmod coming in here is whatever CercaAccessiCrmDaLead left in it
			' after the reset above. Edit right needs that to be True, plus ModCrm and ModDitt
			' both 'S' on the first row.
			If bAccmod = True And RD.Rows(0).Item("ModCrm").ToString = "S" And RD.Rows(0).Item("ModDitt").ToString = "S" Then
				bAccmod = True
			Else
				bAccmod = False
			End If

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		Finally
			' Finally also runs on each Exit Function. It clears only the table RD holds last,
			' since RD is reassigned for each query.
			RD.Clear()
		End Try
	End Function

	'---------------------------------------------------------------------------------------
	' Data     : 23/03/2009
	' Ritorno  : TRUE se l'operatore può accedere all'opportunità
	' Commento : Verifica l'accesso all'opportunità tramite il lead e l'operatore incaricato;
	'			 in bAccmod restituisce se l'operatore può modificarla
	'---------------------------------------------------------------------------------------
	Public Overridable Function CercaAccessiCrmDaOpportun(ByVal strCodditt As String, ByVal lOpportun As Integer, _
	Optional ByRef bAccmod As Boolean = False) As Boolean

		Dim strSql As String = ""
		Dim RD As New DataTable

		Dim lCodlead As Integer = 0
		Dim bCrmLeadOk As Boolean = False

		Try
			CercaAccessiCrmDaOpportun = False
			bAccmod = False
			
			' ************************* Conto per lead *************************
			' Leggo il lead
			strSql = "SELECT op_codlead FROM opportun " & _
					 " WHERE codditt = " & CStrSQL(strCodditt) & _
					 " AND op_codoppo = " & lOpportun.ToString

			RD = OpenRecordset(strSql)

			' As in CercaAccessiCrmDaTestoff, a missing opportunity throws here, and the lead and
			' operator rules below are the same.
			lCodlead = NTSCInt(RD.Rows(0).Item("op_codlead"))

			Call RD.Clear()

			' Provo a risalire ai diritti di entrata e modifica dal lead
			bCrmLeadOk = CercaAccessiCrmDaLead(strCodditt, oApp.User.Nome, lCodlead, bAccmod)

			If bCrmLeadOk = False Then
				bAccmod = False
				CercaAccessiCrmDaOpportun = False
				Exit Function
			End If

			' ************************* Conto per ditta/operatore *************************
			' Leggo l'autorizzazione
			strSql = "SELECT acccrm.opcr_crmvis As VisCrm, acccrm.opcr_crmmod As ModCrm, " & _
					"accdito.opdi_crmvis As VisDitt, accdito.opdi_crmmod As ModDitt " & _
					"FROM ((opportun INNER JOIN acccrm ON opportun.codditt = acccrm.codditt AND " & _
						"opportun.op_opnomeinc = acccrm.opcr_alopnome) " & _
					"INNER JOIN accdito ON acccrm.codditt = accdito.codditt AND " & _
						"acccrm.opcr_opnome = accdito.opdi_opnome) " & _
					"WHERE opportun.codditt = " & CStrSQL(strCodditt) & _
					" AND opportun.op_codoppo = " & lOpportun.ToString & _
					" AND acccrm.opcr_opnome = " & CStrSQL(oApp.User.Nome) & _
					" AND accdito.opdi_abilit = 'S' AND acccrm.opcr_crmvis = 'S' " & _
					" ORDER BY VisCrm DESC, ModCrm DESC, VisDitt DESC, ModDitt DESC"

			RD = OpenRecordset(strSql)

			If RD.Rows.Count = 0 Then
				bAccmod = False
				CercaAccessiCrmDaOpportun = False
				Exit Function
			End If

			If bCrmLeadOk = True And RD.Rows(0).Item("VisCrm").ToString = "S" And RD.Rows(0).Item("VisDitt").ToString = "S" Then CercaAccessiCrmDaOpportun = True
			If bAccmod = True And RD.Rows(0).Item("ModCrm").ToString = "S" And RD.Rows(0).Item("ModDitt").ToString = "S" Then
				bAccmod = True
			Else
				bAccmod = False
			End If

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		Finally
			RD.Clear()
		End Try
	End Function

	'---------------------------------------------------------------------------------------
	' Data     : 23/03/2009
	' Ritorno  : TRUE se l'operatore può accedere all'attività CRM
	' Commento : Verifica l'accesso all'attività tramite il lead e l'operatore incaricato;
	'			 in bAccmod restituisce se l'operatore può modificarla
	'---------------------------------------------------------------------------------------
	Public Overridable Function CercaAccessiCrmDaCract(ByVal strCodditt As String, ByVal lCodCract As Integer, _
	Optional ByRef bAccmod As Boolean = False) As Boolean

		Dim strSql As String = ""
		Dim RD As New DataTable

		Dim lCodlead As Integer = 0
		Dim bCrmLeadOk As Boolean = False

		Try
			CercaAccessiCrmDaCract = False
			bAccmod = False
			
			' ************************* Conto per lead *************************
			' Leggo il lead
			strSql = "SELECT ca_codlead FROM cract " & _
					 " WHERE codditt = " & CStrSQL(strCodditt) & _
					 " AND ca_codcrac = " & lCodCract.ToString

			RD = OpenRecordset(strSql)

			' As in CercaAccessiCrmDaTestoff, a missing activity throws here, and the lead and
			' operator rules below are the same.
			lCodlead = NTSCInt(RD.Rows(0).Item("ca_codlead"))

			Call RD.Clear()

			' Provo a risalire ai diritti di entrata e modifica dal lead
			bCrmLeadOk = CercaAccessiCrmDaLead(strCodditt, oApp.User.Nome, lCodlead, bAccmod)

			If bCrmLeadOk = False Then
				bAccmod = False
				CercaAccessiCrmDaCract = False
				Exit Function
			End If

			' ************************* Conto per ditta/operatore *************************
			' Leggo l'autorizzazione
			strSql = "SELECT acccrm.opcr_crmvis As VisCrm, acccrm.opcr_crmmod As ModCrm, " & _
					"accdito.opdi_crmvis As VisDitt, accdito.opdi_crmmod As ModDitt " & _
					"FROM ((cract INNER JOIN acccrm ON cract.codditt = acccrm.codditt AND " & _
						"cract.ca_opnomeinc = acccrm.opcr_alopnome) " & _
					"INNER JOIN accdito ON acccrm.codditt = accdito.codditt AND " & _
						"acccrm.opcr_opnome = accdito.opdi_opnome) " & _
					"WHERE cract.codditt = " & CStrSQL(strCodditt) & _
					" AND cract.ca_codcrac = " & lCodCract.ToString & _
					" AND acccrm.opcr_opnome = " & CStrSQL(oApp.User.Nome) & _
					" AND accdito.opdi_abilit = 'S' AND acccrm.opcr_crmvis = 'S' " & _
					" ORDER BY VisCrm DESC, ModCrm DESC, VisDitt DESC, ModDitt DESC"

			RD = OpenRecordset(strSql)

			If RD.Rows.Count = 0 Then
				bAccmod = False
				CercaAccessiCrmDaCract = False
				Exit Function
			End If

			If bCrmLeadOk = True And RD.Rows(0).Item("VisCrm").ToString = "S" And RD.Rows(0).Item("VisDitt").ToString = "S" Then CercaAccessiCrmDaCract = True
			If bAccmod = True And RD.Rows(0).Item("ModCrm").ToString = "S" And RD.Rows(0).Item("ModDitt").ToString = "S" Then
				bAccmod = True
			Else
				bAccmod = False
			End If

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		Finally
			RD.Clear()
		End Try
	End Function

	'---------------------------------------------------------------------------------------
	' Data     : 23/03/2009
	' Ritorno  : TRUE se l'operatore può accedere alla lista di selezione
	' Commento : Verifica l'accesso tramite l'operatore incaricato della lista;
	'			 in bAccmod restituisce se l'operatore può modificarla
	'---------------------------------------------------------------------------------------
	Public Overridable Function CercaAccessiCrmDaTablsel(ByVal strCodditt As String, ByVal lCodlsel As Integer, _
	Optional ByRef bAccmod As Boolean = False) As Boolean

		Dim strSql As String = ""
		Dim RD As New DataTable

		Try
			CercaAccessiCrmDaTablsel = False
			bAccmod = False
			' ************************* Conto per ditta/operatore *************************
			' Leggo l'autorizzazione
			strSql = "SELECT acccrm.opcr_crmvis As VisCrm, acccrm.opcr_crmmod As ModCrm, " & _
					 "accdito.opdi_crmvis As VisDitt, accdito.opdi_crmmod As ModDitt " & _
					 "FROM (tablsel INNER JOIN acccrm ON tablsel.codditt = acccrm.codditt AND " & _
					 "tablsel.tb_opnomeinc = acccrm.opcr_alopnome) " & _
					 "INNER JOIN accdito ON acccrm.codditt = accdito.codditt AND acccrm.opcr_opnome = accdito.opdi_opnome " & _
					 "WHERE tablsel.codditt = " & CStrSQL(strCodditt) & _
					 " AND tablsel.tb_codlsel = " & lCodlsel & _
					 " AND acccrm.opcr_opnome = " & CStrSQL(oApp.User.Nome) & _
					 " AND accdito.opdi_abilit = 'S' " & _
					 " ORDER BY VisCrm DESC, ModCrm DESC, VisDitt DESC, ModDitt DESC"

			' Unlike the other checks, there is no lead step and no filter on opcr_crmvis, so both
			' view flags are tested below.
			RD = OpenRecordset(strSql)

			' bAccmod is already False from the reset above.
			If RD.Rows.Count = 0 Then
				CercaAccessiCrmDaTablsel = False
				Exit Function
			End If

			If RD.Rows(0).Item("VisCrm").ToString = "S" And RD.Rows(0).Item("VisDitt").ToString = "S" Then CercaAccessiCrmDaTablsel = True
			' bAccmod follows the edit flags alone, so it can come back True while the function
			' returns False.
			If RD.Rows(0).Item("ModCrm").ToString = "S" And RD.Rows(0).Item("ModDitt").ToString = "S" Then
				bAccmod = True
			End If

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		Finally
			RD.Clear()
		End Try
	End Function

	'---------------------------------------------------------------------------------------
	' Data     : 01/12/2010
	' Ritorno  : TRUE se l'operatore può accedere all'ordine
	' Commento : Verifica l'accesso all'ordine tramite il lead del cliente e l'agente;
	'			 in bAccmod restituisce se l'operatore può modificarlo
	'---------------------------------------------------------------------------------------
	Public Overridable Function CercaAccessiCrmDaTestord(ByVal strCodditt As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumord As Integer, _
	Optional ByRef bAccmod As Boolean = False) As Boolean

		Dim strSql As String = ""
		Dim RD As New DataTable

		Dim lCodlead As Integer = 0
		Dim bCrmLeadOk As Boolean = False
		Dim bAgnteCrmVis As Boolean = False
		Dim lCodagen As Integer = 0

		Try
			CercaAccessiCrmDaTestord = False
			bAccmod = False
			' ************************* Conto per operatore *************************
			' Leggo l'autorizzazione
			strSql = "SELECT opdi_codcage, opdi_amm   " & _
					 "FROM accdito WHERE accdito.codditt = " & CStrSQL(strCodditt) & _
					 " AND accdito.opdi_opnome = " & CStrSQL(oApp.User.Nome) & _
					 " AND accdito.opdi_abilit = 'S' AND accdito.opdi_crmvis = 'S' "

			RD = OpenRecordset(strSql)

			' With no row, lCodagen stays 0 and bAgnteCrmVis stays False.
			If RD.Rows.Count > 0 Then
				lCodagen = NTSCInt(RD.Rows(0).Item("opdi_codcage"))
				bAgnteCrmVis = (NTSCStr(RD.Rows(0).Item("opdi_amm")) = "S")
			End If
			Call RD.Clear()

			' ************************* Conto per lead *************************
			' Leggo il lead
			strSql = "SELECT le_codlead FROM testord " & _
					 "INNER JOIN leads ON testord.codditt = leads.codditt " & _
					 " AND testord.td_conto = leads.le_conto " & _
					 "AND testord.td_coddest = leads.le_coddest " & _
					 "WHERE testord.codditt = " & CStrSQL(strCodditt) & _
					 " AND testord.td_tipork = " & CStrSQL(strTipork) & _
					 " AND testord.td_anno = " & nAnno & _
					 " AND testord.td_serie = " & CStrSQL(strSerie) & _
					 " AND testord.td_numord = " & lNumord

			RD = OpenRecordset(strSql)

			' When the order's customer and destination have no lead, access falls back to the
			' opdi_amm flag read above, and bAccmod stays False.
			If RD.Rows.Count = 0 Then
				CercaAccessiCrmDaTestord = bAgnteCrmVis
				Exit Function
			End If

			lCodlead = NTSCInt(RD.Rows(0).Item("le_codlead"))

			Call RD.Clear()

			' Provo a risalire ai diritti di entrata e modifica dal lead
			bCrmLeadOk = CercaAccessiCrmDaLead(strCodditt, oApp.User.Nome, lCodlead, bAccmod)

			If bCrmLeadOk = False Then
				bAccmod = False
				CercaAccessiCrmDaTestord = False
				Exit Function
			End If

			' gestione agente collegato con passerog
			If lCodagen = 0 Then
				CercaAccessiCrmDaTestord = bCrmLeadOk
				Exit Function
			End If

			' ************************* Conto per ditta/operatore *************************
			' Leggo l'autorizzazione
			strSql = "SELECT acccrm.opcr_crmvis As VisCrm, acccrm.opcr_crmmod As ModCrm, " & _
					"accdito.opdi_crmvis As VisDitt, accdito.opdi_crmmod As ModDitt" & _
					 " FROM " & _
					 "testord " & _
					 "INNER JOIN accdito ON testord.codditt = accdito.codditt AND testord.td_codagen = accdito.opdi_codcage " & _
					 "INNER JOIN acccrm ON acccrm.codditt = accdito.codditt AND acccrm.opcr_opnome = accdito.opdi_opnome " & _
					" WHERE testord.codditt = " & CStrSQL(strCodditt) & _
					" AND testord.td_tipork = " & CStrSQL(strTipork) & _
					 " AND testord.td_anno = " & nAnno & _
					 " AND testord.td_serie = " & CStrSQL(strSerie) & _
					 " AND testord.td_numord = " & lNumord & _
					 " AND acccrm.opcr_opnome = " & CStrSQL(oApp.User.Nome) & _
					" AND accdito.opdi_abilit = 'S' AND acccrm.opcr_crmvis = 'S' " & _
					" ORDER BY VisCrm DESC, ModCrm DESC, VisDitt DESC, ModDitt DESC"

			RD = OpenRecordset(strSql)

			If RD.Rows.Count = 0 Then
				bAccmod = False
				CercaAccessiCrmDaTestord = False
				Exit Function
			End If


			If bCrmLeadOk = True And RD.Rows(0).Item("VisCrm").ToString = "S" And RD.Rows(0).Item("VisDitt").ToString = "S" Then CercaAccessiCrmDaTestord = True
			If bAccmod = True And RD.Rows(0).Item("ModCrm").ToString = "S" And RD.Rows(0).Item("ModDitt").ToString = "S" Then
				bAccmod = True
			Else
				bAccmod = False
			End If

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		Finally
			RD.Clear()
		End Try
	End Function

	'---------------------------------------------------------------------------------------
	' Data     : 22/03/2007
	' Ritorno  : TRUE se l'operatore incaricato digitato è valido
	' Commento : Verifica il nuovo operatore incaricato; in nErrorType restituisce il motivo
	'			 del rifiuto (1 operatore inesistente, 2 diritti tra operatori, 3 diritti sul lead)
	'---------------------------------------------------------------------------------------
	Public Overridable Function ValidaOpnomeInc(ByVal strCodditt As String, ByVal strOpnomeCorrente As String, ByVal strOpnomeDigitato As String, ByVal lCodlead As Long, ByRef nErrorType As Integer) As Boolean
		Dim strSql As String = ""
		Dim RD As New DataTable

		Try
			ValidaOpnomeInc = False
			nErrorType = 0

			' Leggo nella tabella degli operatori il nuovo opnomeinc
			strSql = "SELECT OpNome FROM OPERAT WHERE OpNome = " & CStrSQL(strOpnomeDigitato)
			' Operators are read from the DBPRC database with no company filter, so this step
			' passes whatever strCodditt is.
			RD = OpenRecordset(strSql, CLE__APP.DBTIPO.DBPRC)

			If RD.Rows.Count = 0 Then
				nErrorType = 1
				ValidaOpnomeInc = False
				Exit Function
			End If

			Call RD.Clear()
			Call RD.Dispose()
			' Se viene rimesso lo stesso opnomeinc esco subito con TRUE
			If strOpnomeCorrente = strOpnomeDigitato Then
				ValidaOpnomeInc = True
				Exit Function
			End If
			' Controllo che l'utente sia abilitato all'entrata e modifica delle opportunità degli altri operatori
			strSql = "SELECT opcr_opnome FROM acccrm WHERE codditt = " & CStrSQL(strCodditt) & " AND " & _
						"opcr_opnome = " & CStrSQL(strOpnomeDigitato) & " AND " & _
						"opcr_alopnome = " & CStrSQL(strOpnomeCorrente) & " AND " & _
						"opcr_crmvis = 'S' AND " & _
						"opcr_crmmod = 'S'"
			RD = OpenRecordset(strSql)

			' If the new operator may view and edit the current operator's records, it is accepted
			' at once, and the reverse and lead checks are skipped.
			If RD.Rows.Count <> 0 Then
				ValidaOpnomeInc = True
				Exit Function
			End If
			Call RD.Clear()
			Call RD.Dispose()
			' Controllo che l'utente che gia' gestisce le opportunità possa gestire il lead
			' associato all'opportunità
			strSql = "SELECT opcr_opnome FROM acccrm WHERE codditt = " & CStrSQL(strCodditt) & " AND " & _
						"opcr_opnome = " & CStrSQL(strOpnomeCorrente) & " AND " & _
						"opcr_alopnome = " & CStrSQL(strOpnomeDigitato) & " AND " & _
						"opcr_crmvis = 'S' AND " & _
						"opcr_crmmod = 'S'"
			' Reached only after the forward check failed; failing this one too gives error 2.
			RD = OpenRecordset(strSql)

			If RD.Rows.Count = 0 Then
				nErrorType = 2
				ValidaOpnomeInc = False
				Exit Function
			End If
			Call RD.Clear()
			Call RD.Dispose()

			' lCodlead = 0 means no lead, so error 3 cannot occur.
			If lCodlead <> 0 Then
				' The new operator must reach the lead through some operator listed in acclead
				' whose records it may view and edit, with view and edit 'S' at all three levels.
				' opdi_abilit is not tested here.
				strSql = "SELECT acclead.opcr_codlead FROM " & _
					   "(acclead INNER JOIN acccrm ON acclead.codditt = acccrm.codditt AND acclead.opcr_opnome = acccrm.opcr_alopnome)" & _
					   " INNER JOIN accdito ON acccrm.codditt = accdito.codditt AND acccrm.opcr_opnome = accdito.opdi_opnome" & _
						" WHERE acclead.codditt = " & CStrSQL(strCodditt) & _
						" AND acclead.opcr_codlead = " & lCodlead & _
						" AND acccrm.opcr_opnome = " & CStrSQL(strOpnomeDigitato) & _
						" AND acclead.opcr_crmvis = 'S'" & _
						" AND acclead.opcr_crmmod = 'S'" & _
						" AND acccrm.opcr_crmvis = 'S'" & _
						" AND acccrm.opcr_crmmod = 'S'" & _
						" AND accdito.opdi_crmvis = 'S'" & _
						" AND accdito.opdi_crmmod = 'S'"

				RD = OpenRecordset(strSql)

				If RD.Rows.Count = 0 Then
					nErrorType = 3
					ValidaOpnomeInc = False
					Exit Function
				End If
			End If

			ValidaOpnomeInc = True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		Finally
			RD.Clear()
			RD.Dispose()
		End Try
	End Function

	'-----------------------------------------------------------------------------------------------------
	' Data     : 22/03/2007 
	' Commento : Legge i diritti CRM dell'operatore nella tabella acccrm.
	'-----------------------------------------------------------------------------------------------------
	Public Overridable Function GetAccCrm(ByVal strDitta As String, ByVal strOpnome As String, ByRef dttOut As DataTable) As Boolean
		Dim strSql As String = ""

		Try
			strSql = "SELECT * " & _
						"FROM acccrm " & _
						"WHERE codditt = " & CStrSQL(strDitta) & _
						" AND opcr_opnome = " & CStrSQL(strOpnome)


			' dttOut is replaced. An operator with no rights gets an empty table and True is still
			' returned; failures throw.
			dttOut = OpenRecordset(strSql)

			Return True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		End Try
	End Function
	'-----------------------------------------------------------------------------------------------------
	' Data     : 05/01/2009
	' Commento : Pulisce il contenuto della tabella ttkeys
	'			 All'apertura del servizio web vengono caricate tutte le funzioni
	'           In tabella ttkeys era raggiunto il limite del campo ke_codart (CHAR(20)) che
	'           è il codice utente.
	'-----------------------------------------------------------------------------------------------------
	Public Overridable Function ResetTtkeys() As Boolean

		Dim strSql As String = ""

		Try
			' Names longer than 18 characters skip the delete and still report success.
			If oApp.User.Nome.Length > 18 Then Return True
			' Cancello le righe dell'utente
			strSql = "DELETE FROM ttkeys " & _
						" WHERE instid = -1" & _
						" AND ke_codart = " & CStrSQL(oApp.User.Nome)
			' ke_rigaa narrows the delete to this web session's message id or, on the desktop, to
			' this process id, so other sessions of the same user keep their keys.
			If IsWebApp() Then
				strSql = strSql & " AND ke_rigaa = " & oApp.WebIDMsg

			Else
				strSql = strSql & " AND ke_rigaa = " & (Process.GetCurrentProcess.Id.ToString)
			End If


			' Any error, a failed delete included, is swallowed, and the function then returns
			' False, the Boolean default.
			Execute(strSql)
			Return True

		Catch
		End Try
	End Function

	'---------------------------------------------------------------------------------------
	' Data     : 13/02/2009
	' Ritorno  : La Versione connessa al server SQL
	'---------------------------------------------------------------------------------------
	Public Overridable Function GetSQLServerVersion(ByVal bArcproc As Boolean) As String
		Dim strSql As String = ""
		Dim strResult As String = "9.0"
		Dim RD As New DataTable

		Try
			strSql = "SELECT SERVERPROPERTY('productversion')"
			' bArcproc selects the DBPRC connection instead of the default one.
			If bArcproc Then
				RD = OpenRecordset(strSql, CLE__APP.DBTIPO.DBPRC)
			Else
				RD = OpenRecordset(strSql)
			End If
			' SERVERPROPERTY('productversion') returns a dotted major.minor.build.revision string,
			' which is passed back as text without parsing.
			strResult = RD.Rows(0).Item(0).ToString

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
		End Try

		Return strResult

	End Function


End Class
