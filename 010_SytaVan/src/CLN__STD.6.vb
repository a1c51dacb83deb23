' Shared helpers for a forms application: they show error text, report which assembly files back a
' form and whether it is customised, round decimals, test month ends, copy a DataRow, compare
' edited values, hash text and write logs. GetFileVersion builds its report from the form's own
' assembly, its BE and BD sibling files and two INI maps under the server's script folder. It then
' calls GetReference, which walks referenced assemblies recursively into one shared ArrayList.
' Several methods check whether a per-process batch log named after the current process id exists
' under CLN__STD.Dir. If it does, errors go to WriteMsgBoxToLog instead of a message box, so that
' file's presence switches between batch and interactive output.
Imports System.IO

Partial Public Class CLN__STD
    ''' <summary>
    ''' Splits the text at the first marker found, checking the "More informations" marker before
    ''' the "Error occurred in" one. The text before the marker goes to edErrore, and the rest,
    ''' marker included, goes to edDettagli. For example, "Timeout" &amp; vbCrLf &amp; "Error
    ''' occurred in :X" puts "Timeout" in edErrore. When neither marker is present, or anything in
    ''' the dialog path fails, a plain warning box shows the whole text.
    ''' </summary>
    Public Shared Sub GestError_ShowMessageEx(ByVal strOut As String, ByVal oFrmChil As Object)
        Try
            If strOut.IndexOf(vbCrLf & "More informations: " & vbCrLf) > -1 Then
                Dim frmErr As New FRM__ERRO
                frmErr.oFrmChild = oFrmChil
                frmErr.edErrore.Text = strOut.Substring(0, strOut.IndexOf(vbCrLf & "More informations: " & vbCrLf))
                frmErr.edDettagli.Text = strOut.Substring(strOut.IndexOf(vbCrLf & "More informations: " & vbCrLf))
                frmErr.ShowDialog()
                ' Drops the dialog's reference to the caller's form before the dialog is disposed.
                frmErr.oFrmChild = Nothing
                frmErr.Dispose()
            ElseIf strOut.IndexOf(vbCrLf & "Error occurred in :") > -1 Then
                Dim frmErr As New FRM__ERRO
                frmErr.oFrmChild = oFrmChil
                frmErr.edErrore.Text = strOut.Substring(0, strOut.IndexOf(vbCrLf & "Error occurred in :"))
                frmErr.edDettagli.Text = strOut.Substring(strOut.IndexOf(vbCrLf & "Error occurred in :"))
                frmErr.ShowDialog()
                frmErr.oFrmChild = Nothing
                frmErr.Dispose()
            Else
                MessageBox.Show(strOut, "Messaggio da " & IIf(CLN__STD.FRIENDLY, "Friendly", "Bus.Net").ToString, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show(strOut, "Messaggio da " & IIf(CLN__STD.FRIENDLY, "Friendly", "Bus.Net").ToString, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when any customisation hint is found, and appends a readable report to strMsg.
    ''' With bCustom True it returns at the first hint and skips the reference list. bCustom is
    ''' ByVal, so forcing it True below only changes this call's behaviour.
    ''' </summary>
    Public Shared Function GetFileVersion(ByVal bCustom As Boolean, _
                                          ByVal frmChild As System.Object, _
                                          ByVal strServerDir As String, _
                                          ByRef strMsg As String) As Boolean
        Dim strPathBL As String = ""
        Dim strPathTipoProg As String = ""
        Dim strBEName As String
        Dim strBDName As String
        Dim strPathD As String = ""
        Dim strFileLetti As String
        Dim ReadInfoFile As StreamReader
        Dim i As Integer
        Dim strFile As String
        Dim strVerBL As String = ""
        Dim strVerBE As String = ""
        Dim strVerBD As String = ""
        Dim arRefer As New ArrayList
        Dim blnPersonalizzato As Boolean
        Const nCarIniz As Integer = tabacmi

        Try
            Dim strProjectName As String
            blnPersonalizzato = False

            strProjectName = frmChild.GetType.Assembly.GetName.Name
            ' When the form's assembly has no file location, for example one loaded from bytes,
            ' the name and path come from the base type's assembly.
            If frmChild.GetType.Assembly.Location = "" Then strProjectName = frmChild.GetType.BaseType.Assembly.GetName.Name

            strPathBL = frmChild.GetType.Assembly.Location
            If strPathBL = "" Then strPathBL = frmChild.GetType.BaseType.Assembly.Location
            If System.IO.File.Exists(strPathBL) Then
                strVerBL = FileVersionInfo.GetVersionInfo(strPathBL).FileVersion
            Else
                strVerBL = ""
            End If
            strMsg = ""
            Try
                ' Both calls are late-bound on Object. A WinForms Form.ToString gives the type
                ' name followed by ", Text: ...", so the part before the first comma is the form's
                ' type name. A failure here is swallowed and the report keeps whatever text was
                ' already assigned.
                strMsg = frmChild.Text
                If strMsg.IndexOf(" <") > -1 Then strMsg = strMsg.Substring(0, strMsg.IndexOf(" <"))
                strMsg = "Programma: '" & _
                           strMsg & _
                           "' (Form " & frmChild.ToString.Substring(0, frmChild.ToString.IndexOf(",")).Trim & ")" & vbCrLf & _
                           strPathBL & " - Ver. " & strVerBL & vbCrLf
            Catch
            End Try

            ' Replace acts on every occurrence of the project name in the full path. For example,
            ' project "BNORDI" at C:\App\BNORDI.dll gives C:\App\BEORDI.dll. A project name
            ' shorter than two characters makes Substring throw, and that error reaches the
            ' caller.
            strBEName = strPathBL.Replace(strProjectName, "BE" & strProjectName.Substring(2))
            If System.IO.File.Exists(strBEName) Then
                strVerBE = FileVersionInfo.GetVersionInfo(strBEName).FileVersion
            Else
                strBEName = ""
            End If
            If strBEName <> "" Then strMsg &= strBEName & " - Ver. " & strVerBE & vbCrLf
            strBDName = strPathBL.Replace(strProjectName, "BD" & strProjectName.Substring(2))
            If System.IO.File.Exists(strBDName) Then
                strVerBD = FileVersionInfo.GetVersionInfo(strBDName).FileVersion
            Else
                ' When there is no project-specific BD file, the shared BD__BASE file in the same
                ' folder is tried instead.
                strBDName = strPathBL.Replace(strProjectName, "BD__BASE")
                If System.IO.File.Exists(strBDName) Then
                    strVerBD = FileVersionInfo.GetVersionInfo(strBDName).FileVersion
                Else
                    strVerBD = ""
                End If
            End If
            ' The extra line break separates the file section from the customisation lines that
            ' follow.
            If strVerBD <> "" Then strMsg &= strBDName & " - Ver. " & strVerBD & vbCrLf & vbCrLf
            strPathD = strPathBL
            If strPathD <> "" Then
                ' Strips characters from the end until the last one equals strSep, which leaves
                ' the folder part of the path.
                Do Until strPathD.Substring(strPathD.Length - 1) = strSep
                    strPathD = strPathD.Substring(0, strPathD.Length - 1)
                Loop
            Else
                bCustom = True
            End If
            ' Reduces the path to the bare upper-case file name without ".DLL", e.g. "BNORDI". The
            ' INI comparisons below depend on this form.
            strPathBL = strPathBL.ToUpper.Substring(strPathD.Length).Replace(".DLL", "")
            ' Padding to the folder length plus 5 keeps Substring from failing when the name is
            ' empty. Example: folder length 7 and empty name gives 12 spaces, then 5 spaces after
            ' Substring, then "" after Trim.
            strBEName = strBEName.PadLeft(strPathD.Length + 5).ToUpper.Substring(strPathD.Length).Replace(".DLL", "").Trim
            strBDName = strBDName.PadLeft(strPathD.Length + 5).ToUpper.Substring(strPathD.Length).Replace(".DLL", "").Trim
            Try
                ' The access to oScript is late-bound. If the object has no such member, the
                ' exception is swallowed and the script check is skipped.
                If Not frmChild.oScript Is Nothing Then
                    strMsg &= "PERSONALIZZAZIONE: SCRIPT" & vbCrLf
                    blnPersonalizzato = True
                    If bCustom Then Return blnPersonalizzato
                End If
            Catch
            End Try

            'Cerco files DLL in cui non rientrano le DLL BN,BE e BD standard
            If strPathBL.Length > 2 Then
                ' Only names longer than two characters are checked. Any prefix other than BN, BE
                ' or BD counts as a customised DLL.
                Select Case strPathBL.Substring(0, 2).ToUpper
                    Case "BN", "BE", "BD" 'DLL standard
                    Case Else
                        strMsg &= "PERSONALIZZAZIONE: " & strPathBL & vbCrLf
                        blnPersonalizzato = True
                        If bCustom Then Return blnPersonalizzato
                End Select
            End If

            'Cerco DLL all'interno di DLLMAP.INI
            Try
                ' No existence check here: a missing DLLMAP.INI throws, and the empty Catch
                ' silently ends the scan.
                ReadInfoFile = New StreamReader(strServerDir & "\script\DLLMAP.INI")
                Do While Not (ReadInfoFile.EndOfStream)
                    strFileLetti = ReadInfoFile.ReadLine
                    ' Lines containing "*" are compared only when they also hold a "|", and then
                    ' only on the part after the first "|". All other lines are compared whole.
                    If strFileLetti.Contains("*") Then
                        If strFileLetti.Contains("|") = True Then
                            ' Compares the entry from index 2 against the DLL name minus its
                            ' two-letter prefix, ignoring case, over the name's length only, so
                            ' the entry only needs to start with it. Example: for "BNORDI", an
                            ' entry "ZZORDI..." matches on "ORDI". PadRight to nCarIniz lets short
                            ' lines be cut without error when the name fits within that width.
                            If strFileLetti.Split("|"c)(1).PadRight(nCarIniz).Substring(2, strPathBL.Length - 2).ToUpper = strPathBL.Substring(2).ToUpper Then
                                strMsg &= "PERSONALIZZAZIONE: " & strFileLetti & vbCrLf
                                blnPersonalizzato = True
                                If bCustom Then Return blnPersonalizzato
                            End If
                        End If
                    Else
                        If strFileLetti.PadRight(nCarIniz).Substring(2, strPathBL.Length - 2).ToUpper = strPathBL.Substring(2).ToUpper Then
                            strMsg &= "PERSONALIZZAZIONE: " & strFileLetti & vbCrLf
                            blnPersonalizzato = True
                            If bCustom Then Return blnPersonalizzato
                        End If
                    End If
                Loop
                ReadInfoFile.Close()
            Catch ex As Exception
            End Try

            'Cerco DLL all'interno di DLLMAPEX.INI
            Try
                ' Unlike DLLMAP.INI, this file is optional, and every line is compared whole with
                ' no "*" or "|" handling.
                If System.IO.File.Exists(strServerDir & "\script\DLLMAPEX.INI") Then
                    ReadInfoFile = New StreamReader(strServerDir & "\script\DLLMAPEX.INI")
                    Do While Not (ReadInfoFile.EndOfStream)
                        strFileLetti = ReadInfoFile.ReadLine
                        If strFileLetti.PadRight(nCarIniz).Substring(2, strPathBL.Length - 2).ToUpper = strPathBL.Substring(2).ToUpper Then
                            strMsg &= "PERSONALIZZAZIONE: " & strFileLetti & vbCrLf
                            blnPersonalizzato = True
                            If bCustom Then Return blnPersonalizzato
                        End If
                    Loop
                    ReadInfoFile.Close()
                End If
            Catch ex As Exception
            End Try
            ' In stop-at-first mode the reference list is never built.
            If bCustom Then Return blnPersonalizzato
            strMsg &= vbCrLf & "INFORMAZIONI AGGIUNTIVE - Referenziato a: " & vbCrLf
            ' GetReference fills arRefer with "path Ver. version" strings. They are sorted with
            ' the default comparer so the report order does not depend on load order.
            GetReference(strPathD, frmChild.GetType.Assembly, arRefer)
            arRefer.Sort()
            For i = 0 To arRefer.Count - 1
                strMsg &= arRefer(i).ToString & vbCrLf
            Next

        Catch ex As Exception
            Throw ex
        End Try
        Return blnPersonalizzato
    End Function
    ''' <summary>
    ''' Walks depth-first through referenced assemblies whose names contain neither of the two
    ''' excluded substrings. Only references found as strDir &amp; name &amp; ".DLL" are recorded
    ''' and followed, so strDir must end with a separator. It returns True or throws.
    ''' </summary>
    Public Shared Function GetReference(ByVal strDir As String, _
                                        ByRef asm As System.Reflection.Assembly, _
                                        ByRef arOut As System.Collections.ArrayList) As Boolean
        Dim j As Integer = 0
        Dim strVersione As String = ""
        Dim strFileLoad As String = ""
        Try
            For j = 0 To asm.GetReferencedAssemblies.Length - 1
                If asm.GetReferencedAssemblies(j).Name.ToLower.IndexOf("devexpress") = -1 And _
                    asm.GetReferencedAssemblies(j).Name.ToLower.IndexOf("icsharpcode") = -1 Then
                    If System.IO.File.Exists(strDir & asm.GetReferencedAssemblies(j).Name & ".DLL") Then
                        Try
                            ' The placeholder stays in the entry when the version cannot be read.
                            strVersione = "In Memory"
                            strVersione = FileVersionInfo.GetVersionInfo(strDir & asm.GetReferencedAssemblies(j).Name & ".DLL").FileVersion
                        Catch ex As Exception
                        End Try
                        strFileLoad = strDir & asm.GetReferencedAssemblies(j).Name & ".DLL Ver. " & strVersione
                        ' The Contains test removes duplicates and also stops reference cycles. If
                        ' A references B and B references A, A's entry is already present and is
                        ' not followed again.
                        If Not arOut.Contains(strFileLoad) Then
                            arOut.Add(strFileLoad)
                            Dim asmNew As System.Reflection.Assembly
                            ' LoadFrom loads each found file into the current application domain
                            ' so its own references can be read.
                            asmNew = System.Reflection.Assembly.LoadFrom(strDir & asm.GetReferencedAssemblies(j).Name & ".DLL")
                            If Not asmNew Is Nothing Then GetReference(strDir, asmNew, arOut)
                        End If
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Appends a timestamped block with a separator line. A log over 500000 bytes is deleted first
    ''' so the log starts again. An empty file name writes nothing, and every I/O error is ignored.
    ''' </summary>
    Private Shared Sub WriteErrorFile(ByVal strNomeFileLog As String, _
                                      ByVal strError As String)
        Dim objFError As StreamWriter = Nothing
        Dim objFileLog As FileInfo = Nothing
        Try
            If strNomeFileLog <> "" Then
                objFileLog = New IO.FileInfo(strNomeFileLog)
                If objFileLog.Exists Then
                    'Se il file è maggiore di mezzo Meg. lo cancello e ne ricreo un altro
                    If objFileLog.Length > 500000 Then
                        objFileLog.Delete()
                    End If
                End If
                objFError = New StreamWriter(strNomeFileLog, True)
                objFError.Write(Date.Now.ToString & vbCrLf & _
                                    strError & vbCrLf & _
                                    vbCrLf & "******************************************************************************" & _
                                    vbCrLf & vbCrLf)
                objFError.Flush()
                objFError.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Function UserIsAdmin(ByVal strUserGroup As String) As Boolean
        If strUserGroup.Trim = "" Then Return False
        ' The comparison ignores case but not surrounding spaces, so " Amministratori " returns
        ' False.
        If strUserGroup.ToUpper <> "AMMINISTRATORI" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' When ArrDblTipo is "-1", halves round away from zero. Otherwise floor(x·10^n+0.5)/10^n is
    ''' used, worked in Double because ^ yields Double. Example: 2.345 with 2 decimals gives
    ''' 234.5+0.5=235, so 2.35. The two modes differ on negative halves: -2.5 with 0 decimals gives
    ''' -3 with Math.Round but -2 with Int.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Shared Function ArrDbl(ByVal dValue As Decimal, ByVal nDec As Integer) As Decimal
        If ArrDblTipo = "-1" Then
            Return Math.Round(dValue, nDec, MidpointRounding.AwayFromZero)
        Else
            Return Int(CDec((dValue * 10 ^ nDec) + 0.5)) / (10 ^ nDec)
        End If
    End Function
    ''' <summary>
    ''' Rounds up toward positive infinity at nDec decimals. Math.Sign of the absolute fraction adds
    ''' 1 whenever any fraction remains. Example: 2.341 gives 234.1, then 235, then 2.35. For
    ''' -2.341: Int gives -235 with fraction 0.9, so -234, then -2.34.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Shared Function ArrDblEcc(ByVal dValore As Decimal, Optional ByVal nDec As Integer = 0) As Decimal
        Dim dTemp As Decimal = dValore

        dTemp *= (10 ^ nDec)
        dTemp = Int(dTemp) + Math.Sign(Math.Abs(dTemp - Int(dTemp)))
        Return dTemp / (10 ^ nDec)
    End Function

    ''' <summary>
    ''' Steps forward one day at a time until the month changes, then steps back one day. The result
    ''' is the month's last day as a short date string in the current culture. Input and each step
    ''' are parsed with CDate, so the string must be a date in the current culture.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Shared Function FineMese(ByVal strDatprec As String) As String
        Dim strDataIniziale As String

        strDataIniziale = strDatprec

        While True
            strDatprec = DateAdd("d", 1, CDate(strDatprec)).ToShortDateString
            If DatePart("m", strDatprec) <> DatePart("m", strDataIniziale) Then
                strDatprec = DateAdd("d", -1, CDate(strDatprec)).ToShortDateString
                Exit While
            End If
        End While
        Return strDatprec
    End Function
    ''' <summary>
    ''' The date is the month's last day exactly when the next day falls in another month.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Shared Function EstFineMese(ByVal strDatprec As String) As Boolean
        Dim dtmDatprec As Date = CDate(strDatprec)
        Dim dtmGiornoDopo As Date = DateAdd("d", 1, dtmDatprec)

        If DatePart("m", dtmDatprec) = DatePart("m", dtmGiornoDopo) Then
            Return False
        Else
            Return True
        End If
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Shared Function CopiaDatarow(ByVal dsIn As DataSet, _
                                                                                   ByVal strTableName As String, _
                                                                                   ByVal nRow As Integer, _
                                                                                   ByRef dtrOut As DataRow) As Boolean

        Dim dsCopy As DataSet
        Try
            ' DataSet.Clone copies only the schema, so the imported row is the single row of the
            ' copy. Changes to dtrOut do not reach dsIn.
            dsCopy = dsIn.Clone
            dsCopy.Tables(strTableName).ImportRow(dsIn.Tables(strTableName).Rows(nRow))
            dtrOut = dsCopy.Tables(strTableName).Rows(0)
            Return True
        Catch ex As Exception
            ' Report goes to the batch log when that file exists, otherwise to a message box. Then
            ' False is returned for a missing table or an out-of-range row.
            If System.IO.File.Exists(CLN__STD.Dir & "\BusNetBatch_" & System.Diagnostics.Process.GetCurrentProcess.Id.ToString & ".log") Then
                CLN__STD.WriteMsgBoxToLog("Error during copy of Datarow" & vbCrLf & "Error: " & ex.Message)
            Else
                MsgBox("Error during copy of Datarow" & vbCrLf & "Error: " & ex.Message, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(CLN__STD.FRIENDLY, "Friendly", "Bus.Net").ToString)
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Identical strings are equal. Otherwise both must parse as Decimal, be under 26 characters,
    ''' have the same value and have their separator (comma or dot) at the same index. So "1.50"
    ''' equals "1.5", but "1" differs from "1.0".
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Shared Function ValoriUguali(ByVal strNew As String, _
                                                           ByVal strOld As String) As Boolean
        Dim bRit As Boolean
        Dim nPosNew As Integer = 0
        Dim nPosOld As Integer = 0
        Dim dblNew As Decimal
        Dim dblOld As Decimal
        Try
            If strNew = strOld Then
                bRit = True
            Else
                If Decimal.TryParse(strNew, dblNew) And Decimal.TryParse(strOld, dblOld) Then
                    If strNew.Length < 26 And strOld.Length < 26 Then
                        nPosNew = strNew.Replace(",", ".").IndexOf(".")
                        nPosOld = strOld.Replace(",", ".").IndexOf(".")
                        ' If either value starts with "0" and strNew has no separator, the values
                        ' count as different. So "05" and "5" are not equal even though their
                        ' values match.
                        If (strNew.Substring(0, 1) = "0" Or strOld.Substring(0, 1) = "0") And nPosNew = -1 Then

                        Else
                            If dblNew = dblOld Then
                                If nPosNew <> nPosOld Then

                                Else
                                    bRit = True
                                    Return bRit
                                End If
                            End If
                        End If
                    End If
                End If
                bRit = False
            End If
            Return bRit
        Catch ex As Exception
            If System.IO.File.Exists(CLN__STD.Dir & "\BusNetBatch_" & System.Diagnostics.Process.GetCurrentProcess.Id.ToString & ".log") Then
                CLN__STD.WriteMsgBoxToLog("Error occuring in 'CLN__STD.ValoreCambiato'" & vbCrLf & "Error: " & ex.Message)
            Else
                MsgBox("Error occuring in 'CLN__STD.ValoreCambiato'" & vbCrLf & "Error: " & ex.Message, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(CLN__STD.FRIENDLY, "Friendly", "Bus.Net").ToString)
            End If

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Hashes the UTF-16 little-endian bytes of the text with MD5 and returns Base64, always 24
    ''' characters. Any failure shows a message and returns "".
    ''' </summary>
    Public Shared Function CalcolaMD5(ByVal strTesto As String) As String
        Try
            Dim arBytes As Byte()
            Dim md5Obj As System.Security.Cryptography.MD5CryptoServiceProvider
            Dim encUnicode As System.Text.UnicodeEncoding

            encUnicode = New System.Text.UnicodeEncoding
            arBytes = encUnicode.GetBytes(strTesto)

            md5Obj = New System.Security.Cryptography.MD5CryptoServiceProvider
            arBytes = md5Obj.ComputeHash(arBytes)

            Return Convert.ToBase64String(arBytes)

        Catch ex As Exception
            MsgBox("Error occuring in 'CLN__STD.CalcolaMD5'" & vbCrLf & "Error: " & ex.Message, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(CLN__STD.FRIENDLY, "Friendly", "Bus.Net").ToString)
            Return ""
        End Try
    End Function

#Region "WriteMsgBoxToLog"
    ''' <summary>
    ''' Appends one timestamped line to the per-process batch log, creating the file when absent.
    ''' There is no Try here, so write errors reach the caller.
    ''' </summary>
    Public Shared Sub WriteMsgBoxToLog(ByVal strMsg As String)
        Dim ObjFileLog As System.IO.StreamWriter = New System.IO.StreamWriter(CLN__STD.Dir & "\BusNetBatch_" & System.Diagnostics.Process.GetCurrentProcess.Id.ToString & ".log", True)
        ObjFileLog.WriteLine(Date.Now.ToString & " " & strMsg)
        ObjFileLog.Flush()
        ObjFileLog.Close()
    End Sub
#End Region
End Class
