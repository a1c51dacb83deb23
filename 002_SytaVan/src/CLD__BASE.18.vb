Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.Common

Partial Public Class CLD__BASE
    Inherits MarshalByRefObject

#Region " Query con parametri (@p0, @p1, ... in ordine) "

    Public Overridable Function OpenRecordsetPar(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO, ByVal ParamArray aParametri() As Object) As DataTable
        Return OpenRecordsetParConn(strQuery, tipoDb, Nothing, aParametri)
    End Function

    Public Overridable Function ExecutePar(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO, ByVal ParamArray aParametri() As Object) As Integer
        Return ExecuteParConn(strQuery, tipoDb, Nothing, aParametri)
    End Function

    ''' <summary>
    ''' Come OpenRecordsetPar, sulla connessione dbConn del chiamante (che resta aperta) quando passata.
    ''' </summary>
    Public Overridable Function OpenRecordsetParConn(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO, ByVal dbConn As DbConnection, ByVal ParamArray aParametri() As Object) As DataTable
        Dim sqlComando As DbCommand = Nothing
        Dim bChiudiConnesione As Boolean = (dbConn Is Nothing)
        Dim dttOut As New DataTable("Tab1")
        Dim nIndex As Integer = 0

        Try
            If LogUltimeQueryAbilitato() Then ScriviFile(strQuery, tipoDb, "Tab1")

            sqlComando = ComandoPar(strQuery, tipoDb, aParametri)
            If bChiudiConnesione Then dbConn = ApriDB_P(tipoDb)
            sqlComando.Connection = dbConn
            'La transazione aperta vale per i comandi sulla sua connessione
            If IsInTrans AndAlso traDb.Connection Is dbConn Then sqlComando.Transaction = traDb

            FillDatatable(sqlComando, dttOut)
            dttOut.AcceptChanges()  'righe lette come da Fill: Unchanged

            'Chiudo solo se serve ...
            If bChiudiConnesione And Not oApp.DBKeepAlive Then dbConn.Close()

            For nIndex = 0 To dttOut.Columns.Count - 1
                dttOut.Columns(nIndex).ColumnName = dttOut.Columns(nIndex).ColumnName.ToLower
            Next

            Return dttOut
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, strQuery, oApp_P.InfoError, "", False))
        Finally
            Try
                sqlComando.Dispose()
            Catch
            End Try
            sqlComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Come ExecutePar, sulla connessione dbConn del chiamante (che resta aperta) quando passata.
    ''' </summary>
    Public Overridable Function ExecuteParConn(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO, ByVal dbConn As DbConnection, ByVal ParamArray aParametri() As Object) As Integer
        Dim sqlComando As DbCommand = Nothing
        Dim iRet As Integer = 0

        Try
            sqlComando = ComandoPar(strQuery, tipoDb, aParametri)
            If dbConn Is Nothing Then Return ExecuteSP(sqlComando, tipoDb)

            'Connessione del chiamante: eseguo qui (ExecuteSP_P chiede la factory, che per SQLite non e' registrata)
            If LogUltimeQueryAbilitato() Then ScriviFile(strQuery, tipoDb, "Execute")
            sqlComando.Connection = dbConn
            If IsInTrans AndAlso traDb.Connection Is dbConn Then sqlComando.Transaction = traDb
            iRet = sqlComando.ExecuteNonQuery()
            If iRet <> -1 AndAlso Not oScriptE Is Nothing Then oScriptE.Exec("ExecuteSP", oApp, sqlComando, dbConn)
            Return iRet
        Catch e As Exception
            Throw New NTSException(GestError(e, Me, strQuery, oApp_P.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Aggiunge oValore ai valori della query e ne restituisce il nome (@p0, @p1, ... in ordine).
    ''' </summary>
    Protected Function Par(ByVal lstPar As List(Of Object), ByVal oValore As Object) As String
        lstPar.Add(oValore)
        Return "@p" & (lstPar.Count - 1).ToString
    End Function

    'Data come la confrontano le colonne: DateTime per SQL Server, testo 'yyyy-MM-dd[ HH:mm:ss]' per SQLite
    '(lo stesso formato che ParseSql da' ai letterali data)
    Public Function ParData(ByVal dtIn As Date, ByVal tipoDb As CLE__APP.DBTIPO, ByVal bConOra As Boolean) As Object
        Dim strTipo As String = CType(IIf(tipoDb = CLE__APP.DBTIPO.DBAZI, oApp.Db.Tipo, oApp.DbAp.Tipo), String)
        If Not bConOra Then dtIn = dtIn.Date
        If strTipo = "SQLServer" Then Return dtIn
        Return dtIn.ToString(IIf(bConOra, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd").ToString, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Comando (non ancora connesso) della classe del provider di tipoDb, con il testo tradotto
    ''' come in OpenRecordset_P/Execute_P e i parametri @p0, @p1, ... (Nothing -> DBNull).
    ''' </summary>
    Private Function ComandoPar(ByVal strQuery As String, ByVal tipoDb As CLE__APP.DBTIPO, ByVal aParametri() As Object) As DbCommand
        Dim sqlComando As DbCommand = Nothing
        Dim dbPar As DbParameter = Nothing
        Dim i As Integer = 0
        Dim strTipo As String = ""

        If tipoDb = CLE__APP.DBTIPO.DBAZI Then  'Db principale
            strTipo = oApp_P.Db.Tipo
        Else                                 'Db applicativo
            strTipo = oApp_P.DbAp.Tipo
        End If

        If strTipo = "SQLServer" Then
            sqlComando = New SqlCommand()
            sqlComando.CommandText = ParseSqlUnicode(strQuery, tipoDb = CLE__APP.DBTIPO.DBPRC)
        Else
            If IOS Or ANDROID Then
                sqlComando = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll").GetType("Mono.Data.Sqlite.SqliteCommand", True, True)), DbCommand)
            Else
                sqlComando = DirectCast(Activator.CreateInstance(System.Reflection.Assembly.LoadFrom("System.Data.SQLite.dll").GetType("System.Data.SQLite.SQLiteCommand", True, True)), DbCommand)
            End If
            sqlComando.CommandText = ParseSql(strQuery, CLA__DBAS.TipoDB.SQLite)
        End If

        If tipoDb = CLE__APP.DBTIPO.DBAZI Then
            sqlComando.CommandTimeout = oApp.Db.QueryTimeOut
        Else
            sqlComando.CommandTimeout = oApp.DbAp.QueryTimeOut
        End If

        If Not aParametri Is Nothing Then
            For i = 0 To aParametri.Length - 1
                dbPar = sqlComando.CreateParameter()
                dbPar.ParameterName = "@p" & i.ToString
                If aParametri(i) Is Nothing Then dbPar.Value = DBNull.Value Else dbPar.Value = aParametri(i)
                sqlComando.Parameters.Add(dbPar)
            Next
        End If

        Return sqlComando
    End Function

#End Region

End Class
