' Translates a component and the controls it holds by reflection, using key/value pairs read from
' each class's resource file. AssignValues walks the class chain from the runtime type upward. At
' each level it sets the component's own Text from key "Me", passes that level's declared fields
' to AssignValuesToFields, and hands NTSXX/FRMXX-typed fields to AssignExtControlValues, which
' repeats the work inside them with their own types' pairs. Field names are the lookup keys, and
' list controls also have data-table rows rewritten from keys built as list name, "&", row key.
' appDir and appLang are fixed at construction and pick the file for every lookup.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Collections.Generic
Imports DevExpress.XtraEditors.Repository

''' <summary>
''' RESPONSABILITA': serve a rendere più pulita la LocalizationManager dai tanti metodi necessari all'assegnamento
''' dei componenti.
''' </summary>
Public Class ClassMembersManager

#Region "Variables"

    ''' <summary>
    ''' Folder prefix joined directly in front of the file name with no separator added, so it must
    ''' end with a path separator for the path to point inside the folder.
    ''' </summary>
    Private appDir As String
    ''' <summary>
    ''' Language code placed between the assembly name and ".int" in every resource file name built
    ''' here.
    ''' </summary>
    Private appLang As String

#End Region

#Region "Constructors"

    Public Sub New(ByVal appDir As String, ByVal appLang As String)

        Me.appDir = appDir
        Me.appLang = appLang

    End Sub

#End Region

