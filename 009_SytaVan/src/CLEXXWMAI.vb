' Handles the mail window's business logic: Init wires up the data layer and reads two option
' flags, and cell-edit hooks check linked CRM, offer, order, document and due-date codes as the
' user types them. Init must run first, because every later call goes through oCldWmai, which Init
' sets. BeforeColUpdate and AfterColUpdate receive each DataTable column change and pass it by
' reflection to a method named after the column. The two hooks share strPrevCelValue, so an edit
' that doesn't change a value skips both its checks and the refresh events. Results and messages
' go back to the caller through ThrowRemoteEvent, not through return values.
Imports System.Data
Imports CO = SytaVan.CLN__STD
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.IO
Imports NTSEncryption
Imports System.Net.Mail
Imports System.Collections.Generic


Partial Public Class CLEXXWMAI
    Inherits CLE__BASN

#Region " M E M B E R S "

    'Variabili utilizzate globalmente allo WebAccess
    'have to make the dataset/table used for the grid data binding the global dataset of the app
    Public dsShared As DataSet
    Public dttShared As DataTable
    Public strChildParent As String = ""
    '
    Public oCldWmai As CLDXXWMAI
    Public swOut As StreamWriter
    Public srIn As StreamReader
    '
    Public strLastError As String = ""
    '
    Public dttCid As New DataTable
    Public strIDMsgEst As String = ""
    Public strCartellaId As String = ""
    Public bModEma As Boolean
    Public bModCrm As Boolean
    Public strServer As String = ""
    ''' <summary>
    ''' Set only by BeforeColUpdate_em_codcrac: "S" when the activity row found has opcr_crmmod =
    ''' "S", "N" when no row came back in the CRM table, and "O" in the other found cases.
    ''' </summary>
    Public strCracMod As String
    Public bTieniConnessioneAperta As Boolean = False
    Public bConnessioneAperta As Boolean = False
    Public strDestA() As String
    Public strDestCc() As String
    Public strDestCcn() As String
    Public strMittGlob As String
    Public strEmailGlob As String
    '
    Public dttDati As New DataTable
    Public lIdMailOrigine As Integer = 0
    Public strIdMsgSrvOrigine As String = ""
    Public strOtherTitle As String = ""
    Public lFineThread As Integer = 0
    Public oException As New ArrayList
    Public strInfoError As New ArrayList
    Public bInThread As Boolean = False
    '
    Public lBozza As Integer = 0

    Public bSalvataggioBozze As Boolean = False
    Public bPostaInviataCcn As Boolean = False
    Public strTipo As String = "O"
    Public strAllegatiDir As String
    Public strFirmaAggiuntiva As String
    Public bSalta As Boolean = False
    Public bPrecedenzaEsterno As Boolean
    Public bLog As Boolean = False
    Public bUseTls As Boolean = False
    Public TcpClient As New System.Net.Sockets.TcpClient
    Public oTcpClient As New System.Net.Sockets.TcpClient

    Public bGeneraAttivitPreInvioEmail As Boolean = False
    Public lAttivitDaInviare As Integer = 0

    Public strImapPref As String = "$1"
    Public swOutImap As StreamWriter = Nothing
    Public srInImap As StreamReader = Nothing
    Public strImapSep As String = ""
    'in caso di invio tramite AvviaCSN.exe
    'il programma prima legge e aggiorna il database e poi 
    Public bDaInviaMailSelezionate As Boolean = False

