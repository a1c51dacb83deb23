-- Company database (CLE__APP.DBTIPO.DBAZI) named in the aziende row of the procedures database,
-- in SQLite form: the tables the login reads and one company, DITTA1. The default of codditt is
-- the only company of the database (CLD__MENU.GetDefCodditt reads it).

-- Companies (CLD__MENU.DittaEsistente, CLD__BASE.LegInstDitt).
CREATE TABLE tabanaz (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1' PRIMARY KEY, tb_azrags1 TEXT);

-- Installation data of the company (CLD__BASE.LegInstDitt reads every column).
CREATE TABLE tabinst (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codinst INTEGER NOT NULL, tb_denom TEXT,
  tb_opz_1 TEXT, tb_opz_2 TEXT, tb_opz_3 TEXT, tb_opz_4 TEXT, tb_opz_5 TEXT, tb_opz_6 TEXT, tb_opz_7 TEXT, tb_opz_8 TEXT,
  tb_opz_9 TEXT, tb_opz_10 TEXT, tb_opz_11 TEXT, tb_opz_12 TEXT, tb_opz_13 TEXT, tb_opz_14 TEXT, tb_opz_15 TEXT, tb_opz_16 TEXT,
  tb_opz_17 TEXT, tb_opz_18 TEXT, tb_opz_19 TEXT, tb_opz_20 TEXT, tb_opz_21 TEXT, tb_opz_22 TEXT, tb_opz_23 TEXT, tb_opz_24 TEXT,
  tb_nfeffe TEXT, tb_nfcorr TEXT, tb_nfmenu TEXT, tb_nfboll TEXT, tb_nffata TEXT, tb_nffatd TEXT, tb_nfordi TEXT, tb_nfrapp TEXT,
  tb_nfpcas TEXT, tb_nfofax TEXT, tb_opz2_1 TEXT, tb_opz2_2 TEXT, tb_opz2_3 TEXT, tb_opz2_4 TEXT, tb_opz2_5 TEXT, tb_opz2_6 TEXT,
  tb_opz2_7 TEXT, tb_opz2_8 TEXT, tb_opz2_9 TEXT, tb_opz2_10 TEXT, tb_nffati TEXT, tb_nfimpe TEXT, tb_nfprev TEXT, tb_nfprb TEXT,
  tb_nfcorrv TEXT, tb_nfbollv TEXT, tb_nffatav TEXT, tb_nffatdv TEXT, tb_nfordiv TEXT, tb_nffativ TEXT, tb_nfimpev TEXT, tb_nfprevv TEXT,
  tb_nfprbv TEXT, tb_nfcorric TEXT, tb_nfbollic TEXT, tb_nffataic TEXT, tb_nffatdic TEXT, tb_nfordiic TEXT, tb_nffatiic TEXT, tb_nfimpeic TEXT,
  tb_nfprevic TEXT, tb_nfprbic TEXT, tb_nflogo TEXT, tb_xlscee TEXT, tb_xlsric TEXT,
  PRIMARY KEY (codditt, tb_codinst));

-- Modules of the company, 1-60, 101-160 and 201-260 (LegInstDitt, CLD__MENU.LegModuli).
CREATE TABLE anazmod (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', am_modulo INTEGER NOT NULL,
  am_abilit TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (codditt, am_modulo));

-- General installation row tb_codinsg 1: currency (tb_opz_1 'E' = EUR), code lengths and the
-- module flags that CLE__MENU.Start ands with the purchased modules of the key.
CREATE TABLE tabinsg (
  tb_codinsg INTEGER NOT NULL PRIMARY KEY, tb_opz_1 TEXT, tb_maxlencodart INTEGER,
  tb_seriemaxlen INTEGER, tb_codificapwdanag TEXT NOT NULL DEFAULT 'N',
  tb_mod_1 TEXT NOT NULL DEFAULT 'N', tb_mod_2 TEXT NOT NULL DEFAULT 'N', tb_mod_3 TEXT NOT NULL DEFAULT 'N', tb_mod_4 TEXT NOT NULL DEFAULT 'N', tb_mod_5 TEXT NOT NULL DEFAULT 'N', tb_mod_6 TEXT NOT NULL DEFAULT 'N',
  tb_mod_7 TEXT NOT NULL DEFAULT 'N', tb_mod_8 TEXT NOT NULL DEFAULT 'N', tb_mod_9 TEXT NOT NULL DEFAULT 'N', tb_mod_10 TEXT NOT NULL DEFAULT 'N', tb_mod_11 TEXT NOT NULL DEFAULT 'N', tb_mod_12 TEXT NOT NULL DEFAULT 'N',
  tb_mod_13 TEXT NOT NULL DEFAULT 'N', tb_mod_14 TEXT NOT NULL DEFAULT 'N', tb_mod_15 TEXT NOT NULL DEFAULT 'N',
  tb_mod2_1 TEXT NOT NULL DEFAULT 'N', tb_mod2_2 TEXT NOT NULL DEFAULT 'N', tb_mod2_3 TEXT NOT NULL DEFAULT 'N', tb_mod2_4 TEXT NOT NULL DEFAULT 'N', tb_mod2_5 TEXT NOT NULL DEFAULT 'N', tb_mod2_6 TEXT NOT NULL DEFAULT 'N',
  tb_mod2_7 TEXT NOT NULL DEFAULT 'N', tb_mod2_8 TEXT NOT NULL DEFAULT 'N', tb_mod2_9 TEXT NOT NULL DEFAULT 'N', tb_mod2_10 TEXT NOT NULL DEFAULT 'N', tb_mod2_11 TEXT NOT NULL DEFAULT 'N', tb_mod2_12 TEXT NOT NULL DEFAULT 'N',
  tb_mod2_13 TEXT NOT NULL DEFAULT 'N', tb_mod2_14 TEXT NOT NULL DEFAULT 'N', tb_mod2_15 TEXT NOT NULL DEFAULT 'N',
  tb_mod3_1 TEXT NOT NULL DEFAULT 'N', tb_mod3_2 TEXT NOT NULL DEFAULT 'N', tb_mod3_3 TEXT NOT NULL DEFAULT 'N', tb_mod3_4 TEXT NOT NULL DEFAULT 'N', tb_mod3_5 TEXT NOT NULL DEFAULT 'N', tb_mod3_6 TEXT NOT NULL DEFAULT 'N',
  tb_mod3_7 TEXT NOT NULL DEFAULT 'N', tb_mod3_8 TEXT NOT NULL DEFAULT 'N', tb_mod3_9 TEXT NOT NULL DEFAULT 'N', tb_mod3_10 TEXT NOT NULL DEFAULT 'N', tb_mod3_11 TEXT NOT NULL DEFAULT 'N', tb_mod3_12 TEXT NOT NULL DEFAULT 'N',
  tb_mod3_13 TEXT NOT NULL DEFAULT 'N', tb_mod3_14 TEXT NOT NULL DEFAULT 'N', tb_mod3_15 TEXT NOT NULL DEFAULT 'N',
  tb_mod4_1 TEXT NOT NULL DEFAULT 'N', tb_mod4_2 TEXT NOT NULL DEFAULT 'N', tb_mod4_3 TEXT NOT NULL DEFAULT 'N', tb_mod4_4 TEXT NOT NULL DEFAULT 'N', tb_mod4_5 TEXT NOT NULL DEFAULT 'N', tb_mod4_6 TEXT NOT NULL DEFAULT 'N',
  tb_mod4_7 TEXT NOT NULL DEFAULT 'N', tb_mod4_8 TEXT NOT NULL DEFAULT 'N', tb_mod4_9 TEXT NOT NULL DEFAULT 'N', tb_mod4_10 TEXT NOT NULL DEFAULT 'N', tb_mod4_11 TEXT NOT NULL DEFAULT 'N', tb_mod4_12 TEXT NOT NULL DEFAULT 'N',
  tb_mod4_13 TEXT NOT NULL DEFAULT 'N', tb_mod4_14 TEXT NOT NULL DEFAULT 'N', tb_mod4_15 TEXT NOT NULL DEFAULT 'N',
  tb_modsup_1 TEXT NOT NULL DEFAULT 'N', tb_modsup_2 TEXT NOT NULL DEFAULT 'N', tb_modsup_3 TEXT NOT NULL DEFAULT 'N', tb_modsup_4 TEXT NOT NULL DEFAULT 'N', tb_modsup_5 TEXT NOT NULL DEFAULT 'N', tb_modsup_6 TEXT NOT NULL DEFAULT 'N',
  tb_modsup_7 TEXT NOT NULL DEFAULT 'N', tb_modsup_8 TEXT NOT NULL DEFAULT 'N', tb_modsup_9 TEXT NOT NULL DEFAULT 'N', tb_modsup_10 TEXT NOT NULL DEFAULT 'N', tb_modsup_11 TEXT NOT NULL DEFAULT 'N', tb_modsup_12 TEXT NOT NULL DEFAULT 'N',
  tb_modsup_13 TEXT NOT NULL DEFAULT 'N', tb_modsup_14 TEXT NOT NULL DEFAULT 'N', tb_modsup_15 TEXT NOT NULL DEFAULT 'N', tb_modsup_16 TEXT NOT NULL DEFAULT 'N', tb_modsup_17 TEXT NOT NULL DEFAULT 'N', tb_modsup_18 TEXT NOT NULL DEFAULT 'N',
  tb_modsup_19 TEXT NOT NULL DEFAULT 'N', tb_modsup_20 TEXT NOT NULL DEFAULT 'N', tb_modsup_21 TEXT NOT NULL DEFAULT 'N', tb_modsup_22 TEXT NOT NULL DEFAULT 'N', tb_modsup_23 TEXT NOT NULL DEFAULT 'N', tb_modsup_24 TEXT NOT NULL DEFAULT 'N',
  tb_modsup_25 TEXT NOT NULL DEFAULT 'N', tb_modsup_26 TEXT NOT NULL DEFAULT 'N', tb_modsup_27 TEXT NOT NULL DEFAULT 'N', tb_modsup_28 TEXT NOT NULL DEFAULT 'N', tb_modsup_29 TEXT NOT NULL DEFAULT 'N', tb_modsup_30 TEXT NOT NULL DEFAULT 'N',
  tb_modsupext_1 TEXT NOT NULL DEFAULT 'N', tb_modsupext_2 TEXT NOT NULL DEFAULT 'N', tb_modsupext_3 TEXT NOT NULL DEFAULT 'N', tb_modsupext_4 TEXT NOT NULL DEFAULT 'N', tb_modsupext_5 TEXT NOT NULL DEFAULT 'N', tb_modsupext_6 TEXT NOT NULL DEFAULT 'N',
  tb_modsupext_7 TEXT NOT NULL DEFAULT 'N', tb_modsupext_8 TEXT NOT NULL DEFAULT 'N', tb_modsupext_9 TEXT NOT NULL DEFAULT 'N', tb_modsupext_10 TEXT NOT NULL DEFAULT 'N', tb_modsupext_11 TEXT NOT NULL DEFAULT 'N', tb_modsupext_12 TEXT NOT NULL DEFAULT 'N',
  tb_modsupext_13 TEXT NOT NULL DEFAULT 'N', tb_modsupext_14 TEXT NOT NULL DEFAULT 'N', tb_modsupext_15 TEXT NOT NULL DEFAULT 'N', tb_modsupext_16 TEXT NOT NULL DEFAULT 'N', tb_modsupext_17 TEXT NOT NULL DEFAULT 'N', tb_modsupext_18 TEXT NOT NULL DEFAULT 'N',
  tb_modsupext_19 TEXT NOT NULL DEFAULT 'N', tb_modsupext_20 TEXT NOT NULL DEFAULT 'N', tb_modsupext_21 TEXT NOT NULL DEFAULT 'N', tb_modsupext_22 TEXT NOT NULL DEFAULT 'N', tb_modsupext_23 TEXT NOT NULL DEFAULT 'N', tb_modsupext_24 TEXT NOT NULL DEFAULT 'N',
  tb_modsupext_25 TEXT NOT NULL DEFAULT 'N', tb_modsupext_26 TEXT NOT NULL DEFAULT 'N', tb_modsupext_27 TEXT NOT NULL DEFAULT 'N', tb_modsupext_28 TEXT NOT NULL DEFAULT 'N', tb_modsupext_29 TEXT NOT NULL DEFAULT 'N', tb_modsupext_30 TEXT NOT NULL DEFAULT 'N',
  tb_modptn_1 TEXT NOT NULL DEFAULT 'N', tb_modptn_2 TEXT NOT NULL DEFAULT 'N', tb_modptn_3 TEXT NOT NULL DEFAULT 'N', tb_modptn_4 TEXT NOT NULL DEFAULT 'N', tb_modptn_5 TEXT NOT NULL DEFAULT 'N', tb_modptn_6 TEXT NOT NULL DEFAULT 'N',
  tb_modptn_7 TEXT NOT NULL DEFAULT 'N', tb_modptn_8 TEXT NOT NULL DEFAULT 'N', tb_modptn_9 TEXT NOT NULL DEFAULT 'N', tb_modptn_10 TEXT NOT NULL DEFAULT 'N', tb_modptn_11 TEXT NOT NULL DEFAULT 'N', tb_modptn_12 TEXT NOT NULL DEFAULT 'N',
  tb_modptn_13 TEXT NOT NULL DEFAULT 'N', tb_modptn_14 TEXT NOT NULL DEFAULT 'N', tb_modptn_15 TEXT NOT NULL DEFAULT 'N', tb_modptn_16 TEXT NOT NULL DEFAULT 'N', tb_modptn_17 TEXT NOT NULL DEFAULT 'N', tb_modptn_18 TEXT NOT NULL DEFAULT 'N',
  tb_modptn_19 TEXT NOT NULL DEFAULT 'N', tb_modptn_20 TEXT NOT NULL DEFAULT 'N', tb_modptn_21 TEXT NOT NULL DEFAULT 'N', tb_modptn_22 TEXT NOT NULL DEFAULT 'N', tb_modptn_23 TEXT NOT NULL DEFAULT 'N', tb_modptn_24 TEXT NOT NULL DEFAULT 'N',
  tb_modptn_25 TEXT NOT NULL DEFAULT 'N', tb_modptn_26 TEXT NOT NULL DEFAULT 'N', tb_modptn_27 TEXT NOT NULL DEFAULT 'N', tb_modptn_28 TEXT NOT NULL DEFAULT 'N', tb_modptn_29 TEXT NOT NULL DEFAULT 'N', tb_modptn_30 TEXT NOT NULL DEFAULT 'N',
  tb_modptnext_1 TEXT NOT NULL DEFAULT 'N', tb_modptnext_2 TEXT NOT NULL DEFAULT 'N', tb_modptnext_3 TEXT NOT NULL DEFAULT 'N', tb_modptnext_4 TEXT NOT NULL DEFAULT 'N', tb_modptnext_5 TEXT NOT NULL DEFAULT 'N', tb_modptnext_6 TEXT NOT NULL DEFAULT 'N',
  tb_modptnext_7 TEXT NOT NULL DEFAULT 'N', tb_modptnext_8 TEXT NOT NULL DEFAULT 'N', tb_modptnext_9 TEXT NOT NULL DEFAULT 'N', tb_modptnext_10 TEXT NOT NULL DEFAULT 'N', tb_modptnext_11 TEXT NOT NULL DEFAULT 'N', tb_modptnext_12 TEXT NOT NULL DEFAULT 'N',
  tb_modptnext_13 TEXT NOT NULL DEFAULT 'N', tb_modptnext_14 TEXT NOT NULL DEFAULT 'N', tb_modptnext_15 TEXT NOT NULL DEFAULT 'N', tb_modptnext_16 TEXT NOT NULL DEFAULT 'N', tb_modptnext_17 TEXT NOT NULL DEFAULT 'N', tb_modptnext_18 TEXT NOT NULL DEFAULT 'N',
  tb_modptnext_19 TEXT NOT NULL DEFAULT 'N', tb_modptnext_20 TEXT NOT NULL DEFAULT 'N', tb_modptnext_21 TEXT NOT NULL DEFAULT 'N', tb_modptnext_22 TEXT NOT NULL DEFAULT 'N', tb_modptnext_23 TEXT NOT NULL DEFAULT 'N', tb_modptnext_24 TEXT NOT NULL DEFAULT 'N',
  tb_modptnext_25 TEXT NOT NULL DEFAULT 'N', tb_modptnext_26 TEXT NOT NULL DEFAULT 'N', tb_modptnext_27 TEXT NOT NULL DEFAULT 'N', tb_modptnext_28 TEXT NOT NULL DEFAULT 'N', tb_modptnext_29 TEXT NOT NULL DEFAULT 'N', tb_modptnext_30 TEXT NOT NULL DEFAULT 'N');

-- Order of the tables (CLD__MENU.GetOrderTbl).
CREATE TABLE ordertbl (
  ot_order INTEGER, ot_nometab TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, ot_perditta TEXT,
  ot_descr TEXT);

-- VAT codes: probed by CLD__MENU.IsDbValid.
CREATE TABLE tabciva (
  tb_codciva INTEGER NOT NULL PRIMARY KEY, tb_desciva TEXT, tb_aliq REAL);

-- Articles: CLD__MENU.DimensioneMassimaArticoloUsata reads the longest code. Units (CLDLBMENU.ConvQuantUMP):
-- ar_unmis the main one, ar_confez2 a pack of ar_qtacon2 of it, ar_unmis2 with ar_conver of it per
-- main unit, ar_um4 by formula ar_formula of the measures a, b, c (n pieces, k ar_conver); lots
-- (ar_geslotti, ar_codtlox a TABLOTX rule), jobs (ar_gescomm), variants (ar_gesvar, ar_prevar:
-- discounts on the root ar_codroot 'N', the first variant '1', the article 'S').
CREATE TABLE artico (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ar_codart TEXT COLLATE NOCASE NOT NULL,
  ar_descr TEXT, ar_unmis TEXT COLLATE NOCASE, ar_confez2 TEXT COLLATE NOCASE, ar_qtacon2 REAL NOT NULL DEFAULT 0,
  ar_unmis2 TEXT COLLATE NOCASE, ar_conver REAL NOT NULL DEFAULT 0, ar_um4 TEXT COLLATE NOCASE, ar_formula TEXT,
  ar_umintra2 TEXT COLLATE NOCASE, ar_umpdapr TEXT, ar_umpdapra TEXT, ar_perqta REAL NOT NULL DEFAULT 1,
  ar_gruppo INTEGER NOT NULL DEFAULT 0, ar_sotgru INTEGER NOT NULL DEFAULT 0, ar_famprod TEXT COLLATE NOCASE,
  ar_codtagl INTEGER NOT NULL DEFAULT 0, ar_ultfase INTEGER NOT NULL DEFAULT 0,
  ar_geslotti TEXT NOT NULL DEFAULT 'N', ar_codtlox INTEGER NOT NULL DEFAULT 0, ar_gescomm TEXT NOT NULL DEFAULT 'N',
  ar_gesvar TEXT NOT NULL DEFAULT 'N', ar_prevar TEXT, ar_codroot TEXT COLLATE NOCASE, ar_codvar1 TEXT COLLATE NOCASE,
  PRIMARY KEY (codditt, ar_codart));

-- Version of the archives (CLD__MENU.GetVerDB).
CREATE TABLE release (
  rel_sw TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, rel_maior INTEGER, rel_minor INTEGER, rel_pers TEXT);

-- Numbering per company (tabnuma) and general (tabnumg): tb_numprog is the last number used
-- (CLDLBBASE.LegNuma, AggNuma, DelNuma, LegNumg, AggNumg, LegAggRegcDitt).
CREATE TABLE tabnuma (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_numtipo TEXT COLLATE NOCASE NOT NULL,
  tb_numserie TEXT COLLATE NOCASE NOT NULL, tb_numcodl INTEGER NOT NULL, tb_numprog INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, tb_numtipo, tb_numserie, tb_numcodl));
