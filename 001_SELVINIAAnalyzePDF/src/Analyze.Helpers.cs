/*
 * Reads invoice text and matches it against the debtors in the accounting database, then fills the
 * invoice's debtor, customer-name, ledger and VAT-code fields. Debtors are matched on a line that
 * equals their company name, or on a line that equals their street address when some line also
 * contains their city. The static regexes hold label keywords for invoice numbers, customer
 * numbers, lines to exclude, totals and dates. Small helpers tidy found strings and VAT numbers
 * and read XML child values, giving empty or zero instead of throwing. All fields are static and
 * shared by every call.
 */
using SELVINIA.Common;
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using log4net;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;

namespace SELVINIA.AnalyzePDF
{
    public static partial class Analyze
    {
        private static ILog _logger = LogManager.GetLogger("Analyze");

        public static string[] SplitInvoiceLines = null;
        public static string[] AllPagesStrings = null;
        /// <summary>
        /// Read once, when the class is first initialised, from the ODBC singleton.
        /// </summary>
        public static string connectionString = ODBCSingleton.Instance.ConnectionString;
        /// <summary>
        /// The two debtor-lookup methods take a parameter with this same name, which hides this
        /// instance, so they use whatever database object the caller passes.
        /// </summary>
        private static KingDatabase _kingdatabase = new KingDatabase();

