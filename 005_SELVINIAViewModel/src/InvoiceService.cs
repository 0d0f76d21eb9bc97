/*
 * Supplies the invoice helpers used while preparing an invoice for export. They read the text
 * lines of the invoice PDF when none are cached, build temporary Invoice objects that seed new
 * split rows, and fill a description template from invoice and ledger data. They also decide
 * whether the current invoice and its split rows may be reported ready. GetInvoiceLines and
 * CreateTempInvoice are instance members reached through IInvoiceService, while
 * GenerateTempInvoice, GenerateDescription and isCurrentInvoiceValid are static, and
 * GenerateTempInvoice calls GenerateDescription for some line types. The validity checks share one
 * general error dialog, shown through ShowInvalidInvoiceMessage.
 */
using System;
using System.Linq;
using System.Windows;
using DevExpress.Mvvm;
using SELVINIA.AnalyzePDF;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType;

namespace SELVINIA.ViewModel
{
    public class InvoiceService : IInvoiceService
    {
        /// <summary>
        /// Returns the caller's lines unchanged when the array holds at least one entry. Only a
        /// null or empty array triggers a read of the PDF, so a caller can pass a previously read
        /// array back in and the file is not parsed again.
        /// </summary>
        public string[] GetInvoiceLines(string[] SplitInvoiceLines, string PDFLocation)
        {
            if (SplitInvoiceLines == null || SplitInvoiceLines?.Count() == 0)
            {
                try
                {
                    SplitInvoiceLines = Analyze.GetInvoiceLines(PDFLocation);
                }
                catch (Exception ex)
                {
                }
            }
            // Holds either the lines read from the PDF or, when the read threw, the same null or
            // empty array the caller passed in.
            return SplitInvoiceLines;
        }

        /// <summary>
        /// When SavedRows is false, the passed invoice is returned as is and no new object is
        /// built. When SavedRows is true, a fresh Invoice receives only the header fields copied
        /// below, so ledger, description and other fields keep their defaults.
        /// </summary>
        public Invoice CreateTempInvoice(bool SavedRows, Invoice invoice)
        {
            var invoiceline = new Invoice();
            if (SavedRows)
            {
                invoiceline.CurrencyCode = invoice.CurrencyCode;
                invoiceline.KingVATCode = invoice.KingVATCode;
                invoiceline.InvoiceVATTarriff = invoice.InvoiceVATTarriff;
                invoiceline.InvoiceBookingDate = invoice.InvoiceBookingDate;
                invoiceline.JournalRowDescription = invoice.JournalRowDescription;
                invoiceline.JournalrowReferenceNumber = invoice.JournalrowReferenceNumber;
                invoiceline.ExternalInvoiceID = invoice.ExternalInvoiceID;
                // The parent invoice's ID is carried over to the seed object.
                invoiceline.ID = invoice.ID;
                // Both totals start at zero, so the split row built from this seed begins without
                // an amount.
                invoiceline.InvoiceTotal = 0;
                invoiceline.InvoiceVATTotal = 0;
            }
            else
            {
                invoiceline = invoice;
            }
            return invoiceline;
        }