CREATE TABLE tabnumg (
  tb_numtipo TEXT COLLATE NOCASE NOT NULL, tb_numserie TEXT COLLATE NOCASE NOT NULL,
  tb_numcodl INTEGER NOT NULL, tb_numprog INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (tb_numtipo, tb_numserie, tb_numcodl));

-- Currencies (decimals of amounts and prices) and exchange rates by date, stored 'yyyy-MM-dd'.
CREATE TABLE tabvalu (
  tb_codvalu INTEGER NOT NULL PRIMARY KEY, tb_desvalu TEXT, tb_ndecimp INTEGER NOT NULL DEFAULT 2,
  tb_ndecprz INTEGER NOT NULL DEFAULT 2);
CREATE TABLE cambi (
  cb_codvalu INTEGER NOT NULL, cb_data DATETIME NOT NULL, cb_cambio REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (cb_codvalu, cb_data));

-- Accounts, customers and suppliers (an_tipo).
CREATE TABLE anagra (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', an_conto INTEGER NOT NULL,
  an_tipo TEXT COLLATE NOCASE NOT NULL DEFAULT 'C', an_descr1 TEXT, an_descr2 TEXT,
  an_codmast INTEGER NOT NULL DEFAULT 0, an_citta TEXT, an_email TEXT,
  an_pariva TEXT COLLATE NOCASE, an_codfis TEXT COLLATE NOCASE, an_codanag INTEGER NOT NULL DEFAULT 0,
  an_codcontr INTEGER NOT NULL DEFAULT 0, an_contfatt INTEGER NOT NULL DEFAULT 0, an_ultagg DATETIME,
  PRIMARY KEY (codditt, an_conto));

