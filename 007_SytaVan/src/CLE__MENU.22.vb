' Business-layer menu methods that support a social-style area: parsing a free-text document
' search, reading and saving default social settings, loading agenda data and agenda users,
' formatting upcoming activities, and saving, unlinking or deleting users and their relations.
' Data access is delegated to oCldMenu; these methods check inputs, fill in defaults or derived
' columns, and pass the result back through ByRef DataTables. Every method uses the same error
' handling: an exception is either rethrown as NTSException or raised as a remote event, and in
' the second case the function ends without a Return and so yields False.
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Web
Imports System.Net.Mail
Imports System.Data.SqlClient

Imports SytaVan.CLN__STD
Imports SytaVan.CLDDB__BASE
Imports SytaVan.CLN_PRINT
Imports SytaVan.CLN_SINC

Partial Public Class CLE__MENU

#Region "Campi interni alla classe"

	'Dichiaro le variabili per accedere alle classi esterne

#End Region

	''' <summary>
	''' Turns search text into a single-row table of criteria: tipork gets a comma-joined list of
	''' document type codes, cliente gets the leftover words, and datadoc gets a date. Example
	''' "fatture emesse rossi 10/05/2020": "fatture" and then "fatture"+"emesse" match descriptions,
	''' which leaves codes A and D; "rossi" matches nothing, so parsing moves on from it, giving
	''' cliente "rossi" and the date.
	''' </summary>
	Public Overridable Function SocialQueryRicercaDaTesto(ByVal strRicerca As String, ByRef dttQuery As DataTable) As Boolean
		Dim rw() As DataRow = Nothing
		Dim rwTmp() As DataRow

		Dim i As Integer, x As Integer
		Dim strFilter As String = "", strCliente As String = ""

		Try
			' The single row is added up front so that later steps can always write to Rows(0);
			' any column that is never set stays DBNull.
			dttQuery = New DataTable
			dttQuery.Columns.Add("tipork", GetType(String))
			dttQuery.Columns.Add("cliente", GetType(String))
			dttQuery.Columns.Add("datadoc", GetType(Date))

			dttQuery.Rows.Add()

			' In-memory lookup of document type codes, matched by description words only.
			Dim dtbTipork As New DataTable
			dtbTipork.Columns.Add("cod")
			dtbTipork.Columns.Add("des")
			dtbTipork.Rows.Add("(", "note accredito differite ricevute")
			dtbTipork.Rows.Add("£", "note accredito differite emesse")
			dtbTipork.Rows.Add("A", "fatture immediate emesse")
			dtbTipork.Rows.Add("B", "ddt emessi")
			dtbTipork.Rows.Add("C", "corrispettivi emessi")
			dtbTipork.Rows.Add("D", "fatture differite emesse")
			dtbTipork.Rows.Add("E", "note di addebito emesse")
			dtbTipork.Rows.Add("F", "ricevute fiscale emessa")
			dtbTipork.Rows.Add("I", "riemissione ricevute fiscali")
			dtbTipork.Rows.Add("J", "note accredito ricevute")
			dtbTipork.Rows.Add("K", "fatture differite ricevute")
			dtbTipork.Rows.Add("L", "fatture immediate ricevute")
			dtbTipork.Rows.Add("M", "ddt ricevuti")
			dtbTipork.Rows.Add("N", "note accredito emesse")
			dtbTipork.Rows.Add("P", "fatture ricevute fiscali differita")
			dtbTipork.Rows.Add("S", "fatture ricevute fiscali emessa")
			dtbTipork.Rows.Add("T", "carico da produzione")
			dtbTipork.Rows.Add("Z", "bolle di movimentazione interna")


			' Splitting on a single space means repeated spaces produce empty words, and each
			' empty word still takes part in both loops.
			Dim strValue() As String = strRicerca.Split(" ")

			' Each pass filters on words 0..x together, so the matches narrow as words are added.
			' rw keeps the last non-empty result, and the loop stops at the first word that makes
			' the filter match nothing.
			For x = 0 To strValue.Length - 1
				strFilter = ""
				For i = 0 To x
					strFilter &= "des LIKE " & CStrSQL("%" & strValue(i) & "%") & " AND "
				Next
				' Drops the final "AND " (4 characters), leaving only a trailing space in the
				' filter expression.
				strFilter = strFilter.Remove(strFilter.Length - 4)
				rwTmp = dtbTipork.Select(strFilter)
				' If the loop finishes without Exit For, x ends at strValue.Length and the
				' date/client loop below does not run; in that case every word counted as a type
				' word.
				If rwTmp.Length > 0 Then
					rw = rwTmp
				Else
					Exit For
				End If
			Next

			' rw is Nothing only when the first word already matched no description; tipork then
			' stays DBNull.
			If Not rw Is Nothing Then
				'Scorro la query.
				Dim strTipork As String = ""
				For i = 0 To rw.Length - 1
					strTipork &= CStrSQL(rw(i)("cod")) & ","
				Next
				strTipork = strTipork.Remove(strTipork.Length - 1)
				dttQuery.Rows(0)("tipork") = strTipork
			End If

			' Resumes at the first word that broke the type filter. A word that splits into
			' exactly three parts on \, / or - is taken as a date; any other word is appended to
			' the client text.
			For x = x To strValue.Length - 1
				If strValue(x).Split("\/-".ToCharArray).Length = 3 Then
					' data
					dttQuery.Rows(0)("datadoc") = NTSCDate(strValue(x))

					' scopro che parametri ha messo l'utente ed interrompo.
					dttQuery.Rows(0)("cliente") = strCliente
					' Stops at the first date that follows at least one client word. A date that
					' comes before any client word does not stop the loop, so a later date
					' overwrites it.
					If dttQuery.Rows(0)("cliente") <> "" Then
						Exit For
					End If
				Else
					strCliente &= strValue(x) & " "
				End If
			Next

			' a questo punto mi resta in strCliente tutte le parole che non sono data.

			dttQuery.Rows(0)("cliente") = strCliente.Trim

			Return True
		Catch objEx As Exception
			' Chooses between rethrowing and raising a remote event; on the event path the
			' function returns False by default.
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(objEx, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(objEx, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Loads the social defaults. When none are stored, it adds one in-memory row for the current
	''' user: posting, liking and editing are allowed, and only post, comment and message
	''' notifications are on. That row is not saved here; SocialSalvaDefault must be called to
	''' persist it.
	''' </summary>
	Public Overridable Function SocialLeggiDefault(ByRef dttDefault As DataTable) As Boolean
		Try
			If Not oCldMenu.SocialLeggiDefault(dttDefault) Then Return False
			If dttDefault.Rows.Count = 0 Then
				dttDefault.Rows.Add()
				dttDefault.Rows(0)("spt_coperat") = oApp.User.Nome

				dttDefault.Rows(0)("spt_cancomm") = "S"
				dttDefault.Rows(0)("spt_canilike") = "S"
				dttDefault.Rows(0)("spt_canmodi") = "S"

				dttDefault.Rows(0)("spt_notifypost") = "S"
				dttDefault.Rows(0)("spt_notifycomm") = "S"
				dttDefault.Rows(0)("spt_notifymsg") = "S"
				dttDefault.Rows(0)("spt_notifylike") = "N"
				dttDefault.Rows(0)("spt_notifyfile") = "N"
			End If
			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Thin wrapper; the result comes entirely from oCldMenu.
	''' </summary>
	Public Overridable Function SocialSalvaDefault(dttDefault As DataTable) As Boolean
		Try
			Return oCldMenu.SocialSalvaDefault(dttDefault)
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Returns False without querying when the end date parses before 31/12/1900.
	''' </summary>
	Public Overridable Function SocialGetDataAgenda(ByVal strDitta As String, ByVal strDataStart As String, ByVal strDataEnd As String, ByVal strBusUser As String, ByVal bDaeseguire As Boolean, ByVal bEseguito As Boolean, ByVal bAnnullato As Boolean, ByRef dttOut As DataTable) As Boolean
		Dim dttAge As New DataTable
		Dim dttDateAge As New DataTable

		Try
			Dim dtmTmp As Date
			Dim bCrmUser As Boolean

			dtmTmp = NTSCDate(strDataEnd)
			If dtmTmp < #12/31/1900# Then Return False

			' Vedo se e' abilitato al crm.
			bCrmUser = (ModuliExtDittaDitt(strDitta) And 32)
			' Bit 32 of the company's extra-module mask must be set before the per-user CRM check
			' is made.
			If bCrmUser Then
				bCrmUser = IsCrmUser(strDitta, False, "", "", "", "")
			End If

			' The last argument is the inverse of the CRM flag, so it is True for users without
			' CRM access.
			If Not oCldMenu.SocialGetDataAgenda(strDitta, strDataStart, strDataEnd, strBusUser, bDaeseguire, bEseguito, bAnnullato, dttOut, bCrmUser = False) Then Return False

			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Returns the agenda users with the current user inserted first, whether or not the loaded
	''' list already contains that user.
	''' </summary>
	Public Overridable Function SocialGetUserAgenda(ByVal strDitta As String, ByRef dttOut As DataTable) As Boolean
		Dim dttTmp As DataTable, x As Integer
		Try
			If Not oCldMenu.SocialGetUserAgenda(strDitta, dttOut) Then Return False

			' Aggiungo il mio utente come primo in elenco.
			dttOut.Rows.InsertAt(dttOut.NewRow(), 0)

			' Carico il mio user
			dttOut.Rows(0)("cod") = oApp.User.Nome

			' The descr column is added after the load, so it exists only in the table returned
			' here.
			dttOut.Columns.Add("descr") ' Nuove colonna per descrizione utente.
			' Cerco la descrizione utente
			For x = 0 To dttOut.Rows.Count - 1
				' A fresh table for each row keeps an earlier lookup from being read for a code
				' that has no match.
				dttTmp = New DataTable
				ValCodiceDb(NTSCStr(dttOut.Rows(x)("cod")), strDitta, "OPERAT", "S", "", dttTmp)

				' When a code has no OPERAT record, that row's descr stays DBNull; otherwise first
				' and second name are joined and trimmed.
				If dttTmp.Rows.Count > 0 Then
					dttOut.Rows(x)("descr") = (NTSCStr(dttTmp.Rows(0)("opDescont")) & " " & NTSCStr(dttTmp.Rows(0)("opDescont2"))).Trim
				End If
			Next

			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Adds display columns to the upcoming activities: xx_riga1 and xx_riga2 give a relative time
	''' label, and xx_descr holds the object cut to 68 characters.
	''' </summary>
	Public Overridable Function GetProssimeAttivit(ByRef dttCract As DataTable) As Boolean
		Try
			Dim decOra60 As Decimal
			Dim decOreOra As Decimal
			Dim decMinutiOra As Decimal
			Dim strOra As String
			Dim strOggetto As String
			Dim intDiffMinute As Integer
			Dim strData As String

			If Not oCldMenu.SocialListaProssimeAttivit(dttCract) Then Return False
			dttCract.Columns.Add("xx_descr", GetType(String))
			dttCract.Columns.Add("xx_riga1", GetType(String))
			dttCract.Columns.Add("xx_riga2", GetType(String))

			For intCnt As Integer = 0 To dttCract.Rows.Count - 1
				'Calcolo la data in minuti e confronto con adesso.
				Dim rw As DataRow = dttCract.Rows(intCnt)
				' For a converted value of 9.30, hours are 9, minutes are (9.30-9)*100=30, and
				' strOra is "9.30". At 8:45 the difference is 570-525=45, which gives "Tra 45
				' minuti".
				decOra60 = ConvOra100Ora60(NTSCDec(rw("ca_oraprev")))
				decOreOra = NTSCInt(Fix(decOra60))
				decMinutiOra = NTSCInt((decOra60 - NTSCInt(Fix(decOra60))) * 100)
				strOra = decOreOra & "." & NTSCStr(decMinutiOra).PadLeft(2, "0")
				'Calcolo la differenza in minuti tra ora e ora prevista.
				intDiffMinute = (decOreOra * 60 + decMinutiOra) - (DateTime.Now.Hour * 60 + DateTime.Now.Minute)
				' estraggo solo la data.
				strData = NTSCDate(rw("ca_dataprev")).ToShortDateString
				' Days are compared as short-date strings, and the minute difference is used only
				' for today; activities on past days get the long-date label.
				If strData = Now.ToShortDateString Then
					' The order of checks matters: late, then now, then within 60 minutes, then
					' later today with its time on the second line.
					If intDiffMinute < 0 Then ' un attivita' che ha ora piu' piccola di adesso e' in ritardo
						rw("xx_riga1") = oApp.Tr(Me, 129852781226290944, "|" & Math.Abs(intDiffMinute) & "| minuti fa")
					ElseIf intDiffMinute = 0 Then
						rw("xx_riga1") = oApp.Tr(Me, 129852787770327520, "Adesso")
					ElseIf intDiffMinute < 60 Then 'un attivià entro 60 minuti
						rw("xx_riga1") = oApp.Tr(Me, 129852787010908073, "Tra |" & intDiffMinute & "| minuti")
					Else
						rw("xx_riga1") = oApp.Tr(Me, 129914065788995400, "Oggi")
						rw("xx_riga2") = oApp.Tr(Me, 129852787019500558, "Alle ") & strOra
					End If
				ElseIf strData = Now.AddDays(1).ToShortDateString Then
					' Tomorrow's activities show "Domani" with their time.
					rw("xx_riga1") = App.Tr(Me, 129852781328619629, "Domani")
					rw("xx_riga2") = App.Tr(Me, 129852781320183371, "alle ") & strOra
				Else
					rw("xx_riga1") = NTSCDate(rw("ca_dataprev")).ToLongDateString
					rw("xx_riga2") = App.Tr(Me, 130420426222704540, "alle ") & strOra
				End If
				strOggetto = NTSCStr(rw("ca_oggetto"))
				' Objects longer than 68 characters become 68 characters plus "...", so xx_descr
				' is at most 71 characters.
				If strOggetto.Length > 68 Then strOggetto = strOggetto.Substring(0, 68) & "..."
				rw("xx_descr") = strOggetto
				rw = Nothing
			Next
			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Either a first or a last name is required, and an e-mail address is required. Each failure
	''' raises its own message and returns False before anything is saved.
	''' </summary>
	Public Overridable Function SocialSalvaUser(ByVal dtrRow As DataRow) As Boolean
		Try
			If NTSCStr(dtrRow("opDescont")).Trim = "" And NTSCStr(dtrRow("opDescont2")).Trim = "" Then
				ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129853674573085213, "Indicare il nome o il cognome dell'utente.")))
				Return False
			End If
			If NTSCStr(dtrRow("opSumail")).Trim = "" Then
				ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129853674037022342, "L'indirizzo e-mail è un campo obbligatorio.")))
				Return False
			End If
			If Not oCldMenu.SocialSalvaUser(dtrRow) Then Return False
			' Marks the row unchanged only after a successful save, so a failed save leaves its
			' pending changes in place.
			dtrRow.AcceptChanges()
			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Unlinks the user from the social area, switches the stored menu style back, and blocks all
	''' of the user's relations.
	''' </summary>
	Public Overridable Function SocialScollegaUser(ByVal strUser As String) As Boolean
		Dim strWinStyleSave As String
		Try
			' If this first step fails, the setting is left untouched and no relations are
			' blocked.
			If Not oCldMenu.SocialNoSocialUser(strUser) Then Return False

			' Salvo in win style che sono a menu vecchio
			strWinStyleSave = GetSettingBus("WinStyle", ".", ".", "WinStyle", "", " ", "")
			' Only the exact text MENU_OLD=-3 is rewritten; the setting is saved again even when
			' nothing changed.
			If strWinStyleSave.Contains("MENU_OLD=-3") Then
				strWinStyleSave = strWinStyleSave.Replace("MENU_OLD=-3", "MENU_OLD=0")
			End If
			SaveSettingBus("WinStyle", ".", ".", "WinStyle", strWinStyleSave, " ", "SSS", "NNN", "NNN")

			' The result of blocking relations is ignored, so the method returns True once the
			' unlink has succeeded.
			SocialBloccaTutteLeRelazioni(strUser)
			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function

	''' <summary>
	''' Deletes the user and then blocks their relations; as in SocialScollegaUser, the blocking
	''' result does not affect the return value.
	''' </summary>
	Public Overridable Function SocialCancellaUser(ByVal strUser As String) As Boolean
		Try
			If Not oCldMenu.SocialDeleteUser(strUser) Then Return False

			SocialBloccaTutteLeRelazioni(strUser)
			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function

	''' <summary>
	''' Also called after unlinking or deleting a user; on its own it passes straight through to
	''' oCldMenu.
	''' </summary>
	Public Overridable Function SocialBloccaTutteLeRelazioni(ByVal strUser As String) As Boolean
		Try
			Return oCldMenu.SocialBloccaTutteLeRelazioni(strUser)
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function

	''' <summary>
	''' Pass-through that reports False when the data layer fails.
	''' </summary>
	Public Overridable Function SocialCaricaUserRelaz(ByVal strUser As String, ByRef dttOut As DataTable) As Boolean
		Try
			If Not oCldMenu.SocialCaricaUserRelaz(strUser, dttOut) Then Return False
			Return True
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function

	''' <summary>
	''' Removes the relation between the two given users through the data layer.
	''' </summary>
	Public Overridable Function SocialCancellaRelaz(ByVal strUser1 As String, ByVal strUser2 As String) As Boolean
		Try
			Return oCldMenu.SocialCancellaRelaz(strUser1, strUser2)
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function


	''' <summary>
	''' Pass-through; the messages come back in dttOut exactly as oCldMenu loads them.
	''' </summary>
	Public Overridable Function SocialGetMessaggi(ByRef dttOut As DataTable) As Boolean
		Try
			Return oCldMenu.SocialGetMessaggi(dttOut)
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
			End If
		End Try
	End Function

End Class
