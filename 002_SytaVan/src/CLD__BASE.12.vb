' Data-access entry points for reading tasks, aggregating task values and looking up
' cost-management settings. Each one forwards its arguments unchanged to the method of the same
' name on oLbBase and returns that result after a CType conversion. ByRef arguments are passed
' straight through, so any values oLbBase writes into them reach the caller. Any exception,
' including a failed conversion, goes through GestError with oApp.InfoError and is rethrown as an
' NTSException, so callers handle one exception type. Every method is Overridable, so a derived
' class can replace a single step while the others keep delegating.
Option Strict Off
Option Explicit On

Imports System
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.CLN__STD.CLN_ENTITIES


Partial Public Class CLD__BASE
    Inherits MarshalByRefObject


	' Variabili di classe

	Public Overridable Function LegTasksCompleteDao(ByVal strDitta As String, ByVal strNometabProesec As String, ByVal lIITtproesec As Integer, ByVal lIItttasks As Integer, _
													ByVal lCommeca As Integer, ByVal lTaskid As Integer, ByVal lEsecidDaEscludere As Integer, _
													ByVal strFinoal As String, ByVal bControllaBaseCost As Boolean, ByRef strDestask As String, ByRef strDaraveout As String, ByRef strTipoTask As String, _
													ByRef strGestcost As String, _
													ByRef dQtares As Decimal, ByRef dWorkres As Decimal, ByRef dCostores As Decimal, _
													ByRef dBasecost As Decimal, ByRef dBasecostun As Decimal, ByRef dBasework As Decimal, ByRef dBaseqta As Decimal, _
													ByRef strPrevGrup As String, Optional ByVal bDaordini As Boolean = False, Optional ByRef strRilasciato As String = "") As Boolean

		Try
			' oLbBase fills the ByRef outputs, from strDestask through strPrevGrup and
			' strRilasciato. When the caller omits the optional bDaordini and strRilasciato, their
			' declared defaults are forwarded.
			Return CType(oLbBase.LegTasksCompleteDao(strDitta, strNometabProesec, lIITtproesec, lIItttasks, lCommeca, lTaskid, lEsecidDaEscludere, strFinoal, bControllaBaseCost, _
			strDestask, strDaraveout, strTipoTask, strGestcost, dQtares, dWorkres, dCostores, dBasecost, dBasecostun, dBasework, dBaseqta, strPrevGrup, bDaordini, strRilasciato), Boolean)


		Catch ex As Exception
			' Callers never see the original exception directly, only the NTSException built from
			' what GestError returns for it.
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try

	End Function

	Public Overridable Function AggTasksCompleteDao(ByVal strDitta As String, ByVal strNomtabin As String, ByVal lIIin As Integer, ByVal strNomtabout As String, _
													ByVal lIIout As Integer, ByVal lCommeca As Integer, ByVal lTaskid As Integer, ByVal lEsecidDaEscludere As Integer, _
													ByVal bDallinizio As Boolean, ByVal bVissforbudg As Boolean, ByVal bAbortsforbudg As Boolean, ByVal strFinoal As String, _
													ByRef dbConn As Common.DbConnection, ByRef nErrcode As Integer, _
													ByRef dRettqta As Decimal, ByRef dRettwork As Decimal, ByRef dRettcost As Decimal) As Boolean
		Try
			' dbConn is passed ByRef, so the caller holds whatever connection oLbBase leaves in it
			' afterwards. nErrcode and the three dRett values come back the same way.
			Return CType(oLbBase.AggTasksCompleteDao(strDitta, strNomtabin, lIIin, strNomtabout, lIIout, lCommeca, lTaskid, lEsecidDaEscludere, bDallinizio, _
												bVissforbudg, bAbortsforbudg, strFinoal, dbConn, nErrcode, dRettqta, dRettwork, dRettcost), Boolean)

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try

	End Function

	Public Overridable Function AggTasksDao(ByVal strDitta As String, ByVal strNomtabin As String, ByVal lIIin As Integer, ByVal strNomtabout As String, ByVal lIIout As Integer, ByVal lCommeca As Integer, ByVal lEsecid As Integer, ByVal bDallinizio As Boolean, ByVal bVissforbudg As Boolean, ByVal bAbortsforbudg As Boolean, ByRef dbConn As Common.DbConnection, ByRef nErrcode As Integer) As Boolean

		Try
			' Compared with AggTasksCompleteDao, this takes a single lEsecid and has no cut-off
			' date, no excluded execution and no returned adjustment values.
			Return CType(oLbBase.AggTasksDao(strDitta, strNomtabin, lIIin, strNomtabout, lIIout, lCommeca, lEsecid, bDallinizio, bVissforbudg, bAbortsforbudg, dbConn, nErrcode), Boolean)

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try

	End Function

	Public Overridable Function LegTaskGr(ByVal strDitta As String, ByVal strCommecain As String, ByVal strTaskidin As String, ByVal strNometabin As String, ByVal lInstidin As Integer, ByVal nObbl As Boolean, ByRef strValueout As String, ByRef strDaraveout As String, ByRef strTipoTask As String, ByRef strGestcost As String, ByRef strPrevGrup As String, ByRef strSummary As String, ByRef dbConn As Common.DbConnection) As Boolean

		Try
			' The six string outputs and dbConn are ByRef and are written by oLbBase. nObbl is a
			' Boolean and is forwarded as is.
			Return CType(oLbBase.LegTaskGr(strDitta, strCommecain, strTaskidin, strNometabin, lInstidin, nObbl, strValueout, strDaraveout, strTipoTask, strGestcost, strPrevGrup, strSummary, dbConn), Boolean)

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try

	End Function

	Public Overridable Function LegGestCostPadreDao(ByVal strDitta As String, ByVal lCommeca As Integer, ByVal lTaskid As Integer) As String
		Dim retval As String = "2"

		Try
			' On success the String from oLbBase replaces retval. On failure the exception is
			' rethrown, so the method only ever returns the value oLbBase supplied.
			retval = CType(oLbBase.LegGestCostPadreDao(strDitta, lCommeca, lTaskid), String)

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try

		Return retval
	End Function

	Public Overridable Function LegTaskRk(ByVal strDitta As String, ByVal lCommeca As Integer, ByVal lTaskID As Integer) As Boolean

		Try
			' The conversion to Boolean happens inside the Try, so a result that cannot be
			' converted is also wrapped as an NTSException.
			Return CType(oLbBase.LegTaskRk(strDitta, lCommeca, lTaskID), Boolean)

		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

	Public Overridable Function ControllaSalconFratelliDao(ByVal strDitta As String, ByVal strNomtabttpr As String, ByVal lIIttproesebappo As Integer, ByVal strNomtabtttasks As String, ByVal lIItttasks As Integer, ByVal lCommeca As Integer, ByVal lTaskid As Integer, ByVal bDaordini As Boolean, ByRef strMess As String, Optional ByRef dbConn As Common.DbConnection = Nothing) As Boolean
		Try
			' dbConn is optional and defaults to Nothing, but it is forwarded ByRef either way.
			' strMess carries back whatever message oLbBase sets.
			Return CType(oLbBase.ControllaSalconFratelliDao(strDitta, strNomtabttpr, lIIttproesebappo, strNomtabtttasks, lIItttasks, lCommeca, lTaskid, bDaordini, strMess, dbConn), Boolean)
		Catch ex As Exception
			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
		End Try
	End Function

End Class
