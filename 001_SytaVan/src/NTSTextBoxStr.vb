' Provides a text box for string fields that checks and corrects its own text whenever it changes
' or loses focus. The constructor hooks TextChanged, Validating and Validated, and Dispose unhooks
' them. NTSSetParam or NTSSetParamTabe must run first, because validation does nothing while
' strNomeCampo is empty. Validating restores the previous value when the box is emptied but nulls
' are not allowed, truncates text that is too long, and starts the zoom when the text ends with a
' comma. Validated saves the accepted text in strOldValue and raises ValidatedAndChanged when the
' text differs from strTextEnter.
Option Strict Off
Option Explicit On 

Imports SytaVan.CLN__STD
Imports System.ComponentModel

Public Class NTSTextBoxStr
    Inherits NTSTextBox
    ''' <summary>
    ''' Read by Validating. When False, emptying the box restores strOldValue instead of keeping the
    ''' empty text.
    ''' </summary>
    Public bAllowNull As Boolean = False


    Public Sub New()
        Me.RightToLeft = Windows.Forms.RightToLeft.No

        AddHandler Me.TextChanged, AddressOf NTSTextBoxStr_TextChanged
        AddHandler Me.Validating, AddressOf NTSTextBoxStr_Validating
        AddHandler Me.Validated, AddressOf NTSTextBoxStr_Validated
    End Sub

    Public Event ValidatedAndChanged As EventHandler

    ''' <summary>
    ''' This overload allows empty values, since it passes AccettaNull as True.
    ''' </summary>
    Public Overloads Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal LunghezzaMassima As Integer)
        NTSSetParam(Menu, NomeCampo, LunghezzaMassima, True)
    End Sub

    Public Overloads Sub NTSSetParam(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal LunghezzaMassima As Integer, ByVal AccettaNull As Boolean)

        ColoreSfondoStd = Me.BackColor

        If Me.Properties.Buttons.Count > 0 Then
            Me.Properties.Buttons(0).Visible = False
        End If

        rgbRichiesto = frmBase.rgbRichiesto
        rgbCampoCorrente = frmBase.rgbCampoCorrente

        oMenu = Menu

        strNomeCampo = NomeCampo.Trim

        nMaxLen = LunghezzaMassima

        ' A length of 0 leaves MaxLength and nMaxLen's notification untouched.
        If LunghezzaMassima <> 0 Then
            Me.Properties.MaxLength = LunghezzaMassima

            CallNTSMaxLenChanged()

        End If

        bAllowNull = AccettaNull

        If Me.Enabled = False Then Me.BackColor = frmBase.rgbReadOnly

    End Sub

    Public Sub NTSSetParamTabe(ByRef Menu As CLE__MENU, ByVal NomeCampo As String, ByVal nConstTabe As Integer, ByVal AccettaNull As Boolean)
        ColoreSfondoStd = Me.BackColor
        If Me.Properties.Buttons.Count > 0 Then Me.Properties.Buttons(0).Visible = False

        rgbRichiesto = frmBase.rgbRichiesto
        rgbCampoCorrente = frmBase.rgbCampoCorrente

        oMenu = Menu

        Dim nMaxLen As Integer = 0
        strNomeCampo = NomeCampo.Trim
        bAllowNull = AccettaNull

        ' The local nMaxLen starts at 0, so the field and MaxLength change only if this call
        ' leaves a non-zero length in it. The call also fills strPrgZoom, which enables the
        ' trailing-comma zoom in Validating.
        CLN__STD.NTSSetParam(nConstTabe, nMaxLen, "", 0D, 0D, strPrgZoom)

        strPrgZoomLocal = strPrgZoom

        VisZoom(False)

        If nMaxLen <> 0 Then
            Me.nMaxLen = nMaxLen
            Me.Properties.MaxLength = nMaxLen

            CallNTSMaxLenChanged()

        End If

        If Me.Enabled = False Then Me.BackColor = frmBase.rgbReadOnly


    End Sub

    Public Sub NTSTextBoxStr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If bKeydown Then Return

        ' When the box is emptied, CheckControlloScollegatoXcheNonVisibile can stop the check
        ' before validation runs.
        If Me.Text = Constants.vbNullString Then
            Dim bExit As Boolean = CheckControlloScollegatoXcheNonVisibile()
            If bExit Then Return
        End If

        ' Runs validation straight away with no CancelEventArgs, then forces Validated only when
        ' the text really moved away from the last accepted value.
        NTSTextBoxStr_Validating(Me, Nothing)

        If Me.Text <> strOldValue Then
            Me.OnValidated(Nothing)
        End If

    End Sub

    Public Sub NTSTextBoxStr_Validating(ByVal sender As Object, ByVal e As CancelEventArgs)


        Dim strVal As String
        ' Sentinel meaning "no correction". Any other value left in strVal at the end is written
        ' back as the text.
        strVal = "@'°§"

        If strNomeCampo = Constants.vbNullString Then Return
        ' Setting Me.Text below raises TextChanged, which calls this method again. The flag stops
        ' that nested pass.
        If bIsInValidating Then Return

        bRunZoom = False
        strTextZoom = ""

        If Me.Text = Constants.vbNullString Then

            If Not bAllowNull Then

                'riabilitare il txt
                If strOldValue = Constants.vbNullString Then strOldValue = "."

                strVal = strOldValue

                If Me.Name <> "NTSText" Then

                    oMenu.App.MsgBoxErr(oMenu.oApp.Tr(Me, 127791222126718750, "Nel campo '|" & strNomeCampo & "|' è necessario inserire un valore"))
                End If

                strTextEnter = strOldValue

            Else

                strVal = ""

            End If

        Else

            ' Example: with MaxLength 5, "ABCDEFG" becomes "ABCDE". The comma check below runs
            ' first and returns early, so a comma-ending text skips this truncation.
            If Me.Text.Length > Me.Properties.MaxLength Then
                strVal = Me.Text.Substring(0, Me.Properties.MaxLength)
            End If

            If Me.Text.Length > 0 AndAlso strPrgZoom.Trim <> "" AndAlso Me.Text.Substring(Me.Text.Length - 1) = "," Then

                ' Example: "ROSS," gives strTextZoom "ROSS" for the zoom opened by F5. F5 is not
                ' sent when the box is named edZoomGest or when IsBis() is true.
                strTextZoom = Me.Text.Substring(0, Me.Text.Length - 1)
                bRunZoom = True
                bIsInValidating = False
                Try

                    If Me.Name <> "edZoomGest" And Not IsBis() Then NTSSendKeys.SendWait(Me.Handle.ToInt32, "{F5}")

                Catch ex As Exception

                End Try
                strTextZoom = ""
                Return

            End If
        End If

        If strVal <> "@'°§" Then

            bIsInValidating = True

            If Me.Text <> strVal Then
                ' The corrected value is also written into the current row of the bound
                ' BindingSource, but only if the field value differs. This is skipped when there
                ' is no binding or no previous value.
                If Me.DataBindings.Count <> 0 And strOldValue <> "" Then
                    Dim bindSource As BindingSource = CType(Me.DataBindings.Item(0).DataSource, BindingSource)

                    If CLN__STD.NTSCStr(bindSource.Current(Me.DataBindings.Item(0).BindingMemberInfo.BindingField)) <> strVal Then
                        bindSource.Current(Me.DataBindings.Item(0).BindingMemberInfo.BindingField) = strVal
                    End If
                End If
                Me.Text = strVal
            End If

        End If

        bIsInValidating = False

    End Sub

    Public Sub NTSTextBoxStr_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Records the accepted text, so a later emptying of the box restores this value.
        strOldValue = Me.Text

        bKeydown = False
        If Not frmBase Is Nothing Then frmBase.NTSScriptExec(Me.Name.ToString & "_Validated", Me, Nothing)

        If Me.Text <> strTextEnter Then
            RaiseEvent ValidatedAndChanged(sender, e)
        End If


    End Sub

    ''' <summary>
    ''' Removes the three handlers that the constructor added.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' free other state (managed objects).
            RemoveHandler Me.TextChanged, AddressOf NTSTextBoxStr_TextChanged
            RemoveHandler Me.Validating, AddressOf NTSTextBoxStr_Validating
            RemoveHandler Me.Validated, AddressOf NTSTextBoxStr_Validated
        End If

        MyBase.Dispose(disposing)
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable Property TextStr As String
        <DebuggerStepThrough()> _
        Get
            Return Me.Text
        End Get
        <DebuggerStepThrough()> _
        Set(Value As String)
            ' Writes go through NTSTextDB rather than straight to Text.
            NTSTextDB = Value
        End Set
    End Property

End Class
