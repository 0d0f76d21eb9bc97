/*
 * Maps workflow approver rows from WorkflowApproverDAL into bindable WorkflowApprover objects, and
 * copies them back to the DAL for save, update and delete. Each static lookup creates a new DAL
 * object and maps its results through object initializers. So IsNameValid and change notices fire
 * as each approver is filled. When the DAL call throws, the lookups fall back to an empty list, a
 * default approver or 0, except the admin lookup, which rethrows. Per-rule settings such as order,
 * minimum approvers and maximum value are filled by the lookups but never written back by save or
 * update. WorkflowApproverFieldRights is a separate small bindable item that pairs a field with an
 * edit flag.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SELVINIA.DAL;
using SELVINIA.Helpers;
using log4net;

#endregion

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// Approver model with two kinds of members: the private fields below sit behind properties
    /// that raise a change notice on every set, while the group collection, group name and order,
    /// workflow flag and maximum value are plain auto-properties that raise none.
    /// </summary>
    public class WorkflowApprover : ObjectBase
    {
        #region Private Properties

        /// <summary>
        /// Shared by all instances; only the rule lookup writes to it, and only when
        /// Logging.IsErrorLoggingEnabled() is true.
        /// </summary>
        private static ILog _logger = LogManager.GetLogger("WorkflowApprover");
        private long _approverGroup;
        private long _userid;
        private string _email;
        private string _name;
        private bool _isactive;
        private string _ApproverGUID;
        private int _ApproveOrder;
        private bool _DoNotBlockInvoice;
        /// <summary>
        /// Read from the DAL row by the list lookups but never sent back by save or update, so
        /// changes to it are not persisted through this class.
        /// </summary>
        private int _MatchingRules;
        private int _MinimumApprovers;

        #endregion


        #region Constructors

        public WorkflowApprover()
        {
            // Runs the checks against the default values, so a new instance starts with name and
            // email checked as null and the group checked as "0".
            AreFieldsValid();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Re-runs IsNameValid on the three checked fields with their current values; the group is
        /// a long, so it goes through Convert.ToString first, for example 12 becomes "12".
        /// </summary>
        private void AreFieldsValid()
        {
            IsNameValid("WorkflowApproverName", WorkflowApproverName);
            IsNameValid("WorkflowApproverEmail", WorkflowApproverEmail);
            IsNameValid("WorkflowApproverApproverGroup",
                        Convert.ToString(WorkflowApproverApproverGroup));
        }

        #endregion

        #region Properties

        /// <summary>
        /// ID stays 0 on a default approver, which is what the single-item lookups return on a
        /// miss; KingConfigID is the tenant ID copied from every DAL row.
        /// </summary>
        public long ID { get; set; }
        public long KingConfigID { get; set; }

        public string WorkflowApproverName
        {
            get { return _name; }
            // The value is stored before IsNameValid checks it, and the notice is raised on every
            // set, even when the new value equals the old one.
            set
            {
                _name = value;
                IsNameValid("WorkflowApproverName", value);
                OnPropertyChanged("WorkflowApproverName");
            }
        }

        public string WorkflowApproverEmail
        {
            get { return _email; }
            set
            {
                _email = value;
                IsNameValid("WorkflowApproverEmail", value);
                OnPropertyChanged("WorkflowApproverEmail");
            }
        }

        public long WorkflowApproverApproverGroup
        {
            get { return _approverGroup; }
            // Checked as text like the name fields, so IsNameValid sees the decimal string of the
            // number, for example 0 as "0".
            set
            {
                _approverGroup = value;
                IsNameValid("WorkflowApproverApproverGroup", Convert.ToString(value));
                OnPropertyChanged("WorkflowApproverApproverGroup");
            }
        }

        /// <summary>
        /// The properties from here to MinimumApprovers only store and notify; none of them is
        /// checked.
        /// </summary>
        public long UserID
        {
            get { return _userid; }
            set
            {
                _userid = value;
                OnPropertyChanged("UserID");
            }
        }

        public bool isActive
        {
            get { return _isactive; }
            set
            {
                _isactive = value;
                OnPropertyChanged("isActive");
            }
        }
        public string ApproverGUID
        {
            get { return _ApproverGUID; }
            set
            {
                _ApproverGUID = value;
                OnPropertyChanged("ApproverGUID");
            }
        }


        public int ApproveOrder
        {
            get { return _ApproveOrder; }
            set
            {
                _ApproveOrder = value;
                OnPropertyChanged("ApproveOrder");
            }
        }

        public bool DoNotBlockInvoice
        {
            get { return _DoNotBlockInvoice; }
            set
            {
                _DoNotBlockInvoice = value;
                OnPropertyChanged("DoNotBlockInvoice");
            }
        }

        public int MatchingRules
        {
            get { return _MatchingRules; }
            set
            {
                _MatchingRules = value;
                OnPropertyChanged("MatchingRules");
            }
        }

        public int MinimumApprovers
        {
            get { return _MinimumApprovers; }
            set
            {
                _MinimumApprovers = value;
                OnPropertyChanged("MinimumApprovers");
            }
        }

        /// <summary>
        /// No method in this class fills this collection.
        /// </summary>
        public SELVINIA.Helpers.FullyObservableCollection<WorkflowApproverGroup> WorkflowApproverGroupCollection { get; set; } 
        public string ApproverGroupName { get; set; }
        public int ApproverGroupOrder { get; set; }
        /// <summary>
        /// Read from the DAL row in the list lookups, but forced to false in the lookups by ID and
        /// by user.
        /// </summary>
        public bool ActiveForThisWorkflow { get; set; }
        /// <summary>
        /// Only GetWorkflowApproversByRuleIDAndKingConfigID fills this; every other lookup leaves
        /// it at 0.
        /// </summary>
        public Decimal MaxApprovalValue { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Gets the list of approvers of tenant
        /// </summary>
        /// <param name="KingConfigID">
        /// Tenant ID
        /// </param>
        /// <returns>
        /// List of approvers
        /// </returns>
        public static List<WorkflowApprover> GetWorkflowApproversByKingConfigID(int KingConfigID)
        {
            // The list is created before the try, so when the DAL call or the mapping throws, the
            // caller gets an empty list and the message only goes to the console.
            var approver = new WorkflowApproverDAL();
            var approverslist = new List<WorkflowApprover>();

            try
            {
                // Maps every DAL row one to one; DoNotBlockInvoice comes from the DAL field
                // DoNotBlickInvoice, and MaxApprovalValue is not copied, so it stays 0.
                approverslist =
                    approver.GetWorkflowApproversByKingConfigID(KingConfigID).Select(
                        x => new WorkflowApprover
                            {
                                 ID = x.ID
                               , ApproverGroupName = x.ApproverGroupName
                               , WorkflowApproverApproverGroup = x.ApproverGroup
                               , WorkflowApproverEmail = x.Email
                               , KingConfigID = x.KingConfigID
                               , WorkflowApproverName = x.Name
                               , ActiveForThisWorkflow = x.ActiveForThisWorkflow
                               , UserID = x.UserID
                               , isActive = x.isActive
                               , ApproverGUID = x.ApproverGUID
                               , ApproveOrder = x.ApproveOrder
                               , DoNotBlockInvoice = x.DoNotBlickInvoice
                               , MatchingRules = x.MatchingRules
                               , MinimumApprovers = x.MinimumApprovers
                               , ApproverGroupOrder = x.ApproverGroupOrder
                            }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return approverslist;
        }

         /// <summary>
         /// Takes a long tenant ID, unlike the int of GetWorkflowApproversByKingConfigID, and lets
         /// exceptions reach the caller.
         /// </summary>
         public static List<WorkflowApprover> GetF2KADMINApproverByKingConfigID(long KingConfigID)
         {
            var approver = new WorkflowApproverDAL();
            var approverslist = new List<WorkflowApprover>();

             try
             {
                 // Same field mapping as GetWorkflowApproversByKingConfigID, with MaxApprovalValue
                 // again left at 0.
                 approverslist =
                     approver.GetF2KADMINApproverByKingConfigID(KingConfigID).Select(
                         x => new WorkflowApprover
                             {
                                 ID = x.ID
                               , ApproverGroupName = x.ApproverGroupName
                               , WorkflowApproverApproverGroup = x.ApproverGroup
                               , WorkflowApproverEmail = x.Email
                               , KingConfigID = x.KingConfigID
                               , WorkflowApproverName = x.Name
                               , ActiveForThisWorkflow = x.ActiveForThisWorkflow
                               , UserID = x.UserID
                               , isActive = x.isActive
                               , ApproverGUID = x.ApproverGUID
                               , ApproveOrder = x.ApproveOrder
                               , DoNotBlockInvoice = x.DoNotBlickInvoice
                               , MatchingRules = x.MatchingRules
                               , MinimumApprovers = x.MinimumApprovers
                               , ApproverGroupOrder = x.ApproverGroupOrder
                             }).ToList();
             }
             catch (Exception ExceptionInfo)
             {
                 // The message is written before the rethrow, so it appears even when a caller
                 // catches the exception.
                 Console.WriteLine(ExceptionInfo.Message);
                 // Rethrown, as an empty list would read as no admin approver and make callers
                 // create another one.
                 throw;
             }
             return approverslist;
        }

        public static List<WorkflowApprover> GetWorkflowApproversByRuleIDAndKingConfigID(long RuleID, long KingConfigID)
        {
            var approver = new WorkflowApproverDAL();
            var approverslist = new List<WorkflowApprover>();

            try
            {
                // The DAL call gets both RuleID and KingConfigID; this is the only lookup that
                // copies MaxApprovalValue, which with ApproveOrder, DoNotBlockInvoice,
                // MinimumApprovers and ApproverGroupOrder are the same values
                // WorkflowApproverRuleMatch.CreateOrUpdateApproverRuleMatch sends.
                approverslist =
                    approver.GetWorkflowApproversByRuleIDAndKingConfigID(RuleID, KingConfigID).Select(
                        x => new WorkflowApprover
                            {
                                 ID = x.ID
                                , ApproverGroupName = x.ApproverGroupName
                                , ApproverGroupOrder = x.ApproverGroupOrder
                                , WorkflowApproverApproverGroup = x.ApproverGroup
                                , WorkflowApproverEmail = x.Email
                                , KingConfigID = x.KingConfigID
                                , WorkflowApproverName = x.Name
                                , ActiveForThisWorkflow = x.ActiveForThisWorkflow
                                , UserID = x.UserID
                                , isActive = x.isActive
                                , ApproverGUID = x.ApproverGUID
                                , ApproveOrder = x.ApproveOrder
                                , DoNotBlockInvoice = x.DoNotBlickInvoice
                                , MatchingRules = x.MatchingRules
                                , MinimumApprovers = x.MinimumApprovers
                                , MaxApprovalValue = x.MaxApprovalValue
                            }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                // Unlike the other lookups, errors go to the log4net logger instead of the
                // console, and nothing is recorded when error logging is off; the list returned is
                // empty either way.
                if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                    _logger.Error("GetWorkflowApproversByRuleIDAndKingConfigID", ExceptionInfo);
            }
            return approverslist;
        }        
        
        /// <summary>
        /// Gets the approver with the given ID
        /// </summary>
        /// <param name="ApproverID">
        /// Approver ID
        /// </param>
        /// <returns>
        /// Approver
        /// </returns>
        public static WorkflowApprover GetWorkflowApproverByID(Int64 ApproverID)
        {
            var approver = new WorkflowApproverDAL();
            // Starts as a default approver, so a missing row or a thrown exception returns an
            // object with ID 0 rather than null; callers can tell a miss only by that ID and the
            // empty fields.
            var wfapprover = new WorkflowApprover();

            try
            {
                WorkflowApproverDAL tempapprover = approver.GetWorkflowApproverByID(ApproverID);
                if (tempapprover != null)
                {
                    // Copies only the core fields; group name, order, rule settings and maximum
                    // value stay at their defaults, and ActiveForThisWorkflow is always false
                    // here.
                    wfapprover = new WorkflowApprover
                        {
                            ID = tempapprover.ID
                          , WorkflowApproverApproverGroup = tempapprover.ApproverGroup
                          , WorkflowApproverEmail = tempapprover.Email
                          , KingConfigID = tempapprover.KingConfigID
                          , WorkflowApproverName = tempapprover.Name
                          , ActiveForThisWorkflow = false
                          , UserID = tempapprover.UserID
                          , isActive = tempapprover.isActive
                          , ApproverGUID = tempapprover.ApproverGUID
                        };
                }
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return wfapprover;
        }

        /// <summary>
        /// Gets the list of approvers of user
        /// </summary>
        /// <param name="UserID">
        /// User ID
        /// </param>
        /// <returns>
        /// List of approvers
        /// </returns>
        public static List<WorkflowApprover> GetWorkflowApproversByUserID(int UserID)
        {
            var approver = new WorkflowApproverDAL();
            var approverslist = new List<WorkflowApprover>();

            try
            {
                // Same core-field mapping as GetWorkflowApproverByID, one approver per DAL row; an
                // exception yields an empty list.
                approverslist =
                    approver.GetWorkflowApproversByUserID(UserID).Select(
                        x => new WorkflowApprover
                            {
                            ID = x.ID
                          , WorkflowApproverApproverGroup = x.ApproverGroup
                          , WorkflowApproverEmail = x.Email
                          , KingConfigID = x.KingConfigID
                          , WorkflowApproverName = x.Name
                          , ActiveForThisWorkflow = false
                          , UserID = x.UserID
                          , isActive = x.isActive
                          , ApproverGUID = x.ApproverGUID
                            }).ToList();
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return approverslist;
        }

        public static WorkflowApprover GetWorkflowApproverByUserIDAndKingConfigID(long UserID, long KingConfigID)
        {
            var approver = new WorkflowApproverDAL();
            // Same default-object rule as GetWorkflowApproverByID: a miss or an error returns an
            // approver with ID 0, never null.
            var approveritem = new WorkflowApprover();

            try
            {
                var tempapprover = approver.GetWorkflowApproverByUserIDAndKingConfigID(UserID, KingConfigID);
                if (tempapprover != null)
                {
                    approveritem = new WorkflowApprover
                        {
                           ID = tempapprover.ID
                          , WorkflowApproverApproverGroup = tempapprover.ApproverGroup 
                          , WorkflowApproverEmail = tempapprover.Email
                          , KingConfigID = tempapprover.KingConfigID
                          , WorkflowApproverName = tempapprover.Name
                          , ActiveForThisWorkflow = false
                          , UserID = tempapprover.UserID
                          , isActive = tempapprover.isActive
                          , ApproverGUID = tempapprover.ApproverGUID
                        };
                }
            }
            catch (Exception ExceptionInfo)
            {
                Console.WriteLine(ExceptionInfo.Message);
            }
            return approveritem;
        }
        
        /// <summary>
        /// Differs from the overload above only by parameter types and returns an approver ID, not
        /// an object; it returns 0 for a null, empty or whitespace-only account name and for any
        /// exception, which is swallowed without a message.
        /// </summary>
        public static long GetWorkflowApproverByUserIDAndKingConfigID(string AzureAccountName, string AdministratieCode)
        {
            if (String.IsNullOrWhiteSpace(AzureAccountName))
                return 0;

            var approver = new WorkflowApproverDAL();
            long approverid = 0;

            try
            {
                // AdministratieCode is passed on without any check, unlike the account name.
                approverid = approver.GetWorkflowApproverIDByAzureAccountNameDAndAdministratieCode(AzureAccountName,AdministratieCode);
            }
            catch (Exception) { }
            return approverid;
        }

        #region Save Methods

        /// <summary>
        /// Save Approver Data
        /// </summary>
        /// <param name="newapprover">WorkflowApprover Class</param>
        public void SaveWorkflowApprover(WorkflowApprover newapprover)
        {
            // Instance method that saves the argument, not this instance; a null argument does
            // nothing and no DAL save is called.
            var approver = new WorkflowApproverDAL();
            if (newapprover != null)
            {
                approver.ID = newapprover.ID;
                approver.ApproverGroup = newapprover.WorkflowApproverApproverGroup;
                // Email and name go through Left(100) before being handed on; only these eight
                // fields are sent, so ApproveOrder, DoNotBlockInvoice, MatchingRules,
                // MinimumApprovers and MaxApprovalValue are not saved here.
                approver.Email = newapprover.WorkflowApproverEmail.Left(100);
                approver.KingConfigID = newapprover.KingConfigID;
                approver.Name = newapprover.WorkflowApproverName.Left(100);
                approver.UserID = newapprover.UserID;
                approver.isActive = newapprover.isActive;
                approver.ApproverGUID = newapprover.ApproverGUID;

                // The DAL object both carries the values and performs the save, so it is passed to
                // its own SaveWorkflowApprover.
                approver.SaveWorkflowApprover(approver);
            }
        }

        #endregion

        #region Update Methods

        /// <summary>
        /// Update Approver Data
        /// </summary>
        /// <param name="updatedapprover">WorkflowApprover Class</param>
        public void UpdateWorkflowApprover(WorkflowApprover updatedapprover)
        {
            var approver = new WorkflowApproverDAL();
            if (updatedapprover != null)
            {
                // Same eight fields and Left(100) limits as SaveWorkflowApprover, with the ID
                // copied along with the values; a null argument skips the update.
                approver.ID = updatedapprover.ID;
                approver.ApproverGroup = updatedapprover.WorkflowApproverApproverGroup;
                approver.Email = updatedapprover.WorkflowApproverEmail.Left(100);
                approver.KingConfigID = updatedapprover.KingConfigID;
                approver.Name = updatedapprover.WorkflowApproverName.Left(100);
                approver.UserID = updatedapprover.UserID;
                approver.isActive = updatedapprover.isActive;
                approver.ApproverGUID = updatedapprover.ApproverGUID;

                approver.UpdateWorkflowApprover(approver);
            }
        }

        #endregion

        #region Delete Methods

        /// <summary>
        /// No try here, so any DAL exception reaches the caller, unlike the lookups.
        /// </summary>
        public void DeleteWorkflowApprover(int ApproverID)
        {
            var approver = new WorkflowApproverDAL();
            approver.DeleteWorkflowApprover(ApproverID);
        }

        #endregion

        #endregion
    }
    
    #region WorkflowApproverFieldRights

    /// <summary>
    /// Bindable pair of a field identifier and a property name with an edit flag; only
    /// AllowedToEdit raises change notices.
    /// </summary>
    public class WorkflowApproverFieldRights : INotifyPropertyChanged
    {
        #region INotify

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // The handler is copied to a local first, so a subscriber removed between the null
            // check and the call cannot leave a null delegate to invoke.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        #endregion

        private bool allowedToEdit;

        #region Properties

        public string FieldID { get; set; }
        public string PropertyName { get; set; }
        public bool AllowedToEdit
        {
            get
            {
                return allowedToEdit;
            }
            set
            {
                // Returns early on an equal value, so setting the same flag twice raises one
                // notice, not two.
                if (allowedToEdit == value)
                    return;

                allowedToEdit = value;

                OnPropertyChanged("AllowedToEdit");
            }
        }
        #endregion
    }

    #endregion
}
