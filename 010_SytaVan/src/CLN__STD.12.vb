Imports System.Data.Odbc
Imports System.Math
Imports System.Reflection
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Partial Public Class CLN__STD


#Region " TAGS"      'ATTENZIONE LA StopCheckInvokeCustomFunction VIENE SETTATA A TRUE SOLO QUANDO DIRETTAMENTE CLx singola funzione (altrimenti gira tutto inesorabilmente...)
#End Region

    ''' <summary>
    ''' Replaces strPwd with a reversible character shuffle. Each character's Asc code is XORed with
    ''' the string length and then raised by its index; index Mod length is just the index, because
    ''' the index is always below the length. Example "ab" (length 2): 97 Xor 2 = 99, plus 0 gives
    ''' "c"; 98 Xor 2 = 96, plus 1 gives "a"; so the result is "ca". An empty string returns True
    ''' unchanged. On any exception a message box is shown and False is returned.
    ''' </summary>
    Public Shared Function Codifica(ByRef strPwd As String) As Boolean
        Dim tmpPwd As String = ""
        Dim nCarCod As Integer
        Dim nCarPwd As Integer

        Try
            For nCarCod = 0 To strPwd.Length - 1
                'Codifico particolare funzione algebrica del carattere di strPwd in ascii (e poi <-> char)
                nCarPwd = Asc(strPwd(nCarCod)) Xor strPwd.Length       'xor con lunghezza pwd
                nCarPwd = nCarPwd + (nCarCod Mod strPwd.Length)        'offset in base alla posizione
                tmpPwd = tmpPwd & Chr(nCarPwd)
            Next

            ' strPwd is only overwritten after the whole loop has finished, so a failure midway
            ' leaves the caller's value as it was.
            strPwd = tmpPwd

            Codifica = True

        Catch ex As Exception
            MsgBox("Error in CLN__STD.Codifica" & vbCrLf & "Error: " & ex.ToString, MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
        End Try

    End Function

    ''' <summary>
    ''' Inverts Codifica by applying its two steps in reverse order: first subtract the index, then
    ''' XOR with the length. This works because both functions see the same length. Example "ca": 99
    ''' - 0 = 99, Xor 2 = 97 "a"; 97 - 1 = 96, Xor 2 = 98 "b"; this gives back "ab". Swapping the
    ''' two steps would not in general undo the encoding. Error handling is the same as in Codifica.
    ''' </summary>
    Public Shared Function Decodifica(ByRef strPwd As String) As Boolean
        Dim nCarCod As Integer
        Dim nCarPwd As Integer
        Dim tmpPwd As String = ""

        Try

            For nCarCod = 0 To strPwd.Length - 1
                'Decodifico particolare funzione algebrica del carattere di strPwd in ascii (e poi <-> char)
                nCarPwd = Asc(strPwd(nCarCod)) - (nCarCod Mod strPwd.Length) 'offset in base alla posizione
                nCarPwd = nCarPwd Xor strPwd.Length                          'xor con lunghezza pwd
                tmpPwd = tmpPwd & Chr(nCarPwd)
            Next

            strPwd = tmpPwd

            Decodifica = True

        Catch ex As Exception
            MsgBox("Error in CLN__STD.Decodifica" & vbCrLf & "Error: " & ex.ToString, MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, "Messaggio da " & IIf(FRIENDLY, "Friendly", "Bus.Net").ToString)
        End Try
    End Function

    ''' <summary>
    ''' Tries to redirect a standard call to a same-named public instance method declared on
    ''' oCurrClass's runtime type or, failing that, on its direct base type. A candidate qualifies
    ''' when its signature text, minus the closing parenthesis, is a strict prefix of oFun's, so it
    ''' takes a leading subset of oFun's parameters. The longest such candidate wins. Its arguments
    ''' come from the first items of oIn, its ByRef changes are copied back into oIn, and its return
    ''' value goes to oOut. Returns True only when a candidate was invoked.
    ''' </summary>
    Public Shared Function CheckInvokeCustomFunction(ByVal bCustom As Boolean, ByRef oCurrClass As Object, ByVal oFun As MethodBase, ByRef oIn As ArrayList, ByRef oOut As Object) As Boolean
        Try
            ' When either switch says no, the caller runs its own code and oOut is not touched.
            If bCustom = False Or StopCheckInvokeCustomFunction = True Then
                CheckInvokeCustomFunction = False
                Exit Function
            End If

            Dim hadDeclaringType As Boolean = False

            ' From here on, a False result leaves oOut as Nothing.
            oOut = Nothing

            Dim FunName As String = oFun.Name
            Dim FunStr As String = oFun.ToString
            Dim CustFunInfo As MethodInfo = Nothing
            Dim CustFunMethods() As MethodInfo = Nothing


            ' Objects whose type name starts with SYTAVAN.FRM, SYTAVAN.CLE or SYTAVAN.CLD
            ' (compared in upper case) are never searched.
            If UCase(oCurrClass.GetType.ToString).StartsWith("SYTAVAN.FRM") Or UCase(oCurrClass.GetType.ToString).StartsWith("SYTAVAN.CLE") Or UCase(oCurrClass.GetType.ToString).StartsWith("SYTAVAN.CLD") Then
                CheckInvokeCustomFunction = False
                Exit Function
            End If

            ' Frames 0 and 1 are skipped. A SYTAVAN frame at depth 2 to tabanazul - 1 with oFun's
            ' name and declaring type means the call is already nested inside another run of that
            ' same standard method, for example standard → custom → standard. In that case no
            ' redirect is made, so a custom method that calls back into the standard one is not
            ' sent to itself again.
            Dim ST As New StackTrace

            For Lev As Integer = 2 To ST.FrameCount - 1
                If UCase(ST.GetFrame(Lev).GetMethod.ReflectedType.Namespace) = "SYTAVAN" And ST.GetFrame(Lev).GetMethod.Name = FunName And oFun.DeclaringType.ToString = ST.GetFrame(Lev).GetMethod.DeclaringType.ToString Then
                    If Lev < tabanazul Then
                        CheckInvokeCustomFunction = False
                        Exit Function
                    End If
                End If
                ' The scan stops once it is past depth tabanazul, so deeper frames never block a
                ' redirect.
                If Lev > tabanazul Then Exit For
            Next

            ' DeclaredOnly limits the list to methods declared on this exact type; inherited
            ' methods are reached only through the second pass over the base type.
            CustFunMethods = oCurrClass.GetType.GetMethods(BindingFlags.DeclaredOnly _
                                                           Or BindingFlags.Instance _
                                                           Or BindingFlags.Public)

            ' Runs at most twice: first over the runtime type, then over its base type, unless the
            ' base type has one of the excluded SYTAVAN prefixes.
            Do While CustFunMethods IsNot Nothing

                If CustFunMethods.Length = 0 Then Exit Do

                Dim ParCnt As Integer = 0
                For I As Integer = 0 To CustFunMethods.Length - 1
                    ' Signatures are MethodInfo.ToString texts. For example, "Boolean Calc(Int32)"
                    ' matches oFun "Boolean Calc(Int32, System.String)" because "Boolean
                    ' Calc(Int32" is a prefix of it. An identical signature is excluded by the
                    ' strict length test.
                    If CustFunMethods(I).Name = FunName And CustFunMethods(I).ToString.Length < FunStr.Length Then

                        If CustFunInfo Is Nothing Then
                            If FunStr.Substring(0, CustFunMethods(I).ToString.Length - 1) = CustFunMethods(I).ToString.Substring(0, CustFunMethods(I).ToString.Length - 1) Then CustFunInfo = CustFunMethods(I)
                        Else
                            ' A later match replaces the kept one only if its signature is longer,
                            ' so the candidate covering the most leading parameters is used.
                            If CustFunInfo.ToString.Length < CustFunMethods(I).ToString.Length Then
                                If FunStr.Substring(0, CustFunMethods(I).ToString.Length - 1) = CustFunMethods(I).ToString.Substring(0, CustFunMethods(I).ToString.Length - 1) Then CustFunInfo = CustFunMethods(I)
                            End If
                        End If

                        ParCnt = ParCnt + 1
                    End If
                Next

                If ParCnt > 0 And Not CustFunInfo Is Nothing Then
                    ' The array is sized to the candidate's parameter count, and a parameterless
                    ' candidate gets an empty array. oIn must hold at least that many items.
                    ' Otherwise the index error comes before the result is set to True, so the
                    ' outer handler swallows it and returns False.
                    Dim CustFunParams(CustFunInfo.GetParameters.Length - 1) As Object
                    For I As Integer = 0 To CustFunParams.Length - 1
                        CustFunParams(I) = oIn(I)
                    Next

                    Try
                        ' Setting True before Invoke marks that the custom method has started, so
                        ' the outer handler rethrows its exceptions instead of swallowing them.
                        CheckInvokeCustomFunction = True
                        oOut = CustFunInfo.Invoke(oCurrClass, CustFunParams)
                        ' Invoke writes ByRef results back into CustFunParams; copying them into
                        ' oIn hands them to the caller.
                        For I As Integer = 0 To CustFunParams.Length - 1
                            oIn(I) = CustFunParams(I)
                        Next

                        CheckInvokeCustomFunction = True
                        Exit Function
                    Catch ex As Exception
                        Throw ex
                    End Try

                End If

                ' After the first pass, stop if the base type is excluded, otherwise search it
                ' next. After the second pass, give up.
                If Not hadDeclaringType Then
                    hadDeclaringType = True
                    If UCase(oCurrClass.GetType.BaseType.ToString).StartsWith("SYTAVAN.FRM") Or _
                       UCase(oCurrClass.GetType.BaseType.ToString).StartsWith("SYTAVAN.CLE") Or _
                       UCase(oCurrClass.GetType.BaseType.ToString).StartsWith("SYTAVAN.CLD") Then Exit Do
                Else
                    Exit Do
                End If


                CustFunMethods = oCurrClass.GetType.BaseType.GetMethods(BindingFlags.DeclaredOnly _
                                                                   Or BindingFlags.Instance _
                                                                   Or BindingFlags.Public)

            Loop

            CheckInvokeCustomFunction = False

        Catch ex As Exception
            ' An error raised before any custom method ran leaves the result False and is
            ' swallowed; an error from the invoked method is rethrown.
            If Not CheckInvokeCustomFunction Then
            Else
                Throw ex
            End If
        End Try

    End Function

    ''' <summary>
    ''' Top-level entry point, so the full pre- and post-processing runs; an nDBOut of 0 returns the
    ''' text unchanged.
    ''' </summary>
    Public Shared Function ParseSql(ByVal strIn As String, ByVal nDBOut As Integer) As String
        Return ParseSql_P(strIn, nDBOut, False)
    End Function

    ''' <summary>
    ''' A top-level call works in three phases. First, text preprocessing with literals masked.
    ''' Second, a token pass that renames functions and rewrites top, cast, date literals and
    ''' subqueries. Third, a text pass with regex rewrites, marker restoration and datediff
    ''' conversion. With bSubquery True only the token pass runs, and the result has no trailing
    ''' semicolon.
    ''' </summary>
    Private Shared Function ParseSql_P(ByVal strIn As String, ByVal nDBOut As Integer, ByVal bSubquery As Boolean) As String

        Dim vParser() As String
        Dim strParsed As String, strFunction As String, strLimit As String
        Dim nScan As Integer = 0, nScanSave As Integer, nStart As Integer, nEnd As Integer, nLevel As Integer = 0
        Dim nEndFun As Integer
        Dim stCurrWord As String = ""
        Dim strCast As String = ""

        Dim nApice As Integer = 0
        Dim bQuotation As Boolean = False

        Dim nEqual As Integer


        ' Blank input, whitespace only included, gives an empty string.
        If strIn.Trim = "" Then
            'Niente da fare
            Return ""
        End If

        If nDBOut = 0 Then
            'Niente da fare
            Return strIn
        End If

        ' The nine-character prefix is matched case-insensitively, and the rest is returned
        ' verbatim without semicolon handling.
        If strIn.ToUpper.StartsWith("*NOPARSE*") Then
            'Eventuale istruzione da non parsare...
            Return strIn.Substring(9)
        End If

        ' A trailing semicolon is removed here and added back once at the end of a top-level
        ' parse, so input with or without one gives the same output.
        If strIn.Substring(strIn.Length - 1, 1) = ";" Then strIn = strIn.Substring(0, strIn.Length - 1)


        Try

            If bSubquery = False Then
                'In caso di parse da subquery non faccio queste cose
                bQuotation = False
                nApice = 0
                ' Walks from apostrophe to apostrophe. Text outside literals is lower-cased so
                ' keyword matching below can be exact. Literal text keeps its case, and its
                ' parentheses, commas, plus signs, spaces and line breaks are swapped for marker
                ' characters so no padding, splitting or replacing below touches them. Each
                ' segment starts at the previous apostrophe, so the quotes are copied too. A
                ' doubled apostrophe inside a literal toggles the state twice and keeps it right.
                nScan = strIn.IndexOf("'"c)
                stCurrWord = ""
                While nScan > -1
                    If Not bQuotation Then
                        stCurrWord = stCurrWord & strIn.Substring(nApice, nScan - nApice).ToLower
                    Else
                        'nei letterali ogni spazio e' seguito da ╥ e gli a capo sono ╤ ╧: il testo tra apici resta com'e'
                        stCurrWord = stCurrWord & strIn.Substring(nApice, nScan - nApice).Replace("(", "╠").Replace(")", "╦").Replace(",", "╬").Replace("+", "╪").Replace(" ", " ╥").Replace(vbCr, "╤").Replace(vbLf, "╧")
                    End If
                    bQuotation = Not bQuotation
                    nApice = nScan
                    nScan = strIn.IndexOf("'"c, nScan + 1)
                End While

                ' The tail after the last apostrophe, or the whole statement if there is none,
                ' lies outside any literal.
                stCurrWord = stCurrWord & strIn.Substring(nApice).ToLower
                strIn = stCurrWord
                stCurrWord = ""

                ' The doubled plus is turned into the concatenation operator before single plus
                ' signs get padded, which would otherwise split it.
                strIn = strIn.Replace("++", "||")

                'inserisco spazi per non fare piu' casino...
                strIn = strIn.Replace(",", " , ")
                strIn = strIn.Replace("(", " ( ")
                strIn = strIn.Replace(")", " ) ")

                ' Pads each "=" with spaces only when an even number of apostrophes come before it
                ' (so it is outside a literal) and it is not the second character of >=, <= or !=.
                ' The apostrophe count carries on from the last position rather than recounting
                ' from the start. The next search starts two characters on, which skips the "="
                ' just handled whether or not it moved.
                nScan = strIn.IndexOf("=")
                nApice = 0
                nScanSave = 0

                While nScan > -1

                    For nScanSave = nScanSave To nScan
                        If strIn.Chars(nScanSave) = "'"c Then
                            nApice = nApice + 1
                        End If
                    Next
                    If (CInt(nApice / 2) * 2) = nApice Then
                        'Sono al di fuori dei letterali                       
                        If strIn.Substring(nScan - 1, 1) = ">" Or strIn.Substring(nScan - 1, 1) = "<" Or strIn.Substring(nScan - 1, 1) = "!" Then
                            'Pezzi di codice che non devo parsare
                        Else
                            strIn = strIn.Substring(0, nScan) & " = " & strIn.Substring(nScan + 1)
                        End If
                    Else

                    End If
                    nScanSave = nScan
                    nScan = strIn.IndexOf("=", nScan + 2)
                End While


                strIn = strIn.Replace("+", " + ")

                ' Line breaks outside literals become spaces; the ones inside literals were masked
                ' and come back at the end.
                strIn = strIn.Replace(vbCrLf, " ")
                strIn = strIn.Replace(vbLf, " ")
                strIn = strIn.Replace(vbCr, " ")

                ' Collapsing runs of spaces lets the split yield one token per word. Spaces inside
                ' literals are each followed by a marker, so they are not merged.
                While strIn.IndexOf("  ") > 0
                    strIn = strIn.Replace("  ", " ")
                End While

                ' The hint only matches in its padded, lower-cased form, which the steps above
                ' guarantee.
                strIn = strIn.Replace(" with ( nolock ) ", " ")       'xsqlite

                ' Applies only when nDBOut is 1. A delete with a join is wrapped as a rowid
                ' subquery and the missing "from" is added. Example "delete t from t inner join u
                ' on ... where x" becomes "delete from t where rowid in ( select rowid from t
                ' inner join u on ... where x )". A statement with no space at all makes this
                ' Substring throw, which surfaces as a parse error.
                If strIn.Substring(0, strIn.IndexOf(" "c)) = "delete" And nDBOut = 1 Then
                    If strIn.IndexOf(" join ") > -1 Then
                        nScan = strIn.IndexOf(" from ")
                        strIn = strIn.Substring(0, nScan) & " where rowid in ( select rowid " & strIn.Substring(nScan) & " ) "
                    End If
                    'delete tabella where ...: sqlite vuole il from
                    If Not strIn.StartsWith("delete from ") Then strIn = "delete from " & strIn.Substring(7)
                End If
                'update t set ... from a inner join t on ... where ...: in sqlite t non torna nel from, il join va nel where
                If strIn.StartsWith("update ") And nDBOut = 1 Then strIn = RegularExpressions.Regex.Replace(strIn, "^update (\w+) set (.*?) from (\w+) inner join \1 on (.*?) where (.*)$", "update $1 set $2 from $3 where $4 and ( $5 )")

            End If

            'Split in componenti della frase
            vParser = strIn.Split(" ")

            'Scan dei tokens
            For nScan = 0 To vParser.Length - 1

                ' Exact comparison works because text outside literals is lower case. Renamed
                ' tokens still go through the checks below.
                Select Case vParser(nScan)
                    Case "len"
                        vParser(nScan) = "length"               'xsqlite
                    ' Plus becomes concatenation when either neighbour contains an apostrophe or
                    ' the next token is isnull or cast; any other plus stays arithmetic. The plus
                    ' must have a token on both sides.
                    Case "+"
                        If vParser(nScan - 1).Contains("'") Or vParser(nScan + 1).Contains("'") Or vParser(nScan + 1) = "isnull" Or vParser(nScan + 1) = "cast" Then
                            vParser(nScan) = "||"               'xsqlite
                        End If

                    Case "isnull"
                        vParser(nScan) = "ifnull"

                    Case "substring"
                        vParser(nScan) = "substr"               'xsqlite

                    ' Relies on the padded form "getdate ( )": the two tokens after it are cleared
                    ' so the empty parentheses vanish.
                    Case "getdate"
                        vParser(nScan) = "datetime('now','localtime')"    'xsqlite: ora locale come sql server
                        vParser(nScan + 1) = ""                 'xsqlite
                        vParser(nScan + 2) = ""                 'xsqlite

                    Case "latin1_general_cs_as"
                        vParser(nScan) = "binary"               'xsqlite

                End Select


                ' Zero-pads date literals written as 'YYYY-M-D'. Example '2008-2-2': the second
                ' dash is at 7, not 8, so a 0 goes in at 6, giving '2008-02-2'. That token ends
                ' with an apostrophe and is not 12 long, so a 0 goes in at 9, giving '2008-02-02'.
                ' A token without the closing apostrophe (a date followed by a time in the same
                ' literal) is padded to 11 instead.
                If vParser(nScan) <> "" Then
                    If vParser(nScan)(0) = "'" Then
                        If vParser(nScan).Length >= 9 AndAlso vParser(nScan).Length <= 11 AndAlso vParser(nScan)(5) = "-" Then
                            If IsNumeric(vParser(nScan).Replace("-", "0").Replace("'", "")) Then
                                'Data nella forma '2008-2-20' o '2008-2-2'
                                nEqual = vParser(nScan).IndexOf("-", 6)
                                If nEqual <> 8 Then
                                    vParser(nScan) = vParser(nScan).Substring(0, 6) & "0" & vParser(nScan).Substring(6)
                                End If
                                If vParser(nScan)(vParser(nScan).Length - 1) = "'" Then
                                    If vParser(nScan).Length <> 12 Then
                                        'Mancano gli zeri davanti ai giorni <10
                                        vParser(nScan) = vParser(nScan).Substring(0, 9) & "0" & vParser(nScan).Substring(9)
                                    End If
                                Else
                                    If vParser(nScan).Length <> 11 Then
                                        'Mancano gli zeri davanti ai mesi <10 (e anche giorno)
                                        vParser(nScan) = vParser(nScan).Substring(0, 9) & "0" & vParser(nScan).Substring(9)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A parenthesised subquery is collected up to its matching ")" and parsed
                ' recursively without the top-level steps. The final ")" is cut off and nScan
                ' steps back so that token is emitted normally by the next iteration.
                If nScan > 0 AndAlso vParser(nScan) = "select" AndAlso vParser(nScan - 1) = "(" Then
                    'E' una SUBQUERY! DEVO PARSARE E BASTA!!!
                    nLevel = 1
                    strFunction = "select"
                    Do While nLevel <> 0
                        nScan = nScan + 1

                        If vParser(nScan) = "'" Then
                            bQuotation = Not bQuotation
                        End If
                        If vParser(nScan) = "(" And bQuotation = False Then
                            nLevel = nLevel + 1
                        End If
                        If vParser(nScan) = ")" And bQuotation = False Then
                            nLevel = nLevel - 1
                        End If

                        strFunction = strFunction & " " & vParser(nScan)
                    Loop
                    strFunction = strFunction.Substring(0, strFunction.Length - 1)
                    nScan = nScan - 1
                    strParsed = strParsed & ParseSql_P(strFunction, nDBOut, True)
                Else
                    ' "select top N" and "select <word> top N" lose their top and N tokens. "
                    ' limit N " is held in strLimit and emitted before the next union or at the
                    ' end of the statement. Only one pending limit is kept, so a later top
                    ' overwrites one not yet emitted.
                    If vParser(nScan) = "select" AndAlso (vParser(nScan + 1) = "top" Or vParser(nScan + 2) = "top") Then
                        'Estrazione dell'istruzione LIMIT nella sql di modus++ (SUBSEL AND MSSQL2000++)
                        If vParser(nScan + 1) = "top" Then
                            strLimit = " limit " & vParser(nScan + 2) & " "
                            vParser(nScan + 1) = ""
                            vParser(nScan + 2) = ""
                        Else
                            strLimit = " limit " & vParser(nScan + 3) & " "
                            vParser(nScan + 2) = ""
                            vParser(nScan + 3) = ""
                        End If
                        strParsed = strParsed & " " & vParser(nScan)
                    Else
                        ' By now "substring" has already been renamed, so this branch sees
                        ' "substr". It finds the first comma at depth 1 and rejects a literal
                        ' integer start below 1; a start that is not an integer is not checked.
                        If vParser(nScan) = "substring" Or vParser(nScan) = "substr" Then
                            'Controllo il parametro di inizio della substring
                            nLevel = 1
                            nEnd = nScan + 2
                            nApice = 0
                            Do While nApice <> 1

                                nEnd = nEnd + 1
                                If vParser(nEnd) = "'" Then
                                    bQuotation = Not bQuotation
                                End If
                                If vParser(nEnd) = "(" And bQuotation = False Then
                                    nLevel = nLevel + 1
                                End If
                                If vParser(nEnd) = ")" And bQuotation = False Then
                                    nLevel = nLevel - 1
                                End If
                                If vParser(nEnd) = "," And bQuotation = False AndAlso nLevel = 1 Then
                                    nApice = nApice + 1
                                End If

                            Loop

                            If Integer.TryParse(vParser(nEnd + 1), nStart) Then
                                If nStart < 1 Then
                                    Throw New Exception("ATTENZIONE: nella query è presente una SUBSTRING con secondo parametro di inizio uguale a 0!")
                                End If
                            End If
                            strParsed = strParsed & " " & vParser(nScan)
                        Else
                            ' Rewrites the target type of cast(x as T). The type tokens between
                            ' "as" and the closing ")" are joined without spaces and cleared, and
                            ' the mapped name is prefixed to the closing ")" token. Example "cast
                            ' ( x as int )" ends with the token "integer)", while "varchar ( 10 )"
                            ' goes through Case Else as "varchar(10)". nScan is not advanced, so
                            ' the cleared tokens are later appended as empty strings.
                            If vParser(nScan) = "cast" Then
                                strParsed = strParsed & " " & vParser(nScan)
                                strCast = ""

                                nLevel = 1
                                nEnd = nScan + 1
                                nApice = 0
                                Do While nApice <> 1

                                    nEnd = nEnd + 1
                                    If vParser(nEnd) = "'" Then
                                        bQuotation = Not bQuotation
                                    End If
                                    If vParser(nEnd) = "(" And bQuotation = False Then
                                        nLevel = nLevel + 1
                                    End If
                                    If vParser(nEnd) = ")" And bQuotation = False Then
                                        nLevel = nLevel - 1
                                    End If
                                    If vParser(nEnd) = "as" And bQuotation = False AndAlso nLevel = 1 Then
                                        nApice = nApice + 1
                                    End If

                                Loop

                                While nLevel <> 0
                                    nEnd = nEnd + 1
                                    If vParser(nEnd) = "(" Then
                                        nLevel = nLevel + 1
                                    End If
                                    If vParser(nEnd) = ")" Then
                                        nLevel = nLevel - 1
                                    End If
                                    If nLevel <> 0 Then
                                        strCast = strCast & vParser(nEnd)
                                        vParser(nEnd) = ""
                                    End If
                                End While

                                Select Case strCast
                                    Case "timestamp"
                                        vParser(nEnd) = "blob" & vParser(nEnd)

                                    Case "int"
                                        vParser(nEnd) = "integer" & vParser(nEnd)

                                    Case "money"
                                        vParser(nEnd) = "numeric" & vParser(nEnd)

                                    Case "memo"
                                        vParser(nEnd) = "text" & vParser(nEnd)

                                    Case "image"
                                        vParser(nEnd) = "blob" & vParser(nEnd)

                                    Case Else
                                        vParser(nEnd) = strCast & vParser(nEnd)

                                End Select
                                ' A character cast followed by "+" turns that plus into
                                ' concatenation.
                                If strCast.Contains("char") AndAlso vParser(nEnd + 1) = "+" Then vParser(nEnd + 1) = "||"

                            Else
                                ' Any convert call is rejected, and the handler below wraps the
                                ' exception like any other parse error.
                                If vParser(nScan) = "convert" Then
                                    'ATTENZIONE NO CONVERT E' CAST NELLE FUNZIONONI DI SQLITE FUNZIONE DI CAST PIU' OSTICA!
                                    Throw New Exception("ATTENZIONE: nella query è presente la funzione CONVERT: sostituirla con la CAST... da finire")
                                Else
                                    ' Flushing the pending limit before union gives each side of
                                    ' the union its own limit.
                                    If vParser(nScan) = "union" Then
                                        'Correzione limit laterale in UNION
                                        strParsed = strParsed & strLimit & " " & vParser(nScan)
                                        strLimit = ""
                                    Else
                                        strParsed = strParsed & " " & vParser(nScan)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            strParsed = strParsed & strLimit


            ' Text-level steps for top-level statements only; a subquery's text is handled here as
            ' part of its parent.
            If Not bSubquery Then

                While strParsed.IndexOf("  ") > -1
                    strParsed = strParsed.Replace("  ", " ")
                End While

                strParsed = strParsed & ";"

                ' Undoes the padding around parentheses and commas so the regexes below see forms
                ' like "left(name, 3)".
                strParsed = strParsed.Replace(" ( ", "(").Replace(" ) ", ")").Replace(" ,", ",")
                'left(s, n), right(s, n), dateadd(parte, n, data): argomenti con parentesi bilanciate
                Const strArg As String = "((?>[^(),]+|\((?<l>)|\)(?<-l>)|(?(l),|(?!)))*(?(l)(?!)))"
                ' strArg is a .NET balancing-group pattern for one argument whose parentheses
                ' balance and whose commas sit only inside them. Literal text is still masked at
                ' this point, so its parentheses and commas cannot confuse the match. left(name,
                ' 3) becomes substr(name, 1, 3). "left join" has no parenthesis after it and is
                ' left untouched.
                strParsed = RegularExpressions.Regex.Replace(strParsed, "\bleft\(" & strArg & ",", "substr($1, 1,")
                ' right(s, n) becomes substr(s, -(n)), which takes n characters from the end;
                ' spacing inside the arguments is kept.
                strParsed = RegularExpressions.Regex.Replace(strParsed, "\bright\(" & strArg & "," & strArg & "\)", "substr($1, -($2))")
                ' Up to spacing, dateadd(day, 5, d) becomes datetime(d, 5 || ' day'): the unit
                ' becomes a modifier joined to the amount.
                strParsed = RegularExpressions.Regex.Replace(strParsed, "\bdateadd\((\w+)," & strArg & "," & strArg & "\)", "datetime($3, $2 || ' $1')")
                ' Markers are restored only after every padding, collapsing and regex step, which
                ' brings literals back to their exact text, runs of spaces included.
                strParsed = strParsed.Replace("╦", ")").Replace("╠", "(").Replace("╬", ",").Replace("╪", "+").Replace(" ╥", " ").Replace("╤", vbCr).Replace("╧", vbLf)

                'Faccio il replace di tip da mssql a sqlite
                '---------------------------------------------------------------------------------------------
                strFunction = strParsed.IndexOf(" datediff")

                ' strFunction holds the position of " datediff" as text and is converted at each
                ' use. The unit is read from position + 10, just past "datediff(", up to the first
                ' comma, ignoring spaces.
                While strFunction >= 0

                    strCast = ""
                    nEnd = 0
                    nEndFun = 0
                    nStart = strFunction + 10
                    Do While strParsed(nStart) <> ","
                        If Not (strParsed(nStart) = "(") And Not (strParsed(nStart) = " ") Then
                            strCast = strCast + strParsed(nStart)
                        End If
                        nStart = nStart + 1
                    Loop
                    nEnd = nStart

                    Select Case strCast

                        ' For seconds, finds the comma at depth 1 between the two dates and then
                        ' the closing ")". The whole call, including the space before it, is
                        ' replaced by the difference of two strftime('%s') values. Up to spacing,
                        ' " datediff(ss, a, b)" becomes "(strftime('%s', b) - strftime('%s', a))".
                        Case "ss", "s"

                            nLevel = 1
                            nScan = 0
                            nStart = nEnd + 1
                            Do While nLevel > 0

                                If strParsed(nStart) = "(" Then
                                    nLevel = nLevel + 1
                                End If
                                If strParsed(nStart) = ")" Then
                                    nLevel = nLevel - 1
                                End If
                                If strParsed(nStart) = "," And nLevel = 1 Then
                                    nScan = nStart
                                End If

                                nStart = nStart + 1
                            Loop
                            nEndFun = nStart - 1

                            Dim stParam1, stParam2 As String

                            stParam2 = ""
                            stParam2 = strParsed.Substring(nScan + 1, nEndFun - (nScan + 1))

                            stParam1 = ""
                            stParam1 = strParsed.Substring(nEnd + 1, nScan - (nEnd + 1))

                            strParsed = strParsed.Substring(0, strFunction) + "(strftime('%s', " + stParam2 + ") - strftime('%s', " + stParam1 + "))" + strParsed.Substring(nEndFun + 1)


                        ' Calls with any other unit are left as written.
                        Case "mm", "m" 'Minuti o Mesi?

                        Case "yy" 'Anni

                        Case "y" 'Giorni dell'anno

                        Case "d" 'Giorni

                        Case "dd" 'Giorni

                    End Select

                    ' The search resumes one character after the previous hit, so a converted call
                    ' is not visited again.
                    strFunction = strParsed.IndexOf(" datediff", CInt(strFunction) + 1)

                End While
                '---------------------------------------------------------------------------------------------
            End If


            ' Trimming removes the leading space that each token append adds.
            Return strParsed.Trim

        Catch ex As Exception

            'Errore durante il parse
            Throw New Exception("Errore in fase di PARSE query: " & vbCrLf & strIn & vbCrLf & "ERRORE:" & ex.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Removes every space from strSerie unless it is exactly one space. An empty result then
    ''' becomes a single space when bAccettaNull is False. Examples: "A B" gives "AB"; "  " gives "
    ''' " or "" depending on bAccettaNull; " " is returned as is either way. Any exception, such as
    ''' a Nothing input reaching Replace, yields " ".
    ''' </summary>
    Public Shared Function TestSerieMaxLen(ByVal strSerie As String, ByVal bAccettaNull As Boolean) As String
        Try
            If strSerie <> " " Then
                strSerie = strSerie.Replace(" ", "")
            End If
            If strSerie = "" And bAccettaNull = False Then
                'Non può essere nulla
                strSerie = " "
            End If
        Catch ex As Exception
            strSerie = " "
        End Try

        Return strSerie
    End Function

End Class
