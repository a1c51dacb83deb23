' Base for data-access classes: it holds shared state, including the active application object,
' one tracked database transaction with its flag, the highest database version required so far,
' and reusable SQL fragments. It also chooses the ADO.NET provider factory for either of two
' databases. Transaction calls must follow an order: ApriTrans opens traDb on a connection, then
' ChiudiTrans or AnnullaTrans ends that same traDb, clears the flag and resets a counter on
' oLbBase. Option Strict Off allows that late-bound access to oLbBase, which is typed as Object.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Threading

Partial Public Class CLD__BASE
    Inherits MarshalByRefObject

#Region "Proprieta'"
    Public oLbBase As Object = Nothing
    Public oScriptE As INT__SCRIPT = Nothing
    Private oApp_P As CLE__APP
    Private fQuery As System.IO.StreamWriter
    Private bInTrans As Boolean = False
    Public traDb As System.Data.Common.DbTransaction = Nothing
    ''' <summary>
    ''' Starts and ends with a space so it can sit between FROM and WHERE; header and row tables
    ''' match on company code, type, year, series and number.
    ''' </summary>
    Public strJoinTestordMovord As String = " testord INNER JOIN movord ON testord.codditt = movord.codditt AND testord.td_tipork = movord.mo_tipork " &
    "AND testord.td_anno = movord.mo_anno AND testord.td_serie = movord.mo_serie AND testord.td_numord = " &
    "movord.mo_numord "
    ''' <summary>
    ''' Same pattern as the order join, for warehouse document headers and rows.
    ''' </summary>
    Public strJoinTestmagMovmag As String = " testmag INNER JOIN movmag ON testmag.codditt = movmag.codditt AND testmag.tm_tipork = movmag.mm_tipork " &
    "AND testmag.tm_anno = movmag.mm_anno AND testmag.tm_serie = movmag.mm_serie AND testmag.tm_numdoc = " &
    "movmag.mm_numdoc "
    ''' <summary>
    ''' LEFT JOINs keep priana2 rows that have no matching lookup row; their description columns
    ''' come back null. xx_idwbs uses the task description and falls back to the WBS description
    ''' when the task one is null or empty. The quantity, value and flag columns are literals, so
    ''' every row carries those fields with fixed starting values.
    ''' </summary>
    Public strSelectPriana2 As String = "SELECT priana2.*, ac_descr1 as xx_conto, tb_descena as xx_codcena, tb_descfam as xx_codcfam, " &
    " tb_desdivi as xx_coddivi, tb_desstab as xx_codstab, tb_desvalu as xx_codvalu, " &
    " anagras.an_descr1 as xx_contocg, tb_descaca as xx_codcaca, ar_descr as xx_codart, af_descr as xx_fase, " &
    " anagrac.an_descr1 as xx_codcli, co_descr1 as xx_commeca, ac_accperi as xx_accperi, " &
    " ac_richcena as xx_richcena, ac_richcomm as xx_richcomm, ac_richcfam as xx_richcfam, " &
    " ac_richdivi as xx_richdivi, ac_richstab as xx_richstab, ac_richarti as xx_richarti, ac_richcli as xx_richcli, " &
    " CASE WHEN isnull(tsk_descr, '') = '' THEN cwb_descr ELSE tsk_descr END as xx_idwbs, " &
    " 0.0 as xx_pmqtares, 0.0 as xx_pmqtarim, 0.0 as xx_pmvalres, 0.0 as xx_pmvalrim, " &
    " 0.0 as xx_pmqtadisda, 0.0 as xx_pmvaldisda, 0.0 as xx_pmtemprim, '1' as xx_gestcost, 'N' as xx_prevgrup " &
    "  FROM priana2 LEFT JOIN anagca ON priana2.codditt = anagca.codditt AND priana2.pa2_conto = anagca.ac_conto " &
    " LEFT JOIN tabcaca ON priana2.pa2_codcaca = tabcaca.tb_codcaca " &
    " LEFT JOIN commess ON priana2.codditt = commess.codditt AND priana2.pa2_commeca = commess.co_comme " &
    " LEFT JOIN tabcena ON priana2.codditt = tabcena.codditt AND priana2.pa2_codcena = tabcena.tb_codcena " &
    " LEFT JOIN tabcfam ON priana2.codditt = tabcfam.codditt AND priana2.pa2_codcfam = tabcfam.tb_codcfam " &
    " LEFT JOIN tabdivi ON priana2.codditt = tabdivi.codditt AND priana2.pa2_coddivi = tabdivi.tb_coddivi " &
    " LEFT JOIN tabstab ON priana2.codditt = tabstab.codditt AND priana2.pa2_codstab = tabstab.tb_codstab " &
    " LEFT JOIN tabvalu ON priana2.pa2_codvalu = tabvalu.tb_codvalu " &
    " LEFT JOIN anagra as anagras ON priana2.codditt = anagras.codditt AND priana2.pa2_contocg = anagras.an_conto " &
    " LEFT JOIN anagra as anagrac ON priana2.codditt = anagrac.codditt AND priana2.pa2_codcli = anagrac.an_conto " &
    " LEFT JOIN artico ON priana2.codditt = artico.codditt AND priana2.pa2_codart = artico.ar_codart " &
    " LEFT JOIN artfasi ON priana2.codditt = artfasi.codditt AND priana2.pa2_codart = artfasi.af_codart" &
    " AND priana2.pa2_fase = artfasi.af_fase " &
    " LEFT JOIN comwbs ON priana2.codditt = comwbs.codditt AND priana2.pa2_commeca = comwbs.cwb_commeca" &
    " AND priana2.pa2_subcommeca = comwbs.cwb_subcommeca" &
    " AND priana2.pa2_idwbs = comwbs.cwb_idwbs " &
    " LEFT JOIN tasks ON priana2.codditt = tasks.codditt AND priana2.pa2_commeca = tasks.tsk_commeca" &
    " and priana2.pa2_idwbs = tasks.tsk_taskid "

    Public SET_TRANSACTION_ISOLATION_LEVEL_READ_UNCOMMITTED As Boolean = False
    Public CustomClass As Boolean = False
    Private lDbVersionNeededMajor As Int32 = 0
    Private lDbVersionNeededMinor As Int32 = 0
    Public dsPrimaryKeys As New DataSet
    ''' <summary>
    ''' Keeps the largest (major, minor) pair requested so far. With 2.5 stored, (2,3) exits because
    ''' minor 5 &gt; 3, (3,0) stores 3.0, and a later (2,9) exits because major 3 &gt; 2.
    ''' </summary>
    Public Sub SetDbVersionNeeded(lMajor As Int32, lMinor As Int32)
        If lDbVersionNeededMajor > lMajor Then Exit Sub
        If lDbVersionNeededMajor = lMajor And lDbVersionNeededMinor > lMinor Then Exit Sub
        lDbVersionNeededMajor = lMajor
        lDbVersionNeededMinor = lMinor
        Return
    End Sub


    Public ReadOnly Property DbVersionNeededMajor As Int32
        Get
            Return lDbVersionNeededMajor
        End Get
    End Property

    Public ReadOnly Property DbVersionNeededMinor As Int32
        Get
            Return lDbVersionNeededMinor
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The configured type "SQLServer" maps to the provider invariant name System.Data.SqlClient.
    ''' Any other type string is passed directly as the invariant name, and
    ''' DbProviderFactories.GetFactory throws if it is not registered. Any DBTIPO other than the two
    ''' handled returns Nothing.
    ''' </summary>
    Public Overridable Function GetFactory(ByVal tipoDb As CLE__APP.DBTIPO) As System.Data.Common.DbProviderFactory
        Select Case tipoDb
            Case CLE__APP.DBTIPO.DBAZI
                If oApp_P.Db.Tipo = "SQLServer" Then Return System.Data.Common.DbProviderFactories.GetFactory("System.Data.SqlClient")
                Return System.Data.Common.DbProviderFactories.GetFactory(oApp_P.Db.Tipo)
            Case CLE__APP.DBTIPO.DBPRC
                If oApp_P.DbAp.Tipo = "SQLServer" Then Return System.Data.Common.DbProviderFactories.GetFactory("System.Data.SqlClient")
                Return System.Data.Common.DbProviderFactories.GetFactory(oApp_P.DbAp.Tipo)
            Case Else
                Return Nothing
        End Select
    End Function

#Region "Namespace & Routines"

#Region "Transactions"
    Public ReadOnly Property IsInTrans() As Boolean
        Get
            Return bInTrans
        End Get
    End Property
    ''' <summary>
    ''' Only one transaction is tracked, so a second call replaces traDb. The flag is set only after
    ''' BeginTransaction succeeds; failures are rethrown as NTSException built by GestError.
    ''' </summary>
    Public Overridable Function ApriTrans(ByVal dbConn As System.Data.Common.DbConnection) As Boolean
        Try
            traDb = dbConn.BeginTransaction()
            bInTrans = True
            Return True
        Catch t_ex As Exception
            Throw New NTSException(CLN__STD.GestError(t_ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function
    ''' <summary>
    ''' Needs a prior ApriTrans, since it commits traDb. traDb keeps its reference after the commit.
    ''' The progressive counter on oLbBase is reset by late binding.
    ''' </summary>
    Public Overridable Function ChiudiTrans() As Boolean
        Try
            traDb.Commit()
            bInTrans = False
            oLbBase.lProgrTransActLog = 0
            Return True
        Catch t_ex As Exception
            Throw New NTSException(CLN__STD.GestError(t_ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function
    ''' <summary>
    ''' Mirrors ChiudiTrans but rolls back. After a failure here the flag stays True and the counter
    ''' is not reset.
    ''' </summary>
    Public Overridable Function AnnullaTrans() As Boolean
        Try
            traDb.Rollback()
            bInTrans = False
            oLbBase.lProgrTransActLog = 0
            Return True
        Catch t_ex As Exception
            Throw New NTSException(CLN__STD.GestError(t_ex, Me, "", oApp_P.InfoError, "", False))
        End Try
    End Function
#End Region

#Region "Applicazione attiva"
    Public ReadOnly Property oApp() As CLE__APP
        Get
            Return oApp_P
        End Get
    End Property
#End Region

#End Region

End Class
