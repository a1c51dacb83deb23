' Connects a remote client to the server-side forms. Start parses the pipe-separated login string,
' initialises a CLE__MENU and the application object, and sets the device, screen and input
' options. After that, ProcessMessage decodes each text request: it either launches a program
' ("UI:"), answers a fixed command, or routes a "form.id.control.event.value" message to the
' matching FRM__CHIL and control. It returns that form's buffered output joined with "§". Open
' forms are tracked in dttForm, where zorder 0 is the topmost level, nparent links embedded forms
' to their host and dtrForm caches the current row. The Add/Attach/Agg/Remove methods keep that
' stacking consistent, and the message-box helpers send prompts through the current form.
Imports SytaVan.CLN__STD
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Reflection
Imports DevExpress.XtraTab
Imports DevExpress.XtraBars
Imports DevExpress.LookAndFeel

Public Class SBS_MENU
    ''' <summary>
    ''' Holds the login string once any "*Web*" or "*Cell*" prefix has been stripped. Start accepts
    ''' it only if it splits into exactly eight pipe-separated fields.
    ''' </summary>
    Private strParams As String = "" 'Parametri di accesso (Utente|Password|Profilo|DataBase|Ditta)
    ''' <summary>
    ''' Passed to oMenu.Init during Start. The rest of Start, ProcessMessage and the UI routing then
    ''' read the user, profile, company and device settings through it, so Init has to leave it set.
    ''' </summary>
    Private oApp As CLE__APP = Nothing
    Private oMenu As CLE__MENU = Nothing
    ''' <summary>
    ''' One row per open form. Name plus id identify the form, zorder is its stack level (0 = top)
    ''' and frm is the instance. Nparent is the prog of the hosting row (0 for a top-level form),
    ''' and prog is an auto-incremented creation sequence used as a tie-breaker.
    ''' </summary>
    Private dttForm As DataTable = New DataTable
    ''' <summary>
    ''' Row of the form currently addressed by the client. It is Nothing before the first form is
    ''' added, after a top-level form is removed, and after a message names an untracked form.
    ''' ProcessMessage and RemoveFormFromDatatable reselect it.
    ''' </summary>
    Private dtrForm As DataRow = Nothing
    ''' <summary>
    ''' Last control recorded as focused by Enter, a tab-page change or SetCtrlFocus.
    ''' GetSessionLayout reports its name as LASTFOCUSED, and RemoveFormFromDatatable drops it when
    ''' its form goes away.
    ''' </summary>
    Private oCtrlFocused As Control = Nothing

    ''' <summary>
    ''' These four public flags are True only around one step each. The first covers applying a
    ''' client value to a control or grid cell; the others cover switching a tab page, adding a grid
    ''' row in GridNewRow, and building each form layout in GetSessionLayout.
    ''' </summary>
    Public bInAggServerFromClient As Boolean = False
    Public bInCambioTabpage As Boolean = False
    Public bInGridNewRow As Boolean = False
    Public bInRipresaSessione As Boolean = False

    ''' <summary>
    ''' Win32 SetFocus on a window handle, called only from SetCtrlFocus.
    ''' </summary>
    Private Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' Raised synchronously by SendMsgBoxOrModalFormClient. The handler receives the request and
    ''' writes the client's answer back into strRespond by reference.
    ''' </summary>
    Public Event SentToSockClient(ByRef strRequest As String, ByRef strRespond As String)

    ''' <summary>
    ''' Returns False with strErr filled whenever login or setup fails. On success strErr may still
    ''' carry warnings, because every message is appended after a vbCrLf. Fields used by index: 2 is
    ''' the device descriptor, 3 and 4 go to Init, 5 is the profile (.cfg file), 6 the database and
    ''' 7 the company.
    ''' </summary>
    Public Function Start(ByVal strParam As String, ByVal strServerIP As String, ByVal nPorta As Integer, _
                          ByVal nSessionID As Integer, ByVal strClientVersion As String, _
                          ByVal strServerVersion As String, ByVal strWebRootdir As String, _
                          ByVal strSbcIp As String, _
                          ByRef strErr As String) As Boolean
        Dim strM As String = ""
        Dim strS As String = ""
        Dim nPos As Integer = 0
        Dim nPos2 As Integer = 0
        Dim bIsSmartPhone As Boolean = False
        Dim bIsWeb As Boolean = False
        Try
            ' The two prefixes are recognised only in this order. "*Web**Cell*..." sets both
            ' flags, but "*Cell**Web*..." leaves "*Web*" inside the first field.
            If strParam.StartsWith("*Web*") Then
                bIsWeb = True
                strParam = strParam.Substring(5)
            End If

            If strParam.StartsWith("*Cell*") Then
                bIsSmartPhone = True
                strParam = strParam.Substring(6)
            End If

            strParams = strParam
            ' The table is rebuilt from scratch so each Start begins with no tracked forms and the
            ' full column layout.
            dttForm.Clear()
            dttForm = New DataTable
            dttForm.Columns.Add("name", GetType(System.String))
            dttForm.Columns.Add("id", GetType(Integer))
            dttForm.Columns.Add("zorder", GetType(Integer))
            dttForm.Columns.Add("frm", GetType(FRM__CHIL))
            dttForm.Columns.Add("modal", GetType(Boolean))
            dttForm.Columns.Add("nparent", GetType(Integer)) 'Progressivo riga del Form che contiene il form corrente
            dttForm.Columns.Add("prog", GetType(Integer))

            ' Auto-incrementing prog gives every added row a growing number. The sorts use it as a
            ' tie-breaker, and AttachFormToChildDatatable stores it as the child's nparent.
            dttForm.Columns("prog").AutoIncrement = True

            Dim aParams() As String = strParams.Split("|"c)
            strErr = ""
            ' Fields 3, 5, 6 and 7 must be non-blank; field 4 may be empty. Any count other than
            ' eight fails here before any file or database access.
            If aParams.Length <> 8 OrElse aParams(3).Trim = "" OrElse aParams(5).Trim = "" OrElse aParams(6).Trim = "" OrElse aParams(7).Trim = "" Then
                strErr = "Impostare prima tutti i parametri di configurazione richiesti per eseguire l'accesso (Utente, Password (se presente), Profilo, Database, Ditta)." & vbCrLf & "Non devono essere inseriti spazi se non tra PROFILO, DATABASE e DITTA!"
                Return False
            End If

            ' The profile file is looked up next to the executable. For example, profile " abc "
            ' is trimmed and checked as StartupPath\abc.cfg.
            If Not System.IO.File.Exists(Application.StartupPath & "\" & aParams(5).Trim & ".cfg") Then
                strErr = "Profilo '" & aParams(5).Trim & ".cfg' di accesso INESISTENTE"
                Return False
            End If

            oMenu = New CLE__MENU

            ' Init receives one space-separated string in the order field 3, field 4, database
            ' (6), profile (5). The database comes before the profile, so the order matters.
            If Not oMenu.Init(aParams(3) & " " & aParams(4) & " " & aParams(6) & " " & aParams(5), oApp, Nothing, strErr) Then
                Return False
            End If
            If strErr <> "" Then
            End If

            ' Gives the menu a back-reference to this object so it can reach the forms table and
            ' the message helpers.
            oMenu.oBusnet_IS = Me
            'DPI <default = 96>-SH<default al momento Default.Height>-SW<default al momento Default.Width>;
            oMenu.oApp.SO_DPI = 96 'il valore di default viene forzato a 96 in quanto è irrilevante il calcolo dei DPI: le dimensioni della maschera corrente saranno convertite in percentuale e applicate alla risoluzione del client IS
            ' The descriptor is "TYPE:VERSION-rest" or "TYPE-rest". For
            ' "WIN:10-;DPI120-SH1080-SW1920;DEVN:PC1", the split on "-" gives "WIN:10" first, so
            ' SO_TYPE is "WIN", SO_TYPEVERSION is "10", and SO_NAME starts after 3+2+2 = 7
            ' characters at ";DPI120-...".
            Dim [aS] As String() = aParams(2).Split("-"c)
            If [aS](0).Contains(":") Then
                oMenu.oApp.SO_TYPE = [aS](0).Substring(0, [aS](0).IndexOf(":"))
                oMenu.oApp.SO_TYPE2 = IIf(bIsWeb, "WEB", "").ToString
                oMenu.oApp.SO_TYPEVERSION = [aS](0).Substring([aS](0).IndexOf(":") + 1)
                oMenu.oApp.SO_NAME = aParams(2).Substring(oMenu.oApp.SO_TYPE.Length() + oMenu.oApp.SO_TYPEVERSION.Length() + 2)
            Else
                ' Without a version, only this branch upper-cases the type. SO_NAME is whatever
                ' follows "TYPE-". For example, "wintab-Tab1" gives SO_TYPE "WINTAB" and SO_NAME
                ' "Tab1"; the length stays the same after upper-casing, so the offset is still
                ' right.
                oMenu.oApp.SO_TYPE = [aS](0).Split("-"c)(0).ToUpper
                oMenu.oApp.SO_TYPE2 = IIf(bIsWeb, "WEB", "").ToString
                oMenu.oApp.SO_TYPEVERSION = ""
                oMenu.oApp.SO_NAME = aParams(2).Substring(oMenu.oApp.SO_TYPE.Length() + 1)
            End If

            ' Trace for ";DPI120-SH1080-SW1920;DEVN:PC1": "-SH" is at 7, so DPI = Substring(4,3) =
            ' 120. "-SW" is at 14, so height = Substring(10,4) = 1080. The closing ";" is at 21,
            ' so width = Substring(17,4) = 1920. The name becomes "DEVN:PC1" and then "PC1". Each
            ' of the three markers and the closing ";" must be present, or Substring throws and
            ' Start fails.
            If oMenu.oApp.SO_NAME.StartsWith(";DPI") Then
                nPos = oMenu.oApp.SO_NAME.IndexOf("-SH", 4)
                oMenu.oApp.SO_DPI = CInt(oMenu.oApp.SO_NAME.Substring(4, nPos - 4))
                nPos2 = oMenu.oApp.SO_NAME.IndexOf("-SW", nPos + 4)
                oMenu.oApp.SO_SCREENHEIGHT = CInt(oMenu.oApp.SO_NAME.Substring(nPos + 3, nPos2 - (nPos + 3)))
                nPos = oMenu.oApp.SO_NAME.IndexOf(";", 4)
                oMenu.oApp.SO_SCREENWIDTH = CInt(oMenu.oApp.SO_NAME.Substring(nPos2 + 3, nPos - (nPos2 + 3)))

                oMenu.oApp.SO_NAME = oMenu.oApp.SO_NAME.Substring(nPos + 1)

                If oMenu.oApp.SO_NAME.Contains("DEVN:") Then
                    oMenu.oApp.SO_NAME = oMenu.oApp.SO_NAME.Substring(oMenu.oApp.SO_NAME.IndexOf("DEVN:") + 5)
                End If
            End If

            'Le stampanti di windows del client vengono ricevute successivamente dal client IS
            oMenu.oApp.SO_PRINTERS = ""

            ' Upper-cased only after the DPI block and any "DEVN:" marker have been removed, so
            ' the markers are matched with the case they arrive in.
            oMenu.oApp.SO_NAME = oMenu.oApp.SO_NAME.ToUpper

            oMenu.oApp.SO_IS_SMARTPHONE = bIsSmartPhone

            oMenu.oApp.SO_VERSION = strClientVersion
            oMenu.oApp.SO_IP = strSbcIp

            oMenu.oApp.SBS_VERSION = strServerVersion
            oMenu.oApp.SBS_IP = strServerIP
            oMenu.oApp.SBS_PORTA = nPorta
            oMenu.oApp.SBS_SESSION_ID = nSessionID
            oMenu.oApp.SBS_WEBDIR = strWebRootdir

            ' If InitEx fails with a message, that message is final. If it fails without one, a
            ' user name that begins with ".." carries a status code. For example, "..-1" yields
            ' "Operatore inesistente o Password non corretta" and "..3" yields the database
            ' message. An unlisted code adds an empty line and still returns False. PadRight keeps
            ' Substring from throwing on a name of fewer than two characters.
            If Not oMenu.InitEx(strM, Nothing) Then
                If strM <> "" Then
                    strErr = strErr & vbCrLf & strM
                    Return False
                End If

                If oApp.User.Nome.PadRight(2).Substring(0, 2) = ".." Then
                    strS = oApp.User.Nome.Substring(2)
                    If strS = "-1" Then
                        strM = "Operatore inesistente o Password non corretta"
                    ElseIf strS = "-2" Then
                        strM = "Operatore non abilitato"
                    ElseIf strS = "1" Then
                        strM = "Operatore non abilitato in quanto la Password risulta essere scaduta"
                    ElseIf strS = "3" Then
                        strM = "Operatore non abilitato ad operare sul database impostato, oppure database non selezionato"
                    End If
                    strErr = strErr & vbCrLf & strM
                    Return False
                End If
            Else
                ' On success any InitEx message is only appended as a warning. A name beginning
                ' "..2" means the password is about to expire: the prefix is stripped, so "..2ABC"
                ' becomes "ABC", and a warning is added.
                If strM <> "" Then
                    strErr = strErr & vbCrLf & strM
                End If

                If oApp.User.Nome.Length >= 3 Then
                    If oApp.User.Nome.Substring(0, 3) = "..2" Then
                        oApp.User.Nome = oApp.User.Nome.Substring(3)
                        strM = "Attenzione: la Password dell'operatore è in scadenza. Cambiarla il prima possibile"
                        strErr = strErr & vbCrLf & strM
                    End If
                End If
            End If

            ' Cleared because oMenu.Start reports only through this variable, and a leftover
            ' warning must not be taken as a start failure.
            strM = ""
            If Not oMenu.Start(strM) Then
                strErr = strErr & vbCrLf & strM
                Return False
            End If

            ' A non-empty message from SetAziendaDitta is only appended. Without a message, the
            ' company then active on oApp must equal field 7; otherwise the company is reported as
            ' missing on that database and Start fails.
            oMenu.SetAziendaDitta(aParams(6), aParams(7), strM)
            If strM = "" Then
                If oApp.Ditta <> aParams(7) Then
                    strM = strM & "Attenzione: ditta inesistente sul database '" & aParams(6) & "'"
                    strErr = strErr & vbCrLf & strM
                    Return False
                End If
            End If
            strErr = strErr & vbCrLf & strM

            ' Settings for the client. Any SO_TYPE other than exactly "WIN" gets touch input and a
            ' 1.4 character enlargement, including "WINTAB".
            oApp.oBusIS = Me
            oApp.StyleVisComboList = "0"
            oApp.StyleVisButtonZoom = "0"
            oApp.styleVisAutocomplete = -1
            If oApp.SO_TYPE <> "WIN" Then
                oApp.bTouchScreen = True
                oApp.InputMode = "TOUCH"
                oApp.BigCharResizeFactor = 1.4D
            Else
                oApp.bTouchScreen = False
                oApp.InputMode = "STD"
            End If

            ' Autocomplete defaults to 1 but can be overridden from the WinStyle setting. For
            ' example, "...|VIS_AUTO=0|..." gives 0. The value must be followed by another "|";
            ' otherwise the Substring length goes negative and Start fails through the catch.
            oApp.styleVisAutocomplete = 1
            strS = oMenu.GetSettingBus("WinStyle", ".", ".", "WinStyle", "", " ", "").Trim
            nPos = strS.IndexOf("|VIS_AUTO=")
            If nPos > -1 Then
                nPos += 10
                oApp.styleVisAutocomplete = CLN__STD.NTSCInt(strS.Substring(nPos, strS.IndexOf("|", nPos) - nPos))
            End If

            oApp.StyleAutocompleteRecent = "X"

            ' Both calls act on the whole process: Windows visual styles are switched off and the
            ' DevExpress default look-and-feel becomes flat for every form created afterwards.
            System.Windows.Forms.Application.VisualStyleState = Windows.Forms.VisualStyles.VisualStyleState.NoneEnabled
            UserLookAndFeel.Default.SetFlatStyle()

            Return True
        Catch ex As Exception
            ' The full exception text is appended after any earlier messages, so the caller sees
            ' every step that ran.
            strErr = strErr & vbCrLf & "Errore in Busnet->Start" & ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Disposes every tracked form, logging each one with "X" first, then ends the menu session
    ''' through Fine(False) and drops the menu and application references. Any exception ends the
    ''' sequence silently.
    ''' </summary>
    Public Sub Close()
        Try
            dtrForm = Nothing
            oCtrlFocused = Nothing

            ' Order is top level first and, within a level, newest first. An embedded form
            ' attached after its host shares the host's zorder with a higher prog, so it is
            ' disposed before the host.
            Dim aRow() As DataRow = dttForm.Select("", "zorder ASC, prog DESC")
            Dim i As Integer = 0

            Do While i < aRow.Length
                'Comunicare al client di chiudere oForm prima di disporsi delle risorse

                Call oMenu.SBSLog("X", CType(aRow(i).Item("frm"), FRM__CHIL).Name)
                CType(aRow(i).Item("frm"), FRM__CHIL).Dispose()
                ' The cell is cleared after Dispose so the row no longer holds the disposed
                ' instance.
                aRow(i).Item("frm") = Nothing

                i += 1
            Loop

            dttForm.Clear()
            dttForm = Nothing

            ' The menu is shut down only after the forms, because the loop above still logs
            ' through oMenu.
            If Not oMenu Is Nothing Then
                oMenu.Fine(False)
            End If
            oMenu = Nothing
            oApp = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes a "D" entry to the session log through the menu, if one exists. Errors are swallowed
    ''' so the caller's shutdown can go on.
    ''' </summary>
    Public Sub SbsLogClose()
        Try
            If Not oMenu Is Nothing Then
                oMenu.SBSLog("D", "")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hands a message-box or modal-form request to the SentToSockClient handler and waits for its
    ''' answer in strRespond. Only the answer "***CHIUDI***" gives False; any other answer,
    ''' including an unchanged or empty one, gives True.
    ''' </summary>
    Public Function SendMsgBoxOrModalFormClient(ByRef strRequest As String, ByRef strRespond As String) As Boolean
        Try
            RaiseEvent SentToSockClient(strRequest, strRespond)

            If strRespond = "***CHIUDI***" Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Pushes a newly opened form onto the top of the stack. Every existing row moves down one
    ''' level (zorder 0 and 1 become 1 and 2), and the new row enters at zorder 0 as top-level
    ''' (nparent 0). It then becomes dtrForm and receives the request text and the response built so
    ''' far.
    ''' </summary>
    Public Sub AddFormToDatatable(ByRef oFrm As FRM__CHIL, ByVal strRequest As String, ByRef strRespond As String, ByVal bModal As Boolean)
        Dim oRow As DataRow

        For Each oRow In dttForm.Rows
            oRow.Item("zorder") = CLN__STD.NTSCInt(oRow.Item("zorder")) + 1
        Next
        ' Values follow the column order name, id, zorder, frm, modal, nparent; prog is left to
        ' the auto-increment.
        dttForm.Rows.Add(oFrm.Name, oFrm.nIstance, 0, oFrm, bModal, 0)
        dttForm.AcceptChanges()
        ' After the increment, the new row is the only top-level row at zorder 0, so this select
        ' always finds it.
        dtrForm = dttForm.Select("zorder = 0 AND nparent = 0", "id DESC, prog ASC")(0)

        oFrm.IS_ChildRequest = strRequest
        oFrm.IS_ChildRespondSBAppend(Nothing, strRespond)

    End Sub

    ''' <summary>
    ''' Turns a form just pushed by AddFormToDatatable into an embedded form of the FRM__CHIL that
    ''' contains it. Levels above its own are moved back down to close the gap. The row then takes
    ''' the host's zorder and stores the host's prog as nparent, so top-level selects (nparent = 0)
    ''' skip it. Dtrform is not changed here.
    ''' </summary>
    Public Sub AttachFormToChildDatatable(ByRef oFrm As FRM__CHIL)
        Dim oRowFrm As DataRow
        Dim oRowFrmParent As DataRow
        Dim cFormParent As FRM__CHIL

        ' The form must already be tracked under its name and nIstance; otherwise the index 0
        ' throws.
        oRowFrm = Me.dttForm.Select("name = " & CStrSQL(oFrm.Name) & " AND id = " & oFrm.nIstance)(0)
        For Each oRow As DataRow In Me.dttForm.Select("zorder > " & oRowFrm.Item("zorder").ToString)
            oRow.Item("zorder") = CLN__STD.NTSCInt(oRow.Item("zorder")) - 1
        Next

        ' The form's Parent must be a control inside a tracked FRM__CHIL. FindForm climbs from
        ' that control to the host form.
        cFormParent = CType(oFrm.Parent.FindForm, FRM__CHIL)
        oRowFrmParent = dttForm.Select("name = " & CStrSQL(cFormParent.Name) & " AND id = " & cFormParent.nIstance)(0)
        oRowFrm.Item("nparent") = CLN__STD.NTSCInt(oRowFrmParent.Item("prog"))
        oRowFrm.Item("zorder") = CLN__STD.NTSCInt(oRowFrmParent.Item("zorder"))

        dttForm.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Brings the level nZorder to the top. Rows at or above the current form's level (zorder &lt;=
    ''' its value) are rotated: the matching ones go to 0 and the others move down by one. For
    ''' example, with the current form at 2, levels 0, 1, 2 become 1, 2, 0 and level 3 is untouched.
    ''' Nothing moves when the current form is already at 0.
    ''' </summary>
    Public Sub AggZorderOnTatatable(ByVal nZorder As Integer)
        Dim oRow As DataRow

        If CLN__STD.NTSCInt(dtrForm.Item("zorder")) <> 0 Then
            For Each oRow In dttForm.Select("zorder <= " & CLN__STD.NTSCInt(dtrForm.Item("zorder")), " zorder ASC")
                ' Embedded forms share their host's zorder, so they come to the top together with
                ' it.
                If CLN__STD.NTSCInt(oRow.Item("zorder")) = nZorder Then
                    oRow.Item("zorder") = 0
                Else
                    oRow.Item("zorder") = CLN__STD.NTSCInt(oRow.Item("zorder")) + 1
                End If
            Next
        End If

        dttForm.AcceptChanges()
    End Sub

    ''' <summary>
    ''' A form without a Parent is top-level. Its whole level, which includes its embedded forms, is
    ''' removed, higher levels close the gap, and dtrForm is cleared. An embedded form removes only
    ''' its own row. If rows remain, the top-level row at zorder 0 with the highest id becomes the
    ''' current form. The named row must exist, or the index 0 throws.
    ''' </summary>
    Public Sub RemoveFormFromDatatable(ByVal strFormName As String, ByVal nId As Integer)
        Dim oRow As DataRow
        Dim aRow As DataRow()
        Dim nZorder As Integer = -1
        Dim bRemoveChild As Boolean = False

        oRow = dttForm.Select("name = " & CStrSQL(strFormName) & " and id = " & nId)(0)
        If CType(oRow.Item("frm"), Form).Parent Is Nothing Then
            bRemoveChild = True
        End If

        nZorder = CInt(oRow.Item("zorder"))
        ' The focused control is dropped when its form is gone or has the same Name as the form
        ' being removed; another instance of that form name also clears it. GetSessionLayout then
        ' reports no stale LASTFOCUSED.
        If Not oCtrlFocused Is Nothing Then
            If oCtrlFocused.FindForm Is Nothing Then
                oCtrlFocused = Nothing
            ElseIf oCtrlFocused.FindForm.Name = CType(oRow.Item("frm"), Form).Name Then
                oCtrlFocused = Nothing
            End If
        End If


        If bRemoveChild Then
            ' Same-level rows are the removed form and the forms embedded in it. They are taken
            ' newest first.
            aRow = dttForm.Select("zorder = " & nZorder, "prog DESC")
            For Each oRow In aRow
                ' The frm reference is released before Delete; removing the row does not dispose
                ' the form itself.
                oRow.Item("frm") = Nothing
                oRow.Delete()
            Next
            dttForm.AcceptChanges()
            dtrForm = Nothing

            ' AcceptChanges has already purged the deleted rows, so only surviving rows are
            ' renumbered. Each level above the removed one moves down by one, for example 2 and 3
            ' become 1 and 2.
            For Each oRow In dttForm.Rows
                If CInt(oRow.Item("zorder")) > nZorder Then
                    oRow.Item("zorder") = CLN__STD.NTSCInt(oRow.Item("zorder")) - 1
                End If
            Next
        Else
            ' An embedded form leaves every zorder unchanged because its host keeps the level.
            oRow.Item("frm") = Nothing
            oRow.Delete()
        End If
        dttForm.AcceptChanges()

        If dttForm.Rows.Count > 0 Then
            ' The stack is expected to have a top-level form at zorder 0. If none is found, every
            ' level is lowered by one and the select is repeated.
            aRow = dttForm.Select("zorder = 0 AND nparent = 0", "id DESC, prog ASC")

            If aRow.Length = 0 Then
                'forzo il form precedente, anche se non dovesse essere il form iniziale (formgenerale)
                For Each oRow In dttForm.Rows
                    oRow.Item("zorder") = CLN__STD.NTSCInt(oRow.Item("zorder")) - 1
                Next

            End If
            dtrForm = dttForm.Select("zorder = 0 AND nparent = 0", "id DESC, prog ASC")(0)
        End If
    End Sub

    ''' <summary>
    ''' Collects the pending output of one form instance and resets its buffer, so each piece of
    ''' text is returned once. Returns an empty string if the form is not tracked or has nothing
    ''' pending.
    ''' </summary>
    Public Function GetMessageFromForm(ByVal strFormName As String, ByVal nInstid As Integer) As String
        Dim Ris As String = ""
        Dim oRow As DataRow

        For Each oRow In dttForm.Select("name = " & CStrSQL(strFormName) & " AND id = " & nInstid)
            If CType(oRow.Item("frm"), FRM__CHIL).IS_ChildRespondSBToString.Trim <> "" Then
                ' Several outputs are joined with "§", the same separator ProcessMessage uses
                ' between response parts.
                If Ris <> "" Then Ris = Ris & "§"
                Ris = Ris & CType(oRow.Item("frm"), FRM__CHIL).IS_ChildRespondSBToString
                CType(oRow.Item("frm"), FRM__CHIL).IS_ChildRespondSBReset()
            End If
        Next
        Return Ris
    End Function

    ''' <summary>
    ''' Returns an empty string while no current form is selected.
    ''' </summary>
    Public Function CurrentFormName() As String
        If dtrForm Is Nothing Then Return ""
        Return CType(dtrForm.Item("frm"), Form).Name
    End Function

    ''' <summary>
    ''' Rebuilds the whole screen for a client that reconnects. Top-level forms are walked from the
    ''' deepest level up to zorder 0, so the client stacks them in order. Only forms without a
    ''' Parent contribute, one layout per line, with bInRipresaSessione set while each layout is
    ''' produced.
    ''' </summary>
    Public Function GetSessionLayout(ByVal strRequest As String, ByRef strRespond As String) As Boolean
        Try
            Dim aRow As DataRow
            strRespond = ""
            oMenu.SBSLog("R", "")
            For Each aRow In dttForm.Select("nparent = 0", "zorder DESC, prog ASC")
                If CType(aRow.Item("frm"), FRM__CHIL).Parent Is Nothing Then
                    bInRipresaSessione = True
                    strRespond = strRespond & CType(aRow.Item("frm"), FRM__CHIL).IS_GetLayout & vbCrLf
                    bInRipresaSessione = False
                Else
                End If
            Next
            ' LASTFOCUSED is added only when at least one layout was produced. Its format is
            ' "LASTFOCUSED:" followed by the control name and "|".
            If Not oCtrlFocused Is Nothing And strRespond <> "" Then
                strRespond = strRespond & "LASTFOCUSED:" & oCtrlFocused.Name & "|" & vbCrLf
            End If

            Return True
        Catch ex As Exception
            ' Errors come back as text starting "9|". The function then ends without a Return, so
            ' the caller gets False.
            strRespond = "9|Errore in Busnet->GetSessionLayout " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Handles one client request and returns True with the answer in strRespond. "UI:" launches a
    ''' program, and DISCONNETTI, CAMBIA_SESSIONE_GETLAYOUT| and GPS_POSITION: are answered
    ''' directly. Any other text with a dot is parsed as form.id.control.event.value and dispatched
    ''' on the event name. Finally any new non-modal layout, the output of every form on the current
    ''' level and any chat message are appended, separated by "§".
    ''' </summary>
    Public Function ProcessMessage(ByVal strReq As String, ByRef strRespond As String) As Boolean
        Dim strCmd As String = strReq
        Dim nPos As Integer
        Dim bFormChanged As Boolean = False
        Dim strWork As String
        Dim strFormName As String = ""
        Dim strId As String = ""
        Dim strCtrl As String = ""
        Dim strEvt As String = ""
        Dim strVal As String = ""
        Dim oFrmSource As FRM__CHIL = Nothing
        Dim strOId As String = ""
        Dim nId As Integer
        Dim objCtrlParent As Object

        Try
            ' This local strParams hides the field of the same name; parameters parsed here never
            ' change the login string.
            Dim strParams As String
            Dim aName As String()
            Dim i As Integer
            Dim objV As Object
            Dim objFound As Object
            Dim nI2 As Integer

            strRespond = ""

            If strCmd.Trim = "" Then
                Return True
            End If

            ' The format is "UI:<library>.<form>[.] [ PARAM:<text>]". The parameter text is split
            ' off first, so " PARAM:" must not appear inside the program name.
            If strCmd.StartsWith("UI:") Then
                Dim strName As String()
                strParams = ""
                If strCmd.Contains(" PARAM:") Then
                    nPos = strCmd.IndexOf(" PARAM:")
                    strParams = strCmd.Substring(nPos + 7)
                    strCmd = strCmd.Substring(0, nPos)
                End If

                If oMenu Is Nothing Then
                    Return False
                End If

                ' A short form such as "UI:ABCD." resolves to a library found in oApp.Dir matching
                ' "BN*ABCD.DLL". With exactly one match, for example BNXXABCD.DLL, the command
                ' becomes "UI:BNXXABCD.FRMXXABCD". With none or several it stays short, the split
                ' below yields a single part, and the error path answers "9|".
                If strCmd.Substring(7, 1) = "." Then
                    strName = System.IO.Directory.GetFiles(oApp.Dir, "BN*" & strCmd.Substring(3, 4) & ".DLL", IO.SearchOption.TopDirectoryOnly)
                    If strName.Length = 1 Then
                        strName(0) = strName(0).Substring(0, strName(0).Length - 4)
                        ' Strips every folder in front of the file name, splitting on "\" only.
                        nPos = strName(0).IndexOf("\")
                        Do While nPos > -1
                            strName(0) = strName(0).Substring(nPos + 1)
                            nPos = strName(0).IndexOf("\")
                        Loop
                        strCmd = "UI:" & strName(0) & ".FRM" & strName(0).Substring(2)
                    End If
                End If

                If strCmd.EndsWith(".") Then
                    strCmd = strCmd.Substring(0, strCmd.Length - 1)
                End If

                ' On the "bussbs" and "bussbstest" profiles, a non-ADMIN user whose group starts
                ' with "SS" asking for the main menu is sent to "UI:BNSSASSI.FRMSSASSI" instead,
                ' and the startup program is cleared.
                If (oApp.Profilo.ToLower = "bussbs" Or oApp.Profilo.ToLower = "bussbstest") And strCmd = "UI:BN__MENU.FRM__MENU_X" And oApp.User.Nome.ToUpper <> "ADMIN" Then
                    If (oApp.User.Gruppo.ToUpper.StartsWith("SS")) Then
                        oApp.strProgrammaAvvio = ""
                        strCmd = "UI:BNSSASSI.FRMSSASSI"
                    End If
                End If

                strWork = ""
                nId = 0
                Dim bInidialized As Boolean = False
                ' The first part names the library and the second the form class. If RunChild
                ' fails, the reply is empty and still True; on success the code goes on to collect
                ' any pending layout below.
                aName = strCmd.Substring(3).Split("."c)
                If Not oMenu.RunChild("SytaVan", aName(1), strWork, oApp.Ditta, "", aName(0), Nothing, strParams, bInidialized, False, nId) Then
                    strRespond = ""
                    Return True
                End If
                If bInidialized Then
                Else
                End If
            ElseIf strCmd = "DISCONNETTI" Then
                ' The command text is echoed back unchanged as the whole response.
                strRespond = strCmd
                Return True
            ElseIf strCmd.StartsWith("CAMBIA_SESSIONE_GETLAYOUT|") Then
                GetSessionLayout("", strRespond)
                ' The layout is prefixed with "0|".
                strRespond = "0|" & strRespond
                Return True
            ElseIf strCmd.StartsWith("GPS_POSITION:") Then
                ' Everything after the 13-character "GPS_POSITION:" prefix is passed on unchanged,
                ' and the reply is "0|OK".
                oMenu.IS_UpdateGpsPosition(strCmd.Substring(13))
                strRespond = "0|OK"
                Return True
            ElseIf strCmd.ToUpper = "CONNESSION_LOST" Then
            ElseIf strCmd = ".C." Or strCmd.IndexOf(".") < 1 Then
                ' ".C." and any text without a dot after its first character produce no reply of
                ' their own. They still fall through to the pending-output collection at the end.
                strRespond = ""
            Else
                ' For "pre£FRMABC.1.txtCod.Leave.A.B", the form is "FRMABC" (text up to the last
                ' "£" dropped), the id is "1", the control "txtCod", the event "Leave" and the
                ' value "A.B". The value keeps its own dots. A command with fewer than four dots
                ' makes Substring throw and is answered with "9|".
                nPos = strCmd.IndexOf(".")
                strFormName = strCmd.Substring(0, nPos)
                If strFormName.Contains("£") Then
                    strFormName = strFormName.Substring(strFormName.LastIndexOf("£") + 1)
                End If
                strCmd = strCmd.Substring(nPos + 1)
                nPos = strCmd.IndexOf(".")
                strId = strCmd.Substring(0, nPos)
                strCmd = strCmd.Substring(nPos + 1)
                nPos = strCmd.IndexOf(".")
                strCtrl = strCmd.Substring(0, nPos)
                strCmd = strCmd.Substring(nPos + 1)
                nPos = strCmd.IndexOf(".")
                strEvt = strCmd.Substring(0, nPos)
                strCmd = strCmd.Substring(nPos + 1)
                strVal = strCmd

                ' An empty message-box answer is ignored with an empty response.
                If strEvt = "MsgBoxResp" And strVal = "" Then
                    strRespond = ""
                    Return True
                End If
                ' The addressed form becomes dtrForm. An unknown name and id gives an empty reply;
                ' if another form was current, dtrForm is also cleared. bFormChanged records a
                ' switch so the form's level can be brought to the top. A non-numeric id makes
                ' CInt throw.
                If dtrForm Is Nothing Then
                    If dttForm.Select("name = " & CStrSQL(strFormName) & " AND id = " & CInt(strId)).Length > 0 Then
                        dtrForm = dttForm.Select("name = " & CStrSQL(strFormName) & " AND id = " & CInt(strId))(0)
                    Else
                        strRespond = ""
                        Return True
                    End If
                    bFormChanged = True
                Else
                    If dtrForm.Item("name").ToString <> strFormName Or CInt(dtrForm.Item("id")) <> CInt(strId) Then
                        If dttForm.Select("name = " & CStrSQL(strFormName) & " AND id = " & CInt(strId)).Length > 0 Then
                            dtrForm = dttForm.Select("name = " & CStrSQL(strFormName) & " AND id = " & CInt(strId))(0)
                            bFormChanged = True
                        Else
                            dtrForm = Nothing
                            strRespond = ""
                            Return True
                        End If
                    End If
                End If
                oFrmSource = CType(dtrForm.Item("frm"), FRM__CHIL)
                nId = oFrmSource.nIstance
                ' Stores the event part of the command on the form and starts its response buffer
                ' from strRespond, which is still empty here.
                oFrmSource.IS_ChildRequest = strCmd
                oFrmSource.IS_ChildRespondSBReset()
                oFrmSource.IS_ChildRespondSBAppend(Nothing, strRespond)
                If bFormChanged Then
                    Call AggZorderOnTatatable(CLN__STD.NTSCInt(dtrForm.Item("zorder")))
                End If

                ' The target is the form itself when the control name equals the form name. For
                ' "container£control" the container is located first and the control is searched
                ' inside it, and strOId keeps "container£" for the MenuGetItems output. A lookup
                ' error is ignored only for Enter on a form that has a Manager; otherwise it
                ' reaches the outer handler.
                objV = Nothing
                If strCtrl = oFrmSource.Name Then
                    objV = oFrmSource
                Else
                    Try
                        nPos = strCtrl.IndexOf("£")
                        If nPos > -1 Then
                            objV = oFrmSource.NTSFindControlByName(oFrmSource, strCtrl.Substring(0, nPos), "*", True)
                            strOId = strCtrl.Substring(0, nPos) & "£"
                            objV = oFrmSource.NTSFindControlByName(CType(objV, Control), strCtrl.Substring(nPos + 1), strCtrl, True)
                        Else
                            objV = oFrmSource.NTSFindControlByName(oFrmSource, strCtrl, strCtrl, True)
                        End If
                    Catch ex As Exception
                        If Not oFrmSource.Manager Is Nothing And strEvt = "Enter" Then
                            objV = Nothing
                        Else
                            Throw ex
                        End If
                    End Try
                End If

                ' When no control is found, no event runs, but the form's buffered output is still
                ' returned below.
                If objV Is Nothing Then
                Else

                    Select Case strEvt
                        ' Zoom tries, in order: a tlbZoom toolbar button (inside the
                        ' container, named with or without its prefix); a public Zoom method
                        ' on the form; Zoom on every enclosing control whose type name starts
                        ' with sytavan.ntsxx, or with sytavan.fr when it has a parent, up to
                        ' the form (all of them, not just the nearest); and last the focused
                        ' grid column's or the text box's own Zoom. Errors while walking up
                        ' the parents are ignored.
                        Case "Zoom"
                            Dim bZoomInvoked As Boolean = False
                            ' Focus is moved to the target before any Zoom handler runs.
                            Call Me.SetCtrlFocus(CType(objV, Control))
                            objFound = Nothing
                            nI2 = strCtrl.IndexOf("£")
                            If nI2 > -1 Then
                                objCtrlParent = oFrmSource.NTSFindControlByName(oFrmSource, strCtrl.Substring(0, nI2), "*", True)
                                strOId = strCtrl.Substring(0, nI2) & "£"
                                objFound = oFrmSource.NTSFindControlByName(CType(objCtrlParent, Control), "tlbZoom", strCtrl.Substring(0, nI2 + 1) & "tlbZoom", True)
                                If objFound Is Nothing Then
                                    objFound = oFrmSource.NTSFindControlByName(CType(objCtrlParent, Control), strOId.Substring(0, strOId.Length - 1) & "tlbZoom", strCtrl.Substring(0, nI2 + 1) & "tlbZoom", True)
                                End If
                            Else
                                objFound = oFrmSource.NTSFindControlByName(oFrmSource, "tlbZoom", "tlbZoom", True)
                            End If
                            If Not objFound Is Nothing Then
                                CType(objFound, NTSBarButtonItem).IS_NTSClick()
                            Else
                                Dim oMethod As MethodInfo = oFrmSource.GetType.GetMethod("Zoom")
                                Dim objEs As Control
                                If Not oMethod Is Nothing Then
                                    bZoomInvoked = True
                                    oMethod.Invoke(oFrmSource, New Object() {})
                                Else
                                    Try
                                        objEs = CType(objV, Control).Parent
                                        Do While objEs.Name <> CType(oFrmSource, Control).Name
                                            If objEs.GetType.ToString.ToLower.StartsWith("sytavan.ntsxx") Or (objEs.GetType.ToString.ToLower.StartsWith("sytavan.fr") And Not objEs.Parent Is Nothing) Then
                                                oMethod = objEs.GetType.GetMethod("Zoom")
                                                If Not oMethod Is Nothing Then
                                                    bZoomInvoked = True
                                                    oMethod.Invoke(objEs, New Object() {})
                                                End If
                                            End If
                                            objEs = objEs.Parent
                                        Loop
                                    Catch ex As Exception
                                    End Try
                                    If Not bZoomInvoked Then
                                        If objV.GetType.ToString = "SytaVan.NTSGrid" Then
                                            CType(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedColumn, NTSGridColumn).Zoom()
                                        Else
                                            CType(objV, NTSTextBox).Zoom()
                                        End If
                                    End If
                                End If
                            End If
                        ' AltF2 calls Nuovo on a grid's focused column, or Apri(True) on a text
                        ' box; any other control type makes the cast throw.
                        Case "AltF2"
                            Call Me.SetCtrlFocus(CType(objV, Control))
                            If objV.GetType.ToString = "SytaVan.NTSGrid" Then
                                CType(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedColumn, NTSGridColumn).Nuovo()
                            Else
                                CType(objV, NTSTextBox).Apri(True)
                            End If
                        ' AltF3 calls Apri on a grid's focused column, or Apri(False) on a text
                        ' box.
                        Case "AltF3"
                            Call Me.SetCtrlFocus(CType(objV, Control))
                            If objV.GetType.ToString = "SytaVan.NTSGrid" Then
                                CType(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedColumn, NTSGridColumn).Apri()
                            Else
                                CType(objV, NTSTextBox).Apri(False)
                            End If
                        ' Dispatch uses the exact runtime type name; types not listed are ignored.
                        ' A label click may carry coordinates: ".12.5:30" loses its leading dots,
                        ' becomes "12.5:30", and the two halves are passed as "12,5" and "30"
                        ' after the dot-to-comma swap.
                        Case "Click"
                            Select Case objV.GetType.ToString
                                Case "SytaVan.NTSLabel"
                                    If strVal = "" Then
                                        CType(objV, NTSLabel).IS_NTSClick()
                                    Else
                                        strVal = strVal.TrimStart("."c)
                                        CType(objV, NTSLabel).IS_NTSClick(CLN__STD.NTSCInt(strVal.Split(":"c)(0).Replace(".", ",")), CLN__STD.NTSCInt(strVal.Split(":"c)(1).Replace(".", ",")))
                                    End If
                                Case "SytaVan.NTSButton"
                                    CType(objV, NTSButton).IS_NTSClick()
                                Case "SytaVan.NTSBarMenuItem"
                                    CType(objV, NTSBarMenuItem).IS_NTSClick()
                                Case "SytaVan.NTSBarSubItem"
                                    CType(objV, NTSBarSubItem).IS_NTSClick()
                                Case "SytaVan.NTSBarButtonItem"
                                    CType(objV, NTSBarButtonItem).IS_NTSClick()
                                Case "SytaVan.NTSTextBoxNum"
                                    CType(objV, NTSTextBoxNum).IS_NTSClick()
                                Case "SytaVan.NTSTextBoxStr"
                                    CType(objV, NTSTextBoxStr).IS_NTSClick()
                                Case "SytaVan.NTSTextBoxData"
                                    CType(objV, NTSTextBoxData).IS_NTSClick()
                                Case "SytaVan.NTSMemoBox"
                                    CType(objV, NTSMemoBox).IS_NTSClick()
                                Case "SytaVan.NTSPictureBox"
                                    CType(objV, NTSPictureBox).IS_NTSClick()
                                Case "SytaVan.NTSRichTextBox"
                                    CType(objV, NTSRichTextBox).IS_NTSClick()
                            End Select
                        ' Only grids react to a double click.
                        Case "DoubleClick"
                            If objV.GetType.ToString = "SytaVan.NTSGrid" Then
                                CType(objV, NTSGrid).IS_NTSDoubleClick()
                            End If
                        ' Bar items never become the focused control. A form deriving directly
                        ' from FRM__CHIL runs NTSEnter only once NTSActiveFirstOccured is set. A
                        ' form two levels below FRM__CHIL is recorded but gets no focus call.
                        ' Every other control is focused through SetCtrlFocus.
                        Case "Enter"
                            Select Case objV.GetType.ToString
                                Case "SytaVan.NTSBarMenuItem", "SytaVan.NTSBarSubItem", "SytaVan.NTSBarButtonItem"
                                Case Else
                                    oCtrlFocused = CType(objV, Control)
                                    If objV.GetType.BaseType.ToString = "SytaVan.FRM__CHIL" Then
                                        If CType(objV, FRM__CHIL).NTSActiveFirstOccured Then
                                            CType(objV, FRM__CHIL).NTSEnter()
                                        End If
                                    ElseIf objV.GetType.BaseType.BaseType.ToString = "SytaVan.FRM__CHIL" Then

                                    Else
                                        Call Me.SetCtrlFocus(CType(objV, Control))
                                    End If
                            End Select

                        ' The value is applied only if it differs from the current text and is not
                        ' "ç". The control is focused first and given IS_SimulateTextAsKeydown
                        ' before the text is set. IS_dttTextSend keeps one row per control name:
                        ' any previous row is deleted and a new one is added with the final text.
                        Case "Leave"
                            Select Case objV.GetType.ToString
                                Case "SytaVan.NTSTextBoxNum", "SytaVan.NTSTextBoxStr", "SytaVan.NTSTextBoxData"
                                    bInAggServerFromClient = True
                                    If CType(objV, NTSTextBox).Text <> strVal And strVal <> "ç" Then
                                        If Not CType(objV, NTSTextBox).ContainsFocus Then CType(objV, NTSTextBox).Focus()
                                        CType(objV, NTSTextBox).IS_SimulateTextAsKeydown()
                                        ' Barcode format is "*NTSBARCODE*<code>*NTSTESTO*<text>".
                                        ' For "*NTSBARCODE*123*NTSTESTO*ABC", the marker is found
                                        ' at 15, so IS_BarcodeRead = Substring(12,3) = "123" and
                                        ' the box gets Substring(25) = "ABC".
                                        If strVal.StartsWith("*NTSBARCODE*") Then
                                            Dim nIdxFinePerInfoExtra As Integer = strVal.IndexOf("*NTSTESTO*")
                                            oFrmSource.oApp.IS_BarcodeRead = strVal.Substring(12, nIdxFinePerInfoExtra - 12)
                                            CType(objV, NTSTextBox).Text = strVal.Substring(nIdxFinePerInfoExtra + 10)
                                        Else
                                            CType(objV, NTSTextBox).Text = strVal
                                        End If
                                        Dim aRowDelete() As DataRow = oFrmSource.IS_dttTextSend.Select("name = " & CStrSQL(CType(objV, Control).Name))
                                        If aRowDelete.Length > 0 Then
                                            aRowDelete(0).Delete()
                                        End If
                                        oFrmSource.IS_dttTextSend.Rows.Add(CType(objV, Control).Name, CType(objV, Control).Text)
                                        oFrmSource.IS_dttTextSend.AcceptChanges()
                                    End If
                                    bInAggServerFromClient = False
                                ' Memo boxes follow the same steps as text boxes but take the
                                ' value as is, with no barcode handling.
                                Case "SytaVan.NTSMemoBox"
                                    bInAggServerFromClient = True
                                    If CType(objV, NTSMemoBox).Text <> strVal And strVal <> "ç" Then
                                        If Not CType(objV, NTSMemoBox).ContainsFocus Then CType(objV, NTSMemoBox).Focus()
                                        CType(objV, NTSMemoBox).IS_SimulateTextAsKeydown()
                                        CType(objV, NTSMemoBox).Text = strVal
                                        Dim aRowDelete() As DataRow = oFrmSource.IS_dttTextSend.Select("name = " & CStrSQL(CType(objV, Control).Name))
                                        If aRowDelete.Length > 0 Then
                                            aRowDelete(0).Delete()
                                        End If
                                        oFrmSource.IS_dttTextSend.Rows.Add(CType(objV, Control).Name, CType(objV, Control).Text)
                                        oFrmSource.IS_dttTextSend.AcceptChanges()
                                    End If
                                    bInAggServerFromClient = False
                                ' Rich text boxes are updated without IS_SimulateTextAsKeydown.
                                Case "SytaVan.NTSRichTextBox"
                                    bInAggServerFromClient = True
                                    If CType(objV, NTSRichTextBox).Text <> strVal And strVal <> "ç" Then
                                        If Not CType(objV, NTSRichTextBox).ContainsFocus Then CType(objV, NTSRichTextBox).Focus()
                                        CType(objV, NTSRichTextBox).Text = strVal
                                        Dim aRowDelete() As DataRow = oFrmSource.IS_dttTextSend.Select("name = " & CStrSQL(CType(objV, Control).Name))
                                        If aRowDelete.Length > 0 Then
                                            aRowDelete(0).Delete()
                                        End If
                                        oFrmSource.IS_dttTextSend.Rows.Add(CType(objV, Control).Name, CType(objV, Control).Text)
                                        oFrmSource.IS_dttTextSend.AcceptChanges()
                                    End If
                                    bInAggServerFromClient = False
                            End Select
                        Case "SelectedIndexChanged"
                            Select Case objV.GetType.ToString
                                Case "SytaVan.NTSTabControl"
                                    ' A tab value may carry a "container£" prefix. The page whose
                                    ' name matches ignoring case is recorded as focused, and the
                                    ' stripped name goes to the tab control.
                                    If strVal.Contains("£") Then strVal = strVal.Substring(strVal.IndexOf("£") + 1)
                                    For Each oTp As XtraTabPage In CType(objV, NTSTabControl).TabPages
                                        If CType(oTp, Control).Name.ToUpper = strVal.ToUpper Then
                                            oCtrlFocused = oTp
                                            Exit For
                                        End If
                                    Next

                                    bInCambioTabpage = True
                                    CType(objV, NTSTabControl).IS_NTSSelectedIndexChanged(strVal)
                                    bInCambioTabpage = False
                                Case "SytaVan.NTSComboBox"
                                    ' The value is the display text. Only current rows are
                                    ' searched, and the first one whose DisplayMember matches sets
                                    ' NTSSelectedValueDB from its ValueMember. With no match the
                                    ' selection is left as it is.
                                    Dim oTable As DataTable = CType(objV, NTSComboBox).DataSource
                                    Dim aRows() As DataRow = oTable.Select("", "", DataViewRowState.CurrentRows)
                                    Dim r As Integer = 0
                                    Do While r < aRows.Length
                                        If aRows(r).Item(CType(objV, NTSComboBox).DisplayMember).ToString = strVal Then
                                            CType(objV, NTSComboBox).NTSSelectedValueDB = CLN__STD.NTSCStr(aRows(r).Item(CType(objV, NTSComboBox).ValueMember))
                                            Exit Do
                                        End If
                                        r += 1
                                    Loop
                            End Select
                        Case "CheckedChanged"
                            ' Any control other than a check box is handled as a radio button and
                            ' is forwarded only when it changes to True. The value must convert to
                            ' Boolean, as "True" or "False" do.
                            If objV.GetType.ToString = "SytaVan.NTSCheckBox" Then
                                CType(objV, NTSCheckBox).IS_NTSCheckedChanged(strVal)
                            Else
                                If CType(strVal, Boolean) <> CType(objV, NTSRadioButton).Checked And CType(strVal, Boolean) = True Then
                                    CType(objV, NTSRadioButton).IS_NTSCheckedChanged(strVal)
                                End If
                            End If
                        Case "ComboGetItems"
                            CType(objV, NTSComboBox).IS_NTSComboGetItems()
                        ' A picture box or button is replaced by its context menu. Each visible,
                        ' enabled entry adds "<prefix><item>§", "* " when pressed or checked, and
                        ' the caption without "&". That is followed by "§SUB|" for a sub-menu, or
                        ' by an optional " (shortcut)" on WIN/WINTAB and "§CMD|". For example,
                        ' checked item btnA with caption "&Apri" gives "btnA§* Apri§CMD|".
                        ' Captions "imposta stampante", "stampa" and "guida" are listed only when
                        ' SO_TYPE starts with "WIN".
                        Case "MenuGetItems"
                            Dim strMnuItms As String = ""
                            If objV.GetType.ToString = "SytaVan.NTSPictureBox" Then
                                objV = CType(objV, NTSPictureBox).NTSContextMenu
                            End If
                            If objV.GetType.ToString = "SytaVan.NTSButton" Then
                                objV = CType(objV, NTSButton).NTSContextMenu
                            End If

                            For Each oMnuItm As BarItemLink In CType(objV, NTSBarSubItem).ItemLinks
                                If ((oMnuItm.Caption.ToLower <> "imposta stampante" AndAlso oMnuItm.Caption.ToLower <> "stampa" AndAlso oMnuItm.Caption.ToLower <> "guida") Or oApp.SO_TYPE.StartsWith("WIN")) AndAlso oMnuItm.Visible AndAlso oMnuItm.Enabled Then
                                    strMnuItms = strMnuItms & strOId & oMnuItm.Item.Name & "§"
                                    If CType(oMnuItm.Item, Object).ToString = "SytaVan.NTSBarButtonItem" Then
                                        If CType(oMnuItm.Item, NTSBarButtonItem).Down Then strMnuItms = strMnuItms & "* "
                                    End If
                                    If CType(oMnuItm.Item, Object).ToString = "SytaVan.NTSBarMenuItem" Then
                                        If CType(oMnuItm.Item, NTSBarMenuItem).Checked Then strMnuItms = strMnuItms & "* "
                                    End If
                                    strMnuItms = strMnuItms & oMnuItm.Caption.Replace("&", "")
                                    If oMnuItm.GetType.ToString.IndexOf("BarSubItemLink") > -1 Then
                                        strMnuItms = strMnuItms & "§SUB" & "|"
                                    Else
                                        If oApp.SO_TYPE = "WIN" Or oApp.SO_TYPE = "WINTAB" Then
                                            If CLN__STD.NTSCStr(oMnuItm.ShortCutDisplayText).Trim <> "(none)" And CLN__STD.NTSCStr(oMnuItm.ShortCutDisplayText).Trim <> "" Then
                                                strMnuItms = strMnuItms & " (" & CLN__STD.NTSCStr(oMnuItm.ShortCutDisplayText) & ")"
                                            End If
                                        End If
                                        strMnuItms = strMnuItms & "§CMD|"
                                    End If
                                End If
                            Next
                            oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, NTSBarSubItem).Name & "|MENUITEMS|" & strMnuItms)

                        Case "GetTreeViewNode"

                            ' Runs the form's tree node-changed handler for this tree with no
                            ' event arguments, so the node data is written to the response buffer.
                            oFrmSource.IS_NTSUIcontrol_NTSTreeView_NodeChanged(CType(objV, NTSTreeView), Nothing)

                        Case "GetGridData"
                            ' Runs the form's grid list-changed handler on the grid's data source,
                            ' so the grid data is written to the response buffer.
                            oFrmSource.IS_NTSUIcontrol_NTSGrid_DataSourceListChanged(CType(objV, NTSGrid).DataSource, Nothing)

                        Case "FocusedRowChanged"
                            bInAggServerFromClient = True

                            ' The grid may refuse or adjust the requested row. When the resulting
                            ' handle differs, "CURRENTCELL|<row>:<column>" is sent back. For
                            ' example, asking for 10 and landing on 9 returns row 9 with the
                            ' focused column's name.
                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedRowHandle = CLN__STD.NTSCInt(strVal)

                            If CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedRowHandle <> CLN__STD.NTSCInt(strVal) Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, NTSGrid).Name & "|CURRENTCELL|" & CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedRowHandle & ":")
                                If Not CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedColumn Is Nothing Then
                                    oFrmSource.IS_ChildRespondSBAppend(Nothing, CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedColumn.Name)
                                End If
                            End If

                            Me.SetCtrlFocus(CType(objV, Control))
                            bInAggServerFromClient = False

                        Case "FocusedColumnChanged"
                            bInAggServerFromClient = True

                            ' The value is a column name, optionally with a "container£" prefix.
                            If strVal.Contains("£") Then strVal = strVal.Substring(strVal.IndexOf("£") + 1)
                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedColumn = CType(CType(objV, NTSGrid).DefaultView, NTSGridView).Columns(strVal)
                            Me.SetCtrlFocus(CType(objV, Control))

                            bInAggServerFromClient = False

                        ' The value is "row.column.value", and the value itself may contain
                        ' dots. Example: "3.pre£qta.1.5" gives row 3, column "qta" and value
                        ' "1.5". The conversion follows the type and repository of the column
                        ' named in the message.
                        Case "CellValueChanged"
                            bInAggServerFromClient = True

                            Dim nPosRow As Integer = 0
                            Dim nposCol As Integer = 0
                            Dim strColKey As String
                            nPosRow = strVal.IndexOf(".")
                            nposCol = strVal.IndexOf(".", (nPosRow + 1))
                            Dim nRow As Integer = CLN__STD.NTSCInt(strVal.Substring(0, nPosRow))
                            strColKey = strVal.Substring(nPosRow + 1, nposCol - (nPosRow + 1))
                            If strColKey.Contains("£") Then strColKey = strColKey.Substring(strColKey.IndexOf("£") + 1)

                            strVal = strVal.Substring(nposCol + 1)
                            Dim oCol As NTSGridColumn = CType(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).Columns(strColKey), NTSGridColumn)

                            ' Check columns ("C") map "S", in any case, to the repository's
                            ' checked value and anything else to the unchecked value.
                            Select Case oCol.NTSTipoColonna
                                Case "C"
                                    If strVal.ToUpper = "S" Then
                                        strVal = oCol.NTSRepositoryItemCheck.ValueChecked.ToString
                                    Else
                                        strVal = oCol.NTSRepositoryItemCheck.ValueUnchecked.ToString
                                    End If
                                    CType(CType(objV, NTSGrid).DefaultView, NTSGridView).SetRowCellValue(nRow, strColKey, strVal)
                                ' Lookup columns ("B") turn the display text into its value. The
                                ' first row whose DisplayMember (default "val") equals the text
                                ' supplies the ValueMember (default "cod"). With no match the cell
                                ' is left unchanged; if the lookup table lacks the display column,
                                ' the raw text is stored.
                                Case "B"
                                    Dim strFld As String = CType(oCol.NTSRepositoryComboBox, RepositoryItemLookUpEditBase).ValueMember
                                    If strFld.Trim = "" Then strFld = "cod"
                                    Dim strFld2 As String = CType(oCol.NTSRepositoryComboBox, RepositoryItemLookUpEditBase).DisplayMember
                                    If strFld2.Trim = "" Then strFld2 = "val"
                                    If CType(CType(oCol.NTSRepositoryComboBox, RepositoryItemLookUpEditBase).DataSource, DataTable).Columns.Contains(strFld2) Then
                                        For Each oRowSearch As DataRow In CType(CType(oCol.NTSRepositoryComboBox, RepositoryItemLookUpEditBase).DataSource, DataTable).Rows
                                            If NTSCStr(oRowSearch(strFld2)) = strVal Then
                                                CType(CType(objV, NTSGrid).DefaultView, NTSGridView).SetRowCellValue(nRow, strColKey, oRowSearch(strFld))
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        CType(CType(objV, NTSGrid).DefaultView, NTSGridView).SetRowCellValue(nRow, strColKey, strVal)
                                    End If
                                Case "M"
                                    CType(CType(objV, NTSGrid).DefaultView, NTSGridView).SetRowCellValue(nRow, strColKey, strVal)
                                ' Other column types run the text through a temporary editor of
                                ' the column's text repository, seeded with the current cell
                                ' value. Barcode values are split as for text boxes, NTSValidating
                                ' is applied, and the editor's resulting text is written before
                                ' the editor is disposed.
                                Case Else
                                    CType(CType(objV, NTSGrid).DefaultView, NTSGridView).ShowEditor()
                                    Dim oEditor As BaseEdit = oCol.NTSRepositoryItemText.CreateEditor
                                    oEditor.EditValue = CLN__STD.NTSCStr(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).GetRowCellValue(nRow, strColKey))
                                    If strVal.StartsWith("*NTSBARCODE*") Then
                                        Dim nIdxFinePerInfoExtra As Integer = strVal.IndexOf("*NTSTESTO*")
                                        oFrmSource.oApp.IS_BarcodeRead = strVal.Substring(12, nIdxFinePerInfoExtra - 12)
                                        oEditor.Text = strVal.Substring(nIdxFinePerInfoExtra + 10)
                                    Else
                                        oEditor.Text = strVal
                                    End If
                                    oCol.NTSRepositoryItemText.NTSValidating(oEditor)

                                    CType(CType(objV, NTSGrid).DefaultView, NTSGridView).SetRowCellValue(nRow, strColKey, oEditor.Text)
                                    oEditor.Dispose()
                                    oEditor = Nothing
                            End Select
                            bInAggServerFromClient = False

                        Case "ColComboGetItems"
                            If strVal.Contains("£") Then strVal = strVal.Substring(strVal.IndexOf("£") + 1)

                            ' Loads the combo items of the named grid column, after any
                            ' "container£" prefix is removed.
                            CType(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).Columns(strVal), NTSGridColumn).IS_NTSComboGetItems()

                        ' The grid must be bound through a BindingSource over a DataTable. The
                        ' new-row flags are True only while the row is added. Afterwards the
                        ' new row gets the focus at its place under the grid's own filter and
                        ' sort, and is marked Added if left Unchanged.
                        Case "GridNewRow"

                            bInGridNewRow = True

                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).IS_bInGridNewRow = True
                            Dim oTb As DataTable = CType(CType(CType(objV, NTSGrid).DataSource, BindingSource).DataSource, DataTable)
                            Dim oNewRow As DataRow = oTb.NewRow
                            oTb.Rows.Add(oNewRow)

                            bInGridNewRow = False


                            'Flag di funzionamento su newrow
                            Dim aRw() As DataRow = oTb.Select(CType(objV, NTSGrid).IS_BindingSourceFilter, CType(objV, NTSGrid).IS_BindingSourceSort)
                            ' Array.IndexOf gives -1 when the grid's filter excludes the new row,
                            ' so no row is focused.
                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedRowHandle = Array.IndexOf(aRw, oNewRow)
                            If oNewRow.RowState = DataRowState.Unchanged Then oNewRow.SetAdded()

                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).IS_bInGridNewRow = False
                            Me.SetCtrlFocus(CType(objV, Control))
                        Case "GridColWidth"

                            ' The value is "column:width". For example, "pre£qta:80" sets column
                            ' "qta" to 80 and flags it as resized.
                            Dim aDef As String() = strVal.Split(":"c)

                            If aDef(0).Contains("£") Then aDef(0) = aDef(0).Substring(aDef(0).IndexOf("£") + 1)
                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).Columns(aDef(0)).Width = CLN__STD.NTSCInt(aDef(1))
                            CType(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).Columns(aDef(0)), NTSGridColumn).bSizeWidthChanged = True

                        Case "GriRowHeight"
                            ' The first ":" part of the value, after any "£" prefix, is used as
                            ' the row height of the whole view.
                            Dim aDef As String() = strVal.Split(":"c)
                            If aDef(0).Contains("£") Then aDef(0) = aDef(0).Substring(aDef(0).IndexOf("£") + 1)
                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).RowHeight = CLN__STD.NTSCInt(aDef(0))
                        Case "GridColumnSort"
                            ' The sort description is passed to the view unchanged.
                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).IS_ColumnSort = strVal
                        Case "GridConfig"
                            CType(CType(objV, NTSGrid).DefaultView, NTSGridView).ConfiguraGriglia(oFrmSource)

                        Case "ListBoxSelectedIndexChanged"
                            bInAggServerFromClient = True
                            ' The value lists selected indexes wrapped in colons. For ":0:3:" on
                            ' five items, 0 and 3 are selected and 1, 2, 4 are cleared. Without
                            ' the outer colons ("0:3"), ":0:" is not found, so item 0 is
                            ' deselected again.
                            Dim aSels As String() = strVal.Split(":"c)
                            With CType(objV, NTSListBox)
                                For i = 0 To aSels.Length - 1
                                    If aSels(i) = "" Then Continue For
                                    .SetSelected(CInt(aSels(i)), True)
                                Next
                                For i = 0 To .ItemCount - 1
                                    If strVal.Contains(":" & i.ToString & ":") Then Continue For
                                    .SetSelected(i, False)
                                Next
                            End With
                            bInAggServerFromClient = False
                        Case "TreeViewAfterSelect"
                            ' The value is "key?parent", so a "?" is required. Nodes are found by
                            ' key at every depth, with a "§"-prefixed key as fallback on trMenu.
                            ' The node whose IS_GetNodeName equals "key?parent" is selected and
                            ' remembered; if several match, the last one wins.
                            Dim aDef As String() = strVal.Split("?"c)
                            'Entry Standard
                            Dim aNode() As TreeNode = CType(objV, NTSTreeView).Nodes.Find(aDef(0), True)
                            If aNode.Length = 0 AndAlso CType(objV, NTSTreeView).Name = "trMenu" Then
                                'Gestione menu personalizzato
                                aNode = CType(objV, NTSTreeView).Nodes.Find("§" & aDef(0), True)
                            End If
                            Dim i1 As Integer
                            For i1 = 0 To aNode.Length - 1
                                If CType(objV, NTSTreeView).IS_GetNodeName(aNode(i1)) = aDef(0) & "?" & aDef(1) Then
                                    CType(objV, NTSTreeView).SelectedNode = aNode(i1)
                                    CType(objV, NTSTreeView).IS_strLastNodeFocus = CType(objV, NTSTreeView).IS_GetNodeName(CType(objV, NTSTreeView).SelectedNode)
                                End If
                            Next
                        ' The value is the node name (IS_GetNodeName, "key?parentç") then
                        ' "?button"; a root may leave out its empty parent part ("key?button").
                        ' An empty key clears the selection, and an unrecognised button name
                        ' leaves MouseButtons.None. The click handler then runs with whichever
                        ' node is selected.
                        Case "TreeViewNodeMouseClick"
                            Dim aDef As String() = strVal.Split("?"c)
                            Dim strBottone As String = aDef(aDef.Length - 1)
                            ' For "N1?P1ç?Left" the button is "Left" and the name compared is
                            ' "N1?P1ç". For "N1?Left" the parent part is blanked, so the name
                            ' compared is "N1?".
                            If aDef.Length = 2 Then aDef(1) = ""
                            If aDef(0) = "" Then
                                CType(objV, NTSTreeView).SelectedNode = Nothing
                            Else
                                Dim aNode() As TreeNode = CType(objV, NTSTreeView).Nodes.Find(aDef(0), True)
                                Dim i2 As Integer
                                For i2 = 0 To aNode.Length - 1
                                    If CType(objV, NTSTreeView).IS_GetNodeName(aNode(i2)) = aDef(0) & "?" & aDef(1) Then
                                        CType(objV, NTSTreeView).SelectedNode = aNode(i2)
                                        CType(objV, NTSTreeView).IS_strLastNodeFocus = CType(objV, NTSTreeView).IS_GetNodeName(CType(objV, NTSTreeView).SelectedNode)
                                    End If
                                Next
                            End If
                            Dim mb As MouseButtons

                            Select Case strBottone
                                Case "Left"
                                    mb = Windows.Forms.MouseButtons.Left
                                Case "Right"
                                    mb = Windows.Forms.MouseButtons.Right
                                Case "Middle"
                                    mb = Windows.Forms.MouseButtons.Middle
                                Case "None"
                                    mb = Windows.Forms.MouseButtons.None
                                Case "XButton1"
                                    mb = Windows.Forms.MouseButtons.XButton1
                                Case "XButton2"
                                    mb = Windows.Forms.MouseButtons.XButton2
                            End Select
                            CType(objV, NTSTreeView).IS_NTSOnMouseClick(CType(objV, NTSTreeView).SelectedNode, mb)

                        Case "CTRL_TreeView_AfterExpand"
                            Dim aDef As String() = strVal.Split("?"c)
                            ' Only the first node found by key is expanded; an unknown key does
                            ' nothing. If the node stays collapsed or has no children, the form's
                            ' collapse handler is called with that node.
                            Dim aNode() As TreeNode = CType(objV, NTSTreeView).Nodes.Find(aDef(0), True)

                            If aNode.Length > 0 Then

                                aNode(0).Expand()

                                ' Under Mono a leaf too reports IsExpanded after Expand
                                If aNode(0).IsExpanded = False OrElse aNode(0).Nodes.Count = 0 Then
                                    'Non sono riuscito ad espandere
                                    'Provo a recuperare i dati
                                    oFrmSource.IS_NTSUIcontrol_NTSTreeView_AfterCollapse(objV, New System.Windows.Forms.TreeViewEventArgs(aNode(0)))
                                End If
                            End If

                        Case "GetImage"
                            ' Replies with "<prefix><name>|IMAGE|<encoded image>". The image
                            ' source depends on the type: a button's Image, the Tag of the three
                            ' NTSXX types, a picture box's Image, a panel's BackgroundImage, the
                            ' tree's ImageList entry at the index given in the value, or a bar
                            ' item's Glyph. Any other type is cast to NTSBarSubItem.
                            If objV.GetType.ToString = "SytaVan.NTSButton" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSButton).Image))
                            ElseIf objV.GetType.ToString = "SytaVan.NTSXXCRUS" Or objV.GetType.ToString = "SytaVan.NTSXXCHAR" Or objV.GetType.ToString = "SytaVan.NTSXXPIVT" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(CType(objV, Control).Tag, Image)))
                            ElseIf objV.GetType.ToString = "SytaVan.NTSPictureBox" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSPictureBox).Image))
                            ElseIf objV.GetType.ToString = "SytaVan.NTSPanel" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSPanel).BackgroundImage))
                            ElseIf objV.GetType.ToString = "SytaVan.NTSTreeView" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSTreeView).ImageList.Images(CLN__STD.NTSCInt(strVal))))
                            ElseIf objV.GetType.ToString = "SytaVan.NTSBarButtonItem" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, NTSBarButtonItem).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSBarButtonItem).Glyph))
                            Else
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, NTSBarSubItem).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSBarSubItem).Glyph))
                            End If
                        Case "GetImage_On"
                            ' The checked picture of a check box or radio button is returned;
                            ' other types produce no output.
                            If objV.GetType.ToString = "SytaVan.NTSCheckBox" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSCheckBox).Properties.PictureChecked))
                            End If
                            If objV.GetType.ToString = "SytaVan.NTSRadioButton" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSRadioButton).Properties.PictureChecked))
                            End If
                        Case "GetImage_Off"
                            ' The unchecked picture of a check box or radio button is returned;
                            ' other types produce no output.
                            If objV.GetType.ToString = "SytaVan.NTSCheckBox" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSCheckBox).Properties.PictureUnchecked))
                            End If
                            If objV.GetType.ToString = "SytaVan.NTSRadioButton" Then
                                oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objV, NTSRadioButton).Properties.PictureUnchecked))
                            End If
                        Case "Autocomplete"
                            oFrmSource.IS_ShowAutocomplete(CType(objV, Control), strVal)
                        Case "SendKey"
                            If Not objV Is Nothing Then
                                ' Only "VBENTER|" values are handled. On a grid, the editor is
                                ' opened and Enter is sent. On a text box, the saved
                                ' IS_dttTextSend row is dropped and the text after the 8-character
                                ' prefix is used without CRLF, so "VBENTER|ABC" + CRLF gives
                                ' "ABC". Barcodes are split as in Leave, then ValidaLastControl
                                ' runs before Enter is sent.
                                If strVal.StartsWith("VBENTER|") Then
                                    If objV.GetType.ToString = "SytaVan.NTSGrid" Then
                                        CType(CType(objV, NTSGrid).DefaultView, NTSGridView).ShowEditor()
                                        CType(CType(objV, NTSGrid).DefaultView, NTSGridView).ActiveEditor.SendKey(New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter))
                                    Else
                                        Dim aRowDelete() As DataRow = oFrmSource.IS_dttTextSend.Select("name = " & CStrSQL(CType(objV, NTSTextBox).Name))
                                        If aRowDelete.Length > 0 Then
                                            aRowDelete(0).Delete()
                                            oFrmSource.IS_dttTextSend.AcceptChanges()
                                        End If
                                        strVal = strVal.Substring(8).Replace(vbCrLf, "")
                                        If strVal.StartsWith("*NTSBARCODE*") Then
                                            Dim nIdxFinePerInfoExtra As Integer = strVal.IndexOf("*NTSTESTO*")
                                            oFrmSource.oApp.IS_BarcodeRead = strVal.Substring(12, nIdxFinePerInfoExtra - 12)
                                            CType(objV, NTSTextBox).Text = strVal.Substring(nIdxFinePerInfoExtra + 10)
                                        Else
                                            CType(objV, NTSTextBox).Text = strVal
                                        End If
                                        oFrmSource.ValidaLastControl()
                                        CType(objV, NTSTextBox).SendKey(New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter))
                                    End If
                                End If
                            End If
                        Case "GetGriCk_On"
                            ' Returns the grid's checked-cell image.
                            oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).imgCkon))
                        Case "GetGriCk_Off"
                            ' Returns the grid's unchecked-cell image.
                            oFrmSource.IS_ChildRespondSBAppend(oFrmSource, oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).imgCkoff))
                        Case "Upload"
                            oFrmSource.IS_UploadFile(strVal)
                        Case "SizeChanged"
                            Dim aRowWork() As DataRow
                            ' The value is "height;width", for example "600;800". It applies only
                            ' when both are positive and at least one differs. A panel also stores
                            ' the value in its IS_dttSizeSend row. A form resizes its IS_PNFORM
                            ' panel instead, if present: with Top at 40 that panel gets height 560
                            ' and width 800.
                            Dim aDef As String() = strVal.Split(";"c)
                            If (CType(objV, Control).Height <> CLN__STD.NTSCInt(aDef(0)) Or CType(objV, Control).Width <> CLN__STD.NTSCInt(aDef(1))) And CLN__STD.NTSCInt(aDef(0)) > 0 And CLN__STD.NTSCInt(aDef(1)) > 0 Then
                                If objV.GetType.ToString = "SytaVan.NTSPanel" Then
                                    aRowWork = oFrmSource.IS_dttSizeSend.Select("name = " & CStrSQL(oFrmSource.IS_GetCtrlNamePrefix(objV) & CType(objV, Control).Name))
                                    If aRowWork.Length > 0 Then aRowWork(0).Item("size") = strVal
                                End If
                                If TypeOf (objV) Is FRM__CHIL Then
                                    If Not objV.controls("IS_PNFORM") Is Nothing Then objV = objV.controls("IS_PNFORM")
                                End If
                                If CType(objV, Control).Name = "IS_PNFORM" Then
                                    CType(objV, Control).Height = CLN__STD.NTSCInt(aDef(0)) - CType(objV, Control).Top
                                Else
                                    CType(objV, Control).Height = CLN__STD.NTSCInt(aDef(0))
                                End If
                                CType(objV, Control).Width = CLN__STD.NTSCInt(aDef(1))
                            End If

                        Case "SMARTART_GetMenu"
                            oFrmSource.IS_GetSmartArtMenus()
                        Case "SMARTART_GetImages"
                            oFrmSource.IS_GetSmartArtImages()
                        Case "SMARTART_Image"
                            ' Searches only the direct controls of the form's popup; the first
                            ' control whose name equals the value sends its Label image prefixed
                            ' "SMARTART_".
                            For Each objCtrlImg As Control In oFrmSource.frmPopup.Controls
                                'Utilizza controlli lbl_ETICHETTA
                                If objCtrlImg.Name = strVal Then
                                    oFrmSource.IS_ChildRespondSBAppend(oFrmSource, "SMARTART_" & objCtrlImg.Name & "|IMAGE|" & oFrmSource.IS_ImageToString(CType(objCtrlImg, Label).Image))
                                    Exit For
                                End If
                            Next
                        Case "SMARTART_Run"
                            ' On a grid, values ending "_NEW" or "_OPEN" send Alt+F2 or Alt+F3 to
                            ' the opened editor. On a text box, only the exact values "_NEW" and
                            ' "_OPEN" do. For "_MENU:", the dttSmartArt row index is read from 13
                            ' characters after the start of "_MENU:": "X_MENU:abcdefg5" gives "5".
                            ' That row's Program, Name and Param go to SmartArtRun.
                            If objV.GetType.ToString = "SytaVan.NTSGrid" Then
                                CType(CType(objV, NTSGrid).DefaultView, NTSGridView).ShowEditor()
                                If strVal.EndsWith("_NEW") Then
                                    CType(CType(objV, NTSGrid).DefaultView, NTSGridView).ActiveEditor.SendKey(New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Alt Or Windows.Forms.Keys.F2))
                                End If
                                If strVal.EndsWith("_OPEN") Then
                                    CType(CType(objV, NTSGrid).DefaultView, NTSGridView).ActiveEditor.SendKey(New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Alt Or Windows.Forms.Keys.F3))
                                End If
                                If strVal.EndsWith("_RECENTS") Then
                                End If
                                If strVal.Contains("_MENU:") Then
                                    With oFrmSource.dttSmartArt.Rows(CLN__STD.NTSCInt(strVal.Substring(strVal.IndexOf("_MENU:") + 13)))
                                        oFrmSource.SmartArtRun(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).FocusedColumn, CLN__STD.NTSCStr(CType(CType(objV, NTSGrid).DefaultView, NTSGridView).EditingValue), .Item("Program").ToString, .Item("Name").ToString, .Item("Param").ToString, "")
                                    End With
                                End If
                            Else
                                Select Case strVal
                                    Case "_NEW"
                                        CType(objV, NTSTextBox).SendKey(New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Alt Or Windows.Forms.Keys.F2))
                                    Case "_OPEN"
                                        CType(objV, NTSTextBox).SendKey(New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Alt Or Windows.Forms.Keys.F3))
                                    Case "_RECENTS"
                                End Select
                                If strVal.Contains("_MENU:") Then
                                    With oFrmSource.dttSmartArt.Rows(CLN__STD.NTSCInt(strVal.Substring(strVal.IndexOf("_MENU:") + 13)))
                                        oFrmSource.SmartArtRun(objV, CType(objV, NTSTextBox).Text, .Item("Program").ToString, .Item("Name").ToString, .Item("Param").ToString, "")
                                    End With
                                End If
                            End If

                        Case "Printers"
                            If Not oFrmSource Is Nothing Then
                                ' The client's printer list is stored as received, then the
                                ' printer thread is started so the list is picked up.
                                oFrmSource.oApp.SO_PRINTERS = strVal
                                oFrmSource.oMenu.oCrpe.StartThreadGetPrinters()
                            End If
                    End Select

                End If

                ' The addressed form's buffer is moved into the response and reset, so the level
                ' scan below does not send it twice.
                strRespond = strRespond & oFrmSource.IS_ChildRespondSBToString

                If oFrmSource.IS_ChildRespondSBToString.Contains("|FORM|CLOSE|") Then
                End If
                oFrmSource.IS_ChildRespondSBReset()
            End If


            ' A layout prepared for a new non-modal form is sent once and then cleared. This
            ' includes the layout produced by a "UI:" launch.
            If oMenu.strLayoutNewChildNoModal <> "" Then
                If strRespond <> "" Then strRespond = strRespond & "§"
                strRespond = strRespond & oMenu.strLayoutNewChildNoModal
                oMenu.strLayoutNewChildNoModal = ""
            End If

            'Vale solo per il form attivo
            If Not dtrForm Is Nothing Then
                ' Every form on the current level contributes its pending output, each part
                ' separated by "§". That covers the host and its embedded forms, and each buffer
                ' is reset after it is read.
                For Each oRow As DataRow In dttForm.Select("zorder = " & CLN__STD.NTSCInt(dtrForm.Item("zorder")))
                    If CType(oRow.Item("frm"), FRM__CHIL).IS_ChildRespondSBToString.Trim <> "" Then
                        If strRespond <> "" Then strRespond = strRespond & "§"
                        strRespond = strRespond & CType(oRow.Item("frm"), FRM__CHIL).IS_ChildRespondSBToString
                        CType(oRow.Item("frm"), FRM__CHIL).IS_ChildRespondSBReset()
                    End If
                Next
            End If

            ' Pending chat text is sent once with a "MSGCHAT:" prefix, then cleared.
            If oMenu.strIS_MsgChat.Trim <> "" Then
                If strRespond <> "" Then strRespond = strRespond & "§"
                strRespond = strRespond & "MSGCHAT:" & oMenu.strIS_MsgChat
                oMenu.strIS_MsgChat = ""
            End If

            Return True
        Catch ex As Exception
            ' The function ends without a Return here, so the caller gets False together with the
            ' "9|" text.
            strRespond = "9|Errore in Busnet->ProcessMessage:" & ex.ToString
        Finally
            oFrmSource = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns dtrForm's form if set, otherwise the top-level form at zorder 0 with the highest id.
    ''' Returns Nothing only when no forms are tracked.
    ''' </summary>
    Public Function GetCurrentForm() As FRM__CHIL
        If Not dtrForm Is Nothing Then
            Return CType(dtrForm.Item("frm"), FRM__CHIL)
        ElseIf dttForm.Rows.Count > 0 Then
            Return CType(dttForm.Select("zorder = 0 AND nparent = 0", "id DESC, prog ASC")(0).Item("frm"), FRM__CHIL)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The control is recorded as focused even if SetFocus has no effect. Reading Handle
    ''' creates the window handle if it does not exist yet. Select makes the control the active
    ''' one of its form, which raises Enter, Leave and the validation where the host's SetFocus
    ''' does not (Mono). A grid also gets focus on its default view.
    ''' </summary>
    Public Sub SetCtrlFocus(ByRef oCtrl As Control)
        oCtrlFocused = oCtrl
        SetFocus(oCtrl.Handle)
        SetFocus(oCtrl.Handle)
        oCtrl.Select()
        If oCtrl.GetType.ToString = "SytaVan.NTSGrid" Then
            CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).Focus()
            CType(CType(oCtrl, NTSGrid).DefaultView, NTSGridView).Focus()
        End If
    End Sub

    ''' <summary>
    ''' Next free instance number for a form name: the highest tracked id plus one, or 1 when none
    ''' is open. For example, ids 1 and 3 give 4.
    ''' </summary>
    Public Function GetInstanceIdFormDialog(ByVal strFormName As String) As Integer
        Dim Ris As Integer = 1
        Dim aRow() As DataRow

        aRow = dttForm.Select("name = " & CStrSQL(strFormName), "id DESC")
        If aRow.Length > 0 Then
            Ris = NTSCInt(aRow(0).Item("id")) + 1
        End If
        Return Ris
    End Function

    Public Sub WriteErrorLog(ByVal strErrore As String)
    End Sub

    ''' <summary>
    ''' MsgBoxErr, MsgBoxInfo, MsgBoxExclamation and InputBoxNew read the current row directly
    ''' and need a current form. The question variants go through GetCurrentForm and its fallback.
    ''' </summary>
    Public Sub MsgBoxErr(ByVal strErrore As String)
        Dim oFrm As FRM__CHIL = CType(Me.dtrForm.Item("frm"), FRM__CHIL)
        oFrm.IS_MSGBOX_P(strErrore, 0)
    End Sub

    Public Sub MsgBoxInfo(ByVal strErrore As String)
        Dim oFrm As FRM__CHIL = CType(Me.dtrForm.Item("frm"), FRM__CHIL)
        oFrm.IS_MSGBOX_P(strErrore, 1)
    End Sub

    Public Sub MsgBoxExclamation(ByVal strErrore As String)
        Dim oFrm As FRM__CHIL = CType(Me.dtrForm.Item("frm"), FRM__CHIL)
        oFrm.IS_MSGBOX_P(strErrore, 1)
    End Sub

    ''' <summary>
    ''' Any answer other than "YES", including an empty one, is treated as No.
    ''' </summary>
    Public Function MsgBoxInfoYesNo_DefYes(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 2)
        If strRis = "YES" Then Return Windows.Forms.DialogResult.Yes
        Return System.Windows.Forms.DialogResult.No
    End Function

    Public Function MsgBoxInfoYesNo_DefNo(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 3)
        If strRis = "YES" Then Return Windows.Forms.DialogResult.Yes
        Return System.Windows.Forms.DialogResult.No
    End Function

    ''' <summary>
    ''' "YES" and "NO" map directly; any other answer is treated as Cancel.
    ''' </summary>
    Public Function MsgBoxInfoYesNoCancel_DefYes(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 4)
        If strRis = "YES" Then Return Windows.Forms.DialogResult.Yes
        If strRis = "NO" Then Return Windows.Forms.DialogResult.No
        Return System.Windows.Forms.DialogResult.Cancel
    End Function

    Public Function MsgBoxInfoYesNoCancel_DefNo(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 5)
        If strRis = "YES" Then Return Windows.Forms.DialogResult.Yes
        If strRis = "NO" Then Return Windows.Forms.DialogResult.No
        Return System.Windows.Forms.DialogResult.Cancel
    End Function

    Public Function MsgBoxInfoYesNoCancel_DefCancel(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 6)
        If strRis = "YES" Then Return Windows.Forms.DialogResult.Yes
        If strRis = "NO" Then Return Windows.Forms.DialogResult.No
        Return System.Windows.Forms.DialogResult.Cancel
    End Function

    ''' <summary>
    ''' Only "OK" counts as OK; anything else is Cancel.
    ''' </summary>
    Public Function MsgBoxInfoOkCancel_DefOk(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 7)
        If strRis = "OK" Then Return Windows.Forms.DialogResult.OK
        Return System.Windows.Forms.DialogResult.Cancel
    End Function

    Public Function MsgBoxInfoOkCancel_DefCancel(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 8)
        If strRis = "OK" Then Return Windows.Forms.DialogResult.OK
        Return System.Windows.Forms.DialogResult.Cancel
    End Function

    ''' <summary>
    ''' Only "RETRY" counts as Retry; anything else is Cancel.
    ''' </summary>
    Public Function MsgBoxInfoRetrayCancel_DefRetray(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 9)
        If strRis = "RETRY" Then Return Windows.Forms.DialogResult.Retry
        Return System.Windows.Forms.DialogResult.Cancel
    End Function

    Public Function MsgBoxInfoRetrayCancel_DefCancel(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 10)
        If strRis = "RETRY" Then Return Windows.Forms.DialogResult.Retry
        Return System.Windows.Forms.DialogResult.Cancel
    End Function

    ''' <summary>
    ''' "ABORT" and "RETRY" map directly; any other answer is treated as Ignore.
    ''' </summary>
    Public Function MsgBoxInfoAbortRetryIgnore_DefAbort(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 11)
        If strRis = "ABORT" Then Return Windows.Forms.DialogResult.Abort
        If strRis = "RETRY" Then Return Windows.Forms.DialogResult.Retry
        Return System.Windows.Forms.DialogResult.Ignore
    End Function

    Public Function MsgBoxInfoAbortRetryIgnore_DefIgnore(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 12)
        If strRis = "ABORT" Then Return Windows.Forms.DialogResult.Abort
        If strRis = "RETRY" Then Return Windows.Forms.DialogResult.Retry
        Return System.Windows.Forms.DialogResult.Ignore
    End Function

    Public Function MsgBoxInfoAbortRetryIgnore_DefRetray(ByVal strErrore As String) As System.Windows.Forms.DialogResult
        Dim strRis As String = GetCurrentForm.IS_MSGBOX_P(strErrore, 13)
        If strRis = "ABORT" Then Return Windows.Forms.DialogResult.Abort
        If strRis = "RETRY" Then Return Windows.Forms.DialogResult.Retry
        Return System.Windows.Forms.DialogResult.Ignore
    End Function

    ''' <summary>
    ''' Input prompts return the client's text unchanged. This overload fixes type "S" with no
    ''' masking; the next fixes type "S" with the given mask.
    ''' </summary>
    Public Function InputBoxNew(ByVal strPrompt As String, ByVal strDefault As String) As String
        Dim oFrm As FRM__CHIL = CType(Me.dtrForm.Item("frm"), FRM__CHIL)
        Return oFrm.IS_MSGBOX_P(strPrompt, -1, strDefault, "S", False)
    End Function

    Public Function InputBoxNew(ByVal strPrompt As String, ByVal strDefault As String, ByVal bMask As Boolean) As String
        Dim oFrm As FRM__CHIL = CType(Me.dtrForm.Item("frm"), FRM__CHIL)
        Return oFrm.IS_MSGBOX_P(strPrompt, -1, strDefault, "S", bMask)
    End Function

    Public Function InputBoxNew(ByVal strPrompt As String, ByVal strDefault As String, ByVal strTipo As String, ByVal bMask As Boolean) As String
        Dim oFrm As FRM__CHIL = CType(Me.dtrForm.Item("frm"), FRM__CHIL)
        Return oFrm.IS_MSGBOX_P(strPrompt, -1, strDefault, strTipo, bMask)
    End Function

    ''' <summary>
    ''' Writes an "S" entry to the session log when a menu exists. Unlike SbsLogClose it has no
    ''' error handler, so a logging failure reaches the caller.
    ''' </summary>
    Public Sub LogSessionLost()
        If Not oMenu Is Nothing Then
            oMenu.SBSLog("S", "")
        Else
        End If
    End Sub

End Class
