Imports System.ComponentModel
Imports System.Collections.Generic

''' <summary>
''' RESPONSABILITA': traduce direttamente i componenti (e le loro properties) se ne trova corrispondenti
'''            in un apposito file di risorsa.
''' </summary>
Public Class LocalizationManager

#Region "Variables"

#End Region

#Region "Class methods"

    ''' <summary>
    ''' Tratta l'assegnamento dei valori letti dal file di risorse alle properties
    ''' interessate di tutte le classi che riguardano Form/UserControl di N-Tier.
    ''' </summary>
    ''' <param name="form">Il Form/UserControl sul quale viene tradotto ogni singolo controllo.</param>
    ''' <param name="appDir">
    ''' La cartella principale dell'applicazione che contiene il file di risorse.
    ''' </param>
    ''' <param name="appLang">
    ''' La lingua selezionata dell'applicazione.
    ''' </param>
    Public Shared Sub AssignTranslatedTextToProperties(ByVal form As Component, ByVal appDir As String, ByVal appLang As String)

        ' Only I18NException is absorbed below, so a failed translation leaves the form's
        ' texts as they were. Any other exception reaches the caller.
        Dim clsMembersMngr As ClassMembersManager = Nothing

        Try

            ' initialization.
            clsMembersMngr = New ClassMembersManager(appDir, appLang)

            ' Assegnamento diretto, se possibile, di tutti controlli con il testo delle rispettive files di risorse.
            clsMembersMngr.AssignValues(form)

        Catch ie As I18NException

        End Try

    End Sub

    ''' <summary>
    ''' Ritorna il corrispondente messaggio tradotto.
    ''' </summary>
    ''' <param name="resourceFilePath">percorso completo del file di risorse</param>
    ''' <param name="messageID">id del messaggio</param>
    ''' <param name="message">messaggio letto dal file "clm" nella lingua di partenza</param>
    ''' <returns>
    ''' Ritorna il messaggio nella lingua di arrivo, o quello passato per parametro se la chiave di ricerca
    ''' non viene trovata.
    ''' </returns>
    Public Shared Function LoadMessage(ByVal resourceFilePath As String, ByVal messageID As String, ByVal message As String) As String

        Dim translatedMessage As String = ""

        Try

            ' The pipes mark the variable parts of a message and are dropped from the result,
            ' so "Saved |12| rows" is returned as "Saved 12 rows".
            translatedMessage = ResourceManager.ReadMessageFromFile(resourceFilePath, messageID, message).Replace("|", "")

        Catch ex As Exception

            ' Any failure falls back to the source-language text, also without pipes. message
            ' must not be Nothing, since Replace is called on it.
            Return message.Replace("|", "")

        End Try

        Return translatedMessage

    End Function

    ''' <summary>
    ''' Ritorna il corrispondente messaggio tradotto.
    ''' </summary>
    ''' <param name="oType">
    ''' la classe che dichiara la chiave nel file di risorse.
    ''' </param>
    ''' <param name="appDir">
    ''' La cartella principale dell'applicazione che contiene il file di risorse.
    ''' </param>
    ''' <param name="appLang">
    ''' La lingua selezionata dell'applicazione.
    ''' </param>
    ''' <param name="messageID">id del messaggio</param>
    ''' <param name="message">messaggio letto dal file "clm" nella lingua di partenza</param>
    ''' <returns>
    ''' Ritorna il messaggio nella lingua di arrivo, o quello passato per parametro se la chiave di ricerca
    ''' non viene trovata.
    ''' </returns>
    Public Shared Function LoadMessage(ByVal oType As Type, ByVal appDir As String, ByVal appLang As String, _
                                       ByVal messageID As String, ByVal message As String) As String

        Dim translatedMessage As String = ""

        Try

            ' Unlike the other overload, this one also searches the base classes of oType for
            ' the key.
            translatedMessage = GetMessage(oType, appDir, appLang, messageID, message).Replace("|", "")

        Catch ex As Exception

            Return message.Replace("|", "")

        End Try

        Return translatedMessage

    End Function

    ''' <summary>
    ''' Cerca ricorsivamente se nella specifica classe (e, dove necessario, in tutta la sua gerarchia) esiste
    ''' nella resourcefile la chiave cercata.
    ''' </summary>
    ''' <param name="oType">
    ''' la classe che dichiara la chiave nel file di risorse.
    ''' </param>
    ''' <param name="appDir">
    ''' La cartella principale dell'applicazione che contiene il file di risorse.
    ''' </param>
    ''' <param name="appLang">
    ''' La lingua selezionata dell'applicazione.
    ''' </param>
    ''' <param name="messageID">la chiave di ricerca nel file di risorse</param>
    ''' <param name="message">messaggio letto dal file "clm" nella lingua di partenza</param>
    ''' <returns>
    ''' Ritorna il messaggio nella lingua di arrivo, o quello passato per parametro se la chiave di ricerca
    ''' non viene trovata.
    ''' </returns>
    Public Shared Function GetMessage(ByVal oType As Type, ByVal appDir As String, _
                                      ByVal appLang As String, ByVal messageID As String, ByVal message As String) As String

        Dim str As String = ""
        Dim resFilePath As String = ""
        Dim types As List(Of Type) = Nothing

        ' The file is chosen by the assembly of oType, so a base class in another assembly is
        ' looked up in that assembly's file.
        resFilePath = I18NConstants.GetResourceFilePath(oType, appDir, appLang)

        str = ResourceManager.ReadMessageFromFile(resFilePath, messageID, message)

        ' A result equal to message is the only sign of a missing key. A translation identical
        ' to the source text therefore also sends the search on to the base classes.
        If str.Equals(message) Then

            Do While str.Equals(message)

                Select Case oType.FullName
                    ' These types end the upward search: keys declared above them are never
                    ' looked up, and message is returned unchanged.
                    Case "SytaVan.FRM__CHIL", "SytaVan.CLE__BASE", "SytaVan.CLE__BASN", _
                         "SytaVan.CLD__BASE"

                        Exit Do
                    Case Else

                        oType = oType.BaseType

                        ' System.Object is never searched, and each recursive call walks
                        ' further up on its own.
                        If Not oType Is Nothing AndAlso Not oType.ToString.Equals("System.Object") Then

                            str = GetMessage(oType, appDir, appLang, messageID, message)

                        Else

                            Exit Do

                        End If

                End Select

            Loop

        End If

        Return str

    End Function

#End Region


End Class
