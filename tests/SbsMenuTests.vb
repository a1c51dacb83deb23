' SBS_MENU.ProcessMessage after LOGIN (behind the licence check): a child program's form opened by UI:, its events, its closing.
Imports System.IO
Imports System.Reflection

''' <summary>
''' The session SBS_MENU.Start builds after a successful login, on DbFixture's CLE__MENU and
''' CLE__APP; the requests go to ProcessMessage as SBS_CORE passes them. The child program is
''' this assembly, copied into NetDir as BNSBSTST.DLL (RunChild loads &lt;NetDir&gt;/&lt;lib&gt;.DLL).
''' </summary>
<Collection("Db")>
Public Class SbsMenuTests
    Implements IDisposable

    Private ReadOnly f As DbFixture
    Private ReadOnly oBus As New SBS_MENU
    ' What the server pushes to the client during a modal loop (message boxes)
    Friend ReadOnly lstPush As New List(Of String)
    ' the shared session's values the login changes, put back afterwards
    Private ReadOnly strSoType As String, bNetOnly As Boolean

    Public Sub New(ByVal fix As DbFixture)
        f = fix
        ' The server is SBS.exe (CLN__STD.IsBis), here the host is the test runner.
        ImpostaBis(True)
        File.Copy(GetType(FRMSBSTST).Assembly.Location, Path.Combine(f.App.NetDir, "BNSBSTST.DLL"), True)
        ' Start's first part builds the table of open forms; without all fields it stops there.
        Dim strErr As String = ""
        Assert.False(oBus.Start("", "127.0.0.1", 8085, 7, "2017.1", "2017.1", "", "127.0.0.1", strErr))
        ' What the rest of Start (oMenu.Init, InitEx, SetAziendaDitta) leaves behind, for a WIN client
        Campo("oMenu").SetValue(oBus, f.Menu)
        Campo("oApp").SetValue(oBus, f.App)
        strSoType = f.App.SO_TYPE : bNetOnly = f.App.User.NetOnly
        f.Menu.oBusnet_IS = oBus
        f.App.oBusIS = oBus
        f.App.SO_TYPE = "WIN"
        f.App.User.NetOnly = True ' InitEx: no bsasgmat.dll in CmbDir
        f.Menu.oCld = New CLE__GESC ' no child open yet
        f.Menu.oChildModal.Clear()
        AddHandler oBus.SentToSockClient, AddressOf Client
    End Sub

    ''' <summary>The client answers a message box with a click on its OK button, anything else with nothing.</summary>
    Private Sub Client(ByRef strRequest As String, ByRef strRespond As String)
        lstPush.Add(strRequest)
        Dim nPos As Integer = strRequest.IndexOf("NAME:NTSUIMSGBOX|")
        strRespond = If(nPos < 0, "", "NTSUIMSGBOX." & strRequest.Substring(strRequest.IndexOf("ID:", nPos) + 3).Split("|"c)(0) & ".cmdOk.Click.")
    End Sub

    Private Shared Function Campo(ByVal strNome As String) As FieldInfo
        Return GetType(SBS_MENU).GetField(strNome, BindingFlags.Instance Or BindingFlags.NonPublic)
    End Function

    Friend Shared Sub ImpostaBis(ByVal bVal As Boolean)
        GetType(CLN__STD).GetField("BUSIS", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, bVal)
    End Sub

    ''' <summary>The lines of one control in a layout.</summary>
    Private Shared Function Controllo(ByVal strLayout As String, ByVal strNome As String) As String
        Dim strDa As String = strLayout.Substring(strLayout.IndexOf("NAME:" & strNome & "|"))
        Return strDa.Substring(0, strDa.IndexOf("CTRL:"))
    End Function

    Friend Function Richiesta(ByVal strReq As String) As String
        Dim strRisp As String = ""
        oBus.ProcessMessage(strReq, strRisp)
        Return strRisp
    End Function

    <Fact>
    Public Sub UIApreIlFormEInviaIlLayout()
        Dim strRisp As String = Richiesta("UI:BNSBSTST.FRMSBSTST")
        Assert.StartsWith("CTRL:FORM;PARENT:;NAME:FRMSBSTST|" & vbCrLf & "ID:1|" & vbCrLf & "MODAL:False|", strRisp)
        Assert.Contains("CTRL:TEXTBOXSTR;PARENT:IS_PNFORM;NAME:edCodice|" & vbCrLf & "LOCATION:10;80|", strRisp)
        ' VISIBLE:0 only for a control hidden itself, not for one inside a hidden panel
        Assert.Contains("VISIBLE:0|", Controllo(strRisp, "pnNote"))
        Assert.DoesNotContain("VISIBLE:0|", Controllo(strRisp, "lbNote"))
        Assert.EndsWith("§FINEFORM§", strRisp)
        ' a second instance of the same program
        Assert.StartsWith("CTRL:FORM;PARENT:;NAME:FRMSBSTST|" & vbCrLf & "ID:2|", Richiesta("UI:BNSBSTST.FRMSBSTST"))
    End Sub

    <Fact>
    Public Sub EventiDelClient()
        Richiesta("UI:BNSBSTST.FRMSBSTST")
        Dim frm As FRMSBSTST = CType(oBus.GetCurrentForm, FRMSBSTST)
        ' the text typed on the client: the value is all after the fourth dot; "ç" is no text
        Richiesta("FRMSBSTST.1.edCodice.Leave.A1.B")
        Richiesta("FRMSBSTST.1.edCodice.Leave.ç")
        Assert.Equal("A1.B", frm.edCodice.Text)
        ' a click disables the text box on the server, and the reply tells the client, once
        Assert.Equal("§FRMSBSTST.1|edCodice|ENABLED|0", Richiesta("FRMSBSTST.1.cmdBlocca.Click."))
        Assert.Equal("", Richiesta("FRMSBSTST.1.cmdBlocca.Click."))
    End Sub

    <Fact>
    Public Sub ChiusuraDelForm()
        Richiesta("UI:BNSBSTST.FRMSBSTST")
        Assert.Contains("§FRMSBSTST.1|FRMSBSTST|FORM|CLOSE|", Richiesta("FRMSBSTST.1.cmdChiudi.Click."))
        ' a closed form no longer answers
        Assert.Equal("", Richiesta("FRMSBSTST.1.cmdChiudi.Click."))
        Assert.Equal("DISCONNETTI", Richiesta("DISCONNETTI"))
    End Sub

    <Fact>
    Public Sub ProgrammaInesistente()
        Richiesta("UI:BNSBSTST.FRMSBSTST")
        ' a library not in NetDir: the open form shows the error in a message box
        Assert.Equal("", Richiesta("UI:BNNESSUN.FRMNESSUN"))
        Assert.Contains("Il file 'BNNESSUN.DLL' non è stato trovato.", String.Join("", lstPush))
        ' a class not in the library
        Dim strRisp As String = Richiesta("UI:BNSBSTST.FRMNESSUN")
        Assert.StartsWith("9|Errore in Busnet->ProcessMessage:", strRisp)
        Assert.Contains("'SytaVan.FRMNESSUN'", strRisp)
    End Sub

    <Fact>
    Public Sub ModuliNonAcquistati()
        ' the form is not sent; the module check's message is
        Assert.Equal("", Richiesta("UI:BNSBSTST.FRMSBSMOD"))
        Assert.Contains("§FRMSBSMOD.1|FRMSBSMOD|UIMODAL|", lstPush(0))
        Assert.Contains("acquistati", lstPush(0))
    End Sub

    <Fact>
    Public Sub ControlliEstesiDaUiconf()
        ' the extended controls the UICONF table adds to the form at load, by their type's name after "SytaVan."
        Dim strValori As String = "TIPO:|CAPT:|DESC:Extra|MINV:|MAXV:|LUNG:20|DECI:|NULL:True|CKON:|CKOF:|FELD:|ZOOM:|ITEM:"
        For Each strTipoNome As String In {"'SytaVan.NTSGrid', 'grExt'", "'SytaVan.NTSTextBoxStr', 'edExt'"}
            f.Cld.Execute("INSERT INTO uiconf (ui_child, ui_form, ui_ctrltype, ui_ctrlname, ui_nomprop, ui_valprop, ui_parent) VALUES ('SBS.Tests', 'FRMSBSTST', " & strTipoNome & ", 'EXT', '" & strValori & "', '')", CLE__APP.DBTIPO.DBPRC)
        Next
        Try
            Richiesta("UI:BNSBSTST.FRMSBSTST")
            Dim frm As FRMSBSTST = CType(oBus.GetCurrentForm, FRMSBSTST)
            Assert.IsType(Of NTSGrid)(frm.NTSFindControlByName(frm, "grExt"))
            Assert.IsType(Of NTSTextBoxStr)(frm.NTSFindControlByName(frm, "edExt"))
        Finally
            f.Cld.Execute("DELETE FROM uiconf", CLE__APP.DBTIPO.DBPRC)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' the forms left open (SBS_MENU.Close would also end the fixture's menu)
        For Each oRow As DataRow In CType(Campo("dttForm").GetValue(oBus), DataTable).Rows
            CType(oRow("frm"), FRM__CHIL).Dispose()
        Next
        ImpostaBis(False)
        f.App.SO_TYPE = strSoType : f.App.User.NetOnly = bNetOnly : f.App.oBusIS = Nothing : f.Menu.oBusnet_IS = Nothing
    End Sub
End Class

''' <summary>The child program of the tests: a label, a text box, two buttons, a hidden panel with a label.</summary>
Public Class FRMSBSTST
    Inherits FRM__CHIL

    Public lbCodice As New NTSLabel With {.Name = "lbCodice", .Text = "Codice", .Location = New Point(10, 10)}
    Public edCodice As New NTSTextBoxStr With {.Name = "edCodice", .Location = New Point(80, 10)}
    Public WithEvents cmdBlocca As New NTSButton With {.Name = "cmdBlocca", .Text = "Blocca", .Location = New Point(10, 40)}
    Public WithEvents cmdChiudi As New NTSButton With {.Name = "cmdChiudi", .Text = "Chiudi", .Location = New Point(100, 40)}
    Public pnNote As New NTSPanel With {.Name = "pnNote", .Location = New Point(10, 70), .Visible = False}
    Public lbNote As New NTSLabel With {.Name = "lbNote", .Text = "Note"}

    Public Overloads Function Init(ByRef Menu As CLE__MENU, ByRef Param As CLE__CLDP, Optional ByVal Ditta As String = "", Optional ByRef SharedControls As CLE__EVNT = Nothing) As Boolean
        MyBase.Init(Menu, Param, Ditta)
        Name = Me.GetType.Name
        Text = "Prova"
        pnNote.Controls.Add(lbNote)
        Controls.AddRange(New Control() {lbCodice, edCodice, cmdBlocca, cmdChiudi, pnNote})
        Return True
    End Function

    Private Sub cmdBlocca_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBlocca.Click
        edCodice.Enabled = False
    End Sub

    Private Sub cmdChiudi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChiudi.Click
        Me.Close()
    End Sub
End Class

''' <summary>A program with its module masks, none of them bought.</summary>
Public Class FRMSBSMOD
    Inherits FRMSBSTST
    Public ReadOnly Property Moduli As Integer = 0
    Public ReadOnly Property ModuliExt As Integer = 0
    Public ReadOnly Property ModuliSup As Integer = 0
    Public ReadOnly Property ModuliSupExt As Integer = 0
    Public ReadOnly Property ModuliPtn As Integer = 0
    Public ReadOnly Property ModuliPtnExt As Integer = 0
End Class
