' Exposes a set of overridable wrappers on CLD__BASE that forward each call, argument for argument
' and in the same order, to the same-named method of oLbBase. Each wrapper converts the returned
' value with CBool or CInt, so callers get a typed Boolean or Integer. Any exception raised by the
' call or by that conversion is passed to GestError together with this instance and
' oApp.InfoError. The result is then thrown again as an NTSException. The class derives from
' MarshalByRefObject, so instances can be used through a proxy from another application domain.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Runtime.InteropServices

Imports SytaVan.CLN__STD

#End Region

Partial Public Class CLD__BASE
    Inherits System.MarshalByRefObject

    Public Overridable Function AggProesebDaPrianaDao(ByVal strDitta As String, ByVal nOperaz As Integer, ByVal strNomtabTT As String, ByVal lII As Integer, ByVal strNomtabPes As String, ByVal lIIpes As Integer, ByVal lPaprogr As Integer, ByVal dbconn As Data.Common.DbConnection, ByRef dttPriana As DataTable) As Boolean
        Try
            Return CBool(oLbBase.AggProesebDaPrianaDao(strDitta, nOperaz, strNomtabTT, lII, strNomtabPes, lIIpes, lPaprogr, dbconn, dttPriana))
        Catch ex As Exception
            ' The original exception is never rethrown as it is, so callers see only an
            ' NTSException, whatever type was raised. The empty strings and False are fixed
            ' arguments to GestError here and in every wrapper below.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Unlike the Dao variants, this one takes the connection ByRef and receives the caller's
    ''' identity through strChiamante. strState and strDatreg are forwarded unchanged as strings.
    ''' </summary>
    Public Overridable Function AggProeseb(ByVal strChiamante As String, ByRef dbConn As Data.Common.DbConnection, ByVal strDitta As String, ByVal strDatreg As String, ByVal lNumreg As Integer, ByRef dttPriana As DataTable, ByVal strState As String) As Boolean
        Try
            Return CBool(oLbBase.AggProeseb(strChiamante, dbConn, strDitta, strDatreg, lNumreg, dttPriana, strState))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' CInt raises an overflow error if the delegated result does not fit in an Integer. That error
    ''' lands in the Catch and is wrapped like any other failure.
    ''' </summary>
    Public Overridable Function TrovaEsecIdDaMovmag(ByVal strDitta As String, ByVal strNometabProesec As String, ByVal lIITtproesec As Integer, ByVal lCommeca As Integer, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lMmriga As Integer) As Integer
        Try
            Return CInt(oLbBase.TrovaEsecIdDaMovmag(strDitta, strNometabProesec, lIITtproesec, lCommeca, strTipork, nAnno, strSerie, lNumdoc, lMmriga))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function TrovaEsecIdDaMovord(ByVal strDitta As String, ByVal strNometabProesec As String, ByVal lIITtproesec As Integer, ByVal lCommeca As Integer, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lMmriga As Integer) As Integer
        Try
            Return CInt(oLbBase.TrovaEsecIdDaMovord(strDitta, strNometabProesec, lIITtproesec, lCommeca, strTipork, nAnno, strSerie, lNumdoc, lMmriga))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Takes the same keys as the two lookups above plus lMmrigaa, which is forwarded immediately
    ''' after lMmriga.
    ''' </summary>
    Public Overridable Function TrovaEsecIdDaLavcent(ByVal strDitta As String, ByVal strNometabProesec As String, ByVal lIITtproesec As Integer, ByVal lCommeca As Integer, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lMmriga As Integer, ByVal lMmrigaa As Integer) As Integer
        Try
            Return CInt(oLbBase.TrovaEsecIdDaLavcent(strDitta, strNometabProesec, lIITtproesec, lCommeca, strTipork, nAnno, strSerie, lNumdoc, lMmriga, lMmrigaa))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' The first six arguments match AggProesebDaPrianaDao. The document keys strTipork, nAnno,
    ''' strSerie, lNumdoc, lRiga and strDatdoc follow, and both the connection and dttMMtrans are
    ''' passed ByRef.
    ''' </summary>
    Public Overridable Function AggProesebDaMovmagDao(ByVal strDitta As String, ByVal nOperaz As Integer, ByVal strNomtabTT As String, ByVal lII As Integer, ByVal strNomtabPes As String, ByVal lIIpes As Integer, _
                                                      ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lRiga As Integer, ByVal strDatdoc As String, ByRef dbConn As Data.Common.DbConnection, ByRef dttMMtrans As DataTable) As Boolean
        Try
            Return CBool(oLbBase.AggProesebDaMovmagDao(strDitta, nOperaz, strNomtabTT, lII, strNomtabPes, lIIpes, strTipork, nAnno, strSerie, lNumdoc, lRiga, strDatdoc, dbConn, dttMMtrans))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Mirrors AggProesebDaMovmagDao argument for argument but delegates to AggProesebDaMovordDao,
    ''' passing dttMOtrans in the last position.
    ''' </summary>
    Public Overridable Function AggProesebDaMovordDao(ByVal strDitta As String, ByVal nOperaz As Integer, ByVal strNomtabTT As String, ByVal lII As Integer, ByVal strNomtabPes As String, ByVal lIIpes As Integer, _
                                                      ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lRiga As Integer, ByVal strDatdoc As String, ByRef dbConn As Data.Common.DbConnection, ByRef dttMOtrans As DataTable) As Boolean
        Try
            Return CBool(oLbBase.AggProesebDaMovordDao(strDitta, nOperaz, strNomtabTT, lII, strNomtabPes, lIIpes, strTipork, nAnno, strSerie, lNumdoc, lRiga, strDatdoc, dbConn, dttMOtrans))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

End Class
