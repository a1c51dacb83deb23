' Runs stored procedures and table-metadata queries against the company database or the
' own-archive database, and exposes table-dictionary and insert-field helpers. ExecuteSP hands the
' command to a private worker, which logs the SQL, opens or reuses a connection, joins any open
' transaction, sets the timeout and executes. When the worker reports an affected-row count, a
' script hook runs afterwards. Most utility methods first offer their call to a custom class
' through CheckInvokeCustomFunction and fall back to the matching oLbBase method. All failures are
' rethrown as NTSException built by GestError.
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP.DBTIPO
Imports SytaVan.CLE__APP
Imports SytaVan.CLA__DBAS


Partial Public Class CLD__BASE
    Inherits MarshalByRefObject

#Region " Dichiarazione delle Variabili "

#End Region

#Region " Metodi pubblici (in chiaro) per colloquiare con la business logic "

    '****************************************************************
    'Esegue la stored procedure (con transazione)
    '****************************************************************

    ''' <returns>numero di record effettivamente aggiornati</returns>
    Public Overridable Function ExecuteSP(ByRef sqlCmd As DbCommand, ByVal tipoDb As DBTIPO, Optional ByVal dbConn As DbConnection = Nothing) As Integer

        Dim nRet As Integer = 0

        Try

            ' The worker does the logging, connection handling and execution; this wrapper only
            ' adds the script hook afterwards.
            nRet = ExecuteSP_P(sqlCmd, tipoDb, dbConn)

            ' ExecuteNonQuery returns -1 when the statement reports no affected rows, for example
            ' a procedure running with NOCOUNT on. In that case the script hook is skipped. A
            ' count of 0 or 3 still triggers it.
            If nRet <> -1 Then
                If Me.oScriptE IsNot Nothing Then

                    ' The hook receives the same command and connection. When the connection was
                    ' opened by the worker and already closed, the hook sees it closed.
                    oScriptE.Exec("ExecuteSP", oApp, sqlCmd, dbConn)

                End If
            End If

            Return nRet

        Catch ex As Exception
            ' Failures from the worker arrive here already wrapped and pass through GestError a
            ' second time, this time without the SQL text.
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Executes the command and returns the affected-row count. A connection supplied by the caller
    ''' stays open and belongs to the caller. A connection opened here is closed after execution
    ''' unless keep-alive is enabled.
    ''' </summary>
    Private Function ExecuteSP_P(ByRef sqlCmd As DbCommand, ByVal tipoDb As DBTIPO, Optional ByVal dbConn As DbConnection = Nothing) As Integer

        ' The flag tracks ownership: True means this method opened the connection and is
        ' responsible for closing it.
        Dim bChiudiConnessione As Boolean = True
        Dim sqlDaRun As String = ""
        Dim nRetRows As Integer

        Dim factory As DbProviderFactory = Nothing

        Try

            If dbConn IsNot Nothing Then bChiudiConnessione = False

            ' The log text starts as the raw command text. Parameter lines are appended below it,
            ' so the text is also available to the error handler if anything later fails.
            sqlDaRun = sqlCmd.CommandText

            Dim i As Integer
            For i = 0 To sqlCmd.Parameters.Count - 1
                ' Each parameter adds an indented line of the form name = 'value'. For example,
                ' @cod with value 5 appends "@cod = '5'" on a new line. The text is only for
                ' logging; the command itself still runs with its real parameters.
                sqlDaRun &= vbCrLf & "                    " + sqlCmd.Parameters(i).ParameterName & " = '" & sqlCmd.Parameters(i).Value & "'"
            Next

            ' When query logging is enabled, the statement is written before execution, so the log
            ' still shows it if execution throws.
            If LogUltimeQueryAbilitato() Then ScriviFile(sqlDaRun, tipoDb, "ExecuteSP")

            Dim nMilliseconds As Integer
            Dim dtmInizio As DateTime = DateTime.Now

            'apro la connection se non passata 
            If dbConn Is Nothing Then
                ' A connection is opened only when none was passed. The factory comes back by
                ' reference. With a supplied connection, the factory is looked up by database kind
                ' instead.
                dbConn = ApriDB_P(tipoDb, factory)
            Else
                'nel caso della connessione passata, mi faccio restituire la factory dalla connessione apertura
                factory = GetFactory(tipoDb)
            End If

            ' After the connection is set, the command is attached to the open transaction only if
            ' that transaction belongs to this same connection object. Otherwise the command runs
            ' outside it.
            sqlCmd.Connection = dbConn

            'nel caso sia aperta una transazione su questa connessione la setto come transazione della query
            If IsInTrans AndAlso traDb.Connection Is dbConn Then sqlCmd.Transaction = traDb

            ' The timeout follows the target database: DBAZI uses the company database setting and
            ' DBPRC uses the own-archive setting. Any other DBTIPO keeps the command's current
            ' timeout.
            Select Case tipoDb
                Case DBTIPO.DBAZI : sqlCmd.CommandTimeout = oApp.Db.QueryTimeOut
                Case DBTIPO.DBPRC : sqlCmd.CommandTimeout = oApp.DbAp.QueryTimeOut
            End Select

            nRetRows = sqlCmd.ExecuteNonQuery()

            ' Closing happens only on success. If ExecuteNonQuery throws, control goes to Catch
            ' and this Close is not reached.
            If bChiudiConnessione And Not oApp.DBKeepAlive Then dbConn.Close()

            If LogUltimeQueryAbilitato() Then
                Dim dtmFine As DateTime = DateTime.Now
                Dim dtmDifferenza As TimeSpan = dtmFine.Subtract(dtmInizio)
                ' The elapsed time is measured from before the connection was opened, so it
                ' includes opening time as well as execution. A 250 ms difference logs "250". CInt
                ' rounds fractional milliseconds.
                nMilliseconds = CInt(dtmDifferenza.TotalMilliseconds())
                ScriviFile("          TEMPO IMPIEGATO (in millisec): " & nMilliseconds.ToString, tipoDb, "ExecuteSP")
            End If

            Return nRetRows

        Catch ex As Exception
            ' The wrapped error carries the command text plus parameter lines built above, so the
            ' error report shows what was run.
            Throw New NTSException(GestError(ex,   Me, sqlDaRun, oApp_P.InfoError))
        Finally

            If bChiudiConnessione Then bChiudiConnessione = False

            'dispose della factory anche in caso di uscita per errore
            factory = Nothing

        End Try

    End Function

