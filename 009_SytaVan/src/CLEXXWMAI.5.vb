' Builds and sends SMTP e-mail: InviaEmail registers the sender and every non-blank To, CC and BCC
' address, fills the message template through ConvertiTestoEmail and passes it to InviaMessaggio.
' GeneraAllegati and VerificaCid collect attachments and inline images into DataTables, reading
' each file through ConvertiFile, which base64-encodes it with ConvertiInBase64 and looks up its
' content type. VerificaCid also rewrites the HTML body so local file references point to cid:
' identifiers, and sizes given in an image's style become width and height attributes. Each method
' sends exceptions through GestErrorCallThrow, which either throws an NTSException or raises a
' remote event and lets the method reach its return.
Imports System
Imports System.Text
Imports System.IO
Imports SytaVan.CLN__STD
Imports Microsoft.Win32

Partial Public Class CLEXXWMAI
    Inherits CLE__BASN

    '*** Gestione allegati con CID ***'

    '*** Invio tramite SMTP ***'

    ' INVIO EMAIL '
    '
    Public Overridable Function InviaEmail(ByVal strA() As String, ByVal strCc() As String, ByVal strCcn() As String, _
                                           ByVal strMittente As String, ByVal strEmail As String) As Boolean

        ' Any step that returns False ends the function at once with False, and the later steps do
        ' not run, so InviaMessaggio is never called with a partial recipient list.
        Try

            ' Mittente '
            If Not SetMittente(strMittente) Then
                InviaEmail = False

                Exit Function
            End If

            ' Destinatario A' '
            If Not strA Is Nothing Then

                ' To, CC and BCC entries all go through the same SetDestinatario call; a Nothing
                ' list is ignored, and blank or space-only entries are skipped.
                For i As Integer = 0 To strA.Length - 1
                    If strA(i).Trim() <> "" Then
                        If Not SetDestinatario(strA(i)) Then
                            InviaEmail = False

                            Exit Function
                        End If
                    End If
                Next

            End If

            ' Destinatario CC' '
            If Not strCc Is Nothing Then

                For i As Integer = 0 To strCc.Length - 1
                    If strCc(i).Trim() <> "" Then
                        If Not SetDestinatario(strCc(i)) Then
                            InviaEmail = False

                            Exit Function
                        End If
                    End If
                Next

            End If

            ' Destinatario CCN' '
            If Not strCcn Is Nothing Then

                For i As Integer = 0 To strCcn.Length - 1
                    If strCcn(i).Trim() <> "" Then
                        If Not SetDestinatario(strCcn(i)) Then
                            InviaEmail = False

                            Exit Function
                        End If
                    End If
                Next

            End If

            ' Corpo Email '
            strEmail = ConvertiTestoEmail(strEmail)

            ' Invio '
            If Not InviaMessaggio(strEmail) Then
                InviaEmail = False

                Exit Function
            End If

            ' Reached only when the sender, every non-blank recipient and InviaMessaggio all
            ' succeeded. The body was filled with ConvertiTestoEmail's default bBase64 = False, so
            ' the placeholders took their plain UTF-8 form.
            InviaEmail = True

        Catch ex As Exception

            ' The error is either rethrown as an NTSException or reported through a remote event;
            ' in the second case the function returns the Boolean default, False.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If

        End Try

    End Function

    ' GENERA ALLEGATI'
    '
    Public Overridable Function GeneraAllegati(ByVal arAllegati As ArrayList, ByRef dttAllegati As DataTable) As Boolean

        Dim strNome As String = ""
        Dim strFileCod As String = ""
        Dim strContentType As String = ""

        Try

            ' A new table replaces whatever the caller passed in, with one row for each attachment
            ' that will be sent.
            dttAllegati = New DataTable()
            dttAllegati.Columns.Add("nome")
            dttAllegati.Columns.Add("file")
            dttAllegati.Columns.Add("ctype")

            ' Per ogni allegato '
            For i As Integer = 0 To arAllegati.Count - 1

                ' Verifica se è un allegato alternativo dovuto al riscontro di limitazioni tecniche '
                If arAllegati(i).ToString().IndexOf("EMAIL:") = 0 Then

                    ' Entries starting with EMAIL: are not read from disk. The whole string is
                    ' kept as it is, and the placeholder name carries the list index so that names
                    ' stay distinct, e.g. entry 3 gives <BNET_EMAIL_ALLEGATA_3>.
                    dttAllegati.Rows.Add()
                    With dttAllegati.Rows(dttAllegati.Rows.Count - 1)
                        .Item("nome") = "<BNET_EMAIL_ALLEGATA_" & i & ">"
                        .Item("file") = arAllegati(i).ToString()
                        .Item("ctype") = "EMAIL"
                    End With

                    Continue For

                End If

                ' Conversione allegato in formato BASE64 '
                If Not ConvertiFile(arAllegati(i).ToString(), strNome, strFileCod, strContentType) Then
                    ' ConvertiFile returns False when a file is missing and the user declines to
                    ' send without it; the whole attachment list is then rejected.
                    GeneraAllegati = False

                    Exit Function
                End If

                ' Se gestita linea di allegato '
                If strNome <> "" Then
                    ' An empty name means the file was missing and the user chose to send anyway,
                    ' so no row is added for it.
                    dttAllegati.Rows.Add()
                    With dttAllegati.Rows(dttAllegati.Rows.Count - 1)
                        .Item("nome") = strNome
                        .Item("file") = strFileCod
                        .Item("ctype") = strContentType
                    End With
                End If

            Next

            ' A Nothing arAllegati fails on Count and ends in the Catch instead of returning True.
            GeneraAllegati = True

        Catch ex As Exception

            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If

        End Try

    End Function


    ' Gestione allegati con riferimento CID '
    '
    Public Overridable Function VerificaCid(ByRef strCorpo As String, ByRef dttCid As DataTable) As Boolean

        Dim intInd As Integer = -1
        Dim intIndFine As Integer = -1
        Dim intAltezza As Integer = 0
        Dim intLarghezza As Integer = 0
        Dim intInd2 As Integer = 0
        Dim strNomeFile As String = ""
        Dim strFileCod As String = ""
        Dim strContentType As String = ""
        Dim strPathImg As String = ""
        Dim strImmagineCorpo As String = ""
        Dim strNomeImg As String = ""
        Dim arAttributi() As String

        Try
            ' Inizializzazione
            strNomeImg = ""
            strFileCod = ""
            strContentType = ""
            ' The columns hold the generated image name, the decoded source path, the base64
            ' content, the content type and the cid value the body will refer to.
            dttCid = New DataTable()
            dttCid.Columns.Add("nome")
            dttCid.Columns.Add("path")
            dttCid.Columns.Add("file")
            dttCid.Columns.Add("ctype")
            dttCid.Columns.Add("cid")

            ' Verifica se src è relativo ad un file
            strCorpo = strCorpo.Replace("src=""file:///", "src=""file://")
            intInd = strCorpo.IndexOf("""file://", StringComparison.CurrentCultureIgnoreCase)

            Do While Not intInd = -1

                intIndFine = strCorpo.Substring(intInd + """file://".Length).IndexOf(""""c)

                ' Ricerca file '
                strPathImg = strCorpo.Substring(intInd + """file://".Length, intIndFine)

                ' Spedizione del file '
                If Not ConvertiFile(strPathImg.Replace("file://", "").Replace("%20", " ").Replace("&amp;", "&"), strNomeFile, _
                                    strFileCod, strContentType) Then
                    VerificaCid = False

                    Exit Function
                End If

                ' A missing file the user chose to send without (empty name) keeps its reference
                ' and gets no CID row; the search goes on after it.
                If strNomeFile = "" Then
                    ' Searching from intInd + 1 moves past the reference that was kept; restarting
                    ' from the beginning would find the same reference again on every pass.
                    intInd = strCorpo.IndexOf("""file://", intInd + 1, StringComparison.CurrentCultureIgnoreCase)
                    Continue Do
                End If

                ' Distinzione su file visibili e non '
                strNomeImg = "image" & intInd & strNomeFile.Length & "." & strNomeFile.Split(".")(strNomeFile.Split(".").Length - 1)

                ' Caricamento immagine con CID '
                dttCid.Rows.Add()
                ' The name joins the match position, the file-name length and the extension, e.g.
                ' a match at 120 for logo.png (8 characters) gives image1208.png. The cid adds the
                ' current second and millisecond, the position and the path length.
                With dttCid.Rows(dttCid.Rows.Count - 1)
                    .Item("nome") = strNomeImg
                    .Item("path") = strPathImg.Replace("%20", " ").Replace("&amp;", "&")
                    .Item("file") = strFileCod
                    .Item("ctype") = strContentType
                    .Item("cid") = strNomeImg + "@NTS-BNET_" & Now.Second & Now.Millisecond & intInd & intIndFine
                End With

                ' Modifico il testo sostituendo il riferimento al file con CID '
                strCorpo = strCorpo.Replace("file://" + strPathImg, "cid:" + NTSCStr(dttCid.Rows(dttCid.Rows.Count - 1).Item("cid")))

                intInd = strCorpo.IndexOf("""file://", StringComparison.CurrentCultureIgnoreCase)

            Loop

            ' Verifica se sono delle immagini inseriti in base64 '
            Try

                ' In the second pass, each <img tag whose style gives both height and width in px
                ' also gets them written as width and height attributes.
                intInd = strCorpo.IndexOf("<img ", StringComparison.CurrentCultureIgnoreCase)

                Do While Not intInd = -1

                    intIndFine = strCorpo.IndexOf(">", intInd)

                    ' Tag immagine non chiuso: interrompe la scansione '
                    If intIndFine = -1 Then Exit Do

                    ' The tag text runs from <img up to, but not including, the closing >.
                    ' strFileCod is reused to hold this original text for the later Replace.
                    strImmagineCorpo = strCorpo.Substring(intInd, intIndFine - intInd)
                    strFileCod = strImmagineCorpo
                    ' Each image starts with no size, so a height or width its style does not set
                    ' is not taken from an earlier image.
                    intAltezza = 0
                    intLarghezza = 0

                    intInd2 = strImmagineCorpo.IndexOf("style=""", StringComparison.CurrentCultureIgnoreCase)

                    ' Scansiona altezza e larghezza '
                    If intInd2 > -1 Then

                        intInd2 += "style=""".Length

                        ' The style is read only up to the first px followed by a quote. If there
                        ' is none, intIndFine is -1, Substring throws and the inner Catch silently
                        ' ends the whole image scan.
                        intIndFine = strImmagineCorpo.IndexOf("px""", intInd2, StringComparison.CurrentCultureIgnoreCase)

                        ' Splitting on both ; and : alternates names and values: style="width:
                        ' 300px; height: 200px" is cut to width, 300px, height, 200, which gives
                        ' intLarghezza 300 and intAltezza 200.
                        arAttributi = strImmagineCorpo.Substring(intInd2, intIndFine - intInd2).Split(New Char() {";"c, ":"c})

                        For j As Integer = 0 To arAttributi.Length - 1

                            Select Case arAttributi(j).Trim().ToLower()

                                Case "height"
                                    intAltezza = NTSCInt(arAttributi(j + 1).Replace("px", ""))
                                    ' j skips past the value just read, so that value is not
                                    ' tested as a name.
                                    j += 1
                                Case "width"
                                    intLarghezza = NTSCInt(arAttributi(j + 1).Replace("px", ""))
                                    j += 1

                            End Select

                        Next

                        ' Se trovato Widht e Height lo memorizzo per la successiva modifica dell'HTML '
                        If intAltezza > 0 And intLarghezza > 0 Then
                            ' Only the text width= and height= is removed from the tag before the
                            ' new attributes are appended. Every copy of the original tag text in
                            ' the body is then replaced.
                            strImmagineCorpo = strImmagineCorpo.Replace("width=", "").Replace("height=", "") + " width=" + intLarghezza.ToString() + _
                                               " height=" + intAltezza.ToString()
                            strCorpo = strCorpo.Replace(strFileCod, strImmagineCorpo)
                        End If

                    End If

                    ' The next search starts 50 characters after this tag's start, so the same tag
                    ' is not found again.
                    intInd = strCorpo.IndexOf("<img ", intInd + 50, StringComparison.CurrentCultureIgnoreCase)

                Loop

            Catch ex As Exception
            End Try

            ' The result is True even when the image pass stopped early, because that pass
            ' swallows its own errors.
            VerificaCid = True

        Catch ex As Exception

            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If

        End Try

    End Function

    ' Conversione file con struttura BASE64 '
    '
    Public Overridable Function ConvertiFile(ByVal strPercorso As String, ByRef strNome As String, _
                                             ByRef strFileCod As String, ByRef strContentType As String) As Boolean

        Dim objRegistro As RegistryKey
        Dim reader As StreamReader
        Dim strEstensione As String
        Dim strFile As String
        Dim arPercorso() As String

        Try

            ' Ricostruzione percorso '
            If strPercorso.Substring(1, 1) <> ":" And Not strPercorso.StartsWith("/") Then
                ' A path that has no colon as its second character and does not start with / is
                ' taken as a share path, e.g. server/dir/a.pdf becomes \\server/dir/a.pdf.
                strPercorso = "\\" + strPercorso
            End If

            If Not File.Exists(strPercorso) Then

                ' A missing file is not treated as an error. The user is asked through a YES/NO
                ' remote event whether to send without it: YES returns True with an empty name,
                ' which callers treat as skipping the file, and any other answer returns False,
                ' which makes callers abort.
                Dim objEvent As New NTSEventArgs("MSG_YESNO", _
                                                 oApp.Tr(Me, 129563319943437500, _
                                                 "L'allegato |" + strPercorso + "| non è stato trovato e non potrà essere spedito." + vbCrLf + "Si vuole procedere ugualmente con l'invio dell'e-mail?"))

                ' Scateno evento per conferma eliminazione qualora sia riferita '
                ThrowRemoteEvent(objEvent)

                If objEvent.RetValue = "YES" Then
                    strNome = ""

                    Return True
                End If

                Return False

            End If

            ' The file is read as text one byte per character, and ConvertiInBase64 turns it back
            ' into the same bytes with the same encoding, so the two must stay matched: a
            ' byte-order mark at its start must not choose another encoding.
            reader = New StreamReader(strPercorso, encByte, False)
            strFile = reader.ReadToEnd()

            ' Conversione file in formato Base64 '
            strFileCod = ConvertiInBase64(strFile)

            ' Ricerca Nome file per memorizzarlo'
            arPercorso = strPercorso.Split(New Char() {"\"c, "/"c})
            ' The name is the last segment after either kind of separator, so both C:\dir\a.pdf
            ' and //host/a.pdf give a.pdf.
            strNome = arPercorso(arPercorso.Length - 1)

            ' Ricerca Extension '
            strEstensione = Path.GetExtension(strPercorso).ToLower()

            ' The content type is the Content Type value under the extension's key in
            ' HKEY_CLASSES_ROOT. A missing key, a missing value (ToString on Nothing throws) or
            ' any read error falls back to application/octet-stream.
            objRegistro = Registry.ClassesRoot.OpenSubKey(strEstensione)
            Try
                If objRegistro Is Nothing Then
                    strContentType = "application/octet-stream"
                Else
                    strContentType = objRegistro.GetValue("Content Type").ToString()
                End If
            Catch ex As Exception
                strContentType = "application/octet-stream"
            End Try

            reader.Close()

            ConvertiFile = True

        Catch ex As Exception

            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If

        End Try

    End Function

    ' CONVERSIONE IN BASE64 '
    '
    Public Overridable Function ConvertiInBase64(ByVal strTesto As String) As String

        Dim strRistoCod As String
        Dim strFileCodClone As New System.Text.StringBuilder()
        Dim i As Integer = 0

        Try

            ' Conversione testo in Base64 '
            strRistoCod = Convert.ToBase64String(encByte.GetBytes( _
            strTesto.ToCharArray()))

            ' Lo divide per righe di lunghezza non superiore a 76 '
            For i = 0 To strRistoCod.Length - 76 Step 76
                ' Every full 76-character slice ends with CRLF, e.g. 200 characters give lines at
                ' 0 and 76, and the loop exits with i at 152. Input shorter than 76 characters
                ' skips the loop and stays on one line.
                strFileCodClone.Append(strRistoCod.Substring(i, 76) + vbCrLf)
            Next

            ' The remainder is appended without CRLF, so 200 characters end with a 48-character
            ' line; when the length is an exact multiple of 76, the tail is empty and the text
            ' ends with CRLF.
            strFileCodClone.Append(strRistoCod.Substring(i))

            ConvertiInBase64 = strFileCodClone.ToString()

        Catch ex As Exception

            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If

            ' After an error reported by event, the caller receives Nothing instead of text.
            ConvertiInBase64 = Nothing

        End Try

    End Function


    Public Overridable Function PreparaTestoPerInvio(ByVal strTesto As String) As String

        Dim strRet As String = ""
        Dim i, ins As Integer

        ' A 20-character chunk encodes to 28 base64 characters, short enough that ConvertiInBase64
        ' inserts no line break inside an encoded word.
        ins = 20
        i = 0

        Try

            ' Conversione del testo in blocchi base64 '
            For i = 0 To strTesto.Length - 1 - ins Step ins
                ' Each chunk becomes its own space-prefixed ISO-8859-1 B encoded word. The loop
                ' stops before the last 1 to 20 characters, which the next statement adds: 45
                ' characters give chunks at 0 and 20 plus a 5-character tail, while exactly 40
                ' give one loop chunk plus a 20-character tail.
                strRet += " =?ISO-8859-1?B?" + ConvertiInBase64(strTesto.Substring(i, ins)) & "?="
            Next

            ' Empty input still produces one encoded word with no content.
            strRet += " =?ISO-8859-1?B?" + ConvertiInBase64(strTesto.Substring(i)) & "?="

        Catch ex As Exception

            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If

        End Try

        ' After an error reported by event, the text built so far is returned.
        Return strRet

    End Function

    ' CONVERTE IL TESTO DA INVIARE '
    '
    Public Overridable Function ConvertiTestoEmail(ByVal strEmail As String, Optional ByVal bBase64 As Boolean = False) As String

        ' The builder starts as the template, and each key of dicInvioSMTP is replaced in turn;
        ' StringBuilder.Replace changes every occurrence of the key.
        Dim estrBuilder As New System.Text.StringBuilder(strEmail)

        Try

            ' Lo sovrascrive in ogni caso se la proprietà impone la non codifica in Base 64 '
            If bNoCodificaBase64 Then bBase64 = False

            If bBase64 Then

                ' Conversione del Content in base64 '
                For Each strKey As String In dicInvioSMTP.Keys

                    ' The two body placeholders (also a forwarded e-mail's, {{*TESTO*i*}}) get a part
                    ' header followed by the content. Every other key is replaced by its value, split
                    ' into encoded words in this branch.
                    Select Case strKey.Split("*"c)(1)

                        ' The key's second asterisk-separated field chooses the case, so a key
                        ' with no asterisk fails on the index and ends in the Catch. In this
                        ' branch the text and HTML parts are declared ISO-8859-1 with base64
                        ' transfer encoding, and their content is encoded and wrapped at 76
                        ' characters.
                        Case "TESTO"

                            estrBuilder = estrBuilder.Replace(strKey, "Content-Type: text/plain; charset=""ISO-8859-1""" & vbCrLf & _
                                                  "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf + _
                                                  ConvertiInBase64(dicInvioSMTP(strKey)))

                        Case "HTML"

                            estrBuilder = estrBuilder.Replace(strKey, "Content-Type: text/html; charset=""ISO-8859-1""" & vbCrLf & _
                                                  "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf + _
                                                  ConvertiInBase64(dicInvioSMTP(strKey)))

                        Case Else

                            ' Individuazione della chiave e sostituzione del contenuto '
                            estrBuilder = estrBuilder.Replace(strKey, PreparaTestoPerInvio(dicInvioSMTP(strKey)))
                    End Select

                Next

            Else

                ' Conversione del Content in testo '
                For Each strKey As String In dicInvioSMTP.Keys

                    ' The plain branch uses the same keys, but it declares text and HTML as UTF-8
                    ' with no transfer-encoding header and inserts their content unchanged.
                    Select Case strKey.Split("*"c)(1)

                        Case "TESTO"

                            estrBuilder = estrBuilder.Replace(strKey, "Content-Type: text/plain; charset=""UTF-8""" & vbCrLf + vbCrLf + dicInvioSMTP(strKey))

                        Case "HTML"

                            estrBuilder = estrBuilder.Replace(strKey, "Content-Type: text/html; charset=""UTF-8""" & vbCrLf + vbCrLf + dicInvioSMTP(strKey))

                        Case Else

                            ' Individuazione della chiave e sostituzione del contenuto '
                            estrBuilder = estrBuilder.Replace(strKey, dicInvioSMTP(strKey))

                    End Select

                Next

            End If

        Catch ex As Exception

            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If

        End Try

        ' If a replacement failed and the error was reported by event, the template comes back
        ' with only the keys handled so far replaced.
        Return estrBuilder.ToString()

    End Function

End Class
