Option Strict Off
Option Explicit On

''' <summary>
''' Base of CLE__MENU. CLE__MENU keeps its own oApp, RemoteEvent and ThrowRemoteEvent and uses no
''' member of this class; LocalizationManager.GetMessage stops its search of base classes here.
''' </summary>
Public Class CLE__BASE

End Class
