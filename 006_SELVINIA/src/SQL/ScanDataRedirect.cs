/*
 * Maps each row of the ScanDataRedirect database table to an object through LINQ to SQL column
 * attributes. Every property setter follows the same sequence: it ignores an assignment equal to
 * the stored value, calls a partial Changing hook with the incoming value, raises
 * PropertyChanging, stores the value, raises PropertyChanged with the property name, and then
 * calls a partial Changed hook. Because PropertyChanging fires before the field changes, a
 * change-tracking listener such as a DataContext can still read the old value at that moment.
 */
namespace SQL
{
	using System;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;

	[Table(Name="ScanDataRedirect")]
	public partial class ScanDataRedirect : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		/// <summary>
		/// One shared instance whose property name is empty, so PropertyChanging listeners cannot
		/// tell from the arguments which property is about to change.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		/// <summary>
		/// Holds the identity value; it stays 0 on a new object until an insert reads the generated
		/// key back.
		/// </summary>
		private long _ID;
		
		private string _CreditorNumber;
		
		private string _OldVAT;
		
		private string _NewVAT;
		
		private string _InvoiceNumberStyle;
		
		private string _OldExternalCustomerID;
		
		private string _NewExternalCustomerID;

        private string _AdministratieCode;

        /// <summary>
        /// Null means the Int column holds no value for this row.
        /// </summary>
        private System.Nullable<int> _CustomPaymentConditionType;

        #region Extensibility Method Definitions
        /// <summary>
        /// If no other part of this partial class gives these hooks a body, every call to them
        /// below does nothing.
        /// </summary>
        partial void OnCreated();
        partial void OnIDChanging(long value);
        partial void OnIDChanged();
        partial void OnCreditorNumberChanging(string value);
        partial void OnCreditorNumberChanged();
        partial void OnOldVATChanging(string value);
        partial void OnOldVATChanged();
        partial void OnNewVATChanging(string value);
        partial void OnNewVATChanged();
        partial void OnInvoiceNumberStyleChanging(string value);
        partial void OnInvoiceNumberStyleChanged();
        partial void OnOldExternalCustomerIDChanging(string value);
        partial void OnOldExternalCustomerIDChanged();
        partial void OnNewExternalCustomerIDChanging(string value);
        partial void OnNewExternalCustomerIDChanged();
        partial void OnAdministratieCodeChanging(string value);
        partial void OnAdministratieCodeChanged();
        partial void OnCustomPaymentConditionTypeChanging(System.Nullable<int> value);
        partial void OnCustomPaymentConditionTypeChanged();
        #endregion
		
		/// <summary>
		/// Only runs the OnCreated hook, so ID starts at 0, CustomPaymentConditionType at null and
		/// every string at null.
		/// </summary>
		public ScanDataRedirect()
		{
			OnCreated();
		}
		
