Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Global option switches. A field keeps the default given here whenever nothing else assigns it.
''' </summary>
<Serializable(), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Deny), _
 System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags:=System.Security.Permissions.SecurityPermissionFlag.AllFlags)> Public Class CLE__GVAR

    Public bPromozionicomeRel10 As Boolean = True 'Imposta il comportamento delle promozioni
    ''' <summary>
    ''' Fields without an initializer start as 0 or False. String options such as strGestioneSconti
    ''' start as Nothing, not "".
    ''' </summary>
    Public nCostoMedioPondTipoMagaz As Integer
    Public bCostoMedioPondNoStorico As Boolean

    'Variabili per modalita' gestione SCONTI
    Public strGestioneSconti As String

    Public strTrattaSc1 As String
    Public strTrattaSc2 As String
    Public strTrattaSc3 As String
    Public strTrattaSc4 As String
    Public strTrattaSc5 As String
    Public strTrattaSc6 As String
    Public strPriorSconti As String
    'Qui si trova la tratta di priorita sulla gestione sconti come da documentazione
    Public strTrattaScA, strTrattaScB, strTrattaScC, strTrattaScD, strTrattaScE, strTrattaScF As String

    ''' <summary>
    ''' All three are String and start as Nothing.
    ''' </summary>
    Public strSconSpecNoCum, strSconClCliDaList, strSconGenex As String

    Public strGestioneProvv As String
    'Provviggioniiiiiiiiiiiii
    Public strTrattaPrA, strTrattaPrB, strTrattaPrC, strTrattaPrD, strTrattaPrE, strTrattaPrF As String
    Public bProvvRelazScontiNoListino As Boolean '(default false) forza calcolo provvigione su prezzo netto da sconti-relazioni in simulazione    

    Public bIgnoraScontR1CercaProvv As Boolean
    Public bIgnoraScontR2CercaProvv As Boolean
    Public bIgnoraScontR3CercaProvv As Boolean
    Public bIgnoraScontR4CercaProvv As Boolean
    Public bIgnoraScontR5CercaProvv As Boolean
    Public bIgnoraScontR6CercaProvv As Boolean
    Public bIgnoraScontT1CercaProvv As Boolean
    Public bIgnoraScontT2CercaProvv As Boolean

    ' NUOVE OPZIONI X CALCOLO IMPONIBILE PER PROVVIGIONE (o actservice.vb)
    Public bCalcImponibProvvIgnoraScont1Testa As Boolean = False ' si tiene anche conto dell'associazione CATCOM
    Public bCalcImponibProvvIgnoraScont2Testa As Boolean = False ' Non si tiene conto dell'associazione CATCOM
    ''' <summary>
    ''' Only the payment discount is ignored by default; every other flag in this group starts
    ''' False.
    ''' </summary>
    Public bCalcImponibProvvIgnoraScontoPagam As Boolean = True
    Public bCalcImponibProvvIgnoraScont1 As Boolean = False
    Public bCalcImponibProvvIgnoraScont2 As Boolean = False
    Public bCalcImponibProvvIgnoraScont3 As Boolean = False
    Public bCalcImponibProvvIgnoraScont4 As Boolean = False
    Public bCalcImponibProvvIgnoraScont5 As Boolean = False
    Public bCalcImponibProvvIgnoraScont6 As Boolean = False
    Public bCalcImponibProvvIgnoraScontp As Boolean = False
    Public bCalcImponibProvvIgnoraScontv As Boolean = False

    'FINE NUOVE OPZIONI PER CALCOLO IMPONIBILE PER PROVVIGIONE

    'si o no in euro nei calcoli dell'iva
    Public strTipoArrotondamentoIvaEuro As String

    ' X DOCUMENTI
    Public bRilevaPrezziDaContoFatt As Boolean = False
    Public bRilevaScontiDaContoFatt As Boolean = False
    Public bRilevaContrattiDaContoFatt As Boolean = False

    'Qualcuno utilizza ancora i metodi di valorizzazione fifo/lifo/ultimocarico/medioperiodico o medioponderato lifo
    'Gestione costo figurativo come 8.71 xxxxxx 
    Public bOneriAccInValoriFifo As Boolean = False

    'Qualcuno utilizza ancora i metodi di valorizzazione fifo/lifo/ultimocarico/medioperiodico o medioponderato lifo
    'Gestione costo figurativo COME con Spese immesse
    Public bUltSpeseInValoriFifo As Boolean = False

    ' miglioria
    Public bScPrconDerogaCliArt As Boolean = False

    Public bCercaPrezzoSoloPrezziDiversiDa0 As Boolean = False


    'SEZIONE PER LA AUTOCOMPLETAMENTTO
    Public bAutocompleteArticoSuCod As Boolean = False
    Public nAutocompleteArticoSuCod As Integer = 0
    Public bAutoCompleteIgnoraCF As Boolean = False
    Public nAutocompleteAnagraSuCod As Integer = 0
    ''' <summary>
    ''' Defaults are 2 for nAutocompleteNChar and 101 for nAutocompleteMaxRow; both are used as
    ''' given, with no range check here.
    ''' </summary>
    Public nAutocompleteNChar As Integer = 2
    Public bAutoCompletePrimaIniziaCon As Boolean = False
    Public nAutocompleteMaxRow As Integer = 101

    Public bMnuSecUserOld As Boolean = False 'Parametro variabile che imposta il comportamento della voce di menu dell'utente corrente 
    Public bGestAccconf As Boolean = False
    Public nGestAccconfMagaz As Integer = 0

    Public strZoomScartaDescrPrefix As String = "" 'Prefisso che viene scartato nella descrizione articoli dallo zoom e dalla ricerca testuale della TabRicercaArtico
    Public bUm4UsaMSScriptControl As Boolean = False
    Public bNoFocusMsgBox As Boolean = False
    Public nMaxLunghezzaUsataArtico As Integer = 0
    Public bIgnoraLimiteNumeroMassimoDecimali As Boolean
    'miglioria iva spese incasso su spese, flag iva spese su spese mod icassos su imponibiliimp icassosu impon
    Public bSpesePiedeIvateDocScorporo As Boolean
    Public bIvaSpeseIncassoDaImponibMaggiore As Boolean
    Public bPrimaPrezzoGenerico As Boolean
    Public bNoTastiPageComeTab As Boolean
    Public bDisabilitaRicercaSenzaSpaziPunti As Boolean
    ''' <summary>
    ''' Defaults to 30 and has no range check here.
    ''' </summary>
    Public nBarcodeTimeReadChar As Integer = 30
    Public bCodificaPwdAnag As Boolean = False

End Class
