/*
 * Tests cover the rule side of approver matching and the comment update sent to King. A theory
 * evaluates rule criteria with DevExpress's ExpressionEvaluator on fixed invoice values. The facts
 * each build a fresh WorkflowTestData and check which matched approvers are active, and at what
 * step, for unreadable criteria, split invoices, approvers hit by several rules and shared orders.
 * The last fact puts RecordingWebservice on the administration's configuration and counts the
 * comment updates WorkflowService sends through it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data.Filtering.Helpers;
using SELVINIA.Common;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using SELVINIA.Model;
using SELVINIA.Workflow;
using Xunit;

namespace SELVINIA.Tests.Workflow
{
    /// <summary>
    /// The rules approver matching rests on: the criteria language of the rules, rules that cannot
    /// be read, split invoices, approvers hit by several rules; and the approval comments sent to
    /// King.
    /// </summary>
    public class WorkflowRuleTests
    {
        /// <summary>
        /// A rule's criteria evaluated on the invoice values, as the matcher builds its evaluator:
        /// total 1000, creditor 1001, no ledger.
        /// </summary>
        [Theory]
        [InlineData("[InvoiceTotal] = 1000", true)]
        [InlineData("[InvoiceTotal] > 999.5", true)]
        [InlineData("[InvoiceTotal] <= 999.99m", false)]
        [InlineData("[InvoiceTotal] Between(1000, 5000)", true)]
        [InlineData("[CreditorNumber] In ('1001', '2002')", true)]
        [InlineData("[CreditorNumber] <> '1001'", false)]
        [InlineData("[CreditorNumber] Like '10%'", true)]
        [InlineData("StartsWith([CreditorNumber], '10') And EndsWith([CreditorNumber], '2')", false)]
        [InlineData("Contains([CreditorNumber], '00') Or [InvoiceTotal] > 5000", true)]
        [InlineData("Not ([CreditorNumber] = '1001' And [InvoiceTotal] >= 1000)", false)]
        [InlineData("[LedgerNumber] Is Null And IsNullOrEmpty([LedgerNumber])", true)]
        [InlineData("[LedgerNumber] = '4000'", false)]
        [InlineData("Not [LedgerNumber] In ('4000')", true)]
        [InlineData("", true)]
        public void RuleCriteriaAreEvaluatedOnTheInvoiceValues(string criteria, bool fits)
        {
            // With total 1000 and creditor 1001, Between(1000, 5000) fits because its bound
            // counts, and <= 999.99 fails by one cent. StartsWith '10' holds but EndsWith '2' does
            // not, so that And fails. LedgerNumber stays null, which makes the null checks true
            // and the equality false.
            var invoice = new TempInvoiceRule { InvoiceTotal = 1000m, CreditorNumber = "1001" };

            // The evaluator is built from TempInvoiceRule's property descriptors, and Fit applies
            // the criteria to the given object.
            Assert.Equal(fits, new ExpressionEvaluator(TypeDescriptor.GetProperties(invoice.GetType()), criteria).Fit(invoice));
        }

        [Fact]
        public void ARuleWhoseCriteriaCannotBeReadFitsNoInvoice()
        {
            var data = new WorkflowTestData();
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart"), cees = data.Approver("Cees");
            // Anna's criteria end at the operator and Bart's name Bedrag; the test expects both
            // rules to fit nothing, while the match still returns every approver and Cees's
            // readable rule makes him active.
            data.Rule("[InvoiceTotal] >", (anna, 1, 0m));
            data.Rule("[Bedrag] > 0", (bart, 1, 0m));
            data.Rule("[InvoiceTotal] > 0", (cees, 1, 0m));

            var approvers = data.Match(data.Invoice(100m, "1001"));

            Assert.Equal(new[] { false, false, true }, approvers.Select(x => x.ActiveForThisWorkflow));
        }

        [Fact]
        public void ASplitInvoiceFitsOnOneLedgersSubtotalAndTheLimitsApplyToThatSubtotal()
        {
            var data = new WorkflowTestData();
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart");
            // Both conditions must hold on one ledger's values: ledger 4000's 1089 passes > 1000,
            // while ledger 7000 fails the ledger condition.
            data.Rule("[ManualLedgerNumber] = '4000' And [InvoiceTotal] > 1000", (anna, 1, 2000m), (bart, 2, 10000m));
            // Ledger 4000: 900 without VAT plus 189 VAT; the invoice as a whole: 6089.
            var splitrows = new FullyObservableCollection<SplitInvoiceRow>
            {
                new SplitInvoiceRow { DoNotPerformKingChecks = true, LineLedgerNumber = "4000", LineTotal = 900m, LineVATTotal = 189m, VATIncluded = false },
                new SplitInvoiceRow { DoNotPerformKingChecks = true, LineLedgerNumber = "7000", LineTotal = 5000m, LineVATTotal = 867.77m, VATIncluded = true }
            };

            // Had the whole 6089 been used, Anna's 2000 would fall short and Bart's 10000 would be
            // needed too; 6089 is 1089 plus ledger 7000's 5000, which already includes its VAT.
            var approvers = data.Match(data.Invoice(6089m, "1001"), splitrows);

            // Anna's limit covers the 1089 of ledger 4000, so Bart is left out.
            Assert.Equal(new[] { true, false }, approvers.Select(x => x.ActiveForThisWorkflow));
        }

        [Fact]
        public void AnApproverHitBySeveralRulesTakesTheAverageOfTheirOrders()
        {
            var data = new WorkflowTestData();
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart");
            data.Rule("[InvoiceTotal] > 0", (anna, 1, 0m), (bart, 2, 0m));
            data.Rule("[CreditorNumber] = '1001'", (anna, 5, 0m));

            var approvers = data.Match(data.Invoice(100m, "1001"));

            // Anna: (1 + 5) / 2 = 3, after Bart's 2.
            Assert.Equal(new[] { 2, 1 }, approvers.Select(x => x.MatchingRules));
            // The list stays in Anna, Bart order, and steps are ranks of the orders: Bart's 2
            // comes first, so he gets step 1 and Anna, at 3, gets step 2.
            Assert.Equal(new[] { 2, 1 }, approvers.Select(x => x.CalculatedApprovalOrder));
        }

        [Fact]
        public void ApproversWithTheSameOrderShareTheirStep()
        {
            var data = new WorkflowTestData();
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart"), cees = data.Approver("Cees");
            data.Rule("[InvoiceTotal] > 0", (anna, 1, 0m), (bart, 2, 0m), (cees, 2, 0m));

            // Steps count distinct orders, so orders 1, 2, 2 give steps 1, 2, 2 and not 1, 2, 3.
            var approvers = data.Match(data.Invoice(100m, "1001"));

            // Anna alone takes the first step; Bart and Cees share the second.
            Assert.Equal(new[] { 1, 2, 2 }, approvers.Select(x => x.CalculatedApprovalOrder));
        }

        [Fact]
        public void ApprovalCommentsGoToKingUntilTheWebserviceTakesThem()
        {
            var data = new WorkflowTestData();
            // The first update is answered (false, false) and the second (true, true); a third
            // call would find the queue empty and throw.
            var king = new RecordingWebservice(Tuple.Create(false, false), Tuple.Create(true, true));
            // WorkflowService is given data.Config below and reaches the webservice through it.
            data.Config.WebService = king;
            Invoice invoice = data.Invoice(100m, "1001");

            // An invoice ID one past the saved invoice has no invoice behind it, and no update is
            // sent.
            WorkflowService.UpdateApprovalCommentsInKingPost(new WorkflowApproveInvoice { InvoiceID = invoice.ID + 1 }, data.Config, null, null);
            Assert.Empty(king.Sent);

            WorkflowService.UpdateApprovalCommentsInKingPost(new WorkflowApproveInvoice { InvoiceID = invoice.ID }, data.Config, null, null);
            // Two calls: the first answer is not a success, so the update is sent again until
            // (true, true) comes back.
            Assert.Equal(2, king.Sent.Count);
            // Each call's settings carry the invoice's creditor, the administration code TEST from
            // setup and the block flag set.
            Assert.All(king.Sent, x => Assert.Equal(("1001", "TEST", true), (x.CreditorNumber, x.AdministratieCode, x.BlockInvoiceInKing)));
        }

        /// <summary>
        /// King's webservice as the program reaches it through KingConfig.WebService: records the
        /// comment updates and answers them in turn.
        /// </summary>
        private class RecordingWebservice : IWebservice
        {
            private readonly Queue<Tuple<bool, bool>> answers;
            public readonly List<WebserviceSettings> Sent = new List<WebserviceSettings>();

            public RecordingWebservice(params Tuple<bool, bool>[] answers)
            {
                this.answers = new Queue<Tuple<bool, bool>>(answers);
            }

            public Tuple<bool, bool> UpdateCommentInKing(WebserviceSettings settings, long InvoiceID, string OriginalApprovalStatus, string ApprovalStatus, string InvoiceComments, bool UserHasOverWritten)
            {
                Sent.Add(settings);
                // The settings are recorded before answering, so a call that throws on an empty
                // queue still shows in Sent.
                return answers.Dequeue();
            }

            /// <summary>
            /// The other webservice calls throw, so a test that reaches any of them fails.
            /// </summary>
            public string IsWebServiceValid(WebserviceSettings settings, string PasswordOsp, string PasswordRemoveInvoice, bool WorkflowEnabled) => throw new NotSupportedException();
            public Tuple<bool, bool> BlockInvoiceInKing(WebserviceSettings settings) => throw new NotSupportedException();
            public Tuple<bool, bool> UnblockInvoiceInKing(WebserviceSettings settings) => throw new NotSupportedException();
            public Tuple<bool, bool> UpdateInvoiceInKing(WebserviceSettings settings, string Comment, string JournalBookYearDate) => throw new NotSupportedException();
            public Tuple<bool, bool> DeleteInvoiceInKing(WebserviceSettings settings, string JournalBookYearDate, string BookingNumber, string JournalPostNumber) => throw new NotSupportedException();
        }
    }
}
