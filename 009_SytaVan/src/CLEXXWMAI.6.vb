' Sends an e-mail on a worker thread and matches sender and recipient addresses against contact,
' lead and account data. ThreadInvio connects and logs in using the settings in the first row of
' dttDati, then sends strEmailGlob. It may send a second copy back to the sender, and then deletes
' the draft or moves it to sent mail. lFineThread reports the result: 1 for a failed login or
' send, 2 for full success. VerificaDestinatario and VerificaMittente fill the last EMAILDES row
' and the first EMAILS row of dsShared. They first look the address up with CaricaDatiDest and
' then among leads and accounts.
#Region " Imports "

Imports System.IO
Imports System.IO.File
Imports System.Data.SqlClient
Imports System.Threading

Imports SytaVan.CLN__STD
Imports SytaVan.CLN__SQL
Imports SytaVan.CLE__APP
Imports SytaVan.CLSUtilityWmai

#End Region

Partial Public Class CLEXXWMAI
	Inherits CLE__BASN

	''' <summary>
	''' Worker body. Every exit path clears bInThread. Failed connection, draft removal or draft
	''' move leave lFineThread unchanged, so only login or send failures set it to 1.
	''' </summary>
	Public Overridable Sub ThreadInvio()
		Dim strUtente, strPassword As String
		Dim i As Integer

		Dim dr As DataRow

		Dim lCopiaCcn As Integer

		Dim strTipoconf As String
		Dim bCopiaCcn As Boolean

		strUtente = ""
		strPassword = ""

		Try

			Call TraceStart
			' The log name embeds the current time with an unpadded hour, so 9:05:07 gives the
			' suffix _90507 and 10:05:07 gives _100507.
			If bLog Then LogStart("BEXXWMAI_" & Now.Year & Now.Month.ToString("00") & Now.Day.ToString("00") & "_" & Now.Hour & Now.Minute.ToString("00") & Now.Second.ToString("00"), "Comunicazione Client\Server", True)

			dr = dttDati.Rows(0)

			If Not Me.Connessione(NTSCStr(dr("em_nomeservu")), _
									NTSCInt(dr("em_portaservu")), _
									NTSCStr(dr("em_securecu")) = "S") Then
				bInThread = False
				Exit Sub
			End If

			' A uses the Exchange user when filled, otherwise the address itself, with the mail
			' password. N sends anonymously. L uses the separate user and password fields. Any
			' other value leaves both empty, which works like N.
			strTipoconf = NTSCStr(dr("em_configu"))

			If strTipoconf = "A" Then
				If NTSCStr(dr("em_exchuser")).Trim <> "" Then
					strUtente = NTSCStr(dr("em_exchuser"))
				Else
					strUtente = NTSCStr(dr("em_email"))
				End If
				strPassword = NTSCStr(dr("em_pwdmail"))
			ElseIf strTipoconf = "N" Then
				strUtente = ""
				strPassword = ""
			ElseIf strTipoconf = "L" Then
				strUtente = NTSCStr(dr("em_exchuseru"))
				strPassword = NTSCStr(dr("em_pwdmailu"))
			End If

			' The same credentials are kept, because the copy-to-sender step below logs in again
			' with them.
			If Not Me.Login(strUtente, strPassword) Then
				lFineThread = 1
				bInThread = False
				Me.Disconnessione()
				Exit Sub
			End If

			If Not Me.InviaEmail(strDestA, strDestCc, strDestCcn, strMittGlob, strEmailGlob) Then
				lFineThread = 1
				bInThread = False
				Me.Disconnessione()
				Exit Sub
			Else

				' With IMAP, a copy is made only when a sent folder is configured, and never for
				' gmail senders. An empty folder leaves bCopiaCcn at its default False.
				If NTSCStr(dr("em_useimap")) = "S" Then

					Dim strPostaInviata As String = ""

					oCldWmai.GetImapPostaArrivoInviata(strDittaCorrente, _
														NTSCStr(dttDati.Rows(0)("em_email")), _
														"", _
														strPostaInviata)

					If strPostaInviata.Trim <> "" Then
						bCopiaCcn = True

						lCopiaCcn = 9999
						If strMittGlob.IndexOf("@gmail.com", System.StringComparison.CurrentCultureIgnoreCase) > -1 Then
							bCopiaCcn = False
						End If
					End If
				Else
					' 9999 means the user option is unset, so the global option applies, with a
					' default of 0. Otherwise any nonzero user value enables the copy: 1 gives
					' True, 0 gives False.
					lCopiaCcn = NTSCInt(oCldWmai.GetSettingBus("BSEMWMAI", "OPZIONIUT", ".", "InviaCopiaCcn", "9999", ".", "9999"))
					If lCopiaCcn = 9999 Then
						bCopiaCcn = oCldWmai.GetSettingBus("BSEMWMAI", "OPZIONI", ".", "InviaCopiaCcn", "0", ".", "0")
					Else
						bCopiaCcn = CBool(lCopiaCcn)
					End If
				End If

				If bCopiaCcn Then
					'REMOTO: indico al SERVER in che modo salvare la PEC nella posta inviata
					i = strEmailGlob.IndexOf("Subject")
					If i <> -1 Then
						If NTSCStr(dr("em_useimap")) = "S" Then
							Me.SalvaPostaInviataImap(strEmailGlob)
						Else
							' The extra header marks this message for the server as the copy to be
							' saved in sent mail.
							strEmailGlob = strEmailGlob.Substring(0, i) & "X-BNETCopiaCcn: Si" & vbCrLf & strEmailGlob.Substring(i)

							' The session is dropped, then after a one-second pause reconnected
							' and logged in again. The results of Connessione and Login are
							' ignored here, so only a failure of the following InviaEmail ends the
							' thread.
							Me.Disconnessione()

							Thread.Sleep(1000)

							Me.Connessione(NTSCStr(dttDati.Rows(0)("em_nomeservu")), _
											NTSCInt(dttDati.Rows(0)("em_portaservu")), _
											NTSCStr(dttDati.Rows(0)("em_securecu")) = "S")

							Me.Login(strUtente, strPassword)

							' The copy goes only to the sender, as blind copy, with multiple
							' addresses split on "#".
							If Not Me.InviaEmail(Nothing, Nothing, strMittGlob.Split("#"), strMittGlob, strEmailGlob) Then
								lFineThread = 1
								bInThread = False
								Me.Disconnessione()
								Exit Sub
							End If
						End If
					End If
				End If
			End If

			' The draft path is made from the attachment folder, the sender and the server message
			' id of the first EMAILS row.
			If NTSCStr(dr("em_useimap")) = "S" Then
				' E-mail inviata con account IMAP. Bisogna eliminare la bozza 
				' generata su PAD dall'account POP
				If Not oCldWmai.DeleteMail(strDittaCorrente, _
												strMittGlob, _
												lBozza, _
												strAllegatiDir & "\Allegati\" & strMittGlob & "\" & NTSCStr(dsShared.Tables("EMAILS").Rows(0)("em_idmsgserver"))) Then
					bInThread = False
					Me.Disconnessione()
					Exit Sub
				End If
			Else
				If Not oCldWmai.SpostaInPostaInviata(lBozza) Then
					bInThread = False
					Me.Disconnessione()
					Exit Sub
				End If
			End If

			dr = Nothing


			' Reached only when sending, the optional copy and the draft handling all succeeded.
			lFineThread = 2

		Catch ex As Exception

			' Inside the thread, errors are queued with their info for the caller. Outside it,
			' they are thrown or forwarded as a remote event.
			If bInThread Then
				oException.Add(ex)
				strInfoError.Add(oApp.InfoError)
			Else
				If GestErrorCallThrow() Then
					Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
				Else
					ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
				End If
			End If

		Finally

			' Disconnects only when an output stream exists. Errors are swallowed so LogStop and
			' clearing bInThread still run.
			Try
				If Not swOut Is Nothing Then
					Me.Disconnessione()
				End If
			Catch ex As Exception

			End Try

			If bLog Then LogStop()

			bInThread = False

		End Try

	End Sub

	''' <summary>
	''' Overwrites the last EMAILDES row, so the caller must add a row for strDest first. emd_riga
	''' gets that row's zero-based index: the third row gets 2.
	''' </summary>
	Public Overridable Sub VerificaDestinatario(ByVal strDest As String)

		Dim dttEmail As New DataTable
		Dim dttLead As New DataTable
		Dim dttConti As New DataTable

		Try
			' carico da stringa
			' carico il lead e il responsabile partendo dall'email
			Dim dr As DataRow = dsShared.Tables("EMAILDES").Rows(dsShared.Tables("EMAILDES").Rows.Count - 1)
			dr("codditt") = strDittaCorrente
			dr("emd_dest") = strDest
			dr("emd_riga") = dsShared.Tables("EMAILDES").Rows.Count - 1
			' Defaults kept when no match is found: type X, zero ids, a blank name and a
			' single-space operator.
			dr("emd_opdest") = " "
			dr("emd_leaddest") = 0
			dr("emd_ogprogr") = 0
			dr("emd_nomedest") = ""
			dr("emd_tipodest") = "X"
			dr("emd_contodest") = 0

			' CARICO DATI DEL DESTINATARIO
			If Not oCldWmai.CaricaDatiDest(strDittaCorrente, strDest, dttEmail) Then Exit Sub

			' Only the first match is used. A nonzero lead gives type E. No lead and no account
			' gives operator type I. No lead but a nonzero account keeps type X.
			If dttEmail.Rows.Count <> 0 Then
				dr("emd_ogprogr") = dttEmail.Rows(0)("og_progr")

				If NTSCInt(dttEmail.Rows(0)("og_codlead")) <> 0 Then
					' dest. prospect 
					dr("emd_tipodest") = "E"
					dr("emd_leaddest") = dttEmail.Rows(0)("og_codlead")
					dr("emd_opdest") = " "
					dr("emd_nomedest") = NTSCStr(dttEmail.Rows(0)("og_descont")) & " " & NTSCStr(dttEmail.Rows(0)("og_descont2"))
				Else
					' dest.operatore
					If NTSCInt(dttEmail.Rows(0)("og_conto")) = 0 Then
						dr("emd_tipodest") = "I"
						dr("emd_leaddest") = "0"
						dr("emd_opdest") = dttEmail.Rows(0)("og_coperat")
						dr("emd_nomedest") = NTSCStr(dttEmail.Rows(0)("og_descont")) & " " & NTSCStr(dttEmail.Rows(0)("og_descont2"))

						' An empty operator is stored as a single space, matching the default.
						If NTSCStr(dr("emd_opdest")) = "" Then
							dr("emd_opdest") = " "
						End If
					End If
				End If

				' Tries to fill whichever of lead and account is blank from the other, through the
				' lead's account or its alternate destination.
				If NTSCStr(dr("emd_leaddest")).Trim <> "" And NTSCStr(dr("emd_contodest")).Trim = "" Then
					If NTSCInt(dttLead.Rows(0)("og_coddest")) = 0 Then
						oCldWmai.CercaContoDaLead(NTSCStr(dr("codditt")), NTSCInt(dr("emd_leaddest")), dttConti)
						If dttConti.Rows.Count <> 0 Then
							dr("emd_contodest") = dttConti.Rows(0)("le_conto")
						End If
					Else
						oCldWmai.CercaDestdivDaLead(NTSCStr(dr("codditt")), NTSCInt(dr("emd_leaddest")), NTSCInt(dttEmail.Rows(0)("og_coddest")), dttConti)
						If dttConti.Rows.Count <> 0 Then
							dr("emd_contodest") = dttConti.Rows(0)("dd_conto")
						End If
					End If
				Else
					If NTSCStr(dr("emd_leaddest")).Trim = "" And NTSCStr(dr("emd_contodest")).Trim <> "" Then
						oCldWmai.CercaLeadsDaConto(NTSCStr(dr("codditt")), NTSCInt(dr("emd_contodest")), dttConti)
						If dttConti.Rows.Count <> 0 Then
							dr("emd_leaddest") = dttConti.Rows(0)("le_codlead")
						End If
					End If
				End If
			End If

			' CARICO DATI DEL LEAD O CONTO
			If (dttEmail.Rows.Count = 0) Or bPrecedenzaEsterno Then
				' se non ho trovato niente cerco tra i LEADS e poi tra i CONTI
				If oCldWmai.CercaLeadDaEmail(NTSCStr(dr("emd_dest")), dttLead, NTSCStr(dr("codditt"))) Or oCldWmai.CercaContoDaEmail(NTSCStr(dr("emd_dest")), dttConti, NTSCStr(dr("codditt"))) Then
					' A lead match wins over an account match. It clears emd_ogprogr so the row no
					' longer points at the earlier match.
					If dttLead.Rows.Count <> 0 Then
						' dest. prospect 
						dr("emd_ogprogr") = 0
						dr("emd_tipodest") = "E"
						dr("emd_leaddest") = dttLead.Rows(0)("le_codlead")
						dr("emd_opdest") = " "

						' The destination account is preferred over the lead's own account. When
						' both are zero, emd_contodest keeps its earlier value.
						If NTSCInt(dttLead.Rows(0)("dd_conto")) <> 0 Then
							dr("emd_contodest") = dttLead.Rows(0)("dd_conto")
						ElseIf NTSCInt(dttLead.Rows(0)("an_conto")) <> 0 Then
							dr("emd_contodest") = dttLead.Rows(0)("an_conto")
						End If

						dr("emd_nomedest") = dttLead.Rows(0)("le_descr1")
					Else
						' dest cliente
						If dttConti.Rows.Count <> 0 Then
							dr("emd_ogprogr") = 0
							dr("emd_tipodest") = "E"
							dr("emd_contodest") = dttConti.Rows(0)("an_conto")
							If NTSCInt(dttConti.Rows(0)("le_codlead")) <> 0 Then
								dr("emd_leaddest") = dttConti.Rows(0)("le_codlead")
							End If
							dr("emd_opdest") = " "
							dr("emd_nomedest") = dttConti.Rows(0)("an_descr1")
						End If
					End If
				End If
			End If

			dr = Nothing

		Catch ex As Exception
			' Same error routing as the worker when it runs outside the thread.
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
			End If
		End Try

	End Sub

	''' <summary>
	''' Same lookup as VerificaDestinatario but writes to the first EMAILS row. An empty composed
	''' name falls back to the address itself.
	''' </summary>
	Public Overridable Sub VerificaMittente(ByVal strMitt As String)
		Dim dttEmail As New DataTable
		Dim dttLead As New DataTable
		Dim dttConti As New DataTable
		Dim dr As DataRow

		Try
			' carico il lead e il responsabile partendo dall'email
			dr = dsShared.Tables("EMAILS").Rows(0)
			dr("em_mitt") = strMitt
			dr("em_opmitt") = " "
			dr("em_leadmitt") = 0
			dr("em_ogprogr") = 0
			dr("em_nomemitt") = " "
			dr("em_tipomitt") = "X"
			dr("em_contomitt") = 0

			If Not oCldWmai.CaricaDatiDest(strDittaCorrente, strMitt, dttEmail) Then Exit Sub

			If dttEmail.Rows.Count <> 0 Then
				dr("em_ogprogr") = dttEmail.Rows(0)("og_progr")

				If NTSCInt(dttEmail.Rows(0)("og_codlead")) <> 0 Then
					' mitt. prospect 
					dr("em_tipomitt") = "E"
					dr("em_leadmitt") = dttEmail.Rows(0)("og_codlead")
					dr("em_opmitt") = " "
					dr("em_nomemitt") = NTSCStr(dttEmail.Rows(0)("og_descont")) & " " & NTSCStr(dttEmail.Rows(0)("og_descont2"))
					' Trimming turns an all-blank name into "", so the fallback below applies.
					' "Rossi" plus "" gives "Rossi".
					dr("em_nomemitt") = NTSCStr(dr("em_nomemitt")).Trim
					If NTSCStr(dr("em_nomemitt")) = "" Then
						dr("em_nomemitt") = strMitt
					End If
				Else
					' mitt.operatore
					If NTSCInt(dttEmail.Rows(0)("og_conto")) = 0 Then
						dr("em_tipomitt") = "I"
						dr("em_leadmitt") = "0"
						dr("em_opmitt") = dttEmail.Rows(0)("og_coperat")
						dr("em_nomemitt") = NTSCStr(dttEmail.Rows(0)("og_descont")) & " " & NTSCStr(dttEmail.Rows(0)("og_descont2"))
						dr("em_nomemitt") = NTSCStr(dr("em_nomemitt")).Trim
						If NTSCStr(dr("em_nomemitt")) = "" Then
							dr("em_nomemitt") = strMitt
						End If
						If NTSCStr(dr("em_opmitt")) = "" Then
							dr("em_opmitt") = " "
						End If
					End If
				End If

				' Same lead and account completion as for recipients, using the sender's fields.
				If NTSCStr(dr("em_leadmitt")).Trim <> "" And NTSCStr(dr("em_contomitt")).Trim = "" Then
					If NTSCInt(dttEmail.Rows(0)("og_coddest")) = 0 Then
						oCldWmai.CercaContoDaLead(NTSCStr(dr("codditt")), NTSCInt(dr("em_leadmitt")), dttConti)
						If dttConti.Rows.Count <> 0 Then
							dr("em_contomitt") = dttConti.Rows(0)("le_conto")
						End If
					Else
						oCldWmai.CercaDestdivDaLead(NTSCStr(dr("codditt")), NTSCInt(dr("em_leadmitt")), NTSCInt(dttEmail.Rows(0)("og_coddest")), dttConti)
						If dttConti.Rows.Count <> 0 Then
							dr("em_contomitt") = dttConti.Rows(0)("dd_conto")
						End If
					End If
				Else
					If NTSCStr(dr("em_leadmitt")).Trim = "" And NTSCStr(dr("em_contomitt")).Trim <> "" Then
						oCldWmai.CercaLeadsDaConto(NTSCStr(dr("codditt")), NTSCInt(dr("em_contomitt")), dttConti)
						If dttConti.Rows.Count <> 0 Then
							dr("em_leadmitt") = dttConti.Rows(0)("le_codlead")
						End If
					End If
				End If
			End If

			' carico il nome del mittente partendo dall'email
			If (dttEmail.Rows.Count = 0) Or bPrecedenzaEsterno Then
				' se non ho trovato niente cerco tra i LEADS e poi tra i CONTI
				If oCldWmai.CercaLeadDaEmail(NTSCStr(dr("em_mitt")), dttLead, NTSCStr(dr("codditt"))) Or oCldWmai.CercaContoDaEmail(NTSCStr(dr("em_mitt")), dttConti, NTSCStr(dr("codditt"))) Then
					If dttLead.Rows.Count <> 0 Then
						' mitt. prospect 
						dr("em_ogprogr") = 0
						dr("em_tipomitt") = "E"
						dr("em_leadmitt") = dttLead.Rows(0)("le_codlead")
						dr("em_opmitt") = " "

						If NTSCInt(dttLead.Rows(0)("dd_conto")) <> 0 Then
							dr("em_contomitt") = dttLead.Rows(0)("dd_conto")
						ElseIf NTSCInt(dttLead.Rows(0)("an_conto")) <> 0 Then
							dr("em_contomitt") = dttLead.Rows(0)("an_conto")
						End If
					Else
						' mitt cliente
						If dttConti.Rows.Count <> 0 Then
							dr("em_ogprogr") = 0
							dr("em_tipomitt") = "E"
							If dttConti.Rows.Count > 0 Then
								dr("em_contomitt") = dttConti.Rows(0)("an_conto")
							End If
							If NTSCInt(dttConti.Rows(0)("le_codlead")) <> 0 Then
								dr("em_leadmitt") = dttConti.Rows(0)("le_codlead")
							End If
							dr("em_opmitt") = " "
						End If
					End If
				End If
			End If

			dr = Nothing

		Catch ex As Exception
			' Errors are thrown or raised as a remote event, because this method has no thread
			' queue.
			If GestErrorCallThrow() Then
				Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
			End If
		End Try

	End Sub



End Class
