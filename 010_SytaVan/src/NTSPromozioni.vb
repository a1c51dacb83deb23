''' <summary>
''' Keeps the tables, dataset and settings used for promotions as public fields and resets them to
''' defaults when created; the class itself only stores and clears this state.
''' </summary>
Public Class NTSPromozioni
    Public dttEt As System.Data.DataTable
    Public dttEc As System.Data.DataTable
    Public dttEcTc As System.Data.DataTable
    Public dttMovMatr As System.Data.DataTable
    Public dttPromo As System.Data.DataTable
    Public dttOmaggi As System.Data.DataTable

    Public dsPromoOmaggi As System.Data.DataSet

    ''' <summary>
    ''' A value type, so copying Parametri elsewhere copies all its settings rather than sharing
    ''' them.
    ''' </summary>
    Structure DatiParametri
        Dim strDitta As String
        Dim bDaGPV As Boolean
        Dim bDaOfferta As Boolean
        Dim strCodRepc As String
        Dim strPromoNoStornoResi As String
        Dim nPeacIvainc As Integer
        Dim strStampaRigaOmaggi As String
        Dim lCodivaOmaggi As Integer
        Dim lCausaleScontiPiede As Integer
        Dim strOmaggiDesel As String
        Dim bMovimQtaLotti As Boolean

        Dim nIncremContatoreRiga As Integer
        Dim bConsideraArticoliDNellePromozioni As Boolean

    End Structure

    Public Parametri As DatiParametri

    Public Sub New()
        ' Because SvuotaDati is Overridable, a derived override runs here before the derived
        ' constructor body.
        SvuotaDati()
    End Sub

    Public Overridable Sub SvuotaDati()
        ' Every table and the dataset go back to Nothing, so code reading them after a reset must
        ' check for Nothing.
        dttEc = Nothing
        dttEt = Nothing
        dttEcTc = Nothing
        dttMovMatr = Nothing
        dttPromo = Nothing
        dttOmaggi = Nothing
        dsPromoOmaggi = Nothing

        Parametri.strDitta = ""
        Parametri.bDaGPV = False
        Parametri.bDaOfferta = False
        ' Resets to a single space, not an empty string.
        Parametri.strCodRepc = " "
        Parametri.strPromoNoStornoResi = ""
        Parametri.nPeacIvainc = 0
        Parametri.strStampaRigaOmaggi = "M"
        Parametri.lCodivaOmaggi = 0
        Parametri.lCausaleScontiPiede = 0
        Parametri.strOmaggiDesel = "T"
        Parametri.bMovimQtaLotti = False
        ' The row counter step defaults to 1.
        Parametri.nIncremContatoreRiga = 1

        Parametri.bConsideraArticoliDNellePromozioni = False

    End Sub
End Class
