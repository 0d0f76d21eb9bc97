/*
 * Maps one row of the Approvers table for LINQ to SQL and keeps its change tracking informed.
 * Every property setter compares first and, only for a different value, raises PropertyChanging
 * before storing and PropertyChanged with the property name after, so assigning an unchanged value
 * leaves the row unmarked. The ApproveInvoices set links invoices through
 * ApproveInvoice.ApproverID. Its attach and detach callbacks point each added invoice's Approver
 * at this approver, and each removed invoice's Approver at null.
 */
namespace SQL
{
	using System.ComponentModel;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// One approver of an administration. ApproverGroup holds the group's ID as text, as the
	/// ApproverRuleMatch joins compare it.
	/// </summary>
	[global::System.Data.Linq.Mapping.TableAttribute(Name="Approvers")]
	public class Approver : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		/// <summary>
		/// Shared by every PropertyChanging call. The event carries an empty property name, so a
		/// listener learns only that this entity is about to change, and no new args object is made
		/// per set.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(string.Empty);

		private long _ID;

		private string _Name;

		private string _Email;

		private long _KingConfigID;

		private string _ApproverGroup;

		private long _UserID;

		private bool _isActive;

		private string _ApproverGUID;

		private EntitySet<ApproveInvoice> _ApproveInvoices;
		
		public Approver()
		{
			// The set is created with callbacks, so adding an ApproveInvoice sets its Approver to
			// this approver and removing one sets it to null. It exists from construction, so
			// ApproveInvoices is never null on a new entity.
			this._ApproveInvoices = new EntitySet<ApproveInvoice>(new System.Action<ApproveInvoice>(this.attach_ApproveInvoices), new System.Action<ApproveInvoice>(this.detach_ApproveInvoices));
		}

		/// <summary>
		/// The database assigns ID on insert, and AutoSync.OnInsert copies the generated value back
		/// after the insert, so a new, unsaved approver has ID 0.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="BigInt NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
		public long ID
		{
			get { return this._ID; }
			// Assigning the value the property already has raises no event. This
			// compare-then-notify order repeats in every setter below.
			set { if ((this._ID != value)) { this.SendPropertyChanging(); this._ID = value; this.SendPropertyChanged("ID"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Name", DbType="NVarChar(100) NOT NULL", CanBeNull=false)]
		public string Name
		{
			get { return this._Name; }
			set { if ((this._Name != value)) { this.SendPropertyChanging(); this._Name = value; this.SendPropertyChanged("Name"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Email", DbType="NVarChar(100) NOT NULL", CanBeNull=false)]
		public string Email
		{
			get { return this._Email; }
			set { if ((this._Email != value)) { this.SendPropertyChanging(); this._Email = value; this.SendPropertyChanged("Email"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingConfigID", DbType="BigInt NOT NULL")]
		public long KingConfigID
		{
			get { return this._KingConfigID; }
			set { if ((this._KingConfigID != value)) { this.SendPropertyChanging(); this._KingConfigID = value; this.SendPropertyChanged("KingConfigID"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverGroup", DbType="NVarChar(100) NOT NULL", CanBeNull=false)]
		public string ApproverGroup
		{
			get { return this._ApproverGroup; }
			set { if ((this._ApproverGroup != value)) { this.SendPropertyChanging(); this._ApproverGroup = value; this.SendPropertyChanged("ApproverGroup"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UserID", DbType="BigInt")]
		public long UserID
		{
			get { return this._UserID; }
			set { if ((this._UserID != value)) { this.SendPropertyChanging(); this._UserID = value; this.SendPropertyChanged("UserID"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_isActive", DbType="Bit")]
		public bool isActive
		{
			get { return this._isActive; }
			set { if ((this._isActive != value)) { this.SendPropertyChanging(); this._isActive = value; this.SendPropertyChanged("isActive"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverGUID", DbType="NVarChar(50)")]
		public string ApproverGUID
		{
			get { return this._ApproverGUID; }
			set { if ((this._ApproverGUID != value)) { this.SendPropertyChanging(); this._ApproverGUID = value; this.SendPropertyChanged("ApproverGUID"); } }
		}

		/// <summary>
		/// ThisKey ID pairs with ApproveInvoice.ApproverID. The setter copies the given entities
		/// into the existing set with Assign instead of replacing the instance, so the set keeps
		/// its attach and detach callbacks.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="Approver_ApproveInvoice", Storage="_ApproveInvoices", ThisKey="ID", OtherKey="ApproverID")]
		public EntitySet<ApproveInvoice> ApproveInvoices
		{
			get { return this._ApproveInvoices; }
			set { this._ApproveInvoices.Assign(value); }
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		protected virtual void SendPropertyChanged(string propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		/// <summary>
		/// Raises PropertyChanging on this approver before the invoice's Approver is changed, so
		/// the change is announced before it happens. Detach below does the same before clearing
		/// the link.
		/// </summary>
		private void attach_ApproveInvoices(ApproveInvoice entity)
		{
			this.SendPropertyChanging();
			entity.Approver = this;
		}

		private void detach_ApproveInvoices(ApproveInvoice entity)
		{
			this.SendPropertyChanging();
			entity.Approver = null;
		}
	}
}
