' Handles menu startup and background bookkeeping. ThreadProcess is a background worker with the
' shape of a state callback: it reports statistics, clears stale report temp files once, sends the
' list of open child masks and passes on any server message through a temp file and a remote
' event. Start resets the shared data cache and checks the company default. It then builds six
' module bitmasks by matching the per-company "S" flags from LegModuli against the masks bought on
' the activation key, and hands them to InitModuliAziendaDitt. The ModuliXxxDittaDitt functions
' rebuild the same masks for one company from LegInstDitt cod/val rows, and CheckBackup picks
' alert thresholds for CheckBackupGetInfo.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Collections
Imports System.Data.OleDb
Imports SytaVan.CLN__STD


Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Imports System.Linq

Imports System.Xml
Imports System.Web

Partial Public Class CLE__MENU

    '>--- Variabili Private Globali e Pubbliche ---------------------------------------
    '------- dichiarare qui solo le variabili non esposte nelle properties -----------
    '--------------------------------------------------------------------------------

    '--- TEMP ---
    '--- TEMP ---

#Region " Methods "

    ''' <summary>
    ''' Background step whose errors are never thrown to the caller. Every exception is turned into
    ''' a remote event through GestError, so a failure here does not end the thread that runs it.
    ''' </summary>
    Public Sub ThreadProcess(ByVal [state] As Object)
        Dim listChildOpen As ArrayList = Nothing
        Dim indexChildOpen As Integer = 0
        Dim strListInstance As String = ""
        Dim strMsgRisp As String = ""
        Dim strEsito As String = ""

        Dim strTempPathOld As String = ""
        Dim strFileOld As String
        Dim listFileOld() As String

        Dim strFileMsgLogFiling As String

        Try
            SendStat()

            ' The flag is set before the cleanup runs, so the temp folder is scanned at most once
            ' per instance, even if the scan fails part way through.
            If Not bClearCrpeFile Then
                bClearCrpeFile = True

                'Rimuove tutti i file ~cpe*.tmp più vecchi di 1 giorno
                Try
                    ' Creation time is compared with now minus one day. A file created 25 hours
                    ' ago is deleted, and one created 23 hours ago stays. Any error, such as a
                    ' file locked by another process, is swallowed so that cleanup never stops the
                    ' rest of the step.
                    strTempPathOld = System.IO.Path.GetTempPath
                    listFileOld = Directory.GetFiles(strTempPathOld, "~cpe*.tmp")
                    For Each strFileOld In listFileOld
                        If File.GetCreationTime(strFileOld) < DateTime.Now.AddDays(-1) Then
                            File.Delete(strFileOld)
                        End If
                    Next

                    ' Rimuove tutti i file *}.rpt più vecchi di 1 giorno nel TEMP dir (li crea TBGen).
                    listFileOld = Directory.GetFiles(strTempPathOld, "*}.rpt")
                    For Each strFileOld In listFileOld
                        If File.GetCreationTime(strFileOld) < DateTime.Now.AddDays(-1) Then
                            File.Delete(strFileOld)
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If

            If oCld.GetNChildOpen Then

                ' GetChildsOpen fills listChildOpen only when it returns True. If it returns
                ' False, strListInstance stays empty and an empty list is sent on.
                If oCld.GetChildsOpen(listChildOpen) Then

                    'Ciclo per costruire la lista delle maschere aperte
                    For indexChildOpen = 0 To listChildOpen.Count - 1
                        ' Each name is followed by "; ", so the open masks A and B give "A; B; ".
                        ' The two-character trim below turns this into "A; B".
                        strListInstance = strListInstance & listChildOpen.Item(indexChildOpen).ToString() & "; "
                    Next
                    If strListInstance <> "" Then
                        strListInstance = strListInstance.Substring(0, strListInstance.Length - 2)
                    End If
                End If

            End If

            ' On mobile targets the connection context is not updated and no message is relayed.
            ' Only the statistics and the temp cleanup above run there.
            If IOS Or ANDROID Then
            Else

                'Costruisce l'xml per il Context di ConnID e UserID con il nome della postazione di lavoro e i 2 nomi di istanza del Menu (se ci sono), poi invoca il metodo AggPrcConness che nella chiamata a AppContain corrispondente assegna tali dati Comuni all'xml (che verrà serializzato su file) che costituisce l'Context degli utenti stessi.
                oCldMenu2.AggPrcConness(oApp, CpuGetPcName, strListInstance, strMsgRisp, strEsito)

                If strEsito = "S" Then
                End If

                ' A message is relayed only to interactive sessions. Batch runs skip it, because
                ' nothing would read the file.
                If strMsgRisp.Trim <> "" And Not oApp.Batch Then

                    ' The file name uses the process id, so each process writes its own file.
                    ' Opening with append False overwrites the text from the previous run.
                    strFileMsgLogFiling = Path.GetTempPath() & "Th2_" & Process.GetCurrentProcess.Id & ".txt"

                    Dim objStream As New System.IO.StreamWriter(strFileMsgLogFiling, False)
                    ' The server separates its message parts with "|". Each separator becomes a
                    ' blank line, so "A|B" is written as A, an empty line, then B, after the fixed
                    ' heading.
                    objStream.Write("Messaggio da Business NET:" + ControlChars.NewLine + ControlChars.NewLine + strMsgRisp.Replace("|", ControlChars.NewLine + ControlChars.NewLine))
                    objStream.Close()
                    ' Only the file path travels in the event, after the "*MSG*: " marker. The
                    ' receiver must read the file to show the text.
                    ThrowRemoteEvent(New NTSEventArgs("ThreadProcess", "*MSG*: " & strFileMsgLogFiling))
                End If
            End If


        Catch ex As Exception
            ThrowRemoteEvent(New NTSEventArgs("ThreadProcess", GestError(ex, Me, "Error in ThreadProcess", oApp.InfoError, "", False)))
        End Try

    End Sub

    ''' <summary>
    ''' Returns True on success. strError may hold a warning that the caller must confirm, while the
    ''' function still returns True. Any failure is rethrown as NTSException.
    ''' </summary>
    Public Overloads Function Start(ByRef strError As String) As Boolean

        Dim dtMod As DataTable

        Dim iMod As Integer
        Dim strValuta As String

        Dim strMsgRisp As String = ""

        Try
            'Azzera il Counter al momento del Login per la misura del tempo di reazione della postazione
            SBSLog("C", "")

            'Azzera data cache
            oApp.dtDSSharedDate = NTSCDate("")
            ' The shared DataSet is emptied and its date reset before the timer handler is called
            ' directly with Nothing arguments. This makes a login start from an empty cache, not
            ' from data kept by an earlier session.
            oApp.DSShared.Tables.Clear()
            timerDSCache_Elapsed(Nothing, Nothing)

            'Recupera componenti LICENZA
            If Not oCldMenu.IsDbMultiDitta(strMsgRisp) Then
                'Il controllo su strMsgRisp.ToUpper: il database solo vuoto può avere già una ditta introdotta ma senza moduli. 
                'Questa verifica non deve scattare appena si crea il database.
                If oCldMenu.GetDefCodditt().ToUpper <> strMsgRisp.ToUpper And strMsgRisp.ToUpper <> "" Then
                    strError = oApp.Tr(Me, 127792278881718750, "ATTENZIONE:" & vbCrLf _
                     & "Il database selezionato contiene una unica ditta, ma il default per il campo |'codditt'| " & vbCrLf _
                     & "sulle tabelle per ditta non è uguale (come dovrebbe obbligatoriamente essere) " & vbCrLf _
                     & "al nome della unica ditta presente sul database." & vbCrLf _
                     & "Proseguire comunque?")
                End If
            End If

            'Modulo Azienda - LEGGI DA ACTKEY
            Dim iModAz As Integer = 0
            Dim iModExtAz As Integer = 0
            Dim iModSupAz As Integer = 0
            Dim iModSupExtAz As Integer = 0
            Dim iModPtnAz As Integer = 0
            Dim iModPtnExtAz As Integer = 0

            ' Row 0 of this table supplies both the currency code and all the module flags. An
            ' empty result makes Rows(0) throw, and the error comes back as NTSException.
            dtMod = oCldMenu.LegModuli(True)

            strValuta = dtMod.Rows(0).Item("tb_opz_1").ToString
            ' Maps the one-letter code to a currency code. For example "C" gives "CHF". Any letter
            ' not listed, including an empty value, falls back to "EUR".
            If strValuta = "E" Then
                oApp.ValutaCorrente = "EUR"
            ElseIf strValuta = "L" Then
                oApp.ValutaCorrente = "LIT"
            ElseIf strValuta = "C" Then
                oApp.ValutaCorrente = "CHF"
            ElseIf strValuta = "U" Then
                oApp.ValutaCorrente = "USD"
            ElseIf strValuta = "Y" Then
                oApp.ValutaCorrente = "JPY"
            ElseIf strValuta = "S" Then
                oApp.ValutaCorrente = "GBP"
            ElseIf strValuta = "A" Then
                oApp.ValutaCorrente = "ALT"
            Else
                oApp.ValutaCorrente = "EUR"
            End If

            If dtMod.Rows.Count >= 0 Then

                ' A module counts for the company only if its column holds "S" and the same bit is
                ' set in the mask bought on the activation key. The first block fills bits 0 to 14
                ' of iModAz.
                For iMod = 1 To 15
                    If dtMod.Rows(0).Item("tb_mod_" & iMod) = "S" Then
                        ' The Double from Math.Pow is combined with the purchased mask by a
                        ' bitwise And, and any nonzero result counts as True. For iMod = 3 the bit
                        ' is 4: it is added only if ModuliAcquistati has 4 set.
                        If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliAcquistati Then
                            iModAz += Math.Pow(2, iMod - 1)
                        End If
                    End If
                Next iMod

                ' tb_mod2_ flags take the upper bits 15 to 29 of the same mask. For example,
                ' tb_mod2_1 maps to 2^15 = 32768, so the two blocks together cover 30 modules in
                ' one Integer.
                For iMod = 1 To 15
                    If dtMod.Rows(0).Item("tb_mod2_" & iMod) = "S" Then
                        If Math.Pow(2, iMod + 15 - 1) And oApp.ActKey.ModuliAcquistati Then
                            iModAz += Math.Pow(2, iMod + 15 - 1)
                        End If
                    End If
                Next iMod

                ' The extended mask uses the same split. tb_mod3_ fills bits 0 to 14 and tb_mod4_
                ' fills bits 15 to 29, both checked against ModuliExtAcquistati.
                For iMod = 1 To 15
                    If dtMod.Rows(0).Item("tb_mod3_" & iMod) = "S" Then
                        If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliExtAcquistati Then
                            iModExtAz += Math.Pow(2, iMod - 1)
                        End If
                    End If
                Next iMod

                For iMod = 1 To 15
                    If dtMod.Rows(0).Item("tb_mod4_" & iMod) = "S" Then
                        If Math.Pow(2, iMod + 15 - 1) And oApp.ActKey.ModuliExtAcquistati Then
                            iModExtAz += Math.Pow(2, iMod + 15 - 1)
                        End If
                    End If
                Next iMod

                ' The sup, supext, ptn and ptnext groups each have 30 columns in a single run.
                ' Column n maps to bit n-1, so tb_modsup_30 maps to 2^29, and each group is
                ' checked against its own purchased mask.
                For iMod = 1 To 30
                    If dtMod.Rows(0).Item("tb_modsup_" & iMod) = "S" Then
                        If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliSupAcquistati Then
                            iModSupAz += Math.Pow(2, iMod - 1)
                        End If
                    End If
                Next iMod

                For iMod = 1 To 30
                    If dtMod.Rows(0).Item("tb_modsupext_" & iMod) = "S" Then
                        If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliSupExtAcquistati Then
                            iModSupExtAz += Math.Pow(2, iMod - 1)
                        End If
                    End If
                Next iMod

                For iMod = 1 To 30
                    If dtMod.Rows(0).Item("tb_modptn_" & iMod) = "S" Then
                        If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliPtnAcquistati Then
                            iModPtnAz += Math.Pow(2, iMod - 1)
                        End If
                    End If
                Next iMod

                For iMod = 1 To 30
                    If dtMod.Rows(0).Item("tb_modptnext_" & iMod) = "S" Then
                        If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliPtnExtAcquistati Then
                            iModPtnExtAz += Math.Pow(2, iMod - 1)
                        End If
                    End If
                Next iMod

            End If

            ' The six masks are passed in a fixed order: base, extended, sup, supext, ptn and
            ' ptnext. The order must match the parameters of InitModuliAziendaDitt.
            oApp.InitModuliAziendaDitta(iModAz, iModExtAz, iModSupAz, iModSupExtAz, iModPtnAz, iModPtnExtAz)

            Return True

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Per-company mask for the tb_mod_/tb_mod2 flags, read as cod/val rows. If the read fails, the
    ''' error is raised as an event and 0 is returned, as in the other variants.
    ''' </summary>
    Public Function ModuliDittaDitt(ByVal strCodditt As String) As Integer

        Dim iValModDitt As Integer
        Dim iMod As Integer
        Dim strCodMod As String
        Dim strError As String = ""
        Dim dtMod As New DataTable

        Try
            iValModDitt = 0

            ' The rows come as cod/val pairs, one per module column, not as one wide row as in
            ' Start. This is why the module number is parsed from the cod text.
            If Not oCldMenu.LegInstDitt(strCodditt, dtMod, strError) Then
                ThrowRemoteEvent(New NTSEventArgs("", strError))
                Return 0
            Else
                If dtMod.Rows.Count >= 0 Then

                    For iLoop As Integer = 0 To dtMod.Rows.Count - 1
                        ' The 7-character prefix tells tb_mod_ apart from tb_mod2. A cod shorter
                        ' than 7 characters throws here and surfaces as NTSException.
                        strCodMod = dtMod.Rows(iLoop).Item("cod").ToString.Substring(0, 7)
                        If strCodMod = "tb_mod_" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                ' The module number is read from the last two characters of cod.
                                ' For example "tb_mod_12" gives 12, which maps to bit 2^11.
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(dtMod.Rows(iLoop).Item("cod").ToString.Length - 2))
                                If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliAcquistati Then
                                    iValModDitt += Math.Pow(2, iMod - 1)
                                End If
                            End If

                        ElseIf strCodMod = "tb_mod2" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(dtMod.Rows(iLoop).Item("cod").ToString.Length - 2))
                                ' As in Start, tb_mod2 numbers are shifted by 15. "tb_mod2_12"
                                ' gives bit 2^26 of the same mask.
                                If Math.Pow(2, iMod + 15 - 1) And oApp.ActKey.ModuliAcquistati Then
                                    iValModDitt += Math.Pow(2, iMod + 15 - 1)
                                End If
                            End If
                        End If

                    Next iLoop

                End If

            End If

            Return iValModDitt

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    Public Function ModuliExtDittaDitt(ByVal strCodditt As String) As Integer

        Dim iValModDitt As Integer
        Dim iMod As Integer
        Dim strCodMod As String
        Dim strError As String = ""
        Dim dtMod As New DataTable

        Try
            iValModDitt = 0


            ' If the read fails, this function returns 0 without raising the error event.
            If Not oCldMenu.LegInstDitt(strCodditt, dtMod, strError) Then
                Return 0
            Else
                If dtMod.Rows.Count >= 0 Then

                    For iLoop As Integer = 0 To dtMod.Rows.Count - 1
                        ' The seven-character prefix tells tb_mod3 apart from tb_mod4. Rows of any
                        ' other group share the table and are skipped.
                        strCodMod = dtMod.Rows(iLoop).Item("cod").ToString.Substring(0, 7)
                        If strCodMod = "tb_mod3" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(dtMod.Rows(iLoop).Item("cod").ToString.Length - 2))
                                If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliExtAcquistati Then
                                    iValModDitt += Math.Pow(2, iMod - 1)
                                End If
                            End If

                        ElseIf strCodMod = "tb_mod4" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(dtMod.Rows(iLoop).Item("cod").ToString.Length - 2))
                                ' tb_mod4 numbers go into bits 15 to 29, so "tb_mod4_1" maps to
                                ' 32768 in the extended mask.
                                If Math.Pow(2, iMod + 15 - 1) And oApp.ActKey.ModuliExtAcquistati Then
                                    iValModDitt += Math.Pow(2, iMod + 15 - 1)
                                End If
                            End If
                        End If

                    Next iLoop

                End If
            End If

            Return iValModDitt

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    Public Function ModuliSupDittaDitt(ByVal strCodditt As String) As Integer

        Dim iValModSupDitt As Integer
        Dim iMod As Integer
        Dim strCodModSup As String
        Dim strError As String = ""

        Dim dtMod As New DataTable

        Try
            iValModSupDitt = 0


            If Not oCldMenu.LegInstDitt(strCodditt, dtMod, strError) Then
                Return 0
            Else
                If dtMod.Rows.Count >= 0 Then

                    For iLoop As Integer = 0 To dtMod.Rows.Count - 1
                        ' PadRight(10) keeps Substring from throwing on a cod shorter than 10
                        ' characters. It also excludes supext rows: "tb_modsupext_3" cut to 10
                        ' characters is "tb_modsupe", which does not equal "tb_modsup_".
                        strCodModSup = dtMod.Rows(iLoop).Item("cod").ToString.PadRight(10).Substring(0, 10)
                        If strCodModSup = "tb_modsup_" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                ' Everything after the 10-character prefix is the module number.
                                ' "tb_modsup_7" gives 7, which maps to bit 64.
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(10))
                                If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliSupAcquistati Then
                                    iValModSupDitt += Math.Pow(2, iMod - 1)
                                End If
                            End If
                        End If

                    Next iLoop

                End If
            End If

            Return iValModSupDitt

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    Public Function ModuliSupExtDittaDitt(ByVal strCodditt As String) As Integer

        Dim iValModSupExtDitt As Integer
        Dim iMod As Integer
        Dim strCodModSupExt As String
        Dim strError As String = ""

        Dim dtMod As New DataTable

        Try
            iValModSupExtDitt = 0


            If Not oCldMenu.LegInstDitt(strCodditt, dtMod, strError) Then
                Return 0
            Else
                If dtMod.Rows.Count >= 0 Then

                    For iLoop As Integer = 0 To dtMod.Rows.Count - 1
                        ' The prefix here is 13 characters. "tb_modsupext_5" gives 5 from
                        ' Substring(13), which maps to bit 16 if ModuliSupExtAcquistati has that
                        ' bit.
                        strCodModSupExt = dtMod.Rows(iLoop).Item("cod").ToString.PadRight(13).Substring(0, 13)
                        If strCodModSupExt = "tb_modsupext_" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(13))
                                If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliSupExtAcquistati Then
                                    iValModSupExtDitt += Math.Pow(2, iMod - 1)
                                End If
                            End If
                        End If

                    Next iLoop

                End If
            End If

            Return iValModSupExtDitt

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    Public Function ModuliPtnDittaDitt(ByVal strCodditt As String) As Integer

        Dim iValModPtnDitt As Integer
        Dim iMod As Integer
        Dim strCodModPtn As String
        Dim strError As String = ""

        Dim dtMod As New DataTable

        Try
            iValModPtnDitt = 0

            If Not oCldMenu.LegInstDitt(strCodditt, dtMod, strError) Then
                Return 0
            Else
                If dtMod.Rows.Count >= 0 Then

                    For iLoop As Integer = 0 To dtMod.Rows.Count - 1
                        ' The same 10-character cut keeps ptnext rows out: "tb_modptnext_2"
                        ' becomes "tb_modptne" and does not match "tb_modptn_".
                        strCodModPtn = dtMod.Rows(iLoop).Item("cod").ToString.PadRight(10).Substring(0, 10)
                        If strCodModPtn = "tb_modptn_" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(10))
                                If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliPtnAcquistati Then
                                    iValModPtnDitt += Math.Pow(2, iMod - 1)
                                End If
                            End If
                        End If

                    Next iLoop

                End If
            End If

            Return iValModPtnDitt

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    Public Function ModuliPtnExtDittaDitt(ByVal strCodditt As String) As Integer

        Dim iValModPtnExtDitt As Integer
        Dim iMod As Integer
        Dim strCodModPtnExt As String
        Dim strError As String = ""

        Dim dtMod As New DataTable

        Try
            iValModPtnExtDitt = 0

            If Not oCldMenu.LegInstDitt(strCodditt, dtMod, strError) Then
                Return 0
            Else
                If dtMod.Rows.Count >= 0 Then

                    For iLoop As Integer = 0 To dtMod.Rows.Count - 1
                        ' Matches the 13-character "tb_modptnext_" prefix. The text after it is
                        ' the module number, mapped to bit n-1 of the ptnext mask.
                        strCodModPtnExt = dtMod.Rows(iLoop).Item("cod").ToString.PadRight(13).Substring(0, 13)
                        If strCodModPtnExt = "tb_modptnext_" Then
                            If dtMod.Rows(iLoop).Item("val").ToString = "S" Then
                                iMod = NTSCInt(dtMod.Rows(iLoop).Item("cod").ToString.Substring(13))
                                If Math.Pow(2, iMod - 1) And oApp.ActKey.ModuliPtnExtAcquistati Then
                                    iValModPtnExtDitt += Math.Pow(2, iMod - 1)
                                End If
                            End If
                        End If

                    Next iLoop

                End If
            End If

            Return iValModPtnExtDitt

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

    ''' <summary>
    ''' Returns the alert text built by CheckBackupGetInfo, or "" when no check applies.
    ''' </summary>
    Public Function CheckBackup(ByVal bArcproc As Boolean) As String

        Dim iGGAlert As Integer = 0
        Dim iGGAlertLog As Integer = 0
        Dim strRet As String = ""

        Try
            ' Batch runs, restricted starts and web sessions skip the check entirely, because
            ' there is no interactive user to warn.
            If oApp.Batch Then Return ""
            If oApp.AvvioRestrict Then Return ""
            If IsWebApp() Then Return ""

            ' bArcproc chooses between the database named by DbAp, with 7 passed as the fallback
            ' day count, and the one named by Db, with 2 passed as the fallback. Val turns a
            ' non-numeric setting into 0, and a value such as "3x" into 3.
            If bArcproc Then
                iGGAlert = NTSCInt(Val(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GGAlertBackupArcproc", "7", " ", "7")))
                iGGAlertLog = NTSCInt(Val(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GGAlertBackupArcprocLog", "7", " ", "7")))
                strRet = CheckBackupGetInfo(oApp.DbAp.Nome, iGGAlert, iGGAlertLog)
            Else
                ' Company thresholds have two separate settings, one passed as the second argument
                ' and one as the third argument of CheckBackupGetInfo.
                iGGAlert = NTSCInt(Val(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GGAlertBackupAzienda", "2", " ", "2")))
                iGGAlertLog = NTSCInt(Val(oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GGAlertBackupAziendaLog", "2", " ", "2")))
                strRet = CheckBackupGetInfo(oApp.Db.Nome, iGGAlert, iGGAlertLog)
            End If

            Return strRet

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try

    End Function

#End Region

End Class
