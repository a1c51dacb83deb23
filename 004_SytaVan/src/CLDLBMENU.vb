' Answers two questions about an article, working from rows read from the company database. The
' first is whether a given unit of measure matches the one the article's price is tied to, for a
' given calling program and document type. The second is how a quantity in one of the article's
' units converts to its primary unit. Every lookup goes through the inherited OpenRecordset and
' reads only the first returned row, then clears and disposes the DataSet. IsTerzista reads a
' warehouse flag; its result suits the bTerzista argument of GestioneUMPrezzo, which consults the
' article for type "H" only when that flag is True. Exceptions are rethrown as NTSException, with
' the SQL text or the article code as context.
Option Strict Off
Option Explicit On

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    Private oScriptFormulaNet As Object = Nothing
    Private dtLastScriptNet As DateTime = Date.Now
    Private strFormulaNetFormula As String = ""

    ''' <summary>
    ''' Adds nothing to the base initialization. The methods below rely on the base members oApp,
    ''' OpenRecordset and GestError.
    ''' </summary>
    Public Overrides Sub Init(ByVal Applic As CLE__APP)
        MyBase.Init(Applic)
    End Sub

    ''' <summary>
    ''' Returns True only when three things hold: the article's price-unit selector column holds C,
    ''' S or Q, that code has a matching alternate-unit column, and that column equals strUnmis.
    ''' Every other path returns False. The calling program and the document type decide which
    ''' selector column is read, ar_umpdapr or ar_umpdapra, and whether the Q case exists.
    ''' </summary>
    Public Overridable Function GestioneUMPrezzo(ByVal bGestisciPrezzi As Boolean, ByVal strNomeprog As String, ByVal strTipork As String, ByVal bTerzista As Boolean, ByVal strCodart As String, ByVal strUnmis As String, ByVal strDitta As String) As Boolean

        Dim cmd As String = ""
        Dim ds As DataSet
        Dim bRet As Boolean = False

        Try
            ' With price handling off, the method returns False before any query is run.
            If Not bGestisciPrezzi Then
                GestioneUMPrezzo = False
                Exit Function
            End If
            ' Article codes "D" and "M" return False without a lookup. The comparison is
            ' case-sensitive here, while ConvQuantUMP upper-cases the code first.
            If strCodart = "D" Or strCodart = "M" Then
                GestioneUMPrezzo = False
                Exit Function
            End If

            ' The query is built before branching, so the Catch block can report it if
            ' OpenRecordset fails. Both selector columns are fetched so that each branch can read
            ' the one it needs.
            cmd = " SELECT ar_umpdapr, ar_umpdapra, ar_confez2, ar_unmis2, ar_um4 FROM artico " & _
                  " WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & " And ar_codart = " & CLN__STD.CStrSQL(strCodart)

            ' The program name is upper-cased, but strTipork is matched exactly as passed, so a
            ' lowercase type code falls through with bRet still False. A program name not listed
            ' also yields False.
            Select Case strNomeprog.ToUpper
                Case "BSORGSOR"
                    Select Case strTipork
                        ' For these types the selector is ar_umpdapra: C compares ar_confez2, S
                        ' compares ar_unmis2 and Q compares ar_um4. Example: with selector "S",
                        ' ar_unmis2 "KG" and strUnmis "KG", the result is True. With strUnmis "kg"
                        ' it is False, because string equality is case-sensitive. With no article
                        ' row it is also False.
                        Case "$", "O"
                            ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                            If ds.Tables("ARTICO").Rows.Count > 0 Then
                                Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapra").ToString
                                    Case "C"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                            bRet = True
                                        End If
                                    Case "S"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                            bRet = True
                                        End If
                                    Case "Q"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_um4").ToString Then
                                            bRet = True
                                        End If
                                End Select

                            End If
                            ' Cleanup runs only after a normal read. An exception jumps straight
                            ' to the Catch block.
                            ds.Tables.Clear()
                            ds.Dispose()
                        ' Same comparison as above, but the selector is read from ar_umpdapr.
                        Case "#", "R", "Q", "V"
                            ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                            If ds.Tables("ARTICO").Rows.Count > 0 Then
                                Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapr").ToString
                                    Case "C"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                            bRet = True
                                        End If
                                    Case "S"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                            bRet = True
                                        End If
                                    Case "Q"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_um4").ToString Then
                                            bRet = True
                                        End If
                                End Select
                            End If
                            ds.Tables.Clear()
                            ds.Dispose()
                        Case "H"
                            ' Type "H" is checked only when bTerzista is True; otherwise no query
                            ' runs and the result is False. This branch has no Q case, so a "Q"
                            ' selector gives False.
                            If bTerzista Then
                                ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                                If ds.Tables("ARTICO").Rows.Count > 0 Then
                                    Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapra").ToString
                                        Case "C"
                                            If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                                bRet = True
                                            End If
                                        Case "S"
                                            If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                                bRet = True
                                            End If
                                    End Select
                                End If
                                ds.Tables.Clear()
                                ds.Dispose()
                            End If
                    End Select

                ' No checks run for this program, so it always returns False.
                Case "BSORGNOR"

                ' Only types "O" and "H" are handled here; any other type returns False.
                Case "BSORGSOL"
                    Select Case strTipork
                        Case "O"
                            ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                            If ds.Tables("ARTICO").Rows.Count > 0 Then
                                Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapra").ToString
                                    Case "C"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                            bRet = True
                                        End If
                                    Case "S"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                            bRet = True
                                        End If
                                    Case "Q"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_um4").ToString Then
                                            bRet = True
                                        End If
                                End Select
                            End If
                            ds.Tables.Clear()
                            ds.Dispose()
                        Case "H"
                            ' The same bTerzista restriction and missing Q case as the "H" branch
                            ' above apply.
                            If bTerzista Then
                                ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                                If ds.Tables("ARTICO").Rows.Count > 0 Then
                                    Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapra").ToString
                                        Case "C"
                                            If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                                bRet = True
                                            End If
                                        Case "S"
                                            If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                                bRet = True
                                            End If
                                    End Select
                                End If
                                ds.Tables.Clear()
                                ds.Dispose()
                            End If
                    End Select

                ' This program spreads its types over three groups that differ in selector column
                ' and in whether Q is accepted.
                Case "BSVEBOLL"
                    Select Case strTipork
                        Case "J", "L", "M"
                            ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                            If ds.Tables("ARTICO").Rows.Count > 0 Then
                                Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapra").ToString
                                    Case "C"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                            bRet = True
                                        End If
                                    Case "S"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                            bRet = True
                                        End If
                                    Case "Q"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_um4").ToString Then
                                            bRet = True
                                        End If
                                End Select
                            End If
                            ds.Tables.Clear()
                            ds.Dispose()

                        ' These types read ar_umpdapr, and they are the only ones in this program
                        ' that do.
                        Case "A", "B", "C", "D", "E", "F", "I", "N", "S", "W", "Z"
                            ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                            If ds.Tables("ARTICO").Rows.Count > 0 Then
                                Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapr").ToString
                                    Case "C"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                            bRet = True
                                        End If
                                    Case "S"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                            bRet = True
                                        End If
                                    Case "Q"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_um4").ToString Then
                                            bRet = True
                                        End If
                                End Select
                            End If
                            ds.Tables.Clear()
                            ds.Dispose()

                        ' Type "T" reads ar_umpdapra and has no Q case, so a "Q" selector gives
                        ' False.
                        Case "T"
                            ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                            If ds.Tables("ARTICO").Rows.Count > 0 Then
                                Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapra").ToString
                                    Case "C"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                            bRet = True
                                        End If
                                    Case "S"
                                        If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                            bRet = True
                                        End If
                                End Select
                            End If
                            ds.Tables.Clear()
                            ds.Dispose()
                    End Select

                ' These two programs always return False.
                Case "BSVEFDIN"

                Case "BSDBEMRP"

                ' This program ignores strTipork entirely and always compares against ar_umpdapr.
                Case "BSCRGSOF"
                    ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                    If ds.Tables("ARTICO").Rows.Count > 0 Then
                        Select Case ds.Tables("ARTICO").Rows(0)("ar_umpdapr").ToString
                            Case "C"
                                If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString Then
                                    bRet = True
                                End If
                            Case "S"
                                If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString Then
                                    bRet = True
                                End If
                            Case "Q"
                                If strUnmis = ds.Tables("ARTICO").Rows(0)("ar_um4").ToString Then
                                    bRet = True
                                End If
                        End Select
                    End If
                    ds.Tables.Clear()
                    ds.Dispose()
            End Select

            GestioneUMPrezzo = bRet
        Catch ex As Exception
            ' The message built by GestError includes the query text, so the failing article and
            ' company can be seen.
            Throw New NTSException(GestError(ex, Me, cmd, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Determina se il deposito appartiene ad una ditta terzista
    ''' </summary>
    Public Overridable Function IsTerzista(ByVal strDitta As String, ByVal nMaga As Integer) As Boolean

        Dim cmd As String = ""
        Dim ds As DataSet

        IsTerzista = False

        Try
            ' strDitta is quoted through CStrSQL, while the integer nMaga is written as its plain
            ' digit text.
            cmd = "SELECT tb_flclavo FROM tabmaga WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & " AND tb_codmaga = " & nMaga.ToString
            ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "TMP")
            If ds.Tables("TMP").Rows.Count > 0 Then
                ' Only the first row is examined. A flag of exactly "F" or "X" gives True; any
                ' other value, or a missing warehouse, leaves the preset False.
                If ds.Tables("TMP").Rows(0)("tb_flclavo").ToString = "F" Or ds.Tables("TMP").Rows(0)("tb_flclavo").ToString = "X" Then
                    IsTerzista = True
                End If

            End If
            ds.Tables.Clear()
            ds.Dispose()

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, cmd, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' On success, returns True and sets dQtaUMP to the quantity in the article's primary unit. On
    ''' a validation failure, returns False with strError set. The optional "." and -1 defaults mean
    ''' "not supplied".
    ''' </summary>
    Public Overridable Function ConvQuantUMP(ByVal strDitta As String, ByVal strCodart As String, ByVal strUM As String, ByVal dQtaUM As Decimal, ByVal dMis1 As Decimal, ByVal dMis2 As Decimal, ByVal dMis3 As Decimal, ByRef dQtaUMP As Decimal, ByRef bDaMisure As Boolean, ByRef strError As String, Optional ByVal nRound As Integer = -1, Optional ByVal strUnmis As String = ".", Optional ByVal strConfez2 As String = ".", Optional ByVal dQtacon2 As Decimal = -1, Optional ByVal strUnmis2 As String = ".", Optional ByVal dConver As Decimal = -1, Optional ByVal strFormula As String = ".", Optional ByVal strUnmis4 As String = ".") As Boolean
        Dim cmd As String = ""
        Dim ds As DataSet
        ConvQuantUMP = False
        Try
            strError = ""
            ' Outputs are reset first, so every False return leaves dQtaUMP at 0 and bDaMisure
            ' False.
            dQtaUMP = 0

            strCodart = strCodart.ToUpper
            bDaMisure = False

            ' Codes "D" and "M" (either case, after upper-casing) pass the quantity through
            ' unchanged.
            If strCodart = "D" Or strCodart = "M" Then
                dQtaUMP = dQtaUM
                ConvQuantUMP = True
                Exit Function
            End If

            ' Without an article code there is nothing to look up, so every unit, factor and
            ' formula argument except strUnmis must be supplied. A genuine -1 for dQtacon2 or
            ' dConver is treated as not supplied.
            If strCodart = "" And (strConfez2 = "." Or dQtacon2 = -1 Or strUnmis2 = "." Or dConver = -1 Or strFormula = "." Or strUnmis4 = ".") Then
                strError = oApp.Tr(Me, 127792184730781250, "Funzione ConvQuantUMP: se non è passato il Codice dell'articolo sono obbligatori tutti i parametri opzionali.")
                Exit Function
            End If
            ' A rounding argument of -1 means the quantity decimals taken from oApp.NDecQta are
            ' used.
            If nRound = -1 Then nRound = oApp.NDecQta

            If strConfez2 = "." Then strConfez2 = ""
            If strUnmis2 = "." Then strUnmis2 = ""
            If strFormula = "." Then strFormula = ""
            If strUnmis4 = "." Then strUnmis4 = ""
            If dQtacon2 = -1 Then dQtacon2 = 0
            If dConver = -1 Then dConver = 0

            ' With an article code, the article row replaces every unit, factor and formula
            ' argument, including any strUnmis the caller passed.
            If strCodart <> "" Then
                cmd = "SELECT ar_unmis, ar_confez2, ar_qtacon2, ar_unmis2, ar_conver, ar_formula, ar_um4 FROM artico " & _
                    "WHERE codditt = " & CLN__STD.CStrSQL(strDitta) & " AND ar_codart = " & CLN__STD.CStrSQL(strCodart)
                ds = OpenRecordset(cmd, CLE__APP.DBTIPO.DBAZI, "ARTICO")
                If ds.Tables("ARTICO").Rows.Count = 0 Then
                    ' A missing article returns False with a translated message that names the
                    ' code.
                    strError = oApp.Tr(Me, 127792185334531250, "Funzione ConvQuantUMP: Articolo '|" & strCodart & "|' inesistente.")
                    Exit Function
                End If

                strUnmis = ds.Tables("ARTICO").Rows(0)("ar_unmis").ToString
                strConfez2 = ds.Tables("ARTICO").Rows(0)("ar_confez2").ToString
                dQtacon2 = CLN__STD.NTSCDec(ds.Tables("ARTICO").Rows(0)("ar_qtacon2"))
                strUnmis2 = ds.Tables("ARTICO").Rows(0)("ar_unmis2").ToString
                dConver = CLN__STD.NTSCDec(ds.Tables("ARTICO").Rows(0)("ar_conver"))
                strFormula = ds.Tables("ARTICO").Rows(0)("ar_formula").ToString
                strUnmis4 = ds.Tables("ARTICO").Rows(0)("ar_um4").ToString
                ds.Tables.Clear()
                ds.Dispose()
            End If

            ' Upper-casing all unit codes makes the match below case-insensitive. Trimming the
            ' formula makes a formula of only spaces count as absent.
            strUM = strUM.ToUpper
            strFormula = strFormula.Trim
            strUnmis = strUnmis.ToUpper
            strConfez2 = strConfez2.ToUpper
            strUnmis2 = strUnmis2.ToUpper
            strUnmis4 = strUnmis4.ToUpper

            ' Select Case tests strUM against each unit in order, and the first match wins. If two
            ' units share a code, the earlier one decides, and an empty strUM matches the first
            ' unit whose code is also empty.
            Select Case strUM
                Case strUnmis 'unita' di stampa
                    dQtaUMP = dQtaUM
                ' Confezione unit: the quantity is multiplied by ar_qtacon2. Example: 3 × 12 = 36,
                ' which is then passed to ArrDbl with nRound.
                Case strConfez2
                    dQtaUMP = ArrDbl(dQtaUM * dQtacon2, nRound)
                ' Second unit: the quantity is divided by ar_conver. Example: 10 / 4 = 2.5. A zero
                ' divisor is rejected with a message before dividing.
                Case strUnmis2
                    If dConver = 0 Then
                        strError = oApp.Tr(Me, 127792185379531250, "Articolo '|" & strCodart & "|': quantità per confezione e Conversione unità di misura devono essere diversi da 0.")
                        Exit Function
                    End If
                    dQtaUMP = ArrDbl(dQtaUM / dConver, nRound)
                ' Fourth unit: when a formula exists, FormulaVal computes the value from the three
                ' measures, the quantity and the conversion factor, and bDaMisure reports that the
                ' measures were used. Without a formula, the quantity passes through unchanged.
                Case strUnmis4
                    If strFormula <> "" Then
                        dQtaUMP = ArrDbl(FormulaVal(strFormula, dMis1, dMis2, dMis3, dQtaUM, dConver), nRound)
                        bDaMisure = True
                    Else
                        dQtaUMP = dQtaUM
                    End If
                ' Any unit that is none of the article's four returns False, with a message naming
                ' the unit.
                Case Else
                    strError = oApp.Tr(Me, 127792185421718750, "Articolo '|" & strCodart & "|': l'unità di misura |" & strUM & "| non consentita.")
                    Exit Function
            End Select

            ConvQuantUMP = True
        Catch ex As Exception
            ' The error context is the article code and formula rather than the SQL text.
            Throw New NTSException(GestError(ex, Me, strCodart & " - " & strFormula, oApp.InfoError))
        End Try
    End Function

End Class
