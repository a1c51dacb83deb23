''' <summary>
''' Base of the NTSXX user controls: holds the menu and application set by their NTSSetparam.
''' </summary>
Public Class NTSUserControl
    Inherits System.Windows.Forms.UserControl

    Protected Friend oMenu As CLE__MENU
    Protected Friend oApp As CLE__APP
End Class
