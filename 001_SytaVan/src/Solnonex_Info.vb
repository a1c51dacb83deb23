' Wraps the Windows Forms file, folder, font and colour dialogs and the WebBrowser control so that
' callers use one API whether or not IsBis() is true. When IsBis() returns True, the open, save
' and folder wrappers skip the Windows dialog. Instead they build a CLE__PATB from their settings,
' load a CLE__CZOO through CLN__STD.NTSIstanziaDll and let its ZoomStrIn pick the entry. They then
' write the answer back into the wrapped dialog, so callers read FileName or SelectedPath as
' usual. In that mode the font and colour dialogs return None, and the other three return Cancel
' unless oMenu was set before ShowDialog. NTSWebBrowser records requested URLs, writes HTML into
' its document and scales its size and position by CLN__STD.dMoltiplicatoreInterfaccia.
Imports System.Drawing

Imports SytaVan.CLN__STD
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid


''' <summary>
''' Holds an OpenFileDialog rather than inheriting from it, so each property passes straight through
''' to oDlg. ShowDialog can then use the same stored settings either to show the real dialog or to
''' drive CLE__CZOO.
''' </summary>
Public Class NTSOpenFileDialog
    Implements IDisposable

    ''' <summary>
    ''' Guards Dispose(Boolean) so that a second Dispose call does nothing.
    ''' </summary>
    Private disposed As Boolean = False

    Private oDlg As OpenFileDialog = Nothing

    ''' <summary>
    ''' Must be set by the caller before ShowDialog when IsBis() is True. It supplies oApp for
    ''' loading CLE__CZOO and for error messages, and it is passed to CLE__CZOO.Init.
    ''' </summary>
    Public oMenu As CLE__MENU = Nothing

    Public Sub New()

        MyBase.New()

        oDlg = New OpenFileDialog()

    End Sub

    Public Property Title() As String
        Get
            Return oDlg.Title
        End Get
        Set(ByVal value As String)
            oDlg.Title = value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return oDlg.Filter
        End Get
        Set(ByVal value As String)
            oDlg.Filter = value
        End Set
    End Property

    Public Property InitialDirectory() As String
        Get
            Return oDlg.InitialDirectory
        End Get
        Set(ByVal value As String)
            oDlg.InitialDirectory = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return oDlg.FileName
        End Get
        Set(ByVal value As String)
            oDlg.FileName = value
        End Set
    End Property

    Public ReadOnly Property FileNames() As String()
        Get
            Return oDlg.FileNames
        End Get
    End Property

    Public Property DefaultExt() As String
        Get
            Return oDlg.DefaultExt
        End Get
        Set(ByVal value As String)
            oDlg.DefaultExt = value
        End Set
    End Property

    Public Property ValidateNames() As Boolean
        Get
            Return oDlg.ValidateNames
        End Get
        Set(ByVal value As Boolean)
            oDlg.ValidateNames = value
        End Set
    End Property

    Public Property CheckFileExists() As Boolean
        Get
            Return oDlg.CheckFileExists
        End Get
        Set(ByVal value As Boolean)
            oDlg.CheckFileExists = value
        End Set
    End Property

    Public Property Multiselect() As Boolean
        Get
            Return oDlg.Multiselect
        End Get
        Set(ByVal value As Boolean)
            oDlg.Multiselect = value
        End Set
    End Property

    Public Property ShowHelp() As Boolean
        Get
            Return oDlg.ShowHelp
        End Get
        Set(ByVal value As Boolean)
            oDlg.ShowHelp = value
        End Set
    End Property

    Public Property AddExtension() As Boolean
        Get
            Return oDlg.AddExtension
        End Get
        Set(ByVal value As Boolean)
            oDlg.AddExtension = value
        End Set
    End Property

    Public Property FilterIndex() As Integer
        Get
            Return oDlg.FilterIndex
        End Get
        Set(ByVal value As Integer)
            oDlg.FilterIndex = value
        End Set
    End Property

    Public Property ShowReadOnly() As Boolean
        Get
            Return oDlg.ShowReadOnly
        End Get
        Set(ByVal value As Boolean)
            oDlg.ShowReadOnly = value
        End Set
    End Property

    Public Shadows Property Tag() As Object
        Get
            Return oDlg.Tag
        End Get
        Set(ByVal value As Object)
            oDlg.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Returns OK with FileName set to the chosen directory plus name, or Cancel. In the IsBis()
    ''' path, the dialog's InitialDirectory, Filter and FileName become the starting state for
    ''' CLE__CZOO.
    ''' </summary>
    Public Function ShowDialog() As System.Windows.Forms.DialogResult
        If IsBis() Then

            Dim oZoomFile As CLE__CZOO
            Dim oPath As CLE__PATB
            Dim strTipo As String
            Dim pos1 As Int32
            Dim pos2 As Int32
            Dim objI As Object
            Dim str As String

            ' Without oMenu there is no application object to load or drive CLE__CZOO, so the call
            ' returns Cancel without showing anything.
            If oMenu Is Nothing Then Return Windows.Forms.DialogResult.Cancel

            oPath = New CLE__PATB
            ' InitialDirectory seeds strDescr, and whatever strDescr holds after ZoomStrIn is the
            ' directory used in the result.
            oPath.strDescr = oDlg.InitialDirectory
            ' Open uses bFlag1 False and bLiv2 False, save sets bLiv2 True, and folder sets bFlag1
            ' True; these flags are the only CLE__PATB settings that differ among the three
            ' wrappers.
            oPath.bFlag1 = False
            oPath.bLiv2 = False

            strTipo = ""
            ' The patterns come from the parenthesised part of each filter entry. For 'Text files
            ' (*.txt)|*.txt|All files (*.*)|*.*', the first '(' is at index 11, so pos1 is 12, the
            ' ')' is at 17, and Substring(12, 5) gives '*.txt'.
            pos1 = oDlg.Filter.IndexOf("(") + 1
            pos2 = -1

            ' Each pass appends the text up to the next ')' and then looks for the next '('. In
            ' the example, the second pass takes '*.*' from index 36. A '(' with no later ')' adds
            ' nothing, and IndexOf returning -1 makes pos1 0, which ends the loop.
            Do While pos1 > 0
                pos2 = oDlg.Filter.IndexOf(")", pos1 + 1)
                If pos2 > -1 Then
                    strTipo = strTipo & oDlg.Filter.Substring(pos1, pos2 - pos1) & ";"
                End If
                pos1 = oDlg.Filter.IndexOf("(", pos1) + 1
            Loop

            ' If Filter has no parenthesised pattern, every file type is allowed. Otherwise the
            ' trailing ';' is cut, so the example yields '*.txt;*.*'.
            If strTipo = "" Then
                strTipo = "*.*"
            Else
                strTipo = strTipo.Substring(0, strTipo.Length - 1)
            End If

            oPath.strTipo = strTipo

            oZoomFile = Nothing
            str = ""
            objI = Nothing
            ' Creates CLE__CZOO by name at run time from ServerDir and NetDir. If creation fails,
            ' str holds the reason, which is shown inside the translated error text.
            If Not CLN__STD.NTSIstanziaDll(oMenu.oApp.ServerDir, oMenu.oApp.NetDir, "BN__CHIL", "BE__CZOO", objI, str) Then
                oMenu.oApp.MsgBoxErr(oMenu.oApp.Tr(Me, 130420421261579039, "ERRORE in fase di creazione CZOO:" & vbCrLf & "|" & str & "|"))
            End If
            oZoomFile = CType(objI, CLE__CZOO)
            oZoomFile.Init(oMenu)

            ' The current FileName is passed in as the starting input.
            oZoomFile.strIn = oDlg.FileName

            ' Asks again each time CheckFileExists is True and the chosen file is missing, showing
            ' an error for every miss. The loop ends on an accepted answer or on cancellation.
            Do

                oZoomFile.ZoomStrIn("ZOOMFILE", "", oPath)

                ' An empty answer or '.' counts as cancellation, and oDlg.FileName is left as it
                ' was.
                If oZoomFile.strIn = "" Or oZoomFile.strIn = "." Then Return Windows.Forms.DialogResult.Cancel

                ' Joins the parts with '\', so strDescr 'C:\Data' and strIn 'a.txt' give
                ' 'C:\Data\a.txt'. When CheckFileExists is False, any name is accepted on the
                ' first pass.
                If oDlg.CheckFileExists AndAlso Not (System.IO.File.Exists(oPath.strDescr & "\" & oZoomFile.strIn)) Then
                    oMenu.oApp.MsgBoxErr(oMenu.oApp.Tr(Me, 130766756659746337, "File '|" & oPath.strDescr & "\" & oZoomFile.strIn & "|' inesistente"))
                Else
                    Exit Do
                End If
            Loop

            ' Writing the combined path into oDlg lets callers read FileName exactly as they would
            ' after the real dialog.
            oDlg.FileName = oPath.strDescr & "\" & oZoomFile.strIn

            If oDlg.FileName.Trim <> "" Then Return Windows.Forms.DialogResult.OK Else Return Windows.Forms.DialogResult.Cancel

        Else
            ' Outside IsBis(), the standard dialog runs with every setting made through the
            ' properties above.
            Return oDlg.ShowDialog()
        End If
    End Function

    ''' <summary>
    ''' In the IsBis() path the owner window is ignored and the parameterless overload runs.
    ''' </summary>
    Public Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        If IsBis() Then
            Return ShowDialog()
        Else
            Return oDlg.ShowDialog(owner)
        End If
    End Function

    ''' <summary>
    ''' Releases the wrapped dialog. After this every property dereferences a Nothing oDlg, so the
    ''' wrapper cannot be reused.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing flag is not read here, and the disposed field makes any call after the first a
    ''' no-op.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If Not oDlg Is Nothing Then oDlg.Dispose()
            oDlg = Nothing
            oMenu = Nothing
            disposed = True
        End If
    End Sub

