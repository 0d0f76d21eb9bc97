namespace SQL
{
	using System.ComponentModel;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;


	[global::System.Data.Linq.Mapping.TableAttribute(Name="Keyword")]
	public class Keyword : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(string.Empty);

		private long _ID;

		private string _FilterType;

		private string _Keyword1;

		private string _CreditorNumber;

		private string _LedgerNumber;

		private string _AdministratieCode;

		private bool _SetLedger;

		private bool _SetCreditor;

		private string _ExtraCreditorNumber;

		private bool _GenerateSplitrow;

		private string _CreditorType;

		private System.Nullable<bool> _SetVATCode;

		private System.Nullable<bool> _GenerateSplitRowVAT;

		private string _KingVATCode;

		private System.Nullable<bool> _SetJournalRowDescription;

		private string _JournalRowDescription;

		private string _KeywordType;

		private System.Nullable<bool> _SetWarehouseCreditor;

		public Keyword()
		{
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_FilterType", DbType="NVarChar(20) NOT NULL", CanBeNull=false)]
		public string FilterType
		{
			get
			{
				return this._FilterType;
			}
			set
			{
				if ((this._FilterType != value))
				{
					this.SendPropertyChanging();
					this._FilterType = value;
					this.SendPropertyChanged("FilterType");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Name="Keyword", Storage="_Keyword1", DbType="NVarChar(4000) NOT NULL", CanBeNull=false)]
		public string Keyword1
		{
			get
			{
				return this._Keyword1;
			}
			set
			{
				if ((this._Keyword1 != value))
				{
					this.SendPropertyChanging();
					this._Keyword1 = value;
					this.SendPropertyChanged("Keyword1");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreditorNumber", DbType="NVarChar(100) NOT NULL", CanBeNull=false)]
		public string CreditorNumber
		{
			get
			{
				return this._CreditorNumber;
			}
			set
			{
				if ((this._CreditorNumber != value))
				{
					this.SendPropertyChanging();
					this._CreditorNumber = value;
					this.SendPropertyChanged("CreditorNumber");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LedgerNumber", DbType="NVarChar(100)")]
		public string LedgerNumber
		{
			get
			{
				return this._LedgerNumber;
			}
			set
			{
				if ((this._LedgerNumber != value))
				{
					this.SendPropertyChanging();
					this._LedgerNumber = value;
					this.SendPropertyChanged("LedgerNumber");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AdministratieCode", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
		public string AdministratieCode
		{
			get
			{
				return this._AdministratieCode;
			}
			set
			{
				if ((this._AdministratieCode != value))
				{
					this.SendPropertyChanging();
					this._AdministratieCode = value;
					this.SendPropertyChanged("AdministratieCode");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetLedger", DbType="Bit NOT NULL")]
		public bool SetLedger
		{
			get
			{
				return this._SetLedger;
			}
			set
			{
				if ((this._SetLedger != value))
				{
					this.SendPropertyChanging();
					this._SetLedger = value;
					this.SendPropertyChanged("SetLedger");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetCreditor", DbType="Bit NOT NULL")]
		public bool SetCreditor
		{
			get
			{
				return this._SetCreditor;
			}
			set
			{
				if ((this._SetCreditor != value))
				{
					this.SendPropertyChanging();
					this._SetCreditor = value;
					this.SendPropertyChanged("SetCreditor");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ExtraCreditorNumber", DbType="NVarChar(100)")]
		public string ExtraCreditorNumber
		{
			get
			{
				return this._ExtraCreditorNumber;
			}
			set
			{
				if ((this._ExtraCreditorNumber != value))
				{
					this.SendPropertyChanging();
					this._ExtraCreditorNumber = value;
					this.SendPropertyChanged("ExtraCreditorNumber");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_GenerateSplitrow", DbType="Bit NOT NULL")]
		public bool GenerateSplitrow
		{
			get
			{
				return this._GenerateSplitrow;
			}
			set
			{
				if ((this._GenerateSplitrow != value))
				{
					this.SendPropertyChanging();
					this._GenerateSplitrow = value;
					this.SendPropertyChanged("GenerateSplitrow");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreditorType", DbType="NVarChar(20) NOT NULL", CanBeNull=false)]
		public string CreditorType
		{
			get
			{
				return this._CreditorType;
			}
			set
			{
				if ((this._CreditorType != value))
				{
					this.SendPropertyChanging();
					this._CreditorType = value;
					this.SendPropertyChanged("CreditorType");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetVATCode", DbType="Bit")]
		public System.Nullable<bool> SetVATCode
		{
			get
			{
				return this._SetVATCode;
			}
			set
			{
				if ((this._SetVATCode != value))
				{
					this.SendPropertyChanging();
					this._SetVATCode = value;
					this.SendPropertyChanged("SetVATCode");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_GenerateSplitRowVAT", DbType="Bit")]
		public System.Nullable<bool> GenerateSplitRowVAT
		{
			get
			{
				return this._GenerateSplitRowVAT;
			}
			set
			{
				if ((this._GenerateSplitRowVAT != value))
				{
					this.SendPropertyChanging();
					this._GenerateSplitRowVAT = value;
					this.SendPropertyChanged("GenerateSplitRowVAT");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingVATCode", DbType="NVarChar(8)")]
		public string KingVATCode
		{
			get
			{
				return this._KingVATCode;
			}
			set
			{
				if ((this._KingVATCode != value))
				{
					this.SendPropertyChanging();
					this._KingVATCode = value;
					this.SendPropertyChanged("KingVATCode");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetJournalRowDescription", DbType="Bit")]
		public System.Nullable<bool> SetJournalRowDescription
		{
			get
			{
				return this._SetJournalRowDescription;
			}
			set
			{
				if ((this._SetJournalRowDescription != value))
				{
					this.SendPropertyChanging();
					this._SetJournalRowDescription = value;
					this.SendPropertyChanged("SetJournalRowDescription");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_JournalRowDescription", DbType="NVarChar(50)")]
		public string JournalRowDescription
		{
			get
			{
				return this._JournalRowDescription;
			}
			set
			{
				if ((this._JournalRowDescription != value))
				{
					this.SendPropertyChanging();
					this._JournalRowDescription = value;
					this.SendPropertyChanged("JournalRowDescription");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KeywordType", DbType="NVarChar(8)")]
		public string KeywordType
		{
			get
			{
				return this._KeywordType;
			}
			set
			{
				if ((this._KeywordType != value))
				{
					this.SendPropertyChanging();
					this._KeywordType = value;
					this.SendPropertyChanged("KeywordType");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SetWarehouseCreditor", DbType="Bit")]
		public System.Nullable<bool> SetWarehouseCreditor
		{
			get
			{
				return this._SetWarehouseCreditor;
			}
			set
			{
				if ((this._SetWarehouseCreditor != value))
				{
					this.SendPropertyChanging();
					this._SetWarehouseCreditor = value;
					this.SendPropertyChanged("SetWarehouseCreditor");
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
