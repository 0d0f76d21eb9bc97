/*
 * Maps one row of the BatchScannedInvoices table to an object that LINQ to SQL can load, track and
 * write back. Each column is a private field behind a property. The setter does nothing when the
 * value is unchanged; otherwise it raises PropertyChanging, stores the value, then raises
 * PropertyChanged with the property name. A DataContext watching these events can therefore record
 * the row as modified. Two child collections are EntitySets joined on ID, and their attach and
 * detach callbacks point each child at this invoice or clear that link as items enter or leave a
 * set. Most invoice figures and dates are kept as bounded text, while Total, VATTarriff and
 * VATTotal are decimal columns with two places after the point.
 */
namespace SQL
{
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	/// <summary>
	/// Every property below with a Column attribute names a Storage field, so when LINQ to SQL
	/// materializes a row it writes those private fields directly rather than going through the
	/// setters, and no change events fire during loading.
	/// </summary>
	[global::System.Data.Linq.Mapping.TableAttribute(Name="BatchScannedInvoices")]
	public class BatchScannedInvoice : INotifyPropertyChanging, INotifyPropertyChanged
	{
		/// <summary>
		/// One instance is shared by every PropertyChanging raise on every object, so no allocation
		/// happens per set. Its empty name tells listeners only that something on this object is
		/// about to change, not which property.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);

		/// <summary>
		/// Holds zero on a newly constructed object until the database assigns the identity value
		/// on insert.
		/// </summary>
		private long _ID;
		private string _PDFLocation;
		private string _VATNumber;
		private string _CreditorNumber;
		private string _CustomerName;
		private string _ExternalCustomerID;
		private string _ExternalInvoiceID;
		private string _InvoiceDate;
		/// <summary>
		/// The amount as text, limited to 17 characters by its column, kept apart from the decimal
		/// _Total further down. Nothing in this class converts between the two or keeps them equal.
		/// </summary>
		private string _InvoiceTotal;
		private string _InvoiceVATTarriff;
		private string _KingVATCode;
		private string _InvoiceVATTotal;
		private string _LedgerNumber;
		/// <summary>
		/// Nullable flags have three states, and null and false are distinct both here and in the
		/// Bit column, so any reader must decide how to treat null.
		/// </summary>
		private System.Nullable<bool> _SkipInvoice;
		private string _InvoiceDescription;
		private string _PaymentDescription;
		private System.Nullable<bool> _UseMiscCreditor;
		private string _JournalRowDescription;
		private System.Nullable<int> _FactuurStatus;
		private System.Nullable<long> _KingConfigID;
		private string _InvoiceBookingDate;
		private string _InvoiceDueDate;
		private System.Nullable<long> _ImportUserID;
		private System.Nullable<long> _EditUserID;
		private System.Nullable<long> _ApproveUserID;
		private System.Nullable<long> _ExportUserID;
		private System.Nullable<bool> _isUsed;
		private System.Nullable<long> _isUsedByID;
		private System.Nullable<bool> _isApproved;
		private string _CustomXMLLocation;
		private string _InvoiceType;
		private string _DAIngelezen;
		private string _FAIngelezen;
		private string _KingPDFLocation;
		private string _DAExternID;
		private System.Nullable<bool> _BlockInKing;
		private System.Nullable<int> _MatchNumberType;
		private string _InvoiceCostBookingDate;
		private System.Nullable<bool> _isReadyForExport;
		private string _ItemNumber;
		private string _CurrencyCode;
		private string _JournalrowReferenceNumber;
		private System.Nullable<bool> _NotSureAboutVATCode;
		private string _TemporaryPDFLocation;
		private string _ProcessorQuestion;
		private string _UBLLocation;
		private string _BlockInKingComments;
		private string _ExcelLocation;
		private System.Nullable<bool> _DirectDebitInvoice;
		private string _WarehouseCreditorNumber;
		/// <summary>
		/// These three are decimals stored as Decimal(18,2): at most 16 digits before the point and
		/// 2 after.
		/// </summary>
		private System.Nullable<decimal> _Total;
		private System.Nullable<decimal> _VATTarriff;
		private System.Nullable<decimal> _VATTotal;
		private System.Nullable<long> _EditedByApproverID;
		private string _EditedFields;
		private System.Nullable<int> _CustomPaymentConditionType;
		/// <summary>
		/// Both EntitySets are created once in the constructor and never replaced; the association
		/// setters only change their contents.
		/// </summary>
		private EntitySet<ApproveInvoice> _ApproveInvoices;
		private EntitySet<SplitInvoiceTotal> _SplitInvoiceTotals;

