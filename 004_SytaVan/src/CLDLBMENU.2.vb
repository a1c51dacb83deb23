Imports System.Data.Common
Imports SytaVan.CLN__STD

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

#Region "Conversioni unità di misura"

    '------------------------------------------------------------------------------------------------------
    'Questa funzione permette di convertire una quantità da un'unità di misura ad un'altra.
    '------------------------------------------------------------------------------------------------------
    'ATTENZIONE
    'QUANDO CAMBIA QUESTA FUNZIONE
    'CAMBIARE ANCHE LA ConvQuantUM DI NTSEntita
    '------------------------------------------------------------------------------------------------------

    Public Overridable Function ConvQuantUM(ByVal strDitta As String, ByVal strCodart As String, ByVal strUM As String, _
                                            ByVal dQtaUM As Decimal, ByVal dMis1 As Decimal, ByVal dMis2 As Decimal, _
                                            ByVal dMis3 As Decimal, ByVal strUM2 As String, ByRef dQtaUM2 As Decimal, _
                                            ByRef strError As String, Optional ByVal nRound As Integer = -1, _
                                            Optional ByVal strUnmis As String = ".", Optional ByVal strConfez2 As String = ".", _
                                            Optional ByVal dQtacon2 As Decimal = -1, Optional ByVal strUnmis2 As String = ".", _
                                            Optional ByVal dConver As Decimal = -1, Optional ByVal strFormula As String = ".", Optional ByVal strUnmis4 As String = ".") As Boolean
        '------------------------------------------------------------------------------------------------------
        'Parametri gestiti:
        'strDitta -> Codice della ditta
        'strCodart -> Codice articolo. 
        '             Nel caso questo parametro e gli ultimi parametri opzionali non sono passati vengono
        '             gestite solo conversioni di quantità senza utilizzare i
        '             dati presenti in anagrafica articoli
        'strUM -> Unità di misura di origine
        'dQtaUM -> Quantita' da convertire
        '
        'dMis1 e dMis2 e dMis3 -> misure dell'oggetto in tre dimensioni
        'strUM2 -> Unità di misura di destinazione
        'dQtaUM2 -> Quantita ricavata dalla conversione
        'strError --> Messaggio di errore se la conversione non va a buon fine
        '------------------------------------------------------------------------------------------------------
        Dim strSQL As String = ""
        Dim ds As DataSet

        Try
            Dim bArrDefault As Boolean

            'Se viene passato nRound = -1 allora procedo con l'arrotondamento a NDecQta
            bArrDefault = (nRound = -1)
            If bArrDefault Then
                nRound = oApp.NDecQta
            End If

            dQtaUM2 = 0
            strCodart = UCase(strCodart)
            strUM = UCase(strUM)
            strUM2 = UCase(strUM2)
            ' Identical units return the rounded quantity at once, without checking that the
            ' article exists or uses that unit.
            If strUM = strUM2 Then
                dQtaUM2 = ArrDbl(dQtaUM, nRound)
                Return True
            End If

            'L'articolo "d" è stato lasciato per motivi storici, per le bolle ora 
            'nei documenti si utilizza "M"
            If strCodart = "D" Or strCodart = "M" Then
                dQtaUM2 = dQtaUM
                Return True
            End If

            ' With no article code nothing is read from the table, so every optional value must be
            ' supplied. "." and -1 mean "not passed". When a code is given, the values read from
            ' the table replace whatever was passed.
            If strCodart = "" And (strConfez2 = "." Or dQtacon2 = -1 Or strUnmis2 = "." Or dConver = -1 Or strFormula = "." Or strUnmis4 = ".") Then
                Throw New NTSException("Funzione ConvQuantUM: se non è passato il Codice dell'articolo sono obbligatori tutti i parametri opzionali.")
            End If

            ' The markers are turned into empty or zero values, so "." can never match a unit code
            ' in the comparisons below.
            If strConfez2 = "." Then strConfez2 = ""
            If strUnmis2 = "." Then strUnmis2 = ""
            If strFormula = "." Then strFormula = ""
            If strUnmis4 = "." Then strUnmis4 = ""
            If dQtacon2 = -1 Then dQtacon2 = 0
            If dConver = -1 Then dConver = 0

            If strCodart <> "" Then
                'Leggo Unità di misura / confezione 2 / Quantità confezione / unità di misura 2 /
                'conversione / formula / unità di misura 4
                strSQL = "SELECT ar_unmis, ar_confez2, ar_qtacon2, ar_unmis2, ar_conver, ar_formula, ar_um4 FROM artico WHERE codditt = " & CStrSQL(strDitta) & " AND ar_codart = " & CStrSQL(strCodart)
                ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "snaArti")
                ' A missing article is reported through strError and a False result, not by an
                ' exception.
                If ds.Tables(0).Rows.Count = 0 Then
                    ds.Tables(0).Clear()
                    strError = oApp.Tr(Me, 127792186092968750, "Articolo '" & "|" & strCodart & "|" & "' inesistente.")
                    Return False
                Else
                    With ds.Tables(0)
                        strUnmis = .Rows(0)("ar_unmis").ToString
                        strConfez2 = .Rows(0)("ar_confez2").ToString
                        dQtacon2 = NTSCDec(.Rows(0)("ar_qtacon2"))
                        strUnmis2 = .Rows(0)("ar_unmis2").ToString
                        dConver = NTSCDec(.Rows(0)("ar_conver"))
                        strFormula = .Rows(0)("ar_formula").ToString
                        strUnmis4 = .Rows(0)("ar_um4").ToString
                    End With
                    ds.Tables(0).Clear()
                End If
            End If
            strFormula = Trim(strFormula)
            strUnmis = UCase(strUnmis)
            strConfez2 = UCase(strConfez2)
            strUnmis2 = UCase(strUnmis2)
            strUnmis4 = UCase(strUnmis4)

            ' Both units must be among the article's four unit codes, compared in upper case.
            If strUM <> strUnmis And strUM <> strConfez2 And strUM <> strUnmis2 And strUM <> strUnmis4 Then
                strError = oApp.Tr(Me, 127792187173437500, "Articolo '" & "|" & strCodart & "|" & "': l'unità di misura di origine |" & strUM & "| non consentita.")
                Return False
            End If
            If strUM2 <> strUnmis And strUM2 <> strConfez2 And strUM2 <> strUnmis2 And strUM2 <> strUnmis4 Then
                strError = oApp.Tr(Me, 127792187214843750, "Articolo '" & "|" & strCodart & "|" & "': l'unità di misura di destinazione |" & strUM2 & "| non consentita.")
                Return False
            End If

            ' The cases are tested in order, so if two unit columns of the article hold the same
            ' code, the earlier branch wins. Empty unit columns also match an empty strUM. The
            ' outer Case Else is reached only when strUM matches the fourth unit alone.
            Select Case strUM
                Case strUnmis 'UM predefinita
                    Select Case strUM2
                        Case strConfez2
                            If dQtacon2 = 0 Then
                                strError = oApp.Tr(Me, 127792187273593750, "Articolo '" & "|" & strCodart & "|" & "': quantità per confezione e Conversione unità di misura devono essere diversi da 0.")
                                Return False
                            Else
                                dQtaUM2 = ArrDbl(dQtaUM / dQtacon2, nRound)
                            End If

                        Case strUnmis2
                            ' This path has no zero check, so a zero conversion factor gives 0 and
                            ' no error.
                            dQtaUM2 = ArrDbl(dQtaUM * dConver, nRound)

                        ' Reached only for the fourth unit as destination. The source and
                        ' destination cannot both be the base unit because of the early return for
                        ' identical units.
                        Case Else
                            'unità di misura 4
                            If strFormula <> "" Then 'ATTENZIONE salvo eccezione alla dimezione DEVE FUNZIONARE ANCHE SENZA LE MISURE
                                Dim Rapp, v As Decimal
                                ' Evaluated for a quantity of 1, v is the base quantity of one
                                ' fourth unit, and 1 / v is the ratio from base to fourth unit.
                                ' For example, v = 2.5 turns 10 base units into 4. A zero v gives
                                ' a result of 0, not an error.
                                v = FormulaVal(strFormula, dMis1, dMis2, dMis3, 1, dConver)
                                If v = 0 Then
                                    Rapp = 0
                                Else
                                    Rapp = 1 / v
                                End If
                                dQtaUM2 = ArrDbl(dQtaUM * Rapp, nRound)
                            Else
                                strError = oApp.Tr(Me, 127792187304062500, "Articolo '" & "|" & strCodart & "|" & "': formula obbligatoria se si usa l'unità di misura 4.")
                                Return False
                            End If

                    End Select

                Case strConfez2 'Confezione
                    Select Case strUM2
                        Case strUnmis
                            dQtaUM2 = ArrDbl(dQtaUM * dQtacon2, nRound)

                        Case strUnmis2
                            dQtaUM2 = ArrDbl(dQtaUM * dQtacon2 * dConver, nRound)

                        Case Else
                            If strFormula <> "" Then 'ATTENZIONE salvo eccezione alla dimezione DEVE FUNZIONARE ANCHE SENZA LE MISURE
                                Dim Rapp, v As Decimal
                                If dQtacon2 = 0 Then
                                    strError = oApp.Tr(Me, 127792187385625000, "Articolo '" & "|" & strCodart & "|" & "': quantità per confezione e Conversione unità di misura devono essere diversi da 0.")
                                    Return False
                                Else
                                    ' Evaluated for a quantity of 10 and divided by the package
                                    ' quantity, v counts packages per 10 fourth units, so 10 / v
                                    ' is fourth units per package. For example, a formula value of
                                    ' 30 with dQtacon2 = 6 gives v = 5 and Rapp = 2, so 3 packages
                                    ' become 6.
                                    v = FormulaVal(strFormula, dMis1, dMis2, dMis3, 10, dConver) / dQtacon2
                                End If
                                If v = 0 Then
                                    Rapp = 0
                                Else
                                    Rapp = 10 / v
                                End If
                                dQtaUM2 = ArrDbl(dQtaUM * Rapp, nRound)
                            Else
                                strError = oApp.Tr(Me, 127792187433750000, "Articolo '" & "|" & strCodart & "|" & "': formula obbligatoria se si usa l'unità di misura 4.")
                                Return False
                            End If
                    End Select

                Case strUnmis2 'Secondo
                    Select Case strUM2
                        Case strUnmis
                            If dConver = 0 Then
                                strError = oApp.Tr(Me, 127792187482968750, "Articolo '" & "|" & strCodart & "|" & "': quantità per confezione e Conversione unità di misura devono essere diversi da 0.")
                                Return False
                            Else
                                dQtaUM2 = ArrDbl(dQtaUM / dConver, nRound)
                            End If

                        Case strConfez2
                            If dQtacon2 = 0 Or dConver = 0 Then
                                strError = oApp.Tr(Me, 127792187518125000, "Articolo '" & "|" & strCodart & "|" & "': quantità per confezione e Conversione unità di misura devono essere diversi da 0.")
                                Return False
                            Else
                                dQtaUM2 = ArrDbl(dQtaUM / dConver / dQtacon2, nRound)
                            End If

                        Case Else
                            If strFormula <> "" Then 'ATTENZIONE salvo eccezione alla dimezione DEVE FUNZIONARE ANCHE SENZA LE MISURE
                                Dim Rapp, v As Decimal
                                If dConver = 0 Then
                                    strError = oApp.Tr(Me, 127792187566875000, "Articolo '" & "|" & strCodart & "|" & "': quantità per confezione e Conversione unità di misura devono essere diversi da 0.")
                                    Return False
                                Else
                                    v = FormulaVal(strFormula, dMis1, dMis2, dMis3, 10, dConver)
                                End If
                                If v = 0 Then
                                    Rapp = 0
                                Else
                                    Rapp = 10 / v
                                End If
                                ' dQtaUM / dConver first brings the quantity back to the base
                                ' unit. Rapp then takes it to the fourth unit the same way as in the
                                ' strConfez2 branch above, without the package division.
                                dQtaUM2 = ArrDbl(dQtaUM / dConver * Rapp, nRound)
                            Else
                                strError = oApp.Tr(Me, 127792187610312500, "Articolo '" & "|" & strCodart & "|" & "': formula obbligatoria se si usa l'unità di misura 4.")
                                Return False
                            End If

                    End Select

                ' The source-unit check above means this branch is the fourth unit as source. The
                ' formula result for dQtaUM is taken as the quantity in the base unit, and the other
                ' targets are derived from it.
                Case Else 'se UM5 
                    If strFormula = "" Then
                        'senza formula conversione impossibile
                        strError = oApp.Tr(Me, 127792187645000000, "Articolo '" & "|" & strCodart & "|" & "': formula obbligatoria se si usa l'unità di misura 4.")
                        Return False
                    End If
                    Select Case strUM2
                        Case strUnmis
                            dQtaUM2 = ArrDbl(FormulaVal(strFormula, dMis1, dMis2, dMis3, dQtaUM, dConver), nRound)

                        Case strConfez2
                            If dQtacon2 = 0 Then
                                strError = oApp.Tr(Me, 127792187685937500, "Articolo '" & "|" & strCodart & "|" & "': quantità per confezione e Conversione unità di misura devono essere diversi da 0.")
                                Return False
                            Else
                                dQtaUM2 = ArrDbl(FormulaVal(strFormula, dMis1, dMis2, dMis3, dQtaUM, dConver) / dQtacon2, nRound)
                            End If

                        Case Else
                            ' The destination here can only be the second unit: the base quantity
                            ' from the formula times dConver.
                            dQtaUM2 = ArrDbl(FormulaVal(strFormula, dMis1, dMis2, dMis3, dQtaUM, dConver) * dConver, nRound)

                    End Select
            End Select

            Return True

        Catch excp As Exception
            ' Every exception, including the one for missing optional parameters, leaves wrapped
            ' together with the SQL text.
            Throw New NTSException(GestError(excp, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------
    'Questa funzione permette di convertire una quantità da un'unità di misura ad un'altra.
    'ATTENZIONE CONSIDERARE I COMMENTI INSERITI NELLA ConvQuantUM per capire quali
    'sono i valori per i numeri e per le intere e quindi il corretto funzionamento della funzione
    '------------------------------------------------------------------------------------------------------
    Public Overridable Function ConvQuantUMIntra2(ByVal strDitta As String, ByVal strCodart As String, ByVal strUM As String, _
                                                  ByVal dQtaUM As Decimal, ByVal dMis1 As Decimal, ByVal dMis2 As Decimal, _
                                                  ByVal dMis3 As Decimal, ByRef dQtaUM2 As Decimal, Optional ByVal nRound As Integer = 3) As Boolean
        '------------------------------------------------------------------------------------------------------
        'Parametri gestiti:
        'strDitta -> Codice della ditta
        'strCodart -> Codice articolo
        'strUM -> Unità di misura di origine
        'dQtaUM -> Quantità da convertire
        'dMis1 e dMis2 e dMis3 -> misure dell'oggetto in tre dimensioni
        'dQtaUM2 -> Quantità ricavata dalla conversione come da articolo per unità intra 2
        'nRound -> deve essere SEMPRE MAGGIORE O UGUALE A 2
        '------------------------------------------------------------------------------------------------------
        Dim strSQL As String = ""
        Dim dttArtico As New DataTable
        Dim Unmis, Confez2, Unmis2, Umintra2, Um4 As String
        Dim Qtacon2 As Decimal = 0
        Dim Conver As Decimal = 0
        Dim strFormula As String
        Dim strErrore As String = ""

        Try
            dQtaUM2 = 0
            strCodart = UCase(strCodart)

            ' Unlike ConvQuantUM, an empty code or a missing article throws instead of returning
            ' False.
            If strCodart = "" Then Throw New NTSException(oApp.Tr(Me, 128678680445468750, "Funzione ConvQuantUMIntra2: codice articolo obbligatorio."))

            'L'articolo "d" è stato lasciato per motivi storici, per le bolle ora 
            'nei documenti si utilizza "M"
            If strCodart = "D" Or strCodart = "M" Then
                dQtaUM2 = dQtaUM
                Return True
            End If

            strSQL = "SELECT ar_unmis, ar_confez2, ar_qtacon2, ar_unmis2, ar_conver, ar_umintra2, ar_formula, ar_um4 FROM artico " & _
                 " WHERE codditt = " & CStrSQL(strDitta) & _
                 " AND ar_codart = " & CStrSQL(strCodart)
            dttArtico = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
            If dttArtico.Rows.Count = 0 Then
                Throw New NTSException(oApp.Tr(Me, 128678681191250000, "Funzione ConvQuantUMIntra2: articolo '|" & strCodart & "|' inesistente."))
            Else
                With dttArtico.Rows(0)
                    Unmis = UCase(NTSCStr(.Item("ar_unmis")))
                    Confez2 = UCase(NTSCStr(.Item("ar_confez2")))
                    Qtacon2 = NTSCDec(.Item("ar_qtacon2"))
                    Unmis2 = UCase(NTSCStr(.Item("ar_unmis2")))
                    Conver = NTSCDec(.Item("ar_conver"))
                    strFormula = Trim(NTSCStr(.Item("ar_formula")))
                    Umintra2 = UCase(NTSCStr(.Item("ar_umintra2")))
                    Um4 = UCase(NTSCStr(.Item("ar_um4")))
                End With
            End If
            dttArtico.Clear()

            strUM = UCase(strUM)

            If strUM <> Unmis And strUM <> Confez2 And strUM <> Unmis2 And strUM <> Um4 Then
                Throw New NTSException(oApp.Tr(Me, 128678682904062500, "Funzione ConvQuantUMIntra2: articolo '|" & strCodart & "|', unità di misura di origine |" & strUM & "| non consentita."))
            End If

            ' ar_umintra2 selects the reporting unit. "N", and any value not listed, returns True
            ' with dQtaUM2 left at 0.
            Select Case Umintra2
                Case "N"
                    Return True
                Case "P"
                    If strUM = Unmis Then
                        dQtaUM2 = ArrDbl(dQtaUM, nRound)
                    Else
                        ' The values already read are passed with an empty code, so ConvQuantUM
                        ' does not read the article again. The call rounds to nRound decimals,
                        ' as the direct path does.
                        If Not ConvQuantUM(strDitta, "", strUM, dQtaUM, dMis1, dMis2, dMis3, Unmis, dQtaUM2, strErrore, _
                                                nRound, Unmis, Confez2, Qtacon2, Unmis2, Conver, strFormula, Um4) Then Return False
                        ' A False result is returned to the caller, while a success that still
                        ' carries a message becomes an exception.
                        If strErrore <> "" Then Throw New NTSException(strErrore)
                    End If
                Case "C"
                    ' An article without a package unit returns True with a quantity of 0.
                    If Confez2 = "" Then Return True
                    If strUM = Confez2 Then
                        dQtaUM2 = ArrDbl(dQtaUM, nRound)
                    Else
                        If Not ConvQuantUM(strDitta, "", strUM, dQtaUM, dMis1, dMis2, dMis3, Confez2, dQtaUM2, strErrore, _
                                                nRound, Unmis, Confez2, Qtacon2, Unmis2, Conver, strFormula, Um4) Then Return False
                        If strErrore <> "" Then Throw New NTSException(strErrore)
                    End If
                Case "S"
                    If Unmis2 = "" Then Return True
                    If strUM = Unmis2 Then
                        dQtaUM2 = ArrDbl(dQtaUM, nRound)
                    Else
                        If Not ConvQuantUM(strDitta, "", strUM, dQtaUM, dMis1, dMis2, dMis3, Unmis2, dQtaUM2, strErrore, _
                                                nRound, Unmis, Confez2, Qtacon2, Unmis2, Conver, strFormula, Um4) Then Return False
                        If strErrore <> "" Then Throw New NTSException(strErrore)
                    End If
                Case "Q"
                    If Um4 = "" Then Return True
                    If strUM = Um4 Then
                        dQtaUM2 = ArrDbl(dQtaUM, nRound)
                    Else
                        If Not ConvQuantUM(strDitta, "", strUM, dQtaUM, dMis1, dMis2, dMis3, Um4, dQtaUM2, strErrore, _
                                                nRound, Unmis, Confez2, Qtacon2, Unmis2, Conver, strFormula, Um4) Then Return False
                        If strErrore <> "" Then Throw New NTSException(strErrore)
                    End If
            End Select

            Return True

        Catch excp As Exception
            Throw New NTSException(GestError(excp, Me, strSQL, oApp.InfoError))
        Finally

            ' The table is cleared on every exit, including the early returns.
            dttArtico.Clear()

        End Try
    End Function

    ''' <summary>
    ''' Turns a price per base unit into a price per strUnMisin. The result is rounded with the
    ''' decimals TrovaNdecSuPrzUn gives for nCodValu. Any other unit, or a missing article, leaves
    ''' the price unchanged.
    ''' </summary>
    Public Overridable Sub ConvertiPrezzoperUM(ByVal strDitta As String, ByVal strCodart As String, ByVal strUnMisin As String, ByRef dPrezzo As Decimal, ByVal nCodValu As Integer)
        'MODIFICATO PER NUOVA GESTIONE UNMIS E CONFEZIONE
        '-----------------------------------------------
        Dim strSQL As String = ""
        Dim oDS As DataSet

        Try
            strSQL = " SELECT ar_confez2, ar_qtacon2, ar_unmis2, ar_conver " & _
                                " FROM artico WHERE codditt = " & CStrSQL(strDitta) & " AND ar_codart = " & CStrSQL(strCodart)

            oDS = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTICO")

            If oDS.Tables("ARTICO").Rows.Count > 0 Then
                ' Unlike ConvQuantUM, this comparison is case-sensitive. If the package and second
                ' unit codes are equal, the package case wins.
                Select Case strUnMisin
                    Case oDS.Tables("ARTICO").Rows(0).Item("ar_confez2").ToString
                        ' Price 2.00 per base unit with 6 per package becomes 12.00 per package.
                        dPrezzo = ArrDbl(dPrezzo * NTSCDec(oDS.Tables("ARTICO").Rows(0)("ar_qtacon2")), TrovaNdecSuPrzUn(nCodValu))
                    Case oDS.Tables("ARTICO").Rows(0).Item("ar_unmis2").ToString
                        ' Price 10.00 per base unit with a conversion of 1000 becomes 0.01 per
                        ' second unit. A zero ar_conver raises a division error, which is wrapped
                        ' by the Catch below.
                        dPrezzo = ArrDbl(dPrezzo / NTSCDec(oDS.Tables("ARTICO").Rows(0)("ar_conver")), TrovaNdecSuPrzUn(nCodValu))
                End Select
            End If
            oDS.Tables.Clear()
            oDS.Dispose()

        Catch excp As Exception
            Throw New NTSException(GestError(excp, Me, strSQL, oApp.InfoError))
        End Try


    End Sub
#End Region
End Class
