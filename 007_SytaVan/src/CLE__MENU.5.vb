' Assembles, in one DataTable keyed on dl_nome, the table definitions that oApp.SetPrcDalConf
' loads, merging rows obtained through oCldMenu.GetDalConf with a long built-in list and an
' optional pipe-separated text file. Each definition is an eight-value row added by position, so
' every array here relies on the column order that the table receives from GetDalConf. The primary
' key, together with a Select before each add, makes the first row seen for a name the one that
' stays, so the order of the stages decides precedence. AcceptChanges follows each stage, and the
' finished table goes to SetPrcDalConf in a single call at the end.
Option Strict Off
Option Explicit On

Imports System.IO
Imports SytaVan.CLN__STD

Partial Public Class CLE__MENU

	''' <summary>
	''' Builds the list of table definitions and passes it to oApp.SetPrcDalConf. For a given name
	''' the sources are taken in this order: server rows from GetDalConf, then the built-in rows
	''' below, then lines of Script/DALCONF.INI under oApp.ServerDir. A row from an earlier source
	''' is never overwritten by a later one. Returns True on success. In the code shown a failure
	''' never returns False; it surfaces as an NTSException.
	''' </summary>
	Public Overridable Function RiempiDalConf(ByRef strError As String) As Boolean
		' Everything from the server call up to SetPrcDalConf runs inside this Try, so an
		' exception at any step, including one raised while adding a row, abandons the partly
		' built table and SetPrcDalConf is not called at all. The inner Try around the file read
		' further down is the one place where errors are absorbed and the method carries on.
		Try
			' No columns are defined here, so the dl_nome column and the column order that each
			' eight-value array below is matched against must already be in the table once
			' GetDalConf returns.
			Dim dtb As DataTable = New DataTable
			' The same dtb instance is handed to the data object and used for the rest of the
			' method; any row it holds at this point wins over a built-in or file row with the
			' same name, because later stages only add names that are still missing.
			oCldMenu.GetDalConf(dtb)

			If dtb.Rows.Count = 0 Then
			End If

			' Marks the server rows Unchanged, so from here until the next AcceptChanges the only
			' rows in the Added state are the built-in ones this method appends.
			dtb.AcceptChanges()

			' With dl_nome as key, its values must be unique and non-null, and a Rows.Add whose
			' name is already present raises a ConstraintException; the Select before every add
			' below keeps that from happening. Uniqueness and the Select filters both follow the
			' table's CaseSensitive setting, which is False for a new DataTable, so TAB and tab
			' count as the same name unless GetDalConf changes that setting.
			dtb.PrimaryKey = New DataColumn() {dtb.Columns("dl_nome")}

			' Each built-in block has this shape: look the name up and add the row only when
			' Select finds none. Example: if the server already returned a row named tab, Select
			' matches it case-insensitively, Length is 1 and this TAB row is skipped, leaving the
			' server's values in place. The same test means that when a name is written in two
			' blocks of this list, only the earlier block can ever add it.
			If dtb.[Select]("dl_nome = 'TAB'").Length = 0 Then
				' Rows.Add(Object()) fills columns by position, so each array must list its eight
				' values in the table's column order; an array with more values than the table has
				' columns raises ArgumentException, which the outer Catch turns into an
				' NTSException. The first value is the name the dl_nome filters compare against,
				' and built-in values go in exactly as written, with no change of case.
				dtb.Rows.Add(New Object() {"TAB", "tab", "S", "tb_", "tb_cod", "N", "tb_des", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANAGCA'").Length = 0 Then
				' The key field ac_conto begins with the fourth value ac_, as it does in most
				' single-field rows, but nothing in this method checks that relation, so a row
				' whose field does not start with its prefix is stored unchanged.
				dtb.Rows.Add(New Object() {"ANAGCA", "anagca", "S", "ac_", "ac_conto", "N", "ac_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANAGRA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANAGRA", "anagra", "S", "an_", "an_conto", "N", "an_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANAZIVA'").Length = 0 Then
				' The same field, ai_aanno, fills both the fifth and the seventh position; nothing
				' here requires those two positions to differ.
				dtb.Rows.Add(New Object() {"ANAZIVA", "anaziva", "S", "ai_", "ai_aanno", "N", "ai_aanno", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTICO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTICO", "artico", "S", "ar_", "ar_codart", "S", "ar_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'COMMESS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COMMESS", "commess", "S", "co_", "co_comme", "N", "co_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ESCONTI'").Length = 0 Then
				' First row whose fifth value holds several field names: three names joined by
				' semicolons, with a three-letter list in the sixth value. Both stay single
				' strings in the row; this method never splits them, so the separator and the
				' field order reach SetPrcDalConf exactly as typed.
				dtb.Rows.Add(New Object() {"ESCONTI", "esconti", "N", "es_", "es_codpco;es_conto;es_coddit", "S;N;S", "es_codpco", "D"})
			End If
			If dtb.[Select]("dl_nome = 'LEADS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"LEADS", "leads", "S", "le_", "le_codlead", "N", "le_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'LISTSEL'").Length = 0 Then
				' Four field names and four letters; the fourth name and the fourth letter sit at
				' the same index of their strings, so keep both strings in step when adding,
				' removing or reordering a field.
				dtb.Rows.Add(New Object() {"LISTSEL", "listsel", "S", "lse_", "lse_codlsel;lse_conto;lse_codlead;lse_ogprogr", "N;N;N;N", "lse_codlsel", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MASTRIC'").Length = 0 Then
				' The seventh value mst_codmast is the second key field rather than the first, so
				' the seventh position is not tied to any particular index of the field list.
				dtb.Rows.Add(New Object() {"MASTRIC", "mastric", "N", "mst_", "mst_codpcon;mst_codmast;mst_codtric", "S;N;N", "mst_codmast", "D"})
			End If
			' MOVUSAT is tested again further down with a single key field; because this block
			' runs first, a missing server row for MOVUSAT is filled with this two-field version.
			If dtb.[Select]("dl_nome = 'MOVUSAT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVUSAT", "movusat", "S", "mu_", "mu_progr;mu_codusat", "N;N", "mu_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'SCADEN'").Length = 0 Then
				' Six key fields with S at the third and sixth positions and N elsewhere; the
				' seventh value repeats the first key field, sc_conto.
				dtb.Rows.Add(New Object() {"SCADEN", "scaden", "S", "sc_", "sc_conto;sc_annpar;sc_alfpar;sc_numpar;sc_numrata;sc_integr", "N;N;S;N;N;S", "sc_conto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABANAZ'").Length = 0 Then
				' The key field codditt has no tb_ prefix even though the fourth value is tb_;
				' prefix and field names are stored independently, as in ANADITAC, ANADITACS,
				' ANADITPA and REOFFLINE further down.
				dtb.Rows.Add(New Object() {"TABANAZ", "tabanaz", "N", "tb_", "codditt", "S", "tb_azrags1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABBOTR'").Length = 0 Then
				' Seventh value and key field are the same name, tb_codbotr; TABPEAC, TABPEVE,
				' TABPEPA, TABINSG, TABPECG and others below follow the same pattern.
				dtb.Rows.Add(New Object() {"TABBOTR", "tabbotr", "N", "tb_", "tb_codbotr", "N", "tb_codbotr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCAUM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCAUM", "tabcaum", "N", "tb_", "tb_codcaum", "N", "tb_descaum", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCFAM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCFAM", "tabcfam", "S", "tb_", "tb_codcfam", "S", "tb_descfam", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABDRIV'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABDRIV", "tabdriv", "N", "tb_", "tb_coddriv", "S", "tb_desdriv", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCOVG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCOVG", "tabcovg", "N", "tb_", "tb_codcovg", "N", "tb_descovg", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABINST'").Length = 0 Then
				' The seventh value tb_denom does not follow the tb_des naming used by most tb_
				' rows; each row's seventh value is written out individually and never derived
				' from the key field.
				dtb.Rows.Add(New Object() {"TABINST", "tabinst", "S", "tb_", "tb_codinst", "N", "tb_denom", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABLING'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABLING", "tabling", "N", "tb_", "tb_codling", "N", "tb_desling", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPAGA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPAGA", "tabpaga", "N", "tb_", "tb_codpaga", "N", "tb_despaga", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPCON'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPCON", "tabpcon", "N", "tb_", "tb_codpcon", "S", "tb_despcon", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPEAC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPEAC", "tabpeac", "N", "tb_", "tb_codpeac", "N", "tb_codpeac", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPEVE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPEVE", "tabpeve", "N", "tb_", "tb_codpeve", "N", "tb_codpeve", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPORT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPORT", "tabport", "S", "tb_", "tb_codport", "S", "tb_desport", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTRIB'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTRIB", "tabtrib", "N", "tb_", "tb_codtrib", "S", "tb_destrib", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABUMIS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABUMIS", "tabumis", "S", "tb_", "tb_codumis", "S", "tb_desumis", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABVALU'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABVALU", "tabvalu", "N", "tb_", "tb_codvalu", "N", "tb_desvalu", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABZONE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABZONE", "tabzone", "S", "tb_", "tb_codzone", "N", "tb_deszone", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TBILANC'").Length = 0 Then
				' The first key field instid does not start with the prefix bi_; the same instid
				' lead-in recurs in GEGNBF, TTOLTOMO and the TT rows further down, always with N
				' as its letter.
				dtb.Rows.Add(New Object() {"TBILANC", "tbilanc", "S", "bi_", "instid;bi_sezbil;bi_riga", "N;N;N", "bi_sezbil", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ESTROMIS'").Length = 0 Then
				' The seventh value es_note is not one of the four key fields; compare SCADEN,
				' where the seventh value repeats the first key field.
				dtb.Rows.Add(New Object() {"ESTROMIS", "estromis", "S", "es_", "es_lipeanno;es_lipemese;es_lpmentri;es_origestr", "N;N;S;S", "es_note", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVUSAT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVUSAT", "movusat", "S", "mu_", "mu_progr", "N", "mu_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCOVP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCOVP", "tabcovp", "N", "tb_", "tb_codpcon;tb_codcovp", "S;N", "tb_descovp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPEPA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPEPA", "tabpepa", "N", "tb_", "tb_codpepa", "N", "tb_codpepa", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCOCE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCOCE", "tabcoce", "N", "tb_", "tb_codcoce", "N", "tb_descoce", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTPCO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTPCO", "tabtpco", "N", "tb_", "tb_codtpco", "N", "tb_destpco", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCAUC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCAUC", "tabcauc", "N", "tb_", "tb_codcauc", "N", "tb_descauc", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CAUCSET'").Length = 0 Then
				' Two key fields with the prefix cs_; the seventh value cs_desriga is a separate
				' field, not one of the keys.
				dtb.Rows.Add(New Object() {"CAUCSET", "caucset", "N", "cs_", "cs_codcauc;cs_riga", "N;N", "cs_desriga", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTRIC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTRIC", "tabtric", "N", "tb_", "tb_codtric", "N", "tb_destric", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANAGEN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANAGEN", "anagen", "N", "ag_", "ag_codanag", "N", "ag_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'COMUNI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COMUNI", "comuni", "N", "co_", "co_codcomu", "S", "co_denom", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABINSG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABINSG", "tabinsg", "N", "tb_", "tb_codinsg", "N", "tb_codinsg", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSTAT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSTAT", "tabstat", "N", "tb_", "tb_codstat", "S", "tb_desstat", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABLIPE'").Length = 0 Then
				' The seventh value tb_lipecodatti is the third of the four key fields, and the
				' letter list ends in S for tb_lpmentri.
				dtb.Rows.Add(New Object() {"TABLIPE", "tablipe", "S", "tb_", "tb_lipeanno;tb_lipemese;tb_lipecodatti;tb_lpmentri", "N;N;N;S", "tb_lipecodatti", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTRIB'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTRIB", "tabtrib", "N", "tb_", "tb_codtrib", "S", "tb_destrib", "D"})
			End If
			If dtb.[Select]("dl_nome = 'SALDIC'").Length = 0 Then
				' Seven key fields with seven letters, S only at the third position for
				' sa_segnogruppo; the seventh value sa_numbil repeats the first key field.
				dtb.Rows.Add(New Object() {"SALDIC", "saldic", "S", "sa_", "sa_numbil;sa_sezbil;sa_segnogruppo;sa_gruppo;sa_classe;sa_mastro;sa_sotcon", "N;N;S;N;N;N;N", "sa_numbil", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANAGPC'").Length = 0 Then
				' The letters N;S go with pc_conto and pc_codpcon in that order, so the character
				' field comes second here, unlike ESCONTI, where an S field comes first.
				dtb.Rows.Add(New Object() {"ANAGPC", "anagpc", "N", "pc_", "pc_conto;pc_codpcon", "N;S", "pc_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABDIRA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABDIRA", "tabdira", "N", "tb_", "tb_coddira", "N", "tb_desdira", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSMEL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSMEL", "tabsmel", "S", "tb_", "tb_codsmel;tb_numsmel", "S;N", "tb_dessmel", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCIVA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCIVA", "tabciva", "N", "tb_", "tb_codciva", "N", "tb_desciva", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANALINK'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANALINK", "analink", "S", "anl_", "anl_anconto;anl_acconto", "N;N", "anl_anconto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABRSTA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABRSTA", "tabrsta", "N", "tb_", "tb_codrsta", "N", "tb_desrsta", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABMPOR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABMPOR", "tabmpor", "N", "tb_", "tb_codmpor", "S", "tb_desmpor", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABNTRA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABNTRA", "tabntra", "N", "tb_", "tb_codntra", "N", "tb_desntra", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TARIC'").Length = 0 Then
				' First built-in row whose last value is A instead of the D most rows use. File
				' lines are upper-cased in this position, so a file entry written with a lowercase
				' a is stored as A too.
				dtb.Rows.Add(New Object() {"TARIC", "taric", "N", "ta_", "ta_codnomc", "S", "ta_desnomc", "A"})
			End If
			If dtb.[Select]("dl_nome = 'TABSEZD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSEZD", "tabsezd", "N", "tb_", "tb_codsezd", "N", "tb_dessezd", "A"})
			End If
			If dtb.[Select]("dl_nome = 'INTRAC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"INTRAC", "intrac", "S", "ik_", "ik_progr", "N", "ik_progr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'REGPROP'").Length = 0 Then
				' Seven key fields, every letter S; the seventh value rp_nomprop is also the last
				' key field.
				dtb.Rows.Add(New Object() {"REGPROP", "regprop", "N", "rp_", "rp_liv1;rp_liv2;rp_liv3;rp_idut;rp_idaz;rp_idtdoc;rp_nomprop", "S;S;S;S;S;S;S", "rp_nomprop", "A"})
			End If

			If dtb.[Select]("dl_nome = 'PARSTAG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"PARSTAG", "parstag", "N", "pz_", "pz_codform", "N", "pz_titstam", "A"})
			End If

			If dtb.[Select]("dl_nome = 'RSMRIEL'").Length = 0 Then
				' The seventh value sm_numdist is the third of four key fields, with S only for
				' the first key, sm_tipodist.
				dtb.Rows.Add(New Object() {"RSMRIEL", "rsmriel", "S", "sm_", "sm_tipodist;sm_anno;sm_numdist;sm_proriga", "S;N;N;N", "sm_numdist", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABRUAZ'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABRUAZ", "tabruaz", "N", "tb_", "tb_codruaz", "S", "tb_desruaz", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTACQ'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTACQ", "tabtacq", "N", "tb_", "tb_codtacq", "S", "tb_destacq", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ORDERTBL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ORDERTBL", "ordertbl", "N", "ot_", "ot_nometab", "S", "ot_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPECG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPECG", "tabpecg", "N", "tb_", "tb_codpecg", "N", "tb_codpecg", "D"})
			End If

			' ENAS
			If dtb.[Select]("dl_nome = 'TABENAS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABENAS", "tabenas", "N", "tb_", "tb_codenas", "N", "tb_desenas", "D"})
			End If
			' tabelle sottostanti a tabella tabling
			If dtb.[Select]("dl_nome = 'PAGALIN'").Length = 0 Then
				' The prefix tl_ is shared by PAGALIN, PORTLIN, CFAMLIN, GMERLIN and SGMELIN; only
				' the first value is keyed, so a prefix may appear in any number of rows.
				dtb.Rows.Add(New Object() {"PAGALIN", "pagalin", "N", "tl_", "tl_codpaga;tl_codling", "N;N", "tl_despaga", "D"})
			End If
			If dtb.[Select]("dl_nome = 'PORTLIN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"PORTLIN", "portlin", "S", "tl_", "tl_codport;tl_codling", "S;N", "tl_desport", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CFAMLIN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CFAMLIN", "cfamlin", "S", "tl_", "tl_codcfam;tl_codling", "S;N", "tl_descfam", "D"})
			End If
			If dtb.[Select]("dl_nome = 'GMERLIN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"GMERLIN", "gmerlin", "S", "tl_", "tl_codgmer;tl_codling", "N;N", "tl_desgmer", "D"})
			End If
			If dtb.[Select]("dl_nome = 'SGMELIN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"SGMELIN", "sgmelin", "S", "tl_", "tl_codsgme;tl_codling", "N;N", "tl_dessgme", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CONDBAN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CONDBAN", "condban", "S", "cb_", "cb_codbanc;cb_causale", "N;N", "cb_codbanc", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TASSI'").Length = 0 Then
				' D appears both inside the letter list, next to tx_dtvalid, and as the eighth
				' value; these are separate positions of the row and are stored independently.
				dtb.Rows.Add(New Object() {"TASSI", "tassi", "S", "tx_", "tx_codbanc;tx_dtvalid", "N;D", "tx_codbanc", "D"})
			End If
			If dtb.[Select]("dl_nome = 'SPETRASP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"SPETRASP", "spetrasp", "S", "st_", "st_codvett;st_codport", "N;S", "st_codvett", "D"})
			End If

			If dtb.[Select]("dl_nome = 'CAMBI'").Length = 0 Then
				' Same shape as TASSI: two key fields, the second one paired with D in the letter
				' list, and the seventh value repeating the first key field.
				dtb.Rows.Add(New Object() {"CAMBI", "cambi", "N", "wx_", "wx_codvalu;wx_dtvalid", "N;D", "wx_codvalu", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABSPCE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSPCE", "tabspce", "N", "tb_", "tb_codspce", "S", "tb_desspce", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPUCE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPUCE", "tabpuce", "N", "tb_", "tb_codpuce", "S", "tb_despuce", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANACESP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANACESP", "anacesp", "S", "ae_", "ae_codcesp", "N", "ae_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABLMUP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABLMUP", "tablmup", "N", "tb_", "tb_codlmup", "N", "tb_deslmup", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANACCEN'").Length = 0 Then
				' Eight key fields and eight letters, with S only for apc_codcfam and apc_tipor;
				' the seventh value is the first key field, apc_codcesp.
				dtb.Rows.Add(New Object() {"ANACCEN", "anaccen", "S", "apc_", "apc_codcesp;apc_contoca;apc_codcena;apc_codcfam;apc_tipor;apc_coddivi;apc_codstab;apc_codcli", "N;N;N;S;S;N;N;N", "apc_codcesp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCACD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCACD", "tabcacd", "S", "tb_", "tb_codcace", "N", "tb_codcace", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVCESP'").Length = 0 Then
				' The letter list N;D;N puts D in the middle, for me_datreg; letters follow the
				' field order, not a fixed pattern by letter.
				dtb.Rows.Add(New Object() {"MOVCESP", "movcesp", "S", "me_", "me_codcesp;me_datreg;me_riga", "N;D;N", "me_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ANAZUL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANAZUL", "anazul", "S", "ul_", "ul_coddest", "N", "ul_nomdest", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABLINGP'").Length = 0 Then
				' The second value tabling is the same as the TABLING row's, and only the first
				' value is keyed, so two names may share a second value without conflict; this row
				' differs from TABLING only in its last value, A instead of D.
				dtb.Rows.Add(New Object() {"TABLINGP", "tabling", "N", "tb_", "tb_codling", "N", "tb_desling", "A"})
			End If
			If dtb.[Select]("dl_nome = 'ABI'").Length = 0 Then
				' The mixed case of Abi, AbiAbi and AbiBanc is kept because built-in arrays go in
				' as written; the same definition read from DALCONF.INI would be stored as abi,
				' abiabi and abibanc, since the file loop lowercases positions 1, 3, 4 and 6.
				dtb.Rows.Add(New Object() {"ABI", "abi", "N", "Abi", "AbiAbi", "N", "AbiBanc", "A"})
			End If
			If dtb.[Select]("dl_nome = 'TABVARI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABVARI", "tabvari", "S", "tb_", "tb_codvari", "S", "tb_desvari", "D"})
			End If
			If dtb.[Select]("dl_nome = 'VALVARI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"VALVARI", "valvari", "S", "vv_", "vv_codvari;vv_valvari", "S;S", "vv_desvvar", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ABICAB'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ABICAB", "abicab", "N", "", "AbcAbi;AbcCab", "N;N", "AbcBanc", "A"})
			End If

			If dtb.[Select]("dl_nome = 'PREIMOD'").Length = 0 Then
				' The seventh value pr_pathmod is not a key field; the prefix pr_ is also used by
				' PROCED and CONFPROC, and prefixes carry no uniqueness rule.
				dtb.Rows.Add(New Object() {"PREIMOD", "preimod", "S", "pr_", "pr_codtpmo;pr_codling;pr_nsollec", "N;N;N", "pr_pathmod", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CAMTIPA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CAMTIPA", "camtipa", "S", "ct_", "ct_codtipa;ct_ncampo", "N;N", "ct_descamp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'COMTIPA'").Length = 0 Then
				' A pair of rows recurring in this list: the CAM row has two key fields (code and
				' ct_ncampo) and the COM row three (code, vt_ncampo and vt_item), both with all-N
				' letters; CAMTCON/COMTCON, CAMTTAS/COMTTAS and CAMPQUA/COMPQUA repeat the shape.
				dtb.Rows.Add(New Object() {"COMTIPA", "comtipa", "S", "vt_", "vt_codtipa;vt_ncampo;vt_item", "N;N;N", "vt_desval", "D"})
			End If

			'tabelle di una mia personalizzazione su calendario
			If dtb.[Select]("dl_nome = 'CALOP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CALOP", "calop", "S", "tb_", "tb_codcal;tb_anno", "N;N", "tb_descal", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CALEND'").Length = 0 Then
				' Four key fields, all N; the seventh value ca_codcal repeats the first key field.
				dtb.Rows.Add(New Object() {"CALEND", "calend", "S", "ca_", "ca_codcal;ca_mese;ca_giorno;ca_anno", "N;N;N;N", "ca_codcal", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABCAUS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCAUS", "tabcaus", "N", "tb_", "tb_codcaus;tb_anno", "N;N", "tb_descaus", "D"})
			End If

			'riesami
			If dtb.[Select]("dl_nome = 'LISTSAR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"LISTSAR", "listsar", "S", "lsa_", "lsa_codlsar;lsa_riga", "N;N", "lsa_note", "D"})
			End If

			' tabelle di una mia personalizzazione su prodotti e processi
			If dtb.[Select]("dl_nome = 'ARTPROX'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTPROX", "artprox", "S", "apx_", "apx_codart;apx_fase", "S;N", "apx_codart", "D"})
			End If

			If dtb.[Select]("dl_nome = 'D7PERCIP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"D7PERCIP", "d7percip", "S", "pe_", "pe_7codperc", "N", "pe_7codperc", "D"})
			End If
			If dtb.[Select]("dl_nome = 'SUBCOMM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"SUBCOMM", "subcomm", "S", "sco_", "sco_subcommeca;sco_commeca", "S;N", "sco_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ARTDEFX'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTDEFX", "artdefx", "S", "adx_", "adx_codart;adx_fase", "S;N", "adx_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTDEF'").Length = 0 Then
				' Three key fields with S;N;N; ARTPRO below has the same shape with the ap_
				' prefix.
				dtb.Rows.Add(New Object() {"ARTDEF", "artdef", "S", "ad_", "ad_codart;ad_magaz;ad_fase", "S;N;N", "ad_codart", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ARTPRO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTPRO", "artpro", "S", "ap_", "ap_codart;ap_magaz;ap_fase", "S;N;N", "ap_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'DISTBAS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"DISTBAS", "distbas", "S", "db_", "db_coddb", "S", "db_coddb", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ARTLIF'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTLIF", "artlif", "S", "al_", "al_codart;al_anno;al_fase", "S;N;N", "al_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTFASI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTFASI", "artfasi", "S", "af_", "af_codart;af_fase", "S;N", "af_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTPROM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTPROM", "artprom", "S", "apr_", "apr_codart;apr_codtpro", "S;N", "apr_codtpro", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ARTACCE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTACCE", "artacce", "S", "apa_", "apa_codart;apa_codartas", "S;S", "apa_codartas", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ARTCONA'").Length = 0 Then
				' ARTCONA and ARTKIT share the prefix ak_, the key fields ak_codart;ak_riga, the
				' letters and the seventh value; they differ only in the first two values.
				dtb.Rows.Add(New Object() {"ARTCONA", "artcona", "S", "ak_", "ak_codart;ak_riga", "S;N", "ak_desfigli", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTMAGA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTMAGA", "artmaga", "S", "am_", "am_codart;am_codmaga;am_fase", "S;N;N", "am_codmaga", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTKIT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTKIT", "artkit", "S", "ak_", "ak_codart;ak_riga", "S;N", "ak_desfigli", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ARTFASI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTFASI", "artfasi", "S", "af_", "af_codart;af_fase", "S;N", "af_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'LOTCDEF'").Length = 0 Then
				' Six key fields with S at the ends and N between; LOTCPRO below has the same
				' layout with the lp_ prefix.
				dtb.Rows.Add(New Object() {"LOTCDEF", "lotcdef", "S", "ld_", "ld_codart;ld_magaz;ld_commeca;ld_lotto;ld_fase;ld_ubicaz", "S;N;N;N;N;S", "ld_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'LOTCPRO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"LOTCPRO", "lotcpro", "S", "lp_", "lp_codart;lp_magaz;lp_commeca;lp_lotto;lp_fase;lp_ubicaz", "S;N;N;N;N;S", "lp_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTVAL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTVAL", "artval", "S", "ax_", "ax_codart;ax_codvalu", "S;N", "ax_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CODARFO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CODARFO", "codarfo", "S", "caf_", "caf_conto;caf_codart", "N;S", "caf_desnote", "D"})
			End If
			If dtb.[Select]("dl_nome = 'BARCODE'").Length = 0 Then
				' The seventh value bc_codart is not the key field bc_code; rows may put any field
				' in the seventh position.
				dtb.Rows.Add(New Object() {"BARCODE", "barcode", "S", "bc_", "bc_code", "S", "bc_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'VALARTI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"VALARTI", "valarti", "S", "alv_", "alv_codart;alv_ncampo;alv_index", "S;N;N", "alv_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANACENT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANACENT", "anacent", "S", "anc_", "anc_conto;anc_contoca;anc_codcena;anc_codcfam", "N;N;N;S", "anc_contoca", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTROOT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTROOT", "artroot", "S", "arr_", "arr_codroot", "S", "arr_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ALLOLE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ALLOLE", "allole", "S", "ao_", "ao_progress", "N", "ao_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANACACE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANACACE", "anacace", "S", "acc_", "acc_conto;acc_codcena;acc_codcfam", "N;N;S", "acc_perc", "D"})
			End If
			If dtb.[Select]("dl_nome = 'OPERAT'").Length = 0 Then
				' The prefix op has no trailing underscore, and opnome does not start with op_;
				' built-in values are stored exactly as typed, with no separator added.
				dtb.Rows.Add(New Object() {"OPERAT", "operat", "N", "op", "opnome", "S", "opazienda", "A"})
			End If
			If dtb.[Select]("dl_nome = 'RUOLI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"RUOLI", "ruoli", "N", "ru", "ru_codruol", "S", "ru_desruol", "A"})
			End If

			If dtb.[Select]("dl_nome = 'AZIENDE'").Length = 0 Then
				' AzDescr keeps its capitals next to the lowercase azcodaz, since no case change
				' is applied to built-in rows.
				dtb.Rows.Add(New Object() {"AZIENDE", "aziende", "N", "az", "azcodaz", "S", "AzDescr", "A"})
			End If

			If dtb.[Select]("dl_nome = 'TABATEC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABATEC", "tabatec", "N", "tb_", "tb_codatec", "S", "tb_desatec", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABVPAR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABVPAR", "tabvpar", "S", "tb_", "tb_codvpar", "S", "tb_desvpar", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ACCAZI'").Length = 0 Then
				' Three key fields with S;N;S and A as the last value; the seventh value
				' opaz_abilit is not a key field.
				dtb.Rows.Add(New Object() {"ACCAZI", "accazi", "N", "opaz_", "opaz_opnome;opaz_gruppo;opaz_codazi", "S;N;S", "opaz_abilit", "A"})
			End If

			If dtb.[Select]("dl_nome = 'ACCOPEU'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ACCOPEU", "accopeu", "N", "mnou_", "mnou_opnome;mnou_nomprog", "S;S", "mnou_abilit", "A"})
			End If

			If dtb.[Select]("dl_nome = 'RIPCENA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"RIPCENA", "ripcena", "S", "rc_", "rc_codcena;rc_codcena2;rc_codcfam;rc_codart", "N;N;S;S", "rc_coeff", "D"})
			End If

			'28/01/2008 Tabelle da aggiungere per accessi a Ditta Revisori
			If dtb.[Select]("dl_nome = 'ACCDITO'").Length = 0 Then
				' ACCDITO, ACCDITM and ACCDITT share the prefix opdi_ and the seventh value
				' opdi_abilit; they differ in the second key field and its letter.
				dtb.Rows.Add(New Object() {"ACCDITO", "accdito", "S", "opdi_", "opdi_opnome", "S", "opdi_abilit", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ACCDITM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ACCDITM", "accditm", "S", "opdi_", "opdi_opnome;opdi_modulo", "S;N", "opdi_abilit", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ACCDITT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ACCDITT", "accditt", "S", "opdi_", "opdi_opnome;opdi_nomprog", "S;S", "opdi_abilit", "D"})
			End If

			If dtb.[Select]("dl_nome = 'GEGNBF'").Length = 0 Then
				' Eight key fields led by instid, with eight letters alternating N and S from the
				' third field on.
				dtb.Rows.Add(New Object() {"GEGNBF", "gegnbf", "S", "fd_", "instid;fd_anno;fd_serie;fd_numdoc;fd_ortipo;fd_oranno;fd_orserie;fd_ornum", "N;N;S;N;S;N;S;N", "fd_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ANALOTTI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANALOTTI", "analotti", "S", "alo_", "alo_codart;alo_lotto", "S;N", "alo_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANALOTTIX'").Length = 0 Then
				' The second value analotti also belongs to ANALOTTI; the two rows differ in the
				' second key field, alo_lottox with S against alo_lotto with N.
				dtb.Rows.Add(New Object() {"ANALOTTIX", "analotti", "S", "alo_", "alo_codart;alo_lottox", "S;S", "alo_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TTOLTOMO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTOLTOMO", "ttoltomo", "S", "tt_", "instid;tt_olprogr", "N;N", "tt_monumord", "D"})
			End If

			If dtb.[Select]("dl_nome = 'OPPORTUN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"OPPORTUN", "opportun", "S", "op_", "op_codoppo", "N", "op_oggetto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'NNCHIAM'").Length = 0 Then
				' NNCHIAM uses the prefix op_, like OPPORTUN above; prefixes are not keyed, so
				' several rows may share one.
				dtb.Rows.Add(New Object() {"NNCHIAM", "nnchiam", "S", "op_", "op_codchia", "N", "op_oggetto", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TTGEGNNP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTGEGNNP", "ttgegnnp", "S", "fd_", "instid;fd_anno;fd_serie;fd_numdoc", "N;N;S;N", "fd_datdoc", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TTMOPERNP'").Length = 0 Then
				' Eight key fields, instid first, with S only at the second and fourth positions
				' for mn_tipork and mn_serie.
				dtb.Rows.Add(New Object() {"TTMOPERNP", "ttmopernp", "S", "mn_", "instid;mn_tipork;mn_anno;mn_serie;mn_numord;mn_riga;mn_rigaa;mn_tcindtagl", "N;S;N;S;N;N;N;N", "mn_conto", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TTDISPNET'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTDISPNET", "ttdispnet", "S", "dn_", "instid;dn_codart;dn_commeca;dn_fase;dn_lotto;dn_tcindtagl", "N;S;N;N;N;N", "dn_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'PROCED'").Length = 0 Then
				dtb.Rows.Add(New Object() {"PROCED", "proced", "N", "pr_", "pr_codice", "N", "pr_nome", "A"})
			End If

			' ALESETS is checked again further down with S as its third value; since this block
			' runs earlier, a missing server row for ALESETS is filled with this N version.
			If dtb.[Select]("dl_nome = 'ALESETS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ALESETS", "alesets", "N", "als_", "als_id", "N", "als_descale", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ALERTS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ALERTS", "alerts", "S", "ale_", "ale_id", "N", "ale_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'CRACT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CRACT", "cract", "S", "ca_", "ca_codcrac", "N", "ca_oggetto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CRACTOPP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CRACTOPP", "cractopp", "S", "cap_", "cap_codcrac;cap_opcrmincpr", "N;S", "cap_status", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ALESETS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ALESETS", "alesets", "S", "als_", "als_id", "N", "als_descale", "D"})
			End If

			If dtb.[Select]("dl_nome = 'GEGNOR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"GEGNOR", "gegnor", "S", "fd_", "instid;fd_anno;fd_serie;fd_numdoc", "N;N;S;N", "fd_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVRDO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVRDO", "movrdo", "S", "rdo_", "rdo_progr;rdo_conto", "N;N", "rdo_note", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TESTRDO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TESTRDO", "testrdo", "S", "to_", "to_rdotipork;to_rdoanno;to_rdoserie;to_rdonum", "S;N;S;N", "to_riferim", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TTMOVPAR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTMOVPAR", "ttmovpar", "S", "mm_", "instid;mm_tipork;mm_anno;mm_serie;mm_numdoc;mm_riga", "N;S;N;S;N;N", "mm_note", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVDIS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVDIS", "movdis", "S", "md_", "md_coddb;md_riga", "S;N", "md_note", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CICLI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CICLI", "cicli", "S", "dd_", "dd_coddb;dd_riga", "S;N", "dd_note", "D"})
			End If

			If dtb.[Select]("dl_nome = 'CONFPROC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CONFPROC", "confproc", "S", "pr_", "pr_codice", "N", "pr_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSTAB'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSTAB", "tabstab", "S", "tb_", "tb_codstab", "N", "tb_desstab", "D"})
			End If
			If dtb.[Select]("dl_nome = 'DBNOTE'").Length = 0 Then
				' Six key fields with D second, for dbn_dtinval; the seventh value dbn_note is not
				' a key field.
				dtb.Rows.Add(New Object() {"DBNOTE", "dbnote", "S", "dbn_", "dbn_coddb;dbn_dtinval;dbn_lottoin;dbn_commeca;dbn_codclie;dbn_codpadre", "S;D;N;N;N;S", "dbn_note", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVDISTC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVDISTC", "movdistc", "S", "mdc_", "mdc_coddb;mdc_riga;mdc_rigaa", "S;N;N", "mdc_tccodvarp", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TTATTZOOM'").Length = 0 Then
				' Seven key fields, instid first; the seventh value at_coddb is not among them.
				dtb.Rows.Add(New Object() {"TTATTZOOM", "ttattzoom", "S", "at_", "instid;at_riga;at_fase;at_tipork;at_anno;at_serie;at_numord", "N;N;N;S;N;S;N", "at_coddb", "D"})
			End If
			If dtb.[Select]("dl_nome = 'AVLAVP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"AVLAVP", "avlavp", "S", "lce_", "lce_progr", "N", "lce_barcode", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABSSAA'").Length = 0 Then
				' The TABSS rows that follow all use S for the third value and for every key
				' letter; each adds one more code field after tb_codsspr.
				dtb.Rows.Add(New Object() {"TABSSAA", "tabssaa", "S", "tb_", "tb_codsspr;tb_codssaa", "S;S", "tb_desssaa", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSSMO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSSMO", "tabssmo", "S", "tb_", "tb_codsspr;tb_codssmo", "S;S", "tb_desssmo", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSSPR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSSPR", "tabsspr", "S", "tb_", "tb_codsspr", "S", "tb_dessspr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSSRE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSSRE", "tabssre", "S", "tb_", "tb_codsspr;tb_codssre", "S;S", "tb_codsspr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSSRM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSSRM", "tabssrm", "S", "tb_", "tb_codsspr;tb_codssre;tb_codssmo", "S;S;S", "tb_codsspr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSSSR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSSSR", "tabsssr", "S", "tb_", "tb_codsspr;tb_codssre;tb_codsssr", "S;S;S", "tb_codsssr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TTARTICO'").Length = 0 Then
				' Four key fields, instid with N, then three S fields; the seventh value ar_descr
				' is the same as ARTICO's.
				dtb.Rows.Add(New Object() {"TTARTICO", "ttartico", "S", "ar_", "instid;ar_codvar1;ar_codvar2;ar_codvar3", "N;S;S;S", "ar_descr", "D"})
			End If


			'nuovo modulo magazzino automatico
			If dtb.[Select]("dl_nome = 'TABMAIM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABMAIM", "tabmaim", "S", "tb_", "tb_codmaim", "N", "tb_desmaim", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MAIMALL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MAIMALL", "maimall", "S", "ma_", "ma_codmaim;ma_riga", "N;N", "ma_nomf", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ORGANIG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ORGANIG", "organig", "S", "og_", "og_progr", "N", "og_tipork", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ACCLEAD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ACCLEAD", "acclead", "S", "opcr_", "opcr_opnome;opcr_codlead", "S;N", "opcr_opnome", "D"})
			End If
			If dtb.[Select]("dl_nome = 'SCHETRASP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"SCHETRASP", "schetrasp", "S", "sct_", "sct_tipork;sct_anno;sct_serie;sct_numdoc", "S;N;S;N", "sct_vetttipo", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABGRCE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABGRCE", "tabgrce", "N", "tb_", "tb_codgrce", "N", "tb_desgrce", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCACE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCACE", "tabcace", "N", "tb_", "tb_codcace", "N", "tb_descace", "D"})
			End If

			' avviamento modello dati profili
			If dtb.[Select]("dl_nome = 'PROFIL'").Length = 0 Then
				' The second value is upper-case PROFIL; because the file loop lowercases this
				' position, a definition with an upper-case second value can come only from the
				' server or from this list.
				dtb.Rows.Add(New Object() {"PROFIL", "PROFIL", "N", "prf_", "prf_codice", "N", "prf_nome", "A"})
			End If

			'tabelle reporting
			If dtb.[Select]("dl_nome = 'TRCFLD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TRCFLD", "TRCFLD", "N", "trc_", "trc_codice", "N", "trc_descr", "A"})
			End If
			If dtb.[Select]("dl_nome = 'TRCVAL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TRCVAL", "TRCVAL", "N", "trv_", "trv_codice;trv_counter", "N;N", "trv_valbus", "A"})
			End If

			'tabelle schedulazione dati contabili
			If dtb.[Select]("dl_nome = 'SCHTBL'").Length = 0 Then
				' The prefix sct_ is also used by SCHETRASP, which is allowed because only the
				' first value is keyed.
				dtb.Rows.Add(New Object() {"SCHTBL", "SCHTBL", "N", "sct_", "sct_nometab", "S", "sct_desctab", "A"})
			End If
			If dtb.[Select]("dl_nome = 'SCHFLD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"SCHFLD", "SCHFLD", "N", "scf_", "scf_nometab;scf_order", "S;S", "scf_nomefld", "A"})
			End If
			If dtb.[Select]("dl_nome = 'PROCED'").Length = 0 Then
				dtb.Rows.Add(New Object() {"PROCED", "PROCED", "N", "pr_", "pr_codice", "N", "pr_nome", "A"})
			End If

			'tabelle sincronizzazione dati contabili
			If dtb.[Select]("dl_nome = 'TABDIME'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABDIME", "tabdime", "N", "tb_", "tb_coddimd", "N", "tb_desdimd", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABELLE'").Length = 0 Then
				' The prefix cb_ is shared with CONDBAN; the second value TABELLE is upper-case,
				' which the file loop could not reproduce.
				dtb.Rows.Add(New Object() {"TABELLE", "TABELLE", "N", "cb_", "cb_nomtab", "S", "cb_destab", "A"})
			End If
			If dtb.[Select]("dl_nome = 'MAPTBL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MAPTBL", "MAPTBL", "N", "mpt_", "mpt_codprof;mpt_nometabbus;mpt_nometabext", "N;S;S", "mpt_descr", "A"})
			End If
			If dtb.[Select]("dl_nome = 'MAPFLD'").Length = 0 Then
				' Four key fields with N;S;S;N; the first three match MAPTBL's key fields under
				' the mpf_ prefix.
				dtb.Rows.Add(New Object() {"MAPFLD", "MAPFLD", "N", "mpf_", "mpf_codprof;mpf_nometabbus;mpf_nometabext;mpf_order", "N;S;S;N", "mpf_valore", "A"})
			End If

			'tabelle relazioni tra tabelle e campi per sincronizzazione
			If dtb.[Select]("dl_nome = 'RELTBL'").Length = 0 Then
				' Six key fields in two groups of three with the same N;S;S letters; the seventh
				' value rlt_order is not a key field.
				dtb.Rows.Add(New Object() {"RELTBL", "RELTBL", "N", "rlt_", "rlt_codprof;rlt_nometabbus;rlt_nometabext;rlt_rcodprof;rlt_rnometabbus;rlt_rnometabext", "N;S;S;N;S;S", "rlt_order", "A"})
			End If
			If dtb.[Select]("dl_nome = 'RELFLD'").Length = 0 Then
				' Here the seventh value rlf_order is also the last of the seven key fields,
				' unlike RELTBL, where it is not a key.
				dtb.Rows.Add(New Object() {"RELFLD", "RELFLD", "N", "rlf_", "rlf_codprof;rlf_nometabbus;rlf_nometabext;rlf_rcodprof;rlf_rnometabbus;rlf_rnometabext;rlf_order", "N;S;S;N;S;S;N", "rlf_order", "A"})
			End If

			If dtb.[Select]("dl_nome = 'TABPCCA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPCCA", "tabpcca", "N", "tb_", "tb_codpcca", "S", "tb_despcca", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABGRU2'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABGRU2", "TABGRU2", "N", "tb_", "tb_codpcca;tb_codgru2", "S;N", "tb_desgru2", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCLC2'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCLC2", "TABCLC2", "N", "tb_", "tb_codpcca;tb_codclc2", "S;N", "tb_desclc2", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABMAC2'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABMAC2", "TABMAC2", "N", "tb_", "tb_codpcca;tb_codmac2", "S;N", "tb_desmac2", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANAGCA2'").Length = 0 Then
				' Same prefix and seventh value as ANAGCA, but with two key fields, ac_codpcca
				' then ac_conto, and an upper-case second value.
				dtb.Rows.Add(New Object() {"ANAGCA2", "ANAGCA2", "N", "ac_", "ac_codpcca;ac_conto", "S;N", "ac_descr1", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABDICA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABDICA", "tabdica", "N", "tb_", "tb_coddica", "S", "tb_desdica", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABVOCA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABVOCA", "tabvoca", "N", "tb_", "tb_codvoca", "S", "tb_desvoca", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABSCBG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSCBG", "tabscbg", "N", "tb_", "tb_codscbg", "N", "tb_desscbg", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTCDC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTCDC", "tabtcdc", "N", "tb_", "tb_codtcdc", "N", "tb_destcdc", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVDICHI'").Length = 0 Then
				' MOVDICHI and CICLICHI share a layout: four key fields with S;N;S;S, and the last
				' key field repeated as the seventh value.
				dtb.Rows.Add(New Object() {"MOVDICHI", "movdichi", "S", "mdc_", "mdc_coddb;mdc_riga;mdc_codchia;mdc_valchia", "S;N;S;S", "mdc_valchia", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CICLICHI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CICLICHI", "ciclichi", "S", "ddc_", "ddc_coddb;ddc_riga;ddc_codchia;ddc_valchia", "S;N;S;S", "ddc_valchia", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCHIA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCHIA", "tabchia", "S", "tb_", "tb_codchia", "S", "tb_deschia", "D"})
			End If

			' 07/06/2005 tabelle standard per la dataware
			If dtb.[Select]("dl_nome = 'DWFILT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"DWFILT", "dwfilt", "S", "fi_", "fi_coddwim;fi_progr", "N;N", "fi_descrval1", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABRTAC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABRTAC", "tabrtac", "N", "tb_", "tb_codrtac", "N", "tb_desrtac", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ANACENT2'").Length = 0 Then
				' Eight key fields and eight letters; the seventh value repeats the first key
				' field, anc2_codpcon.
				dtb.Rows.Add(New Object() {"ANACENT2", "anacent2", "S", "anc2_", "anc2_codpcon;anc2_conto;anc2_codpcca;anc2_contoca;anc2_codcena;anc2_codcfam;anc2_coddivi;anc2_codstab", "S;N;S;N;N;S;N;N", "anc2_codpcon", "D"})
			End If

			If dtb.[Select]("dl_nome = 'PRIANA2'").Length = 0 Then
				dtb.Rows.Add(New Object() {"PRIANA2", "priana2", "S", "pa2_", "pa2_progr;pa2_rigarg", "N;N", "pa2_conto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABCACA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCACA", "tabcaca", "N", "tb_", "tb_codcaca", "N", "tb_descaca", "D"})
			End If

			If dtb.[Select]("dl_nome = 'DWIMPSCE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"DWIMPSCE", "dwimpsce", "S", "sce_", "sce_codscen;sce_progr", "N;N", "sce_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'DWIMPDIME'").Length = 0 Then
				' Four key fields, all N; the seventh value scd_tipocell is not one of them.
				dtb.Rows.Add(New Object() {"DWIMPDIME", "dwimpdime", "S", "scd_", "scd_codscen;scd_progr;scd_coddimd;scd_riga", "N;N;N;N", "scd_tipocell", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABDICV'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABDICV", "tabdicv", "N", "tb_", "tb_coddicv;tb_coddica", "S;S", "tb_desdicv", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPECX'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPECX", "tabpecx", "N", "tb_", "tb_codpecx", "N", "tb_codpecx", "D"})
			End If


			'21-01-2008 nuovo modulo
			If dtb.[Select]("dl_nome = 'COPEQPRO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COPEQPRO", "copeqpro", "S", "cq_", "cq_codcope;cq_escomp;cq_rev;cq_anno;cq_mese", "N;N;N;N;N", "cq_codqpro", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABGRUA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABGRUA", "tabgrua", "N", "tb_", "tb_codgrua", "N", "tb_desgrua", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTCEX'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTCEX", "tabtcex", "N", "tb_", "tb_codtcex", "N", "tb_destcex", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSCEN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSCEN", "tabscen", "N", "tb_", "tb_codscen", "N", "tb_desscen", "D"})
			End If
			If dtb.[Select]("dl_nome = 'COPECENA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COPECENA", "copecena", "S", "cqc_", "cqc_codcope;cqc_escomp;cqc_rev;cqc_anno;cqc_mese", "N;N;N;N;N", "cqc_codcena", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CENAMESI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CENAMESI", "cenamesi", "S", "cen_", "cen_codcena;cen_escomp;cen_anno;cen_mese;cen_rev", "N;N;N;N;N", "cen_coeff", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CENAMESI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CENAMESI", "cenamesi", "S", "cen_", "cen_codcena;cen_escomp;cen_anno;cen_mese;cen_rev", "N;N;N;N;N", "cen_coeff", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CONTRDA'").Length = 0 Then
				' Eight key fields ending with cd_dtinval paired with D; the seventh value
				' cd_codtcon is not a key field.
				dtb.Rows.Add(New Object() {"CONTRDA", "contrda", "S", "cd_", "cd_conto;cd_codcent;cd_codart;cd_codsgme;cd_codcaum;cd_fase;cd_rigac;cd_dtinval", "N;N;S;N;N;N;N;D", "cd_codtcon", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CAREVIS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CAREVIS", "carevis", "N", "rev_", "rev_rev;rev_codgrua;rev_escompg", "N;N;N", "rev_status", "D"})
			End If


			'09/12/2008 tabelle standard modulo revisione contabile
			If dtb.[Select]("dl_nome = 'COMPCAM'").Length = 0 Then
				' Four key fields, all N; the seventh value repeats the first key field,
				' cc_codpcam.
				dtb.Rows.Add(New Object() {"COMPCAM", "compcam", "S", "cc_", "cc_codpcam;cc_codclaq;cc_codlivq;cc_finoaqta", "N;N;N;N", "cc_codpcam", "D"})
			End If

			If dtb.[Select]("dl_nome = 'CAMTCON'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CAMTCON", "camtcon", "S", "ct_", "ct_codtcon;ct_ncampo", "N;N", "ct_descamp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'COMTCON'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COMTCON", "comtcon", "S", "vt_", "vt_codtcon;vt_ncampo;vt_item", "N;N;N", "vt_desval", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ATTRVAL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ATTRVAL", "attrval", "S", "atv_", "atv_codcatq;atv_codattr", "N;N", "atv_desattr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'VALOVAL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"VALOVAL", "valoval", "S", "vav_", "vav_codcatq;vav_codattr;vav_min;vav_max", "N;N;N;N", "vav_codcatq", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABREPC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABREPC", "tabrepc", "S", "tb_", "tb_codrepc", "S", "tb_desrepc", "D"})
			End If

			If dtb.[Select]("dl_nome = 'NNMANPRG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNMANPRG", "nnmanprg", "N", "mp_", "mp_codsgme;mp_codart;mp_codtaco", "N;S;N", "mp_codtaco", "D"})
			End If

			'27/09/2012 Pece e matricole per subcommessa e sottocommessa
			If dtb.[Select]("dl_nome = 'TABPECS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPECS", "tabpecs", "S", "tb_", "tb_codpecs", "N", "tb_codpecs", "D"})
			End If
			If dtb.[Select]("dl_nome = 'NNMATRICS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNMATRICS", "nnmatrics", "S", "rl_", "rl_codart;rl_matric", "S;S", "rl_conto", "D"})
			End If
			'23/10/2012 Matricole manuali e comodato
			If dtb.[Select]("dl_nome = 'NNMATRMAN'").Length = 0 Then
				' Four key fields with N;S;S;N; the prefix mp_ is also used by NNMANPRG, with no
				' conflict because prefixes are not keyed.
				dtb.Rows.Add(New Object() {"NNMATRMAN", "nnmatrman", "S", "mp_", "mp_conto;mp_codart;mp_matric;mp_codtaco", "N;S;S;N", "mp_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'NNMATRCOM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNMATRCOM", "nnmatrcom", "S", "rlc_", "rlc_codart;rlc_matric;rlc_riga", "S;S;N", "rlc_codfigl", "D"})
			End If
			If dtb.[Select]("dl_nome = 'NNMATRCONT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNMATRCONT", "nnmatrcont", "S", "mc_", "mc_codart;mc_matric;mc_dataril", "S;S;D", "mc_datfip", "D"})
			End If

			'28/10/2010 - anagrafica fasi di installazione
			If dtb.[Select]("dl_nome = 'GEFADI'").Length = 0 Then
				' Five key fields, instid first, with S for fd_tipork and fd_serie.
				dtb.Rows.Add(New Object() {"GEFADI", "gefadi", "S", "fd_", "instid;fd_tipork;fd_anno;fd_serie;fd_numdoc", "N;S;N;S;N", "fd_descr", "D"})
			End If

			'05/12/2010 - Tipologie chiamate e attivita da fare
			If dtb.[Select]("dl_nome = 'TTGEFICH'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTGEFICH", "ttgefich", "S", "fd_", "instid;fd_codchia;fd_codattc", "N;N;N", "fd_descr1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TTATTFICH'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTATTFICH", "ttattfich", "S", "mn_", "instid;mn_codattc;mn_codrica;mn_riga", "N;N;N;N", "mn_descr", "D"})
			End If

			'26/01/2012 Quotazione prezzo preventivo nuovo
			If dtb.[Select]("dl_nome = 'NNPREQPRO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNPREQPRO", "nnpreqpro", "S", "nnd_", "nnd_numprep;nnd_codqpro", "N;N", "nnd_prezzoun", "D"})
			End If

			'10/02/2012 Tabella modalita' di manutenzione per preventivi
			If dtb.[Select]("dl_nome = 'TABMODI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABMODI", "tabmodi", "N", "tb_", "tb_codmodi", "S", "tb_desmodi", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABEROG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABEROG", "taberog", "N", "tb_", "tb_coderog", "S", "tb_deserog", "D"})
			End If

			'29/06/2012 Tabelle nuova commessa/chiamata
			If dtb.[Select]("dl_nome = 'TTNNCHIMAT'").Length = 0 Then
				' Four key fields, instid first; the seventh value cm_codart is also the last key
				' field.
				dtb.Rows.Add(New Object() {"TTNNCHIMAT", "ttnnchimat", "S", "cm_", "instid;cm_codchia;cm_matric;cm_codart", "N;N;S;S", "cm_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TTATTPREVC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTATTPREVC", "ttattprevc", "S", "ap_", "instid;ap_codattp", "N;N", "ap_oggetto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TTATTCONSC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTATTCONSC", "ttattconsc", "S", "ac_", "instid;ac_codattc", "N;N", "ac_oggetto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TTATTPREVCD'").Length = 0 Then
				' Three key fields, all N, led by instid; TTATTCONSCD below has the same shape
				' with the acd_ prefix.
				dtb.Rows.Add(New Object() {"TTATTPREVCD", "ttattprevcd", "S", "apd_", "instid;apd_codattp;apd_riga", "N;N;N", "apd_tiporiga", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TTATTCONSCD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTATTCONSCD", "ttattconscd", "S", "acd_", "instid;acd_codattc;acd_riga", "N;N;N", "acd_tiporiga", "D"})
			End If

			' Tabella causali documenti esterni fatturati
			If dtb.[Select]("dl_nome = 'REFITES'").Length = 0 Then
				dtb.Rows.Add(New Object() {"REFITES", "refites", "S", "ret_", "ret_codtes", "N", "ret_destes", "D"})
			End If

			' 14/01/2014 Verifica garanzie
			If dtb.[Select]("dl_nome = 'TABVFGR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABVFGR", "tabvfgr", "N", "tb_", "tb_codvfgr", "S", "tb_desvfgr", "D"})
			End If

			' 14/01/2014 Verifica motivi garanzie sospese
			If dtb.[Select]("dl_nome = 'TABVFDE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABVFDE", "tabvfde", "N", "tb_", "tb_codvfde", "S", "tb_desvfde", "D"})
			End If

			'tabelle dettaglio ricambi
			If dtb.[Select]("dl_nome = 'TTNNRICAMBI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTNNRICAMBI", "ttnnricambi", "S", "ri_", "instid;ri_codrica", "N;N", "ri_descr", "D"})
			End If

			'26/07/2012 Campi personalizzati & valori visualizzati su zoom anagrafico chiamate
			If dtb.[Select]("dl_nome = 'CAMTTAS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CAMTTAS", "camttas", "S", "ct_", "ct_codttas;ct_ncampo", "N;N", "ct_descamp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'COMTTAS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COMTTAS", "comttas", "S", "vt_", "vt_codttas;vt_ncampo;vt_item", "N;N;N", "vt_desval", "D"})
			End If

			'tipologie attivita
			If dtb.[Select]("dl_nome = 'TABCTAS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABCTAS", "tabctas", "S", "tb_", "tb_codctas", "S", "tb_desctas", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CODCTFO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CODCTFO", "codctfo", "S", "ctf_", "ctf_conto;ctf_codctas", "N;S", "ctf_desnote", "D"})
			End If

			'scadenzario servizi ricorrenti
			If dtb.[Select]("dl_nome = 'SCADENEC'").Length = 0 Then
				' The prefix sc_ is shared with SCADEN and SCAINTM; each is a separate row because
				' only the first value is keyed.
				dtb.Rows.Add(New Object() {"SCADENEC", "scadenec", "S", "sc_", "sc_progr", "N", "sc_conto", "D"})
			End If

			' 15/09/2016 Gestione Listini riparazioni & note
			If dtb.[Select]("dl_nome = 'LISTINI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"LISTINI", "listini", "N", "lc_", "lc_progr", "N", "lc_note", "D"})
			End If

			If dtb.[Select]("dl_nome = 'ANAVCL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANAVCL", "anavcl", "S", "vcl_", "vcl_conto;vcl_codice", "N;S", "vcl_descr", "D"})
			End If

			'scadenze modulo teams
			If dtb.[Select]("dl_nome = 'TTSCPMOV'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTSCPMOV", "ttscpmov", "S", "scm_", "instid;scm_tipork;scm_progr;scm_riga", "N;S;N;N", "scm_descr", "D"})
			End If

			'tasks modulo teams
			If dtb.[Select]("dl_nome = 'TASKS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TASKS", "tasks", "S", "tsk_", "tsk_commeca;tsk_taskid", "N;N", "tsk_descr", "D"})
			End If

			'selezione documenti
			If dtb.[Select]("dl_nome = 'TTSELDOC'").Length = 0 Then
				' Starts with instid like the other TT rows but carries N as its third value; the
				' third value is set per row, not by the instid lead-in.
				dtb.Rows.Add(New Object() {"TTSELDOC", "ttseldoc", "N", "tt_", "instid;tt_tipork;tt_anno;tt_serie;tt_numero;tt_riga", "N;S;N;S;N;N", "tt_desconto", "D"})
			End If

			'scadenze manuali
			If dtb.[Select]("dl_nome = 'SCAINTM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"SCAINTM", "scaintm", "S", "sc_", "sc_progr", "N", "sc_descr", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TTCART'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTCART", "ttcart", "S", "mx_", "instid;mx_riga", "N;N", "mx_descr", "D"})
			End If

			'riparazioni
			If dtb.[Select]("dl_nome = 'ACCCONF'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ACCCONF", "accconf", "S", "ac_", "ac_progr", "N", "ac_tipork", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSTPG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSTPG", "tabstpg", "N", "tb_", "tb_codstpg", "N", "tb_desstpg", "D"})
			End If

			'10/02/2015 Tabella appoggio x Richiesta Risorse
			If dtb.[Select]("dl_nome = 'RICHRIS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"RICHRIS", "richris", "N", "ql_", "ql_progr", "N", "ql_progr", "D"})
			End If

			'29/02/2016 importazione contabile
			If dtb.[Select]("dl_nome = 'TTPRIANAX'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TTPRIANAX", "ttprianax", "S", "pa_", "instid;pa_progr", "N;N", "pa_conto", "D"})
			End If

			'09/05/2016 Campi personalizzati per Modulo Work
			If dtb.[Select]("dl_nome = 'VALTASK'").Length = 0 Then
				dtb.Rows.Add(New Object() {"VALTASK", "valtask", "S", "alv_", "alv_commeca;alv_taskid;alv_ncampo", "N;N;N", "alv_descamp", "D"})
			End If

			'14/11/2018 Tabella collegamento anagrafica generica con anagrafiche prospect/partner (da preventivazione)
			If dtb.[Select]("dl_nome = 'ANAEXT'").Length = 0 Then
				' Six key fields with N;N;N;S;S;S; the seventh value ax_opnome is not a key field,
				' and the prefix ax_ is also used by ARTVAL.
				dtb.Rows.Add(New Object() {"ANAEXT", "anaext", "S", "ax_", "ax_conto;ax_coddest;ax_codlead;ax_tipork;ax_codart;ax_matric", "N;N;N;S;S;S", "ax_opnome", "D"})
			End If
			' 13/03/2018 Personalizzazione tabelle x modulo online officering
			If dtb.[Select]("dl_nome = 'REOFFLINE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"REOFFLINE", "reoffline", "S", "ro_", "codditt", "S", "ro_tipoinst", "D"})
			End If

			' 13/03/2018 Personalizzazione tabelle x modulo online officering
			If dtb.[Select]("dl_nome = 'REOFFCONF'").Length = 0 Then
				dtb.Rows.Add(New Object() {"REOFFCONF", "reoffconf", "S", "rc_", "rc_codstab", "N", "rc_tipo", "D"})
			End If

			' 04/03/2019 Tabella tipo attivita
			If dtb.[Select]("dl_nome = 'MOVATT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVATT", "movatt", "S", "ma_", "ma_progr", "N", "ma_commeca", "D"})
			End If

			'26/11/2018 - Campi personalizzati per questionari/qualifiche
			If dtb.[Select]("dl_nome = 'CAMPQUA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CAMPQUA", "campqua", "S", "ct_", "ct_codpqua;ct_ncampo", "N;N", "ct_descamp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'COMPQUA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COMPQUA", "compqua", "S", "vt_", "vt_codpqua;vt_ncampo;vt_item", "N;N;N", "vt_desval", "D"})
			End If
			'06/02/2019 - Excludi per includi dati da visualizzare su zoom anagrafico
			If dtb.[Select]("dl_nome = 'ESZOOM'").Length = 0 Then
				' Five key fields, all S; the seventh value es_cods is not a key field, and the
				' prefix es_ is shared with ESCONTI and ESTROMIS.
				dtb.Rows.Add(New Object() {"ESZOOM", "eszoom", "N", "es_", "es_nome;es_ditta;es_opnome;es_ruolo;es_escludi", "S;S;S;S;S", "es_cods", "D"})
			End If

			'12/02/2019 - Scadenze sociali
			If dtb.[Select]("dl_nome = 'SCADSOC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"SCADSOC", "scadsoc", "S", "ss_", "ss_conto;ss_codtsca", "N;N", "ss_datscad", "D"})
			End If
			'05/07/2019 - Tabelle gestionale previsionale x import dati budget
			If dtb.[Select]("dl_nome = 'BUDVEN'").Length = 0 Then
				' Nine key fields and nine letters; BUDVEND below adds bvd_codart as a tenth field
				' with a tenth letter, S.
				dtb.Rows.Add(New Object() {"BUDVEN", "budven", "N", "bv_", "bv_tipork;bv_anno;bv_mese;bv_settim;bv_magaz;bv_codage;bv_codcfam;bv_conto;bv_codgmer", "S;N;N;N;N;N;S;N;N", "bv_qtaini", "D"})
			End If
			If dtb.[Select]("dl_nome = 'BUDVEND'").Length = 0 Then
				dtb.Rows.Add(New Object() {"BUDVEND", "budvend", "N", "bvd_", "bvd_tipork;bvd_anno;bvd_mese;bvd_settim;bvd_magaz;bvd_codage;bvd_codcfam;bvd_conto;bvd_codgmer;bvd_codart", "S;N;N;N;N;N;S;N;N;S", "bvd_qtaini", "D"})
			End If
			If dtb.[Select]("dl_nome = 'BUDVENP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"BUDVENP", "budvenp", "N", "bvp_", "bvp_tipork;bvp_anno;bvp_mese;bvp_settim;bvp_tippaga;bvp_giornipag", "S;N;N;N;N;N", "bvp_perc", "D"})
			End If

			'18/10/2019 - Personalizzazione
			If dtb.Select("dl_nome = 'FLUSSI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"FLUSSI", "flussi", "S", "fl_", "fl_progr", "N", "fl_descr", "D"})
			End If
			If dtb.Select("dl_nome = 'MOVFPR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVFPR", "movfpr", "S", "mfp_", "mfp_progr", "N", "mfp_descr", "D"})
			End If

			'20/08/2019  Gestione commesse Wbs grafica
			If dtb.[Select]("dl_nome = 'COMWBS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"COMWBS", "comwbs", "S", "cwb_", "cwb_commeca;cwb_subcommeca;cwb_idwbs", "N;S;N", "cwb_descr", "D"})
			End If

			'14/02/2020 Nuovo modulo dataware
			If dtb.[Select]("dl_nome = 'DWESCL'").Length = 0 Then
				dtb.Rows.Add(New Object() {"DWESCL", "dwescl", "S", "dw_", "dw_coddwim;dw_opnome;dw_ruolo", "N;S;S", "dw_escludi", "D"})
			End If

			'30/03/2018 - Gestione Assicurazioni Automezzi - Portafoglio scadenze
			If dtb.Select("dl_nome = 'ASSPORT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ASSPORT", "assport", "N", "as_", "as_prog", "N", "as_cc", "D"})
			End If

			If dtb.[Select]("dl_nome = 'TABTCOM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTCOM", "tabtcom", "S", "tb_", "tb_codtcom", "S", "tb_destcom", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTIMP'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTIMP", "tabtimp", "N", "tb_", "tb_codtimp", "S", "tb_destimp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPROV'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPROV", "tabprov", "N", "tb_", "tb_codprov", "S", "tb_desprov", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTICOGIFT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTICOGIFT", "articogift", "S", "ag_", "ag_codart", "S", "ag_valore", "D"})
			End If
			If dtb.[Select]("dl_nome = 'PRINOT'").Length = 0 Then
				' The first key field pn_datreg is paired with D; the seventh value pn_escomp is
				' not a key field.
				dtb.Rows.Add(New Object() {"PRINOT", "prinot", "S", "pn_", "pn_datreg;pn_numreg;pn_riga;pn_integr", "D;N;N;S", "pn_escomp", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABTPCE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABTPCE", "tabtpce", "N", "tb_", "tb_codtpce", "N", "tb_destpce", "D"})
			End If
			If dtb.[Select]("dl_nome = 'NNPREPAG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNPREPAG", "nnprepag", "N", "nnp_", "nnp_numprep", "N", "nnp_codart", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TRKTPBF'").Length = 0 Then
				' The seventh value tkt_tipork is also the first key field.
				dtb.Rows.Add(New Object() {"TRKTPBF", "trktpbf", "S", "tkt_", "tkt_tipork;tkt_conto;tkt_serie", "S;N;S", "tkt_tipork", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVDISTT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVDISTT", "movdistt", "S", "mdt_", "mdt_coddb;mdt_riga;mdt_rigaa", "S;N;N", "mdt_tctagliap", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTCLAS1'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTCLAS1", "artclas1", "S", "acl_", "acl_codcla1", "S", "acl_descla1", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTCLAS2'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTCLAS2", "artclas2", "S", "acl_", "acl_codcla1;acl_codcla2", "S;S", "acl_descla2", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTCLAS3'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTCLAS3", "artclas3", "S", "acl_", "acl_codcla1;acl_codcla2;acl_codcla3", "S;S;S", "acl_descla3", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTCLAS4'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTCLAS4", "artclas4", "S", "acl_", "acl_codcla1;acl_codcla2;acl_codcla3;acl_codcla4", "S;S;S;S;S", "acl_descla4", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ARTCLAS5'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ARTCLAS5", "artclas5", "S", "acl_", "acl_codcla1;acl_codcla2;acl_codcla3;acl_codcla4;acl_codcla5", "S;S;S;S;S;S", "acl_descla5", "D"})
			End If
			If dtb.[Select]("dl_nome = 'VARILIN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"VARILIN", "varilin", "S", "vvl_", "vvl_codvari;vvl_valvari;vvl_codling", "S;S;N", "vvl_desvvar", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABPRCR'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABPRCR", "tabprcr", "S", "tb_", "tb_codprcr;tb_escomp", "N;N", "tb_codprcr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CONTATTI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CONTATTI", "contatti", "N", "co_", "co_progr", "N", "co_descont", "D"})
			End If
			If dtb.[Select]("dl_nome = 'NNMODRICH'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNMODRICH", "nnmodrich", "S", "nnm_", "nnm_codrich;nnm_codtaco;nnm_codartp;nnm_codart", "N;N;S;S", "nnm_desrich", "D"})
			End If
			If dtb.[Select]("dl_nome = 'EMAILDEF'").Length = 0 Then
				dtb.Rows.Add(New Object() {"EMAILDEF", "emaildef", "N", "em_", "em_tipo;em_tipork;em_serie", "S;S;S", "em_oggetto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'DICHINT'").Length = 0 Then
				dtb.Rows.Add(New Object() {"DICHINT", "dichint", "S", "di_", "di_tipo;di_anno;di_numero", "S;N;N", "di_revocata", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MMTRANS'").Length = 0 Then
				' Six key fields led by instid with N;S;N;S;N;N; MOVMAGFE further down uses the
				' same mm_ prefix and similar fields but no instid and an extra mm_rigaa.
				dtb.Rows.Add(New Object() {"MMTRANS", "mmtrans", "S", "mm_", "instid;mm_tipork;mm_anno;mm_serie;mm_numdoc;mm_riga", "N;S;N;S;N;N", "mm_tipork", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOTRANS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOTRANS", "motrans", "S", "mo_", "instid;mo_riga", "N;N", "mo_riga", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABSTCO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABSTCO", "tabstco", "N", "tb_", "tb_codstco", "N", "tb_desstco", "D"})
			End If
			If dtb.[Select]("dl_nome = 'NNMATRICSSTO'").Length = 0 Then
				dtb.Rows.Add(New Object() {"NNMATRICSSTO", "nnmatricssto", "S", "rls_", "rls_codart;rls_matric;rls_datagg", "S;S;D", "rls_conto", "D"})
			End If
			If dtb.[Select]("dl_nome = 'FABIND'").Length = 0 Then
				dtb.Rows.Add(New Object() {"FABIND", "fabind", "S", "lp_", "lp_progr", "N", "lp_statofab", "D"})
			End If
			If dtb.[Select]("dl_nome = 'MOVMAGFE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"MOVMAGFE", "movmagfe", "S", "mm_", "mm_tipork;mm_anno;mm_serie;mm_numdoc;mm_riga;mm_rigaa", "S;N;S;N;N;N", "mm_tipodato", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CTTESTATE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CTTESTATE", "cttestate", "S", "ctt_", "ctt_progr;ctt_annoimp", "N;N", "ctt_descr", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ULTAGGTAB'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ULTAGGTAB", "ultaggtab", "S", "ug_", "ug_tabella", "S", "ug_ultagg", "D"})
			End If
			If dtb.[Select]("dl_nome = 'GDPRCONF'").Length = 0 Then
				' The last value is A, as in the other rows that carry A; the single key field
				' gd_id takes N.
				dtb.Rows.Add(New Object() {"GDPRCONF", "gdprconf", "N", "gd_", "gd_id", "N", "gd_attivagdpr", "A"})
			End If
			If dtb.[Select]("dl_nome = 'ANAZMOD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANAZMOD", "anazmod", "S", "am_", "am_modulo", "N", "am_abilit", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANADITAC'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANADITAC", "anaditac", "N", "ac_", "codditt", "S", "ac_dtinipre", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANADITACS'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANADITACS", "anaditacs", "N", "acs_", "codditt", "S", "acs_cespint", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANADITACE'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANADITACE", "anaditace", "S", "ae_", "ae_numesco", "N", "ae_stutpass", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANADITPA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANADITPA", "anaditpa", "N", "acs_", "codditt", "S", "acs_appcomm", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANADITASD'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANADITASD", "anaditasd", "S", "asd_", "asd_numesco;asd_numprogr", "N;N", "asd_desunpro", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANADITASM'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANADITASM", "anaditasm", "S", "asm_", "asm_numesco;asm_numprog", "N;N", "asm_studipar", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANADITVA'").Length = 0 Then
				' Two key fields with D;S, the date field first; the seventh value is not a key
				' field.
				dtb.Rows.Add(New Object() {"ANADITVA", "anaditva", "S", "tb_", "tb_datfin;tb_tipovar", "D;S", "tb_vcapdelco", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABATTI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABATTI", "tabatti", "S", "tb_", "tb_codatti;tb_anno", "N;N", "tb_desatti", "D"})
			End If
			If dtb.[Select]("dl_nome = 'TABDURI'").Length = 0 Then
				dtb.Rows.Add(New Object() {"TABDURI", "tabduri", "S", "tb_", "tb_utipreg;tb_unumreg;tb_anno", "S;N;N", "tb_durifiller", "D"})
			End If
			If dtb.[Select]("dl_nome = 'DESTGEN'").Length = 0 Then
				dtb.Rows.Add(New Object() {"DESTGEN", "destgen", "N", "dd_", "dd_codanag;dd_coddest", "N;N", "dd_nomdest", "D"})
			End If
			If dtb.[Select]("dl_nome = 'DESTDIV'").Length = 0 Then
				dtb.Rows.Add(New Object() {"DESTDIV", "destdiv", "S", "dd_", "dd_conto;dd_coddest", "N;N", "dd_nomdest", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CLISTPG'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CLISTPG", "clistpg", "S", "cts_", "cts_conto;cts_codstpg", "N;N", "cts_ggritmed", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANACONA'").Length = 0 Then
				dtb.Rows.Add(New Object() {"ANACONA", "anacona", "S", "acn_", "acn_conto;acn_sotgru", "N;N", "acn_perescon", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CLITIPB'").Length = 0 Then
				dtb.Rows.Add(New Object() {"CLITIPB", "clitipb", "S", "ctp_", "ctp_conto;ctp_codtpbf", "N;N", "ctp_codpaga", "D"})
			End If
			If dtb.[Select]("dl_nome = 'CLIBANC'").Length = 0 Then
				' Four key fields with N;N;N;S; the seventh value cba_note is not a key field.
				dtb.Rows.Add(New Object() {"CLIBANC", "clibanc", "S", "cba_", "cba_conto;cba_abi;cba_cab;cba_rifriba", "N;N;N;S", "cba_note", "D"})
			End If
			If dtb.[Select]("dl_nome = 'ANATRIC'").Length = 0 Then
				' Last built-in definition; from here on, new names can come only from the file.
				dtb.Rows.Add(New Object() {"ANATRIC", "anatric", "S", "ant_", "ant_conto;ant_codtric", "N;N", "ant_kpcrd", "D"})
			End If


			' Commits the built-in additions, so from here every row in the Added state comes from
			' the file loop.
			dtb.AcceptChanges()

			' Any exception while locating, opening or reading the file is discarded by the empty
			' Catch, and the method goes on with the rows gathered so far; a missing or unreadable
			' file therefore never stops SetPrcDalConf from being called.
			Try
				' The path is oApp.ServerDir, then CLN__STD.strSep, Script, strSep again and
				' DALCONF.INI; a ServerDir of Nothing is treated by & as an empty string, so the
				' concatenation itself cannot fail.
				Dim strDalConfFile As String = oApp.ServerDir & CLN__STD.strSep & "Script" & CLN__STD.strSep & "DALCONF.INI"
				' File.Exists returns False rather than throwing for an invalid path or a denied
				' access, so those cases skip the block silently as well.
				If File.Exists(strDalConfFile) Then
					' StreamReader's default detection applies: a byte order mark selects the
					' encoding, otherwise UTF-8 is used.
					Dim sr As StreamReader = New StreamReader(strDalConfFile)
					Dim strLeggi As String
					Dim linea As String()

					' EndOfStream is tested before each ReadLine, so inside the loop ReadLine
					' returns a line and Trim never runs on Nothing.
					Do While Not sr.EndOfStream
						' Trim removes whitespace only from the ends of the whole line; spaces
						' around the | separators stay inside the field values that are stored.
						strLeggi = sr.ReadLine.Trim

						' Blank lines and lines starting with # are skipped; because the test runs
						' after Trim, an indented # line also counts as a comment.
						If Not (strLeggi = "" OrElse strLeggi.StartsWith("#")) Then
							' Split keeps empty pieces between adjacent separators, so field
							' positions never shift; a usable line needs at least eight pieces,
							' and any piece after the eighth is ignored.
							linea = strLeggi.Split("|"c)
							' The name is upper-cased before the lookup and any single quote is
							' doubled, so a name such as O'K becomes the filter literal 'O''K' and
							' cannot end the string early. Because server and built-in rows are
							' already present, a file line can only add names neither of them
							' defined.
							If dtb.Select("dl_nome = '" & linea(0).ToUpper.Replace("'", "''") & "'").Length = 0 Then
								' Positions 0, 2, 5 and 7 are upper-cased and 1, 3, 4 and 6
								' lower-cased. Example: myTab|MyTab|s|mt_|mt_Cod|n|mt_Des|d
								' becomes MYTAB, mytab, S, mt_, mt_cod, N, mt_des, D. A line with
								' fewer than eight pieces throws here, but only when its name was
								' not found above; the empty Catch then ends the whole file pass,
								' so later lines are not read, while rows already added stay in
								' dtb.
								dtb.Rows.Add(New Object() {linea(0).ToUpper, linea(1).ToLower, linea(2).ToUpper, linea(3).ToLower, linea(4).ToLower, linea(5).ToUpper, linea(6).ToLower, linea(7).ToUpper})
							End If
						End If
					Loop

					sr.Close()
				End If
			Catch
			End Try

			' Second commit, so every row, whatever its source, is Unchanged when the table is
			' handed over, and the Added state no longer tells file rows apart from the others.
			dtb.AcceptChanges()

			' !!!! Caricamento della Struttura del DalConf
			oApp.SetPrcDalConf(dtb)

			Return True

		Catch Excep As Exception
			' Every failure outside the script-file block is reported through GestError and
			' rethrown as NTSException, so no other exception type leaves this method. This
			' includes a repeated or null server name at the moment the key is set.
			Throw New NTSException(CLN__STD.GestError(Excep, Me, "", oApp.InfoError, "", False))
		End Try

	End Function

End Class
