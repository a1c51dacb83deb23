' Finds the discount conditions that apply to an article, account, destination, date and quantity,
' and merges them into the OutputSconti of an NTSCondCommerciali object. RitornaListaSconti loads
' the candidate rows from the sconti table in one query. Each of EseguiA to EseguiF filters that
' table in memory for one level of specificity and applies the first row of the sorted result
' through ImpostaSconti. The levels call one another in a chain: the order is A, C, B, D, F, E
' when oApp.oGvar.strPriorSconti is "ACBDFE", and A, B, C, D, E, F otherwise.
' OutputSconti.strTipoval is the shared state: a single space means no level has applied a row
' yet, and it decides whether the chain goes on and whether ImpostaSconti replaces or cumulates
' discounts. PerVariante is independent of the chain and picks an article code for variant-managed
' articles from artico.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports MSScriptControl

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Returns every sconti row that could apply. The company must match, while article, account
    ''' and destination may be either the given value or the generic value (a single space for
    ''' so_codart, 0 for the numeric keys). Both dtDatdoc and dQuant must fall inside the row's
    ''' inclusive date and quantity ranges. The levels EseguiA to EseguiF expect this table as
    ''' dttSconti, because they only narrow it further in memory.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_RitornaListaSconti(ByVal oCondCommerciali As NTSCondCommerciali) As DataTable

        Dim strSQL As String = ""

        Try

            With oCondCommerciali
                ' Generic rows are kept on purpose. For example, with lConto 120, rows with
                ' so_conto 0 and rows with 120 both come back, so later levels can choose either
                ' the account-specific row or the generic one. The clause from
                ' CercaCondCommerciali_QueryPromozioni, given alias "so", is appended at the end
                ' of the WHERE.
                strSQL = "SELECT * FROM sconti " _
                    & " WHERE codditt = " & CStrSQL(.Input.strDitta) _
                    & "   AND so_codart IN (' ', " & CStrSQL(.Input.strCodart) & ")" _
                    & "   AND so_conto IN (0, " & .Input.lConto & ")" _
                    & "   AND so_coddest IN (0, " & .Input.lDestdiv & ")" _
                    & "   AND so_datagg <= " & CDataSQL(.Input.dtDatdoc) _
                    & "   AND so_datscad >= " & CDataSQL(.Input.dtDatdoc) _
                    & "   AND so_daquant <= " & CDblSQL(.Input.dQuant) _
                    & "   AND so_aquant >= " & CDblSQL(.Input.dQuant) _
                    & CercaCondCommerciali_QueryPromozioni(oCondCommerciali, "so")
            End With

            Return OpenRecordset(strSQL)

        Catch ex As Exception
            ' The SQL text goes to GestError so that the failing statement is reported together
            ' with the exception.
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Chooses the article code when ar_gesvar is "S". An ar_prevar of "N" gives ar_codroot, "S"
    ''' gives the code unchanged, and "1" gives ar_codroot followed by ar_codvar1; for example, root
    ''' "ABC" with first variant "01" yields "ABC01". Any other case, including an unknown article
    ''' or another ar_prevar value, returns strCodart as passed.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_PerVariante(ByVal strDitta As String, ByVal strCodart As String) As String

        Dim strSQL As String = ""
        Dim tblArtVar As DataTable = Nothing

        Try

            ' An empty code skips the query and is returned empty.
            If strCodart <> "" Then
                strSQL = "SELECT ar_gesvar, ar_prevar, ar_codroot, ar_codvar1" _
                    & " FROM artico " _
                    & " WHERE ar_codart = " & CStrSQL(strCodart) _
                    & "   AND codditt = " & CStrSQL(strDitta)
                tblArtVar = OpenRecordset(strSQL)

                If tblArtVar.Rows.Count > 0 Then
                    If NTSCStr(tblArtVar.Rows(0)("ar_gesvar")) = "S" Then
                        Dim ar_prevar As String = NTSCStr(tblArtVar.Rows(0)("ar_prevar"))
                        If ar_prevar = "N" Then ' in padre
                            Return NTSCStr(tblArtVar.Rows(0)("ar_codroot"))
                        ElseIf ar_prevar = "S" Then 'in variante completo
                            Return strCodart
                        ElseIf ar_prevar = "1" Then 'nella prima variante
                            Return NTSCStr(tblArtVar.Rows(0)("ar_codroot")) & NTSCStr(tblArtVar.Rows(0)("ar_codvar1"))
                        End If
                    End If
                End If
            End If

            Return strCodart

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Level A matches rows for this exact article and account, at this destination or at
    ''' destination 0. It runs only when strTrattaScA is not "N" and lConto is non-zero. Afterwards,
    ''' like every level, it either stops or hands over to the next level chosen by strPriorSconti.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_EseguiA(ByVal oCondCommerciali As NTSCondCommerciali, _
                                                                         ByVal dttSconti As DataTable, _
                                                                         ByVal bCumulativi As Boolean) As Boolean

        Try

            With oCondCommerciali

                If oApp.oGvar.strTrattaScA <> "N" AndAlso .Input.lConto <> 0 Then
                    ' The sort puts the most specific row first. With lDestdiv 5, a row with
                    ' so_coddest 5 beats one with 0. Ties go to the higher so_codtpro, then the
                    ' latest so_datagg, then the lowest so_daquant; only adrSconti(0) is used.
                    Dim adrSconti() As DataRow = dttSconti.Select("so_codart = " & CStrSQL(.Input.strCodart) & " AND so_conto = " & .Input.lConto & " AND (so_coddest = 0 OR so_coddest = " & .Input.lDestdiv & ")", "so_codart DESC, so_conto DESC, so_coddest DESC, so_codtpro DESC, so_datagg DESC, so_daquant")
                    If adrSconti.Length > 0 Then
                        CercaCondCommerciali_CercaSconti_ImpostaSconti(oCondCommerciali, adrSconti(0), "A")
                        ' With strSconSpecNoCum "S", a row found at level A ends the search even
                        ' when bCumulativi is True, so no other level can add to it.
                        If oApp.oGvar.strSconSpecNoCum = "S" Then Return True
                    End If
                End If

                ' When Input.strTipoval is "A", the chain ends here whether or not a row was
                ' found.
                If .Input.strTipoval = "A" Then Return True

                ' A strTipoval other than a single space means some level already applied its row.
                ' Without cumulation, that first applied level is final.
                If .OutputSconti.strTipoval <> " " AndAlso Not bCumulativi Then Return True

                ' Under "ACBDFE", A passes to C; under any other value it passes to B.
                If oApp.oGvar.strPriorSconti = "ACBDFE" Then
                    Return CercaCondCommerciali_CercaSconti_EseguiC(oCondCommerciali, dttSconti, bCumulativi)
                Else
                    Return CercaCondCommerciali_CercaSconti_EseguiB(oCondCommerciali, dttSconti, bCumulativi)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Level B matches rows for this article with so_conto and so_coddest both 0, keyed on the
    ''' class nClscan. It needs nClscan non-zero and strTrattaScB not "N".
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_EseguiB(ByVal oCondCommerciali As NTSCondCommerciali, _
                                                                         ByVal dttSconti As DataTable, _
                                                                         ByVal bCumulativi As Boolean) As Boolean

        Try

            With oCondCommerciali

                If oApp.oGvar.strTrattaScB <> "N" AndAlso .Input.nClscan <> 0 Then
                    ' Requiring so_conto 0 and so_coddest 0 means account-specific rows loaded by
                    ' RitornaListaSconti are never chosen at this level.
                    Dim adrSconti() As DataRow = dttSconti.Select("so_codart = " & CStrSQL(.Input.strCodart) & " AND so_conto = 0 " _
                          & " AND so_coddest = 0 " _
                          & " AND so_clscan = " & .Input.nClscan, "so_codart DESC, so_clscan DESC, so_codtpro DESC, so_datagg DESC, so_daquant")
                    If adrSconti.Length > 0 Then
                        CercaCondCommerciali_CercaSconti_ImpostaSconti(oCondCommerciali, adrSconti(0), "B")
                    End If
                End If

                If .Input.strTipoval = "B" Then Return True

                If oCondCommerciali.OutputSconti.strTipoval <> " " AndAlso Not bCumulativi Then Return True

                ' Under "ACBDFE", B comes after C and passes to D; otherwise it passes to C.
                If oApp.oGvar.strPriorSconti = "ACBDFE" Then
                    Return CercaCondCommerciali_CercaSconti_EseguiD(oCondCommerciali, dttSconti, bCumulativi)
                Else
                    Return CercaCondCommerciali_CercaSconti_EseguiC(oCondCommerciali, dttSconti, bCumulativi)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Level C matches rows whose so_codart is a single space, for this account, at this
    ''' destination or at 0, keyed on the class nClscar. It needs both lConto and nClscar non-zero.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_EseguiC(ByVal oCondCommerciali As NTSCondCommerciali, _
                                                                         ByVal dttSconti As DataTable, _
                                                                         ByVal bCumulativi As Boolean) As Boolean

        Try

            With oCondCommerciali

                If oApp.oGvar.strTrattaScC <> "N" AndAlso .Input.lConto <> 0 AndAlso .Input.nClscar <> 0 Then
                    ' As in level A, sorting on so_coddest DESC lets a destination-specific row
                    ' beat the destination-0 row for the same account.
                    Dim adrSconti() As DataRow = dttSconti.Select("so_codart = ' '  AND so_conto = " & .Input.lConto _
                        & " AND (so_coddest = 0 OR so_coddest = " & .Input.lDestdiv & ")" _
                        & " AND so_clscar = " & .Input.nClscar, "so_conto DESC, so_coddest DESC, so_clscar DESC, so_codtpro DESC, so_datagg DESC, so_daquant")
                    If adrSconti.Length > 0 Then
                        CercaCondCommerciali_CercaSconti_ImpostaSconti(oCondCommerciali, adrSconti(0), "C")
                    End If
                End If

                If .Input.strTipoval = "C" Then Return True

                If oCondCommerciali.OutputSconti.strTipoval <> " " AndAlso Not bCumulativi Then Return True

                ' Under "ACBDFE", C is the second level and passes to B; otherwise it is the third
                ' and passes to D.
                If oApp.oGvar.strPriorSconti = "ACBDFE" Then
                    Return CercaCondCommerciali_CercaSconti_EseguiB(oCondCommerciali, dttSconti, bCumulativi)
                Else
                    Return CercaCondCommerciali_CercaSconti_EseguiD(oCondCommerciali, dttSconti, bCumulativi)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Level D matches single-space-article rows with no account and no destination, keyed on both
    ''' nClscan and nClscar. It runs only when both classes are non-zero.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_EseguiD(ByVal oCondCommerciali As NTSCondCommerciali, _
                                                                         ByVal dttSconti As DataTable, _
                                                                         ByVal bCumulativi As Boolean) As Boolean

        Try

            With oCondCommerciali
                If oApp.oGvar.strTrattaScD <> "N" AndAlso .Input.nClscar <> 0 AndAlso .Input.nClscan <> 0 Then
                    ' Rows tied to an account or destination are excluded, so only class-based
                    ' rows that are not tied to an article qualify.
                    Dim adrSconti() As DataRow = dttSconti.Select("so_codart = ' ' " _
                            & " AND so_conto = 0 " _
                            & " AND so_coddest = 0 AND so_coddest = 0 " _
                            & " AND so_clscan = " & .Input.nClscan _
                            & " AND so_clscar = " & .Input.nClscar, "so_codart DESC, so_conto DESC, so_coddest DESC, so_clscan DESC, so_clscar DESC, so_codtpro DESC, so_datagg DESC, so_daquant")
                    If adrSconti.Length > 0 Then
                        CercaCondCommerciali_CercaSconti_ImpostaSconti(oCondCommerciali, adrSconti(0), "D")
                    End If
                End If

                If .Input.strTipoval = "D" Then Return True

                If oCondCommerciali.OutputSconti.strTipoval <> " " AndAlso Not bCumulativi Then Return True

                ' D leads to F under "ACBDFE" and to E otherwise.
                If oApp.oGvar.strPriorSconti = "ACBDFE" Then
                    Return CercaCondCommerciali_CercaSconti_EseguiF(oCondCommerciali, dttSconti, bCumulativi)
                Else
                    Return CercaCondCommerciali_CercaSconti_EseguiE(oCondCommerciali, dttSconti, bCumulativi)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Level E matches rows for this article with account, destination and both classes all 0.
    ''' Unlike the other levels, it has no input precondition; it needs only strTrattaScE not "N".
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_EseguiE(ByVal oCondCommerciali As NTSCondCommerciali, _
                                                                         ByVal dttSconti As DataTable, _
                                                                         ByVal bCumulativi As Boolean) As Boolean

        Dim strSQL As String = ""

        Try

            With oCondCommerciali

                If oApp.oGvar.strTrattaScE <> "N" Then
                    ' With so_codart fixed and every other key required to be 0, the sort in
                    ' effect orders by so_codtpro DESC, then so_datagg DESC, then so_daquant.
                    Dim adrSconti() As DataRow = dttSconti.Select( _
                        "so_codart = " & CStrSQL(.Input.strCodart) & " AND so_conto = 0 " _
                        & " AND so_coddest = 0 " _
                        & " AND so_clscan = 0 " _
                        & " AND so_clscar = 0 ", "so_codart DESC, so_conto DESC, so_coddest DESC, so_clscan DESC, so_clscar DESC, so_codtpro DESC, so_datagg DESC, so_daquant")
                    If adrSconti.Length > 0 Then
                        CercaCondCommerciali_CercaSconti_ImpostaSconti(oCondCommerciali, adrSconti(0), "E")
                    End If
                End If

                If .Input.strTipoval = "E" Then Return True

                If oCondCommerciali.OutputSconti.strTipoval <> " " AndAlso Not bCumulativi Then Return True

                ' E is the last level under "ACBDFE", so the chain ends with True.
                If oApp.oGvar.strPriorSconti = "ACBDFE" Then
                    Return True
                Else
                    Return CercaCondCommerciali_CercaSconti_EseguiF(oCondCommerciali, dttSconti, bCumulativi)
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Level F matches single-space-article rows for this account, at this destination or at 0,
    ''' with both classes 0. It needs lConto non-zero.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_EseguiF(ByVal oCondCommerciali As NTSCondCommerciali, _
                                                                         ByVal dttSconti As DataTable, _
                                                                         ByVal bCumulativi As Boolean) As Boolean

        Try

            With oCondCommerciali

                If oApp.oGvar.strTrattaScF <> "N" AndAlso .Input.lConto <> 0 Then
                    Dim adrSconti() As DataRow = dttSconti.Select("so_codart = ' '  AND so_conto = " & .Input.lConto _
                        & " AND (so_coddest = 0 OR so_coddest = " & .Input.lDestdiv & ")" _
                        & " AND so_clscan = 0 " _
                        & " AND so_clscar = 0", "so_codart DESC, so_conto DESC, so_coddest DESC, " _
                        & "so_clscan DESC, so_clscar DESC, so_codtpro DESC, so_datagg DESC, so_daquant")
                    If adrSconti.Length > 0 Then
                        CercaCondCommerciali_CercaSconti_ImpostaSconti(oCondCommerciali, adrSconti(0), "F")
                    End If
                End If

                If .Input.strTipoval = "F" Then Return True

                If oCondCommerciali.OutputSconti.strTipoval <> " " AndAlso Not bCumulativi Then Return True

                ' F ends the chain in the default order; under "ACBDFE" it still passes to E.
                If oApp.oGvar.strPriorSconti = "ACBDFE" Then
                    Return CercaCondCommerciali_CercaSconti_EseguiE(oCondCommerciali, dttSconti, bCumulativi)
                Else
                    Return True
                End If

            End With

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Writes one selected sconti row into OutputSconti. A level-A row, or any row applied while
    ''' strTipoval is still a single space, fills everything: the six discounts, the quantity range,
    ''' the unit, the dates, the promotion and strTipoval. A row applied later only adds the
    ''' discounts whose strTrattaScN is "C". The method returns True or throws.
    ''' </summary>
    Public Overridable Function CercaCondCommerciali_CercaSconti_ImpostaSconti(ByVal oCondCommerciali As NTSCondCommerciali, _
                                                                              ByVal dtrSconti As DataRow, _
                                                                              ByVal strTipo As String) As Boolean

        Dim strSQL As String = ""

        Try

            With oCondCommerciali

                ' Worked example with strTrattaSc1 "C": a first row with so_scont1 10 adds 10 to
                ' dSconto1, and a later C row with 5 adds 5 more. With "S", the first row sets
                ' dSconto1 to 10 and the later row leaves that discount alone.
                If .OutputSconti.strTipoval = " " OrElse strTipo = "A" Then
                    ' "S" replaces the current value; any other setting adds the row's value to
                    ' whatever dSconto1 already holds.
                    If oApp.oGvar.strTrattaSc1 = "S" Then
                        .OutputSconti.dSconto1 = NTSCDec(dtrSconti("so_scont1"))
                    Else
                        .OutputSconti.dSconto1 += NTSCDec(dtrSconti("so_scont1"))
                    End If
                    If oApp.oGvar.strTrattaSc2 = "S" Then
                        .OutputSconti.dSconto2 = NTSCDec(dtrSconti("so_scont2"))
                    Else
                        .OutputSconti.dSconto2 += NTSCDec(dtrSconti("so_scont2"))
                    End If
                    If oApp.oGvar.strTrattaSc3 = "S" Then
                        .OutputSconti.dSconto3 = NTSCDec(dtrSconti("so_scont3"))
                    Else
                        .OutputSconti.dSconto3 += NTSCDec(dtrSconti("so_scont3"))
                    End If
                    If oApp.oGvar.strTrattaSc4 = "S" Then
                        .OutputSconti.dSconto4 = NTSCDec(dtrSconti("so_scont4"))
                    Else
                        .OutputSconti.dSconto4 += NTSCDec(dtrSconti("so_scont4"))
                    End If
                    If oApp.oGvar.strTrattaSc5 = "S" Then
                        .OutputSconti.dSconto5 = NTSCDec(dtrSconti("so_scont5"))
                    Else
                        .OutputSconti.dSconto5 += NTSCDec(dtrSconti("so_scont5"))
                    End If
                    If oApp.oGvar.strTrattaSc6 = "S" Then
                        .OutputSconti.dSconto6 = NTSCDec(dtrSconti("so_scont6"))
                    Else
                        .OutputSconti.dSconto6 += NTSCDec(dtrSconti("so_scont6"))
                    End If

                    ' Each description is built by DescrCalcolo from the row, that discount's own
                    ' value and the level letter, whether the amount was replaced or added.
                    CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont1")), strTipo, .OutputSconti.strDescrCalcoloScont1)
                    CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont2")), strTipo, .OutputSconti.strDescrCalcoloScont2)
                    CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont3")), strTipo, .OutputSconti.strDescrCalcoloScont3)
                    CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont4")), strTipo, .OutputSconti.strDescrCalcoloScont4)
                    CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont5")), strTipo, .OutputSconti.strDescrCalcoloScont5)
                    CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont6")), strTipo, .OutputSconti.strDescrCalcoloScont6)

                    ' The promotion code of the applied row is kept; later cumulative rows do not
                    ' change it.
                    .OutputSconti.nPromo = NTSCInt(dtrSconti("so_codtpro"))

                    ' Solo se diverso da 0 ad aquant per qtà
                    If NTSCDec(dtrSconti("so_daquant")) = 0 And NTSCDec(dtrSconti("so_aquant")) = 9999999999D Then
                        ' IMPOSTO TIPO SCONTO QUANTITA'
                    Else
                        ' Only a row whose range is exactly 0 to 9999999999 leaves nPerqta
                        ' untouched; any other range, such as 10 to 50, sets it to 2. The value is
                        ' never cleared here, so a 2 set earlier remains.
                        .OutputSconti.nPerqta = 2
                    End If

                    .OutputSconti.dDaQuant = NTSCDec(dtrSconti("so_daquant"))
                    .OutputSconti.dAquant = NTSCDec(dtrSconti("so_aquant"))
                    .OutputSconti.strUnmis = dtrSconti("so_unmis").ToString
                    ' Setting strTipoval is what sends every later call into the cumulative branch
                    ' and lets the levels' non-cumulative checks stop the chain.
                    .OutputSconti.strTipoval = strTipo
                    .OutputSconti.dtDaData = NTSCDate(dtrSconti("so_datagg"))
                    .OutputSconti.dtAData = NTSCDate(dtrSconti("so_datscad"))

                Else
                    ' In the cumulative branch, only discounts configured as "C" change. A
                    ' discount set to "S" or to any other value keeps the first row's amount and
                    ' description.
                    If oApp.oGvar.strTrattaSc1 = "C" Then
                        .OutputSconti.dSconto1 += NTSCDec(dtrSconti("so_scont1"))
                        CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont1")), strTipo, .OutputSconti.strDescrCalcoloScont1)
                    End If
                    If oApp.oGvar.strTrattaSc2 = "C" Then
                        .OutputSconti.dSconto2 += NTSCDec(dtrSconti("so_scont2"))
                        CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont2")), strTipo, .OutputSconti.strDescrCalcoloScont2)
                    End If
                    If oApp.oGvar.strTrattaSc3 = "C" Then
                        .OutputSconti.dSconto3 += NTSCDec(dtrSconti("so_scont3"))
                        CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont3")), strTipo, .OutputSconti.strDescrCalcoloScont3)
                    End If
                    If oApp.oGvar.strTrattaSc4 = "C" Then
                        .OutputSconti.dSconto4 += NTSCDec(dtrSconti("so_scont4"))
                        CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont4")), strTipo, .OutputSconti.strDescrCalcoloScont4)
                    End If
                    If oApp.oGvar.strTrattaSc5 = "C" Then
                        .OutputSconti.dSconto5 += NTSCDec(dtrSconti("so_scont5"))
                        CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont5")), strTipo, .OutputSconti.strDescrCalcoloScont5)
                    End If
                    If oApp.oGvar.strTrattaSc6 = "C" Then
                        .OutputSconti.dSconto6 += NTSCDec(dtrSconti("so_scont6"))
                        CercaCondCommerciali_CercaSconti_DescrCalcolo(dtrSconti, NTSCDec(dtrSconti("so_scont6")), strTipo, .OutputSconti.strDescrCalcoloScont6)
                    End If
                End If

                ' The return value does not report whether anything was applied; callers of the
                ' levels ignore it.
                Return True

            End With

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError))
        End Try

    End Function

End Class
