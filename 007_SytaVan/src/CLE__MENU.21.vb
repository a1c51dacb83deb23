' Keeps a cache of hidden, preloaded child forms when oApp.bDsshared is on, and provides the
' menu's social features. ChildCacheAdd puts a form into the normal or modal list when its file
' name appears in the semicolon-separated strPreloadChild setting. ChildCacheGet first purges
' marked entries through ChildCacheDeleteUnused, then returns a hidden matching form,
' re-initialised for the caller. ChildCacheDeleteAll empties both lists. The social methods mostly
' forward to oCldMenu, adding the current company, CRM flags or a derived search table, and they
' keep directory paths and the company table in fields after the first call. Every method routes
' exceptions through GestErrorCallThrow, which either throws NTSException or raises a remote event
' instead.
Imports System.IO
Imports System.Net.Mail


Partial Public Class CLE__MENU

    'ArrayList con tutti gli oggetti Form figli ESISTENTI normali
    'ArrayList con tutti gli oggetti Form figli ESISTENTI modali

    'INIZIO ROUTINES DI GESTIONE CHILD PRELOAD DI UI__STD
    'Cancella child in ArrayList preload (modale o non modale) non utilizzati
    Public Overridable Function ChildCacheDeleteUnused() As Boolean

        Dim i As Integer

        Try

            'solo web
            If Not (oApp.bDsshared) Then
                ' When oApp.bDsshared is off, ChildCacheAdd never caches anything, so there is
                ' nothing to purge and success is reported.
                Return True
            End If

            ' Each pass scans from index 0 and removes at most one form whose nIstance is -9, then
            ' Exit For restarts the scan, so RemoveAt never shifts items under a running index. A
            ' full pass with no match leaves i equal to Count, which ends the loop. An empty list
            ' ends it at once because i is 0. If the removed item was the last one, i equals the
            ' new Count and the loop also stops, since the items before it were already checked in
            ' that pass.
            Do
                For i = 0 To oChildPreload.Count - 1
                    If Not (oChildPreload(i) Is Nothing) Then
                        If oChildPreload(i).nIstance = -9 Then
                            CType(oChildPreload(i), Form).Close()
                            CType(oChildPreload(i), Form).Dispose()
                            oChildPreload.RemoveAt(i)
                            Exit For
                        End If
                    End If
                Next i

            Loop Until i >= oChildPreload.Count

            ' The modal list is purged with the same restart-after-removal scan.
            Do
                For i = 0 To oChildPreloadModal.Count - 1
                    If Not (oChildPreloadModal(i) Is Nothing) Then
                        If oChildPreloadModal(i).nIstance = -9 Then
                            CType(oChildPreloadModal(i), Form).Close()
                            CType(oChildPreloadModal(i), Form).Dispose()
                            oChildPreloadModal.RemoveAt(i)
                            Exit For
                        End If
                    End If
                Next i

            Loop Until i >= oChildPreloadModal.Count

            ' Re-reads the PreloadEx option, so later ChildCacheAdd calls match against the
            ' current list of files to preload.
            strPreloadChild = GetSettingBus("OPZIONI", ".", ".", "PreloadEx", "", " ", "")

            Return True

        Catch ex As Exception
            ' GestErrorCallThrow decides whether the error propagates as NTSException. Otherwise
            ' it is sent as a remote event and the function falls through returning False.
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    'Cancella tutto il pre-caching dei Child in ARRAYLIST preload
    'Chiamata dal logout, per pulire tutti i child precaricati
    Public Overridable Function ChildCacheDeleteAll() As Boolean

        Try

            'solo web
            If Not (oApp.bDsshared) Then
                Return True
            End If

            ' Always removes index 0 until the list is empty, so no index shifting is involved.
            ' Each slot is set to Nothing before it is removed.
            Do While oChildPreload.Count > 0
                CType(oChildPreload(0), Form).Close()
                CType(oChildPreload(0), Form).Dispose()
                oChildPreload(0) = Nothing
                oChildPreload.RemoveAt(0)
            Loop

            Do While oChildPreloadModal.Count > 0
                CType(oChildPreloadModal(0), Form).Close()
                CType(oChildPreloadModal(0), Form).Dispose()
                oChildPreloadModal(0) = Nothing
                oChildPreloadModal.RemoveAt(0)
            Loop

            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    'Aggiunge un child alla cache dei child pre caricati
    Public Overridable Function ChildCacheAdd(ByVal strNomeFile As String, ByVal strClasse As String, ByVal nInstance As Integer, ByVal bModal As Boolean, ByRef objChild As Object, ByRef bPreload As Boolean) As Boolean

        Dim arrPreload As ArrayList
        Dim arrNomiChild() As String = Nothing
        Dim nIndex As Integer = 0
        Dim nCount As Integer = 0

        Try

            'solo web
            If Not (oApp.bDsshared) Then
                ' Every early exit returns True without caching and leaves bPreload at its
                ' incoming value.
                Return True
            End If

            'se child da preloadare vuoto --> esci
            If strPreloadChild.Trim = "" Then Return True

            'e' batch o report --> esci
            If oApp.Batch Then Return True

            'e' applicazione niente web --> esci
            If IsWebApp() Then Return True

            'carico le info dell'array da preloadare
            arrPreload = oChildPreload
            'se devo metterlo in cache in modo MODALE
            If bModal Then
                ' Modal forms go into their own list, which is the one ChildCacheGet searches when
                ' bModal is set.
                arrPreload = oChildPreloadModal
            End If

            'costruisco gli array delle richieste
            arrNomiChild = strPreloadChild.Split(";")

            'controllo se il mio child e' da preloadare
            For nIndex = 0 To arrNomiChild.Length - 1
                ' Entries of the split setting are compared as they stand, ignoring case only. For
                ' example, with the setting "AAA;BBB" and strNomeFile "bbb", the second entry
                ' matches, the form is added once and bPreload becomes True for the caller.
                If arrNomiChild(nIndex).ToUpper = strNomeFile.ToUpper Then

                    arrPreload.Add(objChild)
                    bPreload = True
                    Exit For

                End If
            Next

            Return True

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    'Ritorna un oggetto nascosto pre caricato
    Public Overridable Function ChildCacheGet(ByVal strNomeFile As String, ByVal strClasse As String, ByVal nInstance As Integer, ByVal bModal As Boolean, ByVal strDitta As String, _
               ByRef Param As CLE__CLDP, ByRef ParamZoom As Object, ByRef objChild As Object, ByVal bIsZoom As Boolean) As Boolean


        Dim arrPreload As ArrayList = Nothing
        ' A form matches when its Name equals strClasse, or equals "FRM" followed by strClasse
        ' from its fourth character, both ignoring case. For strClasse "ABCXYZ", either "ABCXYZ"
        ' or "FRMXYZ" matches. Because Or evaluates both sides, Substring(3) always runs, so a
        ' strClasse shorter than three characters throws into the Catch.
        Dim i As Integer = 0

        Try

            'solo web
            If Not (oApp.bDsshared) Then
                ' False means no cached form was placed in objChild.
                Return False
            End If

            'inserisco la pulizia generale (elimina le cache non utilizzate)
            ChildCacheDeleteUnused()

            'valorizzo il contenitore
            If Not (bModal) Then
                arrPreload = oChildPreload
            Else
                arrPreload = oChildPreloadModal
            End If


            'contenitore vuoto	(esci)
            If arrPreload.Count > 0 Then
                'ciclo tra tutti gli elementi dell'arrayList
                For i = 0 To arrPreload.Count - 1
                    'controllo se trovo il nome del child richiesto
                    If arrPreload(i).name.ToString.ToUpper = strClasse.ToUpper Or arrPreload(i).name.ToString.ToUpper = "FRM" & strClasse.Substring(3).ToUpper Then

                        'se non visibile
                        If Not CType(arrPreload(i), Form).Visible Then


                            'carico i dati del form pre caricato
                            objChild = arrPreload(i)

                            ' Only a hidden form is reused. It is registered with oCld under the
                            ' caller's file, class and instance before its properties are reset.
                            oCld.SetObjChild(strNomeFile, strClasse, objChild, nInstance)

                            'gestisto il caso di Zoom che carica i dati con una form precaricata non visibile
                            If Not ParamZoom Is Nothing Then
                                Try
                                    ' objChild is typed Object, so its members are late-bound and
                                    ' a missing member fails only at run time.
                                    objChild.oParam = ParamZoom
                                Catch ex As Exception

                                End Try
                                'poco importante se il child non ha la proprieta oParam
                            Else
                                ' Without zoom parameters, the ordinary call parameters are
                                ' assigned instead, so each reuse sets exactly one of the two.
                                objChild.oCallParams = Param
                            End If

                            'inserisco i dati INDISPENSABILI del form
                            objChild.DittaCorrente = strDitta
                            ' Company and instance are set before FRM__CHIL_LOADEX is called, so
                            ' that call runs with the caller's values.
                            objChild.nIstance = nInstance

                            'lo eseguo in simulazione di open
                            objChild.FRM__CHIL_LOADEX()
                            'reinizializzo la variabile preload
                            objChild.bPreload = True


                            ' A non-modal form gets ChiamaActivatedFirst only when Param carries a
                            ' non-blank strParam. A modal form gets NTSActiveFirstReset instead.
                            ' The first matching hidden form ends the search with True.
                            If Not bModal Then
                                If Not Param Is Nothing Then
                                    If Param.strParam.Trim <> "" Then
                                        objChild.ChiamaActivatedFirst()
                                    End If
                                End If
                            Else
                                objChild.NTSActiveFirstReset()
                            End If

                            Return True
                        End If
                    End If

                Next
            End If

            ' Reached when the list is empty or every matching form is visible.
            Return False

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function
    'FINE GESTIONE PAGE FORMS

