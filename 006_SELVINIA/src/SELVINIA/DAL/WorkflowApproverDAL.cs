/*
 * Reads approvers, their group names and their per-rule match settings from the SQL.Approver,
 * ApproverGroup, ApproverRuleMatch and KingConfig tables, and inserts, updates and deletes
 * approver rows. The class is both the data carrier and its own data access: every method opens a
 * fresh context from DatabaseDAL.Context inside a using block and returns new objects.
 * GetWorkflowApproversByRuleIDAndKingConfigID first loads the configuration's approver list and
 * then fills the rule-bound fields by calling the small Get* lookups once per approver. Group IDs
 * are stored as strings on approvers and match rows, so queries compare them through
 * Convert.ToString. The catch blocks rethrow unchanged, so database errors reach the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using SELVINIA.Helpers;
using SELVINIA.Enums;

namespace SELVINIA.DAL
{
    public class WorkflowApproverDAL
    {
        public long ID { get; set; }
        public long KingConfigID { get; set; }
        public string Name { get; set; }
        public string Email { get; set; }
        public long ApproverGroup { get; set; }
        public bool ActiveForThisWorkflow { get; set; }
        public long UserID { get; set; }
        public bool isActive { get; set; }
        public string ApproverGUID { get; set; }
        public int ApproveOrder { get; set; }
        public bool DoNotBlickInvoice { get; set; }
        public int MatchingRules { get; set; }
        public int MinimumApprovers { get; set; }
        public string ApproverGroupName { get; set; }
        public int ApproverGroupOrder { get; set; }
        public decimal MaxApprovalValue { get; set; }

        /// <summary>
        /// Returns every approver of the configuration whose Name is exactly "F2KADMIN", or an
        /// empty list. Only ID, Email, KingConfigID, Name, UserID and isActive are filled;
        /// ApproverGroup, ApproverGUID and the rule-bound values keep their defaults.
        /// </summary>
        public List<WorkflowApproverDAL> GetF2KADMINApproverByKingConfigID(long KingConfigID)
        {
            var new_list = new List<WorkflowApproverDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    new_list = context.GetTable<SQL.Approver>().Where(approver =>
                        approver.KingConfigID == KingConfigID &&
                        approver.Name == "F2KADMIN").Select(x => new WorkflowApproverDAL()
                        {
                            ID = x.ID,
                            Email = x.Email,
                            KingConfigID = x.KingConfigID,
                            Name = x.Name,
                            UserID = x.UserID,
                            isActive = x.isActive
                        }).ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return new_list;
        }

        /// <summary>
        /// Returns early with true when the rule's first group-type match row for this group is
        /// active. Otherwise it falls back to the first match row for the rule and approver, which
        /// has no MatchType filter. Example: group 5 is compared with the string "5". If that group
        /// row exists but is inactive, the approver row still decides. With no row at all,
        /// FirstOrDefault yields false. The lookup can cost one or two queries.
        /// </summary>
        public bool GetActive(long ruleid, long approverid, long groupid)
		{
			bool isActive = false;
			using (var context = DatabaseDAL.Context)
			{
				try
				{
					//first check approvergroup
					if (context.GetTable<SQL.ApproverRuleMatch>().Where(approverrulematch => approverrulematch.RuleID == ruleid && approverrulematch.MatchType == "ApproverGroup" && approverrulematch.ApproverGroup == Convert.ToString(groupid)).Select(approverrulematch => approverrulematch.IsActive).FirstOrDefault())
					{
						return true;
					}
					//then check individual approver
					isActive = context.GetTable<SQL.ApproverRuleMatch>().Where(approverrulematch => approverrulematch.RuleID == ruleid && approverrulematch.ApproverID == approverid).Select(approverrulematch => approverrulematch.IsActive).FirstOrDefault();
				}
				catch (Exception)
				{
					throw;
				}
			}
			return isActive;
		}

		/// <summary>
		/// Takes the first match row for the rule and approver. A null ApproveOrder and a missing
		/// row both give 0, so callers cannot tell them apart.
		/// </summary>
		public int GetApproveOrder(long ruleid, long approverid)
		{
			int aporder = 0;
			using (var context = DatabaseDAL.Context)
			{
				try
				{
					aporder = context.GetTable<SQL.ApproverRuleMatch>().Where(approverrulematch => approverrulematch.RuleID == ruleid && approverrulematch.ApproverID == approverid).Select(approverrulematch => approverrulematch.ApproveOrder.GetValueOrDefault()).FirstOrDefault();
				}
				catch (Exception)
				{
					throw;
				}
			}
			return aporder;
		}

		/// <summary>
		/// Only looks at group-type match rows (MatchType "ApproverGroup") whose group string
		/// equals the group ID. A null order or no row gives 0.
		/// </summary>
		public int GetApproverGroupOrder(long ruleid, long groupid)
		{
			int aporder = 0;
			using (var context = DatabaseDAL.Context)
			{
				try
				{
					aporder = context.GetTable<SQL.ApproverRuleMatch>().Where(approverrulematch => approverrulematch.RuleID == ruleid && approverrulematch.ApproverGroup == Convert.ToString(groupid) && approverrulematch.MatchType == "ApproverGroup").Select(approverrulematch => approverrulematch.ApproverGroupOrder.GetValueOrDefault()).FirstOrDefault();
				}
				catch (Exception)
				{
					throw;
				}
			}
			return aporder;
		}

		/// <summary>
		/// A null flag or a missing match row both give false, the same result as an explicit
		/// false.
		/// </summary>
		public bool GetDoNotBlockInvoice(long ruleid, long approverid)
		{
			bool donotblockinvoice = false;
			using (var context = DatabaseDAL.Context)
			{
				try
				{
					donotblockinvoice = context.GetTable<SQL.ApproverRuleMatch>().Where(approverrulematch => approverrulematch.RuleID == ruleid && approverrulematch.ApproverID == approverid).Select(approverrulematch => approverrulematch.DoNotBlockInvoice.GetValueOrDefault()).FirstOrDefault();
				}
				catch (Exception)
				{
					throw;
				}
			}
			return donotblockinvoice;
		}

		/// <summary>
		/// A null maximum or a missing match row both give 0.
		/// </summary>
		public decimal GetMaxApprovalValue(long ruleid, long approverid)
		{
			decimal maxapval = 0;
			using (var context = DatabaseDAL.Context)
			{
				try
				{
					maxapval = context.GetTable<SQL.ApproverRuleMatch>().Where(approverrulematch => approverrulematch.RuleID == ruleid && approverrulematch.ApproverID == approverid).Select(approverrulematch => approverrulematch.MaxApprovalValue.GetValueOrDefault(0)).FirstOrDefault();
				}
				catch (Exception)
				{
					throw;
				}
			}
			return maxapval;
		}

		/// <summary>
		/// Skips the query and returns 0 when ruleid is 0 or negative. Unlike its neighbours it has
		/// no try/catch, but errors propagate the same way.
		/// </summary>
		public int GetMinimumApprovers(long ruleid, long groupid)
		{
			int minimumapprovers = 0;
			using (var context = DatabaseDAL.Context)
			{
				if (ruleid > 0)
				{
					// Joins match rows to groups on the group ID as a string and keeps only rule
					// rows with ApproverID 0 for this group. When several rows qualify, the one
					// ordered first by MinimumApprovers descending is used. A null value on that
					// row gives 0.
					var rulematch = context.GetTable<SQL.ApproverRuleMatch>()
								 .Join(context.GetTable<SQL.ApproverGroup>(),
									   approverrulematch => approverrulematch.ApproverGroup,
									   group => Convert.ToString(group.ID),
									   (approverrulematch, group) => new { approverrulematch, group })
								 .Where(x => x.approverrulematch.RuleID == ruleid && x.approverrulematch.ApproverID == 0 && x.group.ID == groupid)
								 .Select(x => x.approverrulematch).OrderByDescending(x => x.MinimumApprovers).FirstOrDefault();

					if (rulematch != null)
					{
						minimumapprovers = rulematch.MinimumApprovers.GetValueOrDefault(0);
					}
				}
			}
			return minimumapprovers;
		}

        public WorkflowApproverDAL GetWorkflowApproverByID(long ApproverID)
        {
            // This placeholder is replaced by the FirstOrDefault result, so the method returns
            // null when no approver has the ID.
            var new_wfa = new WorkflowApproverDAL();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // The stored group string is turned into a number with Convert.ToInt32, so the
                    // mapping depends on that column holding an integer.
                    new_wfa = context.GetTable<SQL.Approver>().Where(approver => approver.ID == ApproverID).Select(x => new WorkflowApproverDAL()
                    {
                        ID = x.ID,
                        ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                        Email = x.Email,
                        KingConfigID = x.KingConfigID,
                        Name = x.Name,
                        UserID = x.UserID,
                        isActive = x.isActive,
                        ApproverGUID = x.ApproverGUID
                    }).FirstOrDefault();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return new_wfa;
        }

        /// <summary>
        /// Matches on UserID alone, so the list can hold one approver per configuration the user
        /// belongs to; it is empty when there are none.
        /// </summary>
        public List<WorkflowApproverDAL> GetWorkflowApproversByUserID(int UserID)
        {
            var new_list = new List<WorkflowApproverDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    new_list = context.GetTable<SQL.Approver>().Where(approver => approver.UserID == UserID).Select(x => new WorkflowApproverDAL()
                    {
                        ID = x.ID,
                        ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                        Email = x.Email,
                        KingConfigID = x.KingConfigID,
                        Name = x.Name,
                        UserID = x.UserID,
                        isActive = x.isActive,
                        ApproverGUID = x.ApproverGUID
                    }).ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return new_list;
        }

        /// <summary>
        /// Returns the first approver for the user within the configuration, or null when there is
        /// none.
        /// </summary>
        public WorkflowApproverDAL GetWorkflowApproverByUserIDAndKingConfigID(long UserID, long KingConfigID)
        {
            var new_wfa = new WorkflowApproverDAL();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    new_wfa = context.GetTable<SQL.Approver>().Where(approver => approver.UserID == UserID && approver.KingConfigID == KingConfigID).Select(x => new WorkflowApproverDAL()
                    {
                        ID = x.ID,
                        ApproverGroup = Convert.ToInt32(x.ApproverGroup),
                        Email = x.Email,
                        KingConfigID = x.KingConfigID,
                        Name = x.Name,
                        UserID = x.UserID,
                        isActive = x.isActive,
                        ApproverGUID = x.ApproverGUID
                    }).FirstOrDefault();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return new_wfa;
        }

        /// <summary>
        /// Finds the approver whose ApproverGUID equals the given account name and whose
        /// configuration has the given AdministratieCode. new long() starts at 0, and
        /// FirstOrDefault also gives 0 when nothing matches, so 0 means not found.
        /// </summary>
        public long GetWorkflowApproverIDByAzureAccountNameDAndAdministratieCode(string AzureAccountName, string AdministratieCode)
        {
            var approver_id = new long();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    approver_id = context.GetTable<SQL.Approver>().Join(context.GetTable<SQL.KingConfig>(),
                            approver => approver.KingConfigID,
                            kingconfig => kingconfig.ID,
                            (approver, kingconfig) => new { approver, kingconfig })
                            .Where(x => x.approver.ApproverGUID == AzureAccountName && x.kingconfig.AdministratieCode == AdministratieCode)
                            .Select(x => x.approver.ID).FirstOrDefault();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return approver_id;
        }

		/// <summary>
		/// Works as an insert-or-update keyed on UserID and KingConfigID; the incoming ID is not
		/// used. Name, Email and the group string are cut to 100 characters with Left, while
		/// ApproverGUID is stored as given.
		/// </summary>
		public void UpdateWorkflowApprover(WorkflowApproverDAL workflowapprover)
        {
            using (var context = DatabaseDAL.Context)
            {
                var Result = context.GetTable<SQL.Approver>().Where(change => change.UserID == workflowapprover.UserID && change.KingConfigID == workflowapprover.KingConfigID).ToList();
                if (Result.Count == 0)
                {
                    //Doesn't exist, insert
                    var Approver = new SQL.Approver();
					// The numeric group is stored as text, e.g. 5 becomes "5", which is the form
					// the joins and rule lookups compare against.
					Approver.ApproverGroup = Convert.ToString(workflowapprover.ApproverGroup).Left(100);
					Approver.Email = workflowapprover.Email.Left(100);
					Approver.KingConfigID = workflowapprover.KingConfigID;
                    Approver.Name = workflowapprover.Name.Left(100);
                    Approver.UserID = workflowapprover.UserID;
                    Approver.isActive = workflowapprover.isActive;
                    Approver.ApproverGUID = workflowapprover.ApproverGUID;

                    context.GetTable<SQL.Approver>().InsertOnSubmit(Approver);
                    context.SubmitChanges();
                }
                else
                {
                    //Exists, update
                    foreach (var rel in Result)
                    {
                        if (rel != null)
                        {
                            rel.KingConfigID = workflowapprover.KingConfigID;
							rel.ApproverGroup = Convert.ToString(workflowapprover.ApproverGroup).Left(100);
							rel.Email = workflowapprover.Email.Left(100);
                            rel.Name = workflowapprover.Name.Left(100);
                            rel.UserID = workflowapprover.UserID;
                            rel.isActive = workflowapprover.isActive;
                            rel.ApproverGUID = workflowapprover.ApproverGUID;

                            context.SubmitChanges();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Always inserts a new row with no check for an existing user and configuration pair,
        /// unlike UpdateWorkflowApprover. The generated ID is not copied back to newapprover.
        /// </summary>
        public void SaveWorkflowApprover(WorkflowApproverDAL newapprover)
        {
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    var Approver = new SQL.Approver();
                    Approver.KingConfigID = newapprover.KingConfigID;
					Approver.ApproverGroup = Convert.ToString(newapprover.ApproverGroup).Left(100);
					Approver.Email = newapprover.Email.Left(100);
					Approver.Name = newapprover.Name.Left(100);
                    Approver.UserID = newapprover.UserID;
                    Approver.isActive = newapprover.isActive;
                    Approver.ApproverGUID = newapprover.ApproverGUID;

                    context.GetTable<SQL.Approver>().InsertOnSubmit(Approver);
                    context.SubmitChanges();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Deletes the approver with this ID, or does nothing when there is none; the caller gets
        /// no indication of which happened.
        /// </summary>
        public void DeleteWorkflowApprover(int ApproverID)
        {
            using (var context = DatabaseDAL.Context)
            {
                var Delete = context.GetTable<SQL.Approver>().Where(change => change.ID == ApproverID).FirstOrDefault();
                if (Delete != null)
                {
                    context.GetTable<SQL.Approver>().DeleteOnSubmit(Delete);
                    context.SubmitChanges();
                }
            }
        }

        /// <summary>
        /// Active approvers of the configuration (isActive set, so the inactive F2KADMIN placeholder
        /// is left out), sorted by name and with their group name; ActiveForThisWorkflow is the
        /// approver's own isActive. The rule-bound values keep their defaults.
        /// </summary>
        public List<WorkflowApproverDAL> GetWorkflowApproversByKingConfigID(long KingConfigID)
        {
            var new_list = new List<WorkflowApproverDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // Left join: an approver without a group (ApproverGroup "0") keeps a null group
                    // name.
                    new_list = (from approver in context.GetTable<SQL.Approver>()
                                join approvergroup in context.GetTable<SQL.ApproverGroup>()
                                on approver.ApproverGroup equals Convert.ToString(approvergroup.ID) into approvergroups
                                from approvergroup in approvergroups.DefaultIfEmpty()
                                where approver.KingConfigID == KingConfigID && approver.isActive == true
                                orderby approver.Name
                                select new WorkflowApproverDAL()
                                {
                                    // ApproverGroup is converted from the stored string to a
                                    // number here. The rule lookups later compare it again as a
                                    // string.
                                    ID = approver.ID,
                                    ApproverGroup = Convert.ToInt32(approver.ApproverGroup),
                                    ApproverGroupName = approvergroup.Name,
                                    Email = approver.Email,
                                    KingConfigID = approver.KingConfigID,
                                    Name = approver.Name,
                                    UserID = approver.UserID,
                                    isActive = approver.isActive,
                                    ActiveForThisWorkflow = approver.isActive,
                                    ApproverGUID = approver.ApproverGUID
                                }).ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return new_list;
        }

        /// <summary>
        /// The same approvers as GetWorkflowApproversByKingConfigID, with the values of their
        /// match on the rule: active flag (group match first), order, do-not-block flag, maximum
        /// approval value, and the group's minimum approvers and group order. An approver without
        /// a match row gets false and 0.
        /// </summary>
        public List<WorkflowApproverDAL> GetWorkflowApproversByRuleIDAndKingConfigID(long RuleID, long KingConfigID)
        {
            var new_list = GetWorkflowApproversByKingConfigID(KingConfigID);
            // Each approver triggers separate lookups, each with its own context. With a positive
            // RuleID that is six to seven queries per approver, because GetActive may run two. Ten
            // approvers therefore cost one list query plus 60 to 70 lookups.
            foreach (WorkflowApproverDAL approver in new_list)
            {
                // Overwrites the ActiveForThisWorkflow value copied from isActive in the list
                // query with the rule's own result.
                approver.ActiveForThisWorkflow = GetActive(RuleID, approver.ID, approver.ApproverGroup);
                approver.ApproveOrder = GetApproveOrder(RuleID, approver.ID);
                approver.DoNotBlickInvoice = GetDoNotBlockInvoice(RuleID, approver.ID);
                approver.MaxApprovalValue = GetMaxApprovalValue(RuleID, approver.ID);
                // Both group values are keyed on the group, not the approver, so every approver in
                // the same group gets the same minimum and group order.
                approver.MinimumApprovers = GetMinimumApprovers(RuleID, approver.ApproverGroup);
                approver.ApproverGroupOrder = GetApproverGroupOrder(RuleID, approver.ApproverGroup);
            }
            return new_list;
        }
    }
}
