/*
 * Maps one row of the SplitRowConfig table to a LINQ to SQL entity with change notification. Each
 * setter compares the new value with its backing field and, only on a difference, raises
 * PropertyChanging, stores the value, then raises PropertyChanged with the property name. The
 * class has no associations, so no setter throws and no field is written from elsewhere. Apart
 * from the ID and the nullable flags, every value, including the quantity, cost and amount fields,
 * is held as text, and nothing here parses or validates it.
 */
using System;
using System.ComponentModel; 
using System.Data.Linq;
using System.Data.Linq.Mapping;
using System.Linq.Expressions;

namespace SQL
{
    /// <summary>
    /// Binds instances to the SplitRowConfig table. Storage on each Column lets LINQ to SQL fill
    /// the private fields directly when loading rows, without running the setters or raising
    /// events.
    /// </summary>
    [global::System.Data.Linq.Mapping.TableAttribute(Name="SplitRowConfig")]
    public class SplitRowConfig : INotifyPropertyChanging, INotifyPropertyChanged
    {
        /// <summary>
        /// One empty-name args instance is reused for every PropertyChanging event, so that event
        /// never names the property about to change.
        /// </summary>
        private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);

        private long _ID;
        private string _CreditorNumber;
        private string _AdministratieCode;
        private string _SupplierArticleNumber;
        private string _VATPercentage;
        private string _InvoiceQuantity;
        private string _InvoiceCost;
        private string _LineDescription;
        private string _MatchType;
        private string _LineAmount;
        private string _VATTotal;
        private System.Nullable<bool> _LineIncludesVAT;
        private System.Nullable<bool> _Enabled;
        private System.Nullable<bool> _UseColumnId;
        private System.Nullable<bool> _FirstLineAreValues;
        private System.Nullable<bool> _TrimDescription;
        private string _FileType;
        public SplitRowConfig()
        {
        }

