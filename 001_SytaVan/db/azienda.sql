-- Company database (CLE__APP.DBTIPO.DBAZI) named in the aziende row of the procedures database,
-- in SQLite form: the tables the login reads and one company, DITTA1. The default of codditt is
-- the only company of the database (CLD__MENU.GetDefCodditt reads it).

-- Companies (CLD__MENU.DittaEsistente, CLD__BASE.LegInstDitt); the last stock closing tb_dtulap
-- (CLDLBMENU.CercaCostoMedioPond) and analytic closing tb_dtulaca (TestPreCancellaRegInPriana2); the
-- chart of accounts tb_azcodpcon (CLD__MENU.GetDataAutocompletamento of accounts, masters, causals).
CREATE TABLE tabanaz (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1' PRIMARY KEY, tb_azrags1 TEXT, tb_dtulap DATETIME,
  tb_dtulaca DATETIME, tb_azcodpcon TEXT COLLATE NOCASE);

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
-- discounts on the root ar_codroot 'N', the first variant '1', the article 'S'). The others are those
-- CLDLBMENU.CreaArticoDaArtest writes, with the values it gives them as defaults, the classes ar_codcla1-5
-- (RiempiTTStMats, busvw_artico_cla1-5) and the combos ar_xcombo1-3 of the extensions (ComponiCaseArtiext).
CREATE TABLE artico (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ar_codart TEXT COLLATE NOCASE NOT NULL,
  ar_descr TEXT, ar_unmis TEXT COLLATE NOCASE, ar_confez2 TEXT COLLATE NOCASE, ar_qtacon2 REAL NOT NULL DEFAULT 0,
  ar_unmis2 TEXT COLLATE NOCASE, ar_conver REAL NOT NULL DEFAULT 0, ar_um4 TEXT COLLATE NOCASE, ar_formula TEXT,
  ar_umintra2 TEXT COLLATE NOCASE, ar_umpdapr TEXT, ar_umpdapra TEXT, ar_perqta REAL NOT NULL DEFAULT 1,
  ar_gruppo INTEGER NOT NULL DEFAULT 0, ar_sotgru INTEGER NOT NULL DEFAULT 0, ar_famprod TEXT COLLATE NOCASE,
  ar_codtagl INTEGER NOT NULL DEFAULT 0, ar_ultfase INTEGER NOT NULL DEFAULT 0,
  ar_geslotti TEXT NOT NULL DEFAULT 'N', ar_codtlox INTEGER NOT NULL DEFAULT 0, ar_gescomm TEXT NOT NULL DEFAULT 'N',
  ar_gesvar TEXT NOT NULL DEFAULT 'N', ar_prevar TEXT, ar_codroot TEXT COLLATE NOCASE, ar_codvar1 TEXT COLLATE NOCASE,
  ar_codvar2 TEXT COLLATE NOCASE, ar_codvar3 TEXT COLLATE NOCASE, ar_codalt TEXT COLLATE NOCASE, ar_desint TEXT, ar_tipo TEXT,
  ar_forn INTEGER NOT NULL DEFAULT 0, ar_forn2 INTEGER NOT NULL DEFAULT 0, ar_codiva INTEGER NOT NULL DEFAULT 0,
  ar_controp INTEGER NOT NULL DEFAULT 0, ar_controa INTEGER NOT NULL DEFAULT 0, ar_contros INTEGER NOT NULL DEFAULT 0,
  ar_catlifo INTEGER NOT NULL DEFAULT 0, ar_claprov INTEGER NOT NULL DEFAULT 0, ar_clascon INTEGER NOT NULL DEFAULT 0,
  ar_ubicaz TEXT COLLATE NOCASE, ar_scomin REAL NOT NULL DEFAULT 0, ar_scomax REAL NOT NULL DEFAULT 0,
  ar_minord REAL NOT NULL DEFAULT 0, ar_ggrior INTEGER NOT NULL DEFAULT 0, ar_sostit TEXT COLLATE NOCASE,
  ar_sostituito TEXT COLLATE NOCASE, ar_reparto INTEGER NOT NULL DEFAULT 0, ar_stalist TEXT NOT NULL DEFAULT 'S',
  ar_ultagg DATETIME, ar_contriva TEXT, ar_oragg INTEGER NOT NULL DEFAULT 0, ar_datins DATETIME,
  ar_orins INTEGER NOT NULL DEFAULT 0, ar_tipprom INTEGER NOT NULL DEFAULT 0, ar_numecr INTEGER NOT NULL DEFAULT 0,
  ar_areacm3 REAL NOT NULL DEFAULT 0, ar_codvuo INTEGER NOT NULL DEFAULT 0, ar_flricmar TEXT NOT NULL DEFAULT 'R',
  ar_codpdon INTEGER NOT NULL DEFAULT 0, ar_ricar1 REAL NOT NULL DEFAULT 0, ar_ricar2 REAL NOT NULL DEFAULT 0,
  ar_garacq INTEGER NOT NULL DEFAULT 0, ar_garven INTEGER NOT NULL DEFAULT 0, ar_prorig TEXT, ar_percvst REAL NOT NULL DEFAULT 0,
  ar_codnomc TEXT, ar_pesolor REAL NOT NULL DEFAULT 0, ar_pesonet REAL NOT NULL DEFAULT 0, ar_paeorig TEXT,
  ar_livmindb INTEGER NOT NULL DEFAULT 0, ar_coddb TEXT COLLATE NOCASE, ar_stainv TEXT NOT NULL DEFAULT 'S',
  ar_consmrp TEXT NOT NULL DEFAULT 'S', ar_stasche TEXT NOT NULL DEFAULT 'S', ar_inesaur TEXT NOT NULL DEFAULT 'N', ar_note TEXT,
  ar_tipoopz TEXT NOT NULL DEFAULT ' ', ar_polriord TEXT NOT NULL DEFAULT 'G', ar_fpfence INTEGER NOT NULL DEFAULT 0,
  ar_rrfence INTEGER NOT NULL DEFAULT 0, ar_critico TEXT NOT NULL DEFAULT 'N', ar_nummisure INTEGER NOT NULL DEFAULT 0,
  ar_pesoca REAL NOT NULL DEFAULT 1, ar_gestmatr TEXT NOT NULL DEFAULT 'N', ar_umdapr TEXT NOT NULL DEFAULT 'P',
  ar_umdapra TEXT NOT NULL DEFAULT 'P', ar_magstock INTEGER NOT NULL DEFAULT 0, ar_magprod INTEGER NOT NULL DEFAULT 0,
  ar_magvend INTEGER NOT NULL DEFAULT 0, ar_codappr INTEGER NOT NULL DEFAULT 0, ar_codmarc INTEGER NOT NULL DEFAULT 0,
  ar_tipokit TEXT NOT NULL DEFAULT ' ', ar_fcorrlt INTEGER NOT NULL DEFAULT 0, ar_magnoconf INTEGER NOT NULL DEFAULT 0,
  ar_codtipa INTEGER NOT NULL DEFAULT 0, ar_verdb INTEGER NOT NULL DEFAULT 0, ar_blocco TEXT NOT NULL DEFAULT 'N',
  ar_opnome TEXT COLLATE NOCASE, ar_gif1 TEXT, ar_gif2 TEXT, ar_ggant INTEGER NOT NULL DEFAULT 0,
  ar_ggpost INTEGER NOT NULL DEFAULT 0, ar_gescon TEXT NOT NULL DEFAULT 'N', ar_flmod TEXT, ar_codimba INTEGER NOT NULL DEFAULT 0,
  ar_misura1 REAL NOT NULL DEFAULT 0, ar_misura2 REAL NOT NULL DEFAULT 0, ar_misura3 REAL NOT NULL DEFAULT 0,
  ar_gesubic TEXT NOT NULL DEFAULT 'N', ar_gesfasi TEXT NOT NULL DEFAULT 'N', ar_volume REAL NOT NULL DEFAULT 0,
  ar_makebuy TEXT NOT NULL DEFAULT ' ', ar_sublotto REAL NOT NULL DEFAULT 0, ar_maxlotto REAL NOT NULL DEFAULT 0,
  ar_ggragg INTEGER NOT NULL DEFAULT 1, ar_ripriord TEXT NOT NULL DEFAULT 'N', ar_perragg TEXT NOT NULL DEFAULT 'G',
  ar_gestser TEXT NOT NULL DEFAULT 'N', ar_tipitemcp3 TEXT NOT NULL DEFAULT 'R', ar_anno INTEGER NOT NULL DEFAULT 0,
  ar_codstag INTEGER NOT NULL DEFAULT 0, ar_cartric TEXT, ar_cartcanas TEXT, ar_cartcanol TEXT, ar_scosic REAL NOT NULL DEFAULT 0,
  ar_codcla1 TEXT COLLATE NOCASE, ar_codcla2 TEXT COLLATE NOCASE, ar_codcla3 TEXT COLLATE NOCASE, ar_codcla4 TEXT COLLATE NOCASE,
  ar_codcla5 TEXT COLLATE NOCASE, ar_xcombo1 TEXT, ar_xcombo2 TEXT, ar_xcombo3 TEXT,
  PRIMARY KEY (codditt, ar_codart));

-- Version of the archives (CLD__MENU.GetVerDB); rel_dbpers 'S' a customized database (CLE__MENU.GetPersDB).
CREATE TABLE release (
  rel_sw TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, rel_maior INTEGER, rel_minor INTEGER, rel_pers TEXT,
  rel_dbpers TEXT NOT NULL DEFAULT 'N');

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

-- Accounts, customers and suppliers (an_tipo), with the state, zone, category, channel, classes and
-- agents that the data-warehouse dimensions join; the acronym an_siglaric and address an_indir that
-- Autocomplete searches too (CLD__MENU.GetDataAutocompletamento by nAutocompleteAnagraSuCod), as of leads.
CREATE TABLE anagra (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', an_conto INTEGER NOT NULL,
  an_tipo TEXT COLLATE NOCASE NOT NULL DEFAULT 'C', an_descr1 TEXT, an_descr2 TEXT,
  an_codmast INTEGER NOT NULL DEFAULT 0, an_citta TEXT, an_email TEXT,
  an_pariva TEXT COLLATE NOCASE, an_codfis TEXT COLLATE NOCASE, an_codanag INTEGER NOT NULL DEFAULT 0,
  an_codcontr INTEGER NOT NULL DEFAULT 0, an_contfatt INTEGER NOT NULL DEFAULT 0, an_ultagg DATETIME,
  an_codpcon TEXT COLLATE NOCASE, an_stato TEXT COLLATE NOCASE, an_zona INTEGER NOT NULL DEFAULT 0,
  an_categ INTEGER NOT NULL DEFAULT 0, an_codcana INTEGER NOT NULL DEFAULT 0, an_claprov INTEGER NOT NULL DEFAULT 0,
  an_clascon INTEGER NOT NULL DEFAULT 0, an_agente INTEGER NOT NULL DEFAULT 0, an_agente2 INTEGER NOT NULL DEFAULT 0,
  an_siglaric TEXT COLLATE NOCASE, an_indir TEXT, PRIMARY KEY (codditt, an_conto));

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
INSERT INTO tabanaz (codditt, tb_azrags1) VALUES ('DITTA1', 'Ditta di prova');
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
  og_useimap TEXT NOT NULL DEFAULT 'N', og_ultaggmail DATETIME, og_firmamail TEXT, og_codcont INTEGER NOT NULL DEFAULT 0,
  og_codcage INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, og_progr));
