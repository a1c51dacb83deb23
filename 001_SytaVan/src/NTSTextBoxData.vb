' Provides a text box for entering a date, a time with or without seconds, or a date and time,
' chosen by a one-letter type code, and turns shorthand input into the current culture's format.
' NTSSetParam sets the type, allowed range, null policy and error text. While the field name is
' empty, Validating only reformats text that parses. The constructor hooks TextChanged,
' Validating, Validated and KeyDown. TextChanged re-runs Validating when the text changes outside
' typing; Validating expands input through CheckDate or CheckTime, checks the range and writes the
' bound row; Validated reformats the text, records strOldValue and raises ValidatedAndChanged.
' strOldValue is the value every failed check falls back to, and bInSetDate and bIsInValidating
' stop the handlers re-entering each other when they assign Text.
Option Explicit On

Public Class NTSTextBoxData
    Inherits NTSTextBox

    ''' <summary>
    ''' Raised from the Validated handler only when the text differs from strTextEnter and no
    ''' calendar is showing, after which strTextEnter is updated, so it fires once per change.
    ''' </summary>
    Public Event ValidatedAndChanged As EventHandler

    ''' <summary>
    ''' Fixed it-IT culture, independent of the thread culture: it supplies strTimeSep and is the
    ''' culture used to parse text in the unnamed-field path of Validating and in the two NTSConvert
    ''' functions.
    ''' </summary>
    Dim ci As System.Globalization.CultureInfo


    ''' Proprieta'
    Dim strTimeSep As String

    ''' <summary>
    ''' Lower bound checked in Validating. When the previous value does not parse and nulls are not
    ''' allowed, it is also the fallback that strOldValue takes.
    ''' </summary>
    Public dtValoreMin As Date
    Public dtValoreMax As Date
    ''' <summary>
    ''' Type code: "D" date, "O" time with seconds, "M" hours and minutes, "X" date followed by
    ''' time. The code accepts no other value.
    ''' </summary>
    Dim strTipo As String
    Public bAllowNull As Boolean

    Dim strDateSeparator As String
    Dim strDateFormat As String
    Dim strTimeFormat As String
    Dim strDateTimeFormat As String
    Dim strErrorFormatData As String

    ''' <summary>
    ''' Set only while the unnamed-field path of Validating assigns Text, so the TextChanged that
    ''' this assignment raises cannot re-enter Validating.
    ''' </summary>
    Dim bInSetDate As Boolean

    Public Sub New()
        MyBase.New()
        ' The time separator comes from it-IT whatever the thread culture is, so every time format
        ' and CheckTime use it. The date format and its separator come from the current culture.
        ci = New System.Globalization.CultureInfo("it-IT")
        strTimeSep = ci.DateTimeFormat.TimeSeparator
        strTimeFormat = "HH:mm:ss"
        ' For it-IT the literal colons are rebuilt from strTimeSep; for other cultures "HH:mm:ss"
        ' keeps the culture's own ":" placeholder.
        If System.Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
            strTimeFormat = "HH" & strTimeSep & "mm" & strTimeSep & "ss"
        End If
        strDateFormat = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
        strDateTimeFormat = strDateFormat & " " & strTimeFormat
        ' These four handlers are the control's behaviour; Dispose removes exactly the same four.
        AddHandler MyBase.TextChanged, AddressOf Me.NTSTextBoxData_TextChanged
        AddHandler MyBase.Validating, AddressOf Me.NTSTextBoxData_Validating
        AddHandler MyBase.Validated, AddressOf Me.NTSTextBoxData_Validated
        AddHandler MyBase.KeyDown, AddressOf Me.NTSTextBoxData_KeyDown
    End Sub

    Public Sub NTSSetParam(ByRef Menu As CLE__MENU _
                            , ByVal NomeCampo As String _
                            , ByVal AccettaNull As Boolean)

        Me.NTSSetParam(Menu, NomeCampo, AccettaNull, "D", New Date(1900, 1, 1), New Date(2099, 12, 31))

    End Sub
    Public Sub NTSSetParam(ByRef Menu As CLE__MENU _
                    , ByVal NomeCampo As String _
                    , ByVal AccettaNull As Boolean _
                    , ByVal Tipo As String _
                    , ByVal dtMin As DateTime _
                    , ByVal dtMax As DateTime)


        ' Keeps the current back colour as the standard one before any read-only colour is applied
        ' at the end of this method.
        Me.ColoreSfondoStd = Me.BackColor

        ' The first button is shown for date fields only when frmBase.strVisButtonZoom is "-1" or
        ' "1". Other types leave it as it is.
        If MyBase.Properties.Buttons.Count > 0 AndAlso Tipo = "D" Then
            If frmBase.strVisButtonZoom = "-1" OrElse frmBase.strVisButtonZoom = "1" Then
                MyBase.Properties.Buttons(0).Visible = True
            Else
                MyBase.Properties.Buttons(0).Visible = False
            End If
        End If


        Me.rgbRichiesto = frmBase.rgbRichiesto
        Me.rgbCampoCorrente = frmBase.rgbCampoCorrente

        Me.oMenu = Menu
        Me.strNomeCampo = NomeCampo.Trim
        Me.dtValoreMin = dtMin
        Me.dtValoreMax = dtMax

        Me.bAllowNull = AccettaNull

        ' Set to 19 first so that, if Tipo is rejected below and strTipo is still unset, the
        ' Select below matches no case and the field keeps the widest length.
        Me.Properties.MaxLength = 19
        If Tipo = "D" OrElse _
           Tipo = "O" OrElse _
           Tipo = "M" OrElse _
           Tipo = "X" Then
            Me.strTipo = Tipo
        Else
            ' An unknown type leaves strTipo at its earlier value, so a second call with a bad
            ' code keeps the previous type's behaviour.
            oMenu.App.MsgBoxErr(oMenu.oApp.Tr(Me, 127791222123906250, _
                         "Il tipo di dato per il campo '|" & Me.strNomeCampo.ToUpper & "| non è corretto. Può assumere solo valori 'D' o 'O' o 'M' o 'X'"))
            strTextEnter = strOldValue
            Me.SelectAll()
        End If
        Select Case Me.strTipo
            Case "D"
                ' The lengths match the full formats: "dd/MM/yyyy" is 10, "HH:mm:ss" is 8, "HH:mm"
                ' is 5, and date plus space plus time is 10+1+8 = 19.
                Me.Properties.MaxLength = 10
            Case "O"
                Me.Properties.MaxLength = 8
            Case "M"
                Me.Properties.MaxLength = 5
                ' Only "M" shortens the time format. strDateTimeFormat was built in the
                ' constructor and is used only for "X", so it keeps seconds.
                Me.strTimeFormat = "HH" + Me.strTimeSep + "mm"
            Case "X"
                Me.Properties.MaxLength = 19
        End Select
        Me.CallNTSMaxLenChanged()

        ' Re-read here so that the current thread culture at setup time decides the date pattern
        ' and the separator that CheckDate splits on.
        Me.strDateFormat = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
        Me.strDateSeparator = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator

        If Me.strTipo = "D" Then
            If System.Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 127792293487187500, _
                   "Inserire solo date reali nel formato |ggmm, gg/mm/aa, ggmmaa, gg/mm/aaaa, ggmmaaaa|")
            Else
                ' Lists the four accepted shapes built from the culture pattern. For example,
                ' "MM/dd/yyyy" with "/" gives "MM/dd/yyyy, MMddyyyy, MM/dd/yy, MMddyy".
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 127792293521718750, _
                   "Inserire solo date reali nel formato |" + _
                   Me.strDateFormat + ", " + _
                   Me.strDateFormat.Replace(Me.strDateSeparator, "") + ", " + _
                   Me.strDateFormat.Replace("yyyy", "yy") + ", " + _
                   Me.strDateFormat.Replace(Me.strDateSeparator, "").Replace("yyyy", "yy") + "|")
            End If
        ElseIf Me.strTipo = "O" Then
            If System.Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 128933554309072245, _
                    "Inserire solo tempi reali nel formato |hh.mm.ss o hhmmss|")
            Else
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 128933554643147573, _
                    "Inserire solo tempi reali nel formato |hh:mm:ss o hhmmss|")
            End If
        ElseIf Me.strTipo = "M" Then
            If System.Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 128933554396419349, _
                    "Inserire solo tempi reali nel formato |hh" + Me.strTimeSep + "mm o hhmm|")
            Else
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 128933554586114133, _
                    "Inserire solo tempi reali nel formato |hh:mm o hhmm|")
            End If
        Else
            If System.Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag = "it-IT" Then
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 127792293580000000, _
                    "Inserire solo date reali nel formato |gg/mm/aa, ggmmaa, gg/mm/aaaa, ggmmaaaa| seguite da uno spazio e da tempi nel formato |hh" + Me.strTimeSep + "mm" + Me.strTimeSep + "ss o hhmmss|")
            Else
                Me.strErrorFormatData = Me.oMenu.oApp.Tr(Me, 127792293601875000, _
                    "Inserire solo date e tempi reali nel formato |" + _
                    Me.strDateFormat + ", " + _
                    Me.strDateFormat.Replace(Me.strDateSeparator, "") + ", " + _
                    Me.strDateFormat.Replace("yyyy", "yy") + ", " + _
                    Me.strDateFormat.Replace(Me.strDateSeparator, "").Replace("yyyy", "yy") + "| seguite da uno spazio e da tempi nel formato |hh:mm:ss o hhmmss|")
            End If
        End If
        ' A control that is disabled at setup gets the form's read-only colour instead of the
        ' standard one saved above.
        If Not Me.Enabled Then
            Me.BackColor = frmBase.rgbReadOnly
        End If
    End Sub
    Public Sub NTSTextBoxData_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Me.strTipo = "D" Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.I
                    If Me.Text.Trim = "" Then
                        Me.NTSTextDB = CType(CLN__STD.NTSCDate(Date.Now.ToShortDateString).AddDays(-1), String)
                    Else
                        ' Clamped at 1900-01-01 rather than dtValoreMin: any date at or below it
                        ' is set to exactly 1900-01-01.
                        If CLN__STD.NTSCDate(Me.Text) > New Date(1900, 1, 1) Then
                            Me.NTSTextDB = CType(CLN__STD.NTSCDate(Me.Text).AddDays(-1), String)
                        Else
                            Me.NTSTextDB = CType(New Date(1900, 1, 1), String)
                        End If
                    End If
                    e.Handled = True
                Case System.Windows.Forms.Keys.D
                    If Me.Text.Trim = "" Then
                        Me.NTSTextDB = CType(CLN__STD.NTSCDate(Date.Now.ToShortDateString).AddDays(1), String)
                    Else
                        If CLN__STD.NTSCDate(Me.Text) < New Date(2099, 12, 31) Then
                            Me.NTSTextDB = CType(CLN__STD.NTSCDate(Me.Text).AddDays(1), String)
                        Else
                            Me.NTSTextDB = CType(New Date(2099, 12, 31), String)
                        End If
                    End If
                    e.Handled = True
                Case System.Windows.Forms.Keys.O
                    ' If the text already shows today, it is first set to yesterday so that the
                    ' assignment of today's date below differs from the current text.
                    If Me.Text = Date.Now.ToShortDateString Then
                        Me.Text = CType(CLN__STD.NTSCDate(Date.Now.ToShortDateString).AddDays(-1), String)
                    End If
                    Me.NTSTextDB = CType(CLN__STD.NTSCDate(Date.Now.ToShortDateString), String)
                    e.Handled = True
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Runs for every text change. While the control has focus and a key is down, it does nothing,
    ''' so partial typing is not validated.
    ''' </summary>
    Public Sub NTSTextBoxData_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dt As DateTime = Date.Now
        If Me.Focused And bKeydown Then
        Else
            ' For changes not made by typing, such as a binding or a program assignment,
            ' Validating runs only when the new text means a different date from strOldValue, or
            ' when strOldValue does not parse at all.
            If Not bKeydown Then
                If Me.Text = "" Then
                    ' An empty text stops here when CheckControlloScollegatoXcheNonVisibile
                    ' returns true, before any validation.
                    If Me.CheckControlloScollegatoXcheNonVisibile() Then Exit Sub
                End If
                If DateTime.TryParse(Me.strOldValue, dt) Then
                    If CLN__STD.NTSCDate(Me.Text) <> CLN__STD.NTSCDate(Me.strOldValue) Then
                        Me.NTSTextBoxData_Validating(Me, Nothing)
                    End If
                Else
                    Me.NTSTextBoxData_Validating(Me, Nothing)
                End If
            End If
            If Me.Text = "" AndAlso Me.bAllowNull Then
                Exit Sub
            End If
            ' Rewrites parsable text into the canonical format for its type. The assignment raises
            ' TextChanged again; that pass finds the text already canonical and reaches
            ' OnValidated below. Exit Sub stops the outer pass from running it a second time.
            If DateTime.TryParse(Me.Text, dt) Then
                Select Case Me.strTipo
                    Case "D"
                        If Me.Text <> dt.ToString(Me.strDateFormat) Then
                            Me.Text = dt.ToString(Me.strDateFormat)
                            Exit Sub
                        End If
                    Case "O"
                        If Me.Text <> dt.ToString(Me.strTimeFormat) Then
                            Me.Text = dt.ToString(Me.strTimeFormat)
                            Exit Sub
                        End If
                    Case "M"
                        If Me.Text <> dt.ToString(Me.strTimeFormat) Then
                            Me.Text = dt.ToString(Me.strTimeFormat)
                            Exit Sub
                        End If
                    Case "X"
                        If Me.Text <> dt.ToString(Me.strDateTimeFormat) Then
                            Me.Text = dt.ToString(Me.strDateTimeFormat)
                            Exit Sub
                        End If
                End Select
            End If
            ' Raising Validated runs NTSTextBoxData_Validated, which refreshes strOldValue and may
            ' raise ValidatedAndChanged, only for fields set up with a name.
            If Me.strNomeCampo <> "" Then Me.OnValidated(Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Called by the control's Validating event and directly by TextChanged with e as Nothing, so
    ''' it never cancels. Rejected input is handled by putting the old value back instead.
    ''' </summary>
    Public Sub NTSTextBoxData_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)


        If bInSetDate Then Exit Sub

        ' Marker meaning "no new value". Only the comparison further down checks for it, and any
        ' replacement means Text must be rewritten.
        Dim strNewValue As String = "@'°§"
        Dim strToSet As String = ""
        Dim strToSetTime As String = ""

        ' Widens a two-digit-year pattern to four digits for good: for example, "dd/MM/yy" becomes
        ' "dd/MM/yyyy". The field keeps the change, so NTSGetFormatData reports it from then on.
        If Me.strDateFormat.IndexOf("yyyy") = -1 Then
            Me.strDateFormat = Me.strDateFormat.Replace("yy", "yyyy")
        End If
        If Me.strDateTimeFormat.IndexOf("yyyy") = -1 Then
            Me.strDateTimeFormat = Me.strDateTimeFormat.Replace("yy", "yyyy")
        End If

        ' With no field name there are no messages, range check or binding work. Text is only
        ' re-parsed with the it-IT culture and reformatted.
        If Me.strNomeCampo = "" Then
            If Me.Text.Trim <> "" Then
                strToSet = Me.Text
                Try
                    Select Case Me.strTipo
                        Case "D"
                            strToSet = DateTime.Parse(Me.Text, ci).ToString(Me.strDateFormat)
                        Case "O"
                            strToSet = DateTime.Parse(Me.Text, ci).ToString(Me.strTimeFormat)
                        Case "M"
                            strToSet = DateTime.Parse(Me.Text, ci).ToString(Me.strTimeFormat)
                        Case "X"
                            strToSet = DateTime.Parse(Me.Text, ci).ToString(Me.strDateTimeFormat)
                    End Select
                Catch ex As Exception
                    ' When parsing fails and EXT is set, the current time is used in the type's
                    ' format. Otherwise the text is left as typed.
                    If Me.EXT Then
                        Select Case Me.strTipo
                            Case "D"
                                strToSet = DateTime.Parse(CStr(Date.Now), ci).ToString(Me.strDateFormat)
                            Case "O"
                                strToSet = DateTime.Parse(CStr(Date.Now), ci).ToString(Me.strTimeFormat)
                            Case "M"
                                strToSet = DateTime.Parse(CStr(Date.Now), ci).ToString(Me.strTimeFormat)
                            Case "X"
                                strToSet = DateTime.Parse(CStr(Date.Now), ci).ToString(Me.strDateTimeFormat)
                        End Select
                    End If

                End Try

                If Me.Text <> strToSet Then
                    ' Guards the assignment below because it raises TextChanged, which would call
                    ' back into this method.
                    bInSetDate = True
                    Me.Text = strToSet
                    bInSetDate = False
                    strToSet = ""
                End If
            End If
        Else
            ' Stops re-entry while this method itself assigns Text further down.
            If Me.bIsInValidating Then Exit Sub
            If Not CLN__STD.IsBis Then
                If Me.strTipo = "D" Then
                    ' Unless CLN__STD.IsBis is set, a lone o, i or d in a date field is left
                    ' alone, since those letters are the KeyDown shortcuts.
                    If Me.Text.ToLower = "o" OrElse Me.Text.ToLower = "i" OrElse Me.Text.ToLower = "d" Then
                        Exit Sub
                    End If
                End If
            End If
            Dim dt As DateTime
            ' strOldValue is made usable as a fallback before any check. When it does not parse,
            ' it becomes empty if nulls are allowed, or dtValoreMin in the type's format
            ' otherwise.
            If Not DateTime.TryParse(Me.strOldValue, dt) Then
                If Me.bAllowNull Then
                    Me.strOldValue = ""
                Else
                    Select Case Me.strTipo
                        Case "D"
                            Me.strOldValue = Me.dtValoreMin.ToString(Me.strDateFormat)
                        Case "O"
                            Me.strOldValue = Me.dtValoreMin.ToString(Me.strTimeFormat)
                        Case "M"
                            Me.strOldValue = Me.dtValoreMin.ToString(Me.strTimeFormat)
                        Case "X"
                            Me.strOldValue = Me.dtValoreMin.ToString(Me.strDateTimeFormat)
                    End Select
                End If
            End If

            ' Position of the first space in the trimmed text. For "X" it divides the date part
            ' from the time part.
            Dim posSpace As Int32 = Me.Text.Trim.IndexOf(" ")
            If Me.Text.Trim = "" Then
                ' Empty input in a field that refuses nulls reverts to strOldValue with a message.
                ' In a field that allows nulls, strToSet stays blank, so the range check is
                ' skipped.
                If Not Me.bAllowNull Then
                    strNewValue = Me.strOldValue
                    strToSet = strNewValue
                    Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222124062500, _
                                 "Nel campo '|" + strNomeCampo + "|' è necessario inserire un valore"))
                    strTextEnter = strOldValue
                    Me.SelectAll()
                Else
                    strToSet = Me.Text
                End If
            ElseIf Me.strTipo = "X" And posSpace = -1 Then
                strNewValue = Me.strOldValue
                strToSet = strNewValue
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222124218750, _
                          "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                          "(valore " + "'|" + strToSet + "|') non è corretto. |" + Me.strErrorFormatData + "|"))
                Me.strTextEnter = Me.strOldValue
                Me.SelectAll()
            Else
                strToSet = Me.Text.Trim
                Select Case Me.strTipo
                    Case "D"
                        ' CheckDate and CheckTime return the normalised value, or the relevant
                        ' part of strOldValue after showing their own message.
                        strToSet = CheckDate(strToSet)
                    Case "O"
                        strToSet = CheckTime(strToSet)
                    Case "M"
                        strToSet = CheckTime(strToSet)
                    Case "X"
                        If posSpace <> -1 Then
                            strToSetTime = strToSet.Substring(posSpace + 1)
                            strToSet = strToSet.Substring(0, posSpace)
                            strToSet = CheckDate(strToSet)
                            strToSetTime = CheckTime(strToSetTime)
                            strToSet = strToSet + " " + strToSetTime
                        End If
                End Select
                ' A new value is recorded only when normalising changed the text. Otherwise the
                ' marker stays and the text is kept.
                If strToSet <> Me.Text Then
                    strNewValue = strToSet
                End If
            End If

            ' Parsed with the current culture and compared as full date-times. A time-only string
            ' such as "14:30" parses as today at that time, so for "O" and "M" the bounds apply to
            ' today's date as well.
            If strToSet.Trim <> "" AndAlso (DateTime.Parse(strToSet) < dtValoreMin Or DateTime.Parse(strToSet) > dtValoreMax) Then
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222124375000, _
                             "Nel campo '|" + strNomeCampo.ToUpper + "|' occorre inserire una data compresa tra |" + dtValoreMin.ToString(Me.strDateFormat) + "| e |" + dtValoreMax.ToString(Me.strDateFormat) + "|"))
                strNewValue = Me.strOldValue
                strTextEnter = Me.strOldValue
                Me.SelectAll()
            End If
            If strNewValue <> "@'°§" Then
                Me.bIsInValidating = True
                If Me.Text <> strNewValue Then
                    ' The first binding's source is treated as a BindingSource and its current row
                    ' is written directly. This happens only when there is a binding and
                    ' strOldValue is not empty.
                    If Me.DataBindings.Count <> 0 And Me.strOldValue <> "" Then
                        Dim bs As BindingSource = CType(Me.DataBindings(0).DataSource, BindingSource)
                        If strNewValue = "" Then
                            If bs.Current(Me.DataBindings(0).BindingMemberInfo.BindingField).Equals(DBNull.Value) Then
                                bs.Current(Me.DataBindings(0).BindingMemberInfo.BindingField) = DBNull.Value
                            End If
                        Else
                            ' A null field takes the new string. A non-null field is overwritten
                            ' only when its parsed date differs, so the same value in a different
                            ' text form does not dirty the row.
                            If bs.Current(Me.DataBindings(0).BindingMemberInfo.BindingField).Equals(DBNull.Value) Then
                                bs.Current(Me.DataBindings(0).BindingMemberInfo.BindingField) = strNewValue
                            Else
                                If DateTime.Parse(bs.Current(Me.DataBindings(0).BindingMemberInfo.BindingField).ToString) <> DateTime.Parse(strNewValue) Then
                                    bs.Current(Me.DataBindings(0).BindingMemberInfo.BindingField) = strNewValue
                                End If
                            End If

                        End If
                    End If
                    ' Assigning Text fires TextChanged and then the Validated handler, which sets
                    ' strOldValue to the new text. The pre-edit value saved in strToSet is put
                    ' back afterwards.
                    strToSet = Me.strOldValue
                    Me.Text = strNewValue
                    Me.SelectAll()
                    Me.strOldValue = strToSet
                End If
            Else
                ' Covers a field cleared to empty where nulls are allowed: the bound column is set
                ' to DBNull when the old value was not empty.
                If Me.Text <> Me.strOldValue And Me.Text = strToSet.Trim And Me.Text = "" Then
                    If Me.DataBindings.Count <> 0 And Me.strOldValue <> "" Then
                        Dim bs As BindingSource = CType(Me.DataBindings(0).DataSource, BindingSource)
                        bs.Current(Me.DataBindings(0).BindingMemberInfo.BindingField) = DBNull.Value
                    End If
                End If
            End If
            Me.bIsInValidating = False
        End If
    End Sub

    ''' <summary>
    ''' Runs after Validating and also from OnValidated in TextChanged. An empty text in a field
    ''' that allows nulls is not reformatted.
    ''' </summary>
    Public Sub NTSTextBoxData_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.Text.Trim = "" AndAlso Me.bAllowNull Then
        Else
            ' With the calendar open, an empty text in a field that refuses nulls gets strOldValue
            ' back only when that old value means 1900-01-01.
            If (Me.Text = "" AndAlso Not Me.bAllowNull AndAlso Me.bShowCalendar) Then
                If Me.strOldValue <> "" Then
                    If CLN__STD.NTSCDate(Me.strOldValue) = New Date(1900, 1, 1) Then
                        Me.Text = Me.strOldValue
                    End If
                End If
            End If


            ' Shortcut letters in a date field are left for KeyDown and skip everything that
            ' follows, including the strOldValue update and the change event.
            If Me.strTipo = "D" And (Me.Text.ToLower = "o" Or Me.Text.ToLower = "i" Or Me.Text.ToLower = "d") Then
                Exit Sub
            End If
            ' DateTime.Parse uses the current culture here. "X" and any unset type share the Else
            ' case and get the full date-time format.
            Select Case Me.strTipo
                Case "D"
                    Me.Text = DateTime.Parse(Me.Text).ToString(Me.strDateFormat)
                Case "O"
                    Me.Text = DateTime.Parse(Me.Text).ToString(Me.strTimeFormat)
                Case "M"
                    Me.Text = DateTime.Parse(Me.Text).ToString(Me.strTimeFormat)
                Case Else
                    Me.Text = DateTime.Parse(Me.Text).ToString(Me.strDateTimeFormat)
            End Select
        End If
        ' While the calendar is shown, strOldValue and the change event stay as they are, so
        ' picking from the calendar is not yet taken as the new value.
        If Not Me.bShowCalendar Then Me.strOldValue = Me.Text
        Me.bKeydown = False

        If Not frmBase Is Nothing Then
            ' Runs the form script named after the control plus "_Validated", for example
            ' "txtData_Validated", when the control is on a form.
            Me.frmBase.NTSScriptExec(MyBase.Name.ToString + "_Validated", Me, Nothing)
        End If

        If Me.Text <> strTextEnter And Not Me.bShowCalendar Then
            RaiseEvent ValidatedAndChanged(sender, e)
            strTextEnter = Me.Text
        End If

    End Sub


    ''' <summary>
    ''' Expands shorthand date input into the current culture's format. On any failure it shows a
    ''' message, only when a field name is set, and returns the date part of strOldValue.
    ''' </summary>
    Public Function CheckDate(ByVal dtIn As String) As String
        Dim strOldVal As String = Me.strOldValue
        ' For "X" values, strOldValue holds date and time, so only the part before the space is
        ' used as the fallback. The input is also cut at its first space.
        If (strOldVal.Trim.Length > 0 AndAlso strOldVal.IndexOf(" ") > -1) Then
            strOldVal = Me.strOldValue.Substring(0, Me.strOldValue.IndexOf(" "))
        End If
        If dtIn.IndexOf(" ") > -1 Then dtIn = dtIn.Substring(0, dtIn.IndexOf(" "))
        Dim strTmp As String
        ' Four bare digits are taken as day and month, and the current year is appended to give
        ' eight digits. This is skipped for patterns starting "M/d/".
        If dtIn.Length = 4 And IsNumeric(dtIn) Then
            If Not Me.strDateFormat.StartsWith("M/d/") Then dtIn = dtIn + Date.Now.Year.ToString
        End If

        ' A pattern shorter than 10 characters, such as "d/M/yyyy", accepts any length from 3 to
        ' 10. A full-length pattern accepts only 4, 6, 8 or 10 characters.
        If Me.strDateFormat.Length < 10 Then
            If dtIn.Length < 3 Or dtIn.Length > 10 Then
                If Me.strNomeCampo <> "" Then
                    Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222124531250, _
                                "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                                "(valore " + "'|" + dtIn + "|') non è corretto. |" + Me.strErrorFormatData + "|"))
                    Me.strTextEnter = Me.strOldValue
                End If
                Return strOldVal
            End If
        Else
            If dtIn.Length <> 4 And _
               dtIn.Length <> 6 And _
               dtIn.Length <> 8 And _
               dtIn.Length <> 10 Then
                If Me.strNomeCampo <> "" Then
                    Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222124687500, _
                                "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                                "(valore " + "'|" + dtIn + "|') non è corretto. |" + Me.strErrorFormatData + "|"))
                    Me.strTextEnter = Me.strOldValue
                End If
                Return strOldVal
            End If
        End If

        ' Digits with no separator are split from the right. If there are at least four and the
        ' last four start with "20", they are a four-digit year. Otherwise the last two are the
        ' year.
        If Me.strDateFormat.Length < 10 Then
            If dtIn.IndexOf(Me.strDateSeparator) < 0 Then
                If dtIn.Length >= 4 AndAlso dtIn.Substring(dtIn.Length - 4, 2) = "20" Then
                    strTmp = Me.strDateSeparator & dtIn.Substring(dtIn.Length - 4)
                    dtIn = dtIn.Substring(0, dtIn.Length - 4)
                Else
                    strTmp = Me.strDateSeparator & dtIn.Substring(dtIn.Length - 2)
                    dtIn = dtIn.Substring(0, dtIn.Length - 2)
                End If
                ' The remaining day-month digits are split by count. For example, "150399" keeps
                ' "/99" as the year, leaves "1503", goes to case 2 and gives "15/03/99". Three
                ' digits split one and two, and two digits split one and one.
                Select Case dtIn.Length - 2
                    Case 0
                        dtIn = dtIn.Substring(0, 1) + Me.strDateSeparator + dtIn.Substring(1, 1) + strTmp
                    Case 2
                        dtIn = dtIn.Substring(0, 2) + Me.strDateSeparator + dtIn.Substring(2, 2) + strTmp

                    Case 1
                        dtIn = dtIn.Substring(0, 1) + Me.strDateSeparator + dtIn.Substring(1, 2) + strTmp
                End Select
            End If
        Else
            ' Full-length patterns are split by position: eight digits without a separator become
            ' two, two and four; six characters become two, two and two.
            If dtIn.Length = 8 Then
                If dtIn.IndexOf(Me.strDateSeparator) < 0 Then
                    dtIn = dtIn.Substring(0, 2) + Me.strDateSeparator + dtIn.Substring(2, 2) + Me.strDateSeparator + dtIn.Substring(4, 4)
                End If
            End If

            If dtIn.Length = 6 Then
                dtIn = dtIn.Substring(0, 2) + Me.strDateSeparator + dtIn.Substring(2, 2) + Me.strDateSeparator + dtIn.Substring(4, 2)
            End If
        End If
        Try
            Dim dt2 As Date
            ' The final parse uses the current culture and reformats to strDateFormat, which
            ' Validating has widened to a four-digit year.
            dt2 = DateTime.Parse(dtIn)
            Return dt2.ToString(Me.strDateFormat)
        Catch ex As System.Exception
            If Me.strNomeCampo <> "" Then
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222124843750, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + dtIn + "|') " + " non è corretto. |" + Me.strErrorFormatData + "|"))
                Me.strTextEnter = Me.strOldValue
            End If
            Return strOldVal
        End Try

    End Function

    ''' <summary>
    ''' Expands shorthand time input to HH:mm or HH:mm:ss, with strTimeSep as the separator, and
    ''' checks hours 0-23, minutes 0-59 and seconds 0-59. Each failure shows a message, sets
    ''' strTextEnter to strOldValue and returns the time part of strOldValue.
    ''' </summary>
    Public Function CheckTime(ByVal tmIn As String) As String

        Dim posSep, h, m, s As Int32
        Dim dt As Decimal = 0D

        Dim strOldVal As String = Me.strOldValue
        ' For date-time values, only the part after the first space of strOldValue is the
        ' fallback.
        If (strOldVal.Trim.Length > 0 AndAlso strOldVal.IndexOf(" ") > -1) Then
            strOldVal = strOldVal.Substring(strOldVal.IndexOf(" ") + 1)
        End If
        Try
            ' Comma, colon and dot are all accepted as separators and turned into strTimeSep
            ' before anything else.
            tmIn = tmIn.Replace(",", Me.strTimeSep).Replace(":", Me.strTimeSep).Replace(".", Me.strTimeSep)
            posSep = tmIn.IndexOf(Me.strTimeSep)
            If posSep > 0 Then
                ' The Double.Parse result is not used again. It only sends input that is not a
                ' number after this rewrite to the catch block.
                dt = CDec(Double.Parse(tmIn.Substring(0, posSep + 1).Replace(Me.strTimeSep, ".") + tmIn.Substring(posSep).Replace(Me.strTimeSep, "")))
            Else
                dt = CDec(Double.Parse(tmIn))
            End If

        Catch ex As System.Exception
            If Me.strTipo = "O" Then
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222125000000, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') non è corretto. Inserire solo ore, minuti e secondi reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
            Else
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 128933554844405301, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') non è corretto. Inserire solo ore, minuti e secondi reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HH:MM|"))
            End If
            Me.strTextEnter = Me.strOldValue
            Return strOldVal
        End Try

        ' Input without a separator is split by length: "9" becomes "9" plus separator plus "00",
        ' "1430" becomes "14" plus separator plus "30", and "143005" becomes "14", "30" and "05"
        ' joined by separators.
        If tmIn.IndexOf(Me.strTimeSep) < 0 Then
            If tmIn.Length < 3 Then
                tmIn = tmIn + Me.strTimeSep + "00"
            ElseIf tmIn.Length < 5 Then
                tmIn = tmIn.Substring(0, 2) + Me.strTimeSep + tmIn.Substring(2)
            ElseIf tmIn.Length < 7 Then
                tmIn = tmIn.Substring(0, 2) + Me.strTimeSep + tmIn.Substring(2, 2) + Me.strTimeSep + tmIn.Substring(4)
            End If
        End If

        ' A single-digit hour gets a leading zero, so "9" plus separator plus "30" becomes "09"
        ' plus separator plus "30" and reaches length 5.
        If tmIn.Substring(1, 1) = Me.strTimeSep Then
            tmIn = "0" + tmIn
        End If
        ' From here the value must be exactly HH plus separator plus mm (5 characters) or HH, mm
        ' and ss with separators (8 characters). Either length passes for "O" and for "M".
        If tmIn.Length <> 5 And tmIn.Length <> 8 Then
            If Me.strTipo = "O" Then
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 128933555071132757, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
            Else
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 128933554890188309, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') non è corretto. Inserire solo ore, minuti e secondi reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HH:MM|"))
            End If
            Me.strTextEnter = Me.strOldValue
            Return strOldVal
        End If

        If tmIn.Substring(2, 1) <> Me.strTimeSep Then
            If Me.strTipo = "O" Then
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 128933555123634773, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
            Else
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 128933554943315349, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') non è corretto. Inserire solo ore, minuti e secondi reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HH:MM|"))
            End If
            Me.strTextEnter = Me.strOldValue
            Return strOldVal
        End If

        h = Integer.Parse(tmIn.Substring(0, 2))
        If h < 0 Or h > 23 Then
            Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222125468750, _
                        "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                        "(valore " + "'|" + Me.Text + "|') " + " non è corretto. L'ORA non è corretta"))
            Me.strTextEnter = Me.strOldValue
            Return strOldVal
        End If

        m = Integer.Parse(tmIn.Substring(3, 2))
        If m < 0 Or m > 59 Then
            Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222125625000, _
                        "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                        "(valore " + "'|" + Me.Text + "|') " + " non è corretto. I MINUTI non sono corretti"))
            Me.strTextEnter = Me.strOldValue
            Return strOldVal
        End If

        ' Seconds are checked only for the 8-character form. That form needs a separator at
        ' position 5 and seconds from 00 to 59.
        If tmIn.Length > 5 Then
            If tmIn.Substring(5, 1) <> Me.strTimeSep Then
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222125781250, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') " + " non è corretto. Inserire solo ore e minuti reali nel formato |H o HH o HHMM o HH,MM o HH.MM o HHMMSS o HH,MM,SS o HH.MM.SS o HH:MM:SS|"))
                Me.strTextEnter = Me.strOldValue
                Return strOldVal
            End If

            s = Integer.Parse(tmIn.Substring(6, 2))
            If s < 0 Or s > 59 Then
                Me.oMenu.App.MsgBoxErr(Me.oMenu.oApp.Tr(Me, 127791222125937500, _
                            "Il valore inserito nel campo " + "'|" + Me.strNomeCampo.ToUpper + "|' " + _
                            "(valore " + "'|" + Me.Text + "|') " + " non è corretto. I SECONDI non sono corretti"))
                Me.strTextEnter = Me.strOldValue
                Return strOldVal
            End If
        End If
        Return tmIn

    End Function
    Public ReadOnly Property NTSGetTipo() As String
        Get
            Return Me.strTipo
        End Get
    End Property
    ''' <summary>
    ''' Returns the date pattern as it stands. After the first validation this may be the widened
    ''' four-digit-year version.
    ''' </summary>
    Public ReadOnly Property NTSGetFormatData() As String
        Get
            Return Me.strDateFormat
        End Get
    End Property

    ''' <summary>
    ''' Parses with the it-IT culture and formats with the current culture's date pattern.
    ''' Unparsable input throws to the caller.
    ''' </summary>
    Public Function NTSConvertStringToDateFormat(ByVal strIn As String) As String

        Return DateTime.Parse(strIn, ci).ToString(Me.strDateFormat)
    End Function

    Public ReadOnly Property NTSGetTimeFormat() As String
        Get
            Return Me.strTimeFormat
        End Get
    End Property

    ''' <summary>
    ''' Pads or truncates the digits after the first separator to the type's width, then parses with
    ''' it-IT. For "M", "9,3" becomes "9" plus separator plus "30", and "14" becomes "14" plus
    ''' separator plus "00", both formatted as HH:mm.
    ''' </summary>
    Public Function NTSConvertStringToTimeFormat(ByVal strIn As String) As String
        strIn = strIn.Replace(",", Me.strTimeSep).Replace(":", Me.strTimeSep).Replace(".", Me.strTimeSep)

        Dim pos, decimali As Int32

        decimali = 4
        Select Case Me.strTipo
            Case "D"
                decimali = 4
            Case "O"
                decimali = 4
            Case "M"
                decimali = 2
            Case "X"
                decimali = 4
            Case Else
                decimali = 4
        End Select

        pos = strIn.IndexOf(Me.strTimeSep)
        If pos = -1 Then
            strIn = strIn + Me.strTimeSep + "0".PadRight(decimali, "0"c).Substring(0, decimali)
        Else
            strIn = strIn.Substring(0, pos) + Me.strTimeSep + strIn.Substring(pos + 1).PadRight(decimali, "0"c).Substring(0, decimali)
        End If
        Return DateTime.Parse(strIn, ci).ToString(Me.strTimeFormat)
    End Function
    ''' <summary>
    ''' Releases the menu reference and unhooks the four handlers added in the constructor before
    ''' the base control disposes.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Me.oMenu = Nothing
            Me.strTimeSep = Nothing
            RemoveHandler MyBase.TextChanged, AddressOf Me.NTSTextBoxData_TextChanged
            RemoveHandler MyBase.Validating, AddressOf Me.NTSTextBoxData_Validating
            RemoveHandler MyBase.Validated, AddressOf Me.NTSTextBoxData_Validated
            RemoveHandler MyBase.KeyDown, AddressOf Me.NTSTextBoxData_KeyDown
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Date view of the text. It is hidden from the property grid and from designer serialization,
    ''' so forms never persist it. Reads go through CLN__STD.NTSCDate and writes go through
    ''' NTSTextDB.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> _
        Public Overridable Property TextData() As Date
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return CLN__STD.NTSCDate(Me.Text)
        End Get
        <System.Diagnostics.DebuggerStepThrough()> _
        Set(ByVal NewVal As Date)
            Me.NTSTextDB = CLN__STD.NTSCStr(NewVal)
        End Set
    End Property
End Class
