/*
 * Splits GS1-128 (EAN128) barcode text into identifiers and their values, and finds the article
 * that the barcode refers to. IdentificaTipoMarcatore measures how long an identifier and its
 * value are, starting from a given position. It uses fixed lengths or, for variable-length values,
 * the next separator token that TrovaFineMarcatore finds in the parallel parts array. AssociaDato
 * stores each decoded value as a name/value row in a DataTable; for some codes it reads the
 * "Quantita" or "Divisore" rows that IdentificaBarcode writes, so those rows must already exist.
 * Every method sends exceptions through CLN__STD.GestError, which either rethrows an NTSException
 * or raises a remote event and returns the method's default result.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Data;

using SytaVan;
using Microsoft.VisualBasic.CompilerServices;

namespace SytaVan
{
	public partial class CLELBMENU : CLE__BASN
	{
		/// <summary>
		/// Positions are indexes into strBarcodeEAN128, but separators exist only as extra tokens
		/// in strEAN128Parts. nCharX counts the separators already consumed, so a parts index
		/// equals the string position plus nCharX. Codes that no branch recognises leave nPosEnd
		/// and nPosEndDato as the caller passed them. If fewer characters remain than a Substring
		/// below reads, it throws and control goes to the error handler.
		/// </summary>
		public virtual void TrascodificaBarcodeEan128_IdentificaTipoMarcatore(string strBarcodeEAN128, string[] strEAN128Parts, int nPosStart, ref int nPosEnd, ref int nPosEndDato, ref int nCharX)
		{
			//
			// Verifica il marcatore che inizia in nPosStart e ritorna in nPosEnd la fine del marcatore
			// e in nPosEndDato la fine del valore associato
			//
			try
			{
				// Each if below tests a different set of two-digit prefixes, so at most one block
				// sets the outputs.
				string strValoreMarcatore = strBarcodeEAN128.Substring(nPosStart, 2);
				if (strValoreMarcatore == "00")
				{
					// Example: "00" at position 0 gives nPosEnd 2 and nPosEndDato 20, an
					// 18-character value.
					nPosEnd = nPosStart + 2;
					nPosEndDato = nPosEnd + 18;
				}

				// Example: "0108012345678901" from position 0 gives nPosEnd 2 and nPosEndDato 16,
				// so the next identifier starts at 16.
				if (strValoreMarcatore == "01" || strValoreMarcatore == "02")
				{
					nPosEnd = nPosStart + 2;
					nPosEndDato = nPosEnd + 14;
				}

				if (strValoreMarcatore == "10" || strValoreMarcatore == "21" || strValoreMarcatore == "22" || strValoreMarcatore == "23" ||
					strValoreMarcatore == "24" || strValoreMarcatore == "25" || strValoreMarcatore == "30" || strValoreMarcatore == "37" ||
					strValoreMarcatore == "40" || strValoreMarcatore == "42" || strValoreMarcatore == "90" || strValoreMarcatore == "91" ||
					strValoreMarcatore == "92" || strValoreMarcatore == "93" || strValoreMarcatore == "94" || strValoreMarcatore == "95" ||
					strValoreMarcatore == "96" || strValoreMarcatore == "97" || strValoreMarcatore == "98" || strValoreMarcatore == "99")
				{
					// Three characters are read to separate the 42x codes; 422 to 426 take a fixed
					// three-character value.
					string strMarcatore = strBarcodeEAN128.Substring(nPosStart, 3);
					if (strMarcatore == "422" || strMarcatore == "423" || strMarcatore == "424" || strMarcatore == "425" || strMarcatore == "426")
					{
						nPosEnd = nPosStart + 3;
						nPosEndDato = nPosEnd + 3;
					}
					else
					{
						// 420 and 421 have a three-digit identifier whose value ends at the next
						// separator token.
						if (strMarcatore == "420" || strMarcatore == "421" || strMarcatore == "423")
						{
							nPosEnd = nPosStart + 3;
							nPosEndDato = TrascodificaBarcodeEan128_TrovaFineMarcatore(strEAN128Parts, nPosEnd + nCharX) - nCharX;
							// With no separator, TrovaFineMarcatore returns -1, the subtraction
							// gives -1 or less, and the value runs to the end of the string with
							// nCharX unchanged.
							if (nPosEndDato > -1)
							{
								// The separator just consumed shifts every later string position
								// by one more slot in the parts array.
								nCharX = nCharX + 1;
							}
							else
							{
								nPosEndDato = strBarcodeEAN128.Length;
							}
						}
						else
						{
							nPosEnd = nPosStart + 2;
							// Example: text "10ABC21X" with parts
							// ["1","0","A","B","C",SEP,"2","1","X"], start 0, nCharX 0. nPosEnd is
							// 2, the search from index 2 finds SEP at 5, and nPosEndDato is 5.
							// nCharX becomes 1, so "21" at position 5 maps to parts index 6.
							nPosEndDato = TrascodificaBarcodeEan128_TrovaFineMarcatore(strEAN128Parts, nPosEnd + nCharX) - nCharX;
							if (nPosEndDato > -1)
							{
								nCharX = nCharX + 1;
							}
							else
							{
								nPosEndDato = strBarcodeEAN128.Length;
							}
						}
					}
				}

				// Six-character values; AssociaDato passes those of 11, 15 and 17 to ConvertiData.
				if (strValoreMarcatore == "11" || strValoreMarcatore == "13" || strValoreMarcatore == "15" || strValoreMarcatore == "17")
				{
					nPosEnd = nPosStart + 2;
					nPosEndDato = nPosEnd + 6;
				}

				if (strValoreMarcatore == "20")
				{
					nPosEnd = nPosStart + 2;
					nPosEndDato = nPosEnd + 2;
				}

				if (strValoreMarcatore == "31" || strValoreMarcatore == "32" || strValoreMarcatore == "33" || strValoreMarcatore == "34" ||
					strValoreMarcatore == "35" || strValoreMarcatore == "36")
				{
					// Codes 31 to 36 have a four-digit identifier and a six-character value.
					// Example: "3103001500" gives nPosEnd start+4 and nPosEndDato start+10.
					// AssociaDato uses the fourth digit of 310, 311, 314 and 316 as a power of
					// ten.
					nPosEnd = nPosStart + 4;
					nPosEndDato = nPosEnd + 6;
				}

				if (strValoreMarcatore == "41")
				{
					// 41 is read as a three-digit identifier followed by a fixed 13-character
					// value.
					nPosEnd = nPosStart + 3;
					nPosEndDato = nPosEnd + 13;
				}

				if (strValoreMarcatore == "80")
				{
					// nPosEnd is moved before the four-digit test, so an 80xx code other than 8001
					// to 8005 moves nPosEnd but leaves nPosEndDato unchanged.
					nPosEnd = nPosStart + 4;

					string strValoreMarcatore2 = strBarcodeEAN128.Substring(nPosStart, 4);
					if (strValoreMarcatore2 == "8001" || strValoreMarcatore2 == "8003")
					{
						nPosEndDato = nPosEnd + 14;
					}
					else
					{
						if (strValoreMarcatore2 == "8002" || strValoreMarcatore2 == "8004")
						{
							nPosEndDato = TrascodificaBarcodeEan128_TrovaFineMarcatore(strEAN128Parts, nPosEnd + nCharX) - nCharX;
							if (nPosEndDato > -1)
							{
								nCharX = nCharX + 1;
							}
							else
							{
								nPosEndDato = strBarcodeEAN128.Length;
							}
						}
						else
						{
							if (strValoreMarcatore2 == "8005")
							{
								nPosEndDato = nPosEnd + 6;
							}
						}
					}
				}
				else
				{
					if (strValoreMarcatore == "81")
					{
						// As with 80xx, only 8100, 8101 and 8102 set nPosEndDato; any other 81xx
						// code moves only nPosEnd.
						nPosEnd = nPosStart + 4;
						string strValoreMarcatore2 = strBarcodeEAN128.Substring(nPosStart, 4);
						if (strValoreMarcatore2 == "8100")
						{
							nPosEndDato = nPosEnd + 6;
						}
						else
						{
							if (strValoreMarcatore2 == "8101")
							{
								nPosEndDato = nPosEnd + 10;
							}
							else
							{
								if (strValoreMarcatore2 == "8102")
								{
									nPosEndDato = nPosEnd + 2;
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				object oThis = this;
				// When GestErrorCallThrow is false, the error is raised as a remote event and the
				// method returns normally with whatever outputs were already set.
				if (CLN__STD.GestErrorCallThrow())
				{
					throw (new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "")));
				}
				else
				{
					NTSEventArgs evtArgs = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, ""));
					this.ThrowRemoteEvent(ref evtArgs);
				}
			}
		}

		/// <summary>
		/// The result is an index into the parts array, not a string position, so callers subtract
		/// nCharX. The token comparison ignores case and includes the marker held in the field
		/// strMarcatoreEan128. If nStart is past the end, the loop is skipped and the result is -1.
		/// </summary>
		public virtual int TrascodificaBarcodeEan128_TrovaFineMarcatore(string[] strEAN128, int nStart)
		{
			//
			// Ritorna la posizione del primo separatore di marcatore degli EAN128 a partire da 'nStart'
			// Se non lo trova ritorna -1
			//
			int nRet = default(int);
			try
			{
				for (int i = nStart; i <= (strEAN128.Length - 1); i++)
				{
					string EAN128Trovato = strEAN128[i].ToUpper();

					if (EAN128Trovato == "APPS" || EAN128Trovato == "MENU" || EAN128Trovato == "F8" || EAN128Trovato == strMarcatoreEan128.ToUpper())
					{
						nRet = i;
						return nRet;
					}

				}
				// This line is reached only when no element matches. If an exception occurs in the
				// loop and is not rethrown, nRet stays 0 rather than -1.
				nRet = -1;
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw (new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "")));
				}
				else
				{
					NTSEventArgs evtArgs = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, ""));
					this.ThrowRemoteEvent(ref evtArgs);
				}
			}
			return nRet;
		}

		/// <summary>
		/// strCode is the identifier text and strDato its value. Most recognised codes append a row
		/// of (name, value). Codes with no case, such as 13 or 20, are dropped without error.
		/// </summary>
		public virtual void TrascodificaBarcodeEan128_AssociaDato(string strCode, string strDato, DataTable dttDati)
		{
			//
			// Associa il dato letto alla terminazione individuata del valore EAN128
			//
			try
			{
				switch (strCode)
				{
					case "10":
						// Lotto
						dttDati.Rows.Add(new object[] { "Lotto", strDato });
						break;
					case "11":
						// Data
						dttDati.Rows.Add(new object[] { "DataProduzione", TrascodificaBarcodeEan128_ConvertiData(strDato, false) });
						break;
					case "15":
						// Data
						dttDati.Rows.Add(new object[] { "DataConsumoEntroIl", TrascodificaBarcodeEan128_ConvertiData(strDato, true) });
						break;
					case "17":
						// Data
						dttDati.Rows.Add(new object[] { "DataScadenza", TrascodificaBarcodeEan128_ConvertiData(strDato, true) });
						break;
					case "21":
						// Matricola
						dttDati.Rows.Add(new object[] { "Matricola", strDato });
						break;
					case "30":
					case "37":
						// Il parametro di tabella opzioni "UsaDivisoreBarcodeGS1(02)" (POSTAZIONE = '.' e USERNAME = '.', valore 1 o 0)
						// decide se il valore letto va diviso per il divisore del barcode
						if (strPrimoMarcatoreEan128 != "01" && Conversions.ToBoolean(oCldComm.GetSettingBus("OPZIONI", ".", ".", "UsaDivisoreBarcodeGS1(02)", "0", ".", "0")))
						{
							// This needs a Divisore row (IdentificaBarcode always adds one);
							// without it Select()[0] throws. Example: dato "24" with Divisore 6
							// stores "4". The division is skipped when the first identifier of the
							// barcode was 01.
							strDato = CLN__STD.NTSCStr(decimal.Divide(CLN__STD.NTSCDec(strDato), CLN__STD.NTSCDec(dttDati.Select("tipo = 'Divisore'")[0]["valore"])));
						}
						dttDati.Rows.Add(new object[] { "Moltiplicatore", strDato });
						break;
					default:
						if (strCode.StartsWith("310") || strCode.StartsWith("311") || strCode.StartsWith("314") || strCode.StartsWith("316"))
						{
							// This overwrites the existing Quantita row instead of adding one, and
							// the conversion passes through double. Example: code "3103" with dato
							// "001500" gives 1500 / 10^3 = 1.5.
							dttDati.Select("tipo = 'Quantita'")[0]["valore"] = CLN__STD.NTSCDec(Convert.ToDouble(CLN__STD.NTSCDec(strDato)) / Math.Pow(10, CLN__STD.NTSCInt(strCode.Substring(3, 1))));
						}
						break;
				}

			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw (new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "")));
				}
				else
				{
					NTSEventArgs evtArgs = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, ""));
					this.ThrowRemoteEvent(ref evtArgs);
				}
			}
		}

		public virtual bool TrascodificaBarcodeEan128_ControlliFinaliDati(DataTable dttDati)
		{
			bool blnRet = default(bool);
			try
			{
				// The one-argument overload runs the checks for the current company,
				// strDittaCorrente, and returns false if the error handler does not rethrow.
				blnRet = this.TrascodificaBarcodeEan128_ControlliFinaliDati(dttDati, strDittaCorrente);
			}
			catch (Exception ex)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw (new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "")));
				}
				NTSEventArgs evtArgs = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, ""));
				this.ThrowRemoteEvent(ref evtArgs);
			}
			return blnRet;
		}

		// Identifica l'articolo a partire dal barcode EAN128 (marcatori 01/02 oppure 241 con separatori in strEAN128Parts)
		// e riporta in dttOut barcode, articolo, fase, unità di misura, colli, quantità, taglia e divisore
		public virtual bool TrascodificaBarcodeEan128_IdentificaBarcode(string strDitta, string strChiamante, string strBarcodeEAN128, DataTable dttOut, string[] strEAN128Parts)
		{
			bool blnRet = default(bool);
			decimal decQuanti = default(decimal);
			decimal decConvertiPerUMP = default(decimal);
			DataSet oDsBarcode = null;
			string strBarcode = "";
			string strUMBarcode = "";
			try
			{

				object objResult = null;
				object[] objParametri = {
					strDitta,
					strChiamante,
					strBarcodeEAN128,
					dttOut,
					strEAN128Parts
				};
				ArrayList arrParametri = new ArrayList(objParametri);
				object oThisCustom = this;
				// When a custom class provides this method, its result replaces all the logic
				// below, and only that code fills dttOut.
				if (CLN__STD.CheckInvokeCustomFunction(CustomClass, ref oThisCustom, System.Reflection.MethodInfo.GetCurrentMethod(), ref arrParametri, ref objResult))
				{
					return Conversions.ToBoolean(objResult);
				}

				// Input shorter than 4 characters, or an unrecognised prefix, leaves strBarcode
				// empty and oDsBarcode null, so the method returns false at the final check.
				if (strBarcodeEAN128.Length >= 4)
				{
					if (strBarcodeEAN128.Length >= 16 && (strBarcodeEAN128.StartsWith("01") || strBarcodeEAN128.StartsWith("02")))
					{
						// Example: "0108012345678901" yields the 14-character code
						// "08012345678901".
						strBarcode = strBarcodeEAN128.Substring(2, 14);
					}
					else if (strBarcodeEAN128.StartsWith("241") && strEAN128Parts != null)
					{
						// identificativo articolo custom
						int nFineMarcatore = TrascodificaBarcodeEan128_TrovaFineMarcatore(strEAN128Parts, 3);
						// Parts index 3 equals string position 3 here because no separator comes
						// before it. Example: "241ART7" with no separator yields "ART7".
						if (nFineMarcatore < 0)
						{
							nFineMarcatore = strBarcodeEAN128.Length;
						}
						strBarcode = strBarcodeEAN128.Substring(3, (nFineMarcatore - 3));
					}

					if ((Operators.CompareString(strBarcode, "", false) != 0))
					{
						// verifica prima sulla tabella BARCODE per recuperare l'eventuale UMPrincipale collegata al barcode EAN128
						int nTipoBarcode = 0;
						string strErrore = "";
						// Unit, conversion, colli and dataset come back by ref, and decQuanti and
						// decConvertiPerUMP keep these values unless a branch below overrides
						// them.
						oCldComm.TrovaCodartDaBarcode(strChiamante, strBarcode, strDitta, ref strUMBarcode, ref decConvertiPerUMP, ref decQuanti, ref nTipoBarcode, ref strErrore, ref oDsBarcode);
						if (oDsBarcode.Tables["BARCODE"].Rows.Count == 0)
						{
							// Agevolazione per il trasportatore
							if (strBarcodeEAN128.StartsWith("241"))
							{
								// identificativo articolo custom
								// Barcode articolo
								DataTable dttArticolo = new DataTable();
								string strDescr = "";
								oCldComm.ValCodiceDb(strBarcode, strDitta, "ARTICO", "S", ref strDescr, ref dttArticolo, "", "", "");

								// Only 241 codes reach this point. The code must exist in ARTICO;
								// the output then gets fixed defaults of one colli, quantity 1, no
								// size and divisor 1.
								if (dttArticolo.Rows.Count == 0)
								{
									return false;
								}

								dttOut.Rows.Add(new object[] {
									"Barcode",
									strBarcode
								});
								dttOut.Rows.Add(new object[] {
									"Articolo",
									strBarcode
								});
								dttOut.Rows.Add(new object[] {
									"Fase",
									dttArticolo.Rows[0]["ar_ultfase"]
								});
								dttOut.Rows.Add(new object[] {
									"UnitaMisura",
									dttArticolo.Rows[0]["ar_unmis"]
								});
								dttOut.Rows.Add(new object[] {
									"Colli",
									1
								});
								dttOut.Rows.Add(new object[] {
									"Quantita",
									1
								});
								dttOut.Rows.Add(new object[] {
									"Taglia",
									""
								});
								dttOut.Rows.Add(new object[] {
									"Divisore",
									1
								});
								return true;
							}

							// Marcatore UTENTE o codice EAN 13 sbagliato
							bool bFiglia = false;

							if (strBarcode.StartsWith("00"))
							{
								// Exception GS1-128 vera e propria
								strBarcode = "__" + strBarcode.Substring(2);
							}
							else if (strBarcode.StartsWith("0"))
							{
								strBarcode = "_" + strBarcode.Substring(1);
								bFiglia = true;
							}
							else if (strBarcode.StartsWith("9"))
							{
								// Exception DATALOGIC
								strBarcode = "_" + strBarcode.Substring(1);
							}
							else
							{
								// NON e' un utente 0,9 e non e' toccabile con >EAN128
								return false;
							}

							// This replaces the last character with "_" and keeps the length.
							strBarcode = strBarcode.Remove(strBarcode.Length - 1) + "_";
							oCldComm.TrovaBarcodeEAN14(strDitta, strBarcode, ref oDsBarcode);

							// The search without the leading "_" is tried only for codes that
							// began with a single zero.
							if (oDsBarcode.Tables["BARCODE"].Rows.Count == 0 && bFiglia)
							{
								strBarcode = strBarcode.Substring(1);
								oCldComm.TrovaBarcodeEAN14(strDitta, strBarcode, ref oDsBarcode);
							}

							if (oDsBarcode.Tables["BARCODE"].Rows.Count > 0)
							{
								// After a match, colli is 1 and ConvQuantUMP writes into
								// decConvertiPerUMP the quantity for one unit of bc_unmis.
								strUMBarcode = CLN__STD.NTSCStr(oDsBarcode.Tables["BARCODE"].Rows[0]["bc_unmis"]);
								decQuanti = 1;

								bool blnConvOk = false;
								string strMsgConv = "";
								this.ConvQuantUMP(strDitta, CLN__STD.NTSCStr(oDsBarcode.Tables["BARCODE"].Rows[0]["bc_codart"]), strUMBarcode, 1, 0, 0, 0, ref decConvertiPerUMP, ref blnConvOk, ref strMsgConv);
							}
						}
						else
						{
							// Articolo

							if (Operators.CompareString(CLN__STD.NTSCStr(oDsBarcode.Tables["BARCODE"].Rows[0]["bc_tipo"]), "U", false) == 0)
							{
								// Trattare come UU
								decQuanti = 1;
								// Barcodes of type "U" are counted as one colli holding bc_quant.
								decConvertiPerUMP = CLN__STD.NTSCDec(oDsBarcode.Tables["BARCODE"].Rows[0]["bc_quant"]);
							}
						}
					}
				}

				// oDsBarcode is null when no code was extracted above.
				if (oDsBarcode == null || oDsBarcode.Tables["BARCODE"].Rows.Count == 0)
				{
					return false;
				}

				// The Barcode row holds the string that was searched, including any "_" added
				// above.
				dttOut.Rows.Add(new object[] {
					"Barcode",
					strBarcode
				});
				dttOut.Rows.Add(new object[] {
					"Articolo",
					oDsBarcode.Tables["BARCODE"].Rows[0]["bc_codart"]
				});
				dttOut.Rows.Add(new object[] {
					"Fase",
					oDsBarcode.Tables["BARCODE"].Rows[0]["bc_fase"]
				});
				dttOut.Rows.Add(new object[] {
					"UnitaMisura",
					strUMBarcode
				});
				dttOut.Rows.Add(new object[] {
					"Colli",
					decQuanti
				});
				dttOut.Rows.Add(new object[] {
					"Quantita",
					decConvertiPerUMP
				});
				dttOut.Rows.Add(new object[] {
					"Taglia",
					oDsBarcode.Tables["BARCODE"].Rows[0]["bc_tagl"]
				});
				// A Divisore row is always added, falling back to 1, because AssociaDato may read
				// it for codes 30 and 37.
				if (oDsBarcode.Tables["BARCODE"].Columns.Contains("bc_divisore"))
				{
					dttOut.Rows.Add(new object[] {
						"Divisore",
						oDsBarcode.Tables["BARCODE"].Rows[0]["bc_divisore"]
					});
				}
				else
				{
					dttOut.Rows.Add(new object[] {
						"Divisore",
						1
					});
				}
				blnRet = true;
			}
			catch (Exception ex)
			{
				object oThis = this;
				// If the handler does not rethrow, the method returns false, though dttOut may
				// already hold some rows.
				if (CLN__STD.GestErrorCallThrow())
				{
					throw (new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "")));
				}
				else
				{
					NTSEventArgs evtArgs = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, ""));
					this.ThrowRemoteEvent(ref evtArgs);
				}
			}
			return blnRet;
		}
	}
}
