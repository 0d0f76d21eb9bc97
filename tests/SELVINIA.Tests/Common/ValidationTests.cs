/*
 * Each validator on Invoice returns a result and also records or clears a message under the
 * property name. The tests therefore call a validator and then read the string indexer, which
 * gives the current message or null when there is none. The invoice is an instance field, so each
 * test starts with a new invoice that holds no messages.
 */
using System;
using SELVINIA.Common.Model;
using Xunit;

namespace SELVINIA.Tests.Common
{
    /// <summary>
    /// The field rules of ObjectBase as a screen sees them through IDataErrorInfo.
    /// </summary>
    public class ValidationTests
    {
        /// <summary>
        /// The message the validators record for a missing value.
        /// </summary>
        private const string Required = "Veld moet een waarde bevatten.";
        private readonly Invoice invoice = new Invoice();

        public ValidationTests()
        {
            TestDatabase.Create();
            KingTestDatabase.Use();
        }

        [Fact]
        public void RequiredValuesAreReportedUntilFilledOrTheInvoiceIsSkipped()
        {
            // With false as the third argument, a null decimal is missing. Zero counts as a value
            // and clears the message.
            Assert.False(invoice.IsDecimalValid("InvoiceTotal", null, false));
            Assert.Equal(Required, invoice["InvoiceTotal"]);
            Assert.True(invoice.IsDecimalValid("InvoiceTotal", 0m, false));
            Assert.Null(invoice["InvoiceTotal"]);

            // A single space counts as empty. Passing false as the last argument drops the
            // requirement and clears the message.
            Assert.False(invoice.IsNameValid("CreditorNumber", " ", false, false, null, true));
            Assert.Equal(Required, invoice["CreditorNumber"]);
            invoice.IsNameValid("CreditorNumber", " ", false, false, null, false);
            Assert.Null(invoice["CreditorNumber"]);
            // The keywords for all creditors are no creditor number and need none.
            invoice.IsNameValid("CreditorNumber", "ALLCREDITORS");
            Assert.Null(invoice["CreditorNumber"]);

            // 25 digits produce a message, while passing true as the third argument accepts the
            // same value and clears it.
            invoice.IsNameValid("PaymentDescription", new string('9', 25));
            Assert.NotNull(invoice["PaymentDescription"]);
            Assert.True(invoice.IsNameValid("PaymentDescription", new string('9', 25), true));
            Assert.Null(invoice["PaymentDescription"]);
        }

        [Fact]
        public void LengthAndFormatRulesWarnAndClearAgain()
        {
            // 41 characters exceed the 40-character limit, and exactly 40 pass.
            Assert.False(invoice.IsNameValid("ExternalInvoiceID", new string('1', 41)));
            Assert.Equal("Factuurnummer mag niet langer zijn dan 40 tekens.", invoice["ExternalInvoiceID"]);
            invoice.IsNameValid("ExternalInvoiceID", new string('1', 40));
            Assert.Null(invoice["ExternalInvoiceID"]);

            // A hyphen breaks the digits-only rule, while a space is accepted.
            invoice.IsNameValid("ItemNumber", "12-34");
            Assert.Equal("Stuknummer mag alleen bestaan uit cijfers.", invoice["ItemNumber"]);
            invoice.IsNameValid("ItemNumber", "12 34");
            Assert.Null(invoice["ItemNumber"]);

            // Control characters from a scan are dropped before the length is measured.
            invoice.IsNameValid("PaymentDescription", new string('9', 24) + "\u0001");
            // With the control character removed, 24 digits remain, and unlike the 25 digits above
            // they record no message.
            Assert.Null(invoice["PaymentDescription"]);
        }

        [Fact]
        public void ADueDateBeforeTheInvoiceDateIsAnErrorShownBeforeWarnings()
        {
            var invoiceDate = new DateTime(2026, 3, 10);
            // A warning is added first; the due-date error is later put ahead of it in the
            // combined message.
            invoice.AddError("InvoiceDueDate", "waarschuwing", true);
            // A due date one day before the invoice date fails. The invoice date is passed as a
            // string.
            Assert.False(invoice.IsDateValid("InvoiceDueDate", invoiceDate.AddDays(-1), false, invoiceDate.ToString()));
            Assert.StartsWith("De vervaldatum mag niet eerder zijn dan de factuurdatum.", invoice["InvoiceDueDate"]);
            Assert.EndsWith("waarschuwing", invoice["InvoiceDueDate"]);

            // An equal date passes and removes the due-date error from the message.
            invoice.IsDateValid("InvoiceDueDate", invoiceDate, false, invoiceDate.ToString());
            Assert.DoesNotContain("vervaldatum", invoice["InvoiceDueDate"]);
        }
    }
}
