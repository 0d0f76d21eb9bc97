/*
 * Tests for the Invoice, SplitInvoiceRow and WorkflowApprover models on a fresh local test
 * database with KingTestDatabase in use. Each test gets one administration configuration whose ID
 * every saved invoice and approver carries. Imported builds a minimal invoice that the other test
 * classes reuse. The tests take an invoice through saving, status, the in-use lock and deletion.
 * They also log an approver's split-row edit as JSON change entries, copy invoice values into a
 * new split row, and check the natural order of file names.
 */
using System;
using System.Linq;
using Newtonsoft.Json;
using SELVINIA.Common.Helpers;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.Common
{
    public class InvoiceModelTests
    {
        /// <summary>
        /// The ID of the TEST administration created for this test; it is cast to int where the
        /// models take an int.
        /// </summary>
        private readonly long kingConfigID;

        public InvoiceModelTests()
        {
            TestDatabase.Create();
            KingTestDatabase.Use();
            kingConfigID = new KingConfig().CreateAdminConfiguration(0, "TEST").ID;
        }

        /// <summary>
        /// An invoice as the import creates it (ProcessInvoices.vb).
        /// </summary>
        internal static Invoice Imported(long kingConfigID, string type = "CRED")
        {
            // Every string field is set explicitly, to an empty string where the test does not
            // care. The total is 121, the status is Geimporteerd, and InvoiceType is CRED unless
            // the caller passes another type.
            return new Invoice
            {
                CreditorNumber = "", CustomerName = "", ExternalCustomerID = "", ExternalInvoiceID = "F-1", KingVATCode = "", LedgerNumber = "",
                PDFLocation = "/scan/f1.pdf", VATNumber = "", InvoiceDescription = "", PaymentDescription = "", JournalRowDescription = "", ItemNumber = "",
                InvoiceTotal = 121m, FactuurStatus = InvoiceStatus.Geimporteerd, KingConfigID = (int)kingConfigID, InvoiceType = type
            };
        }

        [Fact]
        public void AnImportedInvoiceIsSavedReadChangedLockedAndDeleted()
        {
            var model = new Invoice();
            long id = model.SaveInvoice(Imported(kingConfigID));
            // A second invoice of type DEB is saved, so the grouped count below holds one of each:
            // Invoices counts the CRED invoice and Salesinvoices counts the DEB invoice.
            model.SaveInvoice(Imported(kingConfigID, "DEB"));

            var stored = model.GetInvoiceByID(id);
            Assert.Equal("F-1", stored.ExternalInvoiceID);
            Assert.Equal(121m, stored.InvoiceTotal);
            // Single holds because both invoices share one configuration ID, which gives one
            // group.
            var count = model.GetInvoiceCountGroupedByTypeAndKingConfigID(false).Single();
            Assert.Equal(new[] { 1, 1 }, new[] { count.Invoices, count.Salesinvoices });

            model.UpdateInvoiceStatus(id, (int)InvoiceStatus.Geexporteerd);
            Assert.Equal((int)InvoiceStatus.Geexporteerd, model.GetInvoiceStatusByID(id));
            // Once its status is Geexporteerd, the CRED invoice no longer counts in Invoices for
            // the same call with false.
            Assert.Equal(0, model.GetInvoiceCountGroupedByTypeAndKingConfigID(false).Single().Invoices);

            // The third argument is kept as the holder of the lock (DalRowTests reads it back as
            // isUsedByID). Releasing the lock passes false and 0.
            Invoice.UpdateInvoiceInUseStatus(id, true, 3);
            Assert.Equal(id, Invoice.GetInUseInvoiceIDList().Single().ID);
            Invoice.UpdateInvoiceInUseStatus(id, false, 0);
            Assert.Empty(Invoice.GetInUseInvoiceIDList());

            // The delete reports true when a row was removed; reading the same ID afterwards gives
            // null.
            Assert.True(model.DeleteInvoiceByID(id));
            Assert.Null(model.GetInvoiceByID(id));
        }

        [Fact]
        public void SplitRowsAreSavedAndAnApproversEditsAreLoggedAsChanges()
        {
            long invoiceID = new Invoice().SaveInvoice(Imported(kingConfigID));
            var approver = new WorkflowApprover { KingConfigID = kingConfigID, WorkflowApproverName = "Jan Fiat", WorkflowApproverEmail = "jan@example.nl", isActive = true };
            approver.SaveWorkflowApprover(approver);
            // The approver's ID is looked up by name after the save, because the save's result is
            // not used.
            long approverID = WorkflowApprover.GetWorkflowApproversByKingConfigID((int)kingConfigID).Single(a => a.WorkflowApproverName == "Jan Fiat").ID;

            var rows = new SplitInvoiceRow { DoNotPerformKingChecks = true };
            // The last two arguments are false and 0 here, a plain save with no approver attached.
            var row = rows.UpdateOrCreateSplitInvoice(new SplitInvoiceRow
            {
                DoNotPerformKingChecks = true, ScannedInvoiceID = invoiceID, LineLedgerNumber = "4100", LineTotal = 100m, LineVATTarriff = 21m,
                LineVATTotal = 21m, LineKingVATCode = "2", RowDescription = "huur", LineType = "", RowBookingDate = DateTime.Today
            }, false, 0);
            var stored = rows.GetSplitInvoicesByInvoiceID(invoiceID, false, false, true).Single();
            Assert.Equal("4100", stored.LineLedgerNumber);
            Assert.Equal(100m, stored.LineTotal);

            stored.LineLedgerNumber = "4200";
            // Saving the changed row again with true and the approver's ID marks it as edited by
            // an approver and records the ledger change from 4100 to 4200.
            rows.UpdateOrCreateSplitInvoice(stored, true, approverID);

            var edited = rows.GetSplitInvoicesByInvoiceID(invoiceID, true, false, true).Single();
            Assert.True(edited.ApproverEdited);
            // EditedSplitRowFields holds a JSON array of Changes. The entry for LineLedgerNumber
            // carries the old value, the new value and the approver's name, which is resolved from
            // the ID passed to the save.
            var change = JsonConvert.DeserializeObject<Changes[]>(edited.EditedSplitRowFields).Single(c => c.PropertyName == "LineLedgerNumber");
            Assert.Equal(new[] { "4100", "4200", "Jan Fiat" }, new[] { change.OldValue, change.NewValue, change.ApproverName });

            // A new row comes back with the VAT it was stored with, not one worked out again.
            var created = rows.CreateSplitInvoiceRow(new SplitInvoiceRow
            {
                DoNotPerformKingChecks = true, ScannedInvoiceID = invoiceID, LineLedgerNumber = "4100", LineTotal = 100m, LineVATTarriff = 21m,
                LineVATTotal = 20.99m, LineKingVATCode = "2", RowDescription = "huur", LineType = "", RowBookingDate = DateTime.Today
            });
            // 21% of 100 is 21.00, so getting 20.99 back shows that the stored figure was returned
            // unchanged.
            Assert.Equal(20.99m, created.LineVATTotal);
        }

        [Fact]
        public void AnInvoiceRowAddedBesideOnlyACreditRestrictionRowCopiesTheInvoice()
        {
            long invoiceID = new Invoice().SaveInvoice(Imported(kingConfigID));
            // The collection is passed by ref, so AddNewSplitInvoiceRow sees the rows already
            // present. The caller adds the returned row itself.
            var rows = new FullyObservableCollection<SplitInvoiceRow>();
            // Seeds the collection with one KRD row built from a credit invoice of -2 on ledger
            // 8000.
            rows.Add(new SplitInvoiceRow().AddNewSplitInvoiceRow(new Invoice { DoNotPerformKingChecks = true, ID = invoiceID, InvoiceTotal = -2m, LedgerNumber = "8000", KingVATCode = "2" }, ref rows, false, false, "KRD"));
            var invoice = new Invoice { DoNotPerformKingChecks = true, ID = invoiceID, InvoiceTotal = 121m, InvoiceVATTotal = 21m, InvoiceVATTarriff = 21m, LedgerNumber = "4000", KingVATCode = "2" };

            // With only the KRD row present, the FAC row takes the ledger 4000, the VAT code 2 and
            // the full 121 total from the invoice. The fourth argument is true here and false in
            // the seeding call.
            var row = new SplitInvoiceRow().AddNewSplitInvoiceRow(invoice, ref rows, false, true, "FAC");
            Assert.Equal(("FAC", "4000", "2", 121m), (row.LineType, row.LineLedgerNumber, row.LineKingVATCode, row.LineTotal.Value));
        }

        /// <summary>
        /// The order the import reads a folder's files in (ProcessInvoices.vb).
        /// </summary>
        [Fact]
        public void FilesAreReadInNaturalOrderWithANameBeforeItsLongerForms()
        {
            var files = new[] { "scan10", "scan2b", "scan2", "scan1" };
            // Digit runs are compared as numbers, so scan2 comes before scan10. A name also comes
            // before the longer name it begins, so scan2 comes before scan2b.
            Array.Sort(files, new StringNaturalSort(true));
            Assert.Equal(new[] { "scan1", "scan2", "scan2b", "scan10" }, files);
        }
    }
}
