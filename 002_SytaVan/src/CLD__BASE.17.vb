' Synchronizes each table in a DataSet with its companion table named with the "_STORICO" suffix,
' when that companion exists and has a primary key. Rows are matched on the companion's
' primary-key columns through a filter string passed to Select. Companion rows without a match are
' deleted, matched ones take over changed values, and unmatched source rows are added as new
' companion rows. Any error is rethrown wrapped in NTSException.
#If Not PDAVers Then
Imports System.Data
Imports System.Runtime.InteropServices

Partial Public Class CLD__BASE
    Inherits MarshalByRefObject

    Public Overridable Function ApplicaModificheSuTabelleStoricizzate(ByVal dsDati As DataSet) As Boolean

        Try
            'Aggiornamento dati
            For Each dt As DataTable In dsDati.Tables

                'TABELLE STORICO
                If dsDati.Tables.Contains(dt.TableName & "_STORICO") = False Then Continue For
                With dsDati.Tables.Item(dt.TableName & "_STORICO")

                    'Predisposizione caricamento
                    If .PrimaryKey.Length = 0 Then Continue For
                    ' Load mode is opened here and closed after both passes, so deletes, updates
                    ' and additions all happen inside it.
                    .BeginInit()
                    .BeginLoadData()

                    'Storicizzazione
                    For Each dr As DataRow In .Select()
                        'Modifica dati
                        Dim sWhere As String = ""
                        For Each dcPK As DataColumn In .PrimaryKey
                            ' Filter values are formatted by CStrSQL, while the names come from
                            ' the companion's key, so the source table must have the same column
                            ' names or Select fails.
                            sWhere &= dcPK.ColumnName & " = " & CStrSQL(dr.Item(dcPK)) & " AND "
                        Next
                        ' Removing the last four characters strips the trailing "AND ", so key
                        ' columns A and B give "A = v1 AND B = v2 ".
                        sWhere = sWhere.Remove(sWhere.Length - 4)
                        Dim drT() As DataRow = dt.Select(sWhere)

                        'Eliminazione
                        If drT.Length = 0 Then dr.Delete() : Continue For

                        'Modifica
                        For Each dc As DataColumn In .Columns
                            ' Columns beginning with "xx" and columns missing from the source
                            ' table are never copied.
                            If dc.ColumnName.StartsWith("xx") Then Continue For
                            If dt.Columns.Contains(dc.ColumnName) = False Then Continue For

                            ' Values are compared as NTSCStr strings, so a row is only written
                            ' when its text form differs.
                            If NTSCStr(dr.Item(dc)) <> NTSCStr(drT(0).Item(dc.ColumnName)) Then dr.Item(dc) = drT(0).Item(dc.ColumnName)
                        Next

                    Next

                    Dim drI As DataRow

                    '''' AGGIUNTA
                    For Each dr As DataRow In dt.Select()
                        'Modifica dati
                        Dim sWhere As String = ""
                        For Each dcPK As DataColumn In .PrimaryKey
                            sWhere &= dcPK.ColumnName & " = " & CStrSQL(dr.Item(dcPK.ColumnName)) & " AND "
                        Next
                        sWhere = sWhere.Remove(sWhere.Length - 4)
                        ' Select without a row-state filter skips rows deleted in the first pass.
                        Dim drO() As DataRow = .Select(sWhere)

                        'Inserimento
                        If drO.Length = 0 Then
                            ' Rows.Add with no values creates an empty row; only shared, non-"xx"
                            ' columns are filled after that.
                            drI = .Rows.Add()
                            For Each dc As DataColumn In .Columns
                                If dc.ColumnName.StartsWith("xx") Then Continue For
                                If dt.Columns.Contains(dc.ColumnName) = False Then Continue For

                                drI.Item(dc) = dr.Item(dc.ColumnName)
                            Next
                        End If

                    Next

                    .EndLoadData()
                    .EndInit()

                End With

            Next

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

        End Try

    End Function

End Class
#End If
