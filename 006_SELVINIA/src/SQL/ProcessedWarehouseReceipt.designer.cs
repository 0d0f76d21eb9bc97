namespace SQL
{
	using System.ComponentModel;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;


	[global::System.Data.Linq.Mapping.TableAttribute(Name="ProcessedWarehouseReceipts")]
	public class ProcessedWarehouseReceipt : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(string.Empty);

		private long _ID;

		private long _ScannedInvoiceID;

		private string _ReceiptNumber;

		private string _ArticleNumber;

		private System.Nullable<decimal> _InvoiceStock;

		private System.Nullable<decimal> _InvoicePrice;

		private string _RowNumber;

		public ProcessedWarehouseReceipt()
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ScannedInvoiceID", DbType="BigInt NOT NULL")]
		public long ScannedInvoiceID
		{
			get
			{
				return this._ScannedInvoiceID;
			}
			set
			{
				if ((this._ScannedInvoiceID != value))
				{
					this.SendPropertyChanging();
					this._ScannedInvoiceID = value;
					this.SendPropertyChanged("ScannedInvoiceID");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ReceiptNumber", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
		public string ReceiptNumber
		{
			get
			{
				return this._ReceiptNumber;
			}
			set
			{
				if ((this._ReceiptNumber != value))
				{
					this.SendPropertyChanging();
					this._ReceiptNumber = value;
					this.SendPropertyChanged("ReceiptNumber");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ArticleNumber", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
		public string ArticleNumber
		{
			get
			{
				return this._ArticleNumber;
			}
			set
			{
				if ((this._ArticleNumber != value))
				{
					this.SendPropertyChanging();
					this._ArticleNumber = value;
					this.SendPropertyChanged("ArticleNumber");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceStock", DbType="Decimal(19,3)")]
		public System.Nullable<decimal> InvoiceStock
		{
			get
			{
				return this._InvoiceStock;
			}
			set
			{
				if ((this._InvoiceStock != value))
				{
					this.SendPropertyChanging();
					this._InvoiceStock = value;
					this.SendPropertyChanged("InvoiceStock");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoicePrice", DbType="Decimal(19,3)")]
		public System.Nullable<decimal> InvoicePrice
		{
			get
			{
				return this._InvoicePrice;
			}
			set
			{
				if ((this._InvoicePrice != value))
				{
					this.SendPropertyChanging();
					this._InvoicePrice = value;
					this.SendPropertyChanged("InvoicePrice");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_RowNumber", DbType="NVarChar(3) NOT NULL", CanBeNull=false)]
		public string RowNumber
		{
			get
			{
				return this._RowNumber;
			}
			set
			{
				if ((this._RowNumber != value))
				{
					this.SendPropertyChanging();
					this._RowNumber = value;
					this.SendPropertyChanged("RowNumber");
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
