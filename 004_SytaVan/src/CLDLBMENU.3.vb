Imports Microsoft.VisualBasic
Imports System
Imports System.Reflection
Imports SytaVan.CLN__STD
Imports MSScriptControl
Imports SytaVan.CLDLBMENU
Imports System.Math
Imports System.CodeDom.Compiler
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices.Marshal

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Evaluates a user formula over the variables a, b, c (the three measures), n (dNpezzi) and k
    ''' (dConver) and returns the result as Decimal. It runs the formula through the COM script
    ''' control as VBScript unless the global flag is off or IsWin64Bit() is true, in which case the
    ''' whole job goes to FormulaValNET. Every failure comes back as an NTSException whose message
    ''' carries the formula and the variable values.
    ''' </summary>
    Public Overridable Function FormulaVal(ByVal strFormula As String, ByVal dMisura1 As Decimal, ByVal dMisura2 As Decimal, ByVal dMisura3 As Decimal, ByVal dNpezzi As Decimal, ByVal dConver As Decimal) As Decimal
        Dim bError As Boolean = False
        Dim dRes As Decimal = 0
        Dim ScriptFormula As Object = Nothing
        Dim strInfo As String
        Dim ret As Object = Nothing
        strInfo = ""

        FormulaVal = 0
        Try

            ' Or evaluates both sides. The script control path is taken only when
            ' bUm4UsaMSScriptControl is True and IsWin64Bit() is False.
            If Not oApp.oGvar.bUm4UsaMSScriptControl Or IsWin64Bit() Then
                FormulaVal = FormulaValNET(strFormula, dMisura1, dMisura2, dMisura3, dNpezzi, dConver)
                Exit Function
            End If

            ' The control is late-bound through CreateObject, so every member used on
            ' ScriptFormula below is resolved at run time.
            ScriptFormula = CreateObject("MSScriptControl.ScriptControl")
            With ScriptFormula
                .AllowUI = True
                .Language = "VBScript"
            End With

            'in aggiunta al VerScript forniamo anche le variabili per compatibilità con ExpLogic:
            strInfo = "a (misura1) = " & CDblSQL(dMisura1.ToString).ToString & vbCrLf & _
                      "b (misura2) = " & CDblSQL(dMisura2.ToString).ToString & vbCrLf & _
                      "c (misura3) = " & CDblSQL(dMisura3.ToString).ToString & vbCrLf & _
                      "n (colli) = " & CDblSQL(dNpezzi.ToString).ToString & vbCrLf & _
                      "k (Anag.artic. MU second.) = " & CDblSQL(dConver.ToString).ToString & vbCrLf & _
                      "Verrà impostato come risultato formula 0°°°"

            ' Defines NTSIIf inside the script so formulas can use it. Its three arguments are
            ' evaluated at the call, before the If picks one.
            ScriptFormula.AddCode("Function NTSIIf(i, j, k)" & vbCrLf &
                                  "If i Then NTSIIf = j Else NTSIIf = k" & vbCrLf &
                                  "End Function")
            ' Each value is turned into text by CDblSQL and added as a VBScript assignment, making
            ' a, b, c, k and n script globals. The text CDblSQL produces must therefore be a
            ' numeric literal that VBScript accepts.
            ScriptFormula.AddCode("a=" & CDblSQL(dMisura1.ToString))
            ScriptFormula.AddCode("b=" & CDblSQL(dMisura2.ToString))
            ScriptFormula.AddCode("c=" & CDblSQL(dMisura3.ToString))
            ScriptFormula.AddCode("k=" & CDblSQL(dConver.ToString))
            ScriptFormula.AddCode("n=" & CDblSQL(dNpezzi.ToString))
            Try
                ' Eval treats strFormula as a single expression over the globals defined above.
                ret = ScriptFormula.Eval(strFormula)
            Catch ex As Exception
                ' Overflow and division by zero are recognised by their error text, in Italian or
                ' English, and give a result of 0. Any other script error is rethrown and then
                ' wrapped by the outer Catch.
                If ScriptFormula.Error.Description.ToUpper.Contains("OVERFLOW") Or ScriptFormula.Error.Description.ToUpper.Contains("DIVISIONE PER") Or ScriptFormula.Error.Description.ToUpper.Contains("DIVISION BY") Then
                    ret = 0
                Else
                    Throw ex
                End If
            End Try

            ' The result is accepted only if its runtime type name matches one of these names. A
            ' comparison such as "a>b" comes back Boolean, and text comes back String, so both
            ' raise the non-numeric error.
            If ret.GetType.ToString.ToLower = "system.double" _
                    Or ret.GetType.ToString.ToLower = "system.long" _
                    Or ret.GetType.ToString.ToLower = "system.integer" _
                    Or ret.GetType.ToString.ToLower = "system.decimal" _
                    Or ret.GetType.ToString.ToLower = "system.int16" _
                    Or ret.GetType.ToString.ToLower = "system.int32" Then

                dRes = NTSCDec(ret)
            Else
                Throw New NTSException(oApp.Tr(Me, 130415203587786867, "Errore : risultato formula non numerico , verificatosi quando era corrente la Formula |" & strFormula & vbCrLf & strInfo & "|"))
            End If

            FormulaVal = dRes

        Catch e As Exception
            ' Every exception, including the NTSException raised just above, is wrapped again
            ' through GestError together with the formula and the variable listing.
            Throw New NTSException(CLN__STD.GestError(e, Me, "°°°Errore verificatosi in fase di valutazione Formula '" & strFormula & "'" & vbCrLf & strInfo, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Compiles the formula as the body of a VB.NET function EXEC(a, b, c, k, n) on a class
    ''' FORMULAEVAL, then calls it late-bound. The compiled instance is kept in oScriptFormulaNet,
    ''' with strFormulaNetFormula and dtLastScriptNet recording which formula it holds and when it
    ''' last ran, so repeated calls can skip compilation.
    ''' </summary>
    Public Overridable Function FormulaValNET(ByVal strFormula As String, ByVal dMisura1 As Decimal, ByVal dMisura2 As Decimal, ByVal dMisura3 As Decimal, ByVal dNpezzi As Decimal, ByVal dConver As Decimal) As Decimal
        Dim cp As New CompilerParameters
        Dim strCode As String
        Dim strErrors As String
        Dim strInfo As String
        Dim dRes As Decimal = 0
        Dim ret As Object = Nothing
        strInfo = ""
        strErrors = ""
        strCode = ""

        Try

            strInfo = "a (misura1) = " & CDec(dMisura1.ToString).ToString & vbCrLf & _
                      "b (misura2) = " & CDec(dMisura2.ToString).ToString & vbCrLf & _
                      "c (misura3) = " & CDec(dMisura3.ToString).ToString & vbCrLf & _
                      "n (colli) = " & CDec(dNpezzi.ToString).ToString & vbCrLf & _
                      "k (Anag.artic. MU second.) = " & CDec(dConver.ToString).ToString & vbCrLf & _
                      "Verrà impostato come risultato formula 0°°°"

            ' The cached instance is reused only for the same formula text, compared ignoring
            ' case.
            If oScriptFormulaNet IsNot Nothing And strFormulaNetFormula.ToLower = strFormula.ToLower Then

                Dim NowDate As DateTime = Date.Now
                Dim diffDate As TimeSpan = NowDate.Subtract(dtLastScriptNet)
                ' TimeSpan.Seconds is the seconds part of the interval (0–59), not its total
                ' length. For example, 75 s elapsed gives 15, so the cache is dropped, while 62 s
                ' gives 2, so it is reused.
                If diffDate.Seconds > 10 Then
                    oScriptFormulaNet = Nothing
                Else
                    ' Jumps straight to the call and skips compilation.
                    GoTo ExecFunc
                End If

            End If

            ' The assembly is built as an in-memory library that is never written as an
            ' executable. It references only mscorlib, System and Microsoft.VisualBasic.
            cp.GenerateInMemory = True
            cp.GenerateExecutable = False
            cp.IncludeDebugInformation = True
            cp.ReferencedAssemblies.Add("mscorlib.dll")
            cp.ReferencedAssemblies.Add("System.dll")
            cp.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
            ' The formula text follows "return" unchanged, so it must be a valid VB.NET expression
            ' over a, b, c, k and n. System.Math is imported so functions such as Sqrt or Round
            ' can be written unqualified. Here NTSIIf wraps IIf, which also evaluates both
            ' branches.
            strCode = "Imports Microsoft.VisualBasic" & vbCrLf &
                      "Imports System" & vbCrLf &
                      "imports System.Math" & vbCrLf &
                      "Public class FORMULAEVAL " & vbCrLf &
                      "Shared Function NTSIIf(ByVal i As Boolean, ByVal j As Object, ByVal k As Object) As Object" & vbCrLf &
                      " Return IIf(i, j, k)" & vbCrLf &
                      "End Function " & vbCrLf &
                      "Public Shared Function EXEC(ByVal a as Double, ByVal b as Double, " &
                                      "ByVal c as Double, ByVal k as Double, ByVal n as Double) as Double" & vbCrLf &
                      " return " & strFormula & vbCrLf &
                      "End Function " & vbCrLf &
                      "End Class"

            Try
                Dim vbp As New VBCodeProvider
                With vbp
                    Dim cr As CompilerResults = .CompileAssemblyFromSource(cp, strCode)

                    ' Only real errors are collected; warnings are ignored. Line and column refer
                    ' to the generated source, which is why strCode is appended to the exception
                    ' message.
                    For Each ce As CompilerError In cr.Errors
                        If Not ce.IsWarning Then
                            strErrors &= "Linea " & ce.Line.ToString & " colonna " & ce.Column & ": errore " & ce.ErrorNumber.ToString & " - " & ce.ErrorText & vbCrLf
                        End If
                    Next
                    If Not strErrors.Trim = "" Then
                        Throw New Exception(strErrors & vbCrLf & strCode)
                    Else
                        If Not cr.CompiledAssembly Is Nothing Then
                            Dim obj As Object = cr.CompiledAssembly.GetType("FORMULAEVAL")
                            Try
                                ' An instance is created even though EXEC is Shared, because the
                                ' call below is made late-bound on this object.
                                oScriptFormulaNet = Activator.CreateInstance(obj)
                            Catch ex As Exception
                                Throw ex
                            End Try
                        End If
                    End If

                End With
            Catch ex As Exception
                Throw ex
            End Try

ExecFunc:
            ' The late-bound call matches EXEC regardless of case. The Decimal arguments are
            ' widened to Double and passed in the order a, b, c, k, n, so dConver goes fourth and
            ' dNpezzi fifth.
            ret = CDbl(oScriptFormulaNet.exec(dMisura1, dMisura2, dMisura3, dConver, dNpezzi))

            ' Double arithmetic does not throw on division by zero. For example, a/b with b = 0
            ' gives Infinity, which is turned into 0 here, as is NaN. A finite value too large for
            ' Decimal makes CDec throw, and the outer Catch wraps that.
            If Double.IsInfinity(ret) Or Double.IsNaN(ret) Then
                ret = 0
            Else
                ret = CDec(ret)
            End If

            ' The cache key and timestamp are updated only after a successful run, so a formula
            ' that fails is compiled again next time.
            strFormulaNetFormula = strFormula
            dtLastScriptNet = Date.Now

            ' At this point ret is either a boxed Decimal or the boxed Integer 0, whose type name
            ' is System.Int32, so the numeric check passes.
            If ret.GetType.ToString.ToLower = "system.double" _
                    Or ret.GetType.ToString.ToLower = "system.long" _
                    Or ret.GetType.ToString.ToLower = "system.integer" _
                    Or ret.GetType.ToString.ToLower = "system.decimal" _
                    Or ret.GetType.ToString.ToLower = "system.int16" _
                    Or ret.GetType.ToString.ToLower = "system.int32" Then

                dRes = NTSCDec(ret)
            Else
                Throw New NTSException(oApp.Tr(Me, 127791221367187500, "Errore : risultato formula non numerico , verificatosi quando era corrente la Formula |" & strFormula & vbCrLf & strInfo & "|"))
            End If

            Return dRes

        Catch e As Exception
            Throw New NTSException(CLN__STD.GestError(e, Me, "°°°Errore verificatosi in fase di valutazione Formula '" & strFormula & "'" & vbCrLf & strInfo, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Convenience overload that supplies a scratch DataSet to the full overload and clears it in
    ''' Finally. The caller therefore gets only the ByRef results, not the rows.
    ''' </summary>
    Public Overridable Function TrovaCodartDaBarcode(ByVal strChild As String, ByVal strBarcode As String, ByVal strDitta As String, ByRef strUnmis As String, ByRef dQuant As Decimal, _
                                                     ByRef dColli As Decimal, ByRef nFaseBC As Integer, ByRef strError As String) As String
        Dim dsBarcode As New DataSet
        Try
            TrovaCodartDaBarcode = TrovaCodartDaBarcode(strChild, strBarcode, strDitta, strUnmis, dQuant, dColli, nFaseBC, strError, dsBarcode)
        Catch e As Exception
            Throw New NTSException(CLN__STD.GestError(e, Me, "", oApp.InfoError))
        Finally
            dsBarcode.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Resolves a barcode to an article code and fills in the unit, quantity, packages and phase
    ''' from the barcode row. A missing barcode returns an empty string with a message in strError.
    ''' A nonempty strError does not always mean failure: the unit fallback below sets a message and
    ''' still returns the code.
    ''' </summary>
    Public Overridable Function TrovaCodartDaBarcode(ByVal strChild As String, ByVal strBarcode As String, ByVal strDitta As String, ByRef strUnmis As String, ByRef dQuant As Decimal, _
                                                     ByRef dColli As Decimal, ByRef nFaseBC As Integer, ByRef strError As String, ByRef dsBarcode As DataSet) As String
        Dim strSQL As String = ""
        Dim strCodArt As String = ""
        Dim bConQta As Boolean
        Dim bDerogaQta As Boolean = False

        Try
            Dim oOut As Object = Nothing

            Dim args As New ArrayList(New Object() {strChild, strBarcode, strDitta, strUnmis, dQuant, dColli, nFaseBC, strError, dsBarcode})

            ' If a custom class handles this method, its results are copied back from the argument
            ' list in parameter order (indexes 3 to 8) and its return value is used. The standard
            ' logic below is then skipped entirely.
            If CLN__STD.CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod, args, oOut) Then
                strUnmis = CLN__STD.NTSCStr(args(3))
                dQuant = CLN__STD.NTSCDec(args(4))
                dColli = CLN__STD.NTSCDec(args(5))
                nFaseBC = CLN__STD.NTSCInt(args(6))
                strError = CLN__STD.NTSCStr(args(7))
                dsBarcode = args(8)
                Return CLN__STD.NTSCStr(oOut)
            End If

            ' strError is cleared here, on the standard path only, so a stale message never
            ' survives a successful lookup.
            strError = ""

            ' The inner join with artico means a barcode whose article no longer exists counts as
            ' not found. Company and barcode are quoted by CStrSQL.
            strSQL = "SELECT barcode.*, ar_unmis, ar_confez2, ar_unmis2, ar_qtacon2, ar_conver, ar_um4, ar_codtagl" &
                     " FROM barcode INNER JOIN artico ON barcode.codditt = artico.codditt AND barcode.bc_codart = artico.ar_codart " &
                     " WHERE barcode.codditt = " & CStrSQL(strDitta) & " AND bc_code = " & CStrSQL(strBarcode)


            dsBarcode = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "BARCODE")

            If dsBarcode.Tables("BARCODE").Rows.Count = 0 Then
                strError = oApp.Tr(Me, 127792188743750000, "Codice a barre inserito non presente o articolo associato al codice a barre inesistente")
            Else
                'Controllo se l'opzione che permette l'utilizzo delle quantità nel barcode è attiva
                bConQta = GetSettingBusDitt(strDitta, strChild, "Opzioni", ".", "BarcodeConQta", "0", " ", "0")

                'Controllo se è attiva l'opzione che permette di derogare la relazione tra codice a barre e quantità
                bDerogaQta = GetSettingBusDitt(strDitta, strChild, "Opzioni", ".", "BarcodeDerogaQta", "0", " ", "0")

                ' Only the first matching row is used. Each setting defaults to "0" and is
                ' assigned to a Boolean, so "0" converts to False.
                With dsBarcode.Tables("BARCODE").Rows(0)

                    strCodArt = .Item("bc_codart").ToString
                    nFaseBC = CLN__STD.NTSCInt(.Item("bc_fase"))

                    strUnmis = .Item("bc_unmis").ToString

                    ' The barcode's unit must equal one of the article's four units (ar_unmis,
                    ' ar_unmis2, ar_confez2, ar_um4). Otherwise a warning is set and the main unit
                    ' is used instead.
                    If .Item("bc_unmis").ToString = .Item("ar_unmis").ToString Or _
                       .Item("bc_unmis").ToString = .Item("ar_unmis2").ToString Or .Item("bc_unmis").ToString = .Item("ar_confez2").ToString Or _
                       .Item("bc_unmis").ToString = .Item("ar_um4").ToString Then
                        ' l'u.m. associata al barcode è corretta
                    Else
                        strError = oApp.Tr(Me, 127792188799843750, "L'unità di misura associata al codice a barre |" & strBarcode & "| non  una di quelle consentite per l'articolo. Verrà utilizzata l'unità di misura principale")
                        strUnmis = .Item("ar_unmis").ToString
                    End If

                    ' Worked example for the main unit, with bc_quant = 12 and ar_codtagl = 0.
                    ' BarcodeConQta gives colli 12 and quantity 12. BarcodeDerogaQta gives colli 1
                    ' and quantity 12. With neither set, both are 1.
                    If strUnmis = .Item("ar_unmis").ToString Then
                        'u. m. principale
                        If bConQta Then
                            dColli = CLN__STD.NTSCDec(.Item("bc_quant"))
                            ' When ar_codtagl is nonzero, dQuant keeps whatever value the caller
                            ' passed in.
                            If CLN__STD.NTSCInt(.Item("ar_codtagl")) = 0 Then dQuant = CLN__STD.NTSCDec(.Item("bc_quant"))
                        Else
                            If bDerogaQta Then
                                ' Here too, when ar_codtagl is nonzero, dColli is left at the
                                ' caller's value.
                                If CLN__STD.NTSCInt(.Item("ar_codtagl")) = 0 Then dColli = 1
                                dQuant = CLN__STD.NTSCDec(.Item("bc_quant"))
                            Else
                                If CLN__STD.NTSCInt(.Item("ar_codtagl")) = 0 Then dColli = 1
                                dQuant = 1
                            End If
                        End If
                    Else
                        'u. m. secondaria
                        If bConQta Then
                            ' With a secondary unit, only dColli takes bc_quant; dQuant stays as
                            ' passed in.
                            dColli = CLN__STD.NTSCDec(.Item("bc_quant"))
                        Else
                            If bDerogaQta Then
                                dColli = 1
                                dQuant = CLN__STD.NTSCDec(.Item("bc_quant"))
                            Else
                                ' With neither option set, a secondary unit sets only dColli to 1
                                ' and leaves dQuant untouched.
                                dColli = 1
                            End If
                        End If
                    End If
                End With

            End If

            Return strCodArt
        Catch e As Exception
            Throw New NTSException(CLN__STD.GestError(e, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Loads the barcodes whose code matches strBarcode under SQL LIKE, so any wildcards must
    ''' already be in the caller's string. It returns True whenever the query runs, even with no
    ''' rows, so the caller must check the row count in dsBarcode.
    ''' </summary>
    Public Overridable Function TrovaBarcodeEAN14(ByVal strDitta As String, ByVal strBarcode As String, ByRef dsBarcode As DataSet) As Boolean
        Dim strSQL As String = ""
        Try

            strSQL = "SELECT * FROM barcode " & _
                     " WHERE barcode.codditt = " & CStrSQL(strDitta) & _
                     "   AND bc_code LIKE " & CStrSQL(strBarcode)


            dsBarcode = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "BARCODE")

            Return True
        Catch e As Exception
            Throw New NTSException(CLN__STD.GestError(e, Me, strSQL, oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Maps a customer or supplier article code, for account lContoCli, to the internal article
    ''' code. The join with artico drops entries whose article is missing. When nothing is found it
    ''' returns an empty string and sets strError; on success strError is not touched.
    ''' </summary>
    Public Overridable Function TrovaCodartDaCodarfo(ByVal strCodarfo As String, ByVal lContoCli As Int32, ByVal strDitta As String, ByRef strError As String) As String
        Dim dsCodarfo As DataSet
        Dim strCodArt As String = ""
        Dim strSQL As String = ""

        Try

            strSQL = "SELECT caf_codart, caf_codarfo " & _
                     " FROM codarfo INNER JOIN artico ON codarfo.codditt = artico.codditt AND codarfo.caf_codart = artico.ar_codart " & _
                     " WHERE codarfo.codditt = " & CStrSQL(strDitta) & _
                     " AND caf_codarfo = " & CStrSQL(strCodarfo) & " and caf_conto = " & lContoCli

            dsCodarfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "CODARFO")

            If dsCodarfo.Tables("CODARFO").Rows.Count = 0 Then
                strError = oApp.Tr(Me, 127792189506250000, "Codice art. del cliente/forn. inserito non presente o articolo associato al codice cliente inesistente ")
            Else
                strCodArt = dsCodarfo.Tables("CODARFO").Rows(0).Item("caf_codart").ToString
            End If

            Return strCodArt
        Catch e As Exception
            Throw New NTSException(CLN__STD.GestError(e, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Fills the description, internal description and notes for language code nLingua from ARTVAL.
    ''' It returns False, leaving the ByRef outputs unchanged, when nLingua is 0 (no query is run)
    ''' or when no row exists.
    ''' </summary>
    Public Overridable Function TrovaCodartDescrLingua(ByVal strDitta As String, ByVal strCodart As String, ByVal nLingua As Integer, ByRef strDescr As String, ByRef strDesint As String, ByRef strNote As String) As Boolean
        Dim strSQL As String = ""
        Dim dsArt As DataSet

        Try
            If nLingua = 0 Then Return False

            strSQL = "SELECT ax_descr, ax_desint, ax_note" & _
                     " FROM ARTVAL" & _
                     " WHERE codditt = " & CStrSQL(strDitta) & _
                     " AND ax_codart = " & CStrSQL(strCodart) & "" & _
                     " AND ax_codvalu = " & nLingua

            dsArt = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTVAL")

            If dsArt.Tables("ARTVAL").Rows.Count = 0 Then
                Return False
            Else
                strDescr = dsArt.Tables("ARTVAL").Rows(0).Item("ax_descr").ToString
                strDesint = dsArt.Tables("ARTVAL").Rows(0).Item("ax_desint").ToString
                strNote = dsArt.Tables("ARTVAL").Rows(0).Item("ax_note").ToString
            End If

            Return True
        Catch e As Exception
            Throw New NTSException(CLN__STD.GestError(e, Me, strSQL, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Finds the customer or supplier code that the account lContoCli uses for an article. When
    ''' bCodarfoDaBarcode is True, the match is narrowed to rows whose caf_desnote equals the
    ''' barcode. If several rows match, the first one returned is used.
    ''' </summary>
    Public Overridable Function TrovaCodarfoDaCodart(ByVal strCodArt As String, ByVal lContoCli As Int32, ByVal strDitta As String, _
                                                     ByVal bCodarfoDaBarcode As Boolean, ByVal strBarcode As String) As String
        Dim dsCodarfo As DataSet
        Dim strCodarfo As String = ""
        Dim strSQL As String = ""

        Try


            strSQL = "SELECT caf_codarfo FROM codarfo " & _
                     " WHERE codditt = " & CStrSQL(strDitta) & _
                     " AND caf_codart = " & CStrSQL(strCodArt) & _
                     " AND caf_conto = " & lContoCli.ToString

            If bCodarfoDaBarcode Then
                strSQL &= " AND caf_desnote=" & CStrSQL(strBarcode)
            End If


            dsCodarfo = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "CODARFO")

            If dsCodarfo.Tables("CODARFO").Rows.Count > 0 Then
                strCodarfo = dsCodarfo.Tables("CODARFO").Rows(0).Item("caf_codarfo").ToString
            End If

            ' A miss returns a single space rather than an empty string, so the result is never
            ' empty.
            If strCodarfo = "" Then
                strCodarfo = " "
            End If

            Return strCodarfo
        Catch e As Exception
            Throw New NTSException(CLN__STD.GestError(e, Me, strSQL, oApp.InfoError))
        End Try

    End Function

End Class
