' I18N (part 006) through CLE__APP: messages (Tr, TransMsg) and form controls (TraduciControlli) read from the .int files in <server>/Script.
Imports System.IO

''' <summary>An entity of a program DLL, built on the framework's CLE__BASN.</summary>
Public Class CLEPROVA
    Inherits CLE__BASN
End Class

''' <summary>A child form of a program DLL with the controls the translator knows.</summary>
Public Class FRMPROVA
    Inherits FRM__CHIL
    Public lbNome As New NTSLabel
    Public ckAttivo As New NTSCheckBox
    Public cbTipo As New NTSComboBox
End Class

Public Class I18NTests

    ' Translation files for the tests' assembly (a program DLL), the framework (SBS) and a named program (BN__CHILD).
    Private Shared Function AppInglese(ByVal ParamArray strFile() As String) As CLE__APP
        Dim strServer As String = Path.Combine(Path.GetTempPath, "hc" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(strServer, "Script"))
        For i As Integer = 0 To strFile.Length - 1 Step 2
            File.WriteAllText(Path.Combine(strServer, "Script", strFile(i) & "_en-US.int"), strFile(i + 1))
        Next
        Dim app As CLE__APP = CleAppTests.NuovaApp(strServer, strServer)
        app.User.CodLingua = "en-US"
        Return app
    End Function

    <Fact>
    Public Sub MessaggiTradotti()
        Dim app As CLE__APP = AppInglese("SBS.Tests", "CLEPROVA.128000000000000001=Row {0} missing in {1}" & vbCrLf & "CLEPROVA.128000000000000003=128000000000000001" & vbCrLf,
                                         "SBS", "CLE__BASN.128480830865991500=Error creating the DLL:NEW_LINE" & vbCrLf,
                                         "BN__CHILD", "BN__CHILD.127947720494218750=Program {0} not licensed" & vbCrLf)
        Dim o As New CLEPROVA
        Assert.Equal("Row 5 missing in A", app.Tr(o, 128000000000000001, "Riga |5| mancante in |A|"))
        ' a key naming another key
        Assert.Equal("Row 7 missing in B", app.Tr(o, 128000000000000003, "Riga |7| mancante in |B|"))
        ' a message of the framework class the entity inherits comes from the framework's file
        Assert.Equal("Error creating the DLL:", app.Tr(o, 128480830865991500, "ERRORE in fase di istanziazione Dll:"))
        ' no translation: the text as given, without the marks of its variable parts
        Assert.Equal("Nessuna traduzione", app.Tr(o, 128000000000000009, "Nessuna |traduzione|"))
        Assert.Equal("Program BNMGARTI not licensed", app.TransMsg("BN__CHILD", 127947720494218750, "Il programma '|BNMGARTI|' non è eseguibile"))
        ' Italian reads no file
        app.User.CodLingua = "it-IT"
        Assert.Equal("Riga 5 mancante in A", app.Tr(o, 128000000000000001, "Riga |5| mancante in |A|"))
    End Sub

    <Fact>
    Public Sub ControlliDelFormTradotti()
        Dim app As CLE__APP = AppInglese("SBS.Tests", "FRMPROVA.Me=Test form" & vbCrLf & "FRMPROVA.lbNome=Name" & vbCrLf & "FRMPROVA.ckAttivo=Active" & vbCrLf &
                                         "FRMPROVA.cbTipo=TIPI" & vbCrLf & "FRMPROVA.TIPI&C=Customer" & vbCrLf)
        Using frm As New FRMPROVA
            Dim dtt As New DataTable
            dtt.Columns.Add("cod")
            dtt.Columns.Add("descr")
            dtt.Rows.Add("C", "Cliente")
            dtt.Rows.Add("F", "Fornitore")
            frm.cbTipo.DataSource = dtt
            app.TraduciControlli(frm)
            Assert.Equal("TEST FORM", frm.Text)
            Assert.Equal("Name", frm.lbNome.Text)
            Assert.Equal("Active", frm.ckAttivo.Properties.Caption)
            Assert.Equal("Customer", dtt.Rows(0)("descr"))
            Assert.Equal("Fornitore", dtt.Rows(1)("descr"))
        End Using
    End Sub

End Class
