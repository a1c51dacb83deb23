''' <summary>
''' Event delegate whose ByRef args let handlers replace the object.
''' </summary>
Public Delegate Sub NTSEventHandler(ByVal sender As Object, ByRef e As NTSEventArgs)
