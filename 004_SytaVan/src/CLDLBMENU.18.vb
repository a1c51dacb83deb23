' Writes prices into the listini table and keeps the validity periods of successive prices for the
' same key from overlapping. A chain of ScriviPrezzo overloads fills in defaults for the expiry
' text, lCoddest and strParent, and ends in the full overload, which does the work. Each overload
' that builds an argument list first lets CheckInvokeCustomFunction on CustomClass take over the
' call and supply the result. The full overload either updates the row with the same start date
' and starting quantity, or inserts a new row, shortens the earlier row still open on that date
' and reads back the new row's lc_progr. Every OpenRecordset and Execute call receives the
' optional dbConn; ScriviSconto only forwards to a longer overload.
Imports System.Reflection
Imports SytaVan.CLN__STD

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Shortest overload, with no custom-function check of its own. It calls the overload that
    ''' takes lCoddest, passing an empty expiry text and lCoddest 0, so that overload's check still
    ''' runs. Any error is passed to GestError and rethrown as an NTSException.
    ''' </summary>
    Public Overridable Function ScriviPrezzo(ByVal strDitta As String, _
                                         ByVal strCodartListino As String, _
                                         ByVal nFase As Integer, ByVal nCodlavo As Integer, ByVal strTipo As String, ByVal nListino As Integer, _
                                         ByVal lConto As Integer, ByVal nCodvalu As Integer, ByVal strUnmis As String, ByVal nCodtpro As Integer, _
                                         ByVal dDaQuant As Decimal, ByVal dtDatAgg As Date, ByVal dPrezzo As Decimal, ByVal dtDatscadPromo As Date, ByVal dPerqta As Decimal, _
                                         ByVal dAquant As Decimal, ByVal strNote As String, ByVal strNetto As String, ByVal bUpdateexistingrk As Boolean, Optional ByVal dbConn As System.Data.Common.DbConnection = Nothing) As Integer
        Try
            Return ScriviPrezzo(strDitta, strCodartListino, nFase, nCodlavo, strTipo, nListino, lConto, nCodvalu, strUnmis, nCodtpro, dDaQuant, dtDatAgg, dPrezzo, dtDatscadPromo, dPerqta, dAquant, strNote, strNetto, bUpdateexistingrk, "", 0, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Overload without lCoddest. It offers the call to a custom implementation and otherwise
    ''' forwards with lCoddest 0.
    ''' </summary>
    Public Overridable Function ScriviPrezzo(ByVal strDitta As String, _
                                         ByVal strCodartListino As String, _
                                         ByVal nFase As Integer, ByVal nCodlavo As Integer, ByVal strTipo As String, ByVal nListino As Integer, _
                                         ByVal lConto As Integer, ByVal nCodvalu As Integer, ByVal strUnmis As String, ByVal nCodtpro As Integer, _
                                         ByVal dDaQuant As Decimal, ByVal dtDatAgg As Date, ByVal dPrezzo As Decimal, ByVal dtDatscadPromo As Date, ByVal dPerqta As Decimal, _
                                         ByVal dAquant As Decimal, ByVal strNote As String, ByVal strNetto As String, ByVal bUpdateexistingrk As Boolean, _
                                         ByVal strDataScadenzaListino As String, Optional ByVal dbConn As System.Data.Common.DbConnection = Nothing) As Integer
        Try
            Dim coll As ArrayList
            Dim objReturn As Object = Nothing

            ' The arguments are packed in declaration order, with dbConn last, and handed to
            ' CheckInvokeCustomFunction together with this method's MethodInfo.
            coll = New ArrayList(New Object() {strDitta, strCodartListino, nFase, nCodlavo, strTipo, nListino, _
                                               lConto, nCodvalu, strUnmis, nCodtpro, _
                                               dDaQuant, dtDatAgg, dPrezzo, dtDatscadPromo, dPerqta, _
                                               dAquant, strNote, strNetto, bUpdateexistingrk, strDataScadenzaListino, _
                                               dbConn})
            ' When CheckInvokeCustomFunction returns True, the value it placed in objReturn is
            ' converted with NTSCInt and returned, and the standard path is skipped.
            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod(), coll, objReturn) Then
                Return NTSCInt(objReturn)
            Else
                Return ScriviPrezzo(strDitta, strCodartListino, nFase, nCodlavo, strTipo, nListino, lConto, nCodvalu, strUnmis, nCodtpro, dDaQuant, dtDatAgg, dPrezzo, dtDatscadPromo, dPerqta, dAquant, strNote, strNetto, bUpdateexistingrk, strDataScadenzaListino, 0, dbConn)
            End If
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Overload without strParent. It offers the call to a custom implementation in the same way
    ''' and otherwise forwards with an empty strParent.
    ''' </summary>
    Public Overridable Function ScriviPrezzo(ByVal strDitta As String, _
                                         ByVal strCodartListino As String, _
                                         ByVal nFase As Integer, ByVal nCodlavo As Integer, ByVal strTipo As String, ByVal nListino As Integer, _
                                         ByVal lConto As Integer, ByVal nCodvalu As Integer, ByVal strUnmis As String, ByVal nCodtpro As Integer, _
                                         ByVal dDaQuant As Decimal, ByVal dtDatAgg As Date, ByVal dPrezzo As Decimal, ByVal dtDatscadPromo As Date, ByVal dPerqta As Decimal, _
                                         ByVal dAquant As Decimal, ByVal strNote As String, ByVal strNetto As String, ByVal bUpdateexistingrk As Boolean, _
                                         ByVal strDataScadenzaListino As String, ByVal lCoddest As Integer, Optional ByVal dbConn As System.Data.Common.DbConnection = Nothing) As Integer
        Try
            Dim coll As ArrayList
            Dim objReturn As Object = Nothing

            coll = New ArrayList(New Object() {strDitta, strCodartListino, nFase, nCodlavo, strTipo, nListino, _
                                               lConto, nCodvalu, strUnmis, nCodtpro, _
                                               dDaQuant, dtDatAgg, dPrezzo, dtDatscadPromo, dPerqta, _
                                               dAquant, strNote, strNetto, bUpdateexistingrk, strDataScadenzaListino, _
                                               lCoddest, dbConn})
            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod(), coll, objReturn) Then
                Return NTSCInt(objReturn)
            Else
                ' An empty strParent keeps the update mode at its default "2" and turns off the
                ' lc_netto handling that applies only to BNMGELCT.
                Return ScriviPrezzo(strDitta, strCodartListino, nFase, nCodlavo, strTipo, nListino, lConto, nCodvalu, strUnmis, nCodtpro, dDaQuant, dtDatAgg, dPrezzo, dtDatscadPromo, dPerqta, dAquant, strNote, strNetto, bUpdateexistingrk, strDataScadenzaListino, lCoddest, "", dbConn)
            End If
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Full implementation. It returns the lc_progr of the row written or matched. It returns 0
    ''' when mode "4" finds a covering row, when mode "3" meets a later net row, or when the
    ''' inserted row is not found on read-back. Every query filters on the same key columns with
    ''' lc_codcas blank, and lc_datagg and lc_daquant tell rows of one key apart.
    ''' </summary>
    Public Overridable Function ScriviPrezzo(ByVal strDitta As String, _
                                         ByVal strCodartListino As String, _
                                         ByVal nFase As Integer, ByVal nCodlavo As Integer, ByVal strTipo As String, ByVal nListino As Integer, _
                                         ByVal lConto As Integer, ByVal nCodvalu As Integer, ByVal strUnmis As String, ByVal nCodtpro As Integer, _
                                         ByVal dDaQuant As Decimal, ByVal dtDatAgg As Date, ByVal dPrezzo As Decimal, ByVal dtDatscadPromo As Date, ByVal dPerqta As Decimal, _
                                         ByVal dAquant As Decimal, ByVal strNote As String, ByVal strNetto As String, ByVal bUpdateexistingrk As Boolean, _
                                         ByVal strDataScadenzaListino As String, ByVal lCoddest As Integer, ByVal strParent As String, Optional ByVal dbConn As System.Data.Common.DbConnection = Nothing) As Integer
        Dim rs As DataTable
        Dim strTipoAggListNetti As String = "2"
        Dim strSQL As String = ""
        Dim strScadListino As String

        strScadListino = ""
        ' rs is created before the Try so the Finally can always call Clear on it, even if an
        ' error occurs before the first query.
        rs = New DataTable

        Try
            Dim coll As ArrayList
            Dim objReturn As Object = Nothing

            coll = New ArrayList(New Object() {strDitta, strCodartListino, nFase, nCodlavo, strTipo, nListino, _
                                               lConto, nCodvalu, strUnmis, nCodtpro, _
                                               dDaQuant, dtDatAgg, dPrezzo, dtDatscadPromo, dPerqta, _
                                               dAquant, strNote, strNetto, bUpdateexistingrk, strDataScadenzaListino, _
                                               lCoddest, strParent, dbConn})
            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod(), coll, objReturn) Then
                Return NTSCInt(objReturn)
            End If

            ' The update mode is read from the company setting only when strParent is BNMGELCT.
            ' Values "1" to "4" are handled below, and any other value leaves lc_netto as the
            ' caller passed it.
            If strParent = "BNMGELCT" Then strTipoAggListNetti = GetSettingBusDitt(strDitta, "BSMGELCT", "OPZIONI", ".", "TipoAggListNetti", "2", " ", "2") 'per compatibilit con versioni precedenti

            ScriviPrezzo = 0

            ' With lConto 0, lCoddest is forced to 0 so every query below matches only
            ' general-list rows.
            If lConto = 0 Then ' quando il listino  generale mi passano lconto = 0 che non  presente in tabella
                lCoddest = 0
            End If

            ' Mode "4" writes nothing when an existing row of the same key already covers both
            ' dtDatAgg, within lc_datagg to lc_datscad, and dDaQuant, within lc_daquant to
            ' lc_aquant. In that case the function returns 0.
            If strTipoAggListNetti = "4" Then
                strSQL = "SELECT TOP 1 1 FROM listini WHERE codditt = " & CStrSQL(strDitta) & "   AND lc_codart = " & CStrSQL(strCodartListino) & "   AND lc_codlavo = " & nCodlavo
                strSQL = strSQL & "   AND lc_conto = " & lConto & "   AND lc_coddest = " & lCoddest & "   AND lc_codvalu = " & nCodvalu & "   AND lc_codtpro = " & nCodtpro
                strSQL = strSQL & "   AND lc_listino = " & nListino & "   AND " & CDataSQL(dtDatAgg) & " BETWEEN lc_datagg AND lc_datscad " & "   AND " & CDblSQL(dDaQuant)
                strSQL = strSQL & " BETWEEN lc_daquant AND lc_aquant    AND lc_unmis = " & CStrSQL(strUnmis) & "   AND lc_fase = " & nFase & "   AND lc_codcas = ' '"
                If OpenRecordset(strSQL, , dbConn).Rows.Count > 0 Then Exit Function
                ' When no covering row exists, mode "4" continues exactly as mode "2".
                strTipoAggListNetti = "2"
            End If

            ' Looks for the row with exactly the same start date and starting quantity.
            strSQL = "SELECT lc_progr, lc_netto FROM listini WHERE codditt = " & CStrSQL(strDitta) & " AND lc_codart = " & CStrSQL(strCodartListino) & " AND lc_codlavo = " & nCodlavo
            strSQL = strSQL & " AND lc_conto = " & lConto & " AND lc_coddest = " & lCoddest & " AND lc_codvalu = " & nCodvalu & " AND lc_codtpro = " & nCodtpro
            strSQL = strSQL & " AND lc_listino = " & nListino & " AND lc_datagg = " & CDataSQL(dtDatAgg) & " AND lc_daquant = " & CDblSQL(dDaQuant)
            strSQL = strSQL & " AND lc_unmis = " & CStrSQL(strUnmis) & " AND lc_fase = " & nFase & " AND lc_codcas = ' '"
            rs = OpenRecordset(strSQL, , dbConn)

            ' An exact match is updated in place and never duplicated. Its lc_progr is the result
            ' whether or not the update happens.
            If rs.Rows.Count > 0 Then
                '...prende il progr. esistente
                ScriviPrezzo = NTSCInt(rs.Rows(0)("lc_progr"))
                ' When bUpdateexistingrk is False, the existing row is left as it is.
                If Not (bUpdateexistingrk) Then
                    rs.Clear()
                    Exit Function
                End If
                ' This applies when the existing row is net (lc_netto "S") and the caller is
                ' BNMGELCT. Mode "1" keeps the row net, mode "2" rewrites it as not net, and mode
                ' "3" leaves the row untouched.
                If strParent = "BNMGELCT" AndAlso NTSCStr(rs.Rows(0)("lc_netto")) = "S" Then
                    If strTipoAggListNetti = "1" Then strNetto = "S"
                    If strTipoAggListNetti = "2" Then strNetto = "N"
                    If strTipoAggListNetti = "3" Then
                        rs.Clear()
                        Exit Function
                    End If
                End If

                rs.Clear()
                ' Only lc_prezzo, lc_ultagg and lc_netto change. The dates, quantity range, note
                ' and type of the existing row are kept.
                strSQL = "UPDATE listini SET lc_prezzo = " & CDblSQL(dPrezzo) & ",     lc_ultagg = " & CDataOraSQL(Now) & ",     lc_netto = " & CStrSQL(strNetto) _
                         & " WHERE codditt = " & CStrSQL(strDitta) & " AND lc_codart = " & CStrSQL(strCodartListino) _
                         & " AND lc_codlavo = " & nCodlavo & " AND lc_conto = " & lConto & " AND lc_coddest = " & lCoddest & " AND lc_codvalu = " & nCodvalu _
                         & " AND lc_codtpro = " & nCodtpro & " AND lc_listino = " & nListino & " AND lc_datagg = " & CDataSQL(dtDatAgg) _
                         & " AND lc_daquant = " & CDblSQL(dDaQuant) & " AND lc_unmis = " & CStrSQL(strUnmis) & " AND lc_fase = " & nFase & " AND lc_codcas = ' '"
                Execute(strSQL, , dbConn)
                ' The account timestamp is touched only for a real account, meaning lConto greater
                ' than 0.
                If lConto > 0 Then UpdateTimeStampConto(strDitta, lConto, dbConn)
                Exit Function
            End If

            rs.Clear()

            ' The setting value is converted to Boolean, so its default "0" leaves this check off.
            If GetSettingBusDitt(strDitta, "BSMGELAR", "OPZIONI", ".", "SaltaPrezzoUguale", "0", " ", "0") Then
                ' Finds a row of the same key and starting quantity that is valid on dtDatAgg. If
                ' its price equals dPrezzo, no new row is inserted and that row's lc_progr is
                ' returned.
                strSQL = "SELECT TOP 1 lc_progr, lc_prezzo, lc_netto FROM listini WHERE codditt = " & CStrSQL(strDitta) & " AND lc_codart = " & CStrSQL(strCodartListino) & " AND lc_codlavo = " & nCodlavo
                strSQL = strSQL & " AND lc_conto = " & lConto & " AND lc_coddest = " & lCoddest & " AND lc_codvalu = " & nCodvalu & " AND lc_codtpro = " & nCodtpro
                strSQL = strSQL & " AND lc_listino = " & nListino & " AND lc_datagg <= " & CDataSQL(dtDatAgg) & " AND lc_datscad >= " & CDataSQL(dtDatAgg) & " AND lc_daquant = " & CDblSQL(dDaQuant)
                strSQL = strSQL & " AND lc_unmis = " & CStrSQL(strUnmis) & " AND lc_fase = " & nFase & " AND lc_codcas = ' '"
                rs = OpenRecordset(strSQL, , dbConn)
                If rs.Rows.Count > 0 Then
                    If NTSCDec(rs.Rows(0)("lc_prezzo")) = dPrezzo Then
                        ' Se trovato un prezzo valido uguale salta la scrittura
                        ScriviPrezzo = NTSCInt(rs.Rows(0)("lc_progr"))
                        rs.Clear()
                        Exit Function
                    End If
                End If
                rs.Clear()
            End If

            ' The account timestamp is updated here, before the later-row check, so it is also
            ' updated when mode "3" stops below.
            If lConto > 0 Then UpdateTimeStampConto(strDitta, lConto, dbConn)
            strScadListino = ""

            ' The ORDER BY sorts lc_datagg ascending, so TOP 1 is the nearest later row for the
            ' same key and starting quantity. That row sets the upper bound of the new row's
            ' validity.
            strSQL = "SELECT TOP 1 lc_datagg, lc_netto FROM listini WHERE codditt = " & CStrSQL(strDitta) & " AND lc_codart = " & CStrSQL(strCodartListino) & " AND lc_codlavo = " & nCodlavo
            strSQL = strSQL & " AND lc_conto = " & lConto & " AND lc_coddest = " & lCoddest & " AND lc_codvalu = " & nCodvalu & " AND lc_codtpro = " & nCodtpro
            strSQL = strSQL & " AND lc_listino = " & nListino & " AND lc_datagg > " & CDataSQL(dtDatAgg) & " AND lc_daquant = " & CDblSQL(dDaQuant)
            strSQL = strSQL & " AND lc_unmis = " & CStrSQL(strUnmis) & " AND lc_fase = " & nFase & " AND lc_codcas = ' ' ORDER BY codditt, lc_codart, lc_codlavo, lc_conto, lc_coddest, lc_codvalu, lc_codtpro, lc_listino, lc_datagg ASC, lc_daquant, lc_unmis, lc_fase"
            rs = OpenRecordset(strSQL, , dbConn)
            If rs.Rows.Count > 0 Then
                ' Applies the same net handling as for an exact match. Here mode "3" returns 0
                ' without inserting anything.
                If strParent = "BNMGELCT" And NTSCStr(rs.Rows(0)("lc_netto")) = "S" Then
                    If strTipoAggListNetti = "1" Then strNetto = "S"
                    If strTipoAggListNetti = "2" Then strNetto = "N"
                    If strTipoAggListNetti = "3" Then
                        rs.Clear()
                        Exit Function
                    End If
                End If
                ' The new row ends the day before the later row starts. For example, a later row
                ' starting on 10 March gives the new row an expiry of 9 March.
                strScadListino = DateAdd("d", -1, NTSCDate(rs.Rows(0)("lc_datagg"))).ToShortDateString
            Else
                ' When there is no later row, the caller's expiry text is used if it is not blank;
                ' otherwise the fixed far date is used, converted by IntSetDate.
                If strDataScadenzaListino.Trim <> "" Then
                    strScadListino = strDataScadenzaListino
                Else
                    strScadListino = IntSetDate("31/12/2099")  'messa a tufo
                End If
            End If

            '...nuovo prezzo
            If nCodtpro > 0 Then strScadListino = dtDatscadPromo.ToShortDateString
            ' For promotional rows (nCodtpro > 0), the expiry computed above has just been
            ' replaced by dtDatscadPromo.
            rs.Clear()

            ' Inserts the new row with lc_codcas blank, matching the filter of every query here.
            ' lc_progr is not among the inserted columns, so it is read back after the insert.
            strSQL = "INSERT INTO listini (codditt, lc_codart, lc_codlavo, lc_conto, lc_codvalu, " _
                     & "lc_codtpro, lc_listino, lc_datagg, lc_tipo, lc_prezzo, lc_datscad, " _
                     & "lc_daquant, lc_aquant, lc_perqta, lc_unmis, lc_note, lc_netto, lc_fase, " _
                     & "lc_ultagg, lc_codcas, lc_coddest) VALUES (" _
                     & CStrSQL(strDitta) & ", " & CStrSQL(strCodartListino) & ", " & nCodlavo & ", " & lConto & ", " & nCodvalu & ", " _
                     & nCodtpro & ", " & nListino & ", " & CDataSQL(dtDatAgg) & ", " & CStrSQL(strTipo) & ", " & CDblSQL(dPrezzo) & ", " & CDataSQL(strScadListino) & ", " _
                     & CDblSQL(dDaQuant) & ", " & CDblSQL(dAquant) & ", " & CDblSQL(dPerqta) & ", " & CStrSQL(strUnmis) & ", " & CStrSQL(strNote) & ", " _
                     & CStrSQL(strNetto) & ", " & nFase & ", " & CDataOraSQL(Now) & ", ' ', " & lCoddest & ")"
            Execute(strSQL, , dbConn)

            ' Closes any earlier row of the same key and starting quantity that is still open on
            ' dtDatAgg, setting its expiry to the day before. For example, a row from 1 January
            ' expiring in 2099, followed by a new price from 15 June, now expires on 14 June. Rows
            ' already expired before dtDatAgg are left as they are.
            strScadListino = DateAdd("d", -1, dtDatAgg).ToShortDateString
            '...e aggiorna quello precedente
            strSQL = "UPDATE listini SET lc_datscad = " & CDataSQL(strScadListino) & ", lc_ultagg = " & CDataOraSQL(Now) _
                     & " WHERE codditt = " & CStrSQL(strDitta) & " AND lc_codart = " & CStrSQL(strCodartListino) & " AND lc_codlavo = " & nCodlavo _
                     & " AND lc_conto = " & lConto & " AND lc_coddest = " & lCoddest & " AND lc_codvalu = " & nCodvalu & " AND lc_codtpro = " & nCodtpro _
                     & " AND lc_listino = " & nListino & " AND lc_datagg < " & CDataSQL(dtDatAgg) & " AND lc_daquant = " & CDblSQL(dDaQuant) & " AND lc_unmis = " & CStrSQL(strUnmis) _
                     & " AND lc_fase = " & nFase & " AND lc_datscad >= " & CDataSQL(dtDatAgg) & " AND lc_codcas = ' '"
            Execute(strSQL, , dbConn)

            ' Reads back the inserted row by its full key, including start date and starting
            ' quantity, to get lc_progr. If no row is found, the result stays 0.
            strSQL = "SELECT lc_progr FROM listini WHERE codditt = " & CStrSQL(strDitta) & " AND lc_codart = " & CStrSQL(strCodartListino) & " AND lc_codlavo = " & nCodlavo _
                     & " AND lc_conto = " & lConto & " AND lc_coddest = " & lCoddest & " AND lc_codvalu = " & nCodvalu & " AND lc_codtpro = " & nCodtpro _
                     & " AND lc_listino = " & nListino & " AND lc_datagg = " & CDataSQL(dtDatAgg) & " AND lc_daquant = " & CDblSQL(dDaQuant) & " AND lc_unmis = " & CStrSQL(strUnmis) _
                     & " AND lc_fase = " & nFase & " AND lc_codcas = ' '"
            rs = OpenRecordset(strSQL, , dbConn)
            If rs.Rows.Count > 0 Then ScriviPrezzo = NTSCInt(rs.Rows(0)("lc_progr"))
            rs.Clear()
        Catch ex As Exception
            ' The last SQL text built is passed to GestError along with the exception before it is
            ' rethrown as an NTSException.
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        Finally
            ' rs is cleared on every exit path, including each early Exit Function.
            rs.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Shortest ScriviSconto overload. It forwards every argument to the longer overload, adding 0
    ''' as the extra argument before dbConn, and returns that overload's Boolean result. Errors are
    ''' passed to GestError and rethrown as an NTSException.
    ''' </summary>
    Public Overridable Function ScriviSconto(ByVal strDitta As String, _
                                             ByVal strCodart As String, _
                                             ByVal nFase As Integer, ByVal lConto As Integer, _
                                             ByVal nClscan As Integer, ByVal nClscar As Integer, ByVal nCodtpro As Integer, _
                                             ByVal dDaQuant As Decimal, ByVal dAquant As Decimal, ByVal dtDatAgg As Date, ByVal dtDatscadPromo As Date, ByVal strUnmis As String, _
                                             ByVal dScont1 As Decimal, ByVal dScont2 As Decimal, ByVal dScont3 As Decimal, ByVal dScont4 As Decimal, ByVal dScont5 As Decimal, _
                                             ByVal dScont6 As Decimal, ByVal bUpdateexistingrk As Boolean, Optional ByVal dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try
            Return ScriviSconto(strDitta, strCodart, nFase, lConto, nClscan, nClscar, nCodtpro, dDaQuant, dAquant, dtDatAgg, dtDatscadPromo, strUnmis, dScont1, dScont2, dScont3, dScont4, dScont5, dScont6, bUpdateexistingrk, 0, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

End Class
