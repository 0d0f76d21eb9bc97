namespace SQL
{
	using System.ComponentModel;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;


	[global::System.Data.Linq.Mapping.TableAttribute(Name="ApproverRuleMatch")]
	public class ApproverRuleMatch : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(string.Empty);

		private long _ID;

		private bool _IsActive;

		private long _RuleID;

		private System.Nullable<long> _ApproverID;

		private string _MatchType;

		private string _ApproverGroup;

		private System.Nullable<int> _ApproveOrder;

		private System.Nullable<bool> _DoNotBlockInvoice;

		private System.Nullable<int> _MinimumApprovers;

		private System.Nullable<int> _ApproverGroupOrder;

		private System.Nullable<decimal> _MaxApprovalValue;

		private EntityRef<WorkflowRule> _WorkflowRule;
		
		public ApproverRuleMatch()
		{
			this._WorkflowRule = default(EntityRef<WorkflowRule>);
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_IsActive", DbType="Bit NOT NULL")]
		public bool IsActive
		{
			get
			{
				return this._IsActive;
			}
			set
			{
				if ((this._IsActive != value))
				{
					this.SendPropertyChanging();
					this._IsActive = value;
					this.SendPropertyChanged("IsActive");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_RuleID", DbType="BigInt NOT NULL")]
		public long RuleID
		{
			get
			{
				return this._RuleID;
			}
			set
			{
				if ((this._RuleID != value))
				{
					if (this._WorkflowRule.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._RuleID = value;
					this.SendPropertyChanged("RuleID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverID", DbType="BigInt")]
		public System.Nullable<long> ApproverID
		{
			get
			{
				return this._ApproverID;
			}
			set
			{
				if ((this._ApproverID != value))
				{
					this.SendPropertyChanging();
					this._ApproverID = value;
					this.SendPropertyChanged("ApproverID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MatchType", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
		public string MatchType
		{
			get
			{
				return this._MatchType;
			}
			set
			{
				if ((this._MatchType != value))
				{
					this.SendPropertyChanging();
					this._MatchType = value;
					this.SendPropertyChanged("MatchType");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproverGroup", DbType="NVarChar(100)")]
		public string ApproverGroup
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveOrder", DbType="Int")]
		public System.Nullable<int> ApproveOrder
		{
			get
			{
				return this._ApproveOrder;
			}
			set
			{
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
				if ((this._DoNotBlockInvoice != value))
				{
					this.SendPropertyChanging();
					this._DoNotBlockInvoice = value;
					this.SendPropertyChanged("DoNotBlockInvoice");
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MaxApprovalValue", DbType="Decimal(18,2)")]
		public System.Nullable<decimal> MaxApprovalValue
		{
			get
			{
				return this._MaxApprovalValue;
			}
			set
			{
				if ((this._MaxApprovalValue != value))
				{
					this.SendPropertyChanging();
					this._MaxApprovalValue = value;
					this.SendPropertyChanged("MaxApprovalValue");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="WorkflowRule_ApproverRuleMatch", Storage="_WorkflowRule", ThisKey="RuleID", OtherKey="ID", IsForeignKey=true)]
		public WorkflowRule WorkflowRule
		{
			get
			{
				return this._WorkflowRule.Entity;
			}
			set
			{
				WorkflowRule previousValue = this._WorkflowRule.Entity;
				if (((previousValue != value) 
							|| (this._WorkflowRule.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._WorkflowRule.Entity = null;
						previousValue.ApproverRuleMatches.Remove(this);
					}
					this._WorkflowRule.Entity = value;
					if ((value != null))
					{
						value.ApproverRuleMatches.Add(this);
						this._RuleID = value.ID;
					}
					else
					{
						this._RuleID = default(long);
					}
					this.SendPropertyChanged("WorkflowRule");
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
		
		protected virtual void SendPropertyChanged(string propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
#pragma warning restore 1591
