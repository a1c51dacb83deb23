' Data-access methods of the menu class that read and update two databases chosen through DBTIPO
' (DBPRC and DBAZI), building SQL text with values passed through CStrSQL. One group reads
' tb_azpiva through a connection string stored in aziende, rewrites ActKey rows in regedit and
' checks reoffline. The Social methods load the current user's operator, organisation and company
' rows, search related users, read and create user lists and store a user image. Most methods take
' the current user, company and profile from oApp rather than from parameters. Failures reaching
' the outer handlers are rethrown as NTSException built by GestError with the SQL being run, so
' the Boolean results report success and errors surface as exceptions.
#If Not PocketPC Then
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Net.Mail
Imports System.Net.Mime
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Security.Cryptography

#Else

Imports System

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient




Imports Microsoft.VisualBasic


Imports System.Data.OleDb

#End If
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP

Partial Public Class CLD__MENU
    Inherits CLD__BASE


    ''' <summary>
    ''' Reads az_adoconnect from the first aziende row whose azcodaz ends with 'azienda1', opens a
    ''' separate SqlConnection with that text and returns the trimmed tb_azpiva of the first tabanaz
    ''' row found there.
    ''' </summary>
    Public Overridable Function GetDefaultPIDitta(strPrcConn As String) As String
        Dim sSql As String
        Dim strPiva As String = ""
        sSql = ""

        Dim dtb As New DataTable

        Try

            sSql = "SELECT az_adoconnect from aziende WHERE azcodaz like '%azienda1'"
            dtb = Me.OpenRecordset(sSql, DBTIPO.DBPRC)

            ' With no matching company, Exit Try jumps straight to the Return, which gives the
            ' empty string.
            If dtb.Rows.Count = 0 Then
                strPiva = ""
                Exit Try
            End If
            Dim prcConn As New SqlConnection

            prcConn.ConnectionString = NTSCStr(dtb.Rows(0).Item("az_adoconnect"))
            ' The same DataTable is cleared and reused to receive the tabanaz rows.
            dtb.Clear()

            ' Errors while opening or reading the second database are caught here and not
            ' rethrown, so they give an empty result; the Finally still closes and disposes the
            ' connection.
            Try
                prcConn.Open()

                Dim PrcCmd As New SqlCommand("Select tb_azpiva FROM tabanaz", prcConn)
                Dim PrcDtAdp As New SqlDataAdapter(PrcCmd)

                PrcDtAdp.Fill(dtb)

                PrcDtAdp.Dispose()
                PrcDtAdp = Nothing

                PrcCmd.Dispose()
                PrcCmd = Nothing

                ' An empty tabanaz keeps the empty default.
                If dtb.Rows.Count > 0 Then
                    strPiva = NTSCStr(dtb.Rows(0).Item("tb_azpiva")).Trim
                End If
            Catch ex1 As Exception

            Finally

                If prcConn.State = ConnectionState.Open Then

                    prcConn.Close()

                End If

                prcConn.Dispose()
                prcConn = Nothing

            End Try
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError))
        End Try

        Return strPiva

    End Function

    ''' <summary>
    ''' Writes strValprop into the regedit ActKey row named strNomprop for this machine
    ''' (Environment.MachineName), the wildcard user '*', software 'Business' and the current
    ''' profile, over its own SqlClient connection built from PrcConn. Returns True once the UPDATE
    ''' runs, whether or not a row matched.
    ''' </summary>
    Public Function AggiornaChiaveInAutomaticoSeScaduta(strValprop As String, strNomprop As String, strActKey As String) As Boolean

        Dim dbConn As DbConnection = Nothing
        Dim prcReader As DbDataReader = Nothing
        Dim PrcCmd As DbCommand = Nothing

        Try

            ' A connection string without SERVER= (checked case-insensitively) leads to no update
            ' and a False result.
            If PrcConn.ToUpper.IndexOf("SERVER=") = -1 Then
                Return False
            End If

            dbConn = New SqlClient.SqlConnection(PrcConn)
            PrcCmd = New SqlClient.SqlCommand
            dbConn.Open()
            PrcCmd.Connection = dbConn

            PrcCmd.CommandText = "UPDATE regedit SET re_valprop = " & CStrSQL(strValprop) & " WHERE re_pc = " & CStrSQL(Environment.MachineName) & " AND re_user = '*' AND re_nomprop = " & CStrSQL(strNomprop) & " AND re_detail = 'ActKey' AND re_software = 'Business' AND re_profil = " & CStrSQL(oApp.Profilo)
            PrcCmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        Finally
            ' Runs on every path; on the early return no connection was created, hence the Nothing
            ' check.
            If dbConn IsNot Nothing AndAlso dbConn.State = ConnectionState.Open Then
                dbConn.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' For each distinct pc/user/software/profile combination registered with the Matricola of
    ''' oApp.ActKey, updates every dicKey entry, where the key is the re_nomprop and the value the
    ''' new re_valprop of that ActKey row. With 2 combinations and 3 keys, 6 UPDATEs run; an empty
    ''' dictionary or no matching rows runs none and still returns True.
    ''' </summary>
    Public Overridable Function AggiornaChiaveDaFile(dicKey As Dictionary(Of String, String)) As Boolean

        Dim sSql As String = ""
        Try


            sSql = "SELECT DISTINCT re_pc, re_user, re_software, re_profil FROM regedit WHERE re_nomprop = 'MATRICOLA'   AND re_valprop = " & CStrSQL(oApp.ActKey.Matricola)
            Dim dtr As DataRow
            For Each dtr In OpenRecordset(sSql, DBTIPO.DBPRC).Rows
                For Each sKey As String In dicKey.Keys

                    ' Only existing rows are changed; a key with no ActKey row for that
                    ' combination is not inserted.
                    sSql = "UPDATE regedit SET re_valprop = " & CStrSQL(dicKey(sKey)) &
                       " WHERE re_pc = " & CStrSQL(dtr("re_pc")) &
                       "   AND re_user = " & CStrSQL(dtr("re_user")) &
                       "   AND re_nomprop = " & CStrSQL(sKey) &
                       "   AND re_detail = 'ActKey'" &
                       "   AND re_software = " & CStrSQL(dtr("re_software")) &
                       "   AND re_profil = " & CStrSQL(dtr("re_profil"))

                    Me.Execute(sSql, DBTIPO.DBPRC)

                Next
            Next

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' True when the DBAZI table reoffline has at least one row with ro_tipoinst 'C', False when it
    ''' has none.
    ''' </summary>
    Public Overridable Function CheckGPVDisconnesso() As Boolean

        Dim sSql As String = "" 'sempre inizializzata
        Dim dtb As DataTable

        Try

            sSql = "SELECT * FROM reoffline " &
                " WHERE ro_tipoinst = 'C'"

            dtb = Me.OpenRecordset(sSql, DBTIPO.DBAZI)

            If dtb.Rows.Count = 0 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError))
        End Try

    End Function

    ''' <summary>
    ''' Fills dsOut with three tables: OPERAT from DBPRC for the current user, then ORGANIG and
    ''' TABANAZ from DBAZI for the current company.
    ''' </summary>
    Public Overridable Function SocialGetData(ByRef dsOut As DataSet) As Boolean

        Dim sSql As String = ""
        Try

            sSql = "SELECT * FROM operat WHERE opNome = " & _
                    CStrSQL(oApp.User.Nome)

            ' This call passes Nothing and its result becomes dsOut; the later calls pass dsOut so
            ' their tables are added to the same DataSet, which is why this one must run first.
            dsOut = Me.OpenRecordset(sSql, DBTIPO.DBPRC, "OPERAT", Nothing)

            sSql = "SELECT * FROM organig WHERE codditt = " & _
                    CStrSQL(oApp.Ditta) & _
                    " AND og_coperat = " & _
                    CStrSQL(oApp.User.Nome)

            Me.OpenRecordset(sSql, DBTIPO.DBAZI, "ORGANIG", dsOut)

            sSql = "SELECT * FROM tabanaz WHERE codditt = " & _
                   CStrSQL(oApp.Ditta)

            Me.OpenRecordset(sSql, DBTIPO.DBAZI, "TABANAZ", dsOut)

            Return True

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Returns in dttUtenti the enabled operat users (opAbil 'S', opSutipouser not 'N', current
    ''' user excluded) chosen by relation, text search and list. bNoRelazione turns the relation
    ''' tests into NOT IN; lLista picks the list filter: -1 relations in no list, 0 no list filter,
    ''' any other value the list with that code.
    ''' </summary>
    Public Overridable Function SocialCercaRelazioni(ByVal strRicerca As String, _
                                                 ByVal bNoRelazione As Boolean, _
                                                 ByVal lLista As Integer, _
                                                 ByVal bUserCRM As Boolean, _
                                                 ByRef dttUtenti As DataTable) As Boolean

        Dim i As Integer
        Dim sSql As String = "" 'sempre inizializzata
        Dim strSqlUtenti As String = ""
        Dim sNot As String = ""
        Dim sRicOpNome2 As String = ""
        Dim sListaOpNome As String = ""
        Dim sListaOpNome2 As String = ""
        Dim dttRic1 As DataTable

        Try

            If bNoRelazione Then 'non ne sono al corrente
                sNot = " NOT "   'quindi cerco tra quelli che non so essere relazionato
            End If

            ' Active relations of the current user; their sur_opnome2 values feed the search
            ' filter and, with no search text, the result list itself.
            sSql = " SELECT sur_opnome2" & _
                   " FROM surelaz " & _
                   " WHERE sur_opnome = " & CStrSQL(oApp.User.Nome) & _
                   " AND sur_attiva = 'S'"


            dttRic1 = OpenRecordset(sSql, DBTIPO.DBAZI)

            If strRicerca.Trim <> "" Then
                'carica la prima per filtrare la tabella della ricerca
                For i = 0 To dttRic1.Rows.Count - 1

                    sListaOpNome2 &= CStrSQL(dttRic1.Rows(i).Item("sur_opnome2")) & ", "

                Next

                ' Drops the trailing comma and space, e.g. "'a', 'b', " becomes "'a', 'b'"; with
                ' no relations "''" keeps the IN clause valid.
                If sListaOpNome2.Length > 0 Then
                    sListaOpNome2 = sListaOpNome2.Remove(sListaOpNome2.Length - 2)
                Else
                    sListaOpNome2 = "''"
                End If

                ' With search text, finds organisation users whose contact names, or the descr1 of
                ' the linked lead (CRM) or customer, contain the text, among related users or,
                ' when bNoRelazione is set, among unrelated ones.
                sSql = "SELECT DISTINCT og_coperat " & _
                       " FROM organig "

                Dim strTabellaInner As String = ""

                If bUserCRM Then

                    sSql &= " LEFT JOIN leads ON organig.codditt = leads.codditt AND le_codlead = og_codlead " & _
                            " LEFT JOIN acclead ON organig.codditt = acclead.codditt AND og_codlead = opcr_codlead "

                    strTabellaInner = "le_"

                Else

                    sSql &= " LEFT JOIN anagra ON organig.codditt = anagra.codditt AND an_conto = og_conto "

                    strTabellaInner = "an_"

                End If

                sSql &= " WHERE og_coperat " & sNot & " IN (" & sListaOpNome2 & ") " & _
                                "AND og_coperat IS NOT NULL " & _
                                " AND (og_descont + ' ' + og_descont2 LIKE " & CStrSQL("%" & strRicerca & "%") & _
                                "   OR og_descont2 + ' ' + og_descont LIKE " & CStrSQL("%" & strRicerca & "%") & _
                                "   OR ISNULL(" & strTabellaInner & "descr1, '') LIKE " & CStrSQL("%" & strRicerca & "%") & ")"

                If bUserCRM Then

                    ' CRM users only see organisation rows whose lead is visible to them
                    ' (opcr_crmvis 'S') or rows tied to neither a customer nor a lead.
                    sSql &= " AND ((ISNULL(opcr_opnome, '') = " & CStrSQL(oApp.User.Nome) & _
                            "   AND ISNULL(opcr_crmvis, '') = 'S')" &
                            "     OR (og_conto = 0 AND og_codlead = 0)) "
                    'finche non specifico che ho aperto un lead o una anagrafica non verranno visualizzati negli utenti da poter contattare.

                End If

                dttRic1 = OpenRecordset(sSql, DBTIPO.DBAZI)

                For i = 0 To dttRic1.Rows.Count - 1

                    sRicOpNome2 &= CStrSQL(dttRic1.Rows(i).Item("og_coperat")) & ", "

                Next

            Else

                'carica la seconda se non c'è una ricerca in corso
                For i = 0 To dttRic1.Rows.Count - 1

                    sRicOpNome2 &= CStrSQL(dttRic1.Rows(i).Item("sur_opnome2")) & ", "

                Next

            End If


            ' List filters apply only when searching among related users.
            If Not bNoRelazione Then

                Select Case lLista

                    Case -1 'tutti gli utenti esclusa la lista "relazionati"

                        sSql = "SELECT sur_opnome2 " & _
                            "FROM surelaz " & _
                            " WHERE sur_relid NOT IN " & _
                            "(SELECT sul_relid" & _
                            " FROM surelaz " & _
                            "                     " & vbTab & vbTab & "  INNER JOIN suliste on sur_relid = sul_relid" & _
                            "                     " & vbTab & vbTab & " WHERE sur_opnome = " & CStrSQL(oApp.User.Nome) & _
                            "                           AND sur_attiva = 'S') AND sur_opnome = " & CStrSQL(oApp.User.Nome) & _
                            " AND sur_attiva = 'S'"


                        dttRic1 = OpenRecordset(sSql, DBTIPO.DBAZI)

                        If dttRic1.Rows.Count = 0 Then
                            ' With no matching relation the list becomes "''" after trimming, so
                            ' the final IN ('') keeps only a blank name instead of dropping the
                            ' filter.
                            sListaOpNome = "'', "
                        End If

                    Case 0 'tutti gli utenti relazionati

                        ' An empty table leaves sListaOpNome empty, so no list condition is added
                        ' to the final query.
                        dttRic1 = New DataTable

                    Case Else 'utenti relazionati con la lista selezionata

                        sSql = "SELECT sur_opnome2" & _
                                " FROM surelaz " & _
                                " INNER JOIN suliste on sur_relid = sul_relid" & _
                                "  WHERE sul_codsuli = " & lLista & _
                                " AND sur_attiva = 'S'"

                        dttRic1 = OpenRecordset(sSql, DBTIPO.DBAZI)

                        If dttRic1.Rows.Count = 0 Then
                            'nessun relazionato contenuto nella lista selezionata.
                            sListaOpNome = "'', "
                        End If

                End Select

                For i = 0 To dttRic1.Rows.Count - 1

                    sListaOpNome &= CStrSQL(dttRic1.Rows(i).Item("sur_opnome2")) & ", "

                Next

            End If

            ' With neither relations nor search matches, IN ('') keeps the SQL valid and matches
            ' no real name.
            If sRicOpNome2.Length > 0 Then
                sRicOpNome2 = sRicOpNome2.Remove(sRicOpNome2.Length - 2)
            Else
                sRicOpNome2 = "''"
            End If

            sSql = "SELECT operat.* " & _
                    "FROM operat " & _
                    " WHERE (opNome IN (" & sRicOpNome2 & ") "

            ' Search text also matches operat names directly, limited by the same related or
            ' unrelated set built above.
            If strRicerca.Trim <> "" Then

                sSql &= " OR ((opDescont + ' ' + opDescont2 LIKE " & CStrSQL("%" & strRicerca & "%") & _
                        "   OR opDescont2 + ' ' + opDescont LIKE " & CStrSQL("%" & strRicerca & "%") & ")" & _
                        "  AND opNome " & sNot & " IN (" & sListaOpNome2 & "))"

            End If

            sSql &= ")"

            If sListaOpNome.Length > 0 Then

                sListaOpNome = sListaOpNome.Remove(sListaOpNome.Length - 2)

                sSql &= " AND opNome IN (" & sListaOpNome & ")"

            End If

            ' These conditions sit outside the OR group, so they restrict both the related and the
            ' searched users.
            sSql &= " AND opNome <> " & CStrSQL(oApp.User.Nome) & _
                    " AND opSutipouser <> 'N' " & _
                    " AND opAbil = 'S'"

            dttUtenti = OpenRecordset(sSql, DBTIPO.DBPRC)

            Return True

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Lists owned by the current user plus every non-private list (tb_listapriv 'N') of any owner.
    ''' </summary>
    Public Overridable Function SocialCercaListe(ByRef dttListe As DataTable) As Boolean

        Dim sSql As String = "" 'sempre inizializzata

        Try

            sSql = "SELECT tabsuli.* " & _
                   "FROM tabsuli " & _
                   " WHERE tb_coperat = " & CStrSQL(oApp.User.Nome) & _
                   " OR tb_listapriv = 'N'"


            dttListe = OpenRecordset(sSql, DBTIPO.DBAZI)

            Return True

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Creates a private list ('S') owned by the current user, named with the translated "Nuova
    ''' Lista" text, with the code after the highest tb_codsuli, e.g. highest 7 gives 8. Reading the
    ''' maximum and inserting share one transaction on cnAz.
    ''' </summary>
    Public Overridable Function SocialCreaNuovaLista() As Boolean

        Dim sSql As String = "" 'sempre inizializzata
        Dim dttCod As DataTable
        Dim cnAz As DbConnection = Nothing
        Dim lCodice As Integer

        Try

            cnAz = Me.ApriDB(DBTIPO.DBAZI)
            ApriTrans(cnAz)

            sSql = "SELECT MAX(tb_codsuli) AS tb_codsuli " & _
                   "FROM tabsuli"


            dttCod = OpenRecordset(sSql, DBTIPO.DBAZI, cnAz)

            ' MAX returns a row even on an empty table, holding NULL, so the code then comes from
            ' NTSCInt of that value plus one.
            If dttCod.Rows.Count = 0 Then
                lCodice = 1
            Else
                lCodice = NTSCInt(dttCod.Rows(0).Item("tb_codsuli")) + 1
            End If

            sSql = "INSERT INTO tabsuli" & _
                   " (tb_codsuli, tb_dessuli, tb_listapriv, tb_coperat) " & _
                   " VALUES (" & lCodice & ", " & CStrSQL(oApp.Tr(Me, 129811105923256941, "Nuova Lista")) & ", 'S', " & CStrSQL(oApp.User.Nome) & ")"

            Me.Execute(sSql, DBTIPO.DBAZI, cnAz)

            ChiudiTrans()

            cnAz.Close()

            Return True

        Catch ex As Exception

            ' On failure the open transaction is rolled back and the connection closed before
            ' rethrowing.
            If Me.IsInTrans Then
                Me.AnnullaTrans()
            End If

            If cnAz IsNot Nothing AndAlso cnAz.State = ConnectionState.Open Then
                cnAz.Close()
            End If

            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError))

        End Try

    End Function

    ''' <summary>
    ''' Stores strImage in opSuImage of the operat row named strUser; returns True unless Execute
    ''' throws, even when no row matched.
    ''' </summary>
    Public Overridable Function SocialSaveUserImage(ByVal strUser As String, ByVal strImage As String) As Boolean

        Dim sSql As String = "" 'sempre inizializzata

        Try

            sSql = "UPDATE operat " & _
                    "SET opSuImage = " & CStrSQL(strImage) & _
                    " WHERE opNome = " & CStrSQL(strUser)

            Me.Execute(sSql, DBTIPO.DBPRC)

            Return True

        Catch ex As Exception

            Throw New NTSException(GestError(ex, Me, sSql, oApp.InfoError))

        End Try

    End Function

End Class
