Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports SytaVan.CLE__APP

Partial Public Class CLDLBBASE
    Inherits MarshalByRefObject

#Region " Tabelle semplici e codici (definizioni da DALCONF) "
    ''' <summary>
    ''' Reads a DALCONF-defined table into dsOut under the name strNomeTabella. LeggiDalconf gives
    ''' the physical table, its database, whether it is per company, the key fields with their
    ''' types, and the description field. It returns True on success; any failure is rethrown as
    ''' NTSException, so False is never returned.
    ''' </summary>
    Public Overridable Function LeggiTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dsOut As DataSet, ByVal bSoloCampiChiaveEDescr As Boolean,
                                                     ByVal strWhere As String, ByVal strOrderBy As String, ByVal dbConn As DbConnection) As Boolean
        Dim strSQL As String = ""
        Dim strNomeTab As String = "", strDescampo As String = "", strCampi As String = "*", strCond As String = ""
        Dim tipoDb As DBTIPO = DBTIPO.DBAZI
        Dim bPerDitta As Boolean = False
        Dim arCampi() As String = Nothing, arTipi() As String = Nothing
        Dim aPar As New List(Of Object)
        Dim dttOut As DataTable = Nothing
        Try
            If Not LeggiDalconf(strNomeTabella, strNomeTab, tipoDb, bPerDitta, arCampi, arTipi, strDescampo) Then Throw ErrDalconf(strNomeTabella)

            ' With only keys and description, the column list is codditt (for per-company tables),
            ' then the keys, then the description field unless it is already a key. For example,
            ' keys a, b and description d on a per-company table give "codditt, a, b, d".
            If bSoloCampiChiaveEDescr Then
                strCampi = CStr(IIf(bPerDitta, "codditt, ", "")) & String.Join(", ", arCampi)
                If Array.IndexOf(arCampi, strDescampo) = -1 Then strCampi &= ", " & strDescampo
            End If
            ' The company filter is always parameter @p0 because it is the first value added to
            ' aPar.
            If bPerDitta Then
                strCond = "codditt = @p0"
                aPar.Add(strDitta)
            End If
            ' The caller's strWhere is raw SQL wrapped in parentheses, so an OR inside it cannot
            ' get past the codditt condition.
            If NTSCStr(strWhere).Trim <> "" Then strCond &= CStr(IIf(strCond = "", "", " AND ")) & "(" & strWhere & ")"

            strSQL = "SELECT " & strCampi & " FROM " & strNomeTab
            If strCond <> "" Then strSQL &= " WHERE " & strCond
            ' With no explicit ORDER BY, rows come sorted by the DALCONF key fields.
            strSQL &= " ORDER BY " & CStr(IIf(NTSCStr(strOrderBy).Trim <> "", strOrderBy, String.Join(", ", arCampi)))

            dttOut = oCld.OpenRecordsetParConn(strSQL, tipoDb, dbConn, aPar.ToArray)
            dttOut.TableName = strNomeTabella
            ' dsOut is ByRef, so a missing DataSet is created for the caller.
            If dsOut Is Nothing Then dsOut = New DataSet
            ' DataSet.Tables.Add throws on a duplicate table name, so an earlier read of the same
            ' table is dropped and replaced.
            If dsOut.Tables.Contains(strNomeTabella) Then dsOut.Tables.Remove(strNomeTabella)
            dsOut.Tables.Add(dttOut)
            Return True
        Catch ex As Exception
            ' strSQL holds whatever was built before the error, and is still empty when
            ' LeggiDalconf fails.
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Scrive le righe aggiunte, modificate e cancellate di dttTable (solo le colonne che la tabella
    ''' ha; la chiave e' quella di DALCONF, piu' codditt per le tabelle per ditta) e ne fa
    ''' AcceptChanges. Con strActLogProg scrive anche l'activity log di ogni riga.
    ''' </summary>
    Public Overridable Function ScriviTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dttTable As DataTable, ByVal strActLogProg As String,
                                                      ByVal strActLogNomOggLog As String, ByVal strActLogDesLog As String, Optional ByRef dbConn As DbConnection = Nothing) As Boolean
        Dim strSQL As String = ""
        Dim strNomeTab As String = "", strDescampo As String = "", strCampi As String = "", strWhere As String = "", strLog As String = "", strTipoOp As String = ""
        Dim tipoDb As DBTIPO = DBTIPO.DBAZI
        Dim bPerDitta As Boolean = False
        Dim arCampi() As String = Nothing, arTipi() As String = Nothing
        Dim lChiavi As List(Of String)
        Dim aPar As List(Of Object)
        Dim dttStru As DataTable = Nothing
        Try
            If Not LeggiDalconf(strNomeTabella, strNomeTab, tipoDb, bPerDitta, arCampi, arTipi, strDescampo) Then Throw ErrDalconf(strNomeTabella)
            ' Only the real table's column layout is read here; it filters out dttTable columns
            ' the table lacks and shows whether codditt exists.
            GetTableStructure(strNomeTab, tipoDb = DBTIPO.DBPRC, dttStru, dbConn)
            lChiavi = New List(Of String)(arCampi)
            ' codditt becomes the first key of per-company tables, even though DALCONF lists only
            ' the other keys.
            If dttStru.Columns.Contains("codditt") And Not lChiavi.Contains("codditt") Then lChiavi.Insert(0, "codditt")

            ' Each changed row becomes its own statement, and its parameters are numbered from @p0
            ' again.
            For Each dtr As DataRow In dttTable.Rows
                aPar = New List(Of Object)
                strCampi = "" : strWhere = "" : strLog = ""
                Select Case dtr.RowState
                    ' INSERT takes every dttTable column the table has. When dttTable lacks
                    ' codditt, it is appended with strDitta. For example, columns a and b give
                    ' "(a, b, codditt)" with three parameters.
                    Case DataRowState.Added
                        For Each dtcCol As DataColumn In dttTable.Columns
                            If dttStru.Columns.Contains(dtcCol.ColumnName) Then
                                strCampi &= CStr(IIf(strCampi = "", "", ", ")) & dtcCol.ColumnName
                                aPar.Add(ParValore(dtr(dtcCol), tipoDb))
                            End If
                        Next
                        If dttStru.Columns.Contains("codditt") And Not dttTable.Columns.Contains("codditt") Then
                            strCampi &= ", codditt"
                            aPar.Add(strDitta)
                        End If
                        strSQL = "INSERT INTO " & strNomeTab & " (" & strCampi & ") VALUES (" & SegnaPar(aPar.Count) & ")"
                        strTipoOp = "I"
                    Case DataRowState.Modified
                        For Each dtcCol As DataColumn In dttTable.Columns
                            ' Key columns are never put in SET. The lowercased column name is
                            ' compared with the key names as they were read.
                            If dttStru.Columns.Contains(dtcCol.ColumnName) And Not lChiavi.Contains(dtcCol.ColumnName.ToLower) Then
                                strCampi &= CStr(IIf(strCampi = "", "", ", ")) & dtcCol.ColumnName & " = @p" & aPar.Count.ToString
                                aPar.Add(ParValore(dtr(dtcCol), tipoDb))
                            End If
                        Next
                        ' A modified row with no writable non-key column is skipped entirely:
                        ' nothing runs and no activity log is written.
                        If strCampi = "" Then Continue For
                        strSQL = "UPDATE " & strNomeTab & " SET " & strCampi
                        strTipoOp = "A"
                    ' Deleted rows have no current values; their keys are read through the
                    ' Original version further down.
                    Case DataRowState.Deleted
                        strSQL = "DELETE FROM " & strNomeTab
                        strTipoOp = "C"
                    ' Unchanged and detached rows are not written.
                    Case Else
                        Continue For
                End Select

                'Chiave (valori originali se la riga e' modificata o cancellata): nel log e, tranne che per l'inserimento, nella WHERE
                For Each strChiave As String In lChiavi
                    ' A key column missing from dttTable takes strDitta; this covers codditt for
                    ' tables kept without that column.
                    Dim oVal As Object = strDitta
                    ' Modified and deleted rows use the original key, so a row whose key was
                    ' edited still finds its stored record; inserts use the current value.
                    If dttTable.Columns.Contains(strChiave) Then oVal = dtr(strChiave, If(strTipoOp = "I", DataRowVersion.Default, DataRowVersion.Original))
                    ' strLog gets the key as literal SQL text for the activity log, for inserts
                    ' too.
                    strLog &= CStr(IIf(strLog = "", " WHERE ", " AND ")) & strChiave & " = " & ValSQL(oVal, oVal.GetType)
                    ' Insert keys are already among the VALUES, so no WHERE is built for them.
                    If strTipoOp = "I" Then Continue For
                    ' WHERE parameters continue after the SET ones. For example, two set fields
                    ' and keys codditt and k give "SET x = @p0, y = @p1 WHERE codditt = @p2 AND k
                    ' = @p3".
                    strWhere &= CStr(IIf(strWhere = "", " WHERE ", " AND ")) & strChiave & " = @p" & aPar.Count.ToString
                    aPar.Add(ParValore(oVal, tipoDb))
                Next
                strSQL &= strWhere

                oCld.ExecuteParConn(strSQL, tipoDb, dbConn, aPar.ToArray)
                ' The activity log is written per row, only after that row's statement has run.
                If NTSCStr(strActLogProg) <> "" Then ScriviActLog(strDitta, strActLogProg, strActLogNomOggLog, strNomeTab, strLog, strTipoOp, "D", strActLogDesLog, False)
            Next
            ' AcceptChanges is reached only when every row succeeded. After an exception, rows
            ' already executed keep their Added, Modified or Deleted state.
            dttTable.AcceptChanges()
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Vero se strNomeTabella ha la riga con chiave strCodice (ultimo campo chiave di DALCONF; i
    ''' campi chiave precedenti, se la chiave e' composta, da strFilter1..3 quando indicati) nella
    ''' ditta strCodditt per le tabelle per ditta. Restituisce la riga in dttTable e la descrizione in strDescampo.
    ''' </summary>
    Public Overridable Function ValCodiceDb(ByVal strCodice As String, ByVal strCodditt As String, ByVal strNomeTabella As String, ByVal strTipoCod As String,
                                            ByRef strDescampo As String, ByRef dttTable As DataTable, ByVal strFilter1 As String, ByVal strFilter2 As String,
                                            ByVal strFilter3 As String, ByVal dbConn As DbConnection) As Boolean
        Dim strSQL As String = ""
        Dim strNomeTab As String = "", strCampoDes As String = "", strCond As String = ""
        Dim tipoDb As DBTIPO = DBTIPO.DBAZI
        Dim bPerDitta As Boolean = False
        Dim arCampi() As String = Nothing, arTipi() As String = Nothing
        ' Only three filter values exist, so at most the first three non-last key fields can be
        ' constrained.
        Dim arValori() As String = {strFilter1, strFilter2, strFilter3}
        Dim aPar As New List(Of Object)
        Dim i As Integer = 0
        Try
            If Not LeggiDalconf(strNomeTabella, strNomeTab, tipoDb, bPerDitta, arCampi, arTipi, strCampoDes) Then Throw ErrDalconf(strNomeTabella)

            If bPerDitta Then
                strCond = "codditt = @p0"
                aPar.Add(strCodditt)
            End If
            ' The last key field always gets strCodice with type strTipoCod. Earlier fields get
            ' their filter only when it is non-empty, typed from arTipi (or "S"). For example,
            ' keys a, b, c on a per-company table, with strFilter1 "X" and strFilter2 empty, give
            ' "codditt = @p0 AND a = @p1 AND c = @p2".
            For i = 0 To arCampi.Length - 1
                Dim strVal As String = strCodice
                Dim strTipo As String = strTipoCod
                If i < arCampi.Length - 1 Then
                    If i > 2 OrElse NTSCStr(arValori(i)) = "" Then Continue For
                    strVal = arValori(i)
                    strTipo = CStr(IIf(i < arTipi.Length, arTipi(i), "S"))
                End If
                strCond &= CStr(IIf(strCond = "", "", " AND ")) & arCampi(i) & " = @p" & aPar.Count.ToString
                ' A type of "N" passes the value as a decimal; every other type passes the string.
                If strTipo.ToUpper = "N" Then aPar.Add(NTSCDec(strVal)) Else aPar.Add(strVal)
            Next

            strSQL = "SELECT * FROM " & strNomeTab & " WHERE " & strCond
            dttTable = oCld.OpenRecordsetParConn(strSQL, tipoDb, dbConn, aPar.ToArray)
            ' strDescampo is cleared before the row check, so a False result leaves it empty while
            ' dttTable holds the empty result.
            strDescampo = ""
            If dttTable.Rows.Count = 0 Then Return False
            ' The description is taken from the first row only if the DALCONF description field is
            ' among the returned columns.
            If dttTable.Columns.Contains(strCampoDes) Then strDescampo = NTSCStr(dttTable.Rows(0)(strCampoDes))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Tabella vuota con le colonne di strTabella (in un DataSet, come la da' OpenRecordset).</summary>
    Public Overridable Function GetTableStructure(ByVal strTabella As String, ByVal bArcproc As Boolean, ByRef dttOut As DataTable, Optional ByVal dbConn As DbConnection = Nothing) As Boolean
        ' "1 = 0" matches no rows, so only the column schema comes back.
        Dim strSQL As String = "SELECT * FROM " & strTabella & " WHERE 1 = 0"
        Try
            dttOut = oCld.OpenRecordset(strSQL, CType(IIf(bArcproc, DBTIPO.DBPRC, DBTIPO.DBAZI), DBTIPO), dbConn)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Mette come DefaultValue delle colonne di ds.Tables(strDataTableName) i default letterali che le
    ''' colonne di strTableName hanno nel database (tenuti in oApp.DSTableDefaultValue).
    ''' </summary>
    Public Overridable Function SetTableDefaultValueFromDB(ByVal strTableName As String, ByVal strDataTableName As String, ByRef ds As DataSet, ByVal bArcproc As Boolean) As Boolean
        Dim strSQL As String = ""
        ' The cache key joins the uppercase table name with the database, e.g. "MYTAB|DBPRC". Each
        ' table and database pair is queried once, and the result is kept in
        ' oApp.DSTableDefaultValue for later calls.
        Dim strCache As String = strTableName.ToUpper & CStr(IIf(bArcproc, "|DBPRC", "|DBAZI"))
        Dim tipoDb As DBTIPO = CType(IIf(bArcproc, DBTIPO.DBPRC, DBTIPO.DBAZI), DBTIPO)
        Dim dttDef As DataTable = Nothing
        Dim dtcCol As DataColumn = Nothing
        Try
            If oApp.DSTableDefaultValue.Tables.Contains(strCache) Then
                dttDef = oApp.DSTableDefaultValue.Tables(strCache)
            Else
                If CType(IIf(bArcproc, oApp.DbAp.Tipo, oApp.Db.Tipo), String) = "SQLServer" Then
                    strSQL = "SELECT COLUMN_NAME AS name, COLUMN_DEFAULT AS dflt_value FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @p0"
                Else
                    strSQL = "SELECT name, dflt_value FROM pragma_table_info(@p0)"
                End If
                dttDef = oCld.OpenRecordsetPar(strSQL, tipoDb, strTableName.ToLower)
                dttDef.TableName = strCache
                oApp.DSTableDefaultValue.Tables.Add(dttDef)
            End If

            For Each dtr As DataRow In dttDef.Rows
                ' DataColumnCollection returns Nothing for an unknown name, so database columns
                ' missing from the DataTable are skipped.
                dtcCol = ds.Tables(strDataTableName).Columns(NTSCStr(dtr("name")))
                If dtcCol Is Nothing Then Continue For
                Dim strDef As String = NTSCStr(dtr("dflt_value")).Trim
                ' Outer parentheses are peeled repeatedly, so "((0))" becomes "0" and "('abc')"
                ' becomes "'abc'".
                Do While strDef.StartsWith("(") And strDef.EndsWith(")")
                    strDef = strDef.Substring(1, strDef.Length - 2).Trim
                Loop
                ' The N prefix of a Unicode literal is dropped, so "N'x'" is handled like "'x'".
                If strDef.StartsWith("N'") Then strDef = strDef.Substring(1)
                ' A quoted literal loses its quotes and doubled quotes become single, so "'it''s'"
                ' becomes "it's". The length check keeps a lone "'" from counting as both quotes.
                If strDef.Length >= 2 And strDef.StartsWith("'") And strDef.EndsWith("'") Then
                    strDef = strDef.Substring(1, strDef.Length - 2).Replace("''", "'")
                ElseIf Not IsNumeric(strDef) Then
                    Continue For 'NULL o funzioni (getdate() ...): nessun default fisso
                End If
                Try
                    ' The invariant culture makes "1.5" parse the same on any locale; the value
                    ' becomes the column's type before becoming its default.
                    dtcCol.DefaultValue = Convert.ChangeType(strDef, dtcCol.DataType, Globalization.CultureInfo.InvariantCulture)
                Catch
                    'un default non esprimibile nel tipo della colonna non si applica
                End Try
            Next
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' A table counts as per company when it has a codditt column. bPerDbAzienda False reads the
    ''' structure from the DBPRC database.
    ''' </summary>
    Public Overridable Function IsPerDitta(ByVal bPerDbAzienda As Boolean, ByVal strNomeTabella As String, ByVal dbConn As DbConnection) As Boolean
        Dim dttStru As DataTable = Nothing
        Try
            GetTableStructure(strNomeTabella, Not bPerDbAzienda, dttStru, dbConn)
            Return dttStru.Columns.Contains("codditt")
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Returns True with more than one company row. With exactly one, that code goes into
    ''' strCoddittaunica; with none, strCoddittaunica is left as passed.
    ''' </summary>
    Public Overridable Function IsDbMultiDitta(ByRef strCoddittaunica As String) As Boolean
        Dim dttDitte As DataTable = Nothing
        Try
            dttDitte = oCld.OpenRecordset("SELECT codditt FROM tabanaz", DBTIPO.DBAZI)
            If dttDitte.Rows.Count > 1 Then Return True
            If dttDitte.Rows.Count = 1 Then strCoddittaunica = NTSCStr(dttDitte.Rows(0)("codditt"))
            Return False
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region " Id di istanza delle tabelle di lavoro (colonna instid) "
    ''' <summary>Nuovo instid per strNomtab, registrato in tblinstid (nel database della tabella).</summary>
    Public Overridable Function GetTblInstId(ByVal strNomtab As String, ByVal bArcproc As Boolean, ByVal dbConn As DbConnection) As Integer
        Dim tipoDb As DBTIPO = CType(IIf(bArcproc, DBTIPO.DBPRC, DBTIPO.DBAZI), DBTIPO)
        Dim dttId As DataTable = Nothing
        Dim lId As Integer = 0
        Try
            ' The next id is the highest registered id plus one. Ids released by ResetTblInstId
            ' can be given out again: with 1, 2 and 3 registered, resetting 3 makes the next id 3.
            dttId = oCld.OpenRecordsetParConn("SELECT MAX(ti_instid) AS ti_instid FROM tblinstid WHERE ti_nomtab = @p0", tipoDb, dbConn, strNomtab.ToLower)
            If dttId.Rows.Count > 0 Then lId = NTSCInt(dttId.Rows(0)("ti_instid"))
            lId += 1
            ' The id is registered at once, so later calls for the same table see it in MAX.
            oCld.ExecuteParConn("INSERT INTO tblinstid (ti_nomtab, ti_instid) VALUES (@p0, @p1)", tipoDb, dbConn, strNomtab.ToLower, lId)
            Return lId
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Cancella le righe dell'istanza instid da strNomtab e ne libera l'id.</summary>
    Public Overridable Function ResetTblInstId(ByVal strNomtab As String, ByVal bArcproc As Boolean, ByVal instid As Integer) As Boolean
        Dim tipoDb As DBTIPO = CType(IIf(bArcproc, DBTIPO.DBPRC, DBTIPO.DBAZI), DBTIPO)
        Try
            ' The instance's rows are deleted from the work table before its id is unregistered;
            ' unlike GetTblInstId, both statements run without a caller connection.
            oCld.ExecutePar("DELETE FROM " & strNomtab & " WHERE instid = @p0", tipoDb, instid)
            oCld.ExecutePar("DELETE FROM tblinstid WHERE ti_nomtab = @p0 AND ti_instid = @p1", tipoDb, strNomtab.ToLower, instid)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region " Testo SQL "
    Public Overridable Function GetQueryInsertField(ByRef dttTabella As DataTable, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String,
                                                    ByVal strAliasPrefissoCampo As String, ByRef dttFieldAlias As DataTable) As String
        Try
            ' The field list comes from CampiQuery with codditt included. For example, prefix
            ' "ar_", alias "xx_" and counter "ar_id" turn columns codditt, ar_cod, xx_des, ar_id
            ' into "(codditt, ar_cod, ar_des)".
            Return "(" & String.Join(", ", CampiQuery(dttTabella, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, True).Values.ToArray) & ")"
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function GetQueryInsertValue(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String,
                                                    ByVal strAliasPrefissoCampo As String, ByRef dttFieldAlias As DataTable) As String
        Dim lValori As New List(Of String)
        Try
            ' Values come from the same CampiQuery selection as GetQueryInsertField, read from
            ' dtrRiga and written as literals by ValSQL.
            For Each dtcCol As DataColumn In CampiQuery(dttTabella, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, True).Keys
                lValori.Add(ValSQL(dtrRiga(dtcCol.ColumnName), dtcCol.DataType))
            Next
            Return "(" & String.Join(", ", lValori.ToArray) & ")"
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function GetQueryUpdate(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String,
                                               ByVal strAliasPrefissoCampo As String, ByRef dttFieldAlias As DataTable) As String
        Dim lValori As New List(Of String)
        Try
            ' No codditt and no WHERE are produced; only "field = literal" pairs for the prefixed
            ' and aliased columns.
            For Each kv As KeyValuePair(Of DataColumn, String) In CampiQuery(dttTabella, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, False)
                lValori.Add(kv.Value & " = " & ValSQL(dtrRiga(kv.Key.ColumnName), kv.Key.DataType))
            Next
            Return String.Join(", ", lValori.ToArray)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Colonne di dttTabella da scrivere, con il nome del campo: quelle col prefisso (e codditt se
    ''' bConDitta), tranne il contatore; quelle col prefisso alias prendono il prefisso vero.
    ''' </summary>
    Private Function CampiQuery(ByVal dttTabella As DataTable, ByVal strPrefisso As String, ByVal strCounter As String, ByVal strAlias As String,
                                ByVal bConDitta As Boolean) As Dictionary(Of DataColumn, String)
        Dim dicOut As New Dictionary(Of DataColumn, String)
        For Each dtcCol As DataColumn In dttTabella.Columns
            Dim strNome As String = dtcCol.ColumnName
            ' The counter column is excluded first, even when it carries the prefix.
            If NTSCStr(strCounter) <> "" AndAlso strNome.ToLower = strCounter.ToLower Then Continue For
            If strNome.ToLower = "codditt" Then
                If bConDitta Then dicOut.Add(dtcCol, strNome)
            ElseIf strNome.StartsWith(strPrefisso, StringComparison.OrdinalIgnoreCase) Then
                dicOut.Add(dtcCol, strNome)
            ElseIf NTSCStr(strAlias) <> "" AndAlso strNome.StartsWith(strAlias, StringComparison.OrdinalIgnoreCase) Then
                ' An aliased column is written under the real prefix: with alias "xx_" and prefix
                ' "ar_", "xx_des" becomes "ar_des".
                dicOut.Add(dtcCol, strPrefisso & strNome.Substring(strAlias.Length))
            End If
        Next
        Return dicOut
    End Function

    'Letterale SQL del valore, con le funzioni di CLN__STD
    Protected Function ValSQL(ByVal oVal As Object, ByVal tipo As Type) As String
        ' The declared column type picks the literal form, not the runtime type of oVal; null and
        ' DBNull always become NULL.
        If oVal Is Nothing OrElse oVal Is DBNull.Value Then Return "NULL"
        If tipo Is GetType(String) OrElse tipo Is GetType(Char) OrElse tipo Is GetType(Guid) Then Return CStrSQL(oVal.ToString)
        If tipo Is GetType(DateTime) Then
            ' A date with no time of day uses the date-only form, otherwise the date-and-time
            ' form.
            If CDate(oVal).TimeOfDay.Ticks = 0 Then Return CDataSQL(CDate(oVal))
            Return CDataOraSQL(CDate(oVal))
        End If
        If tipo Is GetType(Boolean) Then Return CStr(IIf(CBool(oVal), "1", "0"))
        ' Floating types go through CDec, so a Double outside Decimal range throws here.
        If tipo Is GetType(Decimal) OrElse tipo Is GetType(Double) OrElse tipo Is GetType(Single) Then Return CDblSQL(CDec(oVal))
        ' Any remaining numeric value is written with invariant formatting, so the decimal
        ' separator is always a point.
        If IsNumeric(oVal) Then Return CDec(oVal).ToString(Globalization.CultureInfo.InvariantCulture)
        Return CStrSQL(oVal.ToString)
    End Function

    'Valore di parametro: le date come le vuole ParData
    Protected Function ParValore(ByVal oVal As Object, ByVal tipoDb As DBTIPO) As Object
        ' Dates go through ParData, flagged when they carry a time of day; every other value is
        ' passed through as is.
        If TypeOf oVal Is DateTime Then Return oCld.ParData(CDate(oVal), tipoDb, CDate(oVal).TimeOfDay.Ticks <> 0)
        Return oVal
    End Function

    ''' <summary>Where scritta in T-SQL nella forma del database azienda (SQLite: ParseSql).</summary>
    Public Overridable Function TraduciWhere(ByVal strQuery As String, ByRef strSQL As String) As Boolean
        Try
            ' Only the company database type is checked: SQL Server keeps the T-SQL text, and
            ' anything else goes through ParseSql for SQLite.
            If oApp.Db.Tipo = "SQLServer" Then
                strSQL = strQuery
            Else
                strSQL = ParseSql(strQuery, CLA__DBAS.TipoDB.SQLite)
            End If
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Elenco delle ditte del gruppo (separate da ; o ,) come lista di letterali per una IN (...);
    ''' senza gruppo la sola ditta strDitta.
    ''' </summary>
    Public Overridable Function CorreggiFiltroDitteGruppoPerQuery(ByVal strDitta As String, ByVal strFiltroDitteGruppo As String) As String
        Dim lDitte As New List(Of String)
        Try
            ' Pieces are split on ; and , then trimmed of spaces and single quotes, and empty
            ' pieces are dropped. For example, "'A'; B," gives CStrSQL("A") and CStrSQL("B")
            ' joined by ", ".
            For Each strD As String In NTSCStr(strFiltroDitteGruppo).Split(New Char() {";"c, ","c})
                strD = strD.Trim.Trim("'"c).Trim
                If strD <> "" Then lDitte.Add(CStrSQL(strD))
            Next
            ' When no company remains after splitting, the list is just strDitta.
            If lDitte.Count = 0 Then lDitte.Add(CStrSQL(strDitta))
            Return String.Join(", ", lDitte.ToArray)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
#End Region

End Class