CREATE TABLE leads (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', le_codlead INTEGER NOT NULL, le_descr1 TEXT,
  le_descr2 TEXT, le_email TEXT COLLATE NOCASE, le_conto INTEGER NOT NULL DEFAULT 0,
  le_coddest INTEGER NOT NULL DEFAULT 0, le_ultagg DATETIME, le_privacy TEXT NOT NULL DEFAULT 'N',
  le_servdeleted TEXT NOT NULL DEFAULT 'N',
  le_stato TEXT COLLATE NOCASE, le_zona INTEGER NOT NULL DEFAULT 0, le_categ INTEGER NOT NULL DEFAULT 0,
  le_codcana INTEGER NOT NULL DEFAULT 0, le_clascon INTEGER NOT NULL DEFAULT 0, le_agente INTEGER NOT NULL DEFAULT 0,
  le_agente2 INTEGER NOT NULL DEFAULT 0, le_codperv INTEGER NOT NULL DEFAULT 0, le_opinc INTEGER NOT NULL DEFAULT 0,
  le_codcptr INTEGER NOT NULL DEFAULT 0, le_codpartn INTEGER NOT NULL DEFAULT 0,
  le_siglaric TEXT COLLATE NOCASE, le_indir TEXT, le_citta TEXT, PRIMARY KEY (codditt, le_codlead));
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
CREATE TABLE tabstat (tb_codstat TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, tb_desstat TEXT, tb_codpercf TEXT COLLATE NOCASE,
  tb_cod770 INTEGER NOT NULL DEFAULT 0);

-- Document headers (CLD__MENU.SocialRicercaDocumenti), dates stored 'yyyy-MM-dd'; currency
-- (0 the company's), prices with VAT (tm_scorpo 'S'), agent and destination read by the PDF of
-- the document (CLDLBMENU.RitornaDatiDocPerPDF, RitornaDataTablePerPDF); the journal entries that
-- booked them (invoice tm_datregef/tm_numregef, collection tm_datregin/tm_numrgin, tm_flcont 'S' booked);
-- delivery date, delivered flag and reference that the documents' zoom of the mail filters (CLDXXWMAI.ZoomSedo).
CREATE TABLE testmag (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tm_tipork TEXT NOT NULL, tm_anno INTEGER NOT NULL,
  tm_serie TEXT NOT NULL, tm_numdoc INTEGER NOT NULL, tm_datdoc DATETIME, tm_conto INTEGER NOT NULL DEFAULT 0,
  tm_valuta INTEGER NOT NULL DEFAULT 0, tm_scorpo TEXT NOT NULL DEFAULT 'N', tm_codagen INTEGER NOT NULL DEFAULT 0,
  tm_coddest INTEGER NOT NULL DEFAULT 0, tm_flcont TEXT NOT NULL DEFAULT 'N', tm_datregef DATETIME,
  tm_numregef INTEGER NOT NULL DEFAULT 0, tm_datregin DATETIME, tm_numrgin INTEGER NOT NULL DEFAULT 0,
  tm_datregom DATETIME, tm_numregom INTEGER NOT NULL DEFAULT 0, tm_datcons DATETIME, tm_flevas TEXT NOT NULL DEFAULT 'N',
  tm_riferim TEXT, PRIMARY KEY (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc));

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
  opdi_abilit TEXT, opdi_crmvis TEXT, opdi_crmmod TEXT, opdi_amm TEXT, opdi_codcage INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, opdi_opnome));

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
-- phase, size; bc_tipo 'U' a pack of bc_quant; when made and changed (CLDLBMENU.CreaArticoDaArtest).
CREATE TABLE barcode (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', bc_code TEXT COLLATE NOCASE NOT NULL,
  bc_codart TEXT COLLATE NOCASE NOT NULL, bc_unmis TEXT COLLATE NOCASE, bc_quant REAL NOT NULL DEFAULT 1,
  bc_fase INTEGER NOT NULL DEFAULT 0, bc_tipo TEXT NOT NULL DEFAULT ' ', bc_tagl TEXT, bc_divisore REAL NOT NULL DEFAULT 1,
  bc_datins DATETIME, bc_orins INTEGER NOT NULL DEFAULT 0, bc_datagg DATETIME, bc_oragg INTEGER NOT NULL DEFAULT 0,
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
  mm_ump TEXT COLLATE NOCASE,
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

-- Agents (tb_agetipodir the kind of agent, CLDLBMENU.CercaCondCommerciali_CercaAgenteTipo; tb_tiptab 'T'
-- paid by discount bands, tabscpr).
CREATE TABLE tabcage (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcage INTEGER NOT NULL, tb_descage TEXT,
  tb_agetipodir INTEGER NOT NULL DEFAULT 0, tb_tiptab TEXT NOT NULL DEFAULT ' ', PRIMARY KEY (codditt, tb_codcage));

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
  tb_dest01 TEXT, tb_dest02 TEXT, tb_dest03 TEXT, tb_dest04 TEXT, tb_dest05 TEXT, tb_dest06 TEXT, tb_dest07 TEXT, tb_dest08 TEXT,
  tb_dest09 TEXT, tb_dest10 TEXT, tb_dest11 TEXT, tb_dest12 TEXT, tb_dest13 TEXT, tb_dest14 TEXT, tb_dest15 TEXT, tb_dest16 TEXT,
  tb_dest17 TEXT, tb_dest18 TEXT, tb_dest19 TEXT, tb_dest20 TEXT, tb_dest21 TEXT, tb_dest22 TEXT, tb_dest23 TEXT, tb_dest24 TEXT,
  PRIMARY KEY (codditt, tb_codtagl));
CREATE TABLE testmagc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tm_tipork TEXT NOT NULL, tm_anno INTEGER NOT NULL,
  tm_serie TEXT NOT NULL, tm_numdoc INTEGER NOT NULL, tm_retail TEXT NOT NULL DEFAULT 'N', tm_datpromo DATETIME,
  PRIMARY KEY (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc));

-- Headers of orders (testord) and offers (testoff, in versions), read to name a document's PDF
-- (CLDLBMENU.RitornaDataTablePerPDF); the dates, subject, delivered flag and reference the zooms of the
-- mail filter (CLDXXWMAI.ZoomSedo, ZoomSeor).
CREATE TABLE testord (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', td_tipork TEXT NOT NULL, td_anno INTEGER NOT NULL,
  td_serie TEXT NOT NULL, td_numord INTEGER NOT NULL, td_conto INTEGER NOT NULL DEFAULT 0,
  td_valuta INTEGER NOT NULL DEFAULT 0, td_scorpo TEXT NOT NULL DEFAULT 'N', td_codagen INTEGER NOT NULL DEFAULT 0,
  td_coddest INTEGER NOT NULL DEFAULT 0, td_datord DATETIME, td_datcons DATETIME, td_flevas TEXT NOT NULL DEFAULT 'N',
  td_riferim TEXT, PRIMARY KEY (codditt, td_tipork, td_anno, td_serie, td_numord));
CREATE TABLE testoff (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', td_tipork TEXT NOT NULL, td_anno INTEGER NOT NULL,
  td_serie TEXT NOT NULL, td_numord INTEGER NOT NULL, td_vers INTEGER NOT NULL DEFAULT 0,
  td_conto INTEGER NOT NULL DEFAULT 0, td_codlead INTEGER NOT NULL DEFAULT 0, td_valuta INTEGER NOT NULL DEFAULT 0,
  td_scorpo TEXT NOT NULL DEFAULT 'N', td_codagen INTEGER NOT NULL DEFAULT 0, td_coddest INTEGER NOT NULL DEFAULT 0,
  td_opnomeinc TEXT COLLATE NOCASE, td_codoppo INTEGER NOT NULL DEFAULT 0, td_opinc INTEGER NOT NULL DEFAULT 0,
  td_codagen2 INTEGER NOT NULL DEFAULT 0, td_tipobf INTEGER NOT NULL DEFAULT 0, td_codcfam TEXT COLLATE NOCASE,
  td_datord DATETIME, td_datcons DATETIME, td_oggetto TEXT, PRIMARY KEY (codditt, td_tipork, td_anno, td_serie, td_numord, td_vers));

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
  ao_numcontr INTEGER NOT NULL DEFAULT 0, ao_datregpn DATETIME, ao_numregpn INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, ao_progress));

-- Data warehouse: the dimensions of each scenario (tabdime: column tb_fieldname, its description
-- tb_fieldnamd, alias, kind, group: 5 the measures), the scenarios (tabscen), the descriptions of the values of the
-- extension combos (tabaext, tb_helpcom<combo>_<letter>, CLDLBMENU.ComponiCaseAnaext).
CREATE TABLE tabdime (
  tb_coddimd INTEGER NOT NULL, tb_desdimd TEXT, tb_scenario INTEGER NOT NULL DEFAULT 1,
  tb_alias TEXT, tb_fieldname TEXT, tb_fieldnamd TEXT, tb_tipo TEXT, tb_flcombo TEXT NOT NULL DEFAULT 'N',
  tb_gruppo INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (tb_scenario, tb_coddimd));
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