		/// <summary>
		/// AutoSync OnInsert together with IsDbGenerated means the database assigns this key and it
		/// is read back after an insert.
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
				// Assigning the current value again raises no events and calls no hooks.
				if ((this._ID != value))
				{
					// The hook receives the new value while the field still holds the old one.
					this.OnIDChanging(value);
					// This must come before the assignment so a listener can capture the original
					// value for change tracking.
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
					this.OnIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreditorNumber", DbType="NVarChar(100)")]
		public string CreditorNumber
		{
			get
			{
				return this._CreditorNumber;
			}
			set
			{
				// String != compares content, so assigning an equal but separate string instance
				// counts as no change.
				if ((this._CreditorNumber != value))
				{
					this.OnCreditorNumberChanging(value);
					this.SendPropertyChanging();
					this._CreditorNumber = value;
					this.SendPropertyChanged("CreditorNumber");
					this.OnCreditorNumberChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_OldVAT", DbType="NVarChar(100)")]
		public string OldVAT
		{
			get
			{
				return this._OldVAT;
			}
			set
			{
				if ((this._OldVAT != value))
				{
					this.OnOldVATChanging(value);
					this.SendPropertyChanging();
					this._OldVAT = value;
					this.SendPropertyChanged("OldVAT");
					this.OnOldVATChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NewVAT", DbType="NVarChar(100)")]
		public string NewVAT
		{
			get
			{
				return this._NewVAT;
			}
			set
			{
				if ((this._NewVAT != value))
				{
					this.OnNewVATChanging(value);
					this.SendPropertyChanging();
					this._NewVAT = value;
					this.SendPropertyChanged("NewVAT");
					this.OnNewVATChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceNumberStyle", DbType="NVarChar(100)")]
		public string InvoiceNumberStyle
		{
			get
			{
				return this._InvoiceNumberStyle;
			}
			set
			{
				if ((this._InvoiceNumberStyle != value))
				{
					this.OnInvoiceNumberStyleChanging(value);
					this.SendPropertyChanging();
					this._InvoiceNumberStyle = value;
					this.SendPropertyChanged("InvoiceNumberStyle");
					this.OnInvoiceNumberStyleChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_OldExternalCustomerID", DbType="NVarChar(100)")]
		public string OldExternalCustomerID
		{
			get
			{
				return this._OldExternalCustomerID;
			}
			set
			{
				if ((this._OldExternalCustomerID != value))
				{
					this.OnOldExternalCustomerIDChanging(value);
					this.SendPropertyChanging();
					this._OldExternalCustomerID = value;
					this.SendPropertyChanged("OldExternalCustomerID");
					this.OnOldExternalCustomerIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NewExternalCustomerID", DbType="NVarChar(100)")]
		public string NewExternalCustomerID
		{
			get
			{
				return this._NewExternalCustomerID;
			}
			set
			{
				if ((this._NewExternalCustomerID != value))
				{
					this.OnNewExternalCustomerIDChanging(value);
					this.SendPropertyChanging();
					this._NewExternalCustomerID = value;
					this.SendPropertyChanged("NewExternalCustomerID");
					this.OnNewExternalCustomerIDChanged();
				}
			}
		}

        /// <summary>
        /// The column is declared as 50 characters, while the other text columns here allow 100,
        /// and the setter does not check the length.
        /// </summary>
        [global::System.Data.Linq.Mapping.ColumnAttribute(Storage = "_AdministratieCode", DbType = "NVarChar(50)")]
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
                    this.OnAdministratieCodeChanging(value);
                    this.SendPropertyChanging();
                    this._AdministratieCode = value;
                    this.SendPropertyChanged("AdministratieCode");
                    this.OnAdministratieCodeChanged();
                }
            }
        }

        [global::System.Data.Linq.Mapping.ColumnAttribute(Storage = "_CustomPaymentConditionType", DbType = "Int")]
        public System.Nullable<int> CustomPaymentConditionType
        {
            get
            {
                return this._CustomPaymentConditionType;
            }
            set
            {
                // Lifted nullable comparison: null to 5 counts as a change and raises events, but
                // null to null does not.
                if ((this._CustomPaymentConditionType != value))
                {
                    this.OnCustomPaymentConditionTypeChanging(value);
                    this.SendPropertyChanging();
                    this._CustomPaymentConditionType = value;
                    this.SendPropertyChanged("CustomPaymentConditionType");
                    this.OnCustomPaymentConditionTypeChanged();
                }
            }
        }
		
		/// <summary>
		/// Raised before a field changes, always with emptyChangingEventArgs.
		/// </summary>
		public event PropertyChangingEventHandler PropertyChanging;
		
		/// <summary>
		/// Raised after a field changes, carrying that property's name.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;
		
		/// <summary>
		/// Does nothing when there are no subscribers; being virtual lets a subclass change how the
		/// notification is sent.
		/// </summary>
		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		/// <summary>
		/// Builds new arguments on each call, because unlike the changing event this one carries
		/// the property name.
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
