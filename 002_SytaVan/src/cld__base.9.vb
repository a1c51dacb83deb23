Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common
Imports SytaVan.CLN__STD
Imports SytaVan.CLN_SQL
Imports SytaVan.CLE__APP
Imports SytaVan.CLN__CONS
Imports System.Reflection

Partial Public Class CLD__BASE
	Inherits MarshalByRefObject

#Region " Dichiarazioni "
#End Region
#Region " Eventi "
#End Region
#Region " Proprieta' "

#End Region
#Region " Inizializzazione e terminazione "
#End Region
#Region " Metodi pubblici "

  ''' <summary>
  ''' Passes the company and group filter to the back-end method of the same name and returns its
  ''' string; CType on a Nothing result yields Nothing, not an empty string.
  ''' </summary>
  Public Overridable Function CorreggiFiltroDitteGruppoPerQuery(ByVal strDitta As String, ByVal strFiltroDitteGruppo As String) As String
    Try
      
      ' Every failure, including a member missing on oLbBase, reaches callers as NTSException,
      ' never as the raw exception.
      Return CType(oLbBase.CorreggiFiltroDitteGruppoPerQuery(strDitta, strFiltroDitteGruppo), String)

    Catch ex As Exception
      ' The caught exception goes to GestError together with this instance and oApp.InfoError, and
      ' what GestError returns becomes the argument of the new NTSException; every method below
      ' ends the same way.
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' No custom-override check runs here, so a derived class changes this behaviour only by
  ''' overriding this Overridable method.
  ''' </summary>
  Public Overridable Function IsDestdivDeletable(ByVal strDitta As String, ByVal lConto As Integer, ByVal lCoddest As Integer, ByRef strMsgOut As String) As Boolean
    Try
      
      ' strMsgOut is ByRef, so the back-end can hand back a message along with the Boolean result.
      Return CType(oLbBase.IsDestdivDeletable(strDitta, lConto, lCoddest, strMsgOut), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' Same shape as IsDestdivDeletable without the destination code; strMsgOut is again ByRef so the
  ''' back-end can hand text back with the verdict.
  ''' </summary>
  Public Overridable Function IsAnagDeletable(ByVal strDitta As String, ByVal lConto As Integer, ByRef strMsgOut As String) As Boolean
    Try
      
      ' If the back-end result cannot be converted to Boolean, CType throws InvalidCastException,
      ' and the Catch wraps it like any other failure.
      Return CType(oLbBase.IsAnagDeletable(strDitta, lConto, strMsgOut), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' bIsRoot and the old and new values go through unchanged; this layer does not compare
  ''' strOldValue with strNewValue, so an unchanged value still reaches the back-end.
  ''' </summary>
  Public Overridable Function IsGescommUpdatable(ByVal strDitta As String, ByVal strCodart As String, ByVal bIsRoot As Boolean, ByVal strOldValue As String, ByVal strNewValue As String, ByRef strMsgOut As String) As Boolean
    Try
      
      Return CType(oLbBase.IsGescommUpdatable(strDitta, strCodart, bIsRoot, strOldValue, strNewValue, strMsgOut), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' This six-argument overload calls the back-end's six-argument form directly, not the
  ''' seven-argument overload below, so no custom override is consulted on this path.
  ''' </summary>
  Public Overridable Function CercaLeadDaConto(ByVal strDitta As String, ByVal strTipoconto As String, ByVal lConto As Integer, ByVal lCoddest1 As Integer, ByVal lModuliDittaDitt As Integer, ByVal lModuliExtDittaDitt As Integer) As Integer
    Try
      
      Return CType(oLbBase.CercaLeadDaConto(strDitta, strTipoconto, lConto, lCoddest1, lModuliDittaDitt, lModuliExtDittaDitt), Integer)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function
  Public Overridable Function CercaLeadDaConto(ByVal strDitta As String, ByVal strTipoconto As String, ByVal lConto As Integer, ByVal lCoddest1 As Integer, ByVal lModuliDittaDitt As Integer, ByVal lModuliExtDittaDitt As Integer, ByVal lModuliSupDittaDitt As Integer) As Integer
    Try
      Dim objReturn As Object = Nothing
      ' Values must stay in parameter order because the override receives this list.
      Dim objPars As New ArrayList(New Object() {strDitta, strTipoconto, lConto, lCoddest1, lModuliDittaDitt, lModuliExtDittaDitt, lModuliSupDittaDitt})
      ' GetCurrentMethod identifies this exact seven-argument overload, so the custom lookup can
      ' tell it apart from the six-argument one.
      If CheckInvokeCustomFunction(CustomClass, Me, MethodInfo.GetCurrentMethod, objPars, objReturn) Then
        ' When an override handles the call, its result is returned and oLbBase is not called.
        Return NTSCInt(objReturn)
      Else
        ' With no override handling the call, all seven values go to the back-end unchanged and
        ' its result is converted with CType.
        Return CType(oLbBase.CercaLeadDaConto(strDitta, strTipoconto, lConto, lCoddest1, lModuliDittaDitt, lModuliExtDittaDitt, lModuliSupDittaDitt), Integer)
      End If

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' strMsgOut is ByRef so the back-end can return explanatory text alongside the Boolean.
  ''' </summary>
  Public Overridable Function IsArtiDeletable(ByVal strDitta As String, ByVal strCodart As String, ByRef strMsgOut As String) As Boolean
    Try
      
      Return CType(oLbBase.IsArtiDeletable(strDitta, strCodart, strMsgOut), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  Public Overridable Function IsCommecaDeletable(ByVal strDitta As String, ByVal lCommeca As Integer, ByRef strMsgOut As String) As Boolean
    Try
      
      ' This overload goes straight to the back-end with no connection, so it skips the
      ' custom-override check done by the four-argument overload.
      Return CType(oLbBase.IsCommecaDeletable(strDitta, lCommeca, strMsgOut, Nothing), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function
  ''' <summary>
  ''' dbConn is ByRef, so a connection assigned during the check, by an override or the back-end,
  ''' can reach the caller.
  ''' </summary>
  Public Overridable Function IsCommecaDeletable(ByVal strDitta As String, ByVal lCommeca As Integer, ByRef strMsgOut As String, ByRef dbConn As DbConnection) As Boolean
    Try
      Dim objReturn As Object = Nothing
      ' Order matches the parameter list; the ByRef results are read back from this list by
      ' position after an override runs.
      Dim objPars As New ArrayList(New Object() {strDitta, lCommeca, strMsgOut, dbConn})
      If CheckInvokeCustomFunction(CustomClass, Me, MethodInfo.GetCurrentMethod, objPars, objReturn) Then
        ' Index 2 is strMsgOut and index 3 is dbConn, matching the list built above. The override
        ' may have replaced either value, so both are copied back to the caller.
        strMsgOut = CType(objPars.Item(2), String)
        dbConn = CType(objPars.Item(3), DbConnection)
        ' CType of a Nothing return gives False, so an override that handles the call but returns
        ' nothing yields a False result.
        Return CType(objReturn, Boolean)
      Else
        ' Without an override, the caller's own strMsgOut and dbConn variables are handed to the
        ' back-end rather than the copies held in objPars.
        Return CType(oLbBase.IsCommecaDeletable(strDitta, lCommeca, strMsgOut, dbConn), Boolean)
      End If

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' dttOut is ByRef so the back-end can hand back a table while the Boolean carries the outcome.
  ''' </summary>
  Public Overridable Function GetOrganig(ByVal strDitta As String, ByVal lProgr As Integer, ByRef dttOut As DataTable) As Boolean
    Try
      
      Return CType(oLbBase.GetOrganig(strDitta, lProgr, dttOut), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' Takes account, lead code and role in place of lProgr; the table again comes back through the
  ''' ByRef dttOut.
  ''' </summary>
  Public Overridable Function GetOrganigFromConto(ByVal strDitta As String, ByVal lConto As Integer, ByVal lCodlead As Integer, ByVal strRuolo As String, ByRef dttOut As DataTable) As Boolean
    Try
      
      Return CType(oLbBase.GetOrganigFromConto(strDitta, lConto, lCodlead, strRuolo, dttOut), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' Arguments keep the back-end's order, with dttOut before strCoddest; the destination code is a
  ''' String here although other methods take it as Integer.
  ''' </summary>
  Public Overridable Function GetOrganigDestFromConto(ByVal strDitta As String, ByVal lConto As Integer, ByVal lCodlead As Integer, ByVal strRuolo As String, ByRef dttOut As DataTable, ByVal strCoddest As String) As Boolean
    Try
      
      Return CType(oLbBase.GetOrganigDestFromConto(strDitta, lConto, lCodlead, strRuolo, dttOut, strCoddest), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' strQuery goes in unchanged and strSQL is ByRef, so the back-end's output text comes back
  ''' through strSQL while the Boolean is the result.
  ''' </summary>
  Public Overridable Function TraduciWhere(ByVal strQuery As String, ByRef strSQL As String) As Boolean
    Try
      
      Return CType(oLbBase.TraduciWhere(strQuery, strSQL), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

  ''' <summary>
  ''' Company, document type, year, series and number are all forwarded as given; the answer is the
  ''' back-end's value converted to Boolean.
  ''' </summary>
  Public Overridable Function IsDocRetail(ByVal strDitta As String, ByVal strTipork As String, ByVal nAnno As Integer, ByVal strSerie As String, ByVal lNumdoc As Integer) As Boolean
    Try
      
      Return CType(oLbBase.IsDocRetail(strDitta, strTipork, nAnno, strSerie, lNumdoc), Boolean)

    Catch ex As Exception
      Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
    End Try
  End Function

#End Region
#Region " Metodi privati e protetti "
#End Region

End Class
