using System.Linq;
using DevExpress.Mvvm;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using SELVINIA.Workflow;
using InvoiceStatus = SELVINIA.Enums.Enums.InvoiceStatus;

namespace SELVINIA.Tests.Workflow
{
    /// <summary>
    /// A new application database with one administration, and its approvers, rules and invoices
    /// saved through the program's models, as the configuration screens and the import store them.
    /// </summary>
    public class WorkflowTestData
    {
        public readonly KingConfig Config;

        public WorkflowTestData()
        {
            TestDatabase.Create();
            var kingconfig = new KingConfig();
            Config = kingconfig.CreateAdminConfiguration(kingconfig.CreateOrGetDefaultConfigurationID(), "TEST");
        }

        /// <summary>
        /// An active approver with a user of its own: the approvers list leaves out rows whose
        /// approver has no user.
        /// </summary>
        public WorkflowApprover Approver(string name)
        {
            long userID = User.SaveUser(new User { UserName = name, UserEmail = name + "@example.nl", Password = "", WorkflowUser = true }, true);
            new WorkflowApprover().SaveWorkflowApprover(new WorkflowApprover { WorkflowApproverName = name, WorkflowApproverEmail = name + "@example.nl", UserID = userID, isActive = true, KingConfigID = Config.ID });
            return WorkflowApprover.GetWorkflowApproversByKingConfigID((int)Config.ID).Single(x => x.WorkflowApproverName == name);
        }

        /// <summary>
        /// An active rule with its approvers (order, maximum approval value), as the rules screen
        /// saves one.
        /// </summary>
        public long Rule(string criteria, params (WorkflowApprover Approver, int Order, decimal Max)[] approvers)
        {
            long ruleID = new WorkflowRule().SaveWorkflowRule(new WorkflowRule { Active = true, KingConfigID = Config.ID, Name = criteria, FilterCriteria = criteria });
            foreach (var match in approvers)
            {
                WorkflowApproverRuleMatch.CreateOrUpdateApproverRuleMatch(new WorkflowApproverRuleMatch
                {
                    isActive = true, RuleID = ruleID, ApproverID = match.Approver.ID, MatchType = "Approver",
                    ApproveOrder = match.Order.ToString(), MaxApprovalValue = match.Max
                }, (int)Config.ID);
            }
            return ruleID;
        }

        /// <summary>
        /// A purchase invoice as the check screen has it right before its first match: read in.
        /// </summary>
        public Invoice Invoice(decimal total, string creditor, string ledger = null)
        {
            var invoice = new Invoice
            {
                DoNotPerformKingChecks = true, FactuurStatus = InvoiceStatus.Ingelezen, KingConfigID = Config.ID, InvoiceType = "INKOOP",
                CreditorNumber = creditor, LedgerNumber = ledger, InvoiceTotal = total, ExternalInvoiceID = "F-" + total, PDFLocation = "/scan/f-" + total + ".pdf"
            };
            invoice.ID = invoice.SaveInvoice(invoice);
            return invoice;
        }

        /// <summary>
        /// The match the check screen runs when an invoice is first loaded.
        /// </summary>
        public FullyObservableCollection<WorkflowApproveInvoice> Match(Invoice invoice, FullyObservableCollection<SplitInvoiceRow> splitrows = null)
        {
            IMessageBoxService messageBoxService = null;
            return MatchApproversToInvoice.MatchApproversBasedOnWorkflowRules(invoice, true, Config, splitrows ?? new FullyObservableCollection<SplitInvoiceRow>(),
                ref messageBoxService, new KingConfigUserRight(), invoice.ApproveInvoiceCollection);
        }
    }
}
