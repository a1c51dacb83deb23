''' <summary>
''' Shared constants and path helpers for translation resources. GetResourceFilePath joins appDir,
''' the assembly's simple name (Assembly.FullName before the first comma) and the language, so
''' "Res\", SytaVan and "EN" give "Res\SytaVan_EN.int". MESSAGE_VARIABLE_PART_PATTERN expands to
''' \|[^\|]*\|, one pipe-delimited segment.
''' </summary>
Module I18NConstants

#Region "Public constants"

    Public Const GRID_DATASOURCE_MARKER As String = "DTT"
    Public Const DATATABLE_ROW_ID_SPLITTER As String = "&"

    Public Const MESSAGE_DELIMITER_PATTERN As String = "\|"
    Public Const MESSAGE_VARIABLE_PART_PATTERN As String = "\|" & "[^" & MESSAGE_DELIMITER_PATTERN & "]*" & MESSAGE_DELIMITER_PATTERN
    Public Const DIGIT18_PATTERN As String = "\d{18}"

    Public Const NEW_LINE As String = "NEW_LINE"

#End Region

#Region "Public methods"

    Public Function GetProgramName(ByVal obj As Object) As String

        GetProgramName = GetProgramName(obj.GetType)

    End Function

    Public Function GetProgramName(ByVal oType As Type) As String

        GetProgramName = oType.Assembly.FullName.Split(",")(0)

    End Function

    Public Function GetResourceFilePath(ByVal oType As Type, ByVal appDir As String, _
                                        ByVal appLang As String) As String

        Return appDir & GetProgramName(oType) & "_" & appLang & ".int"

    End Function

#End Region

End Module
