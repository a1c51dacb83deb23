' Gives the menu layer company checks, code validation and table reads by passing each call to
' oCldMenu, and hosts a print engine that is loaded by reflection into oCrpe and then driven
' through report methods that pass calls on to it. The data-access wrappers share one error path:
' GestErrorCallThrow decides whether the error built by GestError is thrown as NTSException or
' raised as a remote event, in which case the function returns a fallback value. The print methods
' always rethrow instead. LoadCrpe must have run before ReportPEInit or the PESet calls can reach
' an engine. Two helpers turn module-enable numbers into a 180-character S/N string, and turn such
' a string into a comma-separated list of module numbers.
Option Strict Off
Option Explicit On

Imports SytaVan.CLN__STD
Imports System.Math

Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Public Class CLE__MENU

    ''' <summary>
    ''' Asks the data layer about the given company code and returns its answer unchanged.
    ''' </summary>
    Public Function DittaEsistente(ByVal strDitta As String) As String
        Try
            DittaEsistente = oCldMenu.DittaEsistente(strDitta)
        Catch ex As System.Exception
            ' On the throw path the caller gets an NTSException. Otherwise listeners are notified
            ' through a remote event and execution continues, so the function returns its fallback
            ' value.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
                ' Explicit fallback for the event path, so callers receive an empty string rather
                ' than a leftover value.
                DittaEsistente = ""
            End If
        End Try
    End Function

    ''' <summary>
    ''' Scans the S/N string and lists the number of every position holding "S", separated by ", ".
    ''' Positions are numbered in bands of 60, so numbering restarts at 1, 101, 201 and 301 in each
    ''' band.
    ''' </summary>
    Public Function GetNumeroModuliAbilitati(ByVal strModuli As String) As String
        Dim nCont As Integer
        Dim strMoAbil As String
        Dim nValore As Integer

        strMoAbil = ""

        For nCont = 0 To strModuli.Length - 1
            If strModuli.Chars(nCont) = "S" Then
                ' The offset maps each 60-character band to its own hundred. Index 0 gives 1,
                ' index 59 gives 60, index 60 gives 101, index 120 gives 201 and index 180 gives
                ' 301. For example, "SNS" yields "1, 3".
                If nCont >= 180 Then
                    nValore = 121
                ElseIf nCont >= 120 Then
                    nValore = 81
                ElseIf nCont >= 60 Then
                    nValore = 41
                Else
                    nValore = 1
                End If
                strMoAbil = strMoAbil & (nCont + nValore).ToString & ", "
            End If
        Next

        ' Drops the trailing ", " left by the last match. With no "S" at all, or an empty input,
        ' the result stays "".
        If strMoAbil.Length > 0 Then
            strMoAbil = strMoAbil.Substring(0, strMoAbil.Length - 2)
        End If
        Return strMoAbil

        ' Funzione che ritorna la stringa di stato dei moduli

    End Function

    ''' <summary>
    ''' Writes each of the six numbers as binary, least significant bit first, with "S" for 1 and
    ''' "N" for 0. Each block is fixed at 30 characters and the six blocks are joined into a
    ''' 180-character string.
    ''' </summary>
    Public Function GetStrBit(ByVal lModuli As Decimal, ByVal lModuliExt As Decimal, _
                              ByVal lModuliSup As Decimal, ByVal lModuliSupExt As Decimal, _
                              ByVal lModuliPtn As Decimal, ByVal lModuliPtnExt As Decimal) As String
        Dim lRes As Decimal
        Dim strRes(5) As String

        strRes(0) = ""
        strRes(1) = ""
        strRes(2) = ""
        strRes(3) = ""
        strRes(4) = ""
        strRes(5) = ""

        'Modulo Base
        While CLng(lModuli) >= 2
            ' Decimal division keeps the fraction, while Int drops it, so the two differ exactly
            ' when the value was odd. For 5: 5/2 = 2.5 against 2 gives "S"; 2/2 = 1 against 1
            ' gives "N"; the remaining 1 then adds "S", giving "SNS".
            lRes = lModuli / 2
            lModuli = Int(lModuli / 2)
            If lModuli <> lRes Then
                strRes(0) = strRes(0) & "S"
            Else
                strRes(0) = strRes(0) & "N"
            End If
        End While
        ' The loop stops once the value is below 2, so the highest bit is added here. Zero or a
        ' negative value gives a single "N".
        If CLng(lModuli) = 1 Then
            strRes(0) = strRes(0) & "S"
        Else
            strRes(0) = strRes(0) & "N"
        End If
        ' Pads with "N" up to 30 characters and cuts anything beyond, so bits above the 30th are
        ' lost. An input of 0 gives thirty "N".
        strRes(0) = Left(strRes(0).PadRight(30, "N"c), 30)

        'Modulo Base Extra
        While CLng(lModuliExt) >= 2
            lRes = lModuliExt / 2
            lModuliExt = Int(lModuliExt / 2)
            If lModuliExt <> lRes Then
                strRes(1) = strRes(1) & "S"
            Else
                strRes(1) = strRes(1) & "N"
            End If
        End While
        If CLng(lModuliExt) = 1 Then
            strRes(1) = strRes(1) & "S"
        Else
            strRes(1) = strRes(1) & "N"
        End If
        strRes(1) = Left(strRes(1).PadRight(30, "N"c), 30)

        'Modulo Superbase
        While CLng(lModuliSup) >= 2
            lRes = lModuliSup / 2
            lModuliSup = Int(lModuliSup / 2)
            If lModuliSup <> lRes Then
                strRes(2) = strRes(2) & "S"
            Else
                strRes(2) = strRes(2) & "N"
            End If
        End While
        If CLng(lModuliSup) = 1 Then
            strRes(2) = strRes(2) & "S"
        Else
            strRes(2) = strRes(2) & "N"
        End If
        strRes(2) = Left(strRes(2).PadRight(30, "N"c), 30)

        'Modulo Superbase Extra
        While CLng(lModuliSupExt) >= 2
            lRes = lModuliSupExt / 2
            lModuliSupExt = Int(lModuliSupExt / 2)
            If lModuliSupExt <> lRes Then
                strRes(3) = strRes(3) & "S"
            Else
                strRes(3) = strRes(3) & "N"
            End If
        End While
        If CLng(lModuliSupExt) = 1 Then
            strRes(3) = strRes(3) & "S"
        Else
            strRes(3) = strRes(3) & "N"
        End If
        strRes(3) = Left(strRes(3).PadRight(30, "N"c), 30)

        'Modulo Partneridea
        While CLng(lModuliPtn) >= 2
            lRes = lModuliPtn / 2
            lModuliPtn = Int(lModuliPtn / 2)
            If lModuliPtn <> lRes Then
                strRes(4) = strRes(4) & "S"
            Else
                strRes(4) = strRes(4) & "N"
            End If
        End While
        If CLng(lModuliPtn) = 1 Then
            strRes(4) = strRes(4) & "S"
        Else
            strRes(4) = strRes(4) & "N"
        End If
        strRes(4) = Left(strRes(4).PadRight(30, "N"c), 30)

        'Modulo Partneridea Extra
        While CLng(lModuliPtnExt) >= 2
            lRes = lModuliPtnExt / 2
            lModuliPtnExt = Int(lModuliPtnExt / 2)
            If lModuliPtnExt <> lRes Then
                strRes(5) = strRes(5) & "S"
            Else
                strRes(5) = strRes(5) & "N"
            End If
        End While
        If CLng(lModuliPtnExt) = 1 Then
            strRes(5) = strRes(5) & "S"
        Else
            strRes(5) = strRes(5) & "N"
        End If
        strRes(5) = Left(strRes(5).PadRight(30, "N"c), 30)

        ' Block order is base, base extra, superbase, superbase extra, partner, partner extra. In
        ' this layout, each base/extra pair fills one 60-character band of the kind
        ' GetNumeroModuliAbilitati numbers.
        Return strRes(0) & strRes(1) & strRes(2) & strRes(3) & strRes(4) & strRes(5)
    End Function

    ''' <summary>
    ''' Passes the code check and its optional filters to the data layer. strDescampo and dttTable
    ''' are handed to the same call as ByRef arguments. On the event path the result is the Boolean
    ''' default, False.
    ''' </summary>
    Public Function ValCodiceDb(ByVal strCodice As String, ByVal strCodditt As String, ByVal strNomeTabella As String, _
                                ByVal strTipoCod As String, Optional ByRef strDescampo As String = "", _
                                Optional ByRef dttTable As DataTable = Nothing, Optional ByVal strFilter1 As String = "", _
                                Optional ByVal strFilter2 As String = "", Optional ByVal strFilter3 As String = "") As Boolean
        Try
            ValCodiceDb = oCldMenu.ValCodiceDb(strCodice, strCodditt, strNomeTabella, strTipoCod, strDescampo, dttTable, strFilter1, strFilter2, strFilter3)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Set to "" first so that, when an error is only reported as an event, an empty description is
    ''' returned.
    ''' </summary>
    Public Overridable Function GetArtclasDescr(ByVal strCodditt As String, ByVal strClas1 As String, ByVal strClas2 As String, _
                              ByVal strClas3 As String, ByVal strClas4 As String, ByVal strClas5 As String) As String
        GetArtclasDescr = ""
        Try
            GetArtclasDescr = oCldMenu.GetArtclasDescr(strCodditt, strClas1, strClas2, strClas3, strClas4, strClas5)
        Catch ex As System.Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads a whole table into dsOut through the data layer. On the event path it returns False.
    ''' </summary>
    Public Overridable Function LeggiTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dsOut As DataSet) As Boolean
        Try
            LeggiTabellaSemplice = oCldMenu.LeggiTabellaSemplice(strDitta, strNomeTabella, dsOut)
        Catch ex As System.Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same read, with the key/description flag and the where clause passed through unchanged.
    ''' </summary>
    Public Overridable Function LeggiTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dsOut As DataSet, _
                                                     ByVal bSoloCampiChiaveEDescr As Boolean, ByVal strWhere As String) As Boolean
        Try
            LeggiTabellaSemplice = oCldMenu.LeggiTabellaSemplice(strDitta, strNomeTabella, dsOut, bSoloCampiChiaveEDescr, strWhere)
        Catch ex As System.Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's number. On the event path no value is assigned, so the Integer
    ''' default 0 is returned.
    ''' </summary>
    Public Overridable Function AggiungiMastroCF(ByVal strDitta As String, ByVal strTipo As String, ByVal nConto As Integer) As Integer
        Try
            Return oCldMenu.AggiungiMastroCF(strDitta, strTipo, nConto)
        Catch ex As System.Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the method above: the data layer's account number, or 0 when the error is
    ''' only reported as an event.
    ''' </summary>
    Public Overridable Function TrovaContoDaCodcontr(ByVal strDitta As String, ByVal nCodcovg As Integer) As Integer
        Try
            TrovaContoDaCodcontr = oCldMenu.TrovaContoDaCodcontr(strDitta, nCodcovg)
        Catch ex As System.Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            End If
        End Try
    End Function


    ''' <summary>
    ''' Exposes the existing oScriptMenu object read-only, without creating a new one.
    ''' </summary>
    Public ReadOnly Property SCRIPTMENU() As INT__SCRIPT
        Get
            SCRIPTMENU = oScriptMenu
        End Get
    End Property

    ' TUTTE LE FUNZIONI RELATIVE AL PROGRAMMA DI STAMPA CRYSTAL
    Public Function LoadCrpe(ByVal strPrinter As String) As Boolean
        ' Loads BE__CRPE.DLL from the application's NetDir, creates the engine type late-bound,
        ' and stores it in oCrpe for all later report calls.
        Dim asmB As System.Reflection.Assembly
        Dim type As System.Type

        Try
            ' Carico la classe CLE__CRPE.vb
            asmB = System.Reflection.Assembly.LoadFrom(oApp.NetDir & strSep & "BE__CRPE.DLL")
            ' The True arguments make a missing type throw instead of returning Nothing, and make
            ' the type-name match case-insensitive.
            type = asmB.GetType("SytaVan.CLE__CRPE", True, True)
            oCrpe = Activator.CreateInstance(type)
            ' The PC name is set before Init, so it is already in place when the engine is
            ' initialised.
            oCrpe.strPcName = CpuGetPcName()

            oCrpe.Init(oApp, oCldMenu, strPrinter)
            Return True

        Catch ex As System.Exception
            ' Every failure is rethrown, so the method either returns True or raises; it never
            ' returns False.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Ignored without error when no engine is loaded. The same applies to ReportUseLastPrinter
    ''' below.
    ''' </summary>
    Public Overridable WriteOnly Property ReportSetprinter() As Boolean
        Set(ByVal Value As Boolean)
            If Not oCrpe Is Nothing Then
                oCrpe.ReportbSetprinter = Value
            End If
        End Set
    End Property

    Public Overridable WriteOnly Property ReportUseLastPrinter() As Boolean
        Set(ByVal Value As Boolean)
            If Not oCrpe Is Nothing Then
                oCrpe.ReportUseLastPrinter = Value
            End If
        End Set
    End Property

    Public Overridable Sub ReportImposta(ByVal frmOwner As Object)
        ' Without an engine, the user gets a translated message through a remote event and nothing
        ' else happens.
        If oCrpe Is Nothing Then
            ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130403928805998864, "Motore di stampa non caricato/abilitato")))
            Exit Sub
        End If

        oCrpe.ReportImposta(frmOwner)
    End Sub

    ''' <summary>
    ''' True only after LoadCrpe has successfully assigned oCrpe.
    ''' </summary>
    Public Function IsCrpeLoaded() As Boolean
        IsCrpeLoaded = Not oCrpe Is Nothing
    End Function

    Public Overridable Function ReportPEInit(ByVal strCodditt As String, ByVal frmParent As Object, ByVal strKey1 As String, _
                                             ByVal strKey2 As String, ByVal strTipoDoc As String, ByVal nRptType As Integer, _
                                             ByVal nDestin As Integer, ByVal strNomeRpt As String, _
                                             ByVal bOpenSubReport As Boolean, ByVal strCaptionWin As String, ByVal bArcproc As Boolean) As Object
        Try
            ' Refuses destination 1 (direct printer) when IsBis() holds and the system type does
            ' not start with "WIN". Exit Function then returns Nothing.
            If IsBis() And nDestin = 1 And Not oApp.SO_TYPE.StartsWith("WIN") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129185760642177734, "Stampa diretta su stampante non abilitata su SBC non Windows")))
                Exit Function
            End If

            ' The engine check comes after the destination check. Both cases only notify and
            ' return Nothing, without throwing.
            If oCrpe Is Nothing Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130403927366701823, "Motore di stampa non caricato/abilitato. Stampa annullata")))
                Exit Function
            End If

            ' Each new report initialisation starts lReportsForm as a fresh empty list, discarding
            ' entries from earlier reports.
            lReportsForm = New List(Of Integer)

            Return oCrpe.ReportPEInit(strCodditt, frmParent, strKey1, strKey2, strTipoDoc, _
                                      nRptType, nDestin, strNomeRpt, bOpenSubReport, strCaptionWin, bArcproc)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Passes the selection formula for a print job to the engine. It assumes LoadCrpe has run; any
    ''' error, including a missing engine, surfaces as NTSException.
    ''' </summary>
    Public Overridable Function PESetSelectionFormula(ByVal printJob As Integer, ByVal formulaString As String) As Integer
        Try
            Return oCrpe.PESetSelectionFormula(printJob, formulaString)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Same forwarding as PESetSelectionFormula, applied to the group selection formula.
    ''' </summary>
    Public Overridable Function PESetGroupSelectionFormula(ByVal printJob As Integer, ByVal formulaString As String) As Integer
        Try
            Return oCrpe.PESetGroupSelectionFormula(printJob, formulaString)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Passes every section formatting flag, color and placement value to the engine in the same
    ''' order, with errors rethrown as NTSException.
    ''' </summary>
    Public Overridable Function PESetSectionFormat(ByVal printJob As Integer, ByVal sectionCode As Integer, ByVal nVisible As Integer, _
                                                   ByVal nNewPageBefore As Integer, ByVal nNewPageAfter As Integer, _
                                                   ByVal nKeepTogether As Integer, ByVal nSuppressBlankSection As Integer, _
                                                   ByVal nResetPageNAfter As Integer, ByVal nPrintAtBottomOfPage As Integer, _
                                                   ByVal lBackgroundColor As Integer, ByVal nUnderlaySection As Integer, _
                                                   ByVal nShowArea As Integer, ByVal nFreeFormPlacement As Integer) As Integer
        Try
            Return oCrpe.PESetSectionFormat(printJob, sectionCode, nVisible, nNewPageBefore, nNewPageAfter, nKeepTogether, nSuppressBlankSection, _
                                            nResetPageNAfter, nPrintAtBottomOfPage, lBackgroundColor, nUnderlaySection, nShowArea, nFreeFormPlacement)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

End Class
