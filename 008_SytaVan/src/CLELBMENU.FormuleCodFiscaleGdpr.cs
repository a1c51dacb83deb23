/*
 * Builds PDF formula rows, computes an Italian Codice Fiscale from personal data, and seeds the
 * GDPR configuration table, all as methods of CLELBMENU, and adds serializable holder classes plus
 * generated resource and settings accessors. The three methods read settings and tables through
 * oCldComm. They share one error path: in the catch, CLN__STD.GestErrorCallThrow decides between
 * rethrowing an NTSException and raising a remote event through ThrowRemoteEvent. On the event
 * path the method returns false or an empty string. The holder classes carry only fields, and the
 * generated classes each expose one cached shared instance.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SytaVan;

namespace SytaVan
{
	public partial class CLELBMENU : CLE__BASN
	{
		//--- Metodi ---
		
		public virtual bool SettaDataTableFormulePDF(string strDitta, string strTipork, int nAnno, string strSerie, int lNumero, int lVers, ref DataTable dttFormule)
		{
			// Adds the columns name, num, str and data to the caller's table and, for document
			// types A and D, one NUMCLIPVR row. Returns true only if every step completes. If
			// dttFormule already has a column with one of these names, Columns.Add throws and the
			// catch path leaves the result false.
			bool SettaDataTableFormulePDFRet = default;
			DataTable dttTestata = new DataTable();
			try
			{
				dttFormule.Columns.Add("name", typeof(string));
				dttFormule.Columns.Add("num", typeof(decimal));
                dttFormule.Columns.Add("str", typeof(string));
                dttFormule.Columns.Add("data", typeof(DateTime));

				dttFormule.Columns["name"].DefaultValue = null;
				dttFormule.Columns["num"].DefaultValue = null;
				dttFormule.Columns["str"].DefaultValue = null;
				dttFormule.Columns["data"].DefaultValue = null;
				dttFormule.AcceptChanges();

				// *************************************************
				//    Aggiungo la riga numero cliente PVR
				// *************************************************
				if (strTipork == "A" | strTipork == "D")
				{
					string strNumClientePVR = "";
					// The on/off flag is read for strDittaCorrente, while the customer number
					// below is read for strDitta. When the flag is off, the NUMCLIPVR row is still
					// added, with an empty str.
					if (Conversions.ToBoolean(oCldComm.GetSettingBusDitt(strDittaCorrente, "OPZIONI", ".", ".", "GestPVR", "0", " ", "0")))
					{
						strNumClientePVR = oCldComm.GetSettingBusDitt(strDitta, "OPZIONI", ".", ".", "NsNumCliPVR", "", " ", "");
						int nCont;
						// Left-pads the number to six characters: "1234" gives nZeri = 2 and
						// "001234". A value already six or more characters long gives nZeri of
						// zero or less, so the loop does not run and the value is kept as is.
						int nZeri = 6 - strNumClientePVR.Length;
						for (nCont = 1; nCont <= nZeri; nCont++)
							strNumClientePVR = "0" + strNumClientePVR;

						// Only the first row of dttTestata is read. If the lookup returns no rows,
						// Rows[0] throws and the method ends in the catch path with false.
						oCldComm.RitornaDatiDocPerPDF(strDitta, strTipork, nAnno, strSerie, lNumero, lVers, ref dttTestata);
						// The two-character prefix depends on both the document's valuta (zero or
						// not) and whether oApp.ValutaCorrente is "EUR". For valuta 0 under "EUR",
						// "001234" becomes "03001234"; the same document under another currency
						// gets "01".
						if (CLN__STD.NTSCInt(dttTestata.Rows[0]["valuta"]) == 0)
							strNumClientePVR = (Operators.CompareString(oApp.ValutaCorrente, "EUR", false) == 0 ? "03" : "01") + strNumClientePVR;
						else
							strNumClientePVR = (Operators.CompareString(oApp.ValutaCorrente, "EUR", false) == 0 ? "01" : "03") + strNumClientePVR;

						// The character from CLN__STD.calcolaPVRCheck is computed over prefix plus
						// padded number and appended as the last character.
						strNumClientePVR = strNumClientePVR + CLN__STD.calcolaPVRCheck(strNumClientePVR);
					}
					// The null entries fall back to the column defaults set above, so num and data
					// hold DBNull in this row.
					dttFormule.Rows.Add("NUMCLIPVR", null, strNumClientePVR, null);
					
					dttFormule.AcceptChanges();
				}
				SettaDataTableFormulePDFRet = true;

			}
			catch (Exception exc)
			{
				object hThis = this;
				if (CLN__STD.GestErrorCallThrow())
					throw new NTSException(CLN__STD.GestError(exc, ref hThis, "", oApp.InfoError, "", false));
				NTSEventArgs evArgs = new NTSEventArgs("", CLN__STD.GestError(exc, ref hThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref evArgs);
			}
			finally
			{
				// dttTestata is created in every case, so it is cleared and disposed here even
				// when the PVR branch never filled it.
				dttTestata.Clear();
				dttTestata.Dispose();
			}
			return SettaDataTableFormulePDFRet;
		}

		/// <summary>
		/// Builds a 16-character code in this order: three surname letters, three name letters, two
		/// year digits, a month letter, two day digits, a four-character place code and a check
		/// letter. On bad input it returns "" and puts a translated message in strError. strProv
		/// and strStato are only passed on to the place lookup.
		/// </summary>
		public virtual string CalcolaCodFiscEx(string strCognome, string strNome, string strSesso, string strDtNasc, string strCodcomu, string strComune, ref string strError, string strProv = "", string strStato = "")
		{
			string CalcolaCodFiscExRet = default(string);

            string strDatiComune = "";
			string stringa = "";
			string stringa2 = "";
			string strCodFis = "";
			int lVocali = 0;
			int lnContatore = 0;
			string strCarattere = "";
			DataTable dttEsecuzione = new DataTable();
			int [] lCaratteri = new int[28];
			object oThis = this;

			Int32 anno = 0;
			DateTime wDtNasc = DateTime.Now;
			
			try
			{
				// strError is cleared first, so the caller sees a message only from this call.
				strError = "";
                //--- Routine che calcola il codice fiscale partendo dai seguenti valori 
                //   Cognome
                //   Nome
                //   Sesso
                //   Data di nascita
                //   Codice comune

				strCognome = Strings.UCase(Strings.Trim(strCognome));
				strNome = Strings.UCase(Strings.Trim(strNome));
				strSesso = Strings.UCase(Strings.Trim(strSesso));
				// strCodcomu is upper-cased but not trimmed, while strComune is trimmed but keeps
				// its case.
				strCodcomu = Strings.UCase(strCodcomu);
				strComune = Strings.Trim(strComune);

				if (Strings.Len(strCognome) == 0)
				{
					strError = oApp.Tr(ref oThis, 128273935319306000L, "Impossibile calcolare il Codice Fiscale: Cognome non impostato");
					CalcolaCodFiscExRet = "";
					return CalcolaCodFiscExRet;
				}
				
				if (Strings.Len(strNome) == 0)
				{
					strError = oApp.Tr(ref oThis, 128273935528034000L, "Impossibile calcolare il Codice Fiscale: Nome non impostato");
					CalcolaCodFiscExRet = "";
					return CalcolaCodFiscExRet;
				}
				
				// Sex must be exactly M or F; lower-case "f" passes because of the UCase above.
				if (Strings.Len(strSesso) == 0 | (Operators.CompareString(strSesso, "F", false) != 0 & Operators.CompareString(strSesso, "M", false) != 0))
				{
					strError = oApp.Tr(ref oThis, 128273935606346000L, "Impossibile calcolare il Codice Fiscale: Sesso non impostato o non corretto (valori ammessi M/F)");
					CalcolaCodFiscExRet = "";
					return CalcolaCodFiscExRet;
				}

				// Information.IsDate only validates the string; the conversion itself is done
				// later by CLN__STD.NTSCDate on the same string.
				if (!Information.IsDate(strDtNasc))
				{
					strError = oApp.Tr(ref oThis, 128273936375426000L, "Impossibile calcolare il Codice Fiscale: Data di nascita non corretta");
					CalcolaCodFiscExRet = "";
					return CalcolaCodFiscExRet;
				}

				// ********************
				//   Cognome
				// ********************

				strCodFis = "";
				// Spaces and apostrophes are dropped before counting, so "DE LUCA" is handled as
				// "DELUCA".
				stringa = Strings.Replace(strCognome, " ", "", 1, -1, CompareMethod.Binary);
				stringa = Strings.Replace(stringa, "'", "", 1, -1, CompareMethod.Binary);
				lnContatore = Strings.Len(stringa);
				// With fewer than three characters the part is those characters plus X padding,
				// e.g. "LI" becomes "LIX". No consonant or vowel split is done.
				if (lnContatore < 3)
				{
					//    Se sono minori di tre lettere li aggiunge la "x"
					strCodFis = stringa + Strings.Left("XXX", 3 - lnContatore);
				}
				else
					// ************************************
					//   Inserisce le 3 consonanti ricorrenti
					// ************************************
				{
					// Consonant pass: any character other than A, E, I, O and U counts as a
					// consonant. The loop stops at three or at the end of the string, and lVocali
					// counts characters taken, not vowels. "ROSSI" yields R, S, S, giving "RSS".
					lnContatore = 1;
					lVocali = 0;
					do
					{
						// ****
						//   Salva il carattere da verificare
						// ****
						strCarattere = Strings.Mid(stringa, lnContatore, 1);
						// ****
						//   Verifica che non sia una vocale (AEIOU) e nel caso scrive nella variabile di
						//     uscita
						// ****
						if (Operators.CompareString(strCarattere, "A", false) != 0 & Operators.CompareString(strCarattere, "E", false) != 0 & Operators.CompareString(strCarattere, "I", false) != 0 & Operators.CompareString(strCarattere, "O", false) != 0 & Operators.CompareString(strCarattere, "U", false) != 0)
						{
							strCodFis += strCarattere;
							lVocali += 1;
						}

						lnContatore += 1;
					}
					while (!(lnContatore > Strings.Len(stringa) | lVocali == 3));
					// ****
					//   Verifica che le consonanti siano minori di tre e nel caso lancia la routine delle
					//     vocali per aggiungere le seguenti
					// ****
					lnContatore = 1;
					// The vowel pass tops up from the start of the string. The string has at least
					// three characters, so consonants plus vowels always reach three: "BOA" gives
					// B, then O and A.
					while (lVocali != 3)
					{
						strCarattere = Strings.Mid(stringa, lnContatore, 1);
						if (Operators.CompareString(strCarattere, "A", false) == 0 | Operators.CompareString(strCarattere, "E", false) == 0 | Operators.CompareString(strCarattere, "I", false) == 0 | Operators.CompareString(strCarattere, "O", false) == 0 | Operators.CompareString(strCarattere, "U", false) == 0)
						{
							strCodFis += strCarattere;
							lVocali += 1;
						}

						lnContatore += 1;
					}

				}
				// ********************
				//   Nome
				// ********************

				stringa = Strings.Replace(strNome, " ", "", 1, -1, CompareMethod.Binary);
				stringa = Strings.Replace(stringa, "'", "", 1, -1, CompareMethod.Binary);
				lnContatore = Strings.Len(stringa);
				if (lnContatore < 3)
				{
					//    Se sono minori di tre lettere li aggiunge la "x"
					strCodFis = strCodFis + stringa + Strings.Left("XXX", 3 - lnContatore);
				}
				else
					// ************************************
					//   Inserisce le 3 consonanti ricorrenti
					// ************************************
				{
					// The name pass collects up to four consonants into stringa2 instead of three,
					// so that the four-consonant rule below can apply.
					lnContatore = 1;
					lVocali = 0;
					stringa2 = "";
					do
					{
						// ****
						//   Salva il carattere da verificare
						// ****
						strCarattere = Strings.Mid(stringa, lnContatore, 1);
						// ****
						//   Verifica che non sia una vocale (AEIOU) e nel caso scrive nella variabile di
						//     uscita
						// ****
						if (Operators.CompareString(strCarattere, "A", false) != 0 & Operators.CompareString(strCarattere, "E", false) != 0 & Operators.CompareString(strCarattere, "I", false) != 0 & Operators.CompareString(strCarattere, "O", false) != 0 & Operators.CompareString(strCarattere, "U", false) != 0)
						{
							stringa2 += strCarattere;
							lVocali += 1;
						}

						lnContatore += 1;
					}
					while (!(lnContatore > Strings.Len(stringa) | lVocali == 4));
					// With four consonants collected, the first, third and fourth are kept:
					// "GIANFRANCO" collects G, N, F, R and becomes "GFR". Collection stops at
					// four, so longer names behave the same way. "MARCO" has exactly three
					// consonants and stays "MRC".
					if (lVocali == 4)
					{
						//  In casi di 4 consonanti nel nome
						//tolgo la seconda consonante
						stringa2 = Strings.Left(stringa2, 1) + Strings.Mid(stringa2, 3);
						lVocali = 3;
					}

					// ****
					//   Verifica che le consonanti siano minori di tre e nel caso lancia la routine delle
					//     vocali per aggiungere le seguenti
					// ****
					lnContatore = 1;
					// As for the surname, vowels top up a name with fewer than three consonants:
					// "MARIO" gives M, R, then A, so "MRA".
					while (lVocali != 3)
					{
						strCarattere = Strings.Mid(stringa, lnContatore, 1);
						if (Operators.CompareString(strCarattere, "A", false) == 0 | Operators.CompareString(strCarattere, "E", false) == 0 | Operators.CompareString(strCarattere, "I", false) == 0 | Operators.CompareString(strCarattere, "O", false) == 0 | Operators.CompareString(strCarattere, "U", false) == 0)
						{
							stringa2 += strCarattere;
							lVocali += 1;
						}

						lnContatore += 1;
					}
					strCodFis += stringa2;
				} // ***************
				  //   Inserisce Data Nascita e Genere
				  // ***************

				wDtNasc = CLN__STD.NTSCDate(strDtNasc);
				anno = wDtNasc.Year;
				stringa = Strings.Right(Conversions.ToString(anno), 2);
				// Month - 1 selects one letter from the fixed set A, B, C, D, E, H, L, M, P, R, S,
				// T; June gives index 5 and "H".
				switch (wDtNasc.Month - 1)
				{
					//    Converte il mese nella lettera prevista dal Codice Fiscale
					case 0:
						stringa += "A";
						break;
					case 1:
						stringa += "B";
						break;
					case 2:
						stringa += "C";
						break;
					case 3:
						stringa += "D";
						break;
					case 4:
						stringa += "E";
						break;
					case 5:
						stringa += "H";
						break;
					case 6:
						stringa += "L";
						break;
					case 7:
						stringa += "M";
						break;
					case 8:
						stringa += "P";
						break;
					case 9:
						stringa += "R";
						break;
					case 10:
						stringa += "S";
						break;
					case 11:
						stringa += "T";
						break;
				}
				// ****
				//   Nello stesso campo inserisce i due caratteri successivi con il giorno. Nel caso
				//   il genere sia femminile aggiunge 40 al giorno
				// ****
				if (Operators.CompareString(strSesso, "F", false) == 0)
					stringa += Strings.Right(Conversions.ToString(140 + wDtNasc.Day), 2);
				else
					stringa += Strings.Right(Conversions.ToString(100 + wDtNasc.Day), 2);

				// After this append strCodFis holds 11 characters (3 + 3 + 5). The place code adds
				// four more, making the 15 that the check loop reads.
				strCodFis += stringa;
				// ****
				//   Inserisce il codice comune fornito in input
				// ****
				if (!this.oCldComm.GetComunePerCodfisc(strCodcomu, strComune, strProv, strStato, ref strDatiComune))
				{
					strError = oApp.Tr(ref oThis, 128273941808574000L, "Impossibile calcolare il Codice Fiscale: nella tabella Comuni/Stati esteri\r\nnon è stato individuato nessun dato con le caratteristiche impostate.");
					CalcolaCodFiscExRet = "";
					return CalcolaCodFiscExRet;
				}

				if (Strings.Len(strDatiComune) != 4)
				{
					strError = oApp.Tr(ref oThis, 128273942784510000L, "Impossibile calcolare il Codice Fiscale: nella tabella Comuni/Stati esteri\r\nnon è stato individuato il codice comune/stato estero da riportare sul Codice Fiscale.");
					CalcolaCodFiscExRet = "";
					return CalcolaCodFiscExRet;
				}

				strCodFis += strDatiComune;

				// ****
				//   Determina il carattere di controllo
				// ****
				lCaratteri[1] = 1;
				lCaratteri[2] = 0;
				lCaratteri[3] = 5;
				lCaratteri[4] = 7;
				lCaratteri[5] = 9;
				lCaratteri[6] = 13;
				lCaratteri[7] = 15;
				lCaratteri[8] = 17;
				lCaratteri[9] = 19;
				lCaratteri[10] = 21;
				lCaratteri[11] = 2;
				lCaratteri[12] = 4;
				lCaratteri[13] = 18;
				lCaratteri[14] = 20;
				lCaratteri[15] = 11;
				lCaratteri[16] = 3;
				lCaratteri[17] = 6;
				lCaratteri[18] = 8;
				lCaratteri[19] = 12;
				lCaratteri[20] = 14;
				lCaratteri[21] = 16;
				lCaratteri[22] = 10;
				lCaratteri[23] = 22;
				lCaratteri[24] = 25;
				lCaratteri[25] = 24;
				lCaratteri[26] = 23;

				lVocali = 0;

				// Walks positions 1 to 15, adding one value per character into lVocali, which here
				// holds the running sum.
				lnContatore = 1;
				do
				{
					strCarattere = Strings.Mid(strCodFis, lnContatore, 1);
					// A character outside ASCII 48 to 90 stops the calculation. This failure is
					// raised as a remote event rather than written to strError, so the caller gets
					// "" with strError still empty.
					if (Strings.Asc(strCarattere) < 48 | Strings.Asc(strCarattere) > 90)
					{
						NTSEventArgs evArgsCtrl = new NTSEventArgs("", oApp.Tr(ref oThis, 128273943100098000L, "Impossibile calcolare il Codice Fiscale: errore nella fase di\r\ndeterminazione del carattere di controllo."));
						ThrowRemoteEvent(ref evArgsCtrl);
						CalcolaCodFiscExRet = "";
						return CalcolaCodFiscExRet;
					}

					// Even positions add a plain value: digits add 0 to 9, and letters add Asc -
					// 65, so 'A' adds 0 and 'Z' adds 25.
					if ((lnContatore % 2 == 0))
					{
						if (Strings.Asc(strCarattere) < 64)
							lVocali += Strings.Asc(strCarattere) - 48;
						else
						{
							lVocali += Strings.Asc(strCarattere) - 65;
						}

					}
					else
					{
						// Odd positions add the table value, e.g. 'B' (Asc 66) reads
						// lCaratteri[2], which is 0.
						if (Strings.Asc(strCarattere) < 64)
							lVocali += lCaratteri[Strings.Asc(strCarattere) - 47];
						else
						{
							lVocali += lCaratteri[Strings.Asc(strCarattere) - 64];
						}

					}

					lnContatore += 1;
				}
				while (!(lnContatore > 15));
				// The sum modulo 26 picks the check letter as Chr(65 + remainder): a sum of 53
				// leaves 1 and gives "B", and a remainder of 0 gives "A".
				lnContatore = lVocali % 26;
				strCarattere = Conversions.ToString(Strings.Chr(64 + lnContatore + 1));

				CalcolaCodFiscExRet = strCodFis + strCarattere;
			}
			catch (Exception exc)
			{
				object hThis = this;
				if (CLN__STD.GestErrorCallThrow())
					throw new NTSException(CLN__STD.GestError(exc, ref hThis, "", oApp.InfoError, "", false));
				NTSEventArgs evArgs = new NTSEventArgs("", CLN__STD.GestError(exc, ref hThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref evArgs);
				// When the error is raised as an event instead of rethrown, the caller gets "" and
				// never a partly built code.
				CalcolaCodFiscExRet = "";
			}

			return CalcolaCodFiscExRet;
		}

		/// <summary>
		/// Seeds GDPRCONF with one default row unless it already holds rows, in which case it
		/// returns true and changes nothing, so repeated calls add nothing more. Returns false if
		/// the write fails or an exception is reported as an event.
		/// </summary>
		public virtual bool CreazioneConfigurazioneGDPR()
		{
			bool CreazioneConfigurazioneGDPRRet = default;
			DataSet hDstTabella = null;
			try
			{
				oCldComm.LeggiTabellaSemplice("", "GDPRCONF", ref hDstTabella);
				// If LeggiTabellaSemplice leaves hDstTabella null or without a GDPRCONF table,
				// this line throws and the catch path applies.
				if (hDstTabella.Tables["GDPRCONF"].Rows.Count > 0)
				{
					CreazioneConfigurazioneGDPRRet = true;
					return CreazioneConfigurazioneGDPRRet;
				}

				// Database column defaults are applied before Rows.Add, so any column not set
				// below takes its default.
				oCldComm.SetTableDefaultValueFromDB("GDPRCONF", "GDPRCONF", ref hDstTabella, true);
				DataRow dtrRiga = hDstTabella.Tables["GDPRCONF"].Rows.Add();
				dtrRiga["gd_id"] = 1;
				dtrRiga["gd_attivagdpr"] = "N";
				// The password options are copied from existing OPZIONI settings: any non-zero
				// PwdComplessa becomes "3", otherwise "N", and a non-zero GestScadPwd becomes "S".
				// GGScadPwd and MinLungPwd are read with 180 and 8 as default values.
				dtrRiga["gd_pwdcomplessa"] = Interaction.IIf(!(Conversion.Val(oCldComm.GetSettingBus("OPZIONI", ".", ".", "PwdComplessa", "0", ".", "0")) == 0d), "3", "N");
				dtrRiga["gd_gestscadpwd"] = Interaction.IIf(!(Conversion.Val(oCldComm.GetSettingBus("OPZIONI", ".", ".", "GestScadPwd", "0", ".", "0")) == 0d), "S", "N");
				dtrRiga["gd_ggscadpwd"] = CLN__STD.NTSCInt(oCldComm.GetSettingBus("OPZIONI", ".", ".", "GGScadPwd", "180", ".", "180"));
				dtrRiga["gd_minlungpwd"] = CLN__STD.NTSCInt(oCldComm.GetSettingBus("OPZIONI", ".", ".", "MinLungPwd", "8", ".", "8"));
				dtrRiga = null;

				DataTable dttGdprConf = hDstTabella.Tables["GDPRCONF"];
				// The operator and registry updates run only after the new row is written. A
				// failed write skips them and returns false.
				if (!oCldComm.ScriviTabellaSemplice("", "GDPRCONF", ref dttGdprConf, "", "", ""))
				{
					CreazioneConfigurazioneGDPRRet = false;
					return CreazioneConfigurazioneGDPRRet;
				}

				oCldComm.AggiornaDataUltimoAccessoOperatori();
				oCldComm.CancellaOpzioniRegistroGestionePassword();
				CreazioneConfigurazioneGDPRRet = true;
			}
			catch (Exception exc)
			{
				object hThis = this;
				if (CLN__STD.GestErrorCallThrow())
					throw new NTSException(CLN__STD.GestError(exc, ref hThis, "", oApp.InfoError, "", false));
				NTSEventArgs evArgs = new NTSEventArgs("", CLN__STD.GestError(exc, ref hThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref evArgs);
			}
			return CreazioneConfigurazioneGDPRRet;
		}

		//**CALCJCOSTO
		[Serializable()]
		public class ParamCalcScad
		{


			/// <summary>
			/// Serializable holder. Amounts come in pairs, the second name ending in val, and each
			/// of the four arrays below has 61 slots, indexes 0 to 60.
			/// </summary>
			public int nCodpaga = 0;
			public string strDatrif;

			public decimal dTotfat = 0;
			public decimal dTotfatval = 0;
			public decimal dIva = 0;
			public decimal dIvaval = 0;
			public decimal dSpese = 0;
			public decimal dSpeseval = 0;

			public string []strDatsca = new string[61];
			public decimal []dImpsca = new decimal[61];
			public decimal []dImpscaval = new decimal[61];
			public string []strTipScadfe = new string[61];
		}

		[Serializable()]
		public class Parametri
		{
			/// <summary>
			/// Serializable flag and value holder. The bool fields without an initializer, such as
			/// bCalcolaBolli, still start false, and the string fields start null.
			/// </summary>
			public bool bNew = false;
			public bool bDocEmesso = false;
			public string strNomProg;

			// Parametri che mi indicano se devo effettuare o meno i vari calcoli di dettaglio
			public bool bCalcolaBolli;
			public bool bCalcolaColli;
			public bool bCalcolaPesoNetto;
			public bool bCalcolaPesoLordo;
			public bool bNonCalcolaProvvig = false;
			public string strCalcolaSpeseTrasp;
//Per efficientare il calcolo del motore, per il calcolo delle spese di trasporto,
//in auto, si considerano solo righe nuove, idariga=0
			public bool bCalcolaSpeseTraspSoloNuovi = false;
			public bool bUsaVettore1perCalcoloSpeseTrasp = false;

			// Parametro per determinare se effettuare o meno il calcolo del numero colli e dei pesi sui DA
			// di ORDCMPSCA (Ordine Cliente - Scadenza) - INIZIO
			public bool bCalcolaColliPesiSuDocAperti = false;
			// Parametro per determinare se effettuare o meno il calcolo del numero colli e dei pesi sui DA
			// di ORDCMPSCA (Ordine Cliente - Scadenza) - FINE
			public int nGestScostAcconti = 0;
			public decimal dImpoScostAcconti = 0;
			public bool bCalcPesi = false;
			public bool bNoPesiSuRigheKitFittizie = false;
			public bool bNoTotColliQuantSuRigheKitFittizie = false;

			public bool bSbloccaIva = false;

			// Parametri per indicare al calcolo di arrotondamento se l'imponibile è stato forzato
			public decimal dSpeaccPrec = 0;
			public decimal dSpeaccvPrec = 0;
			public decimal dSpeimbPrec = 0;
			public decimal dSpeimbvPrec = 0;
			public decimal dSpeincPrec = 0;
			public decimal dSpeincvPrec = 0;
			public decimal dBolliPrec = 0;
			public decimal dBollivPrec = 0;

			public int nPeveIva15 = 0;
			public int nPeacIva15 = 0;
			public int nPeveIvaInc = 0;
			public int nPeacIvainc = 0;

//---CALCJCCON---
			public int nCodese = 0;
			public bool bIncassoTotalePagContanti = false;

			public bool bSegueFatt = false;
			public bool bDeterminaBolliSuOperazEsenti = false;
// ciclo uruguay
			public int nCodivacascom = 0;
			public int nCodivaspegen = 0;
		}
		
		//**CALCJSUA
		[Serializable()]
		public class OutTestata
		{
			/// <summary>
			/// Serializable holder whose numeric fields start at zero. Most amounts come in pairs,
			/// the second name ending in v.
			/// </summary>
			public decimal dTotMerce = 0;
			public decimal dTotmercev = 0;
			public decimal dTotlordo = 0;
			public decimal dTotlordov = 0;
			public decimal dTotSpese = 0;
			public decimal dTotSpesev = 0;
			public decimal dTotImpon = 0;
			public decimal dTotImponv = 0;
			public decimal dTotIva = 0;
			public decimal dTotIvav = 0;
			public decimal dTotdoc = 0;
			public decimal dTotdocv = 0;
			public decimal dTotomag = 0;
			public decimal dTotomagv = 0;
			public decimal dTotdocsom = 0;
			public decimal dTotdocsomv = 0;
			public decimal dRimanenza = 0;
			public decimal dRimanenzav = 0;

			public decimal dSpeimb = 0;
			public decimal dSpeimbv = 0;
			public decimal dSpeacc = 0;
			public decimal dSpeaccv = 0;
			public decimal dSpeinc = 0;
			public decimal dSpeincv = 0;
			public decimal dBolli = 0;
			public decimal dBolliv = 0;

			/// <summary>
			/// These five arrays, like the OMAGP and civa arrays further down, have 9 slots each,
			/// indexes 0 to 8.
			/// </summary>
			public int [] nCodiva = new int[9];
			public decimal [] dImponib = new decimal[9];
			public decimal [] dImposta = new decimal[9];
			public decimal [] dImponibv = new decimal[9];
			public decimal [] dImpostav = new decimal[9];
//Imponibilità Iva scorporata
			public int [] nCcontr = new int[21];
			public decimal [] dImpocont = new decimal[21];
			public decimal [] dImpcontv = new decimal[21];
			public decimal dImpprov = 0;
			public decimal dTotprov = 0;
			public decimal dTotprov2 = 0;
			public decimal dTotcoll = 0;
			public decimal dPeso = 0;
			public decimal dPesonetto = 0;
			public decimal dTotquant = 0;

			public decimal dDiffDA = 0;
			public decimal dDiffIva = 0;
			public decimal dDiffCorpoRighe = 0;

			public decimal dTotimpocontr = 0;
			public decimal dTotimporighe = 0;
			public int[] nCodivaOMAGP = new int[9];
			public decimal[] dImponibOMAGP = new decimal[9];
			public decimal[] dImpostaOMAGP = new decimal[9];
			public decimal[] dImponibvOMAGP = new decimal[9];
			public decimal[] dImpostavOMAGP = new decimal[9];
			public decimal[] dImponibcivaOMAGP = new decimal[9];
			public decimal[] dImponibcivavOMAGP = new decimal[9];

			public decimal[] dImponibciva = new decimal[9];
			public decimal[] dImponibcivav = new decimal[9];

			public decimal dTotmerceciva = 0;
			public decimal dTotmercecivav = 0;
			public decimal dTotlordociva = 0;
			public decimal dTotlordocivav = 0;

			public decimal dPagato = 0;
			public decimal dPagatov = 0;
			public decimal dPagato2 = 0;
			public decimal dResto = 0;

			public decimal dAbbuono = 0;
			public decimal dAbbuonov = 0;
			public int nIvaSpeseIncasso = 0;
			/// <summary>
			/// These decimal fields have no initializer but, as fields, start at zero like the
			/// others.
			/// </summary>
			public decimal dEdCompens;
			public decimal dEdTotaccscal;
			public decimal dBaseSpegen;
			public decimal dEdSpegen;
			public decimal dBaseCascom;
			public decimal dEdNonsoggiva, dEdNonsogg, dBaseRit, dEdPercomp, dEdPerrite, dEdRitenut, dEdAltriprev, dEdTotdapagare, dEdPerspegen, dEdCascom;

			
		}
		
		//**CALCJSUB
		[Serializable()]
		public class OutCorpo
		{
			/// <summary>
			/// Holds one value and its v counterpart, both starting at zero.
			/// </summary>
			public decimal dValore = 0;
			public decimal dValorev = 0;
		}
	}
}

namespace SytaVan.My.Resources
{
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
	[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
	[global::Microsoft.VisualBasic.HideModuleNameAttribute()]
	internal static class Resources
	{
		/// <summary>
		/// Both fields are static, so one ResourceManager and one culture value serve every caller.
		/// </summary>
		private static global::System.Resources.ResourceManager resourceMan;
		private static global::System.Globalization.CultureInfo resourceCulture;

		/// <summary>
		///   Restituisce l'istanza di ResourceManager nella cache usata da questa classe.
		/// </summary>
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				// The manager is created on first access from the SytaVan.Resources resources
				// embedded in this assembly, then reused.
				if (object.ReferenceEquals(resourceMan, null))
				{
					var temp = new global::System.Resources.ResourceManager("SytaVan.Resources", typeof(Resources).Assembly);
					resourceMan = temp;
				}
				return resourceMan;
			}
		}

		/// <summary>
		///   Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
		///   ricerche di risorse eseguite mediante questa classe di risorse fortemente tipizzata.
		/// </summary>
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Globalization.CultureInfo Culture
		{
			get
			{
				// Returns null until a value has been assigned through the setter.
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}
	}
}

namespace SytaVan
{

	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0")]
	[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
	internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
	{

		/// <summary>
		/// Wrapped by ApplicationSettingsBase.Synchronized, so Default hands out one synchronized
		/// instance shared by all callers.
		/// </summary>
		private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

		#region Costruttore

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
		public Settings()
		{
		}

		#endregion Costruttore

		public static Settings Default
		{
			get
			{
				return defaultInstance;
			}
		}
	}
}

namespace SytaVan.My
{
	[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
	[global::Microsoft.VisualBasic.HideModuleNameAttribute()]
	internal static class MySettingsProperty
	{

		[global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
		internal static global::SytaVan.Settings Settings
		{
			get
			{
				// Delegates to Settings.Default, so this property and Settings.Default return the
				// same object.
				return global::SytaVan.Settings.Default;
			}
		}
	}
}
