''' <summary>
''' Parameters handed to a zoom (CLE__CZOO) and given back by it: filters, preset text and the
''' values the zoom program reads for the lists it shows.
''' </summary>
Public Class CLE__PATB
    ' Preset/filter text, or the folder of ZOOMFILE (updated by the zoom)
    Public strDescr As String = ""
    Public strTipo As String = ""
    Public bFlag1 As Boolean = False
    Public bLiv2 As Boolean = False
    ' Set by SetFastZoom when the target cannot be zoomed: the zoom is not opened
    Public CANCELZOOM As Boolean = False
    Public lContoCF As Integer = 0
    Public nMastro As Integer = 0
    Public nEscomp As Integer = 0
    Public lNumpar As Integer = 0
    Public strAlfpar As String = ""
    Public nAnnpar As Integer = 0
    Public dImporto As Decimal = 0
    Public dImportoval As Decimal = 0
    Public strDatreg As String = ""
    Public lNumreg As Integer = 0
    Public nValuta As Integer = 0
    Public strIntegr As String = ""
    Public bStanziamenti As Boolean = False
    Public lCommessa As Integer = 0
    Public strCodart As String = ""
    Public nFase As Integer = 0
    Public nTipologia As Integer = 0
    Public oParam As Object = Nothing
End Class