-- Journal entries (prinot, one row per line) and what CLDLBMENU.CancellaRegistrazione deletes or
-- reopens with them: due dates (scaden: settled by sc_dtsaldato/sc_rgsaldato, in a bank list
-- sc_anndist/sc_numdist, unpaid sc_insolu), VAT rows (moviva), the notes of the spreading
-- (princomp, pnnote), analytic rows (priana, priana2 with their pria2comp), the documents booked
-- (testmag, testpar), the declarations of intent (dichint, di_chiusa); the journal parameters
-- (tabpecg row 1: effects and rates accounts, the correction causal) and causals (tabcauc,
-- tb_tipmov 'I' unpaid; of the chart of accounts tb_codpcon, ' ' of all, as Autocomplete offers them). TestPreCancellaRegIn* look in ritenut, pagcomp, movcesp, prfatt,
-- princpag, movusat for rows that stop the deletion.
CREATE TABLE prinot (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pn_datreg DATETIME NOT NULL, pn_numreg INTEGER NOT NULL,
  pn_integr TEXT NOT NULL DEFAULT 'N', pn_riga INTEGER NOT NULL, pn_conto INTEGER NOT NULL DEFAULT 0,
  pn_controp INTEGER NOT NULL DEFAULT 0, pn_contocf INTEGER NOT NULL DEFAULT 0, pn_causale INTEGER NOT NULL DEFAULT 0,
  pn_codiva INTEGER NOT NULL DEFAULT 0, pn_scadenz TEXT NOT NULL DEFAULT 'N', pn_annpar INTEGER NOT NULL DEFAULT 0,
  pn_alfpar TEXT NOT NULL DEFAULT ' ', pn_numpar INTEGER NOT NULL DEFAULT 0, pn_datdoc DATETIME,
  pn_alfdoc TEXT NOT NULL DEFAULT ' ', pn_numdoc INTEGER NOT NULL DEFAULT 0, pn_nregiva INTEGER NOT NULL DEFAULT 0,
  pn_alfpro TEXT NOT NULL DEFAULT ' ', pn_numpro INTEGER NOT NULL DEFAULT 0, pn_tmtipork TEXT NOT NULL DEFAULT ' ',
  pn_tmanno INTEGER NOT NULL DEFAULT 0, pn_tmserie TEXT NOT NULL DEFAULT ' ', pn_tmnumdoc INTEGER NOT NULL DEFAULT 0,
  pn_tmtipreg TEXT NOT NULL DEFAULT ' ', pn_dianno INTEGER NOT NULL DEFAULT 0, pn_dinumero INTEGER NOT NULL DEFAULT 0,
  pn_fllg TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (codditt, pn_datreg, pn_numreg, pn_integr, pn_riga));
CREATE TABLE scaden (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', sc_conto INTEGER NOT NULL, sc_annpar INTEGER NOT NULL,
  sc_alfpar TEXT NOT NULL DEFAULT ' ', sc_numpar INTEGER NOT NULL, sc_numrata INTEGER NOT NULL, sc_integr TEXT NOT NULL DEFAULT 'N',
  sc_datreg DATETIME, sc_numreg INTEGER NOT NULL DEFAULT 0, sc_causale INTEGER NOT NULL DEFAULT 0, sc_darave TEXT NOT NULL DEFAULT 'D',
  sc_controp INTEGER NOT NULL DEFAULT 0, sc_datsca DATETIME, sc_importo REAL NOT NULL DEFAULT 0, sc_importoda REAL NOT NULL DEFAULT 0,
  sc_impval REAL NOT NULL DEFAULT 0, sc_impvalda REAL NOT NULL DEFAULT 0, sc_flsaldato TEXT NOT NULL DEFAULT 'N',
  sc_dtsaldato DATETIME, sc_rgsaldato INTEGER NOT NULL DEFAULT 0, sc_insolu TEXT NOT NULL DEFAULT 'N',
  sc_anneff INTEGER NOT NULL DEFAULT 0, sc_numeff INTEGER NOT NULL DEFAULT 0, sc_numratarif INTEGER NOT NULL DEFAULT 0,
  sc_fldis TEXT NOT NULL DEFAULT 'N', sc_opdist TEXT COLLATE NOCASE, sc_dtdist DATETIME, sc_anndist INTEGER NOT NULL DEFAULT 0,
  sc_numdist INTEGER NOT NULL DEFAULT 0, sc_tippaga INTEGER NOT NULL DEFAULT 0, sc_codincdiff INTEGER NOT NULL DEFAULT 0,
  sc_datdoc DATETIME, sc_alfdoc TEXT NOT NULL DEFAULT ' ', sc_numdoc INTEGER NOT NULL DEFAULT 0, sc_alfpro TEXT NOT NULL DEFAULT ' ',
  sc_numprot INTEGER NOT NULL DEFAULT 0, sc_descr TEXT, sc_codpaga INTEGER NOT NULL DEFAULT 0, sc_codcage INTEGER NOT NULL DEFAULT 0,
  sc_codbanc INTEGER NOT NULL DEFAULT 0, sc_codstpg INTEGER NOT NULL DEFAULT 0, sc_codnaut INTEGER NOT NULL DEFAULT 0,
  sc_coddest INTEGER NOT NULL DEFAULT 0, sc_abi INTEGER NOT NULL DEFAULT 0, sc_cab INTEGER NOT NULL DEFAULT 0,
  sc_banc1 TEXT NOT NULL DEFAULT ' ', sc_banc2 TEXT NOT NULL DEFAULT ' ', sc_numcc TEXT NOT NULL DEFAULT ' ',
  sc_cin TEXT NOT NULL DEFAULT ' ', sc_prefiban TEXT NOT NULL DEFAULT ' ', sc_swift TEXT NOT NULL DEFAULT ' ', sc_iban TEXT,
  sc_cig TEXT, sc_cup TEXT, PRIMARY KEY (codditt, sc_conto, sc_annpar, sc_alfpar, sc_numpar, sc_numrata, sc_integr));
CREATE TABLE scadenec (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', sc_progr INTEGER NOT NULL, sc_causale INTEGER NOT NULL DEFAULT 0,
  sc_codnaut INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, sc_progr));
CREATE TABLE moviva (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mi_datreg DATETIME NOT NULL, mi_numreg INTEGER NOT NULL,
  mi_integr TEXT NOT NULL DEFAULT 'N', mi_riga INTEGER NOT NULL DEFAULT 0, mi_prodef TEXT NOT NULL DEFAULT 'P',
  PRIMARY KEY (codditt, mi_datreg, mi_numreg, mi_integr, mi_riga));
CREATE TABLE princomp (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pnc_datreg DATETIME NOT NULL, pnc_numreg INTEGER NOT NULL);
CREATE TABLE pnnote (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', py_datreg DATETIME NOT NULL, py_numreg INTEGER NOT NULL);
CREATE TABLE priana (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pa_progr INTEGER NOT NULL, pa_datreg DATETIME,
  pa_numreg INTEGER NOT NULL DEFAULT 0, pa_integr TEXT NOT NULL DEFAULT 'N', pa_contocg INTEGER NOT NULL DEFAULT 0,
  pa_pmtaskid INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, pa_progr));
CREATE TABLE priana2 (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pa2_progr INTEGER NOT NULL, pa2_rigarg INTEGER NOT NULL DEFAULT 0,
  pa2_riga INTEGER NOT NULL DEFAULT 0, pa2_datreg DATETIME, pa2_numreg INTEGER NOT NULL DEFAULT 0,
  pa2_mmtipork TEXT NOT NULL DEFAULT ' ', pa2_mmtiporkt TEXT NOT NULL DEFAULT ' ', pa2_mmanno INTEGER NOT NULL DEFAULT 0,
  pa2_mmserie TEXT NOT NULL DEFAULT ' ', pa2_mmnumdoc INTEGER NOT NULL DEFAULT 0, pa2_idwbs INTEGER NOT NULL DEFAULT 0,
  pa2_idlavmano INTEGER NOT NULL DEFAULT 0, pa2_idrigacontrop INTEGER NOT NULL DEFAULT 0, pa2_contocg INTEGER NOT NULL DEFAULT 0,
  pa2_conto INTEGER NOT NULL DEFAULT 0, pa2_codcena INTEGER NOT NULL DEFAULT 0, pa2_commeca INTEGER NOT NULL DEFAULT 0,
  pa2_subcommeca TEXT NOT NULL DEFAULT ' ', pa2_codcfam TEXT COLLATE NOCASE, pa2_coddivi INTEGER NOT NULL DEFAULT 0,
  pa2_codstab INTEGER NOT NULL DEFAULT 0, pa2_codcli INTEGER NOT NULL DEFAULT 0, pa2_codart TEXT COLLATE NOCASE,
  pa2_fase INTEGER NOT NULL DEFAULT 0, pa2_codcaca INTEGER NOT NULL DEFAULT 0, pa2_codvalu INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, pa2_progr, pa2_rigarg));
CREATE TABLE pria2comp (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pac_progr INTEGER NOT NULL);
CREATE TABLE testpar (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tm_tipork TEXT NOT NULL, tm_anno INTEGER NOT NULL,
  tm_serie TEXT NOT NULL, tm_numdoc INTEGER NOT NULL, tm_flcont TEXT NOT NULL DEFAULT 'N', tm_datregef DATETIME,
  tm_numregef INTEGER NOT NULL DEFAULT 0, tm_datregin DATETIME, tm_numrgin INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc));
CREATE TABLE dichint (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', di_tipo TEXT NOT NULL, di_anno INTEGER NOT NULL,
  di_numero INTEGER NOT NULL, di_tipodich TEXT NOT NULL DEFAULT '1', di_chiusa TEXT NOT NULL DEFAULT 'N',
  PRIMARY KEY (codditt, di_tipo, di_anno, di_numero, di_tipodich));
CREATE TABLE tabpecg (
  tb_codpecg INTEGER NOT NULL PRIMARY KEY, tb_contreff INTEGER NOT NULL DEFAULT 0, tb_coneff INTEGER NOT NULL DEFAULT 0,
  tb_conclabpd INTEGER NOT NULL DEFAULT 0, tb_conclrb INTEGER NOT NULL DEFAULT 0, tb_caupref INTEGER NOT NULL DEFAULT 0);
CREATE TABLE tabcauc (tb_codcauc INTEGER NOT NULL PRIMARY KEY, tb_descauc TEXT, tb_tipmov TEXT NOT NULL DEFAULT ' ',
  tb_codpcon TEXT COLLATE NOCASE NOT NULL DEFAULT ' ');
CREATE TABLE ritenut (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rt_datreg DATETIME, rt_numreg INTEGER NOT NULL DEFAULT 0);
CREATE TABLE pagcomp (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rtp_datreg DATETIME, rtp_numreg INTEGER NOT NULL DEFAULT 0);
CREATE TABLE movcesp (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', me_datregpn DATETIME, me_numregpn INTEGER NOT NULL DEFAULT 0);
CREATE TABLE prfatt (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rx_datreg DATETIME, rx_numreg INTEGER NOT NULL DEFAULT 0);
CREATE TABLE princpag (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', rxp_datreg DATETIME, rxp_numreg INTEGER NOT NULL DEFAULT 0);
CREATE TABLE movusat (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mu_progr INTEGER NOT NULL, mu_codusat INTEGER NOT NULL DEFAULT 0,
  mu_descr TEXT, mu_datregr DATETIME, mu_numregr INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, mu_progr, mu_codusat));
-- VAT settlements of the company per period (lq_periodo the last month of the period settled: 1-12 monthly, 3, 6, 9,
-- 12 quarterly): CLDLBBASE.InvalidaLiqIVA marks them not valid (lq_valida 'N') from the period of a journal entry
-- that CancellaRegistrazione deletes on.
CREATE TABLE liqiva (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', lq_anno INTEGER NOT NULL, lq_periodo INTEGER NOT NULL,
  lq_valida TEXT NOT NULL DEFAULT 'S', PRIMARY KEY (codditt, lq_anno, lq_periodo));

-- Picking (CLDLBMENU.CreaPicking*): the delivery notes to prepare (testprb, rows movprb, their
-- extra data movmagtc and serial numbers movmatr; carriers tabvett), gathered into a picking list
-- tm_idpick (tabpick) whose saved lines are testpic/movpic numbered by tp_rigapick.
CREATE TABLE testprb (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tm_tipork TEXT NOT NULL, tm_anno INTEGER NOT NULL,
  tm_serie TEXT NOT NULL, tm_numdoc INTEGER NOT NULL, tm_vettor INTEGER NOT NULL DEFAULT 0, tm_idpick INTEGER NOT NULL DEFAULT 0,
  tm_vistato TEXT NOT NULL DEFAULT ' ', PRIMARY KEY (codditt, tm_tipork, tm_anno, tm_serie, tm_numdoc));
CREATE TABLE movprb (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mm_tipork TEXT NOT NULL, mm_anno INTEGER NOT NULL,
  mm_serie TEXT NOT NULL, mm_numdoc INTEGER NOT NULL, mm_riga INTEGER NOT NULL, mm_codart TEXT COLLATE NOCASE,
  PRIMARY KEY (codditt, mm_tipork, mm_anno, mm_serie, mm_numdoc, mm_riga));
CREATE TABLE movmagtc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mm_tipork TEXT NOT NULL, mm_anno INTEGER NOT NULL,
  mm_serie TEXT NOT NULL, mm_numdoc INTEGER NOT NULL, mm_riga INTEGER NOT NULL,
  PRIMARY KEY (codditt, mm_tipork, mm_anno, mm_serie, mm_numdoc, mm_riga));
