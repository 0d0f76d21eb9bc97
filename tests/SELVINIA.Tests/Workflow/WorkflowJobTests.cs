/*
 * Tests drive the approval workflow against the database WorkflowTestData sets up: approvers and
 * rules are saved, an invoice is matched, and the approval rows are read back, changed and loaded
 * again. Each test checks the rows that MatchApproversToInvoice and WorkflowService return by
 * name, status and calculated order. Rows one call saves are what the next call reads, so within a
 * test the order of saves, updates and loads matters.
 */
using System.Linq;
using SELVINIA.Common.Model;
using SELVINIA.Workflow;
using Xunit;
using ApproveInvoiceStatus = SELVINIA.Enums.Enums.ApproveInvoiceStatus;

namespace SELVINIA.Tests.Workflow
{
    /// <summary>
    /// The workflow's jobs on the SQL CE stand-in: approvers matched to an invoice by the rules,
    /// the approval rows kept for it, the administrator approver and forwarding.
    /// </summary>
    public class WorkflowJobTests
    {
        /// <summary>
        /// xUnit makes a new instance of the class for each test, so every test gets its own
        /// WorkflowTestData, and its constructor runs TestDatabase.Create again.
        /// </summary>
        private readonly WorkflowTestData data = new WorkflowTestData();

        [Fact]
        public void AnInvoiceGetsTheApproversOfTheRulesItFitsInOrderAndWithinTheirLimits()
        {
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart"), cees = data.Approver("Cees"), dirk = data.Approver("Dirk");
            // The rule's approvers are given out of order; the match sorts them by order, so Anna
            // (1, limit 5000) comes before Bart (2, limit 10000) and Cees (3).
            data.Rule("[InvoiceTotal] > 1000", (bart, 2, 10000m), (anna, 1, 5000m), (cees, 3, 50000m));
            data.Rule("[CreditorNumber] = '9999'", (dirk, 1, 0m));

            var approvers = data.Match(data.Invoice(7000m, "1001"));

            // Bart's limit is the first to cover 7000, so Cees, with a higher limit, is left out;
            // Dirk's rule does not fit.
            Assert.Equal(new[] { "Anna", "Bart", "Cees", "Dirk" }, approvers.Select(x => x.ApproverName));
            // Worked through: 7000 exceeds Anna's 5000, so Bart is needed, and his 10000 covers
            // it. Cees, after him, and Dirk, whose rule fails on creditor 1001, stay in the list
            // as Geannuleerd instead of being dropped.
            Assert.Equal(new[] { ApproveInvoiceStatus.Nieuw, ApproveInvoiceStatus.Nieuw, ApproveInvoiceStatus.Geannuleerd, ApproveInvoiceStatus.Geannuleerd },
                approvers.Select(x => x.ApprovalStatus).ToArray());
            Assert.Equal(new[] { 1, 2 }, approvers.Take(2).Select(x => x.CalculatedApprovalOrder));
        }

        [Fact]
        public void AnInvoiceThatFitsNoRuleGetsNoneWithoutRulesAndEveryApproverWithRules()
        {
            WorkflowApprover anna = data.Approver("Anna");
            data.Approver("Bart");

            var withoutRules = data.Match(data.Invoice(500m, "1001"));
            // With no rule in the administration, the approvers still come back as rows, but none
            // of them is active.
            Assert.All(withoutRules, x => Assert.False(x.ActiveForThisWorkflow));

            data.Rule("[InvoiceTotal] > 1000", (anna, 1, 0m));
            // 500 does not pass the only rule's > 1000, so the invoice fits no rule, which is a
            // different case from having no rules at all.
            var fitsNone = data.Match(data.Invoice(500m, "1001"));

            // The code's default: every approver of the administration, with no order.
            Assert.Equal(new[] { "Anna", "Bart" }, fitsNone.Select(x => x.ApproverName));
            Assert.All(fitsNone, x => Assert.True(x.ActiveForThisWorkflow));
            Assert.All(fitsNone, x => Assert.Equal(0, x.CalculatedApprovalOrder));
        }

