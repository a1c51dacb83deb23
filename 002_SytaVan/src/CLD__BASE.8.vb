' Exposes this class's data operations (account lookups, register and table-id reads,
' VAT-settlement invalidation, budget and fiscal-year checks, and copying master data from anagen
' to other records) by forwarding each call to oLbBase with the same arguments. Each forwarding
' method wraps the call in Try/Catch, and failures surface as NTSException built by GestError.
' LegAggRegcDitt and the three-argument GetTblInstId first pass their arguments to
' CheckInvokeCustomFunction, and when it returns True its result is used instead of oLbBase. The
' shorter overloads pass Nothing as the connection into the longer ones. DataGMT is the one member
' that neither uses oLbBase nor catches exceptions.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.xml
Imports System.Web.HttpServerUtility
Imports SytaVan.CLN__STD

Partial Public Class CLD__BASE

    Inherits System.MarshalByRefObject

    ''' <summary>
    ''' The result is whatever oLbBase returns for strCodditt and nCodcovg; assigning to the
    ''' function name sets the return value.
    ''' </summary>
    Public Overridable Function TrovaContoDaCodcontr(ByVal strCodditt As String, ByVal nCodcovg As Integer) As Integer
        Try
            TrovaContoDaCodcontr = oLbBase.TrovaContoDaCodcontr(strCodditt, nCodcovg)
        Catch ex As Exception
            ' Every exception is passed to GestError and rethrown as NTSException, so callers
            ' never get a false or zero result in place of a failure.
            Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError))
        End Try
    End Function


    ''' <summary>
    ''' Same lookup as TrovaContoDaCodcontr with lConto passed as well, so oLbBase can take an
    ''' existing account into account.
    ''' </summary>
    Public Overridable Function TrovaContoDaContrEConto(ByVal strCodditt As String, ByVal nCodcovg As Integer, ByVal lConto As Integer) As Integer
        Try
            TrovaContoDaContrEConto = oLbBase.TrovaContoDaContrEConto(strCodditt, nCodcovg, lConto)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Goes through the three-argument overload so the custom-function hook still runs; because the
    ''' literal Nothing is passed to a ByRef parameter, any connection set further down is not
    ''' returned to the caller.
    ''' </summary>
    Public Overridable Function LegAggRegcDitt(ByVal strCodditt As String, ByVal strData As String) As Integer
        Return LegAggRegcDitt(strCodditt, strData, Nothing)
    End Function

    Public Overridable Function LegAggRegcDitt(ByVal strCodditt As String, ByVal strData As String, ByRef dbConn As System.Data.Common.DbConnection) As Integer
        Try
            Dim RetSub As Object = Nothing
            ' The list keeps the parameters in declaration order, so index 2 is the connection
            ' read back below.
            Dim ArgArraySub As ArrayList = New ArrayList(New Object() {strCodditt, strData, dbConn})
            ' When CheckInvokeCustomFunction returns True, the value it leaves in RetSub becomes
            ' the result and oLbBase is not called.
            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod, ArgArraySub, RetSub) Then
                ' dbConn is ByRef, so this passes back to the caller whatever connection sits in
                ' the list's third slot after the hook.
                dbConn = ArgArraySub(2)
                ' RetSub is an Object, and NTSCInt turns it into the Integer return type.
                Return NTSCInt(RetSub)
            End If
            ' This is reached only when no custom function handled the call.
            Return oLbBase.LegAggRegcDitt(strCodditt, strData, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError))
        End Try
    End Function


    ''' <summary>
    ''' dttOut is ByRef, so any table oLbBase assigns reaches the caller; the Boolean result also
    ''' comes from oLbBase.
    ''' </summary>
    Public Overridable Function LegAngeDataRkAll(ByVal nValuein As Integer, ByVal dtDataval As DateTime, ByRef dttOut As System.Data.DataTable) As Boolean
        Try
            LegAngeDataRkAll = oLbBase.LegAngeDataRkAll(nValuein, dtDataval, dttOut)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError))
        End Try
    End Function

    Public Overridable Function GetTblInstId(ByVal strNomtab As String, ByVal bArcproc As Boolean) As Integer
        Try
            ' This overload sends Nothing as the connection through the three-argument overload,
            ' so an override of that overload still applies.
            Return GetTblInstId(strNomtab, bArcproc, Nothing)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Same hook-then-delegate pattern as LegAggRegcDitt, but dbConn is ByVal here, so the caller's
    ''' reference never changes.
    ''' </summary>
    Public Overridable Function GetTblInstId(ByVal strNomtab As String, ByVal bArcproc As Boolean, ByVal dbConn As System.Data.Common.DbConnection) As Integer
        Try
            Dim RetSub As Object = Nothing
            Dim ArgArraySub As ArrayList = New ArrayList(New Object() {strNomtab, bArcproc, dbConn})
            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod, ArgArraySub, RetSub) Then
                dbConn = ArgArraySub(2)
                Return NTSCInt(RetSub)
            End If
            ' Runs only when no custom function handled the call; strNomtab, bArcproc and the
            ' connection go to oLbBase unchanged.
            Return oLbBase.GetTblInstId(strNomtab, bArcproc, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The instid is forwarded with the same table name and bArcproc pair used by GetTblInstId; the
    ''' Boolean comes from oLbBase.
    ''' </summary>
    Public Overridable Function ResetTblInstId(ByVal strNomtab As String, ByVal bArcproc As Boolean, ByVal instid As Integer) As Boolean
        Try
            ResetTblInstId = oLbBase.ResetTblInstId(strNomtab, bArcproc, instid)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' When the caller leaves out dbConn, Nothing is forwarded and oLbBase decides which connection
    ''' to use.
    ''' </summary>
    Public Overridable Function InvalidaLiqIVA(ByVal strDitta As String, ByVal strDatreg As String, Optional ByVal dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try
            InvalidaLiqIVA = oLbBase.InvalidaLiqIVA(strDitta, strDatreg, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Controlla se esiste il budget per i parametri passati
    ''' </summary>
    Public Overridable Function EsisteBudget(ByVal strCodditt As String, ByVal strTipork As String, ByVal lConto As Integer, ByVal nCodcena As Integer, ByVal strCodcfam As String, ByVal lCommeca As Integer, ByVal strSubcommeca As String, ByVal nEscomp As Integer, ByVal bTestBudget As Boolean) As Boolean
        Try
            ' All nine filters are passed on in declaration order, so a change to the signature
            ' here must keep that order in oLbBase.
            EsisteBudget = oLbBase.EsisteBudget(strCodditt, strTipork, lConto, nCodcena, strCodcfam, lCommeca, strSubcommeca, nEscomp, bTestBudget)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Here the account comes before the company code, the reverse of most methods in this class.
    ''' </summary>
    Public Overridable Function RitornaTipoConto(ByVal lConto As Integer, ByVal strDitta As String) As String
        Try
            RitornaTipoConto = oLbBase.RitornaTipoConto(lConto, strDitta)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' verifica se la data passata e strDitta corrispondono ad un esercizio
    ''' </summary>
    Public Overridable Function DataInEsercizio(ByVal strDitta As String, ByVal dtData As DateTime, Optional ByVal nAnno As Integer = -1) As Boolean
        Try
            ' nAnno keeps its default of -1 when omitted and is forwarded as given; oLbBase
            ' decides what that value means.
            DataInEsercizio = oLbBase.DataInEsercizio(strDitta, dtData, nAnno)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function


    ''' <summary>
    ''' dbConn is Optional and ByRef; when the caller omits it, a temporary Nothing is passed and
    ''' any connection oLbBase sets is not returned.
    ''' </summary>
    Public Overridable Function AggiornaAnagen(ByVal strDitta As String,
                                               ByVal strOrigine As String,
                                               ByVal lCodanag As Integer,
                                               ByVal lConto As Integer,
                                               Optional ByRef dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try
            AggiornaAnagen = oLbBase.AggiornaAnagen(strDitta, strOrigine, lCodanag, lConto, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' The parameter order is origin, anagen code, company, account, unlike AggiornaAnagen, which
    ''' starts with the company.
    ''' </summary>
    Public Overridable Function AggiornaAnagraDaAnagen(ByVal strOrigine As String,
                                                       ByVal lCodanag As Integer,
                                                       ByVal strDitta As String,
                                                       ByVal lConto As Integer,
                                                       Optional ByRef dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try
            AggiornaAnagraDaAnagen = oLbBase.AggiornaAnagraDaAnagen(strOrigine, lCodanag, strDitta, lConto, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Same origin/anagen/company order as AggiornaAnagraDaAnagen, without an account.
    ''' </summary>
    Public Overridable Function AggiornaTabanazDaAnagen(ByVal strOrigine As String,
                                                        ByVal lCodanag As Integer,
                                                        ByVal strDitta As String,
                                                        Optional ByRef dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try
            AggiornaTabanazDaAnagen = oLbBase.AggiornaTabanazDaAnagen(strOrigine, lCodanag, strDitta, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Only the anagen code and an optional connection are needed here, with no company or origin.
    ''' </summary>
    Public Overridable Function AggiornaLeadsDaAnagen(ByVal lCodanag As Integer,
                                                      Optional ByRef dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try
            AggiornaLeadsDaAnagen = oLbBase.AggiornaLeadsDaAnagen(lCodanag, dbConn)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function
    ''' <summary>
    ''' Reads the local machine clock through My.Computer.Clock.GmtTime, so the time comes from this
    ''' process's host and not from the database; no Try is used.
    ''' </summary>
    Public Overridable Function DataGMT() As Date
        Return My.Computer.Clock.GmtTime
    End Function
    ''' <summary>
    ''' INSTID and the filter string reach oLbBase unchanged, and its Boolean result is returned.
    ''' </summary>
    Public Overridable Function RiempiTtanconf(ByVal INSTID As Integer,
                                               ByVal strFiltrodittegruppo As String) As Boolean
        Try
            RiempiTtanconf = oLbBase.RiempiTtanconf(INSTID, strFiltrodittegruppo)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try
    End Function

End Class
