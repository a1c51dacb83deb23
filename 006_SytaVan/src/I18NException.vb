''' <summary>
''' Exception type that AssignTranslatedTextToProperties catches and discards during translation.
''' </summary>
Public Class I18NException
    Inherits Exception

#Region "Constructors"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

#End Region

End Class
