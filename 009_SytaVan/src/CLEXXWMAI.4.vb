' Builds an outgoing e-mail as one raw MIME text in which the sender names, subject, bodies and
' attachment names are left as {{*...*}} placeholders, with their values collected in the shared
' dicInvioSMTP dictionary for a later substitution step. CreaEmail reads the message from the
' first row of dsShared's EMAILS table and its references from EMAILDES, and loads file
' attachments through GeneraAllegati and inline images through VerificaCid. It then writes the
' headers, the multipart tree and the encoded parts, in that order. An attached e-mail is rebuilt
' by calling CreaEmail again on the stored original. The result returns through the ByRef strEmail
' after PreparaDatiDb receives the generated identifiers.
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Win32

Imports SytaVan.CLN__STD
Imports SytaVan.CLE__CLN__SQL
Imports SytaVan.CLN__STR
Imports System.Text

Partial Public Class CLEXXWMAI
    Inherits CLE__BASN

    ''' <summary>
    ''' Returns True with the finished text in strEmail. On a checked failure it returns False,
    ''' raising a remote event for the attachment and organisation errors; on an exception it either
    ''' throws NTSException or raises an event and returns False, as GestErrorCallThrow decides.
    ''' </summary>
    Public Overridable Function CreaEmail(ByVal strDestA() As String, ByVal strDestCc() As String, ByVal strDestCcn() As String, _
                                 ByVal strHtml As String, ByVal strTesto As String, _
                                 ByVal arAllegati As ArrayList, ByVal strMeeting As String, ByRef strEmail As String) As Boolean

        Dim i As Integer
        ' Attachment rows from GeneraAllegati; their columns nome, ctype and file are read below,
        ' and a ctype of "EMAIL" marks an attached e-mail.
        Dim dt As New DataTable
        ' Inline image rows from VerificaCid, read below through the columns nome, ctype, cid and
        ' file.
        Dim dtCid As New DataTable
        Dim dtAllegatiMulti As New DataTable
        Dim dtOrganizzazione As New DataTable
        ' Boundary of the text/HTML alternative; it stays empty when there is no HTML body, and
        ' later branches test for that.
        Dim strMultipartAlternative As String = ""
        ' One boundary serves both multipart/mixed (file attachments) and multipart/related
        ' (inline images only); it stays empty when neither kind is present.
        Dim strMultipartMixed As String = ""

        Dim strIdMsgServer As String
        Dim strNomeFrom As String = ""
        'Stringa da inserire dopo l'Header per gestire mail con allegati, html e testo.
        Dim sbMessaggio As New StringBuilder

        Try
            ' Each placeholder key is added once per call, so the dictionary starts empty here;
            ' the nested call for a forwarded e-mail clears it too, and the caller puts its own back.
            dicInvioSMTP.Clear()

            'Carico gli allegati su un datatable
            If Not GeneraAllegati(arAllegati, dt) Then
                ' This path raises its own event. A False from VerificaCid below returns without
                ' one here.
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129018905136271861, _
                         "Errore durante l'aggiunta degli allegati. Impossibile continuare")))
                Return False
            End If

            'Controllo la coerenza dell'HTML
            If strHtml.Trim <> "" Then
                If Not VerificaCid(strHtml, dtCid) Then Return False
            End If


            Dim drMsg As DataRow

            ' Precondition: EMAILS holds at least one row, the message being sent; the nested call
            ' for a forwarded e-mail reads and writes this same row.
            drMsg = dsShared.Tables("EMAILS").Rows(0)
            drMsg("em_meeting") = strMeeting

            sbMessaggio.Append("Content-class: urn:content-classes:message" & vbCrLf)
            sbMessaggio.Append("MIME-Version: 1.0" & vbCrLf)

            Dim strMsgId As String = "<" & Now.Minute & strAllegatiDir.Length & Now.DayOfYear & strTesto.Length _
                                     & Now.Hour & sbMessaggio.Length & Now.Millisecond & oApp.User.Nome.Length _
                                     & Now.Second & strTesto.Length & "@mailhost.example>"

            ' Server-side id handed to PreparaDatiDb; it is built from the same counters and the
            ' same 63 and is never written into the headers.
            strIdMsgServer = "BNET" & strTesto.Length & strAllegatiDir.Length & Now.DayOfYear _
                       & strTesto.Length & strAllegatiDir.Length & sbMessaggio.Length & Now.Minute & Now.Millisecond & oApp.User.Nome.Length _
                       & Now.Hour & Now.Second

            'Mittente
            oCldWmai.CaricaOrganizzazioneUtenteCorrente(strDittaCorrente, oApp.User.Nome, dtOrganizzazione)
            ' The current user must have an organisation row; its og_descont and og_descont2,
            ' joined by a space, become the display name of the sending account.
            If dtOrganizzazione.Rows.Count = 0 Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130828227318276365, _
                         "L'utente corrente non è codificato nell'organizzazione aziendale. Invio e-mail non possibile.")))
                Return False
            End If

            'Recupero il nome da associare all'indirizzo email del mittente
            If NTSCStr(drMsg("em_indrisp")).Trim = "" Then
                sbMessaggio.Append("From: ""{{*FROM*}}"" <" & NTSCStr(drMsg("em_mitt")) & ">" & vbCrLf)
                dicInvioSMTP.Add("{{*FROM*}}", NTSCStr(dtOrganizzazione.Rows(0)("og_descont")) & " " & NTSCStr(dtOrganizzazione.Rows(0)("og_descont2")))
            Else
                If Not CercaNomeDaIndirizzo(NTSCStr(drMsg("em_indrisp")), strNomeFrom) Then
                    Return False
                End If
                sbMessaggio.Append("From: ""{{*FROM*}}"" <" & NTSCStr(drMsg("em_indrisp")) & ">" & vbCrLf)
                sbMessaggio.Append("Sender: ""{{*SENDER*}}"" <" & NTSCStr(drMsg("em_mitt")) & ">" & vbCrLf)
                dicInvioSMTP.Add("{{*FROM*}}", strNomeFrom)
                dicInvioSMTP.Add("{{*SENDER*}}", NTSCStr(dtOrganizzazione.Rows(0)("og_descont")) & " " & NTSCStr(dtOrganizzazione.Rows(0)("og_descont2")))
            End If

            ' The date comes from one minute ahead and the time from the current clock. The dots
            ' of HH.mm.ss become colons. The zone keeps only its hour part, padded with zeros, so
            ' +01:00 gives +0100 and +05:30 gives +0500.
            sbMessaggio.Append("Date: " & (Now.AddMinutes(1)).ToString("ddd, dd MMM yyyy", New System.Globalization.CultureInfo("en-GB")) & " " & Now.ToString("HH.mm.ss").Replace("."c, ":"c) & " " & Now.ToString("zzz").Split(":"c)(0).PadRight(5, "0"c) & vbCrLf)
            sbMessaggio.Append("Message-ID: " + strMsgId + vbCrLf)

            ' A non-blank external message id marks this message as a reply to it.
            If strIDMsgEst.Trim <> "" Then
                sbMessaggio.Append("In-Reply-To: " + strIDMsgEst + vbCrLf)
            End If

            If Not (strDestA Is Nothing) Then
                sbMessaggio.Append("To: ")
                ' Blank entries are skipped. After the loop the comma of the last ", " is removed,
                ' so {"a@x","b@y"} gives "To: a@x, b@y " followed by CRLF.
                For i = 0 To strDestA.Length - 1
                    If strDestA(i).Trim <> "" Then
                        sbMessaggio.Append(strDestA(i) & ", ")
                    End If
                Next
                sbMessaggio.Remove(sbMessaggio.Length - 2, 1)
                sbMessaggio.Append(vbCrLf)
            End If

            If Not (strDestCc Is Nothing) Then
                sbMessaggio.Append("Cc: ")
                For i = 0 To strDestCc.Length - 1
                    If strDestCc(i).Trim <> "" Then
                        sbMessaggio.Append(strDestCc(i) & ", ")
                    End If
                Next
                sbMessaggio.Remove(sbMessaggio.Length - 2, 1)
                sbMessaggio.Append(vbCrLf)
            End If
            ' strOtherTitle is set only around the nested call below, so a forwarded e-mail keeps
            ' its own subject instead of this row's em_oggetto.
            If strOtherTitle = "" Then
                dicInvioSMTP.Add("{{*SUBJECT*}}", NTSCStr(drMsg("em_oggetto")))
            Else
                dicInvioSMTP.Add("{{*SUBJECT*}}", strOtherTitle)
            End If
            sbMessaggio.Append("Subject: {{*SUBJECT*}}" & vbCrLf)

            ' The X-BNET headers carry the company and each non-zero or non-blank link of the row;
            ' "-" in em_tipork means no document type.
            sbMessaggio.Append("X-BNETCodditt: " & strDittaCorrente & vbCrLf)

            ' When both lAttivitDaInviare and em_codcrac are non-zero, two X-BNETCrac lines are
            ' written.
            If Not (lAttivitDaInviare = 0) Then
                sbMessaggio.Append("X-BNETCrac: " & lAttivitDaInviare & vbCrLf)
            End If

            If Not (NTSCInt(drMsg("em_codcrac")) = 0) Then
                sbMessaggio.Append("X-BNETCrac: " & NTSCInt(drMsg("em_codcrac")) & vbCrLf)
            End If

            If Not (NTSCInt(drMsg("em_codoppo")) = 0) Then
                sbMessaggio.Append("X-BNETOppo: " & NTSCInt(drMsg("em_codoppo")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_codcamp")) = 0) Then
                sbMessaggio.Append("X-BNETCamp: " & NTSCInt(drMsg("em_codcamp")) & vbCrLf)
            End If
            If Not (NTSCStr(drMsg("em_tipork")) = "-") Then
                sbMessaggio.Append("X-BNETTipork: " & NTSCStr(drMsg("em_tipork")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_anno")) = 0) Then
                sbMessaggio.Append("X-BNETAnno: " & NTSCInt(drMsg("em_anno")) & vbCrLf)
            End If
            If Not (NTSCStr(drMsg("em_serie")).Trim = "") Then
                sbMessaggio.Append("X-BNETSerie: " & NTSCStr(drMsg("em_serie")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_numord")) = 0) Then
                sbMessaggio.Append("X-BNETNum: " & NTSCInt(drMsg("em_numord")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_vers")) = 0) Then
                sbMessaggio.Append("X-BNETVers: " & NTSCInt(drMsg("em_vers")) & vbCrLf)
            End If

            If Not (NTSCInt(drMsg("em_numrata")) = 0) Then
                sbMessaggio.Append("X-BNETRata: " & NTSCInt(drMsg("em_numrata")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_numcontr")) = 0) Then
                sbMessaggio.Append("X-BNETContr: " & NTSCInt(drMsg("em_numcontr")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_qsprogr")) = 0) Then
                sbMessaggio.Append("X-BNETQuesito: " & NTSCInt(drMsg("em_qsprogr")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_socodsolu")) = 0) Then
                sbMessaggio.Append("X-BNETSoluzione: " & NTSCInt(drMsg("em_socodsolu")) & vbCrLf)
            End If
            If Not (NTSCInt(drMsg("em_codchia")) = 0) Then
                sbMessaggio.Append("X-BNETChia: " & NTSCInt(drMsg("em_codchia")) & vbCrLf)
            End If

            If NTSCStr(drMsg("em_meeting")) = "I" Then
                sbMessaggio.Append("X-BNETMeeting: " & NTSCStr(drMsg("em_meeting")) & vbCrLf)
            End If

            ' Only destination rows of type "B" become references, each as
            ' tipodest~contodest~leaddest~opdest~ogprogr, for example "C~120~0~ab~5".
            For i = 0 To dsShared.Tables("EMAILDES").Rows.Count - 1
                Dim drDes As DataRow

                drDes = dsShared.Tables("EMAILDES").Rows(i)

                If NTSCStr(drDes("emd_tipodes")) = "B" Then
                    sbMessaggio.Append("X-BNETRiferim: " & NTSCStr(drDes("emd_tipodest")) & "~" & NTSCInt(drDes("emd_contodest")) _
                    & "~" & NTSCInt(drDes("emd_leaddest")) & "~" & NTSCStr(drDes("emd_opdest")) _
                    & "~" & NTSCInt(drDes("emd_ogprogr")) & vbCrLf)
                End If

                drDes = Nothing
            Next

            sbMessaggio.Append("X-BNET: Si" & vbCrLf)

            ' Priorities 0 to 2 are sent as high; 3 and above add no priority header.
            If NTSCInt(drMsg("em_prior")) < 3 Then
                sbMessaggio.Append("X-Priority: 1" & vbCrLf & "Importance: High" & vbCrLf)
            End If

            ' A read receipt is requested at em_mitt, not at the reply address.
            If NTSCStr(drMsg("em_richric")) = "S" Then
                sbMessaggio.Append("Disposition-Notification-To: " & NTSCStr(drMsg("em_mitt")) & vbCrLf)
            End If

            'Sezione header posta

            If dt.Rows.Count <> 0 Then
                strMultipartMixed = "SOLNONEX_BNET_" & Now.Minute & Now.Millisecond & "R"
                sbMessaggio.Append("Content-Type: multipart/mixed; boundary=""" & strMultipartMixed & """" & vbCrLf)
            ElseIf dtCid.Rows.Count <> 0 Then
                strMultipartMixed = "SOLNONEX_BNET_" & Now.Minute & Now.Millisecond & "R"
                sbMessaggio.Append("Content-Type: multipart/related; boundary=""" & strMultipartMixed & """" & vbCrLf)
            End If

            If strHtml <> "" Then
                ' Removes the editor's editable-body attribute before the HTML is sent.
                strHtml = strHtml.Replace("<BODY contentEditable=true>", "<BODY>")

                ' The trailing A keeps this boundary distinct from the R one even when both are
                ' built in the same millisecond.
                strMultipartAlternative = "SOLNONEX_BNET_" & Now.Minute & Now.Millisecond & "A"
                If strMultipartMixed <> "" Then
                    sbMessaggio.Append(vbCrLf & "--" & strMultipartMixed & vbCrLf)
                End If
                sbMessaggio.Append("Content-Type: multipart/alternative; boundary=""" & strMultipartAlternative & """" & vbCrLf & vbCrLf)
            End If

            If strMultipartAlternative <> "" Then
                ' The plain-text placeholder comes before the HTML one, and the alternative is
                ' closed with its final boundary before any attachment part.
                sbMessaggio.Append("--" & strMultipartAlternative & vbCrLf & "{{*TESTO*}}" & vbCrLf & vbCrLf & "--" & strMultipartAlternative & vbCrLf & "{{*HTML*}}" & vbCrLf & vbCrLf & "--" & strMultipartAlternative & "--" & vbCrLf & vbCrLf)
                dicInvioSMTP.Add("{{*HTML*}}", strHtml)
            Else
                If strMultipartMixed <> "" Then
                    sbMessaggio.Append(vbCrLf & "--" & strMultipartMixed & vbCrLf & "{{*TESTO*}}" & vbCrLf & vbCrLf)
                Else
                    sbMessaggio.Append("{{*TESTO*}}" & vbCrLf & vbCrLf)
                End If
            End If

            ' The text placeholder is always registered, even when only an HTML body exists; for a
            ' forwarded e-mail it is the empty string.
            dicInvioSMTP.Add("{{*TESTO*}}", strTesto)


            ' Attachment and image parts are written only under a mixed or related boundary, which
            ' exists only when dt or dtCid has rows.
            If strMultipartMixed <> "" Then
                For i = 0 To dt.Rows.Count - 1

                    If Not (NTSCStr(dt.Rows(i)("ctype")) = "EMAIL") Then
                        ' The key carries the row index, so row 2 uses {{*ALLEGATO2*}} both in
                        ' name= and filename=.
                        dicInvioSMTP.Add("{{*ALLEGATO" & i & "*}}", NTSCStr(dt.Rows(i)("nome")))

                        sbMessaggio.Append("--" & strMultipartMixed & vbCrLf & "Content-Type: " & NTSCStr(dt.Rows(i)("ctype")) & "; name=""{{*ALLEGATO" & i & "*}}""" _
                                    & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & _
                                    "Content-Disposition: attachment; filename = ""{{*ALLEGATO" & i & "*}}""" & vbCrLf & vbCrLf)
                        ' The header declares base64, so the file column is appended as already
                        ' encoded text.
                        sbMessaggio.Append(dt.Rows(i)("file").ToString)
                        sbMessaggio.Append(vbCrLf & vbCrLf)

                    Else
                        sbMessaggio.Append("--" & strMultipartMixed & vbCrLf & "Content-Type: message/rfc822" & vbCrLf & vbCrLf)

                        Dim dr As DataRow = dsShared.Tables("EMAILS").Rows(0)

                        ' The stored copy is found by origin server id, origin mail id and row
                        ' index; for example "abc", 12 and row 3 give abc_rfc822_12_3.
                        CercaEmailAllegata(NTSCStr(dr("codditt")), strIdMsgSrvOrigine & "_rfc822_" & lIdMailOrigine & "_" & i, dtAllegatiMulti)

                        ' With no stored copy, only the message/rfc822 part header is written,
                        ' with an empty body.
                        If dtAllegatiMulti.Rows.Count > 0 Then
                            Dim strHtmlOrig As String
                            Dim dsOriginale As New DataSet
                            Dim destAOrig, destCcOrig, destCcnOrig As String
                            Dim strDestAOrig() As String
                            Dim strDestCcOrig() As String
                            Dim strDestCcnOrig() As String
                            Dim arAllegatiOrig As New ArrayList
                            Dim strEmailInoltrata As String = ""

                            destAOrig = ""
                            destCcOrig = ""
                            destCcnOrig = ""

                            oCldWmai.LeggiDatiEmail(NTSCInt(dtAllegatiMulti.Rows(0)("em_id")), dsOriginale)

                            ' T, C and D recipients rebuild To, Cc and Bcc. A list with no entries
                            ' stays Nothing, so the nested call writes no header for it.
                            For j As Integer = 0 To dsOriginale.Tables("EMAILDES").Rows.Count - 1
                                Select Case NTSCStr(dsOriginale.Tables("EMAILDES").Rows(j)("emd_tipodes"))
                                    Case "T"
                                        destAOrig = destAOrig & NTSCStr(dsOriginale.Tables("EMAILDES").Rows(j)("emd_dest")) & ";"
                                    Case "C"
                                        destCcOrig = destCcOrig & NTSCStr(dsOriginale.Tables("EMAILDES").Rows(j)("emd_dest")) & ";"
                                    Case "D"
                                        destCcnOrig = destCcnOrig & NTSCStr(dsOriginale.Tables("EMAILDES").Rows(j)("emd_dest")) & ";"
                                End Select
                            Next j
                            If destAOrig.Length > 0 Then
                                ' The trailing separator is trimmed before splitting, so
                                ' "a@x;b@y;" gives {"a@x","b@y"}.
                                strDestAOrig = destAOrig.Trim(";"c).Split(";"c)
                            End If
                            If destCcOrig.Length > 0 Then
                                strDestCcOrig = destCcOrig.Trim(";"c).Split(";"c)
                            End If
                            If destCcnOrig.Length > 0 Then
                                strDestCcnOrig = destCcnOrig.Trim(";"c).Split(";"c)
                            End If

                            ' The original's stored body is passed on as the HTML body; the plain
                            ' text of the nested message is empty.
                            strHtmlOrig = NTSCStr(dsOriginale.Tables("EMAILS").Rows(0)("em_testomsg"))
                            For k As Integer = 0 To dsOriginale.Tables("EMAILALL").Rows.Count - 1
                                dsOriginale.Tables("EMAILALL").Rows(k)("ema_nomf") = NTSCStr(dsOriginale.Tables("EMAILALL").Rows(k)("ema_nomf")).Replace("?", " ") 'cancella "?" dal nome dell'allegato.
                                ' A decoding failure aborts the whole outer message.
                                If Not DecodificaAllegato(NTSCStr(dsOriginale.Tables("EMAILALL").Rows(k)("ema_folder")), _
                                                                                                            NTSCInt(dsOriginale.Tables("EMAILALL").Rows(k)("ema_riga")), _
                                                                                                            NTSCStr(dsOriginale.Tables("EMAILALL").Rows(k)("ema_nomf"))) Then
                                    Return False
                                End If

                                Dim strPathAllegato As String
                                ' Path of the decoded attachment; it is added to the nested
                                ' attachment list, and inline references are pointed at it.
                                strPathAllegato = oApp.Dir & "\allegati\" & strCartellaId & "\" & NTSCStr(dsOriginale.Tables("EMAILALL").Rows(k)("ema_nomf"))
                                arAllegatiOrig.Add(strPathAllegato)
                                Dim posInizio As Integer
                                Dim posFine As Integer
                                Dim posArr As Integer
                                ' Trims any @domain from cid references whose value closes with a
                                ' quote directly before >. For example "cid:img1@abc"> becomes
                                ' "cid:img1">, so the plain name can be matched below.
                                posInizio = strHtmlOrig.IndexOf("""cid:")
                                Do While posInizio <> -1
                                    posFine = strHtmlOrig.IndexOf("""" & ">", posInizio)
                                    If posFine <> -1 Then
                                        posArr = strHtmlOrig.IndexOf("@", posInizio, posFine - posInizio)
                                        If posArr <> -1 And posArr < posFine Then   'toglie eventuale @aaa nel Cid. Es cid:file@aaa -> cid:file
                                            strHtmlOrig = strHtmlOrig.Remove(posArr, posFine - posArr)
                                        End If
                                    End If
                                    posInizio = strHtmlOrig.IndexOf("""cid:", posInizio + 5)
                                Loop

                                strHtmlOrig = strHtmlOrig.Replace("cid:" & NTSCStr(dsOriginale.Tables("EMAILALL").Rows(k)("ema_nomf")), "file://" & strPathAllegato)

                            Next k

                            ' Snapshot of this message's placeholders, taken before the nested
                            ' call clears the shared dictionary.
                            Dim dicMessaggio As New Dictionary(Of String, String)(dicInvioSMTP)
                            ' Read by the Subject step of the nested call, then reset so later
                            ' messages use em_oggetto again.
                            strOtherTitle = NTSCStr(dsOriginale.Tables("EMAILS").Rows(0)("em_oggetto"))
                            CreaEmail(strDestAOrig, strDestCcOrig, strDestCcnOrig, strHtmlOrig, _
                                                        "", arAllegatiOrig, NTSCStr(dsOriginale.Tables("EMAILS").Rows(0)("em_meeting")), strEmailInoltrata)

                            strOtherTitle = ""
                            ' This message's placeholders come back; the forwarded e-mail's take the
                            ' row index ({{*SUBJECT*}} becomes {{*SUBJECT*i*}}), so neither replaces the other.
                            For Each strKey As String In dicInvioSMTP.Keys
                                ' A key that already carries an index gains another, so
                                ' {{*SUBJECT*1*}} with row 2 becomes {{*SUBJECT*1*2*}}.
                                Dim strKeyInoltrata As String = strKey.Replace("*}}", "*" & i & "*}}")
                                strEmailInoltrata = strEmailInoltrata.Replace(strKey, strKeyInoltrata)
                                dicMessaggio.Add(strKeyInoltrata, dicInvioSMTP(strKey))
                            Next
                            ' The merged dictionary replaces the shared one, so later Add calls
                            ' and the caller see both sets of keys.
                            dicInvioSMTP = dicMessaggio
                            sbMessaggio.Append(strEmailInoltrata)
                        End If

                        dr = Nothing
                    End If
                Next

                ' Inline images share the mixed or related boundary. Their names are
                ' base64-encoded directly instead of going through placeholders, and the
                ' Content-ID carries the cid that the HTML refers to.
                For i = 0 To dtCid.Rows.Count - 1
                    sbMessaggio.Append("--" & strMultipartMixed & vbCrLf & "Content-Type: " & NTSCStr(dtCid.Rows(i)("ctype")) & "; name=""" & ConvertiInBase64(NTSCStr(dtCid.Rows(i)("nome"))) & """" & _
                         vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & "Content-ID: <" & NTSCStr(dtCid.Rows(i)("cid")) & ">" & vbCrLf & vbCrLf)
                    sbMessaggio.Append(dtCid.Rows(i)("file").ToString)
                    sbMessaggio.Append(vbCrLf & vbCrLf)
                Next

                ' Closing boundary; each nested message written above has already closed its own.
                sbMessaggio.Append("--" & strMultipartMixed & "--" + vbCrLf)
            End If

            'Preparo il datatable con gli allegati da inserire nel database.
            If Not Me.PreparaDatiDb(dt, dtCid, strIdMsgServer, strHtml, strTesto, strMsgId, strMeeting, oApp.Tr(Me, 128974763889450995, _
            "Posta in uscita")) Then Return False


            drMsg = Nothing

            ' The match is case-sensitive and runs before placeholder substitution, so values kept
            ' in dicInvioSMTP are left unchanged.
            sbMessaggio = sbMessaggio.Replace("</SPAN>", "</SPAN>" & vbCrLf)
            strEmail = sbMessaggio.ToString
            Return True

        Catch exClient As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(exClient, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(exClient, Me, "", oApp.InfoError, "", False)))
                Return False
            End If
        Finally
            ' Runs on every exit, including the early Return False paths.
            GC.Collect()
        End Try

    End Function

End Class
