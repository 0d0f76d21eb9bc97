/*
 * Reads UBL XML invoice files and maps them onto the application's Invoice, InvoiceItemLine and
 * Relation models, and checks that a matching PDF contains the invoice number. Every UBL read goes
 * through LoadUblDocument and then navigates from the root element with the UBL basic (cbc) and
 * aggregate (cac) namespaces. ProcessUBLInvoice resolves the creditor through a chain of
 * KingDatabase lookups (IBAN, then KvK, then VAT number), then fills the dates, totals and VAT
 * rows and maps each tariff to a King VAT code. ValidatePDF extracts the PDF text with iText and
 * writes the class-level KingConfiguration and AllPagesStrings as it works. ProcessUBLInvoice
 * reports a failed load in a message box, while the other readers let load exceptions reach their
 * caller.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows;
using System.Xml;
using System.Xml.Linq;
using DevExpress.Mvvm;
using SELVINIA.Common;
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Model;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using iText.Kernel.Pdf;
using iText.Kernel.Pdf.Canvas.Parser;
using iText.Kernel.Pdf.Canvas.Parser.Listener;
using static SELVINIA.Helpers.CleanUp;
using static SELVINIA.Enums.Enums;
using System.Collections.Concurrent;
using System.Xml.XPath;

namespace SELVINIA.AnalyzePDF
{
    public static partial class Analyze
    {
        /// <summary>
        /// Builds an Invoice from one UBL file for either a purchase import (ImportUBLInvoice) or a
        /// sales import (ImportUBLSalesInvoice). If the file is missing or cannot be loaded, the
        /// returned invoice keeps the defaults set below, with only PDFLocation taken from the
        /// input. Otherwise the creditor or customer number is resolved first, because the ledger
        /// lookup and every VAT code lookup below take invoice.CreditorNumber as input.
        /// </summary>
        public static Invoice ProcessUBLInvoice(string InvoiceToProcess, ref KingConfig kingconfig, ImportProcessType process, IKingDatabase _kingdatabase, IMessageBoxService MessageBoxService, ISplashScreenService SplashScreenService)
        {
            // UBL elements are namespace-qualified, so every Element call must combine one of
            // these namespaces with the local name; a bare local name would find nothing.
            XNamespace cbcNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2");
            XNamespace cacNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2");

            //Setup the default invoice.
            var invoice = new Invoice()
            {
                //External invoice data,
                CreditorNumber = "",
                CustomerName = "",
                ExternalCustomerID = "",
                ExternalInvoiceID = "",
                InvoiceDate = DateTime.MinValue,
                InvoiceCostBookingDate = DateTime.MinValue,
                InvoiceBookingDate = DateTime.MinValue,
                InvoiceDueDate = DateTime.MinValue,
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
                MatchNumberType = Convert.ToInt32(MatchNumberType.Btw)
            };

            // Without this check the method returns the default invoice, with empty strings,
            // DateTime.MinValue dates and null amounts.
            if (File.Exists(InvoiceToProcess))
            {
                // Starts as null so that a failed load leaves it null and the block at the next
                // check is skipped, returning the defaults.
                XElement xmlinvoice = null;
                try
                {
                    xmlinvoice = LoadUblDocument(InvoiceToProcess);
                }
                catch (Exception ex)
                {
                    // The splash screen is hidden while the warning is shown and is shown again
                    // afterwards, so processing continues with the splash visible and the invoice
                    // is returned with its defaults.
                    SplashScreenService.HideSplashScreen();
                    MessageBoxService.Show(string.Format("Fout bij verwerken factuur \"{0}\"{1}{1}Foutmelding: {2}.", InvoiceToProcess, Environment.NewLine, ex.Message), "Fout bij verwerken factuur", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK);
                    SplashScreenService.ShowSplashScreen();
                }
                if (xmlinvoice != null)
                {
                    // Only purchase invoices look up the supplier as a creditor; sales invoices
                    // take their number from the customer party further down.
                    if (process == ImportProcessType.ImportUBLInvoice)
                    {
                        //Get CreditorNumber from the IBAN
                        if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                        {
                            // The IBAN is read from the payee account under PaymentMeans first,
                            // and from the supplier party's FinancialAccount only when the first
                            // gives an empty string.
                            string rekeningnummernl = "";
                            rekeningnummernl = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "PaymentMeans")?.Element(cacNamespace + "PayeeFinancialAccount"), "ID", cbcNamespace);
                            if (rekeningnummernl == "")
                            {
                                rekeningnummernl = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "FinancialAccount"), "ID", cbcNamespace);
                            }
                            // VATNumber holds the IBAN at this point. Each later step that runs
                            // overwrites it, so after the chain VATNumber and MatchNumberType
                            // describe the last identifier tried, whether or not its lookup found
                            // a creditor.
                            invoice.VATNumber = rekeningnummernl;
                            // CreditorNumber is still the empty string from the initializer here,
                            // so the IBAN lookup is always the first one attempted.
                            invoice.CreditorNumber = KingDatabase.FindCreditorBasedOnIBAN(invoice.VATNumber);
                            invoice.MatchNumberType = Convert.ToInt32(MatchNumberType.IBAN);
                        }
                        // Runs only when the IBAN lookup returned a blank number; the supplier's
                        // legal-entity CompanyID is used as the KvK number.
                        if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                        {
                            invoice.VATNumber = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyLegalEntity"), "CompanyID", cbcNamespace);
                            //Get CreditorNumber from the KvK number
                            invoice.CreditorNumber = KingDatabase.GetCreditorBasedOnKvkNumber(invoice.VATNumber);
                            invoice.MatchNumberType = Convert.ToInt32(MatchNumberType.Kvk);
                        }
                        if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                        {
                            // Dots and spaces are stripped from the tax scheme CompanyID, for
                            // example "NL 123.456.789.B01" becomes "NL123456789B01".
                            // CleanUpVATNumber is then applied to the value passed to the lookup
                            // only, so the stored VATNumber keeps just the stripped form.
                            invoice.VATNumber = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyTaxScheme"), "CompanyID", cbcNamespace)?.Replace(".", "")?.Replace(" ", ""); ;
                            //Get CreditorNumber from the VAT number
                            invoice.CreditorNumber = KingDatabase.CheckVATNumberExists(CleanUpVATNumber(invoice.VATNumber));
                            invoice.MatchNumberType = Convert.ToInt32(MatchNumberType.Btw);
                        }
                    }
                    // The customer party supplies the external customer ID for purchases and the
                    // number itself for sales.
                    XElement customer = xmlinvoice.Element(cacNamespace + "AccountingCustomerParty");
                    // Get ExternalCustomerId
                    if (process == ImportProcessType.ImportUBLInvoice)
                    {
                        // Three account IDs are tried in a fixed order (customer-assigned,
                        // supplier-assigned, additional), and the first non-blank one wins.
                        invoice.ExternalCustomerID = GetXElementValueOrEmptyString(customer, "CustomerAssignedAccountID", cbcNamespace);
                        if (string.IsNullOrWhiteSpace(invoice.ExternalCustomerID))
                        {
                            invoice.ExternalCustomerID = GetXElementValueOrEmptyString(customer, "SupplierAssignedAccountID", cbcNamespace);
                        }
                        if (string.IsNullOrWhiteSpace(invoice.ExternalCustomerID))
                        {
                            invoice.ExternalCustomerID = GetXElementValueOrEmptyString(customer, "AdditionalAccountID", cbcNamespace);
                        }
                        // The database is asked only when the XML gave no ID and a creditor was
                        // found; an empty answer leaves the ID blank.
                        if (string.IsNullOrWhiteSpace(invoice.ExternalCustomerID) && !string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                        {
                            var foundexternalcustomerid = KingDatabase.GetExternalCustomerID(invoice.CreditorNumber);
                            if (foundexternalcustomerid != "")
                            {
                                invoice.ExternalCustomerID = foundexternalcustomerid;
                            }
                        }
                    }
                    else if (process == ImportProcessType.ImportUBLSalesInvoice)
                    {
                        // For sales invoices the customer's account ID is stored in CreditorNumber
                        // as written, with no database lookup, using the same three-ID order as
                        // above.
                        invoice.CreditorNumber = GetXElementValueOrEmptyString(customer, "CustomerAssignedAccountID", cbcNamespace);
                        if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                        {
                            invoice.CreditorNumber = GetXElementValueOrEmptyString(customer, "SupplierAssignedAccountID", cbcNamespace);
                        }
                        if (string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                        {
                            invoice.CreditorNumber = GetXElementValueOrEmptyString(customer, "AdditionalAccountID", cbcNamespace);
                        }
                    }

                    //Get to LedgerNumber (if debtornumber or creditornumber field was filled) - based on default ledger number in the Relation Module
                    if (!string.IsNullOrWhiteSpace(invoice.CreditorNumber))
                    {
                        // A default ledger stored for the relation takes precedence; the
                        // configured fallback ledgers below are used only when this returns an
                        // empty string.
                        string defaultledgernumber = KingDatabase.GetDefaultLedgerNumber(invoice.CreditorNumber);
                        if (defaultledgernumber != "")
                        {
                            invoice.LedgerNumber = defaultledgernumber;
                        }
                        else
                        {
                            // Each fallback applies only to its own process type and only when its
                            // config flag is set; otherwise LedgerNumber stays "".
                            if (process == ImportProcessType.ImportUBLInvoice && kingconfig.SetDefaultTegenrekening == true)
                            {
                                invoice.LedgerNumber = kingconfig.DefaultTegenrekening;
                            }
                            if (process == ImportProcessType.ImportUBLSalesInvoice && kingconfig.SetDefaultTegenrekeningSalesInvoice == true)
                            {
                                invoice.LedgerNumber = kingconfig.DefaultTegenrekeningSalesInvoice;
                            }
                        }
                    }

                    // Get the external invoice number
                    invoice.ExternalInvoiceID = GetXElementValueOrEmptyString(xmlinvoice, "ID", cbcNamespace);

                    // Get the invoice date
                    DateTime.TryParse(GetXElementValueOrEmptyString(xmlinvoice, "IssueDate", cbcNamespace), CultureInfo.CurrentCulture, DateTimeStyles.None, out DateTime invoicedate);
                    // TryParse uses the current culture and sets the result to DateTime.MinValue
                    // on failure, so a missing or unparsable IssueDate leaves InvoiceDate at
                    // MinValue.
                    invoice.InvoiceDate = invoicedate;

                    // Get the due date
                    DateTime.TryParse(GetXElementValueOrEmptyString(xmlinvoice, "DueDate", cbcNamespace), CultureInfo.CurrentCulture, DateTimeStyles.None, out DateTime duedate);
                    invoice.InvoiceDueDate = duedate;
                    // MinValue serves as the "not found" marker here, so the PaymentMeans
                    // PaymentDueDate is tried only when the header DueDate is absent or
                    // unparsable.
                    if (invoice.InvoiceDueDate == DateTime.MinValue)
                    {
                        DateTime.TryParse(GetXElementValueOrEmptyString(xmlinvoice?.Element(cacNamespace + "PaymentMeans"), "PaymentDueDate", cbcNamespace), CultureInfo.CurrentCulture, DateTimeStyles.None, out duedate);
                        invoice.InvoiceDueDate = duedate;
                    }

                    // Currency
                    invoice.CurrencyCode = GetXElementValueOrEmptyString(xmlinvoice, "DocumentCurrencyCode", cbcNamespace);

                    // Get the invoice total
                    invoice.InvoiceTotal = GetXElementValueOrEmptyDecimal(xmlinvoice.Element(cacNamespace + "LegalMonetaryTotal"), "PayableAmount", cbcNamespace);

                    // Get the VAT totals
                    invoice.InvoiceVATTotal = GetXElementValueOrEmptyDecimal(xmlinvoice.Element(cacNamespace + "TaxTotal"), "TaxAmount", cbcNamespace);

                    //Get the VAT Rows
                    var FoundInvoiceVATRows = new List<FoundInvoiceVATRow>();
                    // The header VAT total above comes from the first TaxTotal only, while this
                    // loop collects TaxSubtotal rows from every TaxTotal element. Each row gets
                    // its own King VAT code lookup.
                    foreach (XElement element in xmlinvoice.Elements(cacNamespace + "TaxTotal")?.Elements(cacNamespace + "TaxSubtotal"))
                    {
                        var invoicevatrow = new FoundInvoiceVATRow();
                        // Each dot is replaced by a comma before conversion, so a UBL amount such
                        // as "1250.00" is passed to ConvertToCurrency as "1250,00".
                        invoicevatrow.InvoiceLineTotal = CleanUp.ConvertToCurrency(element?.Element(cbcNamespace + "TaxableAmount")?.Value.Replace(".", ","));
                        invoicevatrow.InvoiceVATTarriff = CleanUp.ConvertToCurrency(element?.Element(cacNamespace + "TaxCategory")?.Element(cbcNamespace + "Percent")?.Value.Replace(".", ","));
                        // A tariff of 0 triggers a second read of a Percent element placed
                        // directly under TaxSubtotal instead of under TaxCategory.
                        if (invoicevatrow.InvoiceVATTarriff == 0)
                        {
                            invoicevatrow.InvoiceVATTarriff = CleanUp.ConvertToCurrency(element?.Element(cbcNamespace + "Percent")?.Value.Replace(".", ","));
                        }
                        invoicevatrow.InvoiceVATTotal = CleanUp.ConvertToCurrency(element.Element(cbcNamespace + "TaxAmount")?.Value.Replace(".", ","));
                        // The row's code depends on the tariff, the resolved creditor number and
                        // the company's NoneVATCompany setting.
                        invoicevatrow.KingVATCode = _kingdatabase.GetKingVATCodeRow(invoicevatrow.InvoiceVATTarriff, invoice.CreditorNumber, Convert.ToBoolean(kingconfig.NoneVATCompany));
                        // In UBL the TaxableAmount of a subtotal is the base before tax, so the
                        // row is marked as VAT-exclusive.
                        invoicevatrow.VATIncluded = false;
                        FoundInvoiceVATRows.Add(invoicevatrow);
                    }
                    // All rows are kept on the invoice whatever their count; only the single-row
                    // and no-row cases below change the header tariff.
                    invoice.FoundInvoiceVATRows = FoundInvoiceVATRows;
                    //Use the VAT row if exactly one was found
                    if (FoundInvoiceVATRows.Count == 1)
                    {
                        // With exactly one row, that row's tax amount replaces the header
                        // TaxAmount read earlier. For example, a single subtotal with TaxAmount
                        // 21.00 sets InvoiceVATTotal to 21.00.
                        invoice.InvoiceVATTotal = FoundInvoiceVATRows.First().InvoiceVATTotal;
                        if (FoundInvoiceVATRows.First().InvoiceVATTarriff != null)
                        {
                            invoice.InvoiceVATTarriff = FoundInvoiceVATRows.First().InvoiceVATTarriff;
                        }
                        else invoice.InvoiceVATTarriff = KingDatabase.GetVATHigh();
                    }
                    else if (FoundInvoiceVATRows.Count == 0)
                    {
                        // With no subtotal rows the tariff falls back to the high VAT rate from
                        // the database. With two or more rows, InvoiceVATTarriff keeps its initial
                        // null.
                        invoice.InvoiceVATTarriff = KingDatabase.GetVATHigh();
                    }
                    // The invoice-level code is looked up from the header tariff, which is null
                    // when there were several VAT rows.
                    var kingvatcode = _kingdatabase.GetKingVATCodeRow(invoice.InvoiceVATTarriff, invoice.CreditorNumber, Convert.ToBoolean(kingconfig.NoneVATCompany));
                    // A code containing "-" marks an uncertain match: the flag is set here, and
                    // the dash is stripped before the code is stored.
                    if (kingvatcode?.Contains("-") == true)
                    {
                        invoice.NotSureAboutVATCode = true;
                    }
                    if (kingvatcode != "")
                    {
                        invoice.KingVATCode = kingvatcode.Replace("-", "");
                    }
                }
            }
            // Returned in every case. When the file was missing or could not be read, it holds
            // only the defaults.
            return invoice;
        }

        /// <summary>
        /// Returns one InvoiceItemLine per cac:InvoiceLine under the root, in document order; no
        /// other line element names are read. Load errors are not caught here and reach the caller.
        /// </summary>
        public static List<InvoiceItemLine> GetItemLinesFromUBL(string ubllocation)
        {
            List<InvoiceItemLine> invoicelines = new List<InvoiceItemLine>();
            XNamespace cbcNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2");
            XNamespace cacNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2");
            XElement xmlinvoice = LoadUblDocument(ubllocation);
            foreach (XElement line in xmlinvoice.Elements(cacNamespace + "InvoiceLine"))
            {
                // Defaults of 0 and "" remain for any value the line does not contain.
                var lineid = 0;
                decimal InvoicedQuantity = 0;
                decimal LineExtensionAmount = 0;
                decimal LineExtensionTaxPercent = 0;
                decimal LineExtensionTaxableAmount = 0;
                decimal LineExtensionTaxAmount = 0;
                var BuyersItemIdentification = "";
                var SellersItemName = "";
                var SellersItemDescription = "";
                var SellersItemIdentification = "";
                decimal LineExtensionBasePriceAmount = 0;
                if (line != null)
                {
                    // A line ID that is not numeric text, or is empty, leaves lineid at 0.
                    int.TryParse(GetXElementValueOrEmptyString(line, "ID", cbcNamespace), out lineid);
                    InvoicedQuantity = GetXElementValueOrEmptyDecimal(line, "InvoicedQuantity", cbcNamespace);
                    LineExtensionAmount = GetXElementValueOrEmptyDecimal(line, "LineExtensionAmount", cbcNamespace);
                    // Only the first TaxSubtotal of the line's first TaxTotal is read. A Percent
                    // of zero or absent there is retried under its TaxCategory.
                    LineExtensionTaxPercent = GetXElementValueOrEmptyDecimal(line.Element(cacNamespace + "TaxTotal")?.Element(cacNamespace + "TaxSubtotal"), "Percent", cbcNamespace);
                    if (LineExtensionTaxPercent == decimal.Zero)
                    {
                        LineExtensionTaxPercent = GetXElementValueOrEmptyDecimal(line.Element(cacNamespace + "TaxTotal")?.Element(cacNamespace + "TaxSubtotal")?.Element(cacNamespace + "TaxCategory"), "Percent", cbcNamespace);
                    }
                    // Taxable and tax amounts come from the same first TaxSubtotal as the
                    // percentage.
                    LineExtensionTaxableAmount = GetXElementValueOrEmptyDecimal(line.Element(cacNamespace + "TaxTotal")?.Element(cacNamespace + "TaxSubtotal"), "TaxableAmount", cbcNamespace);
                    LineExtensionTaxAmount = GetXElementValueOrEmptyDecimal(line.Element(cacNamespace + "TaxTotal")?.Element(cacNamespace + "TaxSubtotal"), "TaxAmount", cbcNamespace);
                    SellersItemName = GetXElementValueOrEmptyString(line.Element(cacNamespace + "Item"), "Name", cbcNamespace);
                    SellersItemDescription = GetXElementValueOrEmptyString(line.Element(cacNamespace + "Item"), "Description", cbcNamespace);
                    BuyersItemIdentification = GetXElementValueOrEmptyString(line.Element(cacNamespace + "Item")?.Element(cacNamespace + "BuyersItemIdentification"), "ID", cbcNamespace);
                    SellersItemIdentification = GetXElementValueOrEmptyString(line.Element(cacNamespace + "Item")?.Element(cacNamespace + "SellersItemIdentification"), "ID", cbcNamespace);
                    // PriceAmount under cac:Price is the per-unit price, stored separately from
                    // the line total in LineExtensionAmount.
                    LineExtensionBasePriceAmount = GetXElementValueOrEmptyDecimal(line.Element(cacNamespace + "Price"), "PriceAmount", cbcNamespace);
                }
                invoicelines.Add(new InvoiceItemLine { BuyersItemIdentification = BuyersItemIdentification, InvoicedQuantity = InvoicedQuantity, ItemTaxPercentage = LineExtensionTaxPercent, LineExtensionAmount = LineExtensionAmount, LineID = lineid, PriceAmount = LineExtensionBasePriceAmount, SellersItemDescription = SellersItemDescription, SellersItemName = SellersItemName, SellersItemIdentification = SellersItemIdentification, TaxableAmount = LineExtensionTaxableAmount, TaxAmount = LineExtensionTaxAmount });
            }
            return invoicelines;
        }

        /// <summary>
        /// Builds a Relation for the supplier (AccountingSupplierParty) of a UBL invoice, for
        /// creating or completing a creditor record. No database lookups are made. A missing file
        /// returns the all-empty relation set up below, and load errors reach the caller.
        /// </summary>
        public static Relation ProcessUBLInvoiceCreditorInformation(string InvoiceToProcess)
        {
            XNamespace xsiNamespace = XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance");
            XNamespace cbcNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2");
            XNamespace cacNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2");
            XNamespace ccNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2");

            //Setup the default relation.
            var Relation = new Relation()
            {
                //default
                City = "",
                CompanyName = "",
                CompanyName2 = "",
                CountryCode = "",
                CreditorNumber = "",
                HouseNumber = "",
                IBANNumber = "",
                KingVATCode = "",
                KingZoekcode = "",
                KvKNumber = "",
                LedgerNumber = "",
                PostalCode = "",
                StreetName = "",
                VATNumber = ""
            };

            if (File.Exists(InvoiceToProcess))
            {
                // Not wrapped in try/catch, unlike ProcessUBLInvoice.
                XElement xmlinvoice = LoadUblDocument(InvoiceToProcess);

                //Get kvknummer
                Relation.KvKNumber = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyLegalEntity"), "CompanyID", cbcNamespace);

                //Get IBAN
                string rekeningnummernl = "";
                // Same IBAN order as in ProcessUBLInvoice: the PaymentMeans payee account first,
                // then the supplier's FinancialAccount.
                rekeningnummernl = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "PaymentMeans")?.Element(cacNamespace + "PayeeFinancialAccount"), "ID", cbcNamespace);
                if (rekeningnummernl == "")
                {
                    rekeningnummernl = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "FinancialAccount"), "ID", cbcNamespace);
                }

                Relation.IBANNumber = rekeningnummernl;

                //Get VAT Number
                Relation.VATNumber = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyTaxScheme"), "CompanyID", cbcNamespace)?.Replace(".", "")?.Replace(" ", ""); ;

                //Get the creditor name from the accounting supplier
                Relation.CompanyName = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyName"), "Name", cbcNamespace);
                //Get the creditor contactpersoon from the accounting supplier
                Relation.CompanyName2 = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingSupplierParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "Contact"), "Name", cbcNamespace);
                // When the contact name equals the company name, the second name line is cleared
                // so the same name is not stored twice.
                if (Relation.CompanyName == Relation.CompanyName2)
                {
                    Relation.CompanyName2 = "";
                }

                //Get the creditor street from the accounting supplier
                var tempaddress = xmlinvoice.Element(cacNamespace + "AccountingSupplierParty").Element(cacNamespace + "Party").Element(cacNamespace + "PostalAddress");
                // House number and street name are split out of this single StreetName value.
                var tempstreetname = GetXElementValueOrEmptyString(tempaddress, "StreetName", cbcNamespace);

                //Get the creditor housenumber based on the street name - house number extraction
                Relation.HouseNumber = ExtractHouseNumber(tempstreetname);
                // StreetName is set only when a house number was found; otherwise it stays "". For
                // example, "Hoofdstraat 12 A" gives HouseNumber "12 A" and StreetName
                // "Hoofdstraat".
                if (!string.IsNullOrWhiteSpace(Relation.HouseNumber))
                {
                    // Replace removes every occurrence of the house number text, and Trim removes
                    // the spaces left at its edges.
                    Relation.StreetName = tempstreetname.Replace(Relation.HouseNumber, "").Trim();
                }

                //Get the creditor postalcode from the accounting supplier
                Relation.PostalCode = GetXElementValueOrEmptyString(tempaddress, "PostalZone", cbcNamespace);

                //Get the creditor city from the accounting supplier
                Relation.City = GetXElementValueOrEmptyString(tempaddress, "CityName", cbcNamespace)?.ToUpper();

                //Get the creditor country code from the accounting supplier
                Relation.CountryCode = GetXElementValueOrEmptyString(tempaddress?.Element(cacNamespace + "Country"), "IdentificationCode", cbcNamespace);


            }

            return Relation;

        }

        /// <summary>
        /// Same mapping as ProcessUBLInvoiceCreditorInformation, read from AccountingCustomerParty
        /// instead. The IBAN comes only from the customer party's FinancialAccount, with no
        /// PaymentMeans fallback, because the PaymentMeans payee account is the supplier's.
        /// </summary>
        public static Relation ProcessUBLInvoiceDebtorInformation(string InvoiceToProcess)
        {
            XNamespace cbcNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2");
            XNamespace cacNamespace = XNamespace.Get("urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2");

            //Setup the default relation.
            var Relation = new Relation()
            {
                //default
                City = "",
                CompanyName = "",
                CompanyName2 = "",
                CountryCode = "",
                CreditorNumber = "",
                HouseNumber = "",
                IBANNumber = "",
                KingVATCode = "",
                KingZoekcode = "",
                KvKNumber = "",
                LedgerNumber = "",
                PostalCode = "",
                StreetName = "",
                VATNumber = ""
            };

            if (File.Exists(InvoiceToProcess))
            {
                // Load errors are not caught here and reach the caller.
                XElement xmlinvoice = LoadUblDocument(InvoiceToProcess);

                //Get kvknummer
                Relation.KvKNumber = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingCustomerParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyLegalEntity"), "CompanyID", cbcNamespace);

                //Get IBAN
                Relation.IBANNumber = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingCustomerParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "FinancialAccount"), "ID", cbcNamespace);

                //Get VAT Number
                Relation.VATNumber = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingCustomerParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyTaxScheme"), "CompanyID", cbcNamespace)?.Replace(".", "")?.Replace(" ", ""); ;

                //Get the Relation name from the accounting customer
                Relation.CompanyName = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingCustomerParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PartyName"), "Name", cbcNamespace);

                //Get the Relation contactpersoon from the accounting customer
                Relation.CompanyName2 = GetXElementValueOrEmptyString(xmlinvoice.Element(cacNamespace + "AccountingCustomerParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "Contact"), "Name", cbcNamespace);
                // As in the creditor variant, a contact name equal to the company name is dropped.
                if (Relation.CompanyName == Relation.CompanyName2)
                {
                    Relation.CompanyName2 = "";
                }

                //Get the Relation street from the accounting customer
                var tempaddress = xmlinvoice.Element(cacNamespace + "AccountingCustomerParty")?.Element(cacNamespace + "Party")?.Element(cacNamespace + "PostalAddress");
                // Unlike the creditor variant, this chain uses ?. at each step, so a missing
                // address yields null here rather than an exception.
                var tempstreetname = GetXElementValueOrEmptyString(tempaddress, "StreetName", cbcNamespace);

                //Get the Relation housenumber based on the street name - house number extraction
                Relation.HouseNumber = ExtractHouseNumber(tempstreetname);
                // StreetName stays "" when no house number was extracted.
                if (!string.IsNullOrWhiteSpace(Relation.HouseNumber))
                {
                    Relation.StreetName = tempstreetname.Replace(Relation.HouseNumber, "").Trim();
                }

                //Get the Relation postalcode from the accounting customer
                Relation.PostalCode = GetXElementValueOrEmptyString(tempaddress, "PostalZone", cbcNamespace);

                //Get the Relation city from the accounting customer
                Relation.City = GetXElementValueOrEmptyString(tempaddress, "CityName", cbcNamespace)?.ToUpper();

                //Get the Relation country code from the accounting customer
                Relation.CountryCode = GetXElementValueOrEmptyString(tempaddress?.Element(cacNamespace + "Country"), "IdentificationCode", cbcNamespace);


            }

            return Relation;

        }

        /// <summary>
        /// Returns the part of a street line that is taken as the house number, trimmed, or "" for
        /// blank input or input with no digit. In the usual path the first word containing a digit
        /// starts the number, and every word after it is appended. For example, "Hoofdstraat 12 A"
        /// gives "12 A", while "12 Main Street" gives the whole string.
        /// </summary>
        public static string ExtractHouseNumber(string tempstreetname)
        {
            var housenumber = "";
            if (!string.IsNullOrWhiteSpace(tempstreetname))
            {
                // The line is split on single spaces, so consecutive spaces produce empty words
                // that still take up an index.
                string[] words = tempstreetname.Split(Convert.ToChar(" "));
                // Tracks the index of the word being handled; it advances once for each word
                // without a digit and once for each word appended to the result.
                var wordreversecounter = 0;
                // Direction of travel: +1 appends words after the number, and -1 switches to
                // prepending earlier words.
                var wordplusminus = 1;
                foreach (string word in words)
                {
                    // A word counts as part of a house number as soon as it contains any digit,
                    // for example "12", "12a" or "3-5".
                    Regex hasdigit = new Regex(@"\d");
                    if (hasdigit.IsMatch(word))
                    {
                        // Ensures the switch to backward travel happens at most once per digit
                        // word.
                        var gofarther = false;
                        //Start loop
                        for (var i = wordreversecounter; i <= words.Count() - 1; i++)
                        {
                            if (i >= wordreversecounter)
                            {
                                // The switch to backward travel happens only when the word at the
                                // current index equals the text collected so far, for example when
                                // a number word is directly repeated, as in "5 5".
                                if (words[wordreversecounter] == housenumber.Trim() && gofarther == false)
                                {
                                    //we went the wrong way, now go backwards
                                    wordplusminus = -1;
                                    wordreversecounter = wordreversecounter + wordplusminus; //upcoming word
                                    gofarther = true;
                                }
                                //checks if wordplusminus == -1
                                if (wordplusminus == -1)
                                {

                                    // A negative index means no earlier word is left to prepend.
                                    if (wordreversecounter < 0)
                                    {
                                        // no more words backwards possible
                                        break;
                                    }
                                    // In backward mode each earlier word is placed in front of the
                                    // collected text.
                                    housenumber = words[wordreversecounter] + " " + housenumber.Trim();
                                    if (wordreversecounter == 0)
                                    {
                                        //last word backwards reached - stop completely
                                        break;
                                    }
                                    continue;
                                }
                                else
                                {
                                    // In forward mode the word is appended with a leading space,
                                    // which the final Trim removes. Because the index and i both
                                    // advance by one, the loop runs to the last word.
                                    housenumber = housenumber + " " + words[wordreversecounter];
                                    wordreversecounter = wordreversecounter + wordplusminus;
                                    continue;
                                }
                            }
                        }
                    }
                    else
                    {
                        // Words without a digit only move the index, so at the first digit word
                        // the index equals that word's position.
                        wordreversecounter = wordreversecounter + wordplusminus;
                    }
                }
            }
            // Trimming removes the leading space added by the first forward append, for example "
            // 12 A" becomes "12 A".
            return housenumber.Trim();
        }

        /// <summary>
        /// Returns the PDF path when the text of the PDF contains the UBL invoice number, and ""
        /// otherwise. A number is first sought line by line with the invoice-number pattern; if
        /// that candidate does not match, the whole joined text is searched for the number. With or
        /// without a leading "AS " counts as a match in both checks.
        /// </summary>
        public static string ValidatePDF(string file, string ExternalInvoiceID, KingConfig KingConfig)
        {
            // Stores the config in the class-level field, whose OwnVATID is read while rejecting
            // candidates below.
            KingConfiguration = KingConfig;
            var InvoiceNumberByRegex = "";
            using (PdfDocument pdfDocument = new PdfDocument(new PdfReader(file)))
            {
                // Reset on every call so the joined-text search covers only this PDF.
                AllPagesStrings = new string[] { };
                // loop through the pages and extract text from each page
                for (int page = 1; page <= pdfDocument.GetNumberOfPages(); page++)
                {
                    // iText pages are numbered from 1. The extracted page text is split into lines
                    // on both Windows and Unix line endings, and empty lines are kept.
                    string[] SinglePageStringArray = PdfTextExtractor.GetTextFromPage(pdfDocument.GetPage(page), new LocationTextExtractionStrategy()).Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
                    var lengthfirstarray = AllPagesStrings.Length;
                    var lengthsecondarray = SinglePageStringArray.Length;
                    // The array grows by the page's line count and the lines are copied to the
                    // end, so AllPagesStrings holds every line of every page in order.
                    Array.Resize(ref AllPagesStrings, AllPagesStrings.Length + SinglePageStringArray.Length);
                    Array.Copy(SinglePageStringArray, 0, AllPagesStrings, lengthfirstarray, lengthsecondarray);
                    foreach (string item in SinglePageStringArray)
                    {

                        // Lines that match the exclusion pattern are never considered as
                        // invoice-number sources.
                        if (!regex_excludeordernumbertext.Match(item).Success)
                        {
                            // Rejects candidates that look like a date, for example "12-03-24" or
                            // "1.2.2024"; the pattern is not anchored, so a date anywhere in the
                            // match rejects it.
                            Regex regexdatetext = new Regex(@"[0-9]{1,2}[-,.][0-9]{1,2}[-,.][0-9]{2,4}");
                            // Rejects candidates that look like a complete phone number, for
                            // example "0612345678" or "+31 20 1234567"; the pattern is anchored,
                            // so the whole matched text must fit.
                            Regex regextelnumbertext = new Regex(@"(^\+[0-9]{2}|^\+[0-9]{2}\(0\)|^\(\+[0-9]{2}\)\(0\)|^00[0-9]{2}|^0)([0-9]{9}$|[0-9\-\s]{10}$)");
                            Match invoicenumbertext = regex_invoicenumbertext.Match(item);
                            if (invoicenumbertext.Success)
                            {
                                // Lines that mention a KvK or BTW number or contain "bel" are
                                // skipped in any letter case, since their numbers are not invoice
                                // numbers.
                                if (!item.ToLower().Contains("kvk") && !item.ToLower().Contains("k.v.k") && !item.ToLower().Contains("btw") & !item.ToLower().Contains("bel"))
                                {
                                    Match regexdate = regexdatetext.Match(invoicenumbertext.Value);
                                    Match regextelnumber = regextelnumbertext.Match(invoicenumbertext.Value);
                                    // Only the first accepted candidate in the whole document is
                                    // kept, and later matches are ignored. A candidate is also
                                    // dropped when its text, with spaces removed, occurs anywhere
                                    // within the company's own VAT ID.
                                    if (string.IsNullOrEmpty(InvoiceNumberByRegex) && !regexdate.Success && !regextelnumber.Success && !KingConfiguration.OwnVATID.Contains(invoicenumbertext.Value.Replace(" ", "")))
                                    {
                                        InvoiceNumberByRegex = invoicenumbertext.Value;
                                        //Found an invoice number?
                                    }
                                }

                            }

                        }
                    }
                }

            }
            // The regex candidate must equal the UBL number exactly, either as given or with every
            // "AS " removed. For example, UBL "AS 1001" matches a candidate "1001".
            if (InvoiceNumberByRegex == ExternalInvoiceID || InvoiceNumberByRegex == ExternalInvoiceID.Replace("AS ", ""))
            {
                //the invoice number found in the PDF matches the invoice number from the UBL
                return file;
            }

            else
            {
                //text has not been found - search the whole text
                var WordInPdfSearched = string.Join(" ", AllPagesStrings);
                // Fallback substring search over all lines joined by spaces. Because Contains
                // finds any occurrence, an ID of "1001" also matches text containing "10010".
                if (WordInPdfSearched.Contains(ExternalInvoiceID) || WordInPdfSearched.Contains(ExternalInvoiceID.Replace("AS ", "")))
                {
                    return file;
                }
                else
                {
                    // The empty string tells the caller that this PDF does not belong to the
                    // invoice.
                    return "";
                }
            }

        }

        /// <summary>
        /// Loads a UBL file and returns its root element, which is where callers start their
        /// Element navigation. DTDs are ignored and no resolver is set, so no external entities or
        /// schemas are fetched. The whole element tree is built before the reader is disposed at
        /// the end of the using block.
        /// </summary>
        static XElement LoadUblDocument(string path)
        {
            var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null, IgnoreWhitespace = true };
            using (XmlReader reader = XmlReader.Create(path, settings))
            {
                return XElement.Load(reader);
            }
        }

        /// <summary>
        /// Returns "" unless a tariff is given, the creditor number is non-blank and the company is
        /// not marked as a non-VAT company. Only then does it ask the class-level _kingdatabase for
        /// the code.
        /// </summary>
        static string GetKingVatCode(decimal? KingVattarriff, string CreditorNumber, bool NoneVATCompany)
        {
            string KingVATCode = "";
            if (KingVattarriff != null && !string.IsNullOrWhiteSpace(CreditorNumber) && NoneVATCompany == false)
            {
                KingVATCode = _kingdatabase.GetKingVATCode(KingVattarriff, CreditorNumber, NoneVATCompany);
            }
            return KingVATCode;
        }
    }
}
