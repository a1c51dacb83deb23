''' <summary>
''' The exception the program throws, carrying the text formatted by GestError. GestError
''' recognises it by its type name.
''' </summary>
Public Class NTSException
    Inherits Exception

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub
End Class