		/// <summary>
		/// Wires each EntitySet to its attach and detach callbacks. Adding a child to
		/// ApproveInvoices or SplitInvoiceTotals then sets that child's BatchScannedInvoice to this
		/// object, and removing it sets that reference to null. Without this wiring the collection
		/// and the child's own reference could disagree.
		/// </summary>
		public BatchScannedInvoice()
		{
			this._ApproveInvoices = new EntitySet<ApproveInvoice>(new Action<ApproveInvoice>(this.attach_ApproveInvoices), new Action<ApproveInvoice>(this.detach_ApproveInvoices));
			this._SplitInvoiceTotals = new EntitySet<SplitInvoiceTotal>(new Action<SplitInvoiceTotal>(this.attach_SplitInvoiceTotals), new Action<SplitInvoiceTotal>(this.detach_SplitInvoiceTotals));
		}

		/// <summary>
		/// IsDbGenerated over an IDENTITY column means the database chooses the value.
		/// AutoSync.OnInsert makes LINQ to SQL read the new value back into _ID after the insert.
		/// That ID is also the key both child associations join on through ThisKey.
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
				// The equality check makes repeated assignment silent: writing ID = 5 twice raises
				// events only the first time.
				if ((this._ID != value))
				{
					// Changing is raised before the field moves, so a tracking DataContext can
					// still see the old value. Every setter below keeps the same order: Changing,
					// assign, then Changed.
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
				}
			}
		}

		/// <summary>
		/// The only string column declared NOT NULL with CanBeNull=false, up to 200 characters. A
		/// new row submitted while this is still null is refused by the database, so it must be set
		/// before an insert is submitted.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PDFLocation", DbType="NVarChar(200) NOT NULL", CanBeNull=false)]
		public string PDFLocation
		{
			get
			{
				return this._PDFLocation;
			}
			set
			{
				// String != compares content, not references, and treats null and empty text as
				// different. Changing null to "" therefore counts as a change and raises both
				// events.
				if ((this._PDFLocation != value))
				{
					this.SendPropertyChanging();
					this._PDFLocation = value;
					this.SendPropertyChanged("PDFLocation");
				}
			}
		}

		/// <summary>
		/// Nullable text up to 40 characters. The setter does not check length, so a longer value
		/// is only rejected when the database receives it on submit.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_VATNumber", DbType="NVarChar(40)")]
		public string VATNumber
		{
			get
			{
				return this._VATNumber;
			}
			set
			{
				if ((this._VATNumber != value))
				{
					this.SendPropertyChanging();
					this._VATNumber = value;
					this.SendPropertyChanged("VATNumber");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CreditorNumber", DbType="NVarChar(20)")]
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

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomerName", DbType="NVarChar(100)")]
		public string CustomerName
		{
			get
			{
				return this._CustomerName;
			}
			set
			{
				if ((this._CustomerName != value))
				{
					this.SendPropertyChanging();
					this._CustomerName = value;
					this.SendPropertyChanged("CustomerName");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ExternalCustomerID", DbType="NVarChar(100)")]
		public string ExternalCustomerID
		{
			get
			{
				return this._ExternalCustomerID;
			}
			set
			{
				if ((this._ExternalCustomerID != value))
				{
					this.SendPropertyChanging();
					this._ExternalCustomerID = value;
					this.SendPropertyChanged("ExternalCustomerID");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ExternalInvoiceID", DbType="NVarChar(100)")]
		public string ExternalInvoiceID
		{
			get
			{
				return this._ExternalInvoiceID;
			}
			set
			{
				if ((this._ExternalInvoiceID != value))
				{
					this.SendPropertyChanging();
					this._ExternalInvoiceID = value;
					this.SendPropertyChanged("ExternalInvoiceID");
				}
			}
		}

		/// <summary>
		/// This date and the other date-like columns are stored as text of up to 30 characters. No
		/// parsing or format check happens in this class, so the string is kept exactly as set.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceDate", DbType="NVarChar(30)")]
		public string InvoiceDate
		{
			get
			{
				return this._InvoiceDate;
			}
			set
			{
				if ((this._InvoiceDate != value))
				{
					this.SendPropertyChanging();
					this._InvoiceDate = value;
					this.SendPropertyChanged("InvoiceDate");
				}
			}
		}

		/// <summary>
		/// A 16-character value such as "1234567890123.45" fits in the 17 characters. Anything
		/// longer passes the setter and fails only when submitted.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceTotal", DbType="NVarChar(17)")]
		public string InvoiceTotal
		{
			get
			{
				return this._InvoiceTotal;
			}
			set
			{
				if ((this._InvoiceTotal != value))
				{
					this.SendPropertyChanging();
					this._InvoiceTotal = value;
					this.SendPropertyChanged("InvoiceTotal");
				}
			}
		}

		/// <summary>
		/// The rate as text of at most 9 characters, kept separately from the decimal VATTarriff
		/// column, which is not updated from it here.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceVATTarriff", DbType="NVarChar(9)")]
		public string InvoiceVATTarriff
		{
			get
			{
				return this._InvoiceVATTarriff;
			}
			set
			{
				if ((this._InvoiceVATTarriff != value))
				{
					this.SendPropertyChanging();
					this._InvoiceVATTarriff = value;
					this.SendPropertyChanged("InvoiceVATTarriff");
				}
			}
		}

		/// <summary>
		/// Code column of at most 8 characters. NotSureAboutVATCode further down is an independent
		/// flag, and nothing here sets one from the other.
		/// </summary>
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

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceVATTotal", DbType="NVarChar(17)")]
		public string InvoiceVATTotal
		{
			get
			{
				return this._InvoiceVATTotal;
			}
			set
			{
				if ((this._InvoiceVATTotal != value))
				{
					this.SendPropertyChanging();
					this._InvoiceVATTotal = value;
					this.SendPropertyChanged("InvoiceVATTotal");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LedgerNumber", DbType="NVarChar(20)")]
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

		/// <summary>
		/// For nullable bools the lifted != treats null and false as unequal. Setting false on a
		/// freshly constructed object, whose field starts as null, raises both events; setting
		/// false again raises none.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SkipInvoice", DbType="Bit")]
		public System.Nullable<bool> SkipInvoice
		{
			get
			{
				return this._SkipInvoice;
			}
			set
			{
				if ((this._SkipInvoice != value))
				{
					this.SendPropertyChanging();
					this._SkipInvoice = value;
					this.SendPropertyChanged("SkipInvoice");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceDescription", DbType="NVarChar(200)")]
		public string InvoiceDescription
		{
			get
			{
				return this._InvoiceDescription;
			}
			set
			{
				if ((this._InvoiceDescription != value))
				{
					this.SendPropertyChanging();
					this._InvoiceDescription = value;
					this.SendPropertyChanged("InvoiceDescription");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PaymentDescription", DbType="NVarChar(200)")]
		public string PaymentDescription
		{
			get
			{
				return this._PaymentDescription;
			}
			set
			{
				if ((this._PaymentDescription != value))
				{
					this.SendPropertyChanging();
					this._PaymentDescription = value;
					this.SendPropertyChanged("PaymentDescription");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UseMiscCreditor", DbType="Bit")]
		public System.Nullable<bool> UseMiscCreditor
		{
			get
			{
				return this._UseMiscCreditor;
			}
			set
			{
				if ((this._UseMiscCreditor != value))
				{
					this.SendPropertyChanging();
					this._UseMiscCreditor = value;
					this.SendPropertyChanged("UseMiscCreditor");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_JournalRowDescription", DbType="NVarChar(200)")]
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

		/// <summary>
		/// Nullable int with no range check; any integer or null is accepted and written to the Int
		/// column as is.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_FactuurStatus", DbType="Int")]
		public System.Nullable<int> FactuurStatus
		{
			get
			{
				return this._FactuurStatus;
			}
			set
			{
				if ((this._FactuurStatus != value))
				{
					this.SendPropertyChanging();
					this._FactuurStatus = value;
					this.SendPropertyChanged("FactuurStatus");
				}
			}
		}

		/// <summary>
		/// A bare nullable BigInt with no Association attribute, so LINQ to SQL loads no related
		/// object for it; only the number is stored.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingConfigID", DbType="BigInt")]
		public System.Nullable<long> KingConfigID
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

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceBookingDate", DbType="NVarChar(30)")]
		public string InvoiceBookingDate
		{
			get
			{
				return this._InvoiceBookingDate;
			}
			set
			{
				if ((this._InvoiceBookingDate != value))
				{
					this.SendPropertyChanging();
					this._InvoiceBookingDate = value;
					this.SendPropertyChanged("InvoiceBookingDate");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceDueDate", DbType="NVarChar(30)")]
		public string InvoiceDueDate
		{
			get
			{
				return this._InvoiceDueDate;
			}
			set
			{
				if ((this._InvoiceDueDate != value))
				{
					this.SendPropertyChanging();
					this._InvoiceDueDate = value;
					this.SendPropertyChanged("InvoiceDueDate");
				}
			}
		}

		/// <summary>
		/// ImportUserID, EditUserID, ApproveUserID and ExportUserID are separate nullable BigInt
		/// columns. None is mapped as an association, so each holds only a number and nothing here
		/// keeps them consistent with one another.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ImportUserID", DbType="BigInt")]
		public System.Nullable<long> ImportUserID
		{
			get
			{
				return this._ImportUserID;
			}
			set
			{
				if ((this._ImportUserID != value))
				{
					this.SendPropertyChanging();
					this._ImportUserID = value;
					this.SendPropertyChanged("ImportUserID");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditUserID", DbType="BigInt")]
		public System.Nullable<long> EditUserID
		{
			get
			{
				return this._EditUserID;
			}
			set
			{
				if ((this._EditUserID != value))
				{
					this.SendPropertyChanging();
					this._EditUserID = value;
					this.SendPropertyChanged("EditUserID");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproveUserID", DbType="BigInt")]
		public System.Nullable<long> ApproveUserID
		{
			get
			{
				return this._ApproveUserID;
			}
			set
			{
				if ((this._ApproveUserID != value))
				{
					this.SendPropertyChanging();
					this._ApproveUserID = value;
					this.SendPropertyChanged("ApproveUserID");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ExportUserID", DbType="BigInt")]
		public System.Nullable<long> ExportUserID
		{
			get
			{
				return this._ExportUserID;
			}
			set
			{
				if ((this._ExportUserID != value))
				{
					this.SendPropertyChanging();
					this._ExportUserID = value;
					this.SendPropertyChanged("ExportUserID");
				}
			}
		}

		/// <summary>
		/// isUsed and isUsedByID are independent columns, and setting one never changes the other.
		/// Code that sets the flag must also set the ID if both should agree.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_isUsed", DbType="Bit")]
		public System.Nullable<bool> isUsed
		{
			get
			{
				return this._isUsed;
			}
			set
			{
				if ((this._isUsed != value))
				{
					this.SendPropertyChanging();
					this._isUsed = value;
					this.SendPropertyChanged("isUsed");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_isUsedByID", DbType="BigInt")]
		public System.Nullable<long> isUsedByID
		{
			get
			{
				return this._isUsedByID;
			}
			set
			{
				if ((this._isUsedByID != value))
				{
					this.SendPropertyChanging();
					this._isUsedByID = value;
					this.SendPropertyChanged("isUsedByID");
				}
			}
		}

		/// <summary>
		/// Stored on the row itself and not derived from the ApproveInvoices collection, so the
		/// flag and the child rows can differ unless callers update both.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_isApproved", DbType="Bit")]
		public System.Nullable<bool> isApproved
		{
			get
			{
				return this._isApproved;
			}
			set
			{
				if ((this._isApproved != value))
				{
					this.SendPropertyChanging();
					this._isApproved = value;
					this.SendPropertyChanged("isApproved");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomXMLLocation", DbType="NVarChar(200)")]
		public string CustomXMLLocation
		{
			get
			{
				return this._CustomXMLLocation;
			}
			set
			{
				if ((this._CustomXMLLocation != value))
				{
					this.SendPropertyChanging();
					this._CustomXMLLocation = value;
					this.SendPropertyChanged("CustomXMLLocation");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceType", DbType="NVarChar(20)")]
		public string InvoiceType
		{
			get
			{
				return this._InvoiceType;
			}
			set
			{
				if ((this._InvoiceType != value))
				{
					this.SendPropertyChanging();
					this._InvoiceType = value;
					this.SendPropertyChanged("InvoiceType");
				}
			}
		}

		/// <summary>
		/// DAIngelezen and FAIngelezen are text columns of up to 30 characters each, with the same
		/// unchecked setter as the other strings.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DAIngelezen", DbType="NVarChar(30)")]
		public string DAIngelezen
		{
			get
			{
				return this._DAIngelezen;
			}
			set
			{
				if ((this._DAIngelezen != value))
				{
					this.SendPropertyChanging();
					this._DAIngelezen = value;
					this.SendPropertyChanged("DAIngelezen");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_FAIngelezen", DbType="NVarChar(30)")]
		public string FAIngelezen
		{
			get
			{
				return this._FAIngelezen;
			}
			set
			{
				if ((this._FAIngelezen != value))
				{
					this.SendPropertyChanging();
					this._FAIngelezen = value;
					this.SendPropertyChanged("FAIngelezen");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingPDFLocation", DbType="NVarChar(200)")]
		public string KingPDFLocation
		{
			get
			{
				return this._KingPDFLocation;
			}
			set
			{
				if ((this._KingPDFLocation != value))
				{
					this.SendPropertyChanging();
					this._KingPDFLocation = value;
					this.SendPropertyChanged("KingPDFLocation");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DAExternID", DbType="NVarChar(40)")]
		public string DAExternID
		{
			get
			{
				return this._DAExternID;
			}
			set
			{
				if ((this._DAExternID != value))
				{
					this.SendPropertyChanging();
					this._DAExternID = value;
					this.SendPropertyChanged("DAExternID");
				}
			}
		}

		/// <summary>
		/// The flag and the BlockInKingComments text are separate columns; changing this one
		/// neither clears nor requires the comments.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BlockInKing", DbType="Bit")]
		public System.Nullable<bool> BlockInKing
		{
			get
			{
				return this._BlockInKing;
			}
			set
			{
				if ((this._BlockInKing != value))
				{
					this.SendPropertyChanging();
					this._BlockInKing = value;
					this.SendPropertyChanged("BlockInKing");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MatchNumberType", DbType="Int")]
		public System.Nullable<int> MatchNumberType
		{
			get
			{
				return this._MatchNumberType;
			}
			set
			{
				if ((this._MatchNumberType != value))
				{
					this.SendPropertyChanging();
					this._MatchNumberType = value;
					this.SendPropertyChanged("MatchNumberType");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_InvoiceCostBookingDate", DbType="NVarChar(30)")]
		public string InvoiceCostBookingDate
		{
			get
			{
				return this._InvoiceCostBookingDate;
			}
			set
			{
				if ((this._InvoiceCostBookingDate != value))
				{
					this.SendPropertyChanging();
					this._InvoiceCostBookingDate = value;
					this.SendPropertyChanged("InvoiceCostBookingDate");
				}
			}
		}

		/// <summary>
		/// Like the other Bit flags, a null here is saved as NULL, not turned into false.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_isReadyForExport", DbType="Bit")]
		public System.Nullable<bool> isReadyForExport
		{
			get
			{
				return this._isReadyForExport;
			}
			set
			{
				if ((this._isReadyForExport != value))
				{
					this.SendPropertyChanging();
					this._isReadyForExport = value;
					this.SendPropertyChanged("isReadyForExport");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ItemNumber", DbType="NVarChar(30)")]
		public string ItemNumber
		{
			get
			{
				return this._ItemNumber;
			}
			set
			{
				if ((this._ItemNumber != value))
				{
					this.SendPropertyChanging();
					this._ItemNumber = value;
					this.SendPropertyChanged("ItemNumber");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CurrencyCode", DbType="NVarChar(30)")]
		public string CurrencyCode
		{
			get
			{
				return this._CurrencyCode;
			}
			set
			{
				if ((this._CurrencyCode != value))
				{
					this.SendPropertyChanging();
					this._CurrencyCode = value;
					this.SendPropertyChanged("CurrencyCode");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_JournalrowReferenceNumber", DbType="NVarChar(100)")]
		public string JournalrowReferenceNumber
		{
			get
			{
				return this._JournalrowReferenceNumber;
			}
			set
			{
				if ((this._JournalrowReferenceNumber != value))
				{
					this.SendPropertyChanging();
					this._JournalrowReferenceNumber = value;
					this.SendPropertyChanged("JournalrowReferenceNumber");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_NotSureAboutVATCode", DbType="Bit")]
		public System.Nullable<bool> NotSureAboutVATCode
		{
			get
			{
				return this._NotSureAboutVATCode;
			}
			set
			{
				if ((this._NotSureAboutVATCode != value))
				{
					this.SendPropertyChanging();
					this._NotSureAboutVATCode = value;
					this.SendPropertyChanged("NotSureAboutVATCode");
				}
			}
		}

		/// <summary>
		/// TemporaryPDFLocation, PDFLocation, KingPDFLocation, CustomXMLLocation, UBLLocation and
		/// ExcelLocation all allow 200 characters, so a longer path cannot be saved. Only
		/// PDFLocation must be non-null.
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
		/// NVarChar(4000) is the widest column here, shared with BlockInKingComments and
		/// EditedFields. It is also the largest length SQL Server allows for a sized NVarChar.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProcessorQuestion", DbType="NVarChar(4000)")]
		public string ProcessorQuestion
		{
			get
			{
				return this._ProcessorQuestion;
			}
			set
			{
				if ((this._ProcessorQuestion != value))
				{
					this.SendPropertyChanging();
					this._ProcessorQuestion = value;
					this.SendPropertyChanged("ProcessorQuestion");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_UBLLocation", DbType="NVarChar(200)")]
		public string UBLLocation
		{
			get
			{
				return this._UBLLocation;
			}
			set
			{
				if ((this._UBLLocation != value))
				{
					this.SendPropertyChanging();
					this._UBLLocation = value;
					this.SendPropertyChanged("UBLLocation");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_BlockInKingComments", DbType="NVarChar(4000)")]
		public string BlockInKingComments
		{
			get
			{
				return this._BlockInKingComments;
			}
			set
			{
				if ((this._BlockInKingComments != value))
				{
					this.SendPropertyChanging();
					this._BlockInKingComments = value;
					this.SendPropertyChanged("BlockInKingComments");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ExcelLocation", DbType="NVarChar(200)")]
		public string ExcelLocation
		{
			get
			{
				return this._ExcelLocation;
			}
			set
			{
				if ((this._ExcelLocation != value))
				{
					this.SendPropertyChanging();
					this._ExcelLocation = value;
					this.SendPropertyChanged("ExcelLocation");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DirectDebitInvoice", DbType="Bit")]
		public System.Nullable<bool> DirectDebitInvoice
		{
			get
			{
				return this._DirectDebitInvoice;
			}
			set
			{
				if ((this._DirectDebitInvoice != value))
				{
					this.SendPropertyChanging();
					this._DirectDebitInvoice = value;
					this.SendPropertyChanged("DirectDebitInvoice");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_WarehouseCreditorNumber", DbType="NVarChar(20)")]
		public string WarehouseCreditorNumber
		{
			get
			{
				return this._WarehouseCreditorNumber;
			}
			set
			{
				if ((this._WarehouseCreditorNumber != value))
				{
					this.SendPropertyChanging();
					this._WarehouseCreditorNumber = value;
					this.SendPropertyChanged("WarehouseCreditorNumber");
				}
			}
		}

		/// <summary>
		/// Decimal(18,2) makes the largest storable magnitude 9999999999999999.99.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Total", DbType="Decimal(18,2)")]
		public System.Nullable<decimal> Total
		{
			get
			{
				return this._Total;
			}
			set
			{
				// Decimal equality ignores trailing zeros, so setting 10.0m while the field holds
				// 10.00m counts as no change and raises no events.
				if ((this._Total != value))
				{
					this.SendPropertyChanging();
					this._Total = value;
					this.SendPropertyChanged("Total");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_VATTarriff", DbType="Decimal(18,2)")]
		public System.Nullable<decimal> VATTarriff
		{
			get
			{
				return this._VATTarriff;
			}
			set
			{
				if ((this._VATTarriff != value))
				{
					this.SendPropertyChanging();
					this._VATTarriff = value;
					this.SendPropertyChanged("VATTarriff");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_VATTotal", DbType="Decimal(18,2)")]
		public System.Nullable<decimal> VATTotal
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

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditedByApproverID", DbType="BigInt")]
		public System.Nullable<long> EditedByApproverID
		{
			get
			{
				return this._EditedByApproverID;
			}
			set
			{
				if ((this._EditedByApproverID != value))
				{
					this.SendPropertyChanging();
					this._EditedByApproverID = value;
					this.SendPropertyChanged("EditedByApproverID");
				}
			}
		}

		/// <summary>
		/// Free text of up to 4000 characters, stored exactly as the caller supplies it; the setter
		/// imposes no format.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditedFields", DbType="NVarChar(4000)")]
		public string EditedFields
		{
			get
			{
				return this._EditedFields;
			}
			set
			{
				if ((this._EditedFields != value))
				{
					this.SendPropertyChanging();
					this._EditedFields = value;
					this.SendPropertyChanged("EditedFields");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CustomPaymentConditionType", DbType="Int")]
		public System.Nullable<int> CustomPaymentConditionType
		{
			get
			{
				return this._CustomPaymentConditionType;
			}
			set
			{
				if ((this._CustomPaymentConditionType != value))
				{
					this.SendPropertyChanging();
					this._CustomPaymentConditionType = value;
					this.SendPropertyChanged("CustomPaymentConditionType");
				}
			}
		}

		/// <summary>
		/// Links every ApproveInvoice whose InvoiceID equals this object's ID. For an unsaved
		/// invoice that ID is still zero until the insert assigns one.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="BatchScannedInvoice_ApproveInvoice", Storage="_ApproveInvoices", ThisKey="ID", OtherKey="InvoiceID")]
		public EntitySet<ApproveInvoice> ApproveInvoices
		{
			get
			{
				return this._ApproveInvoices;
			}
			set
			{
				// Assign replaces the contents of the existing set instead of swapping in the
				// given object. The attach and detach callbacks from the constructor therefore
				// stay in force for the new items.
				this._ApproveInvoices.Assign(value);
			}
		}

		/// <summary>
		/// On the child side the join column is ScannedInvoiceID, not InvoiceID as for
		/// ApproveInvoices; both match this object's ID.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="BatchScannedInvoice_SplitInvoiceTotal", Storage="_SplitInvoiceTotals", ThisKey="ID", OtherKey="ScannedInvoiceID")]
		public EntitySet<SplitInvoiceTotal> SplitInvoiceTotals
		{
			get
			{
				return this._SplitInvoiceTotals;
			}
			set
			{
				this._SplitInvoiceTotals.Assign(value);
			}
		}

		/// <summary>
		/// Fires before a field is written, and only when the new value differs from the old one.
		/// </summary>
		public event PropertyChangingEventHandler PropertyChanging;

		/// <summary>
		/// Fires after a field is written, carrying the property name.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Protected and virtual so a subclass can change how the notification is raised. The null
		/// check skips the raise when nobody has subscribed.
		/// </summary>
		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				// Always passes the shared empty-name arguments, so a handler cannot tell from the
				// event which property is about to change.
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}

		/// <summary>
		/// Unlike the changing event, this allocates fresh arguments carrying the name. The setters
		/// pass it as a literal equal to the property name, for example "InvoiceTotal".
		/// </summary>
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		/// <summary>
		/// Called by the EntitySet when an ApproveInvoice is added. It raises PropertyChanging on
		/// this invoice, but no PropertyChanged, then points the child's BatchScannedInvoice at
		/// this object so both sides of the link agree.
		/// </summary>
		private void attach_ApproveInvoices(ApproveInvoice entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoice = this;
		}

		/// <summary>
		/// Called when an ApproveInvoice leaves the set. After the changing event it sets the
		/// child's reference to null, unlinking it from this invoice.
		/// </summary>
		private void detach_ApproveInvoices(ApproveInvoice entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoice = null;
		}

		/// <summary>
		/// Same pattern as the ApproveInvoices callbacks, applied to SplitInvoiceTotal children
		/// joined through ScannedInvoiceID.
		/// </summary>
		private void attach_SplitInvoiceTotals(SplitInvoiceTotal entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoice = this;
		}

		/// <summary>
		/// Raises the changing event on this invoice, then leaves the removed SplitInvoiceTotal
		/// with a null BatchScannedInvoice.
		/// </summary>
		private void detach_SplitInvoiceTotals(SplitInvoiceTotal entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoice = null;
		}
	}
}
#pragma warning restore 1591
