/*
 * Reads, adds and deletes approver groups in the SQL.ApproverGroup table, mapping them to
 * WorkflowApproverGroupDAL objects. Each method opens its own context from DatabaseDAL.Context
 * inside a using block. The lists come sorted by name, either for one configuration or across all
 * configurations. Approvers refer to these groups by the group ID stored as a string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;

namespace SELVINIA.DAL
{
    public class WorkflowApproverGroupDAL
    {
        public long ID { get; set; }
        public long KingConfigID { get; set; }
        public string Name { get; set; }

        public List<WorkflowApproverGroupDAL> GetWorkflowApproverGroupsByKingConfigID(long KingConfigID)
        {
            var approvergroups = new List<WorkflowApproverGroupDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    approvergroups = context.GetTable<SQL.ApproverGroup>().Where(approvergroup => approvergroup.KingConfigID == KingConfigID).OrderBy(approvergroup => approvergroup.Name).Select(x => new WorkflowApproverGroupDAL()
                    {
                        ID = x.ID,
                        KingConfigID = x.KingConfigID,
                        Name = x.Name
                    }).ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return approvergroups;
        }

        public List<WorkflowApproverGroupDAL> GetWorkflowApproverGroups()
        {
            var approvergroups = new List<WorkflowApproverGroupDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // Returns the groups of every configuration in a single list sorted only by
                    // name, so groups from different configurations can appear next to each other.
                    approvergroups = context.GetTable<SQL.ApproverGroup>().OrderBy(approvergroup => approvergroup.Name).Select(x => new WorkflowApproverGroupDAL()
                    {
                        ID = x.ID,
                        KingConfigID = x.KingConfigID,
                        Name = x.Name
                    }).ToList();
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return approvergroups;
        }

        /// <summary>
        /// Stores the name cut to 100 characters. After SubmitChanges it copies the inserted row's
        /// ID into the caller's object and returns that same object. Convert.ToInt32 throws
        /// OverflowException for an ID above Int32.MaxValue.
        /// </summary>
        public WorkflowApproverGroupDAL AddWorkflowApproverGroupForKingConfigID(WorkflowApproverGroupDAL approvergroup)
        {
            using (var context = DatabaseDAL.Context)
            {
                var ApproverGroup = new SQL.ApproverGroup();
                ApproverGroup.KingConfigID = approvergroup.KingConfigID;
                ApproverGroup.Name = SELVINIA.Helpers.ExtensionMethods.Left(approvergroup.Name, 100);

                context.GetTable<SQL.ApproverGroup>().InsertOnSubmit(ApproverGroup);
                context.SubmitChanges();
                approvergroup.ID = Convert.ToInt32(ApproverGroup.ID);
                return approvergroup;
            }
        }

        /// <summary>
        /// Returns true only when a group with the ID existed and was deleted, and false otherwise.
        /// This method changes no approver or match rows that still hold the group ID as a string.
        /// </summary>
        public bool DeleteWorkflowApproverGroup(long workflowapprovergroupid)
        {
            using (var context = DatabaseDAL.Context)
            {
                var Delete = context.GetTable<SQL.ApproverGroup>().Where(change => change.ID == workflowapprovergroupid).FirstOrDefault();
                if (Delete != null)
                {
                    context.GetTable<SQL.ApproverGroup>().DeleteOnSubmit(Delete);
                    context.SubmitChanges();

                    return true;
                }
            }

            return false;

        }
    }
}
