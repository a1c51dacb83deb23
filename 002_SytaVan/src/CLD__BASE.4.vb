Imports System.Text
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Data.Common

Partial Public Class CLD__BASE
    Inherits MarshalByRefObject

#Region "Proprieta'"

#End Region

#Region "Metodi Classe"
    ''' <summary>
    ''' Gives the rest of the program one entry point for database work: company settings, opening
    ''' connections, reading query results and running commands. Settings calls pass straight to
    ''' oLbBase. OpenRecordset and Execute go through private workers that borrow a connection from
    ''' the caller or get one from ApriDB_P. ApriDB_P picks SqlClient or a SQLite provider from the
    ''' configured Tipo, and when oApp.DBKeepAlive is on it caches one open connection per database
    ''' kind in oApp_P. Each worker rewrites the query for its provider, attaches the open
    ''' transaction, timeout and optional query log, and closes only connections it opened itself
    ''' when keep-alive is off. Failures are rethrown as NTSException built by GestError.
    ''' </summary>
    Public Overridable Function GetSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, _
                                  ByVal strLiv3 As String, ByVal strTipoDoc As String, _
                                  ByRef dttOut As System.Data.DataTable) As Boolean
        Try
            Return oLbBase.GetSettingBusDitt(strDitta, strLiv1, strLiv2, strLiv3, strTipoDoc, dttOut)
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Fills in the current company from oApp_P.Ditta and routes through the overridable
    ''' SaveSettingBusDitt, so an override of that method also covers this overload.
    ''' </summary>
    Public Overridable Function SaveSettingBus(ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, _
                                  ByVal strNomProp As String, ByVal strIn As String, ByVal strTipoDoc As String, _
                                  ByVal strDipNomOp As String, ByVal strDipAz As String, ByVal strDipTipDoc As String) As Boolean
        Try
            Return SaveSettingBusDitt(oApp_P.Ditta, strLiv1, strLiv2, strLiv3, strNomProp, strIn, strTipoDoc, strDipNomOp, strDipAz, strDipTipDoc)
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Only delegates to oLbBase; any exception from it is wrapped into an NTSException.
    ''' </summary>
    Public Overridable Function SaveSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, _
                                  ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strIn As String, ByVal strTipoDoc As String, _
                                  ByVal strDipNomOp As String, ByVal strDipAz As String, ByVal strDipTipDoc As String) As Boolean
        Try
            Return oLbBase.SaveSettingBusDitt(strDitta, strLiv1, strLiv2, strLiv3, strNomProp, strIn, strTipoDoc, strDipNomOp, strDipAz, strDipTipDoc)
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Passes a literal for the ByRef description, so the "Desint." marker computed by the full
    ''' overload is thrown away here.
    ''' </summary>
    Public Overridable Function TestConnessione(ByVal tipoDb As CLE__APP.DBTIPO, ByRef dMillisecond As Decimal) As Boolean
        Return TestConnessione(tipoDb, dMillisecond, "")
    End Function

    ''' <summary>
    ''' Times only the connection open, then reads the description of a user table named release to
    ''' fill strDescr. Returns True or throws; it never returns False.
    ''' </summary>
    Public Overridable Function TestConnessione(ByVal tipoDb As CLE__APP.DBTIPO, ByRef dMillisecond As Decimal, ByRef strDescr As String) As Boolean
        Dim dtaIni As DateTime = Nothing
        Dim dtaFin As DateTime = Nothing
        Dim dbConn As DbConnection = Nothing
        Dim factoryOut As DbProviderFactory = Nothing
        Dim dttOut As New DataTable()

        Dim strQuery As String = ""
        Dim strDb As String = ""

        Try
            strDescr = ""  'serve per la Downgrade
            ' Setting these first means a caller that catches the exception still sees an empty
            ' description and -1 milliseconds when opening fails.
            dMillisecond = -1

            ' With keep-alive on and a live cached connection, ApriDB_P returns at once, so the
            ' measured time is close to zero rather than a real connect time.
            dtaIni = DateTime.Now

            dbConn = ApriDB_P(tipoDb, factoryOut)

            dtaFin = DateTime.Now
            dMillisecond = CType(dtaFin.Subtract(dtaIni).TotalMilliseconds, Decimal)

            ' Uses SQL Server catalog views: the table must be a user table (type 'U', not shipped
            ' by Microsoft) named release, and value is its MS_Description extended property,
            ' which is NULL when no such property exists.
            strQuery = "SELECT sys.objects.name as table_name, value  " & _
                       "FROM sys.objects LEFT JOIN sys.extended_properties ON sys.objects.object_id = sys.extended_properties.major_id  " & _
                       "AND sys.objects.parent_object_id = sys.extended_properties.minor_id  " & _
                       "AND sys.extended_properties.name = 'MS_Description' " & _
                       "WHERE sys.objects.type = 'U' AND is_ms_shipped = 0 AND sys.objects.name = 'release'"

            dttOut = OpenRecordset(strQuery, tipoDb)
            ' strDescr becomes "Desint." only when the trimmed description is exactly "Release".
            ' No row, a NULL value or any other text leaves it empty.
            If dttOut.Rows.Count > 0 Then
                If NTSCStr(dttOut.Rows(0).Item("value")).Trim = "Release" Then strDescr = "Desint."
            End If

            ' With keep-alive on, the connection stays open because it is the one cached in oApp_P
            ' for later calls.
            If Not oApp.DBKeepAlive Then
                dbConn.Close()
                dbConn = Nothing
            End If
            Return True
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Any failure, including the NTSException raised by ApriDB_P, is replaced by a bare
    ''' ArgumentException, so the original message does not reach the caller.
    ''' </summary>
    Public Overridable Function ApriDB(Optional ByVal tipoDb As CLE__APP.DBTIPO = CLE__APP.DBTIPO.DBAZI) As DbConnection
        Try
            Return ApriDB_P(tipoDb)
        Catch e As Exception
            Throw New ArgumentException()
        End Try
    End Function

    Public Overridable Function ApriDB(ByVal tipoDb As CLE__APP.DBTIPO, ByRef FactoryOut As DbProviderFactory) As DbConnection
        Try
            Return ApriDB_P(tipoDb, FactoryOut)
        Catch e As Exception
            Throw New ArgumentException()
        End Try
    End Function

    ''' <summary>
    ''' Returns an open connection for the requested database. With keep-alive on, it first tries
    ''' the cached one, otherwise it builds a provider connection from oApp_P settings, opens it,
    ''' tunes SQLite and caches it. FactoryOut is passed through untouched.
    ''' </summary>
    Public Function ApriDB_P(ByVal tipoDb As CLE__APP.DBTIPO, Optional ByRef FactoryOut As DbProviderFactory = Nothing) As DbConnection
        Dim dbConn As DbConnection = Nothing
        Dim strTipo As String = ""

        Try
            'Se serve la tento di ritornare...
            'N.B.: Un'altro metodo potrebbe essere quello di fare un
            '      AddHandler dbConn.StateChange() e in pratica vedere
            '      ogni volta se lo stato cambia, e nel caso effettuo la new SQLConnection
            If oApp.DBKeepAlive Then
                'Qui verifico se la connessione e' aperta...perche' se non e' aperta non la ritorno
                'cosi' da costringere ad aprire una nuova connessione...
                Select Case tipoDb
                    ' Any state other than Closed, for example Open or Broken, returns the cached
                    ' object as is. A Closed one is dropped so that a new connection is opened
                    ' below and stored in its place.
                    Case CLE__APP.DBTIPO.DBAZI
                        If Not oApp_P.Db.dbConn Is Nothing Then
                            If Not oApp_P.Db.dbConn.State = ConnectionState.Closed Then
                                dbConn = oApp_P.Db.dbConn
                                Return dbConn
                            Else
                                oApp_P.Db.dbConn = Nothing
                            End If
                        End If
                    Case CLE__APP.DBTIPO.DBPRC
                        If Not oApp_P.DbAp.dbConn Is Nothing Then
                            If Not oApp_P.DbAp.dbConn.State = ConnectionState.Closed Then
                                dbConn = oApp_P.DbAp.dbConn
                                Return dbConn
                            Else
                                oApp_P.DbAp.dbConn = Nothing
                            End If
                        End If
                End Select
            End If

            ' Every tipoDb other than DBAZI takes the application database settings, even though
            ' the cache lookup above covers only DBAZI and DBPRC.
            If tipoDb = CLE__APP.DBTIPO.DBAZI Then  'Db principale
                strTipo = oApp_P.Db.Tipo
            Else                                 'Db applicativo
                strTipo = oApp_P.DbAp.Tipo
            End If

            ' The comparison is exact and case-sensitive; any other Tipo value, including an empty
            ' one, falls through to SQLite.
            If strTipo = "SQLServer" Then
                dbConn = New SqlConnection()
            Else
                If IOS Or ANDROID Then
                    ' The provider assembly is loaded by file name at run time. GetType throws if
                    ' the type is missing and ignores case in the type name.
                    dbConn = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll").GetType("Mono.Data.Sqlite.SqliteConnection", True, True)), DbConnection)
                Else
                    dbConn = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("System.Data.SQLite.dll").GetType("System.Data.SQLite.SQLiteConnection", True, True)), DbConnection)
                End If
            End If

            If tipoDb = CLE__APP.DBTIPO.DBAZI Then  'Apro connessione db principale
                dbConn.ConnectionString = oApp_P.Db.Connect
            Else                                 'Apro connessione db applicativo
                dbConn.ConnectionString = oApp_P.DbAp.Connect
            End If

            ' A bad connection string or an unreachable server throws here and is wrapped by the
            ' Catch below; nothing has been cached yet at that point.
            dbConn.Open()

            'Setto la connessione in modo da lasciare alla pari il ritorno dal server anche se non interamente persistente (l'OS provvedera' a scaricare i dati sul disco...)
            If strTipo <> "SQLServer" Then
                ' Passing dbConn makes Execute use this connection rather than call ApriDB_P
                ' again, and Execute never closes a connection it was given. Synchronous level 1
                ' is SQLite's NORMAL mode.
                Execute("PRAGMA synchronous = 1;", tipoDb, dbConn)
            End If

            'Memorizzo la connessione...
            If oApp.DBKeepAlive Then
                Select Case tipoDb
                    Case CLE__APP.DBTIPO.DBAZI
                        oApp_P.Db.dbConn = dbConn
                    Case CLE__APP.DBTIPO.DBPRC
                        oApp_P.DbAp.dbConn = dbConn
                End Select
            End If

            Return dbConn
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Closes only the main database connection; the application database connection is left alone.
    ''' A failing Close is ignored, and the reference is cleared either way, so the next ApriDB_P
    ''' opens a new one.
    ''' </summary>
    Public Overridable Sub ChiudiDB()
        'Chiudo la connessione del db principale, se presente
        If oApp.Db.dbConn Is Nothing Then Exit Sub

        Try
            oApp.Db.dbConn.Close()
        Catch ex As Exception

        End Try

        oApp.Db.dbConn = Nothing
    End Sub

    ''' <summary>
    ''' Always uses a new DataSet with table name "Tab1", so index 0 is the table just filled.
    ''' </summary>
    Public Overridable Function OpenRecordset(ByVal strQuery As String, Optional ByVal tipoDb As CLE__APP.DBTIPO = CLE__APP.DBTIPO.DBAZI, Optional ByVal dbConn As DbConnection = Nothing) As DataTable
        Dim dsOut As New DataSet

        Try
            OpenRecordset_P(strQuery, tipoDb, "Tab1", dsOut, dbConn)
            Return dsOut.Tables(0)
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, strQuery, oApp_P.InfoError, "", False))
        Finally
            dsOut.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passing an existing dsOut lets several queries gather their tables in one DataSet. Because
    ''' dsOut is ByRef, a caller that passes Nothing gets back the DataSet created inside.
    ''' </summary>
    Public Overridable Function OpenRecordset(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO,
                                                       ByVal strNomeTabella As String,
                                                       Optional ByRef dsOut As DataSet = Nothing,
                                                       Optional ByVal dbConn As DbConnection = Nothing) As DataSet
        Try
            Return OpenRecordset_P(strQuery, tipoDb, strNomeTabella, dsOut, dbConn)
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, strQuery, oApp_P.InfoError, "", False))
        End Try
    End Function


    ''' <summary>
    ''' Shared worker for both OpenRecordset overloads: open or borrow a connection, build a
    ''' provider command, fill dsOut, rename and lowercase the new table, then close and log as
    ''' needed.
    ''' </summary>
    Private Function OpenRecordset_P(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO,
                                     ByVal strNomeTabella As String,
                                     Optional ByRef dsOut As DataSet = Nothing,
                                     Optional ByVal dbConn As DbConnection = Nothing) As DataSet

        Dim bChiudiConnesione As Boolean
        Dim dbProvFactory As DbProviderFactory = Nothing

        If dsOut Is Nothing Then dsOut = New DataSet()

        Dim sqlAdattatore As DbDataAdapter = Nothing
        Dim sqlComando As DbCommand = Nothing
        bChiudiConnesione = True
        Dim nIndex As Integer = 0

        Dim strTipo As String = ""
        Try
            ' A connection supplied by the caller stays owned by the caller and is never closed
            ' here.
            If Not dbConn Is Nothing Then bChiudiConnesione = False

            ' The query is logged before the connection opens, so it is recorded even when opening
            ' or running it fails.
            If LogUltimeQueryAbilitato() Then ScriviFile(strQuery, tipoDb, strNomeTabella)

            'Prendo Data e ora corrente prima dell'apertura della connessione...
            Dim dtaQueryIni As DateTime = DateTime.Now

            ' Two timestamps split connection time (dtaQueryIni to dtaQueryEse) from query time
            ' (dtaQueryEse to the end) for the log below.
            If dbConn Is Nothing Then
                dbConn = ApriDB_P(tipoDb, dbProvFactory)
            Else

            End If

            'Prendo Data e ora corrente subito dopo l'apertura della connessione, prima dell'esecuzione della query...
            Dim dtaQueryEse As DateTime = DateTime.Now

            'Se stringa nulla esco...
            If strQuery = "" Then Exit Function

            If tipoDb = CLE__APP.DBTIPO.DBAZI Then  'Db principale
                strTipo = oApp_P.Db.Tipo
            Else                                 'Db applicativo
                strTipo = oApp_P.DbAp.Tipo
            End If

            ' The second ParseSqlUnicode argument is True only for the application database
            ' (DBPRC).
            If strTipo = "SQLServer" Then
                'Sostituisce i caratteri accentati in solo ANSI (problema del default_language  sql server)
                strQuery = ParseSqlUnicode(strQuery, tipoDb = CLE__APP.DBTIPO.DBPRC)
                sqlComando = New SqlCommand()
            Else
                If IOS Or ANDROID Then
                    sqlComando = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll").GetType("Mono.Data.Sqlite.SqliteCommand", True, True)), DbCommand)
                Else
                    sqlComando = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("System.Data.SQLite.dll").GetType("System.Data.SQLite.SQLiteCommand", True, True)), DbCommand)
                End If
            End If

            sqlComando.Connection = dbConn

            'Imposto Transazione (solo sulla connessione che la tiene)
            If IsInTrans AndAlso traDb.Connection Is dbConn Then sqlComando.Transaction = traDb

            If tipoDb = CLE__APP.DBTIPO.DBAZI Then  'Db principale
                sqlComando.CommandTimeout = oApp.Db.QueryTimeOut
            Else                                 'Db applicativo
                sqlComando.CommandTimeout = oApp.DbAp.QueryTimeOut
            End If

            ' The isolation statement runs as its own command on the same connection before the
            ' query. On SQL Server this setting lasts for the session, so with keep-alive it also
            ' applies to later commands on the cached connection.
            If strTipo = "SQLServer" Then
                If SET_TRANSACTION_ISOLATION_LEVEL_READ_UNCOMMITTED Then
                    sqlComando.CommandText = "SET TRANSACTION ISOLATION LEVEL read uncommitted"
                    sqlComando.ExecuteNonQuery()
                End If

                sqlComando.CommandText = strQuery
                sqlAdattatore = New SqlDataAdapter()
            Else
                ' On SQLite the query text is passed through ParseSql for TipoDB.SQLite before it
                ' is run.
                strQuery = ParseSql(strQuery, CLA__DBAS.TipoDB.SQLite)
                sqlComando.CommandText = strQuery
                If IOS Or ANDROID Then
                    sqlAdattatore = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll").GetType("Mono.Data.Sqlite.SqliteDataAdapter", True, True)), DbDataAdapter)
                Else
                    sqlAdattatore = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("System.Data.SQLite.dll").GetType("System.Data.SQLite.SQLiteDataAdapter", True, True)), DbDataAdapter)
                End If
            End If

            sqlAdattatore.SelectCommand = sqlComando '  registra il comando di selezione di dati

            'Ho verificato che c'e' un problema nell'utilizzare la Fill del sqlAdattatore sotto android...
            'Sostituisco la Fill con implementazione compatibile. (30/01/2020)
            If ANDROID Then
                If dsOut.Tables.Contains(strNomeTabella) Then dsOut.Tables.Remove(strNomeTabella)
                Dim dttOut As New DataTable()
                FillDatatable(sqlAdattatore.SelectCommand, dttOut)
                dsOut.Tables.Add(dttOut)
            Else
                ' Fill appends the result table to dsOut. The next line assumes the filled table
                ' is the last one in the collection.
                sqlAdattatore.Fill(dsOut)
            End If

            dsOut.Tables(dsOut.Tables.Count - 1).TableName = strNomeTabella

            'Chiudo solo se serve ...
            If bChiudiConnesione And Not oApp.DBKeepAlive Then dbConn.Close()

            If LogUltimeQueryAbilitato() Then
                Dim nMsEsecuzione As Integer
                Dim nMsApertura As Integer
                Dim dtaFin As DateTime = DateTime.Now
                ' TimeSpan milliseconds are Double and are rounded into Integer. For example, 300
                ' ms to open and 40 ms to run gives a line starting with "*** " and showing
                ' "300/40", because either value above 250 adds the marker.
                nMsEsecuzione = dtaFin.Subtract(dtaQueryEse).TotalMilliseconds()
                nMsApertura = dtaQueryEse.Subtract(dtaQueryIni).TotalMilliseconds()
                Dim sb As New StringBuilder(150)
                If nMsEsecuzione > 250 OrElse nMsApertura > 250 Then sb.Append("*** ")
                sb.Append("          TEMPO IMPIEGATO apertura connessione/esecuzione query (in millisec): ")
                sb.Append(nMsApertura)
                sb.Append("/")
                sb.Append(nMsEsecuzione)
                sb.Append(" - Record prelevati: ")
                sb.Append(dsOut.Tables(dsOut.Tables.Count - 1).Rows.Count())
                ScriviFile(sb.ToString(), tipoDb, strNomeTabella)
                sb.Length = 0
            End If

            ' Column names are lowercased, so a column returned as CodDitt is read by callers as
            ' "codditt".
            For nIndex = 0 To dsOut.Tables(strNomeTabella).Columns.Count - 1
                dsOut.Tables(strNomeTabella).Columns(nIndex).ColumnName = dsOut.Tables(strNomeTabella).Columns(nIndex).ColumnName.ToLower
            Next

            Return dsOut
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, strQuery, oApp_P.InfoError, "", False))
        Finally
            ' The Dispose calls are wrapped because sqlComando or sqlAdattatore is still Nothing
            ' when the method leaves early, as on an empty query or a failed open.
            If bChiudiConnesione Then bChiudiConnesione = False
            dbProvFactory = Nothing

            Try
                sqlComando.Dispose()
            Catch
            End Try
            sqlComando = Nothing

            Try
                sqlAdattatore.Dispose()
            Catch
            End Try
            sqlAdattatore = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Come alternativa a SQLiteDataAdapter.Fill(dsOut), per motivo di incompatibilita' dello stesso con ANDROID.
    ''' </summary>
    Private Sub FillDatatable(ByVal command As IDbCommand, ByVal dttOut As DataTable)
        ' Builds the columns from the reader's names and field types, then copies each row value
        ' by value. BeginLoadData and EndLoadData pause notifications, index upkeep and constraint
        ' checks during the load.
        Dim i As Integer = 0
        Try
            Dim dataReader = command.ExecuteReader()
            Dim columnCount = dataReader.FieldCount
            For i = 0 To columnCount - 1
                dttOut.Columns.Add(dataReader.GetName(i), dataReader.GetFieldType(i))
            Next

            dttOut.BeginLoadData()
            While dataReader.Read()
                dttOut.Rows.Add(dttOut.NewRow())
                For i = 0 To columnCount - 1
                    dttOut.Rows(dttOut.Rows.Count - 1).Item(i) = dataReader(i)
                Next
            End While
            dttOut.EndLoadData()
            dataReader.Close()
            dataReader.Dispose()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ExecuteNonQuery count from Execute_P. When that count is not -1 and a script
    ''' engine is set, it also passes the statement to oScriptE.
    ''' </summary>
    Public Overridable Function Execute(ByVal strQuery As String, Optional ByVal tipoDb As CLE__APP.DBTIPO = CLE__APP.DBTIPO.DBAZI, Optional ByVal dbConn As DbConnection = Nothing) As Integer
        Dim iRet As Integer = 0

        Try
            iRet = Execute_P(strQuery, tipoDb, dbConn)

            If Not iRet = -1 Then   'In ritorno ho -1 se ho saltato l'operazione (ho verificato che non c'e' bisogno di scrivere nulla)...
                If Not oScriptE Is Nothing Then
                    ' The check is case-insensitive, so a statement such as "insert into actlog
                    ' ..." is never sent to the script engine. dbConn is Nothing here whenever
                    ' Execute_P opened its own connection.
                    If strQuery.ToUpper.IndexOf("ACTLOG") = -1 Then oScriptE.Exec("Execute", oApp, strQuery, dbConn)
                End If
            End If
            Return iRet
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, strQuery, oApp_P.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Same steps as OpenRecordset_P, but it runs ExecuteNonQuery and returns the affected row
    ''' count. It also does not stop early on an empty query string.
    ''' </summary>
    Private Function Execute_P(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO, Optional ByVal dbConn As DbConnection = Nothing) As Integer
        Dim iRet As Integer

        Dim bChiudiConnesione As Boolean
        Dim dbProvFactory As DbProviderFactory = Nothing

        Dim sqlComando As DbCommand = Nothing
        bChiudiConnesione = True

        Dim strTipo As String = ""
        Try
            If Not dbConn Is Nothing Then bChiudiConnesione = False

            If LogUltimeQueryAbilitato() Then ScriviFile(strQuery, tipoDb, "Execute")

            'Prendo Data e ora corrente prima dell'apertura della connessione...
            Dim dtaQueryIni As DateTime = DateTime.Now

            If dbConn Is Nothing Then
                dbConn = ApriDB_P(tipoDb, dbProvFactory)
            Else

            End If

            If tipoDb = CLE__APP.DBTIPO.DBAZI Then  'Db principale
                strTipo = oApp_P.Db.Tipo
            Else                                 'Db applicativo
                strTipo = oApp_P.DbAp.Tipo
            End If

            If strTipo = "SQLServer" Then
                'Sostituisce i caratteri accentati in solo ANSI (problema del default_language  sql server)
                strQuery = ParseSqlUnicode(strQuery, tipoDb = CLE__APP.DBTIPO.DBPRC)
                sqlComando = New SqlCommand()
            Else
                If IOS Or ANDROID Then
                    sqlComando = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll").GetType("Mono.Data.Sqlite.SqliteCommand", True, True)), DbCommand)
                Else
                    sqlComando = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("System.Data.SQLite.dll").GetType("System.Data.SQLite.SQLiteCommand", True, True)), DbCommand)
                End If
            End If

            sqlComando.Connection = dbConn

            'Imposto Transazione (solo sulla connessione che la tiene)
            If IsInTrans AndAlso traDb.Connection Is dbConn Then
                sqlComando.Transaction = traDb
            End If

            ' Unlike OpenRecordset_P, a tipoDb that is neither DBAZI nor DBPRC keeps the command's
            ' default timeout here.
            Select Case tipoDb
                Case CLE__APP.DBTIPO.DBAZI         'Db principale
                    sqlComando.CommandTimeout = oApp.Db.QueryTimeOut
                Case CLE__APP.DBTIPO.DBPRC       'Db applicativo
                    sqlComando.CommandTimeout = oApp.DbAp.QueryTimeOut
            End Select

            If strTipo = "SQLServer" Then
                If SET_TRANSACTION_ISOLATION_LEVEL_READ_UNCOMMITTED Then
                    sqlComando.CommandText = "SET TRANSACTION ISOLATION LEVEL read uncommitted"
                    sqlComando.ExecuteNonQuery()
                End If
                sqlComando.CommandText = strQuery
            Else
                strQuery = ParseSql(strQuery, CLA__DBAS.TipoDB.SQLite)
                sqlComando.CommandText = strQuery
            End If

            ' For SqlClient and SQLite this is the number of rows changed by INSERT, UPDATE or
            ' DELETE, and -1 for statements that change no rows, such as DDL.
            iRet = sqlComando.ExecuteNonQuery

            'Chiudo solo se serve ...
            If bChiudiConnesione And Not oApp.DBKeepAlive Then dbConn.Close()

            If LogUltimeQueryAbilitato() Then
                Dim dtaFin As DateTime = DateTime.Now
                ' The total includes opening the connection, so unlike OpenRecordset_P the log
                ' line does not split open time from run time.
                Dim DtRes As Integer = dtaFin.Subtract(dtaQueryIni).TotalMilliseconds()
                ScriviFile("          TEMPO IMPIEGATO (in millisec): " & DtRes.ToString & " - Record trattati: " & iRet.ToString, tipoDb, "Execute")
            End If

            Return iRet
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, strQuery, oApp_P.InfoError, "", False))
        Finally
            ' Only the locals are cleared here. The connection follows the ownership rule applied
            ' before the log.
            If bChiudiConnesione Then bChiudiConnesione = False
            dbProvFactory = Nothing
            sqlComando = Nothing
        End Try
    End Function
#End Region

End Class
