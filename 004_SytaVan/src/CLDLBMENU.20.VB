Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    Public Overridable Function RiempiTTStMats(ByVal strDitta As String, _
                                                ByVal strSTMTTStMats As String, _
                                                ByVal lSTMIITTStMats As Integer, _
                                                ByVal strSTMDaMatr As String, _
                                                ByVal strSTMAMatr As String, _
                                                ByVal strSTMDatIni As String, _
                                                ByVal strSTMDatFin As String, _
                                                ByVal nSTMDaMagaz As Integer, _
                                                ByVal nSTMAMagaz As Integer, _
                                                ByVal strSTMDaCodart As String, _
                                                ByVal strSTMACodart As String, _
                                                ByVal nSTMDaFase As Integer, _
                                                ByVal nSTMAFase As Integer, _
                                                ByVal lSTMDaConto As Integer, _
                                                ByVal lSTMAConto As Integer, _
                                                ByVal strSTMTipork As String, _
                                                ByVal strSTMSerie As String, _
                                                ByVal nSTMCausale As Integer, _
                                                ByVal nSTMGruppo As Integer, _
                                                ByVal nSTMSotGru As Integer, _
                                                ByVal nSTMCodmarcini As Integer, _
                                                ByVal nSTMCodmarcfin As Integer, _
                                                ByVal strSTMCodcfam As String, _
                                                ByVal nSTMQualeMatr As Integer, _
                                                ByRef strError As String, _
                                                ByVal strQuery As String, _
                                                ByVal strClassificazioneLivello1 As String, _
                                                ByVal strClassificazioneLivello2 As String, _
                                                ByVal strClassificazioneLivello3 As String, _
                                                ByVal strClassificazioneLivello4 As String, _
                                                ByVal strClassificazioneLivello5 As String, _
                                                ByVal strCodart As String, _
                                                ByVal nCodlsar As Integer, _
                                                ByVal strConto As String, _
                                                ByVal nCodlsel As Integer) As Boolean

        Dim M_RS As DataSet = Nothing
        Dim strJoin As String
        Dim strStringaSQL As String
        Dim strStringaWhere As String
        Dim Par As ArrayList
        Dim Ris As Object
        Dim strErr As String

        Try

            Ris = Nothing
            Par = New ArrayList(New Object() {strDitta, _
                                       strSTMTTStMats, _
                                       lSTMIITTStMats, _
                                       strSTMDaMatr, _
                                       strSTMAMatr, _
                                       strSTMDatIni, _
                                       strSTMDatFin, _
                                       nSTMDaMagaz, _
                                       nSTMAMagaz, _
                                       strSTMDaCodart, _
                                       strSTMACodart, _
                                       nSTMDaFase, _
                                       nSTMAFase, _
                                       lSTMDaConto, _
                                       lSTMAConto, _
                                       strSTMTipork, _
                                       strSTMSerie, _
                                       nSTMCausale, _
                                       nSTMGruppo, _
                                       nSTMSotGru, _
                                       nSTMCodmarcini, _
                                       nSTMCodmarcfin, _
                                       strSTMCodcfam, _
                                       nSTMQualeMatr, _
                                       strError, _
                                       strQuery, _
                                       strClassificazioneLivello1, _
                                       strClassificazioneLivello2, _
                                       strClassificazioneLivello3, _
                                       strClassificazioneLivello4, _
                                       strClassificazioneLivello5, _
                                       strCodart, _
                                       nCodlsar, _
                                       strConto, _
                                       nCodlsel})
            If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Par, Ris) Then
                strError = CLN__STD.NTSCStr(Par(24))
                RiempiTTStMats = CBool(Ris)
                Exit Function
            End If

            strJoin = Me.CreaJoin

            'Svuoto la tabella di lavoro del lotto
            strStringaSQL = "DELETE FROM " & _
                                strSTMTTStMats & _
                                " WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & _
                                " AND instid = " & lSTMIITTStMats

            Me.Execute(strStringaSQL)

            strStringaWhere = " WHERE keymag.codditt = " & CLN__STD.CStrSQL(strDitta) & _
                               " AND movmatr.mma_matric BETWEEN " & CLN__STD.CStrSQL(strSTMDaMatr) & " AND " & CLN__STD.CStrSQL(strSTMAMatr) & _
                               " AND artico.ar_gestmatr = 'S' AND artico.ar_stasche = 'S'" & _
                               IIf(nSTMCausale > 0, " AND keymag.km_causale = " & nSTMCausale, "").ToString & _
                               IIf(nSTMGruppo > 0, " AND artico.ar_gruppo = " & nSTMGruppo, "").ToString & _
                               IIf(nSTMSotGru > 0, " AND artico.ar_sotgru = " & nSTMSotGru, "").ToString & _
                               IIf(strSTMCodcfam <> "", " AND artico.ar_famprod = " & CLN__STD.CStrSQL(strSTMCodcfam), "").ToString & _
                               IIf(strClassificazioneLivello1.Trim <> "", " AND artico.ar_codcla1 = " & CLN__STD.CStrSQL(strClassificazioneLivello1), "").ToString & _
                               IIf(strClassificazioneLivello2.Trim <> "", " AND artico.ar_codcla2 = " & CLN__STD.CStrSQL(strClassificazioneLivello2), "").ToString & _
                               IIf(strClassificazioneLivello3.Trim <> "", " AND artico.ar_codcla3 = " & CLN__STD.CStrSQL(strClassificazioneLivello3), "").ToString & _
                               IIf(strClassificazioneLivello4.Trim <> "", " AND artico.ar_codcla4 = " & CLN__STD.CStrSQL(strClassificazioneLivello4), "").ToString & _
                               IIf(strClassificazioneLivello5.Trim <> "", " AND artico.ar_codcla5 = " & CLN__STD.CStrSQL(strClassificazioneLivello5), "").ToString

            If CLN__STD.NTSCDate(strSTMDatIni) <> New Date(1900, 1, 1) Or _
                CLN__STD.NTSCDate(strSTMDatFin) <> New Date(2099, 12, 31) Then
                strStringaWhere = strStringaWhere & " AND keymag.km_aammgg BETWEEN " & _
                                    CLN__STD.CDataSQL(strSTMDatIni) & " AND " & CLN__STD.CDataSQL(strSTMDatFin)
            End If

            If (nSTMDaMagaz <> 0 Or nSTMAMagaz <> 9999) Then
                strStringaWhere = strStringaWhere & " AND keymag.km_magaz BETWEEN " & nSTMDaMagaz & " AND " & nSTMAMagaz
            End If

            If strSTMTipork <> "" Then
                strStringaWhere = strStringaWhere & " AND keymag.km_tipork = " & CLN__STD.CStrSQL(strSTMTipork) & IIf(strSTMSerie <> "", " AND keymag.km_serie = " & CLN__STD.CStrSQL(strSTMSerie), "").ToString
            End If

            If nSTMCodmarcini <> 0 Or nSTMCodmarcfin <> 999 Then
                strStringaWhere = strStringaWhere & " AND artico.ar_codmarc BETWEEN " & _
                                            nSTMCodmarcini & " AND " & nSTMCodmarcfin
            End If

            'Estrazione dati su un LS, articolo o famiglia 

            Select Case strCodart

                Case "B"
                    'Estrazione dati su un LS

                    If nCodlsar <> 0 Then

                        strStringaWhere = strStringaWhere & " AND CAST(km_codart AS VARCHAR(" & _
                                            CLN__STD.CodartMaxLen & ")) + '.' + CAST(km_fase AS VARCHAR(4)) IN " & _
                                            "(SELECT CAST(lsa_codart AS VARCHAR(" & _
                                            CLN__STD.CodartMaxLen & ")) + '.' + CAST(lsa_fase AS VARCHAR(4)) FROM listsar " & _
                                            "WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & " AND lsa_codlsar = " & nCodlsar & ")"
                    End If

                Case Else

                    If strSTMDaCodart <> "".PadLeft(CLN__STD.CodartMaxLen, " "c) Or _
                        strSTMACodart <> "".PadLeft(CLN__STD.CodartMaxLen, "z"c) Then
                        strStringaWhere = strStringaWhere & " AND keymag.km_codart BETWEEN " & CLN__STD.CStrSQL(strSTMDaCodart) & " AND " & CLN__STD.CStrSQL(strSTMACodart)
                    End If
                    If nSTMDaFase <> 0 Or nSTMAFase <> 9999 Then
                        strStringaWhere = strStringaWhere & " AND keymag.km_fase BETWEEN " & nSTMDaFase & " AND " & nSTMAFase
                    End If

            End Select

            Select Case strConto
                Case "A"
                    If (lSTMDaConto <> 0 Or lSTMAConto <> 999999999) Then
                        strStringaWhere = strStringaWhere & " AND keymag.km_conto BETWEEN " & lSTMDaConto & " AND " & lSTMAConto
                    End If
                Case "B"
                    If nCodlsel <> 0 Then

                        strStringaWhere = strStringaWhere & " AND km_conto IN (SELECT lse_conto FROM listsel WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & _
                        " AND lse_codlsel = " & nCodlsel & ")"
                    End If
            End Select

            'Vengono filtrati gli eventuali legami con altre tabelle
            TraduciWhere(strQuery, strStringaWhere)

            strStringaSQL = "INSERT INTO " & strSTMTTStMats & " (codditt, instid, " & _
                            "tt_codart, tt_magaz, tt_matric, tt_quant,                                    " & _
                            "tt_valore, tt_qtacar, tt_valcar, tt_fase) " & _
                            "SELECT " & CLN__STD.CStrSQL(strDitta) & ", " & lSTMIITTStMats & ", " & _
                            "km_codart, km_magaz, mma_matric,        " & _
                            "Round((Sum(mma_quant * km_carscar)), 3), 0, ROUND(SUM(CASE WHEN km_carscar = 1 THEN mma_quant ELSE 0 END), 3),         " & _
                            "ROUND(SUM(CASE WHEN km_carscar = 1 AND mm_quant <> 0 THEN (mm_valore * mma_quant) / mm_quant ELSE 0 END), 3), km_fase " & _
                            "FROM " & strJoin & strStringaWhere & " " & _
                            "GROUP BY km_codart, km_fase, km_magaz, mma_matric"

            Me.Execute(strStringaSQL)

            strStringaSQL = "UPDATE " & strSTMTTStMats & " SET tt_valore = (tt_valcar / tt_qtacar)" & _
                            " WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & _
                            " AND instid = " & lSTMIITTStMats & _
                            " AND tt_qtacar <> 0"

            Me.Execute(strStringaSQL)

            strStringaSQL = "UPDATE " & strSTMTTStMats & " SET tt_valore = 0" & _
                            " WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & _
                            " AND instid = " & lSTMIITTStMats & _
                            " AND tt_qtacar = 0"

            Me.Execute(strStringaSQL)

            strStringaSQL = "DELETE FROM " & strSTMTTStMats & " " & _
                            "WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & " AND instid = " & lSTMIITTStMats & " AND tt_quant = 0"

            Me.Execute(strStringaSQL)

            strStringaSQL = "SELECT TOP 1 tt_codart FROM " & strSTMTTStMats & _
                                " WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & _
                                " AND instid = " & lSTMIITTStMats & _
                                " ORDER BY tt_codart, tt_fase, tt_magaz, tt_matric"

            M_RS = Me.OpenRecordset(strStringaSQL, CLE__APP.DBTIPO.DBAZI, "TEMP")

            If M_RS.Tables("TEMP").Rows.Count = 0 Then
                strError = "Non esistono dati con queste caratteristiche."
                Return False
            End If

            Return True

        Catch ex As Exception
            strErr = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)

        End Try

    End Function


    Public Overridable Function CreaJoin() As String

        Try

            '29/06/2009 - Aggiunto il JOIN di MOVMATR.
            CreaJoin = "(((testmag INNER JOIN movmag ON testmag.codditt = movmag.codditt AND testmag.tm_numdoc = movmag.mm_numdoc AND testmag.tm_serie = movmag.mm_serie AND testmag.tm_anno = movmag.mm_anno AND testmag.tm_tipork = movmag.mm_tipork)" & _
                        " INNER JOIN keymag ON movmag.codditt = keymag.codditt AND movmag.mm_riga = keymag.km_riga AND movmag.mm_numdoc = keymag.km_numdoc AND movmag.mm_serie = keymag.km_serie AND movmag.mm_anno = keymag.km_anno AND movmag.mm_tipork = keymag.km_tipork)" & _
                        " INNER JOIN movmatr ON keymag.codditt = movmatr.codditt AND keymag.km_riga = movmatr.mma_riga AND keymag.km_numdoc = movmatr.mma_numdoc AND keymag.km_serie = movmatr.mma_serie AND keymag.km_anno = movmatr.mma_anno AND keymag.km_tipork = movmatr.mma_tipork)" & _
                        " INNER JOIN artico ON artico.codditt = movmag.codditt AND artico.ar_codart = movmag.mm_codart"


        Catch ex As Exception
            Dim strErr As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Return ""
        End Try

    End Function

    Public Overridable Function GetScenari(ByRef ds As DataSet) As Boolean
        Dim SQL As String = ""
        Try
            SQL = "SELECT DISTINCT tabdime.tb_scenario as scenario " & _
                  "FROM tabdime ORDER BY tb_scenario"
            ds = OpenRecordset(SQL, CLE__APP.DBTIPO.DBAZI, "TABDIME")
            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, SQL, oApp.InfoError, "", False))
        End Try
    End Function
    Public Overridable Function InsertTabscen(ByVal strScenario As String, _
                                            ByVal strDescScenari As String) As Boolean
        Dim SQL As String = ""
        Try
            SQL = "INSERT INTO tabscen (tb_codscen, tb_desscen, tb_elabora, tb_da, tb_a) " & _
            " VALUES (" & Val(strScenario).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & _
            CLN__STD.CStrSQL(strDescScenari) & ", 'S', -60, 0)"
            Me.Execute(SQL)
            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, SQL, oApp.InfoError, "", False))
        End Try
    End Function

End Class