-- Accounting years of the company.
CREATE TABLE esercizi (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', es_escomp INTEGER NOT NULL,
  es_dtinizio DATETIME NOT NULL, es_dtfine DATETIME NOT NULL, PRIMARY KEY (codditt, es_escomp));

-- Units of measure.
CREATE TABLE tabumis (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codumis TEXT COLLATE NOCASE NOT NULL,
  tb_desumis TEXT, PRIMARY KEY (codditt, tb_codumis));

-- Documents being edited: one row per session (dk_datalock) and document.
CREATE TABLE doclock (
  codditt TEXT COLLATE NOCASE NOT NULL, dk_datalock DATETIME NOT NULL, dk_tipork TEXT COLLATE NOCASE NOT NULL,
  dk_anno INTEGER NOT NULL, dk_serie TEXT COLLATE NOCASE NOT NULL, dk_numdoc INTEGER NOT NULL,
  dk_vers INTEGER NOT NULL, dk_opnome TEXT COLLATE NOCASE,
  PRIMARY KEY (codditt, dk_tipork, dk_anno, dk_serie, dk_numdoc, dk_vers, dk_datalock));

-- Instance ids of the work tables of this database (CLDLBBASE.GetTblInstId, ResetTblInstId).
CREATE TABLE tblinstid (
  ti_nomtab TEXT COLLATE NOCASE NOT NULL, ti_instid INTEGER NOT NULL, PRIMARY KEY (ti_nomtab, ti_instid));

