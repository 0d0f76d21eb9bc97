#pragma warning disable 1591

namespace SQLCe
{
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Collections.Generic;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.DatabaseAttribute(Name="C:\\Users\\Sam Doe\\AppData\\Local\\Temp\\Factuur2King.sdf")]
	public partial class Factuur2King_SUDataContext : System.Data.Linq.DataContext
	{
		
		/// <summary>
		/// One AttributeMappingSource is shared by every context built through the first two
		/// constructors, so the mapping read from this file's attributes is not rebuilt per
		/// context. The other two constructors take a caller's mapping source, whose parameter
		/// shadows this field by name.
		/// </summary>
		private static System.Data.Linq.Mapping.MappingSource mappingSource = new AttributeMappingSource();
		
    #region Extensibility Method Definitions
    /// <summary>
    /// Called at the end of every constructor; as a partial method with no body here, the call is
    /// removed unless another part of this class supplies one.
    /// </summary>
    partial void OnCreated();
    /// <summary>
    /// Declared without bodies and never called in this file, so they cost nothing unless another
    /// part of the partial class implements and calls them.
    /// </summary>
    partial void Inserting(ApproveInvoices instance);
    partial void Updating(ApproveInvoices instance);
    partial void Deleting(ApproveInvoices instance);
    partial void Inserting(ApproverGroupMatch instance);
    partial void Updating(ApproverGroupMatch instance);
    partial void Deleting(ApproverGroupMatch instance);
    partial void Inserting(ApproverGroups instance);
    partial void Updating(ApproverGroups instance);
    partial void Deleting(ApproverGroups instance);
    partial void Inserting(ApproverRuleMatch instance);
    partial void Updating(ApproverRuleMatch instance);
    partial void Deleting(ApproverRuleMatch instance);
    partial void Inserting(Approvers instance);
    partial void Updating(Approvers instance);
    partial void Deleting(Approvers instance);
    partial void Inserting(BatchScannedInvoices instance);
    partial void Updating(BatchScannedInvoices instance);
    partial void Deleting(BatchScannedInvoices instance);
    partial void Inserting(Keyword instance);
    partial void Updating(Keyword instance);
    partial void Deleting(Keyword instance);
    partial void Inserting(KingConfig instance);
    partial void Updating(KingConfig instance);
    partial void Deleting(KingConfig instance);
    partial void Inserting(ProcessedWarehouseReceipts instance);
    partial void Updating(ProcessedWarehouseReceipts instance);
    partial void Deleting(ProcessedWarehouseReceipts instance);
    partial void Inserting(ScanDataRedirect instance);
    partial void Updating(ScanDataRedirect instance);
    partial void Deleting(ScanDataRedirect instance);
    partial void Inserting(SplitInvoiceTotals instance);
    partial void Updating(SplitInvoiceTotals instance);
    partial void Deleting(SplitInvoiceTotals instance);
    partial void Inserting(SplitRowConfig instance);
    partial void Updating(SplitRowConfig instance);
    partial void Deleting(SplitRowConfig instance);
    partial void Inserting(UserAccess instance);
    partial void Updating(UserAccess instance);
    partial void Deleting(UserAccess instance);
    partial void Inserting(Users instance);
    partial void Updating(Users instance);
    partial void Deleting(Users instance);
    partial void Inserting(WorkflowRules instance);
    partial void Updating(WorkflowRules instance);
    partial void Deleting(WorkflowRules instance);
    #endregion
		
		/// <summary>
		/// DataContext accepts either a connection string or a database file path here, paired with
		/// the shared mapping source.
		/// </summary>
		public Factuur2King_SUDataContext(string connection) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		/// <summary>
		/// Uses a connection the caller has already created, with the shared mapping source.
		/// </summary>
		public Factuur2King_SUDataContext(System.Data.IDbConnection connection) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		/// <summary>
		/// The parameter hides the static mappingSource field, so the caller's mapping is the one
		/// passed to the base.
		/// </summary>
		public Factuur2King_SUDataContext(string connection, System.Data.Linq.Mapping.MappingSource mappingSource) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		public Factuur2King_SUDataContext(System.Data.IDbConnection connection, System.Data.Linq.Mapping.MappingSource mappingSource) : 
				base(connection, mappingSource)
		{
			OnCreated();
		}
		
		/// <summary>
		/// Each property returns the context's Table for one entity type. A query written against
		/// it is sent to the database only when enumerated, and inserts or deletes through it take
		/// effect on SubmitChanges.
		/// </summary>
		public System.Data.Linq.Table<ApproveInvoices> ApproveInvoices
		{
			get
			{
				return this.GetTable<ApproveInvoices>();
			}
		}
		
		public System.Data.Linq.Table<ApproverGroupMatch> ApproverGroupMatch
		{
			get
			{
				return this.GetTable<ApproverGroupMatch>();
			}
		}
		
		public System.Data.Linq.Table<ApproverGroups> ApproverGroups
		{
			get
			{
				return this.GetTable<ApproverGroups>();
			}
		}
		
		public System.Data.Linq.Table<ApproverRuleMatch> ApproverRuleMatch
		{
			get
			{
				return this.GetTable<ApproverRuleMatch>();
			}
		}
		
		public System.Data.Linq.Table<Approvers> Approvers
		{
			get
			{
				return this.GetTable<Approvers>();
			}
		}
		
		public System.Data.Linq.Table<BatchScannedInvoices> BatchScannedInvoices
		{
			get
			{
				return this.GetTable<BatchScannedInvoices>();
			}
		}
		
		public System.Data.Linq.Table<Keyword> Keyword
		{
			get
			{
				return this.GetTable<Keyword>();
			}
		}
		
		public System.Data.Linq.Table<KingConfig> KingConfig
		{
			get
			{
				return this.GetTable<KingConfig>();
			}
		}
		
		public System.Data.Linq.Table<ProcessedWarehouseReceipts> ProcessedWarehouseReceipts
		{
			get
			{
				return this.GetTable<ProcessedWarehouseReceipts>();
			}
		}
		
		public System.Data.Linq.Table<ScanDataRedirect> ScanDataRedirect
		{
			get
			{
				return this.GetTable<ScanDataRedirect>();
			}
		}
		
		public System.Data.Linq.Table<SplitInvoiceTotals> SplitInvoiceTotals
		{
			get
			{
				return this.GetTable<SplitInvoiceTotals>();
			}
		}
		
		public System.Data.Linq.Table<SplitRowConfig> SplitRowConfig
		{
			get
			{
				return this.GetTable<SplitRowConfig>();
			}
		}
		
		public System.Data.Linq.Table<UserAccess> UserAccess
		{
			get
			{
				return this.GetTable<UserAccess>();
			}
		}
		
		public System.Data.Linq.Table<Users> Users
		{
			get
			{
				return this.GetTable<Users>();
			}
		}
		
		public System.Data.Linq.Table<WorkflowRules> WorkflowRules
		{
			get
			{
				return this.GetTable<WorkflowRules>();
			}
		}
	}
	
	[global::System.Data.Linq.Mapping.TableAttribute()]
	public partial class ApproveInvoices : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		/// <summary>
		/// A single shared, empty-named PropertyChangingEventArgs serves every changing
		/// notification, because SendPropertyChanging does not name the property; this avoids an
		/// allocation on each set.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		/// <summary>
		/// Backing fields hold the column values; setters write to them only after the changing
		/// notification, so listeners see the old value first.
		/// </summary>
		private long _ID;
		
		private string _ApproveInvoiceGUID;
		
		/// <summary>
		/// Foreign key to the batch scanned invoice. The BatchScannedInvoices setter also writes it
		/// directly, bypassing the InvoiceID setter and its guard.
		/// </summary>
		private long _InvoiceID;
		
		private long _ApproverID;
		
		private int _ApprovalStatus;

		private System.DateTime _ApproveBeforeDate;
		
		private string _Comments;
		
		private System.DateTime _AddedDate;
		
		private System.DateTime _LastUpdated;
		
		/// <summary>
		/// Nullable fields correspond to columns declared without NOT NULL, so a null here is
		/// stored as database NULL.
		/// </summary>
		private System.Nullable<int> _ApproveOrder;
		
		private System.Nullable<bool> _DoNotBlockInvoice;
		
		private System.Nullable<int> _MatchingRules;
		
		private System.Nullable<int> _MinimumApprovers;
		
		private System.Nullable<System.DateTime> _InvoicePortalAddedDate;
		
		private System.Nullable<System.DateTime> _InvoicePortalLastUpdated;
		
		private System.Nullable<bool> _SentDeletedToPortal;
		
		private System.Nullable<bool> _SentFinishedToPortal;
		
		private System.Nullable<int> _ApproverGroup;
		
		private System.Nullable<int> _ApproverGroupOrder;
		
		private System.Nullable<long> _ForwardToApproverID;
		
		private System.Nullable<long> _CreateByApproverID;
		
		private string _CreatedByApproverComment;
		
		private System.Nullable<bool> _Archived;
		
		private string _ApproverCommentForNextApprover;
		
		private System.Nullable<bool> _LockForwarding;
		
		private string _PortalApprovalGUID;
		
		private System.Nullable<bool> _SyncToPortal;
		
		private string _TemporaryPDFLocation;

		/// <summary>
		/// Each EntityRef points to a parent row. Its HasLoadedOrAssignedValue stays false until
		/// the entity is loaded or assigned, and that flag decides whether the key setters may run.
		/// </summary>
		private EntityRef<Approvers> _Approvers;
		
		private EntityRef<BatchScannedInvoices> _BatchScannedInvoices;

    #region Extensibility Method Definitions
    /// <summary>
    /// Each OnXChanging hook receives the new value before assignment and each OnXChanged hook runs
    /// after it; both are partial and vanish unless implemented elsewhere.
    /// </summary>
    partial void OnCreated();
    partial void OnIDChanging(long value);
    partial void OnIDChanged();
    partial void OnApproveInvoiceGUIDChanging(string value);
    partial void OnApproveInvoiceGUIDChanged();
    partial void OnInvoiceIDChanging(long value);
    partial void OnInvoiceIDChanged();
    partial void OnApproverIDChanging(long value);
    partial void OnApproverIDChanged();
    partial void OnApprovalStatusChanging(int value);
    partial void OnApprovalStatusChanged();
    partial void OnApproveBeforeDateChanging(System.DateTime value);
    partial void OnApproveBeforeDateChanged();
    partial void OnCommentsChanging(string value);
    partial void OnCommentsChanged();
    partial void OnAddedDateChanging(System.DateTime value);
    partial void OnAddedDateChanged();
    partial void OnLastUpdatedChanging(System.DateTime value);
    partial void OnLastUpdatedChanged();
    partial void OnApproveOrderChanging(System.Nullable<int> value);
    partial void OnApproveOrderChanged();
    partial void OnDoNotBlockInvoiceChanging(System.Nullable<bool> value);
    partial void OnDoNotBlockInvoiceChanged();
    partial void OnMatchingRulesChanging(System.Nullable<int> value);
    partial void OnMatchingRulesChanged();
    partial void OnMinimumApproversChanging(System.Nullable<int> value);
    partial void OnMinimumApproversChanged();
    partial void OnInvoicePortalAddedDateChanging(System.Nullable<System.DateTime> value);
    partial void OnInvoicePortalAddedDateChanged();
    partial void OnInvoicePortalLastUpdatedChanging(System.Nullable<System.DateTime> value);
    partial void OnInvoicePortalLastUpdatedChanged();
    partial void OnSentDeletedToPortalChanging(System.Nullable<bool> value);
    partial void OnSentDeletedToPortalChanged();
    partial void OnSentFinishedToPortalChanging(System.Nullable<bool> value);
    partial void OnSentFinishedToPortalChanged();
    partial void OnApproverGroupChanging(System.Nullable<int> value);
    partial void OnApproverGroupChanged();
    partial void OnApproverGroupOrderChanging(System.Nullable<int> value);
    partial void OnApproverGroupOrderChanged();
    partial void OnForwardToApproverIDChanging(System.Nullable<long> value);
    partial void OnForwardToApproverIDChanged();
    partial void OnCreateByApproverIDChanging(System.Nullable<long> value);
    partial void OnCreateByApproverIDChanged();
    partial void OnCreatedByApproverCommentChanging(string value);
    partial void OnCreatedByApproverCommentChanged();
    partial void OnArchivedChanging(System.Nullable<bool> value);
    partial void OnArchivedChanged();
    partial void OnApproverCommentForNextApproverChanging(string value);
    partial void OnApproverCommentForNextApproverChanged();
    partial void OnLockForwardingChanging(System.Nullable<bool> value);
    partial void OnLockForwardingChanged();
    partial void OnPortalApprovalGUIDChanging(string value);
    partial void OnPortalApprovalGUIDChanged();
    partial void OnSyncToPortalChanging(System.Nullable<bool> value);
    partial void OnSyncToPortalChanged();
    partial void OnTemporaryPDFLocationChanging(string value);
    partial void OnTemporaryPDFLocationChanged();
    #endregion

        /// <summary>
        /// Resets both references to their empty, unloaded state before the OnCreated hook runs, so
        /// any hook body sees no parent loaded.
        /// </summary>
        public ApproveInvoices()
		{
			this._Approvers = default(EntityRef<Approvers>);
			this._BatchScannedInvoices = default(EntityRef<BatchScannedInvoices>);
			OnCreated();
		}
		
		/// <summary>
		/// IsDbGenerated with AutoSync.OnInsert means the database produces the identity on insert,
		/// and it is copied back into _ID after SubmitChanges. A value set here before the insert
		/// is not used for the new row.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="BigInt NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
		public long ID
		{
			get
			{
				return this._ID;
			}
			set
			{
				// The equality check turns a set with the same value into a no-op: no hooks run
				// and no notifications are raised.
				if ((this._ID != value))
				{
					// The Changing hook and SendPropertyChanging run before the field changes,
					// which lets a change tracker capture the original state. SendPropertyChanged
					// and the Changed hook follow the assignment.
					this.OnIDChanging(value);
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
					this.OnIDChanged();
				}
			}
		}
		
		/// <summary>
		/// The NVarChar(50) size is not checked by the setter, which stores a string of any length.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveInvoiceGUID", DbType="NVarChar(50)")]
		public string ApproveInvoiceGUID
		{
			get
			{
				return this._ApproveInvoiceGUID;
			}
			set
			{
				if ((this._ApproveInvoiceGUID != value))
				{
					this.OnApproveInvoiceGUIDChanging(value);
					this.SendPropertyChanging();
					this._ApproveInvoiceGUID = value;
					this.SendPropertyChanged("ApproveInvoiceGUID");
					this.OnApproveInvoiceGUIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceID", DbType="BigInt NOT NULL")]
		public long InvoiceID
		{
			get
			{
				return this._InvoiceID;
			}
			set
			{
				if ((this._InvoiceID != value))
				{
					// Once the BatchScannedInvoices reference is loaded or assigned, changing the
					// key directly would let key and reference disagree, so it throws; change the
					// reference instead. Example: after reading BatchScannedInvoices on a loaded
					// row, setting InvoiceID from 7 to 8 throws. Setting it to 7 again fails the
					// inequality check above and does nothing.
					if (this._BatchScannedInvoices.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.OnInvoiceIDChanging(value);
					this.SendPropertyChanging();
					this._InvoiceID = value;
					this.SendPropertyChanged("InvoiceID");
					this.OnInvoiceIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverID", DbType="BigInt NOT NULL")]
		public long ApproverID
		{
			get
			{
				return this._ApproverID;
			}
			set
			{
				if ((this._ApproverID != value))
				{
					// Same guard for the Approvers reference: assign Approvers to move the row to
					// another approver.
					if (this._Approvers.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.OnApproverIDChanging(value);
					this.SendPropertyChanging();
					this._ApproverID = value;
					this.SendPropertyChanged("ApproverID");
					this.OnApproverIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApprovalStatus", DbType="Int NOT NULL")]
		public int ApprovalStatus
		{
			get
			{
				return this._ApprovalStatus;
			}
			set
			{
				if ((this._ApprovalStatus != value))
				{
					this.OnApprovalStatusChanging(value);
					this.SendPropertyChanging();
					this._ApprovalStatus = value;
					this.SendPropertyChanged("ApprovalStatus");
					this.OnApprovalStatusChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveBeforeDate", DbType="DateTime NOT NULL")]
		public System.DateTime ApproveBeforeDate
		{
			get
			{
				return this._ApproveBeforeDate;
			}
			set
			{
				// DateTime equality compares ticks only, so two values for the same instant with
				// different Kind count as equal and raise no events.
				if ((this._ApproveBeforeDate != value))
				{
					this.OnApproveBeforeDateChanging(value);
					this.SendPropertyChanging();
					this._ApproveBeforeDate = value;
					this.SendPropertyChanged("ApproveBeforeDate");
					this.OnApproveBeforeDateChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Comments", DbType="NVarChar(4000)")]
		public string Comments
		{
			get
			{
				return this._Comments;
			}
			set
			{
				if ((this._Comments != value))
				{
					this.OnCommentsChanging(value);
					this.SendPropertyChanging();
					this._Comments = value;
					this.SendPropertyChanged("Comments");
					this.OnCommentsChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AddedDate", DbType="DateTime NOT NULL")]
		public System.DateTime AddedDate
		{
			get
			{
				return this._AddedDate;
			}
			set
			{
				if ((this._AddedDate != value))
				{
					this.OnAddedDateChanging(value);
					this.SendPropertyChanging();
					this._AddedDate = value;
					this.SendPropertyChanged("AddedDate");
					this.OnAddedDateChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastUpdated", DbType="DateTime NOT NULL")]
		public System.DateTime LastUpdated
		{
			get
			{
				return this._LastUpdated;
			}
			set
			{
				if ((this._LastUpdated != value))
				{
					this.OnLastUpdatedChanging(value);
					this.SendPropertyChanging();
					this._LastUpdated = value;
					this.SendPropertyChanged("LastUpdated");
					this.OnLastUpdatedChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveOrder", DbType="Int")]
		public System.Nullable<int> ApproveOrder
		{
			get
			{
				return this._ApproveOrder;
			}
			set
			{
				// Nullable comparison treats null and 0 as different. Setting ApproveOrder from
				// null to 0 raises the events, while null to null does nothing.
				if ((this._ApproveOrder != value))
				{
					this.OnApproveOrderChanging(value);
					this.SendPropertyChanging();
					this._ApproveOrder = value;
					this.SendPropertyChanged("ApproveOrder");
					this.OnApproveOrderChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DoNotBlockInvoice", DbType="Bit")]
		public System.Nullable<bool> DoNotBlockInvoice
		{
			get
			{
				return this._DoNotBlockInvoice;
			}
			set
			{
				if ((this._DoNotBlockInvoice != value))
				{
					this.OnDoNotBlockInvoiceChanging(value);
					this.SendPropertyChanging();
					this._DoNotBlockInvoice = value;
					this.SendPropertyChanged("DoNotBlockInvoice");
					this.OnDoNotBlockInvoiceChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MatchingRules", DbType="Int")]
		public System.Nullable<int> MatchingRules
		{
			get
			{
				return this._MatchingRules;
			}
			set
			{
				if ((this._MatchingRules != value))
				{
					this.OnMatchingRulesChanging(value);
					this.SendPropertyChanging();
					this._MatchingRules = value;
					this.SendPropertyChanged("MatchingRules");
					this.OnMatchingRulesChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MinimumApprovers", DbType="Int")]
		public System.Nullable<int> MinimumApprovers
		{
			get
			{
				return this._MinimumApprovers;
			}
			set
			{
				if ((this._MinimumApprovers != value))
				{
					this.OnMinimumApproversChanging(value);
					this.SendPropertyChanging();
					this._MinimumApprovers = value;
					this.SendPropertyChanged("MinimumApprovers");
					this.OnMinimumApproversChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoicePortalAddedDate", DbType="DateTime")]
		public System.Nullable<System.DateTime> InvoicePortalAddedDate
		{
			get
			{
				return this._InvoicePortalAddedDate;
			}
			set
			{
				if ((this._InvoicePortalAddedDate != value))
				{
					this.OnInvoicePortalAddedDateChanging(value);
					this.SendPropertyChanging();
					this._InvoicePortalAddedDate = value;
					this.SendPropertyChanged("InvoicePortalAddedDate");
					this.OnInvoicePortalAddedDateChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoicePortalLastUpdated", DbType="DateTime")]
		public System.Nullable<System.DateTime> InvoicePortalLastUpdated
		{
			get
			{
				return this._InvoicePortalLastUpdated;
			}
			set
			{
				if ((this._InvoicePortalLastUpdated != value))
				{
					this.OnInvoicePortalLastUpdatedChanging(value);
					this.SendPropertyChanging();
					this._InvoicePortalLastUpdated = value;
					this.SendPropertyChanged("InvoicePortalLastUpdated");
					this.OnInvoicePortalLastUpdatedChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SentDeletedToPortal", DbType="Bit")]
		public System.Nullable<bool> SentDeletedToPortal
		{
			get
			{
				return this._SentDeletedToPortal;
			}
			set
			{
				if ((this._SentDeletedToPortal != value))
				{
					this.OnSentDeletedToPortalChanging(value);
					this.SendPropertyChanging();
					this._SentDeletedToPortal = value;
					this.SendPropertyChanged("SentDeletedToPortal");
					this.OnSentDeletedToPortalChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SentFinishedToPortal", DbType="Bit")]
		public System.Nullable<bool> SentFinishedToPortal
		{
			get
			{
				return this._SentFinishedToPortal;
			}
			set
			{
				if ((this._SentFinishedToPortal != value))
				{
					this.OnSentFinishedToPortalChanging(value);
					this.SendPropertyChanging();
					this._SentFinishedToPortal = value;
					this.SendPropertyChanged("SentFinishedToPortal");
					this.OnSentFinishedToPortalChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverGroup", DbType="Int")]
		public System.Nullable<int> ApproverGroup
		{
			get
			{
				return this._ApproverGroup;
			}
			set
			{
				if ((this._ApproverGroup != value))
				{
					this.OnApproverGroupChanging(value);
					this.SendPropertyChanging();
					this._ApproverGroup = value;
					this.SendPropertyChanged("ApproverGroup");
					this.OnApproverGroupChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverGroupOrder", DbType="Int")]
		public System.Nullable<int> ApproverGroupOrder
		{
			get
			{
				return this._ApproverGroupOrder;
			}
			set
			{
				if ((this._ApproverGroupOrder != value))
				{
					this.OnApproverGroupOrderChanging(value);
					this.SendPropertyChanging();
					this._ApproverGroupOrder = value;
					this.SendPropertyChanged("ApproverGroupOrder");
					this.OnApproverGroupOrderChanged();
				}
			}
		}
		
		/// <summary>
		/// Holds an approver ID but, unlike ApproverID, has no association attribute. No guard or
		/// reference keeps it in step with an Approvers row.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ForwardToApproverID", DbType="BigInt")]
		public System.Nullable<long> ForwardToApproverID
		{
			get
			{
				return this._ForwardToApproverID;
			}
			set
			{
				if ((this._ForwardToApproverID != value))
				{
					this.OnForwardToApproverIDChanging(value);
					this.SendPropertyChanging();
					this._ForwardToApproverID = value;
					this.SendPropertyChanged("ForwardToApproverID");
					this.OnForwardToApproverIDChanged();
				}
			}
		}
		
		/// <summary>
		/// Likewise a plain column: nothing here checks it against Approvers.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreateByApproverID", DbType="BigInt")]
		public System.Nullable<long> CreateByApproverID
		{
			get
			{
				return this._CreateByApproverID;
			}
			set
			{
				if ((this._CreateByApproverID != value))
				{
					this.OnCreateByApproverIDChanging(value);
					this.SendPropertyChanging();
					this._CreateByApproverID = value;
					this.SendPropertyChanged("CreateByApproverID");
					this.OnCreateByApproverIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreatedByApproverComment", DbType="NVarChar(4000)")]
		public string CreatedByApproverComment
		{
			get
			{
				return this._CreatedByApproverComment;
			}
			set
			{
				if ((this._CreatedByApproverComment != value))
				{
					this.OnCreatedByApproverCommentChanging(value);
					this.SendPropertyChanging();
					this._CreatedByApproverComment = value;
					this.SendPropertyChanged("CreatedByApproverComment");
					this.OnCreatedByApproverCommentChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Archived", DbType="Bit")]
		public System.Nullable<bool> Archived
		{
			get
			{
				return this._Archived;
			}
			set
			{
				if ((this._Archived != value))
				{
					this.OnArchivedChanging(value);
					this.SendPropertyChanging();
					this._Archived = value;
					this.SendPropertyChanged("Archived");
					this.OnArchivedChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverCommentForNextApprover", DbType="NVarChar(4000)")]
		public string ApproverCommentForNextApprover
		{
			get
			{
				return this._ApproverCommentForNextApprover;
			}
			set
			{
				if ((this._ApproverCommentForNextApprover != value))
				{
					this.OnApproverCommentForNextApproverChanging(value);
					this.SendPropertyChanging();
					this._ApproverCommentForNextApprover = value;
					this.SendPropertyChanged("ApproverCommentForNextApprover");
					this.OnApproverCommentForNextApproverChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LockForwarding", DbType="Bit")]
		public System.Nullable<bool> LockForwarding
		{
			get
			{
				return this._LockForwarding;
			}
			set
			{
				if ((this._LockForwarding != value))
				{
					this.OnLockForwardingChanging(value);
					this.SendPropertyChanging();
					this._LockForwarding = value;
					this.SendPropertyChanged("LockForwarding");
					this.OnLockForwardingChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PortalApprovalGUID", DbType="NVarChar(50)")]
		public string PortalApprovalGUID
		{
			get
			{
				return this._PortalApprovalGUID;
			}
			set
			{
				if ((this._PortalApprovalGUID != value))
				{
					this.OnPortalApprovalGUIDChanging(value);
					this.SendPropertyChanging();
					this._PortalApprovalGUID = value;
					this.SendPropertyChanged("PortalApprovalGUID");
					this.OnPortalApprovalGUIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SyncToPortal", DbType="Bit")]
		public System.Nullable<bool> SyncToPortal
		{
			get
			{
				return this._SyncToPortal;
			}
			set
			{
				if ((this._SyncToPortal != value))
				{
					this.OnSyncToPortalChanging(value);
					this.SendPropertyChanging();
					this._SyncToPortal = value;
					this.SendPropertyChanged("SyncToPortal");
					this.OnSyncToPortalChanged();
				}
			}
		}
		
		/// <summary>
		/// Stored in an NVarChar(200) column; the setter accepts any length.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TemporaryPDFLocation", DbType="NVarChar(200)")]
		public string TemporaryPDFLocation
		{
			get
			{
				return this._TemporaryPDFLocation;
			}
			set
			{
				if ((this._TemporaryPDFLocation != value))
				{
					this.OnTemporaryPDFLocationChanging(value);
					this.SendPropertyChanging();
					this._TemporaryPDFLocation = value;
					this.SendPropertyChanged("TemporaryPDFLocation");
					this.OnTemporaryPDFLocationChanged();
				}
			}
		}
		
		/// <summary>
		/// DeleteOnNull=true means that when this reference is set to null, SubmitChanges deletes
		/// the row.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="FK_ApproveInvoices_ApproverID", Storage="_Approvers", ThisKey="ApproverID", OtherKey="ID", IsForeignKey=true, DeleteOnNull=true)]
		public Approvers Approvers
		{
			get
			{
				return this._Approvers.Entity;
			}
			set
			{
				Approvers previousValue = this._Approvers.Entity;
				// The body runs when the entity changes or the reference is still unloaded, so
				// assigning to an unloaded reference always runs it, even with null.
				if (((previousValue != value) 
							|| (this._Approvers.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						// The reference is cleared before the row leaves the old approver's
						// ApproveInvoices collection. A handler there that sets this property back
						// to null therefore finds no previous value to remove again.
						this._Approvers.Entity = null;
						previousValue.ApproveInvoices.Remove(this);
					}
					this._Approvers.Entity = value;
					if ((value != null))
					{
						// Adds this row to the new approver's collection and copies its ID into
						// the key field directly. This bypasses the ApproverID setter, whose guard
						// would throw now that the reference is assigned, and only the Approvers
						// change is announced. Example: assigning an approver whose ID is 12
						// leaves ApproverID at 12.
						value.ApproveInvoices.Add(this);
						this._ApproverID = value.ID;
					}
					else
					{
						// A null approver leaves the key at 0; with DeleteOnNull the row is then
						// removed on submit.
						this._ApproverID = default(long);
					}
					this.SendPropertyChanged("Approvers");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="FK_ApproveInvoices_InvoiceID", Storage="_BatchScannedInvoices", ThisKey="InvoiceID", OtherKey="ID", IsForeignKey=true, DeleteOnNull=true)]
		public BatchScannedInvoices BatchScannedInvoices
		{
			get
			{
				return this._BatchScannedInvoices.Entity;
			}
			set
			{
				BatchScannedInvoices previousValue = this._BatchScannedInvoices.Entity;
				// Same pattern as Approvers, for the invoice: it unlinks the old parent first,
				// adds this row to the new parent's ApproveInvoices collection, and writes
				// InvoiceID straight from value.ID.
				if (((previousValue != value) 
							|| (this._BatchScannedInvoices.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._BatchScannedInvoices.Entity = null;
						previousValue.ApproveInvoices.Remove(this);
					}
					this._BatchScannedInvoices.Entity = value;
					if ((value != null))
					{
						value.ApproveInvoices.Add(this);
						this._InvoiceID = value.ID;
					}
					else
					{
						// The key becomes 0 when the invoice reference is removed, and
						// DeleteOnNull on this association marks the row for deletion at submit.
						this._InvoiceID = default(long);
					}
					this.SendPropertyChanged("BatchScannedInvoices");
				}
			}
		}
		
		/// <summary>
		/// Raised before each change; LINQ to SQL listens to it to learn which entities have been
		/// modified.
		/// </summary>
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		/// <summary>
		/// Virtual so a subclass can change how notifications are raised; it does nothing when no
		/// handler is attached.
		/// </summary>
		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				// Every changing notification carries the shared empty-named args, so a listener
				// cannot tell which property is about to change.
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		protected virtual void SendPropertyChanged(string propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				// Unlike the changing event, each changed event names its property, including
				// "Approvers" and "BatchScannedInvoices". Key fields written through those
				// references raise no "ApproverID" or "InvoiceID" event.
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
#pragma warning restore 1591