#Region " M O D U L I "
    ''' <summary>
    ''' 2 ^ 30 - 1 is 1073741823, every one of the low 30 bits set. Together with the zeros below,
    ''' these are the fixed values the read-only Moduli properties return.
    ''' </summary>
    Private Moduli_P As Integer = 2 ^ 30 - 1, ModuliExt_P As Integer = 2 ^ 30 - 1
    Private ModuliSup_P As Integer = 2 ^ 30 - 1, ModuliSupExt_P As Integer = 0
    Private ModuliPtn_P As Integer = 0, ModuliPtnExt_P As Integer = 0

    ''' <summary>
    ''' The six properties only expose the private _P fields. Nothing in this class writes those
    ''' fields after they are set.
    ''' </summary>
    Public ReadOnly Property Moduli() As Integer
        Get
            Return Me.Moduli_P
        End Get
    End Property

    Public ReadOnly Property ModuliExt() As Integer
        Get
            Return Me.ModuliExt_P
        End Get
    End Property

    Public ReadOnly Property ModuliSup() As Integer
        Get
            Return Me.ModuliSup_P
        End Get
    End Property

    Public ReadOnly Property ModuliSupExt() As Integer
        Get
            Return Me.ModuliSupExt_P
        End Get
    End Property

    Public ReadOnly Property ModuliPtn() As Integer
        Get
            Return Me.ModuliPtn_P
        End Get
    End Property

    Public ReadOnly Property ModuliPtnExt() As Integer
        Get
            Return Me.ModuliPtnExt_P
        End Get
    End Property

#End Region

    Public bNoCodificaBase64 As Boolean = False
    'un byte per carattere (ISO-8859-1): i byte degli allegati passano per le stringhe senza cambiare
    Private Shared ReadOnly encByte As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
    Public dicInvioSMTP As New Dictionary(Of String, String)

#End Region

#Region " I N I T   C L A S S "

    ''' <summary>
    ''' Replaces the default data layer name before the base Init runs, so the base creates the
    ''' mail-specific data object. The cast that follows depends on that.
    ''' </summary>
    Public Overrides Function Init(ByRef App As CLE__APP, ByRef oScriptEngine As SytaVan.INT__SCRIPT, ByRef oCleLbmenu As Object, ByVal strTabella As String, ByVal bRemoting As Boolean, ByVal strRemoteServer As String, ByVal strRemotePort As String) As Boolean
        'Init della Base
        If strNomeDal = "BD__BASE" Then strNomeDal = "BDXXWMAI"
        MyBase.Init(App, oScriptEngine, oCleLbmenu, strTabella, bRemoting, strRemoteServer, strRemotePort)

        ' ocldBase is created by MyBase.Init, so this cast has to come after it. If the name swap
        ' above did not happen, CType throws here.
        oCldWmai = CType(Me.ocldBase, CLDXXWMAI)
        oCldWmai.Init(Me.oApp)
        ' Both option flags are read with a "0" default, so they stay False when the setting is
        ' missing.
        Me.bLog = CBool(oCldWmai.GetSettingBus("BSXXWMAI", "OPZIONI", ".", "LogClientServer", "0", ".", "0"))

        Me.bGeneraAttivitPreInvioEmail = CBool(oCldWmai.GetSettingBus("BSXXWMAI", "OPZIONI", ".", "GeneraAttivitPrimaInvioMailSeImap", "0", ".", "0"))

        Return True
    End Function

#End Region


#Region " A V V I A  F I L E "

    ''' <summary>
    ''' Does not start the file itself. It raises CALL_PROCESSSTART with the path and leaves the
    ''' launch to whoever handles the event. A missing file only produces a translated message.
    ''' </summary>
    Public Overridable Function AvviaFile(ByVal strPath As String) As Boolean
        Try
            If File.Exists(strPath) Then
                ThrowRemoteEvent(New NTSEventArgs("CALL_PROCESSSTART", strPath))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", Me.oApp.Tr(Me, 128915182256754858, "File non trovato")))
            End If
            ' Returns True even when the file was missing. False comes back only when an exception
            ' is reported as an event, because the Function then ends without a Return and gives
            ' its default value.
            Return True
        Catch excp As Exception
            ' The same error pattern appears in every method here: CO.GestErrorCallThrow decides
            ' whether the formatted error is rethrown as an NTSException or sent as a message
            ' event.
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Function

#End Region

