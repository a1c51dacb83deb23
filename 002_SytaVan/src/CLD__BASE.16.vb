' Wraps calls to business logic in oLbBase, which is typed Object and bound at run time, and sets
' up primary keys and history copies on data tables. Every method turns any exception into an
' NTSException built by CLN__STD.GestError. The longer GetDichint overload first offers the call
' to a custom class through CheckInvokeCustomFunction and reaches oLbBase only when that declines.
' ImpostaChiavePrimaria caches each table's key column names in dsPrimaryKeys, and
' StoricizzaTabelleSuDataSet copies only tables that already have a primary key. Key setup must
' therefore run before the history copy for a table to get a "_STORICO" twin.
Imports System.Data.SqlClient
Imports System.Environment
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports SytaVan.CLN__STD
Imports System.Data.Common
Imports System.Collections.Generic


Partial Public Class CLD__BASE
    Inherits System.MarshalByRefObject

#Region "Funzioni Specializzate Osservaxion e connessa all'immagazazzinagio documentale"


#Region "Funzioni x getione Code e Name documetni Osservaxion"
    ''' <summary>
    ''' Same as the longer overload with bEsaurite fixed to False, so the custom-function check and
    ''' the oLbBase call happen there.
    ''' </summary>
    Public Overridable Function GetDichint(ByVal strDitta As String, _
      ByVal lConto As Integer, ByVal strTipo As String, ByVal bChiuse As Boolean, _
        ByVal bRevocate As Boolean, ByVal bValide As Boolean, ByVal strDatVal As String, _
          ByRef dsHldi As DataSet) As Boolean
        Try
            Return GetDichint(strDitta, lConto, strTipo, bChiuse, bRevocate, bValide, strDatVal, dsHldi, False)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try

    End Function

    Public Overridable Function GetDichint(ByVal strDitta As String, _
      ByVal lConto As Integer, ByVal strTipo As String, ByVal bChiuse As Boolean, _
        ByVal bRevocate As Boolean, ByVal bValide As Boolean, ByVal strDatVal As String, _
          ByRef dsHldi As DataSet, ByVal bEsaurite As Boolean) As Boolean

        Try
            Dim oObjects As Object = Nothing

            ' The array keeps the parameters in declaration order, so index 7 is dsHldi. A custom
            ' function that replaces the data set writes the new one into that slot.
            Dim ALParameters As New ArrayList(New Object() {strDitta, lConto, strTipo, bChiuse, bRevocate, bValide, strDatVal, dsHldi, bEsaurite})


            ' When a custom function handles the call, oObjects holds its result and oLbBase is
            ' skipped.
            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), ALParameters, oObjects) Then
                ' dsHldi is read back from the list because the list has its own slot. Without
                ' this, the caller's ByRef variable would keep the data set it passed in, even if
                ' the custom code replaced it.
                dsHldi = CType(ALParameters(7), DataSet)
                Return CType(oObjects, Boolean)
            End If

            ' oLbBase is typed Object, so this call is bound at run time. A member missing on it
            ' only fails when called, and is raised as NTSException.
            Return oLbBase.GetDichint(strDitta, lConto, strTipo, bChiuse, bRevocate, bValide, strDatVal, dsHldi, bEsaurite)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try

    End Function
#End Region

#Region "Funzioni x getione Code e Name Comunexion"
    ''' <summary>
    ''' Plain late-bound pass-through. A failure inside oLbBase reaches the caller as NTSException,
    ''' not as a False result.
    ''' </summary>
    Public Overridable Function CollegaMGDI(ByVal strDitta As String) As Boolean

        Try
            Return oLbBase.CollegaMGDI(strDitta)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try

    End Function

    Public Overridable Function TipoCollegamentoMGDI(ByVal strDitta As String) As String

        Try
            Return oLbBase.TipoCollegamentoMGDI(strDitta)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' bNoPlafondDic and ds go straight to the late-bound call, so values that oLbBase assigns to
    ''' them flow back to this method's caller.
    ''' </summary>
    Public Overridable Function LeggiDatiPlafondDich(ByVal strDitta As String, ByVal strTipo As String, _
          ByVal nAnno As Integer, ByVal nNumero As Integer, ByVal bCollega_MG_DI As Boolean, _
            ByRef bNoPlafondDic As Boolean, ByRef ds As DataSet) As Boolean

        Try
            Return oLbBase.LeggiDatiPlafondDich(strDitta, strTipo, nAnno, nNumero, bCollega_MG_DI, bNoPlafondDic, ds)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try

    End Function

    Public Overridable Function TestDichintNew(ByVal strDitta As String, ByVal strTipo As String, _
          ByVal nAnno As Integer, ByVal lNumdoc As Integer, ByVal lConto As Integer) As Boolean

        Try
            Return oLbBase.TestDichintNew(strDitta, strTipo, nAnno, lNumdoc, lConto)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try

    End Function

