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

-- Articles: CLD__MENU.DimensioneMassimaArticoloUsata reads the longest code.
CREATE TABLE artico (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ar_codart TEXT COLLATE NOCASE NOT NULL,
  ar_descr TEXT, PRIMARY KEY (codditt, ar_codart));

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
  an_codcontr INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, an_conto));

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
  em_nomeserv TEXT, em_portaserv INTEGER, em_securec TEXT, PRIMARY KEY (em_user, em_email));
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
  PRIMARY KEY (codditt, og_progr));
CREATE TABLE leads (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', le_codlead INTEGER NOT NULL, le_descr1 TEXT,
  le_descr2 TEXT, le_email TEXT COLLATE NOCASE, le_conto INTEGER NOT NULL DEFAULT 0,
  le_coddest INTEGER NOT NULL DEFAULT 0, le_servdeleted TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (codditt, le_codlead));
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
  lc_perqta REAL NOT NULL DEFAULT 1, lc_unmis TEXT, lc_netto TEXT NOT NULL DEFAULT 'N', lc_tipo TEXT);

-- Selection lists of accounts (CLD__MENU.GeneraListaSel 'C').
CREATE TABLE tablsel (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codlsel INTEGER NOT NULL, tb_deslsel TEXT,
  tb_dtcomp DATETIME, tb_opnomeinc TEXT COLLATE NOCASE, PRIMARY KEY (codditt, tb_codlsel));
CREATE TABLE listsel (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', lse_codlsel INTEGER NOT NULL,
  lse_conto INTEGER NOT NULL, PRIMARY KEY (codditt, lse_codlsel, lse_conto));

-- Municipalities by cadastral code and foreign states (CLD__MENU.GetComuneFromCo_codcom4).
CREATE TABLE comuni (
  co_codcomu INTEGER NOT NULL PRIMARY KEY, co_denom TEXT, co_prov TEXT, co_codcom4 TEXT COLLATE NOCASE);
CREATE TABLE tabstat (tb_codstat INTEGER NOT NULL PRIMARY KEY, tb_desstat TEXT, tb_codpercf TEXT COLLATE NOCASE);

-- Document headers (CLD__MENU.SocialRicercaDocumenti), dates stored 'yyyy-MM-dd'.
CREATE TABLE testmag (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tm_tipork TEXT NOT NULL, tm_anno INTEGER NOT NULL,
  tm_serie TEXT NOT NULL, tm_numdoc INTEGER NOT NULL, tm_datdoc DATETIME, tm_conto INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc));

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

-- Stock by article, phase and warehouse, the warehouses, and the order rows (movord) with their
-- keys by delivery date (keyord): the future availability (CLD__MENU.GetDisponFutura).
CREATE TABLE artpro (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ap_codart TEXT COLLATE NOCASE NOT NULL,
  ap_fase INTEGER NOT NULL DEFAULT 0, ap_magaz INTEGER NOT NULL, ap_esist REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, ap_codart, ap_fase, ap_magaz));
CREATE TABLE tabmaga (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codmaga INTEGER NOT NULL, tb_desmaga TEXT,
  PRIMARY KEY (codditt, tb_codmaga));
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

-- Files linked to articles, documents, leads... (CLDLBMENU.SalvaAllole, GetAllole,
-- CancellaAllolePDF); ao_progress from the "OO" numbering.
CREATE TABLE allole (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ao_progress INTEGER NOT NULL, ao_tipo TEXT,
  ao_codice INTEGER NOT NULL DEFAULT 0, ao_strcod TEXT COLLATE NOCASE, ao_tipodoc TEXT, ao_annodoc INTEGER NOT NULL DEFAULT 0,
  ao_seriedoc TEXT, ao_numdoc INTEGER NOT NULL DEFAULT 0, ao_rigadoc INTEGER NOT NULL DEFAULT 0,
  ao_commeca INTEGER NOT NULL DEFAULT 0, ao_lotto INTEGER NOT NULL DEFAULT 0, ao_matric TEXT, ao_descr TEXT,
  ao_classe TEXT, ao_classeole TEXT, ao_descr2 TEXT, ao_argom TEXT, ao_ultagg DATETIME, ao_datins DATETIME,
  ao_ubicaz TEXT, ao_autore TEXT, ao_redattore TEXT, ao_progresl INTEGER, ao_cartella TEXT, ao_nomedoc TEXT,
  ao_tipork TEXT, ao_controp INTEGER NOT NULL DEFAULT 0, ao_codlead INTEGER NOT NULL DEFAULT 0,
  ao_codoppo INTEGER NOT NULL DEFAULT 0, ao_codchia INTEGER NOT NULL DEFAULT 0, ao_numcontr INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, ao_progress));
