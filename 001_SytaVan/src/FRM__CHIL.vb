' Holds the shared state and lifetime handling of a DevExpress child form: Win32 menu and message
' constants with user32 imports, appearance and autocomplete settings, macro-recording flags and
' web-server-mode buffers. NTSZOOM builds the zoom helper on first read and caches it in oCleCzoo.
' NTSCallStandardZoom picks the control to zoom, prepares a fast-zoom value through a CLE__PATB
' object and calls the control's own Zoom. Dispose works in a fixed order: it raises
' bInFormDispose, clears data bindings, unhooks form events, releases the owned helper forms and
' tables, detaches remote-event handlers and only then disposes the base form.
Imports System.Runtime.InteropServices
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    Public dtStart As Date
    Public dtStartMenu As Date

    ''' <summary>
    ''' Standard Win32 values: SC_CLOSE is the system-menu Close command and WM_SYSCOMMAND is the
    ''' message that carries such commands.
    ''' </summary>
    Public Const SC_CLOSE As Integer = &HF060

    Public Const WM_SYSCOMMAND As Integer = &H112

    ''' <summary>
    ''' MF_BYPOSITION makes InsertMenu and RemoveMenu read their position argument as a zero-based
    ''' index instead of a command id. MF_SEPARATOR adds a divider and MF_STRING, being zero, a text
    ''' item, so the flags are combined with Or.
    ''' </summary>
    Public Const MF_SEPARATOR As Integer = &H800

    Public Const MF_BYPOSITION As Integer = &H400

    Public Const MF_STRING As Integer = &H0

    ''' <summary>
    ''' Consecutive command ids 1000 to 1009, one per custom menu entry. They lie well below the SC_
    ''' range, so they cannot be confused with system commands such as SC_CLOSE.
    ''' </summary>
    Public Const IDM_ARROTOLA As Integer = 1000

    Public Const IDM_GREG As Integer = 1001

    Public Const IDM_EDITING As Integer = 1002

    Public Const IDM_HELP As Integer = 1003

    Public Const IDM_UICF As Integer = 1004

    Public Const IDM_VERFILE As Integer = 1005

    Public Const IDM_SHOWDATATABLE As Integer = 1006

    Public Const IDM_SHOWQUERY As Integer = 1007

    Public Const IDM_SHOWMENU As Integer = 1008

    Public Const IDM_SHOWKEYBOARD As Integer = 1009

    Public Const WM_RUNCHILDVB6 As Integer = &H3FD

    Public SHOW_LIKE_XX As Boolean

    Private bArrotolato As Integer

    Private oFrmBorderStyleTmp As FormBorderStyle

    Private nHeight As Integer

    Private szMinSize As System.Drawing.Size

    ''' <summary>
    ''' Owned helper forms. Dispose disposes both, and NTSZOOM hides frmAuto whenever it is visible.
    ''' </summary>
    Public frmPopup As BNTXTPOP

    Public frmAuto As FRM__AUTO

    Public strHelpContext As String

    Public GRIAGG_Running As Boolean

    ''' <summary>
    ''' With bRevert False this returns the handle of the window's system menu so it can be edited.
    ''' Passing True restores the default menu instead.
    ''' </summary>
    <DllImport("user32.dll")> Private Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr

    End Function

    <DllImport("user32.dll")> Private Shared Function InsertMenu(ByVal hMenu As IntPtr, ByVal wPosition As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpNewItem As String) As Boolean

    End Function

    <DllImport("user32.dll")> Private Shared Function GetMenuItemCount(ByVal hMenu As IntPtr) As Integer

    End Function

    <DllImport("user32.dll")> Private Shared Function RemoveMenu(ByVal hMenu As IntPtr, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    End Function

    <DllImport("user32.dll", CallingConvention:=CallingConvention.StdCall, SetLastError:=True, CharSet:=CharSet.Unicode)> Public Shared Function SetForegroundWindow(ByVal handle As IntPtr) As Boolean

    End Function

    ''' <summary>
    ''' lParam is ByRef, so the native side receives a pointer to the IntPtr variable rather than
    ''' its value.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As IntPtr) As IntPtr

    End Function

    ''' <summary>
    ''' Sets keyboard focus directly through Win32, outside WinForms focus handling, and returns the
    ''' handle that had focus before.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SetFocus(ByVal hwnd As IntPtr) As IntPtr

    End Function

    ''' <summary>
    ''' Folds several raw type codes into one letter: "6" or "D" read as "A", and "£" or "4" read as
    ''' "N". Any code that is not listed, including the initial empty string, comes back unchanged.
    ''' The setter stores the raw value, so a read can differ from what was written.
    ''' </summary>
    Public Property NTSGetDataAutocompletamentoTipork() As String
        Get
            Select Case NTSGetDataAutocompletamento_Tipork
                Case "A", "D", "1", "6"
                    Return "A"
                Case "C", "5"
                    Return "C"
                Case "N", "£", "2", "4"
                    Return "N"
                Case "S", "P"
                    Return "S"
                Case "Q", "!"
                    Return "Q"
                Case "L", "K"
                    Return "L"
                Case "J", "("
                    Return "J"
            End Select
            Return NTSGetDataAutocompletamento_Tipork
        End Get
        Set(value As String)
            NTSGetDataAutocompletamento_Tipork = value
        End Set
    End Property

    ''' <summary>
    ''' Hides the grid and keeps it in oGridToDestroy instead of disposing it here. The field holds
    ''' a single control, so only the last grid passed is retained.
    ''' </summary>
    Friend Sub DestroyGrid(ByRef oGrid As Control)
        oGrid.Visible = False
        Me.oGridToDestroy = oGrid
        oGrid.Refresh()
        Return
    End Sub

    ''' <summary>
    ''' Read-only view of bInFormLoad, so outside code can tell whether the form is still loading.
    ''' </summary>
    Public ReadOnly Property NTSInFormLoad() As Boolean
        Get
            Return Me.bInFormLoad
        End Get
    End Property

    ''' <summary>
    ''' Creates the zoom helper through CLN__STD.NTSIstanziaDll on first read, initializes it with
    ''' oMenu and oScript, and caches it so later reads return the same instance. A visible
    ''' autocomplete form is hidden on every read, even when the cached instance is returned. Any
    ''' exception raised during creation or initialization is logged through GestError, and the
    ''' property then returns Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public ReadOnly Property NTSZOOM() As CLE__CZOO
        Get
            Dim strErr As String = ""
            Dim oTmp As Object = Nothing
            Try
                If Not frmAuto Is Nothing AndAlso frmAuto.Visible Then frmAuto.Hide()
                If Not oCleCzoo Is Nothing Then Return oCleCzoo
                ' Success is reported by the return value, the instance arrives in oTmp and the
                ' failure text arrives in strErr.
                If Not CLN__STD.NTSIstanziaDll(oApp.ServerDir, oApp.NetDir, "BN__CHIL", "BE__CZOO", oTmp, strErr, False, "", "") Then
                    oApp.MsgBoxErr(oApp.Tr(Me, 127983104483906250, "ERRORE in fase di creazione CZOO:" & vbCrLf & "|" & strErr & "|"))
                End If
                oCleCzoo = CType(oTmp, CLE__CZOO)
                oCleCzoo.Init(oMenu, oScript)
                Return oCleCzoo
            Catch ex As Exception
                strErr = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Opens the zoom for the control chosen by NTSFindControlForZoom and does nothing if there is
    ''' none or it is disabled. Controls are told apart by a substring of the type name, so any type
    ''' whose name contains NTSTextBox or NTSGrid takes that branch. Other controls get no zoom but
    ''' still receive focus.
    ''' </summary>
    Public Sub NTSCallStandardZoom()
        Dim oPatb As New CLE__PATB
        Dim ctrlZoom As Control = Nothing
        Dim grvZoom As NTSGridView
        Dim strValue As String
        Dim strErr As String
        Try
            ctrlZoom = NTSFindControlForZoom()
            If ctrlZoom Is Nothing Then Return
            If Not ctrlZoom.Enabled Then Return

            If ctrlZoom.GetType.ToString.IndexOf("NTSTextBox") > -1 Then
                SetFastZoom(CType(ctrlZoom, NTSTextBox).Text, oPatb)
                CType(ctrlZoom, NTSTextBox).Zoom()
            ElseIf ctrlZoom.GetType.ToString.IndexOf("NTSGrid") > -1 Then
                grvZoom = CType(CType(ctrlZoom, NTSGrid).DefaultView, NTSGridView)
                ' Read-only columns and columns whose NTSProgZoom is "__" are excluded. The method
                ' returns before focus is moved.
                If grvZoom.FocusedColumn.ReadOnly Then Return
                If CType(grvZoom.FocusedColumn, NTSGridColumn).NTSProgZoom = "__" Then Return
                strValue = CLN__STD.NTSCStr(grvZoom.EditingValue)
                SetFastZoom(strValue, oPatb)
                ' When SetFastZoom sets oPatb.bFlag1, the prepared value replaces the cell's
                ' editing value before the column zoom runs.
                If oPatb.bFlag1 Then grvZoom.EditingValue = strValue
                CType(grvZoom.FocusedColumn, NTSGridColumn).Zoom()
            End If

            ' Focus returns to the zoomed control afterwards. When CLN__STD.IsBis is true, native
            ' SetFocus is also called twice on its handle.
            ctrlZoom.Focus()
            If CLN__STD.IsBis() Then
                SetFocus(ctrlZoom.Handle)
                SetFocus(ctrlZoom.Handle)
            End If
        Catch ex As Exception
            strErr = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
    End Sub

    ''' <summary>
    ''' bInFormDispose stays raised for the whole teardown, and data bindings are cleared before any
    ''' field is released.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        bInFormDispose = True
        NTSFormClearDataBinding(Me)

        ' All form-level handlers are detached first, so no event can reach fields that are partly
        ' disposed.
        RemoveHandler Me.KeyDown, AddressOf FRM__CHIL_KeyDown
        RemoveHandler Me.KeyUp, AddressOf FRM__CHIL_KeyUp
        RemoveHandler Me.Click, AddressOf FRM__CHIL_Click
        RemoveHandler Me.MouseDown, AddressOf FRM__CHIL_MouseDown
        RemoveHandler Me.FormClosing, AddressOf FRM__CHIL_FormClosing
        RemoveHandler Me.Load, AddressOf FRM__CHIL_Load
        RemoveHandler Me.DragDrop, AddressOf FRM__CHIL_DragDrop
        RemoveHandler Me.DragEnter, AddressOf FRM__CHIL_DragEnter
        RemoveHandler Me.Activated, AddressOf FRM__CHIL_Activated
        RemoveHandler Me.Shown, AddressOf FRM__CHIL_Shown
        RemoveHandler Me.Deactivate, AddressOf FRM__CHIL_Deactivated
        RemoveHandler Me.Resize, AddressOf FRM__CHIL_Resize
        RemoveHandler Me.Move, AddressOf FRM__CHIL_Move

        Dim bTrovato As Boolean
        Dim oValue As Object
        Dim tpField As System.Type
        Dim i As Integer
        Dim oCleBasn As CLE__BASN

        If Not ctlDrag Is Nothing Then
            ctlDrag.Dispose()
            ctlDrag = Nothing
        End If
        ' Errors from disposing the validation textbox are swallowed so the teardown continues.
        If Not edValidate Is Nothing Then
            Try
                edValidate.Dispose()
            Catch ex As Exception
            End Try
            edValidate = Nothing
        End If
        If Not frmPopup Is Nothing Then
            frmPopup.Dispose()
            frmPopup = Nothing
        End If
        If Not frmAuto Is Nothing Then
            frmAuto.Dispose()
            frmAuto = Nothing
        End If
        oCleCzoo = Nothing
        ' The grid layout tables are only emptied of rows; the DataTable objects themselves stay
        ' in place.
        dttGctl.Clear()
        dttGctlRestore.Clear()
        If Not frmControls Is Nothing Then
            frmControls.Dispose()
            frmControls = Nothing
        End If

        ' Removes the GestisciEventiEntity subscriptions on the menu and on its communication
        ' object. RemoveHandler for a handler that is not attached does nothing, so the repeated
        ' removals cannot fail.
        If Not oMenu Is Nothing Then
            If Not oMenu.oCleComm Is Nothing Then
                RemoveHandler CType(oMenu.oCleComm, CLE__BASN).RemoteEvent, AddressOf GestisciEventiEntity
                RemoveHandler oMenu.RemoteEvent, AddressOf GestisciEventiEntity
            End If
            RemoveHandler oMenu.RemoteEvent, AddressOf GestisciEventiEntity
            RemoveHandler oMenu.RemoteEvent, AddressOf GestisciEventiEntity
        End If

        ' Scans the form's public fields for the first value whose runtime type, or one of its
        ' next two base types (i runs 0 to 2), has a name containing CLE__BASN. That object is
        ' unhooked from GestisciEventiEntity and disposed only when the form is not modal. The
        ' scan stops at the first match, and errors reading any field are ignored.
        Try
            bTrovato = False
            For Each fiField As System.Reflection.FieldInfo In Me.GetType.GetFields()
                Try
                    oValue = fiField.GetValue(Me)
                    If oValue Is Nothing Then Continue For
                    tpField = oValue.GetType
                    For i = 0 To 2
                        If tpField.ToString.Contains("CLE__BASN") Then
                            oCleBasn = CType(oValue, CLE__BASN)
                            RemoveHandler oCleBasn.RemoteEvent, AddressOf GestisciEventiEntity
                            If Not bModal Then oCleBasn.Dispose()
                            oCleBasn = Nothing
                            bTrovato = True
                            Exit For
                        End If
                        tpField = tpField.BaseType
                        If tpField Is Nothing Then Exit For
                    Next
                    If bTrovato Then Exit For
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        ' The pnFastVis panel is expected to hold its close button at index 0 and its undo button
        ' at index 1. Their handlers are removed and both buttons are disposed before the panel.
        For Each ctrl As Control In Me.Controls
            If ctrl.Name = "pnFastVis" Then
                RemoveHandler ctrl.Controls(0).Click, AddressOf GestConfig_CmdFastVisClose_Click
                RemoveHandler ctrl.Controls(1).Click, AddressOf GestConfig_CmdFastVisUndo_Click
                ctrl.Controls(1).Dispose()
                ctrl.Controls(0).Dispose()
                ctrl.Tag = Nothing
                ctrl.Dispose()
                Exit For
            End If
        Next

        oScript = Nothing
        If Not oApp Is Nothing Then
            ' Applies to restricted start mode, when this non-modal form, other than FRM__HLDI and
            ' FRM__SCOP, is the startup program. The names are compared case-insensitively after
            ' their first two characters. The menu is then told to finish and Dispose returns
            ' here, skipping the remaining cleanup and the base Dispose.
            If oApp.AvvioRestrict AndAlso strClasse <> "FRM__HLDI" And strClasse <> "FRM__SCOP" And Not bModal And oApp.strProgrammaAvvio <> "" AndAlso oApp.strProgrammaAvvio.Substring(2).ToUpper = strNomeFile.Substring(2).ToUpper Then
                Try
                    oMenu.Fine(True)
                    Return
                Catch ex As Exception
                End Try
            End If
        End If
        oMenu = Nothing

        ' The web-server-mode panels, label and combo are disposed one by one with each error
        ' swallowed. Each field is cleared even if its disposal failed.
        If Not IS_PNTOOLBAR Is Nothing Then
            Try
                IS_PNTOOLBAR.Dispose()
            Catch ex As Exception
            End Try
        End If
        IS_PNTOOLBAR = Nothing
        If Not IS_CBCAPTION Is Nothing Then
            Try
                RemoveHandler IS_CBCAPTION.SelectedValueChanged, AddressOf IS_CBCAPTION_SelectedValueChanged
                IS_CBCAPTION.Dispose()
            Catch ex As Exception
            End Try
        End If
        IS_CBCAPTION = Nothing
        If Not IS_LBCAPTION Is Nothing Then
            Try
                IS_LBCAPTION.Dispose()
            Catch ex As Exception
            End Try
        End If
        IS_LBCAPTION = Nothing
        If Not IS_PNFORM Is Nothing Then
            Try
                IS_PNFORM.Dispose()
            Catch ex As Exception
            End Try
        End If
        IS_PNFORM = Nothing

        ' components is disposed only on explicit disposal, following the standard pattern. Errors
        ' from the base Dispose are swallowed, and oApp is cleared last.
        If disposing AndAlso Not components Is Nothing Then components.Dispose()
        Try
            MyBase.Dispose(disposing)
        Catch ex As Exception
            Dim nDummy As Integer = 0
        End Try
        oApp = Nothing
        bInFormDispose = False
    End Sub

    Public Event ActivatedFirst As ActivatedFirstEventHandler

    Private bActiveFirst As Boolean
    Private bTraduciControlli As Boolean
    Private bKeyPres As Boolean
    Private strDittaCorrente As String

    ''' <summary>
    ''' Application context used for translation, error logging and the start-mode check in Dispose.
    ''' </summary>
    Public oApp As CLE__APP

    ''' <summary>
    ''' Menu object whose RemoteEvent, and that of its oCleComm, are unhooked in Dispose.
    ''' </summary>
    Public oMenu As CLE__MENU

    Public nIstance As Integer

    Public strNomeFile As String
    Private strServer As String
    Private strClasse As String
    Public strVerFile As String 'versione file EXE
    Private strTipoDoc As String

    '*** ATTENZIONE: DataTable per gestire il c.s.m del grid conviene metterli nel Chil!
    '*** e non nei Grid!
    Friend dttGctl As DataTable
    ''' <summary>
    ''' Companion to dttGctl; Dispose clears both tables but does not dispose them.
    ''' </summary>
    Friend dttGctlRestore As DataTable

    '*** ATTENZIONE: PROPRIETA' PER PERMETTERE IL DRAG DEI CONTROLLI
    Private ctlDrag As Control

    Protected Friend bInEditingForm As Boolean
    Private formColor As System.Drawing.Color

    Private strCtlDragParents As String
    Private bDragOnlyResize As Boolean

    Private frmControls As FRMCTLEXT

    Private bEnterComeTab As Boolean

    Private bKeyDownEnterNotEmulateTabNow As Boolean
    Private bKeyUpF1Disable As Boolean

    Private ctlLastFocused As Control

    Public bRemoting As Boolean

    Public strRemoteServer As String

    Public strRemotePort As String

    Public oScript As INT__SCRIPT

    Private components As System.ComponentModel.Container

    Public Manager As NTSBarManager

    Public rgbRichiesto As Color

    Public rgbReadOnly As Color

    Public rgbCampoCorrente As Color

    Public rgbRigaCorrente As Color

    Public strVisButtonZoom As String

    Public nVisAutocomplete As Integer

    Public bVisComboList As Boolean

    Public strAutocompleteRecent As String

#Region " Variabili temporanee piu' riciclabili "

    ''' <summary>
    ''' Owned textbox that Dispose disposes with any error ignored.
    ''' </summary>
    Private edValidate As System.Windows.Forms.TextBox

    Private grvLocal As System.Collections.ArrayList

    Public grvTotal As System.Collections.ArrayList

    Private arDisable As System.Collections.ArrayList

    ''' <summary>
    ''' Holds the grid handed to DestroyGrid, which hides it but does not dispose it.
    ''' </summary>
    Private oGridToDestroy As Control

#End Region

#Region " Dichiarazioni che vengono utilizzate per la registrazione delle macro "

    Private strMacro As String

    Private strMacroLastControlFocus As String 'Control con il focus

    Private bRecMacro As Boolean

    Private bRunMacro As Boolean

    Private nMacroLastCharProcess As Integer 'Luogo in cui ci si è fermati con l'elaborazione

    Private bMacroPause As Boolean

#End Region

    ''' <summary>
    ''' Cache behind NTSZOOM. Dispose resets it, so a later read would create a new helper.
    ''' </summary>
    Private oCleCzoo As CLE__CZOO

    Private NTSFormFocused As Boolean

    Public bPreload As Boolean

    Private bNoRecordUiconf As Boolean

    Private bInFormLoad As Boolean

    Private bInFormClosing As Boolean

    ''' <summary>
    ''' Set at the start of Dispose and reset at its normal end.
    ''' </summary>
    Private bInFormDispose As Boolean

    '*** ATTENZIONE: SE DEVI IMPOSTARE LE REGOLE PER IL CONTROLLO SOLO CON I COMMANDI MA
    ' NON CON UN SCRIPTING DA CLIENTE, bGctlApplicaRegole DEVE STARE A VERO
    Private bGctlApplicaRegole As Boolean

    '*** ATTENZIONE: CERCA DI UTILIZZARE QUESTA PROPRIETA' FacciataGctlhScriptGctlTypeRK CHE E' PIU' GEN.
    Public GCTL_DISPONI_CONTROLLI_PER_TIPORK As Boolean

    Private bFirstGCTLSetRoules As Boolean

    ''' <summary>
    ''' When True, Dispose unhooks the CLE__BASN field it finds without disposing it, and the
    ''' startup-program shortcut is not taken.
    ''' </summary>
    Private bModal As Boolean

    Private nTabIndexMax As Integer

    Friend dttTabIndex As System.Data.DataTable

    Public bTouchModeManual As Boolean

    Private bBeginEndInit As Boolean

    Public bInvFastVis As Boolean

    Private strMeTextBase As String

    Private lbCol As NTSLabel

    Public CustomClass As Boolean

    Public CHILD_IS_ZOOM As Boolean

    ''' <summary>
    ''' Raw stored code behind NTSGetDataAutocompletamentoTipork. It starts empty, and the getter
    ''' returns that unchanged.
    ''' </summary>
    Private NTSGetDataAutocompletamento_Tipork As String = ""

    Public bNoRipristinoPosizioneDimensioniForm As Boolean

    Public dttSmartArt As System.Data.DataTable

    Private nOldBorderStyle As System.Windows.Forms.FormBorderStyle

    Private nTopOk As Integer

    Private oFormBorderStyleTmp As System.Windows.Forms.FormBorderStyle

    Private bLayoutSendToClient As Boolean

#Region " Variabili Webserver mode "
    ''' <summary>
    ''' Web-server-mode state: the request text, a response buffer and per-property tables. Of these
    ''' fields, Dispose releases only the four controls.
    ''' </summary>
    Public IS_ChildRequest As String
    Public IS_ChildRespondSB As System.Text.StringBuilder
    Private IS_PNFORM As SytaVan.NTSPanel
    Private IS_PNTOOLBAR As SytaVan.NTSPanel
    Private IS_LBCAPTION As SytaVan.NTSLabel
    Private IS_CBCAPTION As SytaVan.NTSComboBox
    Private bLbCaptionLoadRuntime As Boolean
    Public IS_dttTextSend As DataTable
    Private IS_dttVisibleSend As DataTable
    Private IS_dttEnableSend As DataTable
    Public IS_dttSizeSend As DataTable
    Private IS_dttLocationSend As DataTable
    Private IS_dttBackColorSend As DataTable
    Private IS_Minsize As System.Drawing.Size
    Private IS_bInChangeParent As Boolean
    Public IS_UpLoadFileName As String
    Public IS_InRipresaSessione As Boolean
    Public IS_BigCharResizeFactor As Decimal
#End Region

End Class