        /// <summary>
        /// Plain holder for a VAT tariff with its invoice total and VAT total; no logic.
        /// </summary>
        public class FoundVATMatches
        {
            public decimal InvoiceVATTarriff { get; set; }
            public decimal InvoiceTotal { get; set; }
            public decimal InvoiceVATTotal { get; set; }

        }
        static bool blnFoundInvoiceTotalText = false;
        #region Regexes
        /// <summary>
        /// Invoice-number labels; the pattern is unanchored and case-insensitive, so it matches
        /// inside longer text. Dots are unescaped, so for example "Factuur no." also matches
        /// "Factuur no:". At each position the leftmost alternative in the list that fits wins.
        /// </summary>
        static Regex regex_invoicenumbertext = new Regex("Creditnotanr|Creditnotanr.|\bFactuurnummer : \b|invoice #|Creditfactuurnummer|Factuurnummer:|Factuur:|Factuur no.|Factuumr.|Factuur nummer:|fFactuur nummer|Rechnungs-Nr|Rechnungs-Nr.|Numero|Factnr|Nota nr.|Rechnung|Documentnummer|Reparatiefactuur|Factuur N.|Factuur nr.|Fakt. nr.|Invoice N°|Factuurnum m er|INVOICE|Faktuur nummer:|Invoice nr.|Factuurnum m er|Faktuur nummer|FACTURA|Invoice|Rechnungsnummer|CJIB-nummer|Factuurnr.|FACTUURNR|Faktuurnummer|Factuurno|Faktuurno|Factuurno.|Faktuumr.|Faktuurnr.|Faktuurnr|Faktuur|Factuurnummer|faktuur|faktuurnummer|factuurnummer|factuumummer|Factunrnummer|Factuurnumm|Factuumummer|Fact.nr,|Fact.nr.|Factuurnr|Notanummer|factuurnr|Factuur-Nr|Factuurnr|notanummer|Notanummer|declaratienummer|Declaratienummer|Rekeningnummer|Rekenmgnummer|Factuur|Invoice No|Invoice nr|Invoice|Invoice Number|Invoice number|Nummer|Rekenmgnummer", RegexOptions.IgnoreCase);
        static Regex regex_customernumbertext = new Regex("Debiteurennummer|Debiteurnummer|Debiteurnummer:|Debtor number|Debiteumummer:|Debiteumummer|Debiteur:|Debiteuren no.|Debiteur nummer|Customer Number:|Debiteurcode|Debiteurennr|Debiteurennr.|Kunden-Nr|cliente|Klantnr|Kunde|CUENTEN0|Client Number|DEBITEUR NR.|Kundennummer|klant|Klantnummer|Payer Number|klantnummer|Relatienummer|Klant-Nr|Klantnr.|Debiteur|Debiteurnr|Debiteurnr.|Debiteurnummer|Debiteumummer|Account|Account Number|Customer|Customer Number|Debiteurennummer|Debiteumr.|Debiteumr|debiteumr|Deb.num m er|Deb.nummer|Deb. nummer|Client nr|Deb.nr.", RegexOptions.IgnoreCase);
        /// <summary>
        /// Short entries such as "tel", "ING" or "ABN" are unanchored and case-insensitive, so they
        /// also hit any line containing those letters inside other words.
        /// </summary>
        static Regex regex_excludeordernumbertext = new Regex("Certificaatnummer|Lidnummer|0800-|Betaalinformatielijn|Artikelnummer|Artikel|Uw BTW nr.|Gladbacher:|H.R.:|Ident|Ident. Nr|NL-|iban|International Bank Account Number|Bank Account Number|Bank Number|Bonnummer|Pakbonnr.|Pakbonnr|Pakbon|Details|Banknummer|tel.:|tel|fax|ident-nr.|ident-nr|Ordernr.klantnummer|kenteken-nummer|chassis-nummer|OrderN.|Drdernummer|ordernr|Order|Ordernummer|kenmerk|K.v.K|K.v.K.|kvk|ING|Rabobank|SNS|ABN|AMRO|Bank|bankrekening|Bank account", RegexOptions.IgnoreCase);
        /// <summary>
        /// Same list as the one above, plus the debtor-number labels, so that customer-number lines
        /// are also excluded when looking for an invoice number.
        /// </summary>
        static Regex regex_excludeordernumbertext_forinvoicenumber = new Regex("Certificaatnummer|Lidnummer|Debiteurennummer|Debiteurnummer|Debiteurnummer:|0800-|Betaalinformatielijn|Artikelnummer|Artikel|Uw BTW nr.|Gladbacher:|H.R.:|Ident|Ident. Nr|NL-|iban|International Bank Account Number|Bank Account Number|Bank Number|Bonnummer|Pakbonnr.|Pakbonnr|Pakbon|Details|Banknummer|tel.:|tel|fax|ident-nr.|ident-nr|Ordernr.klantnummer|kenteken-nummer|chassis-nummer|OrderN.|Drdernummer|ordernr|Order|Ordernummer|kenmerk|K.v.K|K.v.K.|kvk|ING|Rabobank|SNS|ABN|AMRO|Bank|bankrekening|Bank account", RegexOptions.IgnoreCase);
        /// <summary>
        /// Wrapped in ".*( ... ).*", so a match spans the whole line and group 1 holds the label.
        /// Because the leading ".*" is greedy, group 1 is the rightmost place in the line where any
        /// label fits.
        /// </summary>
        static Regex regex_factuurtotaaltext = new Regex(".*(a payer|Totaal verschuldigd bedrag|Grand total|Due amount|Amount:|Bedrag factuur|Final amount|WORDT AUTOMATISCH GEÏNCASSEERD OP|To ta le Documento EUR|Totaal te incasseren|Dit saldo wordt afgeschreven van uw bankrekening|Totale Documento EUR|Rechnungssumme|Grand total|Rechnungsbetrag|Te voldoen|Door u te betalen|TOTAL|Het volledige bedrag van|Totaal (incl. btw)|To botalon|To botalon Eur|To botalon EUR|Op rekening|Op rekening in Euro|Op rekening in EUR|Op rekening in euro|Op rekening in euro's|Totaal in euro|Totaal in EURO|factuurtotaal Eur|factuurtotaal EUR|Te betalen EUR|Te betalen Eur|Totaal Generaal|Totaal Generaal Eur|Total incl. VAT EUR EUR|Total incl. VAT EUR|Factuurtotaal inclusief BTW|Totaal EURO|TOTAL EUR|incasso|Vo lg en de incasso|Volgende incasso|Bruto bedrag|Totaal Euro|Totaal bedrag inclusief BTW|Nieuwe kosten inclusief BTW|Termijnbedrag|Het totaalbedrag van|Totaal van deze factuur|Factuurtotaal|factuurtotaal|Totaal factuur|Factuurbedrag|factuurbedrag|Te betalen|Eindtotaal|Eindtotaal:|Creditnota|Totaal EUR incl. BTW|Termijnbedrag|Totaal te betalen|Totaal - EUR|Totaaibedrag \\(inclusief BTW\\)|Totaalbedrag \\(inclusief BTW\\)|Totaal incl. BTW|Totaalbedrag incl. BTW in euro|Totaal bedrag inclusief BTW|Totaal te voldoen|Totaal|totaal|Invoice total|Invoice Total|Invoice Total EUR|total).*", RegexOptions.IgnoreCase);

