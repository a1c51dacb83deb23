' The class logs query text and hands numbering and business-setting work to a helper library
' object. Query text goes either into an in-memory StringBuilder owned by the application object
' or into a per-user log file on disk. Init stores the application, checks the company database
' release against the version this class requires, and loads the helper into oLbBase, so it must
' run before any method that uses oLbBase. LegNuma and LegNumg first offer the call to a
' custom-function hook and use oLbBase only when the hook does not handle it. Most methods rewrap
' any failure as an NTSException built by GestError.
Imports System.Data.Common
Imports System.Text

Partial Public Class CLD__BASE
    Inherits MarshalByRefObject


    ''' <summary>
    ''' The buffer or file is chosen by dbTipo: DBPRC goes to the Prc buffer or QueryPrc file, and
    ''' every other value goes to the company one.
    ''' </summary>
    Public Overridable Sub ScriviFile(ByVal strQuery As String, ByVal dbTipo As CLE__APP.DBTIPO, ByVal strNomeTabella As String)
        Dim lngNumOpen As Integer = 0
        Dim strErrore As String = ""

        Try
            ' When file logging is off, nothing touches the disk and the text only grows the
            ' StringBuilder held by oApp.
            If Not oApp.bWriteQueryInLogFile Then
                Dim stbScrittura As StringBuilder
                If dbTipo = CLE__APP.DBTIPO.DBPRC Then
                    stbScrittura = oApp.strQueryLogFilePrc
                Else
                    stbScrittura = oApp.strQueryLogFile
                End If

                'Rimuove vecchie parti senza salvare su file
                If stbScrittura.Length > 1000000 Then
                    ' Once the buffer passes 1,000,000 characters, the oldest 250,000 are dropped
                    ' before appending, e.g. 1,000,050 characters become 750,050.
                    stbScrittura.Remove(0, 250000)
                End If

                ' Text starting with the elapsed-time marker is appended bare, with no timestamp,
                ' user or table prefix.
                If Not strQuery.StartsWith("          TEMPO IMPIEGATO", StringComparison.CurrentCultureIgnoreCase) Then
                    stbScrittura.Append(Date.Now)
                    stbScrittura.Append(":")
                    stbScrittura.Append(oApp_P.User.Nome)
                    stbScrittura.Append(": ")
                    stbScrittura.Append(strNomeTabella)
                    stbScrittura.Append(": ")
                End If
                Try
                    ' A query over 1,000,000 characters keeps only its first 1,000,000 characters,
                    ' followed by "...".
                    If (strQuery.Length > 1000000) Then
                        stbScrittura.AppendLine(strQuery.Substring(0, 1000000) + "...")
                    Else
                        stbScrittura.AppendLine(strQuery)
                    End If
                Catch ex As Exception
                    ' If the append fails, the buffer is cut down to its last character and the
                    ' full query is appended again.
                    If stbScrittura.Length > 0 Then
                        stbScrittura = stbScrittura.Remove(0, stbScrittura.Length - 1)
                    End If
                    stbScrittura.AppendLine(strQuery)
                End Try

            Else

                Dim QueryPath As String
                If dbTipo = CLE__APP.DBTIPO.DBPRC Then
                    ' The file sits in the application directory and is named per user, e.g.
                    ' QueryPrc_<user>.log or QueryAz_<user>.log.
                    QueryPath = oApp_P.Dir & "\" & "QueryPrc" & "_" & oApp.User.Nome & ".log"
                Else
                    QueryPath = oApp_P.Dir & "\" & "QueryAz" & "_" & oApp.User.Nome & ".log"
                End If

                'Cancella primo caso file troppo grande
                Try
                    ' An existing file over 1,000,000 bytes is deleted so the log starts again, and any
                    ' error here is ignored.
                    Dim fiQuery As New IO.FileInfo(QueryPath)
                    If fiQuery.Exists Then
                        'Cancella file molto grande
                        If fiQuery.Length > 1000000 Then
                            fiQuery.Delete()
                        End If
                    End If
                Catch ex As Exception

                End Try

                'Inserisce testata su file log query
                Do
                    ' The writer is opened in append mode and retried on failure. The counter goes
                    ' from 0 to 20 with a one-second pause after the 18th failure, so the 21st
                    ' failure leaves the sub silently without writing anything.
                    Try
                        fQuery = New IO.StreamWriter(QueryPath, True)
                        Exit Do
                    Catch ex As Exception
                        'Eventuale fuori area
                        If lngNumOpen < 20 Then
                            lngNumOpen += 1
                            If lngNumOpen = 18 Then
                                System.Threading.Thread.Sleep(1000)
                            End If
                        Else
                            Exit Sub
                        End If
                    End Try
                Loop
                ' fQuery is a class-level field, so it is closed and reset to Nothing after each
                ' write rather than left open between calls.
                If Not fQuery Is Nothing Then
                    Try
                        ' The first 25 characters are compared with the 25-character marker (ten
                        ' spaces plus "TEMPO IMPIEGATO"), and only non-marker text gets the "date:
                        ' user: table: " prefix, matching the in-memory branch.
                        fQuery.Write(IIf(Left(strQuery, 25) <> "          TEMPO IMPIEGATO", Date.Now.ToString & ": " & oApp_P.User.Nome & ": " & strNomeTabella & ": ", "").ToString & strQuery & vbCrLf)
                        fQuery.Flush()
                        fQuery.Close()
                    Catch ex As Exception
                        'Eventuale fuori area
                        strErrore = ex.Message
                        ' Closing is attempted again after a failed write, and any error from that
                        ' close is ignored.
                        Try
                            fQuery.Close()
                        Catch
                        End Try
                    End Try
                    fQuery = Nothing
                End If
            End If

        Catch ex As Exception
            ' Errors that escape the inner handlers are reported through GestError and rethrown as
            ' NTSException.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try

    End Sub

    ''' <summary>
    ''' Applic is stored before the version check, since that check and the helper loading read the
    ''' application object.
    ''' </summary>
    Public Overridable Sub Init(ByVal Applic As CLE__APP)
        oApp_P = Applic
        Dim strRitorno As String

        'Check on requisiti di versione DB
        If oApp.Db.ServerDB.Trim() <> "" Then
            Dim lngVersionMajor As Integer = 0
            Dim lngVersionMinor As Integer = 0
            lngVersionMajor = CLN__STD.NTSCInt(oApp.Db.Release.Split("."c)(0))
            lngVersionMinor = CLN__STD.NTSCInt(oApp.Db.Release.Split("."c)(1))
            If Me.lDbVersionNeededMajor < lngVersionMajor Then
                'Ok si va
            ElseIf Me.lDbVersionNeededMajor = lngVersionMajor And Me.lDbVersionNeededMinor <= lngVersionMinor Then
                'Ok si va
            Else
                ' The translated message shows the required version with two digits per part, e.g.
                ' "12.05".
                Throw New NTSException(oApp.Tr(Me, 129796687221992703, "ATTENZIONE: la DLL |'" & Me.GetType.ToString & "'| (o una sua ereditata) richiede un database azienda di versione almeno |'" & Me.lDbVersionNeededMajor.ToString("00") & "." & Me.lDbVersionNeededMinor.ToString("00") & "'|"))
            End If
        End If
        'Fine Check
        strRitorno = ""
        ' When loading fails, the returned message in strRitorno is thrown as a plain Exception
        ' rather than an NTSException.
        If Not CLN__STD.NTSIstanziaDll(Applic.ServerDir, Applic.NetDir, "BD__BASE", "BDLBBASE", oLbBase, strRitorno, False, "", "") Then
            Throw New Exception(strRitorno)
        End If
        ' The helper receives both the application and this instance, which it uses for the shared
        ' properties and methods.
        oLbBase.Init(oApp, Me) 'Per Proprietà e Metodi comuni
    End Sub
    ''' <summary>
    ''' The setter also copies the value into oLbBase, so it needs Init to have created oLbBase
    ''' first.
    ''' </summary>
    Public Property oScriptEntity() As INT__SCRIPT
        Get
            Return oScriptE
        End Get
        Set(ByVal ValueP As INT__SCRIPT)
            oScriptE = ValueP
            oLbBase.oScriptE = ValueP
        End Set
    End Property

    Public Overridable Function LegNuma(ByVal strDitta As String, ByVal strTipo As String,
                       ByVal strSerie As String, ByVal lCodl As Integer, ByVal bCrea As Boolean) As Integer
        Try

            ' This overload runs the connection-aware overload with no connection.
            Return LegNuma(strDitta, strTipo, strSerie, lCodl, bCrea, Nothing)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function LegNuma(ByVal strDitta As String, ByVal strTipo As String,
                      ByVal strSerie As String, ByVal lCodl As Integer, ByVal bCrea As Boolean, ByRef dbConn As DbConnection) As Integer
        Try

            ' The array order must match the overload's parameters, because the hook receives them
            ' by position and element 5 is the connection.
            Dim objEventTemplate() As Object = {strDitta, strTipo, strSerie, lCodl, bCrea, dbConn}
            Dim objParams As New ArrayList(objEventTemplate)
            Dim objCustRet As Object = Nothing

            If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod, objParams, objCustRet) Then
                ' The connection is read back from the list, so a connection set by the custom
                ' function reaches the caller through the ByRef parameter.
                dbConn = objParams.Item(5)
                Return CLN__STD.NTSCInt(objCustRet)
            Else
                ' Without a custom override, the helper reads the counter and may update dbConn
                ' through the ByRef parameter.
                Return oLbBase.LegNuma(strDitta, strTipo,
                                         strSerie, lCodl, bCrea, dbConn)
            End If
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function DelNuma(ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String,
                    ByVal lCodl As Integer, ByVal lProg As Integer, ByRef dbConn As DbConnection) As Boolean
        Try

            ' Unlike the read methods, deletion goes straight to the helper with no
            ' custom-function hook.
            Return oLbBase.DelNuma(strDitta, strTipo, strSerie,
                                   lCodl, lProg, dbConn)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function AggNuma(ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String,
                            ByVal lCodl As Integer, ByVal lNewProg As Integer, ByVal bControlla As Boolean, ByVal bVisMsg As Boolean, ByRef strReturnMessage As String, Optional dbConn As DbConnection = Nothing) As Integer
        Try

            ' strReturnMessage is passed by reference, so any message the helper sets reaches the
            ' caller, with an omitted connection passed as Nothing.
            Return oLbBase.AggNuma(strDitta, strTipo, strSerie,
                                   lCodl, lNewProg, bControlla, bVisMsg, strReturnMessage, dbConn)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function LegNumg(ByVal strTipo As String,
                          ByVal strSerie As String, ByVal lCodl As Integer, ByVal bCrea As Boolean) As Integer
        Try
            ' This overload runs the connection-aware overload with no connection.
            Return LegNumg(strTipo, strSerie, lCodl, bCrea, Nothing)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function
    Public Overridable Function LegNumg(ByVal strTipo As String,
                         ByVal strSerie As String, ByVal lCodl As Integer, ByVal bCrea As Boolean, ByRef dbConn As DbConnection) As Integer
        Try
            Dim objEventTemplate() As Object = {strTipo, strSerie, lCodl, bCrea, dbConn}
            Dim objParams As New ArrayList(objEventTemplate)
            Dim objCustRet As Object = Nothing

            If CLN__STD.CheckInvokeCustomFunction(CustomClass, Me, System.Reflection.MethodBase.GetCurrentMethod, objParams, objCustRet) Then
                ' Here the connection is element 4, because this overload has no company argument.
                dbConn = objParams.Item(4)
                Return CLN__STD.NTSCInt(objCustRet)
            Else
                Return oLbBase.LegNumg(strTipo, strSerie, lCodl, bCrea, dbConn)
            End If

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function
    Public Overridable Function AggNumg(ByVal strTipo As String, ByVal strSerie As String,
                   ByVal lCodl As Integer, ByVal lNewProg As Integer, ByVal bControlla As Boolean, ByVal bVisMsg As Boolean, ByRef strReturnMessage As String, Optional dbConn As DbConnection = Nothing) As Integer
        Try

            ' This goes straight to the helper like AggNuma, only without a company argument.
            Return oLbBase.AggNumg(strTipo, strSerie, lCodl, lNewProg, bControlla, bVisMsg, strReturnMessage, dbConn)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try

    End Function

    Public Overridable Function GetSettingBus(ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strOut As String, ByVal strTipoDoc As String, ByVal strDefault As String) As String
        Try
            ' The current company from oApp_P.Ditta fills in the company argument of
            ' GetSettingBusDitt.
            Return GetSettingBusDitt(oApp_P.Ditta, strLiv1, strLiv2, strLiv3, strNomProp, strOut, strTipoDoc, strDefault)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

    Public Overridable Function GetSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strOut As String, ByVal strTipoDoc As String, ByVal strDefault As String) As String
        Try

            ' All eight arguments pass through to the helper unchanged, including strDefault.
            Return oLbBase.GetSettingBusDitt(strDitta, strLiv1, strLiv2, strLiv3, strNomProp, strOut, strTipoDoc, strDefault)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try

    End Function

    Public Overridable Function GetSettingBus(ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strTipoDoc As String, ByRef dttOut As DataTable) As Boolean
        Try
            ' This overload returns the helper's Boolean result, and the settings come back
            ' through the dttOut table passed by reference.
            Return oLbBase.GetSettingBusDitt(oApp_P.Ditta, strLiv1, strLiv2, strLiv3, strTipoDoc, dttOut)
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function
#Region " Variabili "

#End Region
End Class
