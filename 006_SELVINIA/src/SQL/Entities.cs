/*
 * Maps the UserAccess, Users and WorkflowRules tables to LINQ to SQL entity classes that a
 * DataContext can query, track and save. Every column setter follows one pattern: it skips equal
 * values, raises PropertyChanging, writes the backing field, then raises PropertyChanged with the
 * property name, which is how change tracking notices edits. User and UserAccess are linked both
 * ways. A User's EntitySet callbacks set UserAccess.Users, and that setter keeps both sides and
 * the UserID key in step. WorkflowRule links to ApproverRuleMatch rows the same way through
 * RuleID.
 */
using System;
using System.Data.Linq;
using System.Data.Linq.Mapping;
using System.Data;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.ComponentModel;
using System.Data.Common;

namespace SQL
{
	/// <summary>
	/// Each row ties a UserID to a KingConfigID and carries nullable permission flags plus several
	/// last-invoice ID columns.
	/// </summary>
	[global::System.Data.Linq.Mapping.TableAttribute(Name="UserAccess")]
	public class UserAccess : INotifyPropertyChanging, INotifyPropertyChanged
	{
		/// <summary>
		/// Shared by every setter, so PropertyChanging is always raised with an empty property
		/// name. A handler learns that the entity is about to change, but not which property.
		/// </summary>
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
		
		/// <summary>
		/// Holds the related User. It starts with nothing loaded or assigned, which the Users
		/// setter and the UserID setter both check.
		/// </summary>
		private EntityRef<User> _Users;

		public UserAccess()
		{
			this._Users = default(EntityRef<User>);
		}
		