CREATE TABLE movmatr (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mma_tipork TEXT NOT NULL, mma_anno INTEGER NOT NULL,
  mma_serie TEXT NOT NULL, mma_numdoc INTEGER NOT NULL, mma_riga INTEGER NOT NULL, mma_matric TEXT COLLATE NOCASE NOT NULL,
  mma_quant REAL NOT NULL DEFAULT 1, PRIMARY KEY (codditt, mma_tipork, mma_anno, mma_serie, mma_numdoc, mma_riga, mma_matric));
CREATE TABLE tabvett (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codvett INTEGER NOT NULL, tb_desvett TEXT,
  PRIMARY KEY (codditt, tb_codvett));
CREATE TABLE tabpick (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codpick INTEGER NOT NULL, tb_despick TEXT,
  tb_chiuso TEXT NOT NULL DEFAULT 'G', tb_opnomest TEXT COLLATE NOCASE, PRIMARY KEY (codditt, tb_codpick));
CREATE TABLE testpic (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tp_idpick INTEGER NOT NULL, tp_rigapick INTEGER NOT NULL,
  PRIMARY KEY (codditt, tp_idpick, tp_rigapick));
CREATE TABLE movpic (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mp_idpick INTEGER NOT NULL, mp_rigapick INTEGER NOT NULL);

-- Articles from a supplier's catalogue (artest, keyed by the supplier's code, supplier and brand;
-- ae_codart the article made from it by CLDLBMENU.CreaArticoDaArtest, with its phase artfasi, the
-- supplier's code codarfo, descriptions in other languages artval, barcodes and prices).
CREATE TABLE artest (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ae_codartf TEXT COLLATE NOCASE NOT NULL,
  ae_forn INTEGER NOT NULL DEFAULT 0, ae_codmarc INTEGER NOT NULL DEFAULT 0, ae_codart TEXT COLLATE NOCASE, ae_siglaforn TEXT,
  ae_descr TEXT, ae_desint TEXT, ae_descrl1 TEXT, ae_desintl1 TEXT, ae_descrl2 TEXT, ae_desintl2 TEXT, ae_descrl3 TEXT,
  ae_desintl3 TEXT, ae_unmis TEXT COLLATE NOCASE, ae_confez2 TEXT COLLATE NOCASE, ae_qtacon2 REAL NOT NULL DEFAULT 0,
  ae_codiva INTEGER NOT NULL DEFAULT 0, ae_gruppo INTEGER NOT NULL DEFAULT 0, ae_sotgru INTEGER NOT NULL DEFAULT 0,
  ae_famprod TEXT COLLATE NOCASE, ae_clascon INTEGER NOT NULL DEFAULT 0, ae_minordin REAL NOT NULL DEFAULT 0,
  ae_sostit TEXT COLLATE NOCASE, ae_sostituito TEXT COLLATE NOCASE, ae_status TEXT NOT NULL DEFAULT ' ', ae_codnomc TEXT,
  ae_pesolor REAL NOT NULL DEFAULT 0, ae_pesonet REAL NOT NULL DEFAULT 0, ae_volume REAL NOT NULL DEFAULT 0,
  ae_sublotto REAL NOT NULL DEFAULT 0, ae_rrfence INTEGER NOT NULL DEFAULT 0, ae_note TEXT, ae_codeump TEXT COLLATE NOCASE,
  ae_codeconf TEXT COLLATE NOCASE, ae_prezzopu REAL NOT NULL DEFAULT 0, ae_dataggpu DATETIME, ae_prezzogr REAL NOT NULL DEFAULT 0,
  ae_datagggr DATETIME, ae_ultagg DATETIME, PRIMARY KEY (codditt, ae_codartf, ae_forn, ae_codmarc));
CREATE TABLE artfasi (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', af_codart TEXT COLLATE NOCASE NOT NULL, af_fase INTEGER NOT NULL,
  af_descr TEXT, af_codlavo INTEGER NOT NULL DEFAULT 0, af_ultagg DATETIME, af_opnome TEXT COLLATE NOCASE,
  af_livmindb INTEGER NOT NULL DEFAULT 0, af_rrfence INTEGER NOT NULL DEFAULT 0, af_fcorrlt INTEGER NOT NULL DEFAULT 0,
  af_makebuy TEXT NOT NULL DEFAULT ' ', PRIMARY KEY (codditt, af_codart, af_fase));
CREATE TABLE codarfo (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', caf_conto INTEGER NOT NULL, caf_codart TEXT COLLATE NOCASE NOT NULL,
  caf_codarfo TEXT COLLATE NOCASE NOT NULL, caf_desnote TEXT, caf_rrfence INTEGER NOT NULL DEFAULT 0,
  caf_fcorrlt INTEGER NOT NULL DEFAULT 0, caf_ultagg DATETIME, caf_opnome TEXT COLLATE NOCASE, caf_percrip REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, caf_conto, caf_codart, caf_codarfo));
CREATE TABLE artval (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ax_codart TEXT COLLATE NOCASE NOT NULL, ax_codvalu INTEGER NOT NULL,
  ax_descr TEXT, ax_desint TEXT, ax_note TEXT, ax_ultagg DATETIME, PRIMARY KEY (codditt, ax_codart, ax_codvalu));

-- Stock of an article per warehouse and size (artprotc: apt_esist01-24 ... the 24 sizes of its
-- TABTAGL scale, CLDLBMENU.TrovaEsistDaXproTC), location per warehouse (artmaga), stock at the
-- last closing per warehouse and summed (artdef, artdefx; adx_lesist the goods of one's own,
-- CercaCostoMedioPond).
CREATE TABLE artprotc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', apt_codart TEXT COLLATE NOCASE NOT NULL, apt_magaz INTEGER NOT NULL,
  apt_esist01 REAL NOT NULL DEFAULT 0, apt_esist02 REAL NOT NULL DEFAULT 0, apt_esist03 REAL NOT NULL DEFAULT 0, apt_esist04 REAL NOT NULL DEFAULT 0, apt_esist05 REAL NOT NULL DEFAULT 0, apt_esist06 REAL NOT NULL DEFAULT 0, apt_esist07 REAL NOT NULL DEFAULT 0, apt_esist08 REAL NOT NULL DEFAULT 0, apt_esist09 REAL NOT NULL DEFAULT 0, apt_esist10 REAL NOT NULL DEFAULT 0, apt_esist11 REAL NOT NULL DEFAULT 0, apt_esist12 REAL NOT NULL DEFAULT 0,
  apt_esist13 REAL NOT NULL DEFAULT 0, apt_esist14 REAL NOT NULL DEFAULT 0, apt_esist15 REAL NOT NULL DEFAULT 0, apt_esist16 REAL NOT NULL DEFAULT 0, apt_esist17 REAL NOT NULL DEFAULT 0, apt_esist18 REAL NOT NULL DEFAULT 0, apt_esist19 REAL NOT NULL DEFAULT 0, apt_esist20 REAL NOT NULL DEFAULT 0, apt_esist21 REAL NOT NULL DEFAULT 0, apt_esist22 REAL NOT NULL DEFAULT 0, apt_esist23 REAL NOT NULL DEFAULT 0, apt_esist24 REAL NOT NULL DEFAULT 0,
  apt_ordin01 REAL NOT NULL DEFAULT 0, apt_ordin02 REAL NOT NULL DEFAULT 0, apt_ordin03 REAL NOT NULL DEFAULT 0, apt_ordin04 REAL NOT NULL DEFAULT 0, apt_ordin05 REAL NOT NULL DEFAULT 0, apt_ordin06 REAL NOT NULL DEFAULT 0, apt_ordin07 REAL NOT NULL DEFAULT 0, apt_ordin08 REAL NOT NULL DEFAULT 0, apt_ordin09 REAL NOT NULL DEFAULT 0, apt_ordin10 REAL NOT NULL DEFAULT 0, apt_ordin11 REAL NOT NULL DEFAULT 0, apt_ordin12 REAL NOT NULL DEFAULT 0,
  apt_ordin13 REAL NOT NULL DEFAULT 0, apt_ordin14 REAL NOT NULL DEFAULT 0, apt_ordin15 REAL NOT NULL DEFAULT 0, apt_ordin16 REAL NOT NULL DEFAULT 0, apt_ordin17 REAL NOT NULL DEFAULT 0, apt_ordin18 REAL NOT NULL DEFAULT 0, apt_ordin19 REAL NOT NULL DEFAULT 0, apt_ordin20 REAL NOT NULL DEFAULT 0, apt_ordin21 REAL NOT NULL DEFAULT 0, apt_ordin22 REAL NOT NULL DEFAULT 0, apt_ordin23 REAL NOT NULL DEFAULT 0, apt_ordin24 REAL NOT NULL DEFAULT 0,
  apt_impeg01 REAL NOT NULL DEFAULT 0, apt_impeg02 REAL NOT NULL DEFAULT 0, apt_impeg03 REAL NOT NULL DEFAULT 0, apt_impeg04 REAL NOT NULL DEFAULT 0, apt_impeg05 REAL NOT NULL DEFAULT 0, apt_impeg06 REAL NOT NULL DEFAULT 0, apt_impeg07 REAL NOT NULL DEFAULT 0, apt_impeg08 REAL NOT NULL DEFAULT 0, apt_impeg09 REAL NOT NULL DEFAULT 0, apt_impeg10 REAL NOT NULL DEFAULT 0, apt_impeg11 REAL NOT NULL DEFAULT 0, apt_impeg12 REAL NOT NULL DEFAULT 0,
  apt_impeg13 REAL NOT NULL DEFAULT 0, apt_impeg14 REAL NOT NULL DEFAULT 0, apt_impeg15 REAL NOT NULL DEFAULT 0, apt_impeg16 REAL NOT NULL DEFAULT 0, apt_impeg17 REAL NOT NULL DEFAULT 0, apt_impeg18 REAL NOT NULL DEFAULT 0, apt_impeg19 REAL NOT NULL DEFAULT 0, apt_impeg20 REAL NOT NULL DEFAULT 0, apt_impeg21 REAL NOT NULL DEFAULT 0, apt_impeg22 REAL NOT NULL DEFAULT 0, apt_impeg23 REAL NOT NULL DEFAULT 0, apt_impeg24 REAL NOT NULL DEFAULT 0,
  apt_prenot01 REAL NOT NULL DEFAULT 0, apt_prenot02 REAL NOT NULL DEFAULT 0, apt_prenot03 REAL NOT NULL DEFAULT 0, apt_prenot04 REAL NOT NULL DEFAULT 0, apt_prenot05 REAL NOT NULL DEFAULT 0, apt_prenot06 REAL NOT NULL DEFAULT 0, apt_prenot07 REAL NOT NULL DEFAULT 0, apt_prenot08 REAL NOT NULL DEFAULT 0, apt_prenot09 REAL NOT NULL DEFAULT 0, apt_prenot10 REAL NOT NULL DEFAULT 0, apt_prenot11 REAL NOT NULL DEFAULT 0, apt_prenot12 REAL NOT NULL DEFAULT 0,
  apt_prenot13 REAL NOT NULL DEFAULT 0, apt_prenot14 REAL NOT NULL DEFAULT 0, apt_prenot15 REAL NOT NULL DEFAULT 0, apt_prenot16 REAL NOT NULL DEFAULT 0, apt_prenot17 REAL NOT NULL DEFAULT 0, apt_prenot18 REAL NOT NULL DEFAULT 0, apt_prenot19 REAL NOT NULL DEFAULT 0, apt_prenot20 REAL NOT NULL DEFAULT 0, apt_prenot21 REAL NOT NULL DEFAULT 0, apt_prenot22 REAL NOT NULL DEFAULT 0, apt_prenot23 REAL NOT NULL DEFAULT 0, apt_prenot24 REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, apt_codart, apt_magaz));
