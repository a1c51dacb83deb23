' Part of the CLE__MENU class: it saves and restores window layout, opens control-configuration
' child forms, builds company-tagged captions and checks CRM access, passing most data calls on to
' oCldMenu. InitSizeSet writes a form's layout as a "Height;Width;State;Top;Left" string under the
' program name, form name and key "FormSize"; InitSizeGet reads that string back in the same
' order. The configuration methods pack their inputs into a CLE__CLDP object, run a child form
' through RunChild and read results back from the same object. Almost every method turns an
' exception into an NTSException built by CLN__STD.GestError, while GetTableStruct and one
' CercaAccessiCrmDaLead overload may instead raise a remote event.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Runtime.Remoting
Imports System.Windows.Forms
#End Region

Partial Public Class CLE__MENU

    'Redimensionamento degli oggetti

#Region " Init form size "
    ''' <summary>
    ''' Applies a saved layout to a form, which is typed Object so its members are resolved at run
    ''' time. Size is used only for Sizable or SizableToolWindow borders and is capped to the
    ''' working area of the chosen screen. The saved top-left is reused only when it lies on some
    ''' screen and more than one screen exists; otherwise the form is centred on the primary screen.
    ''' For the program "BN__MENU" nothing is applied and the method still returns True.
    ''' </summary>
    Public Function InitSizeGet(ByRef strNomeProg As String, ByRef fmForm As Object) As Boolean

        Dim nHeight As Integer = 0
        Dim StrSize() As String
        Dim nLastTop As Integer
        Dim nLastLeft As Integer
        Dim nWidth As Integer = 0
        Dim bFound As Boolean
        Dim nWindowState As Integer = 0
        Dim oMainScreen As Screen
        oMainScreen = Screen.PrimaryScreen

        nLastTop = 0
        nLastLeft = 0

        bFound = False

        Try

            'Prende le dimensioni giuste della form
            StrSize = oCldMenu.GetSettingBus(strNomeProg.ToUpper, fmForm.Name, ".", "FormSize", "", " ", "").Split(";"c)

            'Altezza, Larghezza, ...
            If StrSize.Length > 1 Then
                ' Height, width and window state come first, in the order InitSizeSet writes them;
                ' text that does not convert yields whatever CLN__STD.NTSCInt returns for it.
                nHeight = CLN__STD.NTSCInt(StrSize(0))
                nWidth = CLN__STD.NTSCInt(StrSize(1))
                nWindowState = CLN__STD.NTSCInt(StrSize(2))
                If StrSize.Length > 3 Then
                    ' Top and left appear only in five-part strings, so a three-part string gives
                    ' size and state but leaves bFound False and the form centred.
                    nLastTop = CType(StrSize(3), Integer)
                    nLastLeft = CType(StrSize(4), Integer)
                    bFound = True
                End If
            End If

            If bFound Then

                ' bFound now means "the saved point lies on a screen", no longer "a position was
                ' stored".
                bFound = False

                For Each oMainScreen In Screen.AllScreens
                    ' The saved top-left must be inside a screen's working area and at least 25
                    ' pixels from its right and bottom edges. Example: with a working area at 0,0
                    ' of 1920x1040, Left 1900 fails because 1900 > 1920 - 25 = 1895, so the next
                    ' screen is tried.
                    If nLastTop >= oMainScreen.WorkingArea.Y AndAlso nLastTop <= oMainScreen.WorkingArea.Y + oMainScreen.WorkingArea.Height - 25 _
                    AndAlso nLastLeft >= oMainScreen.WorkingArea.X AndAlso nLastLeft <= oMainScreen.WorkingArea.X + oMainScreen.WorkingArea.Width - 25 Then
                        bFound = True
                        Exit For
                    End If
                Next

            End If
            If Not bFound Then
                ' After an unsuccessful For Each the loop variable holds the last screen tested,
                ' so it is reset to the primary screen before the clamping below uses it.
                oMainScreen = Screen.PrimaryScreen
            End If

            ' Capping keeps a layout saved on a larger monitor from producing a form taller or
            ' wider than the current working area.
            If nHeight > oMainScreen.WorkingArea.Height Then
                nHeight = oMainScreen.WorkingArea.Height
            End If

            If nWidth > oMainScreen.WorkingArea.Width Then
                nWidth = oMainScreen.WorkingArea.Width
            End If

            If strNomeProg.ToUpper <> "BN__MENU" Then

                If fmForm.FormBorderStyle = FormBorderStyle.Sizable _
                Or fmForm.FormBorderStyle = FormBorderStyle.SizableToolWindow Then

                    ' InitSizeSet saves the window state as its integer value.
                    ' The form then takes the whole working area of the chosen screen.
                    If nWindowState = FormWindowState.Maximized Then

                        fmForm.Height = oMainScreen.WorkingArea.Height
                        fmForm.Width = oMainScreen.WorkingArea.Width

                    Else

                        ' The stored size is applied only when it is larger than the form's
                        ' MinimumSize, so a zero or missing value leaves the designer size in
                        ' place.
                        If nHeight > fmForm.MinimumSize.Height Then
                            fmForm.Height = nHeight
                        End If

                        If nWidth > fmForm.MinimumSize.Width Then
                            fmForm.Width = nWidth
                        End If

                    End If


                End If

                'Posizione
                If Screen.AllScreens.Length = 1 Then
                    ' With a single monitor a saved position is ignored and the form is always
                    ' centred.
                    bFound = False
                End If

                If bFound Then

                    If nWindowState = FormWindowState.Maximized Then
                        ' Top and Left are set while the form is Normal, then the form is
                        ' maximized again, so it maximizes on the screen that holds the saved
                        ' point.
                        CType(fmForm, Form).WindowState = FormWindowState.Normal
                        fmForm.Top = nLastTop
                        fmForm.Left = nLastLeft
                        CType(fmForm, Form).WindowState = FormWindowState.Maximized
                    Else
                        fmForm.Top = nLastTop
                        fmForm.Left = nLastLeft
                    End If

                Else

                    ' Centring uses only the working area's size, not its X and Y. Example: a
                    ' 1040-high area and a 600-high form give Top = 520 - 300 = 220.
                    fmForm.Top = (oMainScreen.WorkingArea.Height / 2) - (fmForm.Height / 2)
                    fmForm.Left = (oMainScreen.WorkingArea.Width / 2) - (fmForm.Width / 2)

                End If


            End If

            Return True
        Catch err As System.Exception
            ' Any failure, including a short or malformed saved string, ends up as an NTSException
            ' carrying the GestError text.
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try

    End Function
    '-------------------------------------------------------------
    '-------------------------------------------------------------

    Public Function InitSizeSet(ByVal strNomeProg As String, ByVal fmForm As Object) As Boolean

        Dim nLastTop As Integer
        Dim nLastLeft As Integer
        Dim StrSize As String

        Try

            StrSize = ""

            Dim objForm As Form
            objForm = CType(fmForm, Form)

            nLastTop = objForm.Top
            nLastLeft = objForm.Left

            Select Case objForm.WindowState
                Case FormWindowState.Maximized
                    ' This works out to the working area's Y (Top - (Top - Y) = Y), and likewise X
                    ' for Left, so a maximized form is stored at the origin of the screen that
                    ' holds it.
                    nLastTop = objForm.Top - (objForm.Top - Screen.FromControl(fmForm).WorkingArea.Y)
                    nLastLeft = objForm.Left - (objForm.Left - Screen.FromControl(fmForm).WorkingArea.X)
                Case FormWindowState.Minimized
                    ' A minimized form is not saved, which leaves the last normal or maximized
                    ' layout in the store.
                    Return True
            End Select

            ' Example of the stored text: a Normal 600x800 form at Top 100, Left 200 becomes
            ' "600;800;0;100;200", since Normal converts to 0.
            StrSize = CStr(objForm.Height) + ";" + _
            CStr(objForm.Width) + ";" + _
            CStr(CLN__STD.NTSCInt(objForm.WindowState)) + ";" + _
            CStr(nLastTop) + ";" + _
            CStr(nLastLeft)

            ' The program name is upper-cased here as well as in InitSizeGet, so reads and writes
            ' use the same key whatever case callers pass.
            oCldMenu.SaveSettingBus(strNomeProg.ToUpper, fmForm.Name, ".", "FormSize", StrSize, " ", "NS.", "...", "...")

            Return True
        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try


    End Function

    ''' <summary>
    ''' Pass-through to oCldMenu with the same arguments; the Ditt variants below add a company code
    ''' as their first parameter.
    ''' </summary>
    Public Function GetSettingBus(ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strOut As String, ByVal strTipoDoc As String, ByVal strDefault As String) As String
        Return oCldMenu.GetSettingBus(strLiv1, strLiv2, strLiv3, strNomProp, strOut, strTipoDoc, strDefault)
    End Function

    Public Function GetSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strOut As String, ByVal strTipoDoc As String, ByVal strDefault As String) As String
        Return oCldMenu.GetSettingBusDitt(strDitta, strLiv1, strLiv2, strLiv3, strNomProp, strOut, strTipoDoc, strDefault)
    End Function

    Public Function SaveSettingBus(ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strIn As String, ByVal strTipoDoc As String, ByVal strDipNomOp As String, ByVal strDipAz As String, ByVal strDipTipDoc As String) As Boolean
        Return oCldMenu.SaveSettingBus(strLiv1, strLiv2, strLiv3, strNomProp, strIn, strTipoDoc, strDipNomOp, strDipAz, strDipTipDoc)
    End Function

    Public Function SaveSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strIn As String, ByVal strTipoDoc As String, ByVal strDipNomOp As String, ByVal strDipAz As String, ByVal strDipTipDoc As String) As Boolean
        Return oCldMenu.SaveSettingBusDitt(strDitta, strLiv1, strLiv2, strLiv3, strNomProp, strIn, strTipoDoc, strDipNomOp, strDipAz, strDipTipDoc)
    End Function

#End Region

    ''' <summary>
    ''' Opens the FRM__GCTL configuration form for the control ctrl, using "BN__GCTL" as the child
    ''' name. Nothing opens when the caller is BN__GCTL itself, which keeps the configurator from
    ''' configuring itself, or when the user's group fails CLN__STD.UserIsAdmin.
    ''' </summary>
    Public Sub GestGctlConfig(ByVal ctrl As Object, ByVal strChild As String, ByVal strTipoDoc As String)

        Dim oChildPar As CLE__CLDP
        Dim strDummy As String = ""

        Dim strNameSpace As String
        Dim strMain As String
        Dim strMenu As String
        Dim strChildTMP As String

        Try

            ' The parameter object is created before the checks but only filled and used once both
            ' checks pass.
            oChildPar = New CLE__CLDP()
            If strChild = "BN__GCTL" Then
                Exit Sub
            End If

            If Not CLN__STD.UserIsAdmin(oApp.User.Gruppo) Then
                Exit Sub
            End If

            oChildPar.ctlPar1 = ctrl
            oChildPar.strPar1 = strChild
            oChildPar.strPar2 = strTipoDoc

            strNameSpace = "SytaVan"
            strMain = "FRM__GCTL"
            strMenu = ""
            strChildTMP = "BN__GCTL"

            ' ctrl, the calling child's name and the document type reach the child form only
            ' through oChildPar.
            RunChild(strNameSpace, strMain, strMenu, oApp.Ditta, "", strChildTMP, oChildPar, strDummy, True, True)

        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))
        End Try

    End Sub

    ''' <summary>
    ''' Fills dttOut with the structure of table strTabella via oCldMenu. On error it throws only
    ''' when CLN__STD.GestErrorCallThrow is true; otherwise it raises a remote event and the
    ''' function returns the default False.
    ''' </summary>
    Public Overridable Function GetTableStruct(ByVal strTabella As String, ByVal bArcproc As Boolean, ByRef dttOut As DataTable) As Boolean
        Try 'VEDERE RIFERIMENTO A BD__BASE
            Return oCldMenu.GetTableStructure(strTabella, bArcproc, dttOut, Nothing)
        Catch ex As System.Exception
            If CLN__STD.GestErrorCallThrow() Then Throw New NTSException(CLN__STD.GestError(ex, Me, , oApp.InfoError))
            ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(ex, Me, , oApp.InfoError)))
        End Try
    End Function

#Region " Gestione Configurazione GTC "

    ''' <summary>
    ''' Passes the table straight to oCldMenu, which decides whether a record is inserted or
    ''' updated.
    ''' </summary>
    Public Function GctlSaveFastvis(ByRef dttUiconf As DataTable) As Boolean
        'Ritorna vero se inserito o aggiornato il record
        Try
            Return oCldMenu.GctlSaveFastvis(dttUiconf)
        Catch err As Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Like GestGctlConfig but opens FRM__GCGR and skips the admin check. The result is whatever
    ''' oChildPar.bPar1 holds once RunChild returns, so it depends on the child setting that flag.
    ''' </summary>
    Public Function GestGctlConfigGrid(ByVal ctrl As Object, ByVal strChild As String, ByVal strTipoDoc As String) As Boolean

        Dim oChildPar As CLE__CLDP
        Dim strDummy As String = ""

        Dim strNameSpace As String
        Dim strMain As String
        Dim strMenu As String
        Dim strChildTMP As String

        Try
            oChildPar = New CLE__CLDP()
            If strChild = "BN__GCTL" Then
                Return False
            End If
            oChildPar.ctlPar1 = ctrl
            oChildPar.strPar1 = strChild
            oChildPar.strPar2 = strTipoDoc

            strNameSpace = "SytaVan"
            strMain = "FRM__GCGR"
            strMenu = ""
            strChildTMP = "BN__GCTL"

            RunChild(strNameSpace, strMain, strMenu, oApp.Ditta, "", strChildTMP, oChildPar, strDummy, True, True)
            Return oChildPar.bPar1
        Catch err As Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Opens FRM__GCPR for a form-level configuration. bPar1 is preset with bExt, so if the child
    ''' leaves it alone the caller gets bExt back; the optional toolbar and tab objects are passed
    ''' through unchanged.
    ''' </summary>
    Public Function GestGctlConfigForm(ByRef ctrl As Object, ByVal strChild As String, ByVal bExt As Boolean, Optional ByRef tlbIn As Object = Nothing, Optional ByRef tbpIn As Object = Nothing) As Boolean

        Dim oChildPar As CLE__CLDP
        Dim strDummy As String = ""

        Dim strNameSpace As String
        Dim strMain As String
        Dim strMenu As String
        Dim strChildTMP As String

        Try


            oChildPar = New CLE__CLDP()
            If strChild = "BN__GCTL" Then
                ' As in the other launchers, a call from BN__GCTL itself returns False without
                ' opening anything.
                Return False
            End If
            oChildPar.ctlPar1 = ctrl
            oChildPar.strPar1 = strChild
            oChildPar.bPar1 = bExt
            oChildPar.tlbPar1 = tlbIn
            oChildPar.tbpPar1 = tbpIn

            strNameSpace = "SytaVan"
            strMain = "FRM__GCPR"
            strMenu = ""
            strChildTMP = "BN__GCTL"

            RunChild(strNameSpace, strMain, strMenu, oApp.Ditta, "", strChildTMP, oChildPar, strDummy, True, True)
            Return oChildPar.bPar1
        Catch err As Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Returns False only when oCldMenu hands back Nothing; an empty table still counts as success.
    ''' bNoRecordUiconf is passed ByRef so oCldMenu can set it.
    ''' </summary>
    Public Function GetGctlControlExtended(ByVal strChild As String, ByVal strForm As String, ByRef dttUiExt As DataTable, ByRef bNoRecordUiconf As Boolean) As Boolean
        Try
            dttUiExt = oCldMenu.GetGctlControlExtended(strChild, strForm, bNoRecordUiconf)
            If dttUiExt Is Nothing Then
                Return False
            End If
            Return True
        Catch err As Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Same pattern: dttUi receives the configuration read for company, child, form, document type
    ''' and language, and only a Nothing result gives False.
    ''' </summary>
    Public Function GetGctlConfig(ByVal strDitta As String, ByVal strChild As String, ByVal strForm As String, ByVal strTipoDoc As String, ByVal nLingua As Integer, ByRef dttUi As DataTable) As Boolean
        Try
            dttUi = oCldMenu.GetGctlConfig(strDitta, strChild, strForm, strTipoDoc, nLingua)
            If dttUi Is Nothing Then
                Return False
            End If
            Return True
        Catch err As Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

    Public Function GctlSaveConfigGrid(ByRef dttIn As DataTable, ByVal strChild As String, ByVal strForm As String, ByVal strTipodoc As String, ByVal strParents As String) As Boolean
        'Ritorna vero se inserito o aggiornato il record
        Try
            Return oCldMenu.GctlSaveConfigGrid(dttIn, strChild, strForm, strTipodoc, strParents)
        Catch err As Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Number of companies as reported by oCldMenu; SetCaptionDitt uses the same call to choose
    ''' between bare and suffixed captions.
    ''' </summary>
    Public Function GetCountDitte() As Integer
        Try
            Return oCldMenu.GetCountDitte()
        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function


