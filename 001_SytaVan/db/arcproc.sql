-- Procedures database (ARCPROC, CLE__APP.DBTIPO.DBPRC) in SQLite form: the tables the login reads
-- and writes, and the rows a first run needs. Text compares without case, as on SQL Server.
-- create.sh sets @pc (this machine, as Environment.MachineName gives it), @dir (the exe folder)
-- and @profile (the profile name) before reading this file.

-- Settings of CLN__STD.GetSettingReg: software, profile, detail (the part after "\"), name, value.
CREATE TABLE regedit (
  re_pc TEXT COLLATE NOCASE NOT NULL, re_user TEXT COLLATE NOCASE NOT NULL,
  re_software TEXT COLLATE NOCASE NOT NULL, re_profil TEXT COLLATE NOCASE NOT NULL,
  re_detail TEXT COLLATE NOCASE NOT NULL, re_nomprop TEXT COLLATE NOCASE NOT NULL,
  re_valprop TEXT,
  PRIMARY KEY (re_pc, re_user, re_software, re_profil, re_detail, re_nomprop));

-- Settings of GetSettingBus (CLDLBBASE) and of the option readers of CLD__MENU.
CREATE TABLE regdir (
  rd_liv1 TEXT COLLATE NOCASE NOT NULL, rd_liv2 TEXT COLLATE NOCASE NOT NULL,
  rd_liv3 TEXT COLLATE NOCASE NOT NULL, rd_diput TEXT, rd_dipaz TEXT, rd_diptdoc TEXT,
  PRIMARY KEY (rd_liv1, rd_liv2, rd_liv3));
CREATE TABLE regprop (
  rp_liv1 TEXT COLLATE NOCASE NOT NULL, rp_liv2 TEXT COLLATE NOCASE NOT NULL,
  rp_liv3 TEXT COLLATE NOCASE NOT NULL, rp_idut TEXT COLLATE NOCASE NOT NULL,
  rp_idaz TEXT COLLATE NOCASE NOT NULL, rp_idtdoc TEXT COLLATE NOCASE NOT NULL,
  rp_nomprop TEXT COLLATE NOCASE NOT NULL, rp_valprop TEXT,
  PRIMARY KEY (rp_liv1, rp_liv2, rp_liv3, rp_idut, rp_idaz, rp_idtdoc, rp_nomprop));

-- Only probed for its existence (CLD__MENU.IsDbValid).
CREATE TABLE valprop (vp_nomprop TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, vp_valprop TEXT);

-- Version of the archives (CLD__MENU.GetVerDB): rel_sw 'Business', CLE__APP.BUSNET_VERSIONDB; rel_dbpers 'S' a
-- customized database (CLE__MENU.GetPersDB).
CREATE TABLE release (
  rel_sw TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, rel_maior INTEGER, rel_minor INTEGER, rel_pers TEXT,
  rel_dbpers TEXT NOT NULL DEFAULT 'N');

-- Table definitions read by CLE__MENU.RiempiDalConf; the code adds its own built-in rows.
CREATE TABLE dalconf (
  dl_nome TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, dl_nometab TEXT COLLATE NOCASE,
  dl_perditta TEXT, dl_prefisso TEXT, dl_campichiave TEXT, dl_tipocampichiave TEXT,
  dl_descampo TEXT, dl_db TEXT);

-- Operators (CLD__MENU.CheckOperatore); OpSuTipoUser 'N' not a user of the social features
-- (CLDLBMENU.CreaRelazione), OpSuImage their picture there (CLD__MENU.SocialSaveUserImage); OpIscrmus 'N'
-- not a CRM user of a company with the CRM (CLE__MENU.IsCrmUser); OpPalmare 'S' works on a handheld
-- (CLD__MENU.GetUserPalmari).
CREATE TABLE operat (
  OpNome TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, OpPasswd TEXT, OpAbil TEXT,
  OpDatscad DATETIME, OpAzienda TEXT COLLATE NOCASE, OpRuolo TEXT, OpCodling INTEGER,
  OpLoginsql TEXT, OpPasssql TEXT, OpGruppo INTEGER, OpSulimiti TEXT, OpDatulac DATETIME,
  OpLoginErrati INTEGER, OpTipoAuth TEXT, OpDominio TEXT, OpFiduciario TEXT COLLATE NOCASE,
  OpPwdtmp TEXT, OpSumail TEXT COLLATE NOCASE, OpDescont TEXT, OpDescont2 TEXT,
  OpSuTipoUser TEXT NOT NULL DEFAULT 'N', OpSuImage TEXT, OpIscrmus TEXT NOT NULL DEFAULT 'S',
  OpPalmare TEXT NOT NULL DEFAULT 'N');

-- Company databases (CLD__MENU.LegDbParam): az_adoconnect is the connect string of each.
CREATE TABLE aziende (
  AzCodaz TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, AzDescr TEXT, az_adoconnect TEXT,
  AzSubdatatype TEXT, azExt TEXT COLLATE NOCASE);

-- Companies an operator may not open (opaz_abilit 'N').
CREATE TABLE accazi (
  opaz_opnome TEXT COLLATE NOCASE NOT NULL, opaz_gruppo INTEGER NOT NULL DEFAULT 0,
  opaz_codazi TEXT COLLATE NOCASE NOT NULL, opaz_abilit TEXT,
  PRIMARY KEY (opaz_opnome, opaz_gruppo, opaz_codazi));

-- Privacy settings (CheckOperatore, TestMenuAvviabile): no row, no GDPR rules.
CREATE TABLE gdprconf (
  gd_id INTEGER NOT NULL PRIMARY KEY, gd_attivagdpr TEXT, gd_pwdcomplessa TEXT,
  gd_gestscadpwd TEXT, gd_ggscadpwd INTEGER, gd_maxtentativi INTEGER, gd_ggbloccoutente INTEGER,
  gd_minlungpwd INTEGER, gd_resetpwdlogin TEXT, gd_email TEXT, gd_serversmtp TEXT,
  gd_portasmtp INTEGER, gd_securitysmtp TEXT, gd_usermail TEXT, gd_pwdmail TEXT);

-- Open sessions (CLD__MENU.AggPrcConness, CLN__STD.GetNoLogin).
CREATE TABLE conness (
  cn_pc TEXT COLLATE NOCASE NOT NULL, cn_pid INTEGER NOT NULL, cn_user TEXT COLLATE NOCASE,
  cn_opnome TEXT COLLATE NOCASE, cn_ultagg DATETIME, cn_childs TEXT, cn_msg TEXT,
  cn_nologin TEXT, cn_gpscoord TEXT, PRIMARY KEY (cn_pc, cn_pid));

-- Session log (CLD__MENU.SBSLog).
CREATE TABLE sbslog (
  sb_progr INTEGER PRIMARY KEY, sb_porta INTEGER, sb_idsession INTEGER, sb_ultagg DATETIME,
  sb_profilo TEXT COLLATE NOCASE, sb_device TEXT, sb_devicename TEXT, sb_db TEXT COLLATE NOCASE,
  sb_ditta TEXT COLLATE NOCASE, sb_user TEXT COLLATE NOCASE, sb_evento TEXT, sb_child TEXT,
  sb_actkey TEXT);

-- Languages (CLD__MENU.AggiungiTablingIta adds code 0, Italian, itself).
CREATE TABLE tabling (
  tb_codling INTEGER NOT NULL PRIMARY KEY, tb_desling TEXT, tb_vbname TEXT);

-- Activity log (CLDLBBASE.ScriviActLog, ScriviActLogAccesso): al_progtrans numbers the rows
-- written inside one transaction.
CREATE TABLE actlog (
  al_data DATETIME, al_opnome TEXT COLLATE NOCASE, al_database TEXT COLLATE NOCASE,
  al_codditt TEXT COLLATE NOCASE, al_nomprog TEXT COLLATE NOCASE, al_nomogglog TEXT COLLATE NOCASE,
  al_nomtab TEXT COLLATE NOCASE, al_sqlwhere TEXT, al_tipoop TEXT, al_tipoogg TEXT,
  al_desogglog TEXT, al_nomepc TEXT, al_progtrans INTEGER);

-- Instance ids of the work tables of this database (CLDLBBASE.GetTblInstId, ResetTblInstId).
CREATE TABLE tblinstid (
  ti_nomtab TEXT COLLATE NOCASE NOT NULL, ti_instid INTEGER NOT NULL, PRIMARY KEY (ti_nomtab, ti_instid));

-- Scripts loaded at start (proced, CLDLBMENU.GetProcedPreload).
CREATE TABLE proced (pr_testo TEXT, pr_preload TEXT NOT NULL DEFAULT 'N', pr_scriptnet TEXT NOT NULL DEFAULT 'N');

-- Banks by ABI and CAB code with their SWIFT code (abicab), and by ABI alone (abi; CLDLBMENU.GenAbiBIC).
CREATE TABLE abicab (AbcAbi INTEGER NOT NULL, AbcCab INTEGER NOT NULL, AbcSwift TEXT, PRIMARY KEY (AbcAbi, AbcCab));
CREATE TABLE abi (AbiAbi INTEGER NOT NULL PRIMARY KEY, AbiCodalf TEXT);

-- This machine: SystemInst 1 (settings per machine, not per Windows user), the folders of the
-- profile, no Windows locale check (kernel32 is absent under Mono), the client update folder.
INSERT INTO regedit VALUES (@pc, '*', 'Business', '*', '*', 'SystemInst', '1');
INSERT INTO regedit VALUES (@pc, '*', 'Business', @profile, '*', 'Dir', @dir);
INSERT INTO regedit VALUES (@pc, '*', 'Business', @profile, '*', 'RptDir', @dir || '/Rpt');
INSERT INTO regedit VALUES (@pc, '*', 'Business', @profile, '*', 'OfficeDir', @dir || '/Office');
INSERT INTO regedit VALUES (@pc, '*', 'Business', @profile, 'ActKey', 'DisableCheckRegionalSettings', '1');
INSERT INTO regedit VALUES (@pc, '*', 'Business', @profile, 'BUSAGG', 'BusAggDir', @dir || '/busagg');

INSERT INTO release (rel_sw, rel_maior, rel_minor) VALUES ('Business', 21, 26);

-- One operator (password compared as plain text, without case), one company database.
INSERT INTO operat (OpNome, OpPasswd, OpAbil, OpDatscad, OpAzienda, OpCodling, OpGruppo,
  OpSulimiti, OpDatulac, OpLoginErrati, OpTipoAuth)
  VALUES ('admin', 'admin', 'S', '1900-01-01 00:00:00', 'AZIENDA', 0, 0, 'N', '1900-01-01 00:00:00', 0, 'P');
INSERT INTO aziende (AzCodaz, AzDescr, az_adoconnect, AzSubdatatype)
  VALUES ('AZIENDA', 'Azienda di prova', 'Data Source=' || @dir || '/azienda.db;', 'SQLite');

-- The menu (CLD__MENU.LegMenu): entries (mnprogr '.' a folder; mnlungdescr 0/2 desktop, 3 web, 4/5
-- both), their translations, and the programs bound to a module of TABINSG (accmoduli), or
-- enabled per operator group (accoper) and per operator (accopeu).
CREATE TABLE menupop (
  mnlivello INTEGER NOT NULL, mnliv1 INTEGER NOT NULL, mnliv2 INTEGER NOT NULL, mnliv3 INTEGER NOT NULL,
  mndescr TEXT, mnprogr TEXT COLLATE NOCASE, mnparam TEXT COLLATE NOCASE, mncodstringa INTEGER,
  mncaption TEXT, mnnomtabella TEXT, mnlungdescr INTEGER NOT NULL DEFAULT 0, mnmantieni TEXT,
  PRIMARY KEY (mnlivello, mnliv1, mnliv2, mnliv3));
CREATE TABLE menulin (
  mnllivello INTEGER NOT NULL, mnlliv1 INTEGER NOT NULL, mnlliv2 INTEGER NOT NULL, mnlliv3 INTEGER NOT NULL,
  mnlcodling INTEGER NOT NULL, mnldescr TEXT, PRIMARY KEY (mnllivello, mnlliv1, mnlliv2, mnlliv3, mnlcodling));
CREATE TABLE accmoduli (mnmd_nomprog TEXT COLLATE NOCASE NOT NULL, mnmd_modulo INTEGER NOT NULL, PRIMARY KEY (mnmd_nomprog, mnmd_modulo));
CREATE TABLE accoper (
  mnop_gruppo INTEGER NOT NULL, mnop_nomprog TEXT COLLATE NOCASE NOT NULL, mnop_abilit TEXT, PRIMARY KEY (mnop_gruppo, mnop_nomprog));
CREATE TABLE accopeu (
  mnou_opnome TEXT COLLATE NOCASE NOT NULL, mnou_nomprog TEXT COLLATE NOCASE NOT NULL, mnou_abilit TEXT, PRIMARY KEY (mnou_opnome, mnou_nomprog));

-- Values last typed in a field of a form (CLD__MENU.ControlRecentsSave, ControlRecentsGet: the text
-- boxes and grid cells with recents) per database, company, operator, program, form, control, grid
-- column and the value of the field before it; kept two months (rt_ultagg, CLD__MENU.LegMenu).
CREATE TABLE recents (
  rt_db TEXT COLLATE NOCASE NOT NULL, rt_ditta TEXT COLLATE NOCASE NOT NULL, rt_opnome TEXT COLLATE NOCASE NOT NULL,
  rt_child TEXT COLLATE NOCASE NOT NULL, rt_form TEXT COLLATE NOCASE NOT NULL, rt_ctrlname TEXT COLLATE NOCASE NOT NULL,
  rt_gridcol TEXT COLLATE NOCASE NOT NULL, rt_filterprec TEXT NOT NULL, rt_cods TEXT NOT NULL, rt_ultagg DATETIME);

-- The operator's dock menu (CLD__MENU.*MenuDock): headers (MnoLivellopr 1, MnoLiv2pr 0) of the menus
-- 1-2 and the quick starts 3-4, the entries (MnoLivellopr 2, MnoLiv2pr their place) of menus 1-2;
-- MnoLivello, MnoLiv1-3 the menupop entry.
CREATE TABLE menuop (
  MnoOperat TEXT COLLATE NOCASE NOT NULL, MnoLivellopr INTEGER NOT NULL, MnoLiv1pr INTEGER NOT NULL,
  MnoLiv2pr INTEGER NOT NULL, MnoDescr TEXT, MnoLivello INTEGER, MnoLiv1 INTEGER, MnoLiv2 INTEGER, MnoLiv3 INTEGER,
  PRIMARY KEY (MnoOperat, MnoLivellopr, MnoLiv1pr, MnoLiv2pr));

-- The operator's own menu (CLD__MENU.GetMnuOperatCustom, SetMnuOperatCustom), in order of MncRiga.
CREATE TABLE menuopc (
  MncOperat TEXT COLLATE NOCASE NOT NULL, MncRiga INTEGER NOT NULL, MncProgr TEXT, MncLivello INTEGER,
  MncLiv1 INTEGER, MncLiv2 INTEGER, MncLiv3 INTEGER, PRIMARY KEY (MncOperat, MncRiga));

-- Passwords an operator had (CLD__MENU.SaveOperatorePwd, CheckOldPassword, with GDPR active).
CREATE TABLE pwdsto (ps_user TEXT COLLATE NOCASE NOT NULL, ps_password TEXT, ps_dtorcambio DATETIME);

-- What the forms keep per program, form and control (CLD__MENU.GetGctlConfig, GctlSaveConfigGrid,
-- GctlSaveFastvis, GetGctlControlExtended): ' ' in ui_db, ui_ditta, ui_tipodoc, ui_opnome and
-- ui_ruolo stands for any; ui_progr numbers the rows. ui_tipodoc ignores trailing blanks as SQL Server
-- does: GctlSaveConfigGrid writes ' ' for no document type and deletes with ''.
CREATE TABLE uiconf (
  ui_progr INTEGER PRIMARY KEY, ui_db TEXT COLLATE NOCASE NOT NULL DEFAULT ' ',
  ui_ditta TEXT COLLATE NOCASE NOT NULL DEFAULT ' ', ui_tipodoc TEXT COLLATE RTRIM NOT NULL DEFAULT ' ',
  ui_child TEXT COLLATE NOCASE NOT NULL, ui_form TEXT COLLATE NOCASE NOT NULL,
  ui_opnome TEXT COLLATE NOCASE NOT NULL DEFAULT ' ', ui_ruolo TEXT COLLATE NOCASE NOT NULL DEFAULT ' ',
  ui_codling INTEGER NOT NULL DEFAULT 0, ui_ctrltype TEXT COLLATE NOCASE, ui_ctrlname TEXT COLLATE NOCASE,
  ui_gridcol TEXT COLLATE NOCASE, ui_comboitem TEXT COLLATE NOCASE, ui_nomprop TEXT COLLATE NOCASE,
  ui_valprop TEXT, ui_usascript TEXT NOT NULL DEFAULT 'N', ui_script TEXT, ui_parent TEXT);
