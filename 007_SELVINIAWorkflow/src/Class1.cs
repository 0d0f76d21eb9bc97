/*
 * Manages invoice approval workflow rows and sends approval comments to the King webservice. The
 * admin approver lookup creates an inactive F2KADMIN approver for a King configuration when none
 * exists. Forwarding an invoice archives the target approver's latest approval row and saves a
 * copy of it with status Nieuw, the forwarding approver's comment and new order values. Comment
 * updates load the invoice and its split rows, then call the webservice once per GREK row, or once
 * for the whole invoice when there are none, repeating each call until its first result flag is
 * true.
 */
using System.Linq;
using DevExpress.Mvvm;
using SELVINIA.Common.Model;
using SELVINIA.Common;
using SELVINIA.Common.Helpers;
using SELVINIA.Helpers;
using System.Windows;
using DevExpress.Mvvm.UI;
using SELVINIA.Enums;
using System;

namespace SELVINIA.Workflow
{
    public class TempInvoiceRule
    {
        public decimal InvoiceTotal { get; set; }
        public string CreditorNumber { get; set; }
        public string LedgerNumber { get; set; }
    }

    public static class WorkflowService
    {
        /// <summary>
        /// Returns the ID of the F2KADMIN approver for the given King configuration, creating that
        /// approver first if the lookup finds none.
        /// </summary>
        public static long GetSELVINIAAdminID(long KingConfigID)
        {
            // When several F2KADMIN approvers match, only the first one returned is used.
            var currentW = SELVINIA.Common.Model.WorkflowApprover.GetF2KADMINApproverByKingConfigID(KingConfigID).FirstOrDefault();
            if (currentW !=null)
            {
                return currentW.ID;
            }
            else
            {
                // The new approver is saved inactive, with group 0 and user 0, so it is recorded
                // for the configuration but not marked active.
                WorkflowApprover NewWA = new WorkflowApprover() { WorkflowApproverName = "F2KADMIN", isActive = false, WorkflowApproverApproverGroup = 0, UserID = 0, WorkflowApproverEmail = "torletra", KingConfigID = KingConfigID };
                NewWA.SaveWorkflowApprover(NewWA);
                // Queries again after the save because the ID comes from the stored row, not from
                // the object built above.
                return SELVINIA.Common.Model.WorkflowApprover.GetF2KADMINApproverByKingConfigID(KingConfigID).FirstOrDefault().ID;
            }
        }

        /// <summary>
        /// Hands the invoice back to an approver by archiving that approver's latest approval row
        /// and saving a fresh copy. The order and group arguments are written onto the new row, and
        /// the comment is stored for that approver to read.
        /// </summary>
        public static bool SendInvoiceToApprover(long InvoiceID, long ForwardToApproverID, long CreatedByApproverID, string ApproverCommentForNextApprover, int currentApproveOrder, long currentApproverGroup, int currentApproverGroupOrder)
        {
            // LastOrDefault picks the most recent row for the approver, so older rows for the same
            // approver are left untouched.
            var currentAWInvoice = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceID, false, false, 0, false).LastOrDefault(x => x.ApproverID == ForwardToApproverID);

            if (currentAWInvoice != null)
            {
                // The old row is archived before the copy is saved, so only the new row is left
                // unarchived.
                currentAWInvoice.Archived = true;
                WorkflowApproveInvoice.SaveApproveInvoice(currentAWInvoice, DateTime.Now);

                CreateNewWorkflowApproveInvoiceFromExample(currentAWInvoice, CreatedByApproverID, ApproverCommentForNextApprover, currentApproveOrder, currentApproverGroup, currentApproverGroupOrder);
            }
            else
            {
                System.Console.WriteLine("Do we need this?");
            }

            // The result is true whether or not a row was found.
            return true;
        }

        /// <summary>
        /// Copies an approval row into a fresh unarchived one with status Nieuw and portal-sent
        /// flags reset, so the approver has to act on it again.
        /// </summary>
        private static void CreateNewWorkflowApproveInvoiceFromExample(WorkflowApproveInvoice lastrow,
            long CreatedByApproverID, string CreatedByApproverComment, int ApproveOrder, long ApproverGroup, int ApproverGroupOrder)
        {
            // The approver, invoice and rule fields are copied from the old row. Status, dates,
            // creator, comment and the order and group values are set fresh. Both portal "sent"
            // flags are cleared.
            WorkflowApproveInvoice NewApproveInvoiceRow = new WorkflowApproveInvoice()
            {
                Archived = false,
                ActiveForThisWorkflow = lastrow.ActiveForThisWorkflow,
                AddedDate = DateTime.Now,
                ApprovalStatus = Enums.Enums.ApproveInvoiceStatus.Nieuw,
                ApproveBeforeDate = lastrow.ApproveBeforeDate,
                ApproveOrder = ApproveOrder,
                ApproverEmail = lastrow.ApproverEmail,
                ApproverGroup = ApproverGroup,
                ApproverGroupOrder = ApproverGroupOrder,
                ApproverGroupOrderBasedOnRules = lastrow.ApproverGroupOrderBasedOnRules,
                ApproverGUID = lastrow.ApproverGUID,
                ApproverID = lastrow.ApproverID,
                ApproverName = lastrow.ApproverName,
                CreatedByApproverID = CreatedByApproverID,
                CreatedByApproverComment = CreatedByApproverComment,
                DoNotBlockInvoice = lastrow.DoNotBlockInvoice,
                InvoiceID = lastrow.InvoiceID,
                LastUpdated = DateTime.Now,
                MatchingRules = lastrow.MatchingRules,
                MinimumApprovers = lastrow.MinimumApprovers,
                SentDeletedToPortal = false,
                SentFinishedToPortal = false,
                UploadedToPortal = lastrow.UploadedToPortal,
                UserEditedApproverGroupOrder = lastrow.UserEditedApproverGroupOrder,
                UserEditedOrder = lastrow.UserEditedOrder
            };

            WorkflowApproveInvoice.SaveApproveInvoice(NewApproveInvoiceRow, DateTime.Now);
        }