INSERT INTO release (rel_sw, rel_maior, rel_minor) VALUES ('Business', 21, 26);
INSERT INTO tabanaz VALUES ('DITTA1', 'Ditta di prova');
INSERT INTO tabinst (codditt, tb_codinst, tb_denom) VALUES ('DITTA1', 1, 'Ditta di prova');
INSERT INTO tabinsg (tb_codinsg, tb_opz_1, tb_maxlencodart, tb_seriemaxlen) VALUES (1, 'E', 18, 1);
INSERT INTO anazmod (codditt, am_modulo)
  WITH RECURSIVE n(m) AS (SELECT 1 UNION ALL SELECT m + 1 FROM n WHERE m < 260)
  SELECT 'DITTA1', m FROM n WHERE m % 100 BETWEEN 1 AND 60;

-- Mail (CLEXXWMAI over CLDXXWMAI): messages (em_id; em_tipo 'B' outbox, 'S' sent), their
-- recipients (emd_tipodes T to, C cc, D bcc, B reference) and attachments, the operators'
-- accounts (emailconf, one per operator and address) and the addresses they send on behalf of.
CREATE TABLE emails (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', em_id INTEGER NOT NULL PRIMARY KEY,
  em_tipo TEXT COLLATE NOCASE, em_cartella TEXT COLLATE NOCASE, em_mitt TEXT COLLATE NOCASE,
  em_nomemitt TEXT, em_tipomitt TEXT, em_opmitt TEXT COLLATE NOCASE, em_leadmitt INTEGER,
  em_contomitt INTEGER, em_ogprogr INTEGER, em_indrisp TEXT COLLATE NOCASE, em_mailserver TEXT COLLATE NOCASE,
  em_oggetto TEXT, em_testomsg TEXT, em_tptesto TEXT, em_charset TEXT, em_letta TEXT,
  em_idmsgest TEXT, em_idmsgserver TEXT COLLATE NOCASE, em_dtorsent DATETIME, em_dtorrec DATETIME,
  em_dtorscad DATETIME, em_inoltrrepl TEXT, em_meeting TEXT, em_richric TEXT, em_prior INTEGER,
  em_tipork TEXT, em_anno INTEGER, em_serie TEXT, em_numord INTEGER, em_vers INTEGER,
  em_numrata INTEGER, em_numcontr INTEGER, em_codoppo INTEGER, em_codcrac INTEGER,
  em_codcamp INTEGER, em_qsprogr INTEGER, em_socodsolu INTEGER, em_codchia INTEGER);
CREATE TABLE emaildes (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', emd_id INTEGER NOT NULL, emd_riga INTEGER NOT NULL,
  emd_tipodes TEXT, emd_dest TEXT COLLATE NOCASE, emd_nomedest TEXT, emd_tipodest TEXT,
  emd_opdest TEXT COLLATE NOCASE, emd_leaddest INTEGER, emd_contodest INTEGER, emd_ogprogr INTEGER,
  PRIMARY KEY (emd_id, emd_riga));
CREATE TABLE emailall (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ema_id INTEGER NOT NULL, ema_riga INTEGER NOT NULL,
  ema_nomf TEXT, ema_cid TEXT, ema_folder TEXT, ema_tipoall TEXT, PRIMARY KEY (ema_id, ema_riga));
CREATE TABLE emailconf (
  em_user TEXT COLLATE NOCASE NOT NULL, em_email TEXT COLLATE NOCASE NOT NULL, em_firmamail TEXT,
  em_configu TEXT, em_nomeservu TEXT, em_portaservu INTEGER, em_securecu TEXT, em_exchuser TEXT,
  em_pwdmail TEXT, em_exchuseru TEXT, em_pwdmailu TEXT, em_useimap TEXT NOT NULL DEFAULT 'N',
  em_nomeserv TEXT, em_portaserv INTEGER, em_securec TEXT, em_authsecure TEXT, em_ultaggmail DATETIME,
  PRIMARY KEY (em_user, em_email));
CREATE TABLE emaildel (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', eda_opnome TEXT COLLATE NOCASE NOT NULL,
  eda_mailserver TEXT COLLATE NOCASE NOT NULL, PRIMARY KEY (codditt, eda_opnome, eda_mailserver));

-- People of the organization (og_coperat an operator, og_conto an account, og_codlead a lead),
-- leads and the alternative destinations of the accounts.
CREATE TABLE organig (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', og_progr INTEGER NOT NULL,
  og_descont TEXT, og_descont2 TEXT, og_email TEXT COLLATE NOCASE, og_coperat TEXT COLLATE NOCASE,
  og_conto INTEGER NOT NULL DEFAULT 0, og_codlead INTEGER NOT NULL DEFAULT 0, og_coddest INTEGER NOT NULL DEFAULT 0,
  og_codruaz TEXT COLLATE NOCASE, og_old TEXT NOT NULL DEFAULT 'N', og_tipork TEXT COLLATE NOCASE,
  og_contatto INTEGER NOT NULL DEFAULT 0, og_titolo TEXT, og_indir TEXT, og_cap TEXT, og_citta TEXT, og_prov TEXT,
  og_stato TEXT, og_datnasc DATETIME, og_sesso TEXT, og_fbuser TEXT, og_fbpwd TEXT, og_twitteruser TEXT,
  og_twitterpwd TEXT, og_skypeuser TEXT, og_skypepwd TEXT, og_telefpers TEXT, og_faxpers TEXT, og_emailpers TEXT,
  og_cellpers TEXT, og_codstco INTEGER NOT NULL DEFAULT 0, og_referente INTEGER NOT NULL DEFAULT 0,
  og_nomeserv TEXT, og_portaserv INTEGER NOT NULL DEFAULT 0, og_securec TEXT NOT NULL DEFAULT 'N',
  og_nomeservu TEXT, og_portaservu INTEGER NOT NULL DEFAULT 0, og_securecu TEXT NOT NULL DEFAULT 'N',
  og_configu TEXT, og_exchuser TEXT, og_pwdmail TEXT, og_exchuseru TEXT, og_pwdmailu TEXT, og_authsecure TEXT,
  og_useimap TEXT NOT NULL DEFAULT 'N', og_ultaggmail DATETIME, og_firmamail TEXT,
  PRIMARY KEY (codditt, og_progr));
CREATE TABLE leads (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', le_codlead INTEGER NOT NULL, le_descr1 TEXT,
  le_descr2 TEXT, le_email TEXT COLLATE NOCASE, le_conto INTEGER NOT NULL DEFAULT 0,
  le_coddest INTEGER NOT NULL DEFAULT 0, le_ultagg DATETIME, le_privacy TEXT NOT NULL DEFAULT 'N',
  le_servdeleted TEXT NOT NULL DEFAULT 'N',
  PRIMARY KEY (codditt, le_codlead));
CREATE TABLE destdiv (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', dd_conto INTEGER NOT NULL,
  dd_coddest INTEGER NOT NULL, PRIMARY KEY (codditt, dd_conto, dd_coddest));

