' Stores application settings in a database table named regedit, keyed by machine, user, software,
' profile, detail and property name, and translates numbered messages through per-language text
' files. SaveSettingReg and SettingRegChange share the class-level connection string PrcConn,
' loading it from a profile .cfg file when needed. They also share the mode value
' GetSettingRegPerUser: 2 stores rows under the current user name, 1 stores them under "*" for the
' whole machine, 0 blocks table writes, and 9 makes the code read the mode from the SystemInst
' row. SettingRegChange moves existing rows between the user and machine layouts, and
' TraduciMessaggio reads and extends a language file of "id:text*-*" entries. All three report
' failures to a batch log file when one exists for the current process, and otherwise show a
' message box.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data
Imports System.Math
Imports System.IO
Imports System.Text
Imports VB = Microsoft.VisualBasic

''' <summary> Libreria che inglobi costanti, procedure e funzioni accorpate all'oggetto CLN__STD </summary>
Partial Public Class CLN__STD

    ''' <summary>
    ''' Saves strValue under strValueName by deleting any matching regedit row and then inserting a
    ''' new one, so repeated saves replace the value instead of adding rows. strkey2 may hold
    ''' "profile\detail"; without a backslash the detail is "*". Nothing is written when the mode is
    ''' 0. Errors are caught and reported here and are not rethrown, so the caller cannot tell that
    ''' a save failed.
    ''' </summary>
    Public Shared Sub SaveSettingReg(ByVal strkey1 As String, ByVal strkey2 As String, ByVal strValueName As String, ByVal strValue As String)
        Dim stringDeviceName As String = System.Environment.MachineName
        Dim stringUserName As String = System.Environment.UserName
        Dim strsoftware As String = strkey1
        Dim strProfil As String = strkey2
        Dim strDetail As String = "*"   '* per REGEDIT
        Dim strNomeFileConfig As String = Application_StartupPath
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim rs As System.Data.Common.DbDataReader = Nothing
        Dim cm As System.Data.Common.DbCommand = Nothing

        Try

            Dim pos As Integer
            ' Only the first backslash splits the key: "Main\Grid\Cols" gives profile "Main" and
            ' detail "Grid\Cols".
            pos = strProfil.IndexOf("\")
            If pos > -1 Then
                strDetail = strProfil.Substring(pos + 1)
                strProfil = strProfil.Substring(0, pos)
            End If

            ' A non-empty WebDir replaces the startup path as the folder that holds the profile
            ' .cfg files.
            If WebDir <> "" Then strNomeFileConfig = WebDir

            ' The connection string is read from file when none is cached. When BUSIS is set, it
            ' is also reread on every call, except for the debug profile and the NoCheckTSUsers
            ' property, so the current profile's .cfg decides the target database.
            If PrcConn = "" Or (BUSIS And strProfil.ToLower <> "debug" And strValueName <> "NoCheckTSUsers") Then
                If File.Exists(strNomeFileConfig & strSep & strProfil & ".cfg") = True Then
                    Dim o As StreamReader = New StreamReader(strNomeFileConfig & strSep & strProfil & ".cfg", Encoding.Default)
                    PrcConn = o.ReadToEnd()
                    o.Close()
                    o.Dispose()
                    ' One trailing CRLF is removed, so a .cfg saved with a final newline still
                    ' gives a usable connection string.
                    If PrcConn.Substring(PrcConn.Length - 2) = vbCrLf Then PrcConn = PrcConn.Substring(0, PrcConn.Length - 2)
                    ' Text that contains neither SERVER nor DATA SOURCE is passed to Decodifica
                    ' before it is used.
                    If PrcConn.ToUpper.IndexOf("SERVER") = -1 And PrcConn.ToUpper.IndexOf("DATA SOURCE") = -1 Then Decodifica(PrcConn)
                Else
                    ' A missing .cfg ends up in the outer Catch, which reports it, and nothing is
                    ' written.
                    Throw New Exception("BN__STD.SaveSettingReg: File '" & strNomeFileConfig & strSep & strProfil & ".cfg' non found!")
                End If
            End If

            If PrcConn <> "" And (GetSettingRegPerUser <> 0) Then

                ' "SERVER=" selects SQL Server. Any other string selects a SQLite provider whose
                ' types are loaded by name at run time: the Mono build on iOS or Android,
                ' System.Data.SQLite elsewhere.
                If PrcConn.ToUpper.IndexOf("SERVER=") > -1 Then
                    cn = New SqlConnection(PrcConn)
                    cm = New SqlCommand
                Else
                    Dim ASSEMBLY As Reflection.Assembly = Nothing
                    If IOS Or ANDROID Then
                        ASSEMBLY = Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll")
                        cn = Activator.CreateInstance(ASSEMBLY.GetType("Mono.Data.Sqlite.SqliteConnection", True, True))
                        cm = Activator.CreateInstance(ASSEMBLY.GetType("Mono.Data.Sqlite.SqliteCommand", True, True))
                    Else
                        ASSEMBLY = Reflection.Assembly.LoadFrom("System.Data.SQLite.dll")
                        cn = Activator.CreateInstance(ASSEMBLY.GetType("System.Data.SQLite.SQLiteConnection", True, True))
                        cm = Activator.CreateInstance(ASSEMBLY.GetType("System.Data.SQLite.SQLiteCommand", True, True))
                    End If
                    ' The reflected connection is created with no arguments, so its connection
                    ' string has to be assigned afterwards.
                    cn.ConnectionString = PrcConn
                End If

                Try
                    ' An open failure is wrapped with a hint about server, credentials and
                    ' firewall plus the original error text, then reported by the outer Catch.
                    cn.Open()
                Catch ex As Exception
                    Throw New Exception(vbCrLf & "BN__STD.SaveSettingReg: Si è verificato un errore in fase di collegamento con SQL SERVER. " &
                                        "Il server potrebbe essere non raggiungibile, USERNAME o PWD errati, oppure il firewall del PC server " &
                                        "blocca le connessioni SQL Server client. " & vbCrLf & vbCrLf &
                                        "Dettaglio errore: " & ex.ToString)
                End Try

                cm.Connection = cn

                ' Mode 9 is resolved from the SystemInst row of this software, and the result is
                ' kept in the shared field, so later calls skip this query. Val maps the text: "2"
                ' stays 2, "7" becomes 1, and non-numeric text gives 0, which blocks writes.
                If GetSettingRegPerUser = 9 Then
                    ' Every statement passes 0 to ParseSql for a SQL Server connection and 1 for
                    ' SQLite.
                    cm.CommandText = ParseSql("SELECT TOP 1 re_valprop FROM regedit " &
                                             " WHERE re_pc = '" & stringDeviceName & "'" &
                                             " AND re_user = '" & "*" & "' " &
                                             " AND re_software = '" & Replace(strsoftware, "'", "''") & "' " &
                                             " AND re_profil = '*' " &
                                             " AND re_detail = '*' " &
                                             " AND re_nomprop = '" & "SystemInst" & "' ORDER BY re_user DESC", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
                    cm.Connection = cn
                    rs = cm.ExecuteReader
                    If rs.HasRows = True Then
                        rs.Read()
                        GetSettingRegPerUser = Val(rs.Item("re_valprop").ToString)
                        If GetSettingRegPerUser <> 0 And
                            GetSettingRegPerUser <> 1 And
                            GetSettingRegPerUser <> 2 Then
                            GetSettingRegPerUser = 1
                        End If
                    Else
                        ' If no SystemInst row exists, a warning goes to the batch log when Dir
                        ' holds BusNetBatch_<process id>.log, otherwise to a message box. The mode
                        ' then falls back to 1, meaning machine-wide rows.
                        If File.Exists(Dir & "\" & "BusNetBatch_" & (Process.GetCurrentProcess.Id).ToString & ".log") Then
                            WriteMsgBoxToLog("Error reading ARCPROC.REGEDIT: no record found: " & cm.CommandText & " - Used default value (1)")
                        Else
                            MsgBox("Error reading ARCPROC.REGEDIT: no record found: " & vbCrLf & cm.CommandText & vbCrLf & " Used default value (1)", MsgBoxStyle.Exclamation, "Business NET")
                        End If
                        GetSettingRegPerUser = 1
                    End If
                    rs.Close()
                End If

                ' The user column is the login name only in mode 2 and "*" otherwise. For example,
                ' user mrossi in mode 2 replaces only mrossi's row, while in mode 1 the shared "*"
                ' row is replaced.
                cm.CommandText = ParseSql("DELETE FROM regedit " &
                                         " WHERE re_pc = '" & System.Environment.MachineName & "'" &
                                         " AND re_user = '" & Replace(IIf(GetSettingRegPerUser = 2, stringUserName, "*").ToString, "'", "''") & "'" &
                                         " AND re_software = '" & Replace(strsoftware, "'", "''") & "' " &
                                         " AND re_profil = '" & Replace(strProfil, "'", "''") & "' " &
                                         " AND re_detail = '" & Replace(strDetail, "'", "''") & "' " &
                                         " AND re_nomprop = '" & Replace(strValueName, "'", "''") & "' ", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
                cm.ExecuteNonQuery()

                ' Every text value has its quotes doubled, so a value like O'Brien is stored as
                ' 'O''Brien' and stays inside its literal.
                cm.CommandText = ParseSql("INSERT INTO regedit (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop, re_valprop)" &
                                          " VALUES ('" & System.Environment.MachineName & "', " &
                                          "'" & Replace(IIf(GetSettingRegPerUser = 2, stringUserName, "*").ToString, "'", "''") & "', " &
                                          "'" & Replace(strsoftware, "'", "''") & "', " &
                                          " '" & Replace(strProfil, "'", "''") & "', " &
                                          "'" & Replace(strDetail, "'", "''") & "', " &
                                          "'" & Replace(strValueName, "'", "''") & "', " &
                                          "'" & Replace(strValue, "'", "''") & "')", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
                cm.ExecuteNonQuery()
                cn.Close()

            End If

        Catch ex As Exception
            ' Any failure ends here, including a missing .cfg, a failed open or a failed
            ' statement. The connection is closed only if it is still open, so a failure before it
            ' opens needs no cleanup.
            If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then cn.Close()
            If File.Exists(Dir & "\" & "BusNetBatch_" & (Process.GetCurrentProcess.Id).ToString & ".log") Then
                WriteMsgBoxToLog("Error writing REGEDIT table" & vbCrLf & "Error: " & ex.ToString)
            Else
                MsgBox("Error writing REGEDIT table" & vbCrLf & "Error: " & ex.ToString, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Switches the storage layout for strSoftware and strProfilo. When baUtente is True, rows move
    ''' from the machine slot "*" to the current user (mode 2); when it is False, they move back
    ''' (mode 1). Returns True when the switch succeeds or the requested mode is already active, and
    ''' False after any error, which is reported and not thrown.
    ''' </summary>
    Public Shared Function SettingRegChange(ByVal strSoftware As String, ByVal strProfilo As String, ByVal baUtente As Boolean) As Boolean
        Dim stringDeviceName As String = System.Environment.MachineName

        Dim stringUserName As String = System.Environment.UserName
        Dim strNomeFileConfig As String = Application_StartupPath
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim rs As System.Data.Common.DbDataReader = Nothing
        Dim cm As System.Data.Common.DbCommand = Nothing
        Dim trans As System.Data.Common.DbTransaction = Nothing

        Try
            If WebDir <> "" Then strNomeFileConfig = WebDir

            ' Unlike SaveSettingReg, the .cfg is read only when nothing is cached, and strProfilo
            ' is used whole as the file name with no backslash split.
            If PrcConn = "" Then
                If File.Exists(strNomeFileConfig & strSep & strProfilo & ".cfg") = True Then
                    Dim o As StreamReader = New StreamReader(strNomeFileConfig & strSep & strProfilo & ".cfg", Encoding.Default)
                    PrcConn = o.ReadToEnd()
                    o.Close()
                    o.Dispose()
                    If PrcConn.Substring(PrcConn.Length - 2) = vbCrLf Then PrcConn = PrcConn.Substring(0, PrcConn.Length - 2)
                    If PrcConn.ToUpper.IndexOf("SERVER") = -1 And PrcConn.ToUpper.IndexOf("DATA SOURCE") = -1 Then Decodifica(PrcConn)
                Else
                    Throw New Exception("BN__STD.SaveSettingReg: File '" & strNomeFileConfig & strSep & strProfilo & ".cfg' non found!")
                End If
            End If

            If PrcConn.ToUpper.IndexOf("SERVER=") > -1 Then
                cn = New SqlConnection(PrcConn)
                cm = New SqlCommand
            Else
                Dim ASSEMBLY As Reflection.Assembly = Nothing
                If IOS Or ANDROID Then
                    ASSEMBLY = Reflection.Assembly.LoadFrom("Mono.Data.Sqlite.dll")
                    cn = Activator.CreateInstance(ASSEMBLY.GetType("Mono.Data.Sqlite.SqliteConnection", True, True))
                    cm = Activator.CreateInstance(ASSEMBLY.GetType("Mono.Data.Sqlite.SqliteCommand", True, True))
                Else
                    ASSEMBLY = Reflection.Assembly.LoadFrom("System.Data.SQLite.dll")
                    cn = Activator.CreateInstance(ASSEMBLY.GetType("System.Data.SQLite.SQLiteConnection", True, True))
                    cm = Activator.CreateInstance(ASSEMBLY.GetType("System.Data.SQLite.SQLiteCommand", True, True))
                End If
                cn.ConnectionString = PrcConn
            End If

            Try
                cn.Open()
            Catch ex As Exception
                Throw New Exception(vbCrLf & "BN__STD.SettingRegChange: Si è verificato un errore in fase di collegamento con SQL SERVER. " &
                                    "Il server potrebbe essere non raggiungibile, USERNAME o PWD errati, oppure il firewall del PC server " &
                                    "blocca le connessioni SQL Server client. " & vbCrLf & vbCrLf &
                                    "Dettaglio errore: " & ex.ToString)
            End Try

            cm.Connection = cn

            ' Same mode 9 resolution as in SaveSettingReg, except that a missing SystemInst row
            ' falls back to 1 without any warning.
            If GetSettingRegPerUser = 9 Then
                cm.CommandText = ParseSql("SELECT TOP 1 re_valprop FROM regedit " &
                                            " WHERE re_pc = '" & stringDeviceName & "'" &
                                            " AND re_user = '" & "*" & "' " &
                                            " AND re_software = '" & Replace(strSoftware, "'", "''") & "' " &
                                            " AND re_profil = '*' " &
                                            " AND re_detail = '*' " &
                                            " AND re_nomprop = '" & "SystemInst" & "' ORDER BY re_user DESC", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))

                cm.Connection = cn
                rs = cm.ExecuteReader
                If rs.HasRows = True Then
                    rs.Read()
                    GetSettingRegPerUser = Val(rs.Item("re_valprop").ToString)
                    If GetSettingRegPerUser <> 0 And
                        GetSettingRegPerUser <> 1 And
                        GetSettingRegPerUser <> 2 Then
                        GetSettingRegPerUser = 1
                    End If
                Else
                    GetSettingRegPerUser = 1
                End If
                rs.Close()
            End If


            ' The requested layout is already active, so there is nothing to move and the call
            ' counts as a success.
            If GetSettingRegPerUser = 2 And baUtente = True Then
                cn.Close()
                SettingRegChange = True
                Exit Function
            End If

            If GetSettingRegPerUser = 1 And baUtente = False Then
                cn.Close()
                SettingRegChange = True
                Exit Function
            End If

            ' Mode 0 means the settings do not live in this table, so the switch is refused and
            ' reported through the Catch.
            If GetSettingRegPerUser = 0 Then
                Throw New Exception(vbCrLf & "BN__STD.SettingRegChange: Non è possibile cambiare tipo di installazione di Business perchè il registro non è contenuto in Arcproc")
            End If

            ' The four statements run in one transaction, so a failure partway through leaves both
            ' slots unchanged. With baUtente True for user mrossi, the steps are: delete mrossi's
            ' rows, copy the "*" rows as mrossi, set SystemInst to 2, then delete the "*" rows of
            ' the profile.
            trans = cn.BeginTransaction()
            cm.Transaction = trans

            ' The destination slot is cleared first so that the copy cannot collide with rows left
            ' over from an earlier switch.
            cm.CommandText = ParseSql("DELETE FROM regedit " &
                                        " WHERE re_pc = '" & System.Environment.MachineName & "'" &
                                        " AND re_user = '" & Replace(IIf(baUtente = False, "*", stringUserName).ToString, "'", "''") & "'" &
                                        " AND re_software = '" & Replace(strSoftware, "'", "''") & "' " &
                                        " AND re_profil = '" & Replace(strProfilo, "'", "''") & "'", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
            cm.ExecuteNonQuery()

            ' INSERT ... SELECT duplicates every source row of the profile across all details and
            ' properties, changing only re_user to the destination slot.
            cm.CommandText = ParseSql("INSERT INTO regedit (re_pc, re_user, re_software, re_profil, " &
                                        " re_detail, re_nomprop, re_valprop) " &
                                        " SELECT re_pc, '" & Replace(IIf(baUtente = False, "*", stringUserName).ToString, "'", "''") & "', re_software, re_profil, " &
                                        " re_detail, re_nomprop, re_valprop FROM regedit " &
                                        " WHERE re_pc = '" & System.Environment.MachineName & "'" &
                                        " AND re_user = '" & Replace(IIf(baUtente = True, "*", stringUserName).ToString, "'", "''") & "'" &
                                        " AND re_software = '" & Replace(strSoftware, "'", "''") & "' " &
                                        " AND re_profil = '" & Replace(strProfilo, "'", "''") & "'", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
            cm.ExecuteNonQuery()

            ' The SystemInst row is kept under profile "*" and is updated on its own, so later
            ' mode 9 lookups find the new layout.
            cm.CommandText = ParseSql("UPDATE regedit SET re_valprop = '" & IIf(baUtente = True, "2", "1").ToString & "'" &
                                        " WHERE re_pc = '" & System.Environment.MachineName & "'" &
                                        " AND re_user = '*'" &
                                        " AND re_software = '" & Replace(strSoftware, "'", "''") & "' " &
                                        " AND re_profil = '*'" &
                                        " AND re_nomprop = 'SystemInst'", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
            cm.ExecuteNonQuery()
            ' The source slot is removed only after its rows have been copied inside the same
            ' transaction.
            cm.CommandText = ParseSql("DELETE FROM regedit " &
                                        " WHERE re_pc = '" & System.Environment.MachineName & "'" &
                                        " AND re_user = '" & Replace(IIf(baUtente = True, "*", stringUserName).ToString, "'", "''") & "'" &
                                        " AND re_software = '" & Replace(strSoftware, "'", "''") & "' " &
                                        " AND re_profil = '" & Replace(strProfilo, "'", "''") & "'", IIf(PrcConn.ToUpper.IndexOf("SERVER=") > -1, 0, 1))
            cm.ExecuteNonQuery()

            trans.Commit()
            cn.Close()
            ' The in-memory mode changes only after the commit, so a rolled-back switch leaves it
            ' as it was.
            If baUtente = True Then
                GetSettingRegPerUser = 2
            Else
                GetSettingRegPerUser = 1
            End If
            SettingRegChange = True
        Catch ex As Exception
            If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then
                ' The rollback runs only while the connection is still open and a transaction was
                ' started. A failure before BeginTransaction just closes the connection.
                If trans IsNot Nothing Then trans.Rollback()
                cn.Close()
            End If
            If File.Exists(Dir & "\" & "BusNetBatch_" & (Process.GetCurrentProcess.Id).ToString & ".log") Then
                WriteMsgBoxToLog("Error writing REGEDIT table" & vbCrLf & "Error: " & ex.ToString)
            Else
                MsgBox("Error writing REGEDIT table" & vbCrLf & "Error: " & ex.ToString, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
            End If
            SettingRegChange = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the strLingua text for message lMsgId with its placeholders filled from strMsg. When
    ''' the language file or the entry is missing, strMsg is added as a new entry, so the file
    ''' gradually collects every message still to be translated, and strMsg is returned with its "|"
    ''' marks removed.
    ''' </summary>
    Public Shared Function TraduciMessaggio(ByVal strProgram As String, ByVal strDir As String, ByVal strLingua As String, ByVal lMsgId As Long, ByVal strMsg As String) As String
        Dim srIn As StreamReader
        Dim swOut As StreamWriter
        Dim pos As Integer
        Dim Posfine As Integer
        Dim i1, i2 As Integer
        Dim fileinp As String
        Dim fileTxt As String
        Dim LangMsg As String
        ' No separator is inserted, so strDir needs a trailing one: strDir "C:\Lang\", program
        ' "Sales" and language "EN" give "C:\Lang\Sales_EN.int".
        fileinp = strDir & strProgram & "_" & strLingua & ".int"
        fileTxt = ""
        LangMsg = ""
        Try
            If File.Exists(fileinp) Then
                srIn = New StreamReader(fileinp)
                fileTxt = srIn.ReadToEnd
                srIn.Close()
                ' The first occurrence of "<id>:" not preceded by a digit is taken as the entry.
                pos = fileTxt.IndexOf(lMsgId.ToString & ":")
                ' A match at position 0 needs no check. Searching "5:" in "15:ciao*-*5:hi*-*"
                ' first hits index 1, which follows the digit '1', so the search moves on to index
                ' 10 and finds the 5 entry.
                While pos > 0 AndAlso Char.IsDigit(fileTxt(pos - 1))
                    pos = fileTxt.IndexOf(lMsgId.ToString & ":", pos + 1)
                End While
                If pos > -1 Then
                    ' The text starts after the colon and runs to the next "*-*", or to the end of
                    ' the file, and is then trimmed, so an entry may span several lines.
                    pos = fileTxt.IndexOf(":", pos) + 1
                    Posfine = fileTxt.IndexOf("*-*", pos)
                    If Posfine = -1 Then Posfine = fileTxt.Length
                    LangMsg = fileTxt.Substring(pos, Posfine - pos).Trim
                    ' Each "|value|" pair in strMsg, taken left to right, replaces the first
                    ' placeholder pair still left in LangMsg. strMsg "File |a.txt| not found" with
                    ' LangMsg "Il file |x| manca" gives "Il file a.txt manca". Extra values with
                    ' no matching placeholder are dropped.
                    pos = strMsg.IndexOf("|")
                    While pos > -1
                        Posfine = strMsg.IndexOf("|", pos + 1)
                        ' An unpaired final "|" in strMsg has no closing mark, so substitution
                        ' stops there.
                        If Posfine = -1 Then Exit While
                        i1 = LangMsg.IndexOf("|")
                        If i1 > -1 Then
                            i2 = LangMsg.IndexOf("|", i1 + 1)
                            If i2 = -1 Then
                                ' A lone "|" is not a placeholder and is left as written.
                            ElseIf i2 = LangMsg.Length - 1 Then
                                ' When the closing "|" is the last character, nothing follows it,
                                ' so only the head and the value are joined.
                                LangMsg = LangMsg.Substring(0, i1) & strMsg.Substring(pos + 1, Posfine - (pos + 1))
                            Else
                                LangMsg = LangMsg.Substring(0, i1) & strMsg.Substring(pos + 1, Posfine - (pos + 1)) & LangMsg.Substring(i2 + 1)
                            End If
                        End If
                        ' The scan resumes after the closing mark. Because the inserted value
                        ' contains no "|", the next search in LangMsg lands on the following
                        ' placeholder.
                        pos = strMsg.IndexOf("|", Posfine + 1)
                    End While
                    TraduciMessaggio = LangMsg
                Else
                    ' The entry is appended with its "|" marks intact, so a translator can see
                    ' where the values go.
                    swOut = New StreamWriter(fileinp, True)
                    swOut.WriteLine(lMsgId.ToString & ":" & strMsg & "*-*")
                    swOut.Flush()
                    swOut.Close()
                    TraduciMessaggio = strMsg.Replace("|", "")
                End If
            Else
                ' With no language file yet, the folder is created if needed and the file starts
                ' with this first entry.
                If Not Directory.Exists(strDir) Then Directory.CreateDirectory(strDir)
                swOut = New StreamWriter(fileinp)
                swOut.WriteLine(lMsgId.ToString & ":" & strMsg & "*-*")
                swOut.Flush()
                swOut.Close()
                TraduciMessaggio = strMsg.Replace("|", "")
            End If
        Catch ex As Exception
            If File.Exists(Dir & "\" & "BusNetBatch_" & (Process.GetCurrentProcess.Id).ToString & ".log") Then
                WriteMsgBoxToLog("Error during translate message" & vbCrLf & "Error: " & ex.Message)
            Else
                MsgBox("Error during translate message" & vbCrLf & "Error: " & ex.Message, MsgBoxStyle.Exclamation, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
            End If
            ' On any error, the untranslated message without its "|" marks is returned, so the
            ' caller always gets displayable text.
            TraduciMessaggio = strMsg.Replace("|", "")
        End Try
    End Function

End Class
