/*
 * Matches an invoice's text lines to a business relation and writes the result into the Invoice
 * passed by reference. For creditors, one search looks for VAT numbers in two passes, per
 * whitespace token and then per line with spaces removed, and checks each candidate against the
 * database. A second loads KvK numbers over ODBC and searches the lines for them, and a third
 * finds an IBAN and resolves its creditor. Each search stores the identifier it matched in
 * VATNumber and sets MatchNumberType to say which kind it is. FindDebtorNumber handles sales
 * invoices, matching debtors by company id with lines, database and configuration passed in.
 */
#region Using Directives
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using System.Xml.Linq;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Data;
using System.Data.Odbc;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using SELVINIA.Common;
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Singletons;
using SELVINIA.Common.Model;
using Microsoft.VisualBasic;
using log4net;
#endregion

namespace SELVINIA.AnalyzePDF
{
    public static partial class Analyze
    {
        /// <summary>
        /// Search for the VAT number and check it against the database
        /// </summary>
        /// <param name="invoice">Invoice Object</param>
        /// <param name="SplitInvoiceLines">The Invoice Description splitted by newline</param>
        private static void FindCreditorAndVATNumber(ref Invoice invoice, string[] SplitInvoiceLines)
        {
            // Both fields are set before searching because every hit in this method is a VAT
            // number; if no pattern matches anywhere, VATNumber stays empty.
            invoice.VATNumber = "";
            invoice.MatchNumberType = Convert.ToInt32(SELVINIA.Enums.Enums.MatchNumberType.Btw);
            ////CHECK IF FOR SOME REASON THE VAT NUMBER IS IN THE UNIFORM PATTERN BUT WITHOUT SAYING VAT OR BTW
            foreach (var line in SplitInvoiceLines)
            {
                // Split() with no arguments breaks on any whitespace, so first-pass tokens never
                // contain spaces and the pattern alternatives that require a space cannot match
                // here.
                string[] splitedstring = line.Split();
                foreach (string stringvat in splitedstring)
                {
                    // Patterns are tried in the order NL, DE, GB, FR, EU, and the else-if chain
                    // uses only the first that matches a token. The NL pattern allows an optional
                    // prefix, any single separator between digit groups and B or b before the last
                    // two digits, so "NL12.34.56.789.B01" matches.
                    Regex NetherlandsVATPaternRegex = new Regex(@"(NL){0,1}\s{0,1}\d{2}.{0,1}\d{0,2}.{0,1}\d{2}.{0,1}\d{3}.{0,1}[Bb].{0,1}\d{2}");
                    // OI, Ol and Q1 are each rewritten to 01 before matching, so "NL123456789BOI"
                    // becomes "NL123456789B01" and matches; the stored value comes from the
                    // rewritten text. Only the NL match gets the Q1 rewrite.
                    System.Text.RegularExpressions.Match matchNetherlanAsString = NetherlandsVATPaternRegex.Match(stringvat.Replace("OI", "01").Replace("Ol", "01").Replace("Q1", "01"));
                    Regex GermanyVATPaternRegex = new Regex(@"((DE){1}\s{0,1}\d{9}){1}|((DE){1}\s{0,1}\d{0,3}\s{1}\d{0,3}\s{1}\d{0,3}){1}");
                    System.Text.RegularExpressions.Match matchGermanyAsString = GermanyVATPaternRegex.Match(stringvat.Replace("OI", "01").Replace("Ol", "01"));
                    Regex UKVATPaternRegex = new Regex(@"((GB){1}\s{0,1}\d{9}){1}|((GB){1}\s{0,1}\d{3}\s{1}\d{4}\s{1}\d{2}\s{1}\d{3}){1}|((GB){1}\s{0,1}\d{3}\s{1}\d{4}\s{1}\d{2}){1}");
                    System.Text.RegularExpressions.Match matchUKAsString = UKVATPaternRegex.Match(stringvat.Replace("OI", "01").Replace("Ol", "01"));
                    // FR must be followed by any two characters, then an optional space and nine
                    // digits, as in "FR12123456789".
                    Regex FrenchVATPatternRegex = new Regex(@"((FR.{2}){1}\s{0,1}\d{9}){1}");
                    System.Text.RegularExpressions.Match matchFrenchAsString = FrenchVATPatternRegex.Match(stringvat.Replace("OI", "01").Replace("Ol", "01"));
                    // Unlike the other patterns this one is anchored with ^ and $ and gets no
                    // OI/Ol rewrite, so the whole token must be exactly one EU-format number.
                    Regex EUVATPatternRegex = new Regex(@"^((AT)U[0-9]{8}|(BE)0[0-9]{9}|(BG)[0-9]{9,10}|(CY)[0-9]{8}L|(CZ)[0-9]{8,10}|(DE)[0-9]{9}|(DK)[0-9]{8}|(EE)[0-9]{9}|(EL|GR)[0-9]{9}|(ES)[0-9A-Z][0-9]{7}[0-9A-Z]|(FI)[0-9]{8}|(FR)[0-9A-Z]{2}[0-9]{9}|(GB)([0-9]{9}([0-9]{3})?|[A-Z]{2}[0-9]{3})|(HU)[0-9]{8}|(IE)[0-9]S[0-9]{5}L|(IT)[0-9]{11}|(LT)([0-9]{9}|[0-9]{12})|(LU)[0-9]{8}|(LV)[0-9]{11}|(MT)[0-9]{8}|(PL)[0-9]{10}|(PT)[0-9]{9}|(SE)[0-9]{12}|(SI)[0-9]{8}|(SK)[0-9]{10})$");
                    System.Text.RegularExpressions.Match matchEUAsString = EUVATPatternRegex.Match(stringvat);
                    if (matchNetherlanAsString.Success)
                    {
                        // A Dutch match equal to the own VAT ID, or contained in it, with dots and
                        // spaces stripped, is skipped with continue; the other patterns are not
                        // tried on that token.
                        if (matchNetherlanAsString.Value.Replace(".", "").Replace(" ", "") != KingConfiguration.OwnVATID.Replace(".", "").Replace(" ", "") && !KingConfiguration.OwnVATID.Contains(matchNetherlanAsString.Value.Replace(".", "").Replace(" ", "")))
                        {
                            // Only spaces are removed from the stored value; the database check
                            // receives CleanUpVATNumber's result rather than this text.
                            invoice.VATNumber = matchNetherlanAsString.Value.Replace(" ", "");
                            try
                            {
                                // A non-empty result ends the method with this candidate kept. An
                                // empty result or an exception moves on while VATNumber keeps the
                                // candidate, so if nothing is found it ends holding the last
                                // candidate tried in either pass.
                                if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                                {
                                    return;
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                        else
                        {
                            continue;
                        }
                    }
                    else if (matchGermanyAsString.Success)
                    {
                        invoice.VATNumber = matchGermanyAsString.Value;
                        try
                        {
                            if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                            {
                                return;
                            }
                        }
                        catch (Exception)
                        {
                            continue;
                        }
                    }
                    else if ((matchUKAsString.Success) & !stringvat.Contains("INGB"))
                    {
                        // Reached only when the token contains no INGB; the UK pattern is
                        // unanchored, so "INGB123456789" would otherwise yield "GB123456789".
                        invoice.VATNumber = matchUKAsString.Value;
                        try
                        {
                            if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                            {
                                return;
                            }
                        }
                        catch (Exception)
                        {
                            continue;
                        }
                    }
                    else if (matchFrenchAsString.Success)
                    {
                        invoice.VATNumber = matchFrenchAsString.Value;
                        try
                        {
                            if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                            {
                                return;
                            }
                        }
                        catch (Exception)
                        {
                            continue;
                        }
                    }
                    else if (matchEUAsString.Success & !stringvat.Contains("INGB"))
                    {
                        // Reached only for a token that is exactly an EU-format number missed by
                        // the four patterns above, such as "BE0123456789".
                        invoice.VATNumber = matchEUAsString.Value;
                        try
                        {
                            if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                            {
                                return;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            // Runs only when the first pass found nothing in the database. Whole lines are matched
            // with all spaces removed, so a grouped number like "NL 1234 56 789 B01" is joined
            // into one string first.
            foreach (var line in SplitInvoiceLines)
            {
                string removespacestoolittlevat = line.Replace(" ", "");
                Regex NetherlandsVATPaternRegex = new Regex(@"(NL){0,1}\s{0,1}\d{2}.{0,1}\d{0,2}.{0,1}\d{2}.{0,1}\d{3}.{0,1}[Bb].{0,1}\d{2}");
                System.Text.RegularExpressions.Match matchNetherlanAsString = NetherlandsVATPaternRegex.Match(removespacestoolittlevat.Replace("OI", "01").Replace("Ol", "01").Replace("Q1", "01"));
                // With spaces removed, only the unspaced DE and GB alternatives can still match in
                // this pass.
                Regex GermanyVATPaternRegex = new Regex(@"((DE){1}\s{0,1}\d{9}){1}|((DE){1}\s{0,1}\d{0,3}\s{1}\d{0,3}\s{1}\d{0,3}){1}");
                System.Text.RegularExpressions.Match matchGermanyAsString = GermanyVATPaternRegex.Match(removespacestoolittlevat.Replace("OI", "01").Replace("Ol", "01"));
                Regex UKVATPaternRegex = new Regex(@"((GB){1}\s{0,1}\d{9}){1}|((GB){1}\s{0,1}\d{3}\s{1}\d{4}\s{1}\d{2}\s{1}\d{3}){1}|((GB){1}\s{0,1}\d{3}\s{1}\d{4}\s{1}\d{2}){1}");
                System.Text.RegularExpressions.Match matchUKAsString = UKVATPaternRegex.Match(removespacestoolittlevat.Replace("OI", "01").Replace("Ol", "01"));
                Regex FrenchVATPatternRegex = new Regex(@"((FR.{2}){1}\s{0,1}\d{9}){1}");
                System.Text.RegularExpressions.Match matchFrenchAsString = FrenchVATPatternRegex.Match(removespacestoolittlevat.Replace("OI", "01").Replace("Ol", "01"));
                // Without ^ and $, this EU pattern can find a number anywhere inside the joined
                // line.
                Regex EUVATPatternRegex = new Regex(@"((AT)U[0-9]{8}|(BE)0[0-9]{9}|(BG)[0-9]{9,10}|(CY)[0-9]{8}L|(CZ)[0-9]{8,10}|(DE)[0-9]{9}|(DK)[0-9]{8}|(EE)[0-9]{9}|(EL|GR)[0-9]{9}|(ES)[0-9A-Z][0-9]{7}[0-9A-Z]|(FI)[0-9]{8}|(FR)[0-9A-Z]{2}[0-9]{9}|(GB)([0-9]{9}([0-9]{3})?|[A-Z]{2}[0-9]{3})|(HU)[0-9]{8}|(IE)[0-9]S[0-9]{5}L|(IT)[0-9]{11}|(LT)([0-9]{9}|[0-9]{12})|(LU)[0-9]{8}|(LV)[0-9]{11}|(MT)[0-9]{8}|(PL)[0-9]{10}|(PT)[0-9]{9}|(SE)[0-9]{12}|(SI)[0-9]{8}|(SK)[0-9]{10})");
                System.Text.RegularExpressions.Match matchEUAsString = EUVATPatternRegex.Match(removespacestoolittlevat);
                // A match on the own VAT ID is simply not used; because the branches form an
                // else-if chain, the other patterns are not tried on that line either.
                if (matchNetherlanAsString.Success)
                {
                    // As in the first pass, both sides are compared with dots and spaces removed,
                    // so a dotted own number is also excluded.
                    if ((matchNetherlanAsString.Value.Replace(".", "").Replace(" ", "") != KingConfiguration.OwnVATID.Replace(".", "").Replace(" ", "")) && !KingConfiguration.OwnVATID.Contains(matchNetherlanAsString.Value.Replace(".", "").Replace(" ", "")))
                    {
                        invoice.VATNumber = matchNetherlanAsString.Value.Replace(" ", "");
                        try
                        {
                            if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                            {
                                // break leaves the line loop and nothing follows it, so the method
                                // ends with this VAT number kept.
                                break;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (matchGermanyAsString.Success)
                {
                    invoice.VATNumber = matchGermanyAsString.Value;
                    try
                    {
                        if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                        {
                            break;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                else if (matchUKAsString.Success & !removespacestoolittlevat.Contains("INGB"))
                {
                    // The INGB check now looks at the whole joined line, so INGB anywhere on it
                    // blocks the UK match for that line.
                    invoice.VATNumber = matchUKAsString.Value;
                    try
                    {
                        if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                        {
                            break;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                else if (matchFrenchAsString.Success)
                {
                    invoice.VATNumber = matchFrenchAsString.Value;
                    try
                    {
                        if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                        {
                            break;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                else if (matchEUAsString.Success & !removespacestoolittlevat.Contains("INGB"))
                {
                    invoice.VATNumber = matchEUAsString.Value;
                    try
                    {
                        if(!string.IsNullOrEmpty(KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber))))
                        {
                            break;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }
        /// <summary>
        /// Search for the Creditor number based on the Chamber of Commerce (KvK) number found in the invoice
        /// </summary>
        /// <param name="invoice">Invoice Object</param>
        private static void FindCreditorAndKvkNumber(ref Invoice invoice)
        {
            // Filled once per call from the database and then scanned against every invoice line;
            // it stays empty if the query fails before any row is read.
            List<CreditorKvK> CreditorKvKList = new List<CreditorKvK>(); 

            using (OdbcConnection dBConnection = new OdbcConnection(connectionString))
            {
                try
                {
                    using (OdbcCommand queryCommand = dBConnection.CreateCommand())
                    {
                        // Columns are read by position: 0 creditor number, 1 KvK number, 2 default
                        // counter-account, 3 external customer id. The WHERE on
                        // tabNaw.NawKvkNummer keeps only rows with a non-empty KvK value.
                        queryCommand.CommandText = "SELECT vwKMBCredStam.NawFilNummer, tabNaw.NawKvkNummer, vwKMBCredStam.FinGegTegenRekening, vwKMBCredStam.FinGegNawOnsDebiteurNummer FROM KingSystem.tabNaw RIGHT OUTER JOIN KingSystem.vwKMBCredStam ON KingSystem.tabNaw.NawGid = KingSystem.vwKMBCredStam.NawGidje WHERE tabNaw.NawKvkNummer <> ''";
                        dBConnection.Open();
                        using (OdbcDataReader dataReader = queryCommand.ExecuteReader())
                        {
                            while (dataReader.Read())
                            {
                                // Only KvK values longer than seven characters are kept:
                                // "12345678" is kept, "1234567" dropped.
                                if (dataReader.GetValue(1).ToString().Length > 7)
                                {
                                    CreditorKvKList.Add(new CreditorKvK() {creditornumber = dataReader.GetValue(0).ToString(), kvk = dataReader.GetValue(1).ToString(), defaultledger = dataReader.GetValue(2).ToString(), externalcustomerid = dataReader.GetValue(3).ToString() });
                                }
                            }
                        }
                    }
                }
                catch (OdbcException odbcEx)
                {
                    // An ODBC failure is only logged; matching goes on with the rows read before
                    // the error, possibly none.
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("FindCreditorAndKvkNumber", odbcEx);
                    }
                }
            }
            if (CreditorKvKList.Count > 0)
            {
                // Lines form the outer loop and creditors the inner one, so the first line holding
                // any known KvK number decides, and within it the first creditor in query order
                // wins.
                foreach (var line in SplitInvoiceLines)
                {
                    foreach (CreditorKvK Creditor in CreditorKvKList)
                    {
                        Regex findnumber = new Regex(string.Format(@"\b{0}\b", Creditor.kvk));
                        System.Text.RegularExpressions.Match matchkvk = findnumber.Match(line);
                        // Each line is tried as is and with spaces and dots removed. For "KvK:
                        // 12.345.678" the raw text fails but "KvK:12345678" matches \b12345678\b;
                        // "KvK12345678" has no word boundary before the digits and fails both
                        // ways.
                        System.Text.RegularExpressions.Match matchkvkwithremove = findnumber.Match(line.Replace(" ", "").Replace(".", ""));
                        if (matchkvk.Success | matchkvkwithremove.Success)
                        {
                            // An OdbcException while setting CreditorNumber is ignored and the
                            // remaining fields are still filled.
                            try
                            {
                                invoice.CreditorNumber = Creditor.creditornumber;
                            }
                            catch (OdbcException)
                            {
                            }
                            // VATNumber holds the KvK number here, and MatchNumberType marks it as
                            // Kvk rather than Btw.
                            invoice.VATNumber = Creditor.kvk;
                            invoice.MatchNumberType = Convert.ToInt32(SELVINIA.Enums.Enums.MatchNumberType.Kvk);
                            invoice.ExternalCustomerID = Creditor.externalcustomerid;
                            // The creditor's own ledger is preferred; the configured default is
                            // used only when it has none and SetDefaultTegenrekening is true,
                            // otherwise LedgerNumber is left unchanged.
                            if (string.IsNullOrWhiteSpace(Creditor.defaultledger))
                            {
                                if (KingConfiguration.SetDefaultTegenrekening == true)
                                {
                                    invoice.LedgerNumber = KingConfiguration.DefaultTegenrekening;
                                }
                            }
                            else
                            {
                                invoice.LedgerNumber = Creditor.defaultledger;
                            }
                            return;
                        }
                    }
                }

            }
        }
        /// <summary>
        /// Search for the IBAN number and look up the Creditor number that belongs to it
        /// </summary>
        /// <param name="invoice">Invoice Object</param>
        private static void FindCreditorAndIBANNumber(ref Invoice invoice)
        {
            foreach (var line in SplitInvoiceLines)
            {
                // Each country code is listed with its IBAN length, once in space-separated groups
                // and once unbroken; since spaces are removed from the input, only the unbroken
                // forms can match.
                Regex FindIBANNumberRegex = new Regex(@"((NO)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{3}|(NO)[0-9A-Z]{13}|(BE)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}|(BE)[0-9A-Z]{14}|(DK|FO|FI|GL|NL)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{2}|(DK|FO|FI|GL|NL)[0-9A-Z]{16}|(MK|SI)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{3}|(MK|SI)[0-9A-Z]{17}|(BA|EE|KZ|LT|LU|AT)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}|(BA|EE|KZ|LT|LU|AT)[0-9A-Z]{18}|(HR|LI|LV|CH)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{1}|(HR|LI|LV|CH)[0-9A-Z]{19}|(BG|DE|IE|ME|RS|GB)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{2}|(BG|DE|IE|ME|RS|GB)[0-9A-Z]{20}|(GI|IL)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{3}|(GI|IL)[0-9A-Z]{21}|(AD|CZ|SA|RO|SK|ES|SE|TN)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}|(AD|CZ|SA|RO|SK|ES|SE|TN)[0-9A-Z]{22}|(PT)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{1}|(PT)[0-9A-Z]{23}|(IS|TR)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{2}|(IS|TR)[0-9A-Z]{24}|(FR|GR|IT|MC|SM)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{3}|(FR|GR|IT|MC|SM)[0-9A-Z]{25}|(AL|CY|HU|LB|PL)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}|(AL|CY|HU|LB|PL)[0-9A-Z]{26}|(MU)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{2}|(MU)[0-9A-Z]{28}|(MT)[0-9A-Z]{2}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{4}[ ][0-9A-Z]{3}|(MT)[0-9A-Z]{29})");
                // "IBAN: NL00 BANK 0123 4567 89" becomes ":NL00BANK0123456789", which matches NL
                // followed by 16 characters.
                System.Text.RegularExpressions.Match matchIBAN = FindIBANNumberRegex.Match(line.Replace("IBAN", "").Replace(" ", "").Replace(".", ""));
                if (matchIBAN.Success)
                {
                    // These are set as soon as an IBAN matches, even if no creditor is found, so
                    // without any creditor hit they hold the last IBAN matched.
                    invoice.VATNumber = matchIBAN.Value;
                    invoice.MatchNumberType = Convert.ToInt32(SELVINIA.Enums.Enums.MatchNumberType.IBAN);
                    string Creditor = KingDatabase.FindCreditorBasedOnIBAN(matchIBAN.Value);
                    if (!String.IsNullOrWhiteSpace(Creditor))
                    {
                        try
                        {
                            invoice.CreditorNumber = Creditor;
                        }
                        catch (OdbcException)
                        {
                            // An OdbcException while setting CreditorNumber moves on to the next
                            // line instead of stopping.
                            continue;
                        }
                        // Stops at the first IBAN that resolves to a creditor.
                        break;
                    }
                }
            }
        }
        

        public static void FindDebtorNumber(ref Invoice invoice, string[] SplitInvoiceLines, IKingDatabase _kingdatabase, KingConfig KingConfiguration)
        {
            List<Debtor> debtors = _kingdatabase.LoadDebtors(false);
            // Only debtors with a non-empty combined value take part; with none, the invoice is
            // left unchanged.
            if (debtors.Any(x => !string.IsNullOrEmpty(x.combined)))
            {
                foreach (Debtor debtor in debtors.Where(x => !string.IsNullOrEmpty(x.combined)))
                {
                    foreach (var line in SplitInvoiceLines)
                    {
                        Regex regex;
                        if (KingConfiguration.SalesInvoiceStripKingNumber == true)
                        {
                            // The first two characters are dropped and the rest parsed as an
                            // integer, which also drops leading zeros: "AB00123" is searched as
                            // 123. A remainder that is not a whole number makes Convert.ToInt32
                            // throw, and nothing here catches it.
                            regex = new Regex(string.Format(@"\b{0}\b", Convert.ToInt32((debtor.companyid).Remove(0, 2))));
                        }
                        else
                        {
                            regex = new Regex(string.Format(@"\b{0}\b", debtor.companyid));
                        }
                        
                        // The pattern text includes the two \b markers, four characters, so the
                        // number needs at least three characters: \b123\b (7) is searched, \b45\b
                        // (6) is skipped.
                        if (regex.ToString().Length > 6 && regex.Match(line).Success)
                        {
                            // CreditorNumber gets the full company id, not the stripped search
                            // number. With no break, any later matching debtor or line overwrites
                            // these fields, so the last match wins.
                            invoice.CreditorNumber = debtor.companyid;
                            invoice.CustomerName = debtor.companyname;
                            // Same ledger rule as for creditors, using the sales-invoice default
                            // and its switch.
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
                            // NoneVATCompany is read from KingConfigSingleton, not from the
                            // KingConfiguration parameter.
                            string kingVATCode = GetKingVatCode(invoice.InvoiceVATTarriff, invoice.CreditorNumber, Convert.ToBoolean(KingConfigSingleton.Instance.NoneVATCompany));
                            // A hyphen in the returned code marks it as uncertain; the flag is
                            // only ever set to true here, and all hyphens are removed from the
                            // stored code.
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
}