-- Prices (CLDLBMENU.CercaPrezzo, CercaCondCommerciali_*): list lc_listino, or the special price
-- of account lc_conto (and destination lc_coddest) with lc_listino 0, valid from lc_datagg to
-- lc_datscad ('yyyy-MM-dd') and for quantities lc_daquant to lc_aquant.
CREATE TABLE listini (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', lc_progr INTEGER NOT NULL PRIMARY KEY,
  lc_codart TEXT COLLATE NOCASE NOT NULL, lc_listino INTEGER NOT NULL DEFAULT 0,
  lc_conto INTEGER NOT NULL DEFAULT 0, lc_coddest INTEGER NOT NULL DEFAULT 0,
  lc_codvalu INTEGER NOT NULL DEFAULT 0, lc_codtpro INTEGER NOT NULL DEFAULT 0,
  lc_fase INTEGER NOT NULL DEFAULT 0, lc_codlavo INTEGER NOT NULL DEFAULT 0,
  lc_codcas TEXT COLLATE NOCASE NOT NULL DEFAULT ' ', lc_datagg DATETIME NOT NULL,
  lc_datscad DATETIME NOT NULL DEFAULT '2099-12-31', lc_daquant REAL NOT NULL DEFAULT 0,
  lc_aquant REAL NOT NULL DEFAULT 9999999999, lc_prezzo REAL NOT NULL DEFAULT 0,
  lc_perqta REAL NOT NULL DEFAULT 1, lc_unmis TEXT, lc_netto TEXT NOT NULL DEFAULT 'N', lc_tipo TEXT,
  lc_note TEXT, lc_ultagg DATETIME);
-- The price rows with the article code as ar_codart, as the bulk price readers join them to artico
-- (CLDLBMENU.PreparaDatatableListini, CercaCondCommerciali_PreparaDatatableListini).
CREATE VIEW busvw_listini AS SELECT listini.*, lc_codart AS ar_codart FROM listini;

-- Selection lists of accounts (CLD__MENU.GeneraListaSel 'C').
CREATE TABLE tablsel (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codlsel INTEGER NOT NULL, tb_deslsel TEXT,
  tb_dtcomp DATETIME, tb_opnomeinc TEXT COLLATE NOCASE, PRIMARY KEY (codditt, tb_codlsel));
CREATE TABLE listsel (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', lse_codlsel INTEGER NOT NULL,
  lse_conto INTEGER NOT NULL, PRIMARY KEY (codditt, lse_codlsel, lse_conto));

-- Municipalities by cadastral code and foreign states (CLD__MENU.GetComuneFromCo_codcom4).
-- The tax code (CLDLBMENU.GetComunePerCodfisc) looks the town up by code or by name, the state by code.
CREATE TABLE comuni (
  co_codcomu TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, co_denom TEXT COLLATE NOCASE, co_prov TEXT COLLATE NOCASE,
  co_codcom4 TEXT COLLATE NOCASE);
CREATE TABLE tabstat (tb_codstat TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, tb_desstat TEXT, tb_codpercf TEXT COLLATE NOCASE);

-- Document headers (CLD__MENU.SocialRicercaDocumenti), dates stored 'yyyy-MM-dd'; currency
-- (0 the company's), prices with VAT (tm_scorpo 'S'), agent and destination read by the PDF of
-- the document (CLDLBMENU.RitornaDatiDocPerPDF, RitornaDataTablePerPDF).
CREATE TABLE testmag (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tm_tipork TEXT NOT NULL, tm_anno INTEGER NOT NULL,
  tm_serie TEXT NOT NULL, tm_numdoc INTEGER NOT NULL, tm_datdoc DATETIME, tm_conto INTEGER NOT NULL DEFAULT 0,
  tm_valuta INTEGER NOT NULL DEFAULT 0, tm_scorpo TEXT NOT NULL DEFAULT 'N', tm_codagen INTEGER NOT NULL DEFAULT 0,
  tm_coddest INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc));

-- CRM rights of the operators (CLD__MENU.CercaAccessiCrmDaLead): on a lead (acclead), on the
-- leads of another operator (acccrm, opcr_alopnome), on the company (accdito).
CREATE TABLE acclead (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', opcr_opnome TEXT COLLATE NOCASE NOT NULL,
  opcr_codlead INTEGER NOT NULL, opcr_crmvis TEXT, opcr_crmmod TEXT, PRIMARY KEY (codditt, opcr_opnome, opcr_codlead));
CREATE TABLE acccrm (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', opcr_opnome TEXT COLLATE NOCASE NOT NULL,
  opcr_alopnome TEXT COLLATE NOCASE NOT NULL, opcr_crmvis TEXT, opcr_crmmod TEXT, PRIMARY KEY (codditt, opcr_opnome, opcr_alopnome));
CREATE TABLE accdito (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', opdi_opnome TEXT COLLATE NOCASE NOT NULL,
  opdi_abilit TEXT, opdi_crmvis TEXT, opdi_crmmod TEXT, opdi_amm TEXT, PRIMARY KEY (codditt, opdi_opnome));

-- Zoom restricted per table, company, operator and role ('*' any): es_cods the codes shown
-- (es_escludi 'N') or hidden (CLD__MENU.GetDataAutocompletamento).
CREATE TABLE eszoom (
  es_nome TEXT COLLATE NOCASE NOT NULL, es_ditta TEXT COLLATE NOCASE NOT NULL DEFAULT '*',
  es_opnome TEXT COLLATE NOCASE NOT NULL DEFAULT '*', es_ruolo TEXT COLLATE NOCASE NOT NULL DEFAULT '*',
  es_escludi TEXT NOT NULL DEFAULT 'N', es_cods TEXT,
  PRIMARY KEY (es_nome, es_ditta, es_opnome, es_ruolo, es_escludi));

-- Contacts, people shared by the organization rows that point at them (og_contatto): made from
-- organig by CLELBMENU.InizializzaContatti, searched by name (CLDLBMENU.CercaContattiPerNomeCognome).
CREATE TABLE contatti (
  co_progr INTEGER NOT NULL PRIMARY KEY, co_descont TEXT COLLATE NOCASE, co_descont2 TEXT COLLATE NOCASE,
  co_titolo TEXT, co_indir TEXT, co_cap TEXT, co_citta TEXT, co_prov TEXT, co_stato TEXT, co_datnasc DATETIME,
  co_sesso TEXT, co_coperat TEXT COLLATE NOCASE, co_fbuser TEXT, co_fbpwd TEXT, co_twitteruser TEXT,
  co_twitterpwd TEXT, co_skypeuser TEXT, co_skypepwd TEXT, co_telefpers TEXT, co_faxpers TEXT,
  co_emailpers TEXT, co_cellpers TEXT, co_codstco INTEGER NOT NULL DEFAULT 0, co_referente INTEGER NOT NULL DEFAULT 0);

-- Access rules on documents (CLDLBMENU.AccconfGetBlocchi, CLELBMENU.AccconfCheck, with the option
-- GestAccconf): per company ('*' all), operator or role, document type ('0' all but type '1'),
-- series ('*' all), type, warehouse and causals (0 all), what may be inserted, seen, changed, deleted.
CREATE TABLE accconf (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ac_progr INTEGER NOT NULL,
  ac_opnome TEXT COLLATE NOCASE NOT NULL DEFAULT ' ', ac_ruolo TEXT COLLATE NOCASE NOT NULL DEFAULT ' ',
  ac_tipork TEXT NOT NULL DEFAULT '0', ac_serie TEXT COLLATE NOCASE NOT NULL DEFAULT '*',
  ac_tipobf INTEGER NOT NULL DEFAULT 0, ac_magaz INTEGER NOT NULL DEFAULT 0, ac_mmcausale INTEGER NOT NULL DEFAULT 0,
  ac_cgcausale INTEGER NOT NULL DEFAULT 0, ac_ins TEXT NOT NULL DEFAULT 'N', ac_vis TEXT NOT NULL DEFAULT 'N',
  ac_mod TEXT NOT NULL DEFAULT 'N', ac_canc TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (codditt, ac_progr));

