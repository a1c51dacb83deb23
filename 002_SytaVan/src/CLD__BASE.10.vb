' This partial class is a data-access layer that mostly forwards calls to oLbBase. Each forwarding
' method catches any exception, passes it to GestError together with this instance and
' oApp.InfoError, and rethrows the result as an NTSException. The class also builds SQL subquery
' text that filters leads by a business user's access flags, in a visibility variant and a modify
' variant. Several overloads first call CheckInvokeCustomFunction on Me.CustomClass. When that
' call reports true, its result is returned in place of the built-in behaviour. Inheriting
' MarshalByRefObject lets instances be used by reference across application domain boundaries.
Imports System.Data.SqlClient
Imports SytaVan.CLN__STD
Imports System.Reflection
Imports System.Data.Common

Partial Public Class CLD__BASE
	Inherits MarshalByRefObject

    Public Overridable Function IsDocRetailNew(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer) As Boolean
        Try
            Return oLbBase.IsDocRetailNew(strDitta, strTipork, nAnno, strSerie, lNumdoc)
        Catch ex As Exception
            ' The failure is handed to GestError with no extra query text, so the caller always
            ' receives an NTSException rather than the raw exception.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' dttOut is ByRef so that oLbBase can supply the table, not just fill one the caller created.
    ''' </summary>
    Public Overridable Function CaricaUmMis(ByVal strDitta As String, ByRef dttOut As DataTable) As Boolean
        Try
            Return oLbBase.CaricaUmMis(strDitta, dttOut)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Both nEscomp and dttEscomp are ByRef outputs that oLbBase sets for the given date. The
    ''' Boolean result comes straight from oLbBase.
    ''' </summary>
    Public Overridable Function EscompFromDate(ByVal strDitta As String, ByVal dtDate As Date, ByRef nEscomp As Integer, ByRef dttEscomp As DataTable) As Boolean
        Try
            Return oLbBase.EscompFromDate(strDitta, dtDate, nEscomp, dttEscomp)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Returns a parenthesized SELECT of the lead codes the user reaches through the leads,
    ''' acclead, acccrm and accdito joins. Only rows with accdito1.opdi_abilit = 'S' are included.
    ''' strTipo "V" adds the three crmvis flags and "M" adds the three crmmod flags. Any other value
    ''' adds neither, so only the enabled check filters.
    ''' </summary>
    Public Overridable Function SubQueryFiltroLead_Private(ByVal strTipo As String, ByVal strDitta As String, ByVal strBusUser As String) As String
        Dim strSubLead As String = ""
        Try
            ' With no company given, lead codes from different companies would collide, so each
            ' row is codditt + '^' + code. For example, company X with lead 12 gives X^12. Callers
            ' must compare against the same composite expression.
            If strDitta = "" Then
                strSubLead = " (SELECT DISTINCT leads1.codditt + '^' + cast(leads1.le_codlead as varchar(9)) "
            Else
                strSubLead = " (SELECT DISTINCT leads1.le_codlead "
            End If
            strSubLead = strSubLead & " FROM (((leads as leads1 INNER JOIN acclead AS acclead1 ON leads1.codditt = acclead1.codditt AND leads1.le_codlead = acclead1.opcr_codlead)  INNER JOIN acccrm AS acccrm1 ON acclead1.opcr_opnome = acccrm1.opcr_alopnome AND acclead1.codditt = acccrm1.codditt)  INNER JOIN accdito AS accdito1 ON acccrm1.codditt = accdito1.codditt AND acccrm1.opcr_opnome = accdito1.opdi_opnome)"
            ' The user name is inserted through CStrSQL rather than concatenated raw into the
            ' WHERE clause.
            strSubLead = strSubLead & " WHERE acccrm1.opcr_opnome = " & CStrSQL(strBusUser) & " AND accdito1.opdi_abilit = 'S' "
            ' The company filter is added only when strDitta is non-empty, matching the plain-code
            ' select chosen above.
            If strDitta <> "" Then
                strSubLead = strSubLead & " AND leads1.codditt = " & CStrSQL(strDitta)
            End If
            If strTipo = "V" Then
                strSubLead = strSubLead & " AND accdito1.opdi_crmvis = 'S'  AND acclead1.opcr_crmvis = 'S'  AND acccrm1.opcr_crmvis = 'S' "
            End If
            If strTipo = "M" Then
                strSubLead = strSubLead & " AND accdito1.opdi_crmmod = 'S'  AND acclead1.opcr_crmmod = 'S'  AND acccrm1.opcr_crmmod = 'S' "
            End If
            strSubLead = strSubLead & ") "
            SubQueryFiltroLead_Private = strSubLead
        Catch ex As Exception
            ' The text built so far is passed to GestError, so the error report shows how far
            ' construction got.
            Throw New NTSException(GestError(ex, Me, strSubLead, oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function SubQueryFiltroLeadVis(ByVal strDitta As String) As String
        Try
            ' This overload always uses the logged-in user's name, with no custom-function hook.
            Return SubQueryFiltroLead_Private("V", strDitta, oApp.User.Nome)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function SubQueryFiltroLeadVis(ByVal strDitta As String, ByVal strBusUser As String) As String
        Dim oParams As ArrayList, oRet As Object = Nothing

        Try

            oParams = New ArrayList(New Object() {strDitta, strBusUser})
            ' The arguments are packed in declaration order for the hook. If the custom class
            ' handles the call, its return value is converted with NTSCStr and the default query
            ' is not built.
            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod(), oParams, oRet) Then
                Return NTSCStr(oRet)
            End If

            ' An empty business user falls back to the current application user, so passing ""
            ' behaves like the one-argument overload.
            If strBusUser = "" Then
                strBusUser = oApp.User.Nome
            End If
            Return SubQueryFiltroLead_Private("V", strDitta, strBusUser)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function SubQueryFiltroLeadMod(ByVal strDitta As String) As String
        Try
            Return SubQueryFiltroLead_Private("M", strDitta, oApp.User.Nome)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function SubQueryFiltroLeadMod(ByVal strDitta As String, ByVal strBusUser As String) As String
        Dim oParams As ArrayList, oRet As Object = Nothing

        Try

            oParams = New ArrayList(New Object() {strDitta, strBusUser})
            ' This mirrors the visibility overload but asks for the modify flags ("M").
            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod(), oParams, oRet) Then
                Return NTSCStr(oRet)
            End If

            If strBusUser = "" Then
                strBusUser = oApp.User.Nome
            End If
            Return SubQueryFiltroLead_Private("M", strDitta, strBusUser)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' dttOut is filled or replaced by oLbBase.
    ''' </summary>
    Public Overridable Function GetBusRelease(ByRef dttOut As DataTable) As Boolean
        Try
            Return oLbBase.GetBusRelease(dttOut)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' DocumentLockAdd and DocumentLockCheck identify a document by company, type, year, series,
    ''' number and version. DocumentLockRemove receives only the company and the same date value.
    ''' </summary>
    Public Overridable Function DocumentLockAdd(ByVal strDitta As String, ByVal dtControllaConcorrenzaOggettiDataLock As Date, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lVers As Integer) As Boolean
        Try
            Return oLbBase.DocumentLockAdd(strDitta, dtControllaConcorrenzaOggettiDataLock, strTipork, nAnno, strSerie, lNumdoc, lVers)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function DocumentLockRemove(ByVal strDitta As String, ByVal dtControllaConcorrenzaOggettiDataLock As Date) As Boolean
        Try
            Return oLbBase.DocumentLockRemove(strDitta, dtControllaConcorrenzaOggettiDataLock)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' strMsgOut is ByRef so oLbBase can return a message alongside the Boolean outcome.
    ''' </summary>
    Public Overridable Function DocumentLockCheck(ByVal strDitta As String, ByVal dtControllaConcorrenzaOggettiDataLock As Date, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal lVers As Integer, ByRef strMsgOut As String) As Boolean
        Try
            Return oLbBase.DocumentLockCheck(strDitta, dtControllaConcorrenzaOggettiDataLock, strTipork, nAnno, strSerie, lNumdoc, lVers, strMsgOut)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' The table name is passed unchanged to oLbBase.
    ''' </summary>
    Public Overridable Function DBCacheAggDBCacheDate(ByVal strTabella As String) As Boolean
        Try
            Return oLbBase.DBCacheAggDBCacheDate(strTabella)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function ScriviPriana2DaTestmag(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal strDatdoc As String, ByRef dbConn As System.Data.Common.DbConnection, ByVal lIITtkeys As Integer, ByVal bRiscriviSoloScarichieQtaProd As Boolean) As Boolean
        Try
            ' This overload calls oLbBase directly with both exclusion flags set to False. It does
            ' not go through the longer overload, so the custom-function hook is not consulted
            ' here.
            Return oLbBase.ScriviPriana2DaTestmag(strDitta, strTipork, nAnno, strSerie, lNumdoc, strDatdoc, dbConn, lIITtkeys, bRiscriviSoloScarichieQtaProd, False, False)
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function


    Public Overridable Function ScriviPriana2DaTestmag(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer, ByVal strDatdoc As String, ByRef dbConn As System.Data.Common.DbConnection, ByVal lIITtkeys As Integer, ByVal bRiscriviSoloScarichieQtaProd As Boolean, ByVal bEscludiLavorazTerziste As Boolean, ByVal bEscludiSpesePiede As Boolean) As Boolean

        Try

            Dim oParams As ArrayList = New ArrayList(New Object() {strDitta, strTipork, nAnno, strSerie, lNumdoc, strDatdoc, dbConn, lIITtkeys, bRiscriviSoloScarichieQtaProd, bEscludiLavorazTerziste, bEscludiSpesePiede})
            Dim oRet As Object = Nothing
            If CheckInvokeCustomFunction(Me.CustomClass, Me, MethodInfo.GetCurrentMethod(), oParams, oRet) Then
                ' dbConn is ByRef and sits at index 6 of oParams. Copying it back lets a
                ' connection replaced by the custom function reach the caller. If dbConn moves in
                ' the array, this index must change too.
                dbConn = CType(oParams(6), System.Data.Common.DbConnection)
                Return CBool(oRet)
            End If

            ' Without a custom override, all eleven arguments go to oLbBase, and dbConn stays
            ' ByRef through the call.
            Return oLbBase.ScriviPriana2DaTestmag(strDitta, strTipork, nAnno, strSerie, lNumdoc, strDatdoc, dbConn, lIITtkeys, bRiscriviSoloScarichieQtaProd, bEscludiLavorazTerziste, bEscludiSpesePiede)

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

End Class