#Region " Multiditta "

    ''' <summary>
    ''' Builds a caption that shows the company. In IsBis mode the text is cut at its first
    ''' underscore and upper-cased, and "_" plus the company code is added only when more than one
    ''' company exists; for example "Ordini_X" with company "01" gives "ORDINI_01", or "ORDINI" with
    ''' a single company. Otherwise any existing bracketed company part is replaced with the new
    ''' one.
    ''' </summary>
    Public Function SetCaptionDitt(ByVal strDitta As String, ByVal strFormText As String) As String

        Dim nIndex As Integer = 0
        Dim nIndexFin As Integer = 0
        Dim strDescrDitta As String = ""
        Dim strWk As String = ""
        Dim strWk1 As String = ""

        Dim strDiMult_Lft As String = "<"
        Dim strDiMult_Rgt As String = ">"

        Try

            If CLN__STD.IsBis Then
                nIndex = strFormText.IndexOf("_")
                If nIndex > 0 Then
                    strFormText = strFormText.Substring(0, nIndex)
                End If
                If oCldMenu.GetCountDitte = 1 Then
                    Return strFormText.ToUpper
                Else
                    Return strFormText.ToUpper + "_" + strDitta.ToUpper
                End If
            End If

            ' The description is read even when strDitta is "*", although that case returns only
            ' the leading text.
            strDescrDitta = oCldMenu.GetDescrDitta(strDitta)

            '1) - Posso cercare la form in uso la stringa tra <ditta desc.>

            If CLN__STD.IsWebApp Then
                ' Web captions use round brackets and show only the code; desktop captions use
                ' angle brackets and add the description.
                strDiMult_Lft = "("
                strDiMult_Rgt = ")"
            Else
                strDiMult_Lft = "<"
                strDiMult_Rgt = ">"
            End If

            ' InStr is 1-based and returns 0 when the bracket is missing, so both brackets must be
            ' present to count as an existing company part.
            nIndex = InStr(strFormText, strDiMult_Lft)
            nIndexFin = InStr(strFormText, strDiMult_Rgt)

            If nIndex <> 0 And nIndexFin <> 0 Then

                'Leggo il testo iniziale
                If nIndex > 1 Then
                    ' Taking nIndex - 2 characters also drops the character just before the
                    ' bracket. Example: in "Ordini <01 - Main office> list" the "<" is at position
                    ' 8, so strWk is "Ordini".
                    strWk = Left(strFormText, nIndex - 2)
                Else
                    strWk = Left(strFormText, nIndex - 1)
                End If

                If Len(strFormText) > nIndexFin Then
                    ' The text after the closing bracket is kept and upper-cased, " LIST" in the
                    ' example above.
                    strWk1 = Right(strFormText, strFormText.Length - nIndexFin).ToUpper
                Else
                    strWk1 = ""
                End If

            Else

                ' With no bracketed part the whole text is upper-cased, unlike the bracketed
                ' branch, which keeps the leading text's case.
                strWk = strFormText.ToUpper
                strWk1 = ""

            End If


            If strDitta <> "*" Then
                'Caption pagine e form
                If CLN__STD.IsWebApp Then
                    Return strWk + " " + strDiMult_Lft + strDitta + strDiMult_Rgt + strWk1
                Else
                    ' The description is capped at 20 characters and trimmed. Example: "Ordini",
                    ' company "01", description "Main office" gives "ORDINI <01 - Main office>".
                    Return strWk + " " + strDiMult_Lft + strDitta + " - " & _
                           IIf(Len(strDescrDitta) < 20, strDescrDitta.Trim, Left(strDescrDitta, 20).Trim) & strDiMult_Rgt & strWk1
                End If
            Else
                Return strWk
            End If

        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Exposes the install type held in the strTipoInstall field.
    ''' </summary>
    Public ReadOnly Property TipoInstall() As String
        Get
            Return strTipoInstall
        End Get
    End Property