#Region "Class methods"

        ''' <summary>
        ''' Returns True whenever the walk completes; a missing "Me" key is ignored, while any other
        ''' exception propagates to the caller.
        ''' </summary>
        Public Function AssignValues(ByVal comp As Component) As Boolean

            Dim fieldInfoArray As FieldInfo() = Nothing
            Dim compType As Type
            Dim resFilePath As String = ""
            Dim pairsDict As Dictionary(Of String, String) = Nothing
            Dim dctExtControls As Dictionary(Of Type, List(Of Reflection.FieldInfo))

            ' Starting from the runtime type means the most-derived class is translated first,
            ' then each base class in turn.
            compType = comp.GetType

            ' CType(-1, BindingFlags) sets every flag, including DeclaredOnly, so GetFields
            ' returns only the fields declared on the current level. Inherited controls are
            ' reached only by this walk, which stops before SytaVan.FRM__CHIL or System.Object.
            Do Until compType.FullName = "SytaVan.FRM__CHIL" OrElse compType.FullName = "System.Object"

                If Not comp Is Nothing Then

                    ' The file is chosen by the assembly that declares compType, so a base class
                    ' from another assembly reads a different file; compType.Name, without
                    ' namespace, is passed alongside it.
                    resFilePath = I18NConstants.GetResourceFilePath(compType, appDir, appLang)

                    ' A new dictionary per level, looked up by the names of fields declared on
                    ' that level, so each field is translated only with the pairs of the class
                    ' that declares it.
                    pairsDict = New ResourceManager(resFilePath, compType.Name).ReadClassComponents()

                    ' The key "Me" holds the caption of the component itself and is set on its
                    ' runtime type; a level without that key throws KeyNotFoundException, which is
                    ' swallowed so the walk continues.
                    Try

                        comp.GetType.InvokeMember("Text", Reflection.BindingFlags.SetProperty, Nothing, comp, New Object() {pairsDict.Item("Me")})

                    Catch ke As Collections.Generic.KeyNotFoundException

                    End Try
                    ' Recupero le properties direttamente accessibili dalla specifica comp.
                    fieldInfoArray = compType.GetFields(CType(-1, Reflection.BindingFlags))

                    ' Effettuo l'assegnamento direttamente.
                    AssignValuesToFields(comp, fieldInfoArray, pairsDict)

                    ' Recupero le properties indirettamente accessibili dalla specifica comp.
                    dctExtControls = GetExtendedTypes(fieldInfoArray)

                    ' Effettuo l'assegnamento indirettamente.
                    AssignExtControlValues(comp, dctExtControls)

                    ' Setto il tipo genitore per il traduzione dei componenti presi dalla gerarchia.
                    compType = compType.BaseType

                End If

            Loop

            Return True

        End Function

        ''' <summary>
        ''' For each extended type, reads that type's pairs once and applies them to every field of
        ''' that type on comp, then recurses into nested extended fields. Fields come from the
        ''' declared field type at its own level only, so members inherited by that type are not
        ''' visited. The result is Nothing, which converts to False, and AssignValues ignores it.
        ''' </summary>
        Public Function AssignExtControlValues(ByVal comp As Component, ByVal dctExtControls As Generic.Dictionary(Of Type, List(Of Reflection.FieldInfo))) As Boolean

            Dim resFilePath As String = ""
            Dim extCmpt As Component = Nothing
            Dim fldInfoList As List(Of FieldInfo)
            Dim pairsDict As Dictionary(Of String, String) = Nothing
            Dim dctSubExtControls As Generic.Dictionary(Of Type, List(Of Reflection.FieldInfo))

            For Each extCtrlType As Type In dctExtControls.Keys

                resFilePath = I18NConstants.GetResourceFilePath(extCtrlType, appDir, appLang)

                pairsDict = New ResourceManager(resFilePath, extCtrlType.Name).ReadClassComponents()

                Dim subFldInfoArray As FieldInfo()
                subFldInfoArray = Nothing
                fldInfoList = dctExtControls(extCtrlType)

                For Each fldInfo As FieldInfo In fldInfoList

                    ' Fields still set to Nothing are skipped, so they get no translation and are
                    ' not descended into.
                    extCmpt = fldInfo.GetValue(comp)

                    If Not extCmpt Is Nothing Then

                        ' Recupero le properties indirettamente accessibili dalla specifca comp.
                        subFldInfoArray = fldInfo.FieldType.GetFields(CType(-1, Reflection.BindingFlags))

                        ' Effettuo l'assegnamento direttamente.
                        AssignValuesToFields(extCmpt, subFldInfoArray, pairsDict)

                        ' Recupero le properties indirettamente accessibili dalla specifca comp.
                        dctSubExtControls = GetExtendedTypes(subFldInfoArray)

                        ' Recursion stops at a control that declares no further NTSXX/FRMXX
                        ' fields.
                        If dctSubExtControls.Count <> 0 Then
                            ' Effettuo l'assegnamento indirettamente.
                            AssignExtControlValues(extCmpt, dctSubExtControls)
                        End If

                    End If

                Next

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Groups the Component-derived fields whose type name starts with SytaVan.NTSXX or
        ''' SytaVan.FRMXX by that type, listing each field once.
        ''' </summary>
        Public Function GetExtendedTypes(ByVal fldInfoArray As FieldInfo()) As Generic.Dictionary(Of Type, List(Of Reflection.FieldInfo))

            Dim dctExtControls As New Dictionary(Of Type, List(Of Reflection.FieldInfo))

            For Each pinfo As FieldInfo In fldInfoArray

                ' Verifica che sia una Property oppure una Componente NTS/FRM01_.
                If pinfo.FieldType.IsSubclassOf(GetType(Component)) Then

                    ' Prefix match on the full type name, so exact types such as SytaVan.NTSLabel
                    ' do not qualify here and are handled only by AssignValuesToFields.
                    If pinfo.FieldType.FullName.StartsWith("SytaVan.NTSXX") _
                        OrElse pinfo.FieldType.FullName.StartsWith("SytaVan.FRMXX") Then

                        ' The first field of a type creates its list, so every key in the result
                        ' has at least one field.
                        If Not dctExtControls.ContainsKey(pinfo.FieldType) Then
                            dctExtControls.Add(pinfo.FieldType, New List(Of Reflection.FieldInfo))
                        End If

                        If Not dctExtControls.Item(pinfo.FieldType).Contains(pinfo) Then
                            dctExtControls.Item(pinfo.FieldType).Add(pinfo)
                        End If

                    End If
                End If

            Next

            Return dctExtControls

        End Function

        ''' <summary>
        ''' Matches each field by name against pairsDict and sets the translation according to the
        ''' exact full name of its declared type. Subclasses of the listed types and fields not
        ''' derived from Component are left untouched. A field with no name key but with a
        ''' name+"DTT" key still gets its grid-column list translated. Always returns True.
        ''' </summary>
        Public Function AssignValuesToFields(ByVal comp As Component, _
                                             ByVal fldInfoArray As FieldInfo(), _
                                             ByVal pairsDict As Dictionary(Of String, String)) As Boolean

            ' Cache of list entries by list name, created anew for each call, so combos on the
            ' same level sharing a list name scan pairsDict only once.
            Dim cmbKeyVal As New Dictionary(Of String, Dictionary(Of String, String))
            Dim translatedText As String = ""

            For Each fldInfo As FieldInfo In fldInfoArray

                If pairsDict.ContainsKey(fldInfo.Name) Then

                    translatedText = pairsDict.Item(fldInfo.Name)

                    If fldInfo.FieldType.IsSubclassOf(GetType(Component)) Then

                        Select Case fldInfo.FieldType.FullName

                            Case "SytaVan.NTSLabel", "SytaVan.NTSTextBoxStr", "SytaVan.NTSTabPage", _
                                 "SytaVan.NTSGroupBox"

                                ' Si setta il ".Text".
                                InvokeMethod(comp, fldInfo, "Text", translatedText)

                            ' Text is always set; ImageText, read late-bound from the field value,
                            ' is overwritten with the same translation only when it already holds
                            ' non-blank text.
                            Case "SytaVan.NTSButton"

                                ' Si setta il ".Text".
                                InvokeMethod(comp, fldInfo, "Text", translatedText)

                                ' Si setta il ".ImageText"
                                If fldInfo.GetValue(comp).ImageText.Trim() <> "" Then
                                    InvokeMethod(comp, fldInfo, "ImageText", translatedText)
                                End If

                            ' Caption and Hint both receive the same translated string.
                            Case "SytaVan.NTSBarButtonItem", "SytaVan.NTSBarSubItem", "SytaVan.NTSBarMenuItem"

                                InvokeMethod(comp, fldInfo, "Caption", translatedText)
                                InvokeMethod(comp, fldInfo, "Hint", translatedText)

                            Case "SytaVan.NTSGridColumn"

                                InvokeMethod(comp, fldInfo, "Caption", translatedText)

                                ' A second key, the field name plus "DTT" (colStato gives
                                ' colStatoDTT), names the list whose entries rewrite the column's
                                ' lookup table.
                                If pairsDict.ContainsKey(fldInfo.Name & I18NConstants.GRID_DATASOURCE_MARKER) Then
                                    translatedText = pairsDict.Item(fldInfo.Name & I18NConstants.GRID_DATASOURCE_MARKER)
                                    InvokeMethodForGridCombo(comp, fldInfo, translatedText, pairsDict)
                                End If

                            ' The text of these controls is the Caption of the editor's Properties
                            ' object, not Text.
                            Case "SytaVan.NTSCheckBox", "SytaVan.NTSRadioButton"

                                InvokeMethodForCheckbox(comp, fldInfo, translatedText)

                            Case "SytaVan.NTSComboBox", "SytaVan.NTSListBox"

                                InvokeMethodForCombo(comp, fldInfo, translatedText, pairsDict, cmbKeyVal)

                        End Select

                    End If

                ElseIf pairsDict.ContainsKey(fldInfo.Name & I18NConstants.GRID_DATASOURCE_MARKER) Then

                    ' Reached when a field has no caption key of its own but has a DTT key; only
                    ' grid columns act on it.
                    translatedText = pairsDict.Item(fldInfo.Name & I18NConstants.GRID_DATASOURCE_MARKER)

                    If fldInfo.FieldType.IsSubclassOf(GetType(Component)) Then

                        Select Case fldInfo.FieldType.FullName

                            Case "SytaVan.NTSGridColumn"

                                InvokeMethodForGridCombo(comp, fldInfo, translatedText, pairsDict)

                        End Select

                    End If

                End If

            Next

            Return True

        End Function

        ''' <summary>
        ''' Sets a property by name on the field's current value; a null field is skipped, and a
        ''' property absent from the declared type makes InvokeMember throw, uncaught here.
        ''' </summary>
        Private Sub InvokeMethod(ByVal comp As Component, ByVal fldInfo As FieldInfo, _
                ByVal method As String, ByVal value As String)

            Dim obj As Object

            obj = fldInfo.GetValue(comp)

            If Not obj Is Nothing Then
                fldInfo.FieldType.InvokeMember(method, Reflection.BindingFlags.SetProperty, Nothing, obj, New Object() {value})
            End If

        End Sub

        Private Sub InvokeMethodForCheckbox(ByVal comp As Component, ByVal fldInfo As FieldInfo, ByVal value As String)

            Dim ntschk As RepositoryItemCheckEdit = Nothing
            Dim obj As Object

            obj = fldInfo.GetValue(comp)

            If Not obj Is Nothing Then

                ' The returned Properties object is converted to RepositoryItemCheckEdit; an
                ' object of another type raises InvalidCastException.
                ntschk = fldInfo.FieldType.InvokeMember("Properties", Reflection.BindingFlags.GetProperty, Nothing, obj, Nothing)

                If Not ntschk Is Nothing Then
                    ntschk.Caption = value
                End If

            End If

        End Sub

        Private Sub InvokeMethodForGridCombo(ByVal comp As Component, ByVal fldInfo As FieldInfo, _
                ByVal value As String, ByVal pairsDict As Dictionary(Of String, String))

            Dim ntscombo As RepositoryItemLookUpEdit = Nothing
            Dim dataTbl As DataTable = Nothing
            Dim dctStrRes As New Dictionary(Of String, String)
            Dim obj As Object

            obj = fldInfo.GetValue(comp)

            If Not obj Is Nothing Then

                ntscombo = fldInfo.FieldType.InvokeMember("NTSRepositoryComboBox", _
                                Reflection.BindingFlags.GetProperty, Nothing, obj, Nothing)
                ' Data la struttura della console il repository risiede sull'editor.

                If Not ntscombo Is Nothing Then

                    ' The lookup table is the DataSource of the column's NTSRepositoryComboBox
                    ' item, converted to DataTable.
                    dataTbl = ntscombo.DataSource

                    ' Unlike the combo path, entries are read afresh each time, without the
                    ' cmbKeyVal cache.
                    dctStrRes = LeggiVociLista(value, pairsDict)

                    SetDataTable(dataTbl, value, dctStrRes)

                End If

            End If

        End Sub

        ''' <summary>
        ''' dict is the per-call cache from AssignValuesToFields, passed ByRef; value is the list
        ''' name.
        ''' </summary>
        Private Sub InvokeMethodForCombo(ByVal comp As Component, ByVal fldInfo As FieldInfo, _
                                         ByVal value As String, ByVal pairsDict As Dictionary(Of String, String), _
                                         ByRef dict As Dictionary(Of String, Dictionary(Of String, String)))

            Dim dataTbl As DataTable = Nothing
            Dim dctStrRes As New Dictionary(Of String, String)

            Dim obj As Object = fldInfo.GetValue(comp)

            If Not obj Is Nothing Then

                dataTbl = fldInfo.FieldType.InvokeMember("DataSource", Reflection.BindingFlags.GetProperty, Nothing, obj, Nothing)

                If Not dataTbl Is Nothing Then

                    ' A hit reuses cached entries; a miss scans pairsDict and stores the result,
                    ' even when empty, so that list is not scanned again in this call.
                    If dict.ContainsKey(value) Then

                        dctStrRes = dict.Item(value)

                    Else

                        dctStrRes = LeggiVociLista(value, pairsDict)
                        dict.Add(value, dctStrRes)

                    End If

                    ' Only an exact SytaVan.NTSComboBox copies its SelectedIndex into nOldIndexInt
                    ' before the rows change; both members are reached late-bound.
                    If obj.GetType().FullName = "SytaVan.NTSComboBox" Then
                        obj.nOldIndexInt = obj.SelectedIndex
                    End If

                    ' An empty entry set leaves the table unchanged.
                    If dctStrRes.Count > 0 Then
                        SetDataTable(dataTbl, value, dctStrRes)
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Column 0 holds the row key and column 1 the shown text: a row ("A", "Active") with entry
        ''' A → "Attivo" becomes ("A", "Attivo"), and rows without an entry keep their text.
        ''' </summary>
        Private Sub SetDataTable(ByVal dataTbl As DataTable, ByVal value As String, _
                                 ByVal dataTableDict As Dictionary(Of String, String))

            Dim keyName As String

            For Each dr As DataRow In dataTbl.Rows
                keyName = dr.Item(0)

                If dataTableDict.ContainsKey(keyName) Then

                    dr.Item(1) = dataTableDict.Item(keyName)

                End If
            Next

        End Sub

        ''' <summary>
        ''' Collects row entries for list value from keys shaped value&amp;rowKey: with value
        ''' "lstStato", key "lstStato&amp;A" gives entry A. Including "&amp;" in the prefix test
        ''' keeps "lstStatoX&amp;A" out. Only the text between the first and any second "&amp;"
        ''' becomes the row key, and the first key seen for a row key wins.
        ''' </summary>
        Private Function LeggiVociLista(ByVal value As String, _
                                        ByVal pairsDict As Dictionary(Of String, String)) As Dictionary(Of String, String)

            Dim dctStrRes As New Dictionary(Of String, String)
            Dim datatableKeyMemb As String = ""

            For Each entryKey As String In pairsDict.Keys

                If entryKey.StartsWith(value & I18NConstants.DATATABLE_ROW_ID_SPLITTER) Then

                    datatableKeyMemb = entryKey.Split(I18NConstants.DATATABLE_ROW_ID_SPLITTER)(1)

                    If Not dctStrRes.ContainsKey(datatableKeyMemb) Then _
                                    dctStrRes.Add(datatableKeyMemb, pairsDict.Item(entryKey))

                End If

            Next

            Return dctStrRes

        End Function

#End Region

End Class
