' Menu-level business operations that the interface calls, mostly passed straight to the oCldMenu
' data object and returned unchanged. Restarting the menu goes through oCld instead, and the list
' of connected clients comes from MsgBoxResp. Nearly every method handles errors the same way:
' GestError builds a message from the exception, and GestErrorCallThrow decides whether that
' message is rethrown as an NTSException or raised to listeners as a remote event. A few methods
' add their own logic: guarding blank input, building a startup string, joining recent values into
' a list, or setting application flags.
Option Strict Off
Option Explicit On

Imports BaseFunctionsVB.CLN__STD
Imports SytaVan.CLE__CLISOFTLIGHT

Partial Public Class CLE__MENU


    Inherits CLE__BASE

#Region "Variables"
#End Region


#Region "Metodi Mancanti"

    ''' <summary>
    ''' Passes the search for the accounting year that contains dtDate to oCldMenu, which fills
    ''' nEscomp and dttEscomp by reference. When the data layer answers False, listeners get a
    ''' warning built through oApp.Tr, with the date in short format between pipe characters, and
    ''' the method returns False.
    ''' </summary>
    Public Overridable Function EscompFromDate(ByVal strDitta As String, ByVal dtDate As Date, ByRef nEscomp As Integer, ByRef dttEscomp As DataTable) As Boolean
        Try
            If Not oCldMenu.EscompFromDate(strDitta, dtDate, nEscomp, dttEscomp) Then
                Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 129739412808279949, "ATTENZIONE: in anagrafica ditta non è stato trovato nessun esercizio contabile che contenga la data |" & dtDate.ToShortDateString & "|")))
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Common error path: if GestErrorCallThrow is False, the event is raised and execution
            ' falls off the end of the function, so VB returns the default value of the return
            ' type (False here, 0 for Integer, Nothing for String).
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' The five strings go to oCldMenu untouched; any check on them happens in the data layer.
    ''' </summary>
    Public Overridable Function AddNewDitt(ByVal strS As String, ByVal strU As String, ByVal strP As String, ByVal strA As String, ByVal strD As String) As Boolean
        Try
            Return oCldMenu.AddNewDitt(strS, strU, strP, strA, strD)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function


    ''' <summary>
    ''' The four ByRef strings are filled by the data layer, which also reports a message in strErr.
    ''' An event is raised only if that message is non-empty, so a False with no text reaches the
    ''' caller without any notification.
    ''' </summary>
    Public Overridable Function GetVerArchivi(ByRef strAz As String, ByRef strPrc As String, ByRef strAzmod As String, ByRef strPrcmod As String) As Boolean
        Dim strErr As String = ""
        Try
            If Not oCldMenu.GetVerArchivi(strAz, strPrc, strAzmod, strPrcmod, strErr) Then
                If strErr <> "" Then
                    Me.ThrowRemoteEvent(New NTSEventArgs("", strErr))
                End If
                Return False
            End If
            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    Public Overridable Function CopiaRegistro(strRegStart As String, strKeyStart As String, strRegEnd As String, strKeyEnd As String, bDeleteFirst As Boolean) As Boolean

    End Function

    ''' <summary>
    ''' A code that is blank or only spaces returns "N" without querying the database. If strCodart
    ''' is Nothing, Trim throws, and the Catch below still returns "N".
    ''' </summary>
    Public Overridable Function GetTipoArticolo(ByVal strDitta As String, strCodart As String) As String
        Try
            If strCodart.Trim = "" Then
                Return "N"
            End If

            Return oCldMenu.GetTipoArticolo(strDitta, strCodart)
        Catch ex As Exception
            ' Unlike the other methods, errors here are only handed to GestError together with the
            ' error log file, and the method never rethrows; callers always get a type string
            ' back.
            GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Return "N"
        End Try
    End Function

    ''' <summary>
    ''' Neither this method nor TrovaNdec has a Try block, so any exception from oCldMenu reaches
    ''' the caller directly.
    ''' </summary>
    Public Overridable Function TrovaNdecSuPrzUn(ByVal nCodvalu As Integer) As Integer
        Return oCldMenu.TrovaNdecSuPrzUn(nCodvalu)
    End Function

    Public Overridable Function TrovaNdec(ByVal nCodvalu As Integer) As Integer
        Return oCldMenu.TrovaNdec(nCodvalu)
    End Function


    ''' <summary>
    ''' strCodDittaUnica is passed by reference so the data layer can return a code alongside the
    ''' Boolean.
    ''' </summary>
    Public Overridable Function IsDbMultiDitta(ByRef strCodDittaUnica As String) As Boolean
        Dim strErr As String = ""

        Try

            Return oCldMenu.IsDbMultiDitta(strCodDittaUnica)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Assigning the input to the function name first means that any exception swallowed by the
    ''' empty Catch below returns the input unchanged. Text containing "SERVER=" in any letter case
    ''' is returned as it is.
    ''' </summary>
    Public Overridable Function Decrypt(ByVal strIn As String, ByVal strNetDir As String) As String
        Decrypt = strIn
        Dim oObj As Object = Nothing
        Try
            If strIn.ToUpper.IndexOf("SERVER=") > -1 Then
                Return strIn
            End If

            'se non esiste il crypter deve fare la decriptazione codificata a partire da questa dll

            If Not System.IO.File.Exists(strNetDir & strSep & "BNHHFDCP.DLL") Then
                'Testo se è giò stata decodificata o codificata
                If strIn.ToUpper.IndexOf("SERVER") = -1 And strIn.ToUpper.IndexOf("DATA SOURCE") = -1 Then
                    ' Both checks are case-insensitive through ToUpper. For example, "Data
                    ' Source=x" contains DATA SOURCE, so Decodifica is not called and the input is
                    ' returned.
                    Decodifica(strIn)
                End If
                Return strIn
            End If
            Dim oRet As Object = Nothing
            ' The assembly is loaded from strNetDir joined with strSep. GetType is called with
            ' throwOnError and ignoreCase both True, so a missing type throws and ends in the
            ' Catch, which returns strIn.
            Dim oAss As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(strNetDir & strSep & "BNHHFDCP.DLL")
            Dim oTypeBdcrypt As System.Type = oAss.GetType("NPJ.BNHHFDCP", True, True)
            oObj = Activator.CreateInstance(oTypeBdcrypt)
            ' oObj is typed as Object, so this Decrypt call is late-bound at run time, which
            ' compiles only because Option Strict is Off.
            Return oObj.Decrypt(strIn)

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns the Integer produced by the data layer; when the error is raised as an event instead
    ''' of thrown, the caller receives 0.
    ''' </summary>
    Public Overridable Function GetNewItemDock(ByVal nMenu As Integer) As Integer
        Try
            Return oCldMenu.GetNewItemDock(nMenu)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Deletion result comes from oCldMenu; a handled exception yields False, the same as a
    ''' reported failure.
    ''' </summary>
    Public Overridable Function DeleteRecordDock(ByVal nMenu As Integer) As Boolean
        Try
            Return oCldMenu.DeleteRecordDock(nMenu)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' dttOut is ByRef so the data layer can supply or replace the table holding the entry that
    ''' matches strServer and strClasse.
    ''' </summary>
    Public Overridable Function GetMenuitemFromNameDock(ByVal strServer As String, ByVal strClasse As String, ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetMenuitemFromNameDock(strServer, strClasse, dttOut)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' The level number and the three level strings are forwarded as received; their consistency is
    ''' not checked here.
    ''' </summary>
    Public Overridable Function AddItemMenuDock(ByVal nMenu As Integer, ByVal nLiv As Integer, ByVal strDescr As String, ByVal strLivello As String, ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String) As Boolean
        Try
            Return oCldMenu.AddItemMenuDock(nMenu, nLiv, strDescr, strLivello, strLiv1, strLiv2, strLiv3)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Like the other dock readers, this fills dttOut by reference and returns the data layer's
    ''' Boolean.
    ''' </summary>
    Public Overridable Function GetVociMenuDock(ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetVociMenuDock(dttOut)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    Public Overridable Function GetSubMenuDock(ByVal nMenu As Integer, ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetSubMenuDock(nMenu, dttOut)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' nPrg selects which quick-start entries the data layer puts into dttOut.
    ''' </summary>
    Public Overridable Function GetAvvioVeloceMenuDock(ByVal nPrg As Integer, ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetAvvioVeloceMenuDock(nPrg, dttOut)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' The new name goes to oCldMenu without trimming or checks for empty text.
    ''' </summary>
    Public Overridable Function RenameMenuDock(ByVal nMenu As Integer, ByVal strNewName As String) As Boolean
        Try
            Return oCldMenu.RenameMenuDock(nMenu, strNewName)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    Public Overridable Function DeleteItemDock(ByVal nDeleteItem As Integer, ByVal strDescr As String) As Boolean
        Try
            Return oCldMenu.DeleteItemDock(nDeleteItem, strDescr)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds a single space-separated startup string. An empty password, or one containing a
    ''' space, is replaced by "." so that the number of fields stays fixed. For example, user U1,
    ''' empty password, database DB1, profile P and company D1 give "U1 . DB1 P . . . D1".
    ''' </summary>
    Public Overridable Function RestartMenuVb6() As Boolean
        Dim strApri As String = ""
        Try
            strApri = oApp.User.Nome & " "
            If oApp.User.Pwd = "" OrElse oApp.User.Pwd.Contains(" ") Then
                strApri = strApri & ". "
            Else
                strApri = strApri & oApp.User.Pwd & " "
            End If

            strApri = strApri & oApp.Db.Nome & " " & oApp.Profilo
            strApri = strApri & " . . . " & oApp.Ditta

            ' The current menu is closed before InitMenuNet is called with the new string and
            ' oApp; both calls go through oCld, not oCldMenu.
            oCld.CloseMenuCom()
            oCld.InitMenuNet(strApri, oApp)

            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uses the event name "SHOWMENU" with empty text as a signal; the method itself does nothing
    ''' else.
    ''' </summary>
    Public Overridable Function ShowMenu() As Boolean
        Try
            Me.ThrowRemoteEvent(New NTSEventArgs("SHOWMENU", ""))
            Return True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    Public Overridable Function GetProvince(ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetProvince(dttOut)
        Catch ex As Exception

            'GESTERRORE
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If

        End Try
    End Function

    ''' <summary>
    ''' A False from GetTutteLeDitte counts as a single company (1). A successful read returns the
    ''' row count, which can be 0, and a handled exception also returns 0.
    ''' </summary>
    Public Overridable Function GetNumeroDitte() As Integer
        Dim dttDitte As New DataTable
        Try
            If Not oCldMenu.GetTutteLeDitte(dttDitte) Then
                Return 1
            End If
            Return dttDitte.Rows.Count
        Catch ex As Exception

            'GESTERRORE
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If

        End Try
    End Function

    ''' <summary>
    ''' IsCrmUser and strChild are forwarded with the other filters; the results come back in dsOut.
    ''' </summary>
    Public Overridable Function GetDataAutocompletamento(ByVal strDitta As String, ByVal strTabName As String, ByVal strDescr As String, ByVal IsCrmUser As Boolean, ByVal strChild As String, ByRef dsOut As DataSet) As Boolean
        Try
            Return oCldMenu.GetDataAutocompletamento(strDitta, strTabName, strDescr, IsCrmUser, strChild, dsOut)
        Catch ex As Exception

            'GESTERRORE
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If

        End Try
    End Function

    ''' <summary>
    ''' Connected clients come from MsgBoxResp rather than from the data layer.
    ''' </summary>
    Public Overridable Function WebGetUserConnected(ByRef dttOut As DataTable) As Boolean
        Try
            Return MsgBoxResp.GetClientConnected(dttOut)
        Catch ex As Exception

            'GESTERRORE
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If

        End Try
    End Function

    ''' <summary>
    ''' strRecents is reset first, so a False return leaves it empty. Each rt_cods value loses all
    ''' its spaces before being joined with commas; for example, rows " A1 " and "B 2" give "A1,B2".
    ''' </summary>
    Public Overridable Function ControlRecentsGet(ByVal strPrecControlsValue As String, ByRef strRecents As String) As Boolean
        Dim dttOut As New DataTable
        Dim row As DataRow
        Try
            strRecents = ""
            If Not oCldMenu.ControlRecentsGet(strPrecControlsValue, dttOut) Then
                Return False
            End If

            For Each row In dttOut.Rows
                strRecents = strRecents & NTSCStr(row("rt_cods")).Replace(" ", "") & ","
            Next
            ' The length check keeps the result "" when there are no rows, since Substring with
            ' length -1 would throw.
            If strRecents.Length > 0 Then strRecents = strRecents.Substring(0, strRecents.Length - 1)
            Return True
        Catch ex As Exception

            'GESTERRORE
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        Finally
            ' The Finally block clears the work table on every path, including a return and a
            ' thrown exception.
            dttOut.Clear()
        End Try
    End Function

    ''' <summary>
    ''' strPrecControlsValue is the same key that ControlRecentsGet uses to read the saved values
    ''' back.
    ''' </summary>
    Public Overridable Function ControlRecentsSave(ByVal strPrecControlsValue As String, ByVal strValue As String) As Boolean
        Try
            Return oCldMenu.ControlRecentsSave(strPrecControlsValue, strValue)
        Catch ex As Exception

            'GESTERRORE
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If

        End Try
    End Function

    ''' <summary>
    ''' The options for program strPrg are returned by reference in dttOut.
    ''' </summary>
    Public Overridable Function GetGregOpzioni(strPrg As String, ByRef dttOut As DataTable) As Boolean
        Try
            Return oCldMenu.GetGregOpzioni(strPrg, dttOut)
        Catch ex As Exception

            'GESTERRORE
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If

        End Try
    End Function

    ''' <summary>
    ''' dttIn is passed by value, so the data layer can change the rows of the table it receives but
    ''' not replace the caller's table.
    ''' </summary>
    Public Overridable Function GeneraListaSel(strDitta As String, _
                                   strTipo As String, _
                                   strTitolo As String, _
                                   nLista As Integer, _
                                   strCampoCod As String, _
                                   strCampoFase As String, _
                                   dttIn As DataTable _
                                  ) As Boolean
        Try
            Return oCldMenu.GeneraListaSel(strDitta, strTipo, strTitolo, nLista, strCampoCod, strCampoFase, dttIn)
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

    ''' <summary>
    ''' When the data layer reports the disconnected state, two oApp flags are set to True, and
    ''' outside batch mode the parameters are reinitialised with the current user, password,
    ''' database, profile and "BNREMENU". The flags are never set back to False here. The method
    ''' returns True in both states, so callers read the state from oApp.bGPVDisconnesso.
    ''' </summary>
    Public Overridable Function CheckGPVDisconnesso() As Boolean
        Try
            If oCldMenu.CheckGPVDisconnesso() Then
                oApp.bGPVDisconnesso = True
                oApp.DisableAltF2AltF3 = True
                If Not oApp.Batch Then
                    oApp.InitParametri(oApp.User.Nome, oApp.User.Pwd, oApp.Db.Nome, oApp.Profilo, "BNREMENU", True, "", False)
                End If
            End If
            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw (New NTSException(GestError(ex, Me, , oApp.InfoError)))
            Else
                Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, , oApp.InfoError)))
            End If
        End Try
    End Function

#End Region

End Class
