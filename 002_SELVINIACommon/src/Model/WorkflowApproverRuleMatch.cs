/*
 * Carries an approver's settings for one workflow rule and moves them to and from
 * WorkflowApproverRuleMatchDAL. The create-or-update call passes the tenant ID separately from the
 * match values. The group lookup for a rule fills only group-level fields. Several settings are
 * text here though numeric on WorkflowApprover.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using SELVINIA.DAL;

#endregion

namespace SELVINIA.Common.Model
{
    public class WorkflowApproverRuleMatch
    {
        #region Properties

        public int ID { get; set; }
        public bool isActive { get; set; }
        public long RuleID { get; set; }
        public long ApproverID { get; set; }
        public string MatchType { get; set; }
        
        /// <summary>
        /// ApproverGroup, ApproveOrder and MinimumApprovers are strings here but numbers on
        /// WorkflowApprover, so values moving between the two must be converted.
        /// </summary>
        public string ApproverGroup { get; set; }
        public string ApproveOrder { get; set; }
        public bool DoNotBlockInvoice { get; set; }
        public string MinimumApprovers { get; set; }
        public int ApproverGroupOrder { get; set; }
        
        public string ApproverGroupName { get; set; }
        public Decimal MaxApprovalValue { get; set; }

        #endregion

        #region Methods

        public static void CreateOrUpdateApproverRuleMatch(WorkflowApproverRuleMatch approverrulematch, int KingConfigID)
        {
            // A null argument does nothing. ID is not copied, so the DAL call works only from the
            // rule, approver and group values plus KingConfigID; there is no try, so its
            // exceptions reach the caller.
            var approvermatchrule = new WorkflowApproverRuleMatchDAL();
            if (approverrulematch != null)
            {
                approvermatchrule.ApproverGroup = approverrulematch.ApproverGroup;
                approvermatchrule.ApproverID = approverrulematch.ApproverID;
                approvermatchrule.isActive = approverrulematch.isActive;
                approvermatchrule.MatchType = approverrulematch.MatchType;
                approvermatchrule.RuleID = approverrulematch.RuleID;
                approvermatchrule.ApproveOrder = approverrulematch.ApproveOrder;
                approvermatchrule.DoNotBlockInvoice = approverrulematch.DoNotBlockInvoice;
                approvermatchrule.MinimumApprovers = approverrulematch.MinimumApprovers;
                approvermatchrule.ApproverGroupOrder = approverrulematch.ApproverGroupOrder;
                approvermatchrule.MaxApprovalValue = approverrulematch.MaxApprovalValue;

                approvermatchrule.CreateOrUpdateApproverRuleMatch(approvermatchrule, KingConfigID);
            }
        }
        
        public static List<WorkflowApproverRuleMatch> GetWorkflowApproverGroupsByRuleID(int ruleid)
        {
            var approver = new WorkflowApproverRuleMatchDAL();
            var approvergroups = new List<WorkflowApproverRuleMatch>();

            try
            {
                // Only the five group fields are mapped; RuleID, ApproverID, MatchType,
                // ApproveOrder and MaxApprovalValue stay at their defaults, and an exception gives
                // an empty list.
                approvergroups =
                    approver.GetWorkflowApproverGroupsByRuleID(ruleid).Select(
                        x => new WorkflowApproverRuleMatch
                        {
                             ApproverGroup = x.ApproverGroup
                          , ApproverGroupName = x.ApproverGroupName
                          , isActive = x.isActive
                          , MinimumApprovers = x.MinimumApprovers
                          , ApproverGroupOrder = x.ApproverGroupOrder
                        }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return approvergroups;
        }

        #endregion
    }
}
