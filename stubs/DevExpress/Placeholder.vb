' Stand-in for DevExpress WinForms 6.2: placeholder until the stand-in types are written.
Namespace DevExpress.Utils
End Namespace
