using System;
using System.Data;

namespace SytaVan
{
	// Parte principale di CLELBMENU: Init con la sua classe dati (BDLBMENU = CLDLBMENU), i campi
	// e i metodi che le altre parti chiamano su se stesse.
	public partial class CLELBMENU : CLE__BASN
	{
		public CLDLBMENU oCldComm = null;

		// Letti dalle impostazioni alla prima chiamata (null = non ancora letti)
		public string strTipoDisconnesso = null;
		public int lNegozioDisconnesso = 0;
		public string strMarcatoreEan128 = null;
		public string strMarcatoreEan128Char = null;
		public string strPrimoMarcatoreEan128 = "";
		public string strConsideraGiftCardInPromoPunti = null;
		// Cache delle righe di TABCIVA (AliquotaIva)
		public DataTable dttCiva = new DataTable();

		public override bool Init(ref CLE__APP App, ref INT__SCRIPT oScriptEngine, ref object oCleLbmenu, string strTabella, bool bRemoting, string strRemoteServer, string strRemotePort)
		{
			if (strNomeDal == "BD__BASE") strNomeDal = "BDLBMENU";
			base.Init(ref App, ref oScriptEngine, ref oCleLbmenu, strTabella, bRemoting, strRemoteServer, strRemotePort);
			oCldComm = (CLDLBMENU)ocldBase;
			oCldComm.Init(oApp);
			return true;
		}

		#region "Configurazione tabelle essenziali"
		/// <summary>
		/// Alla prima esecuzione con organizzazioni e senza contatti crea un contatto per ogni
		/// organizzazione e ve lo collega.
		/// </summary>
		public virtual bool InizializzaContatti()
		{
			try
			{
				DataTable dttOrganig = null;
				if (!oCldComm.VerificaPresenzaOrganizzazioni() || oCldComm.VerificaPresenzaContatti()) return true;
				oCldComm.AzzeraContattiSuOrganizzazioni();
				oCldComm.CaricaOrganizzazioni(ref dttOrganig);
				foreach (DataRow dtrOrganig in dttOrganig.Rows) oCldComm.CreaNuovoContatto(dtrOrganig);
				return true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref oEvent);
				return false;
			}
		}

