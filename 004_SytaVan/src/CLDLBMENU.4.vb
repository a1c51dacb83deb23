Partial Public Class CLDLBMENU
	Inherits CLD__BASE
	
    ''' <summary>
    ''' Trova la stringa completa delle U.M. presenti nella tabella ARTICO (ar_unmis, ar_unmis2, ar_confez2, ar_um4).
    ''' </summary>
    ''' <param name="strDitta">Codice Ditta.</param>
    ''' <param name="strCodart">Codice Articolo.</param>
    ''' <returns>Stringa delle U.M. separate da "§"</returns>
    Public Overridable Function TrovaArticoUnMis(ByVal strDitta As String, ByVal strCodart As String) As String
        Dim strSQL As String = ""
        Dim strTrovaArticoUnMis = ""
        Dim dttUnmis As New DataTable
        Dim row As DataRow = Nothing
        Try
            ' These two codes, in either case, skip the ARTICO lookup and return every tb_codumis
            ' loaded by CaricaUmMis.
            If strCodart.ToUpper = "D" Or strCodart.ToUpper = "M" Then
                CaricaUmMis(strDitta, dttUnmis)
                For Each row In dttUnmis.Rows
                    strTrovaArticoUnMis = strTrovaArticoUnMis + row.Item("tb_codumis").ToString() & "§"
                Next
                ' Drops the trailing "§"; an empty table gives "".
                If strTrovaArticoUnMis.Length > 0 Then strTrovaArticoUnMis = strTrovaArticoUnMis.Substring(0, strTrovaArticoUnMis.Length - 1)
                dttUnmis.Clear()
                Return strTrovaArticoUnMis
            End If
            strSQL = "SELECT ar_unmis, ar_unmis2, ar_confez2, ar_um4  " & _
                     "FROM artico " & _
                     "WHERE codditt = " & CStrSQL(strDitta) & " AND ar_codart = " & CStrSQL(strCodart)
            Dim dtrArtico As DataSet = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "CODARFO")
            ' This exception passes through the Catch below and is wrapped again by GestError.
            If dtrArtico.Tables("CODARFO").Rows.Count = 0 Then
                Throw New NTSException(oApp.Tr(Me, 127791221367343750, "Codice articolo '|" & strCodart & "|' non presente nella ditta '|" & strDitta & "|'"))
            End If
            ' Order is fixed: ar_unmis, ar_unmis2, ar_confez2, ar_um4. Empty fields are skipped,
            ' so "PZ", "", "CF", "" gives "PZ§CF" and a position does not identify the field.
            If dtrArtico.Tables("CODARFO").Rows(0)("ar_unmis").ToString() <> "" Then
                strTrovaArticoUnMis = strTrovaArticoUnMis + dtrArtico.Tables("CODARFO").Rows(0)("ar_unmis").ToString() & "§"
            End If
            If dtrArtico.Tables("CODARFO").Rows(0)("ar_unmis2").ToString() <> "" Then
                strTrovaArticoUnMis = strTrovaArticoUnMis + dtrArtico.Tables("CODARFO").Rows(0)("ar_unmis2").ToString() & "§"
            End If
            If dtrArtico.Tables("CODARFO").Rows(0)("ar_confez2").ToString() <> "" Then
                strTrovaArticoUnMis = strTrovaArticoUnMis + dtrArtico.Tables("CODARFO").Rows(0)("ar_confez2").ToString() & "§"
            End If
            If dtrArtico.Tables("CODARFO").Rows(0)("ar_um4").ToString() <> "" Then
                strTrovaArticoUnMis = strTrovaArticoUnMis + dtrArtico.Tables("CODARFO").Rows(0)("ar_um4").ToString() & "§"
            End If
            If strTrovaArticoUnMis.Length > 0 Then strTrovaArticoUnMis = strTrovaArticoUnMis.Substring(0, strTrovaArticoUnMis.Length - 1)
            Return strTrovaArticoUnMis
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

	End Function

    ''' <summary>
    ''' Legge il codice pagamento associato al cliente nella tabella CLITIPB.
    ''' </summary>
    ''' <param name="strDitta">Codice Ditta.</param>
    ''' <param name="lConto">Codice Cliente.</param>
    ''' <param name="nTpbf">Tipo Bolla/Fattura.</param>
    ''' <returns>Codice pagamento associato al cliente.</returns>
    ''' <remarks>Se non viene trovato alcun record associato il metodo ritorna 0.</remarks>
    Public Overridable Function LeggiCodpagaCltipb(ByVal strDitta As String, _
                                                   ByVal lConto As Integer, _
                                                   ByVal nTpbf As Integer) As Integer

        Dim strSQL As String = ""
        Dim dttCltipb As DataSet

        Try
            strSQL = "SELECT ctp_codpaga " & _
                        "FROM clitipb " & _
                        "WHERE codditt = " & CStrSQL(strDitta) & _
                        " AND ctp_conto = " & lConto.ToString & _
                        " AND ctp_codtpbf = " & nTpbf.ToString
            dttCltipb = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "CLITPBF")
            ' With no matching row control reaches End Function and the Integer result stays 0.
            ' Only the first row is used.
            If dttCltipb.Tables("CLITPBF").Rows.Count > 0 Then
                Return NTSCInt(dttCltipb.Tables("CLITPBF").Rows(0)("ctp_codpaga"))
            End If
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

	End Function

    ''' <summary>
    ''' Determina l'ubicazione corretta per l'articolo indicato.
    ''' </summary>
    ''' <param name="strDitta">Codice ditta.</param>
    ''' <param name="strCodart">Codice articolo (codice interno).</param>
    ''' <param name="nMagaz">Codice magazzino.</param>
    ''' <returns>Codice ubicazione.</returns>
    ''' <remarks>
    ''' Controlla se l'articolo è gestito in fasi o meno:
    '''	-	Se l'articolo non è gestito in fasi imposta la variabile "nFase" al valore di default (0).
    '''	-	Se l'articolo è gestito in fasi imposta la variabile "nFase" al valore del campo "ar_ultfase".
    ''' Controlla se l'articolo è già presente a magazzino con ultima fase di lavorazione:
    '''	-	Se è già presente a magazzino ritorna il valore già previsto (campo ARTMAGA.am_ubicaz).
    '''	-	Se non è già presente a magazzino ritorna Nothing.
    ''' </remarks>
    Public Overridable Function TrovaUbicazionePerMagazzino(ByVal strDitta As String, ByVal strCodart As String, ByVal nMagaz As Integer) As String

        Dim dttArticoArtmaga As New DataTable
        ' Phase 0 is kept when ValCodiceDb does not find the item.
        Dim nFase As Integer = 0
        Dim strSQL As String = ""
        Dim strTrovaUbicazionePerMagazzino = ""

        Try

            'Imposta la fase a seconda se l'articolo è gestito in fasi o meno
            If ValCodiceDb(strCodart, strDitta, "ARTICO", "S", "", dttArticoArtmaga, "", "", "") Then
                nFase = NTSCInt(dttArticoArtmaga.Rows(0)("ar_ultfase"))
            End If

            strSQL = "SELECT am_ubicaz FROM artmaga WHERE codditt = " & CStrSQL(strDitta) _
                   & " AND am_codart = " & CStrSQL(strCodart) _
                   & " AND am_codmaga = " & nMagaz.ToString _
                   & " AND am_fase = " & nFase _
                   & " ORDER BY codditt, am_codart, am_codmaga, am_fase"

            dttArticoArtmaga = Me.OpenRecordset(strSQL)

            ' No ARTMAGA row returns Nothing, not an empty string; callers must handle Nothing.
            If dttArticoArtmaga.Rows.Count > 0 Then
                Return NTSCStr(dttArticoArtmaga.Rows(0)("am_ubicaz"))
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        Finally
            ' Runs on every path, including after Return and on error.
            dttArticoArtmaga.Clear()
            dttArticoArtmaga.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Esegue il recupero del valore di disponibilita' corretto.
    ''' </summary>
    ''' <remarks>Metodo con interfaccia semplificata (3 parametri in meno).</remarks>
    Public Overridable Sub LeggiDisponibilita(ByVal strDitta As String, _
                                              ByVal strCodart As String, _
                                              ByVal nMagaz As Integer, _
                                              ByVal nFase As Integer, _
                                              ByVal lCommeca As Integer, _
                                              ByRef dDisponibilita As Decimal, _
                                              ByRef dDisponibilitaNetta As Decimal, _
                                              ByRef dUltCost As Decimal, _
                                              ByVal bRilevaDisponibPerCommessa As Boolean, _
                                              ByVal strDispMultiMag As String, _
                                              ByVal strTestScominCome As String, _
                                              Optional ByVal strGescomm As String = "?")

        ' Ordered, committed and reserved from the full overload are discarded here.
        Dim dOrdin, dImpeg, dPrenot As Decimal

        Try
            Me.LeggiDisponibilita(strDitta, strCodart, nMagaz, nFase, lCommeca, dDisponibilita, dDisponibilitaNetta, dUltCost, dOrdin, dImpeg, dPrenot, bRilevaDisponibPerCommessa, strDispMultiMag, strTestScominCome, strGescomm)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try

    End Sub

    ''' <summary>
    ''' Legge il valore di giacenza dalla tabella ARTPRO se il calcolo è all'interno del magazzino (bRilevaDisponibPerCommessa = False), ARTPROX se il calcolo viene effettuato cumulando tutto il magazzino.
    ''' Legge inoltre la disponibilità degli articoli per commessa dalla tabella XPROCOMMEDMAG se tale opzione è abilitata en rileva diponibilita per commessa.
    ''' </summary>
    ''' <param name="strDitta">Codice della ditta.</param>
    ''' <param name="strCodart">Codice dell'articolo.</param>
    ''' <param name="nMagaz">Codice del magazzino.</param>
    ''' <param name="nFase">Codice della fase.</param>
    ''' <param name="lCommeca">Codice della commessa.</param>
    ''' <param name="dDisponibilita">Variabile di ritorno dell'esistenza totale.</param>
    ''' <param name="dDisponibilitaNetta">Variabile di ritorno della disponibilità effettiva.</param>
    ''' <param name="dUltCost">Variabile di ritorno dell'ultimo costo.</param>
    ''' <param name="dImpeg">Variabile di ritorno dell'impegnato per l'articolo.</param>
    ''' <param name="dOrdin">Variabile di ritorno dell'ordinato per l'articolo.</param>
    ''' <param name="dPrenot">Variabile di ritorno del prenotato per l'articolo.</param>
    ''' <param name="bRilevaDisponibPerCommessa">Variabile booleana che indica se si deve calcolare la disponibilita per commessa.</param>
    ''' <param name="strDispMultiMag">(Disponibilita per comessa) stringa dei codici dei magazzini da rilevare.</param>
    ''' <param name="strTestScominCome">Leg.Val.Parametro Indicativo GE</param>
    ''' <remarks>
    ''' La disponibiltà netta è calcolata come differenza dell'esistenza e del prenotato.
    ''' La disponibilita (senza ordinato - nei punti vendita) è calcolata come differenza dell'esistenza e dell'impegnato.
    ''' La disponibilita (con ordinato - nei punti vendita) è calcolata come somma dell'esistente e dell'ordinato e differenza dell'impegnato.
    ''' </remarks>
    Public Overridable Sub LeggiDisponibilita(ByVal strDitta As String, _
                                              ByVal strCodart As String, _
                                              ByVal nMagaz As Integer, _
                                              ByVal nFase As Integer, _
                                              ByVal lCommeca As Integer, _
                                              ByRef dDisponibilita As Decimal, _
                                              ByRef dDisponibilitaNetta As Decimal, _
                                              ByRef dUltCost As Decimal, _
                                              ByRef dOrdin As Decimal, _
                                              ByRef dImpeg As Decimal, _
                                              ByRef dPrenot As Decimal, _
                                              ByVal bRilevaDisponibPerCommessa As Boolean, _
                                              ByVal strDispMultiMag As String, _
                                              ByVal strTestScominCome As String, _
                                              Optional ByVal strGescomm As String = "?")


        Dim dEsist As Decimal = 0D
        Dim bCheck As Boolean = False
        Dim strSQL As String = ""
        Dim dttArtProx As New DataTable
        Dim dtrArtico As DataSet

        Try

            Dim listParameter As ArrayList
            Dim listResult As Object = Nothing
            ' Positions in this list follow the parameter order exactly; indexes 5 to 10 are read
            ' back below as the outputs, so any reordering breaks the custom hook.
            listParameter = New ArrayList(New Object() {strDitta, strCodart, nMagaz, nFase, lCommeca, dDisponibilita, dDisponibilitaNetta, dUltCost, dOrdin, dImpeg, dPrenot, bRilevaDisponibPerCommessa, strDispMultiMag, strTestScominCome, strGescomm})
            ' When a custom class handles the call, its values at positions 5 to 10 become the
            ' outputs and the standard calculation is skipped.
            If CheckInvokeCustomFunction(Me.CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), listParameter, listResult) Then

                dDisponibilita = NTSCDec(listParameter(5))
                dDisponibilitaNetta = NTSCDec(listParameter(6))
                dUltCost = NTSCDec(listParameter(7))
                dOrdin = NTSCDec(listParameter(8))
                dImpeg = NTSCDec(listParameter(9))
                dPrenot = NTSCDec(listParameter(10))

                Exit Sub
            End If

            ' A blank item code leaves every output as the caller passed it.
            If strCodart.Trim = "" Then Exit Sub

            ' Last cost comes from ARTPROX whatever the warehouse; with no row dUltCost is left
            ' unchanged.
            strSQL = " SELECT apx_ultcos FROM artprox" _
                   & " WHERE codditt = " & CStrSQL(strDitta) _
                   & " AND apx_codart = " & CStrSQL(strCodart)
            dtrArtico = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTPROX")
            If dtrArtico.Tables("ARTPROX").Rows.Count > 0 Then
                dUltCost = NTSCDec(dtrArtico.Tables("ARTPROX").Rows(0)("apx_ultcos"))
            End If
            dtrArtico.Tables.Clear()

            ' ar_gescomm is queried only in job-order mode when the caller left strGescomm at "?".
            ' If the item is missing it stays "?", so the job-order branch below is not taken.
            If bRilevaDisponibPerCommessa And lCommeca > 0 And strGescomm = "?" Then
                strSQL = " SELECT ar_gescomm FROM artico" _
                       & " WHERE codditt = " & CStrSQL(strDitta) _
                       & " AND ar_codart = " & CStrSQL(strCodart)
                dtrArtico = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                If dtrArtico.Tables("ARTICO").Rows.Count > 0 Then
                    strGescomm = dtrArtico.Tables("ARTICO").Rows(0)("ar_gescomm").ToString
                End If
                dtrArtico.Tables.Clear()
            End If

            ' Warehouse 0 means all warehouses from ARTPROX; the job order is not applied in this
            ' branch.
            If nMagaz = 0 Then
                'Recupera il valore complessivo di esistenza da tutti i magazzini per l'articolo/fase
                bCheck = LeggiArtprox(strDitta, strCodart, nFase, dttArtProx)
                ' With no ARTPROX row the ByRef outputs keep the values the caller passed in.
                If bCheck Then
                    dEsist = NTSCDec(dttArtProx.Rows(0)("Esistenza"))
                    dPrenot = NTSCDec(dttArtProx.Rows(0)("Prenotato"))
                    dImpeg = NTSCDec(dttArtProx.Rows(0)("Impegnato"))
                    dOrdin = NTSCDec(dttArtProx.Rows(0)("Ordinato"))

                    ' Same rule as the single-warehouse branch: ordered is added only when
                    ' strTestScominCome is "A" or strDispMultiMag is "N".
                    If (strTestScominCome <> "A") And (strDispMultiMag <> "N") Then
                        dDisponibilita = dEsist - dImpeg
                    Else
                        dDisponibilita = dEsist + dOrdin - dImpeg
                    End If

                    dDisponibilitaNetta = dEsist - dPrenot
                End If
            Else
                ' Per-job availability always includes ordered, whatever strTestScominCome says.
                If bRilevaDisponibPerCommessa And lCommeca > 0 And strGescomm = "S" Then
                    ' Rileva disponibilita per commessa e articolo gestito per commessa.
                    dEsist = TrovaEsistDaXpro(strDitta, strCodart, nMagaz, lCommeca, 0, nFase, "", dOrdin, dImpeg, dPrenot)

                    ' Results are rounded to oApp.NDecQta decimals. Example: esist 50, ordin 10,
                    ' impeg 15, prenot 5 gives 45 and a net of 45.
                    dDisponibilita = ArrDbl(dEsist + dOrdin - dImpeg, oApp.NDecQta)
                    dDisponibilitaNetta = ArrDbl(dEsist - dPrenot, oApp.NDecQta)
                Else
                    '	Esegue il recupero del valore di disponibilita dalla tabella "ARTPRO".
                    bCheck = LeggiArtpro(strDitta, strCodart, nFase, nMagaz, strDispMultiMag, dttArtProx)
                    If bCheck Then
                        dEsist = NTSCDec(dttArtProx.Rows(0)("Esistenza"))
                        dPrenot = NTSCDec(dttArtProx.Rows(0)("Prenotato"))
                        dImpeg = NTSCDec(dttArtProx.Rows(0)("Impegnato"))
                        dOrdin = NTSCDec(dttArtProx.Rows(0)("Ordinato"))

                        ' A blank strDispMultiMag reads a single warehouse in LeggiArtpro but
                        ' still counts as not "N" here, so ordered is left out unless
                        ' strTestScominCome is "A". Example: esist 100, impeg 30, ordin 20 gives
                        ' 70, or 90 when ordered is counted.
                        If (strTestScominCome <> "A") And (strDispMultiMag <> "N") Then
                            dDisponibilita = ArrDbl(dEsist - dImpeg, oApp.NDecQta)
                        Else
                            dDisponibilita = ArrDbl(dEsist + dOrdin - dImpeg, oApp.NDecQta)
                        End If

                        dDisponibilitaNetta = ArrDbl(dEsist - dPrenot, oApp.NDecQta)
                    End If

                    dtrArtico.Clear()
                    dtrArtico.Dispose()
                End If
            End If

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Sub

    ''' <summary>
    ''' Esegue il recupero dei dati specificati relativi al codice articolo relativo alla ditta, al magazzino e alla fase correnti dalla tabella (ARTPRO).
    ''' </summary>
    ''' <param name="strDitta">Codice della ditta.</param>
    ''' <param name="strCodart">Codice dell'articolo in ARTPRO.</param>
    ''' <param name="nFase">Fase di lavorazione corrente.</param>
    ''' <param name="nMagaz">Codice del magazzino corrente..</param>
    ''' <param name="dttArtPro">Datatable in cui assegnare il datareader relativo estratto.</param>
    ''' <returns>Boolean indicante l'avvenuto recupero dei dati richiesti.</returns>
    Public Overridable Function LeggiArtpro(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByVal nMagaz As Integer, ByVal strDispMultiMag As String, ByRef dttArtPro As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            ' "N" or blank means one warehouse, nMagaz; any other value is taken as a list of
            ' warehouse codes to sum.
            If strDispMultiMag = "N" Or strDispMultiMag.Trim = "" Then
                strSQL = "SELECT ap_esist As Esistenza, ap_prenot As Prenotato, ap_impeg As Impegnato, ap_ordin As Ordinato FROM artpro" _
                       & " WHERE codditt = " & CStrSQL(strDitta) _
                       & " AND ap_codart = " & CStrSQL(strCodart) _
                       & " AND ap_magaz = " & nMagaz.ToString _
                       & " AND ap_fase = " & nFase.ToString
            Else
                'Elenco dei magazzini composto solo da codici numerici
                Dim strElencoMag As String = ""
                ' Entries may be separated by ";" or ","; entries that are not integers are
                ' dropped, so "1; 2,x,3" becomes "1,2,3". nMagaz is ignored in this mode.
                For Each strMag As String In strDispMultiMag.Trim.Split(New Char() {";"c, ","c})
                    Dim nMag As Integer
                    If Integer.TryParse(strMag.Trim, nMag) Then strElencoMag &= If(strElencoMag = "", "", ",") & nMag.ToString
                Next
                strSQL = "SELECT Sum(ap_esist) As Esistenza, Sum(ap_prenot) As Prenotato, Sum(ap_impeg) As Impegnato, Sum(ap_ordin) As Ordinato FROM artpro" _
                       & " WHERE codditt = " & CStrSQL(strDitta) _
                       & " AND ap_codart = " & CStrSQL(strCodart) _
                       & " AND ap_fase = " & nFase _
                       & " AND ap_magaz IN (" & strElencoMag & ")"
            End If

            dttArtPro = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTPRO").Tables(0)

            ' A SUM without GROUP BY always returns one row, so False can only come from the
            ' single-warehouse query.
            If dttArtPro.Rows.Count = 0 Then Return False
            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Esegue il recupero dei dati specificati relativi al codice articolo relativo alla ditta, al magazzino e alla fase correnti dalla tabella (ARTPROX).
    ''' </summary>
    ''' <param name="strDitta">Codice della ditta.</param>
    ''' <param name="strCodart">Codice dell'articolo in ARTPROX.</param>
    ''' <param name="nFase">Fase di lavorazione corrente.</param>
    ''' <param name="dttArtProx">Datatable in cui assegnare il datareader relativo estratto.</param>
    ''' <returns>Boolean indicante l'avvenuto recupero dei dati richiesti.</returns>
    Public Overridable Function LeggiArtprox(ByVal strDitta As String, ByVal strCodart As String, ByVal nFase As Integer, ByRef dttArtProx As DataTable) As Boolean
        Dim strSQL As String = ""

        Try

            ' One row per item and phase, with totals over all warehouses.
            strSQL = " SELECT apx_esist As Esistenza, apx_prenot As Prenotato, apx_impeg As Impegnato, apx_ordin As Ordinato " _
                   & "FROM artprox " _
                   & "WHERE codditt = " & CStrSQL(strDitta) _
                   & " AND apx_codart = " & CStrSQL(strCodart) _
                   & " AND apx_fase = " & nFase.ToString

            ' Tables(0) is used, so the table name passed to OpenRecordset does not matter.
            dttArtProx = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTPRO").Tables(0)
            If dttArtProx.Rows.Count = 0 Then Return False

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Esegue il calcolo del valore di ESISTENZA dalla tabella LOTCPRO.
    ''' </summary>
    ''' <param name="strDitta">Codice della ditta.</param>
    ''' <param name="strCodart">Codice dell'articolo in LOTCPRO.</param>
    ''' <param name="nCodmaga">Codice del magazzino corrente.</param>
    ''' <param name="dOrdin">Decimal in cui inserire l'ordinato dell'articolo.</param>
    ''' <param name="dImpeg">Decimal in cui inserire l'impegnato dell'articolo.</param>
    ''' <param name="dPrenot">Decimal in cui inserire il prenotato dell'articolo.</param>
    ''' <returns>Decimal indicante il valore di esistenza richiesto.</returns>
    Public Overridable Function TrovaEsistDaXpro(ByVal strDitta As String, _
                                                 ByVal strCodart As String, _
                                                 ByVal nCodmaga As Integer, _
                                                 Optional ByVal lCommeca As Integer = 0, _
                                                 Optional ByVal lLotto As Integer = 0, _
                                                 Optional ByVal nFase As Integer = 0, _
                                                 Optional ByVal strUbicaz As String = " ", _
                                                 Optional ByRef dOrdin As Decimal = 0, _
                                                 Optional ByRef dImpeg As Decimal = 0, _
                                                 Optional ByRef dPrenot As Decimal = 0) As Decimal

        Dim dsDatiXproArt As DataSet
        Dim strSQL As String = ""
        Dim dEsist As Decimal = 0D

        Try
            ' Outputs are reset first, so a missing row yields zeros rather than the caller's old
            ' values.
            dOrdin = 0
            dImpeg = 0
            dPrenot = 0

            ' An empty location is treated as the blank " " that means no location filter.
            If strUbicaz = "" Then strUbicaz = " "

            ' With every filter at its default, ARTPRO is read for the warehouse with no phase
            ' filter, and only the first row returned is used.
            If lCommeca = 0 And lLotto = 0 And nFase = 0 And strUbicaz = " " Then
                strSQL = "SELECT ap_esist as Esist, ap_ordin as Ordin, ap_impeg as Impegn, ap_prenot as Prenot FROM artpro" & _
                          " WHERE codditt = " & CStrSQL(strDitta) & _
                          " AND ap_codart = " & CStrSQL(strCodart) & _
                          " AND ap_magaz = " & nCodmaga.ToString
            Else
                ' Any non-default filter switches to summing LOTCPRO; a zero or blank filter is
                ' omitted and matches every value.
                strSQL = "SELECT Sum(lp_esist) As Esist, Sum(lp_ordin) As Ordin,  Sum(lp_impeg) As Impegn, Sum(lp_prenot) As Prenot" & _
                          " FROM lotcpro WHERE codditt = " & CStrSQL(strDitta) & _
                          " AND lp_codart = " & CStrSQL(strCodart) & _
                          " AND lp_magaz = " & nCodmaga.ToString
                If lCommeca <> 0 Then
                    strSQL &= " AND lp_commeca = " & lCommeca.ToString
                End If
                If lLotto <> 0 Then
                    strSQL &= " AND lp_lotto = " & lLotto.ToString
                End If
                If nFase <> 0 Then
                    strSQL &= " AND lp_fase = " & nFase.ToString
                End If
                If strUbicaz <> " " Then
                    strSQL &= " AND lp_ubicaz = " & CStrSQL(strUbicaz)
                End If
            End If

            dsDatiXproArt = Me.OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTPRO")

            ' The SUM query always returns a row; only the ARTPRO query can leave dEsist at 0.
            If dsDatiXproArt.Tables("ARTPRO").Rows.Count > 0 Then
                dEsist = ArrDbl(NTSCDec(dsDatiXproArt.Tables("ARTPRO").Rows(0)("Esist")), oApp.NDecQta)
                dOrdin = ArrDbl(NTSCDec(dsDatiXproArt.Tables("ARTPRO").Rows(0)("Ordin")), oApp.NDecQta)
                dImpeg = ArrDbl(NTSCDec(dsDatiXproArt.Tables("ARTPRO").Rows(0)("Impegn")), oApp.NDecQta)
                dPrenot = ArrDbl(NTSCDec(dsDatiXproArt.Tables("ARTPRO").Rows(0)("Prenot")), oApp.NDecQta)
            End If

            Return dEsist

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try
    End Function

End Class
