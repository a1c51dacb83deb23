Imports System.Data.Common

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    '------------------------------------------------------------------------------------------------------------
    ' dttPar: tabella dei parametri e dei pezzi di query delle analisi (data warehouse).
    ' Una riga per parametro: colonna 0 il nome, colonna 1 il valore (testo),
    ' colonna 2, se presente, il tipo della riga (es. "R" per le righe di lavoro create da CreaQuery).
    '------------------------------------------------------------------------------------------------------------
    Public Overridable Function LeggidttPar(ByVal dttPar As DataTable, ByVal strNome As String) As String
        Dim dtrPar As DataRow
        Try
            For Each dtrPar In dttPar.Rows
                If NTSCStr(dtrPar.Item(0)) = strNome Then Return NTSCStr(dtrPar.Item(1))
            Next
            Return ""
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strNome, oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Sub ScrividttPar(ByRef dttPar As DataTable, ByVal strNome As String, ByVal strValore As String)
        SvuotaCreaRigadttPar(dttPar, strNome, strValore, "R")
    End Sub

    Public Overridable Sub AccodadttPar(ByRef dttPar As DataTable, ByVal strNome As String, ByVal strValore As String)
        ScrividttPar(dttPar, strNome, LeggidttPar(dttPar, strNome) & strValore)
    End Sub

    ''' <summary>
    ''' Riporta la riga strNome al valore strValore, creandola (con il tipo strTipo) se non c'e'.
    ''' </summary>
    Public Overridable Sub SvuotaCreaRigadttPar(ByRef dttPar As DataTable, ByVal strNome As String, ByVal strValore As String, ByVal strTipo As String)
        Dim dtrPar As DataRow
        Try
            For Each dtrPar In dttPar.Rows
                If NTSCStr(dtrPar.Item(0)) = strNome Then
                    dtrPar.Item(1) = strValore
                    Exit Sub
                End If
            Next
            dtrPar = dttPar.NewRow
            dtrPar.Item(0) = strNome
            dtrPar.Item(1) = strValore
            If dttPar.Columns.Count > 2 Then dtrPar.Item(2) = strTipo
            dttPar.Rows.Add(dtrPar)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strNome, oApp.InfoError, "", False))
        End Try
    End Sub

    ''' <summary>
    ''' Come ComponiCaseArtiext, per le combo dell'estensione anagrafica (anaext.ax_combo1-3):
    ''' scrive in "strTmpAnaext" il CASE che decodifica la combo con le descrizioni di tabaext.
    ''' </summary>
    Public Overridable Function ComponiCaseAnaext(ByRef dttPar As DataTable, ByVal strCombo As String, ByVal strAlias As String) As Boolean
        Dim dttTabaext As DataTable
        Dim Sql As String = ""
        Dim strLettere As String = ""
        Dim strNumCombo As String = ""
        Dim strCase As String = ""
        Dim i As Integer

        Try
            Select Case strCombo
                Case "anaext.ax_combo1" : strNumCombo = "1" : strLettere = "ABCDEFGHI"
                Case "anaext.ax_combo2" : strNumCombo = "2" : strLettere = "ABCDE"
                Case "anaext.ax_combo3" : strNumCombo = "3" : strLettere = "ABCDEFGHILMNOPQRSTUV"
                Case Else : Return True
            End Select

            Sql = "SELECT * FROM tabaext WHERE codditt = @p0 AND tb_tipork = 'C'"
            dttTabaext = OpenRecordsetPar(Sql, CLE__APP.DBTIPO.DBAZI, LeggidttPar(dttPar, "strDitta"))
            If dttTabaext.Rows.Count <> 0 Then
                Dim rCp As DataRow = dttTabaext.Rows(0)
                strCase = "CASE"
                For i = 0 To strLettere.Length - 1
                    strCase &= " WHEN " & strCombo & " = '" & strLettere.Chars(i) & "' THEN " & _
                               CStrSQL(NTSCStr(rCp.Item("tb_helpcom" & strNumCombo & "_" & strLettere.Chars(i))))
                Next
                ScrividttPar(dttPar, "strTmpAnaext", strCase & " END AS " & strAlias & " , ")
            End If

            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, Sql, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Colonna "codice - descrizione" (ds_valcombo E) di una dimensione numerica: il codice
    ''' senza spazi seguito dalla descrizione, '***' se la descrizione manca.
    ''' </summary>
    Public Overridable Function StringaNumerica(ByRef dttPar As DataTable, ByVal dtrTabdime As DataRow, ByVal dtrDwselect As DataRow) As Boolean
        Try
            ScrividttPar(dttPar, "strTmp", " CASE WHEN " & NTSCStr(dtrTabdime.Item("tb_fieldnamd")) & " IS NULL THEN '***' ELSE LTRIM(RTRIM(STR(" & _
                         NTSCStr(dtrTabdime.Item("tb_fieldname")) & "))) + ' - ' + " & NTSCStr(dtrTabdime.Item("tb_fieldnamd")) & _
                         " END AS " & NTSCStr(dtrTabdime.Item("tb_alias")) & " , ")
            AccodadttPar(dttPar, "strStringa", LeggidttPar(dttPar, "strTmp"))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------
    ' Punti in cui una classe derivata puo' ridefinire i pezzi della query di CreaQuery / QueryGenerica
    ' (leggendo e scrivendo dttPar). Qui non cambiano nulla.
    '------------------------------------------------------------------------------------------------------------
    Public Overridable Function RidefinisciQuerySelectFieldName(ByRef dttPar As DataTable) As Boolean
        Return True
    End Function
    Public Overridable Sub RidefinisciQuerySelect(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryFrom(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryOnArtico(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryInnerLeftJoin(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryBeforeComponiSelectFrom(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryWhere(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryWhereGroupbyHavingOrderby(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryGroupBy(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryHaving(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryOrderBy(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryGenericaInizioFrom(ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQuery_(ByVal strAlias As String, ByRef dttPar As DataTable)
    End Sub
    Public Overridable Sub RidefinisciQueryAggiungiJoin(ByRef dttPar As DataTable)
    End Sub

End Class