        /// <summary>
        /// Includes the generic "Datum" and "Date", so any line containing those words matches.
        /// </summary>
        static Regex regex_factuurdatumtext = new Regex("Factuurdatum : |Fact./Leverdatum|rechnungsdatum|Fac. datum|Fakt.datum|Factuurdatum|Document Datum|Datum|Faktuurdatum|Date", RegexOptions.IgnoreCase);


        #endregion
        static SELVINIA.Helpers.FullyObservableCollection<SELVINIA.Common.Model.JournalRow> JournalRowCollection = new FullyObservableCollection<JournalRow>();

        /// <summary>
        /// These flags are static, so a value set while reading one invoice stays until something
        /// sets it again.
        /// </summary>
        static bool blnInvoiceNumber = false;
        static bool blnCustomerNumber = false;
        static bool vatfound = false;
        static bool InvoiceNumberContainsDot = false;
        static bool InvoiceNumberContainsComma = false;
        static bool InvoiceNumberContainsMinus = false;
        static bool InvoiceNumberContainsEuro = false;
        static bool InvoiceNumberContainsSlash = false;
        static bool InvoiceNumberContainsBackSlash = false;
        static bool InvoiceNumberContainsPlus = false;
        static bool IsCreditInvoiceFound = false;

        /// <summary>
        /// Both rates are fetched from the database during static initialisation; an exception
        /// there surfaces as a TypeInitializationException on first use of Analyze.
        /// </summary>
        static decimal InvoiceVATHigh = KingDatabase.GetVATHigh();
        static decimal InvoiceVATLow = KingDatabase.GetVATLow();


        #region Invoice Field stuff

