Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Management
Imports System.Diagnostics
Imports System.IO
Imports System.Collections.Generic


Partial Public Class CLN__STD

#Region " Traduzione tipi numerazione "
    ''' <summary>
    ''' Returns the description for a numbering-type code by exact string match against the cases
    ''' below. Because retString starts as strIn, an unknown code comes back unchanged, so "CP2"
    ''' gives "N.configuratore di prodotto" while "ZZ" gives "ZZ". Some codes, such as "AL" or "FT",
    ''' map to themselves, so a result equal to the input does not prove the code was unknown.
    ''' </summary>
    Public Shared Function TraduciTipoNumerazione(ByVal strIn As String) As String
        Dim retString As String = strIn
        Select Case strIn
            Case "!"
                retString = "Offerte (CRM)"
            Case "#"
                retString = "Impegni su commessa"
            Case "$"
                retString = "Ordini Forn.aperti"
            Case "A"
                retString = "Fatture emesse"
            Case "AA"
                retString = "Numerazioni articolo"
            Case "AD"
                retString = "Aree di download"
            Case "AF"
                retString = "File delle aree di download"
            Case "AL"
                retString = "AL"
            Case "AP"
                retString = "Ultima anagrafica percipiente"
            Case "AV"
                retString = "AV"
            Case "B"
                retString = "D.D.T. emessi"
            Case "BC"
                retString = "N.progressivi barcode"
            Case "C"
                retString = "Corrispettivi emessi"
            Case "C1"
                retString = "Assist. Problemi/soluzioni"
            Case "C2"
                retString = "Assist. Elenco ricambi"
            Case "C3"
                retString = "Assist. Chiamate"
            Case "C4"
                retString = "Assist. Attività da svolgere"
            Case "C5"
                retString = "Assist. Attività eseguite"
            Case "C6"
                retString = "Assist. Contratti di assistenza"
            Case "C7"
                retString = "CRM Attività"
            Case "C8"
                retString = "CRM Leads"
            Case "C9"
                retString = "CRM Opportunità"
            Case "CC"
                retString = "Clienti"
            Case "CE"
                retString = "N.progressivi cespiti"
            Case "CL"
                retString = "Collaudi"
            Case "CO"
                retString = "N.progressivi commesse C.A."
            Case "CP"
                retString = "Configurat.per famiglia"
            Case "CP2"
                retString = "N.configuratore di prodotto"
            Case "CQ"
                retString = "Configurat.per articolo"
            Case "CQ2"
                retString = "N.contratti quadro"
            Case "DA"
                retString = "Distinte"
            Case "DT"
                retString = "N.documenti associati ai task"
            Case "EA"
                retString = "Scadenze"
            Case "EL"
                retString = "N.ultimo elenco intracomunitario presentato"
            Case "F"
                retString = "Ricevute fiscali"
            Case "F4"
                retString = "Progressivo F24"
            Case "FF"
                retString = "Fornitori"
            Case "FL"
                retString = "N.flussi finanziari"
            Case "FT"
                retString = "FT"
            Case "G"
                retString = "Avanz.produzione"
            Case "GP"
                retString = "Assist. Prepagati e monte-ore"
            Case "H"
                retString = "Ordini produzione"
            Case "IC"
                retString = "N.progressivi transazioni intracomunitarie"
            Case "IM"
                retString = "Progressivo interessi di mora"
            Case "IN"
                retString = "IN"
            Case "IP"
                retString = "IP"
            Case "IV"
                retString = "IV"
            Case "L"
                retString = "Fatture ricevute"
            Case "LO"
                retString = "N.progressivi lotti"
            Case "M"
                retString = "D.D.T. ricevuti"
            Case "MA"
                retString = "Numerazione attività"
            Case "MF"
                retString = "N.movimenti finanziari previsti"
            Case "MT"
                retString = "N.matricole"
            Case "MU"
                retString = "MU"
            Case "NC"
                retString = "Rapp.non conformità"
            Case "NS"
                retString = "NS"
            Case "NT"
                retString = "NT"
            Case "O"
                retString = "Ordini fornitori"
            Case "OG"
                retString = "N.progressivo organigramma"
            Case "OL"
                retString = "N.progressivi proposte d'ordine"
            Case "OO"
                retString = "N.progressivi oggetti ole"
            Case "OP"
                retString = "N.progressivi liste di produzione"
            Case "P"
                retString = "Protocolli acq/vend"
            Case "P1"
                retString = "Fatture (parcellazione)"
            Case "P2"
                retString = "Avv.parc./notula (par.)"
            Case "P3"
                retString = "Corrispettivi (parc.)"
            Case "P9"
                retString = "P9"
            Case "PA"
                retString = "N.progressivi movimenti di C.A."
            Case "PD"
                retString = "Prot. docum. PM"
            Case "PE"
                retString = "PE"
            Case "PK"
                retString = "Lista Picking"
            Case "PR"
                retString = "Comm. Sempl. Preventivi Commessa semplice"
            Case "PX"
                retString = "N.progressivi movimenti di NUOVA C.A."
            Case "Q"
                retString = "Preventivi"
            Case "R"
                retString = "Impegni clienti"
            Case "RO"
                retString = "Numer. RDA/RDO"
            Case "RT"
                retString = "N.progressivi ritenute"
            Case "S"
                retString = "Fatture ricev.fiscali"
            Case "SA"
                retString = "SA"
            Case "SG"
                retString = "SG"
            Case "SM"
                retString = "Numerazioni RSM"
            Case "SP"
                retString = "N.schemi di commessa"
            Case "SS"
                retString = "Sottoconti"
            Case "T"
                retString = "Carico da produzione"
            Case "TP"
                retString = "Numerazione attività da svolgere"
            Case "TS"
                retString = "Timesheet (manodopera)"
            Case "U"
                retString = "Scarico a produzione"
            Case "UB"
                retString = "UB"
            Case "UC"
                retString = "Unità di carico"
            Case "V"
                retString = "Packing List"
            Case "V1"
                retString = "Codice pacco"
            Case "VV"
                retString = "Impegni Clienti aperti"
            Case "W"
                retString = "Note di prelievo"
            Case "X"
                retString = "Imp.di trasferimento"
            Case "Y"
                retString = "Impegni produzione"
            Case "Z"
                retString = "Bolle di mov. interna"
            ' No match leaves retString holding the original input, which becomes the return
            ' value.
            Case Else

        End Select
        ' Assigning to the function name sets the return value, which is either the mapped
        ' description or the untouched input.
        TraduciTipoNumerazione = retString

    End Function