End Class

''' <summary>
''' Mirrors NTSOpenFileDialog around a SaveFileDialog and adds OverwritePrompt and CheckPathExists.
''' Its IsBis() path matches the open wrapper except for bLiv2.
''' </summary>
Public Class NTSSaveFileDialog
    Implements IDisposable

    Private disposed As Boolean = False

    Private oDlg As SaveFileDialog = Nothing

    ''' <summary>
    ''' As in the open wrapper, this must be set before ShowDialog when IsBis() is True, or the call
    ''' returns Cancel.
    ''' </summary>
    Public oMenu As CLE__MENU = Nothing

    Public Sub New()

        MyBase.New()

        oDlg = New SaveFileDialog()

    End Sub

    Public Property Title() As String
        Get
            Return oDlg.Title
        End Get
        Set(ByVal value As String)
            oDlg.Title = value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return oDlg.Filter
        End Get
        Set(ByVal value As String)
            oDlg.Filter = value
        End Set
    End Property

    Public Property InitialDirectory() As String
        Get
            Return oDlg.InitialDirectory
        End Get
        Set(ByVal value As String)
            oDlg.InitialDirectory = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return oDlg.FileName
        End Get
        Set(ByVal value As String)
            oDlg.FileName = value
        End Set
    End Property

    Public Property DefaultExt() As String
        Get
            Return oDlg.DefaultExt
        End Get
        Set(ByVal value As String)
            oDlg.DefaultExt = value
        End Set
    End Property

    Public Property ValidateNames() As Boolean
        Get
            Return oDlg.ValidateNames
        End Get
        Set(ByVal value As Boolean)
            oDlg.ValidateNames = value
        End Set
    End Property

    Public Property CheckFileExists() As Boolean
        Get
            Return oDlg.CheckFileExists
        End Get
        Set(ByVal value As Boolean)
            oDlg.CheckFileExists = value
        End Set
    End Property

    Public Property ShowHelp() As Boolean
        Get
            Return oDlg.ShowHelp
        End Get
        Set(ByVal value As Boolean)
            oDlg.ShowHelp = value
        End Set
    End Property

    Public Property AddExtension() As Boolean
        Get
            Return oDlg.AddExtension
        End Get
        Set(ByVal value As Boolean)
            oDlg.AddExtension = value
        End Set
    End Property

    Public Property FilterIndex() As Integer
        Get
            Return oDlg.FilterIndex
        End Get
        Set(ByVal value As Integer)
            oDlg.FilterIndex = value
        End Set
    End Property

    Public Property OverwritePrompt() As Boolean
        Get
            Return oDlg.OverwritePrompt
        End Get
        Set(ByVal value As Boolean)
            oDlg.OverwritePrompt = value
        End Set
    End Property

    Public Property CheckPathExists() As Boolean
        Get
            Return oDlg.CheckPathExists
        End Get
        Set(ByVal value As Boolean)
            oDlg.CheckPathExists = value
        End Set
    End Property

    Public Shadows Property Tag() As Object
        Get
            Return oDlg.Tag
        End Get
        Set(ByVal value As Object)
            oDlg.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Same flow as NTSOpenFileDialog.ShowDialog. OverwritePrompt and CheckPathExists take effect
    ''' only in the real dialog, because the IsBis() path never reads them.
    ''' </summary>
    Public Function ShowDialog() As System.Windows.Forms.DialogResult
        If IsBis() Then

            Dim oZoomFile As CLE__CZOO
            Dim oPath As CLE__PATB
            Dim strTipo As String
            Dim pos1 As Int32
            Dim pos2 As Int32
            Dim objI As Object
            Dim str As String

            If oMenu Is Nothing Then Return Windows.Forms.DialogResult.Cancel

            oPath = New CLE__PATB
            oPath.strDescr = oDlg.InitialDirectory
            oPath.bFlag1 = False
            ' bLiv2 True is the only CLE__PATB setting that differs from the open wrapper.
            oPath.bLiv2 = True

            strTipo = ""
            ' Parses Filter the same way as the open wrapper. 'Images (*.png;*.jpg)|*.png;*.jpg'
            ' gives pos1 8 and a ')' at 19, so strTipo becomes '*.png;*.jpg'.
            pos1 = oDlg.Filter.IndexOf("(") + 1
            pos2 = -1

            Do While pos1 > 0
                pos2 = oDlg.Filter.IndexOf(")", pos1 + 1)
                If pos2 > -1 Then
                    strTipo = strTipo & oDlg.Filter.Substring(pos1, pos2 - pos1) & ";"
                End If
                pos1 = oDlg.Filter.IndexOf("(", pos1) + 1
            Loop

            If strTipo = "" Then
                strTipo = "*.*"
            Else
                strTipo = strTipo.Substring(0, strTipo.Length - 1)
            End If

            oPath.strTipo = strTipo

            oZoomFile = Nothing
            str = ""
            objI = Nothing
            If Not CLN__STD.NTSIstanziaDll(oMenu.oApp.ServerDir, oMenu.oApp.NetDir, "BN__CHIL", "BE__CZOO", objI, str) Then
                oMenu.oApp.MsgBoxErr(oMenu.oApp.Tr(Me, 130420421304079311, "ERRORE in fase di creazione CZOO:" & vbCrLf & "|" & str & "|"))
            End If
            oZoomFile = CType(objI, CLE__CZOO)
            oZoomFile.Init(oMenu)

            ' The current FileName is the starting input, so a proposed save name appears as the
            ' default answer.
            oZoomFile.strIn = oDlg.FileName

            Do

                oZoomFile.ZoomStrIn("ZOOMFILE", "", oPath)

                If oZoomFile.strIn = "" Or oZoomFile.strIn = "." Then Return Windows.Forms.DialogResult.Cancel

                ' The existence check runs only when a caller has set CheckFileExists True;
                ' otherwise the first non-empty answer is accepted.
                If oDlg.CheckFileExists AndAlso Not (System.IO.File.Exists(oPath.strDescr & "\" & oZoomFile.strIn)) Then
                    oMenu.oApp.MsgBoxErr(oMenu.oApp.Tr(Me, 130766756659746337, "File '|" & oPath.strDescr & "\" & oZoomFile.strIn & "|' inesistente"))
                Else
                    Exit Do
                End If
            Loop

            ' As in the open wrapper, the directory left in oPath plus the answer becomes
            ' FileName.
            oDlg.FileName = oPath.strDescr & "\" & oZoomFile.strIn

            If oDlg.FileName.Trim <> "" Then Return Windows.Forms.DialogResult.OK Else Return Windows.Forms.DialogResult.Cancel

        Else
            Return oDlg.ShowDialog()
        End If
    End Function

    ''' <summary>
    ''' The owner window is ignored in the IsBis() path.
    ''' </summary>
    Public Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        If IsBis() Then
            Return ShowDialog()
        Else
            Return oDlg.ShowDialog(owner)
        End If
    End Function

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Same idempotent release as the open wrapper; oMenu is cleared as well.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If Not oDlg Is Nothing Then oDlg.Dispose()
            oDlg = Nothing
            oMenu = Nothing
            disposed = True
        End If
    End Sub

End Class

''' <summary>
''' Wraps FolderBrowserDialog in the same way. In the IsBis() path it asks CLE__CZOO once, with
''' bFlag1 True and no filter to parse.
''' </summary>
Public Class NTSFolderBrowserDialog
    Implements IDisposable

    Private disposed As Boolean = False

    Private oDlg As FolderBrowserDialog = Nothing

    Public oMenu As CLE__MENU = Nothing

    Public Sub New()

        MyBase.New()

        oDlg = New FolderBrowserDialog()

    End Sub

    Public Property Description() As String
        Get
            Return oDlg.Description
        End Get
        Set(ByVal value As String)
            oDlg.Description = value
        End Set
    End Property

    Public Property SelectedPath() As String
        Get
            Return oDlg.SelectedPath
        End Get
        Set(ByVal value As String)
            oDlg.SelectedPath = value
        End Set
    End Property

    Public Property RootFolder() As Environment.SpecialFolder
        Get
            Return oDlg.RootFolder
        End Get
        Set(ByVal value As Environment.SpecialFolder)
            oDlg.RootFolder = value
        End Set
    End Property

    Public Property ShowNewFolderButton() As Boolean
        Get
            Return oDlg.ShowNewFolderButton
        End Get
        Set(ByVal value As Boolean)
            oDlg.ShowNewFolderButton = value
        End Set
    End Property

    Public Shadows Property Tag() As Object
        Get
            Return oDlg.Tag
        End Get
        Set(ByVal value As Object)
            oDlg.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Returns OK with SelectedPath set to the starting directory plus the chosen entry, or Cancel
    ''' when oMenu is missing or the answer is empty.
    ''' </summary>
    Public Function ShowDialog() As System.Windows.Forms.DialogResult

        If IsBis() Then

            Dim oZoomFile As CLE__CZOO
            Dim oPath As CLE__PATB
            Dim objI As Object
            Dim str As String

            If oMenu Is Nothing Then Return Windows.Forms.DialogResult.Cancel

            oPath = New CLE__PATB
            ' SelectedPath is the starting directory, and strTipo is fixed at '*.*' because a
            ' folder dialog has no Filter.
            oPath.strDescr = oDlg.SelectedPath
            oPath.bFlag1 = True
            oPath.bLiv2 = False
            oPath.strTipo = "*.*"

            oZoomFile = Nothing
            str = ""
            objI = Nothing
            If Not CLN__STD.NTSIstanziaDll(oMenu.oApp.ServerDir, oMenu.oApp.NetDir, "BN__CHIL", "BE__CZOO", objI, str) Then
                oMenu.oApp.MsgBoxErr(oMenu.oApp.Tr(Me, 130420421344548320, "ERRORE in fase di creazione CZOO:" & vbCrLf & "|" & str & "|"))
            End If
            oZoomFile = CType(objI, CLE__CZOO)
            oZoomFile.Init(oMenu)

            ' The input starts empty here, whereas the file wrappers pass their current FileName.
            oZoomFile.strIn = ""

            ' Asked only once, with no existence check or retry loop.
            oZoomFile.ZoomStrIn("ZOOMFILE", "", oPath)

            If oZoomFile.strIn = "" Or oZoomFile.strIn = "." Then Return Windows.Forms.DialogResult.Cancel

            ' The answer is appended to oPath.strDescr, so strDescr 'C:\Data' and answer 'Out'
            ' give SelectedPath 'C:\Data\Out'.
            oDlg.SelectedPath = oPath.strDescr & "\" & oZoomFile.strIn

            If oDlg.SelectedPath.Trim <> "" Then Return Windows.Forms.DialogResult.OK Else Return Windows.Forms.DialogResult.Cancel

        Else
            Return oDlg.ShowDialog()
        End If
    End Function

    ''' <summary>
    ''' The owner window is ignored in the IsBis() path.
    ''' </summary>
    Public Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        If IsBis() Then
            Return ShowDialog()
        Else
            Return oDlg.ShowDialog(owner)
        End If
    End Function

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If Not oDlg Is Nothing Then oDlg.Dispose()
            oDlg = Nothing
            oMenu = Nothing
            disposed = True
        End If
    End Sub

End Class

''' <summary>
''' Inherits FontDialog and hides ShowDialog with Shadows. The IsBis() check therefore runs only
''' when the call is made through an NTSFontDialog reference; a call through a CommonDialog
''' reference shows the base dialog.
''' </summary>
Public Class NTSFontDialog
    Inherits System.Windows.Forms.FontDialog

    ''' <summary>
    ''' In IsBis() mode nothing is shown and None is returned, so a caller that tests for OK leaves
    ''' Font unchanged.
    ''' </summary>
    Public Shadows Function ShowDialog() As System.Windows.Forms.DialogResult
        If IsBis() Then
            Return System.Windows.Forms.DialogResult.None
        Else
            Return MyBase.ShowDialog()
        End If
    End Function

    ''' <summary>
    ''' sender is declared ByRef but is only passed on as the owner window.
    ''' </summary>
    Public Shadows Function ShowDialog(ByRef sender As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        If IsBis() Then
            Return System.Windows.Forms.DialogResult.None
        Else
            Return MyBase.ShowDialog(sender)
        End If
    End Function

End Class

''' <summary>
''' Same pattern as NTSFontDialog, applied to ColorDialog. In IsBis() mode Color keeps its previous
''' value because no dialog is shown.
''' </summary>
Public Class NTSColorDialog
    Inherits System.Windows.Forms.ColorDialog

    Public Shadows Function ShowDialog() As System.Windows.Forms.DialogResult
        If IsBis() Then
            Return System.Windows.Forms.DialogResult.None
        Else
            Return MyBase.ShowDialog()
        End If
    End Function

    Public Shadows Function ShowDialog(ByRef sender As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        If IsBis() Then
            Return System.Windows.Forms.DialogResult.None
        Else
            Return MyBase.ShowDialog(sender)
        End If
    End Function

End Class

''' <summary>
''' Extends WebBrowser with a record of the last requested URL, an HTML property that writes into
''' the current document, and size and position properties scaled by
''' CLN__STD.dMoltiplicatoreInterfaccia.
''' </summary>
Public Class NTSWebBrowser
    Inherits System.Windows.Forms.WebBrowser

    ''' <summary>
    ''' Raised only by the DocumentHtml setter, and only after content has been written.
    ''' </summary>
    Public Event DocumentTextChanged As System.EventHandler

    ''' <summary>
    ''' Holds the last URL given to Url or Navigate. It is set before navigation starts, so
    ''' UrlPending can be read while the page is still loading.
    ''' </summary>
    Private strUrlRequest As String = ""

    Public ReadOnly Property UrlPending() As String
        Get
            Return strUrlRequest
        End Get
    End Property

    ''' <summary>
    ''' Declared with Shadows, so an assignment through a base WebBrowser reference skips both the
    ''' record and the extra OnNavigating call.
    ''' </summary>
    Public Shadows Property Url() As System.Uri
        Get
            Return MyBase.Url
        End Get
        Set(ByVal value As System.Uri)
            ' AbsoluteUri throws for a relative Uri, so only absolute addresses can be assigned
            ' through this setter.
            strUrlRequest = value.AbsoluteUri
            MyBase.Url = value
            ' Calls OnNavigating directly so that Navigating handlers see this URL. The event args
            ' are not read afterwards, so a Cancel set by a handler is ignored here.
            OnNavigating(New System.Windows.Forms.WebBrowserNavigatingEventArgs(value, ""))
        End Set
    End Property

    Public Shadows Sub Navigate(ByVal strUrl As String)
        ' Stores the string exactly as given, whereas the Url setter stores AbsoluteUri.
        strUrlRequest = strUrl
        MyBase.Navigate(strUrl)
        ' RelativeOrAbsolute lets a relative string still build a Uri for the event args.
        OnNavigating(New System.Windows.Forms.WebBrowserNavigatingEventArgs(New System.Uri(strUrl, UriKind.RelativeOrAbsolute), ""))
    End Sub

    Public Shadows Property DocumentHtml() As String
        Get
            ' Returns '' while no document or body exists yet, so callers can read this before any
            ' page has loaded.
            If Document Is Nothing Then Return ""

            If Document.Body Is Nothing Then Return ""

            Return CLN__STD.NTSCStr(Document.Body.InnerHtml)
        End Get
        Set(ByVal value As String)

            ' An empty value is ignored, so this setter cannot be used to clear the page.
            If value = "" Then Return

            ' Stops any pending navigation so it cannot overwrite the content written below.
            Me.Stop()

            ' With no document yet, the control is pointed at about:blank. If Document is still
            ' Nothing after that, the value is dropped and no event is raised.
            If Document Is Nothing Then MyBase.Url = New Uri("about:blank")

            If Not Document Is Nothing Then

                ' OpenNew clears the current content first. The HTML then goes in through Write
                ' when there is no body, or replaces the body's InnerHtml when there is one.
                Document.OpenNew(False)

                If Document.Body Is Nothing Then
                    Document.Write(value)
                Else
                    Document.Body.InnerHtml = value
                End If

                ' Raised only after the content is in place, so handlers can read DocumentHtml and
                ' get the new text.
                RaiseEvent DocumentTextChanged(Me, EventArgs.Empty)
            End If

        End Set
    End Property

    ''' <summary>
    ''' These sizes use Overloads, not Overrides. Layout, docking and base-typed references see raw
    ''' pixels, and only calls through NTSWebBrowser are scaled. For example, with a multiplier
    ''' of 1.25, setting 101 stores 126 (126.25 rounded) and reading gives back 101 (100.8 rounded).
    ''' Convert.ToInt32 rounds halves to even. A zero multiplier makes the getter divide to Infinity
    ''' or NaN, and that throws OverflowException.
    ''' </summary>
    Public Overloads Property Height() As Int32
        Get
            Return System.Convert.ToInt32(MyBase.Height / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal value As Int32)
            MyBase.Height = System.Convert.ToInt32(value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    ''' <summary>
    ''' Scaled like Height: with a multiplier of 2, setting 150 stores 300 and reading gives back
    ''' 150.
    ''' </summary>
    Public Overloads Property Width() As Int32
        Get
            Return System.Convert.ToInt32(MyBase.Width / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal value As Int32)
            MyBase.Width = System.Convert.ToInt32(value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    ''' <summary>
    ''' Built from the scaled Width and Height, so each side is scaled once. The setter resizes in
    ''' two steps, width first.
    ''' </summary>
    Public Overloads Property Size() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(Width, Height)
        End Get
        Set(ByVal value As System.Drawing.Size)
            Width = value.Width
            Height = value.Height
        End Set
    End Property

    ''' <summary>
    ''' Same scaling as Height: with a multiplier of 1.5, setting 10 stores 15, and reading 15 back
    ''' gives 10.
    ''' </summary>
    Public Overloads Property Top() As Int32
        Get
            Return System.Convert.ToInt32(MyBase.Top / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal value As Int32)
            MyBase.Top = System.Convert.ToInt32(value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    ''' <summary>
    ''' Same scaling as Width, applied to the horizontal position.
    ''' </summary>
    Public Overloads Property Left() As Int32
        Get
            Return System.Convert.ToInt32(MyBase.Left / CLN__STD.dMoltiplicatoreInterfaccia)
        End Get
        Set(ByVal value As Int32)
            MyBase.Left = System.Convert.ToInt32(value * CLN__STD.dMoltiplicatoreInterfaccia)
        End Set
    End Property

    ''' <summary>
    ''' Built from the scaled Left and Top, so X and Y are converted once each. The setter moves the
    ''' control in two steps, left first.
    ''' </summary>
    Public Overloads Property Location() As System.Drawing.Point
        Get
            Return New System.Drawing.Point(Left, Top)
        End Get
        Set(ByVal value As System.Drawing.Point)
            Left = value.X
            Top = value.Y
        End Set
    End Property

End Class