CREATE TABLE artmaga (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', am_codart TEXT COLLATE NOCASE NOT NULL, am_codmaga INTEGER NOT NULL,
  am_fase INTEGER NOT NULL DEFAULT 0, am_ubicaz TEXT COLLATE NOCASE, PRIMARY KEY (codditt, am_codart, am_codmaga, am_fase));
CREATE TABLE artdef (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ad_codart TEXT COLLATE NOCASE NOT NULL, ad_magaz INTEGER NOT NULL,
  ad_fase INTEGER NOT NULL DEFAULT 0, ad_esist REAL NOT NULL DEFAULT 0, ad_valesi REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, ad_codart, ad_magaz, ad_fase));
CREATE TABLE artdefx (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', adx_codart TEXT COLLATE NOCASE NOT NULL, adx_fase INTEGER NOT NULL DEFAULT 0,
  adx_esist REAL NOT NULL DEFAULT 0, adx_valesi REAL NOT NULL DEFAULT 0, adx_lesist REAL NOT NULL DEFAULT 0,
  adx_lvalesi REAL NOT NULL DEFAULT 0, PRIMARY KEY (codditt, adx_codart, adx_fase));

-- Contacts of the organization by kind (tabcont, CLDLBMENU.LegOrgaDitt).
CREATE TABLE tabcont (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcont INTEGER NOT NULL, tb_descont TEXT, tb_descont2 TEXT,
  PRIMARY KEY (codditt, tb_codcont));

-- Payment of a customer by kind of document (clitipb, CLDLBMENU.LeggiCodpagaCltipb).
CREATE TABLE clitipb (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ctp_conto INTEGER NOT NULL, ctp_codtpbf INTEGER NOT NULL,
  ctp_codpaga INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, ctp_conto, ctp_codtpbf));

-- Commissions (CLDLBMENU.ScriviProvvig, CercaCondCommerciali_CercaProvvigioni): per agent (0 all),
-- article (' ' all) or commission class of article and customer, account and destination, promotion,
-- from per_datagg to per_datscad; per_provv a percentage, per_vprovv an amount. Agents paid by
-- discount bands (tabcage.tb_tiptab 'T') read tabscpr: band n from tb_dasco_n to tb_asco_n % of
-- discount gives tb_pprov_n %, less tb_pripa_n across the band; tb_lisscpr the price list compared.
CREATE TABLE perprov (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', per_codcage INTEGER NOT NULL DEFAULT 0,
  per_codart TEXT COLLATE NOCASE NOT NULL DEFAULT ' ', per_conto INTEGER NOT NULL DEFAULT 0, per_coddest INTEGER NOT NULL DEFAULT 0,
  per_clpran INTEGER NOT NULL DEFAULT 0, per_clprar INTEGER NOT NULL DEFAULT 0, per_codtpro INTEGER NOT NULL DEFAULT 0,
  per_datagg DATETIME NOT NULL, per_datscad DATETIME NOT NULL DEFAULT '2099-12-31', per_provv REAL NOT NULL DEFAULT 0,
  per_vprovv REAL NOT NULL DEFAULT 0, per_unmis TEXT COLLATE NOCASE, per_ultagg DATETIME,
  PRIMARY KEY (codditt, per_codcage, per_codart, per_conto, per_coddest, per_clpran, per_clprar, per_codtpro, per_datagg));
CREATE TABLE tabscpr (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codscpr INTEGER NOT NULL, tb_desscpr TEXT,
  tb_lisscpr INTEGER NOT NULL DEFAULT 0,
  tb_dasco_1 REAL NOT NULL DEFAULT 0, tb_dasco_2 REAL NOT NULL DEFAULT 0, tb_dasco_3 REAL NOT NULL DEFAULT 0, tb_dasco_4 REAL NOT NULL DEFAULT 0, tb_dasco_5 REAL NOT NULL DEFAULT 0, tb_dasco_6 REAL NOT NULL DEFAULT 0, tb_dasco_7 REAL NOT NULL DEFAULT 0, tb_dasco_8 REAL NOT NULL DEFAULT 0, tb_dasco_9 REAL NOT NULL DEFAULT 0, tb_dasco_10 REAL NOT NULL DEFAULT 0, tb_dasco_11 REAL NOT NULL DEFAULT 0, tb_dasco_12 REAL NOT NULL DEFAULT 0,
  tb_asco_1 REAL NOT NULL DEFAULT 0, tb_asco_2 REAL NOT NULL DEFAULT 0, tb_asco_3 REAL NOT NULL DEFAULT 0, tb_asco_4 REAL NOT NULL DEFAULT 0, tb_asco_5 REAL NOT NULL DEFAULT 0, tb_asco_6 REAL NOT NULL DEFAULT 0, tb_asco_7 REAL NOT NULL DEFAULT 0, tb_asco_8 REAL NOT NULL DEFAULT 0, tb_asco_9 REAL NOT NULL DEFAULT 0, tb_asco_10 REAL NOT NULL DEFAULT 0, tb_asco_11 REAL NOT NULL DEFAULT 0, tb_asco_12 REAL NOT NULL DEFAULT 0,
  tb_pprov_1 REAL NOT NULL DEFAULT 0, tb_pprov_2 REAL NOT NULL DEFAULT 0, tb_pprov_3 REAL NOT NULL DEFAULT 0, tb_pprov_4 REAL NOT NULL DEFAULT 0, tb_pprov_5 REAL NOT NULL DEFAULT 0, tb_pprov_6 REAL NOT NULL DEFAULT 0, tb_pprov_7 REAL NOT NULL DEFAULT 0, tb_pprov_8 REAL NOT NULL DEFAULT 0, tb_pprov_9 REAL NOT NULL DEFAULT 0, tb_pprov_10 REAL NOT NULL DEFAULT 0, tb_pprov_11 REAL NOT NULL DEFAULT 0, tb_pprov_12 REAL NOT NULL DEFAULT 0,
  tb_pripa_1 REAL NOT NULL DEFAULT 0, tb_pripa_2 REAL NOT NULL DEFAULT 0, tb_pripa_3 REAL NOT NULL DEFAULT 0, tb_pripa_4 REAL NOT NULL DEFAULT 0, tb_pripa_5 REAL NOT NULL DEFAULT 0, tb_pripa_6 REAL NOT NULL DEFAULT 0, tb_pripa_7 REAL NOT NULL DEFAULT 0, tb_pripa_8 REAL NOT NULL DEFAULT 0, tb_pripa_9 REAL NOT NULL DEFAULT 0, tb_pripa_10 REAL NOT NULL DEFAULT 0, tb_pripa_11 REAL NOT NULL DEFAULT 0, tb_pripa_12 REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, tb_codscpr));

-- CRM: activities (cract, numbered by TABNUMA 'C7', of a lead, an opportunity, a campaign; the
-- operator who made it, ca_opnomeinc the one in charge, planned and done on ca_dataprev/ca_dataes)
-- with who works them (cractopp), their kinds (tabtaco, tb_color), the opportunities (opportun) and
-- the relations between users of the social features (surelaz, CLDLBMENU.CreaRelazione).
CREATE TABLE cract (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ca_codcrac INTEGER NOT NULL, ca_codlead INTEGER NOT NULL DEFAULT 0,
  ca_codoppo INTEGER NOT NULL DEFAULT 0, ca_codcamp INTEGER NOT NULL DEFAULT 0, ca_codtaco INTEGER NOT NULL DEFAULT 0,
  ca_oggetto TEXT, ca_opnome TEXT COLLATE NOCASE, ca_opnomeinc TEXT COLLATE NOCASE, ca_opinc INTEGER NOT NULL DEFAULT 0,
  ca_opinc2 INTEGER NOT NULL DEFAULT 0, ca_opinc3 INTEGER NOT NULL DEFAULT 0, ca_opinc4 INTEGER NOT NULL DEFAULT 0,
  ca_status TEXT NOT NULL DEFAULT 'D', ca_dataprev DATETIME, ca_oraprev REAL NOT NULL DEFAULT 0, ca_dataes DATETIME,
  ca_oraes REAL NOT NULL DEFAULT 0, PRIMARY KEY (codditt, ca_codcrac));
CREATE TABLE cractopp (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', cap_codcrac INTEGER NOT NULL, cap_opcrmincpr TEXT COLLATE NOCASE NOT NULL,
  cap_status TEXT NOT NULL DEFAULT ' ', cap_dataes DATETIME, cap_oraes REAL NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, cap_codcrac, cap_opcrmincpr));