        /// <summary>
        /// Builds the seed Invoice for one saved split row. VAT code, ledger, currency and VAT
        /// tariff come from the saved row, while booking dates, ID and journal reference come from
        /// the current invoice. Both totals start at zero, and DoNotPerformKingChecks and
        /// UserIsEditing are set before any other property is assigned.
        /// </summary>
        public static Invoice GenerateTempInvoice(SplitInvoiceRow savedsplitrow, Invoice invoice,
                                                  FullyObservableCollection<Ledger> LedgerCollection_GAccount)
        {
            var invoiceline = new Invoice();
            invoiceline.DoNotPerformKingChecks = true;
            invoiceline.UserIsEditing = false;
            // A blank LineType on the saved row is replaced with "FAC" before it is read. That
            // value falls outside the description branch below.
            if (string.IsNullOrWhiteSpace(savedsplitrow.LineType))
            {
                savedsplitrow.LineType = "FAC";
            }
            invoiceline.KingVATCode = savedsplitrow.LineKingVATCode;
            invoiceline.LedgerNumber = savedsplitrow.LineLedgerNumber;
            invoiceline.CurrencyCode = savedsplitrow.LineCurrencyCode;
            invoiceline.InvoiceTotal = 0;
            invoiceline.InvoiceVATTarriff = savedsplitrow.LineVATTarriff;
            invoiceline.InvoiceVATTotal = 0;
            invoiceline.InvoiceBookingDate = invoice.InvoiceBookingDate;
            invoiceline.InvoiceCostBookingDate = invoice.InvoiceCostBookingDate;
            // Only the types "GREK", "KOR" and "KRD" get a generated description, built from the
            // configured GAccountDefaultDescription template. Any other type leaves
            // InvoiceDescription unset.
            if (savedsplitrow.LineType == "GREK" || savedsplitrow.LineType == "KOR" || savedsplitrow.LineType == "KRD")
                invoiceline.InvoiceDescription = InvoiceService.GenerateDescription(
                    KingConfigSingleton.Instance.GAccountDefaultDescription,
                    savedsplitrow.LineType,
                    invoice,
                    LedgerCollection_GAccount);
            invoiceline.JournalRowDescription = savedsplitrow.RowDescription;
            // The journal reference falls back to the external invoice ID when the invoice has
            // none of its own. For example, a whitespace-only reference with ExternalInvoiceID
            // "F123" gives "F123".
            if (string.IsNullOrWhiteSpace(invoice.JournalrowReferenceNumber))
            {
                invoiceline.JournalrowReferenceNumber = invoice.ExternalInvoiceID;
            }
            else
            {
                invoiceline.JournalrowReferenceNumber = invoice.JournalrowReferenceNumber;
            }

            invoiceline.ID = invoice.ID;
            return invoiceline;
        }

        /// <summary>
        /// Fills the placeholder tokens of DefaultDescription with invoice data, and a blank
        /// template gives an empty string. For "GREK", naam is looked up in the ledger list by
        /// GAccountCreditorNumber, and creditornummer is that number. For "KOR" and "KRD", both
        /// come from the invoice's CustomerName and CreditorNumber, and for other types they stay
        /// empty. Example: template "&lt;zoekcode&gt; &lt;factuurnummer&gt;&lt;leeg&gt;" with
        /// CompanyShortCode "ABC" and ExternalInvoiceID "42" gives "ABC 42".
        /// </summary>
        public static string GenerateDescription(string DefaultDescription, string Type, Invoice invoice,
                                                 FullyObservableCollection<Ledger> LedgerCollection_GAccount)
        {
            var zoekcode = "";
            var naam = "";
            var creditornummer = "";
            var klantnummer = "";
            var factuurnummer = "";
            if (!string.IsNullOrWhiteSpace(DefaultDescription))
            {
                if (Type == "GREK")
                {
                    if (!string.IsNullOrWhiteSpace(invoice.GAccountCreditorNumber))
                    {
                        // The Count check means FirstOrDefault always finds a match, so reading
                        // rksomschrijving cannot hit a null result. With no matching ledger, naam
                        // stays empty while creditornummer is still filled in.
                        if (
                            LedgerCollection_GAccount.Where(x => x.rksnummer == invoice.GAccountCreditorNumber).Count() >
                            0)
                        {
                            naam =
                                LedgerCollection_GAccount.FirstOrDefault(
                                    x => x.rksnummer == invoice.GAccountCreditorNumber).rksomschrijving;
                        }
                        creditornummer = invoice.GAccountCreditorNumber;
                    }
                }
                else if (Type == "KOR" || Type == "KRD")
                {
                    naam = invoice.CustomerName;
                    creditornummer = invoice.CreditorNumber;
                }
                // These three values are filled for every type, unlike naam and creditornummer.
                zoekcode = invoice.CompanyShortCode;
                klantnummer = invoice.ExternalCustomerID;
                factuurnummer = invoice.ExternalInvoiceID;
                // Tokens are replaced case-sensitively in this order. The "<leeg>" token is simply
                // removed, and a null field also removes its token, because string.Replace treats
                // a null replacement as empty.
                return DefaultDescription
                    .Replace("<bedrijfsnaam>", naam)
                    .Replace("<zoekcode>", zoekcode)
                    .Replace("<crediteurnummer>", creditornummer)
                    .Replace("<klantnummer>", klantnummer)
                    .Replace("<factuurnummer>", factuurnummer)
                    .Replace("<leeg>", "");
            }
            else
                return "";
        }