        [Fact]
        public void ApprovalRowsAreSavedUpdatedAndLoadedAsTheApproversList()
        {
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart"), cees = data.Approver("Cees");
            data.Approver("Dirk");
            Invoice invoice = data.Invoice(100m, "1001");
            // These rows are written directly rather than through a match, so the list loaded
            // below has only these stored rows and the administration's current approvers to work
            // from.
            MatchApproversToInvoice.SaveOrUpdateWorkflowApproveInvoice(new WorkflowApproveInvoice { InvoiceID = invoice.ID, ApproverID = anna.ID, ApprovalStatus = ApproveInvoiceStatus.Nieuw, ApproveOrder = 1, MatchingRules = 1 });
            // Bart was put on the invoice by hand at place 5: active, but matched by no rule.
            MatchApproversToInvoice.SaveOrUpdateWorkflowApproveInvoice(new WorkflowApproveInvoice { InvoiceID = invoice.ID, ApproverID = bart.ID, ApprovalStatus = ApproveInvoiceStatus.Nieuw, ApproveOrder = 5 });
            MatchApproversToInvoice.SaveOrUpdateWorkflowApproveInvoice(new WorkflowApproveInvoice { InvoiceID = invoice.ID, ApproverID = cees.ID, ApprovalStatus = ApproveInvoiceStatus.Nieuw, ApproveOrder = 2, MatchingRules = 1 });

            // The test relies on the first row returned being Anna's, the first one saved for this
            // invoice.
            WorkflowApproveInvoice annasRow = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, false, false, 0, false).First();
            annasRow.ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd;
            annasRow.Comments = "akkoord";
            // The new status and comment are written back here, so the later load has to get them
            // from the database, not from this object.
            WorkflowService.CreateUpdateApproveInvoiceRow(annasRow);
            // Cees leaves the administration's approvers.
            cees.isActive = false;
            cees.UpdateWorkflowApprover(cees);

            var approvers = MatchApproversToInvoice.LoadApproversList(invoice.ID, (int)data.Config.ID);

            // Dirk gets a row of his own, switched off; Cees's row is switched off; none is added twice.
            Assert.Equal(new[] { "Anna", "Bart", "Cees", "Dirk" }, approvers.Select(x => x.ApproverName));
            // A switched-off row shows as Geannuleerd, while Anna's saved Goedgekeurd and Bart's
            // Nieuw come back unchanged.
            Assert.Equal(new[] { ApproveInvoiceStatus.Goedgekeurd, ApproveInvoiceStatus.Nieuw, ApproveInvoiceStatus.Geannuleerd, ApproveInvoiceStatus.Geannuleerd },
                approvers.Select(x => x.ApprovalStatus).ToArray());
            Assert.Equal("akkoord", approvers[0].Comments);
            Assert.Equal(1, approvers[0].CalculatedApprovalOrder);
            // The place Bart was given stays his, marked as the user's (what a later match keeps).
            Assert.True(approvers[1].UserEditedOrder);
            Assert.Equal(5, approvers[1].CalculatedApprovalOrder);
        }

