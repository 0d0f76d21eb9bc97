/*
 * Moves approver rule match rows between callers and the database through a LINQ to SQL context
 * taken from DatabaseDAL.Context, which each method opens and disposes on its own.
 * CreateOrUpdateApproverRuleMatch turns the group name into its ID and looks for an existing row
 * for the same rule. It updates that row if found and inserts a new one otherwise.
 * GetWorkflowApproverGroupsByRuleID joins rule matches to groups and returns one rule's group-type
 * matches. ApproverGroup holds a group name on input but the stored group ID text on output.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using Ent = SELVINIA.Enums;

namespace SELVINIA.DAL
{
    public class WorkflowApproverRuleMatchDAL
    {

        public int ID { get; set; }

        public bool isActive { get; set; }

        public long RuleID { get; set; }

        public long ApproverID { get; set; }

        public string MatchType { get; set; }

        public string ApproverGroup { get; set; }

        public string ApproveOrder { get; set; }

        public bool DoNotBlockInvoice { get; set; }

        public string MinimumApprovers { get; set; }

        public int ApproverGroupOrder { get; set; }

        public string ApproverGroupName { get; set; }

        public decimal MaxApprovalValue { get; set; }

        /// <summary>
        /// Upserts one match. The row is found by group ID and rule for "ApproverGroup" matches,
        /// and by approver and rule for any other match type.
        /// </summary>
        public void CreateOrUpdateApproverRuleMatch(WorkflowApproverRuleMatchDAL approverrulematch, int KingConfigID)
        {
            using (System.Data.Linq.DataContext kcadcontext = DatabaseDAL.Context)
            {
                // FirstOrDefault on a long yields 0 when no group has this name, so the stored
                // ApproverGroup becomes "0". An approver match with no group name, for example,
                // stores "0".
                long queryGroupID = kcadcontext.GetTable<SQL.ApproverGroup>().Where(approvergroup => approvergroup.Name == approverrulematch.ApproverGroup).Select(approvergroup => approvergroup.ID).FirstOrDefault();

                SQL.ApproverRuleMatch queryApproverRuleMatch;
                
                if (approverrulematch.MatchType == "ApproverGroup")
                {
                    // The ApproverGroup column holds text, so the numeric ID is converted to a
                    // string before the comparison.
                    queryApproverRuleMatch = kcadcontext.GetTable<SQL.ApproverRuleMatch>().Where(rulematch => rulematch.ApproverGroup == Convert.ToString(queryGroupID) && rulematch.RuleID == approverrulematch.RuleID).FirstOrDefault();
                }
                else
                {
                    // A RuleID of 0 skips the lookup, so such a match is always inserted as a new
                    // row.
                    if (approverrulematch.RuleID != 0)
                    {
                        queryApproverRuleMatch = kcadcontext.GetTable<SQL.ApproverRuleMatch>().Where(rulematch => rulematch.ApproverID == approverrulematch.ApproverID && rulematch.RuleID == approverrulematch.RuleID).FirstOrDefault();
                    }
                    else
                    {
                        queryApproverRuleMatch = null;
                    }
                }

                // A null or blank value becomes 0. Other text must parse as an integer, or
                // Convert.ToInt32 throws before anything is saved.
                var minimumApprovers = string.IsNullOrWhiteSpace(approverrulematch.MinimumApprovers) ? 0 : Convert.ToInt32(approverrulematch.MinimumApprovers);

                if (queryApproverRuleMatch != null)
                {
                    // Every column is overwritten, including MatchType and RuleID, so the row
                    // fully takes on the caller's values.
                    queryApproverRuleMatch.ApproverGroup = Convert.ToString(queryGroupID);
                    queryApproverRuleMatch.ApproverID = approverrulematch.ApproverID;
                    queryApproverRuleMatch.IsActive = approverrulematch.isActive;
                    queryApproverRuleMatch.MatchType = approverrulematch.MatchType;
                    queryApproverRuleMatch.RuleID = approverrulematch.RuleID;
                    // Convert.ToInt32 turns a null string into 0 and throws on non-numeric text.
                    queryApproverRuleMatch.ApproveOrder = Convert.ToInt32(approverrulematch.ApproveOrder);
                    queryApproverRuleMatch.DoNotBlockInvoice = approverrulematch.DoNotBlockInvoice;
                    queryApproverRuleMatch.MinimumApprovers = minimumApprovers;
                    queryApproverRuleMatch.ApproverGroupOrder = approverrulematch.ApproverGroupOrder;
                    queryApproverRuleMatch.MaxApprovalValue = approverrulematch.MaxApprovalValue;
                    kcadcontext.SubmitChanges();
                }
                else
                {
                    SQL.ApproverRuleMatch approverrulematch_new = new SQL.ApproverRuleMatch
                    {
                        ApproverGroup = Convert.ToString(queryGroupID),
                        ApproverID = approverrulematch.ApproverID,
                        IsActive = approverrulematch.isActive,
                        MatchType = approverrulematch.MatchType,
                        RuleID = approverrulematch.RuleID,
                        ApproveOrder = Convert.ToInt32(approverrulematch.ApproveOrder),
                        DoNotBlockInvoice = approverrulematch.DoNotBlockInvoice,
                        MinimumApprovers = minimumApprovers,
                        ApproverGroupOrder = approverrulematch.ApproverGroupOrder,
                        MaxApprovalValue = approverrulematch.MaxApprovalValue
                    };
                    // InsertOnSubmit only queues the row; the SubmitChanges call on the next line
                    // writes it.
                    kcadcontext.GetTable<SQL.ApproverRuleMatch>().InsertOnSubmit(approverrulematch_new);
                    kcadcontext.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Returns only "ApproverGroup" matches for the rule, each with its group's display name.
        /// </summary>
        public List<WorkflowApproverRuleMatchDAL> GetWorkflowApproverGroupsByRuleID(int RuleID)
        {
            List<WorkflowApproverRuleMatchDAL> result = new List<WorkflowApproverRuleMatchDAL>();
            using (System.Data.Linq.DataContext kcadcontext = DatabaseDAL.Context)
            {
                try
                {
                    // The join compares the match's text column with each group ID converted to
                    // text. Null MinimumApprovers becomes "0", and null MaxApprovalValue becomes
                    // 0.
                    result = kcadcontext.GetTable<SQL.ApproverRuleMatch>().Join(kcadcontext.GetTable<SQL.ApproverGroup>(), approverrulematch => approverrulematch.ApproverGroup, approvergroup => Convert.ToString(approvergroup.ID), (approverrulematch, approvergroup) => new { approverrulematch, approvergroup }).Where(x => x.approverrulematch.RuleID == RuleID && x.approverrulematch.MatchType == "ApproverGroup").Select(x => new { x.approverrulematch, x.approvergroup }).Select(x => new WorkflowApproverRuleMatchDAL
                    {
                        ApproverGroup = x.approverrulematch.ApproverGroup,
                        ApproverGroupName = x.approvergroup.Name,
                        isActive = x.approverrulematch.IsActive,
                        ApproverGroupOrder = Convert.ToInt32(x.approverrulematch.ApproverGroupOrder),
                        MinimumApprovers = Convert.ToString(x.approverrulematch.MinimumApprovers.GetValueOrDefault()),
                        MaxApprovalValue = x.approverrulematch.MaxApprovalValue.GetValueOrDefault(0)
                    }).ToList();
                }
                catch (Exception ex)
                {
                    // The error is only written to the console. The caller then gets the empty
                    // list created before the query, not an exception.
                    Console.WriteLine(ex.Message);
                }

            }

            // The list is empty when the rule has no group matches or the query failed.
            return (result);
        }

    }
}
