' Menu-side checks run around login and startup: how long ago the database and its transaction log
' were last backed up, how full a SQL Server Express database is, whether the database was
' restored from an older version, operator login, and password change. Reads and writes go through
' oCldMenu. The backup check also writes to the Windows event log, and login attempts are written
' to the activity log. CheckSaveNewPwd reads GDPRCONF first, validates the new password against
' it, and only then saves.
Option Strict Off
Option Explicit On


Imports SytaVan.CLN__STD
Imports SytaVan.CLE__MENU
Imports SytaVan.CLE__APP
Imports SytaVan.CLD__MENU
Imports SytaVan.CLE__PATH
Imports SytaVan.NTSCalc


Partial Public Class CLE__MENU

#Region "Funzioni ed elementi REMOTI generali del menu"

	''' <summary>
	''' Builds one text covering both the full-database and the transaction-log backups. A check is
	''' skipped when its day limit is zero or negative. The result is empty when nothing is overdue;
	''' otherwise it is the wrapped warning built at the end.
	''' </summary>
	Private Function CheckBackupGetInfo(ByVal strNomeDB As String, ByVal nGGAlertData As Int32, ByVal nGGAlertLog As Int32) As String

		Dim dtBackupData As Date
		Dim dtBackupLog As Date
		Dim dtDataServer As Date

		Dim strRet As String = ""

		Try

			If nGGAlertData > 0 Then
				' dtDataServer is passed to GetLastBackup as its third argument and is the
				' reference date for the day count below.
				dtBackupData = oCldMenu.GetLastBackup(strNomeDB, False, dtDataServer)
				' A returned 01/01/1900 is the marker for a backup that was never run.
				If dtBackupData = NTSCDate(IntSetDate("01/01/1900")) Then
					strRet = oApp.Tr(Me, 127792280629531250, " - database |" & UCase(strNomeDB) & "|: backup del DATABASE COMPLETO mai eseguito." & vbNewLine)
				Else
					' Only a strict excess raises the alert: with a limit of 7, a backup 7 days
					' old passes and one 8 days old is reported. Math.Abs also counts a backup
					' dated after the server date by its distance.
					If Math.Abs(DateDiff("d", dtBackupData, dtDataServer)) > nGGAlertData Then
						strRet = oApp.Tr(Me, 127792280680937500, " - database |" & UCase(strNomeDB) & "|: backup del DATABASE COMPLETO eseguito il |" & dtBackupData & "| (oltre |" & nGGAlertData & "| giorni da ora |" & dtDataServer & "|)." & vbNewLine)
					End If
				End If
			End If

			If nGGAlertLog > 0 Then
				dtBackupLog = oCldMenu.GetLastBackup(strNomeDB, True, dtDataServer)
				If dtBackupLog = NTSCDate(IntSetDate("01/01/1900")) Then
					' The log message is appended with &= so it follows the full-backup message in
					' the same text.
					strRet &= oApp.Tr(Me, 127792280701718750, " - database |" & UCase(strNomeDB) & "|: backup del LOG DELLE TRANSAZIONI mai eseguito." & vbNewLine)
				Else
					If Math.Abs(DateDiff("d", dtBackupLog, dtDataServer)) > nGGAlertLog Then
						strRet &= oApp.Tr(Me, 127792280724843750, " - database |" & UCase(strNomeDB) & "|: backup del LOG DELLE TRANSAZIONI eseguito il |" & dtBackupLog & "| (oltre |" & nGGAlertLog & "| giorni da ora |" & dtDataServer & "|)." & vbNewLine)
					End If
				End If
			End If

			If strRet <> "" Then
				'Riporto tutto nell'event log del NTFS
				Try
					' A failure to create the source or write the entry is swallowed, so the
					' warning is still returned to the caller. The event log receives only the
					' bare list, without the header and footer added below.
					If System.Diagnostics.EventLog.SourceExists("SytaVan") = False Then
						System.Diagnostics.EventLog.CreateEventSource("SytaVan", "SytaVan")
					End If
					Dim evtLog As New Diagnostics.EventLog
					evtLog.Source = "SytaVan"
					evtLog.WriteEntry(strRet)
				Catch ex As Exception
					' non riesco a scrivere nel log: non faccio nulla
				End Try

				strRet = oApp.Tr(Me, 128916810700701245, "Attenzione: copie di backup interne non eseguite! |" & vbNewLine & vbNewLine & _
																strRet & vbNewLine & vbNewLine & _
																"| Contattare l'amministratore di rete o il servizio assistenza.")
			End If

			Return strRet

		Catch ex As Exception

			Throw New SytaVan.NTSException(SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

		End Try

	End Function

	''' <summary>
	''' Returns the last backup date converted by NTSCDate. If the error is raised as a remote event
	''' instead of thrown, the result is "".
	''' </summary>
	Public Overridable Function GetLastBackupDate(ByVal strNomeDB As String, ByVal bLog As Boolean, ByRef dtDataServer As Date) As String
		Dim strData As String = ""
		Try
			strData = NTSCDate(oCldMenu.GetLastBackup(strNomeDB, bLog, dtDataServer))
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New SytaVan.NTSException(SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False)))
			End If
		End Try
		Return strData
	End Function

	''' <summary>
	''' Verifica lo spazio libero nel database dello studio
	''' </summary>
	Public Function CheckDbFreeSpace(ByVal bArcproc As Boolean, ByRef dUsedSpace As Decimal) As String
		Dim nVal As Int32 = 0
		Dim strRet As String = ""
		Dim dttRit As New DataTable
		Dim dstData As New DataSet
		Dim dTotalSpace As Decimal = Nothing
		Dim strEditionId As String = ""

		' Cleared up front so every early return below leaves the caller with no used-space value.
		dUsedSpace = Nothing
		Try

			'Non effettuo questo controllo in modalità batch.
			If oApp.Batch Then
				Return ""
			End If

			'Se c'è il flag "di Avvio amministrativo con servizi disattivati" esco
			If oApp.AvvioRestrict Then
				Return ""
			End If

			'Se sono in modalità webApp esco
			If IsWebApp() Then
				Return ""
			End If

			'*************ATTENZIONE!!!!!***************************
			If bArcproc Then
				' Only SQL Server databases are checked; the flag picks which connection's type
				' and name are used.
				If oApp.DbAp.Tipo <> "SQLServer" Then Return ""
			Else
				If oApp.Db.Tipo <> "SQLServer" Then Return ""
			End If

			' Leggo in percentuale lo spazio libero da tenere rispetto all'occupazione del database
			' che vorrei venisse rispettato
			nVal = NTSCInt(Val(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "DBCheckFreeSpace", "90", " ", "90")))
			If nVal = 0 Then Return ""

			' Leggo le informazioni sul server sql e leggo la versione, il filetype (per la vecchia gestione degli allegati)
			' Leggo la spazio occupato dai dati e dagli indici con 
			If Not oCldMenu.GetTipoSqlServer(bArcproc, dttRit, dstData) Then Return ""

			If dttRit.Rows.Count = 0 Then Return ""

			strEditionId = NTSCStr(dttRit.Rows(0).Item("editionid"))
			Dim bExpress As Boolean
			Select Case strEditionId
				Case "-1592396055" 'Express (qualsiasi versione fino al 2005 win32)
					bExpress = True
				Case "-133711905"  'Express (qualsiasi versione fino al 2005 win64)
					bExpress = True
			End Select

			' dTotalSpace is set only for the two edition ids above. For any other edition it
			' stays Nothing and the method returns "" after dUsedSpace has been filled.
			If bExpress Then
				'Nelle versioni Express lo spazio massimo è limitato (valori in byte)
				Dim arrVer() As String = NTSCStr(dttRit.Rows(0).Item("version")).Split(".")
				' The major version is the first dot-separated part of "version". For major 10,
				' the minor part decides between the two limits.
				Select Case arrVer(0)
					Case "9"
						dTotalSpace = 4294967296D 'Express Versione 2005 max 4 Gb
					Case "10"
						If NTSCInt(arrVer(1)) = 0 Then
							dTotalSpace = 4294967296D 'Express Versione 2008 max 4 Gb
						Else
							dTotalSpace = 10737418240D 'Express Versione 2008 R2 e successive max 10 Gb
						End If
					Case Else
						dTotalSpace = 10737418240D 'Express Versione 2008 R2 e successive max 10 Gb
				End Select
			End If

			' Prendo lo spazio occupato dai dati e dagli indici e li sommo
			dUsedSpace = (NTSCDec(NTSCStr(dstData.Tables("DBSIZE").Rows(0).Item("data")).Replace("KB", "").Trim) * 1024) + (NTSCDec(NTSCStr(dstData.Tables("DBSIZE").Rows(0).Item("index_size")).Replace("KB", "").Trim) * 1024)

			' dUsedSpace has just been computed from the DBSIZE "data" and "index_size" strings,
			' with "KB" stripped and each multiplied by 1024. For example, "2048 KB" plus "1024
			' KB" gives 3145728 bytes.
			If dTotalSpace = Nothing Then
				Return ""
			End If
			' Calcolo % occupato
			If NTSCInt(dUsedSpace * 100 / dTotalSpace) > nVal Then
				' The percentage is rounded through NTSCInt and must exceed the threshold. With
				' 9663676416 bytes used of 10737418240, the result is exactly 90, so with the
				' default 90 no message is returned.
				strRet = "Si è superato il limite del " & nVal & "% di spazio disponibile nel database '" & IIf(bArcproc, oApp.DbAp.Nome, oApp.Db.Nome).ToString & "'"
			End If
			Return strRet

		Catch ex As Exception

			Throw New SytaVan.NTSException(SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))

		Finally

			' Runs on every exit, including the early returns, emptying the helper table and
			' dataset.
			dttRit.Clear()
			dstData.Clear()

		End Try

	End Function

	''' <summary>
	''' Verifica se il db è stato rispristinato da un DB NET versione 2012
	''' </summary>
	''' <param name="bArcproc">True arcproc, false datistud</param>
	Public Overridable Function CheckVersDbNet2012(ByVal bArcproc As Boolean) As Boolean
		Try
			' When the error is raised as an event rather than thrown, the function ends without a
			' Return and yields False.
			Return oCldMenu.CheckVersDbNet2012(bArcproc)
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New SytaVan.NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
			End If
		End Try
	End Function

	Public Function RitornaDatiNuovoOperatore(ByVal strOpNome As String, ByRef dttTmp As DataTable) As Boolean
		Try
			' dttTmp is passed straight through ByRef, so the caller's table is whatever oCldMenu
			' leaves in it.
			Return oCldMenu.RitornaDatiNuovoOperatore(strOpNome, dttTmp)
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	Public Function CheckOperatore(ByVal strOp As String, ByVal strPwd As String) As Int32
		Try
			' Passes "" for the ByRef name, so the operator name found by the check is discarded.
			' If the error is raised as an event instead of thrown, the result is 0.
			Return CheckOperatore(strOp, strPwd, "")
		Catch ex As Exception
			If GestErrorCallThrow() Then
				Throw New SytaVan.NTSException(SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
			Else
				ThrowRemoteEvent(New NTSEventArgs("", SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False)))
			End If
		End Try

	End Function

	Public Function CheckOperatore(ByVal strOp As String, ByVal strPwd As String, ByRef strOpNomeOut As String) As Int32

		Dim nRet As Int32 = 0

		Try

			' The database user, password and group of the current session go along with the
			' operator credentials. The returned code drives the logging below.
			nRet = oCldMenu.CheckOperatore(strOp, strPwd, "", "", 0, _
																		oApp.Db.NomeUt, oApp.Db.PwdUt, oApp.User.CodGruppo, strOpNomeOut)

			' ScriviActLogL is converted implicitly to Boolean, so the default "0" means no access
			' logging.
			If GetSettingBus("OPZIONI", ".", ".", "ScriviActLogL", "0", " ", "0") Then
				Select Case nRet
					Case -1 'accesso fallito
						oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, oApp.Tr(Me, 131699031837945618, "Tentativo di accesso fallito con l'operatore |" & strOp & "|."), "LFU", CpuGetPcName())
					Case -2 'operatore disabilitato
						oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, oApp.Tr(Me, 131699031855314414, "Tentativo di accesso con l'operatore disabilitato |" & strOp & "|."), "LFU", CpuGetPcName())
					Case Else
						' Every code other than -1 and -2 falls here. A success is logged only
						' when the app already has a different operator, so a first login or a
						' re-login as the same operator writes nothing.
						If Not (oApp.User.Nome = "" OrElse oApp.User.Nome = strOp) Then
							' Se lo user dell'app è diverso da quello che sta provandoa d accedore vuol dire che ha fatto il Cambio Operatore
							If strPwd.Contains("_fiduciario_") Then
								' A password containing "_fiduciario_" is logged with its own
								' message to distinguish that kind of access.
								oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, oApp.Tr(Me, 131699051673759289, "Ottenuto l'accesso come |" & strOp & "| tramite i permessi da fiduciario."), "LFU", CpuGetPcName())
							Else
								oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, oApp.Tr(Me, 131699029052245590, "Eseguito l'accesso come |" & strOp & "|."), "LFU", CpuGetPcName())
							End If
						End If
				End Select
			End If

			Return nRet

		Catch ex As Exception
			Throw New SytaVan.NTSException(SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try

	End Function

	Public Function CheckSaveNewPwd(ByVal strOp As String, ByVal strOldPwd As String, ByVal strNewPwd As String, ByRef strError As String) As Boolean
		Dim bGestScadPwd As Boolean
		Dim nGGScadPwd As Int32
		Dim nMinLenPwd As Int32
		Dim strPwdComplessa As String
		Dim nCnt As Int32
		Dim dttRes As DataTable
		Dim dst As DataSet = Nothing

		Try
			' The first GDPRCONF row, when present, supplies all password rules. Otherwise the
			' OPZIONI settings are used, and a true PwdComplessa becomes "3" while false becomes
			' "N".
			Me.LeggiTabellaSemplice("", "GDPRCONF", dst)

			If dst.Tables("GDPRCONF").Rows.Count > 0 Then
				bGestScadPwd = NTSCStr(dst.Tables("GDPRCONF").Rows(0).Item("gd_gestscadpwd")) = "S"
				nGGScadPwd = NTSCInt(dst.Tables("GDPRCONF").Rows(0).Item("gd_ggscadpwd"))
				nMinLenPwd = NTSCInt(dst.Tables("GDPRCONF").Rows(0).Item("gd_minlungpwd"))
				strPwdComplessa = NTSCStr(dst.Tables("GDPRCONF").Rows(0).Item("gd_pwdcomplessa"))
			Else
				'valori precedenti alla 20200103
				bGestScadPwd = CBool(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GestScadPwd", "0", " ", "0"))
				nGGScadPwd = NTSCInt(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GGScadPwd", "180", " ", "180"))
				nMinLenPwd = NTSCInt(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "MinLungPwd", "8", " ", "8"))
				strPwdComplessa = IIf(CBool(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "PwdComplessa", "0", " ", "0")), "3", "N")
			End If

			' Spaces are rejected whether or not expiry management is on; with it off, an empty
			' password also passes this block.
			If InStr(1, strNewPwd, " ") <> 0 Then
				strError = oApp.Tr(Me, 127792277369531250, "La nuova password non può contenere spazi.")
				Return False
			End If

			' The emptiness, length and complexity rules apply only when expiry management is
			' enabled. A minimum length of 0 skips the length check.
			If bGestScadPwd Then ' Gestione password in scadenza per ripristino automatico
				If strNewPwd = "" Then
					strError = oApp.Tr(Me, 127792277334062500, "Indicare la nuova password.")
					Return False
				End If

				If nMinLenPwd <> 0 Then
					If Len(strNewPwd) < nMinLenPwd Then
						strError = oApp.Tr(Me, 127792277412187500, "La lunghezza della nuova password deve essere almeno di '|" & nMinLenPwd & "|' caratteri." & vbNewLine & "Ripetere l'inserimento.")
						Return False
					End If
				End If

				' Devo verificare se è complessa oppure no
				If strPwdComplessa <> "N" Then
					nCnt = 0
					' nCnt counts the character classes present. For example, "Abc12345" has
					' upper, lower and digit for 3, which passes "3" but fails "4".
					If System.Text.RegularExpressions.Regex.Match(strNewPwd, "[A-Z]+").Success Then nCnt += 1
					If System.Text.RegularExpressions.Regex.Match(strNewPwd, "[a-z]+").Success Then nCnt += 1
					If System.Text.RegularExpressions.Regex.Match(strNewPwd, "[0-9]+").Success Then nCnt += 1
					If System.Text.RegularExpressions.Regex.Match(strNewPwd, "[^0-9A-Za-z]+").Success Then nCnt += 1

					If nCnt < NTSCInt(strPwdComplessa) Then
						' "3" gets the three-of-four message, and any other value gets the message
						' asking for all four classes.
						If strPwdComplessa = "3" Then
							strError = oApp.Tr(Me, 127792277492031250, "La nuova password deve contenere 3 elementri tra un carattere maiuscolo, uno minuscolo, un numero e un carattere speciale")
						Else
							strError = oApp.Tr(Me, 131674824240522380, "La nuova password deve contenere un carattere maiuscolo, uno minuscolo, un numero e un carattere speciale")
						End If
						Return False
					End If
				End If
			End If

			' With GDPR active, both passwords are one-way encoded with the operator name. The
			' history check and the equality test below then compare encoded values, and the
			' encoded new password is what gets saved.
			If dst.Tables("GDPRCONF").Rows.Count > 0 AndAlso NTSCStr(dst.Tables("GDPRCONF").Rows(0).Item("gd_attivagdpr")) = "S" Then
				' Codifico la password per vedere se non è già stata usata in passato
				strNewPwd = CodificaPasswordOneWay(strOp, strNewPwd)
				strOldPwd = CodificaPasswordOneWay(strOp, strOldPwd)

				dttRes = oCldMenu.CheckOldPassword(strOp, strNewPwd)

				If dttRes.Rows.Count > 0 Then
					strError = oApp.Tr(Me, 131674898823919698, "La password scelta è già stata usata in passato." & vbNewLine & "Sceglierne una diversa.")
					Return False
				End If

			End If

			' Without GDPR the comparison and the save use the plain strings as passed in.
			If strOldPwd = strNewPwd Then
				strError = oApp.Tr(Me, 127792277635000000, "Attenzione!" & vbNewLine & _
																		   "La nuova Password indicata è uguale alla Password corrente." & vbNewLine & _
										   "Ripetere l'inserimento.")
				Return False
			End If

			' With expiry management off, 0 saves a password that never expires.
			Return oCldMenu.SaveOperatorePwd(strOp, strNewPwd, IIf(bGestScadPwd, nGGScadPwd, 0))
		Catch ex As Exception
			Throw New SytaVan.NTSException(SytaVan.CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try

	End Function

#End Region


End Class