        /// <summary>
        /// The database generates the ID on insert, and AutoSync.OnInsert writes the new identity
        /// back into _ID after SubmitChanges.
        /// </summary>
        [Column(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="BigInt NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
        public long ID
        {
            get
            {
                return this._ID;
            }
            set
            {
                // Assigning the value already held raises neither event.
                if ((this._ID != value))
                {
                    // Changing must be raised before the store so listeners still see the old
                    // value; swapping the order would let them record the new one as the original.
                    this.SendPropertyChanging();
                    this._ID = value;
                    this.SendPropertyChanged("ID");
                }
            }
        }

        /// <summary>
        /// CanBeNull=false and NOT NULL declare that this column always holds a value, but the
        /// setter accepts null without checking. A non-null value must be set before the row is
        /// inserted.
        /// </summary>
        [Column(Storage="_CreditorNumber", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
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

        /// <summary>
        /// Along with CreditorNumber, this is one of only two required text columns in the table;
        /// every other string may be null.
        /// </summary>
        [Column(Storage="_AdministratieCode", DbType="NVarChar(50) NOT NULL", CanBeNull=false)]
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

        [Column(Storage="_SupplierArticleNumber", DbType="NVarChar(50)")]
        public string SupplierArticleNumber
        {
            get
            {
                return this._SupplierArticleNumber;
            }
            set
            {
                if ((this._SupplierArticleNumber != value))
                {
                    this.SendPropertyChanging();
                    this._SupplierArticleNumber = value;
                    this.SendPropertyChanged("SupplierArticleNumber");
                }
            }
        }

        /// <summary>
        /// Values are compared as strings, so "21" and "21.0" count as different and raise events
        /// even if they mean the same number.
        /// </summary>
        [Column(Storage="_VATPercentage", DbType="NVarChar(50)")]
        public string VATPercentage
        {
            get
            {
                return this._VATPercentage;
            }
            set
            {
                if ((this._VATPercentage != value))
                {
                    this.SendPropertyChanging();
                    this._VATPercentage = value;
                    this.SendPropertyChanged("VATPercentage");
                }
            }
        }

        /// <summary>
        /// Stored as text in NVarChar(50). Setting "01" over "1" raises both events, because the
        /// comparison is by characters, not by numeric value.
        /// </summary>
        [Column(Storage="_InvoiceQuantity", DbType="NVarChar(50)")]
        public string InvoiceQuantity
        {
            get
            {
                return this._InvoiceQuantity;
            }
            set
            {
                if ((this._InvoiceQuantity != value))
                {
                    this.SendPropertyChanging();
                    this._InvoiceQuantity = value;
                    this.SendPropertyChanged("InvoiceQuantity");
                }
            }
        }

        [Column(Storage="_InvoiceCost", DbType="NVarChar(50)")]
        public string InvoiceCost
        {
            get
            {
                return this._InvoiceCost;
            }
            set
            {
                if ((this._InvoiceCost != value))
                {
                    this.SendPropertyChanging();
                    this._InvoiceCost = value;
                    this.SendPropertyChanged("InvoiceCost");
                }
            }
        }

        [Column(Storage="_LineDescription", DbType="NVarChar(50)")]
        public string LineDescription
        {
            get
            {
                return this._LineDescription;
            }
            set
            {
                if ((this._LineDescription != value))
                {
                    this.SendPropertyChanging();
                    this._LineDescription = value;
                    this.SendPropertyChanged("LineDescription");
                }
            }
        }

        [Column(Storage="_MatchType", DbType="NVarChar(50)")]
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

        [Column(Storage="_LineAmount", DbType="NVarChar(50)")]
        public string LineAmount
        {
            get
            {
                return this._LineAmount;
            }
            set
            {
                if ((this._LineAmount != value))
                {
                    this.SendPropertyChanging();
                    this._LineAmount = value;
                    this.SendPropertyChanged("LineAmount");
                }
            }
        }

        [Column(Storage="_VATTotal", DbType="NVarChar(50)")]
        public string VATTotal
        {
            get
            {
                return this._VATTotal;
            }
            set
            {
                if ((this._VATTotal != value))
                {
                    this.SendPropertyChanging();
                    this._VATTotal = value;
                    this.SendPropertyChanged("VATTotal");
                }
            }
        }

        /// <summary>
        /// Nullable&lt;bool&gt; gives three states. Going from null to false raises events, and
        /// null stays distinct from false in the column.
        /// </summary>
        [Column(Storage="_LineIncludesVAT", DbType="Bit")]
        public System.Nullable<bool> LineIncludesVAT
        {
            get
            {
                return this._LineIncludesVAT;
            }
            set
            {
                if ((this._LineIncludesVAT != value))
                {
                    this.SendPropertyChanging();
                    this._LineIncludesVAT = value;
                    this.SendPropertyChanged("LineIncludesVAT");
                }
            }
        }

        [Column(Storage="_Enabled", DbType="Bit")]
        public System.Nullable<bool> Enabled
        {
            get
            {
                return this._Enabled;
            }
            set
            {
                if ((this._Enabled != value))
                {
                    this.SendPropertyChanging();
                    this._Enabled = value;
                    this.SendPropertyChanged("Enabled");
                }
            }
        }

        [Column(Storage="_UseColumnId", DbType="Bit")]
        public System.Nullable<bool> UseColumnId
        {
            get
            {
                return this._UseColumnId;
            }
            set
            {
                if ((this._UseColumnId != value))
                {
                    this.SendPropertyChanging();
                    this._UseColumnId = value;
                    this.SendPropertyChanged("UseColumnId");
                }
            }
        }

        [Column(Storage="_FirstLineAreValues", DbType="Bit")]
        public System.Nullable<bool> FirstLineAreValues
        {
            get
            {
                return this._FirstLineAreValues;
            }
            set
            {
                if ((this._FirstLineAreValues != value))
                {
                    this.SendPropertyChanging();
                    this._FirstLineAreValues = value;
                    this.SendPropertyChanged("FirstLineAreValues");
                }
            }
        }

        [Column(Storage="_TrimDescription", DbType="Bit")]
        public System.Nullable<bool> TrimDescription
        {
            get
            {
                return this._TrimDescription;
            }
            set
            {
                if ((this._TrimDescription != value))
                {
                    this.SendPropertyChanging();
                    this._TrimDescription = value;
                    this.SendPropertyChanged("TrimDescription");
                }
            }
        }

        /// <summary>
        /// The column allows at most three characters; the setter does not enforce this, so a
        /// longer value is only rejected or cut by the database.
        /// </summary>
        [Column(Storage="_FileType", DbType="NVarChar(3)")]
        public string FileType
        {
            get
            {
                return this._FileType;
            }
            set
            {
                if ((this._FileType != value))
                {
                    this.SendPropertyChanging();
                    this._FileType = value;
                    this.SendPropertyChanged("FileType");
                }
            }
        }

        public event PropertyChangingEventHandler PropertyChanging;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Returns without doing anything when no handler is attached; otherwise passes the shared
        /// empty-name args.
        /// </summary>
        protected virtual void SendPropertyChanging()
        {
            if ((this.PropertyChanging != null))
            {
                this.PropertyChanging(this, emptyChangingEventArgs);
            }
        }

        /// <summary>
        /// Creates new args per call carrying the literal name passed by the setter, which must
        /// match the property name for bound listeners to react.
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
