' Checks the product activation key stored in the registry and applies its limits to the
' application, and validates and installs a replacement key read from a .key file. CheckActKey
' reads the key fields, turns each 30-character S/N module string into a bitmask, has a native 32-
' or 64-bit routine validate them, handles the expired and connection-limit results, and finally
' calls oApp.InitActKey. When the key has expired, CheckActKey may call
' AggiornamentoChiaveAutomaticoSeScaduta once and then check again.
' AggiornaChiaveAttivazioneDaFile parses a key file, validates it with CheckActKeyDaFile, stores
' it through oCldMenu, and refreshes the copy kept in the setup folder.
#If Not REMOTE_SERVER Then
Imports System.IO
Imports System.Threading
Imports System.Text

Partial Public Class CLE__MENU

    ''' <summary>
    ''' Returns True once the key is accepted and oApp.InitActKey has run. On failure it returns
    ''' False with strErr set, and nError keeps the native result code. The Do loop runs once, or
    ''' twice when an automatic key update is attempted after an expiry result.
    ''' </summary>
    Private Function CheckActKey(ByVal lRelMajor As Integer, ByVal lRelMinor As Integer, ByVal strProfilo As String, ByRef strErr As String, ByRef nError As Short) As Boolean
        Dim strDtscadenza As String = ""
        Dim strSoloavv As String = "N"
        Dim nMatric As Integer = 0
        Dim strModuli As String = ""
        Dim lNcolli As Integer = 0
        Dim Modul1 As Integer = 0
        Dim Modul2e As Integer = 0
        Dim Modul2 As Integer = 0
        Dim Modul3e As Integer = 0
        Dim Modul3 As Integer = 0
        Dim Modul4e As Integer = 0
        Dim i As Integer = 0
        Dim strNomlic As String = ""
        Dim strParivalic As String = ""
        Dim strAltreopz As String = ""
        Dim strActkeyLic As String = ""
        Dim strModuliExt As String = ""
        Dim strModuliSup As String = ""
        Dim strModuliSupExt As String = ""
        Dim strModuliPtn As String = ""
        Dim strModuliPtnExt As String = ""
        Dim nNcollm As Integer = 0
        Dim nNumute As Integer = 0
        Dim bSoloavv As Boolean = False
        Dim bIswebapp As Boolean = False
        Dim lCodriv As Integer = 0
        Dim strDtscad As New StringBuilder()
        Dim bDemovi As Boolean = False
        Dim nColleff As Integer = 0
        Dim strCkcoll As New StringBuilder()
        Dim nChiaveRivenditore As Integer = 0
        Dim bActkeyvalida As Boolean = False
        Dim bInizializzato As Boolean = False
        Dim strNomRiv As String = ""

        Try
            Do
                strErr = ""

                ' A web app cannot start unless the 'AltreOpzioni' registry value exists, so this
                ' is checked before anything else is read.
                If CLN__STD.IsWebApp() Then
                    If CLN__STD.GetSettingReg("Business", strActKey, "AltreOpzioni", "") = "" Then
                        strErr += oApp.Tr(Me, 130258905831661739, "Programma non avviabile: non ci sono le informazioni nella cartella di registro 'AltreOpzioni'.")
                        Return False
                    End If
                End If

                ' Prepara dati per controllo chiave
                nMatric = CLN__STD.NTSCInt(CLN__STD.GetSettingReg("Business", strActKey, "Matricola", "1"))
                strNomlic = CLN__STD.GetSettingReg("Business", strActKey, "NomeLic", "")
                strParivalic = CLN__STD.GetSettingReg("Business", strActKey, "PartitaIva", "")
                strAltreopz = CLN__STD.GetSettingReg("Business", strActKey, "AltreOpzioni", "")
                strActkeyLic = CLN__STD.GetSettingReg("Business", strActKey, "Actkey", "")
                strNomRiv = (CLN__STD.GetSettingReg("Business", strActKey, "NomeRiv", "")).Trim.ToLower

                ' Each character equal to "S" at zero-based position i adds 2^i to the mask. For
                ' example, "SNS" followed by 27 "N" gives 1 + 4 = 5. Thirty flags fit in an
                ' Integer, since the largest total is 2^30 - 1.
                strModuli = CLN__STD.GetSettingReg("Business", strActKey, "Moduli", "SSSSSSSSSSSSSSSSSSSSSSSSSSSSSS").ToUpper()
                For i = 0 To 29
                    If Mid(strModuli, i + 1, 1) = "S" Then
                        Modul1 = Modul1 + 2 ^ i
                    End If
                Next
                strModuliExt = CLN__STD.GetSettingReg("Business", strActKey, "ModuliExt", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN").ToUpper()
                For i = 0 To 29
                    If Mid(strModuliExt, i + 1, 1) = "S" Then
                        Modul2e = Modul2e + 2 ^ i
                    End If
                Next
                strModuliSup = CLN__STD.GetSettingReg("Business", strActKey, "ModuliSup", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN").ToUpper()
                For i = 0 To 29
                    If Mid(strModuliSup, i + 1, 1) = "S" Then
                        Modul2 = Modul2 + 2 ^ i
                    End If
                Next
                strModuliSupExt = CLN__STD.GetSettingReg("Business", strActKey, "ModuliSupExt", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN").ToUpper()
                For i = 0 To 29
                    If Mid(strModuliSupExt, i + 1, 1) = "S" Then
                        Modul3e = Modul3e + 2 ^ i
                    End If
                Next
                strModuliPtn = CLN__STD.GetSettingReg("Business", strActKey, "ModuliPtn", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN").ToUpper()
                For i = 0 To 29
                    If Mid(strModuliPtn, i + 1, 1) = "S" Then
                        Modul3 = Modul3 + 2 ^ i
                    End If
                Next
                strModuliPtnExt = CLN__STD.GetSettingReg("Business", strActKey, "ModuliPtnExt", "NNNNNNNNNNNNNNNNNNNNNNNNNNNNNN").ToUpper()
                For i = 0 To 29
                    If Mid(strModuliPtnExt, i + 1, 1) = "S" Then
                        Modul4e = Modul4e + 2 ^ i
                    End If
                Next

                ' Imposta o meno il friendly
                CLN__STD.FRIENDLY = False
                ' The 30th ModuliSup flag turns on Friendly mode. This Substring throws when the
                ' string is shorter than 30 characters, and the Catch then wraps the exception.
                If strModuliSup.Substring(29, 1) = "S" Then
                    CLN__STD.FRIENDLY = True
                    oApp.NomeProcedura = "Friendly"
                    CLN__STD.TTL_MSG = "Messaggio da Friendly"
                    oApp.InputMode = "TOUCHBIGCHAR"
                End If

                ' The Substring(29) call above guarantees at least 30 characters here, so PadLeft
                ' changes nothing and index 28 is the 29th flag. The Smart Business Framework
                ' module must be enabled when IsBis is true.
                If CLN__STD.IsBis() And strModuliSup.PadLeft(30).Substring(28, 1).ToUpper() <> "S" Then
                    strErr += oApp.Tr(Me, 130258905831661738, "Programma non avviabile. Modulo 'Smart Business Framework' non abilitato")
                    Return False
                End If

                Dim strPath As String
                If CLN__STD.IsWebApp() Then
                    strPath = oApp.NetDir
                    ' Points the DLL search path at NetDir so the native validation library can be
                    ' loaded. Every exit path resets it, including the Finally block.
                    SetDllDirectory(strPath)
                End If

                ' Pre-sized buffer that the native routine writes into. After a failure it holds
                ' the error text, and after success it holds the expiry date that is parsed below.
                strDtscad.Capacity = 512
                strDtscad.Append("".PadLeft(100))

                ' Controlla la chiave
                If CLN__STD.IsWin64Bit Then
                    bActkeyvalida = IsActKeyValida64(False, strNomlic, strParivalic, nMatric, strModuli, strAltreopz, strActkeyLic, strModuliExt, strModuliSup, strModuliSupExt, strModuliPtn, strModuliPtnExt, nNcollm, bSoloavv, lCodriv, strDtscad, lRelMajor.ToString(), nNumute, bDemovi, nColleff, strCkcoll, bIswebapp, nChiaveRivenditore, oApp.Profilo, nError)
                Else
                    bActkeyvalida = IsActKeyValida32(False, strNomlic, strParivalic, nMatric, strModuli, strAltreopz, strActkeyLic, strModuliExt, strModuliSup, strModuliSupExt, strModuliPtn, strModuliPtnExt, nNcollm, bSoloavv, lCodriv, strDtscad, lRelMajor.ToString(), nNumute, bDemovi, nColleff, strCkcoll, bIswebapp, nChiaveRivenditore, oApp.Profilo, nError)
                End If

                If bActkeyvalida = False Then
                    Dim strNewPath As String = ""
                    SetDllDirectory(strNewPath)

                    ' The native message says "Business". The current procedure name is put in its
                    ' place, and the error code is added after it.
                    strErr = strDtscad.ToString.Replace("Business", oApp.NomeProcedura)
                    strErr += " (Error " + nError.ToString + ")"

                    Return False
                End If

                If CLN__STD.IsWebApp() Then
                    Dim strNewPath As String = ""
                    SetDllDirectory(strNewPath)
                End If

                ' Friendly mode turns expired-key codes 8 and 9 into 7, and code 11 into 10. This
                ' skips the retry, the five-minute wait and the warnings that follow.
                If CLN__STD.FRIENDLY Then
                    If nError = 8 Or nError = 9 Then
                        nError = 7
                    End If
                    If nError = 11 Then
                        nError = 10
                    End If
                Else
                    If nError = 8 Then
                        ' Only one automatic update is tried. bInizializzato stops a second
                        ' attempt, so the loop runs at most twice.
                        If Not bInizializzato AndAlso Me.AggiornamentoChiaveAutomaticoSeScaduta Then
                            bInizializzato = True

                            Continue Do
                        End If

                        If CLN__STD.IsWebApp Then
                            Me.ThrowRemoteEvent(New NTSEventArgs("", "Chiave di attivazione di " & oApp.NomeProcedura & " Scaduta. Premere ENTER ed attendere 5 minuti."))
                        Else
                            If CLN__STD.IsBis Then
                                strErr += "Chiave di attivazione di " & oApp.NomeProcedura & " Scaduta."
                                Return False
                            Else
                                ' On the desktop the user picks between waiting and quitting. Only
                                ' the No answer returns; the other answer falls through to the
                                ' wait.
                                If oApp.MsgBoxInfoYesNo_DefYes("Chiave di attivazione di " & oApp.NomeProcedura & " Scaduta!" & vbNewLine & vbNewLine & _
                                            "Vuoi attendere 5 minuti per accedere?" & vbNewLine & _
                                            " - Si, attendi 5 minuti e accedi a " & oApp.NomeProcedura & "." & vbNewLine & _
                                            " - No, esci immediatamente.") = DialogResult.No Then

                                    Return False
                                End If
                            End If
                        End If

                        ' 300000 ms is the five-minute wait the messages describe. Afterwards the
                        ' check carries on and, code 8 notwithstanding, ends in InitActKey.
                        Thread.Sleep(300000)
                    End If

                    ' Code 9 means expired but still inside the grace period. An automatic update
                    ' is tried once before the warning below is shown.
                    If nError = 9 AndAlso Not bInizializzato AndAlso Me.AggiornamentoChiaveAutomaticoSeScaduta Then
                        bInizializzato = True

                        Continue Do
                    End If
                End If

                Exit Do
            Loop

            If nError = 9 Then
                If CLN__STD.IsWebApp Then
                    ' The deadline shown is the native expiry date plus one calendar month.
                    ' AddMonths clamps the day, so the 31st becomes the last day of a shorter
                    ' month.
                    Me.ThrowRemoteEvent(New NTSEventArgs("MSG_EXCLAMATION", "Chiave di attivazione di " & oApp.NomeProcedura & " già scaduta. Esteso periodo di utilizzo di un mese rispetto alla scadenza posta. Sostituire chiave entro e non oltre " & CLN__STD.NTSCDate(CLN__STD.IntSetDate(strDtscad.ToString)).AddMonths(1).ToShortDateString()))
                Else
                    If CLN__STD.IsBis Then
                        strErr += "Chiave di attivazione di " & oApp.NomeProcedura & " già scaduta. Esteso periodo di utilizzo di un mese rispetto alla scadenza posta. Sostituire chiave entro e non oltre " & CLN__STD.NTSCDate(CLN__STD.IntSetDate(strDtscad.ToString)).AddMonths(1).ToShortDateString()
                    Else
                        oApp.MsgBoxExclamation("Chiave di attivazione di " & oApp.NomeProcedura & " già scaduta. Esteso periodo di utilizzo di un mese rispetto alla scadenza posta. Sostituire chiave entro e non oltre " & CLN__STD.NTSCDate(CLN__STD.IntSetDate(strDtscad.ToString)).AddMonths(1).ToShortDateString())
                    End If
                End If
            End If

            ' Code 11 means no connections are left. Only IsBis returns False here; the web and
            ' desktop paths show the message and go on to return True.
            If nError = 11 Then
                If CLN__STD.IsWebApp Then
                    Me.ThrowRemoteEvent(New NTSEventArgs("", "Chiave di attivazione di " & oApp.NomeProcedura & " non più valida (numero di collegamenti disponibili esaurito). Premere ENTER ed attendere 5 minuti."))
                Else
                    If CLN__STD.IsBis Then
                        strErr += "Chiave di attivazione di " & oApp.NomeProcedura & " non più valida (numero di collegamenti disponibili esaurito)."
                        Return False
                    Else
                        oApp.MsgBoxErr("Chiave di attivazione di " & oApp.NomeProcedura & " non più valida (numero di collegamenti disponibili esaurito). Premere ENTER ed attendere 5 minuti.")
                    End If
                End If
            End If

            If CLN__STD.FRIENDLY Then
                strModuliSup = strModuliSup.Substring(0, 29) + "N"
            End If

            ' The buffer's date text becomes the expiry date handed to InitActKey. strSoloavv is
            ' set to "S" only when the native demo flag is set.
            strDtscadenza = CLN__STD.NTSCDate(CLN__STD.IntSetDate(strDtscad.ToString))
            If bDemovi Then
                strSoloavv = "S"
            End If
            lNcolli = nNumute

            ' A nonzero reseller result from the native routine sets bRive to "S".
            oApp.ActKey.bRive = IIf(nChiaveRivenditore = 0, "N", "S")
            oApp.ActKey.UteFinSOLNONEX = False
            ' UteFinSOLNONEX is true when the trimmed, lower-cased reseller name is empty or
            ' equals the one fixed name compared here.
            If strNomRiv = "" Or strNomRiv = "nts informatica" Then
                oApp.ActKey.UteFinSOLNONEX = True
            End If

            ' Passes the release, connection count, demo flag, expiry, serial number and the six
            ' module bitmasks computed above.
            oApp.InitActKey(lRelMajor, lNcolli, strSoloavv, strDtscadenza, nMatric, "", Modul1, Modul2e, _
                            Modul2, Modul3e, Modul3, Modul4e)

            Return True

        Catch ex As Exception
            ' Every exception is wrapped in an NTSException built by GestError, so callers never
            ' get False for an unexpected error.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        Finally
            ' Runs on every exit path, including the early Returns, so the web-app DLL directory
            ' never stays set.
            If CLN__STD.IsWebApp() Then
                Dim strPath As String = ""
                SetDllDirectory(strPath)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when an update file exists and every key entry in it was applied by
    ''' oCldMenu. A missing folder, no .key file, a rejected entry or any exception gives False.
    ''' </summary>
    Private Function AggiornamentoChiaveAutomaticoSeScaduta() As Boolean
        Try
            Dim strDir As String = My.Application.Info.DirectoryPath & "\UpdateNTSKey"
            If Not Directory.Exists(strDir) Then
                Return False
            End If

            ' Only the first .key file returned is used, and GetFiles does not promise any order.
            Dim oFiles As FileInfo() = New DirectoryInfo(strDir).GetFiles("*.key")
            If oFiles.Length = 0 Then
                Return False
            End If

            Dim fileReader As New StreamReader(oFiles(0).FullName, Encoding.Default)
            Dim strFileContent As String = fileReader.ReadToEnd()
            fileReader.Close()

            ' CRLF pairs are changed to "§" first so the text can be split on one character.
            For Each strLine As String In strFileContent.Replace(vbCrLf, "§").Split(CChar("§"))
                If Not strLine.Trim = "" And Not strLine.StartsWith("[KeyVersion") Then
                    ' Each line has the form "name"="value". Only the text between the first and
                    ' second '=' is kept as the value. A line with no '=' throws, and the Catch
                    ' turns that into False.
                    Dim keyName As String = strLine.Split(CChar("="))(0).Trim
                    Dim keyValue As String = strLine.Split(CChar("="))(1).Trim

                    ' Drops the first and last characters, which are the surrounding quotes.
                    keyName = keyName.Substring(1, keyName.Length - 2)
                    keyValue = keyValue.Substring(1, keyValue.Length - 2)

                    ' Doubled quotes inside a value are reduced to one quote. For example, "A
                    ' ""B""" becomes A "B".
                    keyName = keyName.Replace("""""", """").Trim
                    keyValue = keyValue.Replace("""""", """").Trim

                    ' Applies each entry as it is read, under strActKey. Processing stops at the
                    ' first entry that is rejected.
                    If Not oCldMenu.AggiornaChiaveInAutomaticoSeScaduta(keyValue, keyName, strActKey) Then
                        Return False
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Steps run in a fixed order: parse the file, validate it natively, store it through oCldMenu,
    ''' then refresh the setup-folder copy. The last step's result is ignored.
    ''' </summary>
    Public Function AggiornaChiaveAttivazioneDaFile(strNomeFile As String) As Boolean
        Try
            If Not File.Exists(strNomeFile) Then
                Return False
            End If

            Dim fileReader As New StreamReader(strNomeFile, Encoding.UTF8)
            Dim strFileContent As String = fileReader.ReadToEnd()
            fileReader.Close()

            ' Names are compared without regard to case, so "matricola" finds "Matricola". A
            ' repeated name makes Add throw, which goes to the Catch.
            Dim dicKey As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

            ' CChar(vbCrLf) takes only the carriage return. The line feed that follows is left on
            ' the next line and is removed by the Trim calls on name and value.
            For Each strLine As String In strFileContent.Split(CChar(vbCrLf))
                If Not strLine.Trim = "" AndAlso Not strLine.StartsWith("[KeyVersion") Then
                    Dim keyName As String = strLine.Split(CChar("="))(0).Trim
                    Dim keyValue As String = strLine.Split(CChar("="))(1).Trim

                    keyName = keyName.Substring(1, keyName.Length - 2)
                    keyValue = keyValue.Substring(1, keyValue.Length - 2)

                    keyName = keyName.Replace("""""", """").Trim
                    keyValue = keyValue.Replace("""""", """").Trim

                    dicKey.Add(keyName, keyValue)
                End If
            Next

            If Not CheckActKeyDaFile(dicKey) Then Return False

            If Not oCldMenu.AggiornaChiaveDaFile(dicKey) Then Return False
            ' The "Matricola" entry must exist, because CheckActKeyDaFile has already read it.
            AggiornaBusAggSetup(strNomeFile, dicKey("Matricola"))

            Return True
        Catch ex As Exception
            ' GestErrorCallThrow decides whether the error is rethrown or sent as a remote event
            ' with False returned.
            If CLN__STD.GestErrorCallThrow() Then
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False)))
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Only replaces a copy that already exists: "Chiave attivazione &lt;serial&gt;.key" in the
    ''' Setup subfolder of the registered BusAggDir. The new file is never copied there when no copy
    ''' exists yet.
    ''' </summary>
    Public Function AggiornaBusAggSetup(strFile As String, strMatricola As String) As Boolean
        Try
            Dim strPath As String
            ' The default value is a single space, so a missing setting gives " \Setup\", and the
            ' Exists check on that path decides the result.
            strPath = CLN__STD.GetSettingReg("Business", oApp.Profilo & "\Busagg", "BusAggDir", " ")
            strPath &= "\Setup\"
            If Not System.IO.Directory.Exists(strPath) Then Return False

            Dim strFn As String = "Chiave attivazione " & strMatricola & ".key"
            If Not System.IO.File.Exists(strPath + strFn) Then Return False

            ' The old file is deleted first because File.Copy without overwrite throws when the
            ' target exists.
            System.IO.File.Delete(strPath + strFn)
            System.IO.File.Copy(strFile, strPath + strFn)

            Return True
        Catch ex As Exception
            If CLN__STD.GestErrorCallThrow() Then
                Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False)))
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the same native validation as CheckActKey, but on values from the parsed file and with
    ''' oApp.BUSNET_VERSION as the release. Every failure is reported through a remote event rather
    ''' than strErr.
    ''' </summary>
    Private Function CheckActKeyDaFile(dicKey As Dictionary(Of String, String)) As Boolean
        Dim strNomlic As String = ""
        Dim strParivalic As String = ""
        Dim strAltreopz As String = ""
        Dim strActkeyLic As String = ""
        Dim nMatric As Integer = 0
        Dim bSoloavv As Boolean = False
        Dim lCodriv As Integer = 0
        Dim strDtscad As New StringBuilder()
        Dim nNcollm As Integer = 0
        Dim nNumute As Integer = 0
        Dim strCkcoll As New StringBuilder()
        Dim nColleff As Integer = 0
        Dim strModuli As String = ""
        Dim strModuliExt As String = ""
        Dim strModuliSup As String = ""
        Dim strModuliSupExt As String = ""
        Dim strModuliPtn As String = ""
        Dim strModuliPtnExt As String = ""
        Dim bIswebapp As Boolean = False
        Dim bDemovi As Boolean = False
        Dim nChiaveRivenditore As Integer = 0
        Dim bActkeyvalida As Boolean = False
        Dim nError As Integer

        Try
            ' Each of these lookups throws when its entry is missing from the file. The Catch then
            ' rethrows the error as an NTSException.
            nMatric = CLN__STD.NTSCInt(dicKey("Matricola"))
            strNomlic = dicKey("NomeLic")
            strParivalic = dicKey("PartitaIva")
            strAltreopz = dicKey("AltreOpzioni")
            strActkeyLic = dicKey("Actkey")
            strModuli = dicKey("Moduli")
            strModuliExt = dicKey("ModuliExt")
            strModuliSup = dicKey("ModuliSup")
            strModuliSupExt = dicKey("ModuliSupExt")
            strModuliPtn = dicKey("ModuliPtn")
            strModuliPtnExt = dicKey("ModuliPtnExt")

            strDtscad.Capacity = 512
            strDtscad.Append("".PadLeft(100))

            ' Controlla la chiave
            If CLN__STD.IsWin64Bit Then
                bActkeyvalida = IsActKeyValida64(False, strNomlic, strParivalic, nMatric, strModuli, strAltreopz, strActkeyLic, strModuliExt, strModuliSup, strModuliSupExt, strModuliPtn, strModuliPtnExt, nNcollm, bSoloavv, lCodriv, strDtscad, oApp.BUSNET_VERSION, nNumute, bDemovi, nColleff, strCkcoll, bIswebapp, nChiaveRivenditore, oApp.Profilo, nError)
            Else
                bActkeyvalida = IsActKeyValida32(False, strNomlic, strParivalic, nMatric, strModuli, strAltreopz, strActkeyLic, strModuliExt, strModuliSup, strModuliSupExt, strModuliPtn, strModuliPtnExt, nNcollm, bSoloavv, lCodriv, strDtscad, oApp.BUSNET_VERSION, nNumute, bDemovi, nColleff, strCkcoll, bIswebapp, nChiaveRivenditore, oApp.Profilo, nError)
            End If

            ' Code 2 counts as invalid even when the native routine returned True.
            If nError = 2 Then
                bActkeyvalida = False
            End If

            If bActkeyvalida = False Then
                ' Codes without a Case here, such as 0, 8, 9 and 11, return False with no message.
                Select Case nError
                    Case 1
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325818288855, "Non ammesso numero release in formato diverso da M.mm o MM.mm  (M=major, m=minor).")))
                    Case 2
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325802558103, "Algoritmo di verifica chiave di attivazione non abilitato per chiavi di questa versione.")))
                    Case 3
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325787784838, "Release di chiave di attivazione non valida con questa versione di Business.")))
                    Case 4
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325772411594, "Componente WISRV non installato : necessario per verifica presenza dispositivo Webidentity (Creation 'WISrvLib.WebIdSrv' Failed).")))
                    Case 5
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325720341923, "Chiave non corretta.")))
                    Case 6
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325756871693, "Chiave hardware non inserita.")))
                    Case 7
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325706994268, "Chiave di attivazione di Business Scaduta.")))
                    Case 10
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325693953893, "Chiave di attivazione di Business non più valida (numero di collegamenti disponibili esaurito).")))
                    Case 12
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325674047364, "Uno o più elementi della chiave di attivazione di Business non sono presenti.")))
                    Case 13
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325659909105, "Chiave di attivazione di Business non valida (voce 'AltreOpzioni' non valida).")))
                    Case 14
                        Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325643123916, "Chiave di attivazione di Business non valida.")))
                End Select

                Return False
            End If

            ' The key passed validation but has expired with no grace period, so it is not
            ' installed.
            If nError = 8 Then
                Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325625335286, "Chiave di attivazione scaduta!")))
                Return False
            End If

            ' Code 9 only warns and still returns True. The text between the '|' characters is the
            ' deadline, one month after the expiry date.
            If nError = 9 Then
                Me.ThrowRemoteEvent(New NTSEventArgs("MSG_EXCLAMATION", oApp.Tr(Me, 131175325600475331, "Chiave di attivazione scaduta. Esteso periodo di utilizzo di un mese rispetto alla scadenza posta. Sostituire chiave entro e non oltre |" & CLN__STD.NTSCDate(CLN__STD.IntSetDate(strDtscad.ToString)).AddMonths(1).ToShortDateString() & "|")))
            ElseIf nError = 11 Then
                ' A key whose connections are used up is rejected.
                Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 131175325566439778, "Chiave di attivazione non più valida (numero di collegamenti disponibili esaurito). Premere ENTER ed attendere 5 minuti.")))
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
End Class
#End If