#End Region

#Region " Metodi per monitorare i tempi di esecuzione "

    ''' <summary>
    ''' Clears both trace lists and records index 0 as "Start" at the current time. TraceStop
    ''' measures every "Totale" column from arDate(0), so this call must come before any TraceNow
    ''' for the totals to be meaningful.
    ''' </summary>
    Public Shared Sub TraceStart()
        arDate.Clear()
        arDescr.Clear()
        arDescr.Add("Start")
        arDate.Add(Now)
    End Sub

    ''' <summary>
    ''' Adds one checkpoint. arDescr and arDate are always appended together, so they stay aligned
    ''' by index. An empty description is allowed, and TraceStop then labels the row with its index
    ''' number.
    ''' </summary>
    Public Shared Sub TraceNow(Optional ByVal strDescr As String = "")
        arDescr.Add(strDescr)
        arDate.Add(Now)
    End Sub

    ''' <summary>
    ''' Closes the series with a "Stop" entry and prints one table row for each entry after index 0.
    ''' The table goes to Trace.txt under Dir, to the console and, unless bNonAvvisare is set, to a
    ''' message box. bRicreaFile=True overwrites the file, because append is Not bRicreaFile. The
    ''' lists are not cleared here, so later TraceNow or TraceStop calls extend the same series. Any
    ''' exception is caught and discarded.
    ''' </summary>
    Public Shared Sub TraceStop(Optional ByVal strDescr As String = "", _
                                Optional bRicreaFile As Boolean = True, _
                                Optional bNonAvvisare As Boolean = False)
        Try
            Dim strDiff As String
            ' The stop time is recorded first, so the last row measures up to this call and not up
            ' to the end of formatting.
            arDate.Add(Now)
            arDescr.Add("Stop")
            ' Creo uno stringbuilder per prendere una riga di testo da inviare a console e file 
            Dim sb As New StringBuilder
            ' Parte superiore della grid delle tracce
            sb.AppendLine("----------------------" + IIf(strDescr <> "", " " & strDescr & " ", "").ToString + "----------------------")
            ' Column headers: "Totale" is elapsed time since Start, and "Parziale" is elapsed time
            ' since the previous checkpoint.
            sb.AppendLine("|- Descrizione -----------------|--- Totale ---|-- Parziale --|")
            sb.AppendLine("|-------------------------------|--------------|--------------|")
            ' Per ogni traccia calcolo differenza 
            For i As Integer = 1 To arDate.Count - 1
                ' strDiff first holds the row label. It is then reused as the ByRef output buffer
                ' for the two time strings.
                strDiff = NTSCStr(arDescr(i))
                If strDiff.Trim = "" Then strDiff = i.ToString
                ' The label plus a space is padded with dashes and cut to 28 characters. For
                ' example, "Load" becomes "Load " followed by 23 dashes, and labels longer than 27
                ' characters are truncated.
                sb.Append("|- " + (strDiff + " ").PadRight(28, "-"c).Substring(0, 28) + "-|")
                ' Cumulative time for this row, from the Start entry to checkpoint i.
                CalcolaDifferenzeTempi(NTSCDate(arDate(0)), NTSCDate(arDate(i)), strDiff)
                ' The formatted time is right-aligned to the width tableads inside the column.
                sb.Append(strDiff.PadLeft(tableads, " "c) + "|")
                ' Partial time for this row, from checkpoint i-1 to checkpoint i. With entries at
                ' 0 s, 1.2 s and 3.5 s, row 2 shows a total of 03.500 and a partial of 02.300.
                CalcolaDifferenzeTempi(NTSCDate(arDate(i - 1)), NTSCDate(arDate(i)), strDiff)
                sb.AppendLine(strDiff.PadLeft(tableads, " "c) + "|")
            Next
            ' Parte inferiore della grid delle tracce
            sb.AppendLine("|-------------------------------|--------------|--------------|")

            ' Scrivo sul file e sulla console 
            Dim sw As New StreamWriter(Dir & "\Trace.txt", Not bRicreaFile)
            ' The whole table is written in one call, and the file is then closed so the next
            ' TraceStop can reopen it.
            sw.WriteLine(sb.ToString)
            'Fix problema quando faccio writeline in colonna .000 appare davanti alla linea successiva 
            sw.Write(vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf)
            sw.Flush()
            sw.Close()
            ' The same text is echoed to the console, so a run without a UI still shows the
            ' timings.
            System.Console.WriteLine(sb.ToString)

            ' The message box blocks until dismissed, which is why callers can suppress it with
            ' bNonAvvisare.
            If bNonAvvisare = False Then MsgBox("Generato il file di monitoraggio prestazioni '" + Dir + "\Trace.txt")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Formats dtEnd minus dtStart into strDiff as "ss.fff". It adds "mm." in front when the
    ''' minutes component is nonzero, and "hh:" in front when the hours component is nonzero. For 2
    ''' min 3.045 s the result is "02.03.045". Whole days are dropped, because only the Hours,
    ''' Minutes, Seconds and Milliseconds components are used.
    ''' </summary>
    Public Shared Sub CalcolaDifferenzeTempi(ByVal dtStart As Date, ByVal dtEnd As Date, ByRef strDiff As String)
        Dim tsDiff As TimeSpan
        tsDiff = dtEnd.Subtract(dtStart)
        strDiff = tsDiff.Seconds.ToString("00") & "." & tsDiff.Milliseconds.ToString("000")
        ' Minutes are added only when nonzero, even when hours follow. So 1 h 0 m 5.250 s gives
        ' "01:05.250".
        If tsDiff.Minutes <> 0 Then strDiff = tsDiff.Minutes.ToString("00") & "." & strDiff
        If tsDiff.Hours <> 0 Then strDiff = tsDiff.Hours.ToString("00") & ":" & strDiff
    End Sub
#End Region

#Region " Codifica Password one-way "

    ''' <summary>
    ''' The debugger steps over this method instead of entering it.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function CodificaPasswordOneWay(ByVal strUtente As String, ByVal strPassword As String) As String
        ' dtCodificaPwd is shared across calls, and 1900-01-01 marks that no call has happened
        ' yet. If the previous call was less than 25 ms ago, this call waits 25 ms first.
        If dtCodificaPwd <> New Date(1900, 1, 1) AndAlso (Now - dtCodificaPwd).TotalMilliseconds < 25 Then
            System.Threading.Thread.Sleep(25)
        End If
        dtCodificaPwd = Now
        Dim strUtenteOneWay As String = ""
        ' The user name is uppercased before hashing, so "Mario" and "MARIO" produce the same
        ' SHA-256 value. That value is encoded as Base64.
        strUtenteOneWay = Convert.ToBase64String(New System.Security.Cryptography.SHA256Managed().ComputeHash(System.Text.Encoding.UTF8.GetBytes(strUtente.ToUpper)))
        ' Aggiungo stringa predefinita in modo da complicare la decodifica 
        strUtenteOneWay &= "<PASSWORD_PEPPER>"
        ' The output is the Base64 of SHA-512 over the password followed by the derived user
        ' string. It is deterministic, so a stored value is checked by recomputing it from the
        ' same user name and password.
        Return Convert.ToBase64String(New System.Security.Cryptography.SHA512Managed().ComputeHash(System.Text.Encoding.UTF8.GetBytes(strPassword & strUtenteOneWay)))
    End Function
#End Region

#Region " Generazione password temporanee "
    ''' <summary>
    ''' Builds a string of exactly lLunghezza characters. A length of zero or less returns an empty
    ''' string immediately.
    ''' </summary>
    Public Shared Function GeneraPasswordTemporanea(ByVal lLunghezza As Int32) As String
        GeneraPasswordTemporanea = ""
        Dim nNumeroCasuale As Integer
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
        ' A four-byte buffer, refilled on each pass and read as one UInt32.
        Dim abCasuali(3) As Byte
        While GeneraPasswordTemporanea.Length < lLunghezza
            rng.GetBytes(abCasuali)
            ' The random UInt32 is reduced modulo the size of the range and offset by tababi. This
            ' gives a character code from tababi to tabconc inclusive.
            nNumeroCasuale = tababi + CInt(BitConverter.ToUInt32(abCasuali, 0) Mod CUInt(tabconc - tababi + 1))
            ' Codes falling strictly inside either of the two excluded ranges are skipped. The
            ' loop then draws again, so the result never contains those characters.
            If Not (nNumeroCasuale > tabappr AndAlso nNumeroCasuale < tabcaaf) _
            AndAlso Not (nNumeroCasuale > tabccag AndAlso nNumeroCasuale < tabcena) Then
                ' Only accepted codes are converted with Chr and appended. Each append adds one
                ' character until the required length is reached.
                GeneraPasswordTemporanea &= Chr(nNumeroCasuale)
            End If
        End While
    End Function
#End Region

#Region " Registry "

    ''' <summary>
    ''' Returns the 1-based positions of every "S" in strModuli, separated by ", ". For example,
    ''' "SNS" gives "1, 3". The comparison is case-sensitive, so "s" is not counted.
    ''' </summary>
    Public Shared Function GetNumeroModuliAbilitati(ByVal strModuli As String) As String
        GetNumeroModuliAbilitati = ""
        For i As Int32 = 0 To strModuli.Length - 1
            If strModuli(i) = "S" Then
                GetNumeroModuliAbilitati &= (i + 1).ToString & ", "
            End If
        Next
        ' Removes the trailing ", " left by the loop. When no "S" was found the string stays empty
        ' and is returned as "".
        If GetNumeroModuliAbilitati.Length > 0 Then GetNumeroModuliAbilitati = GetNumeroModuliAbilitati.Substring(0, GetNumeroModuliAbilitati.Length - 2)
    End Function
#End Region


End Class
