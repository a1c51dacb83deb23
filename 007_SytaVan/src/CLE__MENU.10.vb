' Provides two RunChild overloads on the menu class that launch a program by filling in trailing
' arguments and delegating to a longer overload. The optional-argument form passes an instance
' value of 0 and Nothing as the last argument. The eleven-argument form forwards the caller's
' instance variable by reference, with Nothing last. Both return the delegated call's Boolean
' unchanged.
Imports Microsoft.VisualBasic

Imports SytaVan.CLN__STD
Imports SytaVan.CLE__CLDP
Imports SytaVan.CLE__COM_STD
Imports SytaVan.CLE__GBLLAUNCHER


Partial Public Class CLE__MENU

    ' funzione per lanciare un programma
    Function RunChild(ByRef strServer As String, ByRef strClasse As String, ByRef strDesProgramma As String, _
                        ByVal strDitta As String, Optional ByVal strWorkspace As String = "", _
                        Optional ByRef strNomeFile As String = "", Optional ByRef Param As CLE__CLDP = Nothing, Optional ByRef ComParam As String = "", _
                        Optional ByVal bModal As Boolean = False, Optional ByVal bNoAddRecent As Boolean = False) As Boolean
        ' --- Wrapper (lancio senza permettere singola istanza)
        Return RunChild(strServer, strClasse, strDesProgramma, strDitta, strWorkspace, strNomeFile, Param, ComParam, bModal, bNoAddRecent, 0, Nothing)
    End Function

    ''' <summary>
    ''' nInstance is forwarded as a variable, so any value the longer overload writes back reaches
    ''' this caller. The first overload passes the literal 0 instead, so such a write-back is
    ''' discarded there. Every parameter here is required, so a call with ten or fewer arguments
    ''' resolves to the first overload.
    ''' </summary>
    Function RunChild(ByRef strServer As String, ByRef strClasse As String, ByRef strDesProgramma As String, _
                        ByVal strDitta As String, ByVal strWorkspace As String, _
                        ByRef strNomeFile As String, ByRef Param As CLE__CLDP, ByRef ComParam As String, _
                        ByVal bModal As Boolean, ByVal bNoAddRecent As Boolean, ByRef nInstance As Integer) As Boolean
        ' --- Wrapper (lancio senza oggetto RISERVATO Object Tag)
        Return RunChild(strServer, strClasse, strDesProgramma, strDitta, strWorkspace, strNomeFile, Param, ComParam, bModal, bNoAddRecent, nInstance, Nothing)
    End Function

End Class