#End Region

#Region "Funzioni x getione controGx"

    Public Overridable Function GetScenarioContoFatt(ByVal strDitta As String) As String
        Try
            Return oLbBase.GetScenarioContoFatt(strDitta)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try
    End Function
#End Region

#Region "Funzioni x gestione Alterdata"

    ''' <summary>
    ''' dttCG is ByRef, so the table that oLbBase assigns or fills is the one the caller sees.
    ''' </summary>
    Public Overridable Function GetDataCGDich(ByVal strDitta As String, ByVal strTipo As String, _
                ByVal nAnno As Integer, ByVal nNumero As Integer, ByRef dttCG As DataTable) As Boolean
        Try
            Return oLbBase.GetDataCGDich(strDitta, strTipo, nAnno, nNumero, dttCG)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function GetDataMGDich(ByVal strDitta As String, ByVal strTipo As String, _
                ByVal nAnno As Integer, ByVal nNumero As Integer, ByRef dttMG As DataTable) As Boolean
        Try
            Return oLbBase.GetDataMGDich(strDitta, strTipo, nAnno, nNumero, dttMG)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try
    End Function

#End Region

#Region "Funzioni x gestione Split Payment"

    Public Overridable Function CheckCausaleSplitPaymentFromTpbf(ByVal strDitta As String, ByVal nCodtpbf As Integer) As Boolean
        Try
            Return oLbBase.CheckCausaleSplitPaymentFromTpbf(strDitta, nCodtpbf)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))
        End Try
    End Function
#End Region



#Region "Funzioni x gestione TaglieQta"

    ''' <summary>
    ''' Error info for the wrapped exception comes from oApp_P here and in the period variant, while
    ''' the other wrappers use oApp.
    ''' </summary>
    Public Overridable Function CheckCoerenzaTaglieQtaTCO(ByVal strDitta As String, ByRef strErr As String) As Boolean
        Try
            Return oLbBase.CheckCoerenzaTaglieQtaTCO(strDitta, strErr)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp_P.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function CheckCoerenzaTaglieQtaTCOPeriodo(ByVal strDitta As String, ByVal dtInizio As Date, ByVal dtFine As Date, ByRef strErr As String) As Boolean
        Try
            Return oLbBase.CheckCoerenzaTaglieQtaTCOPeriodo(strDitta, dtInizio, dtFine, strErr)
        Catch ex As System.Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp_P.InfoError, "", False))
        End Try
    End Function

#End Region

#Region "Funzioni x Inizializzazione Variabili Globali in CLDDati ad inizio sessione"


    ''' <summary>
    ''' Reports whether the four destination fields read from TABINSG are all set. It returns False
    ''' when at least one of them converts to 0.
    ''' </summary>
    Public Overridable Function CheckInitGlobali() As Boolean
        Dim dttCLDDati As New DataTable
        Dim lCorr As Integer, lConto As Integer, lSede As Integer, lResan As Integer

        Try

            ValCodiceDb("1", "", "TABINSG", "N", "", dttCLDDati, "", "", "")
            ' Rows(0) throws if TABINSG returns no row. The error is raised as NTSException,
            ' not as a False result.
            lConto = NTSCInt(dttCLDDati.Rows(0).Item("tb_destdomf"))
            lSede = NTSCInt(dttCLDDati.Rows(0).Item("tb_destsedel"))
            lResan = NTSCInt(dttCLDDati.Rows(0).Item("tb_destresan"))
            lCorr = NTSCInt(dttCLDDati.Rows(0).Item("tb_destcorr"))

            ' Example: tb_destdomf 12, tb_destsedel 0, tb_destresan 3, tb_destcorr 7 gives lSede =
            ' 0, so the result is False. All four must be non-zero for True.
            If lConto = 0 Or lSede = 0 Or lResan = 0 Or lCorr = 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As System.Exception

            ' An open transaction is rolled back before the error is raised, so a failed check
            ' does not leave it pending.
            If Me.IsInTrans Then AnnullaTrans()
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))

        Finally

            ' Runs on success and on failure, emptying the lookup table in both cases.
            dttCLDDati.Clear()

        End Try
    End Function

#End Region


    ''' <summary>
    ''' Gives dttTable a primary key made of the database key columns of strTableName. The column
    ''' names are looked up in dttTable by name, so its columns must carry the database column
    ''' names.
    ''' </summary>
    Public Overridable Function ImpostaChiavePrimaria(ByVal dttTable As DataTable, ByVal strTableName As String, ByVal bArcproc As Boolean) As Boolean

        Dim strSQL As String = ""
        Dim dttPrimary As DataTable
        Dim dccPrimary() As DataColumn

        Try
            ' The key query runs once per table name. Later calls read the cached table in
            ' dsPrimaryKeys, even if they pass a different bArcproc, because the cache is keyed
            ' only by name.
            If dsPrimaryKeys.Tables.Contains(strTableName) = False Then

                ' The result table is stored in dsPrimaryKeys under strTableName, which the lookup
                ' on the next line depends on.
                strSQL = " SELECT column_name " & _
                    " FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS AS TC " & _
                    "   INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE AS KU ON TC.CONSTRAINT_TYPE = 'PRIMARY KEY' AND TC.CONSTRAINT_NAME = KU.CONSTRAINT_NAME " & _
                    " WHERE KU.table_name = " & CStrSQL(strTableName)

                ' bArcproc picks the connection the schema query runs on: DBPRC when True, DBAZI
                ' otherwise.
                If bArcproc = True Then
                    Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, strTableName, dsPrimaryKeys, Nothing)
                Else
                    Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, strTableName, dsPrimaryKeys, Nothing)
                End If

            End If

            dttPrimary = dsPrimaryKeys.Tables(strTableName)

            ' The array is sized to the number of key rows. With no rows it becomes empty, so
            ' dttTable ends up with no primary key while the method still returns True.
            ReDim dccPrimary(dttPrimary.Rows.Count - 1)

            For lIdx As Integer = 0 To dttPrimary.Rows.Count - 1
                ' Example: if the query returns two rows, the first two array slots receive
                ' dttTable's columns with those names, in row order, and that order becomes the
                ' key column order.
                dccPrimary(lIdx) = dttTable.Columns.Item(dttPrimary.Rows(lIdx).Item("column_name"))
            Next

            dttTable.PrimaryKey = dccPrimary

            Return True

        Catch ex As System.Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, Me.oApp.InfoError, "", False))

        End Try

    End Function

    ''' <summary>
    ''' Adds to dsDati a copy of each keyed table, named with the suffix "_STORICO", rows included.
    ''' It then removes the primary key from the tables without that suffix.
    ''' </summary>
    Public Overridable Function StoricizzaTabelleSuDataSet(ByVal dsDati As DataSet) As Boolean

        Try
            ' The history tables come from a full copy, so they start with the same schema, keys
            ' and rows as the originals.
            Dim dsStorico As DataSet = dsDati.Copy()

            ' The loop walks backward because removing a table shifts the indexes of the tables
            ' after it.
            For lIdx As Integer = dsStorico.Tables.Count - 1 To 0 Step -1
                ' A table is dropped from the copy if it has no key, is itself a history table, or
                ' already has a "_STORICO" twin in dsDati. This stops a second call from
                ' duplicating history tables.
                If dsStorico.Tables(lIdx).PrimaryKey.Length = 0 OrElse dsStorico.Tables(lIdx).TableName.EndsWith("_STORICO") OrElse dsDati.Tables.Contains(dsStorico.Tables(lIdx).TableName & "_STORICO") Then
                    dsStorico.Tables.Remove(dsStorico.Tables(lIdx).TableName)
                Else
                    dsStorico.Tables(lIdx).TableName = dsStorico.Tables(lIdx).TableName & "_STORICO"
                End If
            Next

            ' Merge adds the renamed tables to dsDati with their rows. Since no names match
            ' existing tables, the existing data is left as it is.
            dsDati.Merge(dsStorico)
            dsStorico.Dispose()

            ' Keys are removed from every non-history table, including tables that got no history
            ' copy because they already had one.
            For Each dttStorico As DataTable In dsDati.Tables
                'non tolgo la chiave primaria solo se storico... altrimenti lo avrei vecchio e non potrei fare l'insert
                If Not dttStorico.TableName.EndsWith("_STORICO") Then dttStorico.PrimaryKey = Nothing
            Next

            Return True

        Catch ex As System.Exception

            Throw New NTSException(CLN__STD.GestError(ex, Me, "", Me.oApp.InfoError, "", False))

        End Try

    End Function

#End Region

End Class
