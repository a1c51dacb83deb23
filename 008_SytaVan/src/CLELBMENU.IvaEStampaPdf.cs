/*
 * Adds VAT helpers and PDF document output to the partial class CLELBMENU. AliquotaIva reads a VAT
 * rate from the shared cache dttCiva, which it fills from the TABCIVA table the first time and
 * again for each code not yet cached; AggiungiIva and ScorporaIva build on it to add or split out
 * VAT. CreazionePDFDocumento checks the document type, finds the report and target folder, then
 * hands off to ElaboraDatiPDF, while CalcolaNomefile builds a PDF path from a configurable token
 * layout. AvviaStampa drives the report engine on oMenu through reflection: init, selection
 * formula, per-report formulas, PDF export and close. Each method either rethrows errors as
 * NTSException or raises them as a remote event and returns its default.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace SytaVan
{
    // Classe one-to-one con la sorgente (.cls)
    public partial class CLELBMENU : CLE__BASN
    {
        /// <summary>
        /// Returns the rate stored in tb_aliq for a VAT code, or 0 when the code is 0, is not
        /// found, or an error is reported through the remote event.
        /// </summary>
        public virtual decimal AliquotaIva(int lCodIva)
        {
            DataRow dtrCiva;
            DataTable dttMyCiva = new DataTable();
            string strFiltroReadOnly;
            try
            {
                if (lCodIva == 0)
                    return 0m;
                // An empty cache is filled once through ValCodiceDb. The primary key on tb_codciva
                // is what lets Rows.Find below look rows up by code.
                if (dttCiva.Rows.Count == 0)
                {
                    strFiltroReadOnly = "";
                    oCldComm.ValCodiceDb(lCodIva.ToString(), "", "TABCIVA", "N", ref strFiltroReadOnly, ref dttMyCiva, "", "", "");
                    dttCiva = dttMyCiva;
                    dttCiva.PrimaryKey = new[] { dttCiva.Columns["tb_codciva"] };
                }

                // Find matches against the tb_codciva key set when the cache was filled.
                dtrCiva = dttCiva.Rows.Find(lCodIva);
                if (dtrCiva == null)
                {
                    // On a cache miss the single code is read again and the first returned row's
                    // values are appended to dttCiva, so the next call for the same code is
                    // answered from the cache.
                    strFiltroReadOnly = "";
                    oCldComm.ValCodiceDb(lCodIva.ToString(), "", "TABCIVA", "N", ref strFiltroReadOnly, ref dttMyCiva, "", "", "");
                    dttCiva.Rows.Add(dttMyCiva.Rows[0].ItemArray);
                    dtrCiva = dttCiva.Rows.Find(lCodIva);
                }

                if (dtrCiva != null)
                    return CLN__STD.NTSCDec(dtrCiva["tb_aliq"]);
            }
            catch (Exception ex)
            {
                object oThis = this;
                // Shared error pattern: GestErrorCallThrow decides whether the formatted error is
                // thrown as NTSException to the caller or raised through ThrowRemoteEvent, in
                // which case execution continues to the method's fallback return.
                if (CLN__STD.GestErrorCallThrow())
                    throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                ThrowRemoteEvent(ref oEvent);
            }

            return 0m;
        }

        public virtual decimal AggiungiIva(decimal dPrezzo, int lCodIva)
        {
            try
            {
                // Only the VAT amount is rounded to oApp.NDecImporti, not the total. For example,
                // price 100 with a 22% rate gives 100 + ArrDbl(22) = 122.
                return dPrezzo + CLN__STD.ArrDbl((dPrezzo * AliquotaIva(lCodIva)) / 100, oApp.NDecImporti);
            }
            catch (Exception ex)
            {
                object oThis = this;
                if (CLN__STD.GestErrorCallThrow())
                    throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                ThrowRemoteEvent(ref oEvent);
                return 0m;
            }
        }

        public virtual decimal ScorporaIva(decimal dPrezzo, int lCodIva, ref decimal dIva)
        {
            decimal dImponibile;
            int nDec;
            decimal dAliq;
            // The decimal count comes from TrovaNdec(0) before the try block, so an exception from
            // that call is not handled by this method's catch.
            nDec = oCldComm.TrovaNdec(0);
            try
            {
                dAliq = AliquotaIva(lCodIva);
                // A zero rate (also returned for code 0 or an unknown code) leaves the price
                // unrounded as the taxable amount and sets dIva to 0.
                if (dAliq == 0m)
                {
                    dImponibile = dPrezzo;
                    dIva = 0m;
                }
                else
                {
                    // The price is rounded first, and dIva is taken as the difference, so
                    // dImponibile + dIva always equals the rounded price. For example, 122 at 22%
                    // with 2 decimals gives 122*100/122 = 100.00 and dIva 22.00.
                    dPrezzo = CLN__STD.ArrDbl(dPrezzo, nDec);
                    dImponibile = CLN__STD.ArrDbl((dPrezzo * 100m) / (100m + dAliq), nDec);
                    dIva = dPrezzo - dImponibile;
                }

                return dImponibile;
            }
            catch (Exception ex)
            {
                object oThis = this;
                if (CLN__STD.GestErrorCallThrow())
                    throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                ThrowRemoteEvent(ref oEvent);
                return 0m;
            }
        }

        public virtual void AttivaModuliFriendly()
        {
            try
            {
                // Without the FRIENDLY flag the call does nothing; otherwise it delegates to
                // oCldComm.
                if (!CLN__STD.FRIENDLY)
                {
                    return;
                }

                oCldComm.AttivaModuliFriendly();
                return;
            }
            catch (Exception ex)
            {
                object oThis = this;
                if (CLN__STD.GestErrorCallThrow())
                    throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                ThrowRemoteEvent(ref oEvent);
            }
        }

        /// <summary>
        /// Exports every report returned by ReportPEInit for one document to PDF. It returns true
        /// when the loop finishes, and false when the engine returns nothing, when ScriviAllolePDF
        /// fails, or when an error is raised as an event.
        /// </summary>
        public virtual bool AvviaStampa(string strDitta, string strTipork, int nAnno, string strSerie, int lNumero, int lVers, DataRow dtrDoc, DataTable dttReports, string strCrpe, string strReportName, string strReportsX, string strFileName, bool bSuffisso)
        {
            bool AvviaStampaRet = default;
            DataTable dttFormule;
            int nReport = 0;
            int nCont = 0;
            object vReturn;
            int nPageerror = 0;
            string strValore;
            string strKeyReport;
            string strDescReport;
            strValore = "";
            strKeyReport = "BSVEBOLL";
            strDescReport = "Gestione Documenti di Magazzino";
            dttFormule = new DataTable();
            try
            {
                // ChiamatoPerSalva stays true for the whole print, and ReportbPDF from the report's
                // start; both are reset in finally, so they are also cleared after an exception or
                // an early return.
                oMenu.GetType().GetProperty("ChiamatoPerSalva").SetValue(oMenu, true, System.Reflection.BindingFlags.SetProperty, null, null, null);
                // Types not listed keep the BSVEBOLL key and the warehouse-document description.
                // D, P and £ change only the key and keep that description.
                switch (strTipork ?? "")
                {
                        case "D":
                        case "P":
                        case "£":
                        strKeyReport = "BSVEFDIN";
                        break;

                        case "R":
                        case "Q":
                        case "V":
                        case "#":
                        strKeyReport = "BSORGSOR";
                        strDescReport = "Gestione Ordini/Impegni/Preventivi";
                        break;

                        case "!":
                        strKeyReport = "BSCRGSOF";
                        strDescReport = "Gestione Offerte";
                        break;
                }

                // Called with the same report key and document row that ScriviAllolePDF receives
                // later in the loop.
                CancellaAllolePDF(strDitta, strKeyReport, ref dtrDoc);

                // Fills dttFormule with name/num/data/str rows that the loop below passes to each
                // report as formulas.
                SettaDataTableFormulePDF(strDitta, strTipork, nAnno, strSerie, lNumero, lVers, ref dttFormule);
                // Imposta a True la proprietà [ReportbPDF] per andare solo in PDF
                oMenu.GetType().GetProperty("ReportbPDF").SetValue(oMenu, true, System.Reflection.BindingFlags.SetProperty, null, null, null);
                // ReportPEInit returns a two-dimensional array whose row 0 holds the report
                // handles. A null result stops the export with false, and finally still resets
                // both flags.
                vReturn = oMenu.GetType().GetMethod("ReportPEInit").Invoke(oMenu, new object[] {
                strDitta,
                null,
                strKeyReport,
                strReportsX,
                strTipork,
                0,
                0,
                strReportName,
                false,
                strDescReport,
                false
            });
                if (vReturn == null)
                {
                    return false;
                }

                // Columns 1 through the upper bound of dimension 2 are processed. For each one the
                // handle is read from row 0, column nReport.
                for (nReport = 1; nReport <= Information.UBound((Array)vReturn, 2); nReport++)
                {
                    nPageerror = CLN__STD.NTSCInt(oMenu.GetType().GetMethod("PESetSelectionFormula").Invoke(oMenu, new object[] {
                    CLN__STD.NTSCInt(((Array)vReturn).GetValue(0, nReport)),
                    strCrpe
                }));

                    for (nCont = 0; nCont <= dttFormule.Rows.Count - 1; nCont++)
                    {
                        // Each formula value is taken from the first non-null column in the order
                        // num, data, str. Numbers are formatted through CDblSQL, dates through
                        // ConvDataRpt from the short date string, and text through ConvStrRpt.
                        if (!dttFormule.Rows[nCont]["num"].Equals(DBNull.Value))
                            strValore = CLN__STD.CDblSQL(CLN__STD.NTSCDec(dttFormule.Rows[nCont]["num"]));
                        else if (!dttFormule.Rows[nCont]["data"].Equals(DBNull.Value))
                        {
                            DateTime dtData = CLN__STD.NTSCDate(dttFormule.Rows[nCont]["data"]);
                            strValore = CLN__STD.ConvDataRpt(dtData.ToShortDateString());
                        }
                        else
                        {
                            strValore = CLN__STD.ConvStrRpt(CLN__STD.NTSCStr(dttFormule.Rows[nCont]["str"]));
                        }

                        // Each PESetFormula result overwrites nPageerror. Only the value from
                        // ReportPEVaiPDF is tested after the loop.
                        nPageerror = CLN__STD.NTSCInt(oMenu.GetType().GetMethod("PESetFormula").Invoke(oMenu, new object[] {
                        CLN__STD.NTSCInt(((Array)vReturn).GetValue(0, nReport)),
                        dttFormule.Rows[nCont]["name"].ToString(),
                        strValore
                    }));
                    }

                    // Scrive il PDF
                    if (nReport == 1)
                        strValore = strFileName;
                    else
                        strValore = strFileName.Substring(0, strFileName.Length - 4) + "_Rep" + nReport.ToString() + ".PDF";
                    // A name ending in .pdf in any case is rebuilt with an upper-case .PDF and, if
                    // bSuffisso, with _SAVE before it. For example, Doc.PDF for report 2 becomes
                    // Doc_Rep2.PDF, and with bSuffisso it becomes Doc_Rep2_SAVE.PDF.
                    if (Strings.Right(strValore , 4).ToUpper() == ".PDF")
                        strValore = Strings.Mid(strValore, 1, strValore.Length - 4) + Interaction.IIf(bSuffisso, "_SAVE", "").ToString() + ".PDF";
                    nPageerror = CLN__STD.NTSCInt(oMenu.GetType().GetMethod("ReportPDF").Invoke(oMenu, new object[] {
                    CLN__STD.NTSCInt(((Array)vReturn).GetValue(0, nReport)),
                    strValore
                }));
                    // The report is exported, run and closed in this order for each handle.
                    // nPageerror keeps the ReportPEVaiPDF result for the test below.
                    nPageerror = CLN__STD.NTSCInt(oMenu.GetType().GetMethod("ReportPEVaiPDF").Invoke(oMenu, new object[] { CLN__STD.NTSCInt(((Array)vReturn).GetValue(0, nReport)) }));
                    oMenu.GetType().GetMethod("ReportPEClosePDF").Invoke(oMenu, new object[] { CLN__STD.NTSCInt(((Array)vReturn).GetValue(0, nReport)) });
                    // ScriviAllolePDF is called only when that result is negative, and its failure
                    // aborts the remaining reports with false.
                    if (nPageerror < 0)
                    {
                        if (!ScriviAllolePDF(strDitta, strKeyReport, strValore, ref dtrDoc))
                        {
                            return false;
                        }
                    }
                }

                AvviaStampaRet = true;
            }
            catch (Exception ex)
            {
                object oThis = this;
                if (CLN__STD.GestErrorCallThrow())
                    throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                ThrowRemoteEvent(ref oEvent);
                AvviaStampaRet = false;
            }
            finally
            {
                // Always runs, so the formula table is released and ChiamatoPerSalva and
                // ReportbPDF go back to false even after an early return or an exception.
                dttFormule.Clear();
                dttFormule.Dispose();
                oMenu.GetType().GetProperty("ChiamatoPerSalva").SetValue(oMenu, false, System.Reflection.BindingFlags.SetProperty, null, null, null);
                oMenu.GetType().GetProperty("ReportbPDF").SetValue(oMenu, false, System.Reflection.BindingFlags.SetProperty, null, null, null);
            }

            return AvviaStampaRet;
        }

        /// <summary>
        /// Builds the PDF path for the document row dtrIn into strNomefile and returns true. If an
        /// error is raised as an event, it returns false and leaves strNomefile as it was.
        /// </summary>
        public virtual bool CalcolaNomefile(string strDitta, string strDir, ref DataRow dtrIn, string strNamePart, ref string strNomefile, ref DataTable dttReports)
        {
            bool CalcolaNomefileRet = default;
            int lCodCf;
            // Width of the zero-padded document number, read from settings with 6 as the default.
            int iLenChar = CLN__STD.NTSCInt(oCldComm.GetSettingBus("BSPDGENP", "OPZIONI", ".", "LunghezzaNumDoc", "6", " ", "6"));
            lCodCf = 0;
            string strNamePart0, strNomeLayout, strNamePartView, strNamePartVersOff;
            string strRagSoc0 = "";
            string strAnnoDoc = "";
            string strSerieDoc = "";
            string strNumDoc = "";
            string strFilter = "";
            string strTipRk;
            string strDir0 = "";
            DataTable dttLead;
            strNamePart0 = "";
            strNomeLayout = "";
            strNamePartView = "";
            strNamePartVersOff = "";
            strTipRk = "";
            try
            {
                // The per-document-type layout (tipork passed as the section key) takes priority.
                // The general layout is used next, and the fixed default, which has no #CONTO, is
                // used last. Uppercasing makes the tokens match the upper-case names replaced
                // below.
                strNomeLayout = oCldComm.GetSettingBus("BSPDGENP", "OPZIONIDOC", ".", "LayoutNomePdf", "", dtrIn["tipork"].ToString(), "").ToUpper();
                if (strNomeLayout.Trim() == "")
                    // Layot del nome del report
                    strNomeLayout = oCldComm.GetSettingBus("BSPDGENP", "OPZIONI", ".", "LayoutNomePdf", "#TIPODOC#ANNODOC#SERIEDOC#NUMDOC#VERSIONOFF#CONTO#RAGSOC", " ", "#TIPODOC#ANNODOC#SERIEDOC#NUMDOC#VERSIONOFF#CONTO#RAGSOC").ToUpper();
                // Di default in alcuni casi verr  restituito il default
                if (strNomeLayout.Trim() == "")
                    strNomeLayout = "#TIPODOC#ANNODOC#SERIEDOC#NUMDOC#VERSIONOFF#RAGSOC";
                // Ensures the folder ends with a backslash. An empty strDir makes Substring throw,
                // which ends in the catch.
                if (strDir.Substring(strDir.Length - 1).ToUpper() != @"\")
                    strDir += @"\";
                strDir0 = strDir;
                strNamePart0 = "";
                strTipRk = dtrIn["tipork"].ToString();
                // The year is padded to four digits, so 24 becomes 0024.
                strAnnoDoc = CLN__STD.NTSCInt(dtrIn["anno"]).ToString("0000");
                strSerieDoc = dtrIn["serie"].ToString();
                // Pads the number to iLenChar and keeps the rightmost iLenChar digits. With width
                // 6, 123 becomes 000123 and 1234567 becomes 234567.
                strNumDoc = Strings.Right(dtrIn["numero"].ToString().PadLeft(iLenChar, '0'), iLenChar);
                strNamePart0 = "";
                // #CONTO uses the account by default. Offers (!) replace it with the lead code.
                lCodCf = CLN__STD.NTSCInt(dtrIn["conto"]);
                // Types not listed leave strNamePartView empty, so #TIPODOC is replaced with
                // nothing.
                switch (strTipRk ?? "")
                {
                        case "R":
                        strNamePartView = "ImpegnoCli";
                        break;

                        case "Q":
                        strNamePartView = "Preventivo";
                        break;

                        case "V":
                        strNamePartView = "ImpegnoCliaperto";
                        break;

                        case "#":
                        strNamePartView = "ImpegnoDiComm";
                        break;

                        case "A":
                        strNamePartView = "FattImmEmessa";
                        break;

                        case "B":
                        strNamePartView = "DDTEmesso";
                        break;

                        case "C":
                        strNamePartView = "CorrispEmesso";
                        break;

                        case "D":
                        strNamePartView = "FattDiffEmessa";
                        break;

                        case "E":
                        strNamePartView = "NotaAddebEmessa";
                        break;

                        case "F":
                        strNamePartView = "RicFiscaleEmessa";
                        break;

                        case "I":
                        strNamePartView = "RiemissioneRicFiscale";
                        break;

                        case "N":
                        strNamePartView = "NotaAccredEmessa";
                        break;

                        case "S":
                        strNamePartView = "FattRicFiscaleEmessa";
                        break;

                        case "P":
                        strNamePartView = "FattRicFiscDifferita";
                        break;

                        case "£":
                        strNamePartView = "NotaAccDiffEmessa";
                        break;

                        case "!":
                        strNamePartView = "Offerta";
                        lCodCf = CLN__STD.NTSCInt(dtrIn["le_codlead"]);
                        dttLead = null;
                        // strRagSoc0 is passed by ref and is set only here, so #RAGSOC stays empty
                        // for every type other than offers.
                        oCldComm.ValCodiceDb(CLN__STD.NTSCStr(dtrIn["le_codlead"]), strDitta, "LEADS", "N", ref strRagSoc0, ref dttLead, "", "", "");
                        // The offer version is zero-padded to 9 digits and keeps only the
                        // rightmost 9.
                        strNamePartVersOff = Strings.Right(dtrIn["td_vers"].ToString().PadLeft(9, '0'), 9);
                        break;
                }

                // Characters that Windows does not allow in file names, and also dots, are
                // replaced with underscores before the name goes into the path. Surrounding blanks
                // are then trimmed.
                if (strRagSoc0 == null)
                    strRagSoc0 = "";
                else
                {
                    // Sostituisce i caratteri non ammessi nei nomi di file
                    strRagSoc0 = strRagSoc0.Replace(@"\", "_");
                    strRagSoc0 = strRagSoc0.Replace(@"/", "_");
                    strRagSoc0 = strRagSoc0.Replace(":", "_");
                    strRagSoc0 = strRagSoc0.Replace("*", "_");
                    strRagSoc0 = strRagSoc0.Replace("?", "_");
                    strRagSoc0 = strRagSoc0.Replace(@"""", "_");
                    strRagSoc0 = strRagSoc0.Replace(@"<", "_");
                    strRagSoc0 = strRagSoc0.Replace(@">", "_");
                    strRagSoc0 = strRagSoc0.Replace("|", "_");
                    strRagSoc0 = strRagSoc0.Replace(".", "_");
                    strRagSoc0 = strRagSoc0.Trim();
                }

                // The series gets the same character replacement, because it is also inserted into
                // the file name.
                strSerieDoc = Strings.Replace(strSerieDoc, @"\", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, "/", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, ":", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, "*", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, "?", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, "\"", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, "<", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, ">", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, "|", "_");
                strSerieDoc = Strings.Replace(strSerieDoc, ".", "_");
                // Each token is replaced with its value. For example, layout
                // #TIPODOC#ANNODOC#NUMDOC with type B, year 2024 and number 15 at width 6 gives
                // DDTEmesso2024000015.
                strFilter = Strings.Replace(strNomeLayout, "#TIPODOC", strNamePartView);
                strFilter = Strings.Replace(strFilter, "#ANNODOC", strAnnoDoc);
                strFilter = Strings.Replace(strFilter, "#SERIEDOC", strSerieDoc);
                strFilter = Strings.Replace(strFilter, "#NUMDOC", strNumDoc);
                strFilter = Strings.Replace(strFilter, "#VERSIONOFF", strNamePartVersOff);
                strFilter = Strings.Replace(strFilter, "#RAGSOC", strRagSoc0);
                strFilter = Strings.Replace(strFilter, "#TIPORK", strTipRk);
                strFilter = Strings.Replace(strFilter, "#CONTO", CLN__STD.NTSCStr(lCodCf));
                // strNamePart is appended after the layout text and before the .PDF extension.
                strNamePart0 = strDir0 + strFilter + strNamePart;
                strNomefile = strNamePart0 + ".PDF";
                CalcolaNomefileRet = true;
            }
            catch (Exception ex)
            {
                object oThis = this;
                if (CLN__STD.GestErrorCallThrow())
                    throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                ThrowRemoteEvent(ref oEvent);
            }

            return CalcolaNomefileRet;
        }

        /// <summary>
        /// Produces the PDF for one document. Types rejected by DocumentoPDFAmmesso count as
        /// success with nothing done, while a failed report lookup returns false.
        /// </summary>
        public virtual bool CreazionePDFDocumento(string strDitta, string strTipork, int nAnno, string strSerie, int lNumero, int lVers)
        {
            bool CreazionePDFDocumentoRet = default;
            string strNomeCartella, strCrpe;
            string strReportName = "";
            string strReportX = "";
            strCrpe = "";
            strNomeCartella = "";
            try
            {
                if (!DocumentoPDFAmmesso(strTipork))
                {
                    return true;
                }
                // La sintassi per trovare il report
                if (!NomeReportPerPDF(strDitta, strTipork, nAnno, strSerie, lNumero, lVers, ref strReportName, ref strReportX, ref strCrpe))
                {
                    return false;
                }

                // Il nome completo della cartella in cui allocare il report
                strNomeCartella = NomeCartellaPDF(strTipork);
                // ElaboraDatiPDF is called as a statement, so success here means it completed
                // without an exception.
                ElaboraDatiPDF(strDitta, strTipork, nAnno, strSerie, lNumero, lVers, strNomeCartella, strReportX, strCrpe, strReportName);
                CreazionePDFDocumentoRet = true;
            }
            catch (Exception ex)
            {
                object oThis = this;
                if (CLN__STD.GestErrorCallThrow())
                    throw new NTSException(CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                NTSEventArgs oEvent = new NTSEventArgs("", CLN__STD.GestError(ex, ref oThis, "", oApp.InfoError, "", false));
                ThrowRemoteEvent(ref oEvent);
            }

            return CreazionePDFDocumentoRet;
        }
    }
}
