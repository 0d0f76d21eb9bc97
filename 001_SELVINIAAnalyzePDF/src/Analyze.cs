/*
 * Reads a PDF invoice into text lines and fills an Invoice record by running a series of search
 * steps over those lines. ProcessInvoice first resets the class's static search state and loads
 * the lines into SplitInvoiceLines through GetInvoiceLines, which tries DevExpress, then iText. It
 * then identifies the creditor (purchase) or debtor (sales) before searching for IDs, the invoice
 * date, the total and the VAT. Last, it applies King database defaults, invoice rules,
 * payment-condition redirects and ledger matching. The steps share static members, so two invoices
 * processed at once would overwrite each other's state. IsCreditInvoice reads the same lines and
 * caches a positive result until the next ProcessInvoice call.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.IO;
using System.Linq;
using SELVINIA.Common;
using SELVINIA.Common.Model;
using static SELVINIA.Common.Model.PaymentConditionDalvotor;
using SELVINIA.Common.Singletons;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using global::DevExpress.Mvvm;
using log4net;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.AnalyzePDF
{
    public static partial class Analyze
    {
        /// <summary>
        /// Assigned from the kingconfig argument at the start of every ProcessInvoice call, so
        /// later steps in the run read the configuration of the invoice being processed.
        /// </summary>
        public static KingConfig KingConfiguration { get; set; }

        /// <summary>
        /// Static per-run collection that ProcessInvoice replaces with an empty list before each
        /// invoice, so amounts from a previous PDF do not carry over.
        /// </summary>
        static List<decimal> FoundDecimalsList = new List<decimal>();
        static List<Common.Model.FoundInvoiceVATRow> FoundInvoiceVATRows = new List<SELVINIA.Common.Model.FoundInvoiceVATRow>();
        /// <summary>
        /// Also replaced with a new empty list at the start of ProcessInvoice.
        /// </summary>
        static List<FoundVATMatches> matchlist = new List<FoundVATMatches>();

        /// <summary>
        /// Decides whether the current lines describe a credit invoice, using Dutch and German
        /// keywords compared in lower case; a positive answer is cached in IsCreditInvoiceFound,
        /// which ProcessInvoice clears.
        /// </summary>
        public static Boolean IsCreditInvoice()
        {
            if (IsCreditInvoiceFound == true)
            {
                return true;
            }

            foreach (string row in SplitInvoiceLines)
            {
                // A row starting with "credit" counts only if it contains none of card, crediteur,
                // creditor or credits, so "Credit 12345" matches but "Creditcard betaling" does
                // not; the other keywords may appear anywhere in the row.
                if (row.ToLower().Contains("creditnota") ||
                    row.ToLower().Contains("creditfactuur") ||
                    (row.ToLower().StartsWith("credit") &&
                     !row.ToLower().Contains("creditcard") &&
                     !row.ToLower().Contains("card") &&
                     !row.ToLower().Contains("crediteur") &&
                     !row.ToLower().Contains("creditor") &&
                     !row.ToLower().Contains("credits")) ||
                    (row.ToLower().Contains("gutschrift")) ||
                    (row.ToLower().Contains("te verrekenen")) ||
                    (row.ToLower().Contains("aan u te betalen in eur")))
                {
                    // Only short rows (under 40 characters) are accepted, so a keyword inside a
                    // long sentence is ignored; for example "Creditnota" (10 characters)
                    // qualifies, while a 60-character row containing it does not.
                    if (row.Length < 40)
                    {
                        IsCreditInvoiceFound = true;
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the PDF text as lines, trying DevExpress first and iText as a fallback; if both
        /// fail, it throws PdfException with a Dutch "not readable" message. Callers only ever
        /// receive at most 500 lines.
        /// </summary>
        public static string[] GetInvoiceLines(string invoicePDFLocation)
        {
            string[] splitinvoicelines = new string[0];

            try
            {
                using (DevExpress.Pdf.PdfDocumentProcessor _pdfProcessor = new DevExpress.Pdf.PdfDocumentProcessor())
                {
                    _pdfProcessor.LoadDocument(invoicePDFLocation);
                    try
                    {
                        // DevExpress text is split on "\r\n" only, and empty entries are kept so
                        // blank lines stay as separate rows.
                        splitinvoicelines = _pdfProcessor.Text.Split(new string[] { "\r\n" }, StringSplitOptions.None);
                    }
                    catch
                    {
                        // Reading Text can fail even after a successful load, so the iText
                        // fallback is tried here as well as in the outer catch.
                        try
                        {
                            splitinvoicelines = GetInvoiceLinesWithIText(invoicePDFLocation);
                        }
                        catch
                        {
                            throw new iText.Kernel.PdfException("Het PDF bestand is niet leesbaar");
                        }
                    }
                }    
            }
            catch
            {
                try
                {
                    splitinvoicelines = GetInvoiceLinesWithIText(invoicePDFLocation);
                }
                catch
                {
                    throw new iText.Kernel.PdfException("Het PDF bestand is niet leesbaar");
                }
            }

            return splitinvoicelines.Take(500).ToArray();
        }

        /// <summary>
        /// Extracts text page by page with iText's location-based strategy and concatenates all
        /// pages' lines into one array in page order.
        /// </summary>
        private static string[] GetInvoiceLinesWithIText(string invoicePDFLocation)
        {
            string[] splitinvoicelines = new string[0];
            string[] splitlinespage = new string[0];

            using (var pdfDoc = new iText.Kernel.Pdf.PdfDocument(new iText.Kernel.Pdf.PdfReader(invoicePDFLocation)))
            {
                for (int i = 1; i <= pdfDoc.GetNumberOfPages(); i++)
                {
                    var page = pdfDoc.GetPage(i);
                    string text = iText.Kernel.Pdf.Canvas.Parser.PdfTextExtractor.GetTextFromPage(page, new iText.Kernel.Pdf.Canvas.Parser.Listener.LocationTextExtractionStrategy());

                    if (splitinvoicelines == null)
                    {
                        splitinvoicelines = text.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
                    }
                    else
                    {
                        // Each page's text is split on either "\r\n" or "\n", since the extracted
                        // text may use either line ending.
                        splitlinespage = text.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
                    }

                    var currSize = splitinvoicelines.Length;
                    var nextSize = splitlinespage.Length;
                    // Grows the accumulated array by this page's line count and copies the page's
                    // lines to its end; for example, 30 lines plus a 25-line page gives 55 lines,
                    // with the new ones at indexes 30–54.
                    Array.Resize(ref splitinvoicelines, splitlinespage.Length + splitinvoicelines.Length);
                    Array.Copy(splitlinespage, 0, splitinvoicelines, currSize, nextSize);
                }  
            }

            return splitinvoicelines;
        }

        /// <summary>
        /// Builds an Invoice from the PDF at InvoiceToProcess. Sales imports look up a debtor, and
        /// all other process types look up a creditor. If the file does not exist, it returns the
        /// initialised record with only PDFLocation set.
        /// </summary>
        public static SELVINIA.Common.Model.Invoice ProcessInvoice(string InvoiceToProcess, ref KingConfig kingconfig, ImportProcessType process, FullyObservableCollection<JournalRow> jrcollection,
            IMessageBoxService MessageBoxService, ISplashScreenService SplashScreenService)
        {
            // Clears the static flags and lists left by the previous invoice; the search steps
            // below rely on starting from this clean state.
            blnInvoiceNumber = false;
            blnCustomerNumber = false;
            blnFoundInvoiceTotalText = false;
            IsCreditInvoiceFound = false;
            FoundDecimalsList = new List<decimal>();
            matchlist = new List<FoundVATMatches>();
            vatfound = false;
            KingConfiguration = kingconfig;

            // Empty strings, DateTime.MinValue and null serve as "not found" markers, which the
            // IsNullOrWhiteSpace, MinValue and null checks below test before each search step.
            SELVINIA.Common.Model.Invoice invoice = new SELVINIA.Common.Model.Invoice
            {
                CreditorNumber = "",
                CustomerName = "",
                ExternalCustomerID = "",
                ExternalInvoiceID = "",
                InvoiceDate = DateTime.MinValue,
                InvoiceCostBookingDate = DateTime.MinValue,
                InvoiceBookingDate = DateTime.MinValue,
                InvoiceTotal = null,
                InvoiceVATTarriff = null,
                InvoiceVATTotal = null,
                KingVATCode = "",
                LedgerNumber = "",
                PDFLocation = InvoiceToProcess,
                VATNumber = "",
                InvoiceDescription = "",
                PaymentDescription = "",
                JournalRowDescription = "",
                ItemNumber = "",
                MatchNumberType = Convert.ToInt32(MatchNumberType.Invoice),
                CustomPaymentConditionType = DalvotorPaymentConditionType._0_30_60_dagen
            };

            if (File.Exists(invoice.PDFLocation))
            {
                try
                {
                    SplitInvoiceLines = GetInvoiceLines(invoice.PDFLocation);
                }
                catch 
                {
                    // Any failure while reading lines is turned into the same PdfException, so
                    // callers see one exception type for an unreadable PDF.
                    throw new iText.Kernel.PdfException("Het PDF bestand is niet leesbaar");
                }

                if (process != ImportProcessType.ImportSalesInvoice)
                {
                    // The creditor is searched by IBAN, then KvK, then VAT number, and finally by
                    // a database VAT lookup; each step runs only while CreditorNumber is still
                    // blank, so the first match wins.
                    if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        FindCreditorAndIBANNumber(ref invoice);
                    }
                    if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        FindCreditorAndKvkNumber(ref invoice);
                    }
                    if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        FindCreditorAndVATNumber(ref invoice, SplitInvoiceLines);
                    }
                    if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        //check vat number in kingview
                        try
                        {
                            // ODBC errors from this lookup are ignored, leaving CreditorNumber
                            // blank so later steps can still fill other fields.
                            invoice.CreditorNumber = KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber));
                        }
                        catch (OdbcException)
                        {
                        }
                    }

                    // The VAT redirect is checked only when a VAT number was found and the match
                    // type is still Invoice.
                    if (!string.IsNullOrEmpty(invoice.VATNumber) && invoice.MatchNumberType == Convert.ToInt32(MatchNumberType.Invoice))
                    {
                        CheckVATRedirect(ref invoice);
                    }

                    //check external id redirect
                    string externalcustomerid = CheckExternalIDRedirect(invoice.CreditorNumber, KingConfiguration.AdministratieCode);
                    if (!string.IsNullOrWhiteSpace(externalcustomerid))
                    {
                        invoice.ExternalCustomerID = externalcustomerid;
                    }

                    // A fallback VAT search runs only when neither a VAT number nor a creditor has
                    // been found.
                    if (string.IsNullOrWhiteSpace(invoice.VATNumber) && string.IsNullOrWhiteSpace(invoice.CreditorNumber) && invoice.MatchNumberType == Convert.ToInt32(MatchNumberType.Invoice))
                    {
                        GetMissingVATIfRegExDidNotFind(ref invoice);
                    }
                }
          
                //check debtor number for sales invoice
                if (process == ImportProcessType.ImportSalesInvoice)
                {
                    try
                    {
                        // For sales invoices the debtor number is stored in CreditorNumber;
                        // lookups by number, then name, then address run in turn until one fills
                        // it, and any lookup that throws is skipped.
                        FindDebtorNumber(ref invoice, SplitInvoiceLines, _kingdatabase, kingconfig);
                    }
                    catch {}
                    if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        try
                        {
                            FindDebtorNumberByName(ref invoice, SplitInvoiceLines, _kingdatabase, kingconfig);
                        }
                        catch {}
                    }

                    if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        try
                        {
                            FindDebtorNumberByAddress(ref invoice, SplitInvoiceLines, _kingdatabase, kingconfig);
                        }
                        catch {}
                    }

                    // The "DEB" currency lookup matches the debtor found above, while purchase
                    // invoices use "CRED" further down.
                    invoice.CurrencyCode = KingDatabase.GetDefaultCurrencyCode("DEB", invoice.CreditorNumber);
                }

                //find external customer id
                if (process != ImportProcessType.ImportSalesInvoice)
                {
                    // A customer ID stored in the database for the creditor replaces any value set
                    // by the redirect check above.
                    if (!string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        string externalcustomeridstring = KingDatabase.GetExternalCustomerID(invoice.CreditorNumber);
                        if (!string.IsNullOrEmpty(externalcustomeridstring))
                        {
                            invoice.ExternalCustomerID = externalcustomeridstring;
                        }
                    }
                }

                // Both searches run first with true, and the returned counts decide the order of
                // the false passes below. When invoice-ID hits are at least as many as customer-ID
                // hits (for example 3 and 1, or 2 and 2), the customer ID is searched first;
                // otherwise the invoice ID goes first.
                int hitssizeexid = FindExternalInvoiceID(ref invoice, SplitInvoiceLines, true);
                int hitssizeexcid = FindExternalCustomerID(ref invoice, SplitInvoiceLines, true);

                //if invoiceid gave more hits than customer
                if (hitssizeexid >= hitssizeexcid)
                {
                    if (process != ImportProcessType.ImportSalesInvoice)
                    {
                        if(string.IsNullOrWhiteSpace(invoice.ExternalCustomerID))
                        {
                            FindExternalCustomerID(ref invoice, SplitInvoiceLines, false);
                        }
                    }
                    // Each second pass runs only if its field is still blank after the first pass.
                    if (string.IsNullOrWhiteSpace(invoice.ExternalInvoiceID))
                    {
                        FindExternalInvoiceID(ref invoice, SplitInvoiceLines, false);
                    }
                }
                else
                {
                    if (string.IsNullOrWhiteSpace(invoice.ExternalInvoiceID))
                    {
                        FindExternalInvoiceID(ref invoice, SplitInvoiceLines, false);
                    }
                    if (process != ImportProcessType.ImportSalesInvoice)
                    {
                        if (string.IsNullOrWhiteSpace(invoice.ExternalCustomerID))
                        {
                            FindExternalCustomerID(ref invoice, SplitInvoiceLines, false);
                        }
                    }
                }


                if (invoice.InvoiceDate == DateTime.MinValue)
                {
                    FindInvoiceDate(ref invoice, SplitInvoiceLines);
                }
                if (invoice.InvoiceTotal == null)
                {
                    FindInvoiceTotal(ref invoice);
                }
               
                // Collects decimals from all lines into the freshly reset list before the VAT
                // search runs; errors from FindVATInDecimalsList are ignored, leaving the VAT
                // fields as they were.
                FindAllDecimalsAndAddToList(SplitInvoiceLines);               

                try
                {
                    FindVATInDecimalsList(ref invoice, process);
                }
                catch {}

                if (process != ImportProcessType.ImportSalesInvoice)
                {
                    var kingvatcode = _kingdatabase.GetKingVATCode(invoice.InvoiceVATTarriff, invoice.CreditorNumber, Convert.ToBoolean(KingConfiguration.NoneVATCompany));
               
                    // A returned code containing a dash sets NotSureAboutVATCode, and the code is
                    // stored with all dashes removed.
                    if (kingvatcode.Contains("-"))
                    {
                        invoice.NotSureAboutVATCode = true;
                    }

                    if (!String.IsNullOrEmpty(kingvatcode))
                    {
                        invoice.KingVATCode = kingvatcode.Replace("-", "");
                    }

                    // The default ledger number and currency come from the creditor record, so
                    // they depend on the creditor search above having succeeded.
                    invoice.LedgerNumber = KingDatabase.GetDefaultLedgerNumber(invoice.CreditorNumber);
                    invoice.CurrencyCode = KingDatabase.GetDefaultCurrencyCode("CRED", invoice.CreditorNumber);
                }

                //check invoice rules
                if (!string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                {
                    try
                    {
                        // A non-blank result from the invoice rules overrides whatever
                        // ExternalInvoiceID the earlier searches found; exceptions here are only
                        // logged when error logging is enabled.
                        ScanDataRedirect redirect = ScanDataRedirect.CheckExternalIDRedirect(invoice.CreditorNumber, KingConfiguration.AdministratieCode);

                        string invoicerulestringresult = CheckInvoiceRules(invoice, SplitInvoiceLines, KingConfiguration.OwnVATID, redirect);
                        if (!string.IsNullOrWhiteSpace(invoicerulestringresult))
                        {
                            invoice.ExternalInvoiceID = invoicerulestringresult;
                        }
                    }
                    catch (Exception ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckExternalIDRedirect", ex);
                        }
                    }
                }

                // The payment condition from a redirect applies only under the enterprise license
                // with the Dalvotor customisation active and a known creditor; otherwise, or when
                // there is no redirect, the initial _0_30_60_dagen value remains.
                if (SELVINIALicense.Instance.EnterpriseLicense &&
                    CustomDevSingleton.Instance.IsDalvotorCustomDevActive() &&
                    !string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                {
                    try
                    {
                        ScanDataRedirect redirect = ScanDataRedirect.CheckExternalIDRedirect(invoice.CreditorNumber, KingConfiguration.AdministratieCode);
                        if (redirect != null)
                        {
                            invoice.CustomPaymentConditionType = redirect.CustomPaymentConditionType;
                        }
                    }
                    catch (Exception ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckExternalIDRedirect", ex);
                        }
                    }
                }

                try
                {
                    if (Convert.ToBoolean(KingConfiguration.EnableLedgerMatching) == true)
                    {
                        // The journal rows are placed in the static JournalRowCollection before
                        // FindReferenceNumber runs, so the search works on the caller's rows; any
                        // failure in ledger matching is ignored and the invoice is still returned.
                        JournalRowCollection = jrcollection;
                        try
                        {
                            FindReferenceNumber(ref invoice);
                        }
                        catch {}
                    }
                }
                catch {}
            }

            return invoice;
        }
    }
}
