/*
 * Chooses the report file, the report section and the record-selection formula used to print a
 * stored document as PDF, and forwards a document's key to delete or write calls tied to a PDF
 * file. NomeReportPerPDF first loads the document's currency and scorporo values through oCldComm.
 * It then picks the report from the document type in strTipork and from those two values, and
 * returns its choices through ref parameters. CancellaAllolePDF and ScriviAllolePDF read the key
 * from a DataRow and pick a source letter from strChild. All three methods handle errors the same
 * way: they either throw an NTSException or raise a remote event and return false.
 */
using System;
using System.Data;
using Microsoft.VisualBasic.CompilerServices;

namespace SytaVan
{
	public partial class CLELBMENU : CLE__BASN
	{
		/// <summary>
		/// Returns true once the type has been handled, even for a type no branch knows; in that
		/// case strReportName, strReportsX and strCrpe keep whatever the caller passed in.
		/// strReportsX is never given a default here, so a caller that reads it should set it
		/// first.
		/// </summary>
		public virtual bool NomeReportPerPDF(string strDitta, string strTipork, int nAnno, string strSerie, int lNumero, int lVers, ref string strReportName, ref string strReportsX, ref string strCrpe)
		{
			bool returnValue = false;
			// The finally block clears and disposes this table on every path, including the early
			// return just below.
			DataTable TbRitorno = new DataTable();
			try
			{
				// When the data call fails, the method returns false at once and leaves all three
				// ref outputs untouched.
				if (!oCldComm.RitornaDatiDocPerPDF(strDitta, strTipork, nAnno, strSerie, lNumero, lVers, ref TbRitorno))
					return returnValue;
				// Only the first row is read. An empty table throws here, and the catch block
				// below handles it.
				DataRow oRow = TbRitorno.Rows[0];
				// FATTURA
				if ((strTipork == "A") || (strTipork == "B") || (strTipork == "C") || (strTipork == "D") || (strTipork == "E") || (strTipork == "F") || (strTipork == "I") || (strTipork == "N") || (strTipork == "S"))
				{
					// BSVEBOLL.RPT is the fallback for this group. In the formula, string keys go
					// through CLN__STD.ConvStrRpt, while year and number are written with
					// Conversions.ToString.
					strReportName = "BSVEBOLL.RPT";
					strCrpe = "{TESTMAG.codditt} = " + CLN__STD.ConvStrRpt(strDitta) + " And {TESTMAG.tm_tipork} = " + CLN__STD.ConvStrRpt(strTipork) + " And {TESTMAG.tm_anno} = " + Conversions.ToString(nAnno) + " And {TESTMAG.tm_serie} = " + CLN__STD.ConvStrRpt(strSerie) + " And {TESTMAG.tm_numdoc} = " + Conversions.ToString(lNumero) + " And {MOVMAG.mm_stasino} <> 'N'";
					// Of these three letters, only D also appears in the outer test above.
					if ((strTipork == "D") || (strTipork == "P") || (strTipork == "£"))
					{
						strCrpe += " And {movmag.mm_stasino} <> 'B'";
					}
					// The three tests are separate ifs, not else-ifs, so a later match appends its
					// clause and overwrites the names set by an earlier one. Example: valuta 0
					// with scorpo 'X' matches none of them, so the report stays BSVEBOLL.RPT and
					// strReportsX is left as the caller gave it.
					if ((strTipork == "A") || (strTipork == "C") || (strTipork == "E") || (strTipork == "N"))
					{
						if ((CLN__STD.NTSCInt(oRow["valuta"]) == 0) && ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "N"))
						{
							strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'N'";
							strReportName = "BSVEFATI.RPT";
							strReportsX = "Reports1";
						}
						if (CLN__STD.NTSCInt(oRow["valuta"]) != 0)
						{
							strCrpe += " And {TESTMAG.tm_valuta} > 0 And {TESTMAG.tm_scorpo} = 'N'";
							strReportName = "BSVEFATV.RPT";
							strReportsX = "Reports3";
						}
						if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
						{
							strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'S'";
							strReportName = "BSVEFATC.RPT";
							strReportsX = "Reports2";
						}
					}
					else
					{
						if ((strTipork == "B"))
						{
							if ((strTipork ?? "") == "B")
								//Solo per le bolle
								strCrpe += "AND {MOVMAG.mm_stasino} <> 'D' ";
							if ((CLN__STD.NTSCInt(oRow["valuta"]) == 0) && ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "N"))
							{
								strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'N'";
								strReportName = "BSVEBOLL.RPT";
								strReportsX = "Reports1";
							}
							if (CLN__STD.NTSCInt(oRow["valuta"]) != 0)
							{
								strCrpe += " And {TESTMAG.tm_valuta} > 0 And {TESTMAG.tm_scorpo} = 'N'";
								strReportName = "BSVEBOLV.RPT";
								strReportsX = "Reports3";
							}
							if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
							{
								strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'S'";
								strReportName = "BSVEBOLC.RPT";
								strReportsX = "Reports2";
							}
						}
						else
						{
							if ((strTipork == "F") || (strTipork == "I"))
							{
								if ((CLN__STD.NTSCInt(oRow["valuta"]) == 0) && ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "N"))
								{
									strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'N'";
									strReportName = "BSVERIFI.RPT";
									strReportsX = "Reports1";
								}
								if (CLN__STD.NTSCInt(oRow["valuta"]) != 0)
								{
									strCrpe += " And {TESTMAG.tm_valuta} > 0 And {TESTMAG.tm_scorpo} = 'N'";
									strReportName = "BSVERIFV.RPT";
									strReportsX = "Reports3";
								}
								if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
								{
									strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'S'";
									strReportName = "BSVERIFC.RPT";
									strReportsX = "Reports2";
								}
							}
							else
							{
								if ((strTipork == "S"))
								{
									// For type S the first test checks valuta = 0 together with
									// scorpo = 'N', so a document with scorpo 'S' is handled only
									// by the scorpo block below.
									if ((CLN__STD.NTSCInt(oRow["valuta"]) == 0) && ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "N"))
									{
										strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'N'";
										strReportName = "BSVEFRFI.RPT";
										strReportsX = "Reports1";
									}
									if ((CLN__STD.NTSCInt(oRow["valuta"]) != 0) && ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "N"))
									{
										strCrpe += " And {TESTMAG.tm_valuta} > 0 And {TESTMAG.tm_scorpo} = 'N'";
										strReportName = "BSVEFRFV.RPT";
										strReportsX = "Reports3";
									}
									if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
									{
										strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'S'";
										strReportName = "BSVEFRFC.RPT";
										strReportsX = "Reports2";
									}
								}
								else
								{
									// Type D excludes rows marked 'B' in this branch as well and
									// then picks among the BSVEFAT D/ADV/ADC reports.
									if ((strTipork == "D") || (strTipork == "£"))
									{
										strCrpe += " AND {movmag.mm_stasino} <> 'B'";
										if ((CLN__STD.NTSCInt(oRow["valuta"]) == 0) && ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "N"))
										{
											strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'N'";
											strReportName = "BSVEFATD.RPT";
											strReportsX = "Reports1";
										}
										if (CLN__STD.NTSCInt(oRow["valuta"]) != 0)
										{
											strCrpe += " And {TESTMAG.tm_valuta} > 0 And {TESTMAG.tm_scorpo} = 'N'";
											strReportName = "BSVEFADV.RPT";
											strReportsX = "Reports3";
										}
										if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
										{
											strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'S'";
											strReportName = "BSVEFADC.RPT";
											strReportsX = "Reports2";
										}
									}
									else
									{
										if ((strTipork == "P"))
										{
											if ((CLN__STD.NTSCInt(oRow["valuta"]) == 0) && ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "N"))
											{
												strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'N'";
												strReportName = "BSVEFRFD.RPT";
												strReportsX = "Reports1";
											}
											if (CLN__STD.NTSCInt(oRow["valuta"]) != 0)
											{
												strCrpe += " And {TESTMAG.tm_valuta} > 0 And {TESTMAG.tm_scorpo} = 'N'";
												strReportName = "BSVEFRDV.RPT";
												strReportsX = "Reports3";
											}
											if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
											{
												strCrpe += " And {TESTMAG.tm_valuta} = 0 And {TESTMAG.tm_scorpo} = 'S'";
												strReportName = "BSVEFRDC.RPT";
												strReportsX = "Reports2";
											}
										}
									}
								}
							}
						}
					}
					//ORDINE CLIENTE
				}
				else if (strTipork == "V" || strTipork == "R" || strTipork == "Q" || strTipork == "#")
				{
					// For orders, strReportsX is assigned in a fixed order, so the last test that
					// matches wins. Example: scorpo 'S' with valuta 3 gives Reports2 first, then
					// Reports3, so the result is Reports3.
					strReportName = "BSORGSOR.RPT";
					strReportsX = "Reports1";
					if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
						strReportsX = "Reports2";
					if (CLN__STD.NTSCInt(oRow["valuta"]) != 0)
						strReportsX = "Reports3";
					// The order formula also requires that td_magaz2 of TESTORD differs from
					// ko_magaz of KEYORD. The report itself stays BSORGSOR.RPT whatever the
					// currency or scorporo.
					strCrpe = "{TESTORD.codditt} = " + CLN__STD.ConvStrRpt(strDitta) + " And {TESTORD.td_tipork} = " + CLN__STD.ConvStrRpt(strTipork) + " And {TESTORD.td_anno} = " + Conversions.ToString(nAnno) + " And {TESTORD.td_serie} = " + CLN__STD.ConvStrRpt(strSerie) + " And {TESTORD.td_numord} = " + Conversions.ToString(lNumero) + " And {MOVORD.mo_stasino} <> 'N' And {TESTORD.td_magaz2} <> {KEYORD.ko_magaz}";
					//PREVENTIVO VENDITA
				}
				else if (strTipork == "!")
				{
					// Type '!' follows the same section override order as orders. It is the only
					// case whose formula also filters on the version lVers.
					strReportName = "BSCRGSOF.RPT";
					strReportsX = "Reports1";
					if ((CLN__STD.NTSCStr(oRow["scorpo"]) ?? "") == "S")
						strReportsX = "Reports2";
					if (CLN__STD.NTSCInt(oRow["valuta"]) != 0)
						strReportsX = "Reports3";
					strCrpe = "{TESTOFF.codditt} = " + CLN__STD.ConvStrRpt(strDitta) + " And {TESTOFF.td_tipork} = " + CLN__STD.ConvStrRpt(strTipork) + " And {TESTOFF.td_anno} = " + Conversions.ToString(nAnno) + " And {TESTOFF.td_serie} = " + CLN__STD.ConvStrRpt(strSerie) + " And {TESTOFF.td_numord} = " + Conversions.ToString(lNumero) + " And {TESTOFF.td_vers} = " + Conversions.ToString(lVers) + " And {MOVOFF.mo_stasino} <> 'N'";
				}
				oRow = null;
				// Any type outside the three groups reaches this line too and returns true.
				return true;
			}
			catch (Exception exc)
			{
				object oThis = this;
				// GestErrorCallThrow decides whether the error reaches the caller as an
				// NTSException or is sent as a remote event, in which case false is returned.
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(exc, ref oThis, "", oApp.InfoError, "", false));
				}
				else
				{
					NTSEventArgs oArgs = new NTSEventArgs("", CLN__STD.GestError(exc, ref oThis, "", oApp.InfoError, "", false));
					ThrowRemoteEvent(ref oArgs);
					returnValue = false;
				}
			}
			finally
			{
				// Runs after the return value is fixed, so the table is released on success, on
				// failure and after an exception that is not rethrown.
				TbRitorno.Clear();
				TbRitorno.Dispose();
			}
			return returnValue;
		}

		/// <summary>
		/// Maps the child name to a source letter ('O' for BSORGSOR, 'M' for BSVEBOLL and BSVEFDIN,
		/// '!' for BSCRGSOF). It then passes that letter, the document key read from dtrIn and the
		/// fixed flag "F" to oCldComm.CancellaAllolePDF.
		/// </summary>
		public virtual bool CancellaAllolePDF(string strDitta, string strChild, ref DataRow dtrIn)
		{
			try
			{
				// A null strChild is treated as empty. A name with no case does nothing, and the
				// method still returns true.
				switch (strChild ?? "")
				{
					case "BSORGSOR" : 
						oCldComm.CancellaAllolePDF(strDitta, "O", CLN__STD.NTSCStr(dtrIn["tipork"]), CLN__STD.NTSCInt(dtrIn["anno"]), CLN__STD.NTSCStr(dtrIn["serie"]), CLN__STD.NTSCInt(dtrIn["numero"]), 0, "F"); 
						break;
					case "BSVEBOLL" : case "BSVEFDIN" : 
						oCldComm.CancellaAllolePDF(strDitta, "M", CLN__STD.NTSCStr(dtrIn["tipork"]), CLN__STD.NTSCInt(dtrIn["anno"]), CLN__STD.NTSCStr(dtrIn["serie"]), CLN__STD.NTSCInt(dtrIn["numero"]), 0, "F"); 
						break;
					case "BSCRGSOF" : 
						// Only BSCRGSOF reads a version, from the td_vers column; the other cases
						// pass 0. dtrIn must hold the tipork, anno, serie and numero columns.
						oCldComm.CancellaAllolePDF(strDitta, "!", CLN__STD.NTSCStr(dtrIn["tipork"]), CLN__STD.NTSCInt(dtrIn["anno"]), CLN__STD.NTSCStr(dtrIn["serie"]), CLN__STD.NTSCInt(dtrIn["numero"]), CLN__STD.NTSCInt(dtrIn["td_vers"]), "F"); 
						break;
				}
				return true;
			}
			catch (Exception exc)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(exc, ref oThis, "", oApp.InfoError, "", false));
				}
				else
				{
					NTSEventArgs oArgs = new NTSEventArgs("", CLN__STD.GestError(exc, ref oThis, "", oApp.InfoError, "", false));
					ThrowRemoteEvent(ref oArgs);
					return false;
				}
			}
		}

		/// <summary>
		/// Uses the same child-to-letter mapping as CancellaAllolePDF, but calls ScriviAllole with
		/// the file path strFileDoc and the account from the conto column.
		/// </summary>
		public virtual bool ScriviAllolePDF(string strDitta, string strChild, string strFileDoc, ref DataRow dtrIn)
		{
			try
			{
				switch (strChild ?? "")
				{
					case "BSORGSOR" : 
						ScriviAllole(strDitta, strChild, "O", "F", CLN__STD.NTSCStr(dtrIn["tipork"]), CLN__STD.NTSCInt(dtrIn["anno"]), CLN__STD.NTSCStr(dtrIn["serie"]), CLN__STD.NTSCInt(dtrIn["numero"]), 0, CLN__STD.NTSCInt(dtrIn["conto"]), 0, "", 0, 0, "", "", true, strFileDoc); 
						break;
					case "BSVEBOLL" : case "BSVEFDIN" : 
						ScriviAllole(strDitta, strChild, "M", "F", CLN__STD.NTSCStr(dtrIn["tipork"]), CLN__STD.NTSCInt(dtrIn["anno"]), CLN__STD.NTSCStr(dtrIn["serie"]), CLN__STD.NTSCInt(dtrIn["numero"]), 0, CLN__STD.NTSCInt(dtrIn["conto"]), 0, "", 0, 0, "", "", true, strFileDoc); 
						break;
					case "BSCRGSOF" : 
						// Unlike the other cases, the document type passed here is the literal "!"
						// rather than the tipork column. This call also adds the le_codlead value
						// as an extra final argument, so dtrIn needs the td_vers and le_codlead
						// columns.
						ScriviAllole(strDitta, strChild, "!", "F", "!", CLN__STD.NTSCInt(dtrIn["anno"]), CLN__STD.NTSCStr(dtrIn["serie"]), CLN__STD.NTSCInt(dtrIn["numero"]), CLN__STD.NTSCInt(dtrIn["td_vers"]), CLN__STD.NTSCInt(dtrIn["conto"]), 0, "", 0, 0, "", "", true, strFileDoc, CLN__STD.NTSCInt(dtrIn["le_codlead"])); 
						break;
				}

				return true;
			}
			catch (Exception exc)
			{
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(exc, ref oThis, "", oApp.InfoError, "", false));
				}
				else
				{
					// Reached only when the error is not rethrown: the event carries the GestError
					// text, and the method reports failure by returning false.
					NTSEventArgs oArgs = new NTSEventArgs("", CLN__STD.GestError(exc, ref oThis, "", oApp.InfoError, "", false));
					ThrowRemoteEvent(ref oArgs);
					return false;
				}
			}
		}
	}
}