CREATE TABLE tabtaco (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codtaco INTEGER NOT NULL, tb_destaco TEXT, tb_color INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, tb_codtaco));
CREATE TABLE opportun (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', op_codoppo INTEGER NOT NULL, op_codlead INTEGER NOT NULL DEFAULT 0,
  op_oggetto TEXT, op_opnomeinc TEXT COLLATE NOCASE, op_opinc INTEGER NOT NULL DEFAULT 0, op_conseg INTEGER NOT NULL DEFAULT 0,
  op_codpartn INTEGER NOT NULL DEFAULT 0, op_agente INTEGER NOT NULL DEFAULT 0, op_agente2 INTEGER NOT NULL DEFAULT 0,
  op_codcptr INTEGER NOT NULL DEFAULT 0, op_codcamp INTEGER NOT NULL DEFAULT 0, op_codperv INTEGER NOT NULL DEFAULT 0,
  op_codtopp INTEGER NOT NULL DEFAULT 0, op_codmsos INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, op_codoppo));
CREATE TABLE surelaz (
  sur_relid INTEGER NOT NULL PRIMARY KEY, sur_opnome TEXT COLLATE NOCASE NOT NULL, sur_opnome2 TEXT COLLATE NOCASE NOT NULL,
  sur_attiva TEXT NOT NULL DEFAULT 'S');
-- Keys marked by a session (instid -1, the operator in ke_codart, its process in ke_rigaa), removed
-- at its end (CLD__MENU.ResetTtkeys).
CREATE TABLE ttkeys (instid INTEGER NOT NULL, ke_codart TEXT COLLATE NOCASE, ke_rigaa INTEGER NOT NULL DEFAULT 0);

-- Budgets of a job: the model rows of the job kind (probudget, probudgetd) copied to a new job
-- (budget, budgetd, CLDLBMENU.GeneraNumcommeca_CreaBudget).
CREATE TABLE probudget (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pb_tipork TEXT NOT NULL, pb_riga REAL NOT NULL,
  pb_subcommeca TEXT NOT NULL DEFAULT ' ', pb_conto INTEGER NOT NULL DEFAULT 0, pb_origine TEXT, pb_darave TEXT, pb_unmis TEXT,
  PRIMARY KEY (codditt, pb_tipork, pb_riga));
CREATE TABLE probudgetd (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pbd_tipork TEXT NOT NULL, pbd_riga REAL NOT NULL, pbd_rigaa INTEGER NOT NULL,
  pbd_codart TEXT COLLATE NOCASE, pbd_desart TEXT, pbd_codlavo INTEGER NOT NULL DEFAULT 0, pbd_deslavo TEXT, pbd_unmis TEXT,
  PRIMARY KEY (codditt, pbd_tipork, pbd_riga, pbd_rigaa));
CREATE TABLE budget (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', bu_tipork TEXT NOT NULL, bu_escomp INTEGER NOT NULL,
  bu_commeca INTEGER NOT NULL, bu_codcena INTEGER NOT NULL, bu_codcfam TEXT NOT NULL, bu_riga REAL NOT NULL,
  bu_subcommeca TEXT NOT NULL DEFAULT ' ', bu_conto INTEGER NOT NULL DEFAULT 0, bu_origine TEXT, bu_darave TEXT, bu_unmis TEXT,
  PRIMARY KEY (codditt, bu_tipork, bu_escomp, bu_commeca, bu_codcena, bu_codcfam, bu_riga));
CREATE TABLE budgetd (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', bud_tipork TEXT NOT NULL, bud_escomp INTEGER NOT NULL,
  bud_commeca INTEGER NOT NULL, bud_codcena INTEGER NOT NULL, bud_codcfam TEXT NOT NULL, bud_riga REAL NOT NULL,
  bud_rigaa INTEGER NOT NULL, bud_codart TEXT COLLATE NOCASE, bud_desart TEXT, bud_codlavo INTEGER NOT NULL DEFAULT 0,
  bud_deslavo TEXT, bud_unmis TEXT, PRIMARY KEY (codditt, bud_tipork, bud_escomp, bud_commeca, bud_codcena, bud_codcfam, bud_riga, bud_rigaa));

-- Scripts the company loads when a form opens (confproc, pr_context 'F'; CLDLBMENU.GetConfPrcPreload).
CREATE TABLE confproc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pr_context TEXT NOT NULL, pr_scriptnet TEXT NOT NULL DEFAULT 'N', pr_testo TEXT);

-- Data warehouse (CLDLBMENU.CreaQuery, QueryGenerica, QueryGenericaWhere): the fact rows of each
-- scenario (dwarehe, dw_scenario; sales 1 by article and account), the saved analyses (tabdwim,
-- of a scenario), their dimensions (dwselect, ds_valcombo C code, D description, E both, F
-- description and code), filters (dwfilt), shown dimensions (dwselvis), calculated fields
-- (dwcamcal), user rights (dwcrus), layout (dwlayoute), the saved history (dwimsto, dwselsto),
-- the import runs (dwimpsce); the tables their dimensions join: the roots of variants (artroot),
-- the extensions of accounts (anaext), jobs (commess, subcomm), the CRM, the analytic and the
-- following decode tables.
CREATE TABLE dwarehe (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', dw_scenario INTEGER NOT NULL, dw_sceprogr INTEGER NOT NULL DEFAULT 0,
  dw_tipork TEXT NOT NULL DEFAULT ' ', dw_anno INTEGER NOT NULL DEFAULT 0, dw_serie TEXT NOT NULL DEFAULT ' ',
  dw_numdoc INTEGER NOT NULL DEFAULT 0, dw_riga INTEGER NOT NULL DEFAULT 0, dw_rigaoff INTEGER NOT NULL DEFAULT 0,
  dw_datmov DATETIME, dw_annotco INTEGER NOT NULL DEFAULT 0, dw_integr TEXT NOT NULL DEFAULT 'N',
  dw_codart TEXT COLLATE NOCASE, dw_fase INTEGER NOT NULL DEFAULT 0, dw_lotto INTEGER NOT NULL DEFAULT 0,
  dw_conto INTEGER NOT NULL DEFAULT 0, dw_coddest INTEGER NOT NULL DEFAULT 0, dw_coddest2 INTEGER NOT NULL DEFAULT 0,
  dw_codcli INTEGER NOT NULL DEFAULT 0, dw_controp INTEGER NOT NULL DEFAULT 0, dw_contocontr INTEGER NOT NULL DEFAULT 0,
  dw_commeca INTEGER NOT NULL DEFAULT 0, dw_subcommeca TEXT NOT NULL DEFAULT ' ', dw_codcena INTEGER NOT NULL DEFAULT 0,
  dw_codcfam TEXT COLLATE NOCASE, dw_codcope INTEGER NOT NULL DEFAULT 0, dw_codlavo INTEGER NOT NULL DEFAULT 0,
  dw_codmaca INTEGER NOT NULL DEFAULT 0, dw_coddivi INTEGER NOT NULL DEFAULT 0, dw_codstab INTEGER NOT NULL DEFAULT 0,
  dw_livrib INTEGER NOT NULL DEFAULT 0, dw_idpriana2 INTEGER NOT NULL DEFAULT 0, dw_idrigarg INTEGER NOT NULL DEFAULT 0,
  dw_codvalu INTEGER NOT NULL DEFAULT 0, dw_codcage INTEGER NOT NULL DEFAULT 0, dw_codcage2 INTEGER NOT NULL DEFAULT 0,
  dw_causale INTEGER NOT NULL DEFAULT 0, dw_magaz INTEGER NOT NULL DEFAULT 0, dw_codpaga INTEGER NOT NULL DEFAULT 0,
  dw_codpaga2 INTEGER NOT NULL DEFAULT 0, dw_tipobf INTEGER NOT NULL DEFAULT 0, dw_codtpro INTEGER NOT NULL DEFAULT 0,
  dw_codstag INTEGER NOT NULL DEFAULT 0, dw_codtes INTEGER NOT NULL DEFAULT 0, dw_codrepc TEXT COLLATE NOCASE,
  dw_codrepr1 INTEGER NOT NULL DEFAULT 0, dw_codrepr2 INTEGER NOT NULL DEFAULT 0, dw_codrepr3 INTEGER NOT NULL DEFAULT 0,
  dw_codrepr4 INTEGER NOT NULL DEFAULT 0, dw_codrepr5 INTEGER NOT NULL DEFAULT 0, dw_codrepr6 INTEGER NOT NULL DEFAULT 0,
  dw_motipork TEXT NOT NULL DEFAULT ' ', dw_moanno INTEGER NOT NULL DEFAULT 0, dw_moserie TEXT NOT NULL DEFAULT ' ',
  dw_monumord INTEGER NOT NULL DEFAULT 0, dw_moriga INTEGER NOT NULL DEFAULT 0, dw_origca TEXT NOT NULL DEFAULT ' ',
  dw_tipore TEXT NOT NULL DEFAULT ' ', dw_colli REAL NOT NULL DEFAULT 0, dw_quantfatt REAL NOT NULL DEFAULT 0);
CREATE TABLE tabdwim (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_coddwim INTEGER NOT NULL, tb_desdwim TEXT,
  tb_dwscenario INTEGER NOT NULL DEFAULT 1, PRIMARY KEY (codditt, tb_coddwim));
CREATE TABLE dwselect (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ds_coddwim INTEGER NOT NULL, ds_coddimd INTEGER NOT NULL,
  ds_valcombo TEXT NOT NULL DEFAULT 'C', PRIMARY KEY (codditt, ds_coddwim, ds_coddimd));
CREATE TABLE dwfilt (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', fi_coddwim INTEGER NOT NULL, fi_coddimd INTEGER NOT NULL,
  fi_progr INTEGER NOT NULL, fi_alias TEXT, fi_not TEXT NOT NULL DEFAULT 'N', fi_null TEXT NOT NULL DEFAULT 'N',
  fi_tipocond TEXT, fi_val1 TEXT, fi_val2 TEXT, PRIMARY KEY (codditt, fi_coddwim, fi_coddimd, fi_progr));
CREATE TABLE dwselvis (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', dsv_coddwim INTEGER NOT NULL, dsv_coddimd INTEGER NOT NULL,
  PRIMARY KEY (codditt, dsv_coddwim, dsv_coddimd));