        /// <summary>
        /// Sends the invoice's current and original approval status to King as a comment update,
        /// and uses the approval row only for its invoice ID and its block setting. Does nothing if
        /// the invoice cannot be loaded.
        /// </summary>
        public static void UpdateApprovalCommentsInKingPost(SELVINIA.Common.Model.WorkflowApproveInvoice changeapproveinvoice, SELVINIA.Common.Model.KingConfig KingConfiguration, IMessageBoxService MessageBoxService, ISplashScreenService SplashScreenService)
        {
            var theInvoice = new SELVINIA.Common.Model.Invoice().GetInvoiceByID(changeapproveinvoice.InvoiceID);

            if (theInvoice != null)
            {
                // The invoice is blocked in King unless the approval row has DoNotBlockInvoice set
                // to true. A null row also leaves blocking on.
                bool BlockInKing = true;
                if (changeapproveinvoice?.DoNotBlockInvoice == true)
                {
                    BlockInKing = false;
                }
                // Split rows are copied into a local collection so they can be checked for GREK
                // rows and then looped over.
                FullyObservableCollection<Common.Model.SplitInvoiceRow> listsplittedinvoices = new FullyObservableCollection<Common.Model.SplitInvoiceRow>();
                foreach (var item in new Common.Model.SplitInvoiceRow().GetSplitInvoicesByInvoiceID(theInvoice.ID, false,false,true))
                {
                    listsplittedinvoices.Add(item);
                }
                // With GREK rows present, each one becomes its own call. The row's ledger number
                // is sent as the creditor number, and the row's booking date as the invoice date.
                if (listsplittedinvoices.Any(x=>x.LineType=="GREK"))
                {
                    foreach (var item in listsplittedinvoices.Where(x=>x.LineType=="GREK"))
                    {
                        WebserviceSettings settings = new WebserviceSettings()
                        {
                            AccessCode = KingConfiguration.PasswordOsp,
                            AdministratieCode = KingConfiguration.AdministratieCode,
                            BlockInvoiceInKing = BlockInKing,
                            CreditorNumber = item.LineLedgerNumber,
                            DeletedInvoiceInSELVINIA = false,
                            ExternalInvoiceID = theInvoice.ExternalInvoiceID,
                            InvoiceDate = item.RowBookingDate,
                            KingWebserviceLocation = KingConfiguration.KingWebserviceLocation,
                            MessageBoxService = MessageBoxService,
                            SplashScreenService = SplashScreenService
                        };

                        // Starting with Item1 false makes the loop below run at least once.
                        var result = new Tuple<bool, bool>(false, false);

                        // The call repeats with the same settings until Item1 comes back true.
                        // There is no limit on the number of attempts.
                        while (!result.Item1)
                        {
                            result = KingConfiguration.WebService.UpdateCommentInKing(settings, theInvoice.ID, theInvoice.OriginalApprovalStatus, theInvoice.ApprovalStatus, null, false);

                        }
                        // When Item2 is false, the method returns at once and any remaining GREK
                        // rows get no call.
                        if (result.Item2 == false)
                        {
                            return;
                        }
                    }
                }
                else
                {
                    // With no GREK rows, one call is made using the invoice's own creditor number
                    // and booking date. Item2 is not checked on this path.
                    WebserviceSettings settings = new WebserviceSettings()
                    {
                        AccessCode = KingConfiguration.PasswordOsp,
                        AdministratieCode = KingConfiguration.AdministratieCode,
                        BlockInvoiceInKing = BlockInKing,
                        CreditorNumber = theInvoice.CreditorNumber,
                        DeletedInvoiceInSELVINIA = false,
                        ExternalInvoiceID = theInvoice.ExternalInvoiceID,
                        InvoiceDate = theInvoice.InvoiceBookingDate,
                        KingWebserviceLocation = KingConfiguration.KingWebserviceLocation,
                        MessageBoxService = MessageBoxService,
                        SplashScreenService = SplashScreenService
                    };

                    var result = new Tuple<bool, bool>(false, false);

                    while (!result.Item1)
                    {
                        result = KingConfiguration.WebService.UpdateCommentInKing(settings, theInvoice.ID, theInvoice.OriginalApprovalStatus, theInvoice.ApprovalStatus, null, false);
                    }
                }
            }
        }

        /// <summary>
        /// Passes the row straight to MatchApproversToInvoice, which either saves it as new or
        /// updates it.
        /// </summary>
        public static void CreateUpdateApproveInvoiceRow(WorkflowApproveInvoice approveinvoice)
        {
            MatchApproversToInvoice.SaveOrUpdateWorkflowApproveInvoice(approveinvoice);
        }
    }
}