        /// <summary>
        /// Compares every debtor against every non-blank line, so the cost is debtors × lines per
        /// call. There is no break, so when several debtors match, the last one in load order
        /// overwrites the earlier ones. For example, if debtors A and B both match line "Bakker
        /// BV", B's values remain. invoice.InvoiceVATTarriff must already be set, because the VAT
        /// code is derived from it.
        /// </summary>
        public static void FindDebtorNumberByName(ref Invoice invoice, string[] SplitInvoiceLines, IKingDatabase _kingdatabase, KingConfig KingConfiguration)
        {
            List<Debtor> Debiteuren = _kingdatabase.LoadDebtors(false);

            if (Debiteuren.Count > 0)
            {
                foreach (Debtor iDebiteur in Debiteuren)
                {
                    foreach (string SplitInvoiceLine in SplitInvoiceLines)
                    {
                        if (!string.IsNullOrWhiteSpace(SplitInvoiceLine))
                        {
                            // A match means the whole line equals the name, ignoring case; a name
                            // that only appears inside a longer line is not found. Either of the
                            // two company names is enough.
                            var found = Analyze.CompanyNameInInvoiceLine(SplitInvoiceLine, iDebiteur.companyname);
                            var foundcompanyname2 = Analyze.CompanyNameInInvoiceLine(SplitInvoiceLine, iDebiteur.companyname2);
                            if (found == true || foundcompanyname2 == true)
                            {
                                invoice.CreditorNumber = iDebiteur.companyid;
                                invoice.CustomerName = iDebiteur.companyname;
                                // Ledger order: the debtor's own default ledger, otherwise the
                                // configured default when that option is on, otherwise the
                                // invoice's ledger stays as it was.
                                if (string.IsNullOrWhiteSpace(iDebiteur.defaultledger))
                                {
                                    if (KingConfiguration.SetDefaultTegenrekeningSalesInvoice == true)
                                    {
                                        invoice.LedgerNumber = KingConfiguration.DefaultTegenrekeningSalesInvoice;
                                    }
                                }
                                else
                                {
                                    invoice.LedgerNumber = iDebiteur.defaultledger;
                                }

                                string kingVATCode = GetKingVatCode(invoice.InvoiceVATTarriff, invoice.CreditorNumber, Convert.ToBoolean(KingConfigSingleton.Instance.NoneVATCompany));
                                // A "-" in the returned code marks an uncertain VAT code. The flag
                                // is only ever set to true here, never cleared, and the dash is
                                // stripped before storing.
                                if (kingVATCode.Contains("-"))
                                {
                                    invoice.NotSureAboutVATCode = true;
                                }
                                invoice.KingVATCode = kingVATCode.Replace("-", "");
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The same flow as the name lookup, but keyed on address. Debtors with a blank street are
        /// skipped, a line must equal the street exactly (ignoring case), and then any line must
        /// contain the city. Again the last matching debtor wins.
        /// </summary>
        public static void FindDebtorNumberByAddress(ref Invoice invoice, string[] SplitInvoiceLines, IKingDatabase _kingdatabase, KingConfig KingConfiguration)
        {
            List<Debtor> Debiteuren = _kingdatabase.LoadDebtors(false);

            if (Debiteuren.Count > 0)
            {
                foreach (Debtor debtor in Debiteuren.Where(x => !string.IsNullOrWhiteSpace(x.streetaddress)))
                {
                    foreach (string SplitInvoiceLine in SplitInvoiceLines)
                    {
                        // Escaping keeps characters such as "." or "(" in the street literal; the
                        // regex is rebuilt for every line.
                        Regex rx_SelectedRow = new Regex(string.Format("^{0}$", Regex.Escape(debtor.streetaddress)), RegexOptions.IgnoreCase);
                        var found = rx_SelectedRow.Match(SplitInvoiceLine);
                        if (found.Success)
                        {
                            // The city test is a substring test on any line. A null city becomes
                            // "", and IndexOf("") returns 0, so for debtors without a city this
                            // test always passes.
                            if (SplitInvoiceLines.Any(x => x.IndexOf(debtor.city ?? string.Empty, StringComparison.OrdinalIgnoreCase) >= 0))
                            {
                                invoice.CreditorNumber = debtor.companyid;
                                invoice.CustomerName = debtor.companyname;
                                if (string.IsNullOrWhiteSpace(debtor.defaultledger))
                                {
                                    if (KingConfiguration.SetDefaultTegenrekeningSalesInvoice == true)
                                    {
                                        invoice.LedgerNumber = KingConfiguration.DefaultTegenrekeningSalesInvoice;
                                    }
                                }
                                else
                                {
                                    invoice.LedgerNumber = debtor.defaultledger;
                                }

                                string kingVATCode = GetKingVatCode(invoice.InvoiceVATTarriff, invoice.CreditorNumber, Convert.ToBoolean(KingConfigSingleton.Instance.NoneVATCompany));
                                if (kingVATCode.Contains("-"))
                                {
                                    invoice.NotSureAboutVATCode = true;
                                }
                                invoice.KingVATCode = kingVATCode.Replace("-", "");
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Trims spaces, dots, hyphens, colons and hash signs from both ends only. For example, "#:
        /// 12-34." becomes "12-34". Null or blank input is returned unchanged.
        /// </summary>
        public static string CleanUpFoundString(string foundstring)
        {
                if (!String.IsNullOrWhiteSpace(foundstring))
                {
                    return foundstring.Trim(Convert.ToChar(" "),Convert.ToChar("."),Convert.ToChar("-"),Convert.ToChar(":"),Convert.ToChar("#"));
                }
                return foundstring;
        }

        /// <summary>
        /// Removes dots, hyphens, underscores and spaces, and turns every lowercase "b" into "B":
        /// "nl.1234.56.789.b01" becomes "nl123456789B01". A null input throws inside the try and
        /// yields "".
        /// </summary>
        public static string CleanUpVATNumber(string vatnumber)
        {
            try
            {
                return vatnumber.Replace(".", "").Replace("-", "").Replace("_", "").Replace(" ", "").Replace("b", "B");
            }
            catch (Exception)
            {
                return "";
            }          
        }
        
        #endregion

        #region Algemene helper functies

        /// <summary>
        /// we don't want dots or spaces to interfere in matches
        /// </summary>
        public static bool CheckContains(string currentvalue, string checkvalue)
        {
            // Only currentvalue is checked for blank; checkvalue is used as given.
            if (string.IsNullOrWhiteSpace(currentvalue))
            {
                return false;
            }

            // Containment is ordinal and case-sensitive after removing dots and spaces from both
            // sides, so "12.345 67" contains "34567".
            if (currentvalue.Replace(".", "").Replace(" ", "").Contains(checkvalue.Replace(".", "").Replace(" ", "")))
            {
                return true;
            }

            return false;

        }

        /// <summary>
        /// checken of de naam overeenkomt met invoerregel van factuur
        /// </summary>
        public static bool CompanyNameInInvoiceLine(string invoiceline, string companyName)
        {
            if (!string.IsNullOrWhiteSpace(invoiceline) && !string.IsNullOrWhiteSpace(companyName))
            {
                // The anchored, escaped pattern makes this a whole-line equality test that ignores
                // case, so "Jansen B.V." matches the line "JANSEN B.V." but not "Jansen B.V.
                // Utrecht".
                Regex rx_SelectedRow = new Regex(string.Format("^{0}$", Regex.Escape(companyName)), RegexOptions.IgnoreCase);
                var found = rx_SelectedRow.Match(invoiceline);
                if (found.Success)
                {
                    return true;
                }
            }
            return false;
        }
        #endregion

        #region XML functions

        /// <summary>
        /// Returns the text of the first child with that name in namespace ns. XElement.Value joins
        /// the text of all nested descendants. A missing element or any exception gives an empty
        /// string.
        /// </summary>
        public static string GetXElementValueOrEmptyString(System.Xml.Linq.XElement pElement, string pstrElementName, XNamespace ns)
        {
            string strRetVal = string.Empty;
            try
            {
                XElement ele = pElement.Element(ns + pstrElementName);
                if (ele != null)
                {
                    strRetVal = ele.Value;
                }
            }
            catch (Exception ex)
            {
            }
            return strRetVal;
        }

        /// <summary>
        /// Commas are turned into dots and the value is read with the invariant culture, so both
        /// "12.50" and "12,50" give 12.5 whatever the current culture is. A missing
        /// element, or any conversion failure, returns 0, which cannot be told apart from a real
        /// zero.
        /// </summary>
        public static decimal GetXElementValueOrEmptyDecimal(System.Xml.Linq.XElement pElement, string pstrElementName, XNamespace ns)
        {
           
            decimal dctRetVal = 0;
            try
            {
                XElement ele = pElement.Element(ns + pstrElementName);
                if (ele != null)
                {
                    // Every comma becomes a dot before parsing, so a value with both separators,
                    // such as "1.234,56", becomes "1.234.56", fails to convert and returns 0.
                    dctRetVal = Convert.ToDecimal(ele.Value.Replace(",", "."), CultureInfo.InvariantCulture);
                }
            }
            catch (Exception ex)
            {
            }
            return dctRetVal;
        }
        #endregion

    }
}
