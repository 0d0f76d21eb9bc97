/*
 * Keeps one invoice approval row as an object and moves it between callers and
 * WorkflowApproveInvoiceDAL. Several property setters do more than store a value. Once a value is
 * non-zero or non-empty, changing it saves the value it replaces in an Original property.
 * Reassigning the approver resets the status and the comments. Two pairs of order values are
 * compared after each assignment to set the UserEdited flags. The Get methods each call one data
 * layer query and map every row into this class or into Invoice. Save and Update copy the model
 * into a fresh data object.
 */
using SELVINIA.Common.Singletons;
using SELVINIA.DAL;
using SELVINIA.Helpers;
using log4net;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// Each instance links one invoice, through InvoiceID, to one approver, through ApproverID, and
    /// carries that row's status, order within the workflow and portal sync state. Setters here are
    /// not plain stores. Several record the previous value or recompute edit flags, so the order in
    /// which a caller assigns properties can change the final state. Each setter below traces how.
    /// </summary>
    public class WorkflowApproveInvoice : ObjectBase
    {
        #region Properties

        private long _id;
        public long ID
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
                OnPropertyChanged("ID");
            }
        }

        /// <summary>
        /// A plain auto-property, so unlike ID it raises no change notification. The same holds for
        /// every auto-property in this class; only setters that call OnPropertyChanged report a
        /// change.
        /// </summary>
        public long InvoiceID { get; set; }

        private long _approverID;
        public long ApproverID
        {
            get { return _approverID; }
            // A zero backing value means no approver has been set yet, so the first assignment on
            // a fresh object passes straight through; this is how the Get mappers fill it. After
            // that, every assignment resets the status to Nieuw, clears Comments and sets
            // UserChangedAssignedApprover. That includes assigning the same ID again.
            set
            {
                if (_approverID != 0)
                {
                    // Clearing Comments runs through the Comments setter. A non-empty old comment
                    // is therefore moved into OriginalComments before it is wiped, so the text an
                    // approver wrote is still reachable after reassignment.
                    ApprovalStatus = Enums.Enums.ApproveInvoiceStatus.Nieuw;
                    Comments = "";
                    UserChangedAssignedApprover = true;
                }

                // Only a real move away from a non-zero ID is remembered. Example: 5 then 8 stores
                // 5 in OriginalAssignedApproverID. 0 then 5 stores nothing. 8 then 8 still resets
                // the status above, but leaves the stored original as it was.
                if (_approverID != 0 && _approverID != value)
                {
                    OriginalAssignedApproverID = _approverID;
                }

                _approverID = value;
                // This notification fires after the side effects above. Listeners therefore see
                // the ApprovalStatus and Comments notifications before the ApproverID one.
                OnPropertyChanged("ApproverID");
            }
        }

        private Enums.Enums.ApproveInvoiceStatus _approvalStatus;
        /// <summary>
        /// Besides direct assignment, both the ApproverID setter and the ActiveForThisWorkflow
        /// setter write this property. The status can therefore change without the caller touching
        /// it.
        /// </summary>
        public Enums.Enums.ApproveInvoiceStatus ApprovalStatus
        {
            get
            {
                return _approvalStatus;
            }

            set
            {
                _approvalStatus = value;
                OnPropertyChanged("ApprovalStatus");
            }
        }

        private string _comments;
        public string Comments
        {
            get
            {
                return _comments;
            }
            set
            {
                // The previous text is kept only when it is non-empty and differs from the new
                // one. A null old value also passes this check, because null is not equal to an
                // empty string. Example: "ok" then "late" stores "ok". A later change to "fine"
                // replaces it with "late". So OriginalComments holds the text just before the
                // latest change, not the first text ever set.
                if (_comments != "" && _comments != value)
                {
                    OriginalComments = _comments;
                }

                _comments = value;
                OnPropertyChanged("Comments");
            }
        }

        private DateTime _lastUpdated;
        /// <summary>
        /// SaveApproveInvoice and UpdateApproveInvoice do not read this property; they store their
        /// own LastUpdated argument instead. A value set here only survives a round trip if the
        /// caller passes it back in.
        /// </summary>
        public DateTime LastUpdated
        {
            get
            {
                return _lastUpdated;
            }
            set
            {
                _lastUpdated = value;
                OnPropertyChanged("LastUpdated");
            }
        }

        /// <summary>
        /// Each Get mapper that fills this property also derives UploadedToPortal from it: any GUID
        /// that is not null, empty or whitespace counts as uploaded.
        /// </summary>
        public string ApproveInvoiceGUID { get; set; }
        /// <summary>
        /// ApproverName, ApproverEmail and ApproverGUID are filled only by
        /// GetApproveInvoicesByInvoiceID and GetApproveInvoicesByApproveInvoiceGUID. The other
        /// readers leave them null, and Save and Update never pass them to the data layer.
        /// </summary>
        public string ApproverName{ get; set; }
        public string ApproverEmail { get; set; }
        public string ApproverGUID { get; set; }
        /// <summary>
        /// Neither Save nor Update copies this flag. On read it is derived from ApproveInvoiceGUID
        /// in every mapper except GetUpdatedInvoiceIDsByKingConfigID, where it stays false.
        /// </summary>
        public bool UploadedToPortal { get; set; }
        public string PortalApprovalGUID { get; set; }

        private int _approveOrder;
        public int ApproveOrder
        {
            get
            {
                return _approveOrder;
            }
            set
            {
                // This follows the same history rule as ApproverID. Example: 2 then 3 gives
                // OriginalApproveOrder 2. 3 then 4 overwrites it with 3. The first load from 0
                // records nothing, so a freshly loaded row has no original order until it is
                // changed.
                if (_approveOrder != 0 && _approveOrder != value)
                {
                    OriginalApproveOrder = _approveOrder;
                }

                _approveOrder = value;
                OnPropertyChanged("ApproveOrder");
            }
        }
        public bool DoNotBlockInvoice { get; set; }
        public int MatchingRules { get; set; }

        private int _minimumApprovers;
        public int MinimumApprovers
        {
            get
            {
                return _minimumApprovers;
            }
            set
            {
                // OriginalMinimumApprovers is set only when the old count is non-zero and
                // different. A change down to 0 is recorded: 2 then 0 stores 2. The next change
                // away from 0 is not recorded, so 0 then 3 leaves that 2 in place.
                if (_minimumApprovers != 0 && _minimumApprovers != value)
                {
                    OriginalMinimumApprovers = _minimumApprovers;
                }

                _minimumApprovers = value;
                OnPropertyChanged("MinimumApprovers");
            }
        }

        public long ApproverGroup { get; set; }

        private int _approverGroupOrder;
        public int ApproverGroupOrder
        {
            get
            {
                return _approverGroupOrder;
            }
            set
            {
                // Same history rule as ApproveOrder, written to OriginalApproverGroupOrder: 1 then
                // 2 stores 1, and 0 then 2 stores nothing.
                if (_approverGroupOrder != 0 && _approverGroupOrder != value)
                {
                    OriginalApproverGroupOrder = _approverGroupOrder;
                }

                _approverGroupOrder = value;
                // The edit flag is recomputed against ApproverGroupOrderBasedOnRules on every
                // assignment, after the new value is stored. ApproverGroupOrderBasedOnRules is 0
                // until it is assigned, so any non-zero order loaded by a Get mapper reads as
                // user-edited. Example: loading 2 gives true, and assigning
                // ApproverGroupOrderBasedOnRules = 2 afterwards turns it back to false.
                UserEditedApproverGroupOrder = DidUserEditApproverGroupOrder();
                OnPropertyChanged("ApproverGroupOrder");
            }
        }

        public long ForwardToApproverID { get; set; }
        public long CreatedByApproverID { get; set; }
        public string CreatedByApproverComment { get; set; }
        public string ApproverCommentForNextApprover { get; set; }

        private bool _archived;
        public bool Archived
        {
            get
            {
                return _archived;
            }
            set
            {
                _archived = value;
                OnPropertyChanged("Archived");
            }
        }

        public bool LockForwarding { get; set; }
        public bool SyncToPortal { get; set; }
        public string TemporaryPDFLocation { get; set; }
        /// <summary>
        /// These nullable portal fields keep null when the data layer has no value. The mappers
        /// copy them as they are, and Save and Update pass them back in the same way.
        /// </summary>
        public DateTime? InvoicePortalAddedDate { get; set; }
        public DateTime? InvoicePortalLastUpdated { get; set; }
        public bool? SentDeletedToPortal { get; set; }
        public bool? SentFinishedToPortal { get; set; }

        private bool _activeForThisWorkflow;
        /// <summary>
        /// The getter answers from ApprovalStatus alone: true for every status except Geannuleerd.
        /// A status changed through ApprovalStatus or ApproverID is therefore reflected here at
        /// once.
        /// </summary>
        public bool ActiveForThisWorkflow
        {
            get
            {
                if (ApprovalStatus == Enums.Enums.ApproveInvoiceStatus.Geannuleerd)
                {
                    return false;
                }

                return true;
            }
            set
            {
                _activeForThisWorkflow = value;
                // Writing true sets the status to Nieuw even when the row already had another
                // status that was not cancelled, so it is not a no-op on an active row. Writing
                // false sets Geannuleerd. In both cases the ApprovalStatus notification fires
                // before this property's own.
                if (value)
                {
                    ApprovalStatus = Enums.Enums.ApproveInvoiceStatus.Nieuw;
                }
                else
                {
                    ApprovalStatus = Enums.Enums.ApproveInvoiceStatus.Geannuleerd;
                }
                OnPropertyChanged("ActiveForThisWorkflow");
            }
        }

        private bool _userEditedOrder;
        /// <summary>
        /// The CalculatedApprovalOrder pair normally writes this flag through DidUserEditOrder.
        /// Because the setter is public, a caller can override it, but only until the next
        /// assignment to either calculated order recomputes it.
        /// </summary>
        public bool UserEditedOrder
        {
            get
            {
                return _userEditedOrder;
            }

            set
            {
                _userEditedOrder = value;
                OnPropertyChanged("UserEditedOrder");
            }
        }

        private bool _userEditedApproverGroupOrder;
        /// <summary>
        /// The ApproverGroupOrder pair writes this flag through DidUserEditApproverGroupOrder. As
        /// with UserEditedOrder, a direct assignment lasts only until the next recomputation.
        /// </summary>
        public bool UserEditedApproverGroupOrder
        {
            get
            {

                return _userEditedApproverGroupOrder;
            }

            set
            {
                _userEditedApproverGroupOrder = value;
                OnPropertyChanged("UserEditedApproverGroupOrder");
            }
        }

        /// <summary>
        /// True whenever the current calculated order differs from the order the rules produced. It
        /// reads the backing field directly, so a value stored a moment earlier in the setter is
        /// already visible.
        /// </summary>
        private bool DidUserEditOrder()
        {
            if (calculatedApprovalOrder != CalculatedApprovalOrderBasedOnRules)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Compares the current group order with the rules value. Zero counts as an ordinary value,
        /// so 0 against 0 is not an edit, while 3 against an unassigned 0 is.
        /// </summary>
        private bool DidUserEditApproverGroupOrder()
        {
            if (ApproverGroupOrder != ApproverGroupOrderBasedOnRules)
            {
                return true;
            }

            return false;
        }

        private int calculatedApprovalOrder;
        /// <summary>
        /// This setter and CalculatedApprovalOrderBasedOnRules both recompute UserEditedOrder after
        /// storing, so whichever of the two is assigned last decides the flag. Example: rules 3,
        /// then calculated 4, gives true. Setting calculated back to 3 gives false. Setting the
        /// rules value to 4 instead also gives false.
        /// </summary>
        public int CalculatedApprovalOrder
        {
            get
            {
                return calculatedApprovalOrder;
            }

            set
            {
                calculatedApprovalOrder = value;
                OnPropertyChanged("calculatedApprovalOrder");

                // This runs after the notification above. A listener that reacts to that
                // notification still reads the previous UserEditedOrder.
                UserEditedOrder = DidUserEditOrder();
            }
        }

        private int calculatedApprovalOrderBasedOnRules;
        public int CalculatedApprovalOrderBasedOnRules
        {
            get
            {
                return calculatedApprovalOrderBasedOnRules;
            }

            set
            {
                // Unlike the calculated order, this setter raises no notification of its own. A
                // change shows up only through the UserEditedOrder notification that the
                // recomputation triggers.
                calculatedApprovalOrderBasedOnRules = value;
                UserEditedOrder = DidUserEditOrder();
            }
        }

        private int _approverGroupOrderBasedOnRules;
        public int ApproverGroupOrderBasedOnRules
        {
            get
            {
                return _approverGroupOrderBasedOnRules;
            }

            set
            {
                // Again no notification for the rules value itself; only
                // UserEditedApproverGroupOrder reports the result of the comparison.
                _approverGroupOrderBasedOnRules = value;
                UserEditedApproverGroupOrder = DidUserEditApproverGroupOrder();
            }
        }

        private bool _userChangedAssignedApprover;
        /// <summary>
        /// The ApproverID setter sets this to true, and nothing in this class clears it. Neither
        /// this property nor OriginalAssignedApproverID raises a change notification, so bound
        /// views are not told when they change.
        /// </summary>
        public bool UserChangedAssignedApprover
        {
            get
            {
                return _userChangedAssignedApprover;
            }

            set
            {
                _userChangedAssignedApprover = value;
            }
        }

        private long _originalAssignedApproverID;
        /// <summary>
        /// The Original properties are written by the setters above and can also be set directly.
        /// Save and Update send none of them, nor the UserEdited flags, to the data layer, so they
        /// exist only on this object for as long as it lives.
        /// </summary>
        public long OriginalAssignedApproverID
        {
            get
            {
                return _originalAssignedApproverID;
            }

            set
            {
                _originalAssignedApproverID = value;
            }
        }

        private int _originalMinimumApprovers;
        public int OriginalMinimumApprovers
        {
            get
            {
                return _originalMinimumApprovers;
            }
            set
            {
                _originalMinimumApprovers = value;
                OnPropertyChanged("OriginalMinimumApprovers");
            }
        }

        private int _originalApproverGroupOrder;
        public int OriginalApproverGroupOrder
        {
            get
            {
                return _originalApproverGroupOrder;
            }

            set
            {
                _originalApproverGroupOrder = value;
                OnPropertyChanged("OriginalApproverGroupOrder");
            }
        }

        private int _originalApproveOrder;
        public int OriginalApproveOrder
        {
            get
            {
                return _originalApproveOrder;
            }

            set
            {
                _originalApproveOrder = value;
                OnPropertyChanged("OriginalApproveOrder");
            }
        }

        private string _originalComment;
        /// <summary>
        /// Fed by the Comments setter, including the clear that ApproverID triggers. Like the other
        /// Original values, it holds the value before the latest change.
        /// </summary>
        public string OriginalComments
        {
            get
            {
                return _originalComment;
            }

            set
            {
                _originalComment = value;
                OnPropertyChanged("OriginalComments");
            }
        }
        #endregion Properties

        #region Methods

        /// <summary>
        /// Both default to the time the object was constructed. The Get mappers overwrite them. A
        /// new object saved without setting them stores the moment it was created, not the moment
        /// it was saved.
        /// </summary>
        public DateTime ApproveBeforeDate { get; set; } = System.DateTime.Now;
        public DateTime AddedDate { get; set; } = System.DateTime.Now;

        /// <summary>
        /// One shared logger for all methods below. Every catch block logs through it with the
        /// method name as the message.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger("WorkflowApproveInvoice");
        #region Get
        /// <summary>
        /// Loads every approval row for one invoice. The data layer applies the presentation,
        /// forwarding-comment, admin and deleted-user arguments. Rows are mapped through the
        /// property setters, so the first assignments from zero record no history.
        /// ApproverGroupOrder is marked as user-edited whenever it is non-zero, as that setter
        /// describes.
        /// </summary>
        public static List<WorkflowApproveInvoice> GetApproveInvoicesByInvoiceID(long InvoiceID, bool PresentNice, bool ShowForwardingInComment, long SELVINIAAdminID, bool HideDeleteUsers)
        {
            List<WorkflowApproveInvoice> _list = new List<WorkflowApproveInvoice>();

            try
            {
                // ApprovalStatus is assigned before ApproverID and Comments. Since ApproverID
                // starts at 0 on a new object, that first assignment does not reset the loaded
                // status or clear the loaded comment. ToList builds the whole list before the
                // assignment, so a failure in the query or in any row's mapping leaves _list empty
                // rather than partly filled.
                _list = WorkflowApproveInvoiceDAL.GetApproveInvoicesByInvoiceID(InvoiceID, PresentNice, ShowForwardingInComment, SELVINIAAdminID, HideDeleteUsers).Select(x => new WorkflowApproveInvoice
                {
                    ID = x.ID,
                    AddedDate = x.AddedDate,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    ApproverID = x.ApproverID,
                    Comments = x.Comments,
                    InvoiceID = x.InvoiceID,
                    LastUpdated = x.LastUpdated,
                    ApproverName = x.ApproverName,
                    ApproverEmail = x.ApproverEmail,
                    ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                    PortalApprovalGUID = x.PortalApprovalGUID,
                    ApproverGUID = x.ApproverGUID,
                    UploadedToPortal = !string.IsNullOrWhiteSpace(x.ApproveInvoiceGUID),
                    ApproveOrder = x.ApproveOrder,
                    DoNotBlockInvoice = x.DoNotBlockInvoice,
                    MatchingRules = x.MatchingRules,
                    MinimumApprovers = x.MinimumApprovers,
                    InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                    InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                    SentDeletedToPortal = x.SentDeletedToPortal,
                    SentFinishedToPortal = x.SentFinishedToPortal,
                    ApproverGroup = x.ApproverGroup,
                    ApproverGroupOrder = x.ApproverGroupOrder,
                    Archived = x.Archived,
                    LockForwarding = x.LockForwarding,
                    SyncToPortal = x.SyncToPortal,
                    CreatedByApproverID = x.CreatedByApproverID,
                    CreatedByApproverComment = x.CreatedByApproverComment,
                    ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                    ForwardToApproverID = x.ForwardToApproverID,
                    TemporaryPDFLocation = x.TemporaryPDFLocation
                }).ToList();
            }
            catch (Exception ex)
            {
                // The exception is swallowed. It is logged only when error logging is enabled, and
                // the caller gets an empty list either way, which looks the same as an invoice
                // with no approval rows.
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetApproveInvoicesByInvoiceID), ex);
            }

            return _list;
        }

        /// <summary>
        /// Same mapping as the reader by invoice ID, including approver name, e-mail and GUID. The
        /// rows are selected by the data layer's query for ApproveInvoiceGUID and the
        /// AzureAccountName argument.
        /// </summary>
        public static List<WorkflowApproveInvoice> GetApproveInvoicesByApproveInvoiceGUID(string ApproveInvoiceGUID, string AzureAccountName)
        {
            List<WorkflowApproveInvoice> _list = new List<WorkflowApproveInvoice>();
            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoicesByApproveInvoiceGUID(ApproveInvoiceGUID, AzureAccountName).Select(x => new WorkflowApproveInvoice
                {
                    ID = x.ID,
                    AddedDate = x.AddedDate,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    ApproverID = x.ApproverID,
                    Comments = x.Comments,
                    InvoiceID = x.InvoiceID,
                    LastUpdated = x.LastUpdated,
                    ApproverName = x.ApproverName,
                    ApproverEmail = x.ApproverEmail,
                    ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                    PortalApprovalGUID = x.PortalApprovalGUID,
                    ApproverGUID = x.ApproverGUID,
                    UploadedToPortal = !string.IsNullOrWhiteSpace(x.ApproveInvoiceGUID),
                    ApproveOrder = x.ApproveOrder,
                    DoNotBlockInvoice = x.DoNotBlockInvoice,
                    MatchingRules = x.MatchingRules,
                    MinimumApprovers = x.MinimumApprovers,
                    InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                    InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                    SentDeletedToPortal = x.SentDeletedToPortal,
                    SentFinishedToPortal = x.SentFinishedToPortal,
                    ApproverGroup = x.ApproverGroup,
                    ApproverGroupOrder = x.ApproverGroupOrder,
                    Archived = x.Archived,
                    LockForwarding = x.LockForwarding,
                    SyncToPortal = x.SyncToPortal,
                    CreatedByApproverID = x.CreatedByApproverID,
                    CreatedByApproverComment = x.CreatedByApproverComment,
                    ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                    ForwardToApproverID = x.ForwardToApproverID,
                    TemporaryPDFLocation = x.TemporaryPDFLocation
                }).ToList();
            }
            catch (Exception ex)
            {
                // As in the other readers, a failure is logged only when error logging is enabled
                // and otherwise disappears, leaving the empty list.
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetApproveInvoicesByApproveInvoiceGUID), ex);
            }

            return _list;
        }

        /// <summary>
        /// Returns a single row. When the query finds nothing, FirstOrDefault replaces the blank
        /// starting object with null. Only when an exception is caught does the caller get the
        /// blank object, with ID 0 and both dates set to construction time. Callers have to check
        /// for both null and ID 0.
        /// </summary>
        public static WorkflowApproveInvoice GetApproveInvoiceByApproveInvoiceID(long ApproveInvoiceID)
        {
            WorkflowApproveInvoice approveinvoice = new WorkflowApproveInvoice();

            try
            {
                // Unlike the two readers above, this mapping leaves ApproverName, ApproverEmail
                // and ApproverGUID null. UploadedToPortal is still derived from
                // ApproveInvoiceGUID.
                approveinvoice = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoiceByApproveInvoiceID(ApproveInvoiceID).Select(x => new WorkflowApproveInvoice
                {
                    ID = x.ID,
                    AddedDate = x.AddedDate,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    ApproverID = x.ApproverID,
                    Comments = x.Comments,
                    InvoiceID = x.InvoiceID,
                    LastUpdated = x.LastUpdated,
                    ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                    PortalApprovalGUID = x.PortalApprovalGUID,
                    UploadedToPortal = !string.IsNullOrWhiteSpace(x.ApproveInvoiceGUID),
                    ApproveOrder = x.ApproveOrder,
                    DoNotBlockInvoice = x.DoNotBlockInvoice,
                    MatchingRules = x.MatchingRules,
                    MinimumApprovers = x.MinimumApprovers,
                    InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                    InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                    SentDeletedToPortal = x.SentDeletedToPortal,
                    SentFinishedToPortal = x.SentFinishedToPortal,
                    ApproverGroup = x.ApproverGroup,
                    ApproverGroupOrder = x.ApproverGroupOrder,
                    Archived = x.Archived,
                    LockForwarding = x.LockForwarding,
                    SyncToPortal = x.SyncToPortal,
                    CreatedByApproverID = x.CreatedByApproverID,
                    CreatedByApproverComment = x.CreatedByApproverComment,
                    ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                    ForwardToApproverID = x.ForwardToApproverID,
                    TemporaryPDFLocation = x.TemporaryPDFLocation

                }).FirstOrDefault();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetApproveInvoiceByApproveInvoiceID), ex);
            }
            return approveinvoice;
        }

        /// <summary>
        /// Calls the data layer's approval GUID query and maps the same fields as
        /// GetApproveInvoiceByApproveInvoiceID, without approver name, e-mail or GUID. It returns
        /// every matching row as a list; no row yields an empty list, not null.
        /// </summary>
        public static List<WorkflowApproveInvoice> GetApproveInvoiceByApprovalGUID(string ApprovalGUID)
        {
            List<WorkflowApproveInvoice> _list = new List<WorkflowApproveInvoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoiceByApprovalGUID(ApprovalGUID).Select(x => new WorkflowApproveInvoice
                {
                    ID = x.ID,
                    PortalApprovalGUID = x.PortalApprovalGUID,
                    AddedDate = x.AddedDate,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    ApproverID = x.ApproverID,
                    Comments = x.Comments,
                    InvoiceID = x.InvoiceID,
                    LastUpdated = x.LastUpdated,
                    ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                    UploadedToPortal = !string.IsNullOrWhiteSpace(x.ApproveInvoiceGUID),
                    ApproveOrder = x.ApproveOrder,
                    DoNotBlockInvoice = x.DoNotBlockInvoice,
                    MatchingRules = x.MatchingRules,
                    MinimumApprovers = x.MinimumApprovers,
                    InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                    InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                    SentDeletedToPortal = x.SentDeletedToPortal,
                    SentFinishedToPortal = x.SentFinishedToPortal,
                    ApproverGroup = x.ApproverGroup,
                    ApproverGroupOrder = x.ApproverGroupOrder,
                    Archived = x.Archived,
                    LockForwarding = x.LockForwarding,
                    SyncToPortal = x.SyncToPortal,
                    CreatedByApproverID = x.CreatedByApproverID,
                    CreatedByApproverComment = x.CreatedByApproverComment,
                    ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                    ForwardToApproverID = x.ForwardToApproverID,
                    TemporaryPDFLocation = x.TemporaryPDFLocation

                }).ToList();
            }
            catch (Exception ex)
            {
                // A failure is logged when error logging is enabled, and the caller receives the
                // empty list.
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetApproveInvoiceByApprovalGUID), ex);
            }

            return _list;
        }


        /// <summary>
        /// Thin pass-through with no try/catch. Unlike the mapping readers, any data layer
        /// exception reaches the caller, and the int result is returned unchanged.
        /// </summary>
        public static int GetApproveInvoiceByApproverIDByKingConfigID(long UserID, long KingConfigID)
        {
            return SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoiceByApproverIDByKingConfigID(UserID, KingConfigID);
        }

        /// <summary>
        /// Also without try/catch. The empty list created first is replaced by the query result, so
        /// on failure the exception propagates rather than an empty list coming back. Each row
        /// becomes a ToApproveCount holding its KingConfigID and its ToApproveInvoices count.
        /// </summary>
        public static List<ToApproveCount> GetApproveInvoiceByApproverIDCountByUserID(long UserID)
        {
            List<ToApproveCount> _list = new List<ToApproveCount>();
            _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoiceByApproverIDCountByUserID(UserID).Select(x => new ToApproveCount
            {
                KingConfigID = x.KingConfigID,
                ToApproveInvoices = x.ToApproveInvoices
            })    
            .ToList();
            return _list;
        }

        /// <summary>
        /// Pass-through to the data layer; no mapping, no logging, and exceptions are not caught
        /// here.
        /// </summary>
        public static long GetApproveInvoiceIDByInvoiceGUID(string InvoiceGUID)
        {
            return SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoiceIDByInvoiceGUID(InvoiceGUID);
        }

        /// <summary>
        /// Builds full Invoice objects rather than approval rows. Convert.ToDateTime turns a null
        /// value into DateTime.MinValue, and Convert.ToBoolean turns a null into false. A missing
        /// date therefore appears as the minimum date and a missing flag as false, never as null.
        /// </summary>
        public static List<Invoice> GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt(long KingConfigID, long UserID, string InvoiceType)
        {
            List<Invoice> _list = new List<Invoice>();

            try
            {
                // DoNotPerformKingChecks and UserIsEditing are fixed for every Invoice built here
                // rather than read from the row. OriginalApprovalStatus turns the stored number
                // into the name of the matching ApproveInvoiceStatus member. A null becomes 0
                // first, and a number with no matching member comes out as its digits.
                // CustomPaymentConditionType is a plain cast, so an unmatched number is kept as it
                // is.
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt(KingConfigID, UserID, InvoiceType).Select(x => new Invoice
                {
                    ID = x.ID,
                    DoNotPerformKingChecks = true,
                    UserIsEditing = false,
                    CreditorNumber = x.CreditorNumber,
                    CustomerName = x.CustomerName,
                    ExternalCustomerID = x.ExternalCustomerID,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    FactuurStatus = x.FactuurStatus,
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    InvoiceCostBookingDate = Convert.ToDateTime(x.InvoiceCostBookingDate),
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceTotal = x.InvoiceTotal,
                    InvoiceVATTarriff = x.InvoiceVATTarriff,
                    InvoiceVATTotal = x.InvoiceVATTotal,
                    JournalRowDescription = x.JournalRowDescription,
                    KingConfigID = x.KingConfigID,
                    KingVATCode = x.KingVATCode,
                    LedgerNumber = x.LedgerNumber,
                    PaymentDescription = x.PaymentDescription,
                    PDFLocation = x.PDFLocation,
                    SkipInvoice = Convert.ToBoolean(x.SkipInvoice),
                    UseMiscCreditor = Convert.ToBoolean(x.UseMiscCreditor),
                    VATNumber = x.VATNumber,
                    ImportUserID = x.ImportUserID,
                    EditUserID = x.EditUserID,
                    ApproveUserID = x.ApproveUserID,
                    isUsed = Convert.ToBoolean(x.isUsed),
                    isUsedByID = x.isUsedByID,
                    isApproved = Convert.ToBoolean(x.isApproved),
                    CustomXMLLocation = x.CustomXMLLocation,
                    InvoiceType = x.InvoiceType,
                    DAingelezen = x.DAIngelezen,
                    DAExternID = x.DAExternID,
                    FAingelezen = x.FAIngelezen,
                    KingPDFLocation = x.KingPDFLocation,
                    BlockInKing = Convert.ToBoolean(x.BlockInKing),
                    MatchNumberType = x.MatchNumberType,
                    ApproveInvoiceID = x.ApproveInvoiceID,
                    OriginalApprovalStatus = ((Enums.Enums.ApproveInvoiceStatus)Convert.ToInt32(x.OriginalApprovalStatus)).ToString(),
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    isReadyForExport = Convert.ToBoolean(x.isReadyForExport),
                    ItemNumber = x.ItemNumber,
                    JournalrowReferenceNumber = x.JournalrowReferenceNumber,
                    CurrencyCode = x.CurrencyCode,
                    NotSureAboutVATCode = Convert.ToBoolean(x.NotSureAboutVATCode),
                    TemporaryPDFLocation = x.TemporaryPDFLocation,
                    ProcessorQuestion = x.ProcessorQuestion,
                    DirectDebitInvoice = x.DirectDebitInvoice.GetValueOrDefault(),
                    WarehouseCreditorNumber = x.WarehouseCreditorNumber,
                    CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
                }).ToList();
            }
            catch (Exception ex)
            {
                // On failure the exception is logged when enabled and the empty list is returned,
                // so the caller cannot tell a failed query from an empty result.
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt), ex);
            }

            return _list;
        }

        /// <summary>
        /// Same Invoice mapping as the method above, plus ApproverEdited, EditedByApproverID and
        /// EditedFields. Its first argument, named KingConfigID, is forwarded unchanged to the data
        /// layer method of the same name, together with UserID and CheckForApproverEdited.
        /// </summary>
        public static List<Invoice> GetApproveInvoiceByInvoiceIDAndUserIDWherePreviousUserApprovedIt(long KingConfigID, long UserID, bool CheckForApproverEdited)
        {
            List<Invoice> _list = new List<Invoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetApproveInvoiceByInvoiceIDAndUserIDWherePreviousUserApprovedIt(KingConfigID, UserID, CheckForApproverEdited).Select(x => new Invoice
                {
                    ID = x.ID,
                    DoNotPerformKingChecks = true,
                    UserIsEditing = false,
                    CreditorNumber = x.CreditorNumber,
                    CustomerName = x.CustomerName,
                    ExternalCustomerID = x.ExternalCustomerID,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    FactuurStatus = x.FactuurStatus,
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    InvoiceCostBookingDate = Convert.ToDateTime(x.InvoiceCostBookingDate),
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceTotal = x.InvoiceTotal,
                    InvoiceVATTarriff = x.InvoiceVATTarriff,
                    InvoiceVATTotal = x.InvoiceVATTotal,
                    JournalRowDescription = x.JournalRowDescription,
                    KingConfigID = x.KingConfigID,
                    KingVATCode = x.KingVATCode,
                    LedgerNumber = x.LedgerNumber,
                    PaymentDescription = x.PaymentDescription,
                    PDFLocation = x.PDFLocation,
                    SkipInvoice = Convert.ToBoolean(x.SkipInvoice),
                    UseMiscCreditor = Convert.ToBoolean(x.UseMiscCreditor),
                    VATNumber = x.VATNumber,
                    ImportUserID = x.ImportUserID,
                    EditUserID = x.EditUserID,
                    ApproveUserID = x.ApproveUserID,
                    isUsed = Convert.ToBoolean(x.isUsed),
                    isUsedByID = x.isUsedByID,
                    isApproved = Convert.ToBoolean(x.isApproved),
                    CustomXMLLocation = x.CustomXMLLocation,
                    InvoiceType = x.InvoiceType,
                    DAingelezen = x.DAIngelezen,
                    DAExternID = x.DAExternID,
                    FAingelezen = x.FAIngelezen,
                    KingPDFLocation = x.KingPDFLocation,
                    BlockInKing = Convert.ToBoolean(x.BlockInKing),
                    MatchNumberType = x.MatchNumberType,
                    ApproveInvoiceID = x.ApproveInvoiceID,
                    OriginalApprovalStatus = ((Enums.Enums.ApproveInvoiceStatus)Convert.ToInt32(x.OriginalApprovalStatus)).ToString(),
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    isReadyForExport = Convert.ToBoolean(x.isReadyForExport),
                    ItemNumber = x.ItemNumber,
                    JournalrowReferenceNumber = x.JournalrowReferenceNumber,
                    CurrencyCode = x.CurrencyCode,
                    NotSureAboutVATCode = Convert.ToBoolean(x.NotSureAboutVATCode),
                    TemporaryPDFLocation = x.TemporaryPDFLocation,
                    ProcessorQuestion = x.ProcessorQuestion,
                    DirectDebitInvoice = x.DirectDebitInvoice.GetValueOrDefault(),
                    WarehouseCreditorNumber = x.WarehouseCreditorNumber,
                    ApproverEdited = x.ApproverEdited,
                    EditedByApproverID = x.EditedByApproverID,
                    EditedFields = x.EditedFields,
                    CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
                }).ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetApproveInvoiceByInvoiceIDAndUserIDWherePreviousUserApprovedIt), ex);
            }

            return _list;
        }

        /// <summary>
        /// UseSelverio is true only when both the enterprise license and the custom development
        /// check are active. The flag changes which query the data layer runs.
        /// </summary>
        public static List<Invoice> GetToApproveInvoicesByKingConfigID(long KingConfigID, string InvoiceType, long ApproverID)
        {
            // The licence and custom-development checks run before the try block. An exception
            // from either singleton therefore reaches the caller instead of being logged.
            bool UseSelverio = false;
            if (SELVINIALicense.Instance.EnterpriseLicense && CustomDevSingleton.Instance.IsDalvotorCustomDevActive())
            {
                UseSelverio = true;
            }

            List<Invoice> _list = new List<Invoice>();

            try
            {
                // Here ApprovalStatus comes back as text. OriginalApprovalStatus copies it
                // unchanged. SendToKing is true only for an exact, case-sensitive match with
                // Goedgekeurd; any other text, including null, gives false. Nullable flags use
                // GetValueOrDefault, so a null reads as false, and dates go through
                // Convert.ToDateTime with the same null rule as above.
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetToApproveInvoicesByKingConfigID(KingConfigID, InvoiceType, ApproverID, UseSelverio).Select(x => new Invoice
                {
                    UserIsEditing = false,
                    DoNotPerformKingChecks = true,
                    ID = x.ID,
                    FactuurStatus = x.FactuurStatus,
                    CreditorNumber = x.CreditorNumber,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    ApprovalStatus = x.ApprovalStatus,
                    OriginalApprovalStatus = x.ApprovalStatus,
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceTotal = x.InvoiceTotal,
                    KingAdministratieCode = x.KingAdministratieCode,
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    isReadyForExport = x.isReadyForExport.GetValueOrDefault(),
                    TemporaryPDFLocation = x.TemporaryPDFLocation,
                    SendToKing = x.ApprovalStatus == "Goedgekeurd" ? true : false,
                    FAingelezen = x.FAIngelezen,
                    ContainsApproverComments = x.ContainsApproverComments,
                    DirectDebitInvoice = x.DirectDebitInvoice.GetValueOrDefault(false),
                    ApproverEdited = x.ApproverEdited,
                    EditedFields = x.EditedFields,
                    EditedByApproverID = x.EditedByApproverID,
                    CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
                })
                .ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetToApproveInvoicesByKingConfigID), ex);
            }

            return _list;
        }

        /// <summary>
        /// Loads the full field set of invoices waiting for approval for one KingConfigID, which is
        /// an int here where most readers take a long. Nullable booleans default to false through
        /// GetValueOrDefault. CheckForApproverEdited goes to the data layer unchanged, and the
        /// three edit fields are mapped from its result.
        /// </summary>
        public static List<Invoice> GetToApproveInvoicesByKingConfigIDAllFields(int KingConfigID, bool CheckForApproverEdited)
        {
            List<Invoice> _list = new List<Invoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetToApproveInvoicesByKingConfigIDAllFields(KingConfigID, CheckForApproverEdited).Select(x => new Invoice
                {
                    ID = x.ID,
                    DoNotPerformKingChecks = true,
                    UserIsEditing = false,
                    CreditorNumber = x.CreditorNumber,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    FactuurStatus = x.FactuurStatus,
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceTotal = x.InvoiceTotal,
                    KingConfigID = x.KingConfigID,
                    isUsed = x.isUsed.GetValueOrDefault(),
                    isUsedByID = x.isUsedByID,
                    isApproved = x.isApproved.GetValueOrDefault(),
                    InvoiceType = x.InvoiceType,
                    KingPDFLocation = x.KingPDFLocation,
                    BlockInKing = x.BlockInKing.GetValueOrDefault(),
                    MatchNumberType = x.MatchNumberType,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    KingAdministratieCode = x.KingAdministratieCode,
                    TemporaryPDFLocation = x.TemporaryPDFLocation,
                    PDFLocation = x.PDFLocation,
                    ExternalCustomerID = x.ExternalCustomerID,
                    InvoiceCostBookingDate = Convert.ToDateTime(x.InvoiceCostBookingDate),
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceVATTarriff = x.InvoiceVATTarriff,
                    InvoiceVATTotal = x.InvoiceVATTotal,
                    JournalRowDescription = x.JournalRowDescription,
                    KingVATCode = x.KingVATCode,
                    LedgerNumber = x.LedgerNumber,
                    PaymentDescription = x.PaymentDescription,
                    VATNumber = x.VATNumber,
                    DAingelezen = x.DAIngelezen,
                    DAExternID = x.DAExternID,
                    FAingelezen = x.FAIngelezen,
                    ItemNumber = x.ItemNumber,
                    JournalrowReferenceNumber = x.JournalrowReferenceNumber,
                    CurrencyCode = x.CurrencyCode,
                    NotSureAboutVATCode = x.NotSureAboutVATCode.GetValueOrDefault(),
                    ProcessorQuestion = x.ProcessorQuestion,
                    DirectDebitInvoice = x.DirectDebitInvoice.GetValueOrDefault(),
                    WarehouseCreditorNumber = x.WarehouseCreditorNumber,
                    ApproverEdited = x.ApproverEdited,
                    EditedFields = x.EditedFields,
                    EditedByApproverID = x.EditedByApproverID,
                    CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
                })
                .ToList();
            }
            catch (Exception ex)
            {
                // Failures are logged when enabled and produce an empty list.
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetToApproveInvoicesByKingConfigIDAllFields), ex);
            }

            return _list;
        }

        /// <summary>
        /// Same mapping as GetToApproveInvoicesByKingConfigIDAllFields, but the data layer selects
        /// the rows by InvoiceID, with CheckForApproverEdited passed through. It still returns a
        /// list, which is empty when nothing matches or the query fails.
        /// </summary>
        public static List<Invoice> GetToApproveInvoicesByKingConfigIDAllFieldsByInvoiceID(long InvoiceID, bool CheckForApproverEdited)
        {
            List<Invoice> _list = new List<Invoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetToApproveInvoicesByKingConfigIDAllFieldsByInvoiceID(InvoiceID, CheckForApproverEdited).Select(x => new Invoice
                {
                    ID = x.ID,
                    DoNotPerformKingChecks = true,
                    UserIsEditing = false,
                    CreditorNumber = x.CreditorNumber,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    FactuurStatus = x.FactuurStatus,
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceTotal = x.InvoiceTotal,
                    KingConfigID = x.KingConfigID,
                    isUsed = x.isUsed.GetValueOrDefault(),
                    isUsedByID = x.isUsedByID,
                    isApproved = x.isApproved.GetValueOrDefault(),
                    InvoiceType = x.InvoiceType,
                    KingPDFLocation = x.KingPDFLocation,
                    BlockInKing = x.BlockInKing.GetValueOrDefault(),
                    MatchNumberType = x.MatchNumberType,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    KingAdministratieCode = x.KingAdministratieCode,
                    TemporaryPDFLocation = x.TemporaryPDFLocation,
                    PDFLocation = x.PDFLocation,
                    ExternalCustomerID = x.ExternalCustomerID,
                    InvoiceCostBookingDate = Convert.ToDateTime(x.InvoiceCostBookingDate),
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceVATTarriff = x.InvoiceVATTarriff,
                    InvoiceVATTotal = x.InvoiceVATTotal,
                    JournalRowDescription = x.JournalRowDescription,
                    KingVATCode = x.KingVATCode,
                    LedgerNumber = x.LedgerNumber,
                    PaymentDescription = x.PaymentDescription,
                    VATNumber = x.VATNumber,
                    DAingelezen = x.DAIngelezen,
                    DAExternID = x.DAExternID,
                    FAingelezen = x.FAIngelezen,
                    ItemNumber = x.ItemNumber,
                    JournalrowReferenceNumber = x.JournalrowReferenceNumber,
                    CurrencyCode = x.CurrencyCode,
                    NotSureAboutVATCode = x.NotSureAboutVATCode.GetValueOrDefault(),
                    ProcessorQuestion = x.ProcessorQuestion,
                    DirectDebitInvoice = x.DirectDebitInvoice.GetValueOrDefault(),
                    WarehouseCreditorNumber = x.WarehouseCreditorNumber,
                    ApproverEdited = x.ApproverEdited,
                    EditedByApproverID = x.EditedByApproverID,
                    EditedFields = x.EditedFields,
                    CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
                })
                .ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetToApproveInvoicesByKingConfigIDAllFieldsByInvoiceID), ex);
            }

            return _list;
        }

        /// <summary>
        /// Light read: each Invoice carries only ID, ApprovalStatus and SendToKing, which uses the
        /// same exact Goedgekeurd match as above. Every other field keeps whatever the Invoice
        /// constructor gives it.
        /// </summary>
        public static List<Invoice> GetToApproveInvoicesByKingConfigIDForTiles(int KingConfigID, string InvoiceType)
        {
            List<Invoice> _list = new List<Invoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetToApproveInvoicesByKingConfigIDForTiles(KingConfigID, InvoiceType).Select(x => new Invoice
                {
                    ID = x.ID,
                    ApprovalStatus = x.ApprovalStatus,
                    SendToKing = x.ApprovalStatus == "Goedgekeurd" ? true : false
                })
                .ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetToApproveInvoicesByKingConfigIDForTiles), ex);
            }

            return _list;
        }

        /// <summary>
        /// Every row is labelled Afgerond with SendToKing false, whatever status the data layer
        /// holds. Callers cannot tell these rows apart by status. PDF locations and
        /// isReadyForExport are still mapped from the row.
        /// </summary>
        public static List<Invoice> GetAllProcessedInvoicesByKingConfigID(string InvoiceType, long KingConfigID, long ApproverID)
        {
            List<Invoice> _list = new List<Invoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetAllProcessedInvoicesByKingConfigID(InvoiceType, KingConfigID, ApproverID).Select(x => new Invoice
                {
                    UserIsEditing = false,
                    DoNotPerformKingChecks = true,
                    ID = x.ID,
                    FactuurStatus = x.FactuurStatus,
                    CreditorNumber = x.CreditorNumber,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceTotal = x.InvoiceTotal,
                    KingAdministratieCode = x.KingAdministratieCode,
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    ApprovalStatus = "Afgerond",
                    SendToKing = false,
                    PDFLocation = x.PDFLocation,
                    KingPDFLocation = x.KingPDFLocation,
                    TemporaryPDFLocation = x.TemporaryPDFLocation,
                    isReadyForExport = x.isReadyForExport.GetValueOrDefault()
                })
                .ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetAllProcessedInvoicesByKingConfigID), ex);
            }
            return _list;
        }

        /// <summary>
        /// An instance method, although it reads no instance state, so a caller needs some
        /// WorkflowApproveInvoice object to call it. The comparison DirectDebitInvoice == true maps
        /// a null flag to false. Dates follow the Convert.ToDateTime null rule.
        /// </summary>
        public List<Invoice> GetNotSyncedInvoiceIDsByKingConfigID(long KingConfigID, long SELVINIAAdminID)
        {
            List<Invoice> _list = new List<Invoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetNotSyncedInvoiceIDsByKingConfigID(KingConfigID, SELVINIAAdminID).Select(x => new Invoice
                {
                    ID = x.ID,
                    UserIsEditing = false,
                    DoNotPerformKingChecks = true,
                    CreditorNumber = x.CreditorNumber,
                    CustomerName = x.CustomerName,
                    CurrencyCode = x.CurrencyCode,
                    DAingelezen = x.DAIngelezen,
                    ExternalCustomerID = x.ExternalCustomerID,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    FAingelezen = x.FAIngelezen,
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    InvoiceCostBookingDate = Convert.ToDateTime(x.InvoiceCostBookingDate),
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceTotal = x.InvoiceTotal,
                    InvoiceVATTotal = x.InvoiceVATTotal,
                    JournalRowDescription = x.JournalRowDescription,
                    KingPDFLocation = x.KingPDFLocation,
                    KingVATCode = x.KingVATCode,
                    LedgerNumber = x.LedgerNumber,
                    PaymentDescription = x.PaymentDescription,
                    PDFLocation = x.PDFLocation,
                    ProcessorQuestion = x.ProcessorQuestion,
                    DirectDebitInvoice = x.DirectDebitInvoice == true
                })
                .ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetNotSyncedInvoiceIDsByKingConfigID), ex);
            }
            return _list;
        }

        /// <summary>
        /// Maps approval rows with the same fields as the single-row reader, without approver name
        /// or e-mail. As with the other readers, an exception yields an empty list,
        /// indistinguishable from a result with no rows.
        /// </summary>
        public List<WorkflowApproveInvoice> GetNotFinishedConfirmedForPortalByKingConfigID(int KingConfigID)
        {
            List<WorkflowApproveInvoice> _list = new List<WorkflowApproveInvoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetNotFinishedConfirmedForPortalByKingConfigID(KingConfigID).Select(x => new WorkflowApproveInvoice
                {
                    ID = x.ID,
                    AddedDate = x.AddedDate,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    ApproverID = x.ApproverID,
                    Comments = x.Comments,
                    InvoiceID = x.InvoiceID,
                    LastUpdated = x.LastUpdated,
                    ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                    PortalApprovalGUID = x.PortalApprovalGUID,
                    UploadedToPortal = !string.IsNullOrWhiteSpace(x.ApproveInvoiceGUID),
                    ApproveOrder = x.ApproveOrder,
                    DoNotBlockInvoice = x.DoNotBlockInvoice,
                    MatchingRules = x.MatchingRules,
                    MinimumApprovers = x.MinimumApprovers,
                    InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                    InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                    SentDeletedToPortal = x.SentDeletedToPortal,
                    SentFinishedToPortal = x.SentFinishedToPortal,
                    ApproverGroup = x.ApproverGroup,
                    ApproverGroupOrder = x.ApproverGroupOrder,
                    Archived = x.Archived,
                    LockForwarding = x.LockForwarding,
                    SyncToPortal = x.SyncToPortal,
                    CreatedByApproverID = x.CreatedByApproverID,
                    CreatedByApproverComment = x.CreatedByApproverComment,
                    ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                    ForwardToApproverID = x.ForwardToApproverID,
                    TemporaryPDFLocation = x.TemporaryPDFLocation
                }).ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetNotFinishedConfirmedForPortalByKingConfigID), ex);
            }

            return _list;
        }

        /// <summary>
        /// Counterpart of the method above using the data layer's deleted query. The mapping,
        /// instance-method form and error handling are identical.
        /// </summary>
        public List<WorkflowApproveInvoice> GetNotDeletedConfirmedForPortalByKingConfigID(int KingConfigID)
        {
            List<WorkflowApproveInvoice> _list = new List<WorkflowApproveInvoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetNotDeletedConfirmedForPortalByKingConfigID(KingConfigID).Select(x => new WorkflowApproveInvoice
                {
                    ID = x.ID,
                    AddedDate = x.AddedDate,
                    ApprovalStatus = x.ApprovalStatus,
                    ApproveBeforeDate = x.ApproveBeforeDate,
                    ApproverID = x.ApproverID,
                    Comments = x.Comments,
                    InvoiceID = x.InvoiceID,
                    LastUpdated = x.LastUpdated,
                    ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                    PortalApprovalGUID = x.PortalApprovalGUID,
                    UploadedToPortal = !string.IsNullOrWhiteSpace(x.ApproveInvoiceGUID),
                    ApproveOrder = x.ApproveOrder,
                    DoNotBlockInvoice = x.DoNotBlockInvoice,
                    MatchingRules = x.MatchingRules,
                    MinimumApprovers = x.MinimumApprovers,
                    InvoicePortalAddedDate = x.InvoicePortalAddedDate,
                    InvoicePortalLastUpdated = x.InvoicePortalLastUpdated,
                    SentDeletedToPortal = x.SentDeletedToPortal,
                    SentFinishedToPortal = x.SentFinishedToPortal,
                    ApproverGroup = x.ApproverGroup,
                    ApproverGroupOrder = x.ApproverGroupOrder,
                    Archived = x.Archived,
                    LockForwarding = x.LockForwarding,
                    SyncToPortal = x.SyncToPortal,
                    CreatedByApproverID = x.CreatedByApproverID,
                    CreatedByApproverComment = x.CreatedByApproverComment,
                    ApproverCommentForNextApprover = x.ApproverCommentForNextApprover,
                    ForwardToApproverID = x.ForwardToApproverID,
                    TemporaryPDFLocation = x.TemporaryPDFLocation
                }).ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetNotDeletedConfirmedForPortalByKingConfigID), ex);
            }

            return _list;
        }


        /// <summary>
        /// Only ApproveInvoiceGUID and InvoiceID are filled; every other property keeps its
        /// default. UploadedToPortal stays false even when a GUID is present, because this mapping
        /// does not derive it.
        /// </summary>
        public List<WorkflowApproveInvoice> GetUpdatedInvoiceIDsByKingConfigID(int KingConfigID)
        {
            List<WorkflowApproveInvoice> _list = new List<WorkflowApproveInvoice>();

            try
            {
                _list = SELVINIA.DAL.WorkflowApproveInvoiceDAL.GetUpdatedInvoiceIDsByKingConfigID(KingConfigID).Select(x => new WorkflowApproveInvoice
                {
                    ApproveInvoiceGUID = x.ApproveInvoiceGUID,
                    InvoiceID = x.InvoiceID
                })
                .ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error(nameof(GetUpdatedInvoiceIDsByKingConfigID), ex);
            }
            return _list;
        }
        #endregion

        #region Save
        /// <summary>
        /// Copies the model into a new WorkflowApproveInvoiceDAL and returns whatever the data
        /// layer's SaveApproveInvoice returns. A null argument returns 0 without touching the data
        /// layer. Only the fields listed below are sent. Approver name, e-mail and GUID,
        /// UploadedToPortal, the Original values and the edit flags stay on the model.
        /// </summary>
        public static long SaveApproveInvoice(WorkflowApproveInvoice newapproveinvoice, DateTime LastUpdated)
        {
            WorkflowApproveInvoiceDAL _invoice = new WorkflowApproveInvoiceDAL();
            if (newapproveinvoice != null)
            {
                _invoice.ID = newapproveinvoice.ID;
                _invoice.AddedDate = newapproveinvoice.AddedDate;
                _invoice.ApprovalStatus = newapproveinvoice.ApprovalStatus;
                _invoice.ApproveBeforeDate = newapproveinvoice.ApproveBeforeDate;
                _invoice.ApproverID = newapproveinvoice.ApproverID;
                // Comments is the only value passed through Left(4000) before it reaches the data
                // layer; every other string is copied as it is.
                _invoice.Comments = newapproveinvoice.Comments.Left(4000);
                _invoice.InvoiceID = newapproveinvoice.InvoiceID;
                // The timestamp comes from the argument, not from the model's LastUpdated, so the
                // caller decides the stored time.
                _invoice.LastUpdated = LastUpdated;
                _invoice.ApproveInvoiceGUID = newapproveinvoice.ApproveInvoiceGUID;
                _invoice.PortalApprovalGUID = newapproveinvoice.PortalApprovalGUID;
                _invoice.ApproveOrder = newapproveinvoice.ApproveOrder;
                _invoice.DoNotBlockInvoice = newapproveinvoice.DoNotBlockInvoice;
                _invoice.MatchingRules = newapproveinvoice.MatchingRules;
                _invoice.MinimumApprovers = newapproveinvoice.MinimumApprovers;
                _invoice.InvoicePortalAddedDate = newapproveinvoice.InvoicePortalAddedDate;
                _invoice.InvoicePortalLastUpdated = newapproveinvoice.InvoicePortalLastUpdated;
                _invoice.SentDeletedToPortal = newapproveinvoice.SentDeletedToPortal;
                _invoice.SentFinishedToPortal = newapproveinvoice.SentFinishedToPortal;
                _invoice.ApproverGroup = newapproveinvoice.ApproverGroup;
                _invoice.ApproverGroupOrder = newapproveinvoice.ApproverGroupOrder;
                _invoice.Archived = newapproveinvoice.Archived;
                _invoice.LockForwarding = newapproveinvoice.LockForwarding;
                _invoice.SyncToPortal = newapproveinvoice.SyncToPortal;
                _invoice.CreatedByApproverID = newapproveinvoice.CreatedByApproverID;
                _invoice.CreatedByApproverComment = newapproveinvoice.CreatedByApproverComment;
                _invoice.ApproverCommentForNextApprover = newapproveinvoice.ApproverCommentForNextApprover;
                _invoice.ForwardToApproverID = newapproveinvoice.ForwardToApproverID;
                _invoice.TemporaryPDFLocation = newapproveinvoice.TemporaryPDFLocation;

                // No try/catch surrounds the save, so a data layer failure reaches the caller
                // rather than being logged here as the readers do.
                return SELVINIA.DAL.WorkflowApproveInvoiceDAL.SaveApproveInvoice(_invoice);
            }
            else
                return 0;
        }

        /// <summary>
        /// Same field copy as SaveApproveInvoice, with the same Left(4000) on Comments and the same
        /// LastUpdated rule, sent to the data layer's update. With a null argument nothing is sent,
        /// and the ID of the unfilled data object is returned.
        /// </summary>
        public static long UpdateApproveInvoice(WorkflowApproveInvoice changeapproveinvoice, DateTime LastUpDated)
        {
            WorkflowApproveInvoiceDAL _invoice = new WorkflowApproveInvoiceDAL();
            if (changeapproveinvoice != null)
            {
                _invoice.ID = changeapproveinvoice.ID;
                _invoice.AddedDate = changeapproveinvoice.AddedDate;
                _invoice.ApprovalStatus = changeapproveinvoice.ApprovalStatus;
                _invoice.ApproveBeforeDate = changeapproveinvoice.ApproveBeforeDate;
                _invoice.ApproverID = changeapproveinvoice.ApproverID;
                _invoice.Comments = changeapproveinvoice.Comments.Left(4000);
                _invoice.InvoiceID = changeapproveinvoice.InvoiceID;
                _invoice.LastUpdated = LastUpDated;
                _invoice.ApproveInvoiceGUID = changeapproveinvoice.ApproveInvoiceGUID;
                _invoice.PortalApprovalGUID = changeapproveinvoice.PortalApprovalGUID;
                _invoice.ApproveOrder = changeapproveinvoice.ApproveOrder;
                _invoice.DoNotBlockInvoice = changeapproveinvoice.DoNotBlockInvoice;
                _invoice.MatchingRules = changeapproveinvoice.MatchingRules;
                _invoice.MinimumApprovers = changeapproveinvoice.MinimumApprovers;
                _invoice.InvoicePortalAddedDate = changeapproveinvoice.InvoicePortalAddedDate;
                _invoice.InvoicePortalLastUpdated = changeapproveinvoice.InvoicePortalLastUpdated;
                _invoice.SentDeletedToPortal = changeapproveinvoice.SentDeletedToPortal;
                _invoice.SentFinishedToPortal = changeapproveinvoice.SentFinishedToPortal;
                _invoice.ApproverGroup = changeapproveinvoice.ApproverGroup;
                _invoice.ApproverGroupOrder = changeapproveinvoice.ApproverGroupOrder;
                _invoice.Archived = changeapproveinvoice.Archived;
                _invoice.LockForwarding = changeapproveinvoice.LockForwarding;
                _invoice.SyncToPortal = changeapproveinvoice.SyncToPortal;
                _invoice.CreatedByApproverID = changeapproveinvoice.CreatedByApproverID;
                _invoice.CreatedByApproverComment = changeapproveinvoice.CreatedByApproverComment;
                _invoice.ApproverCommentForNextApprover = changeapproveinvoice.ApproverCommentForNextApprover;
                _invoice.ForwardToApproverID = changeapproveinvoice.ForwardToApproverID;
                _invoice.TemporaryPDFLocation = changeapproveinvoice.TemporaryPDFLocation;

                // The update runs as a bare statement without try/catch. Its failure surfaces only
                // as an exception, and the method returns the ID copied from the model, not
                // anything the update reports.
                WorkflowApproveInvoiceDAL.UpdateApproveInvoice(_invoice);
            }
            return _invoice.ID;
        }
        #endregion

        #region Interface

        /// <summary>
        /// MemberwiseClone copies every field without running any setter. The copy keeps the
        /// Original values, the edit flags and UserChangedAssignedApprover exactly as they are, and
        /// no change notification fires while it is made.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }
        #endregion
        #endregion
    }

}
