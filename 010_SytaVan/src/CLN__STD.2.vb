' Shared helpers for this class: converting loosely typed values to typed ones with fixed
' fallbacks, building SQL and report-formula literals for strings, numbers and dates, escaping
' LIKE patterns, converting between hours-minutes-seconds and decimal time, validating numeric
' input, renaming DataTable columns, and deciding from the call stack whether errors should be
' rethrown. The converters NTSCDec and NTSCDate feed several of the others, and the time
' conversions round through ArrDbl. The Public Shared fields act as process-wide settings that any
' caller reads or overwrites.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports System.IO

Imports MSXML2

Imports System.Windows.Forms

Imports System.Reflection
Imports System.Globalization
Imports System.Management 
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Imports SytaVan.CStrings
Imports SytaVan.EncodeString.CCrypt

Partial Public Class CLN__STD

    ' Costante per rilevare se applicazione gira su Table PC
    ' Utilizzata in ContainerNew
    Private Shared ReadOnly SM_CONVERTIBLESLATEMODE As Int32 = &H2003
    Private Shared ReadOnly SM_TABLETPC As Int32 = 86

    ''' <summary>
    ''' The Public Shared fields below hold one value for the whole process, so a change made by any
    ''' caller is seen by every later caller.
    ''' </summary>
    Public Shared ArrDblTipo As String = ""
    ''' <summary>
    ''' Evaluated once when the class is first used, giving the local application data folder of the
    ''' current user.
    ''' </summary>
    Public Shared Dir As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    Public Shared nDpi As Int32 = 0
    Public Shared dMoltiplicatoreInterfaccia As Decimal = 1

    'Parametri impostati in contanier
    Public Shared CodartMaxLen As Integer = 18
    Public Shared SerieMaxLen As Integer = 1

    Public Shared UsePrinterDialogNet As Boolean = False

    Public Shared lWPalmare As Integer = 640
    Public Shared lHPalmare As Integer = 480

    Public Shared arDate As New ArrayList
    Public Shared arDescr As New ArrayList

    Public Shared PrcConn As String = ""

    ' ATTENZIONE la riga seguente deve essere allineata con il parametro lSerial su GetRecord di TBC__PARAM
    Public Shared GetSettingRegPerUser As Int32 = 9

    Public Shared WebDir As String = ""
    Private Shared arCheckInvokeCustomFunction As New ArrayList

    ' Costanti per visualizzazione messaggi custom
    ' ritorna il carattere di separazione dei percorsi nelle cartelle, Windows = "\" , Android = "/"
    Public Shared ReadOnly Property strSep() As String
        Get
            ' Returns a Char that is converted to a one-character String.
            Return IO.Path.DirectorySeparatorChar
        End Get
    End Property

    Private Shared bInError As Boolean = False

    Public Shared IOS As Boolean = False
    Public Shared ANDROID As Boolean = False
    Public Shared Application_StartupPath As String = ""

    ' Solo se FRIENDLY elimino il parametro blocca procedura
    Public Shared FRIENDLY As Boolean = False

    ' Solo in alcune edizioni ho il dipendente opzionale + alias dipendente opzionale + tabelle 5812 in su
    Private Shared BUSIS As Boolean = False
    Public Shared BusinessUp As Boolean = False

    Public Shared TTL_MSG As String = "Messaggio da Business NET"
    ''' <summary>Setta a True per evitare l'esecuzione di call di eventuali CustomSub o CustomFunction</summary>
    Public Shared StopCheckInvokeCustomFunction As Boolean = False

    ' Function utilizzate da Economics
    Public Shared Function IntSetDate(ByVal strIn As String) As String
        Dim strCurDateFormat As String
        Try
            ' The input is always read as Italian day/month/year and written back in the current
            ' culture's short date pattern. A two-digit year pattern such as "M/d/yy" becomes
            ' "M/d/yyyy", so the output always carries four year digits.
            strCurDateFormat = Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
            If strCurDateFormat.IndexOf("yyyy") = -1 Then
                strCurDateFormat = strCurDateFormat.Replace("yy", "yyyy")
            End If

            Return DateTime.Parse(strIn, New CultureInfo("it-IT")).ToString(strCurDateFormat)
        Catch
            ' Any parse or format failure, including a Nothing input, ends here and the original
            ' exception is replaced by this one.
            Throw New Exception("BN__STD - IntSetDate: La data passata (" & strIn & ") non può essere convertita in formato data nazionalizzato in base alle impostazioni del pannello di controllo di windows")
        End Try
    End Function
    Public Shared Function IntSetNum(ByVal strIn As String) As String
        Try
            ' The culture is compared by its exact name, so a related culture such as "it-CH"
            ' takes the conversion path below.
            If Thread.CurrentThread.CurrentCulture.ToString = "it-IT" Then Return strIn

            ' Treats the input as Italian: every "." is removed as a thousands mark and ","
            ' becomes the current currency decimal separator, so "1.234,5" under en-US gives
            ' "1234.5".
            Return strIn.Replace(".", "").Replace(",", Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString())
        Catch
            Throw New Exception("BN__STD - IntSetNum: Il numero passato (" & strIn & ") non può essere convertito in formato numero nazionalizzato in base alle impostazioni del pannello di controllo di windows")
        End Try
    End Function

    <DebuggerStepThrough()> _
    Public Shared Function NTSCStr(ByVal objIn As Object) As String
        If objIn Is Nothing Then
            Return ""
        End If

        ' A DBNull value also comes back as an empty string, because DBNull.ToString returns an
        ' empty string.
        Return objIn.ToString ' formattazione rimandata a function chiamante (se necessario)
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function NTSCDec(ByVal objIn As Object) As Decimal
        If objIn Is Nothing Then
            Return 0
        ElseIf objIn.ToString = "" Then
            Return 0
        ElseIf Not IsNumeric(objIn) Then
            Return 0
        End If
        Return CDec(objIn)
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function NTSCInt(ByVal objIn As Object) As Integer
        If objIn Is Nothing Then
            Return 0
        ElseIf objIn.ToString = "" Then
            Return 0
        ElseIf Not IsNumeric(objIn) Then
            Return 0
        End If
        ' CInt rounds halves to the nearest even value ("2.5" gives 2, "3.5" gives 4). A numeric
        ' value outside the Integer range still throws, because IsNumeric checks only that the
        ' value parses.
        Return CInt(objIn)
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function NTSCDate(ByVal objIn As Object) As DateTime
        If objIn Is Nothing Then
            ' The fallback is a fixed date parsed with the Italian culture, returned for Nothing,
            ' empty and non-date input alike.
            Return DateTime.Parse("01/01/1900", New CultureInfo("it-IT"))
        ElseIf objIn.ToString = "" Then
            Return DateTime.Parse("01/01/1900", New CultureInfo("it-IT"))
        ElseIf Not IsDate(objIn) Then
            Return DateTime.Parse("01/01/1900", New CultureInfo("it-IT"))
        End If
        ' A string input is parsed here with the current culture by CDate, unlike the fallback
        ' literal above.
        Return CDate(objIn) ' attenzione, se già data devo restituire data senza conversioni
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function NTSCLng(ByVal objIn As Object) As Long
        If objIn Is Nothing Then
            Return 0
        ElseIf objIn.ToString = "" Then
            Return 0
        ElseIf Not IsNumeric(objIn) Then
            Return 0
        End If
        Return CLng(objIn)
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function NTSCShort(ByVal objIn As Object) As Short
        If objIn Is Nothing Then
            Return 0
        ElseIf objIn.ToString = "" Then
            Return 0
        ElseIf Not IsNumeric(objIn) Then
            Return 0
        End If
        ' Values outside the Short range pass IsNumeric but make CShort throw an overflow
        ' exception.
        Return CShort(objIn)
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function CDblSQL(ByVal dIn As Decimal) As String
        ' Turns the decimal into a SQL numeric literal by dropping current-culture group
        ' separators and making the decimal separator a point; under it-IT, 1234,5 becomes
        ' "1234.5".
        Return dIn.ToString.Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString, "").Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString, ".")
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function CDblSQL(ByVal strIn As String) As String
        ' Same conversion for text already formatted in the current culture: under it-IT
        ' "1.234,56" becomes "1234.56".
        Return strIn.Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString, "").Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString, ".")
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function CStrSQL(ByVal strIn As String) As String
        ' Wraps the text in single quotes and doubles each embedded quote, so l'auto becomes
        ' 'l''auto'. strIn must not be Nothing; the Object overload handles Nothing and DBNull.
        Return "'" + strIn.Replace("'", "''") + "'"
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function CStrSQL(ByVal objIn As Object) As String
        ' Nothing and DBNull give the bare keyword Null. Any other value is quoted as text, so the
        ' number 5 becomes '5'.
        If objIn Is Nothing Then Return "Null"
        If objIn.Equals(DBNull.Value) Then Return "Null"

        Return CStrSQL(objIn.ToString())
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function CDataSQL(ByVal strIn As String) As String
        '######################################################
        '######################################################
        ' Restituisce la data in formato SQL (nel modulo 
        ' NTSCommonDB_Generic perchè dipendente dal DB
        '######################################################
        '######################################################
        Dim dt As DateTime
        ' In VB a Nothing string equals "", so Nothing also gives the unquoted null.
        If strIn = "" Then
            Return "null"
        End If
        Try
            dt = DateTime.Parse(strIn)
            ' Year, month and day are written without zero padding (month 3, day 7 give "-3-7"),
            ' and any time part is dropped.
            Return "'" & dt.Year & "-" & dt.Month & "-" & dt.Day & "'"
        Catch
            Throw New Exception("BN__STD - CdataSQL: La data passata (" & strIn & ") non può essere convertita in formato SQL perchè non corretta")
        End Try
    End Function
    ' Aggiunto Overload per supportare "DateTime".
    <DebuggerStepThrough()> _
    Public Shared Function CDataSQL(dtIn As DateTime) As String
        ' DateTime.MinValue counts as "no date" and is written as null.
        If dtIn = DateTime.MinValue Then
            Return "null"
        End If

        Try
            Return "'" & dtIn.Year & "-" & dtIn.Month & "-" & dtIn.Day & "'"
        Catch
            Throw New Exception("BN__STD - CdataSQL: La data passata (" & dtIn.ToShortDateString & ") non può essere convertita in formato SQL perchè non corretta")
        End Try
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function CDataOraSQL(ByVal strIn As String) As String
        '######################################################
        '######################################################
        ' Restituisce la data in formato SQL (nel modulo 
        ' NTSCommonDB_Generic perchè dipendente dal DB
        '######################################################
        '######################################################
        Dim dt As DateTime
        If strIn = "" Then
            Return "null"
        End If
        Try
            dt = DateTime.Parse(strIn)
            ' Only the time fields are padded: 9:05:03 becomes "09:05:03" in 24-hour form.
            ' Milliseconds are dropped.
            Return "'" & dt.Year & "-" & dt.Month & "-" & dt.Day & " " & _
                    dt.Hour.ToString("00") & ":" & dt.Minute.ToString("00") & ":" & dt.Second.ToString("00") & "'"
        Catch
            Throw New Exception("BN__STD - CdataSQL: La data passata (" & strIn & ") non può essere convertita in formato SQL perchè non corretta")
        End Try
    End Function
    ' Aggiunto Overload per supportare "DateTime".
    <DebuggerStepThrough()> _
    Public Shared Function CDataOraSQL(dtIn As DateTime) As String

        If dtIn = DateTime.MinValue Then
            Return "null"
        End If

        Try
            Return "'" & dtIn.Year & "-" & dtIn.Month & "-" & dtIn.Day & _
            " " & _
                dtIn.Hour.ToString("00") & _
                ":" & _
                dtIn.Minute.ToString("00") & _
                ":" & _
                dtIn.Second.ToString("00") & _
            "'"
        Catch
            Throw New Exception("BN__STD - CdataSQL: La data passata (" & dtIn.ToString & ") non può essere convertita in formato SQL perchè non corretta")
        End Try
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function CDataSQLAccess(ByVal strIn As String) As String
        '######################################################
        '######################################################
        ' Restituisce la data in formato SQL (nel modulo 
        ' NTSCommonDB_Generic perchè dipendente dal DB
        '######################################################
        '######################################################
        Dim dt As DateTime
        If strIn = "" Then
            Return "null"
        End If
        Try
            dt = DateTime.Parse(strIn)
            ' Builds an Access DATEVALUE call with the date as padded day/month/year inside double
            ' quotes; day 7 of month 3 gives "07/03/" followed by the year.
            Return "DATEVALUE(""" & _
                    dt.Day.ToString("00") & "/" & _
                    dt.Month.ToString("00") & "/" & _
                    dt.Year & """)"
        Catch
            Throw New Exception("BN__STD - CDataSQLAccess: La data passata (" & strIn & ") non può essere convertita in formato SQL per MSAccess perchè non corretta")
        End Try
    End Function
    ' Aggiunto Overload per supportare "DateTime".
    <DebuggerStepThrough()> _
    Public Shared Function CDataSQLAccess(dtIn As DateTime) As String

        If dtIn = DateTime.MinValue Then
            Return "null"
        End If

        Try
            Return "DATEVALUE(""" & _
                dtIn.Day.ToString("00") & _
                "/" & _
                dtIn.Month.ToString("00") & _
                "/" & _
                dtIn.Year & """)"
        Catch
            Throw New Exception("BN__STD - CDataSQLAccess: La data passata (" & dtIn.ToShortDateString & ") non può essere convertita in formato SQL per MSAccess perchè non corretta")
        End Try
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function ConvDataRpt(ByVal strDt As String) As String
        Dim strGiorno, strMese, strAnno As String
        Try
            ' Goes through NTSCDate, so empty or unparsable text gives the fallback date rather
            ' than an exception. Month and day are padded to two digits in the
            ' Date(year,month,day) result.
            strGiorno = NTSCDate(strDt).Day.ToString.PadLeft(2, "0"c)
            strMese = NTSCDate(strDt).Month.ToString.PadLeft(2, "0"c)
            strAnno = NTSCDate(strDt).Year.ToString

            Return "Date(" & strAnno & _
                    "," & strMese & _
                    "," & strGiorno & ")"
        Catch ex As Exception
            Throw New Exception("BN__STD - ConvDataRpt: La data passata (" & strDt & ") non può essere convertita in formato per Crystal repot perchè non corretta")
        End Try
    End Function
    <DebuggerStepThrough()> _
    Public Shared Function ConvStrRpt(ByVal strIn As String) As String
        'la stringa in ingresso deve essere compresa tra doppi apici
        Dim nIns, nApertoChiuso As Integer
        Dim strOut As String

        strOut = ""
        'Attenzione tutte le funzioni di questo modulo vanno compilate con
        '"CompilerOptions\Set Option\Option Strict = Off"
        'altrimnti viene compilato anche il return strOut oltre il try
        nApertoChiuso = 0
        nIns = 0

        Try

            ' Web/Bis path: double quotes become single quotes and "§" becomes "_". Runs of quotes
            ' are collapsed to one, then every quote is doubled, and the text is wrapped in single
            ' quotes unless it already starts with one. For example, it's gives 'it''s' and abc
            ' gives 'abc'.
            If IsWebApp() Or IsBis() Then
                strOut = strIn.Replace("""", "'").Replace("§", "_")
                While strOut.IndexOf("''") >= 0
                    strOut = strOut.Replace("''", "'")
                End While
                strOut = strOut.Replace("'", "''")
                If strOut <> "" Then
                    If Not strOut(0) = "'"c Then
                        strOut = "'" + strOut + "'"
                    End If
                End If
                Return strOut
            End If

            strOut = ""
            nApertoChiuso = 1
            ' InStr is 1-based. Each pass copies the text up to the next double quote and writes a
            ' single quote in its place, so say "hi" becomes "say 'hi'" wrapped in double quotes.
            ' Adjacent quotes produce a zero-length Mid, which is harmless.
            nIns = InStr(strIn, """")
            While nIns <> 0
                strOut += Mid(strIn, nApertoChiuso, nIns - nApertoChiuso) + "'"
                nApertoChiuso = nIns + 1
                nIns = InStr(nApertoChiuso, strIn, """")
            End While
            Return """" & strOut + Mid(strIn, nApertoChiuso) & """"
        Catch ex As Exception
            Throw New Exception("BN__STD - ConvStrRpt: La stringa passata (" & strIn & ") non può essere convertita in formato per Crystal repot perchè non corretta")
        End Try
    End Function

    ''' <summary>
    ''' Sostituisce i caratteri riservati per una ricerca in like con caratteri stringa
    ''' </summary>
    ''' <param name="strValueWithoutWildcards"></param>
    ''' <returns></returns>
    <DebuggerStepThrough()> _
    Public Shared Function NTSTraduciLikeValue(ByVal strValueWithoutWildcards As String) As String
        Dim strReturn As String = ""
        Try
            Dim strBuilder As New StringBuilder
            For i As Integer = 0 To strValueWithoutWildcards.Length - 1
                Dim c As Char = strValueWithoutWildcards.Chars(i)
                ' Brackets make LIKE match these characters literally and doubling escapes the
                ' quote: "50%" becomes "50[%]" and a'b becomes a''b. The result is not quoted and
                ' carries no wildcards; the caller adds them.
                If c = "*" Or c = "%" Or c = "[" Or c = "]" Then
                    strBuilder.Append("[").Append(c).Append("]")
                ElseIf c = "'" Then
                    strBuilder.Append("''")
                Else
                    strBuilder.Append(c)
                End If
            Next
            strReturn = strBuilder.ToString()
        Catch ex As Exception
            Throw New Exception("BN__STD - NTSTraduciLikeValue: La stringa passata (" & strValueWithoutWildcards & ") non è stata convertita")
        End Try
        Return strReturn
    End Function

    <DebuggerStepThrough()> _
    Public Shared Function ConvOra60Ora100(ByVal dValore As Decimal, ByVal nDecSuTempiDiba As Integer) As Decimal
        'converte il valore_ora da 60 a 100
        Dim dVal60 As Decimal = 0
        Dim dVal100 As Decimal = 0

        Dim Hh As Decimal
        Dim Mm As Decimal
        Dim Ss As Decimal

        Hh = 0 : Mm = 0 : Ss = 0
        dVal60 = 0 : dVal100 = 0

        ' Any decimal count outside 1 to 8 falls back to 4.
        If nDecSuTempiDiba <= 0 Then
            nDecSuTempiDiba = 4
        End If
        If nDecSuTempiDiba >= 9 Then
            nDecSuTempiDiba = 4
        End If

        Hh = Int(dValore)
        ' The input is read as H.MMSS. The tiny addend keeps a fraction such as .30 from landing
        ' just below 30 after the multiplication and being truncated to 29.
        dVal60 = NTSCDec((dValore - Hh + 0.0000000001) * 100)
        ' Arrotondo prima di troncare
        dVal60 = ArrDbl(dVal60, nDecSuTempiDiba)
        Mm = Int(dVal60)
        Ss = NTSCDec((dVal60 - Mm + 0.0000000001) * 100)
        ' Arrotondo eventuali errori imprecisione 
        ' trasformazione (25 -> 0.25 -> 25)
        Ss = ArrDbl(Ss, 0)
        ' Example for 1.3030: Hh is 1, Mm is 30 and Ss is 30, giving 1830 seconds, and 1 +
        ' 1830/3600 is rounded to 1.5083. For 1.30 the result is 1.5.
        dVal60 = (Mm * 60) + (Ss)

        dVal60 = Hh + (dVal60 / 3600)
        dVal100 = ArrDbl(dVal60, nDecSuTempiDiba)

        ConvOra60Ora100 = dVal100

    End Function
    <DebuggerStepThrough()> _
    Public Shared Function ConvOra100Ora60(ByVal dValore As Decimal) As Decimal
        'converte il valore_ora da 100 a 60
        Dim dVal60 As Decimal = 0
        Dim dVal100 As Decimal = 0

        Dim Hh As Decimal
        Dim Mm As Decimal
        Dim Ss As Decimal

        Hh = 0 : Mm = 0 : Ss = 0
        dVal100 = 0 : dVal60 = 0
        Hh = Fix(dValore)
        ' Inverse of ConvOra60Ora100, from decimal hours to H.MMSS. The fraction is scaled to
        ' ten-thousandths of an hour, turned into seconds, and the +0.5 followed by Fix rounds to
        ' the nearest second.
        dVal60 = NTSCDec((dValore - Hh + 0.00000000001) * 10000)
        dVal60 = NTSCDec(((dVal60 * 3600) / 10000) + 0.5)
        Mm = Fix(dVal60 / 60)
        Ss = Fix(dVal60 - (Mm * 60))
        If Ss > 59 Then
            Mm = Mm + 1
            Ss = Ss - 60
        End If
        ' Carries a full 60 into the next unit so the MM and SS digits stay below 60.
        If Mm > 59 Then
            Hh = Hh + 1
            Mm = Mm - 60
        End If
        ' Example for 1.5083: the fraction gives 1829.88 seconds, plus 0.5 gives 1830.38, so Mm is
        ' 30 and Ss is 30, and the result is 1.3030.
        dVal100 = Hh + (Mm / 100) + (Ss / 10000)
        'Corretta perdita millesimi
        dVal100 = ArrDbl(dVal100, 4) 'ATTENZIONE, conversione fatta su 4 decimali, modifare se cambiano le gestione ORE/CENTESIMI 

        ConvOra100Ora60 = dVal100

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function ConvOra60Minuti(ByVal dValore As Decimal) As Decimal
        'converte ore e minuti da 100 a 60
        Dim dOutput As Decimal = 0
        Dim dOre100 As Decimal = 0
        Dim dMinuti60 As Decimal = 0
        Dim dSecondi100 As Decimal = 0

        ' Despite the variable names, the input is H.MMSS and the output is decimal minutes. Whole
        ' hours become minutes, the first two fraction digits are the minutes and the next two are
        ' the seconds.
        dMinuti60 = Fix(dValore) * 60
        dSecondi100 = ArrDbl((dValore - Fix(dValore)) * 100, 2) 'arrotondamento a 2 necessario per risolvere i problemi di calcolo di double nel troncamento ai minuti
        dSecondi100 = Fix(dSecondi100)
        dOre100 = ArrDbl(((dValore - Fix(dValore)) - (dSecondi100 / 100)) * 10000, 0)
        dSecondi100 = ArrDbl(dSecondi100 + dMinuti60, 0)
        ' Seconds are turned into hundredths of a minute. For example 1.3030 gives 60 + 30 minutes
        ' plus 30/60, so 90.5.
        dOre100 = ArrDbl((dOre100 / 60) * 100, 2)
        dOutput = dSecondi100 + (dOre100 / 100)

        ConvOra60Minuti = dOutput

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function ConvMinutiOra60(ByVal dValore As Decimal) As Decimal
        'converte minuti da 60 a ore.minuti
        Dim dVal60 As Decimal = 0
        Dim dMin100 As Decimal = 0
        Dim dOre100 As Decimal = 0
        Dim dMin60 As Decimal = 0

        ' Inverse of ConvOra60Minuti. The integer part is whole minutes and only the first two
        ' fraction digits count as hundredths of a minute, which are turned into seconds.
        dOre100 = Fix(dValore)
        dMin100 = Fix((dValore - dOre100) * 100)
        dMin100 = Fix((dMin100 / 100) * 60)
        dMin60 = Fix(dOre100 / 60)
        dOre100 = dOre100 - (dMin60 * 60)

        ' Example for 90.5: 50 hundredths give 30 seconds, and 90 minutes give 1 hour and 30
        ' minutes, so the result is 1.3030. An input of 90.509 gives the same result because the
        ' extra digit is truncated.
        dVal60 = ArrDbl(dMin60 + (dOre100 / 100) + (dMin100 / 10000), 4)

        ConvMinutiOra60 = dVal60

    End Function

    ''' <summary>
    ''' Walks the call stack from this method outward, looking only at frames whose class lies
    ''' in namespace SytaVan. The first frame from a form-type class decides the result. Without
    ''' one, the result is True only when at least two frames come from CLE, CLF, CLX, CLD, CLH
    ''' or CLY classes, or when an SBS_CORE frame was seen.
    ''' </summary>
    Public Shared Function GestErrorCallThrow() As Boolean
        Dim blnGestError As Boolean = True
        ' Frame 0 is this method itself. The loop moves outward toward the outermost caller, so
        ' the form frame nearest to the error decides the result.
        Dim tc As New StackTrace
        Dim nCount, nChiama As Integer
        Dim strClass, strMiniClass, strGruppoForm As String
        Dim blnCleSial As Boolean = False
        Dim blnSbsCore As Boolean = False

        nCount = 0
        nChiama = 0
        strClass = ""
        blnCleSial = False
        blnSbsCore = False
        While nCount < tc.FrameCount
            If tc.GetFrame(nCount).GetMethod.ReflectedType.Namespace = "SytaVan" Then
                strClass = tc.GetFrame(nCount).GetMethod.ReflectedType.Name.ToUpper
                ' Requires every class name in the namespace to have at least three characters, or
                ' Substring throws.
                strMiniClass = strClass.Substring(0, 3).ToUpper
                If strClass = "SBS_CORE" Then blnSbsCore = True
                If strClass.ToUpper = "CLE__SIAL" Then blnCleSial = True

                ' blnCleSial stays set once a CLE__SIAL frame is passed, so any form frame found
                ' farther out then returns False.
                If blnCleSial Then
                    If strMiniClass = "FRM" OrElse strMiniClass = "FRO" OrElse strMiniClass = "FRK" Then
                        Return False
                    End If
                End If

                ' Classes whose name contains FRM__CHIL are neither deciding frames nor counted;
                ' they are skipped.
                If (strMiniClass = "FRM" OrElse strMiniClass = "FRO" OrElse strMiniClass = "FRK") _
                    AndAlso strClass.ToUpper.IndexOf("FRM__CHIL") = -1 Then
                    If Not strClass.StartsWith("FRMMENU") Then Return True
                    Return False
                ElseIf strMiniClass = "CLE" OrElse strMiniClass = "CLF" OrElse strMiniClass = "CLX" _
                    OrElse strMiniClass = "CLD" OrElse strMiniClass = "CLH" OrElse strMiniClass = "CLY" Then
                    nChiama += 1
                End If
            End If
            nCount += 1
        End While
        ' With no deciding form frame, fewer than two library-class frames gives False unless an
        ' SBS_CORE frame was met.
        If nChiama < 2 Then blnGestError = False
        If Not blnGestError And blnSbsCore Then Return True
        Return blnGestError
    End Function


    <DebuggerStepThrough()> _
    Public Shared Function ValNum(ByRef strValore As String, ByVal strNomeCampo As String, _
                                    ByVal dMin As Decimal, ByVal dMax As Decimal, ByVal nDecimali As Integer, _
                                    Optional ByRef strErrorMessage As String = "") As Boolean

        Dim dNumero As Decimal = 0
        ' The message is built before any check and written to strErrorMessage only on failure; on
        ' success that argument is left as it was.
        Dim strErroreInformazioni As String = "Nel campo '" & strNomeCampo & "' è possibile inserire solo valori numerici compresi tra " & dMin & " e " & dMax

        ' Parsing uses the current culture. Text that is empty or not a number fails with the
        ' range message.
        If Not Decimal.TryParse(strValore, dNumero) Then
            strErrorMessage = strErroreInformazioni
            Return False
        End If

        ' The range is checked before rounding, so the original value must already lie within dMin
        ' to dMax.
        If dNumero < dMin Or dNumero > dMax Then
            strErrorMessage = strErroreInformazioni
            Return False
        Else
            ' Math.Round rounds halves to even, so 2.345 rounded to 2 decimals gives 2.34, and
            ' that text is written back through the ByRef argument. A negative nDecimali makes
            ' Math.Round throw.
            dNumero = Math.Round(dNumero, nDecimali)
            strValore = dNumero.ToString
            Return True
        End If

    End Function

    'Funzione per la rinomina dei campi nelle datatable dalla strTableNameStd a strNewTableName e dalla strPrefStd a strNewPref
    Public Shared Function CambiaPrefissoCampiDatatable(ByRef dttIn As DataTable, ByVal strTableNameStd As String, _
                                                        ByVal strNewTableName As String, ByVal strPrefStd As String, _
                                                        ByVal strNewPref As String) As Boolean
        Try
            ' A missing table counts as success and nothing is changed.
            If dttIn Is Nothing Then Return True

            If dttIn.TableName = strTableNameStd Then
                dttIn.TableName = strNewTableName
            End If
            Dim nLenPref As Integer
            nLenPref = strPrefStd.Length
            For Each dc As DataColumn In dttIn.Columns
                ' The match is case-sensitive and only the leading prefix is replaced: with prefix
                ' "xx_" and new prefix "yy_", "xx_cod" becomes "yy_cod". An empty strPrefStd
                ' prepends strNewPref to every column. A new name that clashes with an existing
                ' column throws, and the exception reaches the caller.
                If dc.ColumnName.StartsWith(strPrefStd) Then
                    dc.ColumnName = strNewPref + dc.ColumnName.Substring(nLenPref)
                End If
            Next
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function IsWindowsUser() As Boolean
        Dim bRet As Boolean = True
        Try

            Dim Manager As Int32
            ' Asks the service control manager for read, write and execute access. A nonzero
            ' handle means the process holds those rights, and the method then returns False.
            Manager = OpenSCManager(Nothing, Nothing, GENERIC_READ Or GENERIC_WRITE Or GENERIC_EXECUTE)

            If Manager <> 0 Then
                bRet = False
            Else
                bRet = True
            End If

            ' The handle is closed in both branches, including when it is zero. Any exception
            ' makes the result True, the same as a refused open.
            CloseServiceHandle(Manager)
        Catch ex As Exception
            bRet = True
        End Try
        IsWindowsUser = bRet
    End Function

End Class
