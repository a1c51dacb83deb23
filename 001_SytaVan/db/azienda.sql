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
  rel_sw TEXT COLLATE NOCASE NOT NULL PRIMARY KEY, rel_maior INTEGER, rel_minor INTEGER);

INSERT INTO release VALUES ('Business', 21, 26);
INSERT INTO tabanaz VALUES ('DITTA1', 'Ditta di prova');
INSERT INTO tabinst (codditt, tb_codinst, tb_denom) VALUES ('DITTA1', 1, 'Ditta di prova');
INSERT INTO tabinsg (tb_codinsg, tb_opz_1, tb_maxlencodart, tb_seriemaxlen) VALUES (1, 'E', 18, 1);
INSERT INTO anazmod (codditt, am_modulo)
  WITH RECURSIVE n(m) AS (SELECT 1 UNION ALL SELECT m + 1 FROM n WHERE m < 260)
  SELECT 'DITTA1', m FROM n WHERE m % 100 BETWEEN 1 AND 60;
