' Helpers of the child form class: they turn a key press into the character it types, create
' another child form by name, tint a label with the current company's colour, and fill the table
' of SmartArt shortcuts. NTSNewFormModal resolves a requested form name through several
' redirections in order: a DLLMAP lookup through oMenu, then the DLLMAP.INI file, then a CHILD_
' option. Only after these does it look up and instantiate the type by reflection. The colour and
' SmartArt routines read the same option store through oMenu.GetSettingBus, either falling back to
' it or overriding built-in values. Failures in form creation and SmartArt filling go to
' CLN__STD.GestError; failures while colouring are swallowed.
Imports System
Imports System.Data
Imports System.Data.OleDb

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Imports SytaVan.Constants
Imports System.Windows.Forms
Imports DevExpress.Utils.Win
Imports DevExpress.XtraTabbedMdi
Imports DevExpress.XtraFilterEditor
Imports DevExpress.XtraEditors.Controls

Partial Public Class FRM__CHIL
    Inherits XtraForm

    ''' <summary>
    ''' Maps a key event to the character it would type, or "" for keys that type nothing. Letters
    ''' fall through to Chr(KeyValue), so they are always upper case: Keys.A (65) gives "A" even
    ''' without Shift.
    ''' </summary>
    Friend Function TrovaCarattere(ByVal e As System.Windows.Forms.KeyEventArgs) As String
        ''Ottengo il codice premuto dalla tastiera
        Dim Ch As String = ""
        If e.KeyCode = Keys.Cancel Then
            Ch = ""
        ElseIf e.KeyCode = Keys.OemOpenBrackets Then
            Ch = "'"
        ElseIf e.KeyValue = Keys.OemMinus And e.Shift = True Then
            Ch = "_"
        ElseIf e.KeyValue > 144 AndAlso e.KeyValue <> Keys.Oem5 AndAlso e.KeyCode.ToString.ToLower.IndexOf("oem") > -1 Then
            Ch = Chr(e.KeyValue - 144)
        ElseIf e.KeyCode.ToString.ToLower.IndexOf("numpad") > -1 Then
            Ch = Chr(e.KeyValue - 48)
        Else
            Select Case e.KeyValue
                Case Keys.Decimal
                    Ch = "."
                Case Keys.Add
                    Ch = "+"
                Case Keys.Subtract
                    Ch = "-"
                Case Keys.Divide
                    Ch = "/"
                Case Keys.Multiply
                    Ch = "*"
                Case Keys.ShiftKey
                    Ch = ""
                Case Keys.Oem5
                    If e.Shift Then
                        Ch = "|"
                    Else
                        Ch = "\"
                    End If
                ' Top-row digits D0 to D9 have codes 48 to 57, so without Shift Chr(KeyValue) is
                ' the digit itself; with Shift each gives the fixed symbol set here, e.g. Shift+D3
                ' gives "£" and Shift+D0 gives "=".
                Case Keys.D0
                    If e.Shift Then
                        Ch = "="
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D1
                    If e.Shift Then
                        Ch = "!"
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D2
                    If e.Shift Then
                        Ch = ControlChars.Quote
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D3
                    If e.Shift Then
                        Ch = "£"
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D4
                    If e.Shift Then
                        Ch = "$"
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D5
                    If e.Shift Then
                        Ch = "%"
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D6
                    If e.Shift Then
                        Ch = "&"
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D7
                    If e.Shift Then
                        Ch = "/"
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D8
                    If e.Shift Then
                        Ch = "("
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Keys.D9
                    If e.Shift Then
                        Ch = ")"
                    Else
                        Ch = Chr(e.KeyValue)
                    End If
                Case Else
                    Ch = Chr(e.KeyValue)
            End Select
        End If
        Return Ch
    End Function

    ''' <summary>
    ''' Creates a new child form instance from a form name, after resolving overrides, and returns
    ''' it. It returns Nothing when the type cannot be found or created, so callers must test for
    ''' Nothing, since every error is reported through GestError and not rethrown. The form is only
    ''' constructed here, not shown.
    ''' </summary>
    Public Function NTSNewFormModal(ByVal strNomeForm As String) As FRM__CHIL
        Dim myFormNew As FRM__CHIL = Nothing
        Dim strNomeDLL As String = ""
        Dim strNomeBase As String = ""
        Dim arr() As String
        Dim strLetto As String = ""
        Dim arr2() As String = Nothing
        Dim FileEsiste As Boolean = False
        Dim strFormMAP As String = ""
        ' Keeps the name as requested; it is restored in the FRK branch and is passed later to
        ' NTSIstanziaDLL_PJ.
        Dim strPathOverInMappa As String = strNomeForm
        Try
            ' The whole override lookup is skipped when this form's own assembly name starts with
            ' "BN"; strNomeDLL then stays empty and the name is used as given.
            If Not Me.GetType.Assembly.GetName.Name.Substring(0, 2).ToUpper = "BN" Then
                If Me.GetType.Name.Substring(0, 3).ToUpper <> "FRK" Then
                    ' The DLL name always gets a "BN" prefix. It comes from the assembly name with
                    ' its first two characters replaced (assembly "BSABCD" gives "BNABCD"), or,
                    ' for an FRK form, from the type name after "FRK" (type "FRKABCD" gives
                    ' "BNABCD").
                    strNomeDLL = "BN" & Me.GetType.Assembly.GetName.Name.Substring(2)
                Else
                    strNomeDLL = "BN" & Me.GetType.Name.Substring(3).ToUpper
                End If
                oMenu.TrovaFormPersDLLMAP(strNomeDLL, strNomeForm)
                ' An "FRK" name after TrovaFormPersDLLMAP sets FileEsiste, which later routes the
                ' type search through NTSIstanziaDLL_PJ instead of the local assemblies;
                ' strFormMAP keeps the FRK type name to look up there.
                If strNomeForm.StartsWith("FRK") Then
                    FileEsiste = True
                    strFormMAP = strNomeForm
                    strNomeForm = strPathOverInMappa ''può essere "bn_chilkappa¦bncrdbclikappa¦$¦<nomeform>"
                    If Me.GetType.Name.Substring(0, 3).ToUpper <> "FRK" Then
                        strNomeDLL = "BN" & Me.GetType.Assembly.GetName.Name.Substring(2)
                    Else
                        strNomeDLL = "BN" & Me.GetType.Name.Substring(3).ToUpper
                    End If
                    ' Lines are compared in upper case. Only lines whose first field is "*" are
                    ' used, and the first matching line wins. Its fourth field, without
                    ' "SYTAVAN.", becomes the form name. A matching line with fewer than four
                    ' fields throws, and the call returns Nothing.
                    If System.IO.File.Exists(oApp.ServerDir & "\Script\DLLMAP.INI") Then
                        Using oFile As System.IO.StreamReader = New System.IO.StreamReader(oApp.ServerDir & "\Script\DLLMAP.INI")
                        Dim sLine As String = ""
                        Do While Not oFile.EndOfStream
                            sLine = oFile.ReadLine.ToUpper
                            If sLine.Trim <> "" Then
                                arr2 = sLine.Split("|"c)
                                If arr2(0).Trim = "*" Then
                                    If arr2(1).Contains(".") Then '' c'è il prefisso della DLL
                                        ' A line matches either "<DLL>.<form>" exactly or the same
                                        ' DLL with the form's first three characters replaced by
                                        ' "FRM". For example, DLL "BNABCD" with form "FRKXYZ" also
                                        ' matches "BNABCD.FRMXYZ".
                                        If arr2(1).ToUpper = strNomeDLL.ToUpper & "." & strNomeForm.ToUpper Or
                                            arr2(1).ToUpper = "BN" & strNomeDLL.Substring(2).ToUpper & ".FRM" & strNomeForm.Substring(3).ToUpper Then
                                            strNomeForm = arr2(3).ToUpper.Replace("SYTAVAN.", "")
                                            Exit Do
                                        End If
                                    Else '' il nome form è scritto per intero (con il prefisso) quindi non lo posso sostituire
                                    End If
                                End If
                            End If
                        Loop
                        oFile.Close()
                        End Using
                    End If
                End If
                ' A CHILD_<DLL>.<FORM> option can still rename the form: its value is split on ";"
                ' and the second field is taken, so a value without ";" throws and the method
                ' returns Nothing. This runs after the INI step, so it sees the name the INI
                ' produced.
                strLetto = CLN__STD.NTSCStr(oMenu.GetSettingBus("OPZIONI", ".", ".", "CHILD_" & strNomeDLL & "." & strNomeForm.ToUpper, " ", " ", " "))
                If strLetto.Trim <> "" Then
                    arr = strLetto.Split(";"c)
                    strNomeForm = arr(1)
                End If
            End If
            Dim ChildType As System.Type = Nothing
            ' The search runs through this assembly and then up to four base types' assemblies,
            ' always prefixing "SytaVan.". As a last try it looks for the bare name in this
            ' assembly, for names that are already qualified. Type lookup is case-sensitive, which
            ' is why the error message warns about case.
            If Not FileEsiste Then
                ChildType = Me.GetType.Assembly.GetType("SytaVan." & strNomeForm)
                If ChildType Is Nothing Then
                    ChildType = Me.GetType.BaseType.Assembly.GetType("SytaVan." & strNomeForm)
                End If
                If ChildType Is Nothing Then
                    ChildType = Me.GetType.BaseType.BaseType.Assembly.GetType("SytaVan." & strNomeForm)
                End If
                If ChildType Is Nothing Then
                    ChildType = Me.GetType.BaseType.BaseType.BaseType.Assembly.GetType("SytaVan." & strNomeForm)
                End If
                If ChildType Is Nothing Then
                    ChildType = Me.GetType.BaseType.BaseType.BaseType.BaseType.Assembly.GetType("SytaVan." & strNomeForm)
                End If

                If ChildType Is Nothing Then
                    ChildType = Me.GetType.Assembly.GetType(strNomeForm)
                End If
            Else
                ''*** 20130201 - aggiunto ricerca per DLL senza master
                strNomeBase = Me.GetType.Assembly.GetName.Name.ToUpper.ToUpper
                ' Looks for the first assembly whose name starts with "BN" or "BO", walking from
                ' this type up through four base types. If none matches, strNomeBase ends as the
                ' fourth base type's assembly name and the condition below fails.
                If Not strNomeBase.StartsWith("BN") And Not strNomeBase.StartsWith("BO") Then
                    strNomeBase = Me.GetType.BaseType.Assembly.GetName.Name.ToUpper.ToUpper
                End If
                If Not strNomeBase.StartsWith("BN") And Not strNomeBase.StartsWith("BO") Then
                    strNomeBase = Me.GetType.BaseType.BaseType.Assembly.GetName.Name.ToUpper.ToUpper
                End If
                If Not strNomeBase.StartsWith("BN") And Not strNomeBase.StartsWith("BO") Then
                    strNomeBase = Me.GetType.BaseType.BaseType.BaseType.Assembly.GetName.Name.ToUpper.ToUpper
                End If
                If Not strNomeBase.StartsWith("BN") And Not strNomeBase.StartsWith("BO") Then
                    strNomeBase = Me.GetType.BaseType.BaseType.BaseType.BaseType.Assembly.GetName.Name.ToUpper.ToUpper
                End If
                ' The mapped DLL is loaded only when a DLL name was derived, it differs from this
                ' form's own assembly, and a BN/BO base assembly was found; otherwise ChildType
                ' stays Nothing and the not-found error follows.
                If strNomeDLL <> "" And strNomeDLL.ToUpper <> Me.GetType.Assembly.GetName.Name.ToUpper And (strNomeBase.StartsWith("BN") Or strNomeBase.StartsWith("BO")) Then
                    Dim oForm As Object = Nothing
                    ' NTSIstanziaDLL_PJ receives the DLL joined to the originally requested name;
                    ' the FRK type kept in strFormMAP is then looked up in the assembly of the
                    ' object left in oForm.
                    If CLN__STD.NTSIstanziaDLL_PJ(oApp.ServerDir, oApp.NetDir, strNomeDLL & "." & strPathOverInMappa.ToUpper, oForm, "", strNomeForm, strNomeBase) Then
                        If Not oForm Is Nothing Then
                            ChildType = oForm.GetType.Assembly.GetType(strFormMAP)
                        End If
                    End If
                End If
            End If
            If Not ChildType Is Nothing Then
                ' Activator needs a public parameterless constructor, and a type that does not
                ' derive from FRM__CHIL makes CType throw; both failures are caught like any other
                ' error.
                myFormNew = CType(Activator.CreateInstance(ChildType), FRM__CHIL)
            Else
                ' Because it is thrown inside the Try, the not-found case is reported through the
                ' same GestError call as other failures, and the method returns Nothing.
                Throw (New NTSException(oApp.Tr(Me, 129635931127988281, vbCrLf & "Nella DLL corrente '|" & Me.GetType.Assembly.GetName.Name & "|' (o in una sua ereditata, oppure in una definita nel DLLMAP.INI) non è stata trovata la Form" & vbCrLf & "'|" & "SytaVan" & "." & strNomeForm & "|'." & vbCrLf & vbCrLf & "ATTENZIONE: il nome della form è CASE-SENSITIVE")))
            End If
        Catch ex As Exception
            Dim strErrore As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
        End Try
        Return myFormNew
    End Function

    ''' <summary>
    ''' Tints lbCol with the current company's colour. The colour comes first from the tb_color
    ''' column of the company's TABANAZ record, then from the COLOR_&lt;company&gt; option; a blank
    ''' value or "*" leaves the label transparent.
    ''' </summary>
    Private Sub FRM__CHIL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim strColore As String = ""
        Dim dttParam As New DataTable
        Try
            If Not oMenu Is Nothing And Not lbCol Is Nothing Then
                ' Resetting to Transparent first means that a company without a colour, or a value
                ' that fails to parse, does not keep the previous company's colour.
                lbCol.BackColor = Color.Transparent
                oMenu.ValCodiceDb(DittaCorrente, DittaCorrente, "TABANAZ", "S", "", dttParam, "", "", "")
                If dttParam.Rows.Count > 0 Then
                    If dttParam.Columns.Contains("tb_color") Then
                        strColore = CLN__STD.NTSCStr(dttParam.Rows(0).Item("tb_color"))
                    End If
                End If
                If strColore.Trim = "" Then
                    strColore = CLN__STD.NTSCStr(oMenu.GetSettingBus("OPZIONI", ".", ".", "COLOR_" & Me.DittaCorrente.ToUpper, " ", " ", " ")).Trim
                End If

                If Not strColore = "" And Not strColore = "*" Then
                    ' The value has the form "R,G,B", e.g. "255,200,0" gives red 255, green 200,
                    ' blue 0. Fewer than three parts, or a component outside 0 to 255, throws; the
                    ' empty Catch swallows it and the label stays transparent.
                    lbCol.BackColor = Color.FromArgb(CLN__STD.NTSCInt(strColore.Split(","c)(0).Trim), CLN__STD.NTSCInt(strColore.Split(","c)(1).Trim), CLN__STD.NTSCInt(strColore.Split(","c)(2).Trim))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills dttSmartArt with shortcut entries in three fixed blocks of ten rows: CONTO at indices
    ''' 0 to 9, ARTICO at 10 to 19 and LEADS at 20 to 29. The override loops address rows by these
    ''' offsets, so each block must keep exactly ten rows. Returns True on success, or False after
    ''' reporting an error.
    ''' </summary>
    Public Overridable Function GetSmartArt() As Boolean
        GetSmartArt = False ''tutte le FRM__CHIL non supportano le espressioni esterne di SmartArt, gestite dalle FRK__CHIL
        Dim Conto As Integer
        Dim StrValLetto As String = ""
        Dim arr() As String = Nothing

        Try

            'TipoLista e TipoZoom
            'SmartArt ("Nome Smart", "Programma", "Parametri")

            dttSmartArt.Columns.Add("Type", GetType(String))
            ' The columns are added unconditionally, so dttSmartArt must start without them; a
            ' second call on the same table throws a duplicate-column error and returns False.
            dttSmartArt.Columns.Add("Name", GetType(String))
            dttSmartArt.Columns.Add("Program", GetType(String))
            dttSmartArt.Columns.Add("Param", GetType(String))
            dttSmartArt.AcceptChanges()
            ''******** riempimento generico
            'Conto
            dttSmartArt.Rows.Add("CONTO", "Stampa partitari", "BSCGPART.CLSCGPART", "") 'Stampa partitari;Stampa4-1P-Buste;FRK_STPPART
            dttSmartArt.Rows.Add("CONTO", "Stampa prima nota", "BSCGSTPN.CLSCGSTPN", "") 'Stampa prima nota;Stampa3P-Buste;FRK_STPPRN
            dttSmartArt.Rows.Add("CONTO", "Gestione scadenze aperte", "BSCGSCAD.CLSCGSCAD", "") 'Gestione scadenze aperte;;FRK_SCADENZIARIO
            dttSmartArt.Rows.Add("CONTO", "Sintesi e statistiche", "BSCGDCST.CLSCGDCST", "") 'Sintesi e statistiche;Stampa3P-Buste;FRK_STATISTICA
            dttSmartArt.Rows.Add("CONTO", "Partite aperte", "P.A", "") 'Partite aperte;;P.A;;ZOOMPARTAPERTE;Chiavi6
            dttSmartArt.Rows.Add("CONTO", "Statistiche vendite/acquisti", "BSMGSCHC.CLSMGSCHC", "") 'Statistiche vendite/acquisti;Stampa3P;FRK_ST
            dttSmartArt.Rows.Add("CONTO", "Offerte non evase", "O.O", "") 'Offerte non evase;;O.O
            dttSmartArt.Rows.Add("CONTO", "Ordini non evasi", "O.C", "") 'Ordini non evasi;;O.C;ZOOMORDINICLIENTE;Chiavi6
            dttSmartArt.Rows.Add("CONTO", "...", "", "")
            dttSmartArt.Rows.Add("CONTO", "Organizzazione", "O.P", "")
            ' Options SmartArt_Conto_1 to _10 replace rows 0 to 9 one to one, e.g.
            ' SmartArt_Conto_9 overwrites the first "..." row at index 8. Each value holds name,
            ' program and parameters separated by "§". A value with fewer than three fields
            ' throws; rows already replaced stay changed while the method returns False.
            For Conto = 1 To 10
                StrValLetto = CLN__STD.NTSCStr(oMenu.GetSettingBus("OPZIONI", ".", ".", "SmartArt_Conto_" & Conto.ToString, " ", " ", " ")).Trim
                If Not StrValLetto = "" Then
                    arr = StrValLetto.Split("§"c)
                    dttSmartArt.Rows.Item(Conto - 1).Item("Name") = arr(0)
                    dttSmartArt.Rows.Item(Conto - 1).Item("Program") = arr(1)
                    dttSmartArt.Rows.Item(Conto - 1).Item("Param") = arr(2)
                End If
            Next
            'Articolo
            dttSmartArt.Rows.Add("ARTICO", "Progressivi per magazzino", "P.M", "") 'Progressivi per magazzino;Stampa3P;FRK_ST
            dttSmartArt.Rows.Add("ARTICO", "Disponibilità scadenziata", "D.F", "") 'Disponibilità scadenziata;;D.F;ZOOMMOVIMENTADISPO;ChiaviDispo
            dttSmartArt.Rows.Add("ARTICO", "Proposte d'ordine in essere", "P.O", "") 'Proposte d'ordine in essere;;P.O
            dttSmartArt.Rows.Add("ARTICO", "Ordini/Impegni da evadere", "O.A", "")  'Ordini/Impegni da evadere;;O.A
            dttSmartArt.Rows.Add("ARTICO", "Movimenti di magazzino", "BSMGSCHE.CLSMGSCHE", "") 'Movimenti di magazzino;;BSMGSCHE.CLSMGSCHE
            dttSmartArt.Rows.Add("ARTICO", "Listini", "Z.O", "") 'Listini;;Z.O;ZOOMPARTILIST;Chiavey
            dttSmartArt.Rows.Add("ARTICO", "...", "", "")
            dttSmartArt.Rows.Add("ARTICO", "...", "", "")
            dttSmartArt.Rows.Add("ARTICO", "...", "", "")
            dttSmartArt.Rows.Add("ARTICO", "...", "", "")

            ' Same override for articles, offset by 10: SmartArt_Articolo_N writes row N+9, so N=7
            ' fills the first "..." slot at index 16.
            For Conto = 1 To 10
                StrValLetto = CLN__STD.NTSCStr(oMenu.GetSettingBus("OPZIONI", ".", ".", "SmartArt_Articolo_" & Conto.ToString, " ", " ", " ")).Trim()
                If StrValLetto <> "" Then
                    arr = StrValLetto.Split("§"c)
                    dttSmartArt.Rows.Item(Conto - 1 + 10).Item("Name") = arr(0)
                    dttSmartArt.Rows.Item(Conto - 1 + 10).Item("Program") = arr(1)
                    dttSmartArt.Rows.Item(Conto - 1 + 10).Item("Param") = arr(2)
                End If
            Next

            'Leads
            dttSmartArt.Rows.Add("LEADS", "Cronologia Attività", "BSCRCRON.CLSCRCRON", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")
            dttSmartArt.Rows.Add("LEADS", "...", "", "")

            ' Same override for leads, offset by 20: SmartArt_Leads_1 replaces "Cronologia
            ' Attività" at index 20, and _2 to _10 fill the nine free slots at 21 to 29.
            For Conto = 1 To 10
                StrValLetto = CLN__STD.NTSCStr(oMenu.GetSettingBus("OPZIONI", ".", ".", "SmartArt_Leads_" & Conto.ToString, " ", " ", " ")).Trim()
                If StrValLetto <> "" Then
                    arr = StrValLetto.Split("§"c)
                    dttSmartArt.Rows.Item(Conto - 1 + 20).Item("Name") = arr(0)
                    dttSmartArt.Rows.Item(Conto - 1 + 20).Item("Program") = arr(1)
                    dttSmartArt.Rows.Item(Conto - 1 + 20).Item("Param") = arr(2)
                End If
            Next
            ' True is set only after all three blocks are built; any failure exits with the False
            ' set at the start.
            GetSmartArt = True
        Catch ex As Exception
            Dim strErrore As String = CLN__STD.GestError(ex, Me, "", oApp.InfoError, oApp.ErrorLogFile, True)
            Exit Function
        End Try
    End Function

End Class
