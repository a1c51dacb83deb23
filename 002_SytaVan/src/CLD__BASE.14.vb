' Exposes data-access entry points for lots, due dates, agenda data, processing updates and job
' recalculation, each handing its arguments unchanged to oLbBase and returning its Boolean result.
' ByRef arguments such as ids, connections, flags and output tables are passed straight through,
' so values written by oLbBase reach the original caller. The methods keep no state of their own
' and read only oLbBase and oApp. Every method catches any exception, passes it with the instance
' and oApp.InfoError to GestError, and rethrows the result as NTSException, so callers always see
' that one type. Inheriting MarshalByRefObject lets instances be used by reference across
' application-domain boundaries.
Imports System.Data.SqlClient
Imports SytaVan.CLN__STD
Imports SytaVan.CLN__STR
Imports SytaVan.CLD__MDM

Partial Public Class CLD__BASE

    Inherits System.MarshalByRefObject

    'variabile per istanza di ADO

    Public Overridable Function AggProesebDaLavcentDao(ByVal strDitta As String, _
                                                        ByVal nOperaz As Integer, _
                                                        ByVal strNomtabTT As String, _
                                                        ByVal lII As Integer, _
                                                        ByVal strNomtabPes As String, _
                                                        ByVal lIIpes As Integer, _
                                                        ByVal strTipork As String, _
                                                        ByVal nAnno As Integer, _
                                                        ByVal strSerie As String, _
                                                        ByVal lNumdoc As Integer, _
                                                        ByVal lRiga As Integer, _
                                                        ByVal lRigaa As Integer, _
                                                        ByVal strDatdoc As String, _
                                                        ByRef dbConn As System.Data.Common.DbConnection, _
                                                        ByRef dttMMlavce As DataTable) As Boolean

        Try

            ' dbConn and dttMMlavce are ByRef, so if oLbBase replaces either object, the caller's
            ' own variables see the replacement.
            Return oLbBase.AggProesebDaLavcentDao(strDitta, nOperaz, strNomtabTT, lII, strNomtabPes, lIIpes, strTipork, nAnno, strSerie, lNumdoc, lRiga, lRigaa, strDatdoc, dbConn, dttMMlavce)

        Catch ex As Exception
            ' GestError receives the original exception, this instance and oApp.InfoError, and its
            ' return value goes to the NTSException constructor, so callers never catch the
            ' original exception type directly.
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' The new identifier comes back through lId. When dbConn is omitted it defaults to Nothing,
    ''' and Nothing is what oLbBase receives.
    ''' </summary>
    Public Overridable Function LottoxCreaID(ByVal strDitta As String, _
                               ByRef lId As Integer, Optional ByRef dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try

            ' Because lId is ByRef, the caller gets both the Boolean result and the value oLbBase
            ' assigns to lId.
            Return oLbBase.LottoxCreaID(strDitta, lId, dbConn)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' strDitta, strCodart and strLottox are forwarded as given, with no trimming or validation.
    ''' lId is the only channel for the value oLbBase assigns.
    ''' </summary>
    Public Overridable Function LottoxGetID(ByVal strDitta As String, _
                                ByVal strCodart As String, _
                                ByVal strLottox As String, _
                                  ByRef lId As Integer, Optional ByRef dbConn As System.Data.Common.DbConnection = Nothing) As Boolean
        Try

            Return oLbBase.LottoxGetID(strDitta, strCodart, strLottox, lId, dbConn)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other lot methods, this one takes no connection parameter. strCodartOut is ByRef,
    ''' so whatever article code oLbBase writes is returned to the caller.
    ''' </summary>
    Public Overridable Function LottoxCheckLottoUnivoco(ByVal strDitta As String, _
                                                        ByVal strCodart As String, _
                                                        ByVal strLottox As String, _
                                                        ByRef strCodartOut As String) As Boolean

        LottoxCheckLottoUnivoco = True
        Try

            ' On success the Boolean comes straight from oLbBase.
            Return oLbBase.LottoxCheckLottoUnivoco(strDitta, strCodart, strLottox, strCodartOut)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' The range bounds are passed as Da/A pairs for due dates, document dates, lAnagen and
    ''' accounts. They are forwarded without checking that each Da value precedes its A value.
    ''' </summary>
    Public Overridable Function ScadenAggDtprevincpag(ByVal strDitta As String, ByVal bScadenec As Boolean, ByVal strDatascadDa As String, ByVal strDatascadA As String, ByVal strDataDocDa As String, ByVal strDataDocA As String, ByVal lAnagenDa As Integer, ByVal lAnagenA As Integer, ByVal lContoDa As Integer, ByVal lContoA As Integer, ByVal strTipoScad As String) As Boolean
        Try
            Return oLbBase.ScadenAggDtprevincpag(strDitta, bScadenec, strDatascadDa, strDatascadA, strDataDocDa, strDataDocA, lAnagenDa, lAnagenA, lContoDa, lContoA, strTipoScad)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' bDaeseguire, bEseguito, bAnnullato and dttOut are ByRef, so oLbBase can change the three
    ''' flags and the result table and the caller sees the changes. The date bounds stay strings and
    ''' are not parsed here.
    ''' </summary>
    Public Overridable Function GetDataAgendaSTD(ByVal strDitta As String, ByVal strDataStart As String, ByVal strDataEnd As String, ByVal strBusUser As String, ByVal bDaAgenda As Boolean, ByRef bDaeseguire As Boolean, ByRef bEseguito As Boolean, ByRef bAnnullato As Boolean, ByRef dttOut As DataTable) As Boolean
        Try
            Return oLbBase.GetDataAgendaSTD(strDitta, strDataStart, strDataEnd, strBusUser, bDaAgenda, bDaeseguire, bEseguito, bAnnullato, dttOut)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other wrappers, this one does not call oLbBase. It forwards to the overload of
    ''' the same name that takes one more trailing argument.
    ''' </summary>
    Public Overridable Function RicalcolaCommessa(ByVal lInstidTTTasks0 As Integer, _
                                                 ByVal lComm As Integer, _
                                                 ByVal lInstidTTprevent As Integer, _
                                                 ByVal dCostototalecommessa As Decimal, _
                                                 ByVal dPrezzototalecommessa As Decimal, _
                                                 ByVal dPrezzoconcordatocommessa As Decimal, _
                                                 ByVal dCostoeffettivocommessa As Decimal, _
                                                 ByVal dCostorimanentecommessa As Decimal, _
                                                 ByVal dCostoprogrammatocommessa As Decimal, _
                                                 ByVal dCostodifferenzecommessa As Decimal, _
                                                 ByVal dCostototaleeffettivocommessa As Decimal, _
                                                 ByVal dCostototalerimanentecommessa As Decimal, _
                                                 ByVal dCostototaleprogrammatocommessa As Decimal, _
                                                 ByVal dCostototaledifferenzecommessa As Decimal, _
                                                 ByVal dCostoindirettototalecommessa As Decimal, _
                                                 ByVal dCostoindirettoeffettivocommessa As Decimal, _
                                                 ByVal dCostoindirettoprogrammatocommessa As Decimal, _
                                                 ByVal dRicavodefinitivoprevistocommessa As Decimal, _
                                                 ByVal dRicavodefinitivoeffettivocommessa As Decimal, _
                                                 ByVal dRicavodefinitivorimanentecommessa As Decimal, _
                                                 ByVal dRicavodefinitivodifferenzecommessa As Decimal, _
                                                 ByVal dRicavoaccontoprevistocommessa As Decimal, _
                                                 ByVal dRicavoaccontoeffettivocommessa As Decimal, _
                                                 ByVal dRicavoaccontorimanentecommessa As Decimal, _
                                                 ByVal dRicavoaccontodifferenzecommessa As Decimal, _
                                             ByVal strDitta As String) As Boolean
        Try
            ' Argument order mirrors the parameter order exactly, with strDitta followed by
            ' Nothing for the extra final argument. Any reordering of parameters in either
            ' overload must be repeated here, because many adjacent Decimal arguments would still
            ' compile if swapped.
            Return Me.RicalcolaCommessa(lInstidTTTasks0, lComm, lInstidTTprevent, _
                                 dCostototalecommessa, dPrezzototalecommessa, dPrezzoconcordatocommessa, _
                                 dCostoeffettivocommessa, dCostorimanentecommessa, dCostoprogrammatocommessa, dCostodifferenzecommessa, _
                                 dCostototaleeffettivocommessa, dCostototalerimanentecommessa, dCostototaleprogrammatocommessa, dCostototaledifferenzecommessa, _
                                 dCostoindirettototalecommessa, dCostoindirettoeffettivocommessa, dCostoindirettoprogrammatocommessa, _
                                 dRicavodefinitivoprevistocommessa, dRicavodefinitivoeffettivocommessa, dRicavodefinitivorimanentecommessa, dRicavodefinitivodifferenzecommessa, _
                                             dRicavoaccontoprevistocommessa, dRicavoaccontoeffettivocommessa, dRicavoaccontorimanentecommessa, dRicavoaccontodifferenzecommessa, strDitta, Nothing)
        Catch ex As Exception
            ' Any exception from the called overload, an NTSException included, is caught here and
            ' wrapped again through GestError.
            Throw New NTSException(GestError(ex, Me, , oApp.InfoError))
        End Try
    End Function

End Class