-- Shops working offline (CLELBMENU.GPVDiscCheckSerieAbilitata): the install (ro_tipoinst N normal,
-- S the server, C a shop, ro_codstab), the shops (tabstab, default series tb_seriedef) and those
-- that go offline (reoffconf), the tills (tabrepc) of the departments (tabrere) and their series
-- (repcrkconf).
CREATE TABLE reoffline (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1' PRIMARY KEY, ro_tipoinst TEXT NOT NULL DEFAULT 'N',
  ro_codstab INTEGER NOT NULL DEFAULT 0);
CREATE TABLE tabstab (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codstab INTEGER NOT NULL, tb_desstab TEXT,
  tb_seriedef TEXT COLLATE NOCASE, PRIMARY KEY (codditt, tb_codstab));
CREATE TABLE reoffconf (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rc_codstab INTEGER NOT NULL, rc_tipo TEXT,
  PRIMARY KEY (codditt, rc_codstab));
CREATE TABLE tabrere (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codrere INTEGER NOT NULL, tb_desrere TEXT,
  tb_codstab INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, tb_codrere));
CREATE TABLE tabrepc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codrepc TEXT COLLATE NOCASE NOT NULL, tb_desrepc TEXT,
  tb_codrere INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, tb_codrepc));
CREATE TABLE repcrkconf (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rc_codrepc TEXT COLLATE NOCASE NOT NULL,
  rc_serie TEXT COLLATE NOCASE NOT NULL, PRIMARY KEY (codditt, rc_codrepc, rc_serie));

-- Lots: the lot of each article (alo_lotto the id, alo_lottox the code on the label), the stock
-- per article, warehouse, job, lot, phase and location (CLDLBMENU.ScaricaLottox_CercaLotti,
-- CreaAnalottiDaLottox), the lot rules (tablotx: days to expiry, tb_tipocod1-4 'P' a progressive),
-- the quality classes (tabpqua), the company's lot option (anaditac.ac_lotti2: ids made by the program).
CREATE TABLE analotti (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', alo_codart TEXT COLLATE NOCASE NOT NULL,
  alo_lotto INTEGER NOT NULL, alo_lottox TEXT COLLATE NOCASE, alo_codlotx INTEGER NOT NULL DEFAULT 0,
  alo_descr TEXT, alo_dtprep DATETIME, alo_dtscad DATETIME, alo_nazprov TEXT, alo_dtcarbus DATETIME,
  alo_codpqua INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, alo_codart, alo_lotto));
CREATE TABLE lotcpro (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', lp_codart TEXT COLLATE NOCASE NOT NULL,
  lp_magaz INTEGER NOT NULL, lp_commeca INTEGER NOT NULL DEFAULT 0, lp_lotto INTEGER NOT NULL,
  lp_fase INTEGER NOT NULL DEFAULT 0, lp_ubicaz TEXT COLLATE NOCASE NOT NULL DEFAULT ' ',
  lp_esist REAL NOT NULL DEFAULT 0, lp_prenot REAL NOT NULL DEFAULT 0, lp_impeg REAL NOT NULL DEFAULT 0,
  lp_ordin REAL NOT NULL DEFAULT 0, PRIMARY KEY (codditt, lp_codart, lp_magaz, lp_commeca, lp_lotto, lp_fase, lp_ubicaz));
CREATE TABLE tablotx (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codlotx INTEGER NOT NULL, tb_deslotx TEXT,
  tb_ggscad INTEGER NOT NULL DEFAULT 0, tb_tipocod1 TEXT, tb_tipocod2 TEXT, tb_tipocod3 TEXT, tb_tipocod4 TEXT,
  PRIMARY KEY (codditt, tb_codlotx));
CREATE TABLE tabpqua (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codpqua INTEGER NOT NULL, tb_despqua TEXT,
  PRIMARY KEY (codditt, tb_codpqua));
CREATE TABLE anaditac (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1' PRIMARY KEY, ac_dtinipre DATETIME,
  ac_lotti2 TEXT NOT NULL DEFAULT 'N');

-- Barcodes of the articles (CLDLBMENU.TrovaCodartDaBarcode, TrovaBarcodeEAN14): unit, quantity,
-- phase, size; bc_tipo 'U' a pack of bc_quant.
CREATE TABLE barcode (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', bc_code TEXT COLLATE NOCASE NOT NULL,
  bc_codart TEXT COLLATE NOCASE NOT NULL, bc_unmis TEXT COLLATE NOCASE, bc_quant REAL NOT NULL DEFAULT 1,
  bc_fase INTEGER NOT NULL DEFAULT 0, bc_tipo TEXT NOT NULL DEFAULT ' ', bc_tagl TEXT, bc_divisore REAL NOT NULL DEFAULT 1,
  PRIMARY KEY (codditt, bc_code));

-- Warehouses (tb_flclavo 'F'/'X' of a subcontractor, 'C'/'X' on account) and their stock per
-- article and phase (artpro), the stock summed over them (artprox), stock causals (tb_valoriz,
-- tb_vvaloriz: the moves that give a cost), the stock moves (keymag, with movmag their rows).
CREATE TABLE tabmaga (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codmaga INTEGER NOT NULL, tb_desmaga TEXT,
  tb_flclavo TEXT NOT NULL DEFAULT ' ', PRIMARY KEY (codditt, tb_codmaga));
CREATE TABLE artpro (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ap_codart TEXT COLLATE NOCASE NOT NULL,
  ap_magaz INTEGER NOT NULL, ap_fase INTEGER NOT NULL DEFAULT 0, ap_esist REAL NOT NULL DEFAULT 0,
  ap_prenot REAL NOT NULL DEFAULT 0, ap_impeg REAL NOT NULL DEFAULT 0, ap_ordin REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, ap_codart, ap_magaz, ap_fase));
CREATE TABLE artprox (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', apx_codart TEXT COLLATE NOCASE NOT NULL,
  apx_fase INTEGER NOT NULL DEFAULT 0, apx_esist REAL NOT NULL DEFAULT 0, apx_prenot REAL NOT NULL DEFAULT 0,
  apx_impeg REAL NOT NULL DEFAULT 0, apx_ordin REAL NOT NULL DEFAULT 0, apx_giaini REAL NOT NULL DEFAULT 0,
  apx_vgiaini REAL NOT NULL DEFAULT 0, apx_qtalif REAL NOT NULL DEFAULT 0, apx_vqtalif REAL NOT NULL DEFAULT 0,
  apx_ultcos REAL NOT NULL DEFAULT 0, apx_peucos REAL NOT NULL DEFAULT 0, PRIMARY KEY (codditt, apx_codart, apx_fase));
CREATE TABLE tabcaum (
  tb_codcaum INTEGER NOT NULL PRIMARY KEY, tb_descaum TEXT, tb_valoriz INTEGER NOT NULL DEFAULT 0,
  tb_vvaloriz INTEGER NOT NULL DEFAULT 0);
CREATE TABLE keymag (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', km_tipork TEXT NOT NULL, km_anno INTEGER NOT NULL,
  km_serie TEXT NOT NULL, km_numdoc INTEGER NOT NULL, km_riga INTEGER NOT NULL, km_codart TEXT COLLATE NOCASE,
  km_fase INTEGER NOT NULL DEFAULT 0, km_magaz INTEGER NOT NULL DEFAULT 0, km_causale INTEGER NOT NULL DEFAULT 0,
  km_conto INTEGER NOT NULL DEFAULT 0, km_carscar INTEGER NOT NULL DEFAULT 0, km_aammgg DATETIME,
  PRIMARY KEY (codditt, km_tipork, km_anno, km_serie, km_numdoc, km_riga));
