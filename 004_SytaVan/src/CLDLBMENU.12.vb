' Looks up an article's sale price from quantity-banded price lists and its weighted average cost
' from stock and movement tables, for one company code (codditt). CercaPrezzoVCL tries an
' account-specific price row first and then a general one, and reports the matched row's band and
' origin through ByRef outputs. CercaCostoMedioPond finds the current stock. It then walks back
' through valuing movements, newest date first, until that quantity is covered by purchase value,
' and falls back to the last cost when stock is not positive. The shorter overloads fill in
' Nothing and forward to the fullest overload, passing first through the CheckInvokeCustomFunction
' hook, which can supply the result instead. Errors are rethrown as NTSException built by
' GestError, with the SQL text where one exists.
Imports System.Data.Common
Imports System.Reflection
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.OB__GVAR

Partial Public Class CLDLBMENU
    Inherits SytaVan.CLD__BASE

    ''' <summary>
    ''' Returns True on every path that returns normally, so callers tell a miss by dPrezzo = 0. In
    ''' that case dDaQuant and dAquant keep 0 and the large default upper bound. strTipovalout ends
    ''' as "S" for an account row, "G" for a general row, or the input code when nothing matched.
    ''' </summary>
    Public Overridable Function CercaPrezzoVCL(ByVal strDitta As String, ByVal strCodart As String, ByVal lConto As Integer, ByVal nListino As Integer, ByVal strTipoval As String, ByVal dtDatdoc As Date, ByVal nCodvalu As Integer, ByVal dQuant As Decimal, ByRef dPrezzo As Decimal, ByRef strTipovalout As String, ByRef dDaQuant As Decimal, ByRef dAquant As Decimal) As Boolean
        Dim sqlstr As String = ""
        Dim tblTemp As New DataTable
        Try
            Dim dQuantAss As Decimal
            dPrezzo = 0
            dDaQuant = 0
            dAquant = 9999999999D
            strTipovalout = strTipoval

            ' Quantities are matched by magnitude and a zero quantity is looked up as one unit,
            ' e.g. -5 searches the band containing 5 and 0 searches the band containing 1.
            dQuantAss = Math.Abs(dQuant)
            If dQuantAss = 0 Then dQuantAss = 1

            ' Code "G" skips the account lookup and goes straight to the general list. Otherwise
            ' the account lookup runs only for a non-negative list number and a positive account.
            If strTipoval = "G" Then
                ' Sola ricerca nella fascia
            ElseIf (nListino = 0 Or nListino > 0) And lConto > 0 Then
                ' Cerca nella fascia i-esima prezzo conto
                sqlstr = " SELECT TOP 1 lc_prezzo, lc_codtpro, lc_daquant, lc_aquant, lc_perqta, lc_unmis " & _
                        " FROM listini " & _
                        " WHERE codditt = " & CStrSQL(strDitta) & _
                        " And lc_codart = " & CStrSQL(strCodart) & _
                        " AND (lc_conto = " & lConto & " ) AND lc_codlavo = 0 AND ( lc_listino = " & nListino & ") AND " & _
                        "lc_codvalu = " & nCodvalu & " AND lc_datagg <= " & CDataSQL(dtDatdoc) & _
                        " AND lc_datscad >= " & CDataSQL(dtDatdoc) & " AND lc_daquant <= " & CDblSQL(dQuantAss) & " AND lc_aquant >= " & CDblSQL(dQuantAss) & _
                        " ORDER BY lc_codtpro DESC, lc_datagg DESC, lc_daquant"
                ' TOP 1 with this ORDER BY picks the highest lc_codtpro first, then the most
                ' recent lc_datagg, then the lowest band start among rows valid on the document
                ' date for this quantity.
                tblTemp = Me.OpenRecordset(sqlstr)
                If tblTemp.Rows.Count > 0 Then
                    dPrezzo = NTSCDec(tblTemp.Rows(0)("lc_prezzo"))
                    strTipovalout = "S"
                    dDaQuant = NTSCDec(tblTemp.Rows(0)("lc_daquant"))
                    dAquant = NTSCDec(tblTemp.Rows(0)("lc_aquant"))
                End If
                If dPrezzo <> 0 Then Return True

                ' With code "S" the general list is never consulted, even on a zero price.
                ' Otherwise a missing or zero-priced account row falls through, and any "S" and
                ' band values set above stay if the general search also finds nothing.
                If strTipoval = "S" Then Return True
            End If

            ' Same query restricted to rows with no account (lc_conto = 0), so it only runs when a
            ' specific list number is given.
            If nListino > 0 Then
                ' Cerca nella fascia i-esima prezzo normale (listini solo quantita)
                sqlstr = " SELECT TOP 1 lc_prezzo, lc_codtpro, lc_daquant, lc_aquant, lc_perqta, lc_unmis " & _
                        " FROM listini " & _
                        " WHERE codditt = " & CStrSQL(strDitta) & _
                        " And lc_codart = " & CStrSQL(strCodart) & _
                        " AND ( lc_conto = 0) AND lc_codlavo = 0 AND (lc_listino = " & nListino & " ) AND " & _
                        "lc_codvalu = " & nCodvalu & " AND lc_datagg <= " & CDataSQL(dtDatdoc) & _
                        " AND lc_datscad >= " & CDataSQL(dtDatdoc) & " AND lc_daquant <= " & CDblSQL(dQuantAss) & " AND lc_aquant >= " & CDblSQL(dQuantAss) & _
                        " ORDER BY lc_codtpro DESC,  lc_datagg DESC, lc_daquant;"
                tblTemp = Me.OpenRecordset(sqlstr)
                If tblTemp.Rows.Count > 0 Then
                    dPrezzo = NTSCDec(tblTemp.Rows(0)("lc_prezzo"))
                    strTipovalout = "G"
                    dDaQuant = NTSCDec(tblTemp.Rows(0)("lc_daquant"))
                    dAquant = NTSCDec(tblTemp.Rows(0)("lc_aquant"))
                End If
                If dPrezzo <> 0 Then Return True
            End If

        Catch ex As Exception
            ' sqlstr is passed so the reported error carries the last query attempted.
            Throw New NTSException(GestError(ex, Me, sqlstr, oApp.InfoError))
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Forwards with no in-memory dataset, so the data is read from the database.
    ''' </summary>
    Public Overridable Function CercaCostoMedioPond(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal nCodmaga As Integer, ByVal dPerqta As Decimal) As Decimal
        Try
            ' Chiamo l'overload
            Return CercaCostoMedioPond(strDitta, strCodart, nFase, nCodmaga, dPerqta, Nothing)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try
    End Function

    Public Overridable Function CercaCostoMedioPond(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal nCodmaga As Integer, ByVal dPerqta As Decimal, ByVal dsTableInMem As DataSet) As Decimal
        Try
            Dim Params As New ArrayList(New Object() {strDitta, strCodart, nFase, nCodmaga, dPerqta, dsTableInMem}) : Dim ret_value As Object = Nothing
            ' If a custom implementation handles the call, its return value is used as is.
            If CheckInvokeCustomFunction(CustomClass, Me, MethodInfo.GetCurrentMethod(), Params, ret_value) Then Return NTSCDec(ret_value)
            ' Passes strErr as Nothing, which makes an uncovered stock quantity throw instead of
            ' returning an error text.
            Return CercaCostoMedioPond(strDitta, strCodart, nFase, nCodmaga, dPerqta, Nothing, Nothing)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Result is the value of the newest valuing movements that cover current stock, divided by
    ''' current stock and multiplied by dPerqta, rounded to unit-price decimals. A non-Nothing
    ''' strErr turns a coverage shortfall into a message plus a 0 result.
    ''' </summary>
    Public Overridable Function CercaCostoMedioPond(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal nCodmaga As Integer, ByVal dPerqta As Decimal, ByVal dsTableInMem As DataSet, ByRef strErr As String) As Decimal
        Dim sqlstr As String = ""
        Dim dTotAttuale As Decimal ' Esistenze attuali di magazzino per valorizzazione media ponderata
        Dim dtUltAgg As Date        ' Ultima data di aggiornamento
        Dim dTotStorico As Decimal  ' Esistenze storiche per valorizzationi storiche
        Dim dCostoUltimo As Decimal ' Ultimo costo
        Dim dsTemp As DataSet       ' Variabile tabella temporanea
        Dim rsTemp() As DataRow
        Dim dAcquisito As Decimal
        Dim i As Integer = 0
        Dim strSottoTitolo As String
        Try
            Dim Params As New ArrayList(New Object() {strDitta, strCodart, nFase, nCodmaga, dPerqta, dsTableInMem, strErr}) : Dim ret_value As Object = Nothing
            If CheckInvokeCustomFunction(CustomClass, Me, MethodInfo.GetCurrentMethod(), Params, ret_value) Then
                ' strErr is read back from the parameter list because a ByRef argument cannot
                ' travel through the ArrayList.
                strErr = NTSCStr(Params(6))
                Return NTSCDec(ret_value)
            End If

            ' Verifica se l'utente ha impostato Costo storico
            ' Esistenze attuali di magazzino per valorizzazione media ponderata
            If oApp.oGvar.bCostoMedioPondNoStorico Then
                ' With this option set, only movements after the company's tb_dtulap date are
                ' walked, and the stored opening balances below cover what is left.
                sqlstr = "SELECT tb_dtulap FROM tabanaz WHERE codditt = " & CStrSQL(strDitta)
                dsTemp = Me.OpenRecordset(sqlstr, DBTIPO.DBAZI, "TABANAZ")
                If dsTemp.Tables("TABANAZ").Rows.Count > 0 Then dtUltAgg = NTSCDate(dsTemp.Tables("TABANAZ").Rows(0)("tb_dtulap"))
                dsTemp.Tables.Clear()
            Else
                dtUltAgg = NTSCDate(IntSetDate("01/01/1900"))
            End If

            dTotAttuale = 0
            If Not dsTableInMem Is Nothing Then
                ' In-memory path: rows are filtered by company and article only, and the
                ' precomputed "somma" column supplies the stock. nCodmaga here only changes the
                ' wording of the message.
                rsTemp = dsTableInMem.Tables("MAGAPRO").Select("artpro.codditt = " & CStrSQL(strDitta) & " AND artpro.ap_codart = " & CStrSQL(strCodart))
                ' strSottoTitolo describes the warehouse scope and is embedded in the shortfall
                ' message built at the end.
                strSottoTitolo = oApp.Tr(Me, 131203219853223401, "su tutti i magazzini,")
                If nCodmaga = -1 Then
                    strSottoTitolo = oApp.Tr(Me, 131203220124196845, "sui magazzini merce propria,")
                ElseIf nCodmaga = -2 Then
                    strSottoTitolo = oApp.Tr(Me, 131203220244296972, "sui magazzini merce altrui,")
                ElseIf nCodmaga > 0 Then
                    strSottoTitolo = oApp.Tr(Me, 131203220334950040, "sul magazzino |" & nCodmaga & "|,")
                End If
                If rsTemp.Length > 0 Then
                    If IsNumeric(rsTemp(0)("somma")) Then dTotAttuale = ArrDbl(NTSCDec(rsTemp(0)("somma")), oApp.NDecQta)
                End If
            Else
                ' Sums current stock over the article's warehouses for the phase. nCodmaga -1
                ' keeps tb_flclavo blank or F (own goods), -2 keeps C or X (others' goods), a
                ' positive value keeps one warehouse, and any other value keeps all.
                sqlstr = "SELECT Sum(artpro.ap_esist) AS somma " & _
                       "FROM tabmaga INNER JOIN artpro ON tabmaga.codditt = artpro.codditt AND  tabmaga.tb_codmaga = artpro.ap_magaz " & _
                       "WHERE artpro.codditt = " & CStrSQL(strDitta) & _
                       " AND artpro.ap_codart = " & CStrSQL(strCodart) & _
                       " AND artpro.ap_fase = " & CStr(nFase) & " "
                strSottoTitolo = oApp.Tr(Me, 131203226285878956, "su tutti i magazzini,")
                If nCodmaga = -1 Then
                    strSottoTitolo = oApp.Tr(Me, 131203226432557518, "sui magazzini merce propria,")
                    sqlstr = sqlstr & " AND (tabmaga.tb_flclavo =' ' OR tabmaga.tb_flclavo ='F')"
                ElseIf nCodmaga = -2 Then
                    strSottoTitolo = oApp.Tr(Me, 131203226556133886, "sui magazzini merce altrui,")
                    sqlstr = sqlstr & " AND (tabmaga.tb_flclavo ='C' OR tabmaga.tb_flclavo ='X')"
                ElseIf nCodmaga > 0 Then
                    strSottoTitolo = oApp.Tr(Me, 131203226658379252, "sul magazzino |" & nCodmaga & "|,")
                    sqlstr = sqlstr & " and artpro.ap_magaz = " & nCodmaga
                End If
                dsTemp = Me.OpenRecordset(sqlstr, DBTIPO.DBAZI, "MAGAPRO")
                If dsTemp.Tables("MAGAPRO").Rows.Count > 0 Then
                    ' A null sum (no matching rows) fails IsNumeric and leaves stock at 0, which
                    ' leads to the last-cost branch.
                    If IsNumeric(dsTemp.Tables("MAGAPRO").Rows(0)("somma")) Then dTotAttuale = ArrDbl(NTSCDec(dsTemp.Tables("MAGAPRO").Rows(0)("somma")), oApp.NDecQta)
                End If
                dsTemp.Tables.Clear()
            End If

            ' With no positive stock there is nothing to average, so the last cost apx_ultcos is
            ' returned. It is not scaled by dPerqta. If that is zero and an initial quantity
            ' exists, initial value / initial quantity × dPerqta is used instead, e.g. 200 / 50 ×
            ' 1 = 4. With no ARTPROX row the result is 0.
            If dTotAttuale <= 0 Then
                sqlstr = "SELECT apx_ultcos, apx_giaini, apx_vgiaini " & _
                        "FROM artprox " & _
                        "WHERE codditt = " & CStrSQL(strDitta) & _
                        " AND apx_codart = " & CStrSQL(strCodart) & _
                        " AND apx_fase = " & nFase
                dsTemp = Me.OpenRecordset(sqlstr, DBTIPO.DBAZI, "ARTPROX")
                If dsTemp.Tables("ARTPROX").Rows.Count > 0 Then
                    ' Verifica se c'è l'ultimo costo
                    With dsTemp.Tables("ARTPROX").Rows(0)
                        dCostoUltimo = ArrDbl(NTSCDec(.Item("apx_ultcos")), Me.TrovaNdecSuPrzUn(0))
                        If dCostoUltimo = 0 And NTSCDec(.Item("apx_giaini")) <> 0 Then
                            ' Se non c'è l'ultimo costo verific l'ultimo carico (merce di partenza)
                            dCostoUltimo = ArrDbl(NTSCDec(.Item("apx_vgiaini")) / NTSCDec(.Item("apx_giaini")) * dPerqta, Me.TrovaNdecSuPrzUn(0))
                        End If
                    End With
                End If
                ' Restituisco il risultato
                CercaCostoMedioPond = dCostoUltimo
                dsTemp.Tables.Clear()

                Exit Function
            End If

            ' dTotStorico is the quantity still to be covered and dAcquisito the value collected
            ' for it.
            dTotStorico = dTotAttuale
            dAcquisito = 0

            ' Calcolo ultimo valore medio risalendo con gli esistenze storiche
            If Not dsTableInMem Is Nothing Then
                ' The walk below uses these rows in the order Select returns them and reads their
                ' Quant and Valore columns.
                rsTemp = dsTableInMem.Tables("ARTPROX").Select("keymag.codditt = " & CStrSQL(strDitta) & _
                                                                " AND keymag.km_codart = " & CStrSQL(strCodart))
            Else
                ' One row per movement date, with quantity and value signed by the reason's
                ' tb_valoriz. Only reasons with non-zero tb_valoriz and tb_vvaloriz count. Newest
                ' dates come first so the most recent loads cover stock first.
                sqlstr = "SELECT keymag.km_aammgg, Sum(movmag.mm_quant * tabcaum.tb_valoriz) AS Quant, " & _
                            " Sum(movmag.mm_valore * tabcaum.tb_valoriz) AS Valore " & _
                            "FROM tabmaga INNER JOIN (tabcaum INNER JOIN (movmag INNER JOIN keymag ON  (movmag.codditt = keymag.codditt) AND (movmag.mm_riga = keymag.km_riga) AND " & _
                            " (movmag.mm_tipork = keymag.km_tipork) AND (movmag.mm_serie = keymag.km_serie) AND " & _
                            " (movmag.mm_anno = keymag.km_anno) AND (movmag.mm_numdoc = keymag.km_numdoc)) ON " & _
                            " tabcaum.tb_codcaum = keymag.km_causale) ON tabmaga.codditt = keymag.codditt AND  tabmaga.tb_codmaga = keymag.km_magaz " & _
                            "WHERE keymag.codditt = " & CStrSQL(strDitta) & " AND keymag.km_codart = " & CStrSQL(strCodart) & _
                            " AND keymag.km_fase = " & CStr(nFase) & " AND tabcaum.tb_valoriz <> 0 AND tabcaum.tb_vvaloriz <> 0 "

                If nCodmaga = -1 Then
                    sqlstr = sqlstr & " AND (tabmaga.tb_flclavo = ' ' OR tabmaga.tb_flclavo = 'F') "
                ElseIf nCodmaga = -2 Then
                    sqlstr = sqlstr & " AND (tabmaga.tb_flclavo = 'C' OR tabmaga.tb_flclavo = 'X') "
                ElseIf nCodmaga > 0 Then
                    sqlstr = sqlstr & " AND keymag.km_magaz = " & nCodmaga & " "
                End If

                If oApp.oGvar.bCostoMedioPondNoStorico Then
                    ' Limits movements to those after the last update date, leaving older quantity
                    ' to the opening balances.
                    sqlstr = sqlstr & "AND keymag.km_aammgg > " & CDataSQL(dtUltAgg.ToShortDateString)
                End If

                sqlstr = sqlstr & " GROUP BY keymag.km_codart, keymag.km_fase, keymag.km_aammgg  "
                sqlstr = sqlstr & " ORDER BY keymag.km_aammgg DESC "

                dsTemp = Me.OpenRecordset(sqlstr, DBTIPO.DBAZI, "ARTPROX")
                rsTemp = dsTemp.Tables("ARTPROX").Select
            End If

            If rsTemp.Length > 0 Then
                i = 0
                ' Worked example: stock 100, newest row 60 qty / 600 value, next row 80 / 1200.
                ' The first row adds 600 and leaves 40. The second adds 40 × 15 = 600 and leaves
                ' 0, giving 1200 / 100 × dPerqta. A row with a negative net quantity goes to the
                ' Else branch, adding its negative value and raising the remainder.
                While Not (i = rsTemp.Length Or dTotStorico <= 0)
                    If NTSCDec(rsTemp(i)("Quant")) >= dTotStorico Then
                        ' Only the needed part of a row is taken, at that row's average unit
                        ' value. The zero check guards the division, which can only matter when
                        ' the remainder is also zero or less.
                        If NTSCDec(rsTemp(i)("Quant")) <> 0 Then dAcquisito = dAcquisito + (dTotStorico * (NTSCDec(rsTemp(i)("Valore")) / NTSCDec(rsTemp(i)("Quant"))))
                        dTotStorico = 0
                    Else
                        dAcquisito = dAcquisito + NTSCDec(rsTemp(i)("Valore"))
                        ' Rounding to quantity decimals lets the remainder reach exactly zero
                        ' instead of leaving a tiny residue.
                        dTotStorico = ArrDbl(dTotStorico - NTSCDec(rsTemp(i)("Quant")), oApp.NDecQta)
                    End If
                    i = i + 1
                End While
            End If

            ' Non ci sono esistente, quindi devo controllare se ci sono esistenze iniziali
            If dTotStorico > 0 And oApp.oGvar.bCostoMedioPondNoStorico Then
                ' Opening balances pick the same scope as nCodmaga. -1 uses the own-goods columns
                ' and -2 uses totals minus those. A positive value reads the single-warehouse row
                ' in artdef, and anything else reads the totals.
                If nCodmaga = -1 Then
                    sqlstr = "SELECT adx_lesist AS Quant, adx_lvalesi AS Valore FROM artdefx WHERE codditt = " & CStrSQL(strDitta) & _
                            " AND adx_codart = " & CStrSQL(strCodart) & _
                            " AND adx_fase = " & nFase
                ElseIf nCodmaga = -2 Then
                    sqlstr = "SELECT (adx_esist - adx_lesist) AS Quant, (adx_valesi - adx_lvalesi) AS Valore FROM artdefx WHERE codditt = " & CStrSQL(strDitta) & _
                            " AND adx_codart = " & CStrSQL(strCodart) & _
                            " AND adx_fase = " & nFase
                ElseIf nCodmaga > 0 Then
                    sqlstr = "SELECT ad_esist AS Quant, ad_valesi AS Valore FROM artdef WHERE codditt = " & CStrSQL(strDitta) & _
                            " AND ad_codart = " & CStrSQL(strCodart) & _
                            " AND ad_fase = " & nFase & _
                            " AND ad_magaz = " & nCodmaga
                Else
                    sqlstr = "SELECT adx_esist AS Quant, adx_valesi AS Valore FROM artdefx WHERE codditt = " & CStrSQL(strDitta) & _
                            " AND adx_codart = " & CStrSQL(strCodart) & _
                            " AND adx_fase = " & nFase
                End If
                dsTemp = Me.OpenRecordset(sqlstr, DBTIPO.DBAZI, "ARTDE")
                If dsTemp.Tables("ARTDE").Rows.Count > 0 Then
                    With dsTemp.Tables("ARTDE").Rows(0)
                        ' Same cover rule as the movement walk, applied once to the opening
                        ' balance.
                        If NTSCDec(.Item("Quant")) >= dTotStorico Then
                            If NTSCDec(.Item("Quant")) <> 0 Then dAcquisito = dAcquisito + (dTotStorico * (NTSCDec(.Item("Valore")) / NTSCDec(.Item("Quant"))))
                            dTotStorico = 0
                        Else
                            dAcquisito = dAcquisito + NTSCDec(.Item("Valore"))
                            dTotStorico = ArrDbl(dTotStorico - NTSCDec(.Item("Quant")), oApp.NDecQta)
                        End If
                    End With
                End If
                dsTemp.Tables.Clear()
            End If

            ' Stock still uncovered means no valuation can be made for part of it. The message
            ' reports total stock and the quantity actually valued.
            If dTotStorico > 0 Then
                strSottoTitolo = oApp.Tr(Me, 130697870693087526, "Calcolo del costo medio ponderato attuale(articolo |" & UCase(strCodart) & "|): impossibile rilevare i carichi valorizzanti, |" & strSottoTitolo & "| relativi a |" & Format(dTotAttuale, oApp.FormatQta) & "| quantità (costo medio ponderato rilevato solo su |" & Format(ArrDbl(dTotAttuale - dTotStorico, oApp.NDecQta), oApp.FormatQta) & "| quantità).")
                ' A Nothing strErr means the caller wants an exception. Any other string receives
                ' the message, and 0 is returned.
                If strErr Is Nothing Then Throw New NTSException(strSottoTitolo)
                strErr = strSottoTitolo
                Return 0
            Else
                ' dTotAttuale is positive here, because zero or negative stock already left
                ' through the last-cost branch.
                Return ArrDbl(dAcquisito / dTotAttuale * dPerqta, Me.TrovaNdecSuPrzUn(0))
            End If
        Catch ex As Exception
            ' Wraps any failure, including the thrown shortfall message, together with the last
            ' query text.
            Throw New NTSException(GestError(ex, Me, sqlstr, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Forwards with Nothing as the added last argument. dtData is passed along as a string.
    ''' </summary>
    Public Overridable Function CercaPrezzoFifo(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal nCodmaga As Integer, _
                                                ByVal dtData As String, ByVal dQta As Decimal, ByVal nConsEsPrenImp As Integer, ByRef dValoretot As Decimal, ByRef strErr As String) As Decimal
        Try
            ' Chiamo l'overload
            Return CercaPrezzoFifo(strDitta, strCodart, nFase, nCodmaga, dtData, dQta, nConsEsPrenImp, dValoretot, strErr, Nothing)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try
    End Function

End Class
