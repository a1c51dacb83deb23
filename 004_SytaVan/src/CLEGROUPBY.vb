''' <summary>
''' Raggruppa in memoria le righe di un DataTable sui campi indicati, come un GROUP BY senza
''' funzioni di aggregazione: una riga per ogni combinazione distinta dei campi.
''' </summary>
Public Class CLEGROUPBY

    ''' <param name="dttIn">tabella di partenza</param>
    ''' <param name="dttOut">riceve le colonne di strCampi, una riga per gruppo</param>
    ''' <param name="strCampi">campi del raggruppamento, separati da virgola</param>
    ''' <param name="strWhere">filtro sulle righe di dttIn (sintassi di DataView.RowFilter), "" per tutte</param>
    ''' <param name="strOrderBy">ordinamento dei gruppi (sintassi di DataView.Sort)</param>
    Public Overridable Function NTSGroupBy(ByVal dttIn As DataTable, ByRef dttOut As DataTable, ByVal strCampi As String, _
                                           ByVal strWhere As String, ByVal strOrderBy As String) As Boolean
        Dim strColonne() As String
        Dim dvIn As DataView
        Dim i As Integer
        Try
            strColonne = strCampi.Split(","c)
            For i = 0 To strColonne.Length - 1
                strColonne(i) = strColonne(i).Trim
            Next

            dvIn = New DataView(dttIn, strWhere, strOrderBy, DataViewRowState.CurrentRows)
            dttOut = dvIn.ToTable(True, strColonne)

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", "", "", False))
        End Try
    End Function

End Class
