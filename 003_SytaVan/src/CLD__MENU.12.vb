Imports System.Data
Imports System.Data.OleDb

Partial Public Class CLD__MENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Builds one row per warehouse that stocks the item for the given company and phase. It
    ''' returns stock on hand, the overdue signed balance, and stock plus the signed balance due in
    ''' each window of 3, 7, 14, 21, 28 and 365 days. Each window starts now, so the windows overlap
    ''' rather than add up.
    ''' </summary>
    Public Overridable Function GetDisponFutura(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByRef dttOut As DataTable) As Boolean
        'UTILIZZATO NEL SITO PER AVERE LA DISPONIBILITA' FUTURA
        Dim strSQLSelect As String = ""
        ' The template holds § as a placeholder for the day count, used both in the dateadd bound
        ' and in the column alias. Each open line adds its unsettled residue (0 when mo_flevas is
        ' 'S') times ko_ordin, or times -ko_impeg when there is no ordered quantity. Orders raise
        ' availability and commitments lower it.
        Dim strSQLTemplate As String = ""
        Try

            'PER CONSIDERARE CON IL SEGNO GLI IMPEGNI
            strSQLTemplate = "(SELECT round(isnull(sum (CASE WHEN mo_flevas = 'S' THEN 0 ELSE mo_quant - mo_quaeva END * case when ko_ordin <> 0 then ko_ordin else ko_impeg * -1 end), 0), 3) " &
                             "FROM keyord inner join movord on keyord.codditt = movord.codditt AND " &
                             "keyord.ko_tipork = movord.mo_tipork AND keyord.ko_anno = movord.mo_anno AND keyord.ko_serie = movord.mo_serie AND " &
                             "keyord.ko_numord = movord.mo_numord AND keyord.ko_riga = movord.mo_riga WHERE keyord.codditt = artpro.codditt AND " &
                              "keyord.ko_codart = artpro.ap_codart AND keyord.ko_fase = artpro.ap_fase AND keyord.ko_magaz = artpro.ap_magaz " &
                              "and ko_datcons >= getdate() AND ko_datcons < dateadd(day, §, getdate()) AND (keyord.ko_ordin <> 0 OR keyord.ko_impeg <> 0)) as [Dispon § gg]"

            ' For the Scaduto column, the date test is flipped to past deliveries and the alias is
            ' renamed before § is replaced. If § were replaced first, the alias would become
            ' [Dispon 0 gg] and the rename would no longer match. With § = 0 both conditions mean
            ' "before now".
            strSQLSelect = "SELECT ap_magaz as [Magaz.], tb_desmaga as [Descr. magaz.], round(ap_esist, 3) as Esistenza, " & _
                           strSQLTemplate.Replace("ko_datcons >= getdate()", "ko_datcons < getdate()").Replace(" as [Dispon § gg]", " as Scaduto").Replace("§", "0") & _
                           ",  round(ap_esist, 3) + " & strSQLTemplate.Replace("§", "3") & _
                           ",  round(ap_esist, 3) + " & strSQLTemplate.Replace("§", "7") & _
                           ",  round(ap_esist, 3) + " & strSQLTemplate.Replace("§", "14") & _
                           ",  round(ap_esist, 3) + " & strSQLTemplate.Replace("§", "21") & _
                           ",  round(ap_esist, 3) + " & strSQLTemplate.Replace("§", "28") & _
                           ",  round(ap_esist, 3) + " & strSQLTemplate.Replace("§", "365") & _
                           "  FROM artpro INNER JOIN tabmaga ON artpro.codditt = tabmaga.codditt AND artpro.ap_magaz = tabmaga.tb_codmaga " &
                           "WHERE artpro.codditt = " & CLN__STD.CStrSQL(strDitta) & " AND ap_codart = " & CLN__STD.CStrSQL(strCodart) & " AND ap_fase = " & nFase

            ' The caller's table is replaced by the query result. With an unknown item or phase it
            ' has no rows and the function still returns True.
            dttOut = OpenRecordset(strSQLSelect, CLE__APP.DBTIPO.DBAZI)

            Return True

        Catch Excp As Exception
            ' Failures are rethrown as NTSException, carrying the generated SQL so the failing
            ' statement can be inspected.
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQLSelect, oApp.InfoError))
        End Try

    End Function


    ''' <summary>
    ''' Stores a GPS coordinate string on the conness row for the given PC name, in the DBPRC
    ''' database.
    ''' </summary>
    Public Overridable Function IS_UpdateGpsPosition(ByVal strPcName As String, ByVal strPosition As String) As Boolean

        Dim strSQL As String = ""

        Try
            strSQL = "UPDATE conness SET cn_gpscoord = " & CLN__STD.CStrSQL(strPosition) & " WHERE cn_pc = " & CLN__STD.CStrSQL(strPcName)
            Execute(strSQL, CLE__APP.DBTIPO.DBPRC)

            ' Any exception is swallowed. The function then reaches its end without a Return, so
            ' the caller receives False, the Boolean default.
            Return True
        Catch Excp As Exception
            'nn gestisco l'errore: se non trova il pc segnala errore
        End Try

    End Function

    ''' <summary>
    ''' Reports whether any interface customisation is saved under OPZIONI. In LIKE, '_' matches any
    ''' single character, so 'CHILD_%' needs at least one character after CHILD. TOP 1 stops at the
    ''' first match.
    ''' </summary>
    Public Overridable Function VerificaOpzioniPersInterfaccia() As Boolean

        Dim strSQL As String = ""

        Try

            strSQL = "SELECT TOP 1 * FROM REGPROP " & _
                     " WHERE rp_liv1 = 'OPZIONI' " & _
                     "   AND (rp_nomprop LIKE 'CHILD_%' " & _
                     "     OR rp_nomprop LIKE 'ZOOM%')"

            Return OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC).Rows.Count > 0

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Finds the longest item code actually stored in artico. If the query yields nothing positive,
    ''' for example on an empty table, it falls back to CLN__STD.CodartMaxLen.
    ''' </summary>
    Public Overridable Function DimensioneMassimaArticoloUsata() As Integer

        Dim strSQL As String = ""
        Dim dt As DataTable

        Try

            strSQL = "SELECT MAX(LEN(ar_codart)) AS lunghezza FROM artico"
            dt = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

            If dt.Rows.Count > 0 AndAlso CLN__STD.NTSCInt(dt.Rows(0)("lunghezza")) > 0 Then
                Return CLN__STD.NTSCInt(dt.Rows(0)("lunghezza"))
            End If

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

        Return CLN__STD.CodartMaxLen

    End Function

    ''' <summary>
    ''' Only a global property row counts: the N flags exclude company, document-type and user
    ''' specific rows. The level and name comparisons ignore case, and the value must be exactly
    ''' '-1'.
    ''' </summary>
    Public Overridable Function PasswordCriptata() As Boolean
        'UTILIZZATO NEL SITO PER CORRETTEZZA
        Dim strSQL As String = ""

        'CRIPTAGGIO ABILITATO SE ESISTE PROPRIETA' LIV1='BN__GESP' E LIV2='FRM__GESP' CON NOME 'CRI'
        Try
            strSQL = "SELECT rp_idaz FROM REGPROP WHERE rp_idaz = 'N' AND rp_idtdoc = 'N' AND rp_idut = 'N' AND UPPER(rp_liv1) = 'BN__GESP' AND UPPER(rp_liv2) = 'FRM__GESP' AND rp_liv3 = '.' AND LOWER(rp_nomprop) = 'cri' AND rp_valprop = '-1'"
            Dim dt As DataTable = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            If dt.Rows.Count > 0 Then
                Return True
            End If

            Return False
        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Transforms the password in place. Each character code is XORed with the total length, then
    ''' increased by its zero-based position. For example, "ab" has length 2: 97 Xor 2 = 99 gives
    ''' 'c', and 98 Xor 2 = 96, plus 1 = 97, gives 'a'. The result is "ca". An empty string stays
    ''' empty.
    ''' </summary>
    Function Codifica(ByRef strPwd As String) As Boolean

        Dim nTmp As Integer
        Dim nCodChar As Integer

        Dim strTmp As String = ""


        Try

            For nTmp = 0 To strPwd.Length - 1
                nCodChar = Asc(strPwd.Chars(nTmp)) Xor strPwd.Length
                nCodChar += nTmp Mod strPwd.Length
                strTmp = strTmp & Chr(nCodChar)
            Next


            strPwd = strTmp

            Return True
        Catch Excp As Exception

            Throw New NTSException(CLN__STD.GestError(Excp, Me, "", oApp.InfoError))
        End Try

    End Function

    Public Overridable Function IS_ExecQuery(ByVal strDitta As String, ByVal strQuery As String, ByRef nRecAffected As Integer, ByRef dttTmp As DataTable) As Boolean
        '******************************************
        'UTILIZZATO DA BUSINESS UP
        '******************************************
        Dim blnQryOK As Boolean

        Try
            ' When the SBS_NTSQUERY setting is 0, nothing is run and an empty table named TEST is
            ' handed back with True.
            blnQryOK = Not CBool(GetSettingBus("OPZIONI", ".", ".", "SBS_NTSQUERY", "0", " ", "0"))
            If blnQryOK Then
                dttTmp = New DataTable
                dttTmp.TableName = "TEST"
                Return True
            Else
                ' The text is treated as a read query only if it begins exactly with uppercase
                ' "SELECT", with no leading spaces. Anything else goes to Execute.
                blnQryOK = strQuery.StartsWith("SELECT")
                If blnQryOK Then
                    dttTmp = New DataTable
                    dttTmp = OpenRecordset(strQuery, CLE__APP.DBTIPO.DBAZI)
                    ' Here -1 marks a read query, since no rows were modified. In the other
                    ' branch, nRecAffected receives the count returned by Execute.
                    nRecAffected = -1
                Else
                    nRecAffected = Execute(strQuery, CLE__APP.DBTIPO.DBAZI)
                End If
            End If

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Counts operators whose opsulimiti is A or B and returns True only when that count exceeds
    ''' the user count in oApp.ActKey. An empty result counts as not exceeding.
    ''' </summary>
    Public Overridable Function BusinessUpLeggiUtenti() As Boolean
        '******************************************
        'UTILIZZATO DA BUSINESS UP
        '******************************************
        Dim dt As DataTable
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT COUNT(*) as xx_tot FROM operat " & _
                     "WHERE opsulimiti IN ('A','B')"    'A - rosso, B - verde 
            dt = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
            If dt.Rows.Count <= 0 OrElse CLN__STD.NTSCInt(dt.Rows(0)("xx_tot")) <= oApp.ActKey.Utenti Then
                Return False
            Else
                Return True
            End If

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Reads the state of the named operator and toggles it: A becomes N and B becomes S. Any other
    ''' value yields an empty string.
    ''' </summary>
    Public Overridable Function BusinessUpAggiornaStatoUtente(ByVal strOpNome As String) As Boolean
        '******************************************
        'UTILIZZATO DA BUSINESS UP per comunicare se il consulente è libero o occupato
        '******************************************
        Dim dt As DataTable
        Dim strSQL As String = ""
        Dim strNewState As String = ""
        Dim strState As String

        Try
            strSQL = "SELECT OpSulimiti as xx_sulimiti FROM operat WHERE OpNome = " & CLN__STD.CStrSQL(strOpNome)
            dt = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            If dt.Rows.Count > 0 Then
                strState = CLN__STD.NTSCStr(dt.Rows(0)("xx_sulimiti"))
                If strState = "A" Then  'As segnala sempre l'utente come abilitato se non c'e' un utente attivo 
                    strNewState = "N"
                ElseIf strState = "B" Then
                    strNewState = "S"
                End If
                ' The new state is written to the row of the operator currently logged in
                ' (oApp.User.Nome), not to the row that was read. Nothing is written when the
                ' named operator does not exist.
                strSQL = "UPDATE operat SET OpSulimiti = " & CLN__STD.CStrSQL(strNewState) & " WHERE OpNome = " & CLN__STD.CStrSQL(oApp.User.Nome)
                Execute(strSQL, CLE__APP.DBTIPO.DBPRC)
            End If

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Stores the temporary password exactly as received, without passing it through Codifica.
    ''' </summary>
    Public Overridable Function ScriviPasswordTemporanea(ByVal strOperat As String, ByVal strPwdTmp As String) As Boolean

        Dim strSQL As String = ""

        Try

            strSQL = "UPDATE operat SET OpPwdtmp = " & CLN__STD.CStrSQL(strPwdTmp) & " WHERE opnome = " & CLN__STD.CStrSQL(strOperat)
            Execute(strSQL, CLE__APP.DBTIPO.DBPRC)

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    Public Overridable Function VerificaNomeOperatore(ByVal strOperat As String) As String

        Dim strSQL As String = ""
        Dim dt As DataTable

        Try

            ' The input matches either the operator name or the mail address in opSuMail. The
            ' canonical opNome of the first matching row is returned.
            strSQL = "SELECT opNome FROM operat WHERE " & CLN__STD.CStrSQL(strOperat) & " IN (opNome, opSuMail)"
            dt = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)
            If dt.Rows.Count > 0 Then
                Return CLN__STD.NTSCStr(dt.Rows(0)("opNome"))
            End If

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

        ' An empty string signals that no operator matched.
        Return ""

    End Function

    ''' <summary>
    ''' Returns every operator whose OpFiduciario equals the given operator, with all columns. The
    ''' table is empty when there are none.
    ''' </summary>
    Public Overridable Function CaricaUtentiFiduciari(ByVal strOperatore As String) As DataTable

        Dim strSQL As String = ""

        Try

            strSQL = "SELECT * FROM operat WHERE OpFiduciario = " & CLN__STD.CStrSQL(strOperatore)
            Return OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

        Catch Excp As Exception
            Throw New NTSException(CLN__STD.GestError(Excp, Me, strSQL, oApp.InfoError))
        End Try

    End Function

End Class