CREATE TABLE movmag (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mm_tipork TEXT NOT NULL, mm_anno INTEGER NOT NULL,
  mm_serie TEXT NOT NULL, mm_numdoc INTEGER NOT NULL, mm_riga INTEGER NOT NULL, mm_codart TEXT COLLATE NOCASE,
  mm_descr TEXT, mm_quant REAL NOT NULL DEFAULT 0, mm_valore REAL NOT NULL DEFAULT 0, mm_numpex REAL NOT NULL DEFAULT 0,
  mm_numpac REAL NOT NULL DEFAULT 0, mm_perqta REAL NOT NULL DEFAULT 1, mm_stasino TEXT NOT NULL DEFAULT 'S',
  mm_codrepr1 INTEGER NOT NULL DEFAULT 0, mm_codrepr2 INTEGER NOT NULL DEFAULT 0, mm_codrepr3 INTEGER NOT NULL DEFAULT 0,
  mm_codrepr4 INTEGER NOT NULL DEFAULT 0, mm_codrepr5 INTEGER NOT NULL DEFAULT 0, mm_codrepr6 INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, mm_tipork, mm_anno, mm_serie, mm_numdoc, mm_riga));

-- Discounts (CLDLBMENU.ScriviSconto, CercaCondCommerciali_RitornaListaSconti): of an article (' '
-- all) for an account and destination or discount classes of customer and article, from a date.
CREATE TABLE sconti (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', so_codart TEXT COLLATE NOCASE NOT NULL DEFAULT ' ',
  so_conto INTEGER NOT NULL DEFAULT 0, so_coddest INTEGER NOT NULL DEFAULT 0, so_clscan INTEGER NOT NULL DEFAULT 0,
  so_clscar INTEGER NOT NULL DEFAULT 0, so_codtpro INTEGER NOT NULL DEFAULT 0, so_daquant REAL NOT NULL DEFAULT 0,
  so_datagg DATETIME NOT NULL, so_datscad DATETIME NOT NULL DEFAULT '2099-12-31', so_aquant REAL NOT NULL DEFAULT 9999999999,
  so_unmis TEXT, so_scont1 REAL NOT NULL DEFAULT 0, so_scont2 REAL NOT NULL DEFAULT 0, so_scont3 REAL NOT NULL DEFAULT 0,
  so_scont4 REAL NOT NULL DEFAULT 0, so_scont5 REAL NOT NULL DEFAULT 0, so_scont6 REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, so_codart, so_conto, so_coddest, so_clscan, so_clscar, so_codtpro, so_daquant, so_datagg));

-- Agents (tb_agetipodir the kind of agent, CLDLBMENU.CercaCondCommerciali_CercaAgenteTipo).
CREATE TABLE tabcage (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcage INTEGER NOT NULL, tb_descage TEXT,
  tb_agetipodir INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, tb_codcage));

-- Promotions (CLDLBMENU.CaricaPromoDaTipoTessera, CaricaPromoSpecificheCliente, TrovaNumeroUsiPromo,
-- CLELBMENU.CalcolaPromozioni): kind tb_tipopr (V points per tb_valric of value, Q per tb_qtaric
-- pieces, ...), the articles (one, a list of lsa_, a group, subgroup or family, or all with
-- tb_fltutti 'S'), dates, hours and days, department; the cards (tabrett, refites) and customers
-- (relinkpc) they are linked to, the departments and shops (rereprom), selection lists of articles
-- (listsar), sizes (tabtagl), the documents of the tills (testmagc).
CREATE TABLE tabrepr (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codrepr INTEGER NOT NULL, tb_desrepr TEXT,
  tb_tipopr TEXT NOT NULL DEFAULT 'V', tb_valmin REAL NOT NULL DEFAULT 0, tb_fltutti TEXT NOT NULL DEFAULT 'S',
  tb_codart TEXT COLLATE NOCASE, tb_codlsar INTEGER NOT NULL DEFAULT 0, tb_gruppo INTEGER NOT NULL DEFAULT 0,
  tb_sotgru INTEGER NOT NULL DEFAULT 0, tb_codcfam TEXT COLLATE NOCASE, tb_valric REAL NOT NULL DEFAULT 0,
  tb_qtaric REAL NOT NULL DEFAULT 0, tb_codrere INTEGER NOT NULL DEFAULT 0, tb_nprclie INTEGER NOT NULL DEFAULT 0,
  tb_datini DATETIME NOT NULL DEFAULT '1900-01-01', tb_datfin DATETIME NOT NULL DEFAULT '2099-12-31',
  tb_orini REAL NOT NULL DEFAULT 0, tb_orfin REAL NOT NULL DEFAULT 24, tb_fllun TEXT NOT NULL DEFAULT 'S',
  tb_flmar TEXT NOT NULL DEFAULT 'S', tb_flmer TEXT NOT NULL DEFAULT 'S', tb_flgio TEXT NOT NULL DEFAULT 'S',
  tb_flven TEXT NOT NULL DEFAULT 'S', tb_flsab TEXT NOT NULL DEFAULT 'S', tb_fldom TEXT NOT NULL DEFAULT 'S',
  PRIMARY KEY (codditt, tb_codrepr));
CREATE TABLE relinkpt (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rel_codrepr INTEGER NOT NULL, rel_codrett INTEGER NOT NULL,
  rel_prior INTEGER NOT NULL DEFAULT 0, rel_abilitato TEXT NOT NULL DEFAULT 'S', PRIMARY KEY (codditt, rel_codrepr, rel_codrett));
CREATE TABLE relinkpc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rel_progr INTEGER NOT NULL, rel_codrepr INTEGER NOT NULL,
  rel_conto INTEGER NOT NULL, rel_datini DATETIME NOT NULL, rel_datfin DATETIME NOT NULL, PRIMARY KEY (codditt, rel_progr));
CREATE TABLE rereprom (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rp_codrepr INTEGER NOT NULL, rp_codrere INTEGER NOT NULL DEFAULT 0,
  rp_codstab INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, rp_codrepr, rp_codrere, rp_codstab));
CREATE TABLE tabrett (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codrett INTEGER NOT NULL, tb_desrett TEXT,
  tb_tipo TEXT NOT NULL DEFAULT 'N', tb_sologpv TEXT NOT NULL DEFAULT 'N', tb_dtscad DATETIME NOT NULL DEFAULT '2099-12-31',
  PRIMARY KEY (codditt, tb_codrett));
CREATE TABLE refites (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ret_codtes INTEGER NOT NULL, ret_codrett INTEGER NOT NULL,
  ret_conto INTEGER NOT NULL DEFAULT 0, ret_coddest INTEGER NOT NULL DEFAULT 0, ret_codcage INTEGER NOT NULL DEFAULT 0,
  ret_dtiniz DATETIME NOT NULL, ret_dtscad DATETIME NOT NULL, ret_value REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, ret_codtes));
CREATE TABLE listsar (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', lsa_codlsar INTEGER NOT NULL, lsa_riga INTEGER NOT NULL,
  lsa_codart TEXT COLLATE NOCASE NOT NULL, lsa_fase INTEGER NOT NULL DEFAULT 0, lsa_esist REAL NOT NULL DEFAULT 0,
  lsa_note TEXT, PRIMARY KEY (codditt, lsa_codlsar, lsa_riga));
CREATE TABLE tabtagl (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codtagl INTEGER NOT NULL, tb_destagl TEXT,
  PRIMARY KEY (codditt, tb_codtagl));
