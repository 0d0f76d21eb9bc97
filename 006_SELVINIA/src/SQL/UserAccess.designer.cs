namespace SQL
{
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Collections.Generic;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;
	using System.Data.Linq;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="UserAccess")]
	public partial class UserAccess : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private long _ID;
		
		private long _UserID;
		
		private long _KingConfigID;
		
		private System.Nullable<bool> _AccessConfig;
		
		private System.Nullable<bool> _ApproveConfig;
		
		private System.Nullable<bool> _StartJob;
		
		private System.Nullable<bool> _OwnInvoicesOnly;
		
		private System.Nullable<bool> _DeleteInvoices;
		
		private System.Nullable<bool> _CreateNewCreditor;
		
		private System.Nullable<long> _LastInvoiceID;
		
		private System.Nullable<bool> _ManageWorkflow;
		
		private System.Nullable<bool> _WorkflowApprover;
		
		private System.Nullable<bool> _DeleteApproveInvoices;
		
		private System.Nullable<bool> _EditInvoiceApproverList;
		
		private System.Nullable<long> _LastSalesInvoiceID;
		
		private System.Nullable<bool> _UploadInvoicesViaPortal;
		
		private System.Nullable<long> _LastUBLInvoiceID;
		
		private System.Nullable<long> _LastUBLSalesInvoiceID;

		private string _InvoiceEditRights;

		private EntityRef<User> _User;
		
		#region Extensibility Method Definitions
		partial void OnCreated();
		partial void OnIDChanging(long value);
		partial void OnIDChanged();
		partial void OnUserIDChanging(long value);
		partial void OnUserIDChanged();
		partial void OnKingConfigIDChanging(long value);
		partial void OnKingConfigIDChanged();
		partial void OnAccessConfigChanging(System.Nullable<bool> value);
		partial void OnAccessConfigChanged();
		partial void OnApproveConfigChanging(System.Nullable<bool> value);
		partial void OnApproveConfigChanged();
		partial void OnStartJobChanging(System.Nullable<bool> value);
		partial void OnStartJobChanged();
		partial void OnOwnInvoicesOnlyChanging(System.Nullable<bool> value);
		partial void OnOwnInvoicesOnlyChanged();
		partial void OnDeleteInvoicesChanging(System.Nullable<bool> value);
		partial void OnDeleteInvoicesChanged();
		partial void OnCreateNewCreditorChanging(System.Nullable<bool> value);
		partial void OnCreateNewCreditorChanged();
		partial void OnLastInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastInvoiceIDChanged();
		partial void OnManageWorkflowChanging(System.Nullable<bool> value);
		partial void OnManageWorkflowChanged();
		partial void OnWorkflowApproverChanging(System.Nullable<bool> value);
		partial void OnWorkflowApproverChanged();
		partial void OnDeleteApproveInvoicesChanging(System.Nullable<bool> value);
		partial void OnDeleteApproveInvoicesChanged();
		partial void OnEditInvoiceApproverListChanging(System.Nullable<bool> value);
		partial void OnEditInvoiceApproverListChanged();
		partial void OnLastSalesInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastSalesInvoiceIDChanged();
		partial void OnUploadInvoicesViaPortalChanging(System.Nullable<bool> value);
		partial void OnUploadInvoicesViaPortalChanged();
		partial void OnLastUBLInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastUBLInvoiceIDChanged();
		partial void OnLastUBLSalesInvoiceIDChanging(System.Nullable<long> value);
		partial void OnLastUBLSalesInvoiceIDChanged();
		partial void OnInvoiceEditRightsChanging(string value);
		partial void OnInvoiceEditRightsChanged();
		#endregion

		public UserAccess()
		{
			this._User = default(EntityRef<User>);
			OnCreated();
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="BigInt NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
		public long ID
		{
			get
			{ return this._ID; }
			set
			{
				if ((this._ID != value))
				{
					this.OnIDChanging(value);
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
					this.OnIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UserID", DbType="BigInt NOT NULL")]
		public long UserID
		{
			get
			{ return this._UserID; }
			set
			{
				if ((this._UserID != value))
				{
					if (this._User.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.OnUserIDChanging(value);
					this.SendPropertyChanging();
					this._UserID = value;
					this.SendPropertyChanged("UserID");
					this.OnUserIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingConfigID", DbType="BigInt NOT NULL")]
		public long KingConfigID
		{
			get
			{ return this._KingConfigID; }
			set
			{
				if ((this._KingConfigID != value))
				{
					this.OnKingConfigIDChanging(value);
					this.SendPropertyChanging();
					this._KingConfigID = value;
					this.SendPropertyChanged("KingConfigID");
					this.OnKingConfigIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AccessConfig", DbType="Bit")]
		public System.Nullable<bool> AccessConfig
		{
			get
			{ return this._AccessConfig; }
			set
			{
				if ((this._AccessConfig != value))
				{
					this.OnAccessConfigChanging(value);
					this.SendPropertyChanging();
					this._AccessConfig = value;
					this.SendPropertyChanged("AccessConfig");
					this.OnAccessConfigChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveConfig", DbType="Bit")]
		public System.Nullable<bool> ApproveConfig
		{
			get
			{ return this._ApproveConfig; }
			set
			{
				if ((this._ApproveConfig != value))
				{
					this.OnApproveConfigChanging(value);
					this.SendPropertyChanging();
					this._ApproveConfig = value;
					this.SendPropertyChanged("ApproveConfig");
					this.OnApproveConfigChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_StartJob", DbType="Bit")]
		public System.Nullable<bool> StartJob
		{
			get
			{ return this._StartJob; }
			set
			{
				if ((this._StartJob != value))
				{
					this.OnStartJobChanging(value);
					this.SendPropertyChanging();
					this._StartJob = value;
					this.SendPropertyChanged("StartJob");
					this.OnStartJobChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_OwnInvoicesOnly", DbType="Bit")]
		public System.Nullable<bool> OwnInvoicesOnly
		{
			get
			{ return this._OwnInvoicesOnly; }
			set
			{
				if ((this._OwnInvoicesOnly != value))
				{
					this.OnOwnInvoicesOnlyChanging(value);
					this.SendPropertyChanging();
					this._OwnInvoicesOnly = value;
					this.SendPropertyChanged("OwnInvoicesOnly");
					this.OnOwnInvoicesOnlyChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DeleteInvoices", DbType="Bit")]
		public System.Nullable<bool> DeleteInvoices
		{
			get
			{ return this._DeleteInvoices; }
			set
			{
				if ((this._DeleteInvoices != value))
				{
					this.OnDeleteInvoicesChanging(value);
					this.SendPropertyChanging();
					this._DeleteInvoices = value;
					this.SendPropertyChanged("DeleteInvoices");
					this.OnDeleteInvoicesChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreateNewCreditor", DbType="Bit")]
		public System.Nullable<bool> CreateNewCreditor
		{
			get
			{ return this._CreateNewCreditor; }
			set
			{
				if ((this._CreateNewCreditor != value))
				{
					this.OnCreateNewCreditorChanging(value);
					this.SendPropertyChanging();
					this._CreateNewCreditor = value;
					this.SendPropertyChanged("CreateNewCreditor");
					this.OnCreateNewCreditorChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastInvoiceID
		{
			get
			{ return this._LastInvoiceID; }
			set
			{
				if ((this._LastInvoiceID != value))
				{
					this.OnLastInvoiceIDChanging(value);
					this.SendPropertyChanging();
					this._LastInvoiceID = value;
					this.SendPropertyChanged("LastInvoiceID");
					this.OnLastInvoiceIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ManageWorkflow", DbType="Bit")]
		public System.Nullable<bool> ManageWorkflow
		{
			get
			{ return this._ManageWorkflow; }
			set
			{
				if ((this._ManageWorkflow != value))
				{
					this.OnManageWorkflowChanging(value);
					this.SendPropertyChanging();
					this._ManageWorkflow = value;
					this.SendPropertyChanged("ManageWorkflow");
					this.OnManageWorkflowChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowApprover", DbType="Bit")]
		public System.Nullable<bool> WorkflowApprover
		{
			get
			{ return this._WorkflowApprover; }
			set
			{
				if ((this._WorkflowApprover != value))
				{
					this.OnWorkflowApproverChanging(value);
					this.SendPropertyChanging();
					this._WorkflowApprover = value;
					this.SendPropertyChanged("WorkflowApprover");
					this.OnWorkflowApproverChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DeleteApproveInvoices", DbType="Bit")]
		public System.Nullable<bool> DeleteApproveInvoices
		{
			get
			{ return this._DeleteApproveInvoices; }
			set
			{
				if ((this._DeleteApproveInvoices != value))
				{
					this.OnDeleteApproveInvoicesChanging(value);
					this.SendPropertyChanging();
					this._DeleteApproveInvoices = value;
					this.SendPropertyChanged("DeleteApproveInvoices");
					this.OnDeleteApproveInvoicesChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditInvoiceApproverList", DbType="Bit")]
		public System.Nullable<bool> EditInvoiceApproverList
		{
			get
			{ return this._EditInvoiceApproverList; }
			set
			{
				if ((this._EditInvoiceApproverList != value))
				{
					this.OnEditInvoiceApproverListChanging(value);
					this.SendPropertyChanging();
					this._EditInvoiceApproverList = value;
					this.SendPropertyChanged("EditInvoiceApproverList");
					this.OnEditInvoiceApproverListChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastSalesInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastSalesInvoiceID
		{
			get
			{ return this._LastSalesInvoiceID; }
			set
			{
				if ((this._LastSalesInvoiceID != value))
				{
					this.OnLastSalesInvoiceIDChanging(value);
					this.SendPropertyChanging();
					this._LastSalesInvoiceID = value;
					this.SendPropertyChanged("LastSalesInvoiceID");
					this.OnLastSalesInvoiceIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UploadInvoicesViaPortal", DbType="Bit")]
		public System.Nullable<bool> UploadInvoicesViaPortal
		{
			get
			{ return this._UploadInvoicesViaPortal; }
			set
			{
				if ((this._UploadInvoicesViaPortal != value))
				{
					this.OnUploadInvoicesViaPortalChanging(value);
					this.SendPropertyChanging();
					this._UploadInvoicesViaPortal = value;
					this.SendPropertyChanged("UploadInvoicesViaPortal");
					this.OnUploadInvoicesViaPortalChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastUBLInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastUBLInvoiceID
		{
			get
			{ return this._LastUBLInvoiceID; }
			set
			{
				if ((this._LastUBLInvoiceID != value))
				{
					this.OnLastUBLInvoiceIDChanging(value);
					this.SendPropertyChanging();
					this._LastUBLInvoiceID = value;
					this.SendPropertyChanged("LastUBLInvoiceID");
					this.OnLastUBLInvoiceIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastUBLSalesInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastUBLSalesInvoiceID
		{
			get
			{ return this._LastUBLSalesInvoiceID; }
			set
			{
				if ((this._LastUBLSalesInvoiceID != value))
				{
					this.OnLastUBLSalesInvoiceIDChanging(value);
					this.SendPropertyChanging();
					this._LastUBLSalesInvoiceID = value;
					this.SendPropertyChanged("LastUBLSalesInvoiceID");
					this.OnLastUBLSalesInvoiceIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceEditRights", DbType="NVarChar(4000)")]
		public string InvoiceEditRights
		{
			get
			{ return this._InvoiceEditRights; }
			set
			{
				if ((this._InvoiceEditRights != value))
				{
					this.OnInvoiceEditRightsChanging(value);
					this.SendPropertyChanging();
					this._InvoiceEditRights = value;
					this.SendPropertyChanged("InvoiceEditRights");
					this.OnInvoiceEditRightsChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="User_UserAccess", Storage="_User", ThisKey="UserID", OtherKey="ID", IsForeignKey=true, DeleteOnNull=true, DeleteRule="CASCADE")]
		public User User
		{
			get
			{ return this._User.Entity; }
			set
			{
				User previousValue = this._User.Entity;
				if (((previousValue != value) 
							|| (this._User.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._User.Entity = null;
						previousValue.UserAccesses.Remove(this);
					}
					this._User.Entity = value;
					if ((value != null))
					{
						value.UserAccesses.Add(this);
						this._UserID = value.ID;
					}
					else
					{
						this._UserID = default(long);
					}
					this.SendPropertyChanged("User");
				}
			}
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
		
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
#pragma warning restore 1591
