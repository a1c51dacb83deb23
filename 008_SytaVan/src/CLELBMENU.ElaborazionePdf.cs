/*
 * Works out where a document's PDFs go and drives their creation. DocumentoPDFAmmesso checks a
 * document type code against a semicolon-separated settings list. ElaboraDatiPDF loads the rows
 * for one document, numbers them, and gets a file name for each row from CalcolaNomefile before
 * calling AvviaStampa. NomeCartellaPDF builds the output folder from settings and the type code,
 * and creates it; it uses GetPercorsoPDFDaFile to cut a path back to its folder. All four methods
 * share one error pattern: rethrow as NTSException when GestErrorCallThrow is true, otherwise
 * raise a remote event and return a fallback.
 */
namespace SytaVan
{
	using System;
	using System.Data;
	using System.IO;
	using Microsoft.VisualBasic;
	using Microsoft.VisualBasic.CompilerServices;
	using static Microsoft.VisualBasic.Strings;

	public partial class CLELBMENU : CLE__BASN
	{
		/// <summary>
		/// Only the sixteen listed codes can pass. The setting match ignores case, so with the
		/// setting "a;B" the code "A" is found.
		/// </summary>
		public virtual bool DocumentoPDFAmmesso(string strTipork)
		{
			bool bTrovato = false;
			bool bRet = default;

			try
			{
				switch (strTipork)
				{
					case "A":
					case "B":
					case "C":
					case "D":
					case "E":
					case "F":
					case "I":
					case "N":
					case "P":
					case "S":
					case "£":
					case "R":
					case "Q":
					case "V":
					case "#":
					case "!":
					{
						string[] strTipiAmmessi;
						// An empty setting splits into one empty entry, which no listed code
						// equals, so the result is false.
						string strElenco = oCldComm.GetSettingBus("OPZIONI", ".", ".", "ElencoDocumentiPDF", "", " ", "");
						strTipiAmmessi = strElenco.Split(';');
						int i, loopTo;
						loopTo = strTipiAmmessi.Length - 1;
						for (i = 0; i <= loopTo; i++)
						{
							if (strTipiAmmessi[i].ToUpper() == strTipork.ToUpper())
							{
								bTrovato = true;
								break;
							}
						}

						break;
					}

					// Any other code, null included, returns false without reading the setting.
					default:
					{
						return false;
					}
				}

				bRet = bTrovato;

				return bRet;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				}

				oThis = this;
				var args = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref args);
				// On a handled error the method reports the type as not allowed.
				bRet = false;
				ProjectData.ClearProjectError();
			}

