''' <summary>
''' Parametri delle routine CercaCondCommerciali_* di CLDLBMENU: i dati di ricerca in Input
''' (una Structure, copiata per valore quando una routine la salva e poi la ripristina) e i
''' risultati nei gruppi Output*.
''' </summary>
Public Class NTSCondCommerciali

    ''' <summary>
    ''' All fields start at their type's default when a new Input is made: strings are Nothing
    ''' rather than "", numbers 0, booleans False and dates Date.MinValue. A caller must therefore
    ''' set every value that a search reads.
    ''' </summary>
    Structure DatiInput
        Dim strDitta As String
        Dim strCodart As String
        Dim nFase As Integer
        Dim lConto As Integer
        Dim lDestdiv As Integer
        Dim dtDatdoc As Date
        Dim dQuant As Decimal
        Dim strUnmis As String
        Dim strUmp As String
        Dim bPrezziPerUnmis As Boolean
        Dim nListino As Integer
        Dim nCodvalu As Integer
        Dim nClprar As Integer
        Dim nClpran As Integer
        Dim nClscar As Integer
        Dim nClscan As Integer
        Dim nCodpromo As Integer
        Dim bRetail As Boolean
        Dim bConspromo As Boolean
        Dim bNoPrelist As Boolean
        Dim strCodCas As String
        Dim lListaSel As Integer
        Dim strWhereArtico As String
        Dim nCodlavo As Integer
        Dim strTipoval As String
        Dim nCodage1 As Integer
        Dim nCodage2 As Integer
        Dim dPrezzo As Decimal
        Dim dSconto1 As Decimal
        Dim dSconto2 As Decimal
        Dim dSconto3 As Decimal
        Dim dSconto4 As Decimal
        Dim dSconto5 As Decimal
        Dim dSconto6 As Decimal
        Dim dScontT1 As Decimal
        Dim dScontT2 As Decimal
    End Structure

    ''' <summary>
    ''' Price results carry their error text in strErr and provision results in strError, while the
    ''' discount group has no error field.
    ''' </summary>
    Structure DatiOutputPrezzo
        Dim dPrezzo As Decimal
        Dim dPrelist As Decimal
        Dim strTipo As String
        Dim strTipoval As String
        Dim strUnmis As String
        Dim strPrzNet As String
        Dim nPerqta As Integer
        Dim dPerqta As Decimal
        Dim dDaQuant As Decimal
        Dim dAquant As Decimal
        Dim dtDatAgg As Date
        Dim dtAData As Date
        Dim lProgr As Integer
        Dim nCodpromo As Integer
        Dim strErr As String
    End Structure

    ''' <summary>
    ''' Each of the six discounts has its own strDescrCalcoloScont text with the same number.
    ''' </summary>
    Structure DatiOutputSconti
        Dim dSconto1 As Decimal
        Dim dSconto2 As Decimal
        Dim dSconto3 As Decimal
        Dim dSconto4 As Decimal
        Dim dSconto5 As Decimal
        Dim dSconto6 As Decimal
        Dim strTipoval As String
        Dim strUnmis As String
        Dim nPerqta As Integer
        Dim nPromo As Integer
        Dim dDaQuant As Decimal
        Dim dAquant As Decimal
        Dim dtDaData As Date
        Dim dtAData As Date
        Dim strDescrCalcoloScont1 As String
        Dim strDescrCalcoloScont2 As String
        Dim strDescrCalcoloScont3 As String
        Dim strDescrCalcoloScont4 As String
        Dim strDescrCalcoloScont5 As String
        Dim strDescrCalcoloScont6 As String
    End Structure

    ''' <summary>
    ''' One layout serves both agents, so OutputProvvAgente1 and OutputProvvAgente2 have the same
    ''' members and are filled separately.
    ''' </summary>
    Structure DatiOutputProvvigioni
        Dim dProvv As Decimal
        Dim dVprovv As Decimal
        Dim strTipoval As String
        Dim nPromo As Integer
        Dim strDescrCalcolo As String
        Dim strError As String
    End Structure

    ''' <summary>
    ''' The groups are public fields of Structure type, so a member can be set in place, as in
    ''' OutputPrezzo.dPrezzo = 0. Assigning a group to a variable gives a copy, and changes made to
    ''' that copy do not reach this object.
    ''' </summary>
    Public Input As DatiInput
    Public OutputPrezzo As DatiOutputPrezzo
    Public OutputSconti As DatiOutputSconti
    Public OutputProvvAgente1 As DatiOutputProvvigioni
    Public OutputProvvAgente2 As DatiOutputProvvigioni

End Class
