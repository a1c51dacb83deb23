' Builds a SQL CASE expression that turns an article combo field's letter code into the matching
' text from the tabaext row, then saves it in the parameter table under "strTmpAnaext" so a caller
' can splice it into a SELECT list. The single method first reads the tabaext rows for the value
' under "strDitta" in dttPar with tb_tipork 'A'. It then chooses one of three fixed CASE templates
' by an exact match on strCombo. Any error is passed through GestError and rethrown as
' NTSException.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.CLN__STR
Imports SytaVan.CLD__ODBC
Imports SytaVan.CLD__DIC
Imports SytaVan.CLD__DIC_DB
Imports SytaVan.CLT__FUNZ

Partial Public Class CLDLBMENU
    Inherits CLD__BASE

    ''' <summary>
    ''' dttPar is both input and output: "strDitta" is read from it and "strTmpAnaext" is written
    ''' back into it. When no tabaext row matches, or strCombo matches none of the three names,
    ''' nothing is written and whatever was already stored under "strTmpAnaext" stays.
    ''' </summary>
    Public Overridable Function ComponiCaseArtiext(ByRef dttPar As DataTable, ByVal strCombo As String, ByVal strAlias As String) As Boolean
        Dim dsTabaext As DataSet = Nothing
        Dim Sql As String = ""

        Try
            ' The "strDitta" value goes through CStrSQL before it is joined into the statement.
            ' The 'A' filter is fixed in the query text.
            Sql = "SELECT * FROM tabaext WHERE codditt = " & CStrSQL(LeggidttPar(dttPar, "strDitta")) & " AND tb_tipork = 'A'"
            dsTabaext = OpenRecordset(Sql, DBTIPO.DBAZI, "TABAEXT", Nothing, Nothing)
            ' Only the first returned row is used. If several rows match, the others are ignored.
            If dsTabaext.Tables("TABAEXT").Rows.Count <> 0 Then
                Dim rCp As DataRow = dsTabaext.Tables("TABAEXT").Rows(0)

                'prendo query case info fce
                If strCombo = "artico.ar_xcombo1" Then
                    ScrividttPar(dttPar, "strTmpAnaext", "CASE WHEN artico.ar_xcombo1 = 'A' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_A"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'B' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_B"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'C' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_C"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'D' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_D"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'E' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_E"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'F' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_F"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'G' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_G"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'H' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_H"))) & "" &
                                        " WHEN artico.ar_xcombo1 = 'I' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom1_I"))) & " END AS " & strAlias & " , ")
                End If
                ' ar_xcombo2 maps only codes A to E; any other value gives NULL.
                If strCombo = "artico.ar_xcombo2" Then
                    ScrividttPar(dttPar, "strTmpAnaext", "CASE WHEN artico.ar_xcombo2 = 'A' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom2_A"))) & "" &
                                        " WHEN artico.ar_xcombo2 = 'B' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom2_B"))) & "" &
                                        " WHEN artico.ar_xcombo2 = 'C' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom2_C"))) & "" &
                                        " WHEN artico.ar_xcombo2 = 'D' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom2_D"))) & "" &
                                        " WHEN artico.ar_xcombo2 = 'E' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom2_E"))) & " END AS " & strAlias & " , ")
                End If
                If strCombo = "artico.ar_xcombo3" Then
                    ScrividttPar(dttPar, "strTmpAnaext", "CASE WHEN artico.ar_xcombo3 = 'A' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_A"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'B' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_B"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'C' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_C"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'D' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_D"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'E' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_E"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'F' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_F"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'G' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_G"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'H' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_H"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'I' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_I"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'L' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_L"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'M' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_M"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'N' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_N"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'O' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_O"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'P' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_P"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'Q' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_Q"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'R' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_R"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'S' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_S"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'T' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_T"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'U' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_U"))) & "" &
                                        " WHEN artico.ar_xcombo3 = 'V' THEN " & CStrSQL(NTSCStr(rCp.Item("tb_helpcom3_V"))) & " END AS " & strAlias & " , ")
                End If
                ' Releases the row reference. The DataSet itself is not released here.
                rCp = Nothing
            End If

            ' True is returned whether or not a fragment was written, so callers cannot use the
            ' result to tell whether "strTmpAnaext" was set.
            Return True
        Catch ex As Exception
            ' Sql always holds the tabaext query at this point, because it is assigned before any
            ' call that can fail. That query is passed to GestError with the exception.
            Throw New NTSException(GestError(ex, Me, Sql, oApp.InfoError, "", False))
        End Try
    End Function

End Class
