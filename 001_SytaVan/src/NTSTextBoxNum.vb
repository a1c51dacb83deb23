' A numeric edit box that keeps its text parsed, rounded, range-checked and formatted with
' strFormat. One of the NTSSetParam overloads or NTSSetParamTabe must run first to set the field
' name, length, format and limits. An empty field name reduces validation to a plain it-IT
' reparse. Keystrokes are filtered in the KeyPress handler, and text changes made while bKeydown
' is not set go through the same Validating routine that focus loss triggers. Validated stores the
' accepted text in strOldValue, the fallback for later bad input, and raises ValidatedAndChanged
' when the text differs from strTextEnter.
Imports System.Windows.Forms
Imports System.Globalization

Public Class NTSTextBoxNum
    Inherits NTSTextBox
    ''' <summary>
    ''' Format used for every ToString of the value; the part after its first dot also sets how many
    ''' decimals Validating rounds to.
    ''' </summary>
    Public strFormat As String = "0"
    ''' <summary>
    ''' Default limits, replaced by the setup methods; a value outside dMin..dMax is rejected, and
    ''' dMin formatted becomes the text when no usable old value exists.
    ''' </summary>
    Public dMin As Decimal = -9999999999999D
    Public dMax As Decimal = 9999999999999D
    ''' <summary>
    ''' Raised only from the Validated handler, and only when the text differs from strTextEnter.
    ''' </summary>
    Public Event ValidatedAndChanged As EventHandler
    Private iRightToLeft As Integer
    ''' <summary>
    ''' Handlers wired here are removed again in Dispose, so a handler added here needs a matching
    ''' removal there.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        iRightToLeft = Me.RightToLeft
        Me.RightToLeft = RightToLeft.No
        Me.Properties.Appearance.Options.UseTextOptions = True
        Me.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        AddHandler Me.TextChanged, AddressOf NTSTextBoxNum_TextChanged
        AddHandler Me.Validating, AddressOf NTSTextBoxNum_Validating
        AddHandler Me.Validated, AddressOf NTSTextBoxNum_Validated
        AddHandler Me.KeyPress, AddressOf NTSTextBoxNum_Press
    End Sub
    ''' <summary>
    ''' Under the it-IT culture a typed dot becomes a comma, but only when the current text is
    ''' already numeric, so a dot typed into an empty box stays a dot. Any other key that Val reads
    ''' as 0, other than "0" and backspace (code 8), such as "-" or a letter, sets MaxLength to 0;
    ''' Validated later restores it from nMaxLen.
    ''' </summary>
    Sub NTSTextBoxNum_Press(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If e.KeyChar = "." Then
            If System.Threading.Thread.CurrentThread.CurrentCulture.ToString = "it-IT" And IsNumeric(Me.Text) Then
                If IsNumeric(Me.Text) Then e.KeyChar = ","
            End If
        Else
            If Val((e.KeyChar)) = 0 And e.KeyChar <> "0" And Asc(e.KeyChar) <> 8 Then
                Me.Properties.MaxLength = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses format "0", length 20 and limits of plus or minus 9999999999999.
    ''' </summary>
    Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String)
        Call NTSSetParam(Menu, NomeCampo, "0", 20, -9999999999999D, 9999999999999D)
    End Sub
    ''' <summary>
    ''' Same defaults as above, with the caller's format.
    ''' </summary>
    Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal Formato As String)
        Call NTSSetParam(Menu, NomeCampo, Formato, 20, -9999999999999D, 9999999999999D)
    End Sub
    Sub NTSSetParam(ByRef Menu As CLE__MENU, _
                    ByVal NomeCampo As String, _
                    ByVal Formato As String, _
                    ByVal LunghezzaMassima As Integer, _
                    ByVal Minimo As Decimal, _
                    ByVal Massimo As Decimal)
        ' The background is captured before the read-only color at the end, so ColoreSfondoStd
        ' holds the normal color.
        ColoreSfondoStd = Me.BackColor
        If Me.Properties.Buttons.Count > 0 Then
            Me.Properties.Buttons(0).Visible = False
        End If
        rgbRichiesto = frmBase.rgbRichiesto
        rgbCampoCorrente = frmBase.rgbCampoCorrente
        oMenu = Menu
        strNomeCampo = NomeCampo.Trim
        nMaxLen = LunghezzaMassima
        ' A length of 0 leaves MaxLength unchanged here, but nMaxLen still becomes 0, and
        ' Validated copies that into MaxLength.
        If LunghezzaMassima <> 0 Then
            Me.Properties.MaxLength = LunghezzaMassima
            Me.CallNTSMaxLenChanged()
        End If
        ' Format and limits are stored before the check below, so existing numeric text is
        ' reformatted and range-checked against the new values. Passing Nothing is harmless
        ' because Validating never reads its event argument.
        strFormat = Formato
        dMin = Minimo
        dMax = Massimo
        If IsNumeric(Me.Text) Then NTSTextBoxNum_Validating(Me, Nothing)
        If Not Me.Enabled Then Me.BackColor = frmBase.rgbReadOnly
    End Sub
    ''' <summary>
    ''' Takes its length, format, limits and strPrgZoom from CLN__STD.NTSSetParam for the given
    ''' table constant. Unlike NTSSetParam, it does not revalidate the current text.
    ''' </summary>
    Sub NTSSetParamTabe(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal nConstTabe As Integer)
        ColoreSfondoStd = Me.BackColor
        Dim nMaxL As Integer
        If Me.Properties.Buttons.Count > 0 Then Me.Properties.Buttons(0).Visible = False
        rgbRichiesto = frmBase.rgbRichiesto
        rgbCampoCorrente = frmBase.rgbCampoCorrente
        oMenu = Menu
        strNomeCampo = NomeCampo.Trim
        nMaxL = 0
        Call CLN__STD.NTSSetParam(nConstTabe, nMaxL, strFormat, dMin, dMax, strPrgZoom)
        strPrgZoomLocal = strPrgZoom
        Call VisZoom(False)
        ' Only a nonzero nMaxL after the call replaces nMaxLen and MaxLength; otherwise the
        ' earlier nMaxLen stays.
        If nMaxL <> 0 Then
            nMaxLen = nMaxL
            Me.Properties.MaxLength = nMaxL
            Me.CallNTSMaxLenChanged()
        End If
        If Not Me.Enabled Then Me.BackColor = frmBase.rgbReadOnly
    End Sub
    ''' <summary>
    ''' bNonValidare is a one-shot skip flag. The reformat below sets it, so the TextChanged raised
    ''' by its own Text assignment only clears the flag and does nothing else.
    ''' </summary>
    Sub NTSTextBoxNum_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dNuovoVal As Decimal = Nothing
        If bNonValidare Then
            bNonValidare = False
        Else
            ' While the box has focus and bKeydown is set, checking waits for focus loss.
            If Me.Focused And bKeydown Then
                Exit Sub
            Else
                If Not bKeydown Then
                    If Me.Text = "" Then
                        If CheckControlloScollegatoXcheNonVisibile() Then Exit Sub
                    End If
                    ' Validation runs when the numeric value differs from strOldValue, or always
                    ' when strOldValue does not parse. If CheckControlloScollegatoXcheNonVisibile
                    ' returns True, empty text is left alone.
                    If Decimal.TryParse(strOldValue, dNuovoVal) Then
                        If CLN__STD.NTSCDec(Me.Text) <> CLN__STD.NTSCDec(strOldValue) Then
                            NTSTextBoxNum_Validating(Me, Nothing)
                        End If
                    Else
                        NTSTextBoxNum_Validating(Me, Nothing)
                    End If
                End If
            End If
            ' Text that parses but is not in canonical form is rewritten only for unbound boxes.
            ' For example, with format "0.00" under it-IT, "3,5" becomes "3,50".
            If Decimal.TryParse(Me.Text, dNuovoVal) AndAlso Me.Text <> dNuovoVal.ToString(strFormat) Then
                bNonValidare = True
                If Me.DataBindings.Count = 0 Then Me.Text = dNuovoVal.ToString(strFormat)
                bNonValidare = False
            End If
            ' OnValidated raises Validated, whose handler makes the new text the strOldValue
            ' baseline.
            If CLN__STD.NTSCDec(Me.Text) <> CLN__STD.NTSCDec(strOldValue) Then Me.OnValidated(Nothing)
        End If

    End Sub
    ''' <summary>
    ''' The CancelEventArgs is never used, so focus is never held back. Bad input is instead
    ''' replaced by a fallback value and an error message is shown.
    ''' </summary>
    Sub NTSTextBoxNum_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim nRes As Decimal
        Dim strStrConv As String
        Dim nNumDec As Integer
        Dim nDec As Integer
        Dim strDato As String
        Dim ic As CultureInfo
        Dim nCodContr As Integer
        If bNonValidare Then Exit Sub
        Try
            ' Without a field name the text is parsed as it-IT and replaced by Decimal.ToString,
            ' so "1.234,5" becomes 1234.5 in the current culture. If parsing fails the raw text
            ' stays, unless EXT is set, in which case it becomes 0.
            If strNomeCampo = "" Then
                If Me.Text.Trim <> "" Then
                    strStrConv = Me.Text
                    Try
                        ic = New CultureInfo("it-IT")
                        strStrConv = Decimal.Parse(Me.Text, ic).ToString
                        ic = Nothing
                    Catch ex As Exception
                        If EXT Then
                            strStrConv = 0
                        End If
                    End Try
                    If Me.Text <> strStrConv Then
                        Me.Text = strStrConv
                        strStrConv = ""
                    End If
                End If
                Exit Sub
            Else
                ' Reentrancy guard. It is set before this routine writes Text, so the Validating
                ' calls caused by that write return at once. It is cleared at the end and in the
                ' Catch.
                If bIsInValidating = True Then
                    Exit Sub
                Else
                    nRes = 0
                    strDato = ""
                    nNumDec = 0
                    bRunZoom = False
                    strTextZoom = ""
                    If Me.Text.Length > 0 Then
                        ' A trailing comma requests the zoom. For text "15,", strTextZoom becomes
                        ' "15" and F5 is sent while focused, outside edZoomGest and when IsBis is
                        ' false. The box then returns to strOldValue, minus its own trailing comma
                        ' if the rest is numeric.
                        If Me.Text.EndsWith(",") Then
                            strTextZoom = Me.Text.Substring(0, Me.Text.Length - 1)
                            bRunZoom = True
                            bIsInValidating = False
                            Try
                                If Me.Focused AndAlso Me.Name <> "edZoomGest" AndAlso Not CLN__STD.IsBis Then
                                    NTSSendKeys.SendWait(Me.Handle, "{F5}")
                                End If
                                Me.Focus()
                            Catch ex As Exception
                            End Try
                            strTextZoom = ""
                            If Microsoft.VisualBasic.Right(strOldValue, 1) = "," AndAlso IsNumeric(strOldValue.Substring(0, strOldValue.Length - 1)) Then
                                strOldValue = strOldValue.Substring(0, strOldValue.Length - 1)
                            End If
                            Me.Text = strOldValue
                            Exit Sub
                        Else
                            ' The length test guards the ten-character Substring. For ZOOMANAGRA
                            ' fields, nonzero codes under 7 characters are resolved through oMenu:
                            ' a leading "+" uses TrovaContoDaCodcontr, other positives use
                            ' AggiungiMastroCF with "C", and negatives use "F" with the absolute
                            ' value.
                            If strPrgZoom.Length > 9 And Me.Text.Trim.Length < 7 Then
                                If strPrgZoom.Substring(0, 10).ToUpper = "ZOOMANAGRA" And CLN__STD.NTSCInt(Me.Text) <> 0 Then
                                    If Not oMenu Is Nothing And Not frmBase Is Nothing Then
                                        nCodContr = CLN__STD.NTSCInt(Me.Text)
                                        If CLN__STD.NTSCInt(Me.Text) <> 0 Then
                                            If CLN__STD.NTSCInt(Me.Text) > 0 Then
                                                If Me.Text.Substring(0, 1) = "+" Then
                                                    nCodContr = frmBase.oMenu.TrovaContoDaCodcontr(frmBase.DittaCorrente, nCodContr)
                                                Else
                                                    nCodContr = frmBase.oMenu.AggiungiMastroCF(frmBase.DittaCorrente, "C", nCodContr)
                                                End If
                                            Else
                                                nCodContr = frmBase.oMenu.AggiungiMastroCF(frmBase.DittaCorrente, "F", nCodContr * -1)
                                            End If
                                            ' When the resolved code differs, the text is replaced
                                            ' and checking stops here.
                                            If nCodContr <> CLN__STD.NTSCInt(Me.Text) Then
                                                Me.Text = nCodContr.ToString
                                                Exit Sub
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' For non-numeric text the fallback is strOldValue if it parses, otherwise
                    ' dMin formatted. strTextEnter is set to strOldValue so that restoring the old
                    ' text does not raise ValidatedAndChanged.
                    If Not Decimal.TryParse(Me.Text, nRes) Then
                        If Not Decimal.TryParse(strOldValue, nRes) Then strStrConv = dMin.ToString(strFormat) Else strStrConv = strOldValue
                        oMenu.App.MsgBoxErr(frmBase.oApp.Tr(Me, 127791222126406250, "Nel campo '|" & strNomeCampo & "|' è possibile inserire solo numeri"))
                        strTextEnter = strOldValue
                    Else
                        nNumDec = strFormat.IndexOf(".")
                        If nNumDec > -1 Then
                            nDec = strFormat.Substring(nNumDec).Length - 1
                        End If
                        ' Decimal places come from the format: "0.00" has its dot at index 1,
                        ' ".00" is 3 long, so nDec is 2. Without a dot nDec stays 0 and the value
                        ' is rounded to an integer, with halves rounded away from zero.
                        nRes = Math.Round(nRes, nDec, MidpointRounding.AwayFromZero)
                        ' Out of range, the old value is used, formatted, only if it is itself in
                        ' range; otherwise dMin is used. With limits 0..100 and old "50", typing
                        ' 150 restores "50".
                        If nRes < dMin OrElse nRes > dMax Then
                            If Not Decimal.TryParse(strOldValue, nRes) Then
                                strStrConv = dMin.ToString(strFormat)
                            Else
                                If nRes < dMin OrElse nRes > dMax Then
                                    strStrConv = dMin.ToString(strFormat)
                                Else
                                    strStrConv = CLN__STD.NTSCDec(strOldValue).ToString(strFormat)
                                End If
                            End If
                            oMenu.App.MsgBoxErr(frmBase.oApp.Tr(Me, 127791222126562500, _
                              "Nel campo '|" & strNomeCampo _
                                & "|' il numero inserito è fuori dal range (minimo/massimo): |" _
                                & dMin.ToString(strFormat) & "/" _
                                & dMax.ToString(strFormat) & "|"))
                            strTextEnter = strOldValue
                        End If
                        ' For valid input, strStrConv is set only when rounding changed the value,
                        ' or when an unbound box's text is not in format form. For example,
                        ' "2,345" with "0.00" under it-IT becomes "2,35".
                        If strStrConv = "" Then
                            If CDec(Me.Text) <> nRes Then
                                strStrConv = nRes.ToString(strFormat)
                            ElseIf Me.Text <> nRes.ToString(strFormat) Then
                                If Me.DataBindings.Count = 0 Then strStrConv = nRes.ToString(strFormat)
                            End If
                        End If
                    End If
                    If strStrConv <> "" Then
                        If Me.Text <> strStrConv Then
                            bIsInValidating = True
                            ' se il campo e' legato ad un datasource  
                            ' allora devo riscrivere il valore nella stringa
                            If Me.DataBindings.Count > 0 AndAlso strOldValue <> "" Then
                                Dim BS As System.Windows.Forms.BindingSource
                                BS = CType(Me.DataBindings(0).DataSource, System.Windows.Forms.BindingSource)
                                If Decimal.Parse(BS.Current(Me.DataBindings(0).BindingMemberInfo.BindingField).ToString) <> Decimal.Parse(strStrConv) Then
                                    BS.Current(Me.DataBindings(0).BindingMemberInfo.BindingField) = Decimal.Parse(strStrConv)
                                End If
                            End If
                            Me.Text = CLN__STD.NTSCDec(strStrConv).ToString(strFormat)

                        End If

                    End If
                    bIsInValidating = False
                End If
            End If
        Catch ex As Exception
            ' The guard is cleared before reporting, so a failure here does not block all later
            ' validation.
            bIsInValidating = False
            CLN__STD.GestError(ex, Me, "", frmBase.oApp.InfoError, frmBase.oApp.ErrorLogFile, True)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' strOldValue becomes the baseline for the next change check and fallback. MaxLength is
    ''' restored in case KeyPress set it to 0. A script named after the control plus "_Validated"
    ''' runs through frmBase.
    ''' </summary>
    Sub NTSTextBoxNum_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        strOldValue = Me.Text
        bKeydown = False
        Me.Properties.MaxLength = nMaxLen
        If Not frmBase Is Nothing Then
            frmBase.NTSScriptExec(Me.Name.ToString & "_Validated", Me, Nothing)
        End If
        If Me.Text <> strTextEnter Then
            RaiseEvent ValidatedAndChanged(sender, e)
        End If

    End Sub
    ''' <summary>
    ''' Changing the format does not reformat text already shown.
    ''' </summary>
    Property NTSFormat() As String
        Get
            Return strFormat
        End Get
        Set(ByVal Value As String)
            strFormat = Value
        End Set
    End Property
    ''' <summary>
    ''' Binding format handler: DBNull shows as zero in strFormat; other values are converted to a
    ''' string, then to a decimal, then formatted.
    ''' </summary>
    Protected Friend Overrides Sub NTSFormattaCampo(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)
        If cevent.Value.Equals(System.DBNull.Value) Then
            cevent.Value = (0).ToString(strFormat)
        Else
            cevent.Value = CLN__STD.NTSCDec((CLN__STD.NTSCStr(cevent.Value))).ToString(strFormat)
        End If
    End Sub
    ''' <summary>
    ''' Detaches the four handlers attached in the constructor before the base class disposes.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Me.TextChanged, AddressOf NTSTextBoxNum_TextChanged
            RemoveHandler Me.Validating, AddressOf NTSTextBoxNum_Validating
            RemoveHandler Me.Validated, AddressOf NTSTextBoxNum_Validated
            RemoveHandler Me.KeyPress, AddressOf NTSTextBoxNum_Press
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Hidden from the designer. Get converts the text with NTSCInt; Set goes through NTSTextDB as
    ''' a string.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Public Overridable Property TextInt() As Integer
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return CLN__STD.NTSCInt(Me.Text)
        End Get
        <System.Diagnostics.DebuggerStepThrough()> _
        Set(ByVal Value As Integer)
            NTSTextDB = CLN__STD.NTSCStr(Value)
        End Set
    End Property
    ''' <summary>
    ''' Decimal counterpart of TextInt, using NTSCDec to read and NTSTextDB to write.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False)> _
    Public Overridable Property TextDec() As Decimal
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return CLN__STD.NTSCDec(Me.Text)
        End Get
        <System.Diagnostics.DebuggerStepThrough()> _
        Set(ByVal Value As Decimal)
            NTSTextDB = CLN__STD.NTSCStr(Value)
        End Set
    End Property
End Class
