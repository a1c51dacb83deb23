/*
 * Works out which stock lots a document row may draw from, checks access-configuration rules and
 * disconnected-store series permissions, builds a temporary-password e-mail as raw MIME text, and
 * splits EAN 128 barcodes into marker/value rows. Database reads go through oCldComm, and
 * in-memory filtering is done with DataTable.Select. Some results are kept in instance fields for
 * later calls: the disconnected install type and store code, and the EAN 128 marker settings.
 * AccconfGetBlocchi fills the table that AccconfCheck later filters. Each method ends in the same
 * catch: it rethrows an NTSException when GestErrorCallThrow says so, and otherwise raises the
 * error text as a remote event and returns its default result.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data;
using System.Data.SqlClient;

namespace SytaVan
{
	public partial class CLELBMENU : CLE__BASN
	{
		#region "METODI"
		/// <summary>
		/// Asks oCldComm to fill dttOut with candidate lots for the article, phase and warehouse,
		/// then removes lots from it in memory in three passes. When the lower call returns false,
		/// this method still returns true with dttOut as the lower layer left it. When no lot is
		/// left in single-lot mode, it raises a warning and still returns true.
		/// </summary>
		public virtual bool ScaricaLottox_CercaLotti(string strDitta, 
																	string strCodart, 
																	int lFase, 
																	int lConto, 
																	string strTipscarlotx, 
																	string strDatdoc, 
																	int nCodmaga, 
																	decimal dQta, 
																	string strTipork, 
																	int nTipobf, 
																	int nCodcaum, 
																	ref   System.Data.DataTable dttMMcorpo ,
																	ref   System.Data.DataTable dttOut , 
																	int lCommeca)
		{
			bool result=false;
			try
			{
				
				// INIZIALIZZO oDltOut
				if (!oCldComm.ScaricaLottox_CercaLotti(strDitta, strCodart, lFase, strTipscarlotx, strDatdoc, nCodmaga, ref dttOut, lCommeca)) 
				{ // oppure errore , viene gestito dentro il metodo
					result = true;
					return result;
				}
				// Rimuovo tutti i lotti scaduti o che interessano movimenti di carico posteriori alla data del documento
				foreach (DataRow dartemp in dttOut.Select("alo_dtscad < " + CLN__STD.CDataSQL(strDatdoc) + " OR alo_dtcarbus > " + CLN__STD.CDataSQL(strDatdoc)))
				{
					// Delete only marks the row. The loop is safe because Select returned a fixed
					// array, and the rows leave dttOut.Rows only at the AcceptChanges below.
					dartemp.Delete();
				}
				dttOut.AcceptChanges();
				
				// Rimuovo quelli gia scaricati dagli altri fratelli non qua
				if (! (dttMMcorpo == null) ) 
				{
					// Each row from the other document lines with the same article and phase, a
					// non-zero lot and a non-zero quantity is subtracted from the first matching
					// lot's lp_esist. For example, lot 7 with 10 available loses 4 to one line and
					// keeps 6. A second line taking 6 brings it to 0, and the lot is deleted.
					foreach (DataRow dartemp in dttMMcorpo.Select("ec_codart = " + CLN__STD.CStrSQL(strCodart) + " AND ec_fase = " + lFase.ToString() + " AND ec_lotto <> 0 AND ec_quant <> 0"))
					{
						DataRow[] dartTrovate  = dttOut.Select("alo_lotto = " + CLN__STD.NTSCInt(dartemp["ec_lotto"]));
						if (dartTrovate.Length > 0) {
							dartTrovate[0]["lp_esist"] = CLN__STD.NTSCDec(dartTrovate[0]["lp_esist"]) - CLN__STD.NTSCDec(dartemp["ec_quant"]);
							if (CLN__STD.NTSCDec(dartTrovate[0]["lp_esist"]) <= 0) dartTrovate[0].Delete();
							// Committing inside the loop means a lot deleted here no longer shows
							// up in the next Select.
							dttOut.AcceptChanges();
						}
					}
				}
				
				// Prendo solo i lotti che hanno la qt come disponibile
				// Se accetta uno scarico parziale non lo prendo..., Se non lo accetta non mi interessa.
				if (strTipscarlotx == "U")
				{ //  lotto univoco uguale qt del documento
					// In unique-lot mode a lot must cover the whole document quantity on its own.
					// With dQta 5, a lot with 4 available is removed and a lot with exactly 5
					// stays.
					foreach (DataRow dartemp in dttOut.Select("lp_esist < " + CLN__STD.CDblSQL(dQta)))
					{
						dartemp.Delete();
					}
					dttOut.AcceptChanges();
					// The empty table is only reported to the user as a warning. The method does
					// not treat it as a failure.
					if (dttOut.Rows.Count == 0)
					{
						object oThis = this;
						NTSEventArgs oEvent = new NTSEventArgs("", oApp.Tr(ref oThis, 130440194927424898L, "Attenzione!\r\nNon è stato attribuito nessun numero di lotto."));
						this.ThrowRemoteEvent(ref oEvent);
					}
				}
				result = true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				// When the error settings ask for rethrow, the formatted error leaves as an
				// NTSException. Otherwise it goes to the user as a remote event and result stays
				// false.
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
			return result;
		}
		/// <summary>
		/// Runs the five setup steps in this fixed order. An exception in one step skips the steps
		/// after it, because all of them share a single try.
		/// </summary>
		public virtual void ConfigurazioneTabelleEssenziali()
		{
			// Da chiamare quando si lancia il Checkup2004
			try
			{
				InizializzaContatti();
				TrasferisciConfigurazionePosta();
				GeneraLeadFittizio();
				AttivaModuliFriendly();
				CreazioneConfigurazioneGDPR();
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
		}


    /// <summary>
    /// Returns one string that holds a complete MIME message: headers, a blank line, then an HTML
    /// body. The operator name and the temporary password are placed into the text as they are. On
    /// an error that is not rethrown, the result is an empty string.
    /// </summary>
    public virtual string HtmlEmailInvioPasswordTemporanea(string strOperat, string strPwdTmp, string strMitt, string strDest)
    {
      string result=string.Empty;
      try
      {
				object oThis = this;

				// Each visible sentence goes through oApp.Tr, so the body follows the user's
				// language while the HTML tags stay fixed.
				string strMsgBody=""  +
													
									"<html>\r\n" +
									" <body>\r\n"+
									"\t  <font face='verdana'>\r\n"+
									"\t\t  <div>" + oApp.Tr(ref oThis, 131679302557672214,"Questa e-mail è stata inviata perchè è stata generata una password temporanea per l'accesso a Business con l'operatore |"+strOperat+"|")+ ".</div>\t\r\n" + 
									" \t\t<br />\r\n"+
									"\t  \t<div>"+ oApp.Tr(ref oThis, 131679302538470573,"La password temporanea è:")+ " <b>"+strPwdTmp+"</b></div>\r\n"+
									"\t\t  <br />\r\n"+
									" \t\t<div>"+ oApp.Tr(ref oThis, 131679302524233220,"Cosa fare adesso?")+"</div>\r\n"+
									"\t  \t<ul>\r\n"+
									"\t\t  \t<li>" + oApp.Tr(ref oThis, 131679302509513390,"La password temporanea può essere usata al prossimo login, dove verrà chiesto di cambiarla con una nuova password.")+ "</li>\r\n"+
									"\t\t\t  <li>"+ oApp.Tr(ref oThis, 131679302495110766,"Se si dispone della vecchia password è possibile ignorare questa e-mail ed accedere normalmente a Business" )+ "</li>\r\n" + 
									" \t\t</ul>\r\n"+
									"\t  \t<br />\r\n"+
									"\t\t  <div>"+ oApp.Tr(ref oThis, 131679302479265549,"Saluti,")+ "</div>\r\n"+
									"\t  </font>\r\n" +
									" </body>\r\n" + 
									"</html>";
				// The Date header takes the day name and date from the en-GB culture (one minute
				// ahead), so the names are English whatever the local culture. The time uses '.'
				// as a literal separator and then replaces it with ':', which avoids the culture's
				// own time separator. The offset keeps the hour part of "zzz" padded to five
				// characters, so "+01:00" becomes "+0100".
				string strMsgHtmlBody=""  +
													
									"Content-class: urn:content-classes:message" +" \r\n" +
									"MIME-Version: 1.0" +" \r\n" +
									"From: <"+strMitt+">" +" \r\n" +
									"Date: "+DateAndTime.Now.AddMinutes(1.0).ToString("ddd, dd MMM yyyy",new System.Globalization.CultureInfo("en-GB"))+ " "+DateAndTime.Now.ToString("HH.mm.ss").Replace('.',':')+" "+DateAndTime.Now.ToString("zzz").Split(':')[0].PadRight(5, '0')+
									"\r\n" +
									"Message-ID: <"+DateAndTime.Now.Minute.ToString()+DateAndTime.Now.DayOfYear.ToString()+DateAndTime.Now.Hour.ToString()+DateAndTime.Now.Millisecond.ToString()+oApp.User.Nome.Length.ToString()+DateAndTime.Now.Second.ToString()+"@mailer.example>" +
									" \r\n" +
									"To: "+strDest+""+"\r\n" +
									"Subject: Recupero password Business \r\nContent-Type: text/html; charset=\"UTF-8\"\r\n\r\n"+ 
									strMsgBody + "\r\n" +
									"\r\n";
				result = strMsgHtmlBody;
      
      }
      catch (Exception ex)
      {
      	object oThis = this;
      	if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
      	NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
      	this.ThrowRemoteEvent(ref oEvent);
      }

      return result;
    }

		public virtual bool AccconfGetBlocchi(string strDitta, string strTipork, ref DataTable dttOut)
		{
			bool result=false;
			try
			{
				// dttOut is replaced first, so callers always get a table back. When access
				// configuration is off, that table is empty and the method returns true.
				dttOut = new DataTable();
				
				if (! oApp.oGvar.bGestAccconf)
				{
					result = true;
					return result;
				}
				System.Data.Common.DbConnection dbConn = null;
				// A null connection is passed by ref, and the lower layer reads the rule rows for
				// the company and document type into dttOut.
				result = oCldComm.AccconfGetBlocchi(strDitta, strTipork, ref dttOut, ref dbConn);

			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
			return result;
		}


		/// <summary>
		/// Returns true when access configuration is off, and false when there are no rule rows.
		/// Otherwise it returns true only if at least one row in the table from AccconfGetBlocchi
		/// allows the requested action under the combined filter.
		/// </summary>
		public virtual bool AccconfCheck(ref System.Data.DataTable dttAccconf, string strTipoCheck, string strDitta, string strTipork, 
			string strSerie, int nTipobf, int nMagaz, int nMmcausale, int nCgcausale)
		{
			bool result=false;
			string strWhere = "";
			try
			{
				if (! oApp.oGvar.bGestAccconf)
				{
					result = true;
					return result;
				}
				if (dttAccconf.Rows.Count == 0)
				{
					result = false;
					return result;
				}

				// Modify and delete also require view permission. Insert checks only its own flag.
				switch (strTipoCheck)
				{
					case "INS" : 
						strWhere = "ac_ins = 'S'"; 
						break;
					case "VIS" : 
						strWhere = "ac_vis = 'S'"; 
						break;
					case "MOD" : 
						strWhere = "ac_vis = 'S' AND ac_mod = 'S'"; 
						break;
					case "CANC" : 
						strWhere = "ac_vis = 'S' AND ac_canc = 'S'"; 
						break;
				}

				// Document type "1" matches only its own rows. Any other type also accepts rows
				// stored with '0', which act as generic rows.
				if (strTipork == "1")
				{
					strWhere = strWhere + " AND ac_tipork = " + CLN__STD.CStrSQL(strTipork);
				}
				else
				{
					strWhere = strWhere + " AND (ac_tipork = " + CLN__STD.CStrSQL(strTipork) + " OR ac_tipork = '0')";
				}

				// A serie of "*" adds no filter. Otherwise rows stored with '*' match any series.
				if (strSerie != "*")
				{
					strWhere = strWhere + " AND (ac_serie = '*' OR ac_serie = " + CLN__STD.CStrSQL(strSerie) + ")";
				}

				// The same wildcard rule holds for the numeric keys below: 0 passed in skips the
				// filter, and 0 stored in a row matches any value. For example, nMagaz 3 keeps
				// rows with ac_magaz 0 or 3.
				if (nTipobf != 0)
				{
					strWhere = strWhere + " AND (ac_tipobf = 0 OR ac_tipobf = " + nTipobf.ToString() + ")";
				}

				if (nMmcausale != 0)
				{
					strWhere = strWhere + " AND (ac_mmcausale = 0 OR ac_mmcausale = " + nMmcausale.ToString() + ")";
				}
				
				if (nMagaz != 0)
				{
					strWhere = strWhere + " AND (ac_magaz = 0 OR ac_magaz = " + nMagaz.ToString() + ")";
				}
				
				if (nCgcausale != 0)
				{
					strWhere = strWhere + " AND (ac_cgcausale = 0 OR ac_cgcausale = " + nCgcausale.ToString() + ")";
				}

				// Only the number of rows matters here, so the sort order has no effect on the
				// result.
				if (dttAccconf.Select(strWhere, "ac_opnome DESC, ac_ruolo DESC").Length == 0)
				{
					result = false;
					return result;
				}

				result = true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
			return result;
		}

		
		// funzionamento disconnesso
		public virtual bool GPVDiscCheckSerieAbilitata(string strDitta, string strSerie)
		{
			bool result=false;
			DataSet ds;
			try
			{
				if (string.IsNullOrEmpty(strTipoDisconnesso))
				{
					ds = null;
					oCldComm.LeggiTabellaSemplice(strDitta, "REOFFLINE", ref ds);
					if (ds.Tables["REOFFLINE"].Rows.Count == 0)
					{
						strTipoDisconnesso = "N";
					}
					else
					{
						strTipoDisconnesso = CLN__STD.NTSCStr(ds.Tables["REOFFLINE"].Rows[0]["ro_tipoinst"]);
						lNegozioDisconnesso = CLN__STD.NTSCInt(ds.Tables["REOFFLINE"].Rows[0]["ro_codstab"]);
					}
				}
				// Types other than "S" and "C" allow every series.
				switch (strTipoDisconnesso)
				{
					// normale
					case "N" : 
						result = true; 
						break;
					// srv abilitato alla messa in discconessione
					case "S" : 
						result = oCldComm.GPVSerieAmmessaServer(strDitta, strSerie); 
						break;
					// negozio non disconnesso
					case "C" : 
						result = oCldComm.GPVSerieAmmessaNegozio(strDitta, strSerie, lNegozioDisconnesso); 
						break;
					default: 
						result = true; 
						break;
				}
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
			return result;
		}
		
		// funzionamento disconnesso
		public virtual bool GPVDiscCheckSerieAbilitataSulNegozio(string strDitta, string strSerie, int lNegozio)
		{
			bool result=false;
			DataSet ds = null;
			string strTipoInst = "";
			try
			{
				ds = null;
				oCldComm.LeggiTabellaSemplice(strDitta, "REOFFLINE", ref ds);
				if (ds.Tables["REOFFLINE"].Rows.Count == 0)
				{
					strTipoInst = "N";
				}
				else
				{
					strTipoInst = CLN__STD.NTSCStr(ds.Tables["REOFFLINE"].Rows[0]["ro_tipoinst"]);
				}
				// normale
				if (strTipoInst == "N")
				{
					result = true;
					return result;
				}
				// strTipoInst is passed by ref and is replaced by the value returned for the given
				// store. If that store check fails, the series is refused.
				if (! oCldComm.GPVCheckNegozioDisconnesso(strDitta, lNegozio, ref strTipoInst))
				{
					result = false;
					return result;
				}
				switch (strTipoInst)
				{
					// srv abilitato alla messa in discconessione
					case "S" : 
						result = oCldComm.GPVSerieAmmessaServer(strDitta, strSerie); 
						break;
					// negozio non disconnesso
					case "C" : 
						result = oCldComm.GPVSerieAmmessaNegozio(strDitta, strSerie, lNegozio); 
						break;
					default: 
						result = true; 
						break;
				}
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
			return result;
		}
		
		
		/// <summary>
		/// Fills dttOut with one row per marker, holding the marker type and its value. It returns
		/// false for an empty code string, when identification fails or when the final checks fail.
		/// </summary>
		public virtual bool TrascodificaBarcodeEan128(string strDitta, string strChiamante, string strBarcodeEAN128, string strCodiceBarcodeEAN128, ref System.Data.DataTable dttOut)
		{
			// Metodo che scompatta il codice a barre EAN 128
			bool result=false;
			// indice per la lettura iniziale e finale della parte del codice a barre
			// contenente il tipo di marcatore
			int nCharX=0, nPosEnd=0, nPosEndDato=0, nPosStart=0;
			string[] strEAN128Parts=null;
			try
			{
				// The output table is rebuilt before any check, so even a false result leaves a
				// two-column, empty table behind.
				dttOut = new DataTable();
				dttOut.Columns.Add("tipo", System.Type.GetType("System.String"));
				dttOut.Columns.Add("valore", System.Type.GetType("System.String"));
				dttOut.AcceptChanges();
				
				if (string.IsNullOrEmpty(strCodiceBarcodeEAN128))
				{
					result = false;
					return result;
				}
				
			// leggo i settings del marcatore in base all'ambiente
			if (strMarcatoreEan128Char == null) strMarcatoreEan128Char = oCldComm.GetSettingBus("OPZIONI", ".", ".", "FineMarcatoreEan128Char", "", ".", "");
			// The setting is fetched only while the field is null, so an empty value is cached too
			// and the method then keeps using the split-string mode below.
			if (!string.IsNullOrEmpty(strMarcatoreEan128Char))
			{
				strMarcatoreEan128 = strMarcatoreEan128Char;
				// strEAN128Parts takes the barcode one character per entry, marker characters included.
				// The marker is then removed from the barcode itself.
				strEAN128Parts = new string[strBarcodeEAN128.ToCharArray().Length - 1 + 1];
				for (int tmpi = 0; tmpi <= strBarcodeEAN128.ToCharArray().Length - 1; tmpi++)
				{
					strEAN128Parts[tmpi] = strBarcodeEAN128.ToCharArray()[tmpi].ToString();
				}
				strBarcodeEAN128 = strBarcodeEAN128.Replace(strMarcatoreEan128Char, "");
			}
			else
			{
				// capisco che mi hanno mandato dalla UI la stringa.
				// retroFunzionamento router
				if (strMarcatoreEan128 == null) strMarcatoreEan128 = oCldComm.GetSettingBus("OPZIONI", ".", ".", "FineMarcatoreEan128", "", ".", "");
				// Per togliere problemi laddove router non riesca a risolvere un tasto ShiftKey, Return, altro carattere, etc...
				strCodiceBarcodeEAN128 = strCodiceBarcodeEAN128.Replace("ControlKey§", "").Replace("ShiftKey§", "").Replace("AltKey§", "").Replace("Return§", "").Replace("Right§", "").Replace("Left§", "").Replace("Up§", "").Replace("Down§", "");
				// Key names that the UI sends for special keys are removed before splitting on
				// '§'. For example, "ShiftKey§0§1§" becomes "0§1§" and splits into "0" and "1",
				// with empty parts dropped.
				strEAN128Parts = strCodiceBarcodeEAN128.Split(new char[]{'§'}, System.StringSplitOptions.RemoveEmptyEntries);
			}
			
				result = TrascodificaBarcodeEan128_IdentificaBarcode(strDitta, strChiamante, strBarcodeEAN128, dttOut, strEAN128Parts);
				if (! result) 
				{
					return result;
				}
			
			// Quando faccio il parse del codice a barre
				nPosStart = 0;
				// A barcode shorter than two characters makes Substring throw here, and the catch
				// handles it.
				strPrimoMarcatoreEan128 = strBarcodeEAN128.Substring(0, 2);
				// Stopping at Length - 1 means one trailing character is never parsed.
				while (nPosStart < strBarcodeEAN128.Length - 1)
				{
					// trova il substring dentro il codice che individua il tipo di lettura delle
					TrascodificaBarcodeEan128_IdentificaTipoMarcatore(strBarcodeEAN128, strEAN128Parts, nPosStart, ref nPosEnd, ref nPosEndDato, ref nCharX);
					// capisco quale parte del codice a barre mi serve in base al marcatore....
					if (nPosEndDato > strBarcodeEAN128.Length)
					{
						break;
					}
					// Parsing stops when the positions go backwards, because the Substring lengths
					// below would otherwise be negative.
					if (nPosEndDato - nPosEnd < 0 | nPosEnd - nPosStart < 0)
					{
						break;
					}
					// The checked block turns integer overflow in the length subtractions into an
					// exception, which goes to the catch.
					checked
					{
						TrascodificaBarcodeEan128_AssociaDato(strBarcodeEAN128.Substring(nPosStart, nPosEnd - nPosStart).Trim(), strBarcodeEAN128.Substring(nPosEnd, nPosEndDato - nPosEnd).Trim(), dttOut);
					}
					nPosStart = nPosEndDato;
					// Characters that are not digits, such as separators left between fields, are
					// skipped so the next marker starts on a digit. For example, data ending at
					// position 8 with a space there moves the start to 9.
					while (nPosStart < strBarcodeEAN128.Length && ! (Versioned.IsNumeric(strBarcodeEAN128[nPosStart])))
					{
						nPosStart = nPosStart + 1;
					}
				}
				// If the final checks fail, false is returned and dttOut keeps its uncommitted
				// rows.
				if (! TrascodificaBarcodeEan128_ControlliFinaliDati(dttOut))
				{
					result = false;
					return result;
				}
				
				dttOut.AcceptChanges();
				result = true;
					
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
			return result;
		}
		/// <summary>
		/// Same as the five-argument identification, with a null parts array passed on.
		/// </summary>
		public virtual bool TrascodificaBarcodeEan128_IdentificaBarcode(string strDitta, string strChiamante, string strBarcodeEAN128, DataTable dttOut)
		{
			// sovraccarico l'altra perchè return obbliga il bool
			bool result=false;
			try
			{
				result = TrascodificaBarcodeEan128_IdentificaBarcode(strDitta, strChiamante, strBarcodeEAN128, dttOut, (string[])null);
				return result;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow()) throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				this.ThrowRemoteEvent(ref oEvent);
			}
			return result;
		}
		#endregion ;
		
	}
	
}
