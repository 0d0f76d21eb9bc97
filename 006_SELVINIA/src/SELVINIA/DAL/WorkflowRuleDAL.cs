using System;
using System.Collections.Generic;
using System.Linq;

namespace SELVINIA.DAL
{
    /// <summary>
    /// Row type for a workflow rule that also holds the rule queries and writes; each method opens
    /// its own context.
    /// </summary>
    public class WorkflowRuleDAL
    {
        public long ID { get; set; }
        public bool Active { get; set; }
        public long KingConfigID { get; set; }
        public string Name { get; set; }
        public string FilterCriteria { get; set; }

        /// <summary>
        /// Results are sorted by name and are empty when the configuration has no rules.
        /// </summary>
        public List<WorkflowRuleDAL> GetWorkflowRulesByKingConfigID(long KingConfigID)
        {
            using (var context = DatabaseDAL.Context)
            {
                return context.GetTable<SQL.WorkflowRule>().Where(rule => rule.KingConfigID == KingConfigID).OrderBy(rule => rule.Name).Select(x => new WorkflowRuleDAL()
                {
                    ID = x.ID,
                    Active = x.Active,
                    KingConfigID = x.KingConfigID,
                    Name = x.Name,
                    FilterCriteria = x.FilterCriteria
                }).ToList();
            }
        }

        public List<WorkflowRuleDAL> GetActiveWorkflowRulesByKingConfigID(long KingConfigID)
        {
            return GetWorkflowRulesByKingConfigID(KingConfigID).Where(rule => rule.Active).ToList();
        }

        /// <summary>
        /// Null when no rule has that ID.
        /// </summary>
        public WorkflowRuleDAL GetWorkflowRuleByID(long RuleID)
        {
            using (var context = DatabaseDAL.Context)
            {
                return context.GetTable<SQL.WorkflowRule>().Where(rule => rule.ID == RuleID).Select(x => new WorkflowRuleDAL()
                {
                    ID = x.ID,
                    Active = x.Active,
                    KingConfigID = x.KingConfigID,
                    Name = x.Name,
                    FilterCriteria = x.FilterCriteria
                }).FirstOrDefault();
            }
        }

        /// <summary>
        /// Inserts the rule and returns its new ID.
        /// </summary>
        public long SaveWorkflowRule(WorkflowRuleDAL newrule)
        {
            using (var context = DatabaseDAL.Context)
            {
                var rule = new SQL.WorkflowRule
                {
                    Active = newrule.Active,
                    KingConfigID = newrule.KingConfigID,
                    Name = newrule.Name,
                    FilterCriteria = newrule.FilterCriteria
                };
                context.GetTable<SQL.WorkflowRule>().InsertOnSubmit(rule);
                context.SubmitChanges();
                return rule.ID;
            }
        }

        /// <summary>
        /// Does nothing when no rule has the ID.
        /// </summary>
        public void UpdateWorkflowRule(WorkflowRuleDAL updatedrule)
        {
            using (var context = DatabaseDAL.Context)
            {
                var rule = context.GetTable<SQL.WorkflowRule>().Where(change => change.ID == updatedrule.ID).FirstOrDefault();
                if (rule != null)
                {
                    rule.Active = updatedrule.Active;
                    rule.KingConfigID = updatedrule.KingConfigID;
                    rule.Name = updatedrule.Name;
                    rule.FilterCriteria = updatedrule.FilterCriteria;
                    context.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Does nothing when no rule has the ID.
        /// </summary>
        public void DeleteWorkflowRule(long RuleID)
        {
            using (var context = DatabaseDAL.Context)
            {
                var rule = context.GetTable<SQL.WorkflowRule>().Where(change => change.ID == RuleID).FirstOrDefault();
                if (rule != null)
                {
                    context.GetTable<SQL.WorkflowRule>().DeleteOnSubmit(rule);
                    context.SubmitChanges();
                }
            }
        }
    }
}
