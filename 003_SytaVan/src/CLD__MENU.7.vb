' Builds the result set for an autocomplete lookup. From a strDitta code, a logical table name and
' the typed text, it finds the table's key and description columns in the dttDalconf
' configuration, builds a SQL filter from the global search options, and runs a query chosen by
' table. Each single-key branch returns one table whose key and description columns are renamed
' tb_cod and tb_desc, plus an xx_where column with dots and spaces removed; ANAGPC selects those
' two names directly. Filters, extra columns and ordering read through GetSettingBus are kept in
' class-level strings and reused on later calls. IsElencoLiteraliSQL checks a RECENT: key list
' before it goes into an IN clause.
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.CLN_SQL
Imports SytaVan.CLDC__MENU
Imports SytaVan.CLDT__MENU

Partial Public Class CLD__MENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Returns True and fills dsOut when the table is configured. Returns False, leaving dsOut as
    ''' Nothing, when dttDalconf has no row for the name. Any failure, including an invalid RECENT
    ''' list, is rethrown as NTSException carrying the last SQL text.
    ''' </summary>
    Public Overridable Function GetDataAutocompletamento(ByVal strDitta As String, _
                                                         ByVal strTabName As String, _
                                                         ByVal strDescr As String, _
                                                         ByVal IsCrmUser As Boolean, _
                                                         ByVal strChild As String, _
                                                         ByRef dsOut As DataSet) As Boolean

        Dim dtrDalconf() As DataRow = Nothing
        Dim strSQL As String = ""
        Dim strWhere As String = ""
        Dim strCampo As String = ""
        Dim strDescCampo As String = ""
        Dim strDescCampoCodAlt As String = ""
        Dim strDescCampoDesInt As String = ""
        Dim strDescCampoIndir As String = ""
        Dim strDescCampoCitta As String = ""
        Dim strDescCampoSearch As String = ""
        Dim strSubquery As String = ""
        Dim dtbTmp As DataTable = New DataTable
        Dim strWhereEszoom As String = ""
        Dim strCodPcon As String = ""
        Dim i As Integer = 0
        Dim dtbTabella As DataTable = New DataTable
        Dim strOrderByIniziaCon As String = ""
        ' TOP clause spliced into most SELECTs; it is recomputed from nAutocompleteMaxRow before
        ' it is first used.
        Dim TopTxt As String = " TOP 100 "

        Try

            ' dsOut is reset to Nothing so each branch builds its own DataSet. A multi-key table
            ' other than ANAGPC leaves it Nothing, and the final row-cap check tests for that.
            dsOut.Clear()
            dsOut = Nothing

            ' A limit of zero, or a RECENT: request, fetches every row. Otherwise one row beyond
            ' the limit is fetched so overflow can be detected: with nAutocompleteMaxRow = 50 the
            ' clause becomes " TOP 51 ".
            If oApp.oGvar.nAutocompleteMaxRow = 0 Or strDescr.StartsWith("RECENT:") Then
                TopTxt = ""
            Else
                TopTxt = " TOP " & (oApp.oGvar.nAutocompleteMaxRow + 1).ToString & " "
            End If

            '***********************************
            '* Verifico che la tabella esista. *
            '***********************************

            If oApp.oGvar.bAutoCompletePrimaIniziaCon AndAlso Not strDescr.StartsWith("RECENT:") Then
                ' Builds an ORDER BY prefix that sorts rows beginning with the typed text ahead of
                ' rows that merely contain it. For "ros" it yields "CASE WHEN {*CAMPO*} LIKE
                ' 'ros%' THEN 0 ELSE 1 END, ", and each branch replaces the placeholder with its
                ' own description expression.
                strOrderByIniziaCon = strOrderByIniziaCon & "CASE WHEN {*CAMPO*} LIKE " & CStrSQL(strDescr & "%") & " THEN 0 ELSE 1 END, "
            End If

            ' The variants are all mapped to ANAGRA, with a type filter on an_tipo. Substring(6)
            ' takes the suffix, so "ANAGRACF" gives "CF" and plain "ANAGRA" gives "", which
            ' matches no Case and leaves strWhere empty.
            If strTabName = "ANAGRAC" Or strTabName = "ANAGRAF" Or strTabName = "ANAGRACF" Or strTabName = "ANAGRAS" Or strTabName = "ANAGRA" Then
                Dim strTipoAnag As String = strTabName.Substring(6)
                Select Case strTipoAnag
                    Case "C"
                        strWhere = "an_tipo <> 'S'"
                    Case "F"
                        strWhere = "an_tipo <> 'S'"
                    Case "CF"
                        strWhere = "an_tipo <> 'S'"
                    Case "S"
                        strWhere = "an_tipo = 'S'"
                End Select
                strTabName = "ANAGRA"
            ElseIf strTabName = "ANAGRA_CLI" Then
                strWhere = "an_tipo = 'C'"
                strTabName = "ANAGRA"
            ElseIf strTabName = "ANAGRA_FOR" Then
                strWhere = "an_tipo = 'F'"
                strTabName = "ANAGRA"
            ElseIf strTabName = "ANAGRA_SOT" Then
                strWhere = "an_tipo = 'S'"
                strTabName = "ANAGRA"
            End If

            ' TABMAST and TABCAUC rows are limited to the tb_codpcon equal to tabanaz.tb_azcodpcon
            ' for this strDitta. TABCAUC also accepts rows with a blank code. If tabanaz has no
            ' row, the compared value is an empty string.
            If strTabName = "TABMAST" Or strTabName = "TABCAUC" Then
                strSQL = "SELECT tb_azcodpcon FROM tabanaz WHERE codditt = " & CStrSQL(strDitta)
                dtbTmp = OpenRecordset(strSQL)
                If dtbTmp.Rows.Count > 0 Then
                    strCodPcon = NTSCStr(dtbTmp.Rows(0).Item("tb_azcodpcon"))
                End If
                dtbTmp.Clear()
                dtbTmp = New DataTable
                strWhere = "(tb_codpcon = " & CStrSQL(strCodPcon)
                If strTabName = "TABCAUC" Then
                    strWhere &= " OR tb_codpcon = ' '"
                End If
                strWhere &= ")"
            End If

            ' The table name is concatenated into a DataTable.Select filter, so it must not
            ' contain a quote.
            dtrDalconf = oApp.DbAp.dttDalconf.Select("dl_nome = '" & strTabName & "'")

            ' A seven-character TAB name with no row of its own uses the generic 'TAB' row. Its
            ' columns are derived from the suffix, so "TABMAGA" gives tb_codmaga and tb_desmaga.
            If dtrDalconf.Length = 0 And strTabName.Length = 7 And strTabName.PadRight(3).Substring(0, 3) = "TAB" Then
                dtrDalconf = oApp.DbAp.dttDalconf.Select("dl_nome = 'TAB'")
                If dtrDalconf.Length > 0 Then
                    strCampo = "tb_cod" & strTabName.Substring(3).ToLower
                    strDescCampo = "tb_des" & strTabName.Substring(3).ToLower
                End If
            Else
                If dtrDalconf.Length > 0 Then
                    strCampo = dtrDalconf(0).Item("dl_campichiave").ToString.ToLower
                    strDescCampo = dtrDalconf(0).Item("dl_descampo").ToString.ToLower
                End If
            End If

            If dtrDalconf.Length = 0 Then
                Return False
            End If

            If strTabName = "DISTBAS" Then
                strDescCampo = "ar_descr"
            End If
            ' strDescCampoSearch keeps the plain description column name before the ANAGRA and
            ' LEADS blocks below replace strDescCampo with replace() expressions. The generic
            ' branch later uses it to prune and rename result columns.
            strDescCampoSearch = strDescCampo

            If strTabName = "ANAGRA" Then
                strDescCampoCodAlt = "an_descr2"
                strDescCampoDesInt = "an_siglaric"

                strDescCampoIndir = "an_indir"
                strDescCampoCitta = "an_citta"
                ' When the typed text has no dot or space, the searched columns are compared with
                ' their spaces and dots stripped. "ROSSISRL" then matches "ROSSI S.R.L.", because
                ' replace() turns it into "ROSSISRL".
                If Not oApp.oGvar.bDisabilitaRicercaSenzaSpaziPunti AndAlso Not strDescr.Contains(".") AndAlso Not strDescr.Contains(" ") Then
                    strDescCampo = "replace(replace(an_descr1, ' ', ''), '.', '')"
                    strDescCampoCodAlt = "replace(replace(an_descr2, ' ', ''), '.', '')"
                    strDescCampoDesInt = "replace(replace(an_siglaric, ' ', ''), '.', '')"
                    strDescCampoIndir = "replace(replace(an_indir, ' ', ''), '.', '')"
                    strDescCampoCitta = "replace(replace(an_citta, ' ', ''), '.', '')"
                End If

            End If
            If strTabName = "LEADS" Then
                strDescCampoCodAlt = "le_descr2"
                strDescCampoDesInt = "le_siglaric"
                strDescCampoIndir = "le_indir"
                strDescCampoCitta = "le_citta"
                If Not oApp.oGvar.bDisabilitaRicercaSenzaSpaziPunti AndAlso Not strDescr.Contains(".") And Not strDescr.Contains(" ") Then
                    strDescCampo = "replace(replace(le_descr1, ' ', ''), '.', '')"
                    strDescCampoCodAlt = "replace(replace(le_descr2, ' ', ''), '.', '')"
                    strDescCampoDesInt = "replace(replace(le_siglaric, ' ', ''), '.', '')"
                    strDescCampoIndir = "replace(replace(le_indir, ' ', ''), '.', '')"
                    strDescCampoCitta = "replace(replace(le_citta, ' ', ''), '.', '')"
                End If

            End If

            '********************************
            '* Non ci sono più chiavi.       *
            '********************************

            If NTSCStr(dtrDalconf(0).Item("dl_tipocampichiave")).IndexOf(";"c) = -1 Then

                ' Empty text adds no text condition, so only the type, tb_codpcon and fixed
                ' filters apply.
                If strDescr <> "" Then
                    ' A RECENT: request replaces the text search with an exact key list, for
                    ' example "RECENT: 'A01','B02'" becomes "<key> IN ('A01','B02')". The list is
                    ' validated first because it is inserted into the SQL verbatim.
                    If strDescr.PadRight(7).Substring(0, 7) = "RECENT:" Then
                        Dim strRecenti As String = strDescr.Substring(7).Trim
                        If Not IsElencoLiteraliSQL(strRecenti) Then
                            Throw New System.ArgumentException("Elenco RECENT non valido", "strDescr")
                        End If
                        If strWhere.Trim <> "" Then strWhere = strWhere & " AND "
                        strWhere = strWhere & strCampo & " IN (" & strRecenti & ")"
                    ElseIf oApp.oGvar.nAutocompleteArticoSuCod <> 0 And (strTabName = "ARTICO" Or strTabName = "DISTBAS") Then

                        ' Each article mode puts its text condition in front and joins any
                        ' existing strWhere with AND. Only the modes listed here add a condition;
                        ' any other non-zero value leaves strWhere unchanged.
                        Select Case oApp.oGvar.nAutocompleteArticoSuCod
                            Case enumTipoRicercaArticolo.InizioCodice
                                strWhere = strCampo & " like " & CStrSQL(strDescr & "%") & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                            Case enumTipoRicercaArticolo.InDescrizione1
                                strWhere = "(" & strCampo & " like " & CStrSQL("%" & strDescr & "%") & " OR " & strDescCampo & " like " & CStrSQL("%" & strDescr & "%") & ")" & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                            Case enumTipoRicercaArticolo.InCodiceInDescrizione1
                                strWhere = "(" & strCampo & " like " & CStrSQL("%" & strDescr & "%") & " OR ar_codalt like " & CStrSQL("%" & strDescr & "%") & " OR " & strDescCampo & " like " & CStrSQL("%" & strDescr & "%") & ")" & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                            Case enumTipoRicercaArticolo.InDescrizione12
                                strWhere = "(" & strDescCampo & " like " & CStrSQL("%" & strDescr & "%") & " OR ar_desint like " & CStrSQL("%" & strDescr & "%") & ")" & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                            ' Matches text across the end of ar_descr and the start of ar_desint
                            ' by searching their concatenation.
                            Case enumTipoRicercaArticolo.InDescrizione1ConcInDescrizione23
                                strWhere = strDescCampo & " + ISNULL(ar_desint, '') like " & CStrSQL("%" & strDescr & "%") & strWhere
                            Case enumTipoRicercaArticolo.InTotti
                                strWhere = "(" & strCampo & " like " & CStrSQL("%" & strDescr & "%") & " OR ar_codalt like " & CStrSQL("%" & strDescr & "%") & " OR " & strDescCampo & " like " & CStrSQL("%" & strDescr & "%") & " OR ar_desint like " & CStrSQL("%" & strDescr & "%") & ")" & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                        End Select
                    ElseIf oApp.oGvar.nAutocompleteAnagraSuCod <> 0 And (strTabName = "ANAGRA" Or strTabName = "LEADS") Then

                        ' Party search modes. strDescCampo and its siblings may at this point be
                        ' the dot/space-stripped replace() expressions chosen above, so these
                        ' LIKEs run on normalized values.
                        Select Case oApp.oGvar.nAutocompleteAnagraSuCod
                            Case enumTipoRicercaAnagra.InDescrizione1CodAltSiglRic
                                strWhere = "(" & strDescCampo & " like " & CStrSQL("%" & strDescr & "%") & " OR " & strDescCampoCodAlt & " like " & CStrSQL("%" & strDescr & "%") & " OR " & strDescCampoDesInt & " like " & CStrSQL("%" & strDescr & "%") & ") " & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                            Case enumTipoRicercaAnagra.InDescrizione1CodAltSiglRicInd
                                strWhere = "(" & strDescCampo & " like " & CStrSQL("%" & strDescr & "%") & " OR " &
                                                strDescCampoCodAlt & " like " & CStrSQL("%" & strDescr & "%") & " OR " &
                                                strDescCampoDesInt & " like " & CStrSQL("%" & strDescr & "%") & " OR " &
                                                strDescCampoIndir & " like " & CStrSQL("%" & strDescr & "%") & " OR " &
                                                strDescCampoCitta & " like " & CStrSQL("%" & strDescr & "%") & ") " &
                                                IIf(strWhere <> "", " AND ", "").ToString & strWhere
                            Case enumTipoRicercaAnagra.InDescrizione1ConcNelCodAlt
                                strWhere = strDescCampo & " + ISNULL(" & strDescCampoCodAlt & ", '') like " & CStrSQL("%" & strDescr & "%") & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                        End Select

                    Else
                        ' Default case: the description contains the typed text anywhere.
                        strWhere = strDescCampo & " like " & CStrSQL("%" & strDescr & "%") & IIf(strWhere <> "", " AND ", "").ToString & strWhere
                    End If
                End If

                '****************************
                '* Costruisco la query.  *
                '****************************
                If strTabName = "ANAGRA" Then
                    ' After the WHERE clause is built, the field names switch to the cod/des
                    ' aliases used in this branch's SELECT, so the renaming to tb_cod/tb_desc
                    ' after the branches finds them.
                    strCampo = "cod"
                    strDescCampo = "des"
                    strDescCampoSearch = strDescCampo
                    ' Fixed filters are read once and cached in the class field. A value not
                    ' starting with AND is wrapped as " AND (...)". An empty setting is stored as
                    ' " " so the = "" test does not read it again on the next call.
                    If strFiltriAnagra = "" Then
                        strFiltriAnagra = GetSettingBus("OPZIONI", ".", ".", "FiltriFissiAnagraAutocompletamento", "", ".", "")
                        If strFiltriAnagra.Trim <> "" Then
                            If Not strFiltriAnagra.Trim.StartsWith("AND", StringComparison.CurrentCultureIgnoreCase) Then
                                strFiltriAnagra = " AND (" & strFiltriAnagra & ")"
                            End If
                        Else
                            strFiltriAnagra = " "
                        End If
                    End If
                    strWhere = strWhere & strFiltriAnagra
                    If strOrdinamentoAnagra = "" Then
                        strOrdinamentoAnagra = GetSettingBus("OPZIONI", ".", ".", "OrdinamentoAnagraAutocompletamento", "an_conto", ".", "an_conto")
                    End If

                    If strCampiAnagra = "" Then
                        ' The default " " trims to empty, so no comma is added and the field is
                        ' not reread. A real value gets a leading comma so it can be appended to
                        ' the SELECT list.
                        strCampiAnagra = GetSettingBus("OPZIONI", ".", ".", "CampiAggiuntiviAnagraAutocompletamento", " ", ".", " ")
                        If strCampiAnagra.Trim <> "" Then
                            strCampiAnagra = "," & strCampiAnagra
                        End If
                    End If
                    ' For CRM users the result is limited to a bracketed OR group: visible leads
                    ' with le_coddest = 0, an_tipo 'F' when the operator's opdi_amm is "S", and
                    ' an_tipo 'S' in every case. The le_ columns depend on the LEFT JOIN to leads
                    ' added below.
                    If IsCrmUser Then
                        strSubquery = SubQueryFiltroLeadVis(strDitta)
                        dtbTmp.Clear()
                        If strSubquery <> "" Then
                            strWhere = strWhere & " AND (   ((le_codlead IN " & strSubquery & ") and le_coddest = 0)"
                            GetAccditoOperat(strDitta, dtbTmp)
                            If dtbTmp.Rows.Count > 0 AndAlso NTSCStr(dtbTmp.Rows(0).Item("opdi_amm")) = "S" Then
                                strWhere = strWhere & " OR an_tipo = 'F'"
                            End If
                            strWhere = strWhere & " OR an_tipo = 'S'"
                            dtbTmp.Clear()
                            dtbTmp = New DataTable
                            strWhere = strWhere & ")"
                        End If
                    End If
                    ' The NOT IN exclusion on esconti is added only when that table has at least
                    ' one row for this strDitta.
                    strSQL = "SELECT TOP 1 es_conto FROM esconti WHERE es_coddit = " & CStrSQL(strDitta)

                    If OpenRecordset(strSQL).Rows.Count > 0 Then
                        strWhere = strWhere & IIf(strWhere.Trim <> "", " AND", "").ToString & " an_conto NOT IN (SELECT es_conto FROM esconti WHERE es_coddit = " & CStrSQL(strDitta) & ")"
                    End If

                    ' The first column is the prefix-match CASE expression, and it is unnamed. The
                    ' select list also carries the extra xx_ columns needed by the active party
                    ' mode. In the concatenated mode, des is an_descr1 followed by an_descr2.
                    strSQL = "SELECT DISTINCT " & TopTxt & strOrderByIniziaCon.Replace("{*CAMPO*}", "an_descr1") & " an_conto as cod, " &
                             IIf(oApp.oGvar.nAutocompleteAnagraSuCod = enumTipoRicercaAnagra.InDescrizione1CodAltSiglRic, "an_descr2 as Descr_2, an_descr2 as xx_descr2, an_siglaric as xx_siglaric, ", "").ToString &
                             IIf(oApp.oGvar.nAutocompleteAnagraSuCod = enumTipoRicercaAnagra.InDescrizione1CodAltSiglRicInd, "an_descr2 as Descr_2, an_descr2 as xx_descr2, " &
                                 "an_siglaric as xx_siglaric, an_indir as xx_indir, an_citta as xx_citta,", "").ToString &
                             IIf(oApp.oGvar.nAutocompleteAnagraSuCod = enumTipoRicercaAnagra.InDescrizione1ConcNelCodAlt, "an_descr1 + ISNULL(an_descr2, '') as des", " an_descr1 as des").ToString &
                             strCampiAnagra & " FROM anagra "

                    If IsCrmUser Then strSQL &= " LEFT JOIN leads ON anagra.codditt = leads.codditt AND anagra.an_conto = leads.le_conto "
                    strSQL = strSQL &
                             "WHERE anagra.codditt = " & CStrSQL(strDitta) & " AND " &
                             strWhere & _
                             " ORDER BY " & strOrderByIniziaCon.Replace("{*CAMPO*}", "an_descr1") & strOrdinamentoAnagra
                    ' Reads from the DBAZI database into a table named ANAGRA. It is then renamed
                    ' to strTabName, because later steps look the table up by that name.
                    dsOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ANAGRA")
                    ' This drops the CASE column that was selected only to satisfy DISTINCT. It is
                    ' present only when strOrderByIniziaCon is not empty.
                    If strOrderByIniziaCon.Length > 0 Then
                        dsOut.Tables(0).Columns.Remove(dsOut.Tables(0).Columns(0))
                    End If
                    dsOut.Tables(0).TableName = strTabName

                    ' With a dot- and space-free search, the xx_ columns are normalized in memory
                    ' the same way the WHERE clause normalized them. This relies on the enum
                    ' order: xx_indir and xx_citta are touched only for modes placed after
                    ' InDescrizione1CodAltSiglRic.
                    If Not strDescr.Contains(".") And Not strDescr.Contains(" ") Then
                        If oApp.oGvar.nAutocompleteAnagraSuCod > enumTipoRicercaAnagra.InDescrizione1 AndAlso
                            oApp.oGvar.nAutocompleteAnagraSuCod <> enumTipoRicercaAnagra.InDescrizione1ConcNelCodAlt Then
                            For Each dtrTempo As DataRow In dsOut.Tables(0).Rows
                                dtrTempo!xx_descr2 = NTSCStr(dtrTempo!xx_descr2).Replace(".", "").Replace(" ", "")
                                dtrTempo!xx_siglaric = NTSCStr(dtrTempo!xx_siglaric).Replace(".", "").Replace(" ", "")
                                If oApp.oGvar.nAutocompleteAnagraSuCod > enumTipoRicercaAnagra.InDescrizione1CodAltSiglRic Then
                                    dtrTempo!xx_indir = NTSCStr(dtrTempo!xx_indir).Replace(".", "").Replace(" ", "")
                                    dtrTempo!xx_citta = NTSCStr(dtrTempo!xx_citta).Replace(".", "").Replace(" ", "")
                                End If
                            Next
                        End If
                    End If

                ElseIf strTabName = "LEADS" Then

                    ' Same caching rules as the party filters: the value is wrapped with AND when
                    ' needed, and " " means no filter.
                    If strFiltriLead = "" Then
                        strFiltriLead = GetSettingBus("OPZIONI", ".", ".", "FiltriFissiLeadAutocompletamento", "", ".", "")
                        If strFiltriLead.Trim <> "" Then
                            If Not strFiltriLead.Trim.StartsWith("AND", StringComparison.CurrentCultureIgnoreCase) Then
                                strFiltriLead = " AND (" & strFiltriLead & ")"
                            End If
                        Else
                            strFiltriLead = " "
                        End If
                    End If
                    strWhere = strWhere & strFiltriLead

                    If strOrdinamentoLead = "" Then
                        strOrdinamentoLead = GetSettingBus("OPZIONI", ".", ".", "OrdinamentoLeadAutocompletamento", "le_codlead", ".", "le_codlead")
                    End If
                    If IsCrmUser Then
                        strSubquery = SubQueryFiltroLeadVis(strDitta)
                        If strSubquery <> "" Then
                            strWhere = strWhere & " AND le_codlead IN " & strSubquery
                        End If
                    End If

                    ' Unlike the other cached settings, the extra lead columns are read from
                    ' settings on every call.
                    strCampiLeads = GetSettingBus("OPZIONI", ".", ".", "CampiAggiuntiviLeadsAutocompletamento", " ", ".", " ").Trim

                    strCampo = "cod"
                    strDescCampo = "des"
                    strDescCampoSearch = strDescCampo
                    ' The code joins the lead number and a non-zero destination, so lead 120 with
                    ' destination 3 gives "120.3" and destination 0 gives "120". Rows with
                    ' le_servdeleted other than 'N' are excluded. Without DISTINCT, the prefix
                    ' ordering needs no selected column.
                    strSQL = "SELECT " & TopTxt & "cast(le_codlead as varchar(9)) + CASE WHEN le_coddest <> 0 THEN '.' + cast(le_coddest as varchar(9)) ELSE '' END as cod, " &
                             IIf(oApp.oGvar.nAutocompleteAnagraSuCod = enumTipoRicercaAnagra.InDescrizione1CodAltSiglRic, "le_descr2 as Descr_2, le_descr2 as xx_descr2, le_siglaric as xx_siglaric, ", "").ToString &
                             IIf(oApp.oGvar.nAutocompleteAnagraSuCod = enumTipoRicercaAnagra.InDescrizione1CodAltSiglRicInd, "le_descr2 as Descr_2, le_descr2 as xx_descr2, le_siglaric as xx_siglaric, le_indir as xx_indir, le_citta as xx_citta,", "").ToString &
                             IIf(oApp.oGvar.nAutocompleteAnagraSuCod = enumTipoRicercaAnagra.InDescrizione1ConcNelCodAlt, "le_descr1 + ISNULL(le_descr2, '') as des", " le_descr1 as des").ToString &
                             IIf(strCampiLeads.Trim <> "", ", " & strCampiLeads, "").ToString & " FROM leads WHERE codditt = " & CStrSQL(strDitta) & " AND " & strWhere & " AND le_servdeleted = 'N' " & " ORDER BY " & strOrderByIniziaCon.Replace("{*CAMPO*}", "le_descr1") & strOrdinamentoLead
                    dsOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "LEADS")

                    dsOut.Tables(0).TableName = strTabName

                    If Not strDescr.Contains(".") And Not strDescr.Contains(" ") Then
                        If oApp.oGvar.nAutocompleteAnagraSuCod > enumTipoRicercaAnagra.InDescrizione1 AndAlso
                            oApp.oGvar.nAutocompleteAnagraSuCod <> enumTipoRicercaAnagra.InDescrizione1ConcNelCodAlt Then
                            For Each dtrTempo As DataRow In dsOut.Tables(0).Rows
                                dtrTempo!xx_descr2 = NTSCStr(dtrTempo!xx_descr2).Replace(".", "").Replace(" ", "")
                                dtrTempo!xx_siglaric = NTSCStr(dtrTempo!xx_siglaric).Replace(".", "").Replace(" ", "")
                                If oApp.oGvar.nAutocompleteAnagraSuCod > enumTipoRicercaAnagra.InDescrizione1CodAltSiglRic Then
                                    dtrTempo!xx_indir = NTSCStr(dtrTempo!xx_indir).Replace(".", "").Replace(" ", "")
                                    dtrTempo!xx_citta = NTSCStr(dtrTempo!xx_citta).Replace(".", "").Replace(" ", "")
                                End If
                            Next
                        End If
                    End If

                ElseIf strTabName = "ARTICO" OrElse strTabName = "DISTBAS" Then

                    If strCampiArtico = "" Then
                        strCampiArtico = GetSettingBus("OPZIONI", ".", ".", "CampiAggiuntiviArticoAutocompletamento", " ", ".", " ")
                        If strCampiArtico.Trim <> "" Then
                            strCampiArtico = "," & strCampiArtico
                        End If
                    End If

                    If strOrdinamentoArtico = "" Then
                        strOrdinamentoArtico = GetSettingBus("OPZIONI", ".", ".", "OrdinamentoArticoAutocompletamento", "ar_codart", ".", "ar_codart")
                    End If

                    If strFiltriArtico = "" Then
                        ' If the setting is missing, the default filter requires a non-blank
                        ' ar_codroot or ar_gesvar other than 'S'.
                        strFiltriArtico = GetSettingBus("OPZIONI", ".", ".", "FiltriFissiArticoAutocompletamento", "(ISNULL(ar_codroot, ' ') <> ' ' OR ar_gesvar <> 'S')", ".", "(ISNULL(ar_codroot, ' ') <> ' ' OR ar_gesvar <> 'S')")
                        If strFiltriArtico.Trim <> "" Then
                            If Not strFiltriArtico.Trim.StartsWith("AND", StringComparison.CurrentCultureIgnoreCase) Then
                                strFiltriArtico = " AND (" & strFiltriArtico & ")"
                            End If
                        Else
                            strFiltriArtico = " "
                        End If
                    End If

                    strCampo = "cod"
                    strDescCampo = "des"
                    strDescCampoSearch = strDescCampo

                    ' Fixed article filters apply to ARTICO only. DISTBAS is restricted by the
                    ' INNER JOIN instead, which keeps only articles whose code appears as
                    ' distbas.db_coddb.
                    If strTabName = "ARTICO" Then
                        strWhere = strWhere & strFiltriArtico
                    End If

                    ' The prefix ordering follows the article code for the code-based search modes
                    ' and ar_descr for the others.
                    Dim strCampoWhere As String = "ar_descr"
                    Select Case oApp.oGvar.nAutocompleteArticoSuCod
                        Case enumTipoRicercaArticolo.InizioCodice, enumTipoRicercaArticolo.InDescrizione1,
                         enumTipoRicercaArticolo.InCodiceInDescrizione1, enumTipoRicercaArticolo.InTotti
                            strCampoWhere = "ar_codart"
                    End Select

                    strSQL = "SELECT " & TopTxt & "ar_codart as cod, " &
                             IIf(oApp.oGvar.nAutocompleteArticoSuCod = enumTipoRicercaArticolo.InCodiceInDescrizione1 _
                                 Or oApp.oGvar.nAutocompleteArticoSuCod = enumTipoRicercaArticolo.InTotti, "ar_codalt as xx_codalt, ", "").ToString &
                             IIf(oApp.oGvar.nAutocompleteArticoSuCod = enumTipoRicercaArticolo.InDescrizione12 _
                                 Or oApp.oGvar.nAutocompleteArticoSuCod = enumTipoRicercaArticolo.InTotti, "ar_desint as xx_desint, ", "").ToString &
                             IIf(oApp.oGvar.nAutocompleteArticoSuCod = enumTipoRicercaArticolo.InDescrizione1ConcInDescrizione23, "ar_descr + ISNULL(ar_desint, '') as des ", " ar_descr as des").ToString &
                             strCampiArtico & " FROM artico " &
                             IIf(strTabName = "DISTBAS", "INNER JOIN distbas ON distbas.codditt = artico.codditt AND distbas.db_coddb = artico.ar_codart", "").ToString & " WHERE artico.codditt = " & CStrSQL(strDitta) & " AND " &
                             strWhere & " ORDER BY " & strOrderByIniziaCon.Replace("{*CAMPO*}", strCampoWhere) & strOrdinamentoArtico
                    dsOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, strTabName)
                    dsOut.Tables(0).TableName = strTabName
                    ' AcceptChanges leaves the freshly loaded rows in the Unchanged state before
                    ' the renaming and xx_where steps change them.
                    dsOut.Tables(0).AcceptChanges()
                ElseIf strTabName = "D7PERCIP" Then
                    strCampo = "cod"
                    strDescCampo = "des"
                    strDescCampoSearch = strDescCampo
                    ' The description comes from anagen when pe_7codanag is non-zero, and from
                    ' anagra otherwise. Removing every "pe_7codperc" from strWhere turns a
                    ' condition like "pe_7codperc like '%x%'" into " like '%x%'", which then
                    ' applies to the CASE expression.
                    strSQL = "SELECT pe_7codperc as cod, CASE WHEN pe_7codanag <> 0 THEN ag_descr1 ELSE an_descr1 END as des " &
                          "FROM d7percip LEFT JOIN anagen ON d7percip.pe_7codanag = anagen.ag_codanag  LEFT JOIN anagra ON d7percip.codditt = " &
                          "anagra.codditt AND d7percip.pe_7conto = anagra.an_conto  WHERE d7percip.codditt = " & CStrSQL(strDitta) & " AND " &
                          "CASE WHEN pe_7codanag <> 0 THEN ag_descr1 ELSE an_descr1 END " & strWhere.Replace("pe_7codperc", "") &
                          " ORDER BY " & strOrderByIniziaCon.Replace("{*CAMPO*}", "(CASE WHEN pe_7codanag <> 0 THEN ag_descr1 ELSE an_descr1 END)") & "pe_7codperc"
                    dsOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "D7PERCIP")
                    dsOut.Tables(0).TableName = strTabName

                ElseIf strTabName = "OPERAT" Then
                    strCampo = "cod"
                    strDescCampo = "des"
                    strDescCampoSearch = strDescCampo
                    ' OPERAT is read from the DBPRC database with no strDitta filter. strWhere is
                    ' ignored; the typed text is matched against the operator name or the joined
                    ' description parts.
                    strSQL = "SELECT opNome as cod, opDescont + ' ' + opDescont2 as des FROM operat " &
                             " WHERE opNome LIKE " & CStrSQL("%" & strDescr & "%") & " " &
                             "   OR opDescont + ' ' + opDescont2 LIKE " & CStrSQL("%" & strDescr & "%") &
                           " ORDER BY " & strOrderByIniziaCon.Replace("{*CAMPO*}", "(opDescont + ' ' + opDescont2)") & "opNome"
                    dsOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "OPERAT")
                    dsOut.Tables(0).TableName = strTabName
                ElseIf strTabName = "TABCOVE" Then
                    strCampo = "cod"
                    strDescCampo = "des"
                    strDescCampoSearch = strDescCampo
                    ' Every tabcove row for this strDitta is loaded without a TOP limit. The text
                    ' filter is applied in memory after the descriptions are extended.
                    strSQL = "SELECT tb_codcove as cod, tb_descove, CASE WHEN an_descr1 IS NULL THEN '' ELSE an_descr1 END AS des FROM tabcove LEFT JOIN anagra ON tabcove.codditt = anagra.codditt AND tabcove.tb_concove = anagra.an_conto WHERE tabcove.codditt = " & CStrSQL(strDitta)
                    dtbTmp = OpenRecordset(strSQL)
                    For i = 0 To dtbTmp.Rows.Count - 1
                        ' For each row, the tabcovg description with the same numeric code is
                        ' appended in brackets: "ROSSI" with "NORD" becomes "ROSSI (NORD)", and a
                        ' DBNull description becomes "(NORD)". A row with no match or a DBNull
                        ' tabcovg text is left unchanged.
                        strSQL = "SELECT tb_descovg FROM tabcovg WHERE tb_codcovg = " & NTSCInt(dtbTmp.Rows(i).Item("cod"))
                        dtbTabella = OpenRecordset(strSQL)
                        If dtbTabella.Rows.Count > 0 Then
                            If Not dtbTabella.Rows(0).Item("tb_descovg").Equals(System.DBNull.Value) Then
                                If dtbTmp.Rows(i).Item("des").Equals(System.DBNull.Value) = True Then
                                    dtbTmp.Rows(i).Item("des") = "(" & NTSCStr(dtbTabella.Rows(0).Item("tb_descovg")) & ")"
                                Else
                                    dtbTmp.Rows(i).Item("des") = NTSCStr(dtbTmp.Rows(i).Item("des")) & " (" & NTSCStr(dtbTabella.Rows(0).Item("tb_descovg")) & ")"
                                End If
                            End If
                        End If
                    Next i
                    dtbTmp.AcceptChanges()
                    ' Filters with DataTable.Select, so the appended tabcovg text is searchable
                    ' too. dtrDalconf is reused here only as a holder for the matching rows.
                    dtrDalconf = dtbTmp.Select("des LIKE " & CStrSQL("%" & strDescr & "%"))
                    ' A new table with only cod (Int32) and des is built. ImportRow copies the
                    ' matching columns by name, so tb_descove is dropped.
                    dsOut = New DataSet
                    dsOut.Tables.Add("TABCOVE")
                    dsOut.Tables("TABCOVE").Columns.Add("cod", GetType(System.Int32))
                    dsOut.Tables("TABCOVE").Columns.Add("des", GetType(System.String))
                    dsOut.Tables("TABCOVE").AcceptChanges()
                    For i = 0 To dtrDalconf.Length - 1
                        dsOut.Tables("TABCOVE").ImportRow(dtrDalconf(i))
                    Next i
                    dsOut.Tables("TABCOVE").AcceptChanges()
                Else
                    '***************************************************
                    '* Controllo se è disponibile uno zoom specifico.  *
                    '* ES_NOME  = NomeFisico della tabella.            *
                    '* ES_DITTA = Ditta cui fa riferimento lo zoom.    *
                    '* ES_RUOLO = Ruolo Utente cui fa riferimento lo   *
                    '*            zoom.                                *
                    '***************************************************
                    strSQL = "SELECT TOP 1 * FROM eszoom " &
                                "WHERE es_nome = " & CStrSQL(strTabName) & " " &
                                " AND (es_ditta = '*' OR es_ditta = " & CStrSQL(strDitta) & ") " &
                                " AND (es_opnome = '*' OR es_opnome = " & CStrSQL(oApp.User.Nome) & ") " &
                                " AND (es_ruolo = '*' OR es_ruolo = " & CStrSQL(oApp.User.Gruppo) & ") " &
                                " ORDER BY es_ditta DESC, es_opnome DESC, es_ruolo DESC, es_escludi ASC"
                    ' Takes the first eszoom row for this table that applies to the strDitta code,
                    ' user and group, or to '*'. Rows are sorted by es_ditta, es_opnome and
                    ' es_ruolo descending, then es_escludi ascending.
                    dtbTmp = OpenRecordset(strSQL)

                    '*********************************
                    '* Se trovato lo zoom specifico, *
                    '* il codice acquisisce il valore*
                    '* "ES_COD" mentre la descrizone *
                    '* il valore "ES_DESC".          *
                    '*********************************
                    If dtbTmp.Rows.Count > 0 Then
                        ' A non-blank es_cods list is spliced in as a key restriction: IN when
                        ' es_escludi is "N", NOT IN otherwise. For example, es_cods "'A','B'" with
                        ' "N" adds " AND <key> IN ('A','B')".
                        If NTSCStr(dtbTmp.Rows(0).Item("es_cods")).Trim <> "" Then
                            'zoom specifico
                            strWhereEszoom = " AND " & strCampo &
                                IIf(dtbTmp.Rows(0).Item("es_escludi").ToString = "N", " IN ", " NOT IN ").ToString &
                                    "(" & NTSCStr(dtbTmp.Rows(0).Item("es_cods")) & ")"
                        End If
                    End If
                    ' The prefix ordering for this branch is followed by the description itself.
                    ' tb_desmaga is qualified with tabmaga.
                    Dim strOrderByDes As String = ""
                    If strOrderByIniziaCon <> "" Then
                        If strDescCampoSearch = "tb_desmaga" Then
                            strOrderByDes = strOrderByIniziaCon.Replace("{*CAMPO*}", "(tabmaga.tb_desmaga)") & "tabmaga.tb_desmaga"
                        Else
                            strOrderByDes = strOrderByIniziaCon.Replace("{*CAMPO*}", "(" & strDescCampoSearch & ")") & strDescCampoSearch
                        End If
                    End If
                    ' For TABTPBF, tb_tiporkok is renamed with the xx_hidden prefix so the pruning
                    ' loop below keeps it.
                    If strTabName = "TABTPBF" Then
                        LeggiTabellaSemplice(strDitta, strTabName, dsOut, False, strWhere & strWhereEszoom, strOrderByDes)
                        dsOut.Tables(strTabName).Columns("tb_tiporkok").ColumnName = "xx_hidden_tb_tiporkok"
                    Else
                        LeggiTabellaSemplice(strDitta, strTabName, dsOut, True, strWhere & strWhereEszoom, strOrderByDes)
                    End If

                    ' Removing a column invalidates the For Each enumerator, so each removal
                    ' restarts the scan through Continue Do. Exit Do is reached only after a full
                    ' pass removes nothing, which leaves only the key and description columns
                    ' (plus xx_hidden ones for TABTPBF).
                    Do
                        For Each dtcColonnaOut As DataColumn In dsOut.Tables(0).Columns
                            If Not dtcColonnaOut.ColumnName = strCampo And Not dtcColonnaOut.ColumnName = strDescCampoSearch Then
                                If strTabName = "TABTPBF" Then
                                    If Not dtcColonnaOut.ColumnName.StartsWith("xx_hidden") Then
                                        dsOut.Tables(0).Columns.Remove(dtcColonnaOut)
                                        Continue Do
                                    End If
                                Else
                                    dsOut.Tables(0).Columns.Remove(dtcColonnaOut)
                                    Continue Do
                                End If
                            End If
                        Next dtcColonnaOut
                        Exit Do
                    Loop

                End If
                ' Every single-key branch must leave a table named strTabName with columns named
                ' strCampo and strDescCampoSearch; this renames them to tb_cod and tb_desc.
                dsOut.Tables(strTabName).Columns(strCampo).ColumnName = "tb_cod"
                dsOut.Tables(strTabName).Columns(strDescCampoSearch).ColumnName = "tb_desc"

                ' xx_where holds the description with dots and spaces removed, so "S.R.L. Rossi"
                ' becomes "SRLRossi".
                dsOut.Tables(0).Columns.Add("xx_where")
                For Each dtrTempo As DataRow In dsOut.Tables(0).Rows
                    dtrTempo("xx_where") = NTSCStr(dtrTempo("tb_desc")).Replace(".", "").Replace(" ", "")
                Next
                dsOut.Tables(0).AcceptChanges()
            ElseIf strTabName = "ANAGPC" Then
                ' The multi-key ANAGPC case lists accounts whose pc_codpcon equals the
                ' tabanaz.tb_azcodpcon value for this strDitta. It searches both description parts
                ' and selects tb_cod and tb_desc directly, with no prefix ordering.
                strSQL = "SELECT tb_azcodpcon FROM tabanaz WHERE codditt = " & CStrSQL(strDitta)
                dtbTmp = OpenRecordset(strSQL)
                If dtbTmp.Rows.Count > 0 Then
                    strCodPcon = NTSCStr(dtbTmp.Rows(0).Item("tb_azcodpcon"))
                End If
                dtbTmp.Clear()
                dtbTmp.Dispose()

                strWhere = " WHERE pc_codpcon = " & CStrSQL(strCodPcon)
                If strDescr.Trim <> "" Then
                    strWhere = strWhere & " AND (pc_descr1 LIKE " & CStrSQL("%" & strDescr & "%") & " OR pc_descr2 LIKE " & CStrSQL("%" & strDescr & "%") & ")"
                End If

                ' NULL description parts become empty strings and are trimmed before being joined
                ' with a space.
                strSQL = "SELECT " & TopTxt & "pc_conto AS tb_cod, " &
                        "LTRIM(RTRIM(CASE WHEN pc_descr1 IS NULL THEN '' ELSE pc_descr1 END)) + ' ' + " &
                        "LTRIM(RTRIM(CASE WHEN pc_descr2 IS NULL THEN '' ELSE pc_descr2 END)) AS tb_desc " &
                        "FROM anagpc" & strWhere & " ORDER BY pc_descr1 + ' ' + pc_descr2"
                dsOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, strTabName)
                dsOut.Tables(0).TableName = strTabName
                dsOut.Tables(0).AcceptChanges()


            End If

            ' The overflow marker is applied only when a TOP limit was used and the table is in
            ' the listed set. The surrounding commas stop partial matches, so "ANAGRA" does not
            ' match inside "ANAGRAS".
            If Not dsOut Is Nothing AndAlso TopTxt <> "" And (",LEADS,ANAGRA,ANAGRAS,RETAILANAGR,ARTICO,RETAILARTICO,DISTBAS,".Contains("," & strTabName & ",")) Then

                ' Only the extra row fetched beyond the limit can exceed it. With a limit of 50
                ' and 51 rows, index 50 has all its columns set to 0, then gets tb_cod "0" and a
                ' translated text containing the count.
                If dsOut.Tables(0).Rows.Count > oApp.oGvar.nAutocompleteMaxRow Then
                    For intColonna As Integer = 0 To dsOut.Tables(0).Columns.Count - 1
                        dsOut.Tables(0).Rows(oApp.oGvar.nAutocompleteMaxRow)(intColonna) = 0
                    Next
                    dsOut.Tables(0).Rows(oApp.oGvar.nAutocompleteMaxRow)("tb_cod") = "0"
                    dsOut.Tables(0).Rows(oApp.oGvar.nAutocompleteMaxRow)("tb_desc") = oApp.Tr(Me, 131601409310414734, "___Primi |" & oApp.oGvar.nAutocompleteMaxRow & "| risultati___")
                    dsOut.Tables(0).AcceptChanges()
                End If
            End If

            GetDataAutocompletamento = True
        Catch ex As System.Exception

            ' GestError receives the SQL text built most recently, which identifies the query that
            ' was running when the failure happened.
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))

        Finally
            ' Disposes whichever tables these variables currently reference. Tables they replaced
            ' during the call are not disposed here.
            dtbTmp.Clear()
            dtbTmp.Dispose()
            dtbTabella.Clear()
            dtbTabella.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns True only for a non-empty, comma-separated list of SQL literals with optional
    ''' surrounding whitespace. Each item is either a single-quoted string, optionally prefixed with
    ''' N, where '' stands for an embedded quote, or an optional sign followed by a run of digits
    ''' and dots. For example, "'A''B', N'x', -3.5" passes, while "1 2", "abc" and a trailing comma
    ''' fail.
    ''' </summary>
    Private Shared Function IsElencoLiteraliSQL(ByVal strLista As String) As Boolean
        Dim pos As Integer = 0
        Dim n As Integer = strLista.Length
        Do
            While pos < n AndAlso Char.IsWhiteSpace(strLista(pos))
                pos += 1
            End While
            ' An N or n counts as a string prefix only when a quote follows it. Otherwise it falls
            ' to the number check and fails.
            If pos + 1 < n AndAlso (strLista(pos) = "N"c OrElse strLista(pos) = "n"c) AndAlso strLista(pos + 1) = "'"c Then pos += 1
            If pos < n AndAlso strLista(pos) = "'"c Then
                pos += 1
                Dim bChiuso As Boolean = False
                While pos < n
                    If strLista(pos) = "'"c Then
                        ' A doubled quote is consumed as a single embedded quote, and the literal
                        ' continues.
                        If pos + 1 < n AndAlso strLista(pos + 1) = "'"c Then
                            pos += 2
                        Else
                            pos += 1
                            bChiuso = True
                            Exit While
                        End If
                    Else
                        pos += 1
                    End If
                End While
                ' A string that reaches the end of input without its closing quote is rejected.
                If Not bChiuso Then Return False
            Else
                If pos < n AndAlso (strLista(pos) = "-"c OrElse strLista(pos) = "+"c) Then pos += 1
                Dim nInizio As Integer = pos
                While pos < n AndAlso ((strLista(pos) >= "0"c AndAlso strLista(pos) <= "9"c) OrElse strLista(pos) = "."c)
                    pos += 1
                End While
                ' A sign with no digits or dots after it, or any other character, leaves pos
                ' unmoved and fails the item.
                If pos = nInizio Then Return False
            End If
            While pos < n AndAlso Char.IsWhiteSpace(strLista(pos))
                pos += 1
            End While
            ' Reaching the end right after an item and its trailing whitespace accepts the list.
            ' An empty input never gets here, because its first item fails the number check.
            If pos = n Then Return True
            ' Anything other than a comma between items rejects the list. After a comma the loop
            ' requires another item.
            If strLista(pos) <> ","c Then Return False
            pos += 1
        Loop
    End Function
End Class