			return bRet;
		}

		/// <summary>
		/// Returns true only after every row has been processed. A false from the data load or from
		/// CalcolaNomefile stops at once. A handled exception returns false, since bRet is never
		/// set.
		/// </summary>
		public virtual bool ElaboraDatiPDF(string strDitta, string strTipork, int nAnno, string strSerie, int lNumero, 
		                                   int lVers, string strCartellaPDF, string strReportsX, string strCrpe, string strReportName)
		{
			bool bRet = default;
			// The default "0" converts to false. The value goes unchanged to each AvviaStampa
			// call.
			bool OnlyPDFfile = Conversions.ToBoolean(oCldComm.GetSettingBus("OPZIONI", ".", ".", "SuffissoSAVEInFilePDF", "0", " ", "0"));
			DataTable tabella;
			DataTable tabellaOut;
			string strFileOut;

			string strSuffissoChiaveReport = "";
			strFileOut = "";

			tabella = new DataTable();
			tabellaOut = new DataTable();

			try
			{
				if (!oCldComm.RitornaDataTablePerPDF(strDitta, strTipork, nAnno, strSerie, lNumero, lVers, ref tabella))
				{
					return false;
				}

				// aggiunge colonna ID per definire un id univoco per la riga indipendentemente dalla chiave del documento
				tabella.Columns.Add("ID", typeof(int));
				tabella.AcceptChanges();

				// aggiunge la colonna dei destinatari, per chi se li e' tirati dietro
				// e le colonne con la chiave del documento
				tabellaOut.Columns.Add("ID", typeof(int));
				tabellaOut.Columns.Add("reportkey", typeof(string));
				tabellaOut.Columns.Add("Conto", typeof(int));
				tabellaOut.Columns.Add("Agente", typeof(int));
				tabellaOut.Columns.Add("File", typeof(string));
				// The Destin column exists only when the source data has "destin", so the shape of
				// tabellaOut depends on the data.
				if (tabella.Columns.Contains("destin"))
					tabellaOut.Columns.Add("Destin", typeof(string));
				tabellaOut.Columns.Add("allegato_statico", typeof(string));
				tabellaOut.Columns.Add("xx_tipork");
				tabellaOut.Columns.Add("xx_serie");
				tabellaOut.Columns.Add("xx_anno");
				tabellaOut.Columns.Add("xx_contr");
				tabellaOut.Columns.Add("xx_numero");
				tabellaOut.Columns.Add("xx_vers");
				tabellaOut.Columns.Add("xx_daagen");
				// Rows added without a value for this column get "N".
				tabellaOut.Columns["xx_daagen"].DefaultValue = "N";
				tabellaOut.Columns.Add("Organig", typeof(int));
				tabellaOut.Columns.Add("xx_inviaatipo");
				tabellaOut.Columns.Add("xx_inviaaemail");
				tabellaOut.AcceptChanges();

				tabella.AcceptChanges();
				int i;
				int loopTo;
				loopTo = tabella.Rows.Count - 1;
				// Each row's ID is its index, 0 to Count-1, set before CalcolaNomefile sees the
				// row.
				for (i = 0; i <= loopTo; i++)
				{
					// id univoco
					tabella.Rows[i]["ID"] = i;

					strSuffissoChiaveReport = "";
					// The suffix comes only from strReportsX. "REPORTS1" gives none, "reports2"
					// gives "_2", and "X" gives "_X".
					if (strReportsX.ToUpper() != "REPORTS1")
						strSuffissoChiaveReport = "_" + strReportsX.ToUpper().Replace("REPORTS", "");

					// The row is passed by reference, so CalcolaNomefile works on the same row
					// that AvviaStampa later receives from tabella.
					DataRow _riga;
					_riga = tabella.Rows[i];

					// ritorna il nome del pdf in strFileOut
					if (!CalcolaNomefile(strDitta, strCartellaPDF, ref _riga, strSuffissoChiaveReport, ref strFileOut, ref tabellaOut))
					{
						return false;
					}

					// Avvia la stampa del nuovo documento
					AvviaStampa(strDitta, strTipork, nAnno, strSerie, lNumero, lVers, tabella.Rows[i], tabellaOut, strCrpe, strReportName, strReportsX, strFileOut, OnlyPDFfile);
				}


				return true;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				}

				oThis = this;
				var args1 = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref args1);
				ProjectData.ClearProjectError();
			}
			finally
			{
				// Runs on early returns too, so both tables last only for this call.
				tabella.Clear();
				tabella.Dispose();

				tabellaOut.Clear();
				tabellaOut.Dispose();
			}

			return bRet;
		}

		/// <summary>
		/// Scans backwards with the 1-based Mid and keeps everything up to the last backslash.
		/// "C:\Pdf\a.pdf" gives "C:\Pdf\", a path already ending in a backslash comes back
		/// unchanged, and text with no backslash gives "".
		/// </summary>
		public virtual string GetPercorsoPDFDaFile(string strFileOut)
		{
			string strRet;

			int nSlash = 0;
			string strDir = "";
			int CnSlash;

			try
			{
				// trova l'ultimo slash
				for (CnSlash = strFileOut.Length; CnSlash >= 1; CnSlash += -1)
				{
					if (Mid(strFileOut, CnSlash, 1) == @"\")
					{
						nSlash = CnSlash;
						break;
					}
				}

				if (nSlash > 0)
					strDir = Left(strFileOut, nSlash - 1) + @"\";
				strRet = strDir;

				return strRet;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				}

				oThis = this;
				var args = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref args);
				strRet = "";
				ProjectData.ClearProjectError();
			}

			return strRet;
		}

		public virtual string NomeCartellaPDF(string strTipork)
		{
			string strRet;

			string strDir, strPath, strPatchSottocartella;

			string strPrfConcat = "";
			strPatchSottocartella = "";
			strPath = "";
			strDir = "";

			try
			{

				strDir = oApp.AscDir + @"\Pdf\";

				// For a UNC path the leading "\\" is kept and doubled backslashes after it are
				// collapsed, so "\\srv\\x\Pdf\" becomes "\\srv\x\Pdf\".
				if (Left(strDir, 2) == @"\\")
				{
					strDir = Mid(strDir, 3);
					strDir = @"\\" + strDir.Replace(@"\\", @"\");
				}

				// The BusPdfDir setting replaces the computed folder. The computed folder is used
				// when the setting is absent.
				strDir = oCldComm.GetSettingBus("OPZIONI", ".", ".", "BusPdfDir", strDir, " ", strDir);

				// An empty setting makes Substring throw, which ends in the catch with an empty
				// result.
				if (strDir.Substring(strDir.Length - 1).ToUpper() != @"\")
				{
					strDir = strDir + @"\";
				}
				// crea la cartella; se esiste gia non fa nulla
				if (!(strDir.Trim() == "" || Directory.Exists(strDir)))
					Directory.CreateDirectory(strDir);


				// Picks the settings section used for the subfolder lookup. Codes not listed here
				// leave it empty.
				switch (strTipork)
				{
					case "A":
					case "B":
					case "C":
					case "E":
					case "F":
					case "I":
					case "N":
					case "S":
					{
						strPrfConcat = "BSVEBOLL";
						break;
					}

					case "£":
					case "D":
					case "P":
					{
						strPrfConcat = "BSVEFDIN";
						break;
					}

					case "R":
					case "Q":
					case "V":
					case "#":
					{
						strPrfConcat = "BSORGSOR";
						break;
					}

					case "!":
					{
						strPrfConcat = "BSCRGSOF";
						break;
					}
				}
				// legge prima il valore dell'utente, poi quello generico
				strPatchSottocartella = oCldComm.GetSettingBus(strPrfConcat, "OPZIONIUT", ".", "Nomesottocartella", ".", " ", ".").Trim();
				// "." marks a missing value. The user's value is read first, then the general one,
				// then "DEFAULT". "OPNOME" in any case is replaced by the current user's name.
				if (strPatchSottocartella == ".")
					strPatchSottocartella = oCldComm.GetSettingBus(strPrfConcat, "OPZIONI", ".", "Nomesottocartella", ".", " ", ".").Trim();

				if (strPatchSottocartella == ".")
					strPatchSottocartella = "DEFAULT";
				if (strPatchSottocartella.ToUpper() == "OPNOME")
					strPatchSottocartella = oApp.User.Nome.Trim();
				// Defaults to the BusPdfDir folder, so with no setting the subfolder is created
				// under it.
				strPath = oCldComm.GetSettingBus("BS--AOLE", "OPZIONI", ".", "Cartella_per_documenti", strDir, " ", strDir);
				if (Right(strPath, 1) != @"\")
					strPath = strPath + @"\";

				// Because strDir already ends in a backslash, GetPercorsoPDFDaFile returns it
				// unchanged, and DEFAULT keeps the BusPdfDir folder.
				if (strPatchSottocartella == "DEFAULT")
					strDir = GetPercorsoPDFDaFile(strDir);
				else
				{
					strDir = strPath + strPatchSottocartella;
				}

				// A blank result falls back to the office folder.
				if (strDir.Trim() == "")
					strDir = oApp.OfficeDir;

				if (Right(strDir, 1) != @"\")
					strDir = strDir + @"\";

				// Creates the final folder, whether a subfolder or the fallback, when it is
				// missing.
				if (!(strDir.Trim() == "" || Directory.Exists(strDir)))
					Directory.CreateDirectory(strDir);

				strRet = strDir;

				return strRet;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				object oThis = this;
				if (CLN__STD.GestErrorCallThrow())
				{
					throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				}

				oThis = this;
				var args1 = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
				ThrowRemoteEvent(ref args1);
				// On a handled error callers get an empty path.
				strRet = "";
				ProjectData.ClearProjectError();
			}

			return strRet;
		}
	}
}
