' Switches the running application to a chosen company database, and optionally a ditta, then
' reloads every per-database setting the rest of the program reads from oApp and oApp.oGvar.
' SetAziendaDitta reads the database's parameter row through oCldMenu and decrypts its stored
' connection string. It parses server, UID and PWD from that string, initialises oApp's database,
' and restarts the shared-dataset cache timer. It then reads dozens of OPZIONI settings and
' finishes with version, validity and ditta checks. Hard failures return False or throw, while
' softer problems come back as a warning text in strErr beside a True result.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports SytaVan.CLN__STD

Partial Public Class CLE__MENU
#Region " Gestione Azienda/Database "

    '-------------------------------------------------------------------------------------------------------
    Public Function SetAziendaDitta(ByVal strNomeDB As String, ByVal strNomeDitta As String, _
                                    ByRef strErr As String) As Boolean
        '-------------------------------------------------------------------------------------------------------
        Dim dtsOrderTbl As New DataTable

        ' strServerName is a scratch string reused several times: the server parsed from the
        ' connection string, the last used ditta, the default cached-table list, and finally the
        ' DATABASE= value checked near the end.
        Dim strServerName As String = ""
        Dim strUID As String = ""
        Dim strPWD As String = ""
        Dim bTrusted As Boolean = False
        Dim strTmpSubDType As String = ""

        ' These defaults are overwritten by the OPZIONI reads below before SetNumeroDecimali
        ' applies them.
        Dim nTmpNumDecimPrezzo As Integer = 2
        Dim nTmpNumDecimPrezzoVal As Integer = 2
        Dim nTmpNumDecimQta As Integer = 3
        Dim nTmpNumDecimDiba As Integer = 4

        ' Kept after parsing so the SQL Server branch near the end can compare its DATABASE= value
        ' with strNomeDB.
        Dim strDbConnectString As String = ""
        Dim nMainRelease As Decimal = 0

        Dim nMainVer As Integer = 0
        Dim nReleaseVer As Integer = 0
        ' Set only when the database name actually changes; later it decides whether oCrpe is
        ' reloaded.
        Dim bAccessoLiberaEseguito As Boolean = False

#If Not DEBUG Then
        ' The Try/Catch/Finally exists only in non-DEBUG builds; in DEBUG, exceptions reach the
        ' caller unwrapped and the Finally block is not compiled.
        Try
