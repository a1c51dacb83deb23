' Forwards every public operation to the shared oLbBase object through thin Overridable wrappers,
' so a derived class can replace any single step. Each method except TrovaNdecSuPrzUn catches any
' exception and rethrows it as an NTSException built by GestError. ScriviTabellaSemplice alone
' first lets CheckInvokeCustomFunction run a version supplied by CustomClass. When that happens,
' it takes both the result and the ByRef arguments from that call instead of from oLbBase.
' Deriving from MarshalByRefObject lets instances be used by reference across application domain
' boundaries.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Reflection

Imports SytaVan.CLN__STD
Imports SytaVan.CLC__STD
Imports SytaVan.CLE__APP

Partial Public Class CLD__BASE
   Inherits MarshalByRefObject

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = =
   '= VARIABILI PRIVATE
	'= = = = = = = = = = = = = = = = = = = = = = = = = = = = =

   Public Overridable Function ScriviTabellaSemplice(ByVal strDitta As String, ByVal strNomeTabella As String, ByRef dttTable As DataTable, ByVal strActLogProg As String, ByVal strActLogNomOggLog As String, ByVal strActLogDesLog As String, ByRef dbConn As DbConnection) As Boolean
		Try

			Dim bOK As Boolean
			' Holds the value returned by a custom implementation when one runs; it stays Nothing
			' otherwise.
			Dim CustomReturn As Object = Nothing

			'Passaggio di Array di parametri
			Dim Parameters As New ArrayList(New Object() {strDitta, _
																		 strNomeTabella, _
																		 dttTable, _
																		 strActLogProg, _
																		 strActLogNomOggLog, _
																		 strActLogDesLog, _
																		 dbConn})

			' The custom call gets the arguments only through the Parameters list, so any ByRef
			' changes it makes are visible only in that list, not in the local arguments.
			If CheckInvokeCustomFunction(CustomClass, Me, MethodInfo.GetCurrentMethod, Parameters, CustomReturn) Then

				' Indexes follow the order the array was built in: 2 is dttTable and 6 is dbConn;
				' reordering the array without updating these would assign the wrong objects back
				' to the caller.
				dttTable = Parameters(2)
				dbConn = Parameters(6)
				' A custom implementation that returns nothing makes CBool(Nothing) evaluate to
				' False, so the write is reported as failed.
				bOK = CBool(CustomReturn)

			Else
				' Without a custom implementation, the ByRef table and connection are passed
				' straight through, so oLbBase's changes reach the caller directly.
				bOK = oLbBase.ScriviTabellaSemplice(strDitta, strNomeTabella, dttTable, strActLogProg, strActLogNomOggLog, strActLogDesLog, dbConn)

			End If

			Return bOK

		Catch ex As Exception

			' GestError receives the original exception together with this instance, and its
			' result becomes the payload of the NTSException thrown to the caller.
			Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))

		End Try
	End Function

	Public Overridable Function ScriviDataUltAgg(ByVal strDItta As String, ByVal strTabella As String, ByVal strDataUltAgg As String, ByRef dbConn As DbConnection) As Boolean

		Try

			' Any value returned by oLbBase is discarded here.
			oLbBase.ScriviDataUltAgg(strDItta, strTabella, strDataUltAgg, dbConn)

         ' True only means the call finished without throwing; a failure reaches the caller as an
         ' exception, never as False.
         Return True

      Catch ex As Exception

         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))

      End Try
   End Function

	Public Overridable Function ScriviActLog(ByVal strDitta As String, _
											ByVal strNomprog As String, _
											ByVal strNomogglog As String, _
											ByVal strNomtab As String, _
											ByVal strSqlwhere As String, _
											ByVal strTipoop As String, _
											ByVal strTipoogg As String, _
											ByVal strDesogglog As String, _
											ByVal fLocale As Boolean) As Boolean
		Try

			' fLocale and the other arguments go through unchanged, and the Boolean result is
			' whatever oLbBase reports.
			Return oLbBase.ScriviActLog(strDitta, strNomprog, strNomogglog, strNomtab, strSqlwhere, strTipoop, strTipoogg, strDesogglog, fLocale)


		Catch ex As Exception

			Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))

		End Try

	End Function


	Public Overridable Function ScriviActLogAccesso(ByVal strDatabase As String,
												   ByVal strDitta As String,
												   ByVal strDescrizione As String,
												   ByVal strTipo As String,
												   ByVal strNomePC As String) As Boolean

		Try
			' This wrapper and ConvImpEur build their error info from oApp, while the other
			' wrappers use oApp_P.
			Return oLbBase.ScriviActLogAccesso(strDatabase, strDitta, strDescrizione, strTipo, strNomePC)

		Catch ex As Exception

			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

		End Try

	End Function

   Public Overridable Function CercaCambioDiOggi(ByVal nCodVal As Integer, ByVal dtDataValidita As String) As Decimal
      Try
         ' The rate comes straight from oLbBase; nothing is cached or rounded here.
         Return oLbBase.CercaCambioDiOggi(nCodVal, dtDataValidita)
      Catch ex As Exception
         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))
      End Try
   End Function

   Public Overridable Sub AggiornaCambio(ByVal nCodVal As Integer, ByVal dtDataValidita As String, ByVal dCambio As Decimal, ByVal bSovrascrivi As Boolean)
      Try
         ' bSovrascrivi is passed through unchanged, so any decision about overwriting an existing
         ' rate happens inside oLbBase.
         oLbBase.AggiornaCambio(nCodVal, dtDataValidita, dCambio, bSovrascrivi)
      Catch ex As Exception
         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))
      End Try
   End Sub

	Public Overridable Function AliquotaIva(ByVal nCodiceIva As Integer) As Decimal
		Try
			Return oLbBase.AliquotaIva(nCodiceIva)
		Catch ex As Exception

			Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))

		End Try

	End Function


	Public Overridable Function GetEmailBusUser(ByVal strDitta As String, ByVal strUser As String) As String
		Dim strMail As String

		Try
			strMail = ""
			' If this call throws, the Catch rethrows, so the empty initial value is never
			' returned; a normal return gives oLbBase's string as is.
			strMail = oLbBase.GetEmailBusUser(strDitta, strUser)

		Catch ex As Exception

			Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))

		End Try

		Return strMail

	End Function

   Public Overridable Function CalcolaIva(ByVal dImponibile As Decimal, ByVal CodiceIva As Integer, Optional ByVal nDec As Integer = 2) As Decimal
      Try
         ' When the caller omits nDec, 2 is forwarded, so oLbBase always receives an explicit
         ' value.
         Return oLbBase.CalcolaIva(dImponibile, CodiceIva, nDec)
      Catch ex As Exception
         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))
      End Try
   End Function

   ''' <summary>
   ''' The default nDec of -1 differs from CalcolaIva's default of 2 and is forwarded unchanged.
   ''' </summary>
   Public Overridable Sub Scorporo(ByVal dIvaInclusa As Decimal, ByVal nCodiceIva As Integer, ByRef dImponibile As Decimal, ByRef dImposta As Decimal, Optional ByVal nDec As Integer = -1)
      Try
         ' Results come back only through the ByRef dImponibile and dImposta, which oLbBase fills
         ' in directly.
         oLbBase.Scorporo(dIvaInclusa, nCodiceIva, dImponibile, dImposta, nDec)
      Catch ex As Exception
         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))
      End Try
   End Sub

   Public Overridable Function ConvImpValuta(ByVal strDitta As String, ByVal bPrzun As Boolean, ByVal dImpval As Decimal, ByVal nCodVal As Integer, ByVal dtDataValidita As Date, ByVal dCambiout As Decimal, Optional ByRef bCancel As Boolean = False) As Decimal
      Try
         ' bCancel is ByRef here, so a change oLbBase makes to it reaches the caller; ConvImpEur
         ' takes it ByVal instead.
         Return oLbBase.ConvImpValuta(strDitta, bPrzun, dImpval, nCodVal, dtDataValidita, dCambiout, bCancel)
      Catch ex As Exception
         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))
      End Try
   End Function

	Public Overridable Function ConvImpEur(ByVal bPrzun As Boolean, _
		ByVal dImportoin As Decimal, _
		ByVal nCodVal As Integer, _
		ByVal dtDataValidita As Date, _
		ByRef dCambiout As Decimal, _
		Optional ByVal bCancel As Boolean = False) As Decimal

		Try
			' Only dCambiout can carry a value back to the caller; a change to bCancel stays
			' local.
			Return oLbBase.ConvImpEur(bPrzun, _
												dImportoin, _
												nCodVal, _
												dtDataValidita, _
												dCambiout, _
												bCancel)

		Catch ex As Exception

			Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))

		End Try

	End Function

   Public Overridable Function TrovaNdec(ByVal nCodvaluta As Integer) As Integer
      Try
         Return oLbBase.TrovaNdec(nCodvaluta)
      Catch ex As Exception
         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))
      End Try
   End Function

   ''' <summary>
   ''' With no Try block, any exception from oLbBase reaches the caller as originally thrown, not
   ''' wrapped in an NTSException.
   ''' </summary>
   Public Overridable Function TrovaNdecSuPrzUn(ByVal nCodvalu As Integer) As Integer
      Return oLbBase.TrovaNdecSuPrzUn(nCodvalu)
   End Function

   Public Overridable Function TrovaContoCFDaPivaCodfisAnagen(ByVal strDitta As String, ByVal strTipoconto As String, ByVal strPiva As String, ByVal strCodfisc As String, ByVal lCodAnagen As Integer) As Integer
      Try
         ' All five search values are forwarded unchanged, and the Integer result comes directly
         ' from oLbBase.
         Return oLbBase.TrovaContoCFDaPivaCodfisAnagen(strDitta, _
                                                       strTipoconto, _
                                                       strPiva, _
                                                       strCodfisc, _
                                                       lCodAnagen)
      Catch ex As Exception
         Throw New NTSException(GestError(ex, Me, "", oApp_P.InfoError, "", False))
      End Try
   End Function

End Class
