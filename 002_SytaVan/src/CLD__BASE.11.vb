' Each method forwards its arguments unchanged to the late-bound oLbBase object and converts the
' returned value with CBool or CInt. The Partial class shares the oLbBase and oApp fields across
' every method, and none of the methods holds any state of its own. Any exception, including a
' failed conversion, is handed to CLN__STD.GestError and rethrown as an NTSException, so callers
' only ever need to catch that type.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.Common
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic

Partial Public Class CLD__BASE
    Inherits MarshalByRefObject

	''' <summary>
	''' dbConn is passed ByRef, so whatever connection reference oLbBase leaves in it replaces the
	''' caller's variable.
	''' </summary>
	Public Overridable Function ScriviPriana2DaTestmag_Lavorazioni(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByRef dbConn As DbConnection, ByVal lIITtkeys As Integer, ByVal nEscomp As Integer, ByVal bRiscriviSoloScarichieQtaProd As Boolean, ByVal bEscludiLavorazTerziste As Boolean) As Boolean
		Try
            ' Because the call is late-bound, ByRef arguments such as dbConn are copied back from
            ' the business object after it returns.
            ' CBool of a Nothing result yields False.
            Return CBool(oLbBase.ScriviPriana2DaTestmag_Lavorazioni(strDitta, strTipork, nAnno, strSerie, lNumdoc, dbConn, lIITtkeys, nEscomp, bRiscriviSoloScarichieQtaProd, bEscludiLavorazTerziste))

		Catch ex As Exception
			' The original exception and oApp.InfoError go to GestError, and its result becomes
			' the NTSException, so the caller loses the original exception type.
			Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' This has the same shape as the method above, with ByRef dbConn, but has no flags for
	''' restricting what gets rewritten.
	''' </summary>
	Public Overridable Function ScriviPriana2DaTestmag_SpesePiede(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByRef dbConn As DbConnection, ByVal lIITtkeys As Integer, ByVal nEscomp As Integer) As Boolean
		Try
            ' The late binding also copies dbConn back here, so a connection set by oLbBase
            ' reaches the caller.
            Return CBool(oLbBase.ScriviPriana2DaTestmag_SpesePiede(strDitta, strTipork, nAnno, strSerie, lNumdoc, dbConn, lIITtkeys, nEscomp))

		Catch ex As Exception
			Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' There is no dbConn parameter, so the caller cannot put this call on its own connection or
	''' transaction.
	''' </summary>
	Public Overridable Function AggTotaliBudgetCa2(ByVal strDitta As String, ByVal strTipork As String, ByVal nCodgrua As Integer, ByVal nEscompg As Integer, ByVal nRev As Integer, ByVal nCodtcdc As Integer, ByVal strCoddica As String, ByVal strFiltroBudget As String) As Boolean
		Try
            Return CBool(oLbBase.AggTotaliBudgetCa2(strDitta, strTipork, nCodgrua, nEscompg, nRev, nCodtcdc, strCoddica, strFiltroBudget))

		Catch ex As Exception
			Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' nCodtcon, nCodpcam, nCodclaq and nCodlivq are outputs, and after the call they hold whatever
	''' oLbBase assigned to them. dbConn is optional and is forwarded as Nothing when it is omitted.
	''' </summary>
	Public Overridable Function CercaContrda(ByVal strCodditt As String, ByVal strNomprog As String, ByVal strTipork As String, ByVal nMagimp As Integer, ByVal lConto As Long, ByVal nCodcent As Integer, ByVal strCodart As String, ByVal nCodcaum As Integer, ByVal nFase As Integer, ByVal strDatdoc As String, ByVal bCollaudiSuDocEmessi As Boolean, ByRef nCodtcon As Integer, ByRef nCodpcam As Integer, ByRef nCodclaq As Integer, ByRef nCodlivq As Integer, Optional ByRef dbConn As DbConnection = Nothing) As Boolean
		Try
            ' The four Integer outputs are copied back through the late-bound call just like
            ' dbConn, so they are valid only after a normal return.
            Return CBool(oLbBase.CercaContrda(strCodditt, strNomprog, strTipork, nMagimp, lConto, nCodcent, strCodart, nCodcaum, nFase, strDatdoc, bCollaudiSuDocEmessi, nCodtcon, nCodpcam, nCodclaq, nCodlivq, dbConn))

		Catch ex As Exception
			Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	Public Overridable Function Caricattproesebappo(ByVal strDitta As String, ByVal lIIttproesebappo As Integer, ByVal lCommeca As Integer, ByVal lTaskid As Integer, ByRef dbConn As DbConnection) As Boolean
		Try
            ' The Boolean returned by oLbBase passes through CBool, and the ByRef connection is
            ' copied back.
            Return CBool(oLbBase.Caricattproesebappo(strDitta, lIIttproesebappo, lCommeca, lTaskid, dbConn))

		Catch ex As Exception
			Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	Public Overridable Function TrovaEsecIdDaPriana(ByVal strDitta As String, ByVal strNometabProesec As String, ByVal lIITtproesec As Integer, ByVal lCommeca As Integer, ByVal lPaprogr As Integer) As Integer
		Try
            ' CInt of a Nothing result gives 0, and CInt rounds fractional values to even, so 2.5
            ' becomes 2. A result that does not convert raises an exception, which the Catch
            ' wraps.
            Return CInt(oLbBase.TrovaEsecIdDaPriana(strDitta, strNometabProesec, lIITtproesec, lCommeca, lPaprogr))

		Catch ex As Exception
			Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Most parameters after bControllaBaseCost are ByRef outputs, so one call returns the task
	''' description, type, cost mode and the residual and base quantities, work and costs.
	''' </summary>
	Public Overridable Function LegTasksCompleteDao(ByVal strDitta As String, ByVal strNometabProesec As String, ByVal lIITtproesec As Integer, ByVal lIItttasks As Integer, ByVal lCommeca As Integer, ByVal lTaskid As Integer, ByVal lEsecidDaEscludere As Integer, ByVal strFinoal As String, ByVal bControllaBaseCost As Boolean, ByRef strDestask As String, ByRef strDaraveout As String, ByRef strTipoTask As String, ByRef strGestcost As String, ByRef dQtares As Decimal, ByRef dWorkres As Decimal, ByRef dCostores As Decimal, ByRef dBasecost As Decimal, ByRef dBasecostun As Decimal, ByRef dBasework As Decimal, ByRef dBaseqta As Decimal, ByRef strPrevGrup As String, ByVal bDaordini As Boolean, ByRef strRilasciato As String, ByRef dbConn As DbConnection) As Boolean
		Try
            ' Every ByRef String and Decimal output, together with dbConn, is copied back after
            ' the late-bound call returns. bDaordini is passed in between them and only goes in.
            Return CBool(oLbBase.LegTasksCompleteDao(strDitta, strNometabProesec, lIITtproesec, lIItttasks, lCommeca, lTaskid, lEsecidDaEscludere, strFinoal, bControllaBaseCost, strDestask, strDaraveout, strTipoTask, strGestcost, dQtares, dWorkres, dCostores, dBasecost, dBasecostun, dBasework, dBaseqta, strPrevGrup, bDaordini, strRilasciato, dbConn))

		Catch ex As Exception
			' When an exception is wrapped, the outputs keep whatever values they held when it was
			' thrown.
			Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

End Class
