Imports System.Security.Principal

Partial Public Class CLD__MENU
  Inherits CLD__BASE

	''' <summary>
	''' Effettua l'autenticazione dell'utente
	''' </summary>
	''' <param name="strOp">Codice Operatore</param>
	''' <param name="strPwd">Password Personale non codificata</param>
	''' <param name="strDb">Codice dell'ultimo Db</param>
	''' <param name="strUserDb">UserName di Autenticazione all'SQL</param>
	''' <param name="strPwdDb">Password di Autenticazione all'SQL</param>
	''' <returns>0 Ok, 1 Scadenza, 2 Scadenza entro 15 giorni, 9 Cambio password richiesto, -1 Password non corretta, -2 Operatore non abilitato</returns>
  Public Function CheckOperatore(ByVal strOp As String, ByVal strPwd As String, ByRef strDb As String, ByRef strGruppo As String, _
                                 ByRef nLingua As Integer, ByRef strUserDb As String, ByRef strPwdDb As String, _
                                 ByRef nCodGruppo As Integer) As Integer

    Try

      Return CheckOperatore(strOp, strPwd, strDb, strGruppo, nLingua, strUserDb, strPwdDb, nCodGruppo, "")

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
    End Try
  End Function

  ''' <summary>
  ''' Effettua l'autenticazione dell'utente
  ''' </summary>
  ''' <param name="strOp">Codice Operatore</param>
  ''' <param name="strPwd">Password Personale non codificata</param>
  ''' <param name="strDb">Codice dell'ultimo Db</param>
  ''' <param name="strUserDb">UserName di Autenticazione all'SQL</param>
  ''' <param name="strPwdDb">Password di Autenticazione all'SQL</param>
  ''' <returns>0 Ok, 1 Scadenza, 2 Scadenza entro 15 giorni, 9 Cambio password richiesto, -1 Password non corretta, -2 Operatore non abilitato</returns>
  Public Function CheckOperatore(ByVal strOp As String, ByVal strPwd As String, ByRef strDb As String, ByRef strGruppo As String, _
                                 ByRef nLingua As Integer, ByRef strUserDb As String, ByRef strPwdDb As String, _
                                 ByRef nCodGruppo As Integer, ByRef strOpNomeOut As String) As Integer
    ' Result = 0  Positivo
    Dim dttOperat As New DataTable, dataScad As Date = Nothing
    Dim nRet As Integer = 0
    Dim nGGRestScad As Integer = -1, bFiduciario As Boolean = False, bLoginFromAD As Boolean = False
    Dim strSql As String

    Dim dtGdpr As DataRow = Nothing
    Dim bRetEx As Object = Nothing
    Dim bTrusted As Boolean

    Try

      Dim arrParams As New ArrayList(New Object() {strOp, strPwd, strDb, strGruppo, nLingua,
                                                   strUserDb, strPwdDb, nCodGruppo, strOpNomeOut})
      If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), arrParams, bRetEx) Then
        strDb = NTSCStr(arrParams.Item(2))
        strGruppo = NTSCStr(arrParams.Item(3))
        nLingua = NTSCInt(arrParams.Item(4))
        strUserDb = NTSCStr(arrParams.Item(5))
        strPwdDb = NTSCStr(arrParams.Item(6))
        nCodGruppo = NTSCInt(arrParams.Item(7))
        strOpNomeOut = NTSCStr(arrParams.Item(8))
        Return NTSCInt(bRetEx)
      End If

      Dim dttGdpr As DataSet = Nothing
      LeggiTabellaSemplice("", "GDPRCONF", dttGdpr)
      If dttGdpr.Tables("GDPRCONF").Rows.Count > 0 Then
        dtGdpr = dttGdpr.Tables("GDPRCONF").Rows(0)
        If NTSCStr(dtGdpr("gd_attivagdpr")) = "S" Then
          If oApp.ActKey.MultiKey <> "S" Then
            If (oApp.ActKey.ModuliSupExtAcquistati And &H400000) = 0 Then
              dtGdpr("gd_attivagdpr") = "N"
            End If
          End If
        End If
      End If

      bTrusted = False

      If strOp.ToUpper = "TRUSTED" Then
        Dim strWinOpName As String
        Dim chrSeparatore() As Char = {"\"c}
        strWinOpName = WindowsIdentity.GetCurrent().Name
        strOp = strWinOpName.Split(chrSeparatore)(1)
        bTrusted = True
      End If


      ' Cerco codice (opNome)
      strSql = "SELECT opNome, OpPasswd, OpAbil, OpDatscad, OpAzienda, OpRuolo, OpCodling, OpLoginsql, OpPasssql, OpGruppo," & _
               " OpSulimiti, OpDatulac, OpLoginErrati, OpTipoAuth, OpDominio, OpFiduciario, OpPwdtmp " & _
               " FROM OPERAT WHERE opNome = " & CStrSQL(strOp) & " OR opSumail = " & CStrSQL(strOp)
      dttOperat = OpenRecordset(strSql, CLE__APP.DBTIPO.DBPRC, "TABANAZ", Nothing, Nothing).Tables(0)

      ' Non ci sta il record dell'operatore
      If dttOperat.Rows.Count = 0 Then
        Return -1
      End If

      ' Operatore non abilitato
      If dttOperat.Rows(0)("OpAbil").ToString.ToUpper <> "S" Then
        Return -2
      End If

      ' --- controllo anche utenza fiduciario ---
      Dim bIsFiducOrAdmin As Boolean = False

      strOp = NTSCStr(dttOperat.Rows(0)("opNome"))

      If oApp.User.Nome.ToLower = NTSCStr(dttOperat.Rows(0)("opFiduciario")).ToLower AndAlso _
         strPwd = oApp.User.Nome.ToLower & "_fiduciario_" & strOp.ToLower AndAlso _
         (oApp.ActKey.ModuliSupExtAcquistati And &H400000) <> 0 Then
        bIsFiducOrAdmin = True
      End If

      If bIsFiducOrAdmin Then
        bFiduciario = True
      Else
        If (Not dtGdpr Is Nothing AndAlso
            NTSCStr(dtGdpr("gd_attivagdpr")) = "S") OrElse
           NTSCStr(dttOperat.Rows(0)("OpPasswd")).Length > 80 Then
          strPwd = CodificaPasswordOneWay(strOp, strPwd)
        ElseIf strPwd.Trim() <> "" AndAlso PasswordCriptata() Then
          ' Codifica della password immessa
          Codifica(strPwd)
        End If

        ' se è stata fatta la richiesta di reset, controllo la password di reset
        If NTSCStr(dttOperat.Rows(0)("OpPwdtmp")).Trim() <> "" AndAlso NTSCStr(dttOperat.Rows(0)("OpPwdtmp")) = strPwd Then
          ' setto il nome dell'operatore in out, ci servirà dopo
          strOpNomeOut = NTSCStr(dttOperat.Rows(0)("opNome"))
          Return 9
        End If

        ' --- controllo standard della password ---
        ' inizializzo la password dell'operatore letta dal db
        Dim sPwd As String = dttOperat.Rows(0)("OpPasswd").ToString
        ' se il controllo di password complessa è attivo distinguo maiuscole e minuscole
        ' se è spento faccio ignore case
        If (Not dtGdpr Is Nothing AndAlso NTSCStr(dtGdpr("gd_pwdcomplessa")) <> "N") OrElse CBool(GetSettingBus("OPZIONI", ".", ".", "PwdComplessa", "0", " ", "0")) Then
        Else
          sPwd = sPwd.ToUpper()
          strPwd = strPwd.ToUpper()
        End If

        ' --- controllo utenza Active Directory ---

        If NTSCStr(dttOperat.Rows(0)("OpTipoAuth")) <> "P" AndAlso
           NTSCStr(dttOperat.Rows(0)("OpDominio")).Trim() <> "" AndAlso
           (oApp.ActKey.ModuliSupExtAcquistati And &H800000) <> 0 Then

          Dim strWinOpName As String, strDBOpName As String

          strWinOpName = WindowsIdentity.GetCurrent().Name

          strDBOpName = NTSCStr(dttOperat.Rows(0)("OpDominio")) & "\" & NTSCStr(dttOperat.Rows(0)("opNome"))

          If strWinOpName.ToUpper = strDBOpName.ToUpper Then
            bLoginFromAD = True
            nGGRestScad = 0
          End If
        End If

        If NTSCStr(dttOperat.Rows(0)("OpTipoAuth")) <> "T" AndAlso
           nGGRestScad = -1 AndAlso
           Not bTrusted Then
          If sPwd = strPwd Then
            nGGRestScad = 0
          End If
        End If

        If nGGRestScad = -1 Then
          ' La password non è corretta
          ' prima di tornare l'errore verifico che non sia "bis"
          If IsBis() And strPwd = "***CMDLOSTPWD***" Then

          Else

            If Not dtGdpr Is Nothing AndAlso
               NTSCStr(dtGdpr.Item("gd_gestscadpwd")) = "S" AndAlso
               NTSCInt(dtGdpr.Item("gd_maxtentativi")) > 0 Then

              If NTSCInt(dttOperat.Rows(0)("OpLoginErrati")) >= NTSCInt(dtGdpr("gd_maxtentativi")) Then
                strSql = "UPDATE operat SET OpAbil = 'N' WHERE opNome = " & CStrSQL(strOp)
                Execute(strSql, CLE__APP.DBTIPO.DBPRC, Nothing)
                Return -2
              Else
                strSql = "UPDATE operat SET OpLoginErrati = OpLoginErrati + 1 " & _
                         " WHERE OpNome = " & CStrSQL(strOp)
                Execute(strSql, CLE__APP.DBTIPO.DBPRC, Nothing)
              End If
            End If
          End If

          Return -1
        Else

          If Not dtGdpr Is Nothing AndAlso
             NTSCStr(dtGdpr("gd_gestscadpwd")) = "S" AndAlso
             NTSCInt(dtGdpr("gd_ggbloccoutente")) > 0 AndAlso
             NTSCDate(dttOperat.Rows(0)("OpDatulac")) <> New Date(1900, 1, 1) AndAlso
             NTSCDate(dttOperat.Rows(0)("OpDatulac")).AddDays(NTSCInt(dtGdpr("gd_ggbloccoutente"))) < Now Then
            strSql = "UPDATE operat SET OpAbil = 'N' WHERE opNome = " & CStrSQL(strOp)
            Execute(strSql, CLE__APP.DBTIPO.DBPRC, Nothing)

            Return -2
          End If
        End If
      End If

      If IsBis() Then
        If NTSCStr(dttOperat.Rows(0)("OpSulimiti")).ToUpper = "S" Then
          Return -2
        ElseIf NTSCStr(dttOperat.Rows(0)("OpSulimiti")).ToUpper = "N" And BusinessUp Then
          Return -2
        ElseIf NTSCStr(dttOperat.Rows(0)("OpSulimiti")).ToUpper = "B" And Not BusinessUp Then
          Return -2
        End If
      End If

      strOpNomeOut = NTSCStr(dttOperat.Rows(0)("opNome"))

      ' Legge la data di scadenza
      dataScad = NTSCDate(dttOperat.Rows(0)("OpDatscad"))

      If Not bLoginFromAD Then
        ' Controlla se è scaduto
        If CDate(dataScad) = New Date(1900, 1, 1) Then
          dataScad = New Date(2099, 12, 31)
        End If

        If dataScad < Date.Now Then
          Return 1
        End If

        ' Vede se mancano 15 gg alla scadenza
        If Date.Now > CDate(dataScad).AddDays(-15) Then
          nRet = 2
        End If
      End If

      strDb = dttOperat.Rows(0)("OpAzienda").ToString
      nLingua = NTSCInt(dttOperat.Rows(0)("OpCodling").ToString)
      nCodGruppo = NTSCInt(dttOperat.Rows(0)("OpGruppo"))

      If NTSCInt(dttOperat.Rows(0)("OpGruppo")) = 0 Then
        strGruppo = "Amministratori"
      Else
        strGruppo = dttOperat.Rows(0)("OpRuolo").ToString & " "
      End If

      If Not bFiduciario Then
        strSql = "UPDATE operat SET OpDatulac = " & CDataOraSQL(Now()) & ", OpPwdtmp = NULL, OpLoginErrati = 0" & _
                " WHERE opNome = " & CStrSQL(strOp)
        Execute(strSql, CLE__APP.DBTIPO.DBPRC, Nothing)
      End If

      Return nRet

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
    End Try


  End Function

  ''' <summary>
  ''' Esegue la ricerca sull'anagrafica operator
  ''' </summary>
  ''' <param name="strOpNome">Esegue la ricerca sull'anagrafica operator</param>
  ''' <param name="dttTmp">Restituisce riferimento all'anagrafica operator</param>
  ''' <returns>True se tutto è andato a buon fine</returns>
  Public Function RitornaDatiNuovoOperatore(ByVal strOpNome As String, ByRef dttTmp As DataTable) As Boolean
    Dim strSql As String

    'carica i dati relativi al nuovo operatore
    Try
      strSql = "SELECT * FROM OPERAT WHERE OpNome = " & CStrSQL(strOpNome)

      dttTmp = OpenRecordset(strSql, CLE__APP.DBTIPO.DBPRC)

      If dttTmp.Rows.Count = 0 Then
        dttTmp.Clear()
        dttTmp.Dispose()
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
    End Try

  End Function

  ''' <summary>
  ''' Estrae i controlli feature relativi a una gestione
  ''' </summary>
  ''' <param name="strChild">Codice della gestione</param>
  ''' <param name="strForm">Nome della form relativa a una certa gestione</param>
  ''' <param name="bNoRecordUiconf">Se True indica che non esistono configurazioni</param>
  ''' <returns>DataTable contenente i controlli feature da impostare per una certa form</returns>
  Public Function GetGctlControlExtended(ByVal strChild As String, ByVal strForm As String, ByRef bNoRecordUiconf As Boolean) As DataTable

    Dim strSql As String = ""
    Dim dtTmp As New DataTable

    Try
      bNoRecordUiconf = True
      strSql = "SELECT TOP 1 ui_form FROM uiconf WHERE not (ui_nomprop like 'F2%') and ui_child = '" & Replace(strChild, "'", "''") & "' AND ui_form = '" & Replace(strForm, "'", "''") & "' "
      dtTmp = OpenRecordset(strSql, CLE__APP.DBTIPO.DBPRC)
      If dtTmp.Rows.Count = 0 Then Return dtTmp
      bNoRecordUiconf = False

      strSql = "SELECT * FROM uiconf WHERE ui_nomprop = 'EXT' and ui_child = '" & Replace(strChild, "'", "''") & "' AND ui_form = '" & Replace(strForm, "'", "''") & "' ORDER BY ui_progr"
      dtTmp = OpenRecordset(strSql, CLE__APP.DBTIPO.DBPRC, "UICONFEXT", Nothing, Nothing).Tables(0)

      Return dtTmp

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
    End Try

  End Function


  ''' <summary>
  ''' Estrae i controlli feature relativi a una gestione
  ''' </summary>
  ''' <param name="strDitta">Codice della ditta</param>
  ''' <param name="strChild">Codice della gestione</param>
  ''' <param name="strForm">Nome della form relativa a una certa gestione</param>
  ''' <param name="strTipoDoc">Tipologia del documento</param>
  ''' <param name="nLingua">Lingua dell'operatore</param>
  ''' <returns>DataTable contentente i controlli feature da impostare per una certa form</returns>
  Public Function GetGctlConfig(ByVal strDitta As String, ByVal strChild As String, ByVal strForm As String, ByVal strTipoDoc As String, ByVal nLingua As Integer) As DataTable

    'Ricordarsi di ordinarli PRIMA per ctrltype poi per ctrlname
    ' così da supportare qualunque gerarchia tra menù, tree, toolbar, ecc ... 

    Dim strSql As String = ""

    Try

      strSql = "SELECT ui_ctrltype, ui_ctrlname, lower(ui_gridcol) as ui_gridcol, ui_comboitem, ui_nomprop, " & _
         " ui_valprop, ui_usascript, ui_script, ui_parent, ui_tipodoc, ui_opnome, ui_ruolo, ui_progr" & _
         " FROM uiconf WHERE ui_nomprop <> 'EXT' and ui_child = '" & Replace(strChild, "'", "''") & "' AND ui_form = '" & Replace(strForm, "'", "''") & "'" & _
         " AND ui_codling = " & nLingua & " And (ui_ditta = '" & Replace(strDitta, "'", "''") & "' OR ui_ditta = ' ')" & _
         " AND  (ui_db = '" & Replace(oApp.Db.Nome, "'", "''") & "' OR ui_db = ' ')" & _
         " AND (ui_opnome = '" & Replace(oApp.User.Nome, "'", "''") & "' OR ui_opnome = ' ')" & _
         " AND (ui_ruolo = '" & Replace(oApp.User.Gruppo, "'", "''") & "' OR ui_ruolo = ' ')" & _
         " AND (ui_tipodoc = '" & Replace(IIf(strTipoDoc = "", " ", strTipoDoc).ToString, "'", "''") & "' OR ui_tipodoc = ' ') ORDER BY ui_ctrltype ASC," & _
         " ui_ctrlname ASC, lower(ui_gridcol) ASC, ui_comboitem ASC, ui_nomprop DESC," & _
         " ui_tipodoc DESC , ui_opnome DESC , ui_ruolo DESC , ui_ditta DESC , ui_db DESC"

      Return OpenRecordset(strSql, CLE__APP.DBTIPO.DBPRC, "UICONF", Nothing, Nothing).Tables(0)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
    End Try

  End Function


  ''' <summary>
  ''' Salva i controlli feature relativi a una gestione
  ''' </summary>
  ''' <param name="dttUiconf">DataTable contenente le informazioni dei controlli feature da memorizzare</param>
  ''' <returns>True se tutto è andato a buon fine</returns>
  Public Function GctlSaveFastvis(ByRef dttUiconf As DataTable) As Boolean

    Dim strSql As String = ""
    Dim nRet As Integer = 0

    Try

      For Each dr As DataRow In dttUiconf.Rows()

        ' elimino il record se è già presente
        strSql = "DELETE FROM uiconf " & _
                        "WHERE ui_db = " & CStrSQL(dr("ui_db")) & " AND ui_ditta = " & CStrSQL(dr("ui_ditta")) & _
                        " AND ui_tipodoc = " & CStrSQL(dr("ui_tipodoc")) & " AND ui_child = " & CStrSQL(dr("ui_child")) & _
                        " AND ui_form = " & CStrSQL(dr("ui_form")) & " AND ui_opnome = " & CStrSQL(dr("ui_opnome")) & _
                        " AND ui_ruolo = " & CStrSQL(dr("ui_ruolo")) & " AND ui_codling = " & dr("ui_codling").ToString & _
                        " AND ui_ctrltype = " & CStrSQL(dr("ui_ctrltype")) & " AND ui_ctrlname = " & CStrSQL(dr("ui_ctrlname")) & _
                        " AND ui_gridcol = " & CStrSQL(dr("ui_gridcol")) & " AND ui_comboitem = " & CStrSQL(dr("ui_comboitem")) & _
                        " AND ui_nomprop = " & CStrSQL(dr("ui_nomprop"))

        nRet = Execute(strSql, CLE__APP.DBTIPO.DBPRC, Nothing)

        strSql = "INSERT INTO uiconf (ui_db, ui_ditta, ui_tipodoc, ui_child, ui_form, " & _
                 " ui_opnome, ui_ruolo, ui_codling,ui_ctrltype, ui_ctrlname, ui_gridcol, " & _
                 " ui_comboitem, ui_nomprop, ui_valprop, ui_usascript, ui_script, ui_parent) " & _
          " VALUES (" & CStrSQL(dr("ui_db")) & ", " & CStrSQL(dr("ui_ditta")) & ", " & CStrSQL(dr("ui_tipodoc")) & ", " & CStrSQL(dr("ui_child")) & ", " & CStrSQL(dr("ui_form")) & _
          ", " & CStrSQL(dr("ui_opnome")) & ", " & CStrSQL(dr("ui_ruolo")) & ", " & NTSCStr(dr("ui_codling")) & ", " & CStrSQL(dr("ui_ctrltype")) & ", " & CStrSQL(dr("ui_ctrlname")) & ", " & CStrSQL(dr("ui_gridcol")) & _
          ", " & CStrSQL(dr("ui_comboitem")) & ", " & CStrSQL(dr("ui_nomprop")) & ", " & CStrSQL(dr("ui_valprop")) & ", " & CStrSQL(dr("ui_usascript")) & ", " & CStrSQL(dr("ui_script")) & ", " & CStrSQL(dr("ui_parent")) & ")"
        nRet = Execute(strSql, CLE__APP.DBTIPO.DBPRC, Nothing)

      Next
      Return True

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError, "", False))
    End Try

  End Function

End Class
