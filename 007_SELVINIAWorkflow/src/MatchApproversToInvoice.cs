/*
 * Decides which approvers an invoice needs and stores that choice as one approve-invoice row per
 * approver. MatchApproversBasedOnWorkflowRules is the main entry point. For some invoice statuses
 * it first syncs the rows with the configured approvers through LoadApproversList. It then clears
 * the static working set and fills it by testing each active workflow rule against the invoice or
 * its split rows. CheckIfApproversNeedToRemainSelected may carry earlier activations over, and
 * status, order and group data are then written back to each row. Both entry points end by
 * reloading the stored rows sorted by approver name and numbering them into approval steps; the
 * rule helpers all read and change the shared working set, so they depend on this sequence.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using DevExpress.Data.Filtering.Helpers;
using System.ComponentModel;
using DevExpress.Data.Filtering;
using DevExpress.Mvvm;
using System.Windows;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using SELVINIA.Common.Model;
using InvoiceStatus = SELVINIA.Enums.Enums.InvoiceStatus;
using ApproveInvoiceStatus = SELVINIA.Enums.Enums.ApproveInvoiceStatus;

namespace SELVINIA.Workflow
{
    public static class MatchApproversToInvoice
    {
        /// <summary>
        /// One logger for the whole class, named after its type. Every log call below is also gated
        /// by Logging.IsLoggingEnabled or IsErrorLoggingEnabled.
        /// </summary>
        static log4net.ILog _logger = log4net.LogManager.GetLogger(typeof(MatchApproversToInvoice).ToString());
        /// <summary>
        /// Approvers picked for the invoice being processed, with per-approver MatchingRules counts
        /// and ApproveOrder sums built up across rules. Being static, it is one list shared by
        /// every caller in the process. MatchApproversBasedOnWorkflowRules clears it before each
        /// run, and GetApproversListBasedOnRules and CheckIfApproversNeedToRemainSelected read
        /// whatever the last run left in it.
        /// </summary>
        static List<WorkflowApprover> WorkflowApproverCollectionWorkingSet = new List<WorkflowApprover>();
       
        #region Load Approvers List
      

        /// <summary>
        /// Lines the invoice's stored rows up with the approvers now configured for
        /// KingConfigurationID. A missing row is created and a row for an approver no longer
        /// configured is cancelled; nothing is deleted. Returns the refreshed rows sorted by
        /// approver name, with approval steps computed.
        /// </summary>
        public static FullyObservableCollection<WorkflowApproveInvoice> LoadApproversList(long InvoiceID, int KingConfigurationID)
        {
            if (Logging.IsLoggingEnabled())
            {
                _logger.Info("      LOAD APPROVERS LIST");
                _logger.Info("      Get approvers for invoice ID: " + InvoiceID);
            }

            // Archived rows are ignored, so an approver whose only row is archived counts as
            // missing and gets a fresh row in the loop below.
            var invoiceApprovers = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceID, false, false, 0, false).Where(x => !x.Archived).ToList();
            FullyObservableCollection<WorkflowApprover> workflowapprovers = GetApprovers(KingConfigurationID);
           
            foreach (WorkflowApprover approver in workflowapprovers)
            {
                // A configured approver with no live row gets a new row in the Geannuleerd state,
                // so it is listed for the invoice but not part of the workflow until rule matching
                // switches it to Nieuw.
                if (invoiceApprovers.FirstOrDefault(x => x.ApproverID == approver.ID) == null)
                {
                    WorkflowApproveInvoice approveinvoice = new WorkflowApproveInvoice { ApproverID = approver.ID, InvoiceID = InvoiceID, ApprovalStatus = ApproveInvoiceStatus.Geannuleerd };
                    SaveOrUpdateWorkflowApproveInvoice(approveinvoice);
                }
                if (Logging.IsLoggingEnabled())
                {
                    _logger.Info("          Approver ID: " + approver.ID);
                    _logger.Info("          ActiveForThisWorkflow: " + approver.ActiveForThisWorkflow);
                    _logger.Info("          ApproveOrder: " + approver.ApproveOrder);
                    _logger.Info("          ApproverGroupOrder: " + approver.ApproverGroupOrder);
                    _logger.Info("          MatchingRules: " + approver.MatchingRules);
                    _logger.Info("          MinimumApprovers: " + approver.MinimumApprovers);
                    _logger.Info("          WorkflowApproverApproverGroup: " + approver.WorkflowApproverApproverGroup);
                }
               
            }

            // This loop walks only the rows loaded before the first loop, so rows just created
            // there are not revisited. A row whose approver has left the configuration is
            // cancelled in place, not removed.
            foreach (WorkflowApproveInvoice approveinvoice in invoiceApprovers)
            {
                if (workflowapprovers.FirstOrDefault(x => x.ID == approveinvoice.ApproverID) == null)
                {
                    approveinvoice.ApprovalStatus = ApproveInvoiceStatus.Geannuleerd;
                    SaveOrUpdateWorkflowApproveInvoice(approveinvoice);
                }
            }
            // Reloading from storage picks up the rows inserted above, which invoiceApprovers does
            // not hold.
            var result = GetCurrentApproveInvoiceListOrderByApproverName(InvoiceID);

            result = CalculateApprovalOrder(result);

            return result;
        }

        /// <summary>
        /// Returns the invoice's rows after rule matching, with approval steps computed.
        /// FirstInvoiceLoad and the user's EditInvoiceApproverList right decide whether approvers
        /// that the rules no longer select stay active, or whether the user is asked first.
        /// </summary>
        public static FullyObservableCollection<WorkflowApproveInvoice> MatchApproversBasedOnWorkflowRules(Invoice invoice,
                                                                                                                bool FirstInvoiceLoad,
                                                                                                                KingConfig KingConfiguration,
                                                                                                                FullyObservableCollection<SplitInvoiceRow> SplitInvoiceCollection,
                                                                                                                ref IMessageBoxService MessageBoxService,
                                                                                                                KingConfigUserRight kingconfiguserright,
                                                                                                                FullyObservableCollection<WorkflowApproveInvoice> ApproveInvoiceCollection)
        {
            if (Logging.IsLoggingEnabled())
            {
                _logger.Info("      MATCH APPROVERS BASED ON RULES");
                _logger.Info("          InvoiceID: " + invoice.ID);
            }

            
            // load invoice 
            if (invoice.FactuurStatus == InvoiceStatus.Concern ||
                invoice.FactuurStatus == InvoiceStatus.Geimporteerd ||
                invoice.FactuurStatus == InvoiceStatus.Ingelezen)
            {
                //read approvers list for extracted invoice
                invoice.ApproveInvoiceCollection = LoadApproversList(invoice.ID, Convert.ToInt32(KingConfiguration.ID));
            }

            // check to see if any approvers are active

            bool emptyatstart = false;

            // emptyatstart is true when no row is active, for example on a freshly extracted
            // invoice whose rows were all just created as Geannuleerd. The rule result is then
            // applied as it stands and CheckIfApproversNeedToRemainSelected is skipped.
            if (!invoice.ApproveInvoiceCollection.Any(x => x.ActiveForThisWorkflow))
            {
                emptyatstart = true;
                if (Logging.IsLoggingEnabled())
                {
                    _logger.Info("        No active approvers");
                }
            }

            // clear collection
            WorkflowApproverCollectionWorkingSet.Clear();

            // get approvers based on rules for invoice
            GetApproversListBasedOnRules(invoice, Convert.ToInt32(KingConfiguration.ID), SplitInvoiceCollection);

            // check  to see if deactivated approvers need to remain selected in workflow approver collection

            if (emptyatstart == false)
            {
                // Runs after the rules have filled the working set and before any row is saved, so
                // its changes to the working approvers' active flags and orders are what gets
                // written below.
                CheckIfApproversNeedToRemainSelected(FirstInvoiceLoad, MessageBoxService,kingconfiguserright, invoice.ApproveInvoiceCollection, ref emptyatstart);
            }

            // save settings
            bool doblock = false;

            // Only approvers that have a row in the invoice's collection are written. Working-set
            // approvers without a row are skipped, and rows whose approver is not in the working
            // set keep their stored values.
            foreach (WorkflowApprover matchedapprover in WorkflowApproverCollectionWorkingSet)
            {
                WorkflowApproveInvoice approveinvoice = invoice.ApproveInvoiceCollection.FirstOrDefault(x => x.ApproverID == matchedapprover.ID);
                if (approveinvoice != null)
                {
                    if (matchedapprover.ActiveForThisWorkflow)
                    {
                        approveinvoice.ApprovalStatus = ApproveInvoiceStatus.Nieuw;
                        approveinvoice.ApproveOrder = matchedapprover.ApproveOrder;
                        approveinvoice.MatchingRules = matchedapprover.MatchingRules;
                        // doblock is set by the first active approver that may block and is never
                        // reset, so every later active approver in working-set order is also saved
                        // as blocking. Example: active approvers A (DoNotBlockInvoice true), B
                        // (false) and C (true), in that order, are saved as true, false, false.
                        if(matchedapprover.DoNotBlockInvoice == false)
                        {
                            doblock = true;
                        }
                        if (doblock)
                        {
                            approveinvoice.DoNotBlockInvoice = false;
                        }
                        else
                        {
                            approveinvoice.DoNotBlockInvoice = matchedapprover.DoNotBlockInvoice;
                        }
                        // A negative minimum is made positive on the working approver itself, e.g.
                        // -2 becomes 2, before it is copied to the row below.
                        if (matchedapprover.MinimumApprovers < 0)
                        {
                            matchedapprover.MinimumApprovers = matchedapprover.MinimumApprovers * -1;
                        }
                    }
                    else
                    {
                        // An approver that is in the set but inactive is cancelled and its order
                        // and rule count are zeroed. This keeps it out of the step numbering in
                        // CalculateApprovalOrder.
                        approveinvoice.ApprovalStatus = ApproveInvoiceStatus.Geannuleerd;
                        approveinvoice.ApproveOrder = 0;
                        approveinvoice.MatchingRules = 0;
                    }
                    // Group, minimum and group order are copied for active and inactive approvers
                    // alike.
                    approveinvoice.ApproverGroup = matchedapprover.WorkflowApproverApproverGroup;
                    approveinvoice.MinimumApprovers = matchedapprover.MinimumApprovers;
                    approveinvoice.ApproverGroupOrder = matchedapprover.ApproverGroupOrder;
                    SaveOrUpdateWorkflowApproveInvoice(approveinvoice);
                }
            }

            
            
           
            //order items correctly
            var result = GetCurrentApproveInvoiceListOrderByApproverName(invoice.ID);

            // The step numbers are set only on the returned objects; nothing after this saves
            // them.
            result = CalculateApprovalOrder(result);

            return result;
         }

        /// <summary>
        /// Reads the invoice's non-archived rows from storage, sorted by approver name, into a new
        /// collection. OrderBy is stable, so CalculateApprovalOrder keeps this name order among
        /// rows with equal sort keys.
        /// </summary>
        private static FullyObservableCollection<WorkflowApproveInvoice> GetCurrentApproveInvoiceListOrderByApproverName(long InvoiceID)
        {
            List<WorkflowApproveInvoice> list = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceID, false, false, 0, true).Where(x => !x.Archived).OrderBy(x => x.ApproverName).ToList();
            FullyObservableCollection<WorkflowApproveInvoice> result = new FullyObservableCollection<WorkflowApproveInvoice>();

            foreach (WorkflowApproveInvoice item in list)
            {
                result.Add(item);
            }

            return result; 
        }

        /// <summary>
        /// Assigns CalculatedApprovalOrder step numbers to the rows in place and returns the same
        /// collection. Nothing is numbered unless at least one row has ApproveOrder above 0, and
        /// Geannuleerd rows never get a number here.
        /// </summary>
        private static FullyObservableCollection<WorkflowApproveInvoice> CalculateApprovalOrder(FullyObservableCollection<WorkflowApproveInvoice> result)
        {
            int calculateorder = 0;

            bool rulesmatched = false;
            if (result.Any(x => x.ApproveOrder > 0))
            {
                rulesmatched = true;
            }
            
            int order = 0;
            // Rows are sorted by the average order per matched rule, ApproveOrder divided by
            // MatchingRules, rounded half-to-even. Example: an approver matched by two rules with
            // orders 1 and 4 has sum 5 and MatchingRules 2, so 2.5 rounds to 2. With MatchingRules
            // 0, the double division gives infinity for a positive sum, which sorts last, or NaN
            // for 0/0, which the default double comparer sorts first.
            foreach (WorkflowApproveInvoice approveinvoice in result.OrderBy(x => Math.Round(Convert.ToDouble(x.ApproveOrder)/Convert.ToDouble(x.MatchingRules), 0)))
            {
                // This copy of the rule-based group order is made for every row, cancelled ones
                // included. CheckIfApproversNeedToRemainSelected falls back to it when a row's
                // UserEditedApproverGroupOrder is false.
                approveinvoice.ApproverGroupOrderBasedOnRules = approveinvoice.ApproverGroupOrder;
                // A live row with no matching rules, while other rows do carry an order, is
                // treated as placed by hand. It keeps its raw ApproveOrder as its step and is
                // flagged UserEditedOrder, which CheckIfApproversNeedToRemainSelected later reads
                // to choose CalculatedApprovalOrder.
                if (approveinvoice.ApprovalStatus != ApproveInvoiceStatus.Geannuleerd && approveinvoice.MatchingRules == 0 && rulesmatched != false)
                {
                    approveinvoice.UserEditedOrder = true;
                    approveinvoice.CalculatedApprovalOrder = approveinvoice.ApproveOrder;
                }
                else
                {
                    if (approveinvoice.ApprovalStatus != ApproveInvoiceStatus.Geannuleerd)
                    {
                        // Rows with the same rounded average can still get separate steps. Sums of
                        // 4 over 2 rules and 2 over 1 rule both average 2 and sort together, yet
                        // differ here. Since order starts at 0, a leading row with ApproveOrder 0
                        // gets step 0 and does not move the counter.
                        if (rulesmatched)
                        {
                            
                            // This compares the raw ApproveOrder sum, not the rounded average used
                            // for sorting. A new value starts the next step: 1, 2, 3 and so on. A
                            // repeat of the previous value shares the current step.
                            if (order != approveinvoice.ApproveOrder)
                            {
                                // new order so increase
                                calculateorder++;
                                order = approveinvoice.ApproveOrder;
                                approveinvoice.CalculatedApprovalOrder = calculateorder;
                                approveinvoice.CalculatedApprovalOrderBasedOnRules = calculateorder;
                            }
                            else
                            {
                                order = approveinvoice.ApproveOrder;
                                approveinvoice.CalculatedApprovalOrder = calculateorder;
                                approveinvoice.CalculatedApprovalOrderBasedOnRules = calculateorder;
                            }
                        }
                    }
                }
            }

            return result;
        }

       

        /// <summary>
        /// Copies every approver configured for the given configuration into a new observable
        /// collection; LoadApproversList compares the rows against this set.
        /// </summary>
        public static FullyObservableCollection<WorkflowApprover> GetApprovers(int KingConfigurationID)
        {
            FullyObservableCollection<WorkflowApprover> TempList = new FullyObservableCollection<WorkflowApprover>();
            foreach (WorkflowApprover approver in WorkflowApprover.GetWorkflowApproversByKingConfigID(KingConfigurationID))
            {
                TempList.Add(approver);
            }

            return TempList;
        }

        /// <summary>
        /// Fills the shared working set with the approvers chosen by the configuration's active
        /// rules, summing ApproveOrder and counting MatchingRules for each rule that fits. If rules
        /// exist but none fits, every configured approver is taken instead. If there are no active
        /// rules, the set stays as it was, which after the clear in
        /// MatchApproversBasedOnWorkflowRules means empty.
        /// </summary>
        public static void GetApproversListBasedOnRules(Invoice invoice, int KingConfigID, FullyObservableCollection<SplitInvoiceRow> SplitInvoiceCollection)
        {
            // Zeroes the rule counts of whatever is already in the set, so counting starts again
            // for this run. After the clear in MatchApproversBasedOnWorkflowRules there is nothing
            // to zero.
            foreach (WorkflowApprover workflowapprover in WorkflowApproverCollectionWorkingSet)
            {
                workflowapprover.MatchingRules = 0;
                if (Logging.IsLoggingEnabled())
                {
                    _logger.Info("     Matching rules reset to 0 for: " + workflowapprover.WorkflowApproverName);
                }
            }
            List<WorkflowRule> rules = WorkflowRule.GetActiveWorkflowRulesByKingConfigID(KingConfigID);
            foreach (WorkflowRule rule in rules)
            {
                // Every rule adds to the same working set in rule order, so an approver fitting
                // several rules builds up counts and order sums across them.
                List<WorkflowApprover> addWorkflowApproverCollection = CheckRuleAgainstInvoiceAndGetApprovers(rule, invoice, KingConfigID, SplitInvoiceCollection, WorkflowApproverCollectionWorkingSet);
                foreach (WorkflowApprover workflowapprover in addWorkflowApproverCollection)
                {
                    if (!WorkflowApproverCollectionWorkingSet.Contains(workflowapprover))
                    {
                        WorkflowApproverCollectionWorkingSet.Add(workflowapprover);
                    }
                }
            }
            // The returned list is the working set itself, so it is still empty after the loop
            // only when no rule matched. In that case every approver of the configuration is
            // added, using the database copy of its active flag. Checked once after all rules, so
            // a rule that does not match cannot switch on approvers of a rule that does.
            if (rules.Any() && !WorkflowApproverCollectionWorkingSet.Any())
            {
                // Approvers are added with their stored ActiveForThisWorkflow and MatchingRules as
                // loaded, with no rule counts added.
                foreach (WorkflowApprover workflowapprover in WorkflowApprover.GetWorkflowApproversByKingConfigID(KingConfigID)) 
                {
                    if (!WorkflowApproverCollectionWorkingSet.Contains(workflowapprover))
                    {
                        WorkflowApproverCollectionWorkingSet.Add(workflowapprover);
                    }
                    else
                    {
                        WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == workflowapprover.ID).ActiveForThisWorkflow = workflowapprover.ActiveForThisWorkflow;
                    }
                }
            }
        }

        /// <summary>
        /// Reconciles the rule result in the working set with the invoice's existing rows in
        /// tempcollection. On a first load, approvers linked to the invoice but not chosen by the
        /// rules are added with their row's active state. On later loads, when the rules would
        /// deactivate an approver that is active on a row, a user with the EditInvoiceApproverList
        /// right is asked once whether to remove the extra approvers; answering No keeps the rows'
        /// state. For users without that right, the rule result stands.
        /// </summary>
        public static void CheckIfApproversNeedToRemainSelected(bool FirstInvoiceLoad, IMessageBoxService MessageBoxService, KingConfigUserRight kingconfiguserright, FullyObservableCollection<WorkflowApproveInvoice> tempcollection, ref bool emptyatstart)
        {
            // warningshown limits the question to once per call. When removeextraapprovers is
            // true, working approvers take their active flag and orders from the invoice's rows;
            // the logs call this not removing extra approvers. It is not reset for each row, so
            // once set it also applies to the rows after it.
            bool warningshown = false;
            bool removeextraapprovers = false;
            if (Logging.IsLoggingEnabled())
            {
                _logger.Info("     Check If Approvers Need To Remain Selected");
            }
            foreach (WorkflowApproveInvoice approveinvoice in tempcollection)
            {
                // Later load, and the rules know this approver, so the rule result is compared
                // with the row.
                if (!FirstInvoiceLoad && (WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID)) != null)
                {
                    WorkflowApprover workflowapprover = WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID);
                    // Only a change from active on the row to inactive by the rules leads to the
                    // question. Approvers that the rules newly activate pass through unchanged
                    // unless the flag is already true.
                    if (workflowapprover.ActiveForThisWorkflow == false && approveinvoice.ActiveForThisWorkflow == true)
                    {
                        if (kingconfiguserright.EditInvoiceApproverList == true)
                        {
                            if (warningshown == false)
                            {
                                // Yes, the default button, leaves removeextraapprovers unchanged,
                                // so the rule result stands.
                                MessageBoxResult result = MessageBoxService.Show(String.Format("Door een wijziging in crediteur, factuurtotaal of tegenrekening worden er minder{0}fiatteurs gekoppeld dan er nu actief zijn, wilt u de extra fiatteurs verwijderen?", Environment.NewLine), "Extra fiatteurs verwijderen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes);
                                if (result == MessageBoxResult.No)
                                {
                                    if (Logging.IsLoggingEnabled())
                                    {
                                        _logger.Info("     Do not remove extra approvers");
                                    }
                                    removeextraapprovers = true;
                                }
                                warningshown = true;
                            }
                        }
                        else
                        {
                            // Without the right, the rule result wins for this row, and the flag
                            // is cleared for the rows after it too.
                            removeextraapprovers = false;
                            if (Logging.IsLoggingEnabled())
                            {
                                _logger.Info("     Remove extra approvers");
                            }
                        }
                    }
                    // Either branch leaves the working approver with the row's active flag. The
                    // else branch also copies the order: the hand-set CalculatedApprovalOrder if
                    // UserEditedOrder, else the stored ApproveOrder. It also copies the group
                    // order: the row's own value if UserEditedApproverGroupOrder, else the
                    // rule-based copy.
                    if (removeextraapprovers == true)
                    {
                        workflowapprover.ActiveForThisWorkflow = approveinvoice.ActiveForThisWorkflow;
                        if (!WorkflowApproverCollectionWorkingSet.Contains(workflowapprover))
                        {
                            WorkflowApproverCollectionWorkingSet.Add(workflowapprover);
                        }
                        else
                        {
                            if (WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID) != null)
                            {
                                WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ActiveForThisWorkflow = approveinvoice.ActiveForThisWorkflow;
                                if (approveinvoice.UserEditedOrder)
                                {
                                    WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproveOrder = approveinvoice.CalculatedApprovalOrder;
                                }
                                else
                                {
                                    WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproveOrder = approveinvoice.ApproveOrder;
                                }
                                if (approveinvoice.UserEditedApproverGroupOrder)
                                {
                                    WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproverGroupOrder = approveinvoice.ApproverGroupOrder;
                                }
                                else
                                {
                                    WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproverGroupOrder = approveinvoice.ApproverGroupOrderBasedOnRules;
                                }
                            }
                        }
                    }
                }
                else if (FirstInvoiceLoad && emptyatstart == false && WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID) == null)
                {
                    // First load only. An approver linked to the invoice but not produced by the
                    // rules is loaded fresh from storage and added with the row's active state, so
                    // earlier selections survive the first rule run.
                    WorkflowApprover workflowapprover = WorkflowApprover.GetWorkflowApproverByID(approveinvoice.ApproverID);
                    workflowapprover.ActiveForThisWorkflow = approveinvoice.ActiveForThisWorkflow;
                    if (!WorkflowApproverCollectionWorkingSet.Contains(workflowapprover))
                    {
                        WorkflowApproverCollectionWorkingSet.Add(workflowapprover);
                    }
                }
                else if (WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID) != null)
                {
                    // Reached only on a first load, for an approver the rules did select. If the
                    // rule result and the row disagree, the flag is set, so the row's state wins
                    // for this row and for later rows that reach this branch.
                    if (FirstInvoiceLoad && WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ActiveForThisWorkflow != approveinvoice.ActiveForThisWorkflow)
                    {
                        if (Logging.IsLoggingEnabled())
                        {
                            _logger.Info("     Do not remove extra approvers");
                        }
                        removeextraapprovers = true;
                    }
                    if (!FirstInvoiceLoad && approveinvoice.ActiveForThisWorkflow)
                    {
                        if (WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ActiveForThisWorkflow == false)
                        {
                            if (kingconfiguserright.EditInvoiceApproverList == true)
                            {
                                if (warningshown == false)
                                {
                                    MessageBoxResult result = MessageBoxService.Show(String.Format("Door een wijziging in crediteur, factuurtotaal of tegenrekening worden er minder{0}fiatteurs gekoppeld dan er nu actief zijn, wilt u de extra fiatteurs verwijderen?", Environment.NewLine), "Extra fiatteurs verwijderen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes);
                                    if (result == MessageBoxResult.No)
                                    {
                                        if (Logging.IsLoggingEnabled())
                                        {
                                            _logger.Info("     Do not remove extra approvers");
                                        }
                                        removeextraapprovers = true;
                                    }
                                    warningshown = true;
                                }
                            }
                            else
                            {
                                if (Logging.IsLoggingEnabled())
                                {
                                    _logger.Info("     Remove extra approvers");
                                }
                                removeextraapprovers = false;
                            }
                        }
                    }
                    // Same copy as in the first branch: the active flag, order and group order
                    // come from the row, with hand-set values preferred where the row marks them
                    // as edited.
                    if (removeextraapprovers == true)
                    {
                        WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ActiveForThisWorkflow = approveinvoice.ActiveForThisWorkflow;
                        if (approveinvoice.UserEditedOrder)
                        {
                            WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproveOrder = approveinvoice.CalculatedApprovalOrder;
                        }
                        else
                        {
                            WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproveOrder = approveinvoice.ApproveOrder;
                        }
                        if (approveinvoice.UserEditedApproverGroupOrder)
                        {
                            WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproverGroupOrder = approveinvoice.ApproverGroupOrder;
                        }
                        else
                        {
                            WorkflowApproverCollectionWorkingSet.FirstOrDefault(x => x.ID == approveinvoice.ApproverID).ApproverGroupOrder = approveinvoice.ApproverGroupOrderBasedOnRules;
                        }
                    }
                }
            }
           
        }
      

        /// <summary>
        /// Tests one rule against the invoice and returns the working-set list. FilterCriteria is a
        /// DevExpress criteria string evaluated over a TempInvoiceRule that holds creditor number,
        /// ledger number and total. With split rows it tries the total of all split rows, then each
        /// distinct ledger's total, then the invoice's own ledger number; without split rows it
        /// tests the invoice's total and ledger once. The first fit activates the rule's approvers.
        /// </summary>
        private static List<WorkflowApprover> CheckRuleAgainstInvoiceAndGetApprovers(WorkflowRule rule, 
                                                                                      Invoice invoice,
                                                                                      int KingConfigID,
                                                                                      FullyObservableCollection<SplitInvoiceRow> SplitInvoiceCollection,
                                                                                      List<WorkflowApprover> WorkflowApproverCollection)
        {
            if (Logging.IsLoggingEnabled())
            {
                _logger.Info("     Check Rule Against Invoice And Get Approvers for Rule ID: " + rule.ID);
            }
            // The creditor number is filled only when it is not blank. The same object is reused
            // for every test of this rule, so values set for one test carry into the next.
            TempInvoiceRule tempobject = new TempInvoiceRule();

            if (!String.IsNullOrWhiteSpace(invoice.CreditorNumber))
            {
                tempobject.CreditorNumber = invoice.CreditorNumber;
            }
            if (Logging.IsLoggingEnabled())
            {
                _logger.Info("     Creditornumber: " + tempobject.CreditorNumber);
            }
            try
            {
                // Criteria written against ManualLedgerNumber are rewritten to the LedgerNumber
                // property, so both names test the same value. A null FilterCriteria throws here;
                // that and any other exception in this block is caught below, so the rule selects
                // nobody.
                var evaluator = new ExpressionEvaluator(TypeDescriptor.GetProperties(tempobject.GetType()), rule.FilterCriteria.Replace("ManualLedgerNumber", "LedgerNumber"));

                if (SplitInvoiceCollection.Any())
                {
                    if (Logging.IsLoggingEnabled())
                    {
                        _logger.Info("     " + SplitInvoiceCollection.Count() + " SPLIT ROWS");
                    }
                    // The split total adds VAT to rows that exclude it and skips MAGTUS rows.
                    // Example: a row of 100 without VAT plus 21 VAT counts as 121, and a
                    // VAT-inclusive row of 50 counts as 50, giving 171. This first test runs
                    // before any ledger number is set.
                    tempobject.InvoiceTotal = Convert.ToDecimal(SplitInvoiceCollection.Where(x => x.LineType != "MAGTUS").Sum(x => x.VATIncluded == false ? x.LineTotal + x.LineVATTotal : x.LineTotal));
                    if (Logging.IsLoggingEnabled())
                    {
                        _logger.Info("     InvoiceTotal splitrows: " + tempobject.InvoiceTotal);
                    }
                   
                    if (evaluator.Fit(tempobject))
                    {
                        return ActivateApproversInWorkflowApproverCollection(WorkflowApproverCollection, rule.ID, KingConfigID, tempobject.InvoiceTotal);
                    }

                    // Each distinct ledger is tested with its own total, and the first fitting
                    // ledger decides. A blank ledger number leaves the previous ledger and total
                    // in place and tests them again.
                    foreach (string ledgernumber in SplitInvoiceCollection.Select(ledger => ledger.LineLedgerNumber).Distinct().ToList())
                    {
                        if (!String.IsNullOrWhiteSpace(ledgernumber))
                        {
                            tempobject.InvoiceTotal = Convert.ToDecimal(SplitInvoiceCollection.Where(x => x.LineLedgerNumber == ledgernumber).Sum(x => x.VATIncluded == false ? x.LineTotal + x.LineVATTotal : x.LineTotal));
                            tempobject.LedgerNumber = ledgernumber;
                        }

                        if (Logging.IsLoggingEnabled())
                        {
                            _logger.Info("     Ledger number: " + tempobject.LedgerNumber);
                            _logger.Info("     InvoiceTotal per ledger: " + tempobject.InvoiceTotal);
                        }

                        if (evaluator.Fit(tempobject))
                        {
                            return ActivateApproversInWorkflowApproverCollection(WorkflowApproverCollection, rule.ID, KingConfigID, tempobject.InvoiceTotal);
                        }
                    }
                }
                else
                {
                    if (Logging.IsLoggingEnabled())
                    {
                        _logger.Info("     NO SPLIT ROWS");
                    }
                    // A null invoice total leaves the TempInvoiceRule default in place.
                    if (invoice.InvoiceTotal != null)
                    {
                        tempobject.InvoiceTotal = invoice.InvoiceTotal ?? 0;
                    }
                }

                // The last test uses the invoice's own ledger number. In the split case, the total
                // is whatever the ledger loop set last.
                if (!String.IsNullOrWhiteSpace(invoice.LedgerNumber))
                {
                    tempobject.LedgerNumber = invoice.LedgerNumber;
                }

                if (Logging.IsLoggingEnabled())
                {
                    _logger.Info("     Ledger number: " + tempobject.LedgerNumber);
                    _logger.Info("     InvoiceTotal: " + tempobject.InvoiceTotal);
                }

                if (evaluator.Fit(tempobject))
                {
                    return ActivateApproversInWorkflowApproverCollection(WorkflowApproverCollection, rule.ID, KingConfigID, tempobject.InvoiceTotal);
                }

            }
            catch (Exception ex)
            {
                
                if (Logging.IsErrorLoggingEnabled())
                {
                    _logger.Error("CheckRuleAgainstInvoiceAndGetApprovers", ex);
                }
            }
            // Reached when no test fits or an exception was caught; the list comes back unchanged.
            return WorkflowApproverCollection;
        }

        /// <summary>
        /// Adds or updates the rule's approvers in the working set, matching by UserID rather than
        /// approver ID. A new active approver starts with MatchingRules 1. One already present gets
        /// MatchingRules + 1 and its ApproveOrder summed, which is what CalculateApprovalOrder
        /// later averages.
        /// </summary>
        private static List<WorkflowApprover> ActivateApproversInWorkflowApproverCollection(List<WorkflowApprover> WorkflowApproverCollection, 
                                                                                            long RuleID, 
                                                                                            long KingConfigID,
                                                                                            decimal InvoiceValue)
        {
            if (Logging.IsLoggingEnabled())
            {
                _logger.Info("        Activate Approvers In Workflow Approver Collection");
            }

            FullyObservableCollection<WorkflowApprover> approvers = GetWorkflowApproversByRuleIDAndKingConfigID(RuleID, KingConfigID);

            // Amount limits apply only when the rule's approvers have a nonzero ApproveOrder sum
            // and a nonzero MaxApprovalValue sum.
            bool maxset = false;
            if (approvers.Sum(x => x.ApproveOrder) != 0)
            {
                if (approvers.Sum(x => x.MaxApprovalValue) != 0)
                {
                    maxset = true;
                }
            }
            bool disableMaxApprovers = false;

            // Approvers are walked from lowest to highest MaxApprovalValue, and once one
            // approver's limit covers the invoice, every later approver is deactivated. Example:
            // with limits 1000, 5000 and 20000 and an invoice of 3000, 1000 does not cover it and
            // 5000 does, so the 20000 approver is set inactive. For a zero or negative amount the
            // test is reversed, and a limit at or below the amount triggers it.
            foreach (WorkflowApprover approver in approvers.OrderBy(x => x.MaxApprovalValue))
            {
                if (Logging.IsLoggingEnabled())
                {
                    _logger.Info("              Rule ID matched: " + RuleID);
                    _logger.Info("              Approver name: " + approver.WorkflowApproverName);
                    _logger.Info("              Active for this workflow: " + approver.ActiveForThisWorkflow);
                    _logger.Info("              Maximum approval value " + approver.MaxApprovalValue);
                }
                if (WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID) == null)
                {
                    // The flag comes from the previous approver's check, so the approver whose
                    // limit covers the amount stays active itself.
                    if (disableMaxApprovers)
                    {
                        approver.ActiveForThisWorkflow = false;
                    }
                    
                    if (approver.ActiveForThisWorkflow)
                    {
                        approver.MatchingRules = 1;
                        if (Logging.IsLoggingEnabled())
                        {
                            _logger.Info("              Approver not in collection, set matchingrules = 1");
                            _logger.Info("              Approver order: " + approver.ApproveOrder);
                            _logger.Info("              Approver DoNotBlock set: " + approver.DoNotBlockInvoice);
                        }
                    }
                    // Added even when inactive, so the caller still finds it in the working set
                    // and cancels its row.
                    WorkflowApproverCollection.Add(approver);
                }
                else
                {
                    if (approver.ActiveForThisWorkflow)
                    {
                        WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).ActiveForThisWorkflow = true;
                        WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).MatchingRules = WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).MatchingRules + 1;
                        WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).ApproveOrder = WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).ApproveOrder + approver.ApproveOrder;
                        // DoNotBlockInvoice is overwritten, so the last matching rule for this
                        // user decides it.
                        WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).DoNotBlockInvoice = approver.DoNotBlockInvoice;
                        if (Logging.IsLoggingEnabled())
                        {

                            _logger.Info("              Approver already in collection, add up totals:");
                            _logger.Info("              Approver order: " + WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).ApproveOrder);
                            _logger.Info("              Approver rules matched: " + WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).MatchingRules);
                            _logger.Info("              Approver DoNotBlock set: " + WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).DoNotBlockInvoice);
                        }
                    }
                    // An approver already in the set from an earlier rule is also turned off here,
                    // and its counts are kept.
                    if (disableMaxApprovers)
                    {
                        WorkflowApproverCollection.FirstOrDefault(x => x.UserID == approver.UserID).ActiveForThisWorkflow = false;
                    }
                }

                if (InvoiceValue > 0)
                {
                    if (maxset && InvoiceValue <= approver.MaxApprovalValue)
                    {
                        disableMaxApprovers = true;
                    }
                }else
                {
                    if (maxset && InvoiceValue >= approver.MaxApprovalValue)
                    {
                        disableMaxApprovers = true;
                    }
                }
            }
                    

            return WorkflowApproverCollection;
        }

        /// <summary>
        /// Copies the approvers linked to the rule and configuration into a new observable
        /// collection.
        /// </summary>
        private static FullyObservableCollection<WorkflowApprover> GetWorkflowApproversByRuleIDAndKingConfigID(long ruleid, long KingConfigID)
        {
            FullyObservableCollection<WorkflowApprover> TempList = new FullyObservableCollection<WorkflowApprover>();
            foreach (WorkflowApprover item in WorkflowApprover.GetWorkflowApproversByRuleIDAndKingConfigID(ruleid, KingConfigID))
            {
                TempList.Add(item);
            }

            return TempList;
        }

        #endregion

        /// <summary>
        /// Inserts when ID is 0 and updates otherwise, and both are stamped with the current local
        /// time. A null argument is replaced by a new WorkflowApproveInvoice, which is then stored
        /// the same way.
        /// </summary>
        public static void SaveOrUpdateWorkflowApproveInvoice(WorkflowApproveInvoice approveInvoice)
        {
            if (approveInvoice == null)
            {
                approveInvoice = new WorkflowApproveInvoice();
            }

            if (approveInvoice.ID == 0)
            {
                // this is a new item so save to database
                if (Logging.IsLoggingEnabled())
                {
                    _logger.Info("     Save approveinvoice for invoice ID " + approveInvoice.InvoiceID);
                }
                WorkflowApproveInvoice.SaveApproveInvoice(approveInvoice, DateTime.Now);
            }
            else
            {
                // updating existing item in database
                if (Logging.IsLoggingEnabled())
                {
                    _logger.Info("     Update approveinvoice " + approveInvoice.ID + " for invoice ID " + approveInvoice.InvoiceID);
                }
                WorkflowApproveInvoice.UpdateApproveInvoice(approveInvoice, DateTime.Now);
            }

            if (Logging.IsLoggingEnabled())
            {
                _logger.Info("          ApproverID: " + approveInvoice.ApproverID);
                _logger.Info("          InvoiceID: " + approveInvoice.InvoiceID);
                _logger.Info("          ApprovalStatus: " + approveInvoice.ApprovalStatus);
                _logger.Info("          MatchingRules: " + approveInvoice.MatchingRules);
                _logger.Info("          ApproveOrder: " + approveInvoice.ApproveOrder);
                _logger.Info("          MinimumApprovers: " + approveInvoice.MinimumApprovers);
                _logger.Info("          ApproverGroup: " + approveInvoice.ApproverGroup);
                _logger.Info("          ApproverGroupOrder: " + approveInvoice.ApproverGroupOrder);
                _logger.Info("          DoNotBlockInvoice: " + approveInvoice.DoNotBlockInvoice);
                _logger.Info("          ApproveBeforeDate: " + approveInvoice.ApproveBeforeDate);
                _logger.Info("          AddedDate: " + approveInvoice.AddedDate);
                _logger.Info("          LastUpdated: " + approveInvoice.LastUpdated);
            }
        }
    }
}