#Region " A F T E R - B E F O R E   C E L L   U P D A T E "

    ''' <summary>
    ''' Entry point for every column change. When the proposed value equals the current one, the
    ''' column name is recorded and no specific check runs.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Try

            'controlli
            If CO.ValoriUguali(e.ProposedValue.ToString, e.Row.Item(e.Column.ColumnName).ToString) Then
                ' Marks the column as unchanged for AfterColUpdate. For example, column em_codoppo
                ' adds "EM_CODOPPO;", and AfterColUpdate removes it and returns early.
                strPrevCelValue += e.Column.ColumnName.ToUpper & ";"
                Exit Sub
            End If
            Dim oRef As System.Reflection.MethodInfo
            Dim strNomeFunz As String = ""
            ' Column names are lowercased to match the handler names. A change to EM_CODCAMP looks
            ' up BeforeColUpdate_em_codcamp. Columns with no such public method get no check.
            strNomeFunz = "BeforeColUpdate_" & e.Column.ColumnName.ToLower
            ' GetMethod with only a name finds public members. All column handlers here are Public
            ' Overridable, so a derived class can override or add them.
            oRef = Me.GetType().GetMethod(strNomeFunz)
            If Not oRef Is Nothing Then
                oRef.Invoke(Me, New Object() {sender, e})
            End If

        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs after the change is committed. It skips columns that BeforeColUpdate marked unchanged,
    ''' and otherwise notifies the grid, ends the row edit and dispatches to
    ''' AfterColUpdate_&lt;column&gt;.
    ''' </summary>
    Public Overridable Sub AfterColUpdate(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Try

            'controlli
            If strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & ";") > -1 Then
                ' Removes exactly the column name plus its ";" (for EM_CODOPPO that is 10 + 1 = 11
                ' characters), so the next real change to that column is processed.
                strPrevCelValue = strPrevCelValue.Remove(strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & ";"), e.Column.ColumnName.ToUpper.Length + 1)
                Exit Sub
            End If

            ' The payload is the table name and the column name joined by "§". The receiver has to
            ' split on that character.
            ThrowRemoteEvent(New NTSEventArgs("GRIAGG", e.Column.Table.TableName & "§" & e.Column.ColumnName))
            e.Row.EndEdit()
            e.Row.EndEdit()

            'dynamic invocation of the AfterColUpdate's functions
            Dim oRef As System.Reflection.MethodInfo
            Dim strNomeFunz As String = ""
            ' Same naming rule as BeforeColUpdate, with the prefix AfterColUpdate_.
            strNomeFunz = "AfterColUpdate_" & e.Column.ColumnName.ToLower
            oRef = Me.GetType().GetMethod(strNomeFunz)
            If Not oRef Is Nothing Then
                oRef.Invoke(Me, New Object() {sender, e})
            End If

            '(Modificati i valori della griglia allora chiedo di verificare se la ditta è modificata)
            ThrowRemoteEvent(New NTSEventArgs("CHECKCAMBIODITTA", ""))
        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub


#End Region

