Imports System.IO

''' <summary>SBS_CORE as the gateway runs it: a process, framed requests on its input.</summary>
Public Class SbsCoreTests

    <Fact>
    Public Sub SenzaArgomentiEsce()
        Using s As New SbsProcess(False)
            Assert.Equal(0, s.Termina())
        End Using
    End Sub

    <Fact>
    Public Sub EsceQuandoIlPadreFinisce()
        Using padre As Process = Process.Start("sleep", "4"), s As New SbsProcess(True, padre.Id)
            ' the parent is seen alive at the first checks, then gone
            Assert.Equal("", s.Richiesta("KILL"))
            padre.WaitForExit()
            Dim t As Date = Now
            Assert.Equal(1, s.Termina(20))
            Assert.True((Now - t).TotalSeconds < 5)
        End Using
    End Sub

    <Fact>
    Public Sub KillERichiesteSenzaLoginRispondonoVuoto()
        Using s As New SbsProcess
            ' a request split over two reads is put together by its length
            s.Scrivi("4.KI")
            Threading.Thread.Sleep(300)
            s.Scrivi("LL")
            Assert.Equal("", s.Leggi())
            ' and so is a character split over two reads ("1.è")
            s.P.StandardInput.BaseStream.Write(New Byte() {49, 46, 195}, 0, 3) : s.P.StandardInput.BaseStream.Flush()
            Threading.Thread.Sleep(300)
            s.P.StandardInput.BaseStream.Write(New Byte() {168}, 0, 1) : s.P.StandardInput.BaseStream.Flush()
            Assert.Equal("", s.Leggi())
            Assert.Equal("", s.Richiesta("UI:BNMGARTI.FRMMGARTI"))
            Assert.Equal("", s.Richiesta("CAMBIA_SESSIONE_GETLAYOUT"))
        End Using
    End Sub

    <Fact>
    Public Sub LoginSenzaTuttiICampi()
        Using s As New SbsProcess
            Assert.StartsWith("9|Impostare prima tutti i parametri", s.Richiesta(SbsProcess.Login("WIN-TEST", "DEMO")))
            Assert.Equal(0, s.Termina())
        End Using
    End Sub

    <Fact>
    Public Sub LoginProfiloInesistente()
        Using s As New SbsProcess
            Assert.Equal("9|Profilo 'NESSUNO.cfg' di accesso INESISTENTE", s.Richiesta(SbsProcess.Login("WIN-TEST", "NESSUNO|AZIENDA|DITTA1")))
        End Using
    End Sub

    <Fact>
    Public Sub LoginVersioneMaggioreDiversa()
        Using s As New SbsProcess
            Assert.StartsWith("9|Versione MAJOR di SBC (2016.1)", s.Richiesta(SbsProcess.Login("WIN-TEST", "DEMO|AZIENDA|DITTA1", "2016.1")))
        End Using
    End Sub

    <Fact>
    Public Sub LoginVersioneMinoreVecchia()
        Using s As New SbsProcess
            Assert.StartsWith("9|Versione di SBC (2017.0)", s.Richiesta(SbsProcess.Login("WIN-TEST", "DEMO|AZIENDA|DITTA1", "2017.0")))
        End Using
    End Sub

    <Fact>
    Public Sub LoginSulProfiloSiFermaAlControlloLicenza()
        Using s As New SbsProcess
            Dim strRisp As String = s.Richiesta(SbsProcess.Login("WIN-TEST", "DEMO|AZIENDA|DITTA1"))
            Assert.StartsWith("9|", strRisp)
            Assert.Contains("non abilitato", strRisp)
            Assert.Equal(0, s.Termina())
        End Using
    End Sub

    <Fact>
    Public Sub AggiornamentoClientEDownload()
        Dim strWin As String = DbFixture.CreaAggiornamentoClient(SbsProcess.Dir)
        File.WriteAllBytes(Path.Combine(strWin, "DATIUPGRADE.EXE"), New Byte() {65, 0, 124, 167, 66})
        Using s As New SbsProcess
            ' a newer package answers 8| before any database work, and the session goes on
            Assert.Equal("8|2017.1.0.9", s.Richiesta(SbsProcess.Login("SBC.EXE:2017.1.0.0§§§§§WIN-TEST", "DEMO|AZIENDA|DITTA1")))
            ' the download escapes the protocol's separators
            Assert.Equal("A*NTS0**NTS1**NTS2*B", s.Richiesta("GET_SBC_AGG:DEMO:DATI.EXE"))
            ' no file outside the package folder
            Assert.Equal("", s.Richiesta("GET_SBC_AGG:DEMO:../../../DEMO.cfg"))
            ' a second LOGIN in the same SBS passes the version check and reaches the profile
            Assert.Equal("9|Profilo 'NESSUNO.cfg' di accesso INESISTENTE", s.Richiesta(SbsProcess.Login("WIN-TEST", "NESSUNO|AZIENDA|DITTA1")))
        End Using
        Using s As New SbsProcess
            ' the same version gets no update: the LOGIN goes on to the licence check
            Assert.StartsWith("9|", s.Richiesta(SbsProcess.Login("SBC.EXE:2017.1.0.9§§§§§WIN-TEST", "DEMO|AZIENDA|DITTA1")))
        End Using
    End Sub
End Class
