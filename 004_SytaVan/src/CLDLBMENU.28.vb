' Links an organization row to a contact row inside one transaction on the company database.
' Contact fields that are blank are first filled from the organization's matching fields. The
' contact table is then saved, the organization gets the contact's progressive number and is
' saved, and other organizations linked to the same contact are realigned. Any exception rolls
' back the transaction, closes the connection and is rethrown as NTSException.
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__CNF
Imports SytaVan.CLE__APP
Imports System.Data.Common
Imports System.Data.SqlClient
Partial Public Class CLDLBMENU
    Inherits CLD__BASE


    ''' <summary>
    ''' Collega un'Organizzazione a un Contatto, alterando sua futura coerenza (NO backward)
    ''' </summary>
    ''' <param name="dtrOrganig">Organizzazione da collegare al Contatto</param>
    ''' <param name="dtrContatto">Contatto da collegare all'organizzazione</param>
    Public Overridable Function CollegaOrganizzazioneAContatto(ByVal dtrOrganig As DataRow, ByVal dtrContatto As DataRow) As Boolean
        ' Starts as Nothing so the Catch block can tell whether a connection was opened before
        ' closing it.
        Dim cnDB As Common.DbConnection = Nothing
        ' Never assigned a query here, so GestError receives an empty SQL text.
        Dim strSQL As String = ""
        Try
            cnDB = ApriDB(CLE__APP.DBTIPO.DBAZI)
            ' Every write below goes through cnDB in this transaction, so the two table saves and
            ' the realignment commit or roll back together.
            ApriTrans(cnDB)
            'Riporta tutti gli attributi tranne contatto.
            If NTSCStr(dtrOrganig("og_descont")) <> "" AndAlso NTSCStr(dtrContatto("co_descont")).Trim = "" Then dtrContatto("co_descont") = dtrOrganig("og_descont")
            ' Rule for text fields: the organization value is copied only when it is non-empty and
            ' the contact value is blank after trimming. For example, og_cap "20100" with co_cap "
            ' " makes co_cap "20100", while co_cap "10100" is kept. Only the contact side is
            ' trimmed, so an organization value made only of spaces still counts as non-empty.
            If NTSCStr(dtrOrganig("og_descont2")) <> "" AndAlso NTSCStr(dtrContatto("co_descont2")).Trim = "" Then dtrContatto("co_descont2") = dtrOrganig("og_descont2")
            If NTSCStr(dtrOrganig("og_titolo")) <> "" AndAlso NTSCStr(dtrContatto("co_titolo")).Trim = "" Then dtrContatto("co_titolo") = dtrOrganig("og_titolo")
            If NTSCStr(dtrOrganig("og_indir")) <> "" AndAlso NTSCStr(dtrContatto("co_indir")).Trim = "" Then dtrContatto("co_indir") = dtrOrganig("og_indir")
            If NTSCStr(dtrOrganig("og_cap")) <> "" AndAlso NTSCStr(dtrContatto("co_cap")).Trim = "" Then dtrContatto("co_cap") = dtrOrganig("og_cap")
            If NTSCStr(dtrOrganig("og_citta")) <> "" AndAlso NTSCStr(dtrContatto("co_citta")).Trim = "" Then dtrContatto("co_citta") = dtrOrganig("og_citta")
            If NTSCStr(dtrOrganig("og_prov")) <> "" AndAlso NTSCStr(dtrContatto("co_prov")).Trim = "" Then dtrContatto("co_prov") = dtrOrganig("og_prov")
            If NTSCStr(dtrOrganig("og_stato")) <> "" AndAlso NTSCStr(dtrContatto("co_stato")).Trim = "" Then dtrContatto("co_stato") = dtrOrganig("og_stato")
            ' The date is compared as text through NTSCStr, so any non-empty conversion counts as
            ' a value.
            If NTSCStr(dtrOrganig("og_datnasc")) <> "" AndAlso NTSCStr(dtrContatto("co_datnasc")).Trim = "" Then dtrContatto("co_datnasc") = dtrOrganig("og_datnasc")
            If NTSCStr(dtrOrganig("og_coperat")) <> "" AndAlso NTSCStr(dtrContatto("co_coperat")).Trim = "" Then dtrContatto("co_coperat") = dtrOrganig("og_coperat")
            If NTSCStr(dtrOrganig("og_fbuser")) <> "" AndAlso NTSCStr(dtrContatto("co_fbuser")).Trim = "" Then dtrContatto("co_fbuser") = dtrOrganig("og_fbuser")
            ' Credential fields follow the same fill-if-blank rule as the other text fields.
            If NTSCStr(dtrOrganig("og_fbpwd")) <> "" AndAlso NTSCStr(dtrContatto("co_fbpwd")).Trim = "" Then dtrContatto("co_fbpwd") = dtrOrganig("og_fbpwd")
            If NTSCStr(dtrOrganig("og_twitteruser")) <> "" AndAlso NTSCStr(dtrContatto("co_twitteruser")).Trim = "" Then dtrContatto("co_twitteruser") = dtrOrganig("og_twitteruser")
            If NTSCStr(dtrOrganig("og_twitterpwd")) <> "" AndAlso NTSCStr(dtrContatto("co_twitterpwd")).Trim = "" Then dtrContatto("co_twitterpwd") = dtrOrganig("og_twitterpwd")
            If NTSCStr(dtrOrganig("og_skypeuser")) <> "" AndAlso NTSCStr(dtrContatto("co_skypeuser")).Trim = "" Then dtrContatto("co_skypeuser") = dtrOrganig("og_skypeuser")
            If NTSCStr(dtrOrganig("og_skypepwd")) <> "" AndAlso NTSCStr(dtrContatto("co_skypepwd")).Trim = "" Then dtrContatto("co_skypepwd") = dtrOrganig("og_skypepwd")
            If NTSCStr(dtrOrganig("og_telefpers")) <> "" AndAlso NTSCStr(dtrContatto("co_telefpers")).Trim = "" Then dtrContatto("co_telefpers") = dtrOrganig("og_telefpers")
            If NTSCStr(dtrOrganig("og_faxpers")) <> "" AndAlso NTSCStr(dtrContatto("co_faxpers")).Trim = "" Then dtrContatto("co_faxpers") = dtrOrganig("og_faxpers")
            If NTSCStr(dtrOrganig("og_emailpers")) <> "" AndAlso NTSCStr(dtrContatto("co_emailpers")).Trim = "" Then dtrContatto("co_emailpers") = dtrOrganig("og_emailpers")
            If NTSCStr(dtrOrganig("og_cellpers")) <> "" AndAlso NTSCStr(dtrContatto("co_cellpers")).Trim = "" Then dtrContatto("co_cellpers") = dtrOrganig("og_cellpers")
            ' For numeric codes zero means unset. og_codstco 5 with co_codstco 0 gives co_codstco
            ' 5, while a contact value of 3 is kept.
            If NTSCInt(dtrOrganig("og_codstco")) <> 0 AndAlso NTSCInt(dtrContatto("co_codstco")) = 0 Then dtrContatto("co_codstco") = dtrOrganig("og_codstco")
            If NTSCInt(dtrOrganig("og_referente")) <> 0 AndAlso NTSCInt(dtrContatto("co_referente")) = 0 Then dtrContatto("co_referente") = dtrOrganig("og_referente")

            'Salvataggio del contatto modificato.
            ScriviTabellaSemplice(NTSCStr(dtrOrganig("codditt")), "CONTATTI", dtrContatto.Table, "BSLBMENU", "contatti", oApp.Tr(Me, 131701724076195758, "Contatti"), cnDB)

            'Collegamento del Contatto all'Organizzazione
            dtrOrganig.Item("og_contatto") = dtrContatto("co_progr")
            ' The whole DataTable holding dtrOrganig is passed, with og_contatto now set to the
            ' contact's co_progr. The same codditt from the organization is used for both saves.
            ScriviTabellaSemplice(NTSCStr(dtrOrganig("codditt")), "ORGANIG", dtrOrganig.Table, "BSLBMENU", "organig", oApp.Tr(Me, 131701724091975980, "Organizzazione"), cnDB)

            'Riallineamento necessario delle eventuali altre organizzazioni collegate al contatto
            AggiornaOrganizzazioniDaContatto(NTSCInt(dtrContatto("co_progr")), cnDB)


            ' Committed only after the realignment succeeds, so a failure there also undoes both
            ' table writes.
            ChiudiTrans()
            cnDB.Close()
            ' On failure the method throws rather than returning False.
            Return True
        Catch ex As Exception
            ' IsInTrans guards the rollback in case the exception happened before ApriTrans
            ' started a transaction.
            If IsInTrans Then AnnullaTrans()
            If cnDB IsNot Nothing Then cnDB.Close()
            ' The caught exception is passed to GestError with oApp.InfoError, and its result is
            ' thrown as a new NTSException.
            Throw New NTSException(GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function


End Class
