/*
 * Applies administration-specific and creditor-specific keywords to an invoice. Invoice-level
 * keywords ("INV") are searched for in the text lines of the invoice PDF. When one is found, it
 * changes the creditor, journal description, ledger or VAT code on the invoice, or it adds split
 * rows. Row-level keywords ("ROW") are matched against one line description, and the first hit is
 * returned. Keyword lists come from the injected IKeyword, PDF lines and seed invoices from
 * IInvoiceService, and new or saved split rows from ISplitInvoiceRow. All matching goes through
 * CheckLinesForKeyword, which turns each keyword word into a case-insensitive regex through
 * GenerateRegexString.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using DevExpress.Mvvm;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;

namespace SELVINIA.ViewModel
{
    public class KeywordService : IKeywordService
    {
        /// <summary>
        /// The three collaborators are set once in the constructor and are readonly. The class
        /// holds no other state.
        /// </summary>
        private readonly IKeyword _keyword;
        private readonly IInvoiceService _invoiceservice;
        private readonly ISplitInvoiceRow _splitinvoicerow;

        public KeywordService(IKeyword keyword,
                              IInvoiceService invoiceservice,
                              ISplitInvoiceRow splitinvoicerow)
        {
            _keyword = keyword;
            _invoiceservice = invoiceservice;
            _splitinvoicerow = splitinvoicerow;
        }

        /// <summary>
        /// Reads the PDF lines or reuses the ones given, then tests each "INV" keyword with a
        /// non-blank word against them. Each keyword that matches any line has its actions applied
        /// in list order, so a later matching keyword overwrites fields set by an earlier one.
        /// SplitInvoiceLines is passed by ref so the caller keeps any lines read here, and
        /// SplitInvoiceCollection may gain rows. CancelChangingCreditor blocks only the main
        /// creditor change.
        /// </summary>
        public void CheckKeywordsForCorrections(ref Invoice invoice, ref string[] SplitInvoiceLines,
                                                ref FullyObservableCollection<SplitInvoiceRow> SplitInvoiceCollection,
                                                bool CancelChangingCreditor, string AdministratieCode, string CreditorType,
                                                ref ISplashScreenService SplashScreenService,
                                                FullyObservableCollection<Ledger> LedgerCollection_GAccount)
        {
            // Nothing further happens when no lines can be obtained, which includes a failed PDF
            // read inside GetInvoiceLines.
            SplitInvoiceLines = _invoiceservice.GetInvoiceLines(SplitInvoiceLines, invoice.PDFLocation);
            if (SplitInvoiceLines == null || SplitInvoiceLines?.Count() == 0)
            { }
            else
            {
                // The keyword list is fetched once per call, using the creditor number the invoice
                // has before any keyword changes it.
                var keywords = GetKeywordsByAdministratieCodeAndCreditorNumber(AdministratieCode, invoice.CreditorNumber, CreditorType, "INV");
                if(keywords.Count > 0)
                {
                    // The splash text is set only when at least one keyword exists.
                    SplashScreenService.SetSplashScreenState("Controleren op sleutelwoorden...");
                    foreach (var keyword in keywords.Where(x => !string.IsNullOrWhiteSpace(x.Word)))
                    {
                        var keywordFound = CheckLinesForKeyword(SplitInvoiceLines, keyword);
                        if (keywordFound)
                        {
                            // Clears the VAT number first, then forces UserIsEditing to true just
                            // for the CreditorNumber assignment and restores its earlier value
                            // right after.
                            if (keyword.SetCreditor && !CancelChangingCreditor)
                            {
                                invoice.VATNumber = "";
                                var currentlyIsEditing = invoice.UserIsEditing;
                                invoice.UserIsEditing = true;
                                invoice.CreditorNumber = keyword.ExtraCreditorNumber;
                                invoice.UserIsEditing = currentlyIsEditing;
                            }
                            // The warehouse creditor is set only when the keyword does not change
                            // the main creditor, and both use ExtraCreditorNumber. If SetCreditor
                            // is on but cancelled by CancelChangingCreditor, neither creditor
                            // changes.
                            if (keyword.SetWarehouseCreditor && !keyword.SetCreditor)
                            {
                                invoice.WarehouseCreditorNumber = keyword.ExtraCreditorNumber;
                            }
                            if (keyword.SetJournalRowDescription)
                            {
                                invoice.JournalRowDescription = keyword.JournalRowDescription;
                            }
                            // Without split-row generation, the ledger and VAT code go straight
                            // onto the invoice. With GenerateSplitRow or GenerateSplitRowVAT, they
                            // go onto a new split row instead, and the invoice's own ledger and
                            // VAT code are left unchanged.
                            if (!keyword.GenerateSplitRow && !keyword.GenerateSplitRowVAT)
                            {
                                if (keyword.SetLedger)
                                {
                                    invoice.LedgerNumber = keyword.LedgerNumber;
                                }
                                if (keyword.SetVATCode)
                                {
                                    invoice.KingVATCode = keyword.KingVATCode;
                                }
                            }
                            else
                            {
                                var InvoiceContainsSavedSplitRows = false;
                                // When split rows already exist, at most one row is added per
                                // keyword, and only if no row has both the keyword's ledger and
                                // its VAT code. The test compares both values even when the
                                // keyword sets only one. Example: a keyword with ledger 8000 and
                                // VAT code 2 against an existing row 8000/1 still adds a row.
                                if (SplitInvoiceCollection.Count > 0)
                                {
                                    if (keyword.SetVATCode || keyword.SetLedger)
                                    {
                                        if (!SplitInvoiceCollection.Any(
                                            x => x.LineLedgerNumber == keyword.LedgerNumber &&
                                                 x.LineKingVATCode == keyword.KingVATCode))
                                        {
                                            // If any existing row is remembered for this creditor,
                                            // the seed is a fresh Invoice with header fields only
                                            // and zero totals, as built by CreateTempInvoice.
                                            // Otherwise the invoice itself is passed as the seed.
                                            if (SplitInvoiceCollection.Any(x => x.RememberForThisCreditor))
                                            {
                                                InvoiceContainsSavedSplitRows = true;
                                            }
                                            var invoiceline = _invoiceservice.CreateTempInvoice(InvoiceContainsSavedSplitRows, invoice);
                                            if (keyword.SetVATCode)
                                            {
                                                invoiceline.KingVATCode = keyword.KingVATCode;
                                            }
                                            if (keyword.SetLedger)
                                            {
                                                invoiceline.LedgerNumber = keyword.LedgerNumber;
                                            }

                                            // The new row is typed "FAC" and takes its
                                            // VAT-included setting from the configured
                                            // SplitRowsVATIncluded, converted with
                                            // Convert.ToBoolean.
                                            SplitInvoiceCollection.Add(_splitinvoicerow.AddNewSplitInvoiceRow(invoiceline,
                                                                                                              ref SplitInvoiceCollection,
                                                                                                              false,
                                                                                                              Convert.ToBoolean(
                                                                                                                  KingConfigSingleton
                                                                                                                      .Instance
                                                                                                                      .SplitRowsVATIncluded),
                                                                                                              "FAC",
                                                                                                              false,
                                                                                                              invoice.ID,
                                                                                                              true,
                                                                                                              // The row takes the keyword's ledger and VAT code, which the check above looks for.
                                                                                                              true));
                                        }
                                    }
                                }
                                else
                                {
                                    // With no split rows yet, the rows saved for this creditor
                                    // under the invoice's KingConfigID are loaded first. Each one
                                    // is added through GenerateTempInvoice, keeping its own
                                    // VATIncluded and LineType.
                                    var SplitRows = new FullyObservableCollection<SplitInvoiceRow>();
                                    foreach (
                                        var savedsplitrow in
                                        _splitinvoicerow.GetSavedSplitInvoicesByCreditorID(
                                            Convert.ToInt32(invoice.KingConfigID), invoice.CreditorNumber))
                                    {
                                        SplitRows.Add(savedsplitrow);
                                    }
                                    if (SplitRows.Any())
                                    {
                                        foreach (var savedsplitrow in SplitRows)
                                        {
                                            var invoiceline = InvoiceService.GenerateTempInvoice(savedsplitrow,
                                                                                                 invoice,
                                                                                                 LedgerCollection_GAccount);
                                            SplitInvoiceCollection.Add(_splitinvoicerow.AddNewSplitInvoiceRow(invoiceline,
                                                                                                              ref SplitInvoiceCollection,
                                                                                                              true,
                                                                                                              savedsplitrow
                                                                                                                  .VATIncluded,
                                                                                                              savedsplitrow
                                                                                                                  .LineType));
                                        }
                                        // Set once any saved row was added, so the keyword row
                                        // below gets a header-only seed with zero totals.
                                        InvoiceContainsSavedSplitRows = true;
                                    }

                                    // Same duplicate test as in the branch above, but it now also
                                    // sees the saved rows just added. If one of them already has
                                    // the keyword's ledger and VAT code, no extra row is created.
                                    if (keyword.SetVATCode || keyword.SetLedger)
                                    {
                                        if (!SplitInvoiceCollection.Any(
                                            x => x.LineLedgerNumber == keyword.LedgerNumber &&
                                                 x.LineKingVATCode == keyword.KingVATCode))
                                        {
                                            var invoiceline = _invoiceservice.CreateTempInvoice(
                                                InvoiceContainsSavedSplitRows, invoice);
                                            if (keyword.SetVATCode)
                                            {
                                                invoiceline.KingVATCode = keyword.KingVATCode;
                                            }
                                            if (keyword.SetLedger)
                                            {
                                                invoiceline.LedgerNumber = keyword.LedgerNumber;
                                            }

                                            SplitInvoiceCollection.Add(_splitinvoicerow.AddNewSplitInvoiceRow(invoiceline,
                                                                                                              ref SplitInvoiceCollection,
                                                                                                              false,
                                                                                                              Convert.ToBoolean(
                                                                                                                  KingConfigSingleton
                                                                                                                      .Instance
                                                                                                                      .SplitRowsVATIncluded),
                                                                                                              "FAC",
                                                                                                              false,
                                                                                                              invoice.ID,
                                                                                                              true,
                                                                                                              // The row takes the keyword's ledger and VAT code, which the check above looks for.
                                                                                                              true));
                                        }
                                    }
                                }
                            }
                            keywordFound = false;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Returns the first "ROW" keyword whose word matches LineDescription. Keywords are tried
        /// sorted by FilterType descending, so "EXACT" keywords come before "BEVAT" ones. A blank
        /// description or no match returns a new, empty Keyword rather than null, so callers tell a
        /// hit from a miss by the returned fields.
        /// </summary>
        public Keyword CheckRowMatchingKeywordsForCorrections(string LineDescription, string AdministratieCode,
                                                              string CreditorNumber, string CreditorType)
        {
            if (string.IsNullOrWhiteSpace(LineDescription))
            {
                return new Keyword();
            }

            // The single description is wrapped in an array so the same matcher used for PDF lines
            // applies to it.
            var linesplit = new[] { LineDescription };
            var keywords = GetKeywordsByAdministratieCodeAndCreditorNumber(AdministratieCode, CreditorNumber, CreditorType, "ROW");
            if(keywords.Count > 0)
            {
                foreach (var keyword in keywords.Where(x => !string.IsNullOrWhiteSpace(x.Word)).OrderByDescending(x => x.FilterType))
                {
                    if (CheckLinesForKeyword(linesplit, keyword))
                    {
                        return keyword;
                    }
                }
            }
            return new Keyword();
        }

        /// <summary>
        /// The two public methods pass "INV" and "ROW" as KeywordType.
        /// </summary>
        private List<Keyword> GetKeywordsByAdministratieCodeAndCreditorNumber(string AdministratieCode, string CreditorNumber,
                                                                              string CreditorType, string KeywordType)
        {
            return _keyword.GetKeywordsByAdministratieCodeAndCreditorNumber(AdministratieCode, CreditorNumber, CreditorType, KeywordType);
        }

        /// <summary>
        /// Returns true when any line matches the keyword. For "EXACT", the whole trimmed word
        /// forms one pattern. For "BEVAT", a word containing commas is split, and any one non-blank
        /// part matching is enough. Any other FilterType never matches. Example: a BEVAT word
        /// "rent, lease" matches a line containing "Lease", because each part is trimmed and
        /// matching ignores case.
        /// </summary>
        private bool CheckLinesForKeyword(string[] SplitInvoiceLines, Keyword keyword)
        {
            var regex_string = new Regex("");
            var result = false;
            if (keyword.FilterType == "EXACT")
            {
                if (!string.IsNullOrWhiteSpace(keyword.Word?.Trim()))
                {
                    regex_string = GenerateRegexString(keyword.Word?.Trim());
                    if (SplitInvoiceLines.Any(x => regex_string.IsMatch(x)))
                    {
                        result = true;
                    }
                }
            }
            else if (keyword.FilterType == "BEVAT")
            {
                if (!string.IsNullOrWhiteSpace(keyword.Word?.Trim()))
                {
                    // Only BEVAT treats commas as separators between alternatives. In an EXACT
                    // word, a comma stays literal text in the pattern.
                    if (keyword.Word.Contains(","))
                    {
                        var sepword = keyword.Word.Split(Convert.ToChar(","));
                        // Checking continues through the remaining parts after a hit, and result
                        // only ever changes from false to true.
                        foreach (var word in sepword)
                        {
                            if (!string.IsNullOrWhiteSpace(word.Trim()))
                            {
                                regex_string = GenerateRegexString(word?.Trim());
                                if (SplitInvoiceLines.Any(x => regex_string.IsMatch(x)))
                                {
                                    result = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        if (!string.IsNullOrWhiteSpace(keyword.Word?.Trim()))
                        {
                            regex_string = GenerateRegexString(keyword.Word?.Trim());
                            if (SplitInvoiceLines.Any(x => regex_string.IsMatch(x)))
                            {
                                result = true;
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Builds a case-insensitive pattern from the escaped keyword, so regex metacharacters in
        /// it match literally. A single word must stand alone: the lookarounds reject a word
        /// character directly before or after it, so "tax" matches "Tax:" but not "taxes". A
        /// keyword containing a space is matched anywhere, even inside longer words. A blank
        /// keyword yields an empty pattern that matches every line, but both callers pass only
        /// non-blank text.
        /// </summary>
        private Regex GenerateRegexString(string keyword)
        {
            var regex_string = new Regex("");
            if (!string.IsNullOrWhiteSpace(keyword))
            {
                if (keyword.Contains(" "))
                {
                    regex_string = new Regex(Regex.Escape(keyword), RegexOptions.IgnoreCase);
                }
                else
                {
                    regex_string = new Regex(@"(?<!\w)" + Regex.Escape(keyword) + @"(?!\w)", RegexOptions.IgnoreCase);
                }
            }
            return regex_string;
        }
    }
}
