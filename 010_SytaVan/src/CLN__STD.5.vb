' Turns an exception into a formatted report text for the user and an error log, and optionally
' displays it. GestError first derives a short type name from the exception's text. It then builds
' a header from the calling object's module, type and file version plus pipe-separated application
' data, and picks wording per error type, with special cases for SQL Server key, constraint and
' connection errors. Unless a case marks the text as complete, it appends the SytaVan call stack
' ending in "###" and a "*Reference*:" section ending in " ***", which a later call recognises
' when the text comes back inside a rethrown exception. The Finally block then decides, per host,
' whether to show, log or rethrow the text, and sets the returned value.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLN__STD

    ''' <summary>
    ''' objClasse is used late-bound (oApp, oMenu, IDM_ASSNTS, GridControl), so its members are
    ''' resolved at run time and several of those calls sit in Try blocks that ignore failures. Any
    ''' exception raised while building the text is caught, and only the original message is
    ''' appended.
    ''' </summary>
    Public Shared Function GestError(ByVal Errore As Exception, ByRef objClasse As Object, Optional ByVal strMoreInformation As String = "", Optional ByVal strAppInformation As String = "", Optional ByVal strNomeFileLog As String = "", Optional ByVal bVisMsgBox As Boolean = False) As String
        Dim strOut As String = ""
        Dim strPrgVer As String = ""
        Dim i As Integer
        Dim e As Integer

        Dim strMsgOrig As String = ""
        Dim strMessage As String = Errore.Message
        ' bSetSQLCon marks the text as complete: when True, the more-information, call-stack and
        ' reference sections and the log write are all skipped. bForceMsg only suppresses the
        ' reference section.
        Dim bSetSQLCon As Boolean = False
        Dim strInfo As String = ""
        Dim bForceMsg As Boolean = False
        Dim strTmp As String
        Dim strRefer As String
        Try
            strTmp = Errore.ToString

            ' Thread aborts produce no report: the message box flag is turned off before
            ' returning, so the Finally block displays nothing.
            If Errore.GetType.Equals(GetType(System.Threading.ThreadAbortException)) = True Then
                bVisMsgBox = False
                Return True
            End If

            ' Keeps only the type name before the assembly part, without the namespace, so
            ' "SytaVan.CLE__CZOO, …" becomes "CLE__CZOO".
            strPrgVer = objClasse.GetType.AssemblyQualifiedName.ToString
            i = strPrgVer.IndexOf(",")
            If i = -1 Then i = strPrgVer.Length
            strPrgVer = strPrgVer.Substring(0, i).Replace("SytaVan.", "")
            strPrgVer = objClasse.GetType.Module.Name & " - " & strPrgVer
            Try
                ' A missing or unreadable module file only leaves the version out of the header,
                ' because the failure is ignored.
                strPrgVer &= " - File Ver.: " & FileVersionInfo.GetVersionInfo(objClasse.GetType.Module.FullyQualifiedName).FileVersion
            Catch
            End Try


            'decodifico informazioni dell'applicativo 
            strOut = "Error occured: " & vbNewLine
            If strAppInformation <> "" Then
                ' strAppInformation must hold at least four pipe-separated parts: the first two
                ' are printed as the database and the next two as Matr. Fewer parts throw, ending
                ' in the outer Catch, which appends only the raw message.
                Dim appinfo() As String = strAppInformation.Split("|")
                strOut &= vbNewLine & "Date: " & System.DateTime.Now.ToShortDateString & " " & System.DateTime.Now.ToShortTimeString
                strOut &= vbNewLine & "Program: " & strPrgVer
                strOut &= vbNewLine & "OS: " & SystemName() & " (" & System.Environment.OSVersion.VersionString & ")" & System.Environment.OSVersion.ServicePack & ", Application " & IIf(IsWin64Bit(), "x64", "x86").ToString
                strOut &= vbNewLine & "Database: " & appinfo(0) & " - " & appinfo(1)
                strOut &= vbNewLine & "Matr:" & appinfo(2) & " - " & appinfo(3)
            End If
            strOut &= vbNewLine & "".PadLeft(80, "-") & vbNewLine & vbNewLine & "Error: " & vbNewLine & vbNewLine

            'determino il tipo di errore
            strTmp = strTmp.Substring(0, strTmp.IndexOf(":"))
            ' Exception.ToString starts with the full type name followed by a colon, so the text
            ' before the first colon is cut after its last dot. For example,
            ' "System.Data.SqlClient.SqlException: …" gives "SqlException", and a COM error gives
            ' "COMException (0x80070006)" because the HRESULT sits before the colon. A text
            ' without a colon makes Substring throw into the outer Catch.
            i = strTmp.Length - 1
            Do While i >= 0
                If strTmp.Substring(i, 1) = "." Then
                    strTmp = strTmp.Substring(i + 1)
                    Exit Do
                End If
                i = i - 1
            Loop

            Select Case strTmp
                Case "NTSException", "TargetInvocationException"
                    ' A message already starting with the 12 characters "ATTENZIONE: " becomes the
                    ' whole report and is marked complete, so no header, stack or log entry is
                    ' added.
                    If strMessage.Length > 12 Then
                        If strMessage.Substring(0, 12) = "ATTENZIONE: " Then
                            strOut = strMessage
                            bSetSQLCon = True
                            Exit Select
                        End If
                    End If
                    If strTmp = "TargetInvocationException" Then
                        ' For reflection calls the useful text is in the inner exception, and it
                        ' replaces the message only when it mentions SytaVan.
                        If NTSCStr(Errore.InnerException).ToUpper.IndexOf("SYTAVAN") > -1 Then
                            strMessage = NTSCStr(Errore.InnerException)
                        End If
                    End If


                    ' "###" is the marker this method writes after the call stack. Its presence
                    ' means the message is a report built by an earlier GestError call, so it is
                    ' reformatted rather than wrapped again.
                    i = strMessage.IndexOf("###")
                    If i > -1 Then
                        strRefer = ""
                        i = strMessage.IndexOf("*Reference*:")
                        If i > -1 Then
                            ' The reference block is cut starting 89 characters before
                            ' "*Reference*:", so the blank lines and dashed separator written
                            ' ahead of that marker go with it. The message keeps only the text
                            ' before that block.
                            strRefer = strMessage.Substring(i - 89)
                            strMessage = strMessage.Substring(0, i - 89)
                        End If
                        i = strRefer.IndexOf(" ***")
                        If i > -1 Then
                            ' The four characters of the " ***" terminator are kept, so the block
                            ' ends as it did when first written.
                            strRefer = strRefer.Substring(0, i + 4)
                        End If

                        i = strMessage.IndexOf("###")
                        strOut = strMessage.Substring(0, i) & vbNewLine
                        ' The first frame is skipped by searching for the second " at ", or, in
                        ' traces without one, the second " in ". Substring(i + 3) then drops the
                        ' leading " at".
                        i = Errore.StackTrace.IndexOf(" at ")
                        If i < 0 Then
                            i = Errore.StackTrace.IndexOf(" in ")
                            i = Errore.StackTrace.IndexOf(" in ", i + 1)
                        Else
                            i = Errore.StackTrace.IndexOf(" at ", i + 1)
                        End If
                        ' Line breaks are flattened and each " at " starts a new line, giving one
                        ' frame per line.
                        strMsgOrig = "Call from " & vbNewLine & Errore.StackTrace.Substring(i + 3).Replace(vbNewLine, " ").Replace(" at ", vbNewLine).Trim & "  ###" & vbNewLine
                        ' Each pass removes the text from the first "(" to the first ")", so a
                        ' frame such as "Foo(String s) in X" becomes "Foo in X".
                        i = strMsgOrig.IndexOf("(")
                        Do While i > -1
                            strMsgOrig = strMsgOrig.Substring(0, i) & strMsgOrig.Substring(strMsgOrig.IndexOf(")") + 1)
                            i = strMsgOrig.IndexOf("(")
                        Loop
                        strOut &= strMsgOrig
                        If strRefer <> "" Then
                            strOut &= strRefer
                        End If

                        ' This branch logs and returns early; the Finally block still runs, so any
                        ' display uses strOut as built here.
                        WriteErrorFile(strNomeFileLog, strOut)

                        Return strOut
                    Else
                        strOut &= strMessage
                    End If

                Case "SqlException"
                    Dim moreErr As SqlException = DirectCast(Errore, SqlException)
                    ' 2627 is SQL Server's duplicate-key error. Its wording replaces the header,
                    ' and a duplicate in the dbo.conness table empties the text entirely. Both
                    ' flags keep the stack and reference out, and the log is not written for this
                    ' case.
                    If moreErr.Number = 2627 Then
                        strOut = "ATTENZIONE: Impossibile inserire/modificare il record: nella tabella è già presente un record con la stessa chiave primaria" & vbNewLine & vbNewLine _
                            & "Ulteriori dettagli: " & vbNewLine _
                            & moreErr.Message & vbNewLine & vbNewLine & vbNewLine _
                            & strMoreInformation

                        If moreErr.Message.ToLower.Contains("'dbo.conness'") Then
                            strOut = ""
                        End If
                        bForceMsg = True
                        bSetSQLCon = True
                    ElseIf moreErr.Number = 547 Then
                        ' errore su foreign key
                        If moreErr.Message.ToString.Substring(0, 15).ToUpper.IndexOf("DELETE") > -1 Then
                            ' Error 547 is a constraint conflict. The statement kind is read from
                            ' the first 15 characters: "The DELETE stat" contains DELETE, "The
                            ' UPDATE stat" contains UPDATE, and anything else is treated as an
                            ' insert. A message shorter than 15 characters throws into the outer
                            ' Catch.
                            strOut = "ATTENZIONE: Impossibile cancellare il record: è referenziato in un'altra tabella"
                            bForceMsg = True
                            i = moreErr.Message.IndexOf("table """)
                            If i > -1 Then
                                ' `table "` is seven characters, so the name starts at i + 7 and
                                ' ends at the next double quote; for `table "dbo.T", column` the
                                ' text shown is dbo.T.
                                strOut &= vbNewLine & "(Tabella: " & moreErr.Message.Substring(i + 7, moreErr.Message.IndexOf("""", i + 10) - (i + 7)) & ")"
                            End If
                        Else
                            If moreErr.Message.ToString.Substring(0, 15).ToUpper.IndexOf("UPDATE") > -1 Then
                                strOut = "ATTENZIONE: Impossibile aggiornare il record: "
                            Else
                                strOut = "ATTENZIONE: Impossibile inserire il record: "
                            End If
                            bForceMsg = True
                            i = moreErr.Message.IndexOf(" REFERENCE constraint ")
                            If i > -1 Then
                                i = moreErr.Message.IndexOf("table """)
                                If i > -1 Then
                                    strOut &= vbNewLine & " è richiesto lo stesso dato nella tabella: " & moreErr.Message.Substring(i + 7, moreErr.Message.IndexOf("""", i + 10) - (i + 7)) & ")"
                                Else
                                    strOut &= vbNewLine & moreErr.Message
                                End If
                            Else
                                i = moreErr.Message.IndexOf(" CHECK constraint ")
                                If i > -1 Then
                                    strInfo = ""
                                    ' " CHECK constraint " is 18 characters followed by the
                                    ' opening quote, so i + 19 is the first character of the
                                    ' constraint name, which ends at the next double quote.
                                    i = i + 19
                                    e = moreErr.Message.IndexOf("""", i + 1)
                                    If e > i Then strInfo = moreErr.Message.Substring(i, e - i)
                                    i = moreErr.Message.IndexOf("column '")
                                    ' "column '" is eight characters, so i + 8 points at the
                                    ' column name, which ends at the next single quote. When the
                                    ' phrase is missing, i stays -1 and the raw message is
                                    ' appended instead.
                                    If i > -1 Then i = i + 8
                                    e = moreErr.Message.IndexOf("'", i + 1)
                                    If i > -1 Then
                                        strOut &= "Nella colonna '*" & moreErr.Message.Substring(i, e - i) & "*' è stato inserito un valore non consentito"
                                        bForceMsg = True
                                        If strInfo <> "" Then strOut &= vbNewLine & "(Vincolo *" & strInfo & "*)"
                                    Else
                                        strOut &= vbNewLine & moreErr.Message
                                        If strMoreInformation.Trim <> "" Then strOut &= vbNewLine & vbNewLine & vbNewLine & "More information:" & vbNewLine & strMoreInformation
                                    End If
                                Else
                                    strOut &= vbNewLine & moreErr.Message
                                    If strMoreInformation.Trim <> "" Then strOut &= vbNewLine & vbNewLine & vbNewLine & "More information:" & vbNewLine & strMoreInformation
                                End If
                            End If
                        End If
                        ' Every 547 outcome is final: no stack, reference section or log entry
                        ' follows.
                        bSetSQLCon = True
                    Else
                        ' -2 is the client timeout and 18456 a failed login; these and 1326 get a
                        ' connection hint placed before the raw details.
                        If moreErr.Number = 1326 Or moreErr.Number = -2 Or moreErr.Number = 18456 Then
                            strOut &= "Si è verificato un errore in fase di collegamento con SQL SERVER. Il server potrebbe essere non raggiungibile, USERNAME o PWD errati, oppure il firewall del PC server blocca le connessioni SQL Server client. " & vbNewLine & vbNewLine & "Dettaglio errore: " & vbNewLine
                        End If
                        ' Other SQL errors still get the stack and the log entry, but bForceMsg
                        ' leaves out the reference section.
                        bForceMsg = True
                        strOut &= "SqlException: " & moreErr.Number & "  -  " & moreErr.Message & "  Error number: " & moreErr.ErrorCode
                        If NTSCStr(moreErr.Procedure).Trim <> "" Then
                            strOut &= vbNewLine & "Procedure: " & NTSCStr(moreErr.Procedure).Trim
                        End If
                    End If


                Case "COMException (0x80070006)"
                    bForceMsg = True
                    strMessage &= vbNewLine & " In caso di errore in invio FAX tramite Fax di Windows Xp/2000/2003/Vista l'errore potrebbe essere dovuto ad una non corretta impostazione dell'opzione di registro 'BUSINESS/OPZIONI/FaxServiceMachineXP2003': nel caso cancellare l'opzione e reinserirla. Eventualmente provare ad inviare un fax direttamente dalla stampante/fax che deve essere presente nella cartella delle stampanti "
                    ' The type label comes from the parsing above, so it includes the HRESULT.
                    strOut &= strMessage & "  (error type: " & strTmp & ")"


                Case Else
                    strOut &= strMessage & "  (error type: " & strTmp & ")"
                    ' Failed casts naming SytaVan.CLH or SytaVan.CLF types, matched
                    ' case-insensitively, get a hint about DLLMAP.INI and the custom DLL.
                    If strTmp = "InvalidCastException" AndAlso _
                        (strMessage.IndexOf("SytaVan.CLH", StringComparison.CurrentCultureIgnoreCase) > -1 OrElse strMessage.IndexOf("SytaVan.CLF", StringComparison.CurrentCultureIgnoreCase) > -1) Then
                        strOut &= vbNewLine + vbNewLine + _
                            "L'errore potrebbe essere causato da: " & vbNewLine & _
                            " - Il file DLLMAP.INI non è aggiornato o non è raggiungibile." & vbNewLine & _
                            " - La DLL personalizzata non è presente nella cartella di Business."
                    End If
            End Select
            If Not bSetSQLCon Then
                If strMoreInformation <> "" Then
                    strOut &= vbNewLine & "".PadLeft(80, "-") & vbNewLine & "More informations: " & vbNewLine & strMoreInformation & vbNewLine
                End If
                'In errore da:	
                strOut &= vbNewLine & "".PadLeft(80, "-") & vbNewLine & "Error occurred in :"
                ' Only the stack from the first "sytavan." frame onward is kept
                ' (case-insensitive). Parameter lists are stripped as above, and the text is
                ' closed with the "###" marker that the branch above looks for.
                If Errore.StackTrace.ToLower.IndexOf("sytavan.") > -1 Then
                    strMsgOrig = Errore.StackTrace.Substring(Errore.StackTrace.ToLower.IndexOf("sytavan.")) & "  ###" & vbNewLine
                    i = strMsgOrig.IndexOf("(")
                    Do While i > -1
                        strMsgOrig = strMsgOrig.Substring(0, i) & strMsgOrig.Substring(strMsgOrig.IndexOf(")") + 1)
                        i = strMsgOrig.IndexOf("(")
                    Loop
                    strOut &= " " & vbNewLine & strMsgOrig
                End If

                '>>>>> aggiungo al messaggio il nome del programma e la versione del modulo 
                strInfo = ""
                ' bInError is a shared flag that keeps a nested GestError call, raised while this
                ' block runs, from building its own reference section. It is cleared afterwards
                ' whatever happens.
                If Not bInError And Not bForceMsg Then
                    bInError = True
                    Try
                        strRefer = ""
                        ' GetFileVersion fills strInfo with version text. The section opens with
                        ' "*Reference*:" and closes with " ***", the bounds the "###" branch cuts
                        ' on.
                        GetFileVersion(False, objClasse, objClasse.oapp.serverdir, strInfo)
                        strRefer = vbNewLine & vbNewLine & vbNewLine & "".PadLeft(80, "-") & vbNewLine & "*Reference*:" & vbNewLine & strInfo
                        ' Registry options are listed only in the desktop client. Any failure in
                        ' this block drops the whole reference section, because strRefer is
                        ' appended only at its end.
                        If Not IsWebApp() And Not IsBis() Then
                            Dim dt As New DataTable
                            ' PadRight(4) keeps Substring(4) from throwing on short names. For
                            ' example, "SytaVan.CLE__CZOO" becomes ".CLE__CZOO", which gives
                            ' "__CZOO".
                            objClasse.oApp.oMenu.GetGregOpzioni(objClasse.GetType.ToString.ToUpper.Replace("SYTAVAN", "").PadRight(4).Substring(4), dt)
                            strRefer &= vbNewLine & vbNewLine & vbNewLine & "".PadLeft(80, "-") & vbNewLine & "*Opzioni di registro impostate:" & vbNewLine & "Opzione/dip. ute/dip. az/dip.doc/utente/azienda/tipodoc" & vbNewLine
                            For Each dr As DataRow In dt.Rows
                                ' Each row prints as level1.level2.level3 / dependency flags /
                                ' user / company / document type / property = value, in the order
                                ' of the header line above.
                                strRefer &= NTSCStr(dr("rp_liv1")) & "." & NTSCStr(dr("rp_liv2")) & "." & NTSCStr(dr("rp_liv3")) & " / " & NTSCStr(dr("rd_diput")) & NTSCStr(dr("rd_dipaz")) & NTSCStr(dr("rd_diptdoc")) & "/'" & NTSCStr(dr("rp_idut")) & "' / '" & NTSCStr(dr("rp_idaz")) & "' / '" & NTSCStr(dr("rp_idtdoc")) & "' / " & NTSCStr(dr("rp_nomprop")) & " = '" & NTSCStr(dr("rp_valprop")) & "'" & vbNewLine
                            Next
                            dt.Clear()
                        End If
                        strRefer &= " ***"
                        strOut &= strRefer
                    Catch
                    End Try
                End If
                bInError = False
                ' Only reports not marked complete are logged here.
                WriteErrorFile(strNomeFileLog, strOut)
            End If
        Catch ex As Exception
            ' A failure while building the text keeps whatever was built so far and adds the
            ' original message.
            strOut &= strMessage
        Finally
            If bVisMsgBox Then

                ' A log name containing "BusNetBatch_" means a batch run, where nothing is
                ' displayed.
                If strNomeFileLog.IndexOf("BusNetBatch_") > -1 Then
                    ' in modalità batch non viene mostrato alcun messaggio
                Else
                    ' Web, iOS, Android and Bis hosts do not use the Windows dialog. In Bis with a
                    ' calling object, the text is logged and shown through that object's menu and
                    ' app. In every other case here it is thrown as a new exception, which leaves
                    ' the Finally block.
                    If IsWebApp() Or IOS Or ANDROID Or IsBis() Then

                        If IsBis() And Not objClasse Is Nothing Then
                            ' A grid view reaches its menu and app through its form when it has
                            ' one, otherwise through GetBeMenu.
                            If objClasse.GetType().ToString.ToLower = "sytavan.ntsgridview" Then
                                If objClasse.GridControl.findform Is Nothing Then
                                    objClasse.GetBeMenu.oBusnet_IS.WriteErrorLog(strOut)
                                    objClasse.GetBeMenu.oApp.MsgBoxErr(strOut)
                                Else

                                    objClasse.GridControl.findform.omenu.oBusnet_IS.WriteErrorLog(strOut)
                                    objClasse.GridControl.findform.oApp.MsgBoxErr(strOut)
                                End If
                            Else


                                objClasse.oMenu.oBusnet_IS.WriteErrorLog(strOut)
                                objClasse.oApp.MsgBoxErr(strOut)
                            End If
                        Else
                            Throw New Exception(strOut)
                        End If
                    End If


                    ' For errors from CLE__CZOO.OpenChildGest, only the text between the first two
                    ' asterisks is kept, so "a *b* c" becomes "b".
                    If strOut.IndexOf("CLE__CZOO.OpenChildGest:") > -1 Then
                        i = strOut.IndexOf("*") + 1
                        e = strOut.IndexOf("*", i + 1)
                        strOut = strOut.Substring(i, e - i)
                    End If

                    If Not IOS And Not ANDROID And Not IsBis() Then
                        Dim oOwner As Object = Nothing

                        If Not objClasse Is Nothing Then
                            Try
                                ' Reading IDM_ASSNTS only tests, through late binding, that the
                                ' object exposes it; if it does, the object owns the dialog.
                                Dim iIdm As Integer = objClasse.IDM_ASSNTS
                                oOwner = objClasse
                            Catch ext As Exception

                            End Try
                            ' Otherwise a control's form is tried the same way. If no owner is
                            ' found, the message is shown without an owner window.
                            If oOwner Is Nothing AndAlso TypeOf objClasse Is Control Then
                                Dim oForm As Object = CType(objClasse, Control).FindForm
                                If Not oForm Is Nothing Then
                                    Try
                                        Dim iIdmForm As Integer = oForm.IDM_ASSNTS
                                        oOwner = oForm
                                    Catch ext As Exception

                                    End Try

                                End If
                                oForm = Nothing
                            End If
                        End If

                        ' Mostra ERRORE
                        Call GestError_ShowMessageEx(strOut, oOwner)
                        oOwner = Nothing
                    End If
                End If
            End If

            ' The function value is set to the text as it stands after the display step, so the
            ' asterisk trimming above also applies to it.
            GestError = strOut
        End Try

    End Function

    ''' <summary>
    ''' Shows a report with no owning window, as GestError does when no owner is found.
    ''' </summary>
    Public Shared Sub GestError_ShowMessage(ByVal strOut As String)
        Call GestError_ShowMessageEx(strOut, Nothing)
    End Sub

End Class