		/// <summary>
		/// Se emailconf e' ancora vuota vi trasferisce le configurazioni di posta delle
		/// organizzazioni, poi le toglie da organig e dalle opzioni di registro.
		/// </summary>
		public virtual bool TrasferisciConfigurazionePosta()
		{
			try
			{
				if (oCldComm.VerificaDatiTrasferiti()) return true;
				foreach (DataRow dtrOrganig in oCldComm.RitornaConfigurazioniPostaOrganig().Rows) oCldComm.AggiungiConfigurazioneEmailDaOrganig(dtrOrganig);
				oCldComm.SvuotaConfigurazionePostaSuOrganig();
				oCldComm.CancellaOpzioniRegistroConfigurazionePosta();
				return true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref oEvent);
				return false;
			}
		}

		public virtual bool GeneraLeadFittizio()
		{
			return oCldComm.GeneraLeadFittizio();
		}
		#endregion

		public virtual bool ConvQuantUMP(string strDitta, string strCodart, string strUM, decimal dQtaUM, decimal dMis1, decimal dMis2, decimal dMis3, ref decimal dQtaUMP, ref bool bDaMisure, ref string strError)
		{
			return oCldComm.ConvQuantUMP(strDitta, strCodart, strUM, dQtaUM, dMis1, dMis2, dMis3, ref dQtaUMP, ref bDaMisure, ref strError);
		}

		/// <summary>
		/// False quando l'articolo rientra in entrambe le promozioni, che quindi non si applicano
		/// insieme alla stessa riga.
		/// </summary>
		public virtual bool CompatibilitaPromozioniPerArticolo(string strDitta, DataRow dtrPromo1, DataRow dtrPromo2, string strCodart)
		{
			return oCldComm.ControllaPromoSingoloArticolo(strDitta, dtrPromo1, dtrPromo2, strCodart);
		}

		/// <summary>
		/// Collega il file strFileDoc (percorso completo) come allegato (allole): se il collegamento
		/// allo stesso file c'e' gia' lo aggiorna quando bSovrascrivi, altrimenti lo inserisce.
		/// </summary>
		public virtual bool ScriviAllole(string strDitta, string strChild, string strTipo, string strTipork, string strTipodoc, int nAnnoDoc, string strSerieDoc, int lNumdoc, int lRigadoc,
		                                 int lCodice, int lCommeca, string strStrcod, int lLotto, int lControp, string strMatric, string strDescr, bool bSovrascrivi, string strFileDoc, int lCodlead = 0)
		{
			try
			{
				DataSet dsAllole = null;
				string strCartella = GetPercorsoPDFDaFile(strFileDoc);
				string strNomedoc = strFileDoc.Substring(strCartella.Length);

				oCldComm.GetAllole(strDitta, strTipo, strTipork, strNomedoc, strStrcod, lCodice, lCommeca, lLotto, strTipodoc, nAnnoDoc, strSerieDoc, lNumdoc, strMatric, lRigadoc, lCodlead, ref dsAllole);
				if (dsAllole.Tables["ALLOLE"].Rows.Count > 0)
				{
					if (!bSovrascrivi) return true;
					return oCldComm.SovrascriviAllole(strDitta, true, strTipo, lCodice, strStrcod, strTipodoc, nAnnoDoc, strSerieDoc, lNumdoc, lRigadoc, lCommeca, lLotto, strMatric, strDescr,
					                                  strCartella, strNomedoc, strTipork, lControp, lCodlead, 0, 0, 0, CLN__STD.NTSCInt(dsAllole.Tables["ALLOLE"].Rows[0]["ao_progress"]));
				}
				return oCldComm.SalvaAllole(strDitta, strTipo, lCodice, strStrcod, strTipodoc, nAnnoDoc, strSerieDoc, lNumdoc, lRigadoc, lCommeca, lLotto, strMatric, strDescr,
				                            strCartella, strNomedoc, strTipork, lControp, lCodlead, 0, 0, 0);
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref oEvent);
				return false;
			}
		}

		#region "Barcode EAN128 (GS1)"
		/// <summary>
		/// Data GS1 AAMMGG in data corta. Giorno 00: ultimo giorno del mese quando bGiorno00FineMese
		/// (scadenze), altrimenti il primo.
		/// </summary>
		public virtual string TrascodificaBarcodeEan128_ConvertiData(string strDato, bool bGiorno00FineMese)
		{
			try
			{
				int nAnno = 2000 + int.Parse(strDato.Substring(0, 2));
				int nMese = int.Parse(strDato.Substring(2, 2));
				int nGiorno = int.Parse(strDato.Substring(4, 2));
				if (nGiorno == 0) nGiorno = bGiorno00FineMese ? DateTime.DaysInMonth(nAnno, nMese) : 1;
				return new DateTime(nAnno, nMese, nGiorno).ToShortDateString();
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref oEvent);
				return "";
			}
		}

		/// <summary>
		/// Controlli finali sui dati letti: le date devono essere date, quantita' e moltiplicatore
		/// numeri.
		/// </summary>
		public virtual bool TrascodificaBarcodeEan128_ControlliFinaliDati(DataTable dttDati, string strDitta)
		{
			foreach (DataRow dtrDato in dttDati.Rows)
			{
				string strTipo = CLN__STD.NTSCStr(dtrDato["tipo"]);
				if (strTipo.StartsWith("Data") && !Microsoft.VisualBasic.Information.IsDate(dtrDato["valore"])) return false;
				if ((strTipo == "Quantita" || strTipo == "Moltiplicatore") && !Microsoft.VisualBasic.Information.IsNumeric(dtrDato["valore"])) return false;
			}
			return true;
		}
		#endregion

		#region "Promozioni: passi di CalcolaPromozioni"
		/// <summary>
		/// Scrive la promozione nel primo dei campi ec_codrepr1..6 libero della riga (se non c'e' gia'):
		/// sono i codici con cui TrovaNumeroUsiPromo conta gli usi e CalcolaPromozioni la compatibilita'.
		/// </summary>
		private void CalcolaPromozioni_SegnaRiga(DataRow dtrEc, DataRow dtrPromo)
		{
			int nRepr = CLN__STD.NTSCInt(dtrPromo["tb_codrepr"]);
			for (int k = 1; k <= 6; k++)
			{
				if (CLN__STD.NTSCInt(dtrEc["ec_codrepr" + k]) == nRepr) return;
			}
			for (int k = 1; k <= 6; k++)
			{
				if (CLN__STD.NTSCInt(dtrEc["ec_codrepr" + k]) == 0)
				{
					dtrEc["ec_codrepr" + k] = nRepr;
					return;
				}
			}
		}

		/// <summary>
		/// Punti per valore (V): un punto ogni tb_valric del valore delle righe in promozione,
		/// come li conta TrovaNumeroUsiPromo (FLOOR della somma dei valori / tb_valric).
		/// </summary>
		public virtual bool CalcolaPromozioni_PuntiPerValore(DataRow dtrPromo, ref DataRow[] dtrRighe, ref int nTotPuntiDoc, NTSPromozioni oPromozioni)
		{
			try
			{
				decimal dValore = 0;
				if (CLN__STD.NTSCDec(dtrPromo["tb_valric"]) <= 0) return true;
				foreach (DataRow dtrEc in dtrRighe)
				{
					dValore += CLN__STD.NTSCDec(dtrEc["ec_valore"]);
					CalcolaPromozioni_SegnaRiga(dtrEc, dtrPromo);
				}
				nTotPuntiDoc += (int)Math.Floor(dValore / CLN__STD.NTSCDec(dtrPromo["tb_valric"]));
				return true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref oEvent);
				return false;
			}
		}

		/// <summary>
		/// Punti per quantita' (Q): per ogni riga un punto ogni tb_qtaric pezzi, come li conta
		/// TrovaNumeroUsiPromo (FLOOR per riga, poi la somma).
		/// </summary>
		public virtual bool CalcolaPromozioni_PuntiPerQta(DataRow dtrPromo, ref DataRow[] dtrRighe, ref int nTotPuntiDoc, NTSPromozioni oPromozioni)
		{
			try
			{
				if (CLN__STD.NTSCDec(dtrPromo["tb_qtaric"]) <= 0) return true;
				foreach (DataRow dtrEc in dtrRighe)
				{
					nTotPuntiDoc += (int)Math.Floor(CLN__STD.NTSCDec(dtrEc["ec_quant"]) / CLN__STD.NTSCDec(dtrPromo["tb_qtaric"]));
					CalcolaPromozioni_SegnaRiga(dtrEc, dtrPromo);
				}
				return true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref oEvent);
				return false;
			}
		}

		// I tipi seguenti applicano percentuali, valori, listini e quantita' che nessuna parte del
		// programma legge da tabrepr (delle promozioni qui sono noti solo tb_qtaric e tb_valric):
		// restano punti di ridefinizione per le classi derivate e non cambiano le righe.
		public virtual bool CalcolaPromozioni_ScontoPiedePerc(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ScontoPiedeValore(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_MxNstessoArticolo(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_MxNmisto(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ScontoRigaPerc(DataRow dtrPromo, ref DataRow[] dtrRighe, ref decimal[] nTotSco, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ApplicaListino(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ScontoPercDiff(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ScontoValoreDiff(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_OmaggioDiff(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ProvvigPercDiff(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ProvvigValoreDiff(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_PremioDiff(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ProvvigioneAgentePerc(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }
		public virtual bool CalcolaPromozioni_ApplicaPromozione_Pers(DataRow dtrPromo, ref DataRow[] dtrRighe, NTSPromozioni oPromozioni) { return true; }

		/// <summary>
		/// Filtro (" AND ...") sulle righe evase da altri documenti; le righe non portano un
		/// riferimento al documento d'origine che il programma legga, quindi nessuna e' esclusa.
		/// </summary>
		public virtual string CalcolaPromozioni_FiltroEvasione(NTSPromozioni oPromozioni) { return ""; }
		public virtual string CalcolaPromozioni_FiltroEvasione_ConsideraDaOfferte(NTSPromozioni oPromozioni) { return CalcolaPromozioni_FiltroEvasione(oPromozioni); }

		/// <summary>
		/// Colora nella griglia delle promozioni (backcolor_row) quelle applicate ad almeno una riga.
		/// </summary>
		public virtual bool CalcolaPromozioni_ColoreGrigliaPromozioni(NTSPromozioni oPromozioni)
		{
			try
			{
				if (!oPromozioni.dttPromo.Columns.Contains("backcolor_row")) return true;
				foreach (DataRow dtrPromo in oPromozioni.dttPromo.Rows)
				{
					int nRepr = CLN__STD.NTSCInt(dtrPromo["tb_codrepr"]);
					string strWhere = "ec_codrepr1 = " + nRepr + " OR ec_codrepr2 = " + nRepr + " OR ec_codrepr3 = " + nRepr +
					                  " OR ec_codrepr4 = " + nRepr + " OR ec_codrepr5 = " + nRepr + " OR ec_codrepr6 = " + nRepr;
					dtrPromo["backcolor_row"] = oPromozioni.dttEc.Select(strWhere).Length > 0 ? System.Drawing.Color.LightGreen.ToArgb() : -1;
				}
				return true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref oEvent);
				return false;
			}
		}
		#endregion
	}
}
