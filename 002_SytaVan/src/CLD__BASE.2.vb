' Builds a two-column table for one company code that holds its installation settings and module
' flags, and decides whether executed queries may be written to the log. LegInstDitt first checks
' that at least one company exists. It then reads TABINST and ANAZMOD, either from copies of
' tables already held in oApp.DSShared or, table by table, from the DBAZI database through
' OpenRecordset, and gathers both into the one DataSet dtsAnmod. From that DataSet it copies the
' first TABINST row field by field and turns each ANAZMOD module number into a field name. Failed
' checks come back as False with a message in strError, while unexpected errors are wrapped in
' NTSException. The class derives from MarshalByRefObject, so callers in another application
' domain work with it through a proxy.
Option Strict Off
Option Explicit On 

Partial Public Class CLD__BASE
    Inherits System.MarshalByRefObject

    ''' <summary>
    ''' Fills dttInsg with one "val"/"cod" row per installation field and per module flag of company
    ''' strcodditt. Returns False with strError set when there is no company at all, the company is
    ''' missing or it is not fully initialised. Any other error is rethrown as NTSException,
    ''' never turned into False.
    ''' </summary>
    Public Function LegInstDitt(ByVal strcodditt As String, ByRef dttInsg As DataTable, ByRef strError As String) As Boolean
        ' Starts empty. When TABANAZ comes from the shared DataSet it stays empty until the
        ' TABINST load; otherwise it first receives the count query result and is then reassigned
        ' for TABINST and ANAZMOD.
        Dim dtsAnmod As New DataSet
        Dim rw As DataRow
        ' Row index into ANAZMOD for the While loop at the end of the method.
        Dim Cont As Integer = 0
        ' Holds the field name chosen for the current ANAZMOD row. It is not reset for each row,
        ' so its value carries over from one iteration to the next.
        Dim strCampo As String = ""
        Dim strsql As String

        Try
            ' Cleared first so that every False return below leaves the caller with Nothing rather
            ' than a table from an earlier call. The new table is created only after all checks
            ' have passed.
            dttInsg = Nothing
            ' Shared path: when the shared DataSet already holds TABANAZ, having no rows there
            ' means no company exists, and no database round trip is made.
            If oApp.bDSShared And (oApp.DSShared.Tables.Contains("TABANAZ")) Then
                If (oApp.DSShared.Tables("TABANAZ").Rows.Count = 0) Then
                    strError = oApp.Tr(Me, 129222946102802734, "Attenzione! Nel database non è presente alcuna ditta. Crearne una il prima possibile.")
                    Return False
                End If
            Else
                ' Database path: only the number of companies is needed, so a count is read
                ' instead of the rows. The result comes back in a table named TABANAZ whose NREC
                ' column is read next.
                strsql = "SELECT count(*) as NREC FROM tabanaz"
                dtsAnmod = OpenRecordset(strsql, CLE__APP.DBTIPO.DBAZI, "TABANAZ", Nothing, Nothing)
                ' An empty result and a count of zero both lead to the same message. OrElse stops
                ' NREC from being read when there is no row.
                If dtsAnmod.Tables("TABANAZ").Rows.Count = 0 OrElse _
                   CLN__STD.NTSCInt(dtsAnmod.Tables("TABANAZ").Rows(0)("NREC")) = 0 Then
                    strError = oApp.Tr(Me, 127792167990781250, "Attenzione! Nel database non è presente alcuna ditta. Crearne una il prima possibile.")
                    Return False
                End If
            End If
            ' The TABANAZ data is not needed past this point. Both branches below then assign a
            ' new DataSet to dtsAnmod.
            dtsAnmod.Tables.Clear()
            If oApp.bDSShared And (oApp.DSShared.Tables.Contains("TABINST")) Then
                dtsAnmod = New DataSet
                ' DataTable.Copy duplicates both the structure and the rows. The deletions below
                ' therefore touch only this local copy and never the shared table.
                dtsAnmod.Tables.Add(oApp.DSShared.Tables("TABINST").Copy)
                For Each rw In dtsAnmod.Tables("TABINST").Rows
                    ' Keeps only the rows whose stored code, once uppercased, equals strcodditt
                    ' exactly. The parameter itself is not uppercased, so strcodditt must already
                    ' be uppercase for any row to survive.
                    If rw("codditt").ToString.ToUpper <> strcodditt Then rw.Delete()
                Next
                ' Commits the deletions so that the removed rows leave the table and are not
                ' counted by the Rows.Count checks further down.
                dtsAnmod.AcceptChanges()
            Else
                ' On this path the company filter runs in SQL. There is no ORDER BY, and only row
                ' 0 of the result is read later, so if several rows match, the database decides
                ' which one is used.
                strsql = " SELECT * FROM TABINST " & _
                           " WHERE codditt = " & CLN__STD.CStrSQL(strcodditt)
                dtsAnmod = OpenRecordset(strsql, CLE__APP.DBTIPO.DBAZI, "TABINST", Nothing, Nothing)
            End If
            ' ANAZMOD goes into the same dtsAnmod that now holds TABINST, because the code below
            ' reads both tables from this one DataSet.
            If oApp.bDSShared And (oApp.DSShared.Tables.Contains("ANAZMOD")) Then
                dtsAnmod.Tables.Add(oApp.DSShared.Tables("ANAZMOD").Copy)
                ' Same in-memory company filter as for TABINST. The copy keeps the shared table's
                ' row order, unlike the sorted query on the database path.
                For Each rw In dtsAnmod.Tables("ANAZMOD").Rows
                    If rw("codditt").ToString.ToUpper <> strcodditt Then rw.Delete()
                Next
                dtsAnmod.AcceptChanges()
            Else
                ' Sorted by module number, so on this path the module rows are appended to dttInsg
                ' in ascending module order.
                strsql = " SELECT * FROM ANAZMOD " & _
                           " WHERE codditt = " & CLN__STD.CStrSQL(strcodditt) & _
                           " ORDER BY am_modulo "
                ' dtsAnmod is passed in and the result is assigned back to it. TABINST is read
                ' from this same variable afterwards, so the code relies on this call adding
                ' ANAZMOD next to TABINST in the returned DataSet.
                dtsAnmod = OpenRecordset(strsql, CLE__APP.DBTIPO.DBAZI, "ANAZMOD", dtsAnmod, Nothing)
            End If
            ' An empty table on either side is reported as a company that does not exist or is not
            ' initialised.
            If dtsAnmod.Tables("TABINST").Rows.Count = 0 Or _
               dtsAnmod.Tables("ANAZMOD").Rows.Count = 0 Then
                ' The company code is shown uppercased in the message, although the filter above
                ' compared it exactly as it was passed in.
                strError = oApp.Tr(Me, 127792168431250000, "Attenzione! Ditta '|" & UCase(strcodditt) & "|' inesistente oppure non inizializzata!")
                Return False
            End If
            If dtsAnmod.Tables("ANAZMOD").Rows.Count = 0 Then
                strError = oApp.Tr(Me, 127792168473281250, "Attenzione! Ditta '|" & UCase(strcodditt) & "|' inesistente oppure non inizializzata!")
                Return False
            End If
            ' A company counts as fully initialised only with at least 60 module rows. For
            ' example, 59 rows return False with the "incomplete" message even though TABINST has
            ' a row.
            If dtsAnmod.Tables("ANAZMOD").Rows.Count < 60 Then
                strError = oApp.Tr(Me, 127792168507968750, "Attenzione! L'inizializzazione della ditta '|" & UCase(strcodditt) & "|' è incompleta!")
                Return False
            End If
            'utilizzo un datatable per migliorare le performànce dell'applicazione
            'al posto di una tabella del database
            dttInsg = New DataTable
            ' Each row is a pair: "val" holds the value as text and "cod" holds the field name, so
            ' a setting is found by its name in cod.
            dttInsg.Columns.Add("val", GetType(String))
            dttInsg.Columns.Add("cod", GetType(String))

            ' Only the first TABINST row is read. ToString turns each value into text, and a
            ' DBNull value becomes an empty string. A column missing from TABINST raises an
            ' exception, which the Catch turns into NTSException.
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("codditt").ToString, "codditt")
            ' Each Add appends a row, so the settings appear in dttInsg in the order of these
            ' lines and always before any module rows.
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_codinst").ToString, "tb_codinst")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_denom").ToString, "tb_denom")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_1").ToString, "tb_opz_1")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_2").ToString, "tb_opz_2")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_3").ToString, "tb_opz_3")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_4").ToString, "tb_opz_4")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_5").ToString, "tb_opz_5")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_6").ToString, "tb_opz_6")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_7").ToString, "tb_opz_7")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_8").ToString, "tb_opz_8")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_9").ToString, "tb_opz_9")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_10").ToString, "tb_opz_10")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_11").ToString, "tb_opz_11")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_12").ToString, "tb_opz_12")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_13").ToString, "tb_opz_13")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_14").ToString, "tb_opz_14")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_15").ToString, "tb_opz_15")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_16").ToString, "tb_opz_16")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_17").ToString, "tb_opz_17")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_18").ToString, "tb_opz_18")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_19").ToString, "tb_opz_19")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_20").ToString, "tb_opz_20")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_21").ToString, "tb_opz_21")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_22").ToString, "tb_opz_22")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_23").ToString, "tb_opz_23")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz_24").ToString, "tb_opz_24")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfeffe").ToString, "tb_nfeffe")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfcorr").ToString, "tb_nfcorr")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfmenu").ToString, "tb_nfmenu")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfboll").ToString, "tb_nfboll")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffata").ToString, "tb_nffata")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffatd").ToString, "tb_nffatd")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfordi").ToString, "tb_nfordi")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfrapp").ToString, "tb_nfrapp")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfpcas").ToString, "tb_nfpcas")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfofax").ToString, "tb_nfofax")
            ' A second block of option fields. Like every field here, each one keeps its TABINST
            ' column name as its cod value.
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_1").ToString, "tb_opz2_1")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_2").ToString, "tb_opz2_2")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_3").ToString, "tb_opz2_3")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_4").ToString, "tb_opz2_4")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_5").ToString, "tb_opz2_5")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_6").ToString, "tb_opz2_6")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_7").ToString, "tb_opz2_7")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_8").ToString, "tb_opz2_8")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_9").ToString, "tb_opz2_9")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_opz2_10").ToString, "tb_opz2_10")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffati").ToString, "tb_nffati")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfimpe").ToString, "tb_nfimpe")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfprev").ToString, "tb_nfprev")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfprb").ToString, "tb_nfprb")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfcorrv").ToString, "tb_nfcorrv")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfbollv").ToString, "tb_nfbollv")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffatav").ToString, "tb_nffatav")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffatdv").ToString, "tb_nffatdv")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfordiv").ToString, "tb_nfordiv")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffativ").ToString, "tb_nffativ")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfimpev").ToString, "tb_nfimpev")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfprevv").ToString, "tb_nfprevv")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfprbv").ToString, "tb_nfprbv")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfcorric").ToString, "tb_nfcorric")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfbollic").ToString, "tb_nfbollic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffataic").ToString, "tb_nffataic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffatdic").ToString, "tb_nffatdic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfordiic").ToString, "tb_nfordiic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nffatiic").ToString, "tb_nffatiic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfimpeic").ToString, "tb_nfimpeic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfprevic").ToString, "tb_nfprevic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nfprbic").ToString, "tb_nfprbic")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_nflogo").ToString, "tb_nflogo")
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_xlscee").ToString, "tb_xlscee")
            ' Last installation field copied. A TABINST column that is not listed in these lines
            ' never reaches dttInsg, so adding a column to the table needs a matching line here.
            dttInsg.Rows.Add(dtsAnmod.Tables("TABINST").Rows(0)("tb_xlsric").ToString, "tb_xlsric")

            Cont = 0
            ' Walks every ANAZMOD row and adds exactly one dttInsg row for each. With 72
            ' installation rows above, a company that has 60 module rows ends with 132 rows in
            ' dttInsg.
            While Cont < dtsAnmod.Tables("ANAZMOD").Rows.Count
                ' The numeric module code picks the output field name. The first four groups use
                ' fixed names padded to two digits, while the later groups build the name from the
                ' number minus an offset.
                Select Case CLN__STD.NTSCInt(dtsAnmod.Tables("ANAZMOD").Rows(Cont)("am_modulo"))
                    ' The first group maps each constant to its own literal name, tb_mod_01
                    ' through tb_mod_15.
                    Case SOLNONEXCom.UCModuli.C_Modulo01
                        strCampo = "tb_mod_01"
                    Case SOLNONEXCom.UCModuli.C_Modulo02
                        strCampo = "tb_mod_02"
                    Case SOLNONEXCom.UCModuli.C_Modulo03
                        strCampo = "tb_mod_03"
                    Case SOLNONEXCom.UCModuli.C_Modulo04
                        strCampo = "tb_mod_04"
                    Case SOLNONEXCom.UCModuli.C_Modulo05
                        strCampo = "tb_mod_05"
                    Case SOLNONEXCom.UCModuli.C_Modulo06
                        strCampo = "tb_mod_06"
                    Case SOLNONEXCom.UCModuli.C_Modulo07
                        strCampo = "tb_mod_07"
                    Case SOLNONEXCom.UCModuli.C_Modulo08
                        strCampo = "tb_mod_08"
                    Case SOLNONEXCom.UCModuli.C_Modulo09
                        strCampo = "tb_mod_09"
                    Case SOLNONEXCom.UCModuli.C_Modulo10
                        strCampo = "tb_mod_10"
                    Case SOLNONEXCom.UCModuli.C_Modulo11
                        strCampo = "tb_mod_11"
                    Case SOLNONEXCom.UCModuli.C_Modulo12
                        strCampo = "tb_mod_12"
                    Case SOLNONEXCom.UCModuli.C_Modulo13
                        strCampo = "tb_mod_13"
                    Case SOLNONEXCom.UCModuli.C_Modulo14
                        strCampo = "tb_mod_14"
                    Case SOLNONEXCom.UCModuli.C_Modulo15
                        strCampo = "tb_mod_15"

                        'modo 2
                    Case SOLNONEXCom.UCModuli.C_Modulo02_1
                        strCampo = "tb_mod2_01"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_2
                        strCampo = "tb_mod2_02"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_3
                        strCampo = "tb_mod2_03"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_4
                        strCampo = "tb_mod2_04"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_5
                        strCampo = "tb_mod2_05"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_6
                        strCampo = "tb_mod2_06"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_7
                        strCampo = "tb_mod2_07"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_8
                        strCampo = "tb_mod2_08"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_9
                        strCampo = "tb_mod2_09"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_10
                        strCampo = "tb_mod2_10"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_11
                        strCampo = "tb_mod2_11"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_12
                        strCampo = "tb_mod2_12"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_13
                        strCampo = "tb_mod2_13"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_14
                        strCampo = "tb_mod2_14"
                    Case SOLNONEXCom.UCModuli.C_Modulo02_15
                        strCampo = "tb_mod2_15"

                        'modo 3
                    Case SOLNONEXCom.UCModuli.C_Modulo03_1
                        strCampo = "tb_mod3_01"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_2
                        strCampo = "tb_mod3_02"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_3
                        strCampo = "tb_mod3_03"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_4
                        strCampo = "tb_mod3_04"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_5
                        strCampo = "tb_mod3_05"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_6
                        strCampo = "tb_mod3_06"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_7
                        strCampo = "tb_mod3_07"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_8
                        strCampo = "tb_mod3_08"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_9
                        strCampo = "tb_mod3_09"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_10
                        strCampo = "tb_mod3_10"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_11
                        strCampo = "tb_mod3_11"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_12
                        strCampo = "tb_mod3_12"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_13
                        strCampo = "tb_mod3_13"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_14
                        strCampo = "tb_mod3_14"
                    Case SOLNONEXCom.UCModuli.C_Modulo03_15
                        strCampo = "tb_mod3_15"
                        'modo4
                    Case SOLNONEXCom.UCModuli.C_Modulo04_1
                        strCampo = "tb_mod4_01"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_2
                        strCampo = "tb_mod4_02"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_3
                        strCampo = "tb_mod4_03"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_4
                        strCampo = "tb_mod4_04"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_5
                        strCampo = "tb_mod4_05"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_6
                        strCampo = "tb_mod4_06"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_7
                        strCampo = "tb_mod4_07"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_8
                        strCampo = "tb_mod4_08"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_9
                        strCampo = "tb_mod4_09"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_10
                        strCampo = "tb_mod4_10"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_11
                        strCampo = "tb_mod4_11"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_12
                        strCampo = "tb_mod4_12"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_13
                        strCampo = "tb_mod4_13"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_14
                        strCampo = "tb_mod4_14"
                    Case SOLNONEXCom.UCModuli.C_Modulo04_15
                        strCampo = "tb_mod4_15"
                    ' Thirty constants share one branch whose field name is computed from the
                    ' module number itself.
                    Case SOLNONEXCom.UCModuli.C_Modulosup_01, _
                         SOLNONEXCom.UCModuli.C_Modulosup_02, _
                         SOLNONEXCom.UCModuli.C_Modulosup_03, _
                         SOLNONEXCom.UCModuli.C_Modulosup_04, _
                         SOLNONEXCom.UCModuli.C_Modulosup_05, _
                         SOLNONEXCom.UCModuli.C_Modulosup_06, _
                         SOLNONEXCom.UCModuli.C_Modulosup_07, _
                         SOLNONEXCom.UCModuli.C_Modulosup_08, _
                         SOLNONEXCom.UCModuli.C_Modulosup_09, _
                         SOLNONEXCom.UCModuli.C_Modulosup_10, _
                         SOLNONEXCom.UCModuli.C_Modulosup_11, _
                         SOLNONEXCom.UCModuli.C_Modulosup_12, _
                         SOLNONEXCom.UCModuli.C_Modulosup_13, _
                         SOLNONEXCom.UCModuli.C_Modulosup_14, _
                         SOLNONEXCom.UCModuli.C_Modulosup_15, _
                         SOLNONEXCom.UCModuli.C_Modulosup_16, _
                         SOLNONEXCom.UCModuli.C_Modulosup_17, _
                         SOLNONEXCom.UCModuli.C_Modulosup_18, _
                         SOLNONEXCom.UCModuli.C_Modulosup_19, _
                         SOLNONEXCom.UCModuli.C_Modulosup_20, _
                         SOLNONEXCom.UCModuli.C_Modulosup_21, _
                         SOLNONEXCom.UCModuli.C_Modulosup_22, _
                         SOLNONEXCom.UCModuli.C_Modulosup_23, _
                         SOLNONEXCom.UCModuli.C_Modulosup_24, _
                         SOLNONEXCom.UCModuli.C_Modulosup_25, _
                         SOLNONEXCom.UCModuli.C_Modulosup_26, _
                         SOLNONEXCom.UCModuli.C_Modulosup_27, _
                         SOLNONEXCom.UCModuli.C_Modulosup_28, _
                         SOLNONEXCom.UCModuli.C_Modulosup_29, _
                         SOLNONEXCom.UCModuli.C_Modulosup_30

                        ' The suffix is the module number minus 100, with no zero padding. A value
                        ' of 105 reaching this branch gives tb_modsup_5, not tb_modsup_05.
                        strCampo = "tb_modsup_" & (CLN__STD.NTSCInt(dtsAnmod.Tables("ANAZMOD").Rows(Cont)("am_modulo")) - 100)
                    Case UCModuli.C_Modulosupext_01, _
                         UCModuli.C_Modulosupext_02, _
                         UCModuli.C_Modulosupext_03, _
                         UCModuli.C_Modulosupext_04, _
                         UCModuli.C_Modulosupext_05, _
                         UCModuli.C_Modulosupext_06, _
                         UCModuli.C_Modulosupext_07, _
                         UCModuli.C_Modulosupext_08, _
                         UCModuli.C_Modulosupext_09, _
                         UCModuli.C_Modulosupext_10, _
                         UCModuli.C_Modulosupext_11, _
                         UCModuli.C_Modulosupext_12, _
                         UCModuli.C_Modulosupext_13, _
                         UCModuli.C_Modulosupext_14, _
                         UCModuli.C_Modulosupext_15, _
                         UCModuli.C_Modulosupext_16, _
                         UCModuli.C_Modulosupext_17, _
                         UCModuli.C_Modulosupext_18, _
                         UCModuli.C_Modulosupext_19, _
                         UCModuli.C_Modulosupext_20, _
                         UCModuli.C_Modulosupext_21, _
                         UCModuli.C_Modulosupext_22, _
                         UCModuli.C_Modulosupext_23, _
                         UCModuli.C_Modulosupext_24, _
                         UCModuli.C_Modulosupext_25, _
                         UCModuli.C_Modulosupext_26, _
                         UCModuli.C_Modulosupext_27, _
                         UCModuli.C_Modulosupext_28, _
                         UCModuli.C_Modulosupext_29, _
                         UCModuli.C_Modulosupext_30

                        ' There are no parentheses, but in Visual Basic subtraction binds tighter
                        ' than &, so the number minus 130 is worked out first and then appended. A
                        ' value of 131 gives tb_modsupext_1.
                        strCampo = "tb_modsupext_" & CLN__STD.NTSCInt(dtsAnmod.Tables("ANAZMOD").Rows(Cont)("am_modulo")) - 130

                    Case UCModuli.C_Modulo_ptn_01, _
                        UCModuli.C_Modulo_ptn_02, _
                        UCModuli.C_Modulo_ptn_03, _
                        UCModuli.C_Modulo_ptn_04, _
                        UCModuli.C_Modulo_ptn_05, _
                        UCModuli.C_Modulo_ptn_06, _
                        UCModuli.C_Modulo_ptn_07, _
                        UCModuli.C_Modulo_ptn_08, _
                        UCModuli.C_Modulo_ptn_09, _
                        UCModuli.C_Modulo_ptn_10, _
                        UCModuli.C_Modulo_ptn_11, _
                        UCModuli.C_Modulo_ptn_12, _
                        UCModuli.C_Modulo_ptn_13, _
                        UCModuli.C_Modulo_ptn_14, _
                        UCModuli.C_Modulo_ptn_15, _
                        UCModuli.C_Modulo_ptn_16, _
                        UCModuli.C_Modulo_ptn_17, _
                        UCModuli.C_Modulo_ptn_18, _
                        UCModuli.C_Modulo_ptn_19, _
                        UCModuli.C_Modulo_ptn_20, _
                        UCModuli.C_Modulo_ptn_21, _
                        UCModuli.C_Modulo_ptn_22, _
                        UCModuli.C_Modulo_ptn_23, _
                        UCModuli.C_Modulo_ptn_24, _
                        UCModuli.C_Modulo_ptn_25, _
                        UCModuli.C_Modulo_ptn_26, _
                        UCModuli.C_Modulo_ptn_27, _
                        UCModuli.C_Modulo_ptn_28, _
                        UCModuli.C_Modulo_ptn_29, _
                        UCModuli.C_Modulo_ptn_30
                        ' Offset 200: a value of 215 reaching this branch gives tb_modptn_15,
                        ' again without zero padding.
                        strCampo = "tb_modptn_" & (CLN__STD.NTSCInt(dtsAnmod.Tables("ANAZMOD").Rows(Cont)("am_modulo")) - 200)

                    Case UCModuli.C_Modulo_ptnext_01, _
                        UCModuli.C_Modulo_ptnext_02, _
                        UCModuli.C_Modulo_ptnext_03, _
                        UCModuli.C_Modulo_ptnext_04, _
                        UCModuli.C_Modulo_ptnext_05, _
                        UCModuli.C_Modulo_ptnext_06, _
                        UCModuli.C_Modulo_ptnext_07, _
                        UCModuli.C_Modulo_ptnext_08, _
                        UCModuli.C_Modulo_ptnext_09, _
                        UCModuli.C_Modulo_ptnext_10, _
                        UCModuli.C_Modulo_ptnext_11, _
                        UCModuli.C_Modulo_ptnext_12, _
                        UCModuli.C_Modulo_ptnext_13, _
                        UCModuli.C_Modulo_ptnext_14, _
                        UCModuli.C_Modulo_ptnext_15, _
                        UCModuli.C_Modulo_ptnext_16, _
                        UCModuli.C_Modulo_ptnext_17, _
                        UCModuli.C_Modulo_ptnext_18, _
                        UCModuli.C_Modulo_ptnext_19, _
                        UCModuli.C_Modulo_ptnext_20, _
                        UCModuli.C_Modulo_ptnext_21, _
                        UCModuli.C_Modulo_ptnext_22, _
                        UCModuli.C_Modulo_ptnext_23, _
                        UCModuli.C_Modulo_ptnext_24, _
                        UCModuli.C_Modulo_ptnext_25, _
                        UCModuli.C_Modulo_ptnext_26, _
                        UCModuli.C_Modulo_ptnext_27, _
                        UCModuli.C_Modulo_ptnext_28, _
                        UCModuli.C_Modulo_ptnext_29, _
                        UCModuli.C_Modulo_ptnext_30
                        ' Offset 230: a value of 231 gives tb_modptnext_1. The suffix equals the
                        ' group position only as long as the group's constants sit directly above
                        ' 230.
                        strCampo = "tb_modptnext_" & (CLN__STD.NTSCInt(dtsAnmod.Tables("ANAZMOD").Rows(Cont)("am_modulo")) - 230)

                End Select
                ' There is no Case Else. A module number that matches no case keeps strCampo from
                ' the previous row, or the empty string on the first row, and a row is still added
                ' under that name with am_abilit as text.
                dttInsg.Rows.Add(dtsAnmod.Tables("ANAZMOD").Rows(Cont)("am_abilit").ToString, strCampo)
                Cont += 1
            End While
            ' Marks every added row as unchanged, so the table handed back carries no pending
            ' changes.
            dttInsg.AcceptChanges()
            ' Reached only after both tables have passed their checks and every installation and
            ' module row has been added.
            Return True
        Catch ex As Exception
            ' GestError receives the original exception together with oApp.InfoError, and its
            ' result becomes the content of the NTSException thrown to the caller.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Decides whether executed queries are logged. It returns False when there is no application
    ''' object or when logging is switched off globally. Otherwise it returns True for group code 0
    ''' and, for any other group, True only when writing to a log file is enabled. Being
    ''' Overridable, a derived class can replace this rule.
    ''' </summary>
    Public Overridable Function LogUltimeQueryAbilitato() As Boolean

        Try
            ' Checked first because the lines below read members of oApp.
            If oApp Is Nothing Then Return False
            ' The global switch wins over every user setting, so when it is set even group code 0
            ' gets False.
            If oApp.bNoWriteQueryInLog Then Return False

            ' Worked cases: CodGruppo 0 returns True whatever bWriteQueryInLogFile is, and AndAlso
            ' does not even read the flag. CodGruppo 5 returns True when bWriteQueryInLogFile is
            ' True and False when it is False.
            If oApp.User.CodGruppo <> 0 AndAlso oApp.bWriteQueryInLogFile = False Then
                Return False 'Se utente non amministratore e non vuole il file di log, non salva la query su tabella LOGAZIONI
            Else
                Return True
            End If
        Catch ex As Exception
            ' Errors here are reported with InfoError taken from oApp_P rather than oApp, and are
            ' rethrown as NTSException.
            Throw New NTSException(CLN__STD.GestError(ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function

End Class
