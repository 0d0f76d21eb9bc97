/*
 * Loads approver groups from WorkflowApproverGroupDAL into plain model objects, adds a group for a
 * tenant and deletes a group by ID. The lookups catch exceptions, write the message to the console
 * and return an empty list. Adding writes the new ID back onto the caller's object. Deleting
 * reports any failure as false instead of throwing.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using SELVINIA.DAL;

#endregion

namespace SELVINIA.Common.Model
{
    public class WorkflowApproverGroup : ObjectBase
    {
        #region Properties

        public long ID { get; set; }
        public long KingConfigID { get; set; }
        public string Name { get; set; }
        
        #endregion

        #region Methods

        /// <summary>
        /// Gets the list of approver groups
        /// </summary>
        /// <returns>
        /// List of approver groups
        /// </returns>
        public static List<WorkflowApproverGroup> GetWorkflowApproverGroups()
        {
            var approver = new WorkflowApproverGroupDAL();
            var approvergroups = new List<WorkflowApproverGroup>();

            try
            {
                // Copies only ID and Name, so KingConfigID stays 0 on every group from this
                // lookup.
                approvergroups =
                    approver.GetWorkflowApproverGroups().Select(
                        x => new WorkflowApproverGroup
                            {
                                 ID = x.ID 
                               , Name = x.Name 
                            }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return approvergroups;
        }

        public static List<WorkflowApproverGroup> GetWorkflowApproverGroupsByKingConfigID(long KingConfigID)
        {
            var approver = new WorkflowApproverGroupDAL();
            var approvergroups = new List<WorkflowApproverGroup>();

            try
            {
                // Unlike GetWorkflowApproverGroups, this mapping also copies KingConfigID.
                approvergroups =
                    approver.GetWorkflowApproverGroupsByKingConfigID(KingConfigID).Select(
                        x => new WorkflowApproverGroup
                        {
                            ID = x.ID
                          , KingConfigID = x.KingConfigID
                          , Name = x.Name
                        }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return approvergroups;
        }

        /// <summary>
        /// No try here, so DAL exceptions reach the caller; a null argument is returned as null
        /// with nothing added.
        /// </summary>
        public static WorkflowApproverGroup AddWorkflowApproverGroupForKingConfigID(WorkflowApproverGroup approvergroup)
        {
            var approver = new WorkflowApproverGroupDAL();
            if (approvergroup != null)
            {
                approver.KingConfigID = approvergroup.KingConfigID;
                approver.Name = approvergroup.Name;

                approver.AddWorkflowApproverGroupForKingConfigID(approver);
                // Reads ID back from the DAL object after the add, so the returned group is the
                // same instance the caller passed, now holding whatever ID the DAL object has
                // after the call.
                approvergroup.ID = approver.ID;
            }
            return approvergroup;
        }

        /// <summary>
        /// Any exception gives false and is neither logged nor rethrown; true only means the DAL
        /// call returned without throwing.
        /// </summary>
        public bool DeleteWorkflowApproverGroup(long workflowapprovergroupid)
        {
            try
            {
                var approver = new WorkflowApproverGroupDAL();
                approver.DeleteWorkflowApproverGroup(workflowapprovergroupid);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        #endregion
    }
}
