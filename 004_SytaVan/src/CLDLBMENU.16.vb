' Data-access methods for the allole table and for budget creation. Each builds its SQL text by
' concatenation, with strings quoted through CStrSQL and timestamps through CDataOraSQL, and runs
' it against the company database (DBAZI). SalvaAllole always inserts a row. SovrascriviAllole
' either inserts the same row or updates the one identified by a progressive. GetAllole returns
' the ao_progress of rows whose ao_redattore carries the prefix both writers set, so its result
' can be passed to SovrascriviAllole as lProgresl. GeneraNumcommeca_CreaBudget copies the type 'C'
' budget templates into budget and budgetd for one commessa.
Imports System.Data.Common

Imports BAPSWinAPI__DEF
Imports BANMAPI__DEF
Imports BANAGAPI__DEF
Imports BDLBMENU__DEF
Imports BANADAPI__DEF

Partial Public Class CLDLBMENU
	Inherits CLD__BASE

  '-------------------------------------------------------------------------------------------
  Public Overridable Function SalvaAllole(ByVal strDitta As String, ByVal strTipo As String, _
                                          ByVal lCodice As Integer, ByVal strStrcod As String, ByVal strTipodoc As String, _
                                          ByVal nAnnoDoc As Integer, ByVal strSerieDoc As String, ByVal lNumdoc As Integer, _
                                          ByVal lRigadoc As Integer, ByVal lCommeca As Integer, ByVal lLotto As Integer, _
                                          ByVal strMatric As String, ByVal strDescr As String, ByVal strCartella As String, _
                                          ByVal strNomedoc As String, ByVal strTipork As String, ByVal lControp As Integer, _
                                          ByVal lCodlead As Integer, ByVal lCodoppo As Integer, ByVal lCodchia As Integer, _
                                          ByVal lNumcontr As Integer) As Boolean
    '-------------------------------------------------------------------------------------------
    Dim i As Integer, strSQL As String = "", strCampi As String
    ' Inserts one new allole row. The only normal result is True; any failure, including the
    ' numbering calls, surfaces as an NTSException.
    Try

      ' Thirty-two column names, listed in the same order as the values concatenated below. Adding
      ' or moving a column means editing both lists together.
      strCampi = "codditt, ao_tipo, ao_codice, ao_progress, ao_strcod, " & _
                 "ao_tipodoc, ao_annodoc, ao_seriedoc, ao_numdoc, ao_rigadoc, " & _
                 "ao_commeca, ao_lotto, ao_matric, ao_descr, ao_classe, " & _
                 "ao_classeole, ao_descr2, ao_argom, ao_ultagg, ao_datins, " & _
                 "ao_ubicaz, ao_autore, ao_redattore, ao_progresl, ao_cartella, " & _
                 "ao_nomedoc, ao_tipork, ao_controp, ao_codlead, ao_codoppo, " & _
                 "ao_codchia, ao_numcontr"

      ' The number read here is passed back to AggNuma for series "OO", and AggNuma's result
      ' becomes the row's progressive.
      i = LegNuma(strDitta, "OO", "", 0, True)
      i = AggNuma(strDitta, "OO", "", 0, i, False, True, "", Nothing)

      ' Empty strcod, tipodoc, seriedoc and matric are stored as a single space rather than an
      ' empty string. ao_ultagg and ao_datins both get the current time, and ao_redattore gets the
      ' prefix that GetAllole filters on. The same number i fills both ao_progress and
      ' ao_progresl.
      strSQL = "INSERT INTO allole (" & strCampi & ") VALUES (" & _
               CStrSQL(strDitta) & ", " & CStrSQL(strTipo) & ", " & lCodice & ", " & _
               i & ", " & CStrSQL(IIf(strStrcod = "", " ", strStrcod)) & ", " & _
               CStrSQL(IIf(strTipodoc = "", " ", strTipodoc)) & ", " & nAnnoDoc & ", " & _
               CStrSQL(IIf(strSerieDoc = "", " ", strSerieDoc)) & ", " & lNumdoc & ", " & _
               lRigadoc & ", " & lCommeca & ", " & lLotto & ", " & _
               CStrSQL(IIf(strMatric = "", " ", strMatric)) & ", " & CStrSQL(strDescr) & ", " & _
               "' ', ' ', NULL, NULL, " & CDataOraSQL(Now) & ", " & _
               CDataOraSQL(Now) & ", NULL, NULL, " & CStrSQL("BUSINESS-" & oApp.User.Nome) & ", " & _
               i & ", " & CStrSQL(strCartella) & ", " & CStrSQL(strNomedoc) & ", " & CStrSQL(strTipork) & ", " & _
               lControp & ", " & lCodlead & ", " & lCodoppo & ", " & lCodchia & ", " & _
               lNumcontr & ")"

      Execute(strSQL, CLE__APP.DBTIPO.DBAZI, Nothing)

      Return True

    Catch Excp As Exception
      ' GestError receives the SQL text that was being built or run, so the reported error
      ' includes the failing statement.
      Throw New NTSException(GestError(Excp, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  '-------------------------------------------------------------------------------------------
  Public Overridable Function GetAllole(ByVal strDitta As String, ByVal strTipo As String, _
                                        ByVal strTipork As String, ByVal strNomedoc As String, _
                                        ByVal strStrcod As String, ByVal lCodice As Integer, _
                                        ByVal lCommeca As Integer, ByVal lLotto As Integer, _
                                        ByVal strTipodoc As String, ByVal nAnnoDoc As Integer, _
                                        ByVal strSerieDoc As String, ByVal lNumdoc As Integer, _
                                        ByVal strMatric As String, ByVal lRigadoc As Integer, _
                                        ByVal lCodlead As Integer, ByRef ds As DataSet) As Boolean
    '-------------------------------------------------------------------------------------------
    Dim strSQL As String = ""

    ' Looks up allole rows created by these writers for a given owner. It replaces ds with a
    ' recordset holding only ao_progress; an empty table means no match.
    Try

      ' Left(ao_redattore, 9) covers exactly the nine characters of the prefix ("BUSINESS" is 8
      ' plus the hyphen). Comparing after UPPER also matches the prefix in any letter case.
      strSQL = "SELECT ao_progress FROM allole WHERE codditt = " & CStrSQL(strDitta) & " AND " & _
               "ao_tipo = " & CStrSQL(strTipo) & " AND ao_tipork = " & CStrSQL(strTipork) & " AND " & _
               "UPPER(Left(ao_redattore, 9)) = 'BUSINESS-' AND ao_nomedoc = " & CStrSQL(strNomedoc)

      ' strTipo picks which key columns are added to the common filter; the parameters it does not
      ' use are ignored. For example, "P" matches codice, annodoc, seriedoc and numdoc but not
      ' tipodoc, while "M" and "O" also match tipodoc. Any value not listed adds no extra
      ' condition.
      Select Case strTipo
        Case "A", "D"
          strSQL &= " AND ao_strcod = " & CStrSQL(strStrcod)
        Case "C"
          strSQL &= " AND ao_codice = " & lCodice
        Case "K"
          strSQL &= " AND ao_commeca = " & lCommeca
        Case "L"
          strSQL &= " AND ao_lotto = " & lLotto
        Case "M", "O"
          strSQL &= " AND ao_codice = " & lCodice & " AND ao_tipodoc = " & CStrSQL(strTipodoc) & " AND " & _
                    "ao_annodoc = " & nAnnoDoc & " AND ao_seriedoc = " & CStrSQL(strSerieDoc) & " AND " & _
                    "ao_numdoc = " & lNumdoc
        Case "P"
          strSQL &= " AND ao_codice = " & lCodice & " AND " & _
                    "ao_annodoc = " & nAnnoDoc & " AND ao_seriedoc = " & CStrSQL(strSerieDoc) & " AND " & _
                    "ao_numdoc = " & lNumdoc
        Case "N"
          strSQL &= " AND ao_strcod = " & CStrSQL(strStrcod) & " AND ao_matric = " & CStrSQL(strMatric)
        ' "!" is the narrowest filter: the document key plus ao_rigadoc and ao_codlead.
        Case "!"
          strSQL &= " AND ao_codice = " & lCodice & " AND ao_tipodoc = " & CStrSQL(strTipodoc) & " AND " & _
                    "ao_annodoc = " & nAnnoDoc & " AND ao_seriedoc = " & CStrSQL(strSerieDoc) & " AND " & _
                    "ao_numdoc = " & lNumdoc & " AND ao_rigadoc = " & lRigadoc & " AND ao_codlead = " & lCodlead
      End Select

      ' The recordset is returned under the table name "ALLOLE".
      ds = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, "ALLOLE", Nothing, Nothing)

      Return True

    Catch Excp As Exception
      Throw New NTSException(GestError(Excp, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  '-------------------------------------------------------------------------------------------
  Public Overridable Function SovrascriviAllole(ByVal strDitta As String, ByVal bEsisteAllole As Boolean, _
                                                ByVal strTipo As String, ByVal lCodice As Integer, _
                                                ByVal strStrcod As String, ByVal strTipodoc As String, _
                                                ByVal nAnnoDoc As Integer, ByVal strSerieDoc As String, _
                                                ByVal lNumdoc As Integer, ByVal lRigadoc As Integer, _
                                                ByVal lCommeca As Integer, ByVal lLotto As Integer, _
                                                ByVal strMatric As String, ByVal strDescr As String, _
                                                ByVal strCartella As String, ByVal strNomedoc As String, _
                                                ByVal strTipork As String, ByVal lControp As Integer, _
                                                ByVal lCodlead As Integer, ByVal lCodoppo As Integer, _
                                                ByVal lCodchia As Integer, ByVal lNumcontr As Integer, _
                                                ByVal lProgresl As Integer) As Boolean
    '-------------------------------------------------------------------------------------------
    Dim i As Integer, strSQL As String = "", strCampi As String

    ' With bEsisteAllole False it behaves like SalvaAllole. With True it changes only the
    ' modification time, the redattore stamp, the folder and the document name of the existing
    ' row.
    Try

      strCampi = "codditt, ao_tipo, ao_codice, ao_progress, ao_strcod, " & _
                 "ao_tipodoc, ao_annodoc, ao_seriedoc, ao_numdoc, ao_rigadoc, " & _
                 "ao_commeca, ao_lotto, ao_matric, ao_descr, ao_classe, " & _
                 "ao_classeole, ao_descr2, ao_argom, ao_ultagg, ao_datins, " & _
                 "ao_ubicaz, ao_autore, ao_redattore, ao_progresl, ao_cartella, " & _
                 "ao_nomedoc, ao_tipork, ao_controp, ao_codlead, ao_codoppo, " & _
                 "ao_codchia, ao_numcontr"

      ' Only the insert branch draws a new number, so an update leaves the "OO" numbering
      ' untouched.
      If Not bEsisteAllole Then
        i = LegNuma(strDitta, "OO", "", 0, True)
        i = AggNuma(strDitta, "OO", "", 0, i, False, True, "", Nothing)

        strSQL = "INSERT INTO allole (" & strCampi & ") VALUES (" & _
                 CStrSQL(strDitta) & ", " & CStrSQL(strTipo) & ", " & lCodice & ", " & _
                 i & ", " & CStrSQL(IIf(strStrcod = "", " ", strStrcod)) & ", " & _
                 CStrSQL(IIf(strTipodoc = "", " ", strTipodoc)) & ", " & nAnnoDoc & ", " & _
                 CStrSQL(IIf(strSerieDoc = "", " ", strSerieDoc)) & ", " & lNumdoc & ", " & _
                 lRigadoc & ", " & lCommeca & ", " & lLotto & ", " & _
                 CStrSQL(IIf(strMatric = "", " ", strMatric)) & ", " & CStrSQL(strDescr) & ", " & _
                 "' ', ' ', NULL, NULL, " & CDataOraSQL(Now) & ", " & _
                 CDataOraSQL(Now) & ", NULL, NULL, " & CStrSQL("BUSINESS-" & oApp.User.Nome) & ", " & _
                 i & ", " & CStrSQL(strCartella) & ", " & CStrSQL(strNomedoc) & ", " & CStrSQL(strTipork) & ", " & _
                 lControp & ", " & lCodlead & ", " & lCodoppo & ", " & lCodchia & ", " & _
                 lNumcontr & ")"
      Else
        ' The row is identified by company and ao_progress = lProgresl. Rows inserted by these
        ' methods hold the same value in ao_progress and ao_progresl. The update also rewrites
        ' ao_redattore with the current user's name, keeping the row visible to GetAllole.
        strSQL = "UPDATE allole SET ao_ultagg = " & CDataOraSQL(Now) & ", " & _
                 "ao_redattore = " & CStrSQL("BUSINESS-" & oApp.User.Nome) & ", " & _
                 "ao_cartella = " & CStrSQL(strCartella) & ", " & _
                 "ao_nomedoc = " & CStrSQL(strNomedoc) & " WHERE codditt = " & CStrSQL(strDitta) & " AND " & _
                 "ao_progress = " & lProgresl
      End If

      Execute(strSQL, CLE__APP.DBTIPO.DBAZI, Nothing)

      Return True

    Catch Excp As Exception
      Throw New NTSException(GestError(Excp, Me, strSQL, oApp.InfoError, "", False))
    End Try
  End Function

  '-------------------------------------------------------------------------------------------
  Public Overridable Function GeneraNumcommeca_CreaBudget(ByVal strDitta As String, ByVal lComme As Integer) As Boolean
    '-------------------------------------------------------------------------------------------
    Dim i As Integer = 0, strSQL As String = ""
    ' Created up front so the Finally block always has a table to Clear and Dispose, even if the
    ' first OpenRecordset throws.
    Dim dtbTmp As New DataTable

    ' Instantiates the company's commessa budget from the type 'C' templates. Rows go in with
    ' bu_escomp 0, bu_codcena 0 and bu_codcfam ' ', keyed by the commessa number lComme.
    Try

      ' Header templates are read ordered by pb_riga, so rows are inserted in line order.
      strSQL = "SELECT pb_riga, pb_subcommeca, pb_conto, " & _
               "pb_origine, pb_darave, pb_unmis FROM probudget WHERE pb_tipork = 'C' AND codditt = " & CStrSQL(strDitta) & " " & _
               "ORDER BY codditt, pb_tipork, pb_riga"
      dtbTmp = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

      If dtbTmp.Rows.Count > 0 Then
        i = 0
        With dtbTmp
          For i = 0 To .Rows.Count - 1
            With .Rows(i)
              ' pb_riga goes through NTSCDec and CDblSQL, so a fractional line number is kept as a
              ' number. pb_conto is converted to an integer, and the other fields are copied as
              ' quoted strings.
              strSQL = "INSERT INTO budget (codditt, bu_tipork, bu_escomp, bu_commeca, bu_codcena, bu_codcfam, bu_riga, bu_subcommeca, bu_conto, bu_origine, bu_darave, bu_unmis) " & _
                       "VALUES (" & CStrSQL(strDitta) & " , 'C', 0, " & _
                       lComme & ", 0, ' ', " & CDblSQL(NTSCDec(.Item("pb_riga"))) & ", " & _
                       CStrSQL(.Item("pb_subcommeca")) & ", " & NTSCInt(.Item("pb_conto")) & ", " & _
                       CStrSQL(.Item("pb_origine")) & ", " & CStrSQL(.Item("pb_darave")) & ", " & _
                       CStrSQL(.Item("pb_unmis")) & ")"
              ' Each insert has its own empty Catch: a row that fails is skipped silently, and the
              ' remaining template rows are still copied.
              Try
                Execute(strSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
              Catch
              End Try
            End With
          Next
        End With
      End If

      ' Releases the header rows before dtbTmp is replaced by the detail recordset.
      dtbTmp.Clear()
      dtbTmp.Dispose()

      'CREO IL BUDGET DI DETTAGLIO
      strSQL = "SELECT * FROM probudgetd WHERE pbd_tipork = 'C' AND codditt = " & CStrSQL(strDitta)
      dtbTmp = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)
      If dtbTmp.Rows.Count > 0 Then
        i = 0
        With dtbTmp
          For i = 0 To .Rows.Count - 1
            With .Rows(i)
              ' Detail rows receive the same fixed values as the header (escomp 0, codcena 0,
              ' codcfam ' ') and the same commessa, so they line up with the budget rows created
              ' above. bud_rigaa and bud_codlavo are converted to integers.
              strSQL = "INSERT INTO budgetd (codditt, bud_tipork, bud_escomp, bud_commeca, bud_codcena, bud_codcfam, " & _
                       "bud_riga, bud_rigaa, bud_codart, bud_desart, bud_codlavo, bud_deslavo, bud_unmis) " & _
                       "VALUES (" & CStrSQL(strDitta) & ", 'C', 0, " & _
                       lComme & ", 0, ' ', " & CDblSQL(NTSCDec(.Item("pbd_riga"))) & ", " & _
                       NTSCInt(.Item("pbd_rigaa")) & ", " & CStrSQL(.Item("pbd_codart")) & ", " & _
                       CStrSQL(.Item("pbd_desart")) & ", " & NTSCInt(.Item("pbd_codlavo")) & ", " & _
                       CStrSQL(.Item("pbd_deslavo")) & ", " & CStrSQL(.Item("pbd_unmis")) & ")"
              ' As with the header, a failing detail insert is ignored and the loop continues.
              Try
                Execute(strSQL, CLE__APP.DBTIPO.DBAZI, Nothing)
              Catch
              End Try
            End With
          Next
        End With
      End If

      ' True is returned even when some individual inserts were skipped.
      Return True

    Catch Excp As Exception
      Throw New NTSException(GestError(Excp, Me, strSQL, oApp.InfoError, "", False))
    Finally
      ' Runs on both success and failure, so the detail table (or the original one, if an error
      ' came earlier) is always released.
      dtbTmp.Clear()
      dtbTmp.Dispose()

    End Try
  End Function

End Class 'SytaVan.CLDLBMENU