#Region "Gestione Social"

    Public Overridable Function getImagesDir() As String

        Dim nIndex As Integer

        Try

            'gestione directory immagini
            If strImageDirValue.Length = 0 Then
                ' The path is built only while strImageDirValue is empty, so later calls return
                ' the stored value. The loop walks back from the last character of oApp.RptDir to
                ' the last strSep and keeps what precedes it. With strSep "\", "C:\App\Rpt" gives
                ' "C:\App\Images\", while "C:\App\Rpt\" stops at the trailing separator and gives
                ' "C:\App\Rpt\Images\". A path with no separator drives nIndex below zero, and
                ' Substring throws into the Catch.
                nIndex = oApp.RptDir.Length - 1
                While oApp.RptDir.Substring(nIndex, 1) <> strSep
                    nIndex -= 1
                End While
                strImageDirValue = oApp.RptDir.Substring(0, nIndex) & strSep & "Images" & strSep
                If Not (Directory.Exists(strImageDirValue)) Then
                    Directory.CreateDirectory(strImageDirValue)
                End If
            End If

            Return strImageDirValue

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            Return False
        End Try

    End Function

    Public Overridable Function getSocialFilesDir() As String

        Dim nIndex As Integer

        Try

            'gestione directory allegati social
            If strSocialFileDirValue.Length = 0 Then
                ' Same parent-of-RptDir derivation as getImagesDir, with SocialFiles as the last
                ' folder, stored in strSocialFileDirValue after the first call.
                nIndex = oApp.RptDir.Length - 1
                While oApp.RptDir.Substring(nIndex, 1) <> strSep
                    nIndex -= 1
                End While
                strSocialFileDirValue = oApp.RptDir.Substring(0, nIndex) & strSep & "SocialFiles" & strSep
                'non creo la directory perche' contiene gli allegati inviati dai contatti
            End If

            Return strSocialFileDirValue

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            Return False
        End Try

    End Function

    Public Overridable Function SocialGetData() As Boolean

        Dim strUtentiEsistenti As String = ""

        Try

            'lancio la routine che si collega a internet e crea le relazioni
            'tra gli utenti della Ditta e gli utenti Internet 
            oCldMenu.SocialCreaNuoveRelazioniInternet()
            'aggiorno la lista degli utenti internet con relazione nei settings
            SocialGetUserEsistenti(strUtentiEsistenti)
            ' Saved after SocialCreaNuoveRelazioniInternet, so the stored UtentiEsistenti list
            ' includes the relations just created. SocialGetUserEsistenti fills strUtentiEsistenti
            ' by reference.
            oCldMenu.SaveSettingBus("RECENT", ".", ".", "UtentiEsistenti", strUtentiEsistenti, ".", "S..", "...", "...")

            ' The result is whatever oCldMenu.SocialGetData returns for the dsSocial field.
            SocialGetData = oCldMenu.SocialGetData(dsSocial)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialCercaRelazioni(ByVal strRicerca As String, ByVal bNoRelazione As Boolean, _
                    ByVal lLista As Integer, ByRef dttUtenti As DataTable) As Boolean

        Dim bCRM As Boolean = False

        Try

            'bCRM e IsCrmuser sono necessari per la ricerca degli utenti del crm, per decidere se farla anche sulla tabella dei clienti
            bCRM = (ModuliExtDittaDitt(oApp.Ditta) And 32) <> 0

            ' Bit 32 of the company's external module flags gates the CRM search. With flags 37,
            ' 37 And 32 = 32, so IsCrmUser is then consulted. With flags 5, bCRM stays False and
            ' IsCrmUser is never called.
            If bCRM Then bCRM = IsCrmUser(oApp.Ditta, False, "", "", "", "")
            SocialCercaRelazioni = oCldMenu.SocialCercaRelazioni(strRicerca, bNoRelazione, lLista, bCRM, dttUtenti)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialCercaListe(ByRef dttListe As DataTable) As Boolean

        Try

            ' Thin wrapper over oCldMenu, like the ones that follow. If the error is not rethrown,
            ' the result is False.
            SocialCercaListe = oCldMenu.SocialCercaListe(dttListe)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialCreaNuovaLista() As Boolean

        Try

            ' Creates a list through oCldMenu without any argument from this class.
            SocialCreaNuovaLista = oCldMenu.SocialCreaNuovaLista()

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialSaveUserImage(ByVal strUser As String, ByVal strImage As String) As Boolean

        Try

            ' User and image strings are passed through unchanged.
            SocialSaveUserImage = oCldMenu.SocialSaveUserImage(strUser, strImage)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialGetDitte() As DataTable

        Dim dsDitte As New DataSet

        Try

            ' The company table is loaded on the first call only and kept in dttSocialDitte. Later
            ' calls return the same instance.
            If dttSocialDitte Is Nothing Then
                GetDitteAbilitate("", "", "BN__MENU", 0, 0, 0, 0, 0, 0, dsDitte)
                dttSocialDitte = dsDitte.Tables("DITTE")
                ' Renaming tb_codice and tb_descr exposes the columns as codditt and tb_azrags1.
                ' Because the table is kept, the rename runs once.
                dttSocialDitte.Columns("tb_codice").ColumnName = "codditt"
                dttSocialDitte.Columns("tb_descr").ColumnName = "tb_azrags1"
            End If

            Return dttSocialDitte

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
            ' Nothing signals failure when the error is not rethrown.
            Return Nothing
        End Try

    End Function

    Public Overridable Function SocialGetNotizie(ByVal lTopNews As Integer, ByVal dttFiltri As DataTable, ByRef dttIdNews As DataTable) As Boolean

        Try

            ' Count, filter table and output table go to oCldMenu unchanged.
            SocialGetNotizie = oCldMenu.SocialGetNotizie(lTopNews, dttFiltri, dttIdNews)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialRicercaArticoli(ByVal strRicerca As String, ByRef dttRisultati As DataTable) As Boolean

        Try

            ' The article, account and lead searches all scope the query to the current company,
            ' oApp.Ditta.
            SocialRicercaArticoli = oCldMenu.SocialRicercaArticoli(oApp.Ditta, strRicerca, dttRisultati)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialRicercaConti(ByVal strRicerca As String, ByRef dttRisultati As DataTable) As Boolean

        Try

            SocialRicercaConti = oCldMenu.SocialRicercaConti(oApp.Ditta, strRicerca, dttRisultati)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialRicercaLead(ByVal strRicerca As String, ByRef dttRisultati As DataTable) As Boolean

        Try

            SocialRicercaLead = oCldMenu.SocialRicercaLead(oApp.Ditta, strRicerca, dttRisultati)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

    Public Overridable Function SocialRicercaDocumenti(ByVal strRicerca As String, ByRef dttRisultati As DataTable) As Boolean

        Dim dttRicerca As DataTable = Nothing

        Try

            ' Documents are searched in two steps: the free text is first turned into the
            ' dttRicerca table, which is then passed on in place of the raw string.
            Me.SocialQueryRicercaDaTesto(strRicerca, dttRicerca)

            SocialRicercaDocumenti = oCldMenu.SocialRicercaDocumenti(oApp.Ditta, dttRicerca, dttRisultati)

        Catch ex As Exception
            If GestErrorCallThrow() Then Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Function

#End Region
End Class