        /// <summary>
        /// Returns whether the invoice may be reported ready. The checks run in order and stop at
        /// the first failure. Document-type changes and imports without an invoice always pass, and
        /// a skipped invoice fails. Workflow imports need an active approver, and with no split
        /// rows the invoice's isInvoiceValid decides. Otherwise the invoice and every split row
        /// must be valid for split cost. Dialogs appear only when ComplainToUser is true, except
        /// after an exception.
        /// </summary>
        public static bool isCurrentInvoiceValid(ImportProcessType processType, Invoice invoice,
                                                 KingConfig KingConfiguration,
                                                 FullyObservableCollection<SplitInvoiceRow> SplitInvoiceCollection,
                                                 bool ComplainToUser, ref ISplashScreenService SplashScreenService,
                                                 ref IMessageBoxService MessageBoxService)
        {
            try
            {
                if (processType == ImportProcessType.ChangeDocumentType ||
                    processType == ImportProcessType.WithoutInvoice)
                {
                    return true;
                }
                if (invoice.SkipInvoice)
                {
                    ShowInvalidInvoiceMessage(ComplainToUser, ref SplashScreenService, ref MessageBoxService);
                    return false;
                }
                // The approver rule applies to ImportInvoice and KINGIMPORT with workflow enabled.
                // KINGIMPORT needs an approver even when RequireMinimumOneApprover is off.
                // Example: ImportInvoice with EnableWorkflow true and RequireMinimumOneApprover
                // false skips this check.
                if ((processType == ImportProcessType.ImportInvoice ||
                     processType == ImportProcessType.KINGIMPORT) &&
                    KingConfiguration.EnableWorkflow == true &&
                    (KingConfiguration.RequireMinimumOneApprover == true || processType == ImportProcessType.KINGIMPORT))
                {
                    if (!invoice.ApproveInvoiceCollection.Any(x => x.ActiveForThisWorkflow))
                    {
                        if (ComplainToUser)
                        {
                            // This path shows its own approver message rather than the general
                            // invalid-invoice message.
                            SplashScreenService.HideSplashScreen();
                            MessageBoxService.ShowMessage(
                                "In de configuratie is ingesteld dat minimaal één fiatteur moet worden gekoppeld aan elke factuur.",
                                "Minimaal één fiatteur vereist", MessageButton.OK, MessageIcon.Error);
                        }
                        return false;
                    }
                }

                if (!SplitInvoiceCollection.Any())
                {
                    if (!invoice.isInvoiceValid)
                    {
                        ShowInvalidInvoiceMessage(ComplainToUser, ref SplashScreenService, ref MessageBoxService);
                    }
                    return invoice.isInvoiceValid;
                }
                // Copies the invoice's skip flag onto every split row before the rows are
                // validated. Reaching this point means the skip check above saw the flag unset.
                foreach (var splitInvoiceRow in SplitInvoiceCollection)
                {
                    splitInvoiceRow.SkipInvoice = invoice.SkipInvoice;
                }

                // The invoice header is checked for split-cost validity before any single row, and
                // one failure is enough to stop.
                if (!invoice.isInvoiceValidForSplitCost)
                {
                    ShowInvalidInvoiceMessage(ComplainToUser, ref SplashScreenService, ref MessageBoxService);
                    return false;
                }

                foreach (var splitinvoicerow in SplitInvoiceCollection)
                {
                    if (!splitinvoicerow.isInvoiceValidForSplitCost)
                    {
                        ShowInvalidInvoiceMessage(ComplainToUser, ref SplashScreenService, ref MessageBoxService);
                        return false;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                // Any exception during the checks counts as invalid and always shows the general
                // message, even when ComplainToUser is false.
                ShowInvalidInvoiceMessage(true, ref SplashScreenService, ref MessageBoxService);
                return false;
            }
        }

        /// <summary>
        /// Does nothing when ComplainToUser is false. Otherwise it hides the splash screen before
        /// showing the general error box with a single OK button.
        /// </summary>
        private static void ShowInvalidInvoiceMessage(bool ComplainToUser,
                                                      ref ISplashScreenService SplashScreenService,
                                                      ref IMessageBoxService MessageBoxService)
        {
            if (!ComplainToUser)
            {
                return;
            }
            SplashScreenService.HideSplashScreen();
            MessageBoxService.Show("Deze factuur kan niet gereed worden gemeld voor exporteren naar King," + Environment.NewLine +
                                   "de factuur bevat nog één of meer fouten. Controleer de rode bolletjes.",
                                   "Factuur kan niet worden geëxporteerd", MessageButton.OK, MessageIcon.Error, MessageResult.OK);
        }
    }
}
