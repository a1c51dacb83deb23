' CLD__MENU behind the licence check: the password rules of CheckOperatore and SaveOperatorePwd, the menu an operator sees (LegMenu through CLE__MENU.InitVociMenu), the rights on a selection list, the conversations under SBS; CLD__BASE: what a custom hook of SetTableDefaultValueFromDB is given, and that the data dictionary of a table lets its reader and connection go.
Imports SytaVan.CLE__APP

<Collection("Db")>
Public Class CldMenuTests
    ''' <summary>
    ''' The fixture shared by the "Db" collection. xUnit runs the tests of a collection one at a
    ''' time, so each test here puts back in Finally the settings and rows that later tests would
    ''' otherwise see.
    ''' </summary>
    Private ReadOnly f As DbFixture
    Private ReadOnly c As CLD__MENU

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        ' Every query and check in this class goes through this CLD__MENU taken from the fixture.
        c = fix.Cld
    End Sub

    ''' <summary>
    ''' Runs a statement and ignores the result. It defaults to DBPRC, where the operat, regprop and
    ''' menu tables written here live; company tables pass DBAZI.
    ''' </summary>
    Private Sub Sql(ByVal strSQL As String, Optional ByVal tipoDb As DBTIPO = DBTIPO.DBPRC)
        c.Execute(strSQL, tipoDb)
    End Sub

    ''' <summary>
    ''' Wraps CheckOperatore and throws away its ByRef outputs. Only the return code is compared: 0
    ''' when the password is accepted and -1 when it is refused.
    ''' </summary>
    Private Function Controlla(ByVal strOp As String, ByVal strPwd As String) As Integer
        Dim strDb As String = "", strGruppo As String = "", nLingua As Integer, nGruppo As Integer
        Return c.CheckOperatore(strOp, strPwd, strDb, strGruppo, nLingua, "", "", nGruppo)
    End Function

    <Fact>
    Public Sub PasswordCodificateEMaiuscole()
        ' without the complex-password option the case does not count
        CleMenuSessioneTests.Operatore(c, "tscase", "Pippo")
        ' The stored password is "Pippo", yet "PIPPO" is accepted while the option is off.
        Assert.Equal(0, Controlla("tscase", "PIPPO"))
        ' Turns PwdComplessa on with flags NNN. The Finally sets it back to "0" so the other tests
        ' see the default.
        c.SaveSettingBus("OPZIONI", ".", ".", "PwdComplessa", "-1", " ", "NNN", "NNN", "NNN")
        Try
            ' With the option on, the exact case is required, so "PIPPO" fails and "Pippo" passes.
            Assert.Equal(-1, Controlla("tscase", "PIPPO"))
            Assert.Equal(0, Controlla("tscase", "Pippo"))
        Finally
            c.SaveSettingBus("OPZIONI", ".", ".", "PwdComplessa", "0", " ", "NNN", "NNN", "NNN")
        End Try
        ' a stored password longer than 80 characters is the one-way code of operator and password
        Dim strHash As String = CLN__STD.CodificaPasswordOneWay("tshash", "segreta")
        CleMenuSessioneTests.Operatore(c, "tshash", strHash)
        ' The plain password is checked against the stored one-way code and passes.
        Assert.Equal(0, Controlla("tshash", "segreta"))
        ' Giving the stored code itself as the password is refused.
        Assert.Equal(-1, Controlla("tshash", strHash))
        ' with the encoding option (BN__GESP/FRM__GESP "cri") both the check and the saving encode
        Sql("INSERT INTO regprop VALUES ('BN__GESP', 'FRM__GESP', '.', 'N', 'N', 'N', 'cri', '-1')")
        Try
            CleMenuSessioneTests.Operatore(c, "tscri", "x")
            Assert.True(c.SaveOperatorePwd("tscri", "abc", 0))
            ' The stored value is expected to be the encoded text, not "abc". The expiry is
            ' expected to be the fixed value asserted below.
            Dim r As DataRow = c.OpenRecordset("SELECT OpPasswd, OpDatscad FROM operat WHERE OpNome = 'tscri'", DBTIPO.DBPRC).Rows(0)
            Assert.Equal("bbb", r("OpPasswd"))
            Assert.Equal(New Date(2099, 12, 31), CLN__STD.NTSCDate(r("OpDatscad")).Date)
            ' The check encodes the given password before comparing, so "abc" passes. The stored
            ' encoded text, given as a password, fails.
            Assert.Equal(0, Controlla("tscri", "abc"))
            Assert.Equal(-1, Controlla("tscri", "bbb"))
        Finally
            Sql("DELETE FROM regprop WHERE rp_liv1 = 'BN__GESP'")
        End Try
    End Sub

    <Fact>
    Public Sub MenuVisibileAllOperatore()
        CleMenuSessioneTests.Operatore(c, "tsmenu", "x")
        ' The extra assignment gives tsingl language code 2, the code carried by the menulin row
        ' that renames Libero to "Free".
        CleMenuSessioneTests.Operatore(c, "tsingl", "x", "OpCodling = 2")
        ' One folder and six entries, each caught by a different filter. Both operators lose
        ' BSMEWEB (mnlungdescr 3) and BSMEMO2 (module 2, never enabled). BSMEM101 shows once its
        ' module flag is set. The accoper and accopeu rows decide BSMEGRU and BSMEOPE.
        For Each strSQL As String In {"INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnlungdescr) VALUES (1, 1, 0, 0, 'Cartella', '.', 0)",
                                      "INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnlungdescr) VALUES (2, 1, 1, 0, 'Libero', 'BSMELIB', 0)",
                                      "INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnlungdescr) VALUES (2, 1, 2, 0, 'Web', 'BSMEWEB', 3)",
                                      "INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnlungdescr) VALUES (2, 1, 3, 0, 'Modulo 2', 'BSMEMO2', 4)",
                                      "INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnlungdescr) VALUES (2, 1, 4, 0, 'Modulo 101', 'BSMEM101', 5)",
                                      "INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnlungdescr) VALUES (2, 1, 5, 0, 'Gruppo', 'BSMEGRU', 2)",
                                      "INSERT INTO menupop (mnlivello, mnliv1, mnliv2, mnliv3, mndescr, mnprogr, mnlungdescr) VALUES (2, 1, 6, 0, 'Operatore', 'BSMEOPE', 0)",
                                      "INSERT INTO menulin VALUES (2, 1, 1, 0, 2, 'Free')",
                                      "INSERT INTO accmoduli VALUES ('BSMEMO2', 2)",
                                      "INSERT INTO accmoduli VALUES ('BSMEM101', 101)",
                                      "INSERT INTO accoper VALUES (1, 'BSMEGRU', 'N')",
                                      "INSERT INTO accopeu VALUES ('tsmenu', 'BSMEOPE', 'N')",
                                      "INSERT INTO accopeu VALUES ('tsingl', 'BSMEOPE', 'S')"}
            Sql(strSQL)
        Next
        ' module 101 is the first flag of tb_modsup
        Sql("UPDATE tabinsg SET tb_modsup_1 = 'S'", DBTIPO.DBAZI)
        ' InitVociMenu takes no operator, so the lambda switches f.App.User.Nome for the call. It
        ' puts "admin" back even if the call throws, so the other tests keep running as admin.
        Dim Menu = Function(strOp As String) As String
                       Dim dtt As DataTable = Nothing
                       f.App.User.Nome = strOp
                       Try
                           Assert.True(f.Menu.InitVociMenu(dtt))
                       Finally
                           f.App.User.Nome = "admin"
                       End Try
                       ' Joins the returned rows in order as program=description. The folder row
                       ' with program '.' is not among them.
                       Return String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) r("mnprogr").ToString & "=" & r("mndescr").ToString))
                   End Function
        Try
            ' tsmenu loses BSMEGRU through the 'N' row in accoper and BSMEOPE through its own 'N'
            ' row in accopeu.
            Assert.Equal("BSMELIB=Libero BSMEM101=Modulo 101", Menu("tsmenu"))
            ' another group and language
            Sql("UPDATE operat SET OpGruppo = 2 WHERE OpNome = 'tsingl'")
            Assert.Equal("BSMELIB=Free BSMEM101=Modulo 101 BSMEGRU=Gruppo BSMEOPE=Operatore", Menu("tsingl"))
        Finally
            Sql("UPDATE tabinsg SET tb_modsup_1 = 'N'", DBTIPO.DBAZI)
        End Try
    End Sub

    ''' <summary>Rights: the selection list of an operator the user may see, not while the user's access to the company is disabled.</summary>
    <Fact>
    Public Sub ListaDiSelezioneDiUnAltroOperatore()
        ' Sets up the three rows the check combines: list 70 with tb_opnomeinc tslsel, an acccrm
        ' row giving admin visibility on tslsel, and an accdito row with opdi_abilit 'S' for
        ' admin.
        Sql("INSERT INTO tablsel (tb_codlsel, tb_opnomeinc) VALUES (70, 'tslsel')", DBTIPO.DBAZI)
        Sql("INSERT INTO acccrm (opcr_opnome, opcr_alopnome, opcr_crmvis, opcr_crmmod) VALUES ('admin', 'tslsel', 'S', 'S')", DBTIPO.DBAZI)
        Sql("INSERT INTO accdito (opdi_opnome, opdi_abilit, opdi_crmvis, opdi_crmmod) VALUES ('admin', 'S', 'S', 'S')", DBTIPO.DBAZI)
        Try
            ' The fixture user is admin, so the rights checked are admin's on DITTA1.
            Assert.True(c.CercaAccessiCrmDaTablsel("DITTA1", 70))
            ' Only opdi_abilit changes, so the False that follows comes from the company-level
            ' switch alone.
            Sql("UPDATE accdito SET opdi_abilit = 'N' WHERE opdi_opnome = 'admin'", DBTIPO.DBAZI)
            Assert.False(c.CercaAccessiCrmDaTablsel("DITTA1", 70))
        Finally
            Sql("DELETE FROM tablsel WHERE tb_codlsel = 70", DBTIPO.DBAZI)
            Sql("DELETE FROM acccrm WHERE opcr_alopnome = 'tslsel'", DBTIPO.DBAZI)
            Sql("DELETE FROM accdito WHERE opdi_opnome = 'admin'", DBTIPO.DBAZI)
        End Try
    End Sub

    ''' <summary>Messages: under SBS (CLN__STD.IsBis) every conversation of the user comes back, with its last text.</summary>
    <Fact>
    Public Sub ConversazioniDellUtenteSottoSbs()
        ' Both tables are emptied first so that only the conversation inserted here can come back.
        Sql("DELETE FROM emails", DBTIPO.DBAZI)
        Sql("DELETE FROM emaildes", DBTIPO.DBAZI)
        ' em_ogprogr 7 is the value the assert expects back in the ID column.
        Sql("INSERT INTO emails (em_id, em_tipo, em_ogprogr, em_dtorsent, em_testomsg) VALUES (1, 'S', 7, '2024-05-02 10:00:00', 'Ciao')", DBTIPO.DBAZI)
        ' The addressee row for admin, the fixture's user, makes this the user's conversation.
        Sql("INSERT INTO emaildes (emd_id, emd_riga, emd_tipodes, emd_opdest) VALUES (1, 1, 'B', 'admin')", DBTIPO.DBAZI)
        ' SBS mode is global, so the Finally switches it off before clearing the tables.
        SbsMenuTests.ImpostaBis(True)
        Try
            Dim dtt As DataTable = Nothing
            Assert.True(c.SocialGetMessaggi(dtt))
            ' A single row is expected, giving ID 7 and the last text "Ciao".
            Assert.Equal("7:Ciao", String.Join(" ", dtt.Rows.Cast(Of DataRow).Select(Function(r) r("ID").ToString & ":" & r("em_testomsg").ToString)))
        Finally
            SbsMenuTests.ImpostaBis(False)
            Sql("DELETE FROM emails", DBTIPO.DBAZI)
            Sql("DELETE FROM emaildes", DBTIPO.DBAZI)
        End Try
    End Sub

    ''' <summary>CLD__BASE: a custom hook of SetTableDefaultValueFromDB gets the DataTable name it was called with.</summary>
    <Fact>
    Public Sub HookSetTableDefaultValueFromDB()
        ' With CustomClass set, the inherited three-argument call is expected to reach the
        ' two-argument overload below, which records what it was given.
        Dim o As New HOOKBASE With {.CustomClass = True}
        Dim ds As New DataSet
        ' The DataSet stays empty; the True returned is the hook's own.
        Assert.True(o.SetTableDefaultValueFromDB("artico", "ARTICOLI", ds))
        Assert.Equal("artico ARTICOLI", o.strVisto)
    End Sub

    ''' <summary>CLD__BASE.GetTableDataDictionary: one schema row per column; the reader and the connection it opens are closed, after an error too (SQLiteConnection.Changed, on this thread).</summary>
    <Fact>
    Public Sub DizionarioDatiChiudeLettoreEConnessione()
        Dim dtt As DataTable = Nothing
        ' Holds the connections opened and not yet closed on this thread. nLettori counts readers
        ' created minus readers closed.
        Dim aperte As New HashSet(Of Object)
        Dim nLettori As Integer = 0
        Dim nThread As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim Cambio As Action(Of Object, EventArgs) = Sub(sender As Object, e As EventArgs)
                                                         ' Changed is raised for every SQLite connection in
                                                         ' the process, so events from other threads are
                                                         ' ignored.
                                                         If Threading.Thread.CurrentThread.ManagedThreadId <> nThread Then Exit Sub
                                                         ' EventType is read late-bound, so the test compiles
                                                         ' without the SQLite event types.
                                                         Select Case CallByName(e, "EventType", CallType.Get).ToString
                                                             Case "Opened" : aperte.Add(sender)
                                                             Case "Closed" : aperte.Remove(sender)
                                                             Case "NewDataReader" : nLettori += 1
                                                             Case "ClosingDataReader" : nLettori -= 1
                                                         End Select
                                                     End Sub
        ' The event is taken by reflection from the assembly loaded by file name. The Nothing
        ' target in AddEventHandler shows it is a static event.
        Dim ev As Reflection.EventInfo = Reflection.Assembly.LoadFrom("System.Data.SQLite.dll").GetType("System.Data.SQLite.SQLiteConnection").GetEvent("Changed")
        ' Binds the lambda's (Object, EventArgs) method to the event's own handler type.
        Dim h As [Delegate] = [Delegate].CreateDelegate(ev.EventHandlerType, Cambio.Target, Cambio.Method)
        ev.AddEventHandler(Nothing, h)
        Try
            ' After a successful read, both counters must be back to zero: no reader and no
            ' connection left open.
            Assert.True(c.GetTableDataDictionary("tabumis", False, dtt))
            Assert.Contains("tb_codumis", dtt.Rows.Cast(Of DataRow).Select(Function(r) r("ColumnName").ToString.ToLower))
            Assert.Equal(0, nLettori)
            Assert.Empty(aperte)
            ' A table that does not exist raises NTSException. The next line shows the connection
            ' was closed on that path too.
            Assert.Throws(Of NTSException)(Function() c.GetTableDataDictionary("nontabella", False, dtt))
            Assert.Empty(aperte)
        Finally
            ' The handler is static, so it would keep counting during later tests unless it is
            ' removed.
            ev.RemoveEventHandler(Nothing, h)
        End Try
    End Sub
End Class

' A customised data class (its name must not begin with CLD, CLE or FRM) that handles the call itself.
Public Class HOOKBASE
    Inherits CLD__BASE
    ''' <summary>
    ''' Set to the table name and the DataTable name, joined by one space.
    ''' </summary>
    Public strVisto As String = ""
    ''' <summary>
    ''' Overloads adds a two-argument form beside the inherited three-argument one. It only records
    ''' its arguments and returns True.
    ''' </summary>
    Public Overloads Function SetTableDefaultValueFromDB(ByVal strTableName As String, ByVal strDataTableName As String) As Boolean
        strVisto = strTableName & " " & strDataTableName
        Return True
    End Function
End Class