CREATE TABLE testmagc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tm_tipork TEXT NOT NULL, tm_anno INTEGER NOT NULL,
  tm_serie TEXT NOT NULL, tm_numdoc INTEGER NOT NULL, tm_retail TEXT NOT NULL DEFAULT 'N', tm_datpromo DATETIME,
  PRIMARY KEY (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc));

-- Headers of orders (testord) and offers (testoff, in versions), read to name a document's PDF
-- (CLDLBMENU.RitornaDataTablePerPDF).
CREATE TABLE testord (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', td_tipork TEXT NOT NULL, td_anno INTEGER NOT NULL,
  td_serie TEXT NOT NULL, td_numord INTEGER NOT NULL, td_conto INTEGER NOT NULL DEFAULT 0,
  td_valuta INTEGER NOT NULL DEFAULT 0, td_scorpo TEXT NOT NULL DEFAULT 'N', td_codagen INTEGER NOT NULL DEFAULT 0,
  td_coddest INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, td_tipork, td_anno, td_serie, td_numord));
CREATE TABLE testoff (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', td_tipork TEXT NOT NULL, td_anno INTEGER NOT NULL,
  td_serie TEXT NOT NULL, td_numord INTEGER NOT NULL, td_vers INTEGER NOT NULL DEFAULT 0,
  td_conto INTEGER NOT NULL DEFAULT 0, td_codlead INTEGER NOT NULL DEFAULT 0, td_valuta INTEGER NOT NULL DEFAULT 0,
  td_scorpo TEXT NOT NULL DEFAULT 'N', td_codagen INTEGER NOT NULL DEFAULT 0, td_coddest INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, td_tipork, td_anno, td_serie, td_numord, td_vers));

-- Attached files (CLDLBMENU.SalvaAllole, GetAllole, SovrascriviAllole, CancellaAllolePDF): of a
-- document (ao_tipo 'M' stock, 'O' orders, '!' offers; ao_tipork 'F' a file), article, job, lot or
-- serial; ao_progress numbered by TABNUMA 'OO', ao_redattore 'BUSINESS-' and the operator.
CREATE TABLE allole (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ao_progress INTEGER NOT NULL, ao_tipo TEXT NOT NULL,
  ao_codice INTEGER NOT NULL DEFAULT 0, ao_strcod TEXT COLLATE NOCASE NOT NULL DEFAULT ' ',
  ao_tipodoc TEXT NOT NULL DEFAULT ' ', ao_annodoc INTEGER NOT NULL DEFAULT 0, ao_seriedoc TEXT NOT NULL DEFAULT ' ',
  ao_numdoc INTEGER NOT NULL DEFAULT 0, ao_rigadoc INTEGER NOT NULL DEFAULT 0, ao_commeca INTEGER NOT NULL DEFAULT 0,
  ao_lotto INTEGER NOT NULL DEFAULT 0, ao_matric TEXT COLLATE NOCASE NOT NULL DEFAULT ' ', ao_descr TEXT,
  ao_classe TEXT, ao_classeole TEXT, ao_descr2 TEXT, ao_argom TEXT, ao_ultagg DATETIME, ao_datins DATETIME,
  ao_ubicaz TEXT, ao_autore TEXT, ao_redattore TEXT, ao_progresl INTEGER NOT NULL DEFAULT 0, ao_cartella TEXT,
  ao_nomedoc TEXT COLLATE NOCASE, ao_tipork TEXT NOT NULL DEFAULT ' ', ao_controp INTEGER NOT NULL DEFAULT 0,
  ao_codlead INTEGER NOT NULL DEFAULT 0, ao_codoppo INTEGER NOT NULL DEFAULT 0, ao_codchia INTEGER NOT NULL DEFAULT 0,
  ao_numcontr INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, ao_progress));

-- Data warehouse: the dimensions of each scenario (tabdime: column tb_fieldname, its description
-- tb_fieldnamd, alias, kind), the scenarios (tabscen), the descriptions of the values of the
-- extension combos (tabaext, tb_helpcom<combo>_<letter>, CLDLBMENU.ComponiCaseAnaext).
CREATE TABLE tabdime (
  tb_coddimd INTEGER NOT NULL PRIMARY KEY, tb_desdimd TEXT, tb_scenario INTEGER NOT NULL DEFAULT 1,
  tb_alias TEXT, tb_fieldname TEXT, tb_fieldnamd TEXT, tb_tipo TEXT, tb_flcombo TEXT NOT NULL DEFAULT 'N');
CREATE TABLE tabscen (
  tb_codscen INTEGER NOT NULL PRIMARY KEY, tb_desscen TEXT, tb_elabora TEXT NOT NULL DEFAULT 'S',
  tb_da INTEGER NOT NULL DEFAULT 0, tb_a INTEGER NOT NULL DEFAULT 0, tb_order TEXT);
CREATE TABLE tabaext (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_tipork TEXT NOT NULL,
  tb_helpcom1_A TEXT, tb_helpcom1_B TEXT, tb_helpcom1_C TEXT, tb_helpcom1_D TEXT, tb_helpcom1_E TEXT,
  tb_helpcom1_F TEXT, tb_helpcom1_G TEXT, tb_helpcom1_H TEXT, tb_helpcom1_I TEXT,
  tb_helpcom2_A TEXT, tb_helpcom2_B TEXT, tb_helpcom2_C TEXT, tb_helpcom2_D TEXT, tb_helpcom2_E TEXT,
  tb_helpcom3_A TEXT, tb_helpcom3_B TEXT, tb_helpcom3_C TEXT, tb_helpcom3_D TEXT, tb_helpcom3_E TEXT,
  tb_helpcom3_F TEXT, tb_helpcom3_G TEXT, tb_helpcom3_H TEXT, tb_helpcom3_I TEXT, tb_helpcom3_L TEXT,
  tb_helpcom3_M TEXT, tb_helpcom3_N TEXT, tb_helpcom3_O TEXT, tb_helpcom3_P TEXT, tb_helpcom3_Q TEXT,
  tb_helpcom3_R TEXT, tb_helpcom3_S TEXT, tb_helpcom3_T TEXT, tb_helpcom3_U TEXT, tb_helpcom3_V TEXT,
  PRIMARY KEY (codditt, tb_tipork));

-- The order rows (movord) with their keys by delivery date (keyord): the future availability
-- (CLD__MENU.GetDisponFutura, with artpro and tabmaga).
CREATE TABLE movord (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mo_tipork TEXT NOT NULL, mo_anno INTEGER NOT NULL,
  mo_serie TEXT NOT NULL, mo_numord INTEGER NOT NULL, mo_riga INTEGER NOT NULL, mo_quant REAL NOT NULL DEFAULT 0,
  mo_quaeva REAL NOT NULL DEFAULT 0, mo_flevas TEXT NOT NULL DEFAULT 'N',
  PRIMARY KEY (codditt, mo_tipork, mo_anno, mo_serie, mo_numord, mo_riga));
CREATE TABLE keyord (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ko_tipork TEXT NOT NULL, ko_anno INTEGER NOT NULL,
  ko_serie TEXT NOT NULL, ko_numord INTEGER NOT NULL, ko_riga INTEGER NOT NULL, ko_codart TEXT COLLATE NOCASE NOT NULL,
  ko_fase INTEGER NOT NULL DEFAULT 0, ko_magaz INTEGER NOT NULL, ko_datcons DATETIME,
  ko_ordin REAL NOT NULL DEFAULT 0, ko_impeg REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, ko_tipork, ko_anno, ko_serie, ko_numord, ko_riga));
