/*
 * Applies the loaded promotions to the document rows held in an NTSPromozioni object.
 * CalcolaPromozioni walks the promotion table and, for each promotion it considers, may check a
 * minimum document value against CalcolaPromozioni_PromoTotaleDoc. It gets a DataTable.Select
 * filter from CalcolaPromozioni_FiltroPromozione and narrows that filter by excluded causali and
 * per-article compatibility. It then hands the selected rows to the handler for the promotion
 * type. The filter string, a running points total written to the header row and a discount array
 * passed to one handler are the state shared between steps. All three methods handle errors the
 * same way, either rethrowing as NTSException or raising an event and returning a fallback value.
 */
using Microsoft.VisualBasic;
using System;
using System.Data;

namespace SytaVan
{
	public partial class CLELBMENU : CLE__BASN
	{
		//---------------------- promozioni -----------------------

		/// <summary>
		/// Calcola le promozioni per le righe del documento in base alle promozioni caricate 
		/// </summary>
		public virtual bool CalcolaPromozioni(NTSPromozioni oPromozioni)
		{
			try {
				decimal[] nTotSco;
				int nTotPuntiDoc;
				string strSql = "";
				string strCausaliEscluse = "";
				nTotPuntiDoc = 0;
				// Seven slots, passed only to the percentage row discount handler below, which can
				// accumulate into it across promotions.
				nTotSco = new decimal[7];
				// The excluded-causali setting is read only for these document types; semicolons
				// become commas so the value can be pasted into an IN list, and for any other type
				// the string stays empty and no causale clause is added.
				switch (CLN__STD.NTSCStr(oPromozioni.dttEt.Rows[0]["et_tipork"])) {
					case "A":
					case "B":
					case "C":
					case "D":
					case "E":
					case "F":
					case "I":
					case "J":
					case "K":
					case "L":
					case "M":
					case "N":
					case "P":
					case "S":
					case "T":
					case "U":
					case "Z":
					case "W":
						strCausaliEscluse = oCldComm.GetSettingBus("OPZIONI", ".", ".", "CausaliEscluseDaPromozioni", "", ".", "").Replace(";", ",").Trim(' ').Trim(',');
						break;
				}
				foreach (DataRow dtrPromo in oPromozioni.dttPromo.Rows) {
					// Types F and A get no processing at all in this loop.
					if (CLN__STD.NTSCStr(dtrPromo["tb_tipopr"]) == "F" || CLN__STD.NTSCStr(dtrPromo["tb_tipopr"]) == "A") {
						//Verifico che la promozione sia su fatturato
					} else {
						string strTipoPr = CLN__STD.NTSCStr(dtrPromo["tb_tipopr"]);
						// The minimum-value test runs only when tb_valmin is positive and the type
						// is not one of the listed ones, which are never gated by document total
						// here.
						if (CLN__STD.NTSCInt(dtrPromo["tb_valmin"]) > 0 &&
							strTipoPr != "D" && strTipoPr != "E" && strTipoPr != "O" && strTipoPr != "X" &&
							strTipoPr != "Y" && strTipoPr != "Z" && strTipoPr != "P" && strTipoPr != "L") {
							// The CalcolaTotali event is raised first so the header totals read by
							// PromoTotaleDoc are current; e.g. tb_valmin 100 against a total of 80
							// skips the promotion.
							NTSEventArgs oArgsTotali = new NTSEventArgs("CalcolaTotali", "");
							ThrowRemoteEvent(ref oArgsTotali);
							if (CLN__STD.NTSCDec(dtrPromo["tb_valmin"]) > CalcolaPromozioni_PromoTotaleDoc(oPromozioni)) {
								continue;
							}
						}
						// A false result (for example a failed article-list lookup) skips this
						// promotion; on success strSql has been rebuilt from scratch.
						if (!CalcolaPromozioni_FiltroPromozione(dtrPromo, ref strSql, oPromozioni)) {
							continue;
						}
						// The filter returned always ends with a clause, so the exclusion can be
						// chained with AND.
						if (strCausaliEscluse != "") {
							strSql = strSql + " AND ec_causale NOT IN (" + strCausaliEscluse + ")";
						}
						// Iterates the rows from the unnarrowed filter; each ec_codrepr1..6 that
						// is nonzero names another promotion, and when it is incompatible with
						// this one for the row's article the row number is removed from the
						// filter. Indexing [0] requires a promotion row with that tb_codrepr to
						// exist.
						foreach (DataRow dtrEc in oPromozioni.dttEc.Select(strSql)) {
							int nRepr = 0;
							for (int k = 1; k <= 6; k++) {
								nRepr = CLN__STD.NTSCInt(dtrEc["ec_codrepr" + Convert.ToString(k)]);
								if (nRepr != 0) {
									if (CompatibilitaPromozioniPerArticolo(oPromozioni.Parametri.strDitta, dtrPromo, oPromozioni.dttPromo.Select("tb_codrepr = " + Convert.ToString(nRepr))[0], CLN__STD.NTSCStr(dtrEc["ec_codart"])) == false) {
										strSql = strSql + " AND ec_riga <> " + Convert.ToString(CLN__STD.NTSCInt(dtrEc["ec_riga"]));
									}
								}
							}
						}
						// Final selection with all exclusions applied, sorted by ec_riga so
						// handlers see rows in document order.
						DataRow[] dtrRighe = oPromozioni.dttEc.Select(strSql, "ec_riga");
						if (dtrRighe.Length > 0) {
							string sTipoOpPro = CLN__STD.NTSCStr(dtrPromo["tb_tipopr"]);
							if (sTipoOpPro == "V") {
								CalcolaPromozioni_PuntiPerValore(dtrPromo, ref dtrRighe, ref nTotPuntiDoc, oPromozioni);
								//calcolo punti per importo di riga
							} else if (sTipoOpPro == "Q") {
								CalcolaPromozioni_PuntiPerQta(dtrPromo, ref dtrRighe, ref nTotPuntiDoc, oPromozioni);
								//calcolo punti per puntuale di riga
							} else if (sTipoOpPro == "T") {
								CalcolaPromozioni_ScontoPiedePerc(dtrPromo, ref dtrRighe, oPromozioni);
								//sconto a piede percentuale
							} else if (sTipoOpPro == "U") {
								CalcolaPromozioni_ScontoPiedeValore(dtrPromo, ref dtrRighe, oPromozioni);
								//sconto a piede a valore
							} else if (sTipoOpPro == "M") {
								CalcolaPromozioni_MxNstessoArticolo(dtrPromo, ref dtrRighe, oPromozioni);
								//Promozione M x N articoli tutti uguali 
							} else if (sTipoOpPro == "N") {
								CalcolaPromozioni_MxNmisto(dtrPromo, ref dtrRighe, oPromozioni);
								//Promozione M x N articoli assortiti 
							} else if (sTipoOpPro == "P") {
								CalcolaPromozioni_ScontoRigaPerc(dtrPromo, ref dtrRighe, ref nTotSco, oPromozioni);
								//Sconto percentuale di riga
							} else if (sTipoOpPro == "L") {
								CalcolaPromozioni_ApplicaListino(dtrPromo, ref dtrRighe, oPromozioni);
								//applica listino
							} else if (sTipoOpPro == "D") {
								CalcolaPromozioni_ScontoPercDiff(dtrPromo, ref dtrRighe, oPromozioni);
								//sconto percentuale di differenza
							} else if (sTipoOpPro == "E") {
								CalcolaPromozioni_ScontoValoreDiff(dtrPromo, ref dtrRighe, oPromozioni);
								//sconto a valore di differenza
							} else if (sTipoOpPro == "O") {
								CalcolaPromozioni_OmaggioDiff(dtrPromo, ref dtrRighe, oPromozioni);
								//omaggio di valore
							} else if (sTipoOpPro == "X") {
								CalcolaPromozioni_ProvvigPercDiff(dtrPromo, ref dtrRighe, oPromozioni);
								//provvigione ulteriore percentuale di differenza
							} else if (sTipoOpPro == "Y") {
								CalcolaPromozioni_ProvvigValoreDiff(dtrPromo, ref dtrRighe, oPromozioni);
								//provvigione ulteriore a valore di differenza
							} else if (sTipoOpPro == "Z") {
								CalcolaPromozioni_PremioDiff(dtrPromo, ref dtrRighe, oPromozioni);
							} else if (sTipoOpPro == "W") {
								CalcolaPromozioni_ProvvigioneAgentePerc(dtrPromo, ref dtrRighe, oPromozioni);
							} else {
								//Promozioni cliente
								CalcolaPromozioni_ApplicaPromozione_Pers(dtrPromo, ref dtrRighe, oPromozioni);
							}
							// Written after every applied promotion; only the points handlers (V,
							// Q) receive nTotPuntiDoc by reference, so it holds the cumulative
							// points so far.
							oPromozioni.dttEt.Rows[0]["xx_totpunti"] = nTotPuntiDoc;
						}
					}
				}
				// Runs once after the loop, even when no promotion matched any row.
				CalcolaPromozioni_ColoreGrigliaPromozioni(oPromozioni);
				return true;

			} catch (Exception e) {
				object oThis = this;
				// Depending on configuration, the error is either rethrown as NTSException or
				// sent as an event, and the method then returns false.
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(e, ref oThis, "", oApp.InfoError, "", false));
				}
				else
				{
					NTSEventArgs oArgs = new NTSEventArgs("", CLN__STD.GestError(e, ref oThis, "", oApp.InfoError, "", false));
					ThrowRemoteEvent(ref oArgs);
					return(false);
				}
			}
		}

		/// <summary>
		/// Totalizza il valore delle righe
		/// </summary>
		public virtual decimal CalcolaPromozioni_PromoTotaleDoc(NTSPromozioni oPromozioni)
		{
			try {
				decimal nTotale;
				// Base total is document total minus rounding allowance minus gifts, e.g. 120 - 5
				// - 10 = 105.
				nTotale = (CLN__STD.NTSCDec(oPromozioni.dttEt.Rows[0]["et_totdoc"]) - CLN__STD.NTSCDec(oPromozioni.dttEt.Rows[0]["et_abbuono"])) - CLN__STD.NTSCDec(oPromozioni.dttEt.Rows[0]["et_totomag"]);

				decimal nSpeseAccessorie = CLN__STD.NTSCDec(oPromozioni.dttEt.Rows[0]["et_speacc"]) + CLN__STD.NTSCDec(oPromozioni.dttEt.Rows[0]["et_speimb"]) + CLN__STD.NTSCDec(oPromozioni.dttEt.Rows[0]["et_speinc"]) + CLN__STD.NTSCDec(oPromozioni.dttEt.Rows[0]["et_bolli"]);
				// Accessory, packing and collection expenses plus stamp duty are taken out after
				// passing through AggiungiIva, using the header exemption code when positive,
				// otherwise the nPeacIvainc parameter.
				if (nSpeseAccessorie != 0) {
					if (CLN__STD.NTSCInt(oPromozioni.dttEt.Rows[0]["et_codese"]) > 0) {
						nTotale = nTotale - AggiungiIva(nSpeseAccessorie, CLN__STD.NTSCInt(oPromozioni.dttEt.Rows[0]["et_codese"]));
					} else {
						nTotale = nTotale - AggiungiIva(nSpeseAccessorie, oPromozioni.Parametri.nPeacIvainc);
					}
				}

				// Rows that are gift items in GPV mode, or rows with a positive ec_acnum when that
				// column exists, are added back as absolute values, so a negative row still raises
				// the total.
				foreach (DataRow dtrEc in oPromozioni.dttEc.Rows) 
				{
					if ((oPromozioni.Parametri.bDaGPV && !(CLN__STD.NTSCStr(dtrEc["xxo_gift"]) == "N")) ||
						(dtrEc.Table.Columns.Contains("ec_acnum") && CLN__STD.NTSCInt(dtrEc["ec_acnum"]) > 0)) {
						// In GPV mode a positive xxo_valoreiva is used as is; otherwise ec_valore
						// goes through AggiungiIva with the row's VAT code.
						if (oPromozioni.Parametri.bDaGPV && CLN__STD.NTSCDec(dtrEc["xxo_valoreiva"]) > 0) {
							nTotale = nTotale + System.Math.Abs(CLN__STD.NTSCDec(dtrEc["xxo_valoreiva"]));
						} else {
							nTotale = nTotale + AggiungiIva(Math.Abs(CLN__STD.NTSCDec(dtrEc["ec_valore"])), CLN__STD.NTSCInt(dtrEc["ec_codiva"]));
						}
					}
				}
				return nTotale;
			} catch (Exception e) {
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(e, ref oThis, "", oApp.InfoError, "", false));
				}
				else
				{
					NTSEventArgs oArgs = new NTSEventArgs("", CLN__STD.GestError(e, ref oThis, "", oApp.InfoError, "", false));
					ThrowRemoteEvent(ref oArgs);
					// A 0 fallback means the caller's minimum-value check skips any promotion with
					// a positive minimum.
					return(0);
				}
			}
		}

		/// <summary>
		/// Calcola la select da utilizzare per farmi passare solo i record che mi interessano
		/// </summary>
        public virtual bool CalcolaPromozioni_FiltroPromozione(DataRow dtrRow, ref string strSelect, NTSPromozioni oPromozioni)
		{
			try {
				DataRow dtrPromo = dtrRow;
				// Cleared because the caller passes the same string for every promotion.
				strSelect = "";
				// With tb_fltutti "N" the article restriction is chosen by priority: a single
				// article code, else an article list, else group, subgroup and family together.
				if (CLN__STD.NTSCStr(dtrPromo["tb_fltutti"]) == "N") {
					if (!(CLN__STD.NTSCStr(dtrPromo["tb_codart"]).Trim() == "")) {
						strSelect = " ec_codart = " + CLN__STD.CStrSQL(dtrPromo["tb_codart"]);
					} else {
						if (!(CLN__STD.NTSCInt(dtrPromo["tb_codlsar"]) == 0)) {
							DataTable dtbTmp = new DataTable();
							// ArticoliInListaSelezionata fills dtbTmp; if it reports failure the
							// promotion is rejected.
							if (oCldComm.ArticoliInListaSelezionata(oPromozioni.Parametri.strDitta, CLN__STD.NTSCInt(dtrPromo["tb_codlsar"]), ref dtbTmp)) {
							} else {
								return(false);
							}
							System.Text.StringBuilder sbCodArt = new System.Text.StringBuilder();
							foreach (DataRow dtrTmp in dtbTmp.Rows) {
								sbCodArt.Append(CLN__STD.CStrSQL(dtrTmp["lsa_codart"]) + ", ");
							}
							// Drops the trailing ", "; an empty list becomes "' '" so the IN
							// clause stays well formed and only matches a blank article code.
							if (sbCodArt.Length > 0) {
								sbCodArt = sbCodArt.Remove(sbCodArt.Length - 2, 2);
							} else {
								sbCodArt.Append("' '");
							}
							strSelect = " ec_codart IN (" + sbCodArt.ToString() + ")";
						} else {
							if (!(CLN__STD.NTSCInt(dtrPromo["tb_gruppo"]) == 0)) {
								strSelect = strSelect + " AND xxo_gruppo = " + CLN__STD.NTSCInt(dtrPromo["tb_gruppo"]).ToString();
							}
							if (!(CLN__STD.NTSCInt(dtrPromo["tb_sotgru"]) == 0)) {
								strSelect = strSelect + " AND xxo_sotgru = " + CLN__STD.NTSCInt(dtrPromo["tb_sotgru"]).ToString();
							}
							if (!(CLN__STD.NTSCStr(dtrPromo["tb_codcfam"]).Trim() == "")) {
								strSelect = strSelect + " AND ec_codcfam = " + CLN__STD.CStrSQL(dtrPromo["tb_codcfam"]);
							}
							// Strips the leading " AND " (five characters) left by the first
							// appended clause.
							strSelect = strSelect.Substring(5);
						}
					}
				}
				// Connects the article restriction to the clauses that follow.
				if (strSelect.Length > 0) {
					strSelect = strSelect + " AND ";
				}
				if (!oPromozioni.Parametri.bConsideraArticoliDNellePromozioni) {
					// Rows with article code 'D' are excluded unless the parameter allows them.
					strSelect = strSelect + "ec_codart <> 'D' AND ";
				}
				strSelect = strSelect + " ec_stasino = 'S'";
		        if (oPromozioni.Parametri.bDaGPV) {
                    // The setting is read once and cached in the field; point promotions (V, Q)
                    // keep gift card rows, other types drop them unless the setting is "-1".
                    if (strConsideraGiftCardInPromoPunti == null) strConsideraGiftCardInPromoPunti = oCldComm.GetSettingBus("BSREGSRE", "OPZIONI", ".", "ConsideraGiftCardInPromoPunti", "0", ".", "0");
                    if (CLN__STD.NTSCStr(dtrPromo["tb_tipopr"]) == "V" || CLN__STD.NTSCStr(dtrPromo["tb_tipopr"]) == "Q") {
			        //Ignora
                    } else if (strConsideraGiftCardInPromoPunti == "-1") {
                    } else {
                        // Non ha senso considerare le gift cards attivazioni
						strSelect = strSelect + " AND xxo_gift = 'N' ";
				    }
		        }
                // When the return marker column exists, rows marked R or D are excluded unless the
                // promotion type letter appears in strPromoNoStornoResi.
                if (oPromozioni.dttEc.Columns.Contains("xxo_reso") && !oPromozioni.Parametri.strPromoNoStornoResi.ToUpper().Contains(CLN__STD.NTSCStr(dtrPromo["tb_tipopr"]))) {
                    strSelect = strSelect + " AND ISNULL(xxo_reso, ' ') NOT IN ('R','D') ";
                }

				string strPromoType = CLN__STD.NTSCStr(dtrRow["tb_tipopr"]);
				// Types W, X, Y and Z take the offer-aware evasion filter; M and N also restrict
				// to rows whose ec_flkit is blank; all others take the standard evasion filter.
				if (strPromoType == "W" ||
                    strPromoType == "X" ||
					strPromoType == "Y" ||
					strPromoType == "Z") 
				{
					strSelect += CalcolaPromozioni_FiltroEvasione_ConsideraDaOfferte(oPromozioni);
				}
                else if (strPromoType == "M" ||
					     strPromoType == "N")
				{
					strSelect = strSelect + " AND ec_flkit = ' '";
					strSelect = strSelect + CalcolaPromozioni_FiltroEvasione(oPromozioni);
				}
				else
				{
					strSelect = strSelect + CalcolaPromozioni_FiltroEvasione(oPromozioni);
				}
				return true;

			} catch (Exception e) {
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(e, ref oThis, "", oApp.InfoError, "", false));
				}
				else
				{
					NTSEventArgs oArgs = new NTSEventArgs("", CLN__STD.GestError(e, ref oThis, "", oApp.InfoError, "", false));
					ThrowRemoteEvent(ref oArgs);
					return(false);
				}
			}
		}
	}
}
