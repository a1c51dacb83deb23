' Data-access routines on the listini, analotti, lotcpro, accconf, proced and confproc tables, all
' built as SQL strings and run through OpenRecordset or Execute from CLD__BASE. For listini, one
' query finds rows valid on a date, another finds the day before the next later row starts, a
' third reads price fields at an exact start date, and an update closes a row the day before a new
' date. The analotti routines insert lot rows from an external lot code, reading ARTICO, TABLOTX,
' TABPQUA and ANADITAC through ValCodiceDb, and compute the next progressive for prefixed codes.
' Other routines list lots for unloading and read access and preload rows. Every method wraps
' failures through GestError into an NTSException.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.CLN_SQL_STRING
Imports SytaVan.CLN__CNFR

Partial Public Class CLDLBMENU
	Inherits CLD__BASE

    '''<VerificaFunzionePermessaWEB>
    Overridable Function SelectLISTINIQ1( _
                        ByVal strDitta As String, _
                        ByVal strCodart As String, _
                        ByVal nCodvalu As Integer, _
                        ByVal strDatavalidita As String, _
                        ByVal nListino As Integer, _
                        ByVal nCodlavo As Integer, _
                        ByVal strUnitaMisura As String, _
                        ByVal nFase As Integer, _
                        ByRef dttTmp As DataTable) As Boolean

        ' Kept outside the Try so the Catch can pass the query text to GestError.
        Dim strSqlQuery As String = ""

        Try
            ' Matches rows whose validity window lc_datagg..lc_datscad contains the date, with
            ' lc_codtpro fixed to 0 and lc_conto and lc_coddest left unfiltered; lc_datagg DESC
            ' puts the most recent start date first within each group.
            strSqlQuery = "SELECT * FROM listini WHERE codditt = " & CStrSQL(strDitta) & _
                    " AND lc_codart = " & CStrSQL(strCodart) & _
                    " AND lc_codlavo = " & nCodlavo & _
                    " AND lc_codvalu = " & nCodvalu & _
                    " AND lc_listino = " & nListino & _
                    " AND lc_codtpro = 0" & _
                    " AND lc_datagg <= " & CDataSQL(strDatavalidita) & _
                    " AND lc_datscad >= " & CDataSQL(strDatavalidita) & _
                    " AND lc_unmis = " & CStrSQL(strUnitaMisura) & _
                    " AND lc_fase = " & nFase & _
                    " ORDER BY codditt, lc_codart, lc_codlavo, lc_conto, lc_coddest, lc_listino, lc_codvalu, lc_codtpro, lc_datagg DESC, lc_daquant, lc_unmis, lc_fase"

            dttTmp = OpenRecordset(strSqlQuery)

            ' When nothing matches, the table is cleared and disposed before returning False, so
            ' callers must use dttTmp only after a True result.
            If dttTmp.Rows.Count = 0 Then
                dttTmp.Clear()
                dttTmp.Dispose()
                Return False
            End If

            Return True

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Overridable Function SelectLISTINIQ2(ByVal strDitta As String, _
                                             ByVal strCodart As String, _
                                             ByVal nCodlavo As Integer, _
                                             ByVal lConto As Integer, _
                                             ByVal nCodvalu As Integer, _
                                             ByVal nCodtpro As Integer, _
                                             ByVal nListino As Integer, _
                                             ByVal strDatavalidita As String, _
                                             ByVal dDaquant As Decimal, _
                                             ByVal strUnitaMisura As String, _
                                             ByVal nFase As Integer) As String

        Try
            ' Passes 0 as lCoddest, so only rows with lc_coddest = 0 are considered.
            Return SelectLISTINIQ2(strDitta, strCodart, nCodlavo, lConto, nCodvalu, nCodtpro, nListino, strDatavalidita, dDaquant, strUnitaMisura, nFase, 0)
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me))
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Overridable Function SelectLISTINIQ2(ByVal strDitta As String, _
                                             ByVal strCodart As String, _
                                             ByVal nCodlavo As Integer, _
                                             ByVal lConto As Integer, _
                                             ByVal nCodvalu As Integer, _
                                             ByVal nCodtpro As Integer, _
                                             ByVal nListino As Integer, _
                                             ByVal strDatavalidita As String, _
                                             ByVal dDaquant As Decimal, _
                                             ByVal strUnitaMisura As String, _
                                             ByVal nFase As Integer, _
                                             ByVal lCoddest As Integer) As String

        Dim strSqlQuery As String = ""
        Dim dttTmp As New DataTable

        Try

            ' Argument list for CheckInvokeCustomFunction, in the same order as the method
            ' parameters.
            Dim alParams As New ArrayList(New Object() {strDitta, strCodart, nCodlavo, lConto, nCodvalu, nCodtpro, nListino, strDatavalidita, dDaquant, strUnitaMisura, nFase, lCoddest})

            'Cambiamo la sintassi della CheckInvokeCustomFunction, quella usata prima si usa solo quando la vogliamo rimuovere, in questo caso ce ne accorgiamo perchè ha il true dopo Me, alla fine invece deve stare dentro Me
            Dim res As Object = Nothing
            ' When CustomClass handles the call, its result replaces the whole query below.
            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), alParams, res) Then
                Return NTSCStr(res)
            End If

            ' Looks for the nearest listini row with the same key that starts strictly after the
            ' given date; lc_datagg ASC with TOP 1 returns the earliest such start.
            strSqlQuery = "SELECT TOP 1 lc_datagg FROM listini WHERE codditt = " & CStrSQL(strDitta) & _
                    " AND lc_codart = " & CStrSQL(strCodart) & _
                    " AND lc_codlavo = " & nCodlavo & _
                    " AND lc_conto = " & lConto & _
                    " AND lc_coddest = " & lCoddest & _
                    " AND lc_codvalu = " & nCodvalu & _
                    " AND lc_codtpro = " & nCodtpro & _
                    " AND lc_listino = " & nListino & _
                    " AND lc_datagg > " & CDataSQL(strDatavalidita) & _
                    " AND lc_daquant = " & CDblSQL(dDaquant) & _
                    " AND lc_unmis = " & CStrSQL(strUnitaMisura) & _
                    " AND lc_fase = " & nFase & _
                    " ORDER BY codditt, lc_codart, lc_codlavo, lc_conto, lc_coddest, lc_codvalu, lc_codtpro, lc_listino, lc_datagg ASC, lc_daquant, lc_unmis, lc_fase"

            dttTmp = OpenRecordset(strSqlQuery)

            If dttTmp.Rows.Count > 0 Then
                ' The current row ends the day before the next one starts: if the next lc_datagg
                ' is day D, the result is D minus one day, as a string.
                Return DateAdd("d", -1, NTSCDate(dttTmp.Rows(0)("lc_datagg"))).ToString
            End If

            ' With no later row, the end date is the fixed value built by IntSetDate.
            Return IntSetDate("31/12/2099")

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        Finally
            ' dttTmp holds the table returned by OpenRecordset by now, or the empty initial one if
            ' the query failed, and is released on every path, including the early custom return.
            dttTmp.Clear()
            dttTmp.Dispose()
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Overridable Function SelezionaNuovoPrezzo(ByVal strDitta As String, _
                                              ByVal strCodart As String, _
                                              ByVal nCodvalu As Integer, _
                                              ByVal strDtinvigore As String, _
                                              ByVal nListino As Integer, _
                                              ByVal nCodlavo As Integer, _
                                              ByVal strUnitaMisura As String, _
                                              ByVal nFase As Integer, _
                                              ByRef dttTmp As DataTable) As Boolean

        Dim strSqlQuery As String = ""

        Try
            ' Unlike SelectLISTINIQ1, matches lc_datagg exactly at strDtinvigore, not a validity
            ' window, and returns only lc_prezzo, lc_perqta and lc_note.
            strSqlQuery = "SELECT lc_prezzo, lc_perqta, lc_note" & _
                    " FROM listini" & _
                    " WHERE codditt = " & CStrSQL(strDitta) & _
                    " AND lc_codart = " & CStrSQL(strCodart) & _
                    " AND lc_codvalu = " & nCodvalu & _
                    " AND lc_datagg = " & CDataSQL(strDtinvigore) & _
                    " AND lc_listino = " & nListino & _
                    " AND lc_codtpro = 0" & _
                    " AND lc_codlavo = " & nCodlavo & _
                    " AND lc_unmis = " & CStrSQL(strUnitaMisura) & _
                    " AND lc_fase = " & nFase & _
                    " ORDER BY codditt, lc_codart, lc_codlavo, lc_conto, lc_listino, lc_codvalu, lc_codtpro, lc_datagg DESC, lc_daquant, lc_unmis, lc_fase"

            dttTmp = OpenRecordset(strSqlQuery)

            ' Same contract as SelectLISTINIQ1: on no rows the table is disposed and False is
            ' returned.
            If dttTmp.Rows.Count = 0 Then
                dttTmp.Clear()
                dttTmp.Dispose()
                Return False
            End If

            Return True

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Overridable Function UpdateLISTINIQ1(ByVal strDitta As String, _
                                         ByVal strDatavalidita As String, _
                                         ByVal lProgr As Integer) As Boolean

        Dim strSqlQuery As String = ""

        Try
            ' Sets lc_datscad to the day before strDatavalidita, so the row's window ends just
            ' before a row starting on that date, and stamps lc_ultagg with the current time. The
            ' row is identified by company and lc_progr; the result is True whenever Execute does
            ' not throw.
            strSqlQuery = "UPDATE listini SET lc_datscad = " & CDataSQL(DateAdd("d", -1, strDatavalidita)) & ", lc_ultagg = " & CDataOraSQL(Date.Now) & " WHERE codditt = " & CStrSQL(strDitta) & " AND lc_progr = " & lProgr

            Execute(strSqlQuery)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function


    '''<VerificaFunzionePermessaWEB>
    Overridable Function CreaAnalottiDaLottox(ByVal strDitta As String, _
                                              ByVal strCodart As String, _
                                              ByVal strDatdoc As String, _
                                              ByVal strLottox As String, _
                                              ByVal strStatoProv As String, _
                                              ByRef lId As Integer, _
                                              ByRef strErr As String) As Boolean
        Try
            ' Uses the document date as production date and passes an empty expiry so the full
            ' overload works it out from the article.
            Return CreaAnalottiDaLottox(strDitta, strCodart, strDatdoc, strLottox, strStatoProv, lId, strErr, strDatdoc, "")
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me))
        End Try
    End Function


    '''<VerificaFunzionePermessaWEB>
    Overridable Function CreaAnalottiDaLottox(ByVal strDitta As String, _
                                              ByVal strCodart As String, _
                                              ByVal strDatdoc As String, _
                                              ByVal strLottox As String, _
                                              ByVal strStatoProv As String, _
                                              ByRef lId As Integer, _
                                              ByRef strErr As String, _
                                              ByVal strDatProd As String, _
                                              ByVal strDatScad As String) As Boolean
        Dim strSqlQuery As String = ""
        Dim dttTmp As New DataTable
        Dim bGesCodLotto As Boolean = False
        Dim nCodlotx As Integer = 0
        Dim nCodpqua As Integer = 0

        Try

            ' Index 5 and 6 hold lId and strErr, which custom code may change and which are read
            ' back below.
            Dim alParams As New ArrayList(New Object() {strDitta, strCodart, strDatdoc, strLottox, strStatoProv, lId, strErr, strDatProd, strDatScad})

            'Cambiamo la sintassi della CheckInvokeCustomFunction, quella usata prima si usa solo quando la vogliamo rimuovere, in questo caso ce ne accorgiamo perchè ha il true dopo Me, alla fine invece deve stare dentro Me
            Dim res As Object = Nothing
            ' A custom implementation takes over; the ByRef outputs are copied from the argument
            ' list because custom code cannot write to them directly.
            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), alParams, res) Then
                'Funzione eliminata tramite jolly, quindi devo accedere manualmente ai parametri di ritorno
                lId = NTSCInt(alParams(5))
                strErr = NTSCStr(alParams(6))
                Return CType(res, Boolean)
            End If

            ' An empty production date falls back to the document date.
            If strDatProd = "" Then
                strDatProd = strDatdoc
            End If

            ' An empty expiry is derived: first from the document date, then from the article's
            ' lot type.
            If strDatScad = "" Then
                strDatScad = strDatdoc

                'Leggo il tipo prodotto
                Me.ValCodiceDb(strCodart, strDitta, "ARTICO", "S", "", dttTmp, "", "", "")
                ' ar_codtlox gives the lot type; ar_sotgru is kept as nCodpqua only when positive
                ' and found in TABPQUA, otherwise nCodpqua stays 0.
                If dttTmp.Rows.Count > 0 Then
                    nCodlotx = NTSCInt(dttTmp.Rows(0).Item("ar_codtlox"))
                    If NTSCInt(dttTmp.Rows(0).Item("ar_sotgru")) > 0 Then
                        If Me.ValCodiceDb(NTSCStr(dttTmp.Rows(0).Item("ar_sotgru")), strDitta, "TABPQUA", "N", "", Nothing, "", "", "") Then
                            nCodpqua = NTSCInt(dttTmp.Rows(0).Item("ar_sotgru"))
                        End If
                    End If
                End If
                ' Cleared so the table can be refilled by the next ValCodiceDb call.
                dttTmp.Clear()

                ' A lot type found in TABLOTX gives the expiry as the document date plus tb_ggscad
                ' days, e.g. a 30 there gives document date plus 30 days; if TABLOTX has no row,
                ' the expiry stays the document date.
                If nCodlotx <> 0 Then
                    Me.ValCodiceDb(nCodlotx.ToString, strDitta, "TABLOTX", "N", "", dttTmp, "", "", "")
                    If dttTmp.Rows.Count > 0 Then
                        'Leggo i giorni di scadenza
                        strDatScad = NTSCDate(strDatdoc).AddDays(NTSCInt(dttTmp.Rows(0).Item("tb_ggscad")))
                    End If
                    dttTmp.Clear()
                Else
                    'Gestione lotti senza scadenza
                    strDatScad = New DateTime(2099, 12, 31).ToShortDateString
                End If
            End If

            ' ANADITAC decides how the numeric ID is obtained: ac_lotti2 = "S" means it is
            ' generated by LottoxCreaID.
            Me.ValCodiceDb(strDitta, strDitta, "ANADITAC", "S", "", dttTmp, "", "", "")
            If dttTmp.Rows.Count > 0 Then
                bGesCodLotto = IIf(NTSCStr(dttTmp.Rows(0).Item("ac_lotti2")) = "S", True, False)
            End If
            dttTmp.Clear()

            ' Without generated IDs the external lot code itself is the numeric ID, and an
            ' existing analotti row for that ID and article ends the method with True and no
            ' insert.
            If Not bGesCodLotto Then
                lId = NTSCInt(strLottox)

                'Verifico se è già stato creato
                If Me.ValCodiceDb(lId.ToString, strDitta, "ANALOTTI", "N", "", Nothing, strCodart, "", "") Then Return True
            Else
                'Calcolo l'ID
                If Not LottoxCreaID(strDitta, lId, Nothing) Then Return False
            End If

            ' Only IDs 1 through 999999999 are accepted; anything else sets strErr and returns
            ' False without inserting.
            If lId <= 0 Or lId > 999999999 Then
                strErr = oApp.Tr(Me, 129513958100999965, "Impossibile crare l'anagrafica lotto: l'ID lotto minore di 0 o superiore a 999999999")
                Return False
            End If

            ' alo_codlotx is written as 0 here, while the document variant writes the passed
            ' nCodlotx; the document date also becomes alo_dtcarbus.
            strSqlQuery = "INSERT INTO analotti (codditt, alo_codart, alo_lotto, alo_lottox, alo_codlotx, alo_dtprep, alo_dtscad, alo_nazprov, alo_dtcarbus, alo_codpqua) " & _
                        " VALUES (" & CStrSQL(strDitta) & ", " & _
                                   CStrSQL(strCodart) & ", " & _
                                   lId & ", " & _
                                   CStrSQL(strLottox) & ", " & _
                                   "0, " & _
                                   CDataSQL(strDatProd) & ", " & _
                                   CDataSQL(strDatScad) & ", " & _
                                   CStrSQL(strStatoProv) & ", " & _
                                   CDataSQL(strDatdoc) & ", " & _
                                   nCodpqua.ToString & ")"

            Execute(strSqlQuery)

            Return True

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        Finally
            ' Runs on every exit, including the early returns above.
            dttTmp.Clear()
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Public Overridable Function CreaAnalottiDaLottoxDoc(ByVal strDitta As String, _
                                   ByVal strCodart As String, _
                                   ByVal strDatdoc As String, _
                                   ByVal strLottox As String, _
                                   ByVal strDatscad As String, _
                                   ByVal nCodlotx As Integer, _
                                   ByVal lId As Integer, _
                                   ByVal strStatoProv As String) As Boolean
        Dim dttTmp As New DataTable
        Dim nCodpqua As Integer = 0
        Dim strSqlQuery As String = ""

        Try
            'Cerco il codice pesata in articolo. Questo viene messo nella tabella analotti
            Me.ValCodiceDb(strCodart, strDitta, "ARTICO", "S", "", dttTmp, "", "", "")
            ' Same rule as the other overload: ar_sotgru is stored as alo_codpqua only when
            ' positive and present in TABPQUA.
            If dttTmp.Rows.Count > 0 Then
                If NTSCInt(dttTmp.Rows(0).Item("ar_sotgru")) > 0 Then
                    If Me.ValCodiceDb(NTSCStr(dttTmp.Rows(0).Item("ar_sotgru")), strDitta, "TABPQUA", "N", "", Nothing, "", "", "") Then
                        nCodpqua = NTSCInt(dttTmp.Rows(0).Item("ar_sotgru"))
                    End If
                End If
            End If

            ' Caller supplies ID, lot type and expiry; the document date fills both alo_dtprep and
            ' alo_dtcarbus, and no duplicate or ID range check is made.
            strSqlQuery = "INSERT INTO analotti (codditt, alo_codart, alo_lotto, alo_lottox, alo_codlotx, alo_dtprep, alo_dtscad, alo_nazprov, alo_dtcarbus, alo_codpqua) " & _
                            " VALUES (" & CStrSQL(strDitta) & ", " & _
                                       CStrSQL(strCodart) & ", " & _
                                       lId & ", " & _
                                       CStrSQL(strLottox) & ", " & _
                                       nCodlotx & ", " & _
                                       CDataSQL(strDatdoc) & ", " & _
                                       CDataSQL(strDatscad) & ", " & _
                                       CStrSQL(strStatoProv) & ", " & _
                                       CDataSQL(strDatdoc) & ", " & _
                                       nCodpqua.ToString & ")"

            Execute(strSqlQuery)

            Return True

        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Public Overridable Function CreaAnalottiDaLottoxDoc_GetProgr(ByVal strDitta As String, ByVal strPrefisso As String) As Integer
        ' Returned unchanged when no matching code exists, so the first progressive is 1.
        Dim nProgr As Integer = 1
        Dim dttTmp As New DataTable
        Dim strSqlQuery As String = ""

        Try
            ' Considers only codes starting with the prefix and exactly five characters longer,
            ' for articles with ar_geslotti = 'S' whose TABLOTX lot type has a 'P' in any of its
            ' four tb_tipocod fields.
            strSqlQuery = "SELECT max(alo_lottox) as alo_lottox " & _
                            " FROM analotti INNER JOIN artico ON analotti.codditt = artico.codditt AND analotti.alo_codart = artico.ar_codart " & _
                            " INNER JOIN tablotx ON artico.codditt = tablotx.codditt AND artico.ar_codtlox = tablotx.tb_codlotx " & _
                            " WHERE analotti.codditt = " & CStrSQL(strDitta) & " AND alo_lottox like " & CStrSQL(strPrefisso & "%") & _
                            " AND len(alo_lottox) = " & strPrefisso.Length + 5 & _
                            " AND artico.ar_geslotti = 'S' " & _
                            " AND (tablotx.tb_tipocod1 = 'P' OR tablotx.tb_tipocod2 = 'P' OR tablotx.tb_tipocod3 = 'P' OR tablotx.tb_tipocod4 = 'P')"
            dttTmp = OpenRecordset(strSqlQuery)

            If dttTmp.Rows.Count > 0 Then
                If NTSCStr(dttTmp.Rows(0).Item("alo_lottox")) <> "" Then
                    ' Strips the prefix and adds one: with prefix "AB" and a maximum of "AB00042",
                    ' the suffix "00042" gives 42 and the result is 43.
                    nProgr = NTSCInt(NTSCStr(dttTmp.Rows(0).Item("alo_lottox")).Substring(strPrefisso.Length)) + 1
                End If
            End If

            Return nProgr
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        Finally
            ' The table is cleared on every exit, including after an error.
            dttTmp.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Cerca, in base ai parametri inseriti, tutti i lotti trovati in lotcpro. Per la funzione mensa è stato inserito il calcolo del magazzino a partire dalla fase
    ''' </summary>
    '''<VerificaFunzionePermessaWEB>
    Public Overridable Function ScaricaLottox_CercaLotti(ByVal strDitta As String, _
                                               ByVal strCodart As String, _
                                               ByVal lFase As Integer, _
                                               ByVal strTipscarlotx As String, _
                                               ByVal strDatdoc As String, _
                                               ByVal nCodmaga As Integer, _
                                               ByRef dttOut As DataTable) As Boolean
        Try
            ' Passes 0 as lCommeca, which leaves the commessa filter out.
            Return ScaricaLottox_CercaLotti(strDitta, strCodart, lFase, strTipscarlotx, strDatdoc, nCodmaga, dttOut, 0)
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me))
        End Try
    End Function

    ''' <summary>
    ''' Lists lots of an article in one phase and warehouse that still have free quantity, ordered
    ''' by the unloading rule in strTipscarlotx.
    ''' </summary>
    Public Overridable Function ScaricaLottox_CercaLotti(ByVal strDitta As String, _
                                               ByVal strCodart As String, _
                                               ByVal lFase As Integer, _
                                               ByVal strTipscarlotx As String, _
                                               ByVal strDatdoc As String, _
                                               ByVal nCodmaga As Integer, _
                                               ByRef dttOut As DataTable, _
                                               ByVal lCommeca As Integer) As Boolean
        Dim strSqlQuery As String = ""

        Try
            ' lp_esist is returned as stock minus reserved; the 0.00001 threshold drops lots with
            ' nothing free or only a rounding residue. Lot 0 and lots loaded after the document
            ' date are excluded.
            strSqlQuery = "SELECT lp_esist - lp_prenot AS lp_esist, alo_lotto, alo_lottox, alo_dtscad, alo_dtcarbus " & _
                              " FROM lotcpro INNER JOIN analotti ON lotcpro.codditt = analotti.codditt " & _
                              " AND lotcpro.lp_codart = analotti.alo_codart " & _
                              " AND lotcpro.lp_lotto = analotti.alo_lotto " & _
                              " INNER JOIN artico ON lotcpro.codditt = artico.codditt AND lotcpro.lp_codart = artico.ar_codart" & _
                              " WHERE lotcpro.codditt = " & CStrSQL(strDitta) & _
                              " AND lp_codart = " & CStrSQL(strCodart) & _
                              " AND lp_fase = " & lFase & _
                              " AND lp_magaz = " & nCodmaga & _
                              " AND lp_lotto <> 0 " & _
                              " AND alo_dtcarbus <= " & CDataSQL(strDatdoc) & _
                              " AND lp_esist - lp_prenot > 0.00001"

            If lCommeca > 0 Then
                ' For articles with ar_gescomm = 'S' the lot's lp_commeca must equal lCommeca; for
                ' other articles the CASE yields lCommeca itself, so every lot passes.
                strSqlQuery += " AND CASE WHEN ar_gescomm = 'S' THEN lp_commeca ELSE " & lCommeca & " END = " & lCommeca
            End If

            Select Case strTipscarlotx
                ' D and U take the earliest expiry first, ties broken by lot number.
                Case "D", "U"
                    strSqlQuery += " ORDER BY alo_dtscad ASC, lp_lotto ASC "
                ' L takes the most recently loaded lot first.
                Case "L"
                    strSqlQuery += " ORDER BY alo_dtcarbus DESC, lp_lotto DESC "
                ' F takes the earliest loaded lot first.
                Case "F"
                    strSqlQuery += " ORDER BY alo_dtcarbus ASC, lp_lotto ASC "
                ' M requires lp_lotto and lp_magaz to be -1; with lp_magaz already bound to
                ' nCodmaga, rows come back only when nCodmaga is -1. Any other value adds no ORDER
                ' BY, so row order is left to the database.
                Case "M"
                    strSqlQuery += " AND lp_lotto = -1 AND lp_magaz = -1"
            End Select

            dttOut = OpenRecordset(strSqlQuery)

            ' True even when no lot qualifies; callers check dttOut.Rows.Count.
            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Public Overridable Function AccconfGetBlocchi(ByVal strDitta As String, _
                                                  ByVal strTipork As String, _
                                                  ByRef dttOut As DataTable, _
                                                  Optional ByRef dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Dim strSqlQuery As String = ""

        Try
            ' Type "1" matches only its own rows; any other type also takes rows with ac_tipork
            ' '0'. Rows apply to the company or '*', and to the current user name or group. The
            ' descending order lets callers read rows in that precedence.
            strSqlQuery = "SELECT * FROM accconf " & _
                    "WHERE (ac_tipork = " & CStrSQL(strTipork) & IIf(strTipork = "1", "", " OR ac_tipork = '0'").ToString & ") " & _
                    " AND (codditt = " & CStrSQL(strDitta) & " OR codditt = '*')" & _
                    " AND (ac_opnome = " & CStrSQL(oApp.User.Nome) & " OR ac_ruolo = " & CStrSQL(oApp.User.Gruppo) & ") " & _
                    "ORDER BY codditt DESC, ac_opnome DESC, ac_ruolo DESC"

            ' The optional connection is passed through, so the read can run on a caller's
            ' connection.
            dttOut = OpenRecordset(strSqlQuery, , dbConn)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Public Overridable Function GetProcedPreload(ByRef dttOut As DataTable) As Boolean
        Dim strSqlQuery As String = ""

        Try
            ' Reads from the DBPRC database chosen in OpenRecordset, not the default one.
            strSqlQuery = " SELECT pr_testo FROM proced WHERE pr_preload = 'S' AND pr_scriptnet = 'N'"

            dttOut = OpenRecordset(strSqlQuery, CLE__APP.DBTIPO.DBPRC)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function

    '''<VerificaFunzionePermessaWEB>
    Public Overridable Function GetConfPrcPreload(ByVal strDitta As String, ByRef dttOut As DataTable) As Boolean
        Dim strSqlQuery As String = ""

        Try
            ' Company-specific rows with pr_context 'F' and pr_scriptnet 'N', read from the
            ' default database unlike GetProcedPreload.
            strSqlQuery = " SELECT pr_testo FROM confproc WHERE codditt = " & CStrSQL(strDitta) & " AND pr_context = 'F' AND pr_scriptnet = 'N'"

            dttOut = OpenRecordset(strSqlQuery)

            Return True
        Catch Err As Exception
            Throw New NTSException(GestError(Err, Me, strSqlQuery))
        End Try
    End Function


End Class