CREATE TABLE dwcamcal (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', cc_coddwim INTEGER NOT NULL);
CREATE TABLE dwcrus (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', dd_coddwim INTEGER NOT NULL, dd_alias TEXT NOT NULL,
  dd_conto INTEGER NOT NULL DEFAULT 0, dd_coddest INTEGER NOT NULL DEFAULT 0);
CREATE TABLE dwlayoute (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', dl_coddwim INTEGER NOT NULL);
CREATE TABLE dwimsto (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_coddwim INTEGER NOT NULL, tb_dataora DATETIME NOT NULL,
  PRIMARY KEY (codditt, tb_coddwim, tb_dataora));
CREATE TABLE dwselsto (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ds_coddwim INTEGER NOT NULL, ds_dataora DATETIME NOT NULL,
  ds_coddimd INTEGER NOT NULL, ds_valcombo TEXT NOT NULL DEFAULT 'C', PRIMARY KEY (codditt, ds_coddwim, ds_dataora, ds_coddimd));
CREATE TABLE dwimpsce (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', sce_codscen INTEGER NOT NULL, sce_progr INTEGER NOT NULL,
  PRIMARY KEY (codditt, sce_codscen, sce_progr));
CREATE TABLE artroot (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', arr_codroot TEXT COLLATE NOCASE NOT NULL, PRIMARY KEY (codditt, arr_codroot));
CREATE TABLE anaext (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ax_conto INTEGER NOT NULL, ax_coddest INTEGER NOT NULL DEFAULT 0,
  ax_combo1 TEXT, ax_combo2 TEXT, ax_combo3 TEXT, PRIMARY KEY (codditt, ax_conto, ax_coddest));
CREATE TABLE commess (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', co_comme INTEGER NOT NULL, co_descr1 TEXT, co_conto INTEGER NOT NULL DEFAULT 0,
  co_codarea INTEGER NOT NULL DEFAULT 0, co_codseta INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, co_comme));
CREATE TABLE subcomm (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', sco_commeca INTEGER NOT NULL, sco_subcommeca TEXT NOT NULL,
  PRIMARY KEY (codditt, sco_commeca, sco_subcommeca));
CREATE TABLE lavmano (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', lcm_progr INTEGER NOT NULL, lcm_commeca INTEGER NOT NULL DEFAULT 0,
  lcm_codlavo INTEGER NOT NULL DEFAULT 0, lcm_codcope INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, lcm_progr));
CREATE TABLE anagca (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ac_conto INTEGER NOT NULL, ac_descr1 TEXT, ac_codpcca TEXT COLLATE NOCASE,
  PRIMARY KEY (codditt, ac_conto));
CREATE TABLE anagca2 (ac_conto INTEGER NOT NULL PRIMARY KEY, ac_descr1 TEXT);
CREATE TABLE movoff (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mo_tipork TEXT NOT NULL, mo_anno INTEGER NOT NULL,
  mo_serie TEXT NOT NULL, mo_numord INTEGER NOT NULL, mo_vers INTEGER NOT NULL DEFAULT 0, mo_riga INTEGER NOT NULL,
  mo_codart TEXT COLLATE NOCASE, mo_codforn INTEGER NOT NULL DEFAULT 0, mo_codcfam TEXT COLLATE NOCASE,
  mo_codtpro INTEGER NOT NULL DEFAULT 0, mo_codmsos INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, mo_tipork, mo_anno, mo_serie, mo_numord, mo_vers, mo_riga));
-- Order rows: joined by the sales scenario, and to deliver mo_quant less mo_quaeva unless closed
-- (mo_flevas 'S'; CLD__MENU.12 future availability, the zoom of open orders).
CREATE TABLE movord (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', mo_tipork TEXT NOT NULL, mo_anno INTEGER NOT NULL,
  mo_serie TEXT NOT NULL, mo_numord INTEGER NOT NULL, mo_riga INTEGER NOT NULL, mo_fase INTEGER NOT NULL DEFAULT 0,
  mo_quant REAL NOT NULL DEFAULT 0, mo_quaeva REAL NOT NULL DEFAULT 0, mo_flevas TEXT NOT NULL DEFAULT 'C',
  PRIMARY KEY (codditt, mo_tipork, mo_anno, mo_serie, mo_numord, mo_riga));
-- The order rows by article, warehouse and delivery date, ordered (ko_ordin) or committed (ko_impeg)
-- (CLD__MENU.12 future availability).
CREATE TABLE keyord (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ko_tipork TEXT NOT NULL, ko_anno INTEGER NOT NULL,
  ko_serie TEXT NOT NULL, ko_numord INTEGER NOT NULL, ko_riga INTEGER NOT NULL, ko_codart TEXT COLLATE NOCASE,
  ko_fase INTEGER NOT NULL DEFAULT 0, ko_magaz INTEGER NOT NULL DEFAULT 0, ko_datcons DATETIME, ko_ordin REAL NOT NULL DEFAULT 0,
  ko_impeg REAL NOT NULL DEFAULT 0, PRIMARY KEY (codditt, ko_tipork, ko_anno, ko_serie, ko_numord, ko_riga));
CREATE TABLE nnchiam (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', op_codchia INTEGER NOT NULL, op_codlead INTEGER NOT NULL DEFAULT 0,
  op_codart TEXT COLLATE NOCASE, op_commeca INTEGER NOT NULL DEFAULT 0, op_codcena INTEGER NOT NULL DEFAULT 0,
  op_codmsos INTEGER NOT NULL DEFAULT 0, op_codperv INTEGER NOT NULL DEFAULT 0, op_codtchi INTEGER NOT NULL DEFAULT 0,
  op_opinc INTEGER NOT NULL DEFAULT 0, op_opresp INTEGER NOT NULL DEFAULT 0, op_opricc INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (codditt, op_codchia));
CREATE TABLE attconsc (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ac_codattc INTEGER NOT NULL, ac_codchia INTEGER NOT NULL DEFAULT 0,
  ac_codtaco INTEGER NOT NULL DEFAULT 0, ac_opinc INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, ac_codattc));
CREATE TABLE attconscd (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', acd_codattc INTEGER NOT NULL, acd_riga INTEGER NOT NULL,
  acd_codart TEXT COLLATE NOCASE, acd_contoca INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, acd_codattc, acd_riga));
-- The decode tables of the dimensions: code tb_cod<name>, description tb_des<name>; per company but
-- for those DALCONF has for all (payments, general contra accounts) and those joined without company.
-- The document kinds (tabtpbf) carry the document types they take (tb_tiporkok, Autocomplete keeps those of the form's type).
CREATE TABLE tabcate (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcate INTEGER NOT NULL, tb_descate TEXT, PRIMARY KEY (codditt, tb_codcate));
CREATE TABLE tabcana (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcana INTEGER NOT NULL, tb_descana TEXT, PRIMARY KEY (codditt, tb_codcana));
CREATE TABLE tabcpcl (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcpcl INTEGER NOT NULL, tb_descpcl TEXT, PRIMARY KEY (codditt, tb_codcpcl));
CREATE TABLE tabcscl (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcscl INTEGER NOT NULL, tb_descscl TEXT, PRIMARY KEY (codditt, tb_codcscl));
CREATE TABLE tabperv (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codperv INTEGER NOT NULL, tb_desperv TEXT, PRIMARY KEY (codditt, tb_codperv));
CREATE TABLE tabcptr (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcptr INTEGER NOT NULL, tb_descptr TEXT, PRIMARY KEY (codditt, tb_codcptr));
CREATE TABLE tabtpbf (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codtpbf INTEGER NOT NULL, tb_destpbf TEXT, tb_tiporkok TEXT,
  PRIMARY KEY (codditt, tb_codtpbf));
CREATE TABLE tabtpro (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codtpro INTEGER NOT NULL, tb_destpro TEXT, PRIMARY KEY (codditt, tb_codtpro));
CREATE TABLE tabstag (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codstag INTEGER NOT NULL, tb_desstag TEXT, PRIMARY KEY (codditt, tb_codstag));
CREATE TABLE tabgmer (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codgmer INTEGER NOT NULL, tb_desgmer TEXT, PRIMARY KEY (codditt, tb_codgmer));
CREATE TABLE tabsgme (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codsgme INTEGER NOT NULL, tb_dessgme TEXT, PRIMARY KEY (codditt, tb_codsgme));
CREATE TABLE tabtipa (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codtipa INTEGER NOT NULL, tb_destipa TEXT, PRIMARY KEY (codditt, tb_codtipa));
CREATE TABLE tabmarc (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codmarc INTEGER NOT NULL, tb_desmarc TEXT, PRIMARY KEY (codditt, tb_codmarc));
CREATE TABLE tabcpar (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcpar INTEGER NOT NULL, tb_descpar TEXT, PRIMARY KEY (codditt, tb_codcpar));
CREATE TABLE tabcsar (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcsar INTEGER NOT NULL, tb_descsar TEXT, PRIMARY KEY (codditt, tb_codcsar));
CREATE TABLE tabappr (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codappr INTEGER NOT NULL, tb_desappr TEXT, PRIMARY KEY (codditt, tb_codappr));
CREATE TABLE tablavo (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codlavo INTEGER NOT NULL, tb_deslavo TEXT, PRIMARY KEY (codditt, tb_codlavo));
CREATE TABLE tabzone (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codzone INTEGER NOT NULL, tb_deszone TEXT, PRIMARY KEY (codditt, tb_codzone));
CREATE TABLE tabdivi (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_coddivi INTEGER NOT NULL, tb_desdivi TEXT, PRIMARY KEY (codditt, tb_coddivi));
CREATE TABLE tabcena (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcena INTEGER NOT NULL, tb_descena TEXT, PRIMARY KEY (codditt, tb_codcena));
CREATE TABLE tabcope (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcope INTEGER NOT NULL, tb_descope TEXT, PRIMARY KEY (codditt, tb_codcope));
CREATE TABLE tabmaca (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codmaca INTEGER NOT NULL, tb_desmaca TEXT, PRIMARY KEY (codditt, tb_codmaca));
CREATE TABLE tabarea (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codarea INTEGER NOT NULL, tb_desarea TEXT, PRIMARY KEY (codditt, tb_codarea));
CREATE TABLE tabseta (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codseta INTEGER NOT NULL, tb_desseta TEXT, PRIMARY KEY (codditt, tb_codseta));
CREATE TABLE tabcamp (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcamp INTEGER NOT NULL, tb_descamp TEXT, PRIMARY KEY (codditt, tb_codcamp));
CREATE TABLE tabtopp (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codtopp INTEGER NOT NULL, tb_destopp TEXT, PRIMARY KEY (codditt, tb_codtopp));
CREATE TABLE tabmsos (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codmsos INTEGER NOT NULL, tb_desmsos TEXT, PRIMARY KEY (codditt, tb_codmsos));
CREATE TABLE tabtchi (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codtchi INTEGER NOT NULL, tb_destchi TEXT, PRIMARY KEY (codditt, tb_codtchi));
CREATE TABLE tabbanc (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codbanc INTEGER NOT NULL, tb_desbanc TEXT, PRIMARY KEY (codditt, tb_codbanc));
CREATE TABLE tabcove (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcove INTEGER NOT NULL, tb_descove TEXT,
  tb_concove INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, tb_codcove));
