' Loads and edits per-user menu data by building SQL text and running it through the inherited
' OpenRecordset and Execute helpers. GetDSChache refreshes a set of tables cached in the shared
' DataSet held by oApp. The Dock methods all work on menuop rows filtered by the current user's
' name. In those rows, MnoLivellopr '1' with MnoLiv2pr '00' is a top-level menu header, and
' MnoLivellopr '2' is an item under the header whose MnoLiv1pr it shares. Menu numbers become
' two-character codes by left-padding with zeros, so 3 becomes '03', and every method rethrows a
' failure as an NTSException built by CLN__STD.GestError with the SQL that was last built.
Partial Public Class CLD__MENU
    Inherits CLD__BASE

    ''' <summary>
    ''' Refreshes oApp.DSShared in a fixed order: first BS__GREG, MENUPOP, ACCOPEU and ACCOPER from
    ''' DBPRC, then the names listed in oApp.strDSShared. Each table is removed by name before it is
    ''' read again, so the previous cached copy is discarded. oApp.DBInAgg is called on entry and
    ''' again in Finally, so the second call also runs when a load throws.
    ''' </summary>
    Public Overridable Function GetDSChache() As Boolean
        ' Declared outside the Try so the Catch can pass the statement that was running to
        ' GestError.
        Dim strSQL As String = ""

        Try
            Dim strDS() As String

            oApp.DBInAgg()

            If oApp.DSShared.Tables.Contains("BS__GREG") Then
                oApp.DSShared.Tables.Remove("BS__GREG")
            End If

            ' Joins REGDIR to REGPROP on all three level keys and keeps rows whose first or second
            ' level starts with OPZIONI in any letter case. When rd_diput is 'S', only properties
            ' whose rp_idut is the current user are kept; otherwise only those whose rp_idut is a
            ' single space.
            strSQL = "SELECT *  FROM REGDIR INNER JOIN REGPROP ON rd_liv1 = rp_liv1 " _
                   & " AND rd_liv2 = rp_liv2 AND rd_liv3 = rp_liv3 " _
                   & " WHERE (upper(rp_liv1) LIKE 'OPZIONI%' OR upper(rp_liv2) LIKE 'OPZIONI%') " _
                   & " AND rp_idut = CASE WHEN rd_diput = 'S' THEN " & CLN__STD.CStrSQL(oApp.User.Nome) & " ELSE ' ' END "

            OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "BS__GREG", oApp.DSShared, Nothing)
            ' AcceptChanges marks the freshly loaded rows as unchanged, so the DataSet's change
            ' tracking reflects only edits made after this load.
            oApp.DSShared.AcceptChanges()

            If oApp.DSShared.Tables.Contains("MENUPOP") Then
                oApp.DSShared.Tables.Remove("MENUPOP")
            End If

            strSQL = "SELECT * FROM menupop"

            OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "MENUPOP", oApp.DSShared, Nothing)
            oApp.DSShared.AcceptChanges()

            If oApp.DSShared.Tables.Contains("ACCOPEU") Then
                oApp.DSShared.Tables.Remove("ACCOPEU")
            End If

            strSQL = "SELECT * FROM accopeu"
            OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "ACCOPEU", oApp.DSShared, Nothing)
            oApp.DSShared.AcceptChanges()

            If oApp.DSShared.Tables.Contains("ACCOPER") Then
                oApp.DSShared.Tables.Remove("ACCOPER")
            End If

            strSQL = "SELECT * FROM accoper"
            OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC, "ACCOPER", oApp.DSShared, Nothing)
            oApp.DSShared.AcceptChanges()

            ' The list is comma-separated and may contain spaces, so each entry is trimmed
            ' wherever it is used.
            strDS = oApp.strDSShared.Split(","c)

            For i As Integer = 0 To strDS.Length - 1
                ' These four tables are left out of this loop, and the others are read from the
                ' company database (DBAZI), not DBPRC.
                If strDS(i).Trim.ToUpper <> "REGDIR" And strDS(i).Trim.ToUpper <> "REGPROP" And strDS(i).Trim.ToUpper <> "TABNUMA" And strDS(i).Trim.ToUpper <> "TABNUMG" Then
                    ' The cache key is the trimmed name in upper case, while the SQL uses the
                    ' trimmed name in its original case.
                    If oApp.DSShared.Tables.Contains(strDS(i).Trim.ToUpper) Then
                        oApp.DSShared.Tables.Remove(strDS(i).Trim.ToUpper)
                    End If

                    strSQL = "SELECT * FROM " & strDS(i).Trim

                    ' A failure to read one listed table is caught and ignored here, so the loop
                    ' moves on to the next name and the method still returns True.
                    Try
                        OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI, strDS(i).Trim.ToUpper, oApp.DSShared, Nothing)
                        oApp.DSShared.AcceptChanges()
                    Catch ex As Exception

                    End Try
                End If
            Next

            Return True
        Catch ex As Exception
            ' Passing strSQL means the error report carries the statement that was being built or
            ' run when the failure happened.
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        Finally
            oApp.DBInAgg()
        End Try
    End Function

    ''' <summary>
    ''' Returns every tabanaz row from DBAZI through dttNumDitte. The result is always True when the
    ''' method returns normally, and any failure arrives as an NTSException instead.
    ''' </summary>
    Public Overridable Function GetTutteLeDitte(ByRef dttNumDitte As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * FROM tabanaz"

            dttNumDitte = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBAZI)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest item position (MnoLiv2pr) among the current user's level-2 items in menu
    ''' nMenu, converted by NTSCInt, or 0 when the query returns no rows. Example: nMenu 1 filters
    ''' on MnoLiv1pr '01', and Right("00" &amp; 123, 2) would give '23'.
    ''' </summary>
    Public Overridable Function GetNewItemDock(ByVal nMenu As Integer) As Integer
        Dim nRet As Integer
        Dim strSQL As String = ""
        Dim dtt As New DataTable

        Try
            nRet = 0

            ' The positions are stored as two-character zero-padded codes, so MAX in text order
            ' matches numeric order: '09' sorts before '10'. An aggregate query without GROUP BY
            ' returns one row even when nothing matches, so the value in that case is whatever
            ' NTSCInt gives for a null.
            strSQL = "SELECT max(MnoLiv2pr) as max " _
                    & "FROM menuop " _
                    & "WHERE MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                    & " AND MnoLivellopr = '2' " _
                    & "AND MnoLiv1pr = '" & Microsoft.VisualBasic.Right("00" & nMenu, 2) & "'"

            dtt = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            If dtt.Rows.Count > 0 Then
                nRet = CLN__STD.NTSCInt(dtt.Rows(0)("max"))
                Return nRet
            Else
                Return nRet
            End If
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        Finally
            ' The Return value has already been evaluated before Finally empties the table, so
            ' clearing it does not affect the result.
            dtt.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the header row of menu nMenu for the current user (level '1', MnoLiv2pr '00').
    ''' Level-2 items with the same MnoLiv1pr are not touched.
    ''' </summary>
    Public Overridable Function DeleteRecordDock(ByVal nMenu As Integer) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "DELETE FROM menuop WHERE MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                   & " AND MnoLivellopr = '1' " _
                   & "AND MnoLiv2pr = '00' " _
                   & "AND MnoLiv1pr = '" & Microsoft.VisualBasic.Right("00" & nMenu, 2) & "'"

            Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Reads the menupop rows whose MnProgr equals strServer. When strClasse is empty, there is no
    ''' MnParam filter, so every row for that program is returned.
    ''' </summary>
    Public Overridable Function GetMenuitemFromNameDock(ByVal strServer As String, _
                                                        ByVal strClasse As String, _
                                                        ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * FROM menupop WHERE MnProgr = " & CLN__STD.CStrSQL(strServer)

            If strClasse <> "" Then
                strSQL &= " AND MnParam = " & CLN__STD.CStrSQL(strClasse)
            End If

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Inserts one menuop row for the current user. The strLivello and strLiv1 to strLiv3 values
    ''' are the columns that GetSubMenuDock and GetAvvioVeloceMenuDock join to menupop's MnLivello
    ''' and MnLiv1 to MnLiv3.
    ''' </summary>
    Public Overridable Function AddItemMenuDock(ByVal nMenu As Integer, _
                                                ByVal nLiv As Integer, _
                                                ByVal strDescr As String, _
                                                ByVal strLivello As String, _
                                                ByVal strLiv1 As String, _
                                                ByVal strLiv2 As String, _
                                                ByVal strLiv3 As String) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "INSERT INTO menuop (" _
                   & "MnoOperat, " _
                   & "MnoLivellopr, " _
                   & "MnoLiv1pr, " _
                   & "MnoLiv2pr, " _
                   & "MnoDescr, " _
                   & "MnoLivello, " _
                   & "MnoLiv1, " _
                   & "MnoLiv2, " _
                   & "MnoLiv3" _
                   & ")VALUES(" _
                   & CLN__STD.CStrSQL(oApp.User.Nome) & ", "

            ' Menus 1 and 2 get an item row at position nLiv, and larger numbers get a header row.
            ' Example: nMenu 2, nLiv 5 gives '2', '02', '05', while nMenu 4 gives '1', '04', '00'.
            ' The "'0' & nMenu" form pads only single digits, so 4 gives '04'.
            If nMenu < 3 Then
                strSQL &= "'2', " _
                      & "'0" & nMenu & "', " _
                      & "'" & Microsoft.VisualBasic.Right("00" & nLiv, 2) & "', "
            Else
                strSQL &= "'1', " _
                      & "'0" & nMenu & "', " _
                      & "'00', "
            End If

            ' For integers, nMenu > 2 holds exactly when the header branch above was taken, so
            ' only header descriptions are cut to 13 characters.
            strSQL &= CLN__STD.CStrSQL(IIf(nMenu > 2, Microsoft.VisualBasic.Left(strDescr, 13), strDescr)) & ", " _
                    & CLN__STD.CStrSQL(strLivello) & ", " _
                    & CLN__STD.CStrSQL(strLiv1) & ", " _
                    & CLN__STD.CStrSQL(strLiv2) & ", " _
                    & CLN__STD.CStrSQL(strLiv3) _
                    & ")"

            Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Reads the current user's header rows ordered by slot. For each of slots 1 to 4 that is
    ''' missing, it inserts a default header with link levels '1', '00', '00', '00', then reads the
    ''' headers again and returns them through dttOut.
    ''' </summary>
    Public Overridable Function GetVociMenuDock(ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * " _
                    & "FROM menuop " _
                    & "WHERE MnoLivellopr = '1' " _
                    & "AND MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                    & " AND MnoLiv2pr = '00' " _
                    & "ORDER BY MnoLiv1pr"

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            ' All four checks test the first read of dttOut, which the inserts do not change, so
            ' each default is added at most once per call.
            If dttOut.Select("MnoLiv1pr = 1").Length = 0 Then
                strSQL = "INSERT INTO menuop (" _
                        & "MnoOperat, " _
                        & "MnoLivellopr, " _
                        & "MnoLiv1pr, " _
                        & "MnoLiv2pr, " _
                        & "MnoDescr, " _
                        & "MnoLivello, " _
                        & "MnoLiv1, " _
                        & "MnoLiv2, " _
                        & "MnoLiv3" _
                        & ")VALUES(" _
                        & CLN__STD.CStrSQL(oApp.User.Nome) & ", " _
                        & "'1', " _
                        & "'01', " _
                        & "'00', " _
                        & "'Menu 1', " _
                        & "'1', " _
                        & "'00', " _
                        & "'00', " _
                        & "'00'" _
                        & ")"

                Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)
            End If

            If dttOut.Select("MnoLiv1pr = 2").Length = 0 Then
                strSQL = "INSERT INTO menuop (" _
                        & "MnoOperat, " _
                        & "MnoLivellopr, " _
                        & "MnoLiv1pr, " _
                        & "MnoLiv2pr, " _
                        & "MnoDescr, " _
                        & "MnoLivello, " _
                        & "MnoLiv1, " _
                        & "MnoLiv2, " _
                        & "MnoLiv3" _
                        & ")VALUES(" _
                        & CLN__STD.CStrSQL(oApp.User.Nome) & ", " _
                        & "'1', " _
                        & "'02', " _
                        & "'00', " _
                        & "'Menu 2', " _
                        & "'1', " _
                        & "'00', " _
                        & "'00', " _
                        & "'00'" _
                        & ")"

                Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)
            End If

            If dttOut.Select("MnoLiv1pr = 3").Length = 0 Then
                strSQL = "INSERT INTO menuop (" _
                        & "MnoOperat, " _
                        & "MnoLivellopr, " _
                        & "MnoLiv1pr, " _
                        & "MnoLiv2pr, " _
                        & "MnoDescr, " _
                        & "MnoLivello, " _
                        & "MnoLiv1, " _
                        & "MnoLiv2, " _
                        & "MnoLiv3" _
                        & ")VALUES(" _
                        & CLN__STD.CStrSQL(oApp.User.Nome) & ", " _
                        & "'1', " _
                        & "'03', " _
                        & "'00', " _
                        & "'Progr 1', " _
                        & "'1', " _
                        & "'00', " _
                        & "'00', " _
                        & "'00'" _
                        & ")"

                Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)
            End If

            If dttOut.Select("MnoLiv1pr = 4").Length = 0 Then
                strSQL = "INSERT INTO menuop (" _
                        & "MnoOperat, " _
                        & "MnoLivellopr, " _
                        & "MnoLiv1pr, " _
                        & "MnoLiv2pr, " _
                        & "MnoDescr, " _
                        & "MnoLivello, " _
                        & "MnoLiv1, " _
                        & "MnoLiv2, " _
                        & "MnoLiv3" _
                        & ")VALUES(" _
                        & CLN__STD.CStrSQL(oApp.User.Nome) & ", " _
                        & "'1', " _
                        & "'04', " _
                        & "'00', " _
                        & "'Progr 2', " _
                        & "'1', " _
                        & "'00', " _
                        & "'00', " _
                        & "'00'" _
                        & ")"

                Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)
            End If

            ' The inserts go straight to the database, so this second read is needed for dttOut to
            ' include the default headers just created.
            strSQL = "SELECT * " _
                   & "FROM menuop " _
                   & "WHERE MnoLivellopr = '1' " _
                   & "AND MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                   & " AND MnoLiv2pr = '00' " _
                   & "ORDER BY MnoLiv1pr"

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Returns the items of menu nMenu, ordered by position, with each joined to its menupop entry
    ''' on the four link columns. Positions '00' and '99' are excluded, and because the join is an
    ''' inner join, items with no matching menupop row are dropped.
    ''' </summary>
    Public Overridable Function GetSubMenuDock(ByVal nMenu As Integer, ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * " _
                    & "FROM menuop " _
                    & "INNER JOIN menupop " _
                    & "ON menuop.MnoLivello = menupop.MnLivello " _
                    & "AND menuop.MnoLiv1 = menupop.MnLiv1 " _
                    & "AND menuop.MnoLiv2 = menupop.MnLiv2 " _
                    & "AND menuop.MnoLiv3 = menupop.MnLiv3 " _
                    & "WHERE MnoLivellopr = '2' " _
                    & "AND MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                    & " AND MnoLiv2pr <> '00' " _
                    & "AND MnoLiv2pr <> '99' " _
                    & "AND MnoLiv1pr = '" & Microsoft.VisualBasic.Right("00" & nMenu, 2) & "' " _
                    & "ORDER BY MnoLiv2pr"

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Returns only the menupop columns linked from the header row in slot nPrg. A header created
    ''' by GetVociMenuDock links to levels '1', '00', '00', '00', so the result is the menupop row
    ''' with those levels, or an empty table if there is none.
    ''' </summary>
    Public Overridable Function GetAvvioVeloceMenuDock(ByVal nPrg As Integer, _
                                                        ByRef dttOut As DataTable) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT menupop.* " _
                   & "FROM menuop " _
                   & "INNER JOIN menupop " _
                   & "ON menuop.MnoLivello = menupop.MnLivello " _
                   & "AND menuop.MnoLiv1 = menupop.MnLiv1 " _
                   & "AND menuop.MnoLiv2 = menupop.MnLiv2 " _
                   & "AND menuop.MnoLiv3 = menupop.MnLiv3 " _
                   & "WHERE MnoLivellopr = '1' " _
                   & "AND MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                   & " AND MnoLiv2pr = '00' " _
                   & "AND MnoLiv1pr = '" & Microsoft.VisualBasic.Right("00" & nPrg, 2) & "'"

            dttOut = OpenRecordset(strSQL, CLE__APP.DBTIPO.DBPRC)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Renames the header row of menu nMenu. Unlike AddItemMenuDock, this method does not cut the
    ''' new name to 13 characters.
    ''' </summary>
    Public Overridable Function RenameMenuDock(ByVal nMenu As Integer, _
                                                ByVal strNewName As String) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "UPDATE menuop SET " _
                   & "MnoDescr = " & CLN__STD.CStrSQL(strNewName) _
                   & " WHERE MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                   & " AND MnoLivellopr = '1' " _
                   & "AND MnoLiv2pr = '00' " _
                   & "AND MnoLiv1pr = '" & Microsoft.VisualBasic.Right("00" & nMenu, 2) & "'"

            Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

    ''' <summary>
    ''' Deletes the current user's level-2 items in menu nDeleteItem whose description equals
    ''' strDescr. If several items in that menu share the description, all of them are removed,
    ''' whatever their positions.
    ''' </summary>
    Public Overridable Function DeleteItemDock(ByVal nDeleteItem As Integer, _
                                                ByVal strDescr As String) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "DELETE FROM menuop WHERE MnoOperat = " & CLN__STD.CStrSQL(oApp.User.Nome) _
                   & " AND MnoLivellopr = '2' " _
                   & "AND MnoLiv1pr = '" & Microsoft.VisualBasic.Right("00" & nDeleteItem, 2) & "' " _
                   & "AND MnoDescr = " & CLN__STD.CStrSQL(strDescr)

            Execute(strSQL, CLE__APP.DBTIPO.DBPRC, Nothing)

            Return True
        Catch ex As Exception
            Throw New NTSException(CLN__STD.GestError(ex, Me, strSQL, oApp.InfoError, "", False))
        End Try
    End Function

End Class