		/// <summary>
		/// Identity key generated by the database. AutoSync.OnInsert reads the new value back into
		/// _ID after an insert is submitted, so a new, unsaved row holds 0.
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
				// Assigning the current value again raises no events, so the entity is not marked
				// as changed.
				if ((this._ID != value))
				{
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UserID", DbType="BigInt NOT NULL")]
		public long UserID
		{
			get
			{
				return this._UserID;
			}
			set
			{
				if ((this._UserID != value))
				{
					// Once the Users reference has been loaded or assigned, the key may not be set
					// directly and this throws. Change Users instead, because it writes _UserID
					// itself.
					if (this._Users.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._UserID = value;
					this.SendPropertyChanged("UserID");
				}
			}
		}
		
		/// <summary>
		/// A plain key column with no association here, so unlike UserID it can be changed freely.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingConfigID", DbType="BigInt NOT NULL")]
		public long KingConfigID
		{
			get
			{
				return this._KingConfigID;
			}
			set
			{
				if ((this._KingConfigID != value))
				{
					this.SendPropertyChanging();
					this._KingConfigID = value;
					this.SendPropertyChanged("KingConfigID");
				}
			}
		}
		
		/// <summary>
		/// Nullable Bit column, where null, false and true are three distinct states. Because of
		/// that, the != check counts a move from null to false as a change.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AccessConfig", DbType="Bit")]
		public System.Nullable<bool> AccessConfig
		{
			get
			{
				return this._AccessConfig;
			}
			set
			{
				if ((this._AccessConfig != value))
				{
					this.SendPropertyChanging();
					this._AccessConfig = value;
					this.SendPropertyChanged("AccessConfig");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveConfig", DbType="Bit")]
		public System.Nullable<bool> ApproveConfig
		{
			get
			{
				return this._ApproveConfig;
			}
			set
			{
				if ((this._ApproveConfig != value))
				{
					this.SendPropertyChanging();
					this._ApproveConfig = value;
					this.SendPropertyChanged("ApproveConfig");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_StartJob", DbType="Bit")]
		public System.Nullable<bool> StartJob
		{
			get
			{
				return this._StartJob;
			}
			set
			{
				if ((this._StartJob != value))
				{
					this.SendPropertyChanging();
					this._StartJob = value;
					this.SendPropertyChanged("StartJob");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_OwnInvoicesOnly", DbType="Bit")]
		public System.Nullable<bool> OwnInvoicesOnly
		{
			get
			{
				return this._OwnInvoicesOnly;
			}
			set
			{
				if ((this._OwnInvoicesOnly != value))
				{
					this.SendPropertyChanging();
					this._OwnInvoicesOnly = value;
					this.SendPropertyChanged("OwnInvoicesOnly");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DeleteInvoices", DbType="Bit")]
		public System.Nullable<bool> DeleteInvoices
		{
			get
			{
				return this._DeleteInvoices;
			}
			set
			{
				if ((this._DeleteInvoices != value))
				{
					this.SendPropertyChanging();
					this._DeleteInvoices = value;
					this.SendPropertyChanged("DeleteInvoices");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreateNewCreditor", DbType="Bit")]
		public System.Nullable<bool> CreateNewCreditor
		{
			get
			{
				return this._CreateNewCreditor;
			}
			set
			{
				if ((this._CreateNewCreditor != value))
				{
					this.SendPropertyChanging();
					this._CreateNewCreditor = value;
					this.SendPropertyChanged("CreateNewCreditor");
				}
			}
		}
		
		/// <summary>
		/// Nullable BigInt column, where null means no value is stored, distinct from 0.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastInvoiceID
		{
			get
			{
				return this._LastInvoiceID;
			}
			set
			{
				if ((this._LastInvoiceID != value))
				{
					this.SendPropertyChanging();
					this._LastInvoiceID = value;
					this.SendPropertyChanged("LastInvoiceID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ManageWorkflow", DbType="Bit")]
		public System.Nullable<bool> ManageWorkflow
		{
			get
			{
				return this._ManageWorkflow;
			}
			set
			{
				if ((this._ManageWorkflow != value))
				{
					this.SendPropertyChanging();
					this._ManageWorkflow = value;
					this.SendPropertyChanged("ManageWorkflow");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowApprover", DbType="Bit")]
		public System.Nullable<bool> WorkflowApprover
		{
			get
			{
				return this._WorkflowApprover;
			}
			set
			{
				if ((this._WorkflowApprover != value))
				{
					this.SendPropertyChanging();
					this._WorkflowApprover = value;
					this.SendPropertyChanged("WorkflowApprover");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DeleteApproveInvoices", DbType="Bit")]
		public System.Nullable<bool> DeleteApproveInvoices
		{
			get
			{
				return this._DeleteApproveInvoices;
			}
			set
			{
				if ((this._DeleteApproveInvoices != value))
				{
					this.SendPropertyChanging();
					this._DeleteApproveInvoices = value;
					this.SendPropertyChanged("DeleteApproveInvoices");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditInvoiceApproverList", DbType="Bit")]
		public System.Nullable<bool> EditInvoiceApproverList
		{
			get
			{
				return this._EditInvoiceApproverList;
			}
			set
			{
				if ((this._EditInvoiceApproverList != value))
				{
					this.SendPropertyChanging();
					this._EditInvoiceApproverList = value;
					this.SendPropertyChanged("EditInvoiceApproverList");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastSalesInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastSalesInvoiceID
		{
			get
			{
				return this._LastSalesInvoiceID;
			}
			set
			{
				if ((this._LastSalesInvoiceID != value))
				{
					this.SendPropertyChanging();
					this._LastSalesInvoiceID = value;
					this.SendPropertyChanged("LastSalesInvoiceID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UploadInvoicesViaPortal", DbType="Bit")]
		public System.Nullable<bool> UploadInvoicesViaPortal
		{
			get
			{
				return this._UploadInvoicesViaPortal;
			}
			set
			{
				if ((this._UploadInvoicesViaPortal != value))
				{
					this.SendPropertyChanging();
					this._UploadInvoicesViaPortal = value;
					this.SendPropertyChanged("UploadInvoicesViaPortal");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastUBLInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastUBLInvoiceID
		{
			get
			{
				return this._LastUBLInvoiceID;
			}
			set
			{
				if ((this._LastUBLInvoiceID != value))
				{
					this.SendPropertyChanging();
					this._LastUBLInvoiceID = value;
					this.SendPropertyChanged("LastUBLInvoiceID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastUBLSalesInvoiceID", DbType="BigInt")]
		public System.Nullable<long> LastUBLSalesInvoiceID
		{
			get
			{
				return this._LastUBLSalesInvoiceID;
			}
			set
			{
				if ((this._LastUBLSalesInvoiceID != value))
				{
					this.SendPropertyChanging();
					this._LastUBLSalesInvoiceID = value;
					this.SendPropertyChanged("LastUBLSalesInvoiceID");
				}
			}
		}
		
		/// <summary>
		/// Stored as up to 4000 Unicode characters, and the entity does no parsing of the content.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceEditRights", DbType="NVarChar(4000)")]
		public string InvoiceEditRights
		{
			get
			{
				return this._InvoiceEditRights;
			}
			set
			{
				if ((this._InvoiceEditRights != value))
				{
					this.SendPropertyChanging();
					this._InvoiceEditRights = value;
					this.SendPropertyChanged("InvoiceEditRights");
				}
			}
		}
		
		/// <summary>
		/// Foreign-key side of FK_UserAccess_UserID. DeleteOnNull=true means that setting this to
		/// null and submitting deletes the UserAccess row rather than saving it with UserID 0.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="FK_UserAccess_UserID", Storage="_Users", ThisKey="UserID", OtherKey="ID", IsForeignKey=true, DeleteOnNull=true)]
		public User Users
		{
			get
			{
				return this._Users.Entity;
			}
			set
			{
				User previousValue = this._Users.Entity;
				// Also runs when the reference has never been loaded or assigned, so the first
				// assignment is recorded even if the value equals the current null.
				if (((previousValue != value) 
							|| (this._Users.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						// The reference is cleared before Remove because Remove calls the User's
						// detach callback, which sets Users to null again. That nested call then
						// finds the reference already null and assigned, and does nothing instead
						// of recursing.
						this._Users.Entity = null;
						previousValue.UserAccess.Remove(this);
					}
					this._Users.Entity = value;
					if ((value != null))
					{
						// Add calls the User's attach callback, which sets Users to value again.
						// Because _Users.Entity already equals value, that nested call does
						// nothing.
						value.UserAccess.Add(this);
						// Written to the field rather than through UserID, because that setter
						// would throw now that the reference is assigned.
						this._UserID = value.ID;
					}
					else
					{
						// With no user the key falls back to 0, and because of DeleteOnNull the
						// row is deleted on the next submit.
						this._UserID = default(long);
					}
					this.SendPropertyChanged("Users");
				}
			}
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		protected virtual void SendPropertyChanging() 
		{
			if ((this.PropertyChanging != null))
			{
				// Nothing is raised when there are no subscribers.
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		/// <summary>
		/// Creates new args on each call, unlike the shared changing args, because the property
		/// name varies.
		/// </summary>
		protected virtual void SendPropertyChanged(String propertyName) 
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
	
	/// <summary>
	/// A login account with NOT NULL name, email, password and three flags, plus nullable portal
	/// and directory fields. Its access rows hang off the UserAccess set.
	/// </summary>
	[global::System.Data.Linq.Mapping.TableAttribute(Name="Users")]
	public class User : INotifyPropertyChanging, INotifyPropertyChanged
	{
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private long _ID;
		
		private string _UserName;
		
		private string _UserEmail;
		
		private string _Password;
		
		private bool _Login;
		
		private bool _Admin;
		
		private bool _WorkflowUser;
		
		private string _AzureADGuid;
		
		private System.Nullable<bool> _PortalCustomer;
		
		private string _PortalCustomerKingAdministratieCode;
		
		/// <summary>
		/// An EntitySet whose callbacks run as items are added or removed, keeping each
		/// UserAccess.Users and UserID in step with the collection.
		/// </summary>
		private EntitySet<UserAccess> _UserAccess;

		public User()
		{
			this._UserAccess = new EntitySet<UserAccess>(new Action<UserAccess>(this.attach_UserAccess), new Action<UserAccess>(this.detach_UserAccess));
		}
		
		/// <summary>
		/// Same database-generated identity as in UserAccess: 0 until an insert is submitted and
		/// read back.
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
				if ((this._ID != value))
				{
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
				}
			}
		}
		
		/// <summary>
		/// NOT NULL with CanBeNull=false, and the column limits UserName to 50 characters.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UserName", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
		public string UserName
		{
			get
			{
				return this._UserName;
			}
			set
			{
				if ((this._UserName != value))
				{
					this.SendPropertyChanging();
					this._UserName = value;
					this.SendPropertyChanged("UserName");
				}
			}
		}
		
		/// <summary>
		/// NOT NULL with CanBeNull=false, and the column limits the address to 100 characters.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UserEmail", DbType="NVarChar(100) NOT NULL", CanBeNull=false)]
		public string UserEmail
		{
			get
			{
				return this._UserEmail;
			}
			set
			{
				if ((this._UserEmail != value))
				{
					this.SendPropertyChanging();
					this._UserEmail = value;
					this.SendPropertyChanged("UserEmail");
				}
			}
		}
		
		/// <summary>
		/// Mapped to NVarChar(50) NOT NULL. The setter stores the given string as is, with no
		/// transformation.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Password", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
		public string Password
		{
			get
			{
				return this._Password;
			}
			set
			{
				if ((this._Password != value))
				{
					this.SendPropertyChanging();
					this._Password = value;
					this.SendPropertyChanged("Password");
				}
			}
		}
		
		/// <summary>
		/// A non-nullable bool, so a new User holds false here, and in Admin and WorkflowUser,
		/// until set.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Login", DbType="Bit NOT NULL")]
		public bool Login
		{
			get
			{
				return this._Login;
			}
			set
			{
				if ((this._Login != value))
				{
					this.SendPropertyChanging();
					this._Login = value;
					this.SendPropertyChanged("Login");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Admin", DbType="Bit NOT NULL")]
		public bool Admin
		{
			get
			{
				return this._Admin;
			}
			set
			{
				if ((this._Admin != value))
				{
					this.SendPropertyChanging();
					this._Admin = value;
					this.SendPropertyChanged("Admin");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WorkflowUser", DbType="Bit NOT NULL")]
		public bool WorkflowUser
		{
			get
			{
				return this._WorkflowUser;
			}
			set
			{
				if ((this._WorkflowUser != value))
				{
					this.SendPropertyChanging();
					this._WorkflowUser = value;
					this.SendPropertyChanged("WorkflowUser");
				}
			}
		}
		
		/// <summary>
		/// Optional NVarChar(100) column, null when unset.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AzureADGuid", DbType="NVarChar(100)")]
		public string AzureADGuid
		{
			get
			{
				return this._AzureADGuid;
			}
			set
			{
				if ((this._AzureADGuid != value))
				{
					this.SendPropertyChanging();
					this._AzureADGuid = value;
					this.SendPropertyChanged("AzureADGuid");
				}
			}
		}
		
		/// <summary>
		/// Nullable Bit column, so a user can be neither marked nor unmarked as a portal customer.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PortalCustomer", DbType="Bit")]
		public System.Nullable<bool> PortalCustomer
		{
			get
			{
				return this._PortalCustomer;
			}
			set
			{
				if ((this._PortalCustomer != value))
				{
					this.SendPropertyChanging();
					this._PortalCustomer = value;
					this.SendPropertyChanged("PortalCustomer");
				}
			}
		}
		
		/// <summary>
		/// Optional NVarChar(100) column that the entity stores without checking it against
		/// anything.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PortalCustomerKingAdministratieCode", DbType="NVarChar(100)")]
		public string PortalCustomerKingAdministratieCode
		{
			get
			{
				return this._PortalCustomerKingAdministratieCode;
			}
			set
			{
				if ((this._PortalCustomerKingAdministratieCode != value))
				{
					this.SendPropertyChanging();
					this._PortalCustomerKingAdministratieCode = value;
					this.SendPropertyChanged("PortalCustomerKingAdministratieCode");
				}
			}
		}
		
		/// <summary>
		/// Parent side of FK_UserAccess_UserID, joining this ID to UserAccess.UserID. DeleteRule
		/// records the database's CASCADE rule for when a user row is deleted.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="FK_UserAccess_UserID", Storage="_UserAccess", ThisKey="ID", OtherKey="UserID", DeleteRule="CASCADE")]
		public EntitySet<UserAccess> UserAccess
		{
			get
			{
				return this._UserAccess;
			}
			set
			{
				// Assign replaces the contents of the existing set rather than the set object. The
				// attach and detach callbacks therefore fire, and the set built in the constructor
				// stays in use.
				this._UserAccess.Assign(value);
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
		
		/// <summary>
		/// Raises PropertyChanging on this User, then lets the UserAccess.Users setter record the
		/// back reference and copy this ID into UserID.
		/// </summary>
		private void attach_UserAccess(UserAccess entity)
		{
			this.SendPropertyChanging();
			entity.Users = this;
		}
		
		/// <summary>
		/// Clearing Users sets the access row's UserID to 0, and with DeleteOnNull that row is
		/// deleted on the next submit.
		/// </summary>
		private void detach_UserAccess(UserAccess entity)
		{
			this.SendPropertyChanging();
			entity.Users = null;
		}
	}
	
	/// <summary>
	/// A named workflow rule scoped to a KingConfigID, with an Active flag and two free-text filter
	/// columns, owning a set of ApproverRuleMatch rows.
	/// </summary>
	[global::System.Data.Linq.Mapping.TableAttribute(Name="WorkflowRules")]
	public class WorkflowRule : INotifyPropertyChanging, INotifyPropertyChanged
	{
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private long _ID;
		
		/// <summary>
		/// NOT NULL bool, so a new rule holds false until set.
		/// </summary>
		private bool _Active;
		
		private long _KingConfigID;
		
		private string _Name;
		
		/// <summary>
		/// Up to 4000 characters, like FilterCriteria below. The entity only stores these strings
		/// and does not interpret them.
		/// </summary>
		private string _PersonFilterCriteria;
		
		private string _FilterCriteria;

		private EntitySet<ApproverRuleMatch> _ApproverRuleMatches;

		public WorkflowRule()
		{
			// The callbacks set or clear ApproverRuleMatch.WorkflowRule whenever an item enters or
			// leaves the set.
			this._ApproverRuleMatches = new EntitySet<ApproverRuleMatch>(new Action<ApproverRuleMatch>(this.attach_ApproverRuleMatches), new Action<ApproverRuleMatch>(this.detach_ApproverRuleMatches));
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="BigInt NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
		public long ID
		{
			get
			{
				return this._ID;
			}
			set
			{
				if ((this._ID != value))
				{
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Active", DbType="Bit NOT NULL")]
		public bool Active
		{
			get
			{
				return this._Active;
			}
			set
			{
				if ((this._Active != value))
				{
					this.SendPropertyChanging();
					this._Active = value;
					this.SendPropertyChanged("Active");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingConfigID", DbType="BigInt NOT NULL")]
		public long KingConfigID
		{
			get
			{
				return this._KingConfigID;
			}
			set
			{
				if ((this._KingConfigID != value))
				{
					this.SendPropertyChanging();
					this._KingConfigID = value;
					this.SendPropertyChanged("KingConfigID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Name", DbType="NVarChar(200) NOT NULL", CanBeNull=false)]
		public string Name
		{
			get
			{
				return this._Name;
			}
			set
			{
				if ((this._Name != value))
				{
					this.SendPropertyChanging();
					this._Name = value;
					this.SendPropertyChanged("Name");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PersonFilterCriteria", DbType="NVarChar(4000)")]
		public string PersonFilterCriteria
		{
			get
			{
				return this._PersonFilterCriteria;
			}
			set
			{
				if ((this._PersonFilterCriteria != value))
				{
					this.SendPropertyChanging();
					this._PersonFilterCriteria = value;
					this.SendPropertyChanged("PersonFilterCriteria");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_FilterCriteria", DbType="NVarChar(4000)")]
		public string FilterCriteria
		{
			get
			{
				return this._FilterCriteria;
			}
			set
			{
				if ((this._FilterCriteria != value))
				{
					this.SendPropertyChanging();
					this._FilterCriteria = value;
					this.SendPropertyChanged("FilterCriteria");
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
		
		/// <summary>
		/// Parent side, joining this ID to ApproverRuleMatch.RuleID. Unlike the User association,
		/// it declares no delete rule.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="WorkflowRule_ApproverRuleMatch", Storage="_ApproverRuleMatches", ThisKey="ID", OtherKey="RuleID")]
		public EntitySet<ApproverRuleMatch> ApproverRuleMatches
		{
			get { return this._ApproverRuleMatches; }
			// Assign refills the existing set, so the attach and detach callbacks run for the
			// items it adds or removes.
			set { this._ApproverRuleMatches.Assign(value); }
		}

		/// <summary>
		/// Raises PropertyChanging on the rule, then sets the match's WorkflowRule back reference
		/// to this rule.
		/// </summary>
		private void attach_ApproverRuleMatches(ApproverRuleMatch entity)
		{
			this.SendPropertyChanging();
			entity.WorkflowRule = this;
		}

		/// <summary>
		/// Raises PropertyChanging on the rule, then clears the match's back reference as it leaves
		/// the set.
		/// </summary>
		private void detach_ApproverRuleMatches(ApproverRuleMatch entity)
		{
			this.SendPropertyChanging();
			entity.WorkflowRule = null;
		}

		/// <summary>
		/// Same helper as in User and UserAccess: new args on each call, and nothing raised without
		/// subscribers.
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