#End Region

End Class

#Region " Metodi pubblici (in chiaro) di utilita' (es: reperimento dei valori dalle tabelle del documentale) "

Partial Public Class CLD__BASE

#Region " Metodi modificabili dalla SPP "

    '***************************************************************************************
    'Dichiarzione delle funzioni/sub di utilita' reperite/lavorate dalle tabelle del documentale
    'e che hanno tutte in input solo il nome della tabella e/o il codice ditta/tabella
    '***************************************************************************************

    ''' <revisionHistory>
    ''' <revision date="09/07/2009">
    ''' Introdotto parametro per forzare il reperimento della tabella di struttura dal database azienda o archivio proprio
    ''' ossia Introdotta la chiamata a "SetTableDefaultValueFromDB overload"
    ''' </revision>
    ''' </revisionHistory>
    Public Overridable Function SetTableDefaultValueFromDB(ByVal strTableName As String, ByRef ds As DataSet) As Boolean

        Try

            ' Uses the table name also as the DataTable name and False for the own-archive flag.
            ' It calls the four-argument overload directly, so only that overload's custom hook is
            ' consulted.
            Return SetTableDefaultValueFromDB(strTableName, strTableName, ds, False)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try

    End Function

    Public Overridable Function SetTableDefaultValueFromDB(ByVal strTableName As String, ByVal strDataTableName As String, ByRef ds As DataSet) As Boolean

        Try

            Dim oOut As Object = Nothing
            ' Arguments are packed in signature order so a custom class can read them and write
            ' back ByRef results. Index 2 holds the DataSet.
            Dim objList As New ArrayList(New Object() {strTableName, strDataTableName, ds})

            ' When the custom class handles the call, the possibly replaced DataSet is read back
            ' from the list and oOut becomes the result. Otherwise the default path continues.
            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod, objList, oOut) Then
                ds = CType(objList(2), DataSet)
                Return CBool(oOut)
            End If

            ' The fallback goes through the four-argument overload, whose own custom check runs
            ' next. A custom class may therefore be consulted once for each signature.
            Return SetTableDefaultValueFromDB(strTableName, strDataTableName, ds, False)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try

    End Function

    'Introdotto il parametro per forzare il caricamento dall'archivio proprio
    ''' <revisionHistory>
    ''' <revision date="09/07/2009">
    ''' Introdotto parametro per forzare il reperimento della tabella di struttura dal database azienda o archivio proprio
    ''' </revision>
    ''' </revisionHistory>
    Public Overridable Function SetTableDefaultValueFromDB(ByVal strTableName As String, ByVal strDataTableName As String, ByRef ds As DataSet, ByVal bArcproc As Boolean) As Boolean

        Try

            Dim oOut As Object = Nothing
            ' The flag is added at index 3. The DataSet stays at index 2, so the read-back below
            ' uses the same index as the three-argument overload.
            Dim objList As New ArrayList(New Object() {strTableName, strDataTableName, ds, bArcproc})

            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod, objList, oOut) Then
                ds = CType(objList(2), DataSet)
                Return CBool(oOut)
            End If

            'ok, eseguo la medesima operazione richiamando il componente
            Return oLbBase.SetTableDefaultValueFromDB(strTableName, strDataTableName, ds, bArcproc)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Passes straight to oLbBase with no custom-class check, including the optional connection.
    ''' </summary>
    Public Overridable Function GetTableStructure(ByVal strTabella As String, ByVal bArcproc As Boolean, ByRef dttOut As DataTable, Optional ByVal dbConn As DbConnection = Nothing) As Boolean

        Try
            Return oLbBase.GetTableStructure(strTabella, bArcproc, dttOut, dbConn)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp.InfoError))
        End Try

    End Function

    Public Overridable Function GetTableDataDictionary(ByVal strTabella As String, ByVal bArcproc As Boolean, ByRef dttOut As DataTable) As Boolean

        'Variabili utilizzate per la connessione e il recupero delle informazioni di struttura
        Dim strQuery As String = ""
        Dim dbConn As DbConnection = Nothing
        Dim dbRead As DbDataReader = Nothing
        Dim dbCmd As DbCommand = Nothing
        Dim factory As DbProviderFactory = Nothing
        Dim ParseType As String = ""

        Try

            ' TOP 0 returns no rows but still exposes every column of the table. This is enough
            ' for the schema table read below.
            strQuery = "SELECT TOP 0 * FROM " & strTabella

            'apro il db azienda/archivio proprio
            If bArcproc = False Then
                ' The own-archive flag picks the database, and the same choice later picks the
                ' timeout. Tipo decides which provider's command class is created.
                dbConn = ApriDB(DBAZI, factory)
                ParseType = oApp_P.Db.Tipo
            Else
                dbConn = ApriDB(DBPRC, factory)
                ParseType = oApp_P.DbAp.Tipo
            End If

            'imposto la connection, il command ed eseguo il reader, in cui passo che voglio le informazioni riguardanti lo schema
            If ParseType = "SQLServer" Then
                ' Only the exact value "SQLServer" selects SqlClient. Any other Tipo is handled as
                ' SQLite.
                dbCmd = New SqlCommand
            Else
                If CLN__STD.IOS Or CLN__STD.ANDROID Then
                    ' The SQLite command type is loaded by reflection from its assembly file: the
                    ' Mono provider on iOS/Android and System.Data.SQLite elsewhere. GetType is
                    ' called with throwOnError and ignoreCase set, so a missing type raises an
                    ' error that lands in Catch.
                    dbCmd = CType(Activator.CreateInstance(Assembly.LoadFrom("Mono.Data.Sqlite.dll").GetType("Mono.Data.Sqlite.SqliteCommand", True, True)), DbCommand)
                Else
                    dbCmd = CType(Activator.CreateInstance(Assembly.LoadFrom("System.Data.SQLite.dll").GetType("System.Data.SQLite.SQLiteCommand", True, True)), DbCommand)
                End If
                ' SQLite has no TOP clause, so the query is rewritten for the SQLite dialect only
                ' on this path.
                strQuery = CLN__STD.ParseSql(strQuery, CLA__DBAS.TipoDB.SQLite)
            End If
            dbCmd.Connection = dbConn
            dbCmd.CommandText = strQuery

            'imposto il timeout
            If bArcproc = False Then
                dbCmd.CommandTimeout = oApp.Db.QueryTimeOut
            Else
                dbCmd.CommandTimeout = oApp.DbAp.QueryTimeOut
            End If

            ' KeyInfo makes the provider add key and base-column information to the schema.
            ' GetSchemaTable then returns one row per column of the table.
            dbRead = dbCmd.ExecuteReader(CommandBehavior.KeyInfo)
            dttOut = dbRead.GetSchemaTable
            ' The fixed name lets callers locate the structure table by name once it is added to a
            ' DataSet.
            dttOut.TableName = "TABLE_STRUCT"

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strQuery, oApp.InfoError))
        Finally
            'chiudo il reader e la connection, anche in caso di errore
            If dbRead IsNot Nothing Then dbRead.Close()
            ' The connection is always closed here, whatever the keep-alive setting, because this
            ' method opened it itself.
            If dbConn IsNot Nothing Then dbConn.Close()
        End Try

    End Function

    Public Overridable Function IsPerDitta(ByVal bPerDbAzienda As Boolean, ByVal strNomeTabella As String, Optional ByVal dbConn As DbConnection = Nothing) As Boolean

        Try
            ' Delegates with no custom-class check. A caller-supplied connection is passed through
            ' unchanged.
            Return oLbBase.IsPerDitta(bPerDbAzienda, strNomeTabella, dbConn)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Restituisce un True o un False a seconda che il database Azienda sia Multiditta
    ''' </summary>
    ''' <param name="strCoddittaunica">Se il database è per unaditta ricopia in questo parametro il codice di quella ditta
    ''' che sta all'interno del database, altrimenti non fa nulla</param>
    Public Overridable Function IsDbMultiDitta(ByRef strCoddittaunica As String) As Boolean

        Try
            ' The ByRef code is passed through, so whatever oLbBase writes into it reaches the
            ' caller.
            Return oLbBase.IsDbMultiDitta(strCoddittaunica)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try

    End Function

#End Region

#Region " Metodi di utilita' per colloquiare con la classe dbase oApp.Db (ed eventualmente oApp.DbAp) "

    '***************************************************************************************
    'La sintassi è: solo il nome della tabella e/o il codice ditta/tabella
    'FUNCTION SELECT DBASE
    '***************************************************************************************
    Public Overridable Function ValCodiceDb(ByVal strCodice As String, ByVal strCodditt As String, ByVal strNomeTabella As String, ByVal strTipoCod As String, Optional ByRef strDescampo As String = "", Optional ByRef dttTable As Data.DataTable = Nothing, Optional ByVal strFilter1 As String = "", Optional ByVal strFilter2 As String = "", Optional ByVal strFilter3 As String = "") As Boolean

        Try
            ' Forwards with no connection. The ten-argument overload then runs the custom-class
            ' check.
            Return ValCodiceDb(strCodice, strCodditt, strNomeTabella, strTipoCod, strDescampo, dttTable, strFilter1, strFilter2, strFilter3, Nothing)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try


    End Function

    Public Overridable Function ValCodiceDb(ByVal strCodice As String, ByVal strCodditt As String, ByVal strNomeTabella As String, ByVal strTipoCod As String, ByRef strDescampo As String, ByRef dttTable As Data.DataTable, ByVal strFilter1 As String, ByVal strFilter2 As String, ByVal strFilter3 As String, ByVal dbConn As DbConnection) As Boolean

        Try

            Dim oOut As Object = Nothing
            ' The ByRef outputs sit at index 4 for the description and index 5 for the table.
            ' Those are the positions read back when a custom class handles the call.
            Dim objList As New ArrayList(New Object() {strCodice, strCodditt, strNomeTabella, strTipoCod, strDescampo, dttTable, strFilter1, strFilter2, strFilter3, dbConn})

            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod, objList, oOut) Then
                ' NTSCStr converts the returned description to a string before it is copied into
                ' the caller's ByRef argument.
                strDescampo = NTSCStr(objList(4))
                dttTable = CType(objList(5), Data.DataTable)
                Return CBool(oOut)
            End If

            ' Default path: oLbBase fills the description and table through the same ByRef
            ' arguments.
            Return oLbBase.ValCodiceDb(strCodice, strCodditt, strNomeTabella, strTipoCod, strDescampo, dttTable, strFilter1, strFilter2, strFilter3, dbConn)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try


    End Function

#End Region

#Region " Funzioni interne alla CLD__BASE generica "

    '************************************************************************************************
    'TOOLS
    '************************************************************************************************
    '************************************************************************************************
    'Function in cui fa le create param con diversi parametri (anche fra quelli passati)
    '************************************************************************************************
    Public Overridable Function CreateParam(ByVal factory As DbProviderFactory, ByVal strParamName As String, ByVal oParamType As DbType, ByVal nParamLen As Integer, ByVal oParamValue As Object) As DbParameter

        ' The factory creates the parameter, so its concrete type matches the provider in use. A
        ' Nothing factory raises NullReferenceException here, and with no Try it reaches the
        ' caller unwrapped.
        Dim oParam As DbParameter = factory.CreateParameter

        oParam.ParameterName = strParamName
        oParam.DbType = oParamType
        ' Size is set for every DbType, not only strings. For example, ("@cod", DbType.String, 10,
        ' "ABC") gives a string parameter of size 10 holding "ABC".
        oParam.Size = nParamLen
        oParam.Value = oParamValue

        ' The result is returned by assigning to the function name.
        CreateParam = oParam

    End Function

#End Region

#Region " Funzioni Query generiche "

    '************************************************************************************
    'GESTIONE QUERY
    '************************************************************************************
    'Funzioni di solo utilita'
    '

    '***************************************************************************************
    'creazione campi inserimento di una tabella
    '***************************************************************************************
    Public Overridable Function GetQueryInsertField(ByRef dttTabella As DataTable, ByVal strPrefissoCampo As String, Optional ByVal strColonnaCounter As String = "") As String

        Try

            ' Goes straight to oLbBase with an empty alias prefix and no alias table, so no custom
            ' class is consulted for this signature.
            Return oLbBase.GetQueryInsertField(dttTabella, strPrefissoCampo, strColonnaCounter, "", Nothing)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try


    End Function

    '***************************************************************************************
    'creazione campi inserimento di una tabella
    '***************************************************************************************
    Public Overridable Function GetQueryInsertField(ByRef dttTabella As DataTable, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String, ByVal strAliasPrefissoCampo As String) As String

        Try

            Dim oOut As Object = Nothing
            ' Index 0 holds the table, which the custom class may replace. It is read back below
            ' as a ByRef result.
            Dim objList As New ArrayList(New Object() {dttTabella, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo})

            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod, objList, oOut) Then
                dttTabella = CType(objList(0), DataTable)
                Return NTSCStr(oOut)
            End If

            ' Default path: no alias table is supplied to oLbBase.
            Return oLbBase.GetQueryInsertField(dttTabella, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, Nothing)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try


    End Function

    '***************************************************************************************
    'creazione campi inserimento di una tabella
    '***************************************************************************************
    Public Overridable Function GetQueryInsertField(ByRef dttTabella As DataTable, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String, ByVal strAliasPrefissoCampo As String, ByRef dttFieldAlias As DataTable) As String

        Try

            Dim oOut As Object = Nothing
            ' The alias table is added at index 4. It is copied back together with the table at
            ' index 0 when a custom class handles the call.
            Dim objList As New ArrayList(New Object() {dttTabella, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, dttFieldAlias})

            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod, objList, oOut) Then
                dttTabella = CType(objList(0), DataTable)
                dttFieldAlias = CType(objList(4), DataTable)
                Return NTSCStr(oOut)
            End If

            ' Default path: both ByRef tables go to oLbBase, and any changes it makes reach the
            ' caller.
            Return oLbBase.GetQueryInsertField(dttTabella, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, dttFieldAlias)

        Catch ex As Exception
            Throw New NTSException(GestError(ex,     Me, , oApp_P.InfoError))
        End Try


    End Function

#End Region

End Class

#End Region
