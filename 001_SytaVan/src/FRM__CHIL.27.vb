' Reports layout and state changes of a child form's controls to a remote client as text messages
' of the form prefixed-name|KIND|value, appended through IS_ChildRespondSBAppend. The event
' handlers share the same guards: the menu and its oBusnet_IS must be present, the form must be
' neither loading nor closing, and bLayoutSendToClient must be set. Several handlers also skip
' changes that arrive from the client, signalled by bInAggServerFromClient. The location, size,
' enabled, text, visible and colour handlers compare the new value with a per-control row in the
' form's IS_dtt*Send tables and send only on a difference, then replace that row so the next event
' compares against what was last recorded. IS_GetCtrlNamePrefix builds the name key used in the
' messages and in most of those tables. The helpers turn images and files into strings of one
' character per byte with escaped separators, and hash images.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

    '############# Variabili per la gestione della SINCRONIZZAZIONE LAYOUT FORM
    '############# Variabili per la gestione della SINCRONIZZAZIONE LAYOUT FORM (fine)


    '########################### FUNZIONI PER LA SINCR LAYOUT CON IL CLIENT W5 ############################
    Public Function IS_GetCtrlNamePrefix(ByRef oCtrl As Object) As String

        ' Returns the name of the nearest enclosing hosted child form or NTSXX-type container
        ' followed by "£", so controls with the same Name in different containers get distinct
        ' keys, or "" when there is none. Types are matched by their exact runtime type name, so a
        ' subclass of these types falls to the Control branch.
        Dim sNamePrefix As String
        Dim oThisForm As Control
        Dim bThisForm As Boolean

        Try

            sNamePrefix = ""
            bThisForm = False
            oThisForm = Nothing

            ' Bar items are not Controls, so their manager's form is the starting point, and
            ' bThisForm lets that form itself supply the prefix.
            If oCtrl.GetType.ToString = "SytaVan.NTSBarButtonItem" Then
                oThisForm = CType(oCtrl, NTSBarButtonItem).Manager.Form
                bThisForm = True
            ElseIf oCtrl.GetType.ToString = "SytaVan.NTSBarMenuItem" Then
                oThisForm = CType(oCtrl, NTSBarMenuItem).Manager.Form
                bThisForm = True
            ElseIf oCtrl.GetType.ToString = "SytaVan.NTSBarSubItem" Then
                oThisForm = CType(oCtrl, NTSBarSubItem).Manager.Form
                bThisForm = True
            ElseIf oCtrl.GetType.ToString = "SytaVan.NTSGridColumn" Then
                ' Grid columns and views resolve to their GridControl and then climb from its
                ' parent like any other control.
                oThisForm = CType(oCtrl, NTSGridColumn).View.GridControl
            ElseIf oCtrl.GetType.ToString = "SytaVan.NTSGridView" Then
                oThisForm = CType(oCtrl, NTSGridView).GridControl
            Else
                oThisForm = CType(oCtrl, Control)
            End If


            ' A form of an FR type counts only when it is hosted in a parent; a top-level form
            ' gives no prefix.
            If bThisForm AndAlso (oThisForm.GetType.ToString.ToUpper.StartsWith("SYTAVAN.FR")) And oThisForm.Parent IsNot Nothing Then
                sNamePrefix = oThisForm.Name & "£"
                Return sNamePrefix
            End If


            ' Climbs at most 11 levels above the start, stopping at the first NTSXX-type container
            ' or hosted FR-type form. For example, a text box "txt1" in a hosted form "FRMA"
            ' yields "FRMA£", and the callers make the key "FRMA£txt1". Reaching the top, or using
            ' up all the levels, leaves "".
            For i As Integer = 0 To 10
                oThisForm = oThisForm.Parent
                If oThisForm Is Nothing Then
                    sNamePrefix = ""
                    Exit For
                ElseIf oThisForm.GetType.ToString.ToUpper.StartsWith("SYTAVAN.NTSXX") Then
                    sNamePrefix = oThisForm.Name & "£"
                    Exit For
                ElseIf oThisForm.GetType.ToString.ToUpper.StartsWith("SYTAVAN.FR") AndAlso (oThisForm.Parent IsNot Nothing) Then
                    sNamePrefix = oThisForm.Name & "£"
                    Exit For
                End If
            Next i

        Catch ex As Exception

        End Try

        ' Any exception, such as a failed cast of an unexpected sender type, is swallowed and the
        ' empty prefix is returned.
        Return sNamePrefix

    End Function

    ''' <summary>
    ''' Hashes an image by re-encoding it as PNG through a new Bitmap, so images in different source
    ''' formats are hashed over the same encoding. It returns "" for Nothing; otherwise it returns a
    ''' fixed leading character plus the 24-character Base64 of the 16-byte MD5.
    ''' </summary>
    Private Function IS_ImageGetHashCode(ByVal img As Image) As String

        If img Is Nothing Then Return ""

        Dim md5Obj As New Security.Cryptography.MD5CryptoServiceProvider()
        Dim byteHash() As Byte
        Dim oMs As MemoryStream = New MemoryStream
        Dim bmp As Bitmap = New Bitmap(img)

        bmp.Save(oMs, System.Drawing.Imaging.ImageFormat.Png)
        bmp.Dispose()
        bmp = Nothing

        byteHash = md5Obj.ComputeHash(oMs.ToArray)
        oMs.Close()
        oMs.Dispose()

        Return Chr(46) & Convert.ToBase64String(byteHash)

    End Function

    ''' <summary>
    ''' Reads a control's own visibility flag rather than Visible, which also depends on the
    ''' parents; tab controls and tab pages use Visible directly.
    ''' </summary>
    Private Function IS_IsControlVisible(ByVal oCtrl As Control) As Boolean

        Dim oMethodGetState As System.Reflection.MethodInfo

        If oCtrl.GetType.ToString = "SytaVan.NTSTabControl" Then
            Return DirectCast(oCtrl, NTSTabControl).Visible
        ElseIf oCtrl.GetType.ToString = "SytaVan.NTSTabPage" Then
            Return DirectCast(oCtrl, NTSTabPage).Visible
        Else

            'Queste visible vengono calcolate endogenamente sulla base di altre proprieta', ma
            'restituiscono sempre false. Quindi, al fine di ottenere il valore esatto, sfrutto questa 
            'funzione per evitarci sorprese. Arriviamo alla funzione reale.
            oMethodGetState = oCtrl.GetType.GetMethod("GetState", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' Mono has no GetState: its VisibleInternal holds the same own flag. Without either, Visible.
            If oMethodGetState Is Nothing Then
                Dim oVisibleInternal As Reflection.PropertyInfo = GetType(Control).GetProperty("VisibleInternal", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Return If(oVisibleInternal Is Nothing, oCtrl.Visible, CBool(oVisibleInternal.GetValue(oCtrl, Nothing)))
            End If
            Return CBool(oMethodGetState.Invoke(oCtrl, New Object() {2}))

        End If

    End Function

    ''' <summary>
    ''' Serialises an image as PNG bytes mapped to one character per byte (codes 0–255). It then
    ''' replaces null characters, "|" and "§" with tokens, so the text holds no "|" field separator
    ''' of the messages built below. For example, the bytes 0x00 0x7C become "*NTS0**NTS1*".
    ''' </summary>
    Public Function IS_ImageToString(ByVal img As Image) As String

        If img Is Nothing Then Return ""

        Dim oMs As MemoryStream = New MemoryStream
        Dim bmp As Bitmap = New Bitmap(img)
        Dim ByImage() As Byte
        Dim sBuffer As StringBuilder
        Dim sImage As String
        Dim iloop As Integer

        bmp.Save(oMs, System.Drawing.Imaging.ImageFormat.Png)
        bmp.Dispose()
        bmp = Nothing
        ByImage = oMs.ToArray

        sBuffer = New StringBuilder

        For iloop = 0 To ByImage.Length - 1
            sBuffer.Append(Convert.ToChar(ByImage(iloop)))
        Next

        sImage = sBuffer.ToString
        sImage = sImage.Replace(vbNullChar, "*NTS0*").Replace("|", "*NTS1*").Replace("§", "*NTS2*")

        oMs.Close()
        oMs.Dispose()
        oMs = Nothing

        Return sImage

    End Function

    ''' <summary>
    ''' Reads a whole file and encodes it the same way as IS_ImageToString. Files above 50,000,000
    ''' bytes are refused with a message and give "", and any error is logged through
    ''' CLN__STD.GestError and also gives "".
    ''' </summary>
    Public Function IS_PdfToString(ByVal strFileName As String) As String

        'ATTENZIONE: qualunque cosa (a parte il ritorno del risultato) 
        'sarà fatta in questa function non deve generare errori da gestire via RISPOSTA
        'NON CAMBIARE MAI QUESTA FUNZIONE!

        Dim aByte() As Byte
        Dim sBuffer As StringBuilder
        Dim sResult As String
        Dim iLoop As Integer
        Dim fsFileName As FileStream

        fsFileName = File.Open(strFileName, FileMode.Open, FileAccess.Read)
        Try
            If fsFileName.Length > 50000000 Then
                oApp.MsgBoxErr(oApp.Tr(Me, 130806614879277365, "Impossibile scaricare files più grandi di 50MB"))
                Return ""
            End If
            ' For an empty file, ReDim with an upper bound of -1 gives an empty array, so the loop
            ' is skipped and "" is returned.
            ReDim aByte(fsFileName.Length - 1)
            If fsFileName.Length > 0 Then
                ' The whole length is read with a single Read call and the stream is closed here.
                ' The second Close in Finally is wrapped in its own Try because fsFileName may be
                ' Nothing by then.
                fsFileName.Read(aByte, 0, fsFileName.Length)
                fsFileName.Close()
                fsFileName = Nothing
            End If

            sBuffer = New StringBuilder
            For iLoop = 0 To aByte.Length - 1
                sBuffer.Append(Convert.ToChar(aByte(iLoop)))
            Next
            aByte = Nothing

            sResult = sBuffer.ToString
            sResult = sResult.Replace(vbNullChar, "*NTS0*").Replace("|", "*NTS1*").Replace("§", "*NTS2*")

            Return sResult

        Catch ex As Exception
            Dim sDummy As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        Finally
            Try
                fsFileName.Close()
            Catch ex As Exception

            End Try
        End Try

        Return ""

    End Function

    ''' <summary>
    ''' Sends "name|ENTER|" with an empty value when a control gets focus; unlike most handlers it
    ''' does not check bInAggServerFromClient.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub

        If Not bLayoutSendToClient Then Exit Sub

        'Invio l'info al client
        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|ENTER|")

    End Sub

    ''' <summary>
    ''' Sends the position as "Top;Left", top first, comparing it with the row kept for the prefixed
    ''' name in IS_dttLocationSend; a control with no row is always sent.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub
        If oMenu.oBusnet_IS.bInAggServerFromClient Then Exit Sub

        If Not bLayoutSendToClient Then Exit Sub

        Dim aRows() As DataRow = Nothing

        If IS_dttLocationSend Is Nothing Then Exit Sub

        aRows = IS_dttLocationSend.Select("name = " & CLN__STD.CStrSQL(IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name))
        If aRows.Length = 0 OrElse aRows(0).Item("location").ToString <> CType(sender, Control).Top.ToString & ";" & CType(sender, Control).Left.ToString Then

            If aRows.Length > 0 Then
                ' Moves under 2 pixels on both axes exit without updating the stored row, so drift
                ' builds up until it reaches 2. Stored "100;20" with a new Top 101 and Left 20
                ' gives differences of 1 and 0, so nothing happens; a later Top of 102 replaces
                ' the row and is sent.
                If Math.Abs(CLN__STD.NTSCInt(aRows(0).Item("location").ToString.Split(";")(0)) - CType(sender, Control).Top) < 2 And _
                   Math.Abs(CLN__STD.NTSCInt(aRows(0).Item("location").ToString.Split(";")(1)) - CType(sender, Control).Left) < 2 Then Exit Sub
                ' Deleting before adding keeps one row for the key, and the AcceptChanges that
                ' follows removes the deleted row for good.
                aRows(0).Delete()
            End If

            IS_dttLocationSend.Rows.Add(New Object() {IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name, CType(sender, Control).Top.ToString & ";" & CType(sender, Control).Left.ToString})
            IS_dttLocationSend.AcceptChanges()

            'Invio l'info al client
            IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|LOCATION|" & CType(sender, Control).Top.ToString & ";" & CType(sender, Control).Left.ToString)

        End If

    End Sub

    ''' <summary>
    ''' Sends the size as "Height;Width". Unlike LocationChanged, the stored row is replaced
    ''' whenever the value differs, even when the message is withheld.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim aRows() As DataRow = Nothing
        Dim bSendToClient As Boolean
        Dim bAnchoredRight As Boolean
        Dim bAnchoredBottom As Boolean

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub
        If oMenu.oBusnet_IS.bInAggServerFromClient Then Exit Sub

        If Not bLayoutSendToClient Then Exit Sub

        If IS_dttSizeSend Is Nothing Then Exit Sub
        bSendToClient = True
        aRows = IS_dttSizeSend.Select("name = " & CLN__STD.CStrSQL(IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name))
        If aRows.Length = 0 OrElse aRows(0).Item("size").ToString <> CType(sender, Control).Height.ToString & ";" & CType(sender, Control).Width.ToString Then

            If aRows.Length > 0 Then
                bAnchoredRight = (CType(sender, Control).Anchor And AnchorStyles.Right) <> 0
                bAnchoredBottom = (CType(sender, Control).Anchor And AnchorStyles.Bottom) <> 0
                ' Once a row exists, a Fill-docked control on Windows is recorded but not sent;
                ' its first change, with no row yet, is still sent.
                If CType(sender, Control).Dock = DockStyle.Fill And oApp.SO_TYPE = "WIN" Then
                    bSendToClient = False
                ElseIf Math.Abs(CLN__STD.NTSCInt(aRows(0).Item("size").ToString.Split(";")(0)) - CType(sender, Control).Height) < 2 And _
                   Math.Abs(CLN__STD.NTSCInt(aRows(0).Item("size").ToString.Split(";")(1)) - CType(sender, Control).Width) < 2 Then
                    ' Both differences are already under 2 here, so this reduces to one rule: a
                    ' change under 2 pixels is sent only for a control anchored both right and
                    ' bottom. For example, stored "200;300" and a new size of 201×300 with Anchor
                    ' Top|Left is not sent, and the row becomes "201;300"; with Bottom|Right it is
                    ' sent.
                    If (Math.Abs(CLN__STD.NTSCInt(aRows(0).Item("size").ToString.Split(";")(0)) - CType(sender, Control).Height) < 2 And Not bAnchoredBottom) Or _
                       (Math.Abs(CLN__STD.NTSCInt(aRows(0).Item("size").ToString.Split(";")(1)) - CType(sender, Control).Width) < 2 And Not bAnchoredRight) Then
                        bSendToClient = False
                    End If
                End If
                aRows(0).Delete()
            End If

            IS_dttSizeSend.Rows.Add(New Object() {IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name, CType(sender, Control).Height.ToString & ";" & CType(sender, Control).Width.ToString})
            IS_dttSizeSend.AcceptChanges()

            'Invio l'info al client
            If bSendToClient Then
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|SIZE|" & CType(sender, Control).Height.ToString & ";" & CType(sender, Control).Width.ToString)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sends the new parent's bare Name, with no prefix; removing the control from its parent sends
    ''' nothing.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub
        If oMenu.oBusnet_IS.bInAggServerFromClient Then Exit Sub

        If Not bLayoutSendToClient Then Exit Sub

        If CType(sender, Control).Parent Is Nothing Then Exit Sub

        'Invio l'info al client
        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|PARENT|" & CType(sender, Control).Parent.Name)

    End Sub

    ''' <summary>
    ''' Works only for NTSTextBox senders, since the cast fails otherwise. Sends "-1" when a zoom
    ''' program is set or bForzaVisZoom forces it, else "0", the same -1/0 convention the other flag
    ''' messages use.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSVisZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub
        If oMenu.oBusnet_IS.bInAggServerFromClient Then Exit Sub

        If Not bLayoutSendToClient Then Exit Sub

        If CType(sender, Control).Parent Is Nothing Then Exit Sub

        'Invio l'info al client
        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|ZOOM|" & IIf(CType(sender, NTSTextBox).strPrgZoom.Trim <> "" Or CType(sender, NTSTextBox).bForzaVisZoom, "-1", "0").ToString)

    End Sub

    ''' <summary>
    ''' Sends the MaxLength of the text box's editor properties; the sender must be an NTSTextBox.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_NTSMaxLenChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub
        If oMenu.oBusnet_IS.bInAggServerFromClient Then Exit Sub

        If Not bLayoutSendToClient Then Exit Sub

        If CType(sender, Control).Parent Is Nothing Then Exit Sub

        'Invio l'info al client
        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|MAXL|" & CType(CType(sender, NTSTextBox).Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).MaxLength.ToString)

    End Sub

    ''' <summary>
    ''' Sends Enabled as "-1" or "0" only when it differs from IS_dttEnableSend. Tab pages report
    ''' PageEnabled, and grids report the Enabled of their default view, instead of Control.Enabled.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim bEnabled As Boolean
        Dim aRows() As DataRow = Nothing

        If oMenu Is Nothing Then Exit Sub
        If oMenu.oBusnet_IS Is Nothing Then Exit Sub
        If bInFormLoad Then Exit Sub
        If bInFormClosing Then Exit Sub

        If Not bLayoutSendToClient Then Exit Sub

        If IS_dttEnableSend Is Nothing Then Exit Sub
        bEnabled = False
        Try
            bEnabled = CType(sender, Control).Enabled
            If CType(sender, Control).GetType.ToString = "SytaVan.NTSTabPage" Then
                bEnabled = DirectCast(sender, NTSTabPage).PageEnabled
            ElseIf CType(sender, Control).GetType.ToString = "SytaVan.NTSGrid" Then
                bEnabled = CType(CType(sender, NTSGrid).DefaultView, NTSGridView).Enabled
            End If
            aRows = IS_dttEnableSend.Select("name = " & CLN__STD.CStrSQL(IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name))
            If aRows.Length = 0 OrElse aRows(0).Item("enable").ToString <> IIf(bEnabled, "-1", "0").ToString Then
                If aRows.Length > 0 Then aRows(0).Delete()
                IS_dttEnableSend.Rows.Add(New Object() {IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name, IIf(bEnabled, "-1", "0").ToString})
                IS_dttEnableSend.AcceptChanges()

                'Invio l'info al client
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|ENABLED|" & IIf(bEnabled, "-1", "0").ToString)

            End If
        Catch ex As Exception
            ' If the typed path throws, for instance for a sender that is not a Control, this
            ' late-bound retry reads sender.Name and sender.Enabled directly, without the tab page
            ' and grid cases.
            aRows = IS_dttEnableSend.Select("name = " & CLN__STD.CStrSQL(IS_GetCtrlNamePrefix(sender) & sender.Name))
            If aRows.Length = 0 OrElse aRows(0).Item("enable").ToString <> IIf(sender.Enabled, "-1", "0").ToString Then
                If aRows.Length > 0 Then aRows(0).Delete()
                IS_dttEnableSend.Rows.Add(New Object() {IS_GetCtrlNamePrefix(sender) & sender.Name, IIf(sender.Enabled, "-1", "0").ToString})
                IS_dttEnableSend.AcceptChanges()

                'Invio l'info al client
                IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & sender.Name & "|ENABLED|" & IIf(sender.Enabled, "-1", "0").ToString)

            End If
        End Try

    End Sub

    ''' <summary>
    ''' True when the change of a control goes to the client: the layout has been sent and the form
    ''' is neither loading nor closing.
    ''' </summary>
    Private Function IS_NTSUIcontrol_DaInviare() As Boolean
        ' Covers only the common guards; each caller decides for itself whether to skip changes
        ' that come from the client.
        If oMenu Is Nothing OrElse oMenu.oBusnet_IS Is Nothing Then Return False
        Return Not bInFormLoad AndAlso Not bInFormClosing AndAlso bLayoutSendToClient
    End Function

    ''' <summary>
    ''' Sends strInvio when strValore differs from the value that dtt (filled by the layout) keeps
    ''' for strChiave, and keeps strValore there. A control with no row is always sent.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_InviaSeDiverso(ByVal dtt As DataTable, ByVal strChiave As String, ByVal strValore As String, ByVal strInvio As String)
        ' The table must have a "name" key column with the value in column 1. Only the first
        ' matching row is compared and replaced, and AcceptChanges drops the deleted row.
        If dtt Is Nothing Then Exit Sub
        Dim aRows() As DataRow = dtt.Select("name = " & CLN__STD.CStrSQL(strChiave))
        If aRows.Length > 0 AndAlso aRows(0).Item(1).ToString = strValore Then Exit Sub
        If aRows.Length > 0 Then aRows(0).Delete()
        dtt.Rows.Add(New Object() {strChiave, strValore})
        dtt.AcceptChanges()

        'Invio l'info al client
        IS_ChildRespondSBAppend(Me, strInvio)
    End Sub

    Private Sub IS_NTSUIcontrol_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not IS_NTSUIcontrol_DaInviare() Then Exit Sub
        ' The text typed on the client is kept in the table by SBS_MENU and not sent back.
        If oMenu.oBusnet_IS.bInAggServerFromClient Then Exit Sub

        ' As in the layout: a combo gives its selected item, the table is keyed by the bare name
        ' and keeps the raw text, and the "@&§°" marker is not sent.
        Dim strTesto As String = CType(sender, Control).Text
        ' A combo sends its SelectedItem converted to a string rather than its Text.
        If TypeOf sender Is NTSComboBox Then strTesto = CLN__STD.NTSCStr(CType(sender, NTSComboBox).SelectedItem)
        IS_NTSUIcontrol_InviaSeDiverso(IS_dttTextSend, CType(sender, Control).Name, strTesto, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|TEXT|" & strTesto.Replace("@&§°", ""))

    End Sub

    ''' <summary>
    ''' Unlike TextChanged, this does not check bInAggServerFromClient, so a visibility change made
    ''' by the client is compared and may be sent back.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not IS_NTSUIcontrol_DaInviare() Then Exit Sub

        ' The control's own flag, as in the layout: a parent hidden or shown sends nothing.
        Dim strNome As String = IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name
        Dim strVisible As String = IIf(IS_IsControlVisible(CType(sender, Control)), "-1", "0").ToString
        IS_NTSUIcontrol_InviaSeDiverso(IS_dttVisibleSend, strNome, strVisible, strNome & "|VISIBLE|" & strVisible)

    End Sub

    ''' <summary>
    ''' Colour changes are not checked against bInAggServerFromClient either.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not IS_NTSUIcontrol_DaInviare() Then Exit Sub
        If IS_dttBackColorSend Is Nothing Then Exit Sub

        ' The table keeps both colours as Color.ToString; each one that changed is sent as R:G:B:A.
        Dim oCtrl As Control = CType(sender, Control)
        Dim strNome As String = IS_GetCtrlNamePrefix(sender) & oCtrl.Name
        Dim aRows() As DataRow = IS_dttBackColorSend.Select("name = " & CLN__STD.CStrSQL(strNome))
        For Each strColore As String In New String() {"BACK", "FORE"}
            ' IIf evaluates both colours and returns Object, which late binding converts back to
            ' Color.
            Dim oColore As Color = IIf(strColore = "BACK", oCtrl.BackColor, oCtrl.ForeColor)
            ' For example, setting only BackColor to Color.Red sends "name|COLORBACK|255:0:0:255"
            ' and no FORE message, while a control with no row sends both.
            If aRows.Length = 0 OrElse aRows(0).Item(strColore.ToLower & "color").ToString <> oColore.ToString Then
                IS_ChildRespondSBAppend(Me, strNome & "|COLOR" & strColore & "|" & oColore.R.ToString & ":" & oColore.G.ToString & ":" & oColore.B.ToString & ":" & oColore.A.ToString)
            End If
        Next
        ' The row is replaced even when nothing was sent, keeping both stored colours current.
        If aRows.Length > 0 Then aRows(0).Delete()
        IS_dttBackColorSend.Rows.Add(New Object() {strNome, oCtrl.BackColor.ToString(), oCtrl.ForeColor.ToString()})
        IS_dttBackColorSend.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Sends Checked as Boolean.ToString, "True" or "False", rather than the "-1"/"0" of the other
    ''' flags, and sends every event without a comparison table. The sender must be a CheckEdit.
    ''' </summary>
    Private Sub IS_NTSUIcontrol_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not IS_NTSUIcontrol_DaInviare() Then Exit Sub

        'Invio l'info al client
        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|CHECKED|" & CType(sender, DevExpress.XtraEditors.CheckEdit).Checked.ToString)

    End Sub

    Private Sub IS_NTSUIcontrol_SelectedPageChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not IS_NTSUIcontrol_DaInviare() Then Exit Sub
        ' The page the client itself selected is not sent back.
        If oMenu.oBusnet_IS.bInCambioTabpage Then Exit Sub
        ' A tab control with no selected page sends nothing, so the message always carries a page
        ' name.
        If CType(sender, NTSTabControl).SelectedTabPage Is Nothing Then Exit Sub

        ' The page goes by its name, as in the layout.
        IS_ChildRespondSBAppend(Me, IS_GetCtrlNamePrefix(sender) & CType(sender, Control).Name & "|SELECTEDINDEX|" & CType(sender, NTSTabControl).SelectedTabPage.Name)

    End Sub

    '########################### FUNZIONI PER LA SINCR LAYOUT CON IL CLIENT W5 (fine) ############################


End Class