#End If

        strErr = ""

        ' The comparison must happen before oApp.Db.Nome is overwritten, because the log message
        ' needs the old name.
        If oApp.Db.Nome <> strNomeDB Then
            bAccessoLiberaEseguito = True
            ' Skipped when no database was selected before, so the first selection is not logged
            ' as a change.
            If oApp.Db.Nome <> "" AndAlso Me.bScriviActlogL Then
                Dim strMsgLog As String = oApp.Tr(Me, 131699000962001549, "Cambio azienda da '|" & oApp.Db.Nome & "|' a '|" & strNomeDB & "|'")
                oCldMenu.ScriviActLogAccesso(oApp.Db.Nome, oApp.Ditta, strMsgLog, "LCA", Me.CpuGetPcName())
            End If
        End If

        ' LegDbParam and later calls read oApp.Db.Nome, so the new name is stored before the old
        ' connection is closed and the parameters are read.
        oApp.Db.Nome = strNomeDB
        If Not oApp.Db.dbConn Is Nothing Then oCldMenu.ChiudiDB()
        ' Returns the parameter rows for this database and the current user; no row leads to the
        ' NTSException thrown in the Else branch.
        dtsOrderTbl = Me.oCldMenu.LegDbParam(oApp.Db.Nome, oApp.User.Nome)
        If dtsOrderTbl.Rows.Count > 0 Then

            ' The stored connection string is encrypted and is decrypted here with oApp.NetDir as
            ' the second argument.
            strDbConnectString = Decrypt(dtsOrderTbl.Rows(0).Item("az_adoconnect").ToString, oApp.NetDir)
            ' This only raises a warning event and does not stop. A string like "Data Source =x"
            ' contains "DATA SOURCE " but not "DATA SOURCE=", so it still goes down the
            ' server-style branch below.
            If strDbConnectString.ToUpper.IndexOf("DATA SOURCE=") = -1 And strDbConnectString.ToUpper.IndexOf("DATA SOURCE ") > -1 Then
                Me.ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130048123598385957, "La stringa di connessione al DB inizia con 'Data Source' ma subito dopo non c'è '=': correggere la stringa di connessione in gestione azienda/database!")))
            End If


            ' Without "DATA SOURCE=" the string is treated as server-style, and server, user and
            ' password are pulled from it.
            If strDbConnectString.ToUpper.IndexOf("DATA SOURCE=") = -1 Then ' non Business2Go / SQLite
                strServerName = strDbConnectString.ToUpper
                ' The uppercase copy is used only to find the position; the substring is cut from
                ' the original so the server name keeps its case. For
                ' "Driver=x;Server=Srv1;Database=Db;" the text after "SERVER=" is
                ' "Srv1;Database=Db;", and the cut at the first ';' leaves "Srv1".
                strServerName = strDbConnectString.Substring(strServerName.IndexOf("SERVER=") + 7)
                strServerName = strServerName.Substring(0, strServerName.IndexOf(";"))
                ' Failures while extracting UID or PWD are swallowed, so those values stay as the
                ' empty strings set at the start.
                Try
                    strUID = EstraiValoreConn(strDbConnectString, ";UID=")
                    strPWD = EstraiValoreConn(strDbConnectString, ";PWD=")
                Catch ex As System.Exception
                End Try

                ' With a trusted connection both credentials become "*", and bTrusted tells
                ' InitDBAzienda which mode to use.
                If strDbConnectString.ToUpper.IndexOf("TRUSTED_CONNECTION") > -1 Then
                    strUID = "*"
                    strPWD = "*"
                End If

                bTrusted = strDbConnectString.ToUpper.IndexOf("TRUSTED_CONNECTION") > -1
                ' A blank AzSubdatatype falls back to "SQLServer7", as the comment below says.
                strTmpSubDType = dtsOrderTbl.Rows(0).Item("AzSubdatatype").ToString()
                ' se 'AzSubdatatype' = "" si tratta un Business senza SQL Server
                If strTmpSubDType.Trim = "" Then strTmpSubDType = "SQLServer7"
            Else
                ' Data Source style strings carry no separate server or credentials here and are
                ' always initialised as subtype "SQLite".
                strUID = ""
                strPWD = ""
                bTrusted = False
                strTmpSubDType = "SQLite"
            End If

            ' Every value parsed above goes to InitDBAzienda in one call; the ditta is set only
            ' after it.
            oApp.InitDBAzienda(oApp.Db.Nome, strTmpSubDType, strDbConnectString, strServerName, strUID, strPWD, bTrusted)
            ' azExt from the parameter row is the first ditta choice; an explicit strNomeDitta
            ' later overrides it.
            oApp.SetDittaCorrente(dtsOrderTbl.Rows(0).Item("azExt").ToString)

            ' When no ditta is requested, the last one used for this database is read from the
            ' "UltDitta" + database-name setting. An empty result keeps the azExt ditta.
            If strNomeDitta = "" Then
                strServerName = Me.oCldMenu.GetSettingBus("BS--MENU", "RECENT", ".", "UltDitta" & oApp.Db.Nome, "", " ", "")
                If Not strServerName = "" Then oApp.SetDittaCorrente(strServerName)
            End If

            ' Svuoto la DSTableDefaultValue per la variazione di database e\o azienda
            oApp.DSTableDefaultValue.Tables.Clear()
            ' Cached default values belong to the previous database, so all tables are removed and
            ' the removal is committed.
            oApp.DSTableDefaultValue.AcceptChanges()

            ' The old timer is stopped, unhooked and disposed before a new one may be created, so
            ' two timers never call timerDSCache_Elapsed for the same instance.
            If Not Me.timerDSCache Is Nothing Then
                Me.timerDSCache.Stop()
                RemoveHandler Me.timerDSCache.Elapsed, AddressOf Me.timerDSCache_Elapsed
                Me.timerDSCache.Dispose()
            End If
            ' Resets the date kept for the shared dataset cache, because the cache now refers to a
            ' different database.
            oApp.dtDSSharedDate = CLN__STD.NTSCDate("")

            ' Batch runs never turn on the dataset cache or its timer.
            If Not oApp.Batch Then
                ' The string setting is converted implicitly to Boolean: "0" gives False and "-1"
                ' gives True. The same pattern is used by the many Boolean settings below.
                Dim bUsaDBCache As Boolean = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "DBCache", "0", " ", "0")

                If bUsaDBCache Then
                    oApp.bDSShared = True
                    ' The default list of cached tables is passed as both defaults, so an empty or
                    ' missing DBCacheTable setting still yields this list.
                    strServerName = "tabanaz, anazmod, accdito, accditt, accditm, tabinsg, release, tabcate, tabzone, tabmaga, tabciva, ordertbl, regdir, regprop, tabumis, tabinst, anaditacs, anaditac, tabpece, tabcaum, tabpaga, tabcfam, tabcauc, caucset, tabtpbf, tabcove, tabstat, tabpeve, tabpeac, tabpecg, tabbanc, tabpecx"
                    oApp.strDSShared = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "DBCacheTable", strServerName, " ", strServerName).Trim()

                    ' Attivo il Timer per l'aggiornamento automatico della Cache
                    Me.timerDSCache = New System.Timers.Timer(20000)
                    ' A System.Timers.Timer of 20000 ms raises Elapsed every 20 seconds on a
                    ' thread-pool thread, not on the UI thread.
                    AddHandler Me.timerDSCache.Elapsed, AddressOf Me.timerDSCache_Elapsed
                    Me.timerDSCache.Start()

                    ' Se siamo in locale cancello eventuali files di dataset auto-salvati 
                    ' che sono rimasti non cancellati (magari precedenti crash di business)
                    If Not IsWebApp() Then Me.ChildCacheDeleteUnused()

                End If
            End If

            Me.LeggiOpzioniRegistroGlobali()

            ' If the field is missing the call throws, and 18 is used instead.
            Try ' lancia exception se campo non esiste
                CodartMaxLen = oCldMenu.GetCodartMaxlen()
            Catch ex As System.Exception
                CodartMaxLen = 18 ' valore di default
            End Try
            ' On 64-bit Windows the .NET printer dialog is forced; otherwise the setting decides,
            ' and its default of "-1" also means True.
            If IsWin64Bit() Then
                ' solo con Windows 64-bit non è possibile cambiare
                ' la modalità delle dialog delle stampanti
                UsePrinterDialogNet = True
            Else
                UsePrinterDialogNet = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "UsePrinterDialogNet", "-1", " ", "-1")
            End If

            ' Reperimento dati relativi alla ditta/azienda in uso
            Me.ValCodiceDb("1", "", "TABINSG", "N", "", dtsOrderTbl)
            ' The TABINSG row is read into the reused dtsOrderTbl. The flag is True only if a row
            ' exists, the column is present and its value is "S". The table is then cleared for
            ' reuse.
            oApp.oGvar.bCodificaPwdAnag = (dtsOrderTbl.Rows.Count > 0 AndAlso dtsOrderTbl.Columns.Contains("tb_codificapwdanag") AndAlso CLN__STD.NTSCStr(dtsOrderTbl.Rows(0).Item("tb_codificapwdanag")) = "S")
            dtsOrderTbl.Clear()

            ' Reperimento del numero di decimali del prezzo unitario 
            nTmpNumDecimPrezzo = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "nDecSuPrzUn", "2", " ", "2"))
            ' NTSCInt turns each string setting into an Integer; the four counts take effect
            ' together through SetNumeroDecimali below.
            nTmpNumDecimPrezzoVal = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "nDecSuPrzUnVal", "2", " ", "2"))
            nTmpNumDecimQta = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "nDecSuQta", "3", " ", "3"))
            nTmpNumDecimDiba = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "nDecSuTempiDiba", "4", " ", "4"))

            oApp.oGvar.bIgnoraLimiteNumeroMassimoDecimali = Me.GetSettingBus("OPZIONI", ".", ".", "IgnoraLimiteNumeroMassimoDecimali", "0", " ", "0")
            oApp.oGvar.bSpesePiedeIvateDocScorporo = Me.GetSettingBus("OPZIONI", ".", ".", "SpesePiedeIvateDocScorporo", "0", " ", "0")
            oApp.oGvar.bIvaSpeseIncassoDaImponibMaggiore = Me.GetSettingBus("OPZIONI", ".", ".", "SpeincaUsaMaxCodiva", "0", " ", "0")

            oApp.oGvar.bPrimaPrezzoGenerico = Me.GetSettingBus("OPZIONI", ".", ".", "PrimaPrezzoGenerico", "0", ".", "0")

            ' Called only after all four decimal settings are read, so values from the previous
            ' database never mix with the new ones.
            oApp.SetNumeroDecimali(nTmpNumDecimPrezzo, nTmpNumDecimPrezzoVal, nTmpNumDecimQta, nTmpNumDecimDiba)

            ' Any value outside 1 to 3 falls back to 1; for example 0 or 5 both become 1, while 2
            ' is kept.
            CLN__STD.SerieMaxLen = oCldMenu.GetSerieMaxLen()
            If SerieMaxLen < 1 Or SerieMaxLen > 3 Then
                SerieMaxLen = 1
            End If
            ' Defaults to "M" when the setting is missing.
            oApp.oGvar.strTipoArrotondamentoIvaEuro = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TipoArrotondamentoIvaEuro", "M", " ", "M")

            oApp.oGvar.bPromozionicomeRel10 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "Promozioni_come_Rel10", "-1", " ", "-1")

            oApp.NdecDaTabvalu = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "NdecDaTabvalu", "0", " ", "0")

            oApp.oGvar.nCostoMedioPondTipoMagaz = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CostoMedioPondTipoMagaz", "-1", " ", "-1"))
            oApp.oGvar.bCostoMedioPondNoStorico = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CostoMedioPondNoStorico", "0", " ", "0")

            '----------------------------------------------------------------------
            'Svuoto i registri globali degli sconti e carico quelli dei database
            '----------------------------------------------------------------------
            oApp.oGvar.strGestioneSconti = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GestioneSconti", "S", " ", "S")            'Usa inserimento sconti e maggiorazioni su righe e testate documenti
            oApp.oGvar.strTrattaSc1 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaSc1", "S", " ", "S")                      'Gestione sconto colonna 1 su griglia inserimento sconti
            oApp.oGvar.strTrattaSc2 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaSc2", "S", " ", "S")                      'Gestione sconto colonna 2 su griglia inserimento sconti
            oApp.oGvar.strTrattaSc3 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaSc3", "S", " ", "S")                      'Gestione sconto colonna 3 su griglia inserimento sconti
            oApp.oGvar.strTrattaSc4 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaSc4", "S", " ", "S")                      'Gestione sconto colonna 4 su griglia inserimento sconti
            oApp.oGvar.strTrattaSc5 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaSc5", "S", " ", "S")                      'Gestione sconto colonna 5 su griglia inserimento sconti
            oApp.oGvar.strTrattaSc6 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaSc6", "S", " ", "S")                      'Gestione sconto colonna 6 su griglia inserimento sconti
            ' The default "ABCDEF" has one letter for each of the six TrattaScA to TrattaScF
            ' settings read next.
            oApp.oGvar.strPriorSconti = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "PriorSconti", "ABCDEF", " ", "ABCDEF")        'Priorità di calcolo dei vari sconti
            oApp.oGvar.strTrattaScA = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaScA", "S", " ", "S")                      'Riga sconti per "Cod. Articolo"
            oApp.oGvar.strTrattaScB = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaScB", "S", " ", "S")                      'Riga sconti per "Gruppo Mercl."
            oApp.oGvar.strTrattaScC = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaScC", "S", " ", "S")                      'Riga sconti per "Ord. al cod."
            oApp.oGvar.strTrattaScD = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaScD", "S", " ", "S")                      'Riga sconti per "Rag.Gruppo Conto"
            oApp.oGvar.strTrattaScE = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaScE", "S", " ", "S")                      'Riga sconti per "Categoria cliente"
            oApp.oGvar.strTrattaScF = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaScF", "S", " ", "S")                      'Riga sconti per "Cliente".
            oApp.oGvar.strSconGenex = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "SconGenex", "N", " ", "N")                      'Legge lo sconto dall'anagrafica articolo se valorizzato e se lo sconto generico lo restituisce uguale a zero (solo EXCEL).
            oApp.oGvar.strSconSpecNoCum = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "SconSpecNoCum", "N", " ", "N")              'Salta lo sconto da Anag.articolo se esiste uno sconto specifico > in oApp.oGvar.percSc1 valorizzare con lo sconto della riga in lavorazione( solo EXCEL e BUSINESS WEB (Applica lo sconto solo dall'ultima riga sulla privilegiata)).
            oApp.oGvar.strSconClCliDaList = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "SconClCliDaList", "N", " ", "N")          'Legge lo sconto dall'anagrafica articolo se valorizzato e se maggiore dello sconto generico lo restituisce uguale a zero (solo EXCEL).
            oApp.oGvar.bProvvRelazScontiNoListino = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "ProvvRelazScontiNoListino", "0", " ", "0")          'Calcolo le provvigioni relazionandole sempre con il listino (Valore normale).
            oApp.oGvar.strGestioneProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GestioneProvv", "S", " ", "S")              'Usa inserimento provvigioni su righe e testate documenti.
            oApp.oGvar.strTrattaPrA = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaPrA", "S", " ", "S")                      'Riga sconti provvigione di livello A.
            oApp.oGvar.strTrattaPrB = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaPrB", "S", " ", "S")                      'Riga sconti provvigione di livello B.
            oApp.oGvar.strTrattaPrC = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaPrC", "S", " ", "S")                      'Riga sconti provvigione di livello C.
            oApp.oGvar.strTrattaPrD = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaPrD", "S", " ", "S")                      'Riga sconti provvigione di livello D.
            oApp.oGvar.strTrattaPrE = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaPrE", "S", " ", "S")                      'Riga sconti provvigione di livello E.
            oApp.oGvar.strTrattaPrF = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "TrattaPrF", "S", " ", "S")                      'Riga sconti provvigione di livello F.

            ' The six row flags and the two head flags that follow all default to "0", meaning
            ' False.
            oApp.oGvar.bIgnoraScontR1CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont1RigaCercaProvv", "0", " ", "0")
            oApp.oGvar.bIgnoraScontR2CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont2RigaCercaProvv", "0", " ", "0")
            oApp.oGvar.bIgnoraScontR3CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont3RigaCercaProvv", "0", " ", "0")
            oApp.oGvar.bIgnoraScontR4CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont4RigaCercaProvv", "0", " ", "0")
            oApp.oGvar.bIgnoraScontR5CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont5RigaCercaProvv", "0", " ", "0")
            oApp.oGvar.bIgnoraScontR6CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont6RigaCercaProvv", "0", " ", "0")

            oApp.oGvar.bIgnoraScontT1CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont1TestCercaProvv", "0", " ", "0")
            oApp.oGvar.bIgnoraScontT2CercaProvv = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "IgnoraScont2TestCercaProvv", "0", " ", "0")

            oApp.oGvar.bCalcImponibProvvIgnoraScont1Testa = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont1Testa", "0", " ", "0")
            oApp.oGvar.bCalcImponibProvvIgnoraScont2Testa = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont2Testa", "0", " ", "0")
            ' Unlike its neighbours, this flag defaults to "-1", meaning True.
            oApp.oGvar.bCalcImponibProvvIgnoraScontoPagam = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScontoPagam", "-1", " ", "-1")
            oApp.oGvar.bCalcImponibProvvIgnoraScont1 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont1", "0", " ", "0")
            oApp.oGvar.bCalcImponibProvvIgnoraScont2 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont2", "0", " ", "0")
            oApp.oGvar.bCalcImponibProvvIgnoraScont3 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont3", "0", " ", "0")
            oApp.oGvar.bCalcImponibProvvIgnoraScont4 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont4", "0", " ", "0")
            oApp.oGvar.bCalcImponibProvvIgnoraScont5 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont5", "0", " ", "0")
            oApp.oGvar.bCalcImponibProvvIgnoraScont6 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CalcImponibProvvIgnoraScont6", "0", " ", "0")

            oApp.oGvar.bRilevaPrezziDaContoFatt = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "RilevaPrezziDaContoFatt", "0", " ", "0")      'Rileva i prezzi da "Altra tabella prezzi-proposta"
            oApp.oGvar.bRilevaScontiDaContoFatt = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "RilevaScontiDaContoFatt", "0", " ", "0")      'Rileva gli sconti da "Altra tabella prezzi-proposta"
            oApp.oGvar.bRilevaContrattiDaContoFatt = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "RilevaContrattiDaContoFatt", "0", " ", "0") 'Rileva i contratti da "Altra tabella prezzi-proposta"

            oApp.oGvar.bOneriAccInValoriFifo = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "OneriAccInValoriFifo", "0", " ", "0")                'Somma gli "Oneri Accessori" nel calcolo dei valori FIFO/LIFO"
            oApp.oGvar.bUltSpeseInValoriFifo = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "UltSpeseInValoriFifo", "0", " ", "0")              'Somma le "ultime Spese" nel calcolo dei valori FIFO/LIFO"
            oApp.oGvar.bScPrconDerogaCliArt = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "ScontoProvvigioniconDerogheCliArt", "0", " ", "0")   'Interroga l'archivio degli sconti e delle provvigioni in alternativa ai listini"
            oApp.oGvar.bCercaPrezzoSoloPrezziDiversiDa0 = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "CercaPrezzoSoloPrezziDiversiDa0", "0", " ", "0")

            oApp.oGvar.nAutocompleteArticoSuCod = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "AutoCompleteArticoSuCod", "0", " ", "0"))
            oApp.oGvar.bAutoCompleteIgnoraCF = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "AutoCompleteIgnoraCF", "0", " ", "0")) <> 0
            ' One is subtracted from the stored value, so the default of 3 characters is kept as
            ' 2.
            oApp.oGvar.nAutocompleteNChar = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "AutocompleteNChar", "3", " ", "3")) - 1
            oApp.oGvar.bAutoCompletePrimaIniziaCon = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "AutoCompletePrimaIniziaCon", "0", " ", "0")) <> 0
            oApp.oGvar.nAutocompleteMaxRow = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "AutocompleteMaxRow", "500", " ", "500"))
            ' Under IsBis the row limit is capped: 500 or 0 become 100, while 50 is kept.
            If CLN__STD.IsBis() And (oApp.oGvar.nAutocompleteMaxRow > 100 Or oApp.oGvar.nAutocompleteMaxRow <= 0) Then
                oApp.oGvar.nAutocompleteMaxRow = 100
            End If

            oApp.oGvar.nAutocompleteAnagraSuCod = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "AutocompleteAnagraSuCod", "0", " ", "0"))

            oApp.oGvar.bMnuSecUserOld = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "MnuSecUserOld", "0", " ", "0")
            oApp.oGvar.bGestAccconf = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GestAccconf", "0", " ", "0")
            oApp.oGvar.nGestAccconfMagaz = CLN__STD.NTSCInt(Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "GestAccconfTipo", "0", " ", "0"))

            ' Stored trimmed and in uppercase; an empty setting leaves it empty.
            oApp.oGvar.strZoomScartaDescrPrefix = Me.GetSettingBus("OPZIONI", ".", ".", "ZoomScartaDescrPrefix", "", "", "").Trim().ToUpper

            ' Any non-zero value gives True, and the default "-1" is non-zero.
            oApp.oGvar.bUm4UsaMSScriptControl = CLN__STD.NTSCInt(Me.GetSettingBus("OPZIONI", ".", ".", "Um4UsaMSScriptControl", "-1", "", "-1")) <> 0

            oApp.oGvar.bDisabilitaRicercaSenzaSpaziPunti = Me.GetSettingBus("OPZIONI", ".", ".", "DisabilitaRicercaSenzaSpaziPunti", "0", " ", "0")

            ' MODIFICARE ANCHE IN CLD__MENU!
            oApp.oGvar.nMaxLunghezzaUsataArtico = Me.oCldMenu.DimensioneMassimaArticoloUsata()

            ' Defaults to 30 when the setting is missing or empty.
            oApp.oGvar.nBarcodeTimeReadChar = CLN__STD.NTSCInt(Me.GetSettingBus("OPZIONI", ".", ".", "BarcodeTimeReadChar", "30", "", "30"))

            oApp.oGvar.bNoTastiPageComeTab = Me.oCldMenu.GetSettingBus("OPZIONI", ".", ".", "NoTastiPageComeTab", "0", " ", "0")

            ' oCrpe is reloaded only when the database name changed during this call, not when the
            ' same database is selected again.
            If Not Me.oCrpe Is Nothing AndAlso bAccessoLiberaEseguito Then
                Me.oCrpe.LoadCrpe()
            End If
        Else
            ' Reached when LegDbParam returned no row; in non-DEBUG builds the Catch below wraps
            ' it in a new NTSException.
            Throw New NTSException(oApp.Tr(Me, 127791222111718750, "Database '|" & oApp.Db.Nome & "|' Non trovato nell'elenco dei database di Business oppure Utente non abilitato alla gestione dell'archivio"))
        End If

        ' An explicit ditta overrides both the azExt value and the last used ditta set above.
        If strNomeDitta <> "" Then oApp.SetDittaCorrente(strNomeDitta)

        ' With MultiKey "S" the flag comes from the TABINSG row; a missing row means False.
        If oApp.ActKey.MultiKey = "S" Then
            Dim dtsTabIn As New DataTable
            Me.ValCodiceDb("1", "", "TABINSG", "N", "", dtsTabIn)
            If dtsTabIn.Rows.Count = 0 Then
                oApp.bModuloGDPRBaseAttivo = False
            Else
                oApp.bModuloGDPRBaseAttivo = (CLN__STD.NTSCStr(dtsTabIn.Rows(0).Item("tb_modsupext_23")) = "S")
            End If
        Else
            ' Otherwise the flag is True only if the single bit 4194304 is set in the value
            ' returned for the current ditta.
            oApp.bModuloGDPRBaseAttivo = (Me.ModuliSupExtDittaDitt(oApp.Ditta) And 4194304) <> 0
        End If


        ' For SQL Server the connection test result goes into strErr, and the major version is the
        ' text before the first '.': "10.50.1600" gives 10 and passes, while "8.00.2039" gives 8
        ' and returns False.
        If oApp.Db.Tipo = "SQLServer" Then
            strErr = Me.TestConnessioneDb(False)
            oApp.Db.SQLServerVersion = Me.oCldMenu.GetSQLServerVersion(False)
            If CLN__STD.NTSCInt(oApp.Db.SQLServerVersion.Substring(0, oApp.Db.SQLServerVersion.IndexOf("."))) < 9 Then
                strErr = oApp.Tr(Me, 130537753179325885, "ATTENZIONE: |" & Me.oApp.NomeProcedura & "| può operare solo con database SQL Server di versione 2005 o superiore.")
                Return False
            End If
        End If


        ' A database that fails this check stops the switch with an error text, even though
        ' settings above were already loaded.
        If Not Me.oCldMenu.IsDbValid(False) Then
            strErr = oApp.Tr(Me, 128957550594282171, "ERRORE: il database azienda selezionato (|" & oApp.Db.Nome & "|) non è un database azienda di Business")
            Return False
        End If

        ' The release is returned through the ByRef argument and both parts are padded to two
        ' digits, so 21 and 5 give "21.05".
        nMainVer = Me.oCldMenu.GetVerDB(False, nReleaseVer)
        oApp.Db.Release = nMainVer.ToString("00") & "." & nReleaseVer.ToString("00")
        '
        Dim nMainVerAziend As Integer = 0
        Dim nReleaseVerAziend As Integer = 0
        ' The True variant fills oApp.DbAp.Release with the same "00.00" format.
        nMainVerAziend = Me.oCldMenu.GetVerDB(True, nReleaseVerAziend)
        oApp.DbAp.Release = nMainVerAziend.ToString("00") & "." & nReleaseVerAziend.ToString("00")

        If oApp.Db.Tipo = "SQLServer" Then
            strServerName = strDbConnectString
            ' Same case-insensitive cut as for the server. The name ends at the next ';' or at
            ' the end of the string.
            strServerName = EstraiValoreConn(strServerName, "DATABASE=")
            ' A different database name only produces a warning, with case ignored; under IsBis
            ' the difference is silently accepted.
            If strServerName.ToUpper <> strNomeDB.ToUpper Then
                If CLN__STD.IsBis Then
                Else
                    strErr = oApp.Tr(Me, 128941071552483165, "ATTENZIONE: il nome del database azienda selezionato (|" & strNomeDB & "|) differisce dal nome del database indicato nella stringa di connessione (|" & strServerName & "|)")
                End If
            End If
        End If

        ' DittaEsistente's result replaces the current ditta; an empty result triggers the warning
        ' below.
        oApp.SetDittaCorrente(oCldMenu.DittaEsistente(oApp.Ditta))

        ' strErr holds only the last warning set. Later checks replace earlier texts, including
        ' the connection-test result, and the function still returns True.
        If oApp.Ditta = "" Then
            strErr = oApp.Tr(Me, 127791222111562500, "Nel database non è presente nessuna ditta. Crearne una il prima possibile")
        End If

        ' The exact version check wins first; only a matching version is then checked for main
        ' version 21 with a release below 26.
        If oCldMenu.GetVerDB(False) <> oApp.BUSNET_VERSIONDB Then
            strErr = oApp.Tr(Me, 128351356650130000, "ATTENZIONE: Database |" & strNomeDB & "| non è di versione |" & _
                                                oApp.BUSNET_VERSIONDB.ToString & "|. E' consigliato non proseguire.")
        ElseIf nMainVer = 21 And nReleaseVer < 26 Then
            strErr = oApp.Tr(Me, 130407236127805243, "ATTENZIONE: Database |" & strNomeDB & "| non è di versione 21.26. E' consigliato non proseguire.")
        End If
        ' The table reused for TABINSG is cleared before GetOrderTbl fills it, and a False result
        ' stops the switch.
        dtsOrderTbl.Clear()
        If Not oCldMenu.GetOrderTbl(dtsOrderTbl) Then
            Return False
        End If
        ' The ditta table is handed to oApp only after every check, and True is returned even when
        ' strErr holds a warning.
        oApp.SetOrderTblAzienda(dtsOrderTbl)
        Return True

#If Not DEBUG Then
        Catch ex As Exception
            ' GestError turns the exception into message text for a new NTSException, so callers
            ' see one exception type.
            Throw New NTSException(GestError(ex, Me, "", oApp.InfoError))
        Finally
            ' Disposes the working table on every exit path in non-DEBUG builds, whether the
            ' function returns or throws.
            dtsOrderTbl.Dispose()
        End Try
#End If
    End Function

#End Region
End Class