        [Fact]
        public void AnInvoiceIsApprovedOnceEachOfItsApproverGroupsReachedItsMinimum()
        {
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart"), cees = data.Approver("Cees"), dirk = data.Approver("Dirk");
            long ruleID = data.Rule("[InvoiceTotal] > 0");
            foreach (var (name, members) in new[] { ("Inkoop", new[] { anna, bart }), ("Directie", new[] { cees, dirk }) })
            {
                long groupID = WorkflowApproverGroup.AddWorkflowApproverGroupForKingConfigID(new WorkflowApproverGroup { KingConfigID = data.Config.ID, Name = name }).ID;
                foreach (WorkflowApprover member in members)
                {
                    member.WorkflowApproverApproverGroup = groupID;
                    member.UpdateWorkflowApprover(member);
                }
                // A group match names its group by Name, not by ID, and takes its order and
                // minimum as strings: here order 0 and at least one approver per group.
                WorkflowApproverRuleMatch.CreateOrUpdateApproverRuleMatch(new WorkflowApproverRuleMatch { isActive = true, RuleID = ruleID, MatchType = "ApproverGroup", ApproverGroup = name, ApproveOrder = "0", MinimumApprovers = "1" }, (int)data.Config.ID);
            }
            Invoice invoice = data.Invoice(100m, "1001");
            var rows = data.Match(invoice);
            // Marks one approver's row from the matched collection Goedgekeurd and saves it;
            // Single fails if the match gave that approver no row, or more than one.
            void Approve(WorkflowApprover approver)
            {
                WorkflowApproveInvoice row = rows.Single(x => x.ApproverID == approver.ID);
                row.ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd;
                WorkflowService.CreateUpdateApproveInvoiceRow(row);
            }
            // Reads the invoice back as the to-approve query for INKOOP returns it; Single also
            // checks that it is the administration's only such invoice.
            Invoice OnDashboard() => WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(data.Config.ID, "INKOOP", 0).Single();

            Approve(anna);
            // Directie has not reached its minimum: the dashboard's "In proces" tile.
            Assert.Equal("In proces", OnDashboard().ApprovalStatus);

            // With Cees, Directie reaches its minimum too; Bart and Dirk never approve, so one
            // approval per group is enough.
            Approve(cees);
            Assert.Equal("Goedgekeurd", OnDashboard().ApprovalStatus);
            Assert.True(OnDashboard().SendToKing);
        }

        [Fact]
        public void TheAdministratorApproverIsCreatedOnceAndFoundAgain()
        {
            long adminID = WorkflowService.GetSELVINIAAdminID(data.Config.ID);

            // A second call must find the same approver rather than create another; the Single
            // below checks that there is just one.
            Assert.Equal(adminID, WorkflowService.GetSELVINIAAdminID(data.Config.ID));
            WorkflowApprover admin = WorkflowApprover.GetF2KADMINApproverByKingConfigID(data.Config.ID).Single();
            Assert.Equal(adminID, admin.ID);
            // An inactive placeholder: no approver an invoice can get.
            Assert.False(admin.isActive);
            // No other approver was made, so the empty list shows that the inactive administrator
            // is not among those GetApprovers returns.
            Assert.Empty(MatchApproversToInvoice.GetApprovers((int)data.Config.ID));
        }

        [Fact]
        public void AnInvoiceIsForwardedToAnotherApprover()
        {
            WorkflowApprover anna = data.Approver("Anna"), bart = data.Approver("Bart");
            data.Rule("[InvoiceTotal] > 0", (anna, 1, 0m), (bart, 2, 0m));
            Invoice invoice = data.Invoice(100m, "1001");
            data.Match(invoice);

            // Bart is the approver forwarded to and Anna the one forwarding, as the row checks
            // below bear out; the call reports success with true.
            Assert.True(WorkflowService.SendInvoiceToApprover(invoice.ID, bart.ID, anna.ID, "graag naar kijken", 1, 0, 0));

            // Here the third flag is true, where the earlier query passed false, and the result
            // holds Bart's archived row as well.
            var bartsRows = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, false, true, 0, false).Where(x => x.ApproverID == bart.ID).ToList();
            Assert.Equal(new[] { true, false }, bartsRows.Select(x => x.Archived));
            WorkflowApproveInvoice forwarded = bartsRows[1];
            Assert.Equal(ApproveInvoiceStatus.Nieuw, forwarded.ApprovalStatus);
            Assert.Equal(anna.ID, forwarded.CreatedByApproverID);
            Assert.Equal("graag naar kijken", forwarded.CreatedByApproverComment);
            Assert.Equal("Doorgestuurd door Anna", forwarded.Comments);
            // Bart now takes Anna's step, and the list shows him once.
            var approvers = MatchApproversToInvoice.LoadApproversList(invoice.ID, (int)data.Config.ID);
            Assert.Equal(new[] { "Anna", "Bart" }, approvers.Select(x => x.ApproverName));
            // Both sit at step 1, so Bart now stands level with Anna instead of after her.
            Assert.Equal(new[] { 1, 1 }, approvers.Select(x => x.CalculatedApprovalOrder));
        }
    }
}
