' Exposes menu-level operations that mostly forward to the data object oCldMenu. Every method
' catches exceptions the same way: it throws an NTSException when GestErrorCallThrow is set, and
' otherwise raises a remote event and falls through to the return type's default value. Beyond the
' pass-throughs, it resolves program descriptions with a fallback key, builds log labels and fills
' a user list with display columns. It also runs the temporary-password flow: GeneraInviaPwdTmp
' checks the operator, GeneraPwdTmp creates and stores the password, and InviaPwdTmp mails it
' using the first GDPRCONF row through the lazily created oCleWmai object.
Option Strict Off
Option Explicit On

Imports SytaVan.CLN__STD
Imports SytaVan.CLNException
Partial Public Class CLE__MENU

    ''' <summary>
    ''' Stores the position against this machine's name from CpuGetPcName. On the non-throwing error
    ''' path the function returns False, the Boolean default.
    ''' </summary>
    Public Overridable Function IS_UpdateGpsPosition(ByVal strPosition As String) As Boolean
        Try
            Return oCldMenu.IS_UpdateGpsPosition(CpuGetPcName(), strPosition)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function


    Public Overridable Function GetDescrProgr(ByVal strServer As String, ByVal strClasse As String) As String
        Dim strDescrProg As String = ""
        Try
            strDescrProg = oCldMenu.GetDescrProgr(strServer, strClasse)
            If strDescrProg = "" Then
                ' Fallback key built from the server name minus its first two characters:
                ' "BEXXMENU" gives "BSXXMENU" and "CLSXXMENU". PadRight(2) keeps Substring(2) from
                ' throwing on shorter input, so "B" yields just "BS" and "CLS".
                strDescrProg = oCldMenu.GetDescrProgr("BS" & strServer.PadRight(2).Substring(2), "CLS" & strServer.PadRight(2).Substring(2))
            End If
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
        ' Empty when both lookups find nothing or when an error was reported without throwing.
        Return strDescrProg
    End Function


    ''' <summary>
    ''' nRecAffected and dttTmp are ByRef, so the data layer's results reach the caller through
    ''' them.
    ''' </summary>
    Public Overridable Function IS_ExecQuery(ByVal strDitta As String, ByVal strQuery As String, ByRef nRecAffected As Integer, ByRef dttTmp As DataTable) As Boolean
        Try
            Return oCldMenu.IS_ExecQuery(strDitta, strQuery, nRecAffected, dttTmp)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function


    ''' <summary>
    ''' Direct pass-through to the data layer, which returns False on the non-throwing error path.
    ''' </summary>
    Public Overridable Function BusinessUpLeggiUtenti() As Boolean
        Try
            Return oCldMenu.BusinessUpLeggiUtenti()
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through pattern, keyed by the operator name.
    ''' </summary>
    Public Overridable Function BusinessUpAggiornaStatoUtente(ByVal strOpNome As String) As Boolean
        Try
            Return oCldMenu.BusinessUpAggiornaStatoUtente(strOpNome)
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function


    ''' <summary>
    ''' Builds a readable label for logging, looking up the description only when the caller passed
    ''' none.
    ''' </summary>
    Public Overridable Function DescrizioneProgrammaPerLog(ByVal strServer As String, ByVal strNomeFile As String, ByVal strClasse As String, ByVal lIstanza As Integer, ByVal strDesProgramma As String) As String
        Try
            Dim strLog As String
            If strDesProgramma = "" Then
                ' A server name starting with "BS", in any case, is used directly as the lookup
                ' key. Any other name uses the file name, with the same two-character fallback as
                ' GetDescrProgr.
                If strServer.StartsWith("BS", StringComparison.CurrentCultureIgnoreCase) Then
                    ' versione obsoleta non type sepex
                    strDesProgramma = oCldMenu.GetDescrProgr(strServer, strClasse)
                Else
                    ' versione nuova type sepex
                    strDesProgramma = oCldMenu.GetDescrProgr(strNomeFile, strClasse)
                    If strDesProgramma = "" Then
                        strDesProgramma = oCldMenu.GetDescrProgr("BS" & strNomeFile.PadRight(2).Substring(2), "CLS" & strNomeFile.PadRight(2).Substring(2))
                    End If
                End If
            End If
            strLog = ""
            ' The blank test uses the trimmed text, but the description is inserted untrimmed.
            ' With description "Menu", file "BEXXMENU", class "CLEXXMENU" and instance 2, the
            ' result is "'Menu' - BEXXMENU.CLEXXMENU (2)".
            If strDesProgramma.Trim <> "" Then strLog = strLog & "'" & strDesProgramma & "' - "
            strLog = strLog & strNomeFile
            If strClasse <> "" Then
                strLog = strLog & "." & strClasse
            End If
            ' Instance numbers of 1 or less add no suffix.
            If lIstanza > 1 Then
                strLog = strLog & " (" & lIstanza & ")"
            End If
            Return strLog
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    Public Overridable Function GeneraInviaPwdTmp(ByVal strOperat As String, ByRef strError As String) As Boolean
        Dim strPwdTmp As String
        Try
            ' The checked name replaces the input, and an empty result means the operator was
            ' rejected.
            strOperat = oCldMenu.VerificaNomeOperatore(strOperat)
            If strOperat = "" Then
                strError = oApp.Tr(Me, 131679336098163564L, "Operatore non valido.")
                Return False
            End If


            strPwdTmp = GeneraPwdTmp(strOperat)
            ' An empty password comes only from GeneraPwdTmp's non-throwing error path, and
            ' strError is left untouched in that case.
            If strPwdTmp = "" Then Return False

            ' The password is already saved before mailing, so a failed send still leaves the new
            ' temporary password stored. The generic message covers send failures that set no
            ' text.
            If InviaPwdTmp(strOperat, strPwdTmp, strError) = False Then
                If strError.Trim = "" Then
                    strError = oApp.Tr(Me, 131679328447431970L, "Invio e-mail non riuscito. Contattare l'amministrazione.")
                End If
                Return False
            End If

            Return True
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    Public Overridable Function GeneraPwdTmp(ByVal strOperat As String) As String
        Dim strPwdTmp As String = ""
        Try
            Dim strNewPwd As String
            ' The plain eight-character password is kept in strPwdTmp so that it can be mailed.
            strPwdTmp = GeneraPasswordTemporanea(8)

            Dim dstImpGdpr As System.Data.DataSet
            dstImpGdpr = Nothing
            oCldMenu.LeggiTabellaSemplice("", "GDPRCONF", dstImpGdpr)

            ' Only the stored copy changes. When gd_attivagdpr is "S", it is encoded one-way using
            ' the operator name, while the caller still gets the plain text.
            strNewPwd = strPwdTmp
            If CLN__STD.NTSCStr(dstImpGdpr.Tables("GDPRCONF").Rows(0)("gd_attivagdpr")) = "S" Then
                strNewPwd = CLN__STD.CodificaPasswordOneWay(strOperat, strNewPwd)
            End If
            oCldMenu.ScriviPasswordTemporanea(strOperat, strNewPwd)

            Return strPwdTmp
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
        Return ""
    End Function

    Public Overridable Function InviaPwdTmp(ByVal strOperat As String, ByVal strPwdTmp As String, ByRef strError As String) As Boolean
        Dim dttOperat As New DataTable
        Dim blConnesso As Boolean = False
        Try
            ' Loads the operator record into dttOperat, and zero rows means the operator does not
            ' exist.
            oCldMenu.ValCodiceDb(strOperat, "", "OPERAT", "S", "", dttOperat, "", "", "")
            If dttOperat.Rows.Count = 0 Then
                strError = oApp.Tr(Me, 131679322945146989L, "Operatore non valido")
                Return False
            End If

            ' OpSuMail may hold several addresses separated by ";", which are split further down.
            If CLN__STD.NTSCStr(dttOperat.Rows(0)("OpSuMail")).Trim = "" Then
                strError = oApp.Tr(Me, 131679323135380924L, "Indirizzo e-mail non configurato.")
                Return False
            End If

            Dim dstImpGdpr As System.Data.DataSet
            dstImpGdpr = Nothing
            oCldMenu.LeggiTabellaSemplice("", "GDPRCONF", dstImpGdpr)
            Dim rowImpGdpr As DataRow = dstImpGdpr.Tables("GDPRCONF").Rows(0)
            ' Only "N" disables the feature, so a blank or any other value lets it proceed.
            If CLN__STD.NTSCStr(rowImpGdpr("gd_resetpwdlogin")) = "N" Then
                strError = oApp.Tr(Me, 131679359433427303L, "Funzionalità non abilitata.")
                Return False
            End If

            InitWmai()
            ' Security is requested only when gd_securitysmtp is "S". A connection failure returns
            ' False with no strError, so the caller's generic message is used.
            If Not oCleWmai.Connessione( _
            CLN__STD.NTSCStr(rowImpGdpr("gd_serversmtp")) _
            , CLN__STD.NTSCInt(rowImpGdpr("gd_portasmtp")) _
            , CLN__STD.NTSCStr(rowImpGdpr("gd_securitysmtp")) = "S") Then
                Return False
            End If
            ' Tracks the open connection so that the catch block disconnects only when one exists.
            blConnesso = True
            Dim strUser As String = ""
            ' The login user falls back to the sender address gd_email when gd_usermail is blank.
            If CLN__STD.NTSCStr(rowImpGdpr("gd_usermail")).Trim <> "" Then
                strUser = CLN__STD.NTSCStr(rowImpGdpr("gd_usermail"))
            Else
                strUser = CLN__STD.NTSCStr(rowImpGdpr("gd_email"))
            End If
            If Not oCleWmai.Login(strUser, CLN__STD.NTSCStr(rowImpGdpr("gd_pwdmail"))) Then
                blConnesso = False
                oCleWmai.Disconnessione()
                Return False
            End If

            ' "a@x;b@y" becomes two recipients, while the To header repeats the raw string.
            Dim strTo() As String = CLN__STD.NTSCStr(dttOperat.Rows(0)("OpSuMail")).Split(";"c)
            Dim strContenuto As String
            Dim strBody As String
            ' The HTML body shows the operator name between pipes and the password in bold, using
            ' translated text.
            strBody = "<html>" & vbCrLf & _
            " <body>" & vbCrLf & _
            "	  <font face='verdana'>" & vbCrLf & _
            "		  <div>" & oApp.Tr(Me, 131679302557672214L, "Questa e-mail è stata inviata perchè è stata generata una password temporanea per l'accesso a Business con l'operatore |" & strOperat & "|") & ".</div>	" & vbCrLf & _
            " 		<br />" & vbCrLf & _
            "	  	<div>" & oApp.Tr(Me, 131679302538470573L, "La password temporanea è:") & " <b>" & strPwdTmp & "</b></div>" & vbCrLf & _
            "		  <br />" & vbCrLf & _
            " 		<div>" & oApp.Tr(Me, 131679302524233220L, "Cosa fare adesso?") & "</div>" & vbCrLf & _
            "	  	<ul>" & vbCrLf & _
            "		  	<li>" & oApp.Tr(Me, 131679302509513390L, "La password temporanea può essere usata al prossimo login, dove verrà chiesto di cambiarla con una nuova password.") & "</li>" & vbCrLf & _
            "			  <li>" & oApp.Tr(Me, 131679302495110766L, "Se si dispone della vecchia password è possibile ignorare questa e-mail ed accedere normalmente a Business") & "</li>" & vbCrLf & _
            " 		</ul>" & vbCrLf & _
            "	  	<br />" & vbCrLf & _
            "		  <div>" & oApp.Tr(Me, 131679302479265549L, "Saluti,") & "</div>" & vbCrLf & _
            "	  </font>" & vbCrLf & _
            " </body>" & vbCrLf & _
            "</html>"
            ' The time uses "." and then replaces it with ":", so the output does not depend on
            ' the culture's time separator. The en-GB culture keeps day and month names in
            ' English. The offset drops the colon, so "+05:30" becomes "+0530".
            Dim dtNow As Date = Now
            ' Assembles the raw message: headers, one blank line, then the body. The Message-ID is
            ' made from current time parts plus the length of the current user's name.
            strContenuto = "Content-class: urn:content-classes:message " & vbCrLf & _
            "MIME-Version: 1.0 " & vbCrLf & _
            "From: <" & CLN__STD.NTSCStr(rowImpGdpr("gd_email")) & "> " & vbCrLf & _
            "Date: " & dtNow.ToString("ddd, dd MMM yyyy", New System.Globalization.CultureInfo("en-GB")) & " " & dtNow.ToString("HH.mm.ss").Replace("."c, ":"c) & " " & dtNow.ToString("zzz").Replace(":", "") & _
            vbCrLf & "Message-ID: <" & Now.Minute.ToString & Now.DayOfYear.ToString & Now.Hour.ToString & Now.Millisecond.ToString & oApp.User.Nome.Length.ToString & Now.Second.ToString & "@mailer.example> " & vbCrLf & _
            "To: " & CLN__STD.NTSCStr(dttOperat.Rows(0)("OpSuMail")) & vbCrLf & _
            "Subject: Recupero password Business " & vbCrLf & _
            "Content-Type: text/html; charset=""UTF-8""" & vbCrLf & vbCrLf & strBody & vbCrLf & vbCrLf

            ' The sender is gd_email, and a failed send disconnects before returning False.
            If Not oCleWmai.InviaEmail(strTo, Nothing, Nothing, CLN__STD.NTSCStr(rowImpGdpr("gd_email")), strContenuto) Then
                blConnesso = False
                oCleWmai.Disconnessione()
                Return False
            End If
            ' The flag is cleared before disconnecting, so an exception inside Disconnessione does
            ' not make the catch block disconnect a second time.
            blConnesso = False
            oCleWmai.Disconnessione()
            rowImpGdpr = Nothing
            Return True
        Catch Err As Exception
            If blConnesso Then oCleWmai.Disconnessione()
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    '------------------------------------------------------------------------------
    ' Procedure          :  InitWmai 
    ' Scopo              :  Inizializza dll BEXXWMAI posta elettronica

    Private Function InitWmai() As Boolean

        Dim strErr As String = ""
        Try
            ' oCleWmai is created once and then reused on later calls.
            If oCleWmai Is Nothing = False Then
                Return True
            End If
            ' Loads the mail component into oCleWmai from the server and network directories, and
            ' reports a failure with its error text through a remote event.
            If Not CLN__STD.NTSIstanziaDll(oApp.ServerDir, oApp.NetDir, "BE__MENU", "BEXXWMAI", oCleWmai, strErr, False, "", "") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128480830865991500L, "ERRORE in fase di istanziazione Dll:") & vbCrLf & strErr))
                Return False
            End If
            ' The component must be initialised with oApp before Connessione or Login is called.
            oCleWmai.Init(oApp, Nothing, Nothing, "", False, "", "")
            Return True
        Catch Err As Exception
            If CLN__STD.GestErrorCallThrow() Then Throw New NTSException(CLN__STD.GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    Public Overridable Function CaricaUtentiFiduciari() As DataTable
        Dim dttUtFid As DataTable
        Try
            Dim strUtenteFid As String = oApp.User.Nome
            ' A configured fiduciary operator replaces the logged-in user name as the lookup key.
            If oApp.User.OperatoreFiduciario.Trim <> "" Then
                strUtenteFid = oApp.User.OperatoreFiduciario
            End If
            dttUtFid = oCldMenu.CaricaUtentiFiduciari(strUtenteFid)
            ' cod holds the plain operator name, and val holds the text shown to the user.
            dttUtFid.Columns.Add("val", GetType(String))
            dttUtFid.Columns.Add("cod", GetType(String))
            Dim rowUtenteFid As DataRow
            For Each rowUtenteFid In dttUtFid.Rows
                rowUtenteFid("cod") = rowUtenteFid("opnome")
                rowUtenteFid("val") = rowUtenteFid("opnome")
                ' With opnome "OP1", opdescont "Sales " and opdescont2 "North", val becomes "OP1 -
                ' Sales North". When both descriptions are blank, val stays "OP1".
                If CLN__STD.NTSCStr(rowUtenteFid("opdescont")).Trim = "" AndAlso CLN__STD.NTSCStr(rowUtenteFid("opdescont2")).Trim = "" Then
                Else
                    rowUtenteFid("val") = CLN__STD.NTSCStr(rowUtenteFid("val")) & " - " & (CLN__STD.NTSCStr(rowUtenteFid("opdescont")).Trim & " " & CLN__STD.NTSCStr(rowUtenteFid("opdescont2")).Trim).Trim
                End If
            Next
            ' Marks the filled columns as unchanged, so that later change tracking on this table
            ' sees only edits made after loading.
            dttUtFid.AcceptChanges()
            Return dttUtFid
        Catch Err As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(Err, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(Err, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function
End Class
