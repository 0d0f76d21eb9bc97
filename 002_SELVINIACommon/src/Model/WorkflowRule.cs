/*
 * Reads and writes workflow rules through WorkflowRuleDAL; each rule has an ID, a tenant ID, a
 * name, an active flag and filter criteria text. The lookups map DAL rows to WorkflowRule objects,
 * write any exception to the console and fall back to an empty list or a default rule. Save and
 * update pass the name and filter criteria through Left before handing them to the DAL, and both
 * return an ID. Delete calls the DAL directly.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using SELVINIA.DAL;
using SELVINIA.Helpers;

#endregion

namespace SELVINIA.Common.Model
{
    public class WorkflowRule : ObjectBase
    {
        #region Properties

        public long ID { get; set; }
        public bool Active { get; set; }
        public long KingConfigID { get; set; }
        public string Name { get; set; }
        public string FilterCriteria { get; set; }
        
        #endregion

        #region Methods

        /// <summary>
        /// Gets the list of workflow rules of tenant
        /// </summary>
        /// <param name="KingConfigID">
        /// Tenant ID
        /// </param>
        /// <returns>
        /// List of workflow rules
        /// </returns>
        public static List<WorkflowRule> GetWorkflowRulesByKingConfigID(long KingConfigID)
        {
            var rule = new WorkflowRuleDAL();
            var ruleslist = new List<WorkflowRule>();

            try
            {
                // Returns all rules of the tenant, active or not; the active-only variant below
                // uses the same mapping and differs only in the DAL call.
                ruleslist =
                    rule.GetWorkflowRulesByKingConfigID(KingConfigID).Select(
                        x => new WorkflowRule
                            {
                                ID = x.ID
                                , Active = x.Active
                                , KingConfigID = x.KingConfigID
                                , Name = x.Name 
                                , FilterCriteria = x.FilterCriteria
                            }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return ruleslist;
        }
        
        public static List<WorkflowRule> GetActiveWorkflowRulesByKingConfigID(long KingConfigID)
        {
            var rule = new WorkflowRuleDAL();
            var ruleslist = new List<WorkflowRule>();

            try
            {
                // Same five-field mapping as the lookup above; on an exception the caller gets an
                // empty list, which looks the same as a tenant with no active rules.
                ruleslist =
                    rule.GetActiveWorkflowRulesByKingConfigID(KingConfigID).Select(
                        x => new WorkflowRule
                            {
                                 ID = x.ID
                               , Active = x.Active
                               , KingConfigID = x.KingConfigID
                               , Name = x.Name
                               , FilterCriteria = x.FilterCriteria
                            }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return ruleslist;
        }


        public static WorkflowRule GetWorkflowRuleByID(int WorkflowRuleID)
        {
            var rule = new WorkflowRuleDAL();
            // Starts as a default rule, so a missing row or an error returns a rule with ID 0
            // rather than null.
            var workflowrule = new WorkflowRule();

            try
            {
                WorkflowRuleDAL temprule = rule.GetWorkflowRuleByID(WorkflowRuleID);
                if (temprule != null)
                {
                    workflowrule = new WorkflowRule
                        {
                            ID = temprule.ID
                          , Active = temprule.Active
                          , KingConfigID = temprule.KingConfigID
                          , Name = temprule.Name
                          , FilterCriteria = temprule.FilterCriteria
                        };
                }
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return workflowrule;
        }

        #region Save Methods

        /// <summary>
        /// Instance method that saves the argument; the ID returned by the DAL save is stored on
        /// the DAL object and returned, while the argument's own ID is left unchanged.
        /// </summary>
        public long SaveWorkflowRule(WorkflowRule newrule)
        {
            // With a null argument nothing is saved, and the result is the ID of this unsaved DAL
            // object.
            var rule = new WorkflowRuleDAL();
            if (newrule != null)
            {
                rule.Active = newrule.Active;
                rule.KingConfigID = newrule.KingConfigID;
                // Name goes through Left(200) and FilterCriteria through Left(4000) before the DAL
                // receives them.
                rule.Name = newrule.Name.Left(200);
                rule.FilterCriteria = newrule.FilterCriteria.Left(4000);

                rule.ID = rule.SaveWorkflowRule(rule);
            }
            return rule.ID;
        }

        #endregion

        #region Update Methods

        /// <summary>
        /// Returns the argument's ID as copied in, not a value from the DAL; with a null argument
        /// it returns the ID of an unsaved DAL object.
        /// </summary>
        public long UpdateWorkflowRule(WorkflowRule updatedrule)
        {
            var rule = new WorkflowRuleDAL();
            if (updatedrule != null)
            {
                rule.ID = updatedrule.ID;
                rule.Active = updatedrule.Active;
                rule.KingConfigID = updatedrule.KingConfigID;
                // Same Left(200) and Left(4000) limits as SaveWorkflowRule, so saved and updated
                // rules keep the same length bounds.
                rule.Name = updatedrule.Name.Left(200);
                rule.FilterCriteria = updatedrule.FilterCriteria.Left(4000);

                rule.UpdateWorkflowRule(rule);
            }
            return rule.ID;
        }

        #endregion

        #region Delete Methods

        /// <summary>
        /// No try here, so DAL exceptions reach the caller.
        /// </summary>
        public void DeleteWorkflowRule(long RuleID)
        {
            var rule = new WorkflowRuleDAL();
            rule.DeleteWorkflowRule(RuleID);
        }

        #endregion

        #endregion
    }
}
