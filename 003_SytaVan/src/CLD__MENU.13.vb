Imports System.Data.Common

Partial Public Class CLD__MENU
    Inherits CLD__BASE

    ' Valori di OPZIONI/AutoCompleteArticoSuCod (0 = solo descrizione). -1 e' il vecchio True.
    Public Enum enumTipoRicercaArticolo
        InizioCodice = -1
        InDescrizione1 = 1
        InCodiceInDescrizione1 = 2
        InDescrizione12 = 3
        InDescrizione1ConcInDescrizione23 = 4
        InTotti = 5
    End Enum

    ' Valori di OPZIONI/AutocompleteAnagraSuCod; l'ordine numerico e' usato nei confronti con >.
    Public Enum enumTipoRicercaAnagra
        InDescrizione1 = 0
        InDescrizione1CodAltSiglRic = 1
        InDescrizione1CodAltSiglRicInd = 2
        InDescrizione1ConcNelCodAlt = 3
    End Enum

    ''' <summary>
    ''' dttOut gets one row per column of strTabella, in column order, with the column name in
    ''' "name". bArcproc picks the procedures database. False when the table does not exist.
    ''' </summary>
    Public Overridable Function TableExists(ByVal strTabella As String, ByVal bArcproc As Boolean, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""
        Dim strTipo As String = ""

        Try
            If bArcproc Then
                strTipo = oApp.DbAp.Tipo
            Else
                strTipo = oApp.Db.Tipo
            End If

            If strTipo = "SQLServer" Then
                strSQL = "SELECT syscolumns.name AS name FROM syscolumns WHERE id = OBJECT_ID(@p0) ORDER BY syscolumns.colid"
            Else
                strSQL = "SELECT name FROM pragma_table_info(@p0) ORDER BY cid"
            End If
            dttOut = OpenRecordsetPar(strSQL, CType(IIf(bArcproc, CLE__APP.DBTIPO.DBPRC, CLE__APP.DBTIPO.DBAZI), CLE__APP.DBTIPO), strTabella)

            Return dttOut.Rows.Count > 0
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' True when the menu entry of the program (and class, when given) is marked mnmantieni = 'S'.
    ''' </summary>
    Public Overridable Function GetMantieniFromMenupop(ByVal strServer As String, ByVal strClasse As String) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT mnmantieni FROM menupop WHERE mnprogr = @p0 AND mnmantieni = 'S'"
            If strClasse = "" Then Return OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBPRC, strServer).Rows.Count > 0

            strSQL &= " AND mnparam = @p1"
            Return OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBPRC, strServer, strClasse).Rows.Count > 0
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function GetTabling(ByRef dttTabling As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * FROM tabling ORDER BY tb_codling"
            dttTabling = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Enabled operators that work on a handheld (OpPalmare = 'S').
    ''' </summary>
    Public Overridable Function GetUserPalmari(ByRef dttUser As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * FROM operat WHERE OpPalmare = 'S' AND OpAbil = 'S' ORDER BY OpNome"
            dttUser = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Access row (accdito) of the current operator for company strDitta; empty when none.
    ''' </summary>
    Public Overridable Function GetAccditoOperat(ByVal strDitta As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * FROM accdito WHERE codditt = @p0 AND opdi_opnome = @p1"
            dttOut = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBAZI, strDitta, oApp.User.Nome)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    '---------------------------------------------------------------------------------------
    ' Ritorno  : TRUE se l'operatore può accedere al lead
    ' Commento : Verifica l'accesso al lead tramite acclead, acccrm e accdito (come
    '			 SubQueryFiltroLead_Private); in bAccmod restituisce se può modificarlo
    '---------------------------------------------------------------------------------------
    Public Overridable Function CercaAccessiCrmDaLead(ByVal strCodditt As String, ByVal strOpnome As String, ByVal lCodlead As Integer, _
    Optional ByRef bAccmod As Boolean = False) As Boolean

        Dim strSql As String = ""
        Dim RD As New DataTable

        Try
            CercaAccessiCrmDaLead = False
            bAccmod = False

            ' Only rows visible on all three levels are read; descending order puts the row
            ' with edit rights on all three levels first, when there is one.
            strSql = "SELECT acclead.opcr_crmmod AS ModLead, acccrm.opcr_crmmod AS ModCrm, accdito.opdi_crmmod AS ModDitt " & _
                     "FROM (acclead INNER JOIN acccrm ON acclead.codditt = acccrm.codditt AND " & _
                     "acclead.opcr_opnome = acccrm.opcr_alopnome) " & _
                     "INNER JOIN accdito ON acccrm.codditt = accdito.codditt AND acccrm.opcr_opnome = accdito.opdi_opnome " & _
                     "WHERE acclead.codditt = @p0 AND acclead.opcr_codlead = @p1 AND acccrm.opcr_opnome = @p2" & _
                     " AND accdito.opdi_abilit = 'S'" & _
                     " AND acclead.opcr_crmvis = 'S' AND acccrm.opcr_crmvis = 'S' AND accdito.opdi_crmvis = 'S'" & _
                     " ORDER BY ModLead DESC, ModCrm DESC, ModDitt DESC"

            RD = OpenRecordsetPar(strSql, CLE__APP.DBTIPO.DBAZI, strCodditt, lCodlead, strOpnome)

            If RD.Rows.Count = 0 Then Exit Function

            CercaAccessiCrmDaLead = True
            If RD.Rows(0).Item("ModLead").ToString = "S" And RD.Rows(0).Item("ModCrm").ToString = "S" And RD.Rows(0).Item("ModDitt").ToString = "S" Then
                bAccmod = True
            End If

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSql, oApp.InfoError))
        Finally
            RD.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Turns a short customer ("C") or supplier ("F") code into the full account code: the
    ''' control account (an_codmast) of the highest account of that type, followed by nConto
    ''' padded to the digits that account uses. nConto comes back unchanged when there is no
    ''' account of that type or the code does not fit.
    ''' </summary>
    Public Overridable Function AggiungiMastroCF(ByVal strDitta As String, ByVal strTipo As String, ByVal nConto As Integer) As Integer
        Dim strSQL As String = ""
        Dim dttTmp As New DataTable
        Dim strMastro As String = ""
        Dim nCifre As Integer = 0

        Try
            strSQL = "SELECT TOP 1 an_conto, an_codmast FROM anagra " & _
                     "WHERE codditt = @p0 AND an_tipo = @p1 AND an_codmast <> 0 ORDER BY an_conto DESC"
            dttTmp = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBAZI, strDitta, strTipo)
            If dttTmp.Rows.Count = 0 Then Return nConto

            strMastro = NTSCInt(dttTmp.Rows(0).Item("an_codmast")).ToString
            nCifre = NTSCInt(dttTmp.Rows(0).Item("an_conto")).ToString.Length - strMastro.Length
            If nCifre <= 0 OrElse nConto.ToString.Length > nCifre Then Return nConto

            Return NTSCInt(strMastro & nConto.ToString.PadLeft(nCifre, "0"c))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        Finally
            dttTmp.Clear()
        End Try
    End Function

    ''' <summary>
    ''' The operator's custom menu, one row per entry in saved order, with columns progr,
    ''' livello, liv1, liv2, liv3.
    ''' </summary>
    Public Overridable Function GetMnuOperatCustom(ByVal strOperat As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT MncProgr AS progr, MncLivello AS livello, MncLiv1 AS liv1, MncLiv2 AS liv2, MncLiv3 AS liv3 " & _
                     "FROM menuopc WHERE MncOperat = @p0 ORDER BY MncRiga"
            dttOut = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBPRC, strOperat)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Replaces the operator's custom menu with the rows of dttIn, in one transaction.
    ''' </summary>
    Public Overridable Function SetMnuOperatCustom(ByVal strOperat As String, ByRef dttIn As DataTable) As Boolean
        Dim strSQL As String = ""
        Dim cn As DbConnection = Nothing

        Try
            cn = ApriDB(CLE__APP.DBTIPO.DBPRC)
            ApriTrans(cn)

            strSQL = "DELETE FROM menuopc WHERE MncOperat = @p0"
            ExecuteParConn(strSQL, CLE__APP.DBTIPO.DBPRC, cn, strOperat)

            strSQL = "INSERT INTO menuopc (MncOperat, MncRiga, MncProgr, MncLivello, MncLiv1, MncLiv2, MncLiv3) " & _
                     "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)"
            For i As Integer = 0 To dttIn.Rows.Count - 1
                ExecuteParConn(strSQL, CLE__APP.DBTIPO.DBPRC, cn, strOperat, i + 1, _
                               NTSCStr(dttIn.Rows(i).Item("progr")), NTSCStr(dttIn.Rows(i).Item("livello")), _
                               NTSCStr(dttIn.Rows(i).Item("liv1")), NTSCStr(dttIn.Rows(i).Item("liv2")), NTSCStr(dttIn.Rows(i).Item("liv3")))
            Next

            ChiudiTrans()
            cn.Close()

            Return True
        Catch ex As Exception
            If IsInTrans Then AnnullaTrans()
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Menu levels of a program; strProgr is "program" or "program.class".
    ''' </summary>
    Public Overridable Function GetMnuFromProgr(ByVal strProgr As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            Dim strClasse As String = ""

            If strProgr.IndexOf(".") > -1 Then
                strClasse = strProgr.Substring(strProgr.IndexOf(".") + 1)
                strProgr = strProgr.Substring(0, strProgr.IndexOf("."))
            End If
            If strClasse = "" Then
                strSQL = "SELECT mnlivello, mnliv1, mnliv2, mnliv3 FROM menupop WHERE mnprogr = @p0 ORDER BY mnliv1, mnliv2, mnliv3"
                dttOut = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBPRC, strProgr)
            Else
                strSQL = "SELECT mnlivello, mnliv1, mnliv2, mnliv3 FROM menupop WHERE mnprogr = @p0 AND mnparam = @p1 ORDER BY mnliv1, mnliv2, mnliv3"
                dttOut = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBPRC, strProgr, strClasse)
            End If

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Looks up a cadastral code: the municipality (table COMUNI: co_codcomu, co_denom,
    ''' co_prov) or else the foreign state (table TABSTAT: tb_codstat).
    ''' </summary>
    Public Overridable Function GetComuneFromCo_codcom4(ByVal strCodcom4 As String, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT co_codcomu, co_denom, co_prov FROM comuni WHERE co_codcom4 = @p0"
            dttOut = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBAZI, strCodcom4)
            dttOut.TableName = "COMUNI"

            If dttOut.Rows.Count = 0 Then
                strSQL = "SELECT tb_codstat FROM tabstat WHERE tb_codpercf = @p0"
                dttOut = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBAZI, strCodcom4)
                dttOut.TableName = "TABSTAT"
            End If

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Registers company database strA (description strD) on server strS, logging in as strU
    ''' with password strP.
    ''' </summary>
    Public Overridable Function AddNewDitt(ByVal strS As String, ByVal strU As String, ByVal strP As String, ByVal strA As String, ByVal strD As String) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "INSERT INTO aziende (azcodaz, azdescr, az_adoconnect, AzSubdatatype) VALUES (@p0, @p1, @p2, @p3)"
            ExecutePar(strSQL, CLE__APP.DBTIPO.DBPRC, strA, strD, "Server=" & strS & ";Database=" & strA & ";UID=" & strU & ";PWD=" & strP & ";", "")

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Release ("maior.minor", as in Db.Release) and rel_pers of the company (strAz, strAzmod)
    ''' and procedures (strPrc, strPrcmod) databases. False, with strErr, when one has no
    ''' release row.
    ''' </summary>
    Public Overridable Function GetVerArchivi(ByRef strAz As String, ByRef strPrc As String, ByRef strAzmod As String, ByRef strPrcmod As String, ByRef strErr As String) As Boolean
        Dim strSQL As String = ""
        Dim dttAz As DataTable
        Dim dttPrc As DataTable

        Try
            strErr = ""
            strSQL = "SELECT rel_maior, rel_minor, rel_pers FROM release WHERE rel_sw = 'Business'"
            dttAz = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
            dttPrc = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            If dttAz.Rows.Count = 0 Or dttPrc.Rows.Count = 0 Then
                strErr = oApp.Tr(Me, 134091200000000001, "Versione degli archivi non trovata nella tabella release")
                Return False
            End If

            strAz = NTSCInt(dttAz.Rows(0).Item("rel_maior")).ToString("00") & "." & NTSCInt(dttAz.Rows(0).Item("rel_minor")).ToString("00")
            strAzmod = NTSCStr(dttAz.Rows(0).Item("rel_pers"))
            strPrc = NTSCInt(dttPrc.Rows(0).Item("rel_maior")).ToString("00") & "." & NTSCInt(dttPrc.Rows(0).Item("rel_minor")).ToString("00")
            strPrcmod = NTSCStr(dttPrc.Rows(0).Item("rel_pers"))

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' "V" for an article with variants (ar_gesvar = 'S'), "T" for one with a size grid
    ''' (ar_codtagl), "N" otherwise or when the article does not exist.
    ''' </summary>
    Public Overridable Function GetTipoArticolo(ByVal strDitta As String, ByVal strCodart As String) As String
        Dim strSQL As String = ""
        Dim dttTmp As New DataTable

        Try
            strSQL = "SELECT ar_gesvar, ar_codtagl FROM artico WHERE codditt = @p0 AND ar_codart = @p1"
            dttTmp = OpenRecordsetPar(strSQL, CLE__APP.DBTIPO.DBAZI, strDitta, strCodart)

            If dttTmp.Rows.Count = 0 Then Return "N"
            If NTSCStr(dttTmp.Rows(0).Item("ar_gesvar")) = "S" Then Return "V"
            If NTSCInt(dttTmp.Rows(0).Item("ar_codtagl")) <> 0 Then Return "T"
            Return "N"
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        Finally
            dttTmp.Clear()
        End Try
    End Function

    Public Overridable Function GetProvince(ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * FROM tabprov ORDER BY tb_codprov"
            dttOut = OpenRecordset(strSQL)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Ids (sun_id) of the newest lTopNews news (all when 0) posted by the user or by users the
    ''' user has an active relation with. Rows of dttFiltri, when given, restrict the news to
    ''' the types (sun_tipo) in their "tipo" column.
    ''' </summary>
    Public Overridable Function SocialGetNotizie(ByVal lTopNews As Integer, ByVal dttFiltri As DataTable, ByRef dttIdNews As DataTable) As Boolean
        Dim strQuery As String = ""
        Dim strTipi As String = ""
        Dim alParametri As New List(Of Object)

        Try
            alParametri.Add(oApp.User.Nome)
            strQuery = "SELECT " & IIf(lTopNews > 0, "TOP " & lTopNews.ToString & " ", "").ToString & "sun_id FROM sunotiz " & _
                       " WHERE (sun_opnome = @p0" & _
                       " OR sun_opnome IN (SELECT sur_opnome2 FROM surelaz WHERE sur_opnome = @p0 AND sur_attiva = 'S'))"

            If Not dttFiltri Is Nothing Then
                For Each dtrFiltro As DataRow In dttFiltri.Rows
                    strTipi &= Par(alParametri, NTSCStr(dtrFiltro("tipo"))) & ", "
                Next
                If strTipi.Length > 0 Then
                    strQuery &= " AND sun_tipo IN (" & strTipi.Remove(strTipi.Length - 2) & ")"
                End If
            End If

            strQuery &= " ORDER BY sun_dtins DESC, sun_id DESC"
            dttIdNews = OpenRecordsetPar(strQuery, CLE__APP.DBTIPO.DBAZI, alParametri.ToArray)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function SocialRicercaArticoli(ByVal strDitta As String, ByVal strRicerca As String, ByRef dttRisultati As DataTable) As Boolean
        Dim strQuery As String = ""

        Try
            strQuery = "SELECT ar_codart, ar_descr FROM artico WHERE codditt = @p0" & _
                       " AND (ar_codart LIKE @p1 OR ar_descr LIKE @p1) ORDER BY ar_codart"
            dttRisultati = OpenRecordsetPar(strQuery, CLE__APP.DBTIPO.DBAZI, strDitta, "%" & strRicerca & "%")

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError))
        End Try
    End Function

    Public Overridable Function SocialRicercaConti(ByVal strDitta As String, ByVal strRicerca As String, ByRef dttRisultati As DataTable) As Boolean
        Dim strQuery As String = ""

        Try
            strQuery = "SELECT an_conto, an_tipo, an_descr1, an_descr2, an_citta FROM anagra WHERE codditt = @p0" & _
                       " AND (an_descr1 LIKE @p1 OR an_descr2 LIKE @p1) ORDER BY an_descr1"
            dttRisultati = OpenRecordsetPar(strQuery, CLE__APP.DBTIPO.DBAZI, strDitta, "%" & strRicerca & "%")

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Leads matching the text that the user may see (SubQueryFiltroLeadVis).
    ''' </summary>
    Public Overridable Function SocialRicercaLead(ByVal strDitta As String, ByVal strRicerca As String, ByRef dttRisultati As DataTable) As Boolean
        Dim strQuery As String = ""

        Try
            strQuery = "SELECT le_codlead, le_coddest, le_descr1, le_descr2, le_citta FROM leads WHERE codditt = @p0" & _
                       " AND le_servdeleted = 'N' AND (le_descr1 LIKE @p1 OR le_descr2 LIKE @p1)" & _
                       " AND le_codlead IN " & SubQueryFiltroLeadVis(strDitta) & _
                       " ORDER BY le_descr1"
            dttRisultati = OpenRecordsetPar(strQuery, CLE__APP.DBTIPO.DBAZI, strDitta, "%" & strRicerca & "%")

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Documents (testmag) matching the single row of dttRicerca built by
    ''' CLE__MENU.SocialQueryRicercaDaTesto: tipork (list of quoted types), cliente (text in the
    ''' account description), datadoc (document date). Empty columns do not filter.
    ''' </summary>
    Public Overridable Function SocialRicercaDocumenti(ByVal strDitta As String, ByVal dttRicerca As DataTable, ByRef dttRisultati As DataTable) As Boolean
        Dim strQuery As String = ""
        Dim dtrRicerca As DataRow
        Dim alParametri As New ArrayList

        Try
            strQuery = "SELECT tm_tipork, tm_anno, tm_serie, tm_numdoc, tm_datdoc, tm_conto, an_descr1 " & _
                       " FROM testmag LEFT JOIN anagra ON testmag.codditt = anagra.codditt AND testmag.tm_conto = anagra.an_conto " & _
                       " WHERE testmag.codditt = @p0"
            alParametri.Add(strDitta)

            dtrRicerca = dttRicerca.Rows(0)
            If NTSCStr(dtrRicerca("tipork")) <> "" Then
                ' The list goes verbatim into IN, so it must be a list of SQL literals.
                If Not IsElencoLiteraliSQL(NTSCStr(dtrRicerca("tipork"))) Then
                    Throw New System.ArgumentException("Elenco tipork non valido", "dttRicerca")
                End If
                strQuery &= " AND tm_tipork IN (" & NTSCStr(dtrRicerca("tipork")) & ")"
            End If
            If NTSCStr(dtrRicerca("cliente")) <> "" Then
                strQuery &= " AND an_descr1 LIKE @p1"
                alParametri.Add("%" & NTSCStr(dtrRicerca("cliente")) & "%")
            End If
            If Not dtrRicerca("datadoc") Is DBNull.Value Then
                strQuery &= " AND tm_datdoc = " & CDataSQL(NTSCDate(dtrRicerca("datadoc")))
            End If
            strQuery &= " ORDER BY tm_datdoc DESC, tm_tipork, tm_anno, tm_serie, tm_numdoc"
            dttRisultati = OpenRecordsetPar(strQuery, CLE__APP.DBTIPO.DBAZI, alParametri.ToArray)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError))
        End Try
    End Function

End Class
