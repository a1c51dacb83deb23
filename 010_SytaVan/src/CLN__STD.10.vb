' Creates the object behind a named component at run time. The standard DLL and class names are
' derived from the request, and DLLMAP.INI may redirect them for a given caller. NTSIstanziaDLL_PJ
' may instead compile a VB script from the Script folder that builds on the mapped class;
' otherwise the class is loaded by reflection. Failures come back as a False result with a message
' in a ByRef string, and Option Strict Off is what allows the late-bound CustomClass assignment.
' The other members are small helpers: a check digit over a digit string, a temp path, showing the
' taskbar, printer checks through the spooler API and WMI, and default print dialog settings.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports System.Management
Imports System.Drawing.Printing

Partial Public Class CLN__STD

    ''' <summary>
    ''' Returns True with oDll set, or False with oDll Nothing and the reason in strErrorOut. The
    ''' names are upper-cased first, so the reflection lookup below has to ignore case. strServerDir
    ''' holds the Script folder with the .INI and .NTS files, and strNetDir holds the DLLs.
    ''' </summary>
    Public Shared Function NTSIstanziaDll(ByVal strServerDir As String, ByVal strNetDir As String, ByVal strNomeChiamante As String, ByVal strNomeDllStandard As String, ByRef oDll As Object, ByRef strErrorOut As String, Optional ByVal bRemoting As Boolean = False, Optional ByVal strRemoteServer As String = "", Optional ByVal strRemotePort As String = "") As Boolean
        Dim strRiga As String = ""
        Dim asmDll As System.Reflection.Assembly
        Dim t(0) As System.Type
        Dim strDllMap As String()
        Dim strRiga1 As String()
        Dim strClassNameStandard As String
        Dim strClassNamePj As String
        Dim strDllNamePj As String = ""
        Dim bIstanziatoDaNetTier As Boolean
        Dim bDllDaCvs As Boolean
        strClassNamePj = ""
        strClassNameStandard = ""
        bIstanziatoDaNetTier = False
        bDllDaCvs = False
        Try
            strErrorOut = ""
            ' A failure while reading the map only shows a message box. Loading then goes on with
            ' whatever names were set before the failure, so a row with too few '|' fields ends
            ' the scan at that row.
            Try
                strNomeChiamante = strNomeChiamante.ToUpper
                strNomeDllStandard = strNomeDllStandard.ToUpper
                strDllNamePj = strNomeDllStandard
                ' "BE__X.CLY" gives DLL BE__X and class SytaVan.CLY. "BE__X" alone gives class
                ' SytaVan.CLE__X, because the first character is dropped after "CL".
                strRiga1 = strDllNamePj.Split(".")
                If strRiga1.Length > 1 Then
                    strDllNamePj = strRiga1(0)
                    strClassNamePj = "SytaVan." & strRiga1(1)
                Else
                    strClassNamePj = "SytaVan.CL" & strDllNamePj.Substring(1)
                End If
                ' The derived pair is kept as the standard names, which are restored below when a
                ' mapped DLL file is missing.
                strClassNameStandard = strClassNamePj
                If Not FRIENDLY Then
                    ' DLLMAP.INI rows are CALLER|DLL|NEWDLL|NEWCLASS, compared upper-cased, and
                    ' the first row whose DLL matches and whose caller is this one or '*' wins.
                    ' For example, '*|BE__X|BE__Y|SYTAVAN.CLY' sends every caller of BE__X to
                    ' class SYTAVAN.CLY in BE__Y.DLL.
                    If File.Exists(strServerDir & "\Script\" & "DLLMAP.INI") Then
                        Using objStreamReaderDLLMap As StreamReader = New StreamReader(strServerDir & "\Script\" & "DLLMAP.INI")
                        While Not objStreamReaderDLLMap.EndOfStream
                            strRiga = objStreamReaderDLLMap.ReadLine().ToUpper
                            If strRiga.Trim() <> "" Then
                                strDllMap = strRiga.Split("|")
                                If strDllMap(1) = strNomeDllStandard AndAlso (strDllMap(0) = strNomeChiamante OrElse strDllMap(0).Trim() = "*") Then
                                    ' bDllDaCvs records that the names came from the map. It
                                    ' decides the fallback below and whether CustomClass is set.
                                    bDllDaCvs = True
                                    strDllNamePj = strDllMap(2)
                                    strClassNamePj = strDllMap(3)
                                    Exit While
                                End If
                            End If
                        End While
                        objStreamReaderDLLMap.Close()
                        End Using
                    End If
                End If
            Catch ex As Exception
                MsgBox("Vi è verificato un errore durante il caricamento delle personalizzazioni:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Errore nel DLLMAP.INI")
            End Try

            ' On desktop builds the script route is tried first, with the mapped names, so a
            ' DLLMAPEX.INI script can build on the redirected class. Any message it leaves in
            ' strErrorOut ends the call here, with oDll Nothing.
            If Not (IOS OrElse ANDROID OrElse FRIENDLY) Then
                bIstanziatoDaNetTier = NTSIstanziaDLL_PJ(strServerDir, strNetDir, strNomeDllStandard, oDll, strErrorOut, strClassNamePj, strDllNamePj)
                If strErrorOut <> "" Then
                    NTSIstanziaDll = False
                    Exit Function
                End If
            End If

            ' Reached when no script applied: either the call above was skipped, or it returned
            ' False with no message and left oDll untouched.
            If Not bIstanziatoDaNetTier Then
                ' A mapped DLL is kept only if its file exists in strNetDir. Otherwise the
                ' standard DLL and class names come back, and the object is not marked as
                ' customized.
                If bDllDaCvs AndAlso File.Exists(strNetDir & strSep & strDllNamePj & ".DLL") Then
                Else

                    If bDllDaCvs = True Then
                        strDllNamePj = strNomeDllStandard
                        strClassNamePj = strClassNameStandard
                        bDllDaCvs = False
                    End If

                End If

                ' Without the DLL file the class is taken from this program: the parts build into one assembly.
                asmDll = If(File.Exists(strNetDir & strSep & strDllNamePj & ".DLL"), System.Reflection.Assembly.LoadFrom(strNetDir & strSep & strDllNamePj & ".DLL"), System.Reflection.Assembly.GetExecutingAssembly())
                ' throwOnError True turns a missing class into an exception that the outer Catch
                ' handles. ignoreCase True is what lets upper-cased names such as 'SytaVan.CLY'
                ' still resolve.
                t(0) = asmDll.GetType(strClassNamePj, True, True)


                ' The class needs a public parameterless constructor, and any exception it raises
                ' ends in the outer Catch.
                oDll = Activator.CreateInstance(t(0))
                ' The late-bound assignment fails silently on classes that have no writable
                ' CustomClass member.
                Try
                    If bDllDaCvs Then
                        'SE LA DLL HA UNA PROPRIETA CustomClass
                        'LA SETTO COME TRUE
                        oDll.CustomClass = bDllDaCvs
                    End If
                Catch ex As Exception
                End Try

            End If
            NTSIstanziaDll = True
            Exit Function


        Catch ex As Exception
            ' Any failure past the map phase lands here with oDll cleared: a DLL that cannot be
            ' loaded, a missing type, or a failing constructor.
            strErrorOut = ex.Message
            oDll = Nothing
            NTSIstanziaDll = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns True with oDll set only when a script named in DLLMAPEX.INI compiled and its class
    ''' was created. False with strErrorOut empty means no script applies and the caller loads
    ''' normally. False with strErrorOut set means a script was chosen but loading, compiling or
    ''' creating it failed.
    ''' </summary>
    Public Shared Function NTSIstanziaDLL_PJ(ByVal strServerDir As String, ByVal strNetDir As String, ByVal strNomeDllStandard As String, ByRef oDll As Object, ByRef strErrorOut As String, ByVal strNomeClasseDllMap As String, ByVal strNomeDllDllMap As String) As Boolean
        Dim strRiga As String = ""
        Dim strDllMap As String()
        Dim strNomeDllDentroScript As String = ""
        Dim strNomeClasseDentroScript As String = ""
        Dim bRisultato As Boolean = False
        Dim myStream As StreamReader
        Dim bDllDaCvs As Boolean = False '*serve controllare se la riga nel DLLMAP.INI è "BE__MSAN*.CLI_PRJ_psd" --> controllo asterisco
        Try


            ' A trailing '*' on the mapped class name is removed, and the method then prefers a
            ' script class with the '_T' suffix whenever the script text contains one.
            If strNomeClasseDllMap.EndsWith("*") And Not FRIENDLY Then
                bDllDaCvs = True
                strNomeClasseDllMap = strNomeClasseDllMap.Substring(0, strNomeClasseDllMap.Length - 1)
            End If

            If IsWebApp() Then
                Return False
            End If

            ' Without this file no script applies, and the caller falls back to reflection.
            If Not File.Exists(strServerDir & strSep & "Script" & strSep & "DLLMAPEX.INI") Then
                Return False
            End If


            Using objStreamReaderDLLMap As StreamReader = New StreamReader(strServerDir & strSep & "Script" & strSep & "DLLMAPEX.INI")
            While Not objStreamReaderDLLMap.EndOfStream
                strRiga = objStreamReaderDLLMap.ReadLine().ToUpper
                If strRiga.Trim() <> "" Then
                    strDllMap = strRiga.Split("|")
                    ' DLLMAPEX.INI rows are KEY|SCRIPT|CLASS. A key equal to the DLL plus '.' plus
                    ' the mapped class is an exact hit and ends the scan. A key equal to the DLL
                    ' alone is a fallback, and a later row of that kind replaces an earlier one.
                    ' For BE__X with SYTAVAN.CLY, 'BE__X.SYTAVAN.CLY' wins over 'BE__X'.
                    If strDllMap(0) = strNomeDllStandard & "." & strNomeClasseDllMap Then
                        strNomeDllDentroScript = strDllMap(1)
                        strNomeClasseDentroScript = strDllMap(2)
                        Exit While
                    ElseIf strDllMap(0) = strNomeDllStandard Then
                        strNomeDllDentroScript = strDllMap(1)
                        strNomeClasseDentroScript = strDllMap(2)
                    End If
                End If
            End While
            objStreamReaderDLLMap.Close()
            End Using

            If strNomeDllDentroScript = "" Then Return False
            Dim strFonte As String

            ' The script is Script\<SCRIPT>.NTS. If that file is missing the read throws, which
            ' ends as an error message rather than a fallback.
            myStream = New StreamReader(strServerDir & strSep & "Script" & strSep & strNomeDllDentroScript & ".NTS")
            strFonte = myStream.ReadToEnd()
            myStream.Close()


            Dim strErrori As String = ""
            Dim strAssemblyRef As String = ""
            Dim strScriptCode As String = ""
            ' The ***INHERITS*** placeholder becomes the mapped class without its upper-case
            ' 'SYTAVAN.' prefix, so 'SYTAVAN.CLY' gives 'CLY'. The script's class can therefore
            ' refer to whichever class the map chose.
            strFonte = strFonte.Replace("***INHERITS***", strNomeClasseDllMap.Replace("SYTAVAN.", ""))

            If bDllDaCvs Then
                ' This is a plain substring search over the whole file text, so any occurrence
                ' counts, including one inside XML or comments.
                Dim bCustomDll As Boolean = strFonte.Contains(strNomeClasseDentroScript & "_T")
                If bCustomDll Then strNomeClasseDentroScript &= "_T"
            End If

            Dim MyContext As New System.Xml.XmlParserContext(Nothing, Nothing, Nothing, System.Xml.XmlSpace.None)
            ' The text is parsed as an XML fragment, so neither a single root element nor a
            ' declaration is required. With XmlResolver set to Nothing, no external DTD or entity
            ' is fetched.
            Dim MyReaderXML As New System.Xml.XmlTextReader(strFonte, System.Xml.XmlNodeType.Element, MyContext)
            MyReaderXML.XmlResolver = Nothing

            While MyReaderXML.Read()
                ' Each reference element, whose tag is matched in any case, appends its assembly
                ' attribute to a '|'-separated list. The scriptCode tag must match case exactly;
                ' its trimmed text becomes the source, and if several exist the last one wins.
                If MyReaderXML.Name.ToLower() = "reference" Then
                    strAssemblyRef &= MyReaderXML.GetAttribute("assembly") & "|"
                End If
                If MyReaderXML.Name = "scriptCode" Then strScriptCode = MyReaderXML.ReadElementString("scriptCode").Trim
            End While
            MyReaderXML.Close()

            Dim objICodeCompiler As CodeDom.Compiler.CompilerParameters
            Dim CompilerVBNet As Microsoft.VisualBasic.VBCodeProvider
            Dim objCompiledAssembly As System.CodeDom.Compiler.CompilerResults
            Dim objAssembly As System.Reflection.Assembly

            objICodeCompiler = New System.CodeDom.Compiler.CompilerParameters()

            ' The result is an in-memory class library, so nothing is written next to the DLLs and
            ' each call compiles again.
            objICodeCompiler.GenerateInMemory = True
            objICodeCompiler.GenerateExecutable = False
            objICodeCompiler.IncludeDebugInformation = True

            '*ATTENZIONE*********************************************************************
            '***AGGIUNGERE QUI ANCHE LE DLL CHE VENGONO INCLUSE E NON SONO STANDARD DOTNET!!!***
            '********************************************************************************
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "mscorlib.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("mscorlib.dll")
            ' Framework assemblies are passed by bare file name for the compiler to resolve. The
            ' project's own DLLs are passed with their full path in strNetDir.
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "system.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("system.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "system.windows.forms.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("system.windows.forms.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "Microsoft.VisualBasic.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "System.Data.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("System.Data.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "System.XML.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("System.XML.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "System.Drawing.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("System.Drawing.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "System.Runtime.Remoting.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add("System.Runtime.Remoting.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BN__STD.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BN__STD.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BE__FRWK.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BE__FRWK.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BE__MENU.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BE__MENU.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BN__CHIL.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BN__CHIL.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BE__CZOO.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BE__CZOO.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BELBMENU.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BELBMENU.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BE__BASN.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BE__BASN.dll")
            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & "BD__BASE.dll") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & "BD__BASE.dll")


            ' Only DevExpress DLLs in strNetDir whose upper-cased path contains the tested suffix
            ' are referenced; any others there are ignored.
            Dim strFilesDevExpress As String() = Directory.GetFiles(strNetDir, "DevExpress*.dll")
            For i As Integer = 0 To strFilesDevExpress.Length - 1
                If strFilesDevExpress(i).ToUpper.IndexOf("V6.2.DLL") > -1 Then
                    If objICodeCompiler.ReferencedAssemblies.IndexOf(strFilesDevExpress(i)) = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strFilesDevExpress(i))
                End If
            Next


            ' A reference named by the script is taken from strNetDir when the file exists there.
            ' Otherwise it is passed as written for the compiler to resolve.
            If strAssemblyRef.Length > 0 Then
                For Each strAssembly As String In strAssemblyRef.Split("|")
                    If strAssembly.Trim() <> "" Then
                        If File.Exists(strNetDir & strSep & strAssembly) Then
                            If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & strAssembly) = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & strAssembly)
                        Else
                            If objICodeCompiler.ReferencedAssemblies.IndexOf(strAssembly) = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strAssembly)
                        End If
                    End If
                Next
            End If

            ' Loading the mapped DLL throws if it is missing from strNetDir, and that surfaces as
            ' an error. Its own references are then added, from strNetDir where present, so that
            ' types the mapped DLL depends on also resolve for the script.
            objAssembly = System.Reflection.Assembly.LoadFrom(strNetDir & strSep & strNomeDllDllMap & ".DLL")
            For t_int As Integer = 0 To objAssembly.GetReferencedAssemblies().Length - 1
                If File.Exists(strNetDir & strSep & objAssembly.GetReferencedAssemblies()(t_int).Name & ".DLL") Then
                    If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & objAssembly.GetReferencedAssemblies()(t_int).Name & ".DLL") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & objAssembly.GetReferencedAssemblies()(t_int).Name & ".DLL")
                Else
                    If objICodeCompiler.ReferencedAssemblies.IndexOf(objAssembly.GetReferencedAssemblies()(t_int).Name & ".DLL") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(objAssembly.GetReferencedAssemblies()(t_int).Name & ".DLL")
                End If
            Next
            objAssembly = Nothing

            ' The mapped DLL itself is referenced last, so the class put in place of
            ' ***INHERITS*** can be resolved.
            If File.Exists(strNetDir & strSep & strNomeDllDllMap & ".DLL") Then
                If objICodeCompiler.ReferencedAssemblies.IndexOf(strNetDir & strSep & strNomeDllDllMap & ".DLL") = -1 Then objICodeCompiler.ReferencedAssemblies.Add(strNetDir & strSep & strNomeDllDllMap & ".DLL")
            End If

            CompilerVBNet = New Microsoft.VisualBasic.VBCodeProvider()
            objCompiledAssembly = CompilerVBNet.CompileAssemblyFromSource(objICodeCompiler, strScriptCode)

            ' CompilerResults.Errors also holds warnings, and each entry is formatted as 'Linea 12
            ' colonna 5: errore <code> - <text>'. Any entry at all, warning or not, raises an
            ' exception that the outer Catch turns into strErrorOut.
            For Each oErrorCompiler As System.CodeDom.Compiler.CompilerError In objCompiledAssembly.Errors
                strErrori = strErrori & "Linea " & oErrorCompiler.Line.ToString & " colonna " & oErrorCompiler.Column & ": errore " & oErrorCompiler.ErrorNumber.ToString & " - " & oErrorCompiler.ErrorText & vbCrLf
            Next

            If strErrori.Length > 0 Then
                Throw New Exception("CLN__STD.NTSIstanziaDLL_PJ: Errori in fase di compilazione script '|" & strServerDir & strSep & "Script" & strSep & strNomeDllDentroScript & ".NTS" & "|': " & vbCrLf & "|" & strErrori & "|")
            End If

            ' GetType(String) is case-sensitive and returns Nothing instead of throwing when the
            ' class is absent, which is why it is checked explicitly.
            If objCompiledAssembly.Errors.Count = 0 And (Not objCompiledAssembly.CompiledAssembly Is Nothing) Then
                bRisultato = True
                Try
                    If Not objCompiledAssembly.CompiledAssembly.GetType(strNomeClasseDentroScript) Is Nothing Then
                        oDll = Activator.CreateInstance(objCompiledAssembly.CompiledAssembly.GetType(strNomeClasseDentroScript))
                    Else
                        Throw New Exception("CLN__STD.NTSIstanziaDLL_PJ: Nel file di script '|" & strServerDir & strSep & "Script" & strSep & strNomeDllDentroScript & ".NTS" & "|' non è stata trovata la classe '|" & strNomeClasseDllMap & "|'")
                    End If
                Catch ex As Exception
                    ' A missing class and a failing constructor are both rewrapped with the script
                    ' path, and the outer Catch then passes on only the message text.
                    Throw New Exception("CLN__STD.NTSIstanziaDLL_PJ: Errori in fase di compilazione script '|" & strServerDir & strSep & "Script" & strSep & strNomeDllDentroScript & ".NTS" & "|': " & vbCrLf & "|" & ex.Message & "|")
                End Try

            End If
            Return bRisultato


        Catch ex As Exception
            strErrorOut = ex.Message
            oDll = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a check digit from 0 to 9 for a string of decimal digits, or -1 if the string is
    ''' empty or holds any other character. Each digit moves a running state through the table: the
    ''' new state is matrix(state, digit), starting from 0. The result is tabcommess minus the final
    ''' state, with 10 turned into 0. For example, '12' goes 0 to matrix(0,1)=9 to matrix(9,2)=9,
    ''' giving 10 - 9 = 1.
    ''' </summary>
    Public Shared Function calcolaPVRCheck(ByVal strIn As String) As Integer
        Dim iResult As Integer
        Dim x As Integer
        Dim iLen As Integer
        ' tabsubcomm must be at least 10, because indices up to 9 are assigned below.
        Dim matrix(tabsubcomm - 1, tabsubcomm - 1) As Integer
        'pvrcheck matrix
        matrix(0, 0) = 0 : matrix(0, 1) = 9 : matrix(0, 2) = 4 : matrix(0, 3) = 6 : matrix(0, 4) = 8 : matrix(0, 5) = 2 : matrix(0, 6) = 7 : matrix(0, 7) = 1 : matrix(0, 8) = 3 : matrix(0, 9) = 5
        matrix(1, 0) = 9 : matrix(1, 1) = 4 : matrix(1, 2) = 6 : matrix(1, 3) = 8 : matrix(1, 4) = 2 : matrix(1, 5) = 7 : matrix(1, 6) = 1 : matrix(1, 7) = 3 : matrix(1, 8) = 5 : matrix(1, 9) = 0
        matrix(2, 0) = 4 : matrix(2, 1) = 6 : matrix(2, 2) = 8 : matrix(2, 3) = 2 : matrix(2, 4) = 7 : matrix(2, 5) = 1 : matrix(2, 6) = 3 : matrix(2, 7) = 5 : matrix(2, 8) = 0 : matrix(2, 9) = 9
        matrix(3, 0) = 6 : matrix(3, 1) = 8 : matrix(3, 2) = 2 : matrix(3, 3) = 7 : matrix(3, 4) = 1 : matrix(3, 5) = 3 : matrix(3, 6) = 5 : matrix(3, 7) = 0 : matrix(3, 8) = 9 : matrix(3, 9) = 4
        matrix(4, 0) = 8 : matrix(4, 1) = 2 : matrix(4, 2) = 7 : matrix(4, 3) = 1 : matrix(4, 4) = 3 : matrix(4, 5) = 5 : matrix(4, 6) = 0 : matrix(4, 7) = 9 : matrix(4, 8) = 4 : matrix(4, 9) = 6
        matrix(5, 0) = 2 : matrix(5, 1) = 7 : matrix(5, 2) = 1 : matrix(5, 3) = 3 : matrix(5, 4) = 5 : matrix(5, 5) = 0 : matrix(5, 6) = 9 : matrix(5, 7) = 4 : matrix(5, 8) = 6 : matrix(5, 9) = 8
        matrix(6, 0) = 7 : matrix(6, 1) = 1 : matrix(6, 2) = 3 : matrix(6, 3) = 5 : matrix(6, 4) = 0 : matrix(6, 5) = 9 : matrix(6, 6) = 4 : matrix(6, 7) = 6 : matrix(6, 8) = 8 : matrix(6, 9) = 2
        matrix(7, 0) = 1 : matrix(7, 1) = 3 : matrix(7, 2) = 5 : matrix(7, 3) = 0 : matrix(7, 4) = 9 : matrix(7, 5) = 4 : matrix(7, 6) = 6 : matrix(7, 7) = 8 : matrix(7, 8) = 2 : matrix(7, 9) = 7
        matrix(8, 0) = 3 : matrix(8, 1) = 5 : matrix(8, 2) = 0 : matrix(8, 3) = 9 : matrix(8, 4) = 4 : matrix(8, 5) = 6 : matrix(8, 6) = 8 : matrix(8, 7) = 2 : matrix(8, 8) = 7 : matrix(8, 9) = 1
        matrix(9, 0) = 5 : matrix(9, 1) = 0 : matrix(9, 2) = 9 : matrix(9, 3) = 4 : matrix(9, 4) = 6 : matrix(9, 5) = 8 : matrix(9, 6) = 2 : matrix(9, 7) = 7 : matrix(9, 8) = 1 : matrix(9, 9) = 3
        'verifica che siano tutti numeri
        If Not IsNumeric(strIn) OrElse strIn Like "*[!0-9]*" Then
            ' IsNumeric alone would accept signs, decimal points or spaces, so the Like pattern
            ' rejects any non-digit. An empty string or Nothing already fails IsNumeric.
            Return -1
        End If
        'calcolo pvrcheck
        iResult = 0
        ' Mid is 1-based, so x runs from 1 to the length, and CInt turns each one-character digit
        ' into its value.
        iLen = Len(strIn)
        For x = 1 To iLen
            iResult = matrix(iResult, CInt(Mid(strIn, x, 1)))
        Next x
        iResult = tabcommess - iResult 'tabcommess = 10
        If iResult = 10 Then
            iResult = 0
        End If
        Return iResult

    End Function

    ''' <summary>
    ''' This only builds a random name under the user's temp folder; no directory is created.
    ''' GetTempPath ends with a separator, so plain concatenation gives a well-formed path.
    ''' </summary>
    Public Shared Function GetNewTempDirName() As String
        Try
            Return Path.GetTempPath() + Path.GetRandomFileName()
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    <DebuggerStepThrough()>
    Public Shared Sub ShowWindowsTaskBar()
        ' FindWindow looks up the top-level window by class name and yields 0 when no such window
        ' exists.
        Dim hWndTaskBar As Integer = FindWindow("Shell_TrayWnd", Nothing)
        ' The zero sizes and position are ignored only if the matching
        ' flags are set, and none are set here.
        SetWindowPos(hWndTaskBar, 0, 0, 0, 0, 0, SWP_SHOWWINDOW)
    End Sub

    ''' <summary>
    ''' The result depends only on whether a debugger is attached: True when none is, False under a
    ''' debugger. IsDebugMode returns the opposite.
    ''' </summary>
    Public Shared Function IsDesignMode() As Boolean
        If Debugger.IsAttached Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Shared Function IsDebugMode() As Boolean
        Return Not IsDesignMode()
    End Function

    ''' <summary>
    ''' Asks the spooler directly: the printer exists when OpenPrinter returns non-zero and a
    ''' non-zero handle. A blank name, an API failure or any exception, including one from a Nothing
    ''' name, gives False. The Finally block closes any handle that was opened, and it also runs
    ''' after the Return statements.
    ''' </summary>
    Public Shared Function PrinterExist(ByVal strPrinter As String) As Boolean

        Dim RetVal As Integer
        Dim hPrinter As IntPtr
        Dim PrinterDefaults As PRINTER_DEFAULTS

        Try

            If strPrinter.Trim() = "" Then
                Return False
            End If
            ' PrinterDefaults is passed with its default field values.
            RetVal = OpenPrinter(strPrinter, hPrinter, PrinterDefaults)
            If RetVal = 0 Or hPrinter.ToInt32 = 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Return False
        Finally

            '* Closing the printer
            If Not hPrinter.ToInt32 = 0 Then
                Try
                    ClosePrinter(hPrinter)
                Catch ex As Exception

                End Try
            End If
        End Try

    End Function

    ''' <summary>
    ''' Besides testing the name, this normalizes the ByRef argument: it is trimmed and, on a match,
    ''' replaced by the name as WMI reports it. A Nothing name ends as False through the Catch.
    ''' </summary>
    Public Shared Function PrinterExistNew(ByRef strPrinter As String) As Boolean
        Dim oManagObject As System.Management.ManagementObjectSearcher = Nothing
        Dim oQueryColl As ManagementObjectCollection
        Dim oManagementObject As ManagementObject
        Dim strRicerca As String = ""
        Try
            If strPrinter.Trim() = "" Then
                Return False
            End If

            strPrinter = strPrinter.Trim()
            ' Backslashes are doubled because WQL string literals use the backslash as an escape,
            ' so '\\SRV\P1' is sent as '\\\\SRV\\P1'.
            strRicerca = strPrinter.Replace("\", "\\")

            ' On a terminal server the query matches by prefix with LIKE, so names that carry a '
            ' (...)' suffix after the requested one are found as well.
            If IsTerminalServer() Then
                oManagObject = New ManagementObjectSearcher("Select Name from Win32_PrinterConfiguration WHERE Name like " & CStrSQL(strRicerca & "%"))
            Else
                oManagObject = New ManagementObjectSearcher("Select Name from Win32_PrinterConfiguration WHERE Name = " & CStrSQL(strRicerca))
            End If

            oQueryColl = oManagObject.Get()
            ' Returns True whenever the query finds any row, even if no row passes the exact or '
            ' (' check and the name stays as given. When several rows pass, the last one sets
            ' strPrinter.
            If oQueryColl.Count > 0 Then
                For Each oManagementObject In oQueryColl
                    If NTSCStr(oManagementObject("Name")).ToUpper = strPrinter.ToUpper Or NTSCStr(oManagementObject("Name")).ToUpper.StartsWith(strPrinter.ToUpper & " (") Then
                        strPrinter = NTSCStr(oManagementObject("Name"))
                    End If
                Next

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns PRINTDLG settings with no owner, device data, hooks or templates: one copy, pages 1
    ''' to 1 within 0 to 9999, and no flags. lStructSize must hold the marshalled size of the
    ''' structure, which the print dialog API uses to check the structure it receives.
    ''' </summary>
    Private Shared Function CreatePRINTDLG() As PRINTDLG_TYPE

        Dim objPrintDlg As PRINTDLG_TYPE = New PRINTDLG_TYPE

        With objPrintDlg
            .lStructSize = System.Runtime.InteropServices.Marshal.SizeOf(GetType(PRINTDLG_TYPE))
            .hwndOwner = IntPtr.Zero
            .hDevMode = IntPtr.Zero
            .hDevNames = IntPtr.Zero
            .Flags = 0
            .hwndOwner = IntPtr.Zero
            .hDC = IntPtr.Zero
            .nFromPage = 1
            .nToPage = 1
            .nMinPage = 0
            .nMaxPage = 9999
            .nCopies = 1
            .hInstance = IntPtr.Zero
            .lCustData = IntPtr.Zero
            .lpfnPrintHook = IntPtr.Zero
            .lpfnSetupHook = IntPtr.Zero
            .lpPrintTemplateName = Nothing
            .lpSetupTemplateName = Nothing
            .hPrintTemplate = IntPtr.Zero
            .hSetupTemplate = IntPtr.Zero
        End With

        Return objPrintDlg


    End Function


End Class