#Region " P E R    P A S S A G G I O    Q B E "


    ''' <summary>
    ''' Checks an opportunity code against the OPPORTUN table of the current company and shows its
    ''' description in xx_codoppo.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_codoppo(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim strRes As String = ""
        Try
            ' A proposed value that CO.NTSCInt reads as 0 means no link: the description is
            ' cleared and no lookup is made.
            If CO.NTSCInt(e.ProposedValue) = 0 Then
                e.Row("xx_codoppo") = ""
                Exit Sub
            End If
            ' strRes gets its value from ValCodiceDb and is written to xx_codoppo after this If,
            ' on success and on failure.
            If Not oCldWmai.ValCodiceDb(CO.NTSCStr(e.ProposedValue), strDittaCorrente, "OPPORTUN", "N", strRes, Nothing, "", "", "") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130473944372319939, "Codice opportunità non valido")))
                ' Setting ProposedValue back to the row's current value cancels the edit without
                ' raising an error.
                e.ProposedValue = e.Row("em_codoppo")
            End If
            e.Row("xx_codoppo") = strRes
        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Works like the em_codoppo handler, but checks campaign codes against TABCAMP and fills
    ''' xx_codcamp.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_codcamp(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim strRes As String = ""
        Try
            If CO.NTSCInt(e.ProposedValue) = 0 Then
                e.Row("xx_codcamp") = ""
                Exit Sub
            End If
            If Not oCldWmai.ValCodiceDb(CO.NTSCStr(e.ProposedValue), strDittaCorrente, "TABCAMP", "N", strRes, Nothing, "", "", "") Then
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 130474062138199244, "Codice campagna non valido")))
                e.ProposedValue = e.Row("em_codcamp")
            End If
            e.Row("xx_codcamp") = strRes
        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The value is an offer version. It is checked together with em_anno, em_serie and em_numord
    ''' of the same row, and the offer text goes into xx_offerta.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_vers(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim strOfferta As String = ""
        Try
            If CO.NTSCInt(e.ProposedValue) = 0 Then
                e.Row("xx_offerta") = ""
                Exit Sub
            End If
            If Not VerificaOfferta(CO.NTSCInt(e.Row("em_anno")), CO.NTSCStr(e.Row("em_serie")), CO.NTSCInt(e.Row("em_numord")), CO.NTSCInt(e.ProposedValue), strOfferta) Then
                ThrowRemoteEvent(New NTSEventArgs("", Me.oApp.Tr(Me, 128988790974313144, "Offerta inesistente")))
                ' When the offer is not found, the whole key is reset: year and number become "0",
                ' series becomes empty and the version becomes 0. No partial reference stays
                ' behind.
                e.Row("em_anno") = "0"
                e.Row("em_serie") = ""
                e.ProposedValue = 0
                e.Row("em_numord") = "0"
            End If
            e.Row("xx_offerta") = strOfferta
        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Checks a CRM activity for the current company. It fills xx_codcrac, copies the activity's
    ''' opportunity into em_codoppo when it has one, and sets strCracMod.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_codcrac(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim dttAtt As New DataTable, dttAttCrm As New DataTable
        Try
            If CO.NTSCInt(e.ProposedValue) = 0 Then
                e.Row("xx_codcrac") = ""
                Exit Sub
            End If
            'verifico che l'attività sia validata per il CRM dell'utente loggato
            'e faccio il controllo sulla ditta di lavoro per accertarmi che sia ammissibile
            If Not oCldWmai.CercaCract(strDittaCorrente, CO.NTSCInt(e.ProposedValue), dttAtt, dttAttCrm) Then
                ' A False from CercaCract cancels the change with no message here; only the "not
                ' found" branch below shows one.
                e.ProposedValue = e.Row("em_codcrac")
                Exit Sub
            End If

            ' dttAtt holds the activity as found in the current company and dttAttCrm holds the
            ' CRM rows. The first is checked first and the second is used only when the first is
            ' empty.
            If dttAtt.Rows.Count > 0 Then
                e.Row("xx_codcrac") = dttAtt.Rows(0).Item("ca_oggetto")
                If CO.NTSCInt(dttAtt.Rows(0).Item("ca_codoppo")) > 0 Then
                    e.Row("em_codoppo") = dttAtt.Rows(0).Item("ca_codoppo")
                End If
                ' For example, a dttAtt row with opcr_crmmod "N" and an empty dttAttCrm gives "N".
                ' The same row with rows in dttAttCrm gives "O".
                If CO.NTSCStr(dttAtt.Rows(0).Item("opcr_crmmod")) = "S" Then
                    Me.strCracMod = "S"
                Else
                    If dttAttCrm.Rows.Count = 0 Then
                        Me.strCracMod = "N"
                    Else
                        Me.strCracMod = "O"
                    End If
                End If
            Else
                'attività crm inesistente in tutte le ditte o oppure non si dispone di autorizzazione
                If dttAttCrm.Rows.Count > 0 Then
                    ' Only dttAttCrm has the activity: the description and opportunity come from
                    ' there and strCracMod is always "O".
                    e.Row("xx_codcrac") = dttAttCrm.Rows(0).Item("ca_oggetto")
                    If CO.NTSCInt(dttAttCrm.Rows(0).Item("ca_codoppo")) > 0 Then
                        e.Row("em_codoppo") = dttAttCrm.Rows(0).Item("ca_codoppo")
                    End If
                    Me.strCracMod = "O"
                Else
                    ' Both tables are empty: the message is shown and the old code is kept.
                    ThrowRemoteEvent(New NTSEventArgs("", Me.oApp.Tr(Me, 129049048453480375, "Attività inesistente o non si dispongono delle autorizzazioni necessarie per visualizzarla.")))
                    e.ProposedValue = e.Row("em_codcrac")
                    Exit Sub
                End If
            End If
        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the check from em_tipork: one set of type codes is checked as a document, another as
    ''' an order. Any other type is accepted without a check.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_numord(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim strTipo As String
        Try

            strTipo = CO.NTSCStr(e.Row.Item("em_tipork"))
            ' A failed check clears year, series and number. A failed document check puts a single
            ' space in em_serie, not an empty string.
            Select Case strTipo
                Case "A", "B", "C", "D", "E", "F", "I", "J", "K", "L", "M", "N", "P", "S", "T", "U", "Z" 'PR, PA, OR, PC, ZA, ZB, DV, DA, RI, BC, BS, AS, DT, DD, DP, KT
                    'Documento
                    If Not VerificaDocumento(CO.NTSCStr(e.Row("em_tipork")), CO.NTSCInt(e.Row("em_anno")), CO.NTSCStr(e.Row("em_serie")), CO.NTSCInt(e.ProposedValue)) Then
                        ThrowRemoteEvent(New NTSEventArgs("", Me.oApp.Tr(Me, 129043219621875000, "Documento inesistente")))
                        e.Row("em_anno") = 0
                        e.Row("em_serie") = " "
                        e.ProposedValue = 0
                    End If
                ' Order types use VerificaOrdine, but the reset on failure is the same as for
                ' documents.
                Case "#", "$", "H", "O", "Q", "R", "V", "X", "Y" 'BP, PB, ZC, ZR, ZO, DZ, DX
                    'Ordine
                    If Not VerificaOrdine(CO.NTSCStr(e.Row("em_tipork")), CO.NTSCInt(e.Row("em_anno")), CO.NTSCStr(e.Row("em_serie")), CO.NTSCInt(e.ProposedValue)) Then
                        ThrowRemoteEvent(New NTSEventArgs("", Me.oApp.Tr(Me, 129043220451718750, "Ordine inesistente")))
                        e.Row("em_anno") = 0
                        e.Row("em_serie") = " "
                        e.ProposedValue = 0
                    End If

            End Select
        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Checks a due date against year, series, number, instalment and em_numcontr. Unlike the
    ''' handlers above, it runs the check even when the proposed value is 0.
    ''' </summary>
    Public Overridable Sub BeforeColUpdate_em_numrata(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Try
            ' On failure, em_anno, em_serie, em_numord and the instalment are all cleared.
            ' em_numcontr keeps its value.
            If Not VerificaScadenza(CO.NTSCInt(e.Row("em_anno")), CO.NTSCStr(e.Row("em_serie")), CO.NTSCInt(e.Row("em_numord")), CO.NTSCInt(e.ProposedValue), CO.NTSCInt(e.Row("em_numcontr"))) Then
                ThrowRemoteEvent(New NTSEventArgs("", Me.oApp.Tr(Me, 129043864327764398, "Non esistono scadenze di questo tipo associate al mittente o ai destinatari dell'e-mail")))
                e.Row("em_anno") = 0
                e.Row("em_serie") = " "
                e.Row("em_numord") = 0
                e.ProposedValue = 0
                Exit Sub
            End If
        Catch excp As Exception
            If CO.GestErrorCallThrow() Then
                Throw New NTSException(CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False))
            Else
                ThrowRemoteEvent(New NTSEventArgs("", CO.GestError(excp, Me, "", Me.oApp.InfoError, "", False)))
            End If
        End Try
    End Sub

#End Region

End Class
