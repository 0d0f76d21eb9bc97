/*
 * Maps one row of the ApproveInvoices table to a LINQ to SQL entity that reports its own changes.
 * Every scalar setter compares the new value with its backing field and, only when they differ,
 * raises PropertyChanging, stores the value, then raises PropertyChanged with the property's name.
 * Two foreign keys, ApproverID and InvoiceID, are paired with EntityRef references to Approver and
 * BatchScannedInvoice. The reference setters keep key, reference and the parent's ApproveInvoices
 * collection in step. The key setters refuse a new value once the matching reference holds an
 * entity.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel; 
using System.Data.Linq;
using System.Data.Linq.Mapping;
using System.Linq.Expressions;

namespace SQL
{
    /// <summary>
    /// The Table attribute binds instances to ApproveInvoices. Storage on each Column and
    /// Association attribute names the private field that LINQ to SQL reads and writes directly, so
    /// rows loaded from the database fill the fields without running these setters or raising their
    /// events.
    /// </summary>
    [global::System.Data.Linq.Mapping.TableAttribute(Name="ApproveInvoices")]
    public class ApproveInvoice : INotifyPropertyChanging, INotifyPropertyChanged
    {
        /// <summary>
        /// One shared args object with an empty property name serves every PropertyChanging event.
        /// The "changing" notification therefore never says which property is about to change, and
        /// no allocation is made per assignment.
        /// </summary>
        private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);

        private long _ID;
        private string _ApproveInvoiceGUID;
        
        /// <summary>
        /// Key of the related BatchScannedInvoice row, matched against its ID by the association
        /// further down. The BatchScannedInvoice setter writes this field directly rather than
        /// through InvoiceID.
        /// </summary>
        private long _InvoiceID;
        
        /// <summary>
        /// Key of the related Approver row, matched against Approver.ID. The Approver setter writes
        /// this field directly, bypassing the guard in ApproverID.
        /// </summary>
        private long _ApproverID;
        
        private int _ApprovalStatus;
        
        /// <summary>
        /// This and the other non-nullable DateTime fields start at default(DateTime), year 1, and
        /// map to NOT NULL columns. They need a real value before insert, because SQL Server's
        /// DateTime type starts at 1753.
        /// </summary>
        private System.DateTime _ApproveBeforeDate;

        private string _Comments;
        
        private System.DateTime _AddedDate;
        
        private System.DateTime _LastUpdated;
        
        /// <summary>
        /// Nullable fields map to nullable columns, so null stays distinct from 0 or false in the
        /// stored row.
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
        /// HasLoadedOrAssignedValue on this EntityRef decides whether ApproverID may still be set
        /// on its own; the second EntityRef does the same for InvoiceID.
        /// </summary>
        private EntityRef<Approver> _Approver;
        private EntityRef<BatchScannedInvoice> _BatchScannedInvoice;
        /// <summary>
        /// Both references start as default EntityRef values that hold no entity and report no
        /// loaded or assigned value. Until a reference is assigned or loaded, ApproverID and
        /// InvoiceID can be set directly.
        /// </summary>
        public ApproveInvoice()
        {
            this._Approver = default(EntityRef<Approver>);
			this._BatchScannedInvoice = default(EntityRef<BatchScannedInvoice>);

        }
        
        /// <summary>
        /// IsDbGenerated keeps LINQ to SQL from sending an ID on insert. AutoSync.OnInsert copies
        /// the identity the database produced back into _ID after SubmitChanges, through Storage
        /// and not through this setter.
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
                // The equality test keeps repeated assignments silent: setting 5 when _ID is
                // already 5 raises neither event.
                if ((this._ID != value))
                {
                    // PropertyChanging fires while the field still holds the old value, so a
                    // listener can copy the original before it is overwritten. Moving this call
                    // below the store would hand listeners the new value instead.
                    this.SendPropertyChanging();
                    this._ID = value;
                    this.SendPropertyChanged("ID");
                }
            }
        }
        
        [global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveInvoiceGUID", DbType="NVarChar(50)")]
        public string ApproveInvoiceGUID
        {
            get
            {
                return this._ApproveInvoiceGUID;
            }
            set
            {
                // String != compares contents, so assigning an equal string held in another
                // instance raises nothing. Null and "" are different values, so going from null to
                // "" raises both events.
                if ((this._ApproveInvoiceGUID != value))
                {
                    this.SendPropertyChanging();
                    this._ApproveInvoiceGUID = value;
                    this.SendPropertyChanged("ApproveInvoiceGUID");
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
                    // Once a BatchScannedInvoice has been assigned or loaded, changing only the
                    // key would leave the key and the reference naming different rows, so the
                    // setter throws ForeignKeyReferenceAlreadyHasValueException. Change the
                    // BatchScannedInvoice property instead, which rewrites _InvoiceID itself.
                    // Because this check sits inside the inequality test, reassigning the current
                    // key still succeeds.
                    if (this._BatchScannedInvoice.HasLoadedOrAssignedValue)
                    {
                        throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
                    }
                    this.SendPropertyChanging();
                    this._InvoiceID = value;
                    this.SendPropertyChanged("InvoiceID");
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
					// The same guard protects ApproverID against the Approver reference: while
					// _Approver holds a loaded or assigned value, set Approver rather than this
					// key.
					if (this._Approver.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
                    this.SendPropertyChanging();
                    this._ApproverID = value;
                    this.SendPropertyChanged("ApproverID");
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
                    this.SendPropertyChanging();
                    this._ApprovalStatus = value;
                    this.SendPropertyChanged("ApprovalStatus");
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
                // DateTime != compares ticks and ignores Kind. A UTC value and a local value with
                // the same tick count are equal here and raise no events.
                if ((this._ApproveBeforeDate != value))
                {
                    this.SendPropertyChanging();
                    this._ApproveBeforeDate = value;
                    this.SendPropertyChanged("ApproveBeforeDate");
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
                // The column is NVarChar(4000); the setter does not check the length, so a longer
                // string is only met by the database on submit.
                if ((this._Comments != value))
                {
                    this.SendPropertyChanging();
                    this._Comments = value;
                    this.SendPropertyChanged("Comments");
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
                    this.SendPropertyChanging();
                    this._AddedDate = value;
                    this.SendPropertyChanged("AddedDate");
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
                    this.SendPropertyChanging();
                    this._LastUpdated = value;
                    this.SendPropertyChanged("LastUpdated");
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
                // Nullable<int> != is lifted. Two nulls count as equal, while null against any
                // number, including 0, counts as different. So null to 0 raises both events, and
                // null to null raises none.
                if ((this._ApproveOrder != value))
                {
                    this.SendPropertyChanging();
                    this._ApproveOrder = value;
                    this.SendPropertyChanged("ApproveOrder");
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
                // For Nullable<bool>, null, false and true are three distinct values. Going from
                // null to false raises both events.
                if ((this._DoNotBlockInvoice != value))
                {
                    this.SendPropertyChanging();
                    this._DoNotBlockInvoice = value;
                    this.SendPropertyChanged("DoNotBlockInvoice");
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
                    this.SendPropertyChanging();
                    this._MatchingRules = value;
                    this.SendPropertyChanged("MatchingRules");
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
                    this.SendPropertyChanging();
                    this._MinimumApprovers = value;
                    this.SendPropertyChanged("MinimumApprovers");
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
                    this.SendPropertyChanging();
                    this._InvoicePortalAddedDate = value;
                    this.SendPropertyChanged("InvoicePortalAddedDate");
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
                    this.SendPropertyChanging();
                    this._InvoicePortalLastUpdated = value;
                    this.SendPropertyChanged("InvoicePortalLastUpdated");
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
                    this.SendPropertyChanging();
                    this._SentDeletedToPortal = value;
                    this.SendPropertyChanged("SentDeletedToPortal");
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
                    this.SendPropertyChanging();
                    this._SentFinishedToPortal = value;
                    this.SendPropertyChanged("SentFinishedToPortal");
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
                    this.SendPropertyChanging();
                    this._ApproverGroup = value;
                    this.SendPropertyChanged("ApproverGroup");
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
                    this.SendPropertyChanging();
                    this._ApproverGroupOrder = value;
                    this.SendPropertyChanged("ApproverGroupOrder");
                }
            }
        }
        
        /// <summary>
        /// Unlike ApproverID, this key has no association and no guard, so it can be set freely at
        /// any time.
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
                    this.SendPropertyChanging();
                    this._ForwardToApproverID = value;
                    this.SendPropertyChanged("ForwardToApproverID");
                }
            }
        }
        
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
                    this.SendPropertyChanging();
                    this._CreateByApproverID = value;
                    this.SendPropertyChanged("CreateByApproverID");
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
                    this.SendPropertyChanging();
                    this._CreatedByApproverComment = value;
                    this.SendPropertyChanged("CreatedByApproverComment");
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
                    this.SendPropertyChanging();
                    this._Archived = value;
                    this.SendPropertyChanged("Archived");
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
                    this.SendPropertyChanging();
                    this._ApproverCommentForNextApprover = value;
                    this.SendPropertyChanged("ApproverCommentForNextApprover");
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
                    this.SendPropertyChanging();
                    this._LockForwarding = value;
                    this.SendPropertyChanged("LockForwarding");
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
                    this.SendPropertyChanging();
                    this._PortalApprovalGUID = value;
                    this.SendPropertyChanged("PortalApprovalGUID");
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
                    this.SendPropertyChanging();
                    this._SyncToPortal = value;
                    this.SendPropertyChanged("SyncToPortal");
                }
            }
        }
        
            /// <summary>
            /// The column type limits TemporaryPDFLocation to 200 characters; nothing here checks
            /// the length.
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
                    this.SendPropertyChanging();
                    this._TemporaryPDFLocation = value;
                    this.SendPropertyChanged("TemporaryPDFLocation");
                }
            }
        }

        /// <summary>
        /// ThisKey ApproverID is matched to Approver.ID. With DeleteOnNull set, assigning null to
        /// this reference makes LINQ to SQL delete this row at SubmitChanges. DeleteRule CASCADE is
        /// the rule used when the database schema is created from this mapping.
        /// </summary>
        [global::System.Data.Linq.Mapping.AssociationAttribute(Name="Approver_ApproveInvoice", Storage="_Approver", ThisKey="ApproverID", OtherKey="ID", IsForeignKey=true, DeleteOnNull=true, DeleteRule="CASCADE")]
        public Approver Approver
        {
            get
            {
                // Reading Entity lets the EntityRef load the Approver on first access when it was
                // given a deferred source. Otherwise it returns whatever was last assigned, which
                // may be null.
                return this._Approver.Entity;
            }
            set
            {
                Approver previousValue = this._Approver.Entity;
				// The assignment goes ahead when the new entity differs from the current one, or
				// when the reference reports no loaded or assigned value yet. Assigning the same
				// loaded Approver a second time does nothing.
				if (((previousValue != value) 
							|| (this._Approver.HasLoadedOrAssignedValue == false)))
                {
                    this.SendPropertyChanging();
                    // Detach from the old parent: the reference is cleared first, then this row is
                    // taken out of that Approver's ApproveInvoices collection.
                    if ((previousValue != null))
                    {
                        this._Approver.Entity = null;
                        previousValue.ApproveInvoices.Remove(this);
                    }
                    this._Approver.Entity = value;
                    if ((value != null))
                    {
                        // Attach to the new parent's collection and copy its key straight into the
                        // field. Going through ApproverID here would throw, because _Approver now
                        // holds a value. For example, an Approver with ID 42 leaves _ApproverID at
                        // 42, and no separate ApproverID change event is raised.
                        value.ApproveInvoices.Add(this);
						this._ApproverID = value.ID;
                    }
                    else
                    {
						// A null Approver resets the key to 0; given DeleteOnNull, the orphaned
						// row is deleted at SubmitChanges.
						this._ApproverID = default(long);
                    }
                    this.SendPropertyChanged("Approver");
                }
            }
        }
        
        /// <summary>
        /// Pairs InvoiceID with BatchScannedInvoice.ID. DeleteOnNull and CASCADE behave as on the
        /// Approver association.
        /// </summary>
        [global::System.Data.Linq.Mapping.AssociationAttribute(Name="BatchScannedInvoice_ApproveInvoice", Storage="_BatchScannedInvoice", ThisKey="InvoiceID", OtherKey="ID", IsForeignKey=true, DeleteOnNull=true, DeleteRule="CASCADE")]
        public BatchScannedInvoice BatchScannedInvoice
        {
            get
            {
                return this._BatchScannedInvoice.Entity;
            }
            set
            {
                BatchScannedInvoice previousValue = this._BatchScannedInvoice.Entity;
				// Runs when the entity differs or the reference has no loaded or assigned value;
				// otherwise the assignment is a no-op.
				if (((previousValue != value) 
							|| (this._BatchScannedInvoice.HasLoadedOrAssignedValue == false)))
                {
                    this.SendPropertyChanging();
                    if ((previousValue != null))
                    {
                        // The reference is cleared before this row is removed from the old
                        // BatchScannedInvoice's ApproveInvoices collection.
                        this._BatchScannedInvoice.Entity = null;
                        previousValue.ApproveInvoices.Remove(this);
                    }
                    this._BatchScannedInvoice.Entity = value;
                    if ((value != null))
                    {
                        value.ApproveInvoices.Add(this);
						// The key is copied past the InvoiceID guard, which would throw at this
						// point. For example, a BatchScannedInvoice with ID 7 sets _InvoiceID to
						// 7.
						this._InvoiceID = value.ID;
                    }
                    else
                    {
						// Null resets the key to 0, and the row is deleted on submit because of
						// DeleteOnNull.
						this._InvoiceID = default(long);
                    }
                    this.SendPropertyChanged("BatchScannedInvoice");
                }
            }
        }

        public event PropertyChangingEventHandler PropertyChanging;

        public event PropertyChangedEventHandler PropertyChanged;
        
        /// <summary>
        /// Does nothing when no handler is attached. Every call passes the shared empty-name args,
        /// so subscribers learn only that some property on this object is about to change.
        /// </summary>
        protected virtual void SendPropertyChanging()
        {
            if ((this.PropertyChanging != null))
            {
                this.PropertyChanging(this, emptyChangingEventArgs);
            }
        }
        
        /// <summary>
        /// Allocates fresh args on each call. The name is a literal passed by each setter, so
        /// renaming a property without updating its literal leaves bound listeners watching a name
        /// that is never raised.
        /// </summary>
        protected virtual void SendPropertyChanged(String propertyName)
        {
            if ((this.PropertyChanged != null))
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
