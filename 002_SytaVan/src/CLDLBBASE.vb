Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports SytaVan.CLE__APP

''' <summary>
''' Logica dati di base a cui CLD__BASE (e quindi ogni CLD) passa il lavoro comune: creata da
''' CLD__BASE.Init come "BDLBBASE" e chiamata late-bound. Le query passano per la CLD__BASE ricevuta
''' in Init, con i valori come parametri (@p0, @p1, ...).
''' </summary>
Partial Public Class CLDLBBASE
    Inherits MarshalByRefObject

#Region " Variabili "
    Public oScriptE As INT__SCRIPT = Nothing
    ''' <summary>Progressivo delle righe di activity log scritte nella transazione aperta (azzerato da ChiudiTrans/AnnullaTrans).</summary>
    Public lProgrTransActLog As Integer = 0
    Protected oApp As CLE__APP = Nothing
    Protected oCld As CLD__BASE = Nothing
#End Region

    ''' <summary>
    ''' Must run before any other member. Every query goes through oCld, and the user, options and
    ''' error info come from oApp.
    ''' </summary>
    Public Overridable Sub Init(ByVal App As CLE__APP, ByVal Cld As CLD__BASE)
        oApp = App
        oCld = Cld
    End Sub

#Region " Utilita' interne "
    'Stringa vuota salvata come un blank, come fa il resto del codice
    Protected Function Blank(ByVal strIn As String) As String
        ' Only Nothing and "" are replaced by a single space. Strings of spaces pass unchanged.
        ' Example: "" becomes " " and "A" stays "A".
        If strIn Is Nothing OrElse strIn = "" Then Return " "
        Return strIn
    End Function

    ''' <summary>
    ''' Definizione della tabella in oApp.DbAp.dttDalconf (come CLD__MENU.GetZoom: i nomi TABxxxx
    ''' senza riga propria usano la riga 'TAB', con tb_codxxxx / tb_desxxxx).
    ''' </summary>
    Protected Function LeggiDalconf(ByVal strNomeTabella As String, ByRef strNomeTab As String, ByRef tipoDb As DBTIPO, ByRef bPerDitta As Boolean,
                                    ByRef arCampi() As String, ByRef arTipi() As String, ByRef strDescampo As String) As Boolean
        Dim dtrDalconf() As DataRow
        ' The name is upper-cased to match dl_nome. Single quotes are doubled because the value is
        ' placed inside a DataTable.Select filter.
        strNomeTabella = strNomeTabella.ToUpper
        dtrDalconf = oApp.DbAp.dttDalconf.Select("dl_nome = '" & strNomeTabella.Replace("'", "''") & "'")
        ' The fallback applies only to 7-character names starting with TAB that have no row of
        ' their own. Example: TABCIVA uses table tabciva, key tb_codciva and description
        ' tb_desciva, while key types, per-company flag and database come from the generic TAB
        ' row. And evaluates every operand, so PadRight(3) keeps Substring from failing on names
        ' shorter than 3.
        If dtrDalconf.Length = 0 And strNomeTabella.Length = 7 And strNomeTabella.PadRight(3).Substring(0, 3) = "TAB" Then
            dtrDalconf = oApp.DbAp.dttDalconf.Select("dl_nome = 'TAB'")
            ' False means the table is undefined. ErrDalconf builds the matching exception for
            ' callers.
            If dtrDalconf.Length = 0 Then Return False
            strNomeTab = strNomeTabella.ToLower
            arCampi = New String() {"tb_cod" & strNomeTabella.Substring(3).ToLower}
            strDescampo = "tb_des" & strNomeTabella.Substring(3).ToLower
        Else
            If dtrDalconf.Length = 0 Then Return False
            strNomeTab = NTSCStr(dtrDalconf(0)("dl_nometab")).ToLower
            ' Key fields are separated by semicolons and lower-cased. arTipi below is split the
            ' same way, so the two arrays are read by the same index.
            arCampi = NTSCStr(dtrDalconf(0)("dl_campichiave")).ToLower.Split(";"c)
            strDescampo = NTSCStr(dtrDalconf(0)("dl_descampo")).ToLower
        End If
        arTipi = NTSCStr(dtrDalconf(0)("dl_tipocampichiave")).ToUpper.Split(";"c)
        bPerDitta = (NTSCStr(dtrDalconf(0)("dl_perditta")).ToUpper = "S")
        ' Only 'A' selects the procedure database (DBPRC). Any other value selects the company
        ' database.
        tipoDb = CType(IIf(NTSCStr(dtrDalconf(0)("dl_db")).ToUpper = "A", DBTIPO.DBPRC, DBTIPO.DBAZI), DBTIPO)
        Return True
    End Function

    ''' <summary>
    ''' The exception is returned, not thrown, so the caller decides where to throw it.
    ''' </summary>
    Protected Function ErrDalconf(ByVal strNomeTabella As String) As Exception
        Return New NTSException("Tabella '" & strNomeTabella & "' non definita in DALCONF")
    End Function
#End Region

#Region " Opzioni di registro (regdir / regprop, archivio procedura) "
    'Directory e proprieta': rp_idut/rp_idaz/rp_idtdoc valgono utente/ditta/tipo documento quando la
    'directory ne dipende (rd_diput/rd_dipaz/rd_diptdoc = 'S'), altrimenti un blank
    Private Const SQLSETTING As String = "FROM regdir INNER JOIN regprop ON rd_liv1 = rp_liv1 AND rd_liv2 = rp_liv2 AND rd_liv3 = rp_liv3 " &
        "WHERE rd_liv1 = @p0 AND rd_liv2 = @p1 AND rd_liv3 = @p2 " &
        "AND rp_idut = CASE WHEN rd_diput = 'S' THEN @p3 ELSE ' ' END " &
        "AND rp_idaz = CASE WHEN rd_dipaz = 'S' THEN @p4 ELSE ' ' END " &
        "AND rp_idtdoc = CASE WHEN rd_diptdoc = 'S' THEN @p5 ELSE ' ' END "

    ''' <summary>
    ''' User, company and document type are always passed, blank-normalized. The CASE expressions in
    ''' SQLSETTING compare each one only where the directory depends on it, and compare a blank
    ''' otherwise. strDefault is returned when either the directory or the property is missing.
    ''' </summary>
    Public Overridable Function GetSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strOut As String, ByVal strTipoDoc As String, ByVal strDefault As String) As String
        Dim dttOut As DataTable = Nothing
        Try
            dttOut = oCld.OpenRecordsetPar("SELECT rp_valprop " & SQLSETTING & "AND rp_nomprop = @p6", DBTIPO.DBPRC,
                                           strLiv1, strLiv2, strLiv3, Blank(oApp.User.Nome), Blank(strDitta), Blank(strTipoDoc), strNomProp)
            If dttOut.Rows.Count = 0 Then Return strDefault
            Return NTSCStr(dttOut.Rows(0)("rp_valprop"))
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>Tutte le proprieta' della directory liv1/liv2/liv3 (righe di regprop).</summary>
    Public Overridable Function GetSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strTipoDoc As String, ByRef dttOut As DataTable) As Boolean
        Try
            ' Same directory filter as the single-property read, without the property name. Rows
            ' come back ordered by rp_nomprop.
            dttOut = oCld.OpenRecordsetPar("SELECT regprop.* " & SQLSETTING & "ORDER BY rp_nomprop", DBTIPO.DBPRC,
                                           strLiv1, strLiv2, strLiv3, Blank(oApp.User.Nome), Blank(strDitta), Blank(strTipoDoc))
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' strDipNomOp/strDipAz/strDipTipDoc: un carattere per livello ('S' dipende, 'N' o '.' no); conta
    ''' quello del livello piu' profondo diverso da '.' (es. "NS." per prog/form/.). Valgono solo
    ''' quando la directory e' nuova: una directory esistente tiene le sue dipendenze.
    ''' </summary>
    Public Overridable Function SaveSettingBusDitt(ByVal strDitta As String, ByVal strLiv1 As String, ByVal strLiv2 As String, ByVal strLiv3 As String, ByVal strNomProp As String, ByVal strIn As String, ByVal strTipoDoc As String, ByVal strDipNomOp As String, ByVal strDipAz As String, ByVal strDipTipDoc As String) As Boolean
        ' Reads the directory. A missing directory is created with flags from the caller; an
        ' existing one supplies its own levels and flags. The flags are then turned into key
        ' values, and the property is updated, or inserted when no row was updated.
        Dim dttDir As DataTable = Nothing
        Dim nLiv As Integer = 1
        Dim strUt As String = "", strAz As String = "", strTdoc As String = ""
        Try
            dttDir = oCld.OpenRecordsetPar("SELECT rd_liv1, rd_liv2, rd_liv3, rd_diput, rd_dipaz, rd_diptdoc FROM regdir WHERE rd_liv1 = @p0 AND rd_liv2 = @p1 AND rd_liv3 = @p2",
                                           DBTIPO.DBPRC, strLiv1, strLiv2, strLiv3)
            If dttDir.Rows.Count = 0 Then
                ' The deepest level that is not "." chooses which character of each flag string
                ' counts. All three levels "." leave nLiv at 1.
                If strLiv3 <> "." Then
                    nLiv = 3
                ElseIf strLiv2 <> "." Then
                    nLiv = 2
                End If
                strUt = FlagDip(strDipNomOp, nLiv)
                strAz = FlagDip(strDipAz, nLiv)
                strTdoc = FlagDip(strDipTipDoc, nLiv)
                oCld.ExecutePar("INSERT INTO regdir (rd_liv1, rd_liv2, rd_liv3, rd_diput, rd_dipaz, rd_diptdoc) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                DBTIPO.DBPRC, strLiv1, strLiv2, strLiv3, strUt, strAz, strTdoc)
            Else
                With dttDir.Rows(0)
                    ' The stored level values are used as property keys, so regprop rows are keyed
                    ' exactly as the regdir row is stored.
                    strLiv1 = NTSCStr(!rd_liv1) : strLiv2 = NTSCStr(!rd_liv2) : strLiv3 = NTSCStr(!rd_liv3)
                    strUt = NTSCStr(!rd_diput) : strAz = NTSCStr(!rd_dipaz) : strTdoc = NTSCStr(!rd_diptdoc)
                End With
            End If

            ' Turns the flags into the key values that SQLSETTING's CASE expects. 'S' gives the
            ' real user, company or document type; anything else gives a blank.
            strUt = CStr(IIf(strUt = "S", Blank(oApp.User.Nome), " "))
            strAz = CStr(IIf(strAz = "S", Blank(strDitta), " "))
            strTdoc = CStr(IIf(strTdoc = "S", Blank(strTipoDoc), " "))

            ' The ExecutePar result is compared with 0 as an affected-row count. Zero rows updated
            ' leads to the insert. Both statements use @p0 to @p7 in the same order.
            If oCld.ExecutePar("UPDATE regprop SET rp_valprop = @p7 WHERE rp_liv1 = @p0 AND rp_liv2 = @p1 AND rp_liv3 = @p2 " &
                               "AND rp_idut = @p3 AND rp_idaz = @p4 AND rp_idtdoc = @p5 AND rp_nomprop = @p6",
                               DBTIPO.DBPRC, strLiv1, strLiv2, strLiv3, strUt, strAz, strTdoc, strNomProp, strIn) <= 0 Then
                oCld.ExecutePar("INSERT INTO regprop (rp_liv1, rp_liv2, rp_liv3, rp_idut, rp_idaz, rp_idtdoc, rp_nomprop, rp_valprop) " &
                                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                                DBTIPO.DBPRC, strLiv1, strLiv2, strLiv3, strUt, strAz, strTdoc, strNomProp, strIn)
            End If
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Private Function FlagDip(ByVal strDip As String, ByVal nLiv As Integer) As String
        ' Reads position nLiv - 1 of the flag string. A string that is too short, or any character
        ' other than S, gives "N". Example: "NS." gives S at level 2 and N at level 3, because "."
        ' counts as N.
        If NTSCStr(strDip).Length >= nLiv AndAlso strDip.Substring(nLiv - 1, 1).ToUpper = "S" Then Return "S"
        Return "N"
    End Function
#End Region

#Region " Numeratori (tabnuma per ditta, tabnumg generali; database azienda) "
    'LegNum* propone il prossimo numero (ultimo + 1), AggNum* registra il numero usato e lo restituisce
    Public Overridable Function LegNuma(ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer, ByVal bCrea As Boolean, ByRef dbConn As DbConnection) As Integer
        ' Company numerator in tabnuma. LegNumg below is the general, company-less version in
        ' tabnumg.
        Return LegNum(False, strDitta, strTipo, strSerie, lCodl, bCrea, dbConn)
    End Function

    Public Overridable Function LegNumg(ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer, ByVal bCrea As Boolean, ByRef dbConn As DbConnection) As Integer
        Return LegNum(True, "", strTipo, strSerie, lCodl, bCrea, dbConn)
    End Function

    Public Overridable Function AggNuma(ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer, ByVal lNewProg As Integer,
                                        ByVal bControlla As Boolean, ByVal bVisMsg As Boolean, ByRef strReturnMessage As String, ByRef dbConn As DbConnection) As Integer
        Return AggNum(False, strDitta, strTipo, strSerie, lCodl, lNewProg, bControlla, strReturnMessage, dbConn)
    End Function

    Public Overridable Function AggNumg(ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer, ByVal lNewProg As Integer,
                                        ByVal bControlla As Boolean, ByVal bVisMsg As Boolean, ByRef strReturnMessage As String, ByRef dbConn As DbConnection) As Integer
        Return AggNum(True, "", strTipo, strSerie, lCodl, lNewProg, bControlla, strReturnMessage, dbConn)
    End Function

    ''' <summary>Libera il numero lProg: se e' l'ultimo assegnato il numeratore torna indietro di uno.</summary>
    Public Overridable Function DelNuma(ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer, ByVal lProg As Integer, ByRef dbConn As DbConnection) As Boolean
        ' Company numerator only. The four key parameters are followed by lProg - 1 as @p4 and
        ' lProg as @p5.
        Dim aPar As List(Of Object) = ParNum(False, strDitta, strTipo, strSerie, lCodl)
        Try
            aPar.Add(lProg - 1) : aPar.Add(lProg)
            ' The update matches only while the counter still equals lProg. Example: counter 57
            ' and freeing 57 sets it to 56; freeing 55 changes nothing.
            oCld.ExecuteParConn("UPDATE tabnuma SET tb_numprog = @p4 WHERE " & WhereNum(False) & " AND tb_numprog = @p5", DBTIPO.DBAZI, dbConn, aPar.ToArray)
            Return True
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Proposes last + 1 without reserving it, since the number is recorded by AggNum. With no
    ''' numerator row it returns 0 when bCrea is False. Otherwise it inserts the row at 0 and
    ''' returns 1.
    ''' </summary>
    Private Function LegNum(ByVal bGen As Boolean, ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer, ByVal bCrea As Boolean, ByVal dbConn As DbConnection) As Integer
        Dim aPar As List(Of Object) = ParNum(bGen, strDitta, strTipo, strSerie, lCodl)
        Dim dttNum As DataTable = Nothing
        Try
            dttNum = oCld.OpenRecordsetParConn("SELECT tb_numprog FROM " & TabNum(bGen) & " WHERE " & WhereNum(bGen), DBTIPO.DBAZI, dbConn, aPar.ToArray)
            If dttNum.Rows.Count > 0 Then Return NTSCInt(dttNum.Rows(0)("tb_numprog")) + 1
            If Not bCrea Then Return 0
            InsNum(bGen, aPar, 0, dbConn)
            Return 1
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Private Function AggNum(ByVal bGen As Boolean, ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer, ByVal lNewProg As Integer,
                            ByVal bControlla As Boolean, ByRef strReturnMessage As String, ByVal dbConn As DbConnection) As Integer
        Dim aPar As List(Of Object) = ParNum(bGen, strDitta, strTipo, strSerie, lCodl)
        Dim dttNum As DataTable = Nothing
        Dim lUltimo As Integer = 0
        Try
            strReturnMessage = ""
            dttNum = oCld.OpenRecordsetParConn("SELECT tb_numprog FROM " & TabNum(bGen) & " WHERE " & WhereNum(bGen), DBTIPO.DBAZI, dbConn, aPar.ToArray)
            ' A missing row is created holding lNewProg itself, with no check.
            If dttNum.Rows.Count = 0 Then
                InsNum(bGen, aPar, lNewProg, dbConn)
                Return lNewProg
            End If
            lUltimo = NTSCInt(dttNum.Rows(0)("tb_numprog"))
            'Con bControlla un numero gia' usato nel frattempo non viene riassegnato: si prende il successivo
            If bControlla And lNewProg <= lUltimo Then
                ' Example: with last 57 and proposed 57, 58 is written and the message explains
                ' why. A proposal of 60 is written as is, and the counter jumps to 60. Without
                ' bControlla, a lower value is also written, moving the counter back.
                strReturnMessage = "Il numero |" & lNewProg.ToString & "| risulta gia' utilizzato: assegnato il numero |" & (lUltimo + 1).ToString & "|"
                lNewProg = lUltimo + 1
            End If
            aPar.Add(lNewProg)
            ' The new value is appended as the last parameter: @p4 for company numerators (keys
            ' @p0 to @p3) and @p3 for general ones.
            oCld.ExecuteParConn("UPDATE " & TabNum(bGen) & " SET tb_numprog = @p" & (aPar.Count - 1).ToString & " WHERE " & WhereNum(bGen), DBTIPO.DBAZI, dbConn, aPar.ToArray)
            Return lNewProg
        Catch ex As Exception
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    Private Sub InsNum(ByVal bGen As Boolean, ByVal aPar As List(Of Object), ByVal lProg As Integer, ByVal dbConn As DbConnection)
        ' The key list is copied so the caller's aPar is not extended. codditt appears among the
        ' columns only for company numerators, matching ParNum's order.
        Dim aIns As New List(Of Object)(aPar)
        aIns.Add(lProg)
        oCld.ExecuteParConn("INSERT INTO " & TabNum(bGen) & " (" & CStr(IIf(bGen, "", "codditt, ")) & "tb_numtipo, tb_numserie, tb_numcodl, tb_numprog) VALUES (" &
                            SegnaPar(aIns.Count) & ")", DBTIPO.DBAZI, dbConn, aIns.ToArray)
    End Sub

    '"@p0, @p1, ..." per nPar parametri
    Protected Function SegnaPar(ByVal nPar As Integer, Optional ByVal nPrimo As Integer = 0) As String
        ' Example: SegnaPar(3) gives "@p0, @p1, @p2". With nPrimo 2 it gives "@p2, @p3, @p4". nPar
        ' 0 gives "".
        Dim strOut As String = ""
        For i As Integer = nPrimo To nPrimo + nPar - 1
            strOut &= CStr(IIf(strOut = "", "", ", ")) & "@p" & i.ToString
        Next
        Return strOut
    End Function

    Private Function TabNum(ByVal bGen As Boolean) As String
        Return CStr(IIf(bGen, "tabnumg", "tabnuma"))
    End Function

    ''' <summary>
    ''' The parameter numbers must follow the order ParNum builds. General numerators drop codditt,
    ''' so every index shifts down by one.
    ''' </summary>
    Private Function WhereNum(ByVal bGen As Boolean) As String
        If bGen Then Return "tb_numtipo = @p0 AND tb_numserie = @p1 AND tb_numcodl = @p2"
        Return "codditt = @p0 AND tb_numtipo = @p1 AND tb_numserie = @p2 AND tb_numcodl = @p3"
    End Function

    ''' <summary>
    ''' The order is company (only for company numerators), type, blank-normalized series, lCodl.
    ''' All the numerator statements depend on this order.
    ''' </summary>
    Private Function ParNum(ByVal bGen As Boolean, ByVal strDitta As String, ByVal strTipo As String, ByVal strSerie As String, ByVal lCodl As Integer) As List(Of Object)
        Dim aPar As New List(Of Object)
        If Not bGen Then aPar.Add(strDitta)
        aPar.Add(strTipo) : aPar.Add(Blank(strSerie)) : aPar.Add(lCodl)
        Return aPar
    End Function
#End Region

End Class
