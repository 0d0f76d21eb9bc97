/*
 * Pulls fields out of the text lines of an invoice: the supplier's invoice number, the customer
 * number, the total, the invoice date and, at the end, the VAT split. Each finder scans a string
 * array of lines, arms a class-level flag when a label regex matches, and takes candidates from
 * that line or from the few lines after it, writing them into the Invoice passed by ref.
 * FindInvoiceTotal and FindAllDecimalsAndAddToList fill the shared FoundDecimalsList, and
 * FindVATInDecimalsList then sorts it and hands it to the VAT-code matching. Each ID finder
 * rejects values already stored in the other ID field, so the result depends on which finder runs
 * first.
 */
using SELVINIA.Common;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using static SELVINIA.Enums.Enums;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace SELVINIA.AnalyzePDF
{
    public static partial class Analyze
    {
        /// <summary>
        /// Returns a line index rather than a value. When ReturnLineCountInstead is true, the
        /// invoice is left untouched and the zero-based index of the first line holding an
        /// acceptable candidate is returned. When no line holds one, the count of all lines is
        /// returned. In normal mode the candidate is stored in ExternalInvoiceID, the remaining
        /// lines are only counted, and the return value is always the number of lines.
        /// </summary>
        static int FindExternalInvoiceID(ref Invoice invoice, string[] SplitInvoiceLines, bool ReturnLineCountInstead)
        {
            // The flag is class-level, so it is cleared here to stop a label seen in an earlier
            // call from arming this scan.
            blnInvoiceNumber = false;
            // The window spans the label line and up to five later lines. The label line sets
            // currentline to 0, the test 0 <= 5 passes and it becomes 1, and the five following
            // lines bring it to 6, where the test fails.
            var maxlines = 5;
            var currentline = 0;
            int linecount = 0;
            foreach (var line in SplitInvoiceLines)
            {
                var match_invoicenumbertext = regex_invoicenumbertext.Match(line);
                // Each label is also tested against the line with spaces removed, so a label whose
                // letters were extracted with spaces between them is still found.
                var match_invoicenumbertextnospaces = regex_invoicenumbertext.Match(line.Replace(" ", ""));
                var match_excludeordernumbertext = regex_excludeordernumbertext_forinvoicenumber.Match(line);
                var match_excludeordernumbertextnospaces = regex_excludeordernumbertext_forinvoicenumber.Match(line.Replace(" ", ""));
                var match_DebiteurNummerTekst = regex_customernumbertext.Match(line);
                var match_DebiteurNummerTekstNoSpaces = regex_customernumbertext.Match(line.Replace(" ", ""));

                // In count mode, a line that matches the exclusion pattern and carries no
                // invoice-number label is counted and skipped. A customer-number match alone does
                // not skip the line, because the inner test needs an exclusion match.
                if (ReturnLineCountInstead)
                {
                    if (!match_invoicenumbertext.Success && !match_invoicenumbertextnospaces.Success && (match_excludeordernumbertext.Success || match_excludeordernumbertextnospaces.Success || match_DebiteurNummerTekst.Success || match_DebiteurNummerTekstNoSpaces.Success))
                    {
                        if (match_excludeordernumbertext.Success || match_excludeordernumbertextnospaces.Success)
                        {
                            linecount = linecount + 1;
                            continue;
                        }
                    }
                }
                else
                {
                    // In normal mode, once a number is stored, every later line is only counted.
                    if (invoice.ExternalInvoiceID != "")
                    {
                        linecount = linecount + 1;
                        continue;
                    }
                }

                // A line is examined if it has an invoice-number label or no exclusion match, so a
                // line with both a label and an exclusion match is still taken.
                if (match_invoicenumbertext.Success || match_invoicenumbertextnospaces.Success
                    || (!match_excludeordernumbertext.Success && !match_excludeordernumbertextnospaces.Success))
                {
                    if (invoice.ExternalInvoiceID == "")
                    {
                        if (match_invoicenumbertext.Success || match_invoicenumbertextnospaces.Success)
                        {
                            // A label on a line that also mentions a chamber-of-commerce number,
                            // VAT, phone or debtor number does not arm the search. These are
                            // substring tests on the lowercased line, so "bel" also matches inside
                            // a longer word such as "tabel".
                            if (!line.ToLower().Contains("kvk") && !line.ToLower().Contains("lid") && !line.ToLower().Contains("k.v.k")
                                && !line.ToLower().Contains("btw") && !line.ToLower().Contains("bel") && !line.ToLower().Contains("debiteurnummer")
                                && !line.ToLower().Contains("debiteurennummer"))
                            {
                                blnInvoiceNumber = true;
                                currentline = 0;
                            }
                        }

                        // The same word filter applies to every candidate line. A filtered line
                        // yields nothing, and because currentline is only advanced inside this
                        // block, it also does not use up a place in the window.
                        if (!line.ToLower().Contains("kvk") && !line.ToLower().Contains("k.v.k") && !line.ToLower().Contains("lid") && !line.ToLower().Contains("btw")
                            && !line.ToLower().Contains("bel") && !line.ToLower().Contains("debiteurnummer")
                                && !line.ToLower().Contains("debiteurennummer"))
                        {
                            string invoicenumbertext = "";
                            // A line inside the window is taken whole as candidate text. On a
                            // label line, the text after the label replaces it below.
                            if (blnInvoiceNumber && currentline <= maxlines)
                            {
                                invoicenumbertext = line;
                                currentline++;
                            }

                            if (match_invoicenumbertext.Success)
                            {
                                // Splitting on the matched label keeps only the text after its
                                // first occurrence, so on a line such as "X 12345" with label "X",
                                // the candidate text is " 12345". Text after a second occurrence
                                // of the label is dropped.
                                var invoicetext = line.Split(new string[] { match_invoicenumbertext.Value }, StringSplitOptions.None);
                                if (invoicetext.Count() > 1)
                                {
                                    invoicenumbertext = invoicetext[1];
                                }
                                else
                                {
                                    invoicenumbertext = invoicetext[0];
                                }
                            }
                            else if (match_invoicenumbertextnospaces.Success)
                            {
                                // This label value was found in the space-stripped line, so it may
                                // not occur in the original line. In that case the split returns
                                // the whole line as the only element.
                                var invoicetext = line.Split(new string[] { match_invoicenumbertextnospaces.Value }, StringSplitOptions.None);
                                if (invoicetext.Count() > 1)
                                {
                                    invoicenumbertext = invoicetext[1];
                                }
                                else
                                {
                                    invoicenumbertext = invoicetext[0];
                                }
                            }
                            if (!match_invoicenumbertext.Success && match_invoicenumbertextnospaces.Success)
                            {
                                // For the space-stripped case, the candidate text is stripped of
                                // spaces and the label is removed. A line "X Y 123" with label
                                // "XY" becomes "XY123" and then "123". Values spread over several
                                // tokens are therefore joined into one.
                                invoicenumbertext = invoicenumbertext.Replace(" ", "").Replace(match_invoicenumbertextnospaces.Value, "");
                            }

                            // Each space-separated token is tested on its own. The first token
                            // that passes every check below is taken, and later tokens fail
                            // because the flag has been cleared.
                            foreach (var text in invoicenumbertext.Split(Convert.ToChar(" ")))
                            {
                                // A token is accepted only when it ends in a digit, optionally
                                // with a short word-character prefix and separators such as "-",
                                // "/" or "#" between groups. For example, "INV-2023/0042" and
                                // "12345" both match.
                                Regex rx = new Regex(@"^\w{0,4}[#\+\-\.\/\\]{0,1}\d{0,10}[#\+\-\.\/\\]{0,1}\w{0,4}[#\+\-\.\/\\]{0,1}\d{0,4}[#\+\-\.\/\\]{0,1}[#\+\-\.\/\\]{0,1}\d{1,}$|^\d{4}\s{1}\d{4}\s{1}\d{4}\s{1}\d{4}$");
                                // Rejects tokens shaped like a numeric date, with day, month and
                                // year joined by "-", "," or ".".
                                Regex rx_NoDatesAllowed = new Regex(@"[0-9]{1,2}[-,.][0-9]{1,2}[-,.][0-9]{2,4}");

                                Match match = rx.Match(text);
                                if (match.Success)
                                {
                                    if (!string.IsNullOrWhiteSpace(match.Value.Replace("-", "").Replace(".", "")))
                                    {
                                        Match match_NoDates = rx_NoDatesAllowed.Match(match.Value);

                                        string CleanedFoundValue = CleanUpFoundString(match.Value);

                                        // A candidate must come from an armed window and must not
                                        // look like a date. It must not occur inside the stored
                                        // customer number or the configured own VAT ID, and it
                                        // must not parse as a DateTime. While ExternalCustomerID
                                        // is empty, the Contains test cannot reject a non-empty
                                        // value.
                                        if (blnInvoiceNumber && !match_NoDates.Success && !invoice.ExternalCustomerID.Contains(CleanedFoundValue)
                                            && !KingConfiguration.OwnVATID.Contains(CleanedFoundValue) && !DateTime.TryParse(CleanedFoundValue, out var invoicedate))
                                        {
                                            // Rejects the current year written alone and any value
                                            // with four or fewer characters once dashes are
                                            // removed, so "12-34" (four characters) is rejected
                                            // and "12-345" passes.
                                            if (CleanedFoundValue != DateTime.Now.Year.ToString() && (CleanedFoundValue.Replace("-", "").Length > 4))
                                            {
                                                bool blnContinue = false;
                                                // If CheckContains reports the candidate as part of
                                                // the VAT number, blnContinue blocks the second
                                                // store below, so nothing is stored. Otherwise the
                                                // value is stored here, and the second block stores
                                                // the same value again when it is not part of the
                                                // customer number.
                                                if (!CheckContains(invoice.VATNumber, CleanedFoundValue))
                                                {
                                                    if (ReturnLineCountInstead)
                                                    {
                                                        // Count mode stops at the first acceptable
                                                        // candidate. For example, a candidate on the fourth
                                                        // line returns 3, the number of lines counted before
                                                        // it.
                                                        return linecount;
                                                    }
                                                    invoice.ExternalInvoiceID = CleanedFoundValue;
                                                }
                                                else
                                                {
                                                    blnContinue = true;
                                                }

                                                if (!CheckContains(invoice.ExternalCustomerID, CleanedFoundValue))
                                                {
                                                    if (!blnContinue)
                                                    {
                                                        if (ReturnLineCountInstead)
                                                        {
                                                            return linecount;
                                                        }
                                                        invoice.ExternalInvoiceID = CleanedFoundValue;
                                                    }
                                                }
                                                // The flag is cleared whenever a candidate passes
                                                // the year and length test, even if the VAT-number
                                                // check rejected it. A new label line is then needed
                                                // to restart the search.
                                                blnInvoiceNumber = false;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                linecount = linecount + 1;
            }
            return linecount;
        }
        /// <summary>
        /// Works like FindExternalInvoiceID, with two differences: it uses the general exclusion
        /// regex, and it skips excluded lines entirely while still counting them. blnCustomerNumber
        /// is not cleared on entry, so it starts with whatever value it last held. The return value
        /// follows the same rules: a line index in count mode, otherwise the number of lines.
        /// </summary>
        static int FindExternalCustomerID(ref Invoice invoice, string[] SplitInvoiceLines, bool ReturnLineCountInstead)
        {
            var maxlines = 5;
            var currentline = 0;
            int linecount = 0;
            foreach (var line in SplitInvoiceLines)
            {
                var match_excludeordernumbertext = regex_excludeordernumbertext.Match(line);
                var match_excludeordernumbertextnospaces = regex_excludeordernumbertext.Match(line.Replace(" ", ""));

                if (!match_excludeordernumbertext.Success && !match_excludeordernumbertextnospaces.Success)
                {
                    var match_DebiteurNummerTekst = regex_customernumbertext.Match(line);
                    var match_DebiteurNummerTekstNoSpaces = regex_customernumbertext.Match(line.Replace(" ", ""));
                    // Taken as a whole, this condition is true whenever either customer-number
                    // label match succeeds, and that arms a window of the label line plus five
                    // lines.
                    if ((!match_excludeordernumbertext.Success && !match_excludeordernumbertextnospaces.Success) && (match_DebiteurNummerTekst.Success || match_DebiteurNummerTekstNoSpaces.Success)
                        || (match_DebiteurNummerTekst.Success || match_DebiteurNummerTekstNoSpaces.Success))
                    {
                        blnCustomerNumber = true;
                        currentline = 0;
                    }

                    // Lines containing "tel." or "details" yield no candidate and do not advance
                    // the window.
                    if (!line.ToLower().Contains("tel.") && !line.ToLower().Contains("details"))
                    {
                        string customernumberlinetext = "";
                        if (blnCustomerNumber && currentline <= maxlines)
                        {
                            customernumberlinetext = line;
                            currentline++;
                        }

                        if (match_DebiteurNummerTekst.Success)
                        {
                            var debiteurtekst = line.Split(new string[] { match_DebiteurNummerTekst.Value }, StringSplitOptions.None);
                            if (debiteurtekst.Count() > 1)
                            {
                                customernumberlinetext = debiteurtekst[1];
                            }
                            else
                            {
                                customernumberlinetext = debiteurtekst[0];
                            }
                        }
                        else if (match_DebiteurNummerTekstNoSpaces.Success)
                        {
                            var debiteurtekst = line.Split(new string[] { match_DebiteurNummerTekstNoSpaces.Value }, StringSplitOptions.None);
                            if (debiteurtekst.Count() > 1)
                            {
                                customernumberlinetext = debiteurtekst[1];
                            }
                            else
                            {
                                customernumberlinetext = debiteurtekst[0];
                            }
                        }

                        // The match is not anchored, so the first run in the text with at least
                        // four consecutive digits is found. It may have a prefix of word
                        // characters or slashes, and a dash or dot followed by more digits. For
                        // example, "Klantnr 4711-2" yields "4711-2".
                        Regex rx_DebiteurNummer = new Regex(@"[\w\/\\\-\.]{0,}[\d]{4,}[\-\.]{0,2}[\d]{0,}");
                        Regex rx_NoDatesAllowed = new Regex(@"[0-9]{1,2}[-,.][0-9]{1,2}[-,.][0-9]{2,4}");

                        Match match = rx_DebiteurNummer.Match(customernumberlinetext);
                        if (match.Success)
                        {
                            string CleanedFoundValue = CleanUpFoundString(match.Value);
                            // Unlike the invoice-number search, the date test here runs on the
                            // cleaned value.
                            Match match_NoDates = rx_NoDatesAllowed.Match(CleanedFoundValue);

                            // A value is accepted only when no customer number is stored yet and a
                            // window is armed. It must not look like a date, must differ from the
                            // stored invoice number, and must not be part of the VAT number or the
                            // own VAT ID. Running the invoice-number search first therefore lets
                            // its result be excluded here.
                            if (invoice.ExternalCustomerID == "" && blnCustomerNumber && !match_NoDates.Success && invoice.ExternalInvoiceID != CleanedFoundValue
                                && !CheckContains(invoice.VATNumber, CleanedFoundValue) && !KingConfiguration.OwnVATID.Contains(CleanedFoundValue))
                            {
                                // The flag is cleared before the count-mode return, so that mode
                                // also disarms it for the next call.
                                blnCustomerNumber = false;
                                if (ReturnLineCountInstead)
                                {
                                    return linecount;
                                }
                                // The trimmed raw match is stored, not the cleaned value, which
                                // was used only for the checks above.
                                invoice.ExternalCustomerID = match.Value?.Trim();
                            }
                        }
                    }
                }

                linecount = linecount + 1;
            }
            return linecount;
        }
        /// <summary>
        /// Reads the class-level SplitInvoiceLines, not a parameter. Only lines that match the
        /// total label and contain none of the excluded words are used. The first amount found sets
        /// InvoiceTotal, later amounts may replace it, every amount is added to FoundDecimalsList,
        /// and blnFoundInvoiceTotalText records that a total came from a labelled line.
        /// </summary>
        static void FindInvoiceTotal(ref Invoice invoice)
        {
            foreach (var line in SplitInvoiceLines)
            {
                // Matches an amount at the start of a token or after "€", "EUR", "Eur", "_" or a
                // minus sign. It allows thousands groups and exactly two decimals, as in
                // "1.234,56" or "1,234.56", plus an optional trailing "-" and "cr". It must be
                // followed by whitespace or the end of the token.
                Regex rx = new Regex(@"((?<=\s)|(?<=^)|(?<=_)|(?<=€)|(?<=EUR)|(?<=Eur)|-|-\s)(((\d{1,9})((\s){0,1}(,\d{3})|(\.\d{3})(\s){0,1})*(((\s){0,1}(?<=(,\d{3}))(\s){0,1}(\.\d{2}))|((\s){0,1}(?<=(\.\d{3}))(\s){0,1}(,\d{2}))|((\s){0,1}(?<=(\.\d{3}))(\s){0,1}(\.\d{2}))|((\s){0,1}(?<!((,\d{3})|(\.\d{3})))(\s){0,1}([\.,](\s){0,1}\d{2})))))(-){0,1}(cr){0,1}(?=\s|$)");
                // Non-breaking spaces become normal spaces so that the label regex sees the same
                // text as the word split below.
                var match_factuurtotaal = regex_factuurtotaaltext.Match(line.Replace("\u00a0", " "));
                if (match_factuurtotaal.Success)
                {
                    // Joining " ," makes a split amount such as "12 ,50" a single token "12,50".
                    var line_replaced= line.Replace("\u00a0", " ").Replace(" ,", ",");
                    // Lines naming net, subtotal, margin, turnover, excluding VAT, balance and
                    // similar words are skipped. These are substring tests, so a total line that
                    // also contains "datum" is skipped as well.
                    if (!string.IsNullOrWhiteSpace(line_replaced) && !line_replaced.ToLower().Contains("netto") && !line_replaced.ToLower().Contains("subtotaal") && !line_replaced.ToLower().Contains("vorige factuur")
                        && !line_replaced.ToLower().Contains("omzet") && !line_replaced.ToLower().Contains("kenmerk") && !line_replaced.ToLower().Contains("datum")
                        && !line_replaced.ToLower().Contains("verhoging") && !line_replaced.ToLower().Contains("verkoop") && !line_replaced.ToLower().Contains("marge")
                        && !line_replaced.ToLower().Contains("inkoop") && !line_replaced.ToLower().Contains("balance") && !line_replaced.ToLower().Contains("owed")
                        && !line_replaced.ToLower().Contains("exclusief btw") && !line_replaced.ToLower().Contains("excl btw") && !line_replaced.ToLower().Contains("totaal kaart")
                        && !line_replaced.ToLower().Contains("karten totals") && !line_replaced.ToLower().Contains("totalen") && !line_replaced.ToLower().Contains("manifest"))
                    {
                        // Split() without arguments splits on any whitespace, so each amount must
                        // stand as its own token.
                        foreach (var word in line_replaced.Split())
                        {
                            Match match = rx.Match(word);
                            if (match.Success)
                            {
                                if (invoice.InvoiceTotal != null)
                                {
                                    // Among several amounts on total lines, a negative one
                                    // replaces the current total only if it is lower, and a
                                    // positive one only if it is higher; on a credit invoice a
                                    // positive one is compared as negative. So the total moves
                                    // toward the largest amount in that direction.
                                    if (word.Contains("-"))
                                    {
                                        // For example, with the current total at 100, the token
                                        // "-30,00" gives -30, which is lower, so -30 becomes the
                                        // total.
                                        if (SELVINIA.Helpers.CleanUp.ConvertToCurrency(word) < invoice.InvoiceTotal)
                                        {
                                            decimal decnew = SELVINIA.Helpers.CleanUp.ConvertToCurrency(word);
                                            if (IsCreditInvoice() && decnew > 0)
                                            {
                                                decnew = decnew * -1;
                                            }
                                            invoice.InvoiceTotal = decnew;
                                            blnFoundInvoiceTotalText = true;
                                        }
                                    }
                                    else
                                    {
                                        // On a credit invoice with the current total at -20, the
                                        // token "50,00" is compared as -50. Because that is lower,
                                        // the stored total becomes -50.
                                        if (IsCreditInvoice() ? -Math.Abs(SELVINIA.Helpers.CleanUp.ConvertToCurrency(word)) < invoice.InvoiceTotal : SELVINIA.Helpers.CleanUp.ConvertToCurrency(word) > invoice.InvoiceTotal)
                                        {
                                            decimal decnew = SELVINIA.Helpers.CleanUp.ConvertToCurrency(word);
                                            if (IsCreditInvoice() && decnew > 0)
                                            {
                                                decnew = decnew * -1;
                                            }
                                            invoice.InvoiceTotal = decnew;
                                            blnFoundInvoiceTotalText = true;
                                        }
                                    }
                                }
                                else
                                {
                                    // The first amount on a qualifying line is accepted without
                                    // comparison and is negated on a credit invoice.
                                    decimal decnew = SELVINIA.Helpers.CleanUp.ConvertToCurrency(word);
                                    if (IsCreditInvoice() && decnew > 0)
                                    {
                                        decnew = decnew * -1;
                                    }
                                    invoice.InvoiceTotal = decnew;
                                    if (match_factuurtotaal.Success)
                                    {
                                        blnFoundInvoiceTotalText = true;
                                    }
                                }

                                // Every matched amount is recorded, whether or not it became the
                                // total, with the same sign rule. Duplicate values are added only
                                // once.
                                decimal dcnew = SELVINIA.Helpers.CleanUp.ConvertToCurrency(word);
                                if (IsCreditInvoice() && dcnew > 0)
                                {
                                    dcnew = dcnew * -1;
                                }
                                if (!FoundDecimalsList.Contains(dcnew))
                                {
                                    FoundDecimalsList.Add(dcnew);
                                }
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Adds every amount found anywhere in the lines to FoundDecimalsList for the later VAT
        /// matching. Each line is scanned twice: once with its spaces kept, and once with all
        /// spaces removed.
        /// </summary>
        static void FindAllDecimalsAndAddToList(string[] SplitInvoiceLines)
        {
            // Once set, this flag stays on for the rest of the scan, so the space-free pass is
            // skipped for the marker line and every later line.
            bool blnSkipLines = false;

            try
            {
                foreach (var line in SplitInvoiceLines)
                {
                    // This pass uses the amount pattern on the whole line, so the lookbehinds
                    // decide where an amount may start. A leading minus is taken into the value.
                    foreach (Match m in Regex.Matches(line.Replace(" ,", ","), @"((?<=\s)|(?<=^)|(?<=_)|(?<=€)|(?<=EUR)|-|-\s)(((\d{1,9})((\s){0,1}(,\d{3})|(\.\d{3})(\s){0,1})*(((\s){0,1}(?<=(,\d{3}))(\s){0,1}(\.\d{2}))|((\s){0,1}(?<=(\.\d{3}))(\s){0,1}(,\d{2}))|((\s){0,1}(?<=(\.\d{3}))(\s){0,1}(\.\d{2}))|((\s){0,1}(?<!((,\d{3})|(\.\d{3})))(\s){0,1}([\.,](\s){0,1}\d{2})))))(-){0,1}(cr){0,1}(?=\s|$)"))
                    {
                        decimal dc = SELVINIA.Helpers.CleanUp.ConvertToCurrency(m.Value);
                        // The "N2" string holds group separators and two decimals, so this keeps
                        // amounts whose formatted form has at most ten characters. With
                        // one-character separators, 123,456.78 (ten characters) passes and
                        // 1,234,567.89 fails. A negative sign takes one character, so -123,456.78
                        // is rejected.
                        if (dc.ToString("N2").Length < 11)
                        {
                            if (IsCreditInvoice() && dc > 0)
                            {
                                dc = dc * -1;
                            }
                            if (!FoundDecimalsList.Contains(dc))
                            {
                                FoundDecimalsList.Add(dc);
                            }
                        }
                    }

                    // A line with this sender name turns off the space-free pass from that line
                    // on.
                    if (line.Contains("Bauwens NV"))
                    {
                        blnSkipLines = true;
                    }

                    if (!blnSkipLines)
                    {
                        // With spaces removed, "1 234,56" becomes "1234,56". There is no prefix
                        // lookbehind, so digits joined to text are also matched. The lookahead can
                        // then be met only at the end of the line or before other whitespace such
                        // as a tab.
                        foreach (Match m in Regex.Matches(line.Replace(" ,", ",").Replace(" ", ""), @"(((\d{1,9})((\s){0,1}(,\d{3})|(\.\d{3})(\s){0,1})*(((\s){0,1}(?<=(,\d{3}))(\s){0,1}(\.\d{2}))|((\s){0,1}(?<=(\.\d{3}))(\s){0,1}(,\d{2}))|((\s){0,1}(?<=(\.\d{3}))(\s){0,1}(\.\d{2}))|((\s){0,1}(?<!((,\d{3})|(\.\d{3})))(\s){0,1}([\.,](\s){0,1}\d{2})))))(-){0,1}(cr){0,1}(?=\s|$)"))
                        {
                            decimal dc = SELVINIA.Helpers.CleanUp.ConvertToCurrency(m.Value);
                            if (dc.ToString("N2").Length < 11)
                            {
                                if (IsCreditInvoice() && dc > 0)
                                {
                                    dc = dc * -1;
                                }
                                if (!FoundDecimalsList.Contains(dc))
                                {
                                    FoundDecimalsList.Add(dc);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// Tries several patterns in a fixed order and returns on the first date that is no later
        /// than one month from now and falls in a year after 2010. Each line is first checked for a
        /// labelled date and then for a date with a month name. After that, three numeric patterns
        /// each run over all lines. The first line is skipped in every pass.
        /// </summary>
        static void FindInvoiceDate(ref Invoice invoice, string[] SplitInvoiceLines)
        {
            foreach (var line in SplitInvoiceLines.Skip(1))
            {
                Match match_factuurdatumtekst = regex_factuurdatumtext.Match(line);
                Match match_factuurdatumtext = regex_factuurdatumtext.Match(line.Replace(" ", ""));

                string textline = line;

                // When the label appears only in the space-stripped text, the label and all spaces
                // are removed from textline. That stripped text is also what the month-name
                // patterns below search.
                if (!match_factuurdatumtekst.Success && match_factuurdatumtext.Success)
                {
                    textline = textline.Replace(match_factuurdatumtext.Value, "").Replace(" ", "");
                }

                if (match_factuurdatumtekst.Success || match_factuurdatumtext.Success)
                {
                    if (DateSentenceDoesNotContainExcludedWords(textline))
                    {
                        // The label words and colons are removed, and the rest is split on spaces.
                        // Each token is tried with the VisualBasic IsDate test, which, like
                        // Convert.ToDateTime, reads dates in the current culture. These
                        // replacements are case-sensitive.
                        foreach (var text in textline.Replace("Factuurdatum", "").Replace("Datum", "").Replace("Faktuurdatum", "").Replace("Date", "").Replace(":", "").Split(Convert.ToChar(" ")))
                        {
                            if (Microsoft.VisualBasic.Information.IsDate(text))
                            {
                                if (Convert.ToDateTime(text) <= DateTime.Now.AddMonths(1))
                                {
                                    // The token itself is also run through the excluded-word test,
                                    // besides the whole line.
                                    if (Convert.ToDateTime(text).Year > 2010 && DateSentenceDoesNotContainExcludedWords(text))
                                    {
                                        invoice.InvoiceDate = Convert.ToDateTime(text);
                                        return;
                                    }
                                }
                            }
                        }
                    }
                }
                // Any exception from the month-name parsing moves on to the next line without
                // giving up the search.
                try
                {
                    // Matches a day with an optional ordinal suffix, then a Dutch, English, German
                    // or French month name, then a four-digit year starting with 20. Each part is
                    // separated by "-", ".", "/" or whitespace.
                    Regex rx_spaces = new Regex(@"[0-9]{1,2}(st|nd|rd|th){0,2}[-./\s](jan(uari|uary|uar|vier)?|feb(ruari|ruary|ruar)?|février|(maart|mar(ch|s)?)|märz|apr(il)?|avril|(mei|may|mai)|jun(i|e)?|jul(i|y)?|juin|aug(ustus|ust)?|août|sep(tember|tembre)?|oktober|oct(ober|obre)?|nov(ember|embre)?|dec(ember)?|dezember|décembre)[-./\s](20[0-9]{2})", RegexOptions.IgnoreCase);
                    Match match_spaces = rx_spaces.Match(textline);
                    if (match_spaces.Success && DateSentenceDoesNotContainExcludedWords(textline))
                    {
                        // Foreign month names are rewritten to Dutch forms before parsing. The
                        // trailing space in each pattern means only a name followed by a space is
                        // rewritten.
                        var invoicedate = match_spaces.Value.ToLower()
                            .Replace("januar ", "januari ")
                            .Replace("janvier ", "januari ")
                            .Replace("februar ", "februari ")
                            .Replace("février ", "februari ")
                            .Replace("mars ", "maart ")
                            .Replace("avril ", "april ")
                            .Replace("mai ", "mei ")
                            .Replace("juin ", "juni ")
                            .Replace("août ", "augustus ")
                            .Replace("septembre ", "september ")
                            .Replace("octobre ", "oktober ")
                            .Replace("novembre ", "november ")
                            .Replace("dezember ", "december ")
                            .Replace("décembre ", "december ");
                        if (DateTime.TryParse(invoicedate, out var invoicedatetime))
                        {
                            if (invoicedatetime <= DateTime.Now.AddMonths(1) && invoicedatetime.Year > 2010)
                            {
                                invoice.InvoiceDate = invoicedatetime;
                                return;
                            }
                        }
                        // The second attempt removes "st", "nd", "rd" and "th" everywhere in the
                        // string, so ordinal days such as "1st" can parse.
                        invoicedate = invoicedate.Replace("st", "").Replace("nd", "").Replace("rd", "").Replace("th", "");
                        if (DateTime.TryParse(invoicedate, out invoicedatetime))
                        {
                            if (invoicedatetime <= DateTime.Now.AddMonths(1) && invoicedatetime.Year > 2010)
                            {
                                invoice.InvoiceDate = invoicedatetime;
                                return;
                            }
                        }
                    }

                    // The same month-name pattern without a year. Up to two separators are
                    // allowed, so a day joined to the month still matches.
                    Regex rx = new Regex(@"[0-9]{1,2}(st|nd|rd|th){0,2}[-./\s]{0,2}(jan(uari|uary|uar|vier)?|feb(ruari|ruary|ruar)?|février|(maart|mar(ch|s)?)|märz|apr(il)?|avril|(mei|may|märz|mai)|jun(i|e)?|jul(i|y)?|juin|aug(ustus|ust)?|août|sep(tember|tembre)?|oktober|oct(ober|obre)?|nov(ember|embre)?|dec(ember)?|dezember|décembre)", RegexOptions.IgnoreCase);
                    Match match = rx.Match(textline);
                    if (match.Success && DateSentenceDoesNotContainExcludedWords(textline))
                    {
                        // The current year is appended. A day and month more than one month ahead
                        // of now then fails the range check below, rather than being read as last
                        // year's date.
                        var invoicedate = string.Format("{0} {1}", match.Value, DateTime.Now.Year).ToLower()
                            .Replace("januar ", "januari ")
                            .Replace("janvier ", "januari ")
                            .Replace("februar ", "februari ")
                            .Replace("février ", "februari ")
                            .Replace("mars ", "maart ")
                            .Replace("avril ", "april ")
                            .Replace("mai ", "mei ")
                            .Replace("juin ", "juni ")
                            .Replace("août ", "augustus ")
                            .Replace("septembre ", "september ")
                            .Replace("octobre ", "oktober ")
                            .Replace("novembre ", "november ")
                            .Replace("dezember ", "december ")
                            .Replace("décembre ", "december ");
                        if (DateTime.TryParse(invoicedate, out var invoicedatetime))
                        {
                            if (invoicedatetime <= DateTime.Now.AddMonths(1) && invoicedatetime.Year > 2010)
                            {
                                invoice.InvoiceDate = invoicedatetime;
                                return;
                            }
                        }
                        invoicedate = invoicedate.Replace("st", "").Replace("nd", "").Replace("rd", "").Replace("th", "");
                        if (DateTime.TryParse(invoicedate, out invoicedatetime))
                        {
                            if (invoicedatetime <= DateTime.Now.AddMonths(1) && invoicedatetime.Year > 2010)
                            {
                                invoice.InvoiceDate = invoicedatetime;
                                return;
                            }
                        }
                    }
                }
                catch
                {

                }
            }

            foreach (var line in SplitInvoiceLines.Skip(1))
            {
                // A numeric day, then a numeric or alphabetic month, then a four-digit year,
                // separated by "-", ",", "." or "/". The test runs on the line with its spaces
                // kept.
                Regex rx_DateFormat2 = new Regex(@"[0-9]{1,2}[-,./]([0-9]{1,2}|[a-zA-Z]*)[-,./]([0-9]{4})");
                Match match_DateFormat2 = rx_DateFormat2.Match(line);
                if (match_DateFormat2.Success && DateSentenceDoesNotContainExcludedWords(line))
                {
                    string invoicedate = match_DateFormat2.Value;
                    if (Microsoft.VisualBasic.Information.IsDate(invoicedate))
                    {
                        if (Convert.ToDateTime(invoicedate) <= DateTime.Now.AddMonths(1))
                        {
                            if (Convert.ToDateTime(invoicedate).Year > 2010)
                            {
                                invoice.InvoiceDate = Convert.ToDateTime(match_DateFormat2.Value);
                                return;
                            }
                        }
                    }
                }
            }

            foreach (var line in SplitInvoiceLines.Skip(1))
            {
                // A year-month-day form with a four-digit year and dashes.
                Regex rx_DateFormat3 = new Regex(@"\d{4}\-(0?[1-9]|1[012])\-(3[01]|[12][0-9]|0?[1-9])*");
                Match match_DateFormat3 = rx_DateFormat3.Match(line);
                if (match_DateFormat3.Success && DateSentenceDoesNotContainExcludedWords(line))
                {
                    string invoicedate = match_DateFormat3.Value;
                    if (Microsoft.VisualBasic.Information.IsDate(invoicedate))
                    {
                        if (Convert.ToDateTime(invoicedate) <= DateTime.Now.AddMonths(1))
                        {
                            if (Convert.ToDateTime(invoicedate).Year > 2010)
                            {
                                invoice.InvoiceDate = Convert.ToDateTime(match_DateFormat3.Value);
                                return;
                            }
                        }
                    }
                }
            }

            foreach (var line in SplitInvoiceLines.Skip(1))
            {
                // The line is searched with spaces removed, so a date written with spaced
                // separators is found, but only when the year starts with 20.
                Regex rx = new Regex(@"[0-9]{1,2}[-,./]([0-9]{1,2}|[a-zA-Z]*)[-,./]20([0-9]{2})");
                Match match = rx.Match(line.Replace(" ", ""));
                if (match.Success && DateSentenceDoesNotContainExcludedWords(line))
                {
                    string invoicedate = match.Value;
                    if (Microsoft.VisualBasic.Information.IsDate(invoicedate))
                    {
                        if (Convert.ToDateTime(invoicedate) <= DateTime.Now.AddMonths(1))
                        {
                            if (Convert.ToDateTime(invoicedate).Year > 2010)
                            {
                                invoice.InvoiceDate = Convert.ToDateTime(match.Value);
                                return;
                            }
                        }
                    }
                }
            }

            foreach (var line in SplitInvoiceLines.Skip(1))
            {
                // The last pattern accepts a two-digit year. How that year is read into a century
                // depends on the current culture's calendar.
                Regex rx = new Regex(@"[0-9]{1,2}[-,./]([0-9]{1,2}|[a-zA-Z]*)[-,./]([0-9]{2})");
                Match match = rx.Match(line.Replace(" ", ""));
                if (match.Success && DateSentenceDoesNotContainExcludedWords(line))
                {
                    string invoicedate = match.Value;
                    if (Microsoft.VisualBasic.Information.IsDate(invoicedate))
                    {
                        if (Convert.ToDateTime(invoicedate) <= DateTime.Now.AddMonths(1))
                        {
                            if (Convert.ToDateTime(invoicedate).Year > 2010)
                            {
                                invoice.InvoiceDate = Convert.ToDateTime(match.Value);
                                return;
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Returns false when the text names a delivery, order, period, payment or due-date
        /// context, unless it also contains one of three phrases that override this. It also
        /// returns false for order, loading or unloading dates, with no override. The tests are
        /// lowercase substring checks, so short entries such as "op", "per", "van" or "tot" also
        /// reject text where they occur inside a longer word.
        /// </summary>
        static bool DateSentenceDoesNotContainExcludedWords(string foundvalue)
        {
            if ((foundvalue.ToLower().Contains("leverdatum") || foundvalue.ToLower().Contains("orderdatum") || foundvalue.ToLower().Contains("besteldatum") || foundvalue.ToLower().Contains("periode") || foundvalue.ToLower().Contains("uiterlijk") || foundvalue.ToLower().Contains("betalen") || foundvalue.ToLower().Contains("betaling")
                    || foundvalue.ToLower().Contains("per") || foundvalue.ToLower().Contains("t/m") || foundvalue.ToLower().Contains("before") || foundvalue.ToLower().Contains("from") || foundvalue.ToLower().Contains("until")
                    || foundvalue.ToLower().Contains("liefer") || foundvalue.ToLower().Contains("van") || foundvalue.ToLower().Contains("verval") || foundvalue.ToLower().Contains("voor") || foundvalue.ToLower().Contains("vóór") || foundvalue.ToLower().Contains("op")
                    || foundvalue.ToLower().Contains("omstreeks") || foundvalue.ToLower().Contains("afgeschreven")
                    || foundvalue.ToLower().Contains("tot") || foundvalue.ToLower().Contains("abonnement"))
                    && (!foundvalue.ToLower().Contains("rechnungsdatum") && !foundvalue.ToLower().Contains("fact./leverdatum") && !foundvalue.ToLower().Contains("betaling binnen 30 dagen")))
                {
                    return false;
                }

            if (foundvalue.ToLower().Contains("order date") || foundvalue.ToLower().Contains("orderdate") || foundvalue.ToLower().Contains("laaddatum") || foundvalue.ToLower().Contains("losdatum"))
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Settles the invoice total from FoundDecimalsList when none was found, and picks the
        /// largest amount in the list's dominant sign. It then runs the VAT-code matching with
        /// either the relation's default code or all codes, and finishes with FindMultipleVAT. It
        /// relies on FindInvoiceTotal and FindAllDecimalsAndAddToList having filled the list.
        /// </summary>
        static void FindVATInDecimalsList(ref Invoice invoice, ImportProcessType process)
        {
            // Sorts with sortDecimals and then reverses that order.
            FoundDecimalsList.Sort(sortDecimals);
            FoundDecimalsList.Reverse();

            decimal dcminvoicetotal = default(decimal);
            // With no total yet, the smallest amount is used only if it is negative; otherwise the
            // total becomes 0. For {250, 21, -5} the total is -5. For {250, 21} the minimum 21
            // gives 0, which is then replaced below by 250.
            if (invoice.InvoiceTotal == null)
            {
                if (FoundDecimalsList.Count > 0)
                {
                    decimal min = FoundDecimalsList.Select(d => d).Min();
                    if (min * -1 > dcminvoicetotal)
                    {
                        invoice.InvoiceTotal = min;
                    }
                    else
                    {
                        invoice.InvoiceTotal = dcminvoicetotal;
                    }
                }
            }
            else
            {
                dcminvoicetotal = Convert.ToDecimal(invoice.InvoiceTotal);
            }

            List<KingVATCode> VATCodes = SELVINIA.Common.KingDatabase.LoadKingVATCodes(process);
            if (VATCodes.Count > 0)
            {
                VATCodes.Reverse();
            }

            decimal FoundDecimalsListMinorAmount = default(decimal);
            if (FoundDecimalsList.Count > 0)
            {
                // Zeros count as neither sign, and a tie picks the maximum. For {-100, -21, 50}
                // negatives win, so the chosen amount is -100. A total of exactly 0, whether found
                // or set above, is replaced by that same amount.
                int negativevalues = FoundDecimalsList.Count(n => n < 0);
                int positivevalues = FoundDecimalsList.Count(n => n > 0);
                if (negativevalues > positivevalues)
                {
                    FoundDecimalsListMinorAmount = FoundDecimalsList.Min();
                    if (invoice.InvoiceTotal == 0)
                    {
                        invoice.InvoiceTotal = FoundDecimalsList.Min();
                    }
                }
                else
                {
                    FoundDecimalsListMinorAmount = FoundDecimalsList.Max();
                    if (invoice.InvoiceTotal == 0)
                    {
                        invoice.InvoiceTotal = FoundDecimalsList.Max();
                    }
                }

                // When the list is empty this is skipped, and a total that was null stays null
                // with dcminvoicetotal at 0.
                dcminvoicetotal = invoice.InvoiceTotal ?? 0;
            }

            string defaultkingvatcode = "";
            if (!string.IsNullOrWhiteSpace(invoice.CreditorNumber))
            {
                // A sales invoice's number is a debtor's, so the debtor's default code is read.
                defaultkingvatcode = process == ImportProcessType.ImportSalesInvoice || process == ImportProcessType.ImportUBLSalesInvoice
                    ? SELVINIA.Common.KingDatabase.GetDefaultKingVATCodeSalesInvoice(invoice.CreditorNumber)
                    : SELVINIA.Common.KingDatabase.GetDefaultKingVATCode(invoice.CreditorNumber);

                // A relation whose default VAT code has a zero percentage gets no VAT matching at
                // all. This also skips FindMultipleVAT.
                if (SELVINIA.Common.KingDatabase.GetPercentage(defaultkingvatcode) == 0)
                {
                    return;
                }
            }

            // A blank code and the literal "notset" both fall back to all codes, together with the
            // flag showing whether a labelled total line was found. A real default code limits
            // matching to that code, with the flag passed as false.
            if (!string.IsNullOrWhiteSpace(defaultkingvatcode) && defaultkingvatcode != "notset")
            {
                ProcessKingVatCodes(VATCodes.Where(x => x.vatcode == defaultkingvatcode).ToList(), dcminvoicetotal, FoundDecimalsListMinorAmount, false, ref invoice);
            }
            else
            {
                ProcessKingVatCodes(VATCodes, dcminvoicetotal, FoundDecimalsListMinorAmount, blnFoundInvoiceTotalText, ref invoice);
            }

            // Runs after either branch. It is reached only when the relation's default code does
            // not have a zero percentage.
            FindMultipleVAT(ref invoice);
        }
    }
}
