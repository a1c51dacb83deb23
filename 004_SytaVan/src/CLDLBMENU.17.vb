' Turns one supplier catalogue row from ARTEST into a new ARTICO article, plus the rows that go
' with it, all inside one database transaction. The row is looked up by company, supplier article
' code, supplier and brand. A transaction is then opened on its own connection, and the new code
' is derived according to nCodArtDaCat and checked for length and uniqueness. The article,
' optional phase, supplier cross-reference, ARTVAL descriptions, barcodes and list prices are then
' written in that order. The ARTEST row is stamped with the new code last, just before commit, so
' the stamp is committed together with the other writes. Refusals return False, with a message in
' strError except when the source row is missing, and roll back; exceptions roll back and are
' rethrown as NTSException.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports System.Math
Imports SytaVan.CLN__STD

Partial Public Class CLDLBMENU
	Inherits CLD__BASE


    ''' <summary>
    ''' Returns True after committing. strArticoCodArt receives the generated code, including on the
    ''' False paths reached after it is built, and strError receives the refusal text. nControa,
    ''' nControp and nContros are written as they are into the article row. nLungRoot and nLungExt
    ''' matter only for the numerator-based codes (cases 2 and 3). The two NList values choose which
    ''' price lists receive ae_prezzopu and ae_prezzogr. The phase arguments are used only when
    ''' bGestFaseDaCatalogo is True.
    ''' </summary>
    Public Overridable Function CreaArticoDaArtest(ByVal strDitta As String, _
                                                    ByVal strAe_codartf As String, _
                                                    ByVal strAe_forn As String, _
                                                    ByVal strAe_codmarc As String, _
                                                    ByRef strArticoCodArt As String, _
                                                    ByRef strError As String, _
                                                    ByVal nControa As Integer, _
                                                    ByVal nControp As Integer, _
                                                    ByVal nContros As Integer, _
                                                    ByVal nLungRoot As Integer, _
                                                    ByVal nLungExt As Integer, _
                                                    ByVal nCodArtDaCat As Integer, _
                                                    ByVal nCodArtDaCatNListPubb As Integer, _
                                                    ByVal nCodArtDaCatNListIngr As Integer, _
                                                    Optional ByVal bGestFaseDaCatalogo As Boolean = False, _
                                                    Optional ByVal nFaseDaCatalogo As Integer = 0, _
                                                    Optional ByVal nLavorazioneDaCatalogo As Integer = 0, _
                                                    Optional ByVal strDesFaseDaCatalogo As String = "") As Boolean
        Dim dbConn As DbConnection

        Dim rsArtest, rsArtico, rsBarcode As DataSet
        Dim strSQL As String = ""
        Dim nCodNum, nContatore, nCodIva As Integer
        Dim strSostit As String = ""
        Dim strSostituito As String = ""
        Dim strCodSiglaF, strCodArtNoSigla, strRiemp As String
        Dim nCount As Integer

        ' dbConn starts as Nothing so the Catch block can tell whether a connection was ever
        ' opened; an exception during the first lookup leaves it Nothing and nothing is closed.
        dbConn = Nothing
        rsArtest = Nothing
        rsBarcode = Nothing
        strSostit = ""
        strSostituito = ""

        Try
            ' ae_forn and ae_codmarc go through NTSCInt and back to text, so they enter the WHERE
            ' clause unquoted, as numbers, while the company and supplier code are quoted by
            ' CStrSQL.
            strSQL = "SELECT artest.* FROM artest"
            strSQL += " WHERE codditt = " + CStrSQL(strDitta)
            strSQL += " AND ae_codartf = " + CStrSQL(strAe_codartf)
            strSQL += " AND ae_forn = " + NTSCStr(NTSCInt(strAe_forn))
            strSQL += " AND ae_codmarc = " + NTSCStr(NTSCInt(strAe_codmarc))

            ' The lookup runs before any connection or transaction of this method exists, and only
            ' the first returned row is used below.
            rsArtest = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ARTEST")
            ' With no matching row the method returns False without setting strError and without
            ' opening dbConn, so a caller cannot tell this case apart by message.
            If rsArtest.Tables("ARTEST").Rows.Count = 0 Then
                Return False
            End If

            ' The transaction starts before the numerator and all writes. From here on, every
            ' early exit has to call AnnullaTrans and close dbConn itself.
            dbConn = ApriDB()
            ApriTrans(dbConn)

            ' A non-empty ae_codart means an earlier call already stamped this row with its
            ' article code through the UPDATE at the end, so a second import of the same row is
            ' refused.
            If NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codart")) <> "" Then
                strError = "Codice articolo |" + NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codartf")) + "| già importato."
                If IsInTrans Then AnnullaTrans()
                dbConn.Close()
                Return False
            End If

            ' Values other than 0 to 3 match no Case, so strArticoCodArt keeps whatever the caller
            ' passed in and then goes through the same upper-casing and checks below.
            Select Case nCodArtDaCat
                Case 0
                    'Codice articolo da codice fornitore con sigla
                    strCodSiglaF = LTrim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_siglaforn")))
                    strCodArtNoSigla = Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codartf")))
                    ' Example: ae_siglaforn "  ab" and ae_codartf " 123 " give "ab123", which
                    ' becomes "AB123" after UCase below.
                    strArticoCodArt = strCodSiglaF + strCodArtNoSigla
                Case 1
                    'Codice articolo da codice fornitore senza sigla
                    strCodArtNoSigla = Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codartf")))
                    strArticoCodArt = strCodArtNoSigla
                Case 2
                    'Codice da numeratore principale
                    nCodNum = LegNuma(strDitta, "AA", "D", 0, True, dbConn)
                    nCodNum = AggNuma(strDitta, "AA", "D", 0, nCodNum, True, False, "", dbConn)
                    strRiemp = ""
                    For nCount = 0 To nLungExt - 1
                        strRiemp += "0"
                    Next
                    ' The number is left-padded with zeros to nLungExt characters: nLungExt 6 and
                    ' nCodNum 42 give "000042". If the number has more digits than nLungExt,
                    ' PadLeft gets a negative width and throws, which ends in the Catch block with
                    ' a rollback.
                    strArticoCodArt = "".PadLeft(nLungExt - Len(NTSCStr(nCodNum)), "0"c) + NTSCStr(nCodNum)
                Case 3
                    'Codice da codice fornitore per lunghezza e numeratore
                    strCodSiglaF = LTrim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_siglaforn")))

                    'Rendo il codice fornitore lungo quanto la prima parte del codice generato
                    If nLungRoot > Len(strCodSiglaF) Then
                        strRiemp = ""
                        For nCount = 0 To nLungRoot - Len(strCodSiglaF) - 1
                            strRiemp += "-"
                        Next
                        strCodSiglaF += strRiemp
                    ElseIf nLungRoot < Len(strCodSiglaF) Then
                        strCodSiglaF = Left(strCodSiglaF, nLungRoot)
                    End If

                    ' The numerator is taken only after the prefix is sized, on the same
                    ' connection, exactly as in case 2.
                    nCodNum = LegNuma(strDitta, "AA", "D", 0, True, dbConn)
                    nCodNum = AggNuma(strDitta, "AA", "D", 0, nCodNum, True, False, "", dbConn)

                    strRiemp = ""
                    For nCount = 0 To nLungExt - 1
                        strRiemp += "0"
                    Next

                    ' The code is the prefix plus the zero-padded number: "AB--" with nLungExt 5
                    ' and nCodNum 7 gives "AB--00007". The same negative-width exception as in
                    ' case 2 occurs when the number is longer than nLungExt.
                    strArticoCodArt = strCodSiglaF + "".PadLeft(nLungExt - Len(NTSCStr(nCodNum)), "0"c) + NTSCStr(nCodNum)
            End Select

            ' Upper-casing happens before the length and existence checks, so both compare the
            ' code exactly as it will be stored.
            strArticoCodArt = UCase(strArticoCodArt)

            ' With cases 2 and 3 the numerator step has already run on dbConn before this check,
            ' so the refusal still issues AnnullaTrans before closing.
            If Len(strArticoCodArt) > CodartMaxLen Then
                strError = "Codice: |" + strArticoCodArt + "| superiore ai |" + CodartMaxLen.ToString() + "| caratteri" + vbCrLf + _
                    "Generazione articolo non possibile!"
                If IsInTrans Then AnnullaTrans()
                dbConn.Close()
                Return False
            End If

            'Se il codice articolo esiste
            If ValCodiceDb(strArticoCodArt, strDitta, "ARTICO", "S") Then
                strError = "Codice articolo |" + strArticoCodArt + "| già esistente."
                If IsInTrans Then AnnullaTrans()
                dbConn.Close()
                Return False
            End If

            ' A zero ae_codiva falls back to the company setting CodIva under BSMGARTI/OPZIONI;
            ' its default "0" yields 0 when the setting is absent.
            If NTSCInt(rsArtest.Tables("ARTEST").Rows(0)("ae_codiva")) = 0 Then
                nCodIva = NTSCInt(GetSettingBusDitt(strDitta, "BSMGARTI", "OPZIONI", ".", "CodIva", "0", " ", "0"))
            Else
                nCodIva = NTSCInt(rsArtest.Tables("ARTEST").Rows(0)("ae_codiva"))
            End If

            ' Blank ae_sostit must become the bare SQL word NULL rather than a quoted empty
            ' string, so the text placed into VALUES is either NULL or a CStrSQL-quoted value.
            ' ae_sostituito below follows the same rule.
            strSostit = NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_sostit"))
            If strSostit.Trim().Length = 0 Then
                strSostit = "NULL"
            Else
                strSostit = CStrSQL(strSostit)
            End If

            strSostituito = NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_sostituito"))
            If strSostituito.Trim().Length = 0 Then
                strSostituito = "NULL"
            Else
                strSostituito = CStrSQL(strSostituito)
            End If

            ' The column list and the VALUES text built over the next statements are matched only
            ' by position. Adding or removing a column means adding or removing its value at the
            ' same position. Most columns receive fixed values such as 0, NULL, 'N' or 'P', and
            ' only some come from the ARTEST row or the parameters.
            strSQL = "INSERT INTO artico " & _
                     "(codditt , " & _
                     "ar_codart, " & _
                     "ar_codalt, " & _
                     "ar_descr, " & _
                     "ar_desint, " & _
                     "ar_tipo, " & _
                     "ar_unmis, " & _
                     "ar_unmis2, " & _
                     "ar_conver , " & _
                     "ar_confez2, " & _
                     "ar_qtacon2, " & _
                     "ar_forn, " & _
                     "ar_forn2, " & _
                     "ar_codiva, " & _
                     "ar_gruppo, " & _
                     "ar_sotgru, " & _
                     "ar_controp , " & _
                     "ar_catlifo, " & _
                     "ar_claprov, " & _
                     "ar_clascon, " & _
                     "ar_ubicaz, " & _
                     "ar_scomin, " & _
                     "ar_scomax, " & _
                     "ar_minord , " & _
                     "ar_ggrior, " & _
                     "ar_sostit, " & _
                     "ar_controa, " & _
                     "ar_reparto, " & _
                     "ar_stalist, " & _
                     "ar_ultagg, " & _
                     "ar_contriva, " & _
                     "ar_oragg, " & _
                     "ar_datins, " & _
                     "ar_orins, " & _
                     "ar_tipprom, " & _
                     "ar_famprod, " & _
                     "ar_numecr, " & _
                     "ar_areacm3, " & _
                     "ar_codvuo, " & _
                     "ar_flricmar, " & _
                     "ar_codpdon, " & _
                     "ar_ricar1, " & _
                     "ar_ricar2, " & _
                     "ar_garacq, " & _
                     "ar_garven, " & _
                     "ar_gesvar, " & _
                     "ar_prevar, " & _
                     "ar_prorig, " & _
                     "ar_percvst, " & _
                     "ar_codnomc, " & _
                     "ar_pesolor, " & _
                     "ar_pesonet, " & _
                     "ar_paeorig, " & _
                     "ar_livmindb, " & _
                     "ar_coddb, " & _
                     "ar_stainv, " & _
                     "ar_consmrp, " & _
                     "ar_stasche, " & _
                     "ar_geslotti, " & _
                     "ar_inesaur, " & _
                     "ar_note, " & _
                     "ar_tipoopz, " & _
                     "ar_polriord, " & _
                     "ar_gescomm, " & _
                     "ar_fpfence, " & _
                     "ar_rrfence, " & _
                     "ar_sostituito, " & _
                     "ar_critico, " & _
                     "ar_codroot, " & _
                     "ar_codvar1, " & _
                     "ar_codvar2, " & _
                     "ar_codvar3, " & _
                     "ar_formula, " & _
                     "ar_nummisure, " & _
                     "ar_contros, " & _
                     "ar_pesoca, " & _
                     "ar_gestmatr, " & _
                     "ar_umdapr, " & _
                     "ar_magstock, " & _
                     "ar_magprod, " & _
                     "ar_magvend, " & _
                     "ar_umintra2, " & _
                     "ar_codappr, " & _
                     "ar_codmarc, " & _
                     "ar_tipokit, " & _
                     "ar_perqta, " & _
                     "ar_fcorrlt, " & _
                     "ar_magnoconf, " & _
                     "ar_codtipa, " & _
                     "ar_verdb , " & _
                     "ar_blocco, " & _
                     "ar_um4, " & _
                     "ar_umdapra, " & _
                     "ar_umpdapr, " & _
                     "ar_umpdapra, " & _
                     "ar_opnome, " & _
                     "ar_gif1 , " & _
                     "ar_gif2, " & _
                     "ar_ggant, " & _
                     "ar_ggpost, " & _
                     "ar_gescon, " & _
                     "ar_flmod, " & _
                     "ar_codimba , " & _
                     "ar_misura1, " & _
                     "ar_misura2, " & _
                     "ar_misura3, " & _
                     "ar_gesubic, " & _
                     "ar_gesfasi, " & _
                     "ar_ultfase, " & _
                     "ar_volume, " & _
                     "ar_makebuy, " & _
                     "ar_sublotto, " & _
                     "ar_maxlotto, " & _
                     "ar_ggragg, " & _
                     "ar_ripriord, " & _
                     "ar_perragg, " & _
                     "ar_gestser, " & _
                     "ar_tipitemcp3, " & _
                     "ar_codtagl, " & _
                     "ar_anno, " & _
                     "ar_codstag, " & _
                     "ar_cartric, " & _
                     "ar_cartcanas, " & _
                     "ar_cartcanol, " & _
                     "ar_scosic)"

            ' ar_codalt is always NULL, and the two descriptions are copied from the catalogue row
            ' through CStrSQL.
            strSQL += " VALUES (" + _
                     CStrSQL(strDitta) + ", " + _
                     CStrSQL(strArticoCodArt) + ", " + _
                     "NULL" + ", " + _
                     CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_descr"))) + ", " + _
                     CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_desint"))) + ","

            strSQL += " " + _
                    "NULL, " + _
                    CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_unmis"))) + ","

            ' This segment fills ar_unmis2 through ar_reparto. Integer catalogue fields such as
            ' ae_forn, ae_gruppo, ae_sotgru and ae_clascon are inserted unquoted through NTSCStr,
            ' decimals go through CDblSQL, and nControp and nControa are concatenated directly.
            strSQL += " " + _
                    "NULL, 0, " + _
                    CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_confez2"))) + ", " + _
                    CDblSQL(NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_qtacon2"))) + ", " + _
                    NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_forn")) + ", " + _
                    "0, " & _
                    nCodIva & ", " + _
                    NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_gruppo")) + ", " + _
                    NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_sotgru")) + ", " & _
                    nControp & ", " + _
                    "0, " + _
                    "0, " + _
                    NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_clascon")) + ", " + _
                    "NULL, " + _
                    "0, " + _
                    "0, " + _
                    CDblSQL(NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_minordin"))) + ", " + _
                    "0, " + _
                    strSostit + ", " & _
                    nControa & ", " + _
                    "0,"

            ' This value fills ar_stalist: status D, S or V gives 'N', and any other status, blank
            ' included, gives 'S'.
            If NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "D" Then
                strSQL += " 'N',"
            ElseIf NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "S" Then
                strSQL += " 'N',"
            ElseIf NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "V" Then
                strSQL += " 'N',"
            Else
                strSQL += " 'S',"
            End If

            ' ar_ultagg gets the current date and time.
            strSQL += " " + CDataOraSQL(Now) + ","
            strSQL += " " + _
                    "NULL, 0 , " + _
                    "NULL, 0, 0, " + _
                    CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_famprod"))) + ", " + _
                    "0, " + _
                    "0, " + _
                    "0, " + _
                    "'R', 0, 0, 0, 0, 0, " + _
                    "'N', 'N', NULL, 0, " + _
                    CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codnomc"))) + ", " + _
                    CDblSQL(NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_pesolor"))) + ", " + _
                    CDblSQL(NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_pesonet"))) + ", " + _
                    "NULL, 0, NULL,"

            ' These three blocks fill ar_stainv, ar_consmrp and ar_stasche, each 'N' only for
            ' status D. Example: status V yields 'S' in all three, while ar_stalist above got 'N'.
            If NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "D" Then
                strSQL += " 'N',"
            Else
                strSQL += " 'S',"
            End If

            If NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "D" Then
                strSQL += " 'N',"
            Else
                strSQL += " 'S',"
            End If

            If NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "D" Then
                strSQL += " 'N',"
            Else
                strSQL += " 'S',"
            End If

            ' ar_geslotti is always 'N'.
            strSQL += " 'N',"

            ' ar_inesaur becomes 'S' only for status E.
            If NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "E" Then
                strSQL += " 'S',"
            Else
                strSQL += " 'N',"
            End If

            ' This segment covers ar_note through ar_verdb. ae_rrfence goes into ar_rrfence,
            ' strSostituito into ar_sostituito, nContros into ar_contros and ae_codmarc into
            ' ar_codmarc; everything else here is a fixed value.
            strSQL += " " + _
                    CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_note"))) + ", " + _
                    "' ', " + _
                    "'G', " + _
                    "'N', " + _
                    "0,  " + _
                    NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_rrfence")) + ", " + _
                    strSostituito + ", " + _
                    "'N', " + _
                    "NULL, NULL, NULL, NULL, NULL, " + _
                    "0, " & _
                    nContros & ", 1, " + _
                    "'N', 'P', 0, 0, 0, " + _
                    "'N', " + _
                    "0, " + _
                    NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codmarc")) + ", " + _
                    "' ', " + _
                    "1, 0, 0, " + _
                    "1, 0,"

            ' ar_blocco is 'S' only for status V, so a V row produces an article with ar_stalist
            ' 'N' and ar_blocco 'S'.
            If NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_status")) = "V" Then
                strSQL += " 'S',"
            Else
                strSQL += " 'N',"
            End If

            ' ar_gesfasi and ar_ultfase follow bGestFaseDaCatalogo: 'S' and nFaseDaCatalogo when
            ' it is True, 'N' and 0 otherwise. ae_volume and ae_sublotto are the only catalogue
            ' values in this last segment.
            strSQL += " " + _
                   "NULL, " + _
                   "'P', " + _
                   "'P', " + _
                   "'P', " + _
                   "NULL, NULL, NULL, 0, 0, " + _
                   "'N', " + _
                   "NULL, " + _
                   "0, " + _
                   "0, " + _
                   "0, " + _
                   "0, " + _
                   "'N', " + _
                   NTSCStr(IIf(bGestFaseDaCatalogo, "'S'", "'N'")) + ", " + _
                   NTSCStr(IIf(bGestFaseDaCatalogo, NTSCStr(nFaseDaCatalogo), "0")) + ", " + _
                   CDblSQL(NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_volume"))) + ", " + _
                   "' ', " + _
                   CDblSQL(NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_sublotto"))) + ", " + _
                   "0, " + _
                   "1, " + _
                   "'N', " + _
                   "'G', " + _
                   "'N', " + _
                   "'R', " + _
                   "0, 0, 0, " + _
                   "NULL, NULL, NULL, 0"

            strSQL += ")"

            ' The article row is inserted before every other row of this method, which all carry
            ' strArticoCodArt; every statement runs on dbConn inside the open transaction.
            Execute(strSQL, , dbConn)

            ' The ARTFASI row is written only when phases come from the catalogue, using the same
            ' phase number given to ar_ultfase, the current date and the current user's name.
            If bGestFaseDaCatalogo Then
                strSQL = "INSERT INTO artfasi " & _
                   "(codditt, af_codart, af_fase, af_descr, af_codlavo, af_ultagg, af_opnome, af_livmindb, af_rrfence, af_fcorrlt, af_makebuy) " & _
                   "VALUES (" + CStrSQL(strDitta) + ", " + _
                             CStrSQL(strArticoCodArt) + ", " + _
                             CStr(nFaseDaCatalogo) + ", " + _
                             CStrSQL(strDesFaseDaCatalogo) + ", " + _
                             CStr(nLavorazioneDaCatalogo) + ", " + _
                             CDataSQL(Now.ToShortDateString()) + ", " + _
                             CStrSQL(oApp.User.Nome) + ", " + _
                             "0, 0, 0, ' ')"

                Execute(strSQL, , dbConn)
            End If

            ' The supplier cross-reference is written only when the supplier code fits within
            ' CodartMaxLen. A longer code, which cases 2 and 3 allow because the article code does
            ' not contain it, still produces the article but no CODARFO row.
            If Len(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codartf"))) <= CodartMaxLen Then
                strSQL = "INSERT INTO codarfo " & _
                        "(codditt, " & _
                        "caf_conto, " & _
                        "caf_codart, " & _
                        "caf_codarfo, " & _
                        "caf_desnote, " & _
                        "caf_rrfence, " & _
                        "caf_fcorrlt, " & _
                        "caf_ultagg, " & _
                        "caf_opnome, " & _
                        "caf_percrip)" & _
                        " VALUES (" + _
                        CStrSQL(strDitta) + ", " + _
                        NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_forn")) + ", " + _
                        CStrSQL(strArticoCodArt) + ", " + _
                        CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codartf"))) + ", " + _
                        "NULL, 0, 0," + _
                        " " + _
                        CDataSQL(Now.ToShortDateString()) + ","

                strSQL += " NULL, 0 )"

                Execute(strSQL, , dbConn)
            End If

            ' One ARTVAL row is written for each of ax_codvalu 1, 2 and 3, only when that slot's
            ' ae_descr or ae_desint column is non-blank; a slot with both blank produces no row.
            If (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_descrl1"))) <> "") Or (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_desintl1"))) <> "") Then
                strSQL = "INSERT INTO artval (codditt, ax_codart, ax_codvalu, ax_descr, ax_desint, ax_ultagg, ax_note) " & "VALUES (" + _
                            CStrSQL(strDitta) + ", " + _
                            CStrSQL(strArticoCodArt) + ", " & _
                            1 & ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_descrl1"))) + ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_desintl1"))) + ", " + _
                            CDataSQL(Now.ToShortDateString()) + ", " + _
                            "NULL)"

                Execute(strSQL, , dbConn)
            End If

            If (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_descrl2"))) <> "") Or (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_desintl2"))) <> "") Then
                strSQL = "INSERT INTO artval (codditt, ax_codart, ax_codvalu, ax_descr, ax_desint, ax_ultagg, ax_note) " & "VALUES (" + _
                            CStrSQL(strDitta) + ", " + _
                            CStrSQL(strArticoCodArt) + ", " & _
                            2 & ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_descrl2"))) + ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_desintl2"))) + ", " + _
                            CDataSQL(Now.ToShortDateString()) + ", " + _
                            "NULL)"

                Execute(strSQL, , dbConn)
            End If

            If (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_descrl3"))) <> "") Or (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_desintl3"))) <> "") Then
                strSQL = "INSERT INTO artval (codditt, ax_codart, ax_codvalu, ax_descr, ax_desint, ax_ultagg, ax_note) " & "VALUES (" + _
                            CStrSQL(strDitta) + ", " + _
                            CStrSQL(strArticoCodArt) + ", " & _
                            3 & ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_descrl3"))) + ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_desintl3"))) + ", " + _
                            CDataSQL(Now.ToShortDateString()) + ", " + _
                            "NULL)"

                Execute(strSQL, , dbConn)
            End If

            ' An ae_codeump already present for the company refuses the whole import and rolls
            ' back, discarding the ARTICO and other rows already inserted in this transaction.
            ' Otherwise it is inserted with ae_unmis as unit and quantity 1.
            If (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeump"))) <> "") Then
                ' The existence check goes through OpenRecordset without dbConn, like the first
                ' lookup.
                strSQL = "SELECT bc_code FROM barcode WHERE bc_code = " + CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeump"))) + " AND codditt = " + CStrSQL(strDitta)
                rsBarcode = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "BARCODE")
                If rsBarcode.Tables("BARCODE").Rows.Count > 0 Then
                    strError = "Codice barcode: |" + NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeump")) + "| già presente per la ditta |" + strDitta + vbCrLf + _
                        "|Generazione articolo non possibile!"
                    If IsInTrans Then AnnullaTrans()
                    dbConn.Close()
                    Return False
                Else
                    strSQL = "INSERT INTO barcode " & _
                     "(codditt, " & _
                     "bc_codart, " & _
                     "bc_datins, " & _
                     "bc_code, " & _
                     "bc_unmis, " & _
                     "bc_quant, " & _
                     "bc_orins, " & _
                     "bc_datagg, " & _
                     "bc_oragg, " & _
                     "bc_tipo, " & _
                     "bc_tagl, " & _
                     "bc_fase) " & "VALUES (" + _
                     CStrSQL(strDitta) + ", " + _
                     CStrSQL(strArticoCodArt) + ","

                    strSQL += " " + _
                            CDataSQL(Now.ToShortDateString()) + "," + _
                            " " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeump"))) + ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_unmis"))) + ", " + _
                            "1, " + _
                            "0," + _
                            " " + _
                            CDataSQL(Now.ToShortDateString()) + ","

                    strSQL += " " + _
                            "0, 'E', NULL, 0)"

                    Execute(strSQL, , dbConn)
                End If
            End If

            ' The second barcode follows the same check-then-insert rule, but takes its unit from
            ' ae_confez2 and its quantity from ae_qtacon2, the same values written to ar_confez2
            ' and ar_qtacon2.
            If (Trim(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeconf"))) <> "") Then
                strSQL = "SELECT bc_code FROM barcode WHERE bc_code = " + CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeconf"))) + " AND codditt = " + CStrSQL(strDitta)
                rsBarcode = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "BARCODE")
                If rsBarcode.Tables("BARCODE").Rows.Count > 0 Then
                    strError = "Codice barcode: |" + NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeconf")) + "| già presente per la ditta |" + strDitta + vbCrLf + _
                        "|Generazione articolo non possibile!"
                    If IsInTrans Then AnnullaTrans()
                    dbConn.Close()
                    Return False
                Else
                    strSQL = "INSERT INTO barcode " & _
                     "(codditt, " & _
                     "bc_codart, " & _
                     "bc_datins, " & _
                     "bc_code, " & _
                     "bc_unmis, " & _
                     "bc_quant, " & _
                     "bc_orins, " & _
                     "bc_datagg, " & _
                     "bc_oragg, " & _
                     "bc_tipo, " & _
                     "bc_tagl, " & _
                     "bc_fase) " & "VALUES (" + _
                     CStrSQL(strDitta) + ", " + _
                     CStrSQL(strArticoCodArt) + ","

                    strSQL += " " + _
                            CDataSQL(Now.ToShortDateString()) + "," + _
                            " " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codeconf"))) + ", " + _
                            CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_confez2"))) + ", " + _
                            CDblSQL(NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_qtacon2"))) + ", " + _
                            "0," + _
                            " " + _
                            CDataSQL(Now.ToShortDateString()) + ","

                    strSQL += " " + _
                            "0, 'E', NULL, 0)"

                    Execute(strSQL, , dbConn)
                End If
            End If

            ' Prices are written only when non-zero. ae_prezzopu goes to list
            ' nCodArtDaCatNListPubb with the date from ae_dataggpu; ae_prezzogr below goes to list
            ' nCodArtDaCatNListIngr with ae_datagggr. The phase argument mirrors ar_ultfase, and
            ' dbConn keeps both calls on the transaction's connection.
            If NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_prezzopu")) <> 0 Then
                ScriviPrezzo(strDitta, _
                             strArticoCodArt, _
                             NTSCInt(IIf(bGestFaseDaCatalogo, NTSCStr(nFaseDaCatalogo), "0")), _
                             0, _
                             " ", _
                             nCodArtDaCatNListPubb, _
                             0, 0, _
                             NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_unmis")), _
                             0, _
                             0, _
                             NTSCDate(rsArtest.Tables("ARTEST").Rows(0)("ae_dataggpu")), _
                             NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_prezzopu")), _
                             NTSCDate("31/12/2099"), 1, _
                             9999999999D, "", "N", True, dbConn)
            End If

            If NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_prezzogr")) <> 0 Then
                ScriviPrezzo(strDitta, _
                             strArticoCodArt, _
                             NTSCInt(IIf(bGestFaseDaCatalogo, NTSCStr(nFaseDaCatalogo), "0")), _
                             0, _
                             " ", _
                             nCodArtDaCatNListIngr, _
                             0, 0, _
                             NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_unmis")), _
                             0, _
                             0, _
                             NTSCDate(rsArtest.Tables("ARTEST").Rows(0)("ae_datagggr")), _
                             NTSCDec(rsArtest.Tables("ARTEST").Rows(0)("ae_prezzogr")), _
                             NTSCDate("31/12/2099"), 1, _
                             9999999999D, "", "N", True, dbConn)
            End If

            ' Stamping ae_codart is the last write, so it is committed only together with
            ' everything above. The key values are re-read from the fetched row rather than taken
            ' from the parameters. This stamp is what makes a repeated call stop at the
            ' already-imported check.
            strSQL = "UPDATE artest SET ae_codart = " + CStrSQL(strArticoCodArt) + ", ae_ultagg = " + CDataOraSQL(DateTime.Now.ToString()) + _
                     " WHERE codditt = " + CStrSQL(strDitta) + _
                     " AND ae_codartf = " + CStrSQL(NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codartf"))) + _
                     " AND ae_forn = " + NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_forn")) + _
                     " AND ae_codmarc = " + NTSCStr(rsArtest.Tables("ARTEST").Rows(0)("ae_codmarc"))

            Execute(strSQL, , dbConn)


            ' Commit and close happen only on this success path. Every early Return above rolls
            ' back and closes by itself, since there is no Finally block.
            ChiudiTrans()
            dbConn.Close()

            Return True

        Catch exc As Exception
            ' Rollback happens only when a transaction is open, and the close only when a
            ' connection exists. GestError receives strSQL, the last statement built, so the
            ' rethrown NTSException carries the SQL that was in progress.
            If IsInTrans Then AnnullaTrans()
            If Not dbConn Is Nothing Then dbConn.Close()
            Throw New NTSException(GestError(exc, Me, strSQL, oApp.InfoError))
        End Try

    End Function


End Class
