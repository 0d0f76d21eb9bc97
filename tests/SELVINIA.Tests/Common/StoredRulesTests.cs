/*
 * Every test saves stored rules through their models and reads them back on a fresh test database
 * with KingTestDatabase in use. The constructor creates a TEST administration derived from the
 * default configuration, and its ID ties together the invoices, approvers, groups and rules.
 * Invoices come from InvoiceModelTests.Imported, so they carry the same fields as an imported
 * invoice. The workflow test checks that per-invoice approval orders come back as consecutive
 * ranks.
 */
using System;
using System.Linq;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.Common
{
    /// <summary>
    /// Keywords, redirects, split-row layouts, processed receipts and the workflow's rules and
    /// approval rows, saved and read back through the models.
    /// </summary>
    public class StoredRulesTests
    {
        private readonly long kingConfigID;

        public StoredRulesTests()
        {
            TestDatabase.Create();
            KingTestDatabase.Use();
            var model = new KingConfig();
            // The TEST configuration is derived from the default ID, so the default configuration
            // exists first.
            kingConfigID = model.CreateAdminConfiguration(model.CreateOrGetDefaultConfigurationID(), "TEST").ID;
        }

        [Fact]
        public void KeywordsRedirectsLayoutsAndProcessedReceiptsAreKept()
        {
            // The word is saved with spaces before and after it; reading it back shows those
            // spaces trimmed while the inner comma stays.
            var keyword = new Keyword { AdministratieCode = "TEST", CreditorType = "CRED", KeywordType = "INVOICE", FilterType = "BEVAT", Word = "  huur,pacht ", CreditorNumber = "1001", JournalRowDescription = "" };
            keyword.ID = Keyword.SaveKeyword(keyword);
            Assert.Equal("huur,pacht", Keyword.GetKeywordsByAdministratieCode("TEST", "CRED", "INVOICE").Single().Word);

            // A user who corrects the VAT number of an invoice leaves a redirect for the next scan.
            var invoices = new Invoice();
            var invoice = InvoiceModelTests.Imported(kingConfigID);
            invoice.CreditorNumber = "1001";
            invoice.VATNumber = "NL001";
            invoice.MatchNumberType = (int)MatchNumberType.Btw;
            // The invoice is first saved matched on VAT number NL001, so the update below changes
            // the matched VAT number.
            invoice.ID = invoices.SaveInvoice(invoice);
            invoice.VATNumber = "NL002";
            // Changing NL001 to NL002 leaves a redirect keyed on the old number and the
            // administration code, pointing to creditor 1001 and the new number.
            invoices.UpdateInvoice(invoice, true, false, false, 0);
            var redirect = ScanDataRedirect.CheckVATRedirect("NL001", "TEST");
            Assert.Equal(new[] { "1001", "NL002" }, new[] { redirect.CreditorNumber, redirect.NewVAT });

            // Each column pairs an Id with a caption; the configuration refers to columns only by
            // Id, here 3 and 5.
            var columns = new FullyObservableCollection<SplitRowColumn>
            {
                new SplitRowColumn { Id = "3", Value = "Aantal" }, new SplitRowColumn { Id = "5", Value = "Prijs" }
            };
            SplitRowConfig.SaveSplitRowConfig(new SplitRowConfig { AdministratieCode = "TEST", CreditorNumber = "1001", MatchType = "EXCEL", FileType = "xlsx", InvoiceQuantity = "3", InvoiceCost = "5", Enabled = true }, columns);
            var layout = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode("TEST", "1001", "EXCEL", "xlsx");
            // The read-back gives captions instead of Ids: InvoiceQuantity "3" becomes "Aantal"
            // and InvoiceCost "5" becomes "Prijs".
            Assert.Equal(new[] { "Aantal", "Prijs" }, new[] { layout.InvoiceQuantity, layout.InvoiceCost });

            ProcessedWarehouseReceipt.SaveProcessedWarehouseReceipt(new ProcessedWarehouseReceipt { ScannedInvoiceID = invoice.ID, ReceiptNumber = "5001", ArticleNumber = "A1", InvoiceStock = 2.5m, InvoicePrice = 1.235m, RowNumber = "1" });
            var receipt = ProcessedWarehouseReceipt.GetProcessedWarehouseReceiptByReceiptNumberAndScannedInvoiceID("5001", invoice.ID).Single();
            // Stock 2.5 and price 1.235 come back unrounded, so three decimals survive the round
            // trip.
            Assert.Equal(new[] { 2.5m, 1.235m }, new[] { receipt.InvoiceStock, receipt.InvoicePrice });
        }

        [Fact]
        public void WorkflowRulesApproversAndApprovalRowsAreKeptInApprovalOrder()
        {
            // The returned group carries the ID that the approvers and approval rows below are
            // given.
            var group = WorkflowApproverGroup.AddWorkflowApproverGroupForKingConfigID(new WorkflowApproverGroup { KingConfigID = kingConfigID, Name = "Inkoop" });
            long ruleID = new WorkflowRule().SaveWorkflowRule(new WorkflowRule { Active = true, KingConfigID = kingConfigID, Name = "Boven 1000", FilterCriteria = "[InvoiceTotal] > 1000.0m" });
            // The filter criteria text is stored and returned exactly as written.
            Assert.Equal("[InvoiceTotal] > 1000.0m", WorkflowRule.GetWorkflowRuleByID((int)ruleID).FilterCriteria);

            var approver = new WorkflowApprover();
            foreach (var name in new[] { "Anna", "Bert" })
                approver.SaveWorkflowApprover(new WorkflowApprover { KingConfigID = kingConfigID, WorkflowApproverName = name, WorkflowApproverEmail = name + "@example.nl", WorkflowApproverApproverGroup = group.ID, isActive = true });
            var approvers = WorkflowApprover.GetWorkflowApproversByKingConfigID((int)kingConfigID);
            // The approvers are found by name, because the save's result is not used.
            long anna = approvers.Single(a => a.WorkflowApproverName == "Anna").ID, bert = approvers.Single(a => a.WorkflowApproverName == "Bert").ID;

            // ApproveOrder and MinimumApprovers are passed as strings. The string "5" comes back
            // as the number 5, with the approver shown as active for the rule.
            WorkflowApproverRuleMatch.CreateOrUpdateApproverRuleMatch(new WorkflowApproverRuleMatch { RuleID = ruleID, ApproverID = bert, MatchType = "Approver", isActive = true, ApproveOrder = "5", MinimumApprovers = "" }, (int)kingConfigID);
            var match = WorkflowApprover.GetWorkflowApproversByRuleIDAndKingConfigID(ruleID, kingConfigID).Single(a => a.ID == bert);
            Assert.True(match.ActiveForThisWorkflow);
            Assert.Equal(5, match.ApproveOrder);

            long invoiceID = new Invoice().SaveInvoice(InvoiceModelTests.Imported(kingConfigID));
            // Order 9 is saved first and order 4 second, so the stored order does not follow the
            // save order.
            foreach (var (id, order) in new[] { (bert, 9), (anna, 4) })
                WorkflowApproveInvoice.SaveApproveInvoice(new WorkflowApproveInvoice { InvoiceID = invoiceID, ApproverID = id, ApproveOrder = order, ApproverGroup = group.ID, ApprovalStatus = ApproveInvoiceStatus.Nieuw, Comments = "" }, DateTime.Now);

            var rows = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoiceID, true, false, 0, false);
            // The orders come back as ranks: the row saved with 4 reads as 1 and the row saved
            // with 9 reads as 2.
            Assert.Equal(new[] { ("Anna", 1), ("Bert", 2) }, rows.OrderBy(r => r.ApproveOrder).Select(r => (r.ApproverName, r.ApproveOrder)));
        }
    }
}
