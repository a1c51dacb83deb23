' Business logic for an email module, sitting between callers and the data-access object oCldWmai.
' It covers: checking and updating activities linked to an email; drawing a new number from
' counter "C7"; swapping the HTML signature between marker comments; suggesting autocompletions;
' cleaning recipient lists; dropping a recipient row; building address descriptions; searching
' recipients with obsolete rows colored; and forwarding zoom queries. Shared state lives in
' inherited fields such as dsShared (tables EMAILS and EMAILDES), dttDati, dttShared and
' strDittaCorrente. Every method catches errors the same way: it throws an NTSException when
' GestErrorCallThrow asks for it, and otherwise raises a remote event and returns False or
' Nothing.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports System
Imports System.Reflection
Imports System.Collections
Imports SytaVan.CLN__STD
Imports System.Data.SqlClient

Partial Public Class CLEXXWMAI
    Inherits CLE__BASN
    '--------------------------------------------------------------------------------
    '--
    'Dichiarazioll'oggetto
    '--
    '--
    '--
    '--------------------------------------------------------------------------------
    Public Overridable Function VerificaAttivit(ByVal dtrEmail As DataRow, ByVal lCod As Integer) As Boolean

        ' The result stays False unless the data layer answers and, when needed, the update
        ' succeeds.
        VerificaAttivit = False

        Dim dttAtt As New DataTable
        Try

            ' The data layer fills dttAtt with the activities for this email's company and code
            ' lCod; if the lookup itself fails the method returns False.
            If Not oCldWmai.VerificaAttivit(NTSCStr(dtrEmail("codditt")), lCod, dttAtt) Then
                Exit Function
            End If
            'caso di aggiornamento parziale
            If dttAtt.Rows.Count <> 0 Then
                If Not AggiornaAttivit(dtrEmail, lCod) Then
                    Exit Function
                End If
            End If

            VerificaAttivit = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function AggiornaAttivit(ByVal dtrEmail As DataRow, ByVal lCod As Integer) As Boolean

        AggiornaAttivit = False

        Try
            ' When activities are generated before sending and the first row of dttDati has
            ' em_useimap = "S", the code is only stored in lAttivitDaInviare and no update is
            ' written now. dttDati needs at least one row here, or the index error goes to the
            ' handler.
            If bGeneraAttivitPreInvioEmail AndAlso NTSCStr(dttDati.Rows(0)("em_useimap")) = "S" Then
                lAttivitDaInviare = lCod
                Return True
            End If
            ' In every other case the data layer updates the activity from the email row, and its
            ' result becomes this method's result.
            AggiornaAttivit = oCldWmai.AggiornaAttivit(dtrEmail, lCod)

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function CractNuma(ByRef lCod As Integer) As Boolean

        CractNuma = False

        Try

            ' Both calls use the company of the first EMAILS row, so that table must hold a row.
            ' LegNuma reads the current value of counter "C7", and AggNuma is then given that
            ' value; what AggNuma returns is what reaches the caller through lCod.
            lCod = oCldWmai.LegNuma(NTSCStr(dsShared.Tables("EMAILS").Rows.Item(0).Item("codditt")), "C7", " ", 0, True)
            lCod = oCldWmai.AggNuma(NTSCStr(dsShared.Tables("EMAILS").Rows.Item(0).Item("codditt")), "C7", " ", 0, lCod, True, False, "", Nothing)
            CractNuma = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try


    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function CambiaFirma(ByVal strCorpo As String, ByVal strFirma As String, ByRef strEmail As String) As Boolean

        CambiaFirma = False

        Dim k, i As Integer

        Try

            ' A Nothing body is replaced by an empty HTML skeleton so the IndexOf searches below
            ' have a string to work on.
            If strCorpo Is Nothing Then strCorpo = "<html><body></body></html>"
            k = strCorpo.IndexOf("<!-- IFIRM -->")
            i = strCorpo.IndexOf("<!-- FFIRM -->")

            ' With both markers present, the text before "<!-- IFIRM -->" is kept. A non-empty
            ' signature goes back between the markers, keeping everything from "<!-- FFIRM -->"
            ' on. An empty signature skips 14 characters, the length of "<!-- FFIRM -->", which
            ' drops both markers and the old signature. Example: "A<!-- IFIRM -->old<!-- FFIRM
            ' -->B" gives "AB" with no signature, or "A<!-- IFIRM -->new<!-- FFIRM -->B" with
            ' signature "new".
            If k <> -1 And i <> -1 Then
                strEmail = strCorpo.Substring(0, k)
                If strFirma <> "" Then
                    strEmail = strEmail & "<!-- IFIRM -->" & strFirma & strCorpo.Substring(i)
                Else
                    strEmail = strEmail & strCorpo.Substring(i + 14)
                End If
            Else
                ' This branch also runs when only one marker is found. The new signature, wrapped
                ' in both markers, goes on its own line before "<!-- FINEMESSAGGIO -->" if that
                ' marker exists, or at the end otherwise. An empty signature leaves the body as it
                ' is.
                If strFirma <> "" Then
                    k = strCorpo.IndexOf("<!-- FINEMESSAGGIO -->")
                    If k <> -1 Then
                        strEmail = strCorpo.Substring(0, k) & vbCrLf & "<!-- IFIRM -->" & strFirma & "<!-- FFIRM -->" & vbCrLf & strCorpo.Substring(k)
                    Else
                        strEmail = strCorpo & vbCrLf & "<!-- IFIRM -->" & strFirma & "<!-- FFIRM -->"
                    End If
                Else
                    strEmail = strCorpo
                End If
            End If

            CambiaFirma = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try

    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function AutoComposizione(ByVal strEmail As String, ByVal strTesto As String, ByVal lCursorPosition As Integer, ByRef lPos As Integer, ByRef strProposto As String, ByRef strDescr As String, ByRef strColore As String, ByRef dttProposto As DataTable) As Boolean

        AutoComposizione = False

        Try

            ' Empty typed text returns False at once, before any query.
            If strTesto = "" Then Return False
            If Not oCldWmai.RicercaAutoComposizione(strDittaCorrente, strEmail, strTesto, dttProposto) Then
                Return False
            End If
            ' Only the first row of dttProposto supplies the suggestion, color and description; no
            ' rows means False, with the ByRef outputs left untouched.
            If dttProposto.Rows.Count <> 0 Then
                strProposto = NTSCStr(dttProposto.Rows(0)("xx_proposto"))
                strColore = NTSCStr(dttProposto.Rows(0)("xx_colore"))
                strDescr = NTSCStr(dttProposto.Rows(0)("xx_descr"))
            Else
                Return False
            End If

            AutoComposizione = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try

    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function TogliDoppi(ByRef strA As String, ByVal strEscludi As String) As Boolean

        TogliDoppi = False

        Try

            ' The list is split on ";" only, so other separators stay part of an entry.
            Dim vetEmail As String() = strA.Split(";")
            Dim i, j As Integer
            Dim strTutti As String = ""
            Dim trovato As Boolean

            For i = 0 To vetEmail.Length - 1
                ' Entries are compared after trimming and case-sensitively. A blank entry, or one
                ' equal to strEscludi, is dropped.
                If vetEmail(i).Trim <> strEscludi.Trim And vetEmail(i).Trim <> "" Then
                    trovato = False
                    ' An entry is kept only if no later entry equals it, so the last occurrence of
                    ' a duplicate survives. Example: "a; b;a" with strEscludi "b" gives "a; ".
                    For j = i + 1 To vetEmail.Length - 1
                        If vetEmail(i).Trim = vetEmail(j).Trim Then
                            trovato = True
                        End If
                    Next
                    If Not trovato Then
                        ' Each kept address is followed by "; ", so a non-empty result always ends
                        ' with that separator.
                        strTutti = strTutti & vetEmail(i).Trim & "; "
                    End If
                End If
            Next

            strA = strTutti

            TogliDoppi = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function RimuoviRiferimento(ByVal lContatto As Integer) As Boolean

        RimuoviRiferimento = False

        Try

            ' The recipient row is found by its emd_riga number.
            Dim ro() As DataRow = dsShared.Tables("EMAILDES").Select("emd_riga = " & lContatto)

            ' Only the first match is deleted, and a missing row is not an error. AcceptChanges on
            ' the whole DataSet removes the row for good instead of leaving it marked Deleted, and
            ' it also commits any other pending changes in dsShared.
            If ro.Length <> 0 Then
                ro(0).Delete()
                dsShared.AcceptChanges()
            End If

            RimuoviRiferimento = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try

    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function DescrizioneIndEmail(ByVal lConto As Integer, ByVal lLead As Integer, ByVal lProg As Integer, ByVal strOperat As String, ByRef strDescr As String) As Boolean

        DescrizioneIndEmail = False

        Dim strDescrRif As String = ""
        Dim dttTemp As New DataTable

        Try

            ' An empty current company is replaced by the application's company, and this change
            ' stays in the field after the method returns.
            If strDittaCorrente.Trim = "" Then strDittaCorrente = oApp.Ditta

            ' The organisation-chart lookup runs only for a non-zero lProg; otherwise dttTemp
            ' stays empty and this part is skipped.
            If lProg <> 0 Then
                oCldWmai.NomeOrganig(strDittaCorrente, lProg, dttTemp)
            End If

            ' strDescr is never cleared first: an empty og_descont keeps whatever the caller
            ' passed in, and og_descont2 is appended after a space.
            If dttTemp.Rows.Count <> 0 Then
                If NTSCStr(dttTemp.Rows(0)("og_descont")) <> "" Then
                    strDescr = NTSCStr(dttTemp.Rows(0)("og_descont"))
                End If
                If NTSCStr(dttTemp.Rows(0)("og_descont2")) <> "" Then
                    If strDescr <> "" Then
                        strDescr = strDescr & " " & NTSCStr(dttTemp.Rows(0)("og_descont2"))
                    Else
                        strDescr = NTSCStr(dttTemp.Rows(0)("og_descont2"))
                    End If
                End If
            End If

            ' The lead wins over the account, and the account wins over the operator; only the
            ' first non-zero or non-empty one is looked up.
            If lLead <> 0 Then
                oCldWmai.ValCodiceDb(NTSCStr(lLead), strDittaCorrente, "LEADS", "N", strDescrRif, Nothing, "", "", "")
            Else
                If lConto <> 0 Then
                    oCldWmai.ValCodiceDb(NTSCStr(lConto), strDittaCorrente, "ANAGRA", "N", strDescrRif, Nothing, "", "", "")
                Else
                    If strOperat <> "" Then
                        ' dttTemp is reused here, so it may still hold the organisation-chart row
                        ' when the operator lookup runs.
                        oCldWmai.ValCodiceDb(strOperat, strDittaCorrente, "OPERAT", "S", "", dttTemp, "", "", "")
                        If dttTemp.Rows.Count <> 0 Then
                            ' The two name parts are joined with a space. If both are blank, the
                            ' result is just " ", which trims to empty, so the operator code
                            ' itself is used.
                            strDescrRif = NTSCStr(dttTemp.Rows(0)("opdescont")) & " " & NTSCStr(dttTemp.Rows(0)("opdescont2"))
                            If strDescrRif.Trim = "" Then strDescrRif = strOperat
                        End If
                    End If
                End If
            End If

            ' The result is the organisation name and strDescrRif joined by " - ", or whichever one is
            ' non-empty.
            If strDescrRif <> "" Then
                If strDescr <> "" Then
                    strDescr = strDescr & " - " & strDescrRif
                Else
                    strDescr = strDescrRif
                End If
            End If

            DescrizioneIndEmail = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '---------------------------------------------------------------------------------------------
    Public Overridable Function CercaEmailAllegata(ByVal strDitta As String, ByVal strId As String, ByRef dttOut As DataTable) As Boolean

        Try

            ' This is a thin delegate; after a handled error it returns the Boolean default False.
            Return oCldWmai.CreaEmailAllegata(strDitta, strId, dttOut)

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '---------------------------------------------------------------------------------------------
    Public Overridable Function DittePossibili(ByRef dttOut As DataTable) As Boolean
        Try
            ' This is a thin delegate to the data layer that fills dttOut with the selectable
            ' companies.
            Return oCldWmai.DittePossibili(dttOut)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '---------------------------------------------------------------------------------------------
    Public Overridable Function ZoomSeor(ByVal nAnno As Integer, ByVal strSerie As String, ByVal lContoDa As Integer,
                             ByVal lContoA As Integer, ByVal strDataDa As String, ByVal strDataA As String,
                             ByVal strDatConsDa As String, ByVal strDatConsA As String, ByVal strOggetto As String,
                             ByVal strDitta As String) As DataSet
        Try
            ' The filters go to the data layer unchanged; a handled error returns Nothing, so
            ' callers must check for it.
            Return oCldWmai.ZoomSeor(nAnno, strSerie, lContoDa, lContoA, strDataDa, strDataA, strDatConsDa, strDatConsA, strOggetto, strDitta)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
            Return Nothing
        End Try
    End Function
    '---------------------------------------------------------------------------------------------
    Public Overridable Function CercaDest(ByVal strDitta As String, ByVal strNome As String, ByVal strCognome As String,
                             ByVal strCod As String, ByVal strRuolo As String, ByVal strTipo As String, ByVal bOttimistico As Boolean, ByRef dttOut As DataTable) As Boolean
        Try
            ' This overload forwards with bVisObsoleti = True, so obsolete recipients are included
            ' by default.
            Return CercaDest(strDitta, strNome, strCognome, strCod, strRuolo, strTipo, bOttimistico, dttOut, True)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function CercaDest(ByVal strDitta As String, ByVal strNome As String, ByVal strCognome As String, _
                                          ByVal strCod As String, ByVal strRuolo As String, ByVal strTipo As String, ByVal bOttimistico As Boolean, ByRef dttOut As DataTable, ByVal bVisObsoleti As Boolean) As Boolean

        CercaDest = False
        Dim objResult As Object
        Dim args As ArrayList

        Dim lRig As Integer
        Dim dtrTemp As DataRow

        Try

            objResult = Nothing
            ' The arguments are packed so a custom class can take over the search. Index 7 is
            ' dttOut, which is copied back because the custom code may replace the table.
            args = New ArrayList(New Object() {strDitta, strNome, strCognome, strCod, strRuolo, strTipo, bOttimistico, dttOut, bVisObsoleti})

            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod(), args, objResult) Then
                dttOut = args(7)
                Return CBool(objResult)
            End If

            ' strTipo chooses among lead, account and operator searches, and the code is converted
            ' to Integer for leads and accounts. Any other value skips the search and goes on with
            ' dttOut as passed.
            Select Case strTipo
                Case "L" 'lead
                    If Not oCldWmai.CercaDestLead(strDitta, strNome, strCognome, NTSCInt(strCod), strRuolo, bOttimistico, dttOut, bVisObsoleti) Then Exit Function
                Case "C" 'conto
                    If Not oCldWmai.CercaDestConto(strDitta, strNome, strCognome, NTSCInt(strCod), strRuolo, bOttimistico, dttOut, bVisObsoleti) Then Exit Function
                Case "O" 'operatori
                    If Not oCldWmai.CercaDestOperat(strDitta, strNome, strCognome, strCod, strRuolo, bOttimistico, dttOut, bVisObsoleti) Then Exit Function
            End Select

            ' Rows flagged obsolete are colored MistyRose through backcolor_row. The flag column
            ' is og_old for operators, xx_old for accounts, and xx_old1 for every other type,
            ' including leads.
            If dttOut.Rows.Count > 0 Then
                For lRig = 0 To dttOut.Rows.Count - 1
                    dtrTemp = dttOut.Rows(lRig)
                    If strTipo = "O" Then
                        If NTSCStr(dtrTemp("og_old")) = "S" Then dtrTemp("backcolor_row") = System.Drawing.Color.MistyRose.ToArgb
                    ElseIf strTipo = "C" Then
                        If NTSCStr(dtrTemp("xx_old")) = "S" Then dtrTemp("backcolor_row") = System.Drawing.Color.MistyRose.ToArgb
                    ElseIf NTSCStr(dtrTemp("xx_old1")) = "S" Then
                        dtrTemp("backcolor_row") = System.Drawing.Color.MistyRose.ToArgb
                    End If
                    dtrTemp = Nothing
                Next

                ' Accepting the changes keeps the coloring from showing up as pending edits to the
                ' table.
                dttOut.AcceptChanges()
            End If

            ' dttShared now points to the same table the caller received, not to a copy.
            dttShared = dttOut

            CercaDest = True

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))

            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try

    End Function
    '--------------------------------------------------------------------------------
    Public Overridable Function IndirizzoPresente(ByVal strIndirizzo As String, ByVal strTutti As String()) As Boolean

        ' The comparison is exact and case-sensitive after trimming each list entry.
        Dim lRig As Integer = 0

        Try

            ' Returns True as soon as the address matches an entry and False when none does;
            ' entries are trimmed but strIndirizzo is not.
            For lRig = 0 To strTutti.Length - 1
                If strIndirizzo = strTutti(lRig).Trim Then
                    Return True
                End If
            Next

            Return False

        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
        End Try
    End Function
    '---------------------------------------------------------------------------------------------
    Public Overridable Function ZoomSedo(ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lContoDa As Integer,
                             ByVal lContoA As Integer, ByVal strDataDa As String, ByVal strDataA As String,
                             ByVal strDatConsDa As String, ByVal strDatConsA As String, ByVal strEvaso As String, ByVal strRiferim As String, ByVal strDitta As String) As DataSet
        Try
            ' This forwards the filters unchanged; a handled error returns Nothing instead of a
            ' DataSet.
            Return oCldWmai.ZoomSedo(strTipork, nAnno, strSerie, lContoDa, lContoA, strDataDa, strDataA, strDatConsDa, strDatConsA, strEvaso, strRiferim, strDitta)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
            Return Nothing
        End Try
    End Function
    '---------------------------------------------------------------------------------------------
    Public Overridable Function ZoomSesc(ByVal lContoDa As Integer,
                             ByVal lContoA As Integer, ByVal strDataDa As String, ByVal strDataA As String,
                             ByVal lPagDa As Integer, ByVal lPagA As Integer, ByVal lCodbanca As Integer, ByVal strDitta As String) As DataSet
        Try
            ' This forwards the account, date, payment and bank ranges unchanged; a handled error
            ' returns Nothing.
            Return oCldWmai.ZoomSesc(lContoDa, lContoA, strDataDa, strDataA, lPagDa, lPagA, lCodbanca, strDitta)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me)))
            Return Nothing
        End Try
    End Function

End Class
