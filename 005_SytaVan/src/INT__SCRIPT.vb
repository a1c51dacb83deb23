''' <summary>
''' Contract for running a named command against application, input and parameter objects.
''' </summary>
Public Interface INT__SCRIPT
    Function Exec(ByVal strCommand As String, ByRef oApp As Object, ByRef oIn As Object, ByRef oParam As Object) As Object
End Interface