#Region "Remoting client"

    '-------------------------------------------------------------
    'Trova indirizzo server remoto
    '-------------------------------------------------------------
    Public Function Remoting(ByVal strNomeDal As String, ByRef strRemotingServer As String, ByRef strRemotingPort As String) As Boolean

        Try

            Return False

        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try

    End Function

#End Region

#Region " CrmEnterprise "
    'Funzione veloce per controllare se l'utente corrente è un'utente CRM 
    Public Function IsCrmUser(ByVal strCodditt As String, Optional ByRef bAmm As Boolean = False, Optional ByRef strAccvis As String = "", Optional ByRef strAccmod As String = "", Optional ByRef strRegvis As String = "", Optional ByRef strRegmod As String = "") As Boolean

        Dim dttLocal As New DataTable
        Dim strOut As String = ""

        Try

            IsCrmUser = False
            bAmm = False
            strAccvis = "N"
            strAccmod = "N"
            strRegvis = ""
            strRegmod = ""

            '1) Caso non abilitato -> va = false
            '------------------------------------------------
            If (ModuliExtDittaDitt(strCodditt) And 32) <> 0 OrElse (ModuliSupDittaDitt(strCodditt) And 8) <> 0 Then
            Else
                Return False
            End If
            '-----------------------------------------------------------

            '2) caso abilitato verifica flag se è abilitato ad accedere
            '------------------------------------------------
            Call oCldMenu.ValCodiceDb(oApp.User.Nome, "", _
                                        "OPERAT", "S", strOut, dttLocal, , , "")
            ' The operator row comes from ValCodiceDb on table OPERAT for the current user name
            ' and is read from the first row.
            If CLN__STD.NTSCStr(dttLocal.Rows(0).Item("OpIscrmus")) = "N" Then
                Return False
            End If
            '-----------------------------------------------------------

            'Se sono qua utente enabled
            IsCrmUser = True
            '3) Lette le proprietà di ACCREDITO come ADMIN
            If oCldMenu.GetAccditoOperat(strCodditt, dttLocal) Then
                If dttLocal.Rows.Count > 0 Then
                    ' Administrator status requires opdi_amm to be exactly "S". strRegvis and
                    ' strRegmod are never filled here and stay empty.
                    bAmm = CLN__STD.NTSCStr(dttLocal.Rows(0).Item("opdi_amm")) = "S"
                    strAccvis = CLN__STD.NTSCStr(dttLocal.Rows(0).Item("opdi_crmvis"))
                    strAccmod = CLN__STD.NTSCStr(dttLocal.Rows(0).Item("opdi_crmmod"))
                End If
            End If

            Return True
        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Long overload: the code is narrowed to Integer, so a value outside the Int32 range raises an
    ''' OverflowException that ends up as an NTSException. It calls the Ex version directly, so a
    ''' zero code does not take the shortcut used by the Int32 overload.
    ''' </summary>
    Public Function CercaAccessiCrmDaLead(ByVal strCodditt As String, ByVal lCodlead As Long, ByRef bAccmod As Boolean) As Boolean

        Try
            'È veramente male, ma è per colpa nostra il nome dei campi nella tabella IDIM_LEADS... su SQLLite così non vanno bene le LONG, ma solo le INT
            Return CercaAccessiCrmDaLeadEx(strCodditt, CType(lCodlead, Integer), bAccmod)
        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' A zero lead code grants access and modify rights at once, with no lookup. Errors follow the
    ''' same throw-or-raise-event rule as GetTableStruct, returning False when the event path is
    ''' taken.
    ''' </summary>
    Public Function CercaAccessiCrmDaLead(ByVal strCodditt As String, ByVal lCodlead As Int32, Optional ByRef bAccmod As Boolean = False) As Boolean

        Try
            If lCodlead = 0 Then
                bAccmod = True
                Return True
            End If

            Return CercaAccessiCrmDaLeadEx(strCodditt, lCodlead, bAccmod)

        Catch err As System.Exception
            If CLN__STD.GestErrorCallThrow() Then Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
            ThrowRemoteEvent(New NTSEventArgs("", CLN__STD.GestError(err, Me, , oApp.InfoError)))
        End Try
    End Function


    ''' <summary>
    ''' Checks lead access for the current operator through oCldMenu, which sets bAccmod, with no
    ''' zero-code shortcut.
    ''' </summary>
    Public Function CercaAccessiCrmDaLeadEx(ByVal strCodditt As String, ByVal lCodlead As Int32, Optional ByRef bAccmod As Boolean = False) As Boolean

        Try

            Return oCldMenu.CercaAccessiCrmDaLead(strCodditt, oApp.User.Nome, lCodlead, bAccmod)

        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

    ''' <summary>
    ''' Same as the Int32 overload but for an operator named by the caller rather than the logged-in
    ''' user, and any error is always thrown.
    ''' </summary>
    Public Function CercaAccessiCrmDaLeadOp(ByVal strCodditt As String, ByVal strOpNome As String, ByVal lCodlead As Int32, Optional ByRef bAccmod As Boolean = False) As Boolean

        Try
            If lCodlead = 0 Then
                bAccmod = True
                Return True
            End If

            Return oCldMenu.CercaAccessiCrmDaLead(strCodditt, strOpNome, lCodlead, bAccmod)

        Catch err As System.Exception
            Throw New NTSException(CLN__STD.GestError(err, Me, , oApp.InfoError))
        End Try
    End Function

#End Region

End Class
