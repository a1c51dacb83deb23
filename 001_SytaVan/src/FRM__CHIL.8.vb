' Partial form class with helpers that walk the form's control tree recursively. They renumber tab
' order by screen position, locate the focused control and the next focusable one, find controls,
' bar items or grid views by name or type, prepare zoom parameters and wrap a modal memo editor.
' NTSCorreggiTabIndex keeps its running counter in nTabIndexMax and records named controls in
' dttTabIndex; both are reset only when it is called with the form itself, so renumbering must
' start from the form. NTSFindNextControlTabindex rebuilds a fresh DataTable snapshot through
' NTSEnumControls on every call instead of reusing dttTabIndex.
Imports System.Data.SqlClient
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__TYPE
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports SytaVan.NTSGrid

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Dichiarazione variabili "

#End Region

#Region " Properties "


#End Region

#Region " Private "
    ''' <summary>
    ''' Fills strNomeFile, strVerFile, strServer and strClasse from reflection on the running form
    ''' type. When the assembly has an empty Location, the base type and its assembly are read
    ''' instead.
    ''' </summary>
    Private Sub GetServerClasseName()
        '------------------------------------------------------------------------
        'Ritorna il nome del server e della classe (CLAS___)
        '------------------------------------------------------------------------
        strNomeFile = Me.GetType.Assembly.GetName.Name
        ' An empty Location falls back to the base type's assembly name for strNomeFile.
        If Me.GetType.Assembly.Location = "" Then
            strNomeFile = Me.GetType.BaseType.Assembly.GetName.Name
        End If
        strVerFile = Me.GetType.AssemblyQualifiedName.ToString
        ' The version is the text between "Version=" (8 characters skipped) and the next comma of
        ' the assembly-qualified name.
        strVerFile = strVerFile.Substring(strVerFile.IndexOf("Version=") + 8)
        strVerFile = strVerFile.Substring(0, strVerFile.IndexOf(","))
        ' The server and class split uses the same choice between this type and its base type as
        ' the assembly name above.
        If Me.GetType.Assembly.Location = "" Then
            If Me.GetType.BaseType.ToString.IndexOf(".") > -1 Then
                ' Splits on the first dot only. For example, "SytaVan.NTSGrid" gives server
                ' "SytaVan" and class "NTSGrid", and any further dots stay in the class part.
                strServer = Me.GetType.BaseType.ToString.Substring(0, Me.GetType.BaseType.ToString.IndexOf("."))
                strClasse = Me.GetType.BaseType.ToString.Substring(strServer.Length + 1)
            Else
                ' A type name without a dot gets this fixed server string, and the whole name
                ' becomes the class.
                strServer = "xxxxxxxxxx"
                strClasse = Me.GetType.BaseType.ToString
            End If
        Else
            If Me.GetType.ToString.IndexOf(".") > -1 Then
                strServer = Me.GetType.ToString.Substring(0, Me.GetType.ToString.IndexOf("."))
                strClasse = Me.GetType.ToString.Substring(strServer.Length + 1)
            Else
                strServer = "xxxxxxxxxx"
                strClasse = Me.GetType.ToString
            End If
        End If
    End Sub

#End Region

#Region " Friend "
    ''' <summary>
    ''' Assigns consecutive TabIndex values in depth-first order: siblings are sorted by Top then
    ''' Left, and each container's children are numbered right after the container. With B at
    ''' (10,5), A at (10,50) and C at (40,0), B gets 0, A gets 1 and C gets 2. Returns the first
    ''' enabled TabStop control found, preferring one inside a container over the container itself.
    ''' Only the top-level call (no Parent) also gives that control the focus.
    ''' </summary>
    Public Function NTSCorreggiTabIndex(ByVal ctrlStart As Control) As Control
        '------------------------------------------------------------------------------------
        'Corregge il tabindex secondo la posizione dei controlli (Top, Left), 
        'ignora i controlli di tipo CheckBox e DataGridView
        '------------------------------------------------------------------------------------
        Dim nLen As Integer
        Dim dttSort As New DataTable
        Dim ctrlFocused As Control
        Dim ctrlReturn As Control = Nothing
        Dim ctrlTmp As Control = Nothing
        Dim dtrSort() As DataRow
        Dim bEdit As Boolean = False

        ' Only a call made with the form itself resets the shared counter and rebuilds
        ' dttTabIndex. Recursive calls keep counting on from the same counter.
        If ctrlStart.Name = Me.Name Then
            nTabIndexMax = -1
            dttTabIndex.Clear()
            dttTabIndex.Columns.Clear()
            dttTabIndex.Columns.Add("ctrl", GetType(System.Windows.Forms.Control))
            dttTabIndex.Columns.Add("ctrlname", GetType(System.String))
            dttTabIndex.Columns.Add("tabindex", GetType(System.Int32))
            dttTabIndex.Columns.Add("editable", GetType(System.Boolean))
        End If

        dttSort.Columns.Add("Top", GetType(Integer))
        dttSort.Columns.Add("Left", GetType(Integer))
        dttSort.Columns.Add("Ctrl", GetType(Control))
        dttSort.Columns.Add("Name", GetType(String))

        ' CheckBox and DataGridView types are matched by substring of the full type name, and
        ' their children keep their own tab indices.
        If ctrlStart.GetType.ToString.IndexOf("CheckBox") > -1 Or ctrlStart.GetType.ToString.IndexOf("DataGridView") > -1 Then
            Return Nothing
        End If
        For Each ctrlEnum As Control In ctrlStart.Controls
            dttSort.Rows.Add(ctrlEnum.Top, ctrlEnum.Left, ctrlEnum, ctrlEnum.Name)
        Next
        ' Rows are sorted through DataTable.Select, so equal Top values are ordered by Left.
        dttSort.AcceptChanges()
        dtrSort = dttSort.Select(Nothing, "Top, Left")
        For nLen = 0 To dtrSort.Length - 1
            nTabIndexMax = nTabIndexMax + 1
            ctrlFocused = CType(dtrSort(nLen)("Ctrl"), Control)
            ctrlFocused.TabIndex = nTabIndexMax
            ' Unnamed controls are still renumbered but are not recorded in dttTabIndex.
            If ctrlFocused.Name <> "" Then
                ' The editable flag compares exact short type names, so subclasses with other
                ' names count as not editable.
                If ctrlFocused.GetType.Name = "NTSTextBoxNum" OrElse ctrlFocused.GetType.Name = "NTSTextBoxStr" _
                    OrElse ctrlFocused.GetType.Name = "NTSCheckBox" OrElse ctrlFocused.GetType.Name = "NTSRadioButton" _
                    OrElse ctrlFocused.GetType.Name = "NTSComboBox" OrElse ctrlFocused.GetType.Name = "NTSGrid" Then
                    bEdit = True
                Else
                    bEdit = False
                End If
                dttTabIndex.Rows.Add(ctrlFocused, ctrlFocused.Name, nTabIndexMax, bEdit)
            End If
            If ctrlFocused.HasChildren Then
                ' The recursive call numbers the children immediately, before the next sibling
                ' gets its index.
                ctrlTmp = NTSCorreggiTabIndex(ctrlFocused)
                If ctrlReturn Is Nothing AndAlso ctrlTmp IsNot Nothing Then
                    ctrlReturn = ctrlTmp
                End If
            End If
            If ctrlFocused.TabStop AndAlso ctrlFocused.Enabled AndAlso ctrlReturn Is Nothing Then
                ctrlReturn = ctrlFocused
            End If
        Next
        ' When a candidate exists but is not a TabStop, the top-level call returns Nothing. Any
        ' exception raised while focusing also returns Nothing.
        Try
            If Not ctrlStart Is Nothing Then
                If ctrlStart.Parent Is Nothing Then
                    If Not ctrlReturn Is Nothing Then
                        If ctrlReturn.TabStop Then
                            ctrlReturn.Focus()
                        Else
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If
                End If
            Else
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try
        Return ctrlReturn
    End Function

    ''' <summary>
    ''' Depth-first search under ctrlStart for the focused control. When the focus sits in an inner
    ''' editor, it returns the owning control instead.
    ''' </summary>
    Public Function NTSFindControlFocused(ByVal ctrlStart As Control) As Control
        '------------------------------------------------------------------------------------
        'Cerca il controllo attualmente focalizzato
        '------------------------------------------------------------------------------------
        Dim ctrlFind As Control = Nothing
        If ctrlStart.Name = Me.Name Then
            ' A modal form that does not hold the focus is focused first, so the search below can
            ' find a focused child.
            If Not Me.ContainsFocus AndAlso Me.Modal Then
                Me.Focus()
            End If
        End If
        For Each ctrlEnum As Control In ctrlStart.Controls
            If ctrlEnum.Focused Then
                ' A DataGridView in-cell editor has the editing panel as its parent, so the
                ' grandparent is the grid itself.
                If ctrlEnum.GetType.ToString.IndexOf("System.Windows.Forms.DataGridViewTextBoxEditingControl") > -1 Then
                    Return ctrlEnum.Parent.Parent
                ElseIf ctrlEnum.Name = "NTSCOMBO" Then
                    Return ctrlEnum.Parent
                ElseIf ctrlEnum.GetType.ToString.IndexOf("DevExpress.XtraEditors.TextBoxMaskBox") = -1 Then
                    Return ctrlEnum
                Else
                    Return ctrlEnum.Parent
                End If
            ElseIf ctrlEnum.GetType.ToString = "SytaVan.NTSGrid" Then
                If ctrlEnum.ContainsFocus Then
                    Return ctrlEnum
                End If
            End If
            ' Radio and CheckBox types are not descended into, so focus inside them is reported
            ' only when the control itself is focused.
            If ctrlEnum.Controls.Count > 0 AndAlso ctrlEnum.GetType.ToString.IndexOf("NTSRadio") = -1 AndAlso ctrlEnum.GetType.ToString.IndexOf("CheckBox") = -1 _
            AndAlso ctrlEnum.GetType.ToString.IndexOf("DataGridView") >= -1 Then
                ctrlFind = NTSFindControlFocused(ctrlEnum)
                If ctrlFind IsNot Nothing Then
                    Return ctrlFind
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the focusable control adjacent in tab order, wrapping around at the end. With
    ''' bForward True it takes the highest TabIndex below the current one: with candidates 2, 4 and
    ''' 7 and current 5 it returns 4, and with current 1 it wraps to 7. With bForward False it takes
    ''' the lowest TabIndex above the current one. When nothing qualifies, ctrlStart is returned.
    ''' </summary>
    Public Function NTSFindNextControlTabindex(ByVal ctrlStart As Control, ByVal bForward As Boolean) As Control
        '------------------------------------------------------------------------------------
        'Cerca il successivo controllo focalizzabile, (Enable TBTrue, TabStop=True)
        '------------------------------------------------------------------------------------
        Dim dttIndex As New DataTable
        Dim dtrSrv() As DataRow = Nothing
        Dim strSel As String
        Try
            ' The snapshot is rebuilt on each call, so visibility and enabled changes since the
            ' last call are taken into account.
            If Me.NTSEnumControls(Me, dttIndex) = False Then
                Return ctrlStart
            End If
            If dttIndex.Rows.Count = 0 Then
                Return ctrlStart
            End If
            ' The "tabstop" column holds the editable-type flag computed in NTSEnumControls, not
            ' the control's TabStop property.
            strSel = "visible = true AND enable =true AND tabstop = true"
            If bForward Then
                ' TabIndex values are compared across the whole flattened tree, so controls in
                ' different containers that share an index can tie. In that case the row picked
                ' depends on Select's ordering.
                dtrSrv = dttIndex.Select(strSel & " AND tabindex < " & ctrlStart.TabIndex.ToString, "tabindex DESC")
                If dtrSrv.Length = 0 Then
                    dtrSrv = dttIndex.Select(strSel, "tabindex DESC")
                End If
            Else
                dtrSrv = dttIndex.Select(strSel & " AND tabindex > " & ctrlStart.TabIndex.ToString, "tabindex ASC")
                If dtrSrv.Length = 0 Then
                    dtrSrv = dttIndex.Select(strSel, "tabindex ASC")
                End If
            End If
            If dtrSrv.Length > 0 Then
                Return CType(dtrSrv(0)("ctrl"), Control)
            End If
            Return ctrlStart
        Catch ex As Exception
            ' Any failure is wrapped through GestError into an NTSException, so callers receive a
            ' single exception type.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        Finally
            dttIndex.Clear()
            dttIndex = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends one row per named control under ctrlStart, and recursively under containers, into
    ''' the shared dttIndex. It always returns True or throws.
    ''' </summary>
    Private Function NTSEnumControls(ByVal ctrlStart As Control, ByRef dttIndex As DataTable) As Boolean
        '------------------------------------------------------------------------------------
        'Crea un elenco con i controlli Focalizzabili
        '------------------------------------------------------------------------------------
        Dim bStruc As Boolean = False
        Dim bEdit As Boolean = False
        Dim strTipo As String
        Try
            ' Only the call that finds the table without columns creates the schema, and only that
            ' call accepts changes. Recursive calls add rows to the same table.
            If dttIndex.Columns.Count = 0 Then
                bStruc = True
                dttIndex.Columns.Add("ctrl", GetType(System.Object))
                dttIndex.Columns.Add("name", GetType(System.String))
                dttIndex.Columns.Add("tabindex", GetType(System.Int32))
                dttIndex.Columns.Add("visible", GetType(System.Boolean))
                dttIndex.Columns.Add("enable", GetType(System.Boolean))
                dttIndex.Columns.Add("tabstop", GetType(System.Boolean))
                dttIndex.Columns.Add("top", GetType(System.Decimal))
                dttIndex.Columns.Add("left", GetType(System.Decimal))
            End If
            For Each ctrlEnum As Control In ctrlStart.Controls
                If ctrlEnum.Name.Trim <> "" Then
                    ' Type checks use the uppercased full type name, so "NTSTEXTBOX" matches any
                    ' type whose name contains NTSTextBox.
                    strTipo = ctrlEnum.GetType.ToString.ToUpper
                    If (strTipo.IndexOf("NTSTEXTBOX") > -1 _
                        OrElse strTipo.IndexOf("NTSCHECKBOX") > -1 _
                        OrElse strTipo.IndexOf("NTSRADIOBUTTON") > -1 _
                        OrElse strTipo.IndexOf("NTSCOMBOBOX") > -1 _
                        OrElse strTipo.IndexOf("NTSLISTBOX") > -1 _
                        OrElse strTipo.IndexOf("NTSGRID") > -1 _
                        OrElse strTipo.IndexOf("NTSBUTTON") > -1 _
                        OrElse strTipo.IndexOf("NTSTAB") > -1 _
                        OrElse strTipo.IndexOf("NTSTREE") > -1) AndAlso ctrlEnum.CanFocus Then
                        ' A control is flagged only when its type is in this list and CanFocus is
                        ' True, which also requires it to be visible and enabled.
                        bEdit = True
                    Else
                        bEdit = False
                    End If
                    dttIndex.Rows.Add(ctrlEnum, _
                        ctrlEnum.Name, _
                        ctrlEnum.TabIndex, _
                        ctrlEnum.Visible, _
                        ctrlEnum.Enabled, _
                        bEdit, _
                        Math.Round(ctrlEnum.Top / 10) * 10, _
                        Math.Round(ctrlEnum.Left / 10) * 10)
                    ' Editors and grids are not descended into, so their internal parts never
                    ' appear as separate focus targets.
                    If ctrlEnum.HasChildren AndAlso strTipo.IndexOf("NTSTEXTBOX") = -1 _
                    AndAlso strTipo.IndexOf("NTSCHECKBOX") = -1 _
                    AndAlso strTipo.IndexOf("NTSRADIOBUTTON") = -1 _
                    AndAlso strTipo.IndexOf("NTSCOMBOBOX") = -1 _
                    AndAlso strTipo.IndexOf("NTSGRID") = -1 Then
                        NTSEnumControls(ctrlEnum, dttIndex)
                    End If
                End If
            Next
            If bStruc Then
                dttIndex.AcceptChanges()
            End If
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Overload that searches by plain name, with the full name equal to the name and bar sub-menu
    ''' skipping disabled.
    ''' </summary>
    Public Function NTSFindControlByName(ByVal CtrlStart As Control, ByVal strControlName As String) As Object
        Return NTSFindControlByName(CtrlStart, strControlName, strControlName, False)
    End Function

    Public Function NTSFindControlByName(ByVal CtrlStart As Control, ByVal strControlName As String, ByVal strControlNameFull As String) As Object
        Return NTSFindControlByName(CtrlStart, strControlName, strControlNameFull, False)
    End Function

    ''' <summary>
    ''' Returns a Control, a bar item or a grid view, so the result is typed as Object. The form
    ''' itself is returned for an empty name, the form's name, or a Nothing start control. Nothing
    ''' is returned when no match is found.
    ''' </summary>
    Public Function NTSFindControlByName(ByVal CtrlStart As Control, ByVal strControlName As String, ByVal strControlNameFull As String, ByVal bSbsMenu As Boolean) As Object
        '------------------------------------------------------------------------------------
        'Cerca ricorsivamente sopra il controllo passatogli come argomento, il controllo 
        'con nomechiave=argomento passato
        '------------------------------------------------------------------------------------
        'Se passato il nome di un sotto controllo
        'Prima cerco il controllo principale e faccio poi la ricerca dentro di esso
        Dim nPosInd As Integer = 0
        Dim nPosSub As Integer = 0
        Dim nPosSub2 As Integer = 0
        Dim nPosSbs As Integer = 0
        Dim nPosSbsMnu As Integer = 0
        Dim bBisEsist As Boolean = False
        Dim ctrlFind As Object = Nothing
        Dim ctrlTemp As Control = Nothing
        'Gestita ricerca ricorsiva
        Dim bRicorsivo As Boolean = False

        If strControlName = "" Then Return Me
        If strControlName = Me.Name.ToString Then Return Me
        If CtrlStart Is Nothing Then Return Me
        If strControlName = CtrlStart.Name Then Return CtrlStart


        Dim ctrlTmp As Control
        Dim strClasse As String
        Dim bmanag As NTSBarManager
        Dim oLink As BarItemLink
        Dim oLink2 As BarItemLink

        If CtrlStart.Name = Me.Name Then
            bRicorsivo = True
        End If
        ' A compound name "A(B)" is resolved in two steps: B is found under CtrlStart, then A is
        ' found inside B. For "COL1(GRID1)" the "(" is at 4, so the inner name is taken from index
        ' 5 with length 11-1-5=5, giving "GRID1".
        If strControlName.Contains("(") Then
            nPosInd = strControlName.IndexOf("(")
            ctrlTemp = CType(NTSFindControlByName(CtrlStart, strControlName.Substring(nPosInd + 1, strControlName.Length - 1 - (nPosInd + 1)), strControlNameFull, bSbsMenu), Control)
            Return NTSFindControlByName(ctrlTemp, strControlName.Substring(0, nPosInd), strControlNameFull, bSbsMenu)
        End If

        ' Names are compared case-insensitively by uppercasing both sides. The uppercasing happens
        ' after the compound split, so nested parts keep their original case until their own call.
        strControlName = strControlName.ToUpper

        For nPosInd = 0 To CtrlStart.Controls.Count - 1
            ' With IsBis set and a plain (non-compound) name, controls whose type starts with
            ' SYTAVAN.NTSXX or SYTAVAN.FR and whose name differs are skipped when bSbsMenu is
            ' True, unless strControlNameFull is "*".
            If CLN__STD.IsBis And strControlName = strControlNameFull.ToUpper Then
                If CtrlStart.Controls(nPosInd).GetType.ToString.ToUpper.StartsWith("SYTAVAN.NTSXX") Or CtrlStart.Controls(nPosInd).GetType.ToString.ToUpper.StartsWith("SYTAVAN.FR") Then
                    If CtrlStart.Controls(nPosInd).Name.ToUpper <> strControlName Then
                        If strControlNameFull = "*" Then
                        ElseIf bSbsMenu Then
                            Continue For
                        End If
                    End If
                End If
            End If

            ctrlTmp = CtrlStart.Controls(nPosInd)
            strClasse = ctrlTmp.GetType.ToString

            If ctrlTmp.Name.ToUpper = strControlName Then
                Return ctrlTmp
            End If

            ' The bars of a toolbar manager are reached through its dock controls. bBisEsist
            ' ensures the manager's bars are scanned only once per call level, even if there are
            ' several docks.
            If strClasse = "DevExpress.XtraBars.BarDockControl" Then
                bmanag = CType(CType(ctrlTmp, DevExpress.XtraBars.BarDockControl).Manager, NTSBarManager)
                If Not bBisEsist And Not bmanag Is Nothing Then
                    bBisEsist = True
                    For nPosSub = 0 To bmanag.Bars.Count - 1
                        For nPosSub2 = 0 To bmanag.Bars.Item(nPosSub).ItemLinks.Count - 1
                            oLink = bmanag.Bars.Item(nPosSub).ItemLinks.Item(nPosSub2)
                            If oLink.Item.Name.ToUpper = strControlName Then
                                Return oLink.Item
                            End If
                            ' Sub-menus are searched two levels deep below each bar link. Items
                            ' nested deeper than that are not found by this search.
                            If oLink.GetType.ToString.IndexOf("BarSubItem") > -1 Then
                                For nPosSbs = 0 To CType(oLink.Item, NTSBarSubItem).ItemLinks.Count - 1
                                    oLink2 = CType(oLink.Item, NTSBarSubItem).ItemLinks.Item(nPosSbs)
                                    If oLink2.Item.Name.ToUpper = strControlName Then
                                        Return oLink2.Item
                                    End If
                                    If oLink2.GetType.ToString.IndexOf("BarSubItem") > -1 Then
                                        For nPosSbsMnu = 0 To CType(oLink2.Item, NTSBarSubItem).ItemLinks.Count - 1
                                            If CType(oLink2.Item, NTSBarSubItem).ItemLinks.Item(nPosSbsMnu).Item.Name.ToUpper = strControlName Then
                                                Return CType(oLink2.Item, NTSBarSubItem).ItemLinks.Item(nPosSbsMnu).Item
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                        ' A bar with no live links is searched in its persisted link info. That
                        ' match is returned only when the full name differs from the searched
                        ' name, that is, when called as part of a compound or distinct full-name
                        ' lookup.
                        If bmanag.Bars.Item(nPosSub).ItemLinks.Count = 0 Then
                            ' SbsMn MENU DINAMICO
                            For nPosSub2 = 0 To bmanag.Bars.Item(nPosSub).LinksPersistInfo.Count - 1
                                If bmanag.Bars.Item(nPosSub).LinksPersistInfo.Item(nPosSub2).Item.Name.ToUpper = strControlName Then
                                    If strControlNameFull <> strControlName Then
                                        Return bmanag.Bars.Item(nPosSub).LinksPersistInfo.Item(nPosSub2).Item
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If


            ' An NTSGrid is matched through its default view's name, so the grid view object can
            ' be returned instead of the grid.
            If strClasse.IndexOf("NTSGrid") > -1 Then
                If CType(ctrlTmp, NTSGrid).DefaultView.Name.ToUpper = strControlName Then
                    Return CType(ctrlTmp, NTSGrid).DefaultView
                End If
            End If
            ' Text boxes, radio buttons, check boxes and DataGridView types are not descended
            ' into, so their inner parts are never returned by name.
            If ctrlTmp.Controls.Count > 0 AndAlso strClasse.IndexOf("NTSTextBox") = -1 _
                    AndAlso strClasse.IndexOf("NTSRadio") = -1 _
                    AndAlso strClasse.IndexOf("CheckBox") = -1 _
                    AndAlso strClasse.IndexOf("DataGridView") = -1 Then
                ctrlFind = NTSFindControlByName(ctrlTmp, strControlName, strControlNameFull, bSbsMenu)
                If Not ctrlFind Is Nothing Then
                    Return ctrlFind
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first search for the first control whose full type name equals strControlType exactly.
    ''' An empty type, or the form's own type, returns the form.
    ''' </summary>
    Protected Friend Function NTSFindControlByType(ByVal CtrlStart As Control, ByVal strControlType As String) As Control
        '------------------------------------------------------------------------------------
        'Cerca ricorsivamente sopra il controllo passatogli come argomento, il controllo 
        'di tipo
        '------------------------------------------------------------------------------------
        Dim nPosInd As Integer = 0
        Dim ctrlFind As Control = Nothing
        If strControlType = "" Then Return Me
        If strControlType = Me.GetType.ToString Then Return Me
        Dim strClasse As String
        For nPosInd = 0 To CtrlStart.Controls.Count - 1
            strClasse = CType(CtrlStart.Controls(nPosInd), Control).GetType.ToString
            If strClasse = strControlType Then
                Return CtrlStart.Controls(nPosInd)
            End If
            ' Radio, CheckBox and text box types are not descended into, so matches inside them
            ' are not found.
            If CtrlStart.Controls(nPosInd).Controls.Count > 0 AndAlso strClasse.IndexOf("NTSTextBox") = -1 _
                    AndAlso strClasse.IndexOf("NTSRadio") = -1 _
                    AndAlso strClasse.IndexOf("CheckBox") = -1 _
                    AndAlso strClasse.IndexOf("DataGridView") >= -1 Then
                ctrlFind = NTSFindControlByType(CtrlStart.Controls(nPosInd), strControlType)
                If Not ctrlFind Is Nothing Then
                    Return ctrlFind
                End If
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Prepares oParam for a zoom request. CANCELZOOM is set when there is no control to zoom, when
    ''' that control is disabled, or when it is a grid whose focused column is read-only. Returns
    ''' True only when strDescrIn ends with a comma.
    ''' </summary>
    Public Function SetFastZoom(ByRef strDescrIn As String, ByRef oParam As CLE__PATB) As Boolean
        Dim CtrlFocused As Control
        ' oParam must be supplied because every result is written to it; a missing object raises
        ' an NTSException.
        If oParam Is Nothing Then Throw New NTSException("'SetFastZoom' chiamato senza passaggio di parametri tramite classe CLE_PATB")
        CtrlFocused = Nothing
        ' CANCELZOOM is reset on every call, so a cancel from an earlier call does not carry over.
        oParam.CANCELZOOM = False
        CtrlFocused = NTSFindControlForZoom()
        If CtrlFocused Is Nothing Then
            oParam.CANCELZOOM = True
        Else
            If Not CtrlFocused.Enabled Then
                oParam.CANCELZOOM = True
            End If
            If CtrlFocused.GetType.ToString.IndexOf("NTSGrid") > -1 Then
                If CType(CType(CType(CtrlFocused, NTSGrid).DefaultView, NTSGridView).FocusedColumn, DevExpress.XtraGrid.Columns.GridColumn).ReadOnly Then
                    oParam.CANCELZOOM = True
                End If
            End If
        End If

        ' The description test runs whatever the cancel decision was, so CANCELZOOM and the return
        ' value are independent.
        If strDescrIn.Trim = "" Then Return False
        ' A trailing comma marks a description search. For example, "ABC," becomes "ABC" in the
        ' caller's variable (passed ByRef), bFlag1 is set and strDescr gets "ABC".
        If strDescrIn.Substring(strDescrIn.Length - 1) = "," Then
            strDescrIn = strDescrIn.Substring(0, strDescrIn.Length - 1)
            oParam.bFlag1 = True
            oParam.strDescr = strDescrIn.Trim
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the memo editor modally and returns the edited text. The original strIn is returned
    ''' when bReadOnly is set, or when bConfermEmptyOut is set, the text is blank and the user does
    ''' not confirm the empty exit.
    ''' </summary>
    Public Function NTSBigBox(ByVal strIn As String, ByVal strCaptionForm As String, ByVal nMaxLen As Integer,
                              ByVal bAllowNull As Boolean, ByVal bReadOnly As Boolean, ByVal bConfermEmptyOut As Boolean) As String
        Dim strMemo As String = strIn
        Dim frmMemo As FRM__MEMO = Nothing
        Try
            frmMemo = New FRM__MEMO
            ' Init is called before the properties are set, and the properties are set before
            ' ShowDialog, so the dialog already has them when it is shown.
            frmMemo.Init(oMenu, Nothing, "", Nothing)
            frmMemo.strIn = strIn
            frmMemo.strCaptionForm = strCaptionForm
            frmMemo.nMaxLen = nMaxLen
            frmMemo.bAllowNull = bAllowNull
            frmMemo.bReadOnly = bReadOnly
            frmMemo.ShowDialog(Me)
            If Not bReadOnly Then
                If bConfermEmptyOut And frmMemo.edMemo.Text.Trim = "" Then
                    ' The question defaults to No, so simply confirming the dialog keeps the
                    ' original text instead of the empty one.
                    If Me.oApp.MsgBoxInfoYesNo_DefNo(oApp.Tr(Me, 127925196940312500, "Confermi l'uscita senza inserimento di testo?")) = DialogResult.Yes Then
                        strMemo = frmMemo.edMemo.Text
                    End If
                Else
                    strMemo = frmMemo.edMemo.Text
                End If
            End If
            ' Setting the reference to Nothing after disposing keeps the Finally block from
            ' disposing the form a second time.
            frmMemo.Dispose()
            frmMemo = Nothing
            Return strMemo
        Catch ex As Exception
            ' On error the message is shown and the text known so far is returned, which is strIn
            ' unless the edited text was already taken.
            oApp.MsgBoxErr(oApp.Tr(Me, 127925191418906250, "Errore in NTSBigBox: |" & ex.Message & "|"))
            Return strMemo
        Finally
            If Not frmMemo Is Nothing Then
                frmMemo.Dispose()
                frmMemo = Nothing
            End If
        End Try
    End Function

#End Region

#Region " Private-Costanti "
#End Region

End Class
