/*
 * Finds the VAT breakdown, a journal reference, VAT and creditor redirects and an invoice number
 * for one invoice, working through static state of the Analyze class. DecimalListContainsVATTotal
 * records into matchlist each candidate VAT total that occurs in FoundDecimalsList, and it also
 * updates the invoice. FindMultipleVAT later pairs those matches by the high and low tariff, and
 * AddNewFoundInvoiceRow appends rows to the shared FoundInvoiceVATRows list. The redirect methods
 * look up ScanDataRedirect records to replace the VAT number, creditor number or external customer
 * ID. CheckInvoiceRules picks an invoice number from the text lines by comparing words with a
 * stored invoice number style, and sets the static separator flags that
 * CheckInvoiceNumberFoundValid reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SELVINIA.Common;
using SELVINIA.Common.Interfaces;
using SELVINIA.Helpers;
using System.Data;
using System.Data.Odbc;
using DevExpress.Mvvm.POCO;

namespace SELVINIA.AnalyzePDF
{
    public static partial class Analyze
    {
        /// <summary>
        /// Splits the recorded VAT matches into high and low tariff lists and searches for a
        /// combination whose sum occurs in FoundDecimalsList, writing the matching rows to
        /// invoice.FoundInvoiceVATRows. Every return statement returns true, so the result tells
        /// the caller nothing; whether a breakdown was found shows only in the invoice rows.
        /// Matches whose tariff is neither InvoiceVATHigh nor InvoiceVATLow are ignored.
        /// </summary>
        private static bool FindMultipleVAT(ref Common.Model.Invoice invoice)
        {
            decimal DecimalTotal;
            bool FoundVATTotal;

            List<FoundVATMatches> matchlisthigh = new List<FoundVATMatches> { };
            List<FoundVATMatches> matchlistlow = new List<FoundVATMatches> { };
            // FoundInvoiceVATRows is static and AddNewFoundInvoiceRow appends to it, so it is
            // replaced before any row is added; otherwise rows from an earlier invoice would be
            // counted in the sums below.
            FoundInvoiceVATRows = new List<Common.Model.FoundInvoiceVATRow> { };

            // With more than 100 recorded matches the search is skipped and no rows are assigned
            // to the invoice; the nested loops below grow with the product of the high list, the
            // low list and the distinct amounts.
            if (matchlist.Count > 100)
            {
                return true;
            }
            // DecimalListContainsVATTotal adds one entry to matchlist for each VAT total it finds
            // in FoundDecimalsList.
            foreach (FoundVATMatches matches in matchlist)
            {
                if (matches.InvoiceVATTarriff == InvoiceVATHigh)
                {
                    matchlisthigh.Add(matches);
                }
                if (matches.InvoiceVATTarriff == InvoiceVATLow)
                {
                    matchlistlow.Add(matches);
                }
            }
            if (matchlisthigh.Count > 0)
            {
                // Both lists are walked from the largest net total down, so larger amounts are
                // tried first and the first pair that passes a test wins. First test, the full
                // gross sum of both tariffs: high 100 + 21 and low 50 + 3 give 174, and if 174 is
                // in FoundDecimalsList the two rows are stored.
                foreach (FoundVATMatches matcheshigh in matchlisthigh.OrderByDescending(x => x.InvoiceTotal))
                {
                    foreach (FoundVATMatches matcheslow in matchlistlow.OrderByDescending(z => z.InvoiceTotal))
                    {
                        DecimalTotal = matcheshigh.InvoiceTotal + matcheshigh.InvoiceVATTotal + matcheslow.InvoiceTotal  + matcheslow.InvoiceVATTotal;
                        if (FoundDecimalsList.Contains(DecimalTotal))
                        {
                            //found both 21 and 6, totals and vat fine, nothing else
                            AddNewFoundInvoiceRow(matcheshigh.InvoiceTotal, matcheshigh.InvoiceVATTarriff, matcheshigh.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                            AddNewFoundInvoiceRow(matcheslow.InvoiceTotal, matcheslow.InvoiceVATTarriff, matcheslow.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                            invoice.FoundInvoiceVATRows = FoundInvoiceVATRows;
                            FoundVATTotal = true;
                            return FoundVATTotal;
                        }
                        // Second test: the gross sum plus one more positive amount gives another
                        // amount in the list. With the example above and both 10 and 184 present,
                        // a third row of 10 with tariff 0 and VAT 0 is added.
                        foreach (var foundvattotal in FoundDecimalsList.Distinct())
                        {
                            //totals, 21% and 6% and another value, the vat total probably
                            if (foundvattotal > 0 && FoundDecimalsList.Contains(DecimalTotal + foundvattotal))
                            {
                                // These three rows are added before the total check below. If that
                                // check fails they are removed from FoundInvoiceVATRows and the
                                // loops go on.
                                AddNewFoundInvoiceRow(matcheshigh.InvoiceTotal, matcheshigh.InvoiceVATTarriff, matcheshigh.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                                AddNewFoundInvoiceRow(matcheslow.InvoiceTotal, matcheslow.InvoiceVATTarriff, matcheslow.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                                AddNewFoundInvoiceRow(foundvattotal, 0, 0, false, invoice.CreditorNumber, _kingdatabase);
                                invoice.FoundInvoiceVATRows = FoundInvoiceVATRows;

                                // The three-row result is accepted only when an invoice total text
                                // was found and the invoice total equals the sum of the rows. Each
                                // row counts as line total plus VAT because all of them were added
                                // with VATIncluded false.
                                if (blnFoundInvoiceTotalText)
                                {
                                    if (invoice.InvoiceTotal == invoice.FoundInvoiceVATRows.Sum(x => !x.VATIncluded ? x.InvoiceLineTotal + x.InvoiceVATTotal : x.InvoiceLineTotal))
                                    {
                                        invoice.InvoiceTotal = invoice.FoundInvoiceVATRows.Sum(x => !x.VATIncluded ? x.InvoiceLineTotal + x.InvoiceVATTotal : x.InvoiceLineTotal);
                                        FoundVATTotal = true;
                                        return FoundVATTotal;
                                    }
                                }
                                FoundInvoiceVATRows.RemoveRange(FoundInvoiceVATRows.Count - 3, 3);
                            }
                        }
                        // Third test, on net totals only: 100 + 50 = 150 must be in
                        // FoundDecimalsList.
                        DecimalTotal = matcheshigh.InvoiceTotal  + matcheslow.InvoiceTotal;
                        if (FoundDecimalsList.Contains(DecimalTotal))
                        {
                            //found both 21 and 6 totals, vat excluded
                            AddNewFoundInvoiceRow(matcheshigh.InvoiceTotal, matcheshigh.InvoiceVATTarriff, matcheshigh.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                            AddNewFoundInvoiceRow(matcheslow.InvoiceTotal, matcheslow.InvoiceVATTarriff, matcheslow.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                            invoice.FoundInvoiceVATRows = FoundInvoiceVATRows;
                            FoundVATTotal = true;
                            return FoundVATTotal;
                        }
                    }
                }
            }
            // Runs only when no high-tariff match exists. When high matches exist but no pair
            // above passed, this block is skipped and the method returns with FoundInvoiceVATRows
            // empty.
            if (matchlisthigh.Count == 0 && matchlistlow.Count > 0)
            {
                //since one of both vat's are not first found for some logical reason, let me look it in the foundvaltotals directly?! NO this would break the existing construction 
                decimal countedtotal = decimal.Zero;
                DecimalTotal = decimal.Zero;
                // DecimalTotal is a running gross sum over the low matches, largest first, and a
                // row is added each time the running sum is itself in FoundDecimalsList. For
                // example, matches 200 + 12 and 50 + 3 give the running sums 212 and then 265, and
                // each is tested in turn. countedtotal grows only by matches that pass a test.
                foreach (FoundVATMatches matcheslow in matchlistlow.OrderByDescending(z => z.InvoiceTotal))
                {
                    DecimalTotal = DecimalTotal + matcheslow.InvoiceTotal + matcheslow.InvoiceVATTotal;
                    if (FoundDecimalsList.Contains(DecimalTotal))
                    {
                        countedtotal = countedtotal + matcheslow.InvoiceTotal + matcheslow.InvoiceVATTotal;

                        AddNewFoundInvoiceRow(matcheslow.InvoiceTotal, matcheslow.InvoiceVATTarriff, matcheslow.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                        invoice.FoundInvoiceVATRows = FoundInvoiceVATRows;
                    }
                    // A match also counts when its net total and its VAT total both appear
                    // separately. A match that passes both tests adds two rows and is counted
                    // twice in countedtotal.
                    if (FoundDecimalsList.Contains(matcheslow.InvoiceTotal) && FoundDecimalsList.Contains(matcheslow.InvoiceVATTotal))
                    {
                        countedtotal = countedtotal + matcheslow.InvoiceTotal + matcheslow.InvoiceVATTotal;

                        AddNewFoundInvoiceRow(matcheslow.InvoiceTotal, matcheslow.InvoiceVATTarriff, matcheslow.InvoiceVATTotal, false, invoice.CreditorNumber, _kingdatabase);
                        invoice.FoundInvoiceVATRows = FoundInvoiceVATRows;
                    }

                }
                // Each positive amount that gives another listed amount when added to countedtotal
                // is stored as an extra row with tariff 0, like the third row in the pair search.
                foreach (var foundvattotal in (FoundDecimalsList.Where(n => n > 0)))
                {
                    if (FoundDecimalsList.Contains(countedtotal + foundvattotal))
                    {
                        AddNewFoundInvoiceRow(foundvattotal, 0, 0, false, invoice.CreditorNumber, _kingdatabase);
                        invoice.FoundInvoiceVATRows = FoundInvoiceVATRows;
                    }
                }

                // The low-only result is kept only when the rows add up to the invoice total;
                // otherwise the invoice gets null rather than a partial breakdown. If no row was
                // added the sum is 0, so a nonzero invoice total also ends with null.
                if (invoice.InvoiceTotal != FoundInvoiceVATRows.Sum(x => !x.VATIncluded ? x.InvoiceLineTotal + x.InvoiceVATTotal : x.InvoiceLineTotal))
                {
                    invoice.FoundInvoiceVATRows = null;
                }
            }
            return true;
        }
        /// <summary>
        /// Builds one VAT row and appends it to the static FoundInvoiceVATRows list, so callers
        /// must reset that list before a new search and assign it to the invoice themselves. The
        /// King VAT code comes from a database lookup by tariff, creditor and the configured
        /// none-VAT setting, with hyphens removed.
        /// </summary>
        private static void AddNewFoundInvoiceRow(decimal? invoicelinetotal, decimal invoicevattarriff, decimal invoicevattotal, bool vatincluded, string creditornumber, IKingDatabase _kingdatabase)
        {
            Common.Model.FoundInvoiceVATRow newvatrow = new Common.Model.FoundInvoiceVATRow()
            {
                InvoiceLineTotal = invoicelinetotal,
                InvoiceVATTarriff = invoicevattarriff,
                InvoiceVATTotal = invoicevattotal,
                KingVATCode = _kingdatabase.GetKingVATCodeRow(invoicevattarriff, creditornumber, Convert.ToBoolean(Common.Singletons.KingConfigSingleton.Instance.NoneVATCompany)).Replace("-", ""),
                VATIncluded = vatincluded
            };
            FoundInvoiceVATRows.Add(newvatrow);
        }
        /// <summary>
        /// Tests whether a candidate VAT total occurs in FoundDecimalsList. On a hit it records the
        /// candidate in matchlist for FindMultipleVAT and returns true; otherwise it changes
        /// nothing and returns false. A zero VAT total never counts. The static vatfound flag
        /// carries over between calls: the hit seen while it is false is always taken, and later
        /// hits replace it only when they are larger for positive totals or more negative for
        /// negative ones.
        /// </summary>
        private static bool DecimalListContainsVATTotal(ref Common.Model.Invoice invoice, decimal invoicetotal, decimal vattarriff, decimal vattotal, string kingvatcode, bool DoNotOverWriteInvoiceTotal)
        {
            if (vattotal != 0 && FoundDecimalsList.Contains(vattotal))
            {
                // Negative totals run the comparison the other way. After -100, a hit of -250
                // replaces it because -250 < -100, but a hit of -50 does not.
                if (invoicetotal < 0)
                {
                    if (vatfound ? invoicetotal < invoice.InvoiceTotal : true)
                    {
                        if (!DoNotOverWriteInvoiceTotal)
                        {
                            invoice.KingVATCode = kingvatcode;
                            invoice.InvoiceVATTarriff = vattarriff;
                            invoice.InvoiceTotal = invoicetotal;
                            invoice.InvoiceVATTotal = vattotal;
                        }
                        vatfound = true;
                    }
                    // By this point vatfound is always true, so this is a plain equality test. It
                    // sets the VAT code, tariff and VAT total whenever the candidate total equals
                    // the current invoice total, even when DoNotOverWriteInvoiceTotal kept the
                    // total unchanged.
                    if (vatfound ? invoicetotal == invoice.InvoiceTotal : true)
                    {
                        invoice.KingVATCode = kingvatcode;
                        invoice.InvoiceVATTarriff = vattarriff;
                        invoice.InvoiceVATTotal = vattotal;
                        vatfound = true;
                    }
                }
                else
                {
                    // After a stored total of 100, a hit of 250 replaces it and a hit of 80 does
                    // not. With DoNotOverWriteInvoiceTotal set, the invoice is left as it is, but
                    // vatfound still becomes true.
                    if (vatfound ? invoicetotal > invoice.InvoiceTotal : true)
                    {
                        if (!DoNotOverWriteInvoiceTotal)
                        {
                            invoice.InvoiceTotal = invoicetotal;
                            invoice.KingVATCode = kingvatcode;
                            invoice.InvoiceVATTarriff = vattarriff;
                            invoice.InvoiceVATTotal = vattotal;
                        }
                        vatfound = true;
                    }
                    if (vatfound ? invoicetotal == invoice.InvoiceTotal : true)
                    {
                        invoice.KingVATCode = kingvatcode;
                        invoice.InvoiceVATTarriff = vattarriff;
                        invoice.InvoiceVATTotal = vattotal;
                        vatfound = true;
                    }
                }
                // Every hit is recorded, including ones that did not change the invoice, so
                // FindMultipleVAT can combine smaller tariff amounts as well.
                FoundVATMatches matchvat = new FoundVATMatches()
                {
                    InvoiceVATTarriff = vattarriff,
                    InvoiceVATTotal = vattotal,
                    InvoiceTotal = invoicetotal
                };
                matchlist.Add(matchvat);
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Ascending comparison with the shape of Comparison&lt;decimal&gt;, for use with
        /// List&lt;decimal&gt;.Sort.
        /// </summary>
        private static int sortDecimals(decimal x, decimal y)
        {
            return x.CompareTo(y);
        }
 
        /// <summary>
        /// Sets the journal row reference number when any journal row's reference appears as a
        /// whole word in any text line. The loops do not stop at a hit, so when several references
        /// match, the last matching journal row in JournalRowCollection wins.
        /// </summary>
        private static void FindReferenceNumber(ref Common.Model.Invoice invoice)
        {
            foreach (Common.Model.JournalRow journalrow in JournalRowCollection)
            {
                if (!string.IsNullOrEmpty(journalrow.reference))
                {
                    foreach (string splitline in SplitInvoiceLines)
                    {
                        // The \b word boundaries stop a reference such as 123 from matching inside
                        // 41234. The reference text is escaped before it is used in the pattern.
                        Regex r = new Regex( string.Format( @"\b{0}\b",  Regex.Escape(journalrow.reference) ) );
                        Match m = r.Match(splitline);
                         
                        if (m.Success)
                        {
                            invoice.JournalrowReferenceNumber = journalrow.reference;
                        }
                    }
                }
            }
        }

        private static void GetMissingVATIfRegExDidNotFind(ref Common.Model.Invoice invoice)
        {
            // Fetches the redirect candidates for this administration by own VAT ID; a null result
            // leaves the invoice unchanged.
            List<Common.Model.ScanDataRedirect> missingvatlist = Common.Model.ScanDataRedirect.GetMissingVATIfRegExDidNotFind(KingConfiguration.OwnVATID, KingConfiguration.AdministratieCode);
            if (missingvatlist != null)
            {
                foreach (Common.Model.ScanDataRedirect scd in missingvatlist)
                {
                    // The text lines are joined with spaces, so each NewVAT value is searched in
                    // the whole text at once. The first candidate found, in list order, sets both
                    // the VAT number and the creditor number and ends the search.
                    if (string.Join(" ", SplitInvoiceLines).Contains(scd.NewVAT))
                    {
                        invoice.VATNumber = scd.NewVAT;
                        invoice.CreditorNumber = scd.CreditorNumber;
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// Replaces the invoice VAT number and creditor number with a stored redirect for the
        /// current VAT number. A lookup exception is logged when error logging is on and leaves the
        /// invoice unchanged.
        /// </summary>
        private static void CheckVATRedirect(ref Common.Model.Invoice invoice)
        {
            Common.Model.ScanDataRedirect scandataredirect;
            try
            {
                scandataredirect = Common.Model.ScanDataRedirect.CheckVATRedirect(invoice.VATNumber, KingConfiguration.AdministratieCode);
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                {
                    _logger.Error("CheckVATRedirect", ex);
                }
                return;
            }
            // Both values must be non-blank; a redirect that has only one of them is ignored.
            if (!string.IsNullOrWhiteSpace(scandataredirect.NewVAT) & !string.IsNullOrWhiteSpace(scandataredirect.CreditorNumber))
            {
                invoice.VATNumber = scandataredirect.NewVAT;
                // VATNumber is already replaced before this assignment, so it stays replaced when
                // the creditor assignment throws an OdbcException.
                try
                {
                    invoice.CreditorNumber = scandataredirect.CreditorNumber;
                }
                catch (OdbcException)
                {
                    //creditornumber was not valid, saving invoice will fail
                }
            }
        }
        /// <summary>
        /// Returns the redirected external customer ID for a creditor. It returns an empty string
        /// when the creditor is blank, is one of the configured miscellaneous creditors, the lookup
        /// throws, or the stored ID is blank or "0", so callers can treat an empty string as no
        /// redirect.
        /// </summary>
        public static string CheckExternalIDRedirect(string CreditorNumber, string AdministratieCode)
        {
            if (string.IsNullOrWhiteSpace(CreditorNumber))
            {
                return "";
            }
            // If KingConfiguration is null, the null-conditional access compares against null,
            // which never equals the non-blank creditor checked above.
            if (CreditorNumber == KingConfiguration?.SetMiscCreditor || CreditorNumber == KingConfiguration?.DefaultMiscCreditorSalesInvoice)
            {
                return "";
            }
            else
            {
                Common.Model.ScanDataRedirect scandataredirect;
                try
                {
                    scandataredirect = Common.Model.ScanDataRedirect.CheckExternalIDRedirect(CreditorNumber, AdministratieCode);
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("CheckExternalIDRedirect", ex);
                    }
                    return "";
                }
                if (!string.IsNullOrWhiteSpace(scandataredirect.NewExternalCustomerID) && scandataredirect.NewExternalCustomerID != "0")
                {
                    return scandataredirect.NewExternalCustomerID;
                }
                else
                {
                    return "";
                }
            }
        }
 
        /// <summary>
        /// Searches the text lines for the invoice number that best fits the redirect's
        /// InvoiceNumberStyle; in the prefix and numeric modes this is the same-length word closest
        /// to the style value from above. It returns an empty string for a blank or miscellaneous
        /// creditor, when no style is set, or when the invoice already has a fitting number. Any
        /// exception is swallowed by the outer catch, which returns the best candidate found so
        /// far.
        /// </summary>
        public static string CheckInvoiceRules(Common.Model.Invoice invoice, string[] SplitInvoiceLines, string OwnVATID, Common.Model.ScanDataRedirect scandataredirect)
        {
            string FoundInvoiceID = "";
            try
            {
                if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                {
                    return "";
                }
                if (invoice.CreditorNumber == KingConfiguration?.SetMiscCreditor || invoice.CreditorNumber == KingConfiguration?.DefaultMiscCreditorSalesInvoice)
                {
                    return "";
                }
                else
                {
                    string InvoiceNumberPattern = null;
                    if (scandataredirect != null && !string.IsNullOrWhiteSpace(scandataredirect.InvoiceNumberStyle))
                    {
                        InvoiceNumberPattern = scandataredirect.InvoiceNumberStyle;
                    }
                    //no more checking needed when the invoice number already fits the pattern
                    if (invoice?.ExternalInvoiceID?.Length == InvoiceNumberPattern?.Length && Convert.ToDouble(invoice.ExternalInvoiceID) >= Convert.ToDouble(InvoiceNumberPattern))
                    {
                        return "";
                    }
                    // The separator flags are static, so they are cleared on every call; a style
                    // without a given separator must not inherit it from an earlier invoice.
                    InvoiceNumberContainsDot = false;
                    InvoiceNumberContainsComma = false;
                    InvoiceNumberContainsMinus = false;
                    InvoiceNumberContainsEuro = false;
                    InvoiceNumberContainsSlash = false;
                    InvoiceNumberContainsBackSlash = false;
                    InvoiceNumberContainsPlus = false;

                    string Prefix = null;
                    if (InvoiceNumberPattern != null)
                    {
                        if (InvoiceNumberPattern.Contains("."))
                        {
                            InvoiceNumberContainsDot = true;
                        }
                        if (InvoiceNumberPattern.Contains(","))
                        {
                            InvoiceNumberContainsComma = true;
                        }
                        if (InvoiceNumberPattern.Contains("-"))
                        {
                            InvoiceNumberContainsMinus = true;
                        }
                        if (InvoiceNumberPattern.Contains("€"))
                        {
                            InvoiceNumberContainsEuro = true;
                        }
                        if (InvoiceNumberPattern.Contains("/"))
                        {
                            InvoiceNumberContainsSlash = true;
                        }
                        if (InvoiceNumberPattern.Contains("\\"))
                        {
                            InvoiceNumberContainsBackSlash = true;
                        }
                        if (InvoiceNumberPattern.Contains("+"))
                        {
                            InvoiceNumberContainsPlus = true;
                        }

                        // Prefix collects the leading characters up to the first one that
                        // IsNumeric accepts. Style INV1000 gives Prefix INV. A style that starts
                        // with a digit leaves Prefix null and selects the numeric mode below.
                        foreach (char checkchar in InvoiceNumberPattern)
                        {
                            if (Microsoft.VisualBasic.Information.IsNumeric(checkchar))
                            {
                                break;
                            }
                            else
                            {
                                Prefix = Prefix + checkchar.ToString();
                            }
                        }

                        // A style containing a space is matched word by word. The result comes
                        // from the last line that yields a non-blank match, with no numeric
                        // comparison.
                        if (InvoiceNumberPattern.Contains(" "))
                        {
                            foreach (string line in SplitInvoiceLines)
                            {
                                string[] inspectionpatternspaces = InvoiceNumberPattern.Split(Convert.ToChar(" "));
                                string[] linepattern = line.Split(Convert.ToChar(" "));
                                string matchfound = InvoiceNumberMatchWithSpaces(inspectionpatternspaces, linepattern);
                                if (!string.IsNullOrWhiteSpace(matchfound))
                                {
                                    FoundInvoiceID = matchfound;
                                }
                            }
                        }
                        else if (Prefix != null)
                        {
                            // Prefix mode. A word qualifies when it starts with the prefix, has
                            // the style's length and a numeric remainder at or above the style's
                            // remainder. It must also not be part of the customer ID, the supplier
                            // VAT number or the own VAT ID, and it must pass the separator check.
                            foreach (string line in SplitInvoiceLines)
                            {
                                string cleanupline = line?.Trim(new char[] { ' ', '*', '.', ':' });
                                if (cleanupline.Contains(Prefix))
                                {
                                    string[] SplitStringsInLine = cleanupline.Split(Convert.ToChar(" "));
                                    for (int i = 0; i <= SplitStringsInLine.Count() - 1; i++)
                                    {
                                        if (SplitStringsInLine[i].StartsWith(Prefix)
                                            && SplitStringsInLine[i].Length == InvoiceNumberPattern.Length
                                            && Microsoft.VisualBasic.Information.IsNumeric(SplitStringsInLine[i].Replace(Prefix, ""))
                                            && Convert.ToDecimal(SplitStringsInLine[i].Replace(Prefix, "")) >= Convert.ToDecimal(InvoiceNumberPattern.Replace(Prefix, ""))
                                            && !invoice.ExternalCustomerID.Contains(SplitStringsInLine[i])
                                            && !invoice.VATNumber.Contains(SplitStringsInLine[i])
                                            && !OwnVATID.Replace(".", "").Replace(" ", "").Contains(SplitStringsInLine[i].Replace(".", "").Replace(" ", ""))
                                            && CheckInvoiceNumberFoundValid(SplitStringsInLine[i]))
                                        {
                                            string targetnumber = InvoiceNumberPattern.Replace(Prefix, "");
                                            string comparenumber = SplitStringsInLine[i].Replace(Prefix, "");

                                            // The first qualifying word is kept. A later one
                                            // replaces it when the kept one lies below the style
                                            // value, or when the new one lies above the style
                                            // value and closer to it. With style INV1000, words
                                            // INV1500 and then INV1020 leave INV1020, since 20 <
                                            // 500.
                                            if (string.IsNullOrWhiteSpace(FoundInvoiceID))
                                            {
                                                FoundInvoiceID = SplitStringsInLine[i];
                                            }
                                            else if ((Convert.ToDouble(FoundInvoiceID.Replace(Prefix, "")) - Convert.ToDouble(targetnumber)) < 0
                                                || ((Convert.ToDouble(comparenumber) - Convert.ToDouble(targetnumber)) > 0
                                                    && (Convert.ToDouble(comparenumber) - Convert.ToDouble(targetnumber)) < (Convert.ToDouble(FoundInvoiceID.Replace(Prefix, "")) - Convert.ToDouble(targetnumber))))
                                            {
                                                FoundInvoiceID = SplitStringsInLine[i];
                                            }
                                        }

                                    }
                                }
                            }
                        }
                        else
                        {
                            // Numeric mode, for styles that start with a digit. Each word of each
                            // line is trimmed of spaces, asterisks, dots and colons before it is
                            // tested.
                            foreach (string line in SplitInvoiceLines)
                            {
                                string[] inspectionlinepattern = line.Split(Convert.ToChar(" "));

                                for (int j = 0; j <= inspectionlinepattern.Length - 1; j++)
                                {
                                    //remove double '0' from number before checking
                                    string cleanupinspectionpattern = inspectionlinepattern[j]?.Trim(new char[] { ' ', '*', '.', ':' });
                                    try
                                    {
                                        // ints could contain a '0' in front
                                        if (Microsoft.VisualBasic.Information.IsNumeric(cleanupinspectionpattern))
                                        {
                                            // A nonzero parsed value replaces the text, which
                                            // strips leading zeros: 000512 becomes 512. The style
                                            // is normalised the same way below, so both sides
                                            // compare as plain numbers.
                                            long numb = cleanupinspectionpattern.ToLongOrDefault();
                                            if (numb != 0) { cleanupinspectionpattern = numb.ToString(); }
                                        }
                                    }
                                    catch
                                    {

                                    }

                                    string cleanuppattern = InvoiceNumberPattern;
                                    try
                                    {
                                        if (Microsoft.VisualBasic.Information.IsNumeric(InvoiceNumberPattern))
                                        {
                                            long numb = InvoiceNumberPattern.ToLongOrDefault();
                                            if (numb != 0) { cleanuppattern = numb.ToString(); }
                                        }
                                    }
                                    catch
                                    {
                                    }

                                    // When the style contains any separator, the word is compared
                                    // with its separators removed, so 12-345 is tested as 12345.
                                    if (InvoiceNumberContainsDot | InvoiceNumberContainsComma | InvoiceNumberContainsMinus | InvoiceNumberContainsEuro | InvoiceNumberContainsSlash | InvoiceNumberContainsBackSlash | InvoiceNumberContainsPlus)
                                    {
                                        string allignpattern = inspectionlinepattern[j].Replace("-", "").Replace("+", "").Replace(".", "").Replace(",", "").Replace("€", "").Replace("/", "").Replace("\\", "");
                                        try
                                        {
                                            if (Microsoft.VisualBasic.Information.IsNumeric(allignpattern))
                                            {
                                                long numb = allignpattern.ToLongOrDefault();
                                                if (numb != 0) { cleanupinspectionpattern = numb.ToString(); }
                                            }
                                        }
                                        catch
                                        {
                                        }
                                    }




                                        try
                                        {
                                            // The length test compares the trimmed original word,
                                            // with its leading zeros and separators still in
                                            // place, with the raw style length. Style 000500 and
                                            // word 000512 both have six characters, and 512 >= 500
                                            // makes the word a candidate. The TryParse results are
                                            // not checked, so a failed parse leaves 0.
                                            if (Microsoft.VisualBasic.Information.IsNumeric(cleanupinspectionpattern) && (inspectionlinepattern?[j]?.Trim(new char[] { ' ', '*', '.', ':' })?.Length == InvoiceNumberPattern.Length))
                                            {
                                                decimal instring;
                                                decimal.TryParse(cleanupinspectionpattern, out instring);
                                                decimal patternnumber;
                                                decimal.TryParse(cleanuppattern, out patternnumber);



                                                if (instring >= patternnumber //string contains only numeric values, and length equals length of invoice number pattern, must be our number
                                                    && !invoice.ExternalCustomerID.Contains(cleanupinspectionpattern)
                                                    && !invoice.VATNumber.Contains(cleanupinspectionpattern)
                                                    && !OwnVATID.Replace(".", "").Replace(" ", "").Contains(inspectionlinepattern[j].Replace(".", "").Replace(" ", ""))
                                                    && CheckInvoiceNumberFoundValid(inspectionlinepattern[j])

                                                    )
                                                {
                                                    // As in prefix mode, the first candidate is stored.
                                                    // A later one replaces it when its distance above
                                                    // the style value is smaller than the stored one's,
                                                    // and a conversion failure leaves the stored
                                                    // candidate unchanged.
                                                    if (string.IsNullOrWhiteSpace(FoundInvoiceID))
                                                    {
                                                        FoundInvoiceID = inspectionlinepattern[j]?.Trim(new char[] { ' ', '*', '.', ':' });
                                                    }

                                                    try
                                                    {
                                                        string cleanupfounddinvnum = FoundInvoiceID?.Trim(new char[] { ' ', '*', '.', ':' });
                                                        string cleanupinvnumberpattern = InvoiceNumberPattern;
                                                        if (InvoiceNumberContainsDot | InvoiceNumberContainsComma | InvoiceNumberContainsMinus | InvoiceNumberContainsEuro | InvoiceNumberContainsSlash | InvoiceNumberContainsBackSlash | InvoiceNumberContainsPlus)
                                                        {
                                                            cleanupinvnumberpattern = InvoiceNumberPattern.Replace("-", "").Replace(".", "").Replace(",", "").Replace("€", "").Replace("/", "").Replace("\\", "");
                                                            cleanupfounddinvnum = FoundInvoiceID.Replace("-", "").Replace(".", "").Replace(",", "").Replace("€", "").Replace("/", "").Replace("\\", "");
                                                        }
                                                        if (((Convert.ToDouble(cleanupinspectionpattern) - Convert.ToDouble(cleanupinvnumberpattern)) >= 0)
                                                            && ((Convert.ToDouble(cleanupinspectionpattern) - Convert.ToDouble(cleanupinvnumberpattern)) < (Convert.ToDouble(cleanupfounddinvnum) - Convert.ToDouble(cleanupinvnumberpattern))))
                                                        {
                                                            FoundInvoiceID = inspectionlinepattern[j]?.Trim(new char[] { ' ', '*', '.', ':' });
                                                        }
                                                    }
                                                    catch
                                                    {
                                                    }
                                                }
                                            }
                                        }
                                        catch
                                        {
                                        }
                                    } 
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return FoundInvoiceID;
        }

        /// <summary>
        /// Returns the words of a line starting at the last occurrence of the style's first word,
        /// joined by single spaces. It takes as many words as the style has, or fewer at the end of
        /// the line, and returns an empty string when the first word never occurs. Style NR 12 34
        /// and line Ref NR 55 66 x give NR 55 66.
        /// </summary>
        private static string InvoiceNumberMatchWithSpaces(string[] original, string[] line)
        {
            string retval = "";
            int lastcount = original.Count();
            for (int i = 0; i <= line.Count() -1; i++)
            {
                if (line[i] == original[0])
                {
                    retval = line[i];
                    for (int j = i + 1; j < i + lastcount && j < line.Length; j++)
                    {
                        retval = retval + " " + line[j];
                    }
                }
            }
            return retval;
        }
        /// <summary>
        /// Rejects a candidate that contains a separator the style lacks and accepts one that
        /// contains a separator the style has. Separators absent from the candidate change nothing,
        /// so a candidate with none passes. Each later check overwrites the earlier result, so the
        /// last separator present, in the order . , - € / \ +, decides. With only - in the style,
        /// 12-3.4 is first rejected for the dot and then accepted for the minus. The flags must be
        /// set by CheckInvoiceRules first.
        /// </summary>
        private static bool CheckInvoiceNumberFoundValid(string FoundInvoiceNumber)
        {
            bool returnval = true;

            if (InvoiceNumberContainsDot && FoundInvoiceNumber.Contains("."))
            {
                returnval = true;
            }
            else if (!InvoiceNumberContainsDot && FoundInvoiceNumber.Contains("."))
            {
                returnval = false;
            }

            if (InvoiceNumberContainsComma && FoundInvoiceNumber.Contains(","))
            {
                returnval = true;
            }
            else if (!InvoiceNumberContainsComma && FoundInvoiceNumber.Contains(","))
            {
                returnval = false;
            }

            if (InvoiceNumberContainsMinus && FoundInvoiceNumber.Contains("-"))
            {
                returnval = true;
            }
            else if (!InvoiceNumberContainsMinus && FoundInvoiceNumber.Contains("-"))
            {
                returnval = false;
            }

            if (InvoiceNumberContainsEuro && FoundInvoiceNumber.Contains("€"))
            {
                returnval = true;
            }
            else if (!InvoiceNumberContainsEuro && FoundInvoiceNumber.Contains("€"))
            {
                returnval = false;
            }

            if (InvoiceNumberContainsSlash && FoundInvoiceNumber.Contains("/"))
            {
                returnval = true;
            }
            else if (!InvoiceNumberContainsSlash && FoundInvoiceNumber.Contains("/"))
            {
                returnval = false;
            }

            if (InvoiceNumberContainsBackSlash && FoundInvoiceNumber.Contains("\\"))
            {
                returnval = true;
            }
            else if (!InvoiceNumberContainsBackSlash && FoundInvoiceNumber.Contains("\\"))
            {
                returnval = false;
            }

            if (InvoiceNumberContainsPlus && FoundInvoiceNumber.Contains("+"))
            {
                returnval = true;
            }
            else if (!InvoiceNumberContainsPlus && FoundInvoiceNumber.Contains("+"))
            {
                returnval = false;
            }
            return returnval;
        }
    }
}
