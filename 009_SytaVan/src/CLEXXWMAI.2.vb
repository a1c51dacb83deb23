' Supports composing an e-mail from the shared dataset: it normalizes values in the EMAILS table,
' tracks the current company code, loads the sender and "on behalf of" lists, and builds the
' message body with signature and header. LeggiDatiEmail or LeggiStrutturaDB must run before
' PreparaCorpo or PreparaCorpoHtml, because those two set dsShared and attach the
' ColumnChanging/ColumnChanged handlers, and the body builders read dsShared. Data access goes
' through oCldWmai, and this class reshapes what it returns. Each method catches any exception and
' either rethrows it wrapped in NTSException or raises it as a remote event; on that second path
' the functions fall through and return False.
Imports System.IO
Imports System.Text

Partial Public Class CLEXXWMAI
    Inherits CLE__BASN

    ''' <summary>
    ''' Replaces only an exactly empty proposed value with a single space before it is stored;
    ''' unlike em_tipork there is no Trim, so a value of blanks is left as it is.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_serie(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Try
            If (NTSCStr(e.ProposedValue) = "") Then e.ProposedValue = " "
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Sub

    ''' <summary>
    ''' Empty or whitespace-only values become "-", the same value SetDefaultValue uses as the
    ''' column default.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_tipork(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Try
            If (NTSCStr(e.ProposedValue).Trim = "") Then e.ProposedValue = "-"
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Sub

    ''' <summary>
    ''' A non-blank company code becomes strDittaCorrente, which SetDefaultValue uses as the codditt
    ''' default and CaricaMittenti uses to pick the row to move first; blank values keep the
    ''' previous company.
    ''' </summary>
    Public Overridable Sub AfterColUpdate_codditt(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Try
            If (NTSCStr(e.ProposedValue).Trim <> "") Then
                strDittaCorrente = NTSCStr(e.ProposedValue)
            End If
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Sub

    ''' <summary>
    ''' File.Exists returns False rather than throwing for null, empty or invalid paths and for
    ''' paths the caller cannot access.
    ''' </summary>
    Public Overridable Function EsisteFile(ByVal strPath As String) As Boolean
        Try
            EsisteFile = File.Exists(strPath)
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

    ''' <summary>
    ''' Fills dttMitt through oCldWmai, moves the current company's row to the top, then overwrites
    ''' codditt with a display label, so after this call codditt no longer holds the bare company
    ''' code.
    ''' </summary>
    Public Overridable Function CaricaMittenti(ByVal strUser As String, ByRef dttMitt As DataTable) As Boolean
        Try
            Dim Rec As Object()
            If (Not oCldWmai.CaricaMittenti(strUser, dttMitt)) Then Return False
            ' A successful load with no rows is still a failure here: the user is told the
            ' operator has no addresses, and False is returned.
            If (dttMitt.Rows.Count = 0) Then
                ThrowRemoteEvent(New NTSEventArgs(, oApp.Tr(Me, 129055316199259256, "Impossibile caricare gli indirizzi e-mail associati all'operatore." & vbNewLine & _
                                               "Verificare che l'operatore sia definito nell'organizzazione aziendale")))
                Return False
            End If
            Dim i As Integer

            'Con questo ciclo portiamo in cima ai risultati del datatable i record della ditta corrente.
            For i = 0 To dttMitt.Rows.Count - 1
                If (NTSCStr(dttMitt.Rows(i).Item("codditt")) = strDittaCorrente) Then
                    If (i <> 0) Then
                        ' Swapping ItemArray exchanges field values, not row objects; for example,
                        ' a match at i = 3 puts row 3's values in row 0 and row 0's values in row
                        ' 3.
                        Rec = dttMitt.Rows(0).ItemArray
                        dttMitt.Rows(0).ItemArray = dttMitt.Rows(i).ItemArray
                        dttMitt.Rows(i).ItemArray = Rec
                    End If
                    ' Stops at the first match, so only one row for the current company is moved
                    ' even if several share that code.
                    Exit For
                End If
            Next
            ' Builds the label "email - company" when a company code is present, or just the email
            ' when it is blank; for example, em_email "a@b" and codditt "X1" give "a@b - X1".
            For i = 0 To dttMitt.Rows.Count - 1
                If (NTSCStr(dttMitt.Rows(i).Item("codditt")) <> "") Then
                    dttMitt.Rows(i).Item("codditt") = NTSCStr(dttMitt.Rows(i).Item("em_email")) & " - " & NTSCStr(dttMitt.Rows(i).Item("codditt"))
                Else
                    dttMitt.Rows(i).Item("codditt") = NTSCStr(dttMitt.Rows(i).Item("em_email"))
                End If
            Next
            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

    ''' <summary>
    ''' Inserts a "(Nessuno)" choice at position 0 by adding a row and shifting values down one
    ''' place.
    ''' </summary>
    Public Overridable Function CaricaPerContoDi(ByVal strUser As String, ByRef dttPerContoDi As DataTable) As Boolean
        Try
            If (Not oCldWmai.CaricaPerContoDi(strUser, dttPerContoDi)) Then Return False
            dttPerContoDi.Rows.Add()
            ' Walks from the new last row up to row 1, copying each row's values from the row
            ' above. For example, A,B becomes A,B,empty, then A,B,B, then A,A,B. Only
            ' eda_mailserver and xx_cod are shifted, so the other columns of row 0 keep the first
            ' loaded row's values. With zero loaded rows the loop does not run, and the single
            ' added row becomes the placeholder.
            For i As Integer = dttPerContoDi.Rows.Count - 1 To 1 Step -1
                dttPerContoDi.Rows(i).Item("eda_mailserver") = dttPerContoDi.Rows(i - 1).Item("eda_mailserver")
                dttPerContoDi.Rows(i).Item("xx_cod") = dttPerContoDi.Rows(i - 1).Item("xx_cod")
            Next
            dttPerContoDi.Rows(0).Item("eda_mailserver") = oApp.Tr(Me, 129012879565470176, "(Nessuno)")
            dttPerContoDi.Rows(0).Item("xx_cod") = " "
            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

    ''' <summary>
    ''' Returns through streamHtml the same body that PreparaCorpoHtml returns as a string.
    ''' </summary>
    Public Overridable Function PreparaCorpo(ByVal strFirma As String, ByRef strA As String, ByRef strCc As String, ByVal strHtml As String, ByRef streamHtml As MemoryStream) As Boolean

        Dim sb As StringBuilder = New StringBuilder
        Dim indexHtml As Integer
        Dim i As Integer
        Dim Tipo_des As String

        Try
            ' Content is inserted right after the first "<body>" (matched ignoring case, 6
            ' characters long); a body tag with attributes is not matched, so the insertion point
            ' falls back to 0 and the whole original HTML follows the header.
            indexHtml = strHtml.IndexOf("<body>", StringComparison.CurrentCultureIgnoreCase)
            If (indexHtml = -1) Then
                indexHtml = 0
            Else
                indexHtml += 6
            End If
            ' strA and strCc are appended to, not cleared, so any text the caller passed in is
            ' kept; each recipient ends with "; ", only types "T" and "C" are used, and the lists
            ' go back to the caller as well as into the header.
            For i = 0 To dsShared.Tables("EMAILDES").Rows.Count - 1
                Tipo_des = NTSCStr(dsShared.Tables("EMAILDES").Rows(i).Item("emd_tipodes"))
                If (Tipo_des = "T") Then 'TO
                    strA = strA & NTSCStr(dsShared.Tables("EMAILDES").Rows(i).Item("emd_dest")) & "; "
                ElseIf (Tipo_des = "C") Then 'CC
                    strCc = strCc & NTSCStr(dsShared.Tables("EMAILDES").Rows(i).Item("emd_dest")) & "; "
                End If
            Next

            ' Output order: original text up to the insertion point, signature between IFIRM/FFIRM
            ' markers, the FINEMESSAGGIO marker, a rule, the Da/A/Cc/Inviato il/Oggetto header,
            ' then the rest of the original HTML. The header reads row 0 of EMAILS, so that table
            ' must have a row, or the lookup throws into the Catch.
            sb.Append(strHtml.Substring(0, indexHtml))
            If (strFirma <> "") Then sb.Append("<br><br><br>" & vbNewLine & "<!-- IFIRM -->" & strFirma & "<!-- FFIRM -->")
            sb.Append("<br><!-- FINEMESSAGGIO --><br><br>" & vbNewLine & "<hr>" & vbNewLine & _
                      "<b>" & oApp.Tr(Me, 128964580767364710, "Da:") & "</b> " & NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")) & "<br>" & vbNewLine)
            ' The A and Cc header lines are left out when their lists are empty.
            If (strA <> "") Then sb.Append("<b>" & oApp.Tr(Me, 128964619548714601, "A:") & "</b> " & strA & "<br>" & vbNewLine)
            If (strCc <> "") Then sb.Append("<b>" & oApp.Tr(Me, 128964580984529304, "Cc:") & "</b> " & strCc & "<br>" & vbNewLine)
            sb.Append("<b>" & oApp.Tr(Me, 128964580997662368, "Inviato il:") & "</b> " & NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_dtorsent")) & "<br>" & vbNewLine & _
                      "<b>" & oApp.Tr(Me, 128964581007512166, "Oggetto:") & "</b> " & NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_oggetto")) & "<br><br>" & vbNewLine & _
                      strHtml.Substring(indexHtml))
            ' Bytes use Encoding.Default, the system code page on .NET Framework; a MemoryStream
            ' built over a byte array starts at position 0, ready to read.
            streamHtml = New MemoryStream(Encoding.Default.GetBytes(sb.ToString.ToCharArray()))
            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

    ''' <summary>
    ''' Same steps as PreparaCorpo, but the result is returned as a string instead of encoded bytes.
    ''' </summary>
    Public Overridable Function PreparaCorpoHtml(ByVal strFirma As String, ByRef strA As String, ByRef strCc As String, ByVal strHtml As String, ByRef strOut As String) As Boolean

        Dim sb As StringBuilder = New StringBuilder
        Dim indexHtml, i As Integer
        Dim Tipo_des As String

        Try
            indexHtml = strHtml.IndexOf("<body>", StringComparison.CurrentCultureIgnoreCase)
            If (indexHtml = -1) Then
                indexHtml = 0
            Else
                indexHtml += 6
            End If
            For i = 0 To dsShared.Tables("EMAILDES").Rows.Count - 1
                Tipo_des = NTSCStr(dsShared.Tables("EMAILDES").Rows(i).Item("emd_tipodes"))
                If (Tipo_des = "T") Then 'TO
                    strA = strA & NTSCStr(dsShared.Tables("EMAILDES").Rows(i).Item("emd_dest")) & "; "
                ElseIf (Tipo_des = "C") Then 'CC
                    strCc = strCc & NTSCStr(dsShared.Tables("EMAILDES").Rows(i).Item("emd_dest")) & "; "
                End If
            Next

            sb.Append(strHtml.Substring(0, indexHtml))
            If (strFirma <> "") Then sb.Append("<br><br><br>" & vbNewLine & "<!-- IFIRM -->" & strFirma & "<!-- FFIRM -->")
            sb.Append("<br><!-- FINEMESSAGGIO --><br><br>" & vbNewLine & "<hr>" & vbNewLine & _
                      "<b>" & oApp.Tr(Me, 131547944460671061, "Da: ") & "</b> " & NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_mitt")) & "<br>" & vbNewLine)
            If (strA <> "") Then sb.Append("<b>" & oApp.Tr(Me, 131547944478789255, "A:") & "</b> " & strA & "<br>" & vbNewLine)
            If (strCc <> "") Then sb.Append("<b>" & oApp.Tr(Me, 131547944493359302, "Cc:") & "</b> " & strCc & "<br>" & vbNewLine)
            sb.Append("<b>" & oApp.Tr(Me, 131547944508651272, "Inviato il:") & "</b> " & NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_dtorsent")) & "<br>" & vbNewLine & _
                      "<b>" & oApp.Tr(Me, 131547944523829985, "Oggetto:") & "</b> " & NTSCStr(dsShared.Tables("EMAILS").Rows(0).Item("em_oggetto")) & "<br><br>" & vbNewLine & _
                      strHtml.Substring(indexHtml))
            strOut = sb.ToString
            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function


    ''' <summary>
    ''' Loads the message with id lId, adds four untyped String columns to EMAILS, makes dsWmai the
    ''' shared dataset and routes EMAILS column changes to BeforeColUpdate and AfterColUpdate.
    ''' Columns.Add throws on a name that already exists, so EMAILS must not already contain these
    ''' columns.
    ''' </summary>
    Public Overridable Function LeggiDatiEmail(ByVal lId As Integer, ByRef dsWmai As DataSet) As Boolean
        Try
            If (Not oCldWmai.LeggiDatiEmail(lId, dsWmai)) Then Return False

            dsWmai.Tables("EMAILS").Columns.Add("xx_offerta")
            dsWmai.Tables("EMAILS").Columns.Add("xx_codoppo")
            dsWmai.Tables("EMAILS").Columns.Add("xx_codcrac")
            dsWmai.Tables("EMAILS").Columns.Add("xx_codcamp")
            dsShared = dsWmai

            AddHandler dsShared.Tables("EMAILS").ColumnChanging, New DataColumnChangeEventHandler(AddressOf BeforeColUpdate)
            AddHandler dsShared.Tables("EMAILS").ColumnChanged, New DataColumnChangeEventHandler(AddressOf AfterColUpdate)

            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

    ''' <summary>
    ''' Builds an empty dataset with the EMAILS, EMAILALL and EMAILDES schemas for a new message,
    ''' then shares it and hooks its events like LeggiDatiEmail.
    ''' </summary>
    Public Overridable Function LeggiStrutturaDB(ByRef dsWmai As DataSet) As Boolean
        Dim dttWmai As DataTable = New DataTable
        Try
            oCldWmai.GetTableStructure("EMAILS", False, dttWmai)
            dttWmai.TableName = "EMAILS"
            ' dttWmai is reused for each table, so a copy is added; adding the instance itself
            ' would attach it to dsWmai, and the next GetTableStructure call would refill that
            ' same attached table.
            dsWmai.Tables.Add(dttWmai.Copy)
            oCldWmai.GetTableStructure("EMAILALL", False, dttWmai)
            dttWmai.TableName = "EMAILALL"
            dsWmai.Tables.Add(dttWmai.Copy)
            oCldWmai.GetTableStructure("EMAILDES", False, dttWmai)
            dttWmai.TableName = "EMAILDES"
            dsWmai.Tables.Add(dttWmai.Copy)
            oCldWmai.SetTableDefaultValueFromDB("EMAILS", dsWmai)
            oCldWmai.SetTableDefaultValueFromDB("EMAILALL", dsWmai)
            oCldWmai.SetTableDefaultValueFromDB("EMAILDES", dsWmai)
            ' Runs after the database defaults so that its values replace them for the listed
            ' columns.
            SetDefaultValue(dsWmai)
            ' The single new row is added after the defaults are set, so it receives them,
            ' including codditt from strDittaCorrente; the xx_ columns added afterwards are DBNull
            ' in it.
            dsWmai.Tables("EMAILS").Rows.Add()

            dsWmai.Tables("EMAILS").Columns.Add("xx_offerta")
            dsWmai.Tables("EMAILS").Columns.Add("xx_codoppo")
            dsWmai.Tables("EMAILS").Columns.Add("xx_codcrac")
            dsWmai.Tables("EMAILS").Columns.Add("xx_codcamp")
            dsShared = dsWmai


            AddHandler dsShared.Tables("EMAILS").ColumnChanging, New DataColumnChangeEventHandler(AddressOf BeforeColUpdate)
            AddHandler dsShared.Tables("EMAILS").ColumnChanged, New DataColumnChangeEventHandler(AddressOf AfterColUpdate)

            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

    ''' <summary>
    ''' Defaults are copied when this method runs; codditt takes strDittaCorrente as it is at that
    ''' moment and does not follow later changes.
    ''' </summary>
    Public Overridable Function SetDefaultValue(ByRef ds As DataSet) As Boolean
        Try
            ds.Tables("EMAILS").Columns("em_tipork").DefaultValue() = "-"
            ds.Tables("EMAILS").Columns("em_prior").DefaultValue() = "3"
            ds.Tables("EMAILS").Columns("em_richric").DefaultValue() = " "
            ds.Tables("EMAILS").Columns("em_indrisp").DefaultValue() = " "
            ds.Tables("EMAILS").Columns("codditt").DefaultValue() = strDittaCorrente
            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

    Public Overridable Function LeggiFirma(ByVal strEmailDitta As String, ByRef strFirma As String) As Boolean

        Dim dttFirma As DataTable = New DataTable
        Dim strEmail, strDitta As String
        Try
            ' A blank sender is not treated as a failure: the user is warned, the signature is
            ' empty and True is returned.
            If strEmailDitta.Trim = "" Then
                ThrowRemoteEvent(New NTSEventArgs(, oApp.Tr(Me, 129670336976848666, "Mittente non selezionato. Impossibile caricare la firma.")))
                strFirma = ""
                Return True
            End If
            strDitta = ""
            strEmail = ""
            ' Splits the combined sender value into company and email, which then select the
            ' signature row.
            RitornaEmailEDittaDaCombo(strEmailDitta, strDitta, strEmail)
            If (Not oCldWmai.LeggiFirma(strDitta, strEmail, dttFirma)) Then Return False
            ' Reads row 0 of the result, so an empty result throws into the Catch. The signature
            ' is followed by two newlines and a small Arial block holding strFirmaAggiuntiva.
            strFirma = NTSCStr(dttFirma.Rows(0).Item("em_firmamail")) + vbNewLine + vbNewLine + "<br><br><font face=Arial size=1>" + strFirmaAggiuntiva + "</font>"
            Return True
        Catch ex As Exception
            If (GestErrorCallThrow()) Then
                Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
            End If
            ThrowRemoteEvent(New NTSEventArgs(, GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

End Class