CREATE TABLE tabcfam (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codcfam TEXT COLLATE NOCASE NOT NULL, tb_descfam TEXT, PRIMARY KEY (codditt, tb_codcfam));
CREATE TABLE tabpaga (tb_codpaga INTEGER NOT NULL PRIMARY KEY, tb_despaga TEXT);
CREATE TABLE tabcovg (tb_codcovg INTEGER NOT NULL PRIMARY KEY, tb_descovg TEXT);
CREATE TABLE tabcaca (tb_codcaca INTEGER NOT NULL PRIMARY KEY, tb_descaca TEXT);
CREATE TABLE tabstpg (tb_codstpg INTEGER NOT NULL PRIMARY KEY, tb_desstpg TEXT);
CREATE TABLE tabnaut (tb_codnaut INTEGER NOT NULL PRIMARY KEY, tb_desnaut TEXT);
CREATE TABLE tabmast (tb_codpcon TEXT COLLATE NOCASE NOT NULL, tb_codmast INTEGER NOT NULL, tb_desmast TEXT,
  PRIMARY KEY (tb_codpcon, tb_codmast));
CREATE TABLE tabmac2 (tb_codpcca TEXT COLLATE NOCASE NOT NULL, tb_codmac2 INTEGER NOT NULL, tb_desmac2 TEXT,
  PRIMARY KEY (tb_codpcca, tb_codmac2));
-- The classes of the articles, level 1 to 5 (artclas1-5: the code of a level under those above it,
-- as DALCONF keys them) and the views of each article's class and its description (the dimensions
-- Classificazione_art_liv1-5).
CREATE TABLE artclas1 (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', acl_descla1 TEXT,
  acl_codcla1 TEXT COLLATE NOCASE NOT NULL,
  PRIMARY KEY (codditt, acl_codcla1));
CREATE TABLE artclas2 (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', acl_descla2 TEXT,
  acl_codcla1 TEXT COLLATE NOCASE NOT NULL, acl_codcla2 TEXT COLLATE NOCASE NOT NULL,
  PRIMARY KEY (codditt, acl_codcla1, acl_codcla2));
CREATE TABLE artclas3 (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', acl_descla3 TEXT,
  acl_codcla1 TEXT COLLATE NOCASE NOT NULL, acl_codcla2 TEXT COLLATE NOCASE NOT NULL, acl_codcla3 TEXT COLLATE NOCASE NOT NULL,
  PRIMARY KEY (codditt, acl_codcla1, acl_codcla2, acl_codcla3));
CREATE TABLE artclas4 (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', acl_descla4 TEXT,
  acl_codcla1 TEXT COLLATE NOCASE NOT NULL, acl_codcla2 TEXT COLLATE NOCASE NOT NULL, acl_codcla3 TEXT COLLATE NOCASE NOT NULL,
  acl_codcla4 TEXT COLLATE NOCASE NOT NULL,
  PRIMARY KEY (codditt, acl_codcla1, acl_codcla2, acl_codcla3, acl_codcla4));
CREATE TABLE artclas5 (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', acl_descla5 TEXT,
  acl_codcla1 TEXT COLLATE NOCASE NOT NULL, acl_codcla2 TEXT COLLATE NOCASE NOT NULL, acl_codcla3 TEXT COLLATE NOCASE NOT NULL,
  acl_codcla4 TEXT COLLATE NOCASE NOT NULL, acl_codcla5 TEXT COLLATE NOCASE NOT NULL,
  PRIMARY KEY (codditt, acl_codcla1, acl_codcla2, acl_codcla3, acl_codcla4, acl_codcla5));
CREATE VIEW busvw_artico_cla1 AS SELECT artico.codditt, ar_codart, ar_codcla1, acl_descla1
  FROM artico LEFT JOIN artclas1 ON artclas1.codditt = artico.codditt AND acl_codcla1 = ar_codcla1;
CREATE VIEW busvw_artico_cla2 AS SELECT artico.codditt, ar_codart, ar_codcla2, acl_descla2
  FROM artico LEFT JOIN artclas2 ON artclas2.codditt = artico.codditt AND acl_codcla1 = ar_codcla1 AND acl_codcla2 = ar_codcla2;
CREATE VIEW busvw_artico_cla3 AS SELECT artico.codditt, ar_codart, ar_codcla3, acl_descla3
  FROM artico LEFT JOIN artclas3 ON artclas3.codditt = artico.codditt AND acl_codcla1 = ar_codcla1 AND acl_codcla2 = ar_codcla2 AND acl_codcla3 = ar_codcla3;
CREATE VIEW busvw_artico_cla4 AS SELECT artico.codditt, ar_codart, ar_codcla4, acl_descla4
  FROM artico LEFT JOIN artclas4 ON artclas4.codditt = artico.codditt AND acl_codcla1 = ar_codcla1 AND acl_codcla2 = ar_codcla2 AND acl_codcla3 = ar_codcla3
    AND acl_codcla4 = ar_codcla4;
CREATE VIEW busvw_artico_cla5 AS SELECT artico.codditt, ar_codart, ar_codcla5, acl_descla5
  FROM artico LEFT JOIN artclas5 ON artclas5.codditt = artico.codditt AND acl_codcla1 = ar_codcla1 AND acl_codcla2 = ar_codcla2 AND acl_codcla3 = ar_codcla3
    AND acl_codcla4 = ar_codcla4 AND acl_codcla5 = ar_codcla5;

-- Companies an operator may not open (opdi_abilit 'N') for a module (accditm) or a program (accditt)
-- of the company (CLD__MENU.GetDitteAbilitatePrg, CLE__MENU.GetDitteAbilitate).
CREATE TABLE accditm (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', opdi_opnome TEXT COLLATE NOCASE NOT NULL, opdi_modulo INTEGER NOT NULL,
  opdi_abilit TEXT NOT NULL DEFAULT 'S', PRIMARY KEY (codditt, opdi_opnome, opdi_modulo));
CREATE TABLE accditt (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', opdi_opnome TEXT COLLATE NOCASE NOT NULL,
  opdi_nomprog TEXT COLLATE NOCASE NOT NULL, opdi_abilit TEXT NOT NULL DEFAULT 'S', PRIMARY KEY (codditt, opdi_opnome, opdi_nomprog));

-- What Autocomplete (CLD__MENU.GetDataAutocompletamento) reads beside the simple tables: payees of
-- withholdings (d7percip) named by their general registry (anagen) or account; the accounts of each
-- chart of accounts (anagpc); the articles with a bill of materials (distbas); the accounts a company
-- leaves out of its lists (esconti).
CREATE TABLE anagen (ag_codanag INTEGER NOT NULL PRIMARY KEY, ag_descr1 TEXT);
CREATE TABLE d7percip (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', pe_7codperc INTEGER NOT NULL, pe_7codanag INTEGER NOT NULL DEFAULT 0,
  pe_7conto INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (codditt, pe_7codperc));
CREATE TABLE anagpc (
  pc_codpcon TEXT COLLATE NOCASE NOT NULL, pc_conto INTEGER NOT NULL, pc_descr1 TEXT, pc_descr2 TEXT, PRIMARY KEY (pc_codpcon, pc_conto));
CREATE TABLE distbas (codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', db_coddb TEXT COLLATE NOCASE NOT NULL, PRIMARY KEY (codditt, db_coddb));
CREATE TABLE esconti (
  es_codpco TEXT COLLATE NOCASE NOT NULL DEFAULT ' ', es_conto INTEGER NOT NULL, es_coddit TEXT COLLATE NOCASE NOT NULL,
  PRIMARY KEY (es_codpco, es_conto, es_coddit));

-- Proposals of orders of an article and phase (CLD__MENU.GetPropOrd, the grid's "P.O" jump): ol_tipork
-- 'O' to a supplier, 'H' production, 'Y' commitment of production, else a transfer.
CREATE TABLE ordlist (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', ol_tipork TEXT COLLATE NOCASE NOT NULL, ol_codart TEXT COLLATE NOCASE NOT NULL,
  ol_fase INTEGER NOT NULL DEFAULT 0, ol_unmis TEXT, ol_colli REAL NOT NULL DEFAULT 0, ol_ump TEXT, ol_quant REAL NOT NULL DEFAULT 0,
  ol_datcons DATETIME, ol_conto INTEGER NOT NULL DEFAULT 0, ol_magaz INTEGER NOT NULL DEFAULT 0, ol_magaz2 INTEGER NOT NULL DEFAULT 0,
  ol_commeca INTEGER NOT NULL DEFAULT 0, ol_prezzo REAL NOT NULL DEFAULT 0, ol_scont1 REAL NOT NULL DEFAULT 0,
  ol_scont2 REAL NOT NULL DEFAULT 0, ol_scont3 REAL NOT NULL DEFAULT 0, ol_scont4 REAL NOT NULL DEFAULT 0,
  ol_scont5 REAL NOT NULL DEFAULT 0, ol_scont6 REAL NOT NULL DEFAULT 0);

-- The social features (CLD__MENU.Social*, CLE__MENU.Social*): each user's preferences (sudefault, the
-- defaults of CLE__MENU.SocialLeggiDefault), the lists of users (tabsuli, private tb_listapriv 'S' to
-- their owner tb_coperat) and the relations in each (suliste), the news (sunotiz, by user and kind),
-- the role of the organization rows made for the internet users (tabruaz 'PEOP').
CREATE TABLE sudefault (
  spt_coperat TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, spt_cancomm TEXT NOT NULL DEFAULT 'S', spt_canilike TEXT NOT NULL DEFAULT 'S',
  spt_canmodi TEXT NOT NULL DEFAULT 'S', spt_notifypost TEXT NOT NULL DEFAULT 'S', spt_notifycomm TEXT NOT NULL DEFAULT 'S',
  spt_notifymsg TEXT NOT NULL DEFAULT 'S', spt_notifylike TEXT NOT NULL DEFAULT 'N', spt_notifyfile TEXT NOT NULL DEFAULT 'N');
CREATE TABLE tabsuli (
  tb_codsuli INTEGER NOT NULL PRIMARY KEY, tb_dessuli TEXT, tb_listapriv TEXT NOT NULL DEFAULT 'S', tb_coperat TEXT COLLATE NOCASE);
CREATE TABLE suliste (sul_codsuli INTEGER NOT NULL, sul_relid INTEGER NOT NULL, PRIMARY KEY (sul_codsuli, sul_relid));
CREATE TABLE sunotiz (sun_id INTEGER NOT NULL PRIMARY KEY, sun_opnome TEXT COLLATE NOCASE NOT NULL, sun_tipo TEXT, sun_dtins DATETIME);
CREATE TABLE tabruaz (tb_codruaz TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, tb_desruaz TEXT);

-- Selection lists of articles (tablsar, rows in listsar) made from a grid (CLD__MENU.GeneraListaSel 'A');
-- provinces (CLD__MENU.GetProvince).
CREATE TABLE tablsar (
  codditt TEXT COLLATE NOCASE NOT NULL DEFAULT 'DITTA1', tb_codlsar INTEGER NOT NULL, tb_deslsar TEXT, tb_dtcomp DATETIME,
  PRIMARY KEY (codditt, tb_codlsar));
CREATE TABLE tabprov (tb_codprov TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, tb_desprov TEXT);
