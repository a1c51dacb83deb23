' Exposes overridable entry points that turn a DataTable row into a string for insert or update,
' and that read or hand over a named table for a given strDitta; oLbBase does the actual work.
' Most overloads first pack their arguments into an ArrayList and offer them to
' CheckInvokeCustomFunction, together with CustomClass and the MethodInfo of the running overload.
' When that returns True, the ByRef arguments are read back out of the list and oCustomRet becomes
' the result; otherwise oLbBase is called. Shorter overloads fill in default arguments and forward
' to longer ones, so one call can pass several hook checks before reaching oLbBase. Every method
' reports failures the same way, by passing the caught exception to CLN__STD.GestError and
' throwing a new NTSException built from its result.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports SytaVan.CLN__STD

#End Region

Partial Public Class CLD__BASE
	Inherits MarshalByRefObject

#Region "Dichiarazione variabili: inizio"

	'oggetto DLL business logic

#End Region

#Region "Insert, Update"
#Region "Funzione GetQueryInsertValue"

	''' <summary>
	''' Shortest insert overload: it calls oLbBase directly with an empty alias prefix and Nothing
	''' for the alias table, so CheckInvokeCustomFunction is not consulted on this path, unlike the
	''' five- and six-argument overloads.
	''' </summary>
	Public Overridable Function GetQueryInsertValue(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, Optional ByVal strColonnaCounter As String = "") As String
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Return oLbBase.GetQueryInsertValue(dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, "", Nothing)
		Catch ae As Exception
            ' Whatever GestError returns for this exception, this instance and oApp_P.InfoError is
            ' wrapped in a new NTSException, so callers receive NTSException rather than the
            ' original exception type.
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

    ''' <summary>
    ''' Five-argument form: the hook may take over completely; if it does not, oLbBase receives
    ''' Nothing as its alias table.
    ''' </summary>
    Public Overridable Function GetQueryInsertValue(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String, _
    ByVal strAliasPrefissoCampo As String) As String
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Dim oCustomRet As Object
			Dim Params As System.Collections.ArrayList
			oCustomRet = Nothing
			' Position matters, because the hook check and the read-back below address arguments
			' by index: dttTabella is 0, dtrRiga is 1 and strAliasPrefissoCampo is 4.
			Params = New ArrayList(New Object() {dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo})
			' GetCurrentMethod returns the MethodBase of this particular overload, so the value
			' passed identifies the exact signature and not just the method name.
			If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Params, oCustomRet) Then
				' Only the ByRef arguments are copied back, so a table or row placed in the list
				' by the hook reaches the caller, while any change to the ByVal string positions
				' is dropped.
				dttTabella = Params(0)
				dtrRiga = Params(1)
				' The customised result comes back through oCustomRet, not through a return value.
				GetQueryInsertValue = CLN__STD.NTSCStr(oCustomRet)
				Exit Function
			End If
			' Without custom handling, oLbBase is called with the caller's own arguments plus
			' Nothing, because this overload has no alias table to pass.
			GetQueryInsertValue = oLbBase.GetQueryInsertValue(dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, Nothing)
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

    ''' <summary>
    ''' Six-argument form, the only insert overload in which dttFieldAlias can be replaced by the
    ''' hook and is also passed on to oLbBase.
    ''' </summary>
    Public Overridable Function GetQueryInsertValue(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String, _
        ByVal strAliasPrefissoCampo As String, ByRef dttFieldAlias As DataTable) As String
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Dim oCustomRet As Object
			Dim Params As System.Collections.ArrayList
			oCustomRet = Nothing
			Params = New ArrayList(New Object() {dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, dttFieldAlias})
			If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Params, oCustomRet) Then
				dttTabella = Params(0)
				dtrRiga = Params(1)
				' Params(5) is dttFieldAlias, the sixth element of the list built above, so an
				' alias table supplied by the hook is returned through the ByRef parameter.
				dttFieldAlias = Params(5)
				GetQueryInsertValue = CLN__STD.NTSCStr(oCustomRet)
				Exit Function
			End If
			GetQueryInsertValue = oLbBase.GetQueryInsertValue(dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, dttFieldAlias)
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

#End Region

#Region "Funzione GetQueryUpdate"

	''' <summary>
	''' Mirrors the shortest insert overload: a direct oLbBase call with an empty alias prefix and
	''' Nothing for the alias table, with no hook check.
	''' </summary>
	Public Overridable Function GetQueryUpdate(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, Optional ByVal strColonnaCounter As String = "") As String
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Return oLbBase.GetQueryUpdate(dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, "", Nothing)
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

    ''' <summary>
    ''' Same hook-then-delegate protocol as the five-argument GetQueryInsertValue, applied to
    ''' GetQueryUpdate.
    ''' </summary>
    Public Overridable Function GetQueryUpdate(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String, _
    ByVal strAliasPrefissoCampo As String) As String
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Dim oCustomRet As Object
			Dim Params As System.Collections.ArrayList
			oCustomRet = Nothing
			Params = New ArrayList(New Object() {dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo})
			' The MethodInfo passed here belongs to GetQueryUpdate, so a customisation registered
			' for the insert overloads is told apart from one for update.
			If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Params, oCustomRet) Then
				dttTabella = Params(0)
				dtrRiga = Params(1)
				GetQueryUpdate = CLN__STD.NTSCStr(oCustomRet)
				Exit Function
			End If
			' Fallback path; the alias table argument is Nothing because this overload does not
			' take one.
			GetQueryUpdate = oLbBase.GetQueryUpdate(dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, Nothing)
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

    ''' <summary>
    ''' Six-argument update form; dttFieldAlias travels at index 5 both into the hook and back out
    ''' of it.
    ''' </summary>
    Public Overridable Function GetQueryUpdate(ByRef dttTabella As DataTable, ByRef dtrRiga As DataRow, ByVal strPrefissoCampo As String, ByVal strColonnaCounter As String, _
        ByVal strAliasPrefissoCampo As String, ByRef dttFieldAlias As DataTable) As String
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Dim oCustomRet As Object
			Dim Params As System.Collections.ArrayList
			oCustomRet = Nothing
			Params = New ArrayList(New Object() {dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, dttFieldAlias})
			If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Params, oCustomRet) Then
				dttTabella = Params(0)
				dtrRiga = Params(1)
				dttFieldAlias = Params(5)
				GetQueryUpdate = CLN__STD.NTSCStr(oCustomRet)
				Exit Function
			End If
			' The caller's dttFieldAlias, possibly Nothing, is handed to oLbBase unchanged.
			GetQueryUpdate = oLbBase.GetQueryUpdate(dttTabella, dtrRiga, strPrefissoCampo, strColonnaCounter, strAliasPrefissoCampo, dttFieldAlias)
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

#End Region
#End Region

#Region "Lettura, Scrittura su tabelle di servizio: MODIFY_CLD__BASE_TABLES.sql e MODIFY_CLD__BASE_BASETABLES.sql"
	''' <summary>
	''' Head of a four-step chain. For example, LeggiTabellaSemplice(d, t, ds) becomes (d, t, ds,
	''' False, ""), then (…, "") for strOrderBy, then (…, Nothing) for dbConn, and finally
	''' oLbBase.LeggiTabellaSemplice(d, t, ds, False, "", "", Nothing). This step has no hook check
	''' of its own.
	''' </summary>
	Public Overridable Function LeggiTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dsOut As DataSet) As Boolean
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Return LeggiTabellaSemplice(strDitta, strNomeTabella, dsOut, False, "")
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Hook check is done before the empty strOrderBy is appended, so custom code registered for
	''' this signature sees the call before the longer overloads do.
	''' </summary>
	Public Overridable Function LeggiTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dsOut As DataSet, ByVal bSoloCampiChiaveEDescr As Boolean, ByVal strWhere As String) As Boolean
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Dim oCustomRet As Object
			Dim Params As System.Collections.ArrayList
			oCustomRet = Nothing
			Params = New ArrayList(New Object() {strDitta, strNomeTabella, dsOut, bSoloCampiChiaveEDescr, strWhere})
			If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Params, oCustomRet) Then
				' dsOut is index 2 in the list, so a DataSet assigned by the hook replaces the
				' caller's reference.
				dsOut = Params(2)
				' If the hook left oCustomRet as Nothing, CBool turns it into False.
				LeggiTabellaSemplice = CBool(oCustomRet)
				Exit Function
			End If
			' The call dispatches to the Overridable six-argument overload, so a derived class's
			' version runs here. Because each level has its own Try, an exception from deeper in
			' the chain is caught and rethrown again at this level.
			LeggiTabellaSemplice = LeggiTabellaSemplice(strDitta, strNomeTabella, dsOut, bSoloCampiChiaveEDescr, strWhere, "")
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Second hook point in the chain, keyed to the six-argument signature.
	''' </summary>
	Public Overridable Function LeggiTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dsOut As DataSet, ByVal bSoloCampiChiaveEDescr As Boolean, ByVal strWhere As String, ByVal strOrderBy As String) As Boolean
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Dim oCustomRet As Object
			Dim Params As System.Collections.ArrayList
			oCustomRet = Nothing
			Params = New ArrayList(New Object() {strDitta, strNomeTabella, dsOut, bSoloCampiChiaveEDescr, strWhere, strOrderBy})
			If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Params, oCustomRet) Then
				dsOut = Params(2)
				LeggiTabellaSemplice = CBool(oCustomRet)
				Exit Function
			End If
			' Adds Nothing as dbConn and forwards through Me, so an override of the seven-argument
			' overload is honoured.
			LeggiTabellaSemplice = Me.LeggiTabellaSemplice(strDitta, strNomeTabella, dsOut, bSoloCampiChiaveEDescr, strWhere, strOrderBy, Nothing)
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Last overload of the chain and the only one that calls oLbBase.LeggiTabellaSemplice; a call
	''' that started at the three-argument form has already been offered to the hook at the five-
	''' and six-argument levels.
	''' </summary>
	Public Overridable Function LeggiTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dsOut As DataSet, ByVal bSoloCampiChiaveEDescr As Boolean, ByVal strWhere As String, _
						ByVal strOrderBy As String, ByVal dbConn As DbConnection) As Boolean
		Try
            Dim oCustomRet As Object
            Dim Params As System.Collections.ArrayList
            oCustomRet = Nothing
            ' Seven elements with dbConn last; only dsOut at index 2 is read back, because every
            ' other parameter is ByVal.
            Params = New ArrayList(New Object() {strDitta, strNomeTabella, dsOut, bSoloCampiChiaveEDescr, strWhere, strOrderBy, dbConn})
            If CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodInfo.GetCurrentMethod(), Params, oCustomRet) Then
                dsOut = Params(2)
                LeggiTabellaSemplice = CBool(oCustomRet)
                Exit Function
            End If
            ' The result from oLbBase is passed through CBool before it is returned.
            LeggiTabellaSemplice = CBool(oLbBase.LeggiTabellaSemplice(strDitta, strNomeTabella, dsOut, bSoloCampiChiaveEDescr, strWhere, strOrderBy, dbConn))
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

	''' <summary>
	''' Hands strDitta, strNomeTabella, dttTable and the three strActLog values straight to oLbBase,
	''' with no hook check on this path.
	''' </summary>
	Public Overridable Function ScriviTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dttTable As DataTable, ByVal strActLogProg As String, ByVal strActLogNomOggLog As String, ByVal strActLogDesLog As String) As Boolean
		Try
			'###############################################################################
			'Obbligatorio
			'###############################################################################
			Return oLbBase.ScriviTabellaSemplice(strDitta, strNomeTabella, dttTable, strActLogProg, strActLogNomOggLog, strActLogDesLog)
		Catch ae As Exception
            Throw New NTSException(CLN__STD.GestError(ae, Me, "", oApp_P.InfoError, "", False))
		End Try
	End Function

#End Region

End Class
