' Partial CLD__MENU methods that read and write per-operator settings through the inherited
' Execute and OpenRecordset helpers: grid and form layout in uiconf, the operator's language,
' password storage and history, CRM and organisation-chart lookups, and the most recent full or
' log backup of a SQL Server database. Most methods build a SQL string by concatenation, quote
' text values with CStrSQL, and choose the connection with CLE__APP.DBTIPO, DBPRC or DBAZI. Every
' method catches any exception and rethrows it as NTSException through GestError. Several of them
' pass the SQL text being built, so the error carries the last statement tried. SaveOperatorePwd
' writes the history rows that CheckOldPassword later reads.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Resources

Partial Public Class CLD__MENU
	Inherits CLD__BASE

	''' <summary>
	''' Replaces the saved layout rows for one control and rebuilds them from dttIn: a scoped DELETE
	''' runs first, then one INSERT per row. The first row decides the scope of the DELETE, so every
	''' row in dttIn is expected to be of the same kind. It returns True on success, and an empty
	''' table returns True without touching the database.
	''' </summary>
	Public Function GctlSaveConfigGrid(ByRef dttIn As DataTable, ByVal strChild As String, ByVal strForm As String, ByVal strTipodoc As String, ByVal strParents As String) As Boolean
		Dim strsql As String = ""
		Dim i As Integer = 0
		Dim lret As Integer = 0
		Dim bIsTail As Boolean
		Dim bOpOrRuolo As Boolean
		Try
			If dttIn.Rows.Count = 0 Then Return True

			'Riesco qui ad individuare se i dati di dttIn riguardano dati di ruolo o degli operatori
			bIsTail = (dttIn.Rows(0).Item("ui_nomprop").ToString = "F2HEIGHT" Or dttIn.Rows(0).Item("ui_nomprop").ToString = "F2HEIGHTT" Or dttIn.Rows(0).Item("ui_nomprop").ToString = "F2WIDTH" Or dttIn.Rows(0).Item("ui_nomprop").ToString = "F2VISMEN" Or dttIn.Rows(0).Item("ui_nomprop").ToString = "F2SORT")
			' For example, a first row with ui_nomprop = "F2WIDTH" gives bIsTail = True, so the
			' DELETE below removes only F2HEIGHT, F2SORT and F2VISMEN for this user and control.
			' F2WIDTH is left out of that DELETE because widths are removed column by column
			' inside the loop.
			If bIsTail Then 'Salvo colonne
				bOpOrRuolo = False
			Else 'Salvo Altezza
				bOpOrRuolo = True
			End If

			' Rows whose property contains "GROUPBOX_" are stored with a blank operator name, so
			' they are shared. Any other row is stored under the current user's name. The same
			' rule is repeated in the INSERT so the DELETE matches what is written back.
			strsql = "DELETE FROM uiconf" & _
						" WHERE ui_child = " & CStrSQL(strChild) & " AND ui_form = " & CStrSQL(strForm) & " AND ui_tipodoc = " & CStrSQL(strTipodoc) & " AND ui_opnome = " & CStrSQL(IIf(dttIn.Rows(i).Item("ui_nomprop").ToString.IndexOf("GROUPBOX_") > -1, " ", oApp.User.Nome).ToString) & " AND ui_ctrlname = " & CStrSQL(dttIn.Rows(0).Item("ui_ctrlname").ToString)
			If dttIn.Rows(0).Item("ui_nomprop").ToString.IndexOf("GROUPBOX_") > -1 Then
				strsql = strsql & " AND ui_nomprop = " & CStrSQL(dttIn.Rows(0).Item("ui_nomprop").ToString)
			Else
				' When the first row is not one of the grid properties, the DELETE clears every
				' property of the control except F2HEIGHT, F2WIDTH, F2SORT and F2VISMEN. Those
				' grid settings are kept.
				If bOpOrRuolo Then
					strsql = strsql & " AND ui_nomprop <> 'F2HEIGHT' AND ui_nomprop <> 'F2WIDTH' AND ui_nomprop <> 'F2SORT' AND ui_nomprop <> 'F2VISMEN'"
				Else
					strsql = strsql & " AND (ui_nomprop = 'F2HEIGHT' OR ui_nomprop = 'F2SORT' OR ui_nomprop = 'F2VISMEN')"
				End If
			End If
			lret = Execute(strsql, CLE__APP.DBTIPO.DBPRC, Nothing)
			' A group-box row whose value is "*" only needs its old row removed, so nothing is
			' inserted.
			If dttIn.Rows(0).Item("ui_nomprop").ToString.IndexOf("GROUPBOX_") > -1 And dttIn.Rows(0).Item("ui_valprop").ToString = "*" Then Return True '->Sono sicuro che è FORM2 ed è solo una voce di menu
			For i = 0 To dttIn.Rows.Count - 1
				' The DELETE removes just the width of this one grid column before it is inserted
				' again, so widths of columns not present in dttIn survive.
				If dttIn.Rows(i).Item("ui_nomprop").ToString = "F2WIDTH" Then
					strsql = "DELETE FROM uiconf" & _
								" WHERE ui_child = " & CStrSQL(strChild) & " AND ui_form = " & CStrSQL(strForm) & " AND ui_tipodoc = " & CStrSQL(strTipodoc) & " AND ui_opnome = " & CStrSQL(oApp.User.Nome).ToString & _
								" AND ui_ctrlname = " & CStrSQL(dttIn.Rows(0).Item("ui_ctrlname").ToString) & " AND ui_nomprop = 'F2WIDTH' AND ui_gridcol = " & CStrSQL(dttIn.Rows(i).Item("ui_gridcol").ToString).ToLower

					lret = Execute(strsql, CLE__APP.DBTIPO.DBPRC, Nothing)
				End If
				' The column name is lower-cased after quoting, so the stored name does not depend
				' on case. An empty strTipodoc is written as a single space, and the fixed fields
				' (ui_db, ui_ditta, ui_ruolo, ui_comboitem, ui_usascript, ui_script) get
				' placeholder values.
				strsql = "INSERT INTO uiconf (ui_db, ui_ditta, ui_child, ui_form, ui_tipodoc, ui_ruolo, ui_opnome, ui_codling, ui_ctrltype, ui_ctrlname, ui_gridcol, ui_comboitem, ui_nomprop, ui_valprop, ui_usascript, ui_script, ui_parent)" & _
						 " VALUES (' ', ' ', " & CStrSQL(strChild) & ", " & CStrSQL(strForm) & ", " & CStrSQL(IIf(strTipodoc = "", " ", strTipodoc).ToString) & ", ' ', " & CStrSQL(IIf(dttIn.Rows(i).Item("ui_nomprop").ToString.IndexOf("GROUPBOX_") > -1, " ", oApp.User.Nome).ToString) & ", 0, " & CStrSQL(dttIn.Rows(i).Item("ui_ctrlType").ToString) & ", " & CStrSQL(dttIn.Rows(i).Item("ui_ctrlname").ToString) & ", " & CStrSQL(dttIn.Rows(i).Item("ui_gridcol").ToString).ToLower & ", '.', " & CStrSQL(dttIn.Rows(i).Item("ui_nomprop").ToString) & ", " & CStrSQL(dttIn.Rows(i).Item("ui_valprop").ToString) & ", 'N', ' ', " & CStrSQL(strParents) & ")"
				lret = Execute(strsql, CLE__APP.DBTIPO.DBPRC, Nothing)
			Next
			Return True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function
	''' <summary>
	''' Returns the description and culture name of a language code through the ByRef arguments, and
	''' always returns True. Code 0, or a code with no row in tabling, falls back to Italian with
	''' the culture "it-IT". In the code-0 case the database is not queried.
	''' </summary>
	Public Function LeggiLinguaOperatore(ByVal nCodling As Integer, ByRef strDesling As String, ByRef strVbLing As String) As Boolean
		Dim dsInfo As DataSet
		Dim strSQL As String
		Try
			'E' stata scelta la lingua italiana
			If nCodling = 0 Then
				strDesling = "Italiano"
				strVbLing = "it-IT"
				Return True
			End If

			strSQL = "SELECT * FROM tabling WHERE tb_codling = " & nCodling
			dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "TABLING", Nothing, Nothing)
			If dsInfo.Tables("TABLING").Rows.Count = 0 Then
				strDesling = "Italiano"
				strVbLing = "it-IT"
			Else
				strDesling = dsInfo.Tables("TABLING").Rows(0).Item("tb_desling").ToString
				strVbLing = dsInfo.Tables("TABLING").Rows(0).Item("tb_vbname").ToString
			End If
			dsInfo.Tables.Clear()
			dsInfo.Dispose()

			Return True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function
  ''' <summary>
  ''' Reports that no remote server is configured for the given DLL and PC. It always clears the
  ''' server, sets the port to "0" and returns False.
  ''' </summary>
  Public Function Remoting(ByVal strNomeDll As String, ByVal strPcName As String, ByRef strRemoteServer As String, ByRef strRemotePort As String) As Boolean
    Try
      strRemoteServer = ""
      strRemotePort = "0"
      Return False

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
    End Try
  End Function

	''' <summary>
	''' Returns the finish time of the newest backup of strNomeDb, of the full type (D) or, when
	''' bLog is set, of the log type (L). The server's current time is returned through
	''' dtServerDate. If no backup is found the result stays at the 1900 default. The
	''' database-property and backup queries use the DBPRC connection when strNomeDb is the
	''' application database (names compared case-insensitively), and DBAZI otherwise.
	''' </summary>
	Public Function GetLastBackup(ByVal strNomeDb As String, ByVal bLog As Boolean, ByRef dtServerDate As Date) As Date
		Dim dsInfo As DataSet
		Dim strSQL As String = ""
		Dim bTruncLog As Boolean = True
		Dim dtLastBackup As Date = CLN__STD.NTSCDate(IntSetDate("01/01/1900"))
		Dim bIsCompat80 As Boolean = False

		Dim bIsCompat90OrHigher As Boolean = False
		Try
			' Legge Data/Ora corrente: GETDATE()
			strSQL = "SELECT GETDATE() as ServerDate "
			If strNomeDb.ToUpper = oApp.DbAp.Nome.ToUpper Then
				dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "TMP", Nothing, Nothing)
			Else
				dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TMP", Nothing, Nothing)
			End If

			If dsInfo.Tables("TMP").Rows.Count > 0 Then
				' If GETDATE returns no row, dtServerDate keeps the value the caller passed in.
				dtServerDate = CLN__STD.NTSCDate(dsInfo.Tables("TMP").Rows(0).Item("ServerDate"))
			End If
			dsInfo.Tables.Clear()

			If Not bLog Then ' normale?
				' viene controllato il compatibility level del database msdb
				strSQL = "SELECT cmptlevel FROM master.dbo.sysdatabases WHERE name = 'msdb'"
				If UCase(strNomeDb) = UCase(oApp.DbAp.Nome) Then
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "TMP", Nothing, Nothing)
				Else
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TMP", Nothing, Nothing)
				End If
				If dsInfo.Tables("TMP").Rows.Count > 0 Then
					If Not dsInfo.Tables("TMP").Rows(0).Item("cmptlevel") Is Nothing Then
						' The msdb compatibility level changes the backupset filter. For example,
						' a level of 100 sets only bIsCompat90OrHigher, so the query gets "AND
						' is_snapshot = 0" and not "AND flags = 0".
						If CLN__STD.NTSCInt(dsInfo.Tables("TMP").Rows(0).Item("cmptlevel")) = 80 Then
							bIsCompat80 = True
						End If
            If CLN__STD.NTSCInt(dsInfo.Tables("TMP").Rows(0).Item("cmptlevel")) >= 90 Then
              bIsCompat90OrHigher = True
            End If
					End If
				End If
				dsInfo.Tables.Clear()

				' legge data/ora ultimo backup
				strSQL = "SELECT TOP 1 backup_finish_date FROM msdb.dbo.backupset " & _
								 "WHERE type = 'D' AND database_name = " & CStrSQL(strNomeDb) & " "
				If bIsCompat80 Then
          strSQL = strSQL & "AND flags = 0 "
				End If
        ' esclude i backup snapshot
        If bIsCompat90OrHigher Then
          strSQL = strSQL & "AND is_snapshot = 0 "
        End If
				strSQL = strSQL & "ORDER BY backup_finish_date DESC"

				If strNomeDb.ToUpper = oApp.DbAp.Nome.ToUpper Then
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "TMP", Nothing, Nothing)
				Else
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TMP", Nothing, Nothing)
				End If
				If dsInfo.Tables("TMP").Rows.Count > 0 Then
					dtLastBackup = CLN__STD.NTSCDate(dsInfo.Tables("TMP").Rows(0).Item("backup_finish_date"))
				End If
			End If

			' The compatibility check is repeated here because the full-backup branch above is
			' skipped when bLog is True.
			If bLog Then ' log?
				strSQL = "SELECT DATABASEPROPERTY(" & CStrSQL(strNomeDb) & ", 'IsTruncLog') AS TruncLog"
				If strNomeDb.ToUpper = oApp.DbAp.Nome.ToUpper Then
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "TMP", Nothing, Nothing)
				Else
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TMP", Nothing, Nothing)
				End If
				If dsInfo.Tables("TMP").Rows.Count > 0 Then
					' Any non-zero IsTruncLog counts as truncate-on-checkpoint. If the property
					' query returns no row, bTruncLog stays True.
					bTruncLog = (CLN__STD.NTSCInt(dsInfo.Tables("TMP").Rows(0).Item("TruncLog")) <> 0)
				End If
				dsInfo.Tables.Clear()

				' viene controllato il compatibility level del database msdb
				strSQL = "SELECT cmptlevel FROM master.dbo.sysdatabases WHERE name = 'msdb'"
				If strNomeDb.ToUpper = oApp.DbAp.Nome.ToUpper Then
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "TMP", Nothing, Nothing)
				Else
					dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TMP", Nothing, Nothing)
				End If
				If dsInfo.Tables("TMP").Rows.Count > 0 Then
					If Not dsInfo.Tables("TMP").Rows(0).Item("cmptlevel") Is Nothing Then
						If CLN__STD.NTSCInt(dsInfo.Tables("TMP").Rows(0).Item("cmptlevel")) = 80 Then
							bIsCompat80 = True
						End If
            If CLN__STD.NTSCInt(dsInfo.Tables("TMP").Rows(0).Item("cmptlevel")) >= 90 Then
              bIsCompat90OrHigher = True
            End If
					End If
				End If
				dsInfo.Tables.Clear()

				' When the log is truncated, log backups are not searched, and the current client
				' time is returned as the last backup.
				If Not bTruncLog Then
					strSQL = "SELECT TOP 1 backup_finish_date FROM msdb.dbo.backupset " & _
									 "WHERE type = 'L' AND database_name = " & CStrSQL(strNomeDb) & " "
					If bIsCompat80 Then
            strSQL = strSQL & "AND flags = 0 "
					End If
          ' esclude i backup snapshot
          If bIsCompat90OrHigher Then
            strSQL = strSQL & "AND is_snapshot = 0 "
          End If
					strSQL = strSQL & "ORDER BY backup_finish_date DESC"

					If strNomeDb.ToUpper = oApp.DbAp.Nome.ToUpper Then
						dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "TMP", Nothing, Nothing)
					Else
						dsInfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "TMP", Nothing, Nothing)
					End If
					If dsInfo.Tables("TMP").Rows.Count > 0 Then
						dtLastBackup = CLN__STD.NTSCDate(dsInfo.Tables("TMP").Rows(0).Item("backup_finish_date"))
					End If
				Else
					dtLastBackup = Date.Now
				End If
			End If

			Return dtLastBackup
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Stores a new password for operator strOp and sets its expiry date; it returns True. When
	''' GDPR management is active, the current password is first copied into pwdsto, which is the
	''' history CheckOldPassword reads. This step must run before the UPDATE below, or the history
	''' would receive the new password.
	''' </summary>
	Public Function SaveOperatorePwd(ByVal strOp As String, ByVal strPwd As String, ByVal lGGScad As Integer) As Boolean
		Dim strSQL As String = ""
		Dim strPasswd As String = strPwd
		Dim bAbilitaGDPR As Boolean
		Dim dsGDPR As DataSet

		Try
			' leggo se è attiva l'abilitazione della gestione della privacy
			dsGDPR = Nothing
      LeggiTabellaSemplice("", "GDPRCONF", dsGDPR)
			bAbilitaGDPR = (dsGDPR.Tables("GDPRCONF").Rows.Count > 0 AndAlso CLN__STD.NTSCStr(dsGDPR.Tables("GDPRCONF").Rows(0).Item("gd_attivagdpr")) = "S")

			If bAbilitaGDPR Then
				strSQL = "INSERT INTO pwdsto (ps_user, ps_password, ps_dtorcambio) " & _
						 " SELECT " & CStrSQL(strOp) & ", OpPasswd, " & CDataOraSQL(Now) & _
						 " FROM operat WHERE opNome = " & CStrSQL(strOp)
				Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)
			Else
				' strPasswd is passed to Codifica only when GDPR management is off and
				' PasswordCriptata returns True. In the GDPR branch the value passed by the caller
				' is written unchanged.
				If PasswordCriptata() Then Codifica(strPasswd)
			End If

			strSQL = "UPDATE operat SET " & _
							 "OpPasswd = " & CStrSQL(strPasswd) & ", " & _
							 "OpDatscad = "
			' A value of 0 days means the password does not expire and gets a fixed far-future
			' date. Otherwise the expiry is today plus lGGScad days with the time dropped. For
			' example, 90 gives the date 90 days from now.
			If lGGScad = 0 Then
				strSQL = strSQL & CDataSQL(IntSetDate("31/12/2099"))
			Else
				strSQL = strSQL & CDataSQL(DateAdd(DateInterval.Day, lGGScad, Date.Now).ToShortDateString)
			End If
			strSQL = strSQL & " WHERE OpNome = " & CStrSQL(strOp)
			Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)

			Return True
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
		End Try
	End Function

  ''' <summary>
  ''' Returns the change dates of any of the operator's 10 most recent stored passwords that equal
  ''' strPassword. An empty table means the password is not among them. The comparison is an exact
  ''' string match, so strPassword must be in the same form as the values stored in pwdsto.
  ''' </summary>
  Public Function CheckOldPassword(ByVal strOperat As String, ByVal strPassword As String) As DataTable
    Dim strSQL As String = ""

    Try
      strSQL = "SELECT ps_dtorcambio" & _
                " FROM (SELECT TOP 10 ps_password, ps_dtorcambio " & _
                            "FROM pwdsto " & _
                           "WHERE ps_user = " & CStrSQL(strOperat) & _
                          " ORDER BY ps_dtorcambio DESC) AS TMP " & _
               " WHERE ps_password = " & CStrSQL(strPassword)

      Return OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function
  ''' <summary>
  ''' Loads into dsOut, as table "CRMOP", the crmop rows for the given company and operator, read
  ''' from the DBAZI connection. It always returns True unless an error is thrown.
  ''' </summary>
  Public Function LegTabeCrmop(ByVal strDitta As String, ByVal strOperat As String, ByRef dsOut As DataSet) As Boolean
    Dim strSQL As String = ""

    Try
      strSQL = "SELECT * FROM crmop WHERE codditt = " & CStrSQL(strDitta) & " AND cop_opnome = " & CStrSQL(strOperat)
      dsOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "CRMOP", Nothing, Nothing)

      Return True
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  ''' <summary>
  ''' Returns og_progr of one organig row for the company that is linked to the operator and has
  ''' og_codlead and og_conto both 0. It also returns that row's og_codcage through nCodcageorganig.
  ''' If the user name is omitted, the current user's is used. When no row matches, the result is 0
  ''' and nCodcageorganig keeps its incoming value.
  ''' </summary>
  Public Overridable Function RitornaCodorgaDaOpnome(ByVal strDitta As String, Optional ByRef nCodcageorganig As Integer = 0, Optional ByVal strUserNome As String = "") As Integer
    Dim strsql As String = ""
    Dim dsOperat As New DataSet
    Dim lProgr As Integer = 0

    Try
      If strUserNome = "" Then strUserNome = oApp.User.Nome
      strsql = "SELECT top 1 og_progr, og_codcage FROM organig WHERE codditt = " & CStrSQL(strDitta) & " AND og_codlead = 0 and og_conto = 0  AND og_coperat = " & CStrSQL(strUserNome)
      dsOperat = OpenRecordset(strsql, CLE__APP.DBTIPO.DBAZI, "ORGANIG", Nothing, Nothing)
      If dsOperat.Tables("ORGANIG").Rows.Count > 0 Then
        lProgr = CLN__STD.NTSCInt(dsOperat.Tables("ORGANIG").Rows(0).Item("og_progr"))
        nCodcageorganig = CLN__STD.NTSCInt(dsOperat.Tables("ORGANIG").Rows(0).Item("og_codcage"))
      End If
      dsOperat.Tables.Clear()

      Return lProgr
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strsql, oApp.InfoError, "", False))
    End Try

  End Function
End Class
