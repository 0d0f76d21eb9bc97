namespace SQLCe
{
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute()]
	public partial class BatchScannedInvoices : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private long _ID;
		
		private string _PDFLocation;
		
		private string _VATNumber;
		
		private string _CreditorNumber;
		
		private string _CustomerName;
		
		private string _ExternalCustomerID;
		
		private string _ExternalInvoiceID;
		
		private string _InvoiceDate;
		
		private string _InvoiceTotal;
		
		private string _InvoiceVATTarriff;
		
		private string _KingVATCode;
		
		private string _InvoiceVATTotal;
		
		private string _LedgerNumber;
		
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
		
		private System.Nullable<bool> _IsUsed;
		
		private System.Nullable<long> _IsUsedByID;
		
		private System.Nullable<bool> _IsApproved;
		
		private string _CustomXMLLocation;
		
		private string _InvoiceType;
		
		private string _DAIngelezen;
		
		private string _FAIngelezen;
		
		private string _KingPDFLocation;
		
		private string _DAExternID;
		
		private System.Nullable<bool> _BlockInKing;
		
		private System.Nullable<int> _MatchNumberType;
		
		private string _InvoiceCostBookingDate;
		
		private System.Nullable<bool> _IsReadyForExport;
		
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
		
		private System.Nullable<decimal> _Total;
		
		private System.Nullable<decimal> _VATTarriff;
		
		private System.Nullable<decimal> _VATTotal;
		
		private System.Nullable<long> _EditedByApproverID;
		
		private string _EditedFields;
		
		private System.Nullable<int> _CustomPaymentConditionType;
		
		private EntitySet<ApproveInvoices> _ApproveInvoices;
		
		private EntitySet<SplitInvoiceTotals> _SplitInvoiceTotals;
		
		public BatchScannedInvoices()
		{
			this._ApproveInvoices = new EntitySet<ApproveInvoices>(new Action<ApproveInvoices>(this.attach_ApproveInvoices), new Action<ApproveInvoices>(this.detach_ApproveInvoices));
			this._SplitInvoiceTotals = new EntitySet<SplitInvoiceTotals>(new Action<SplitInvoiceTotals>(this.attach_SplitInvoiceTotals), new Action<SplitInvoiceTotals>(this.detach_SplitInvoiceTotals));
			OnCreated();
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
					this.OnIDChanging(value);
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
					this.OnIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_PDFLocation", DbType="NVarChar(200) NOT NULL", CanBeNull=false)]
		public string PDFLocation
		{
			get
			{
				return this._PDFLocation;
			}
			set
			{
				if ((this._PDFLocation != value))
				{
					this.OnPDFLocationChanging(value);
					this.SendPropertyChanging();
					this._PDFLocation = value;
					this.SendPropertyChanged("PDFLocation");
					this.OnPDFLocationChanged();
				}
			}
		}
		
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
					this.OnVATNumberChanging(value);
					this.SendPropertyChanging();
					this._VATNumber = value;
					this.SendPropertyChanged("VATNumber");
					this.OnVATNumberChanged();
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
					this.OnCreditorNumberChanging(value);
					this.SendPropertyChanging();
					this._CreditorNumber = value;
					this.SendPropertyChanged("CreditorNumber");
					this.OnCreditorNumberChanged();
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
					this.OnCustomerNameChanging(value);
					this.SendPropertyChanging();
					this._CustomerName = value;
					this.SendPropertyChanged("CustomerName");
					this.OnCustomerNameChanged();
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
					this.OnExternalCustomerIDChanging(value);
					this.SendPropertyChanging();
					this._ExternalCustomerID = value;
					this.SendPropertyChanged("ExternalCustomerID");
					this.OnExternalCustomerIDChanged();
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
					this.OnExternalInvoiceIDChanging(value);
					this.SendPropertyChanging();
					this._ExternalInvoiceID = value;
					this.SendPropertyChanged("ExternalInvoiceID");
					this.OnExternalInvoiceIDChanged();
				}
			}
		}
		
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
					this.OnInvoiceDateChanging(value);
					this.SendPropertyChanging();
					this._InvoiceDate = value;
					this.SendPropertyChanged("InvoiceDate");
					this.OnInvoiceDateChanged();
				}
			}
		}
		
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
					this.OnInvoiceTotalChanging(value);
					this.SendPropertyChanging();
					this._InvoiceTotal = value;
					this.SendPropertyChanged("InvoiceTotal");
					this.OnInvoiceTotalChanged();
				}
			}
		}
		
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
					this.OnInvoiceVATTarriffChanging(value);
					this.SendPropertyChanging();
					this._InvoiceVATTarriff = value;
					this.SendPropertyChanged("InvoiceVATTarriff");
					this.OnInvoiceVATTarriffChanged();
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
					this.OnKingVATCodeChanging(value);
					this.SendPropertyChanging();
					this._KingVATCode = value;
					this.SendPropertyChanged("KingVATCode");
					this.OnKingVATCodeChanged();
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
					this.OnInvoiceVATTotalChanging(value);
					this.SendPropertyChanging();
					this._InvoiceVATTotal = value;
					this.SendPropertyChanged("InvoiceVATTotal");
					this.OnInvoiceVATTotalChanged();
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
					this.OnLedgerNumberChanging(value);
					this.SendPropertyChanging();
					this._LedgerNumber = value;
					this.SendPropertyChanged("LedgerNumber");
					this.OnLedgerNumberChanged();
				}
			}
		}
		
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
					this.OnSkipInvoiceChanging(value);
					this.SendPropertyChanging();
					this._SkipInvoice = value;
					this.SendPropertyChanged("SkipInvoice");
					this.OnSkipInvoiceChanged();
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
					this.OnInvoiceDescriptionChanging(value);
					this.SendPropertyChanging();
					this._InvoiceDescription = value;
					this.SendPropertyChanged("InvoiceDescription");
					this.OnInvoiceDescriptionChanged();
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
					this.OnPaymentDescriptionChanging(value);
					this.SendPropertyChanging();
					this._PaymentDescription = value;
					this.SendPropertyChanged("PaymentDescription");
					this.OnPaymentDescriptionChanged();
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
					this.OnUseMiscCreditorChanging(value);
					this.SendPropertyChanging();
					this._UseMiscCreditor = value;
					this.SendPropertyChanged("UseMiscCreditor");
					this.OnUseMiscCreditorChanged();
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
					this.OnJournalRowDescriptionChanging(value);
					this.SendPropertyChanging();
					this._JournalRowDescription = value;
					this.SendPropertyChanged("JournalRowDescription");
					this.OnJournalRowDescriptionChanged();
				}
			}
		}
		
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
					this.OnFactuurStatusChanging(value);
					this.SendPropertyChanging();
					this._FactuurStatus = value;
					this.SendPropertyChanged("FactuurStatus");
					this.OnFactuurStatusChanged();
				}
			}
		}
		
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
					this.OnKingConfigIDChanging(value);
					this.SendPropertyChanging();
					this._KingConfigID = value;
					this.SendPropertyChanged("KingConfigID");
					this.OnKingConfigIDChanged();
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
					this.OnInvoiceBookingDateChanging(value);
					this.SendPropertyChanging();
					this._InvoiceBookingDate = value;
					this.SendPropertyChanged("InvoiceBookingDate");
					this.OnInvoiceBookingDateChanged();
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
					this.OnInvoiceDueDateChanging(value);
					this.SendPropertyChanging();
					this._InvoiceDueDate = value;
					this.SendPropertyChanged("InvoiceDueDate");
					this.OnInvoiceDueDateChanged();
				}
			}
		}
		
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
					this.OnImportUserIDChanging(value);
					this.SendPropertyChanging();
					this._ImportUserID = value;
					this.SendPropertyChanged("ImportUserID");
					this.OnImportUserIDChanged();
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
					this.OnEditUserIDChanging(value);
					this.SendPropertyChanging();
					this._EditUserID = value;
					this.SendPropertyChanged("EditUserID");
					this.OnEditUserIDChanged();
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
					this.OnApproveUserIDChanging(value);
					this.SendPropertyChanging();
					this._ApproveUserID = value;
					this.SendPropertyChanged("ApproveUserID");
					this.OnApproveUserIDChanged();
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
					this.OnExportUserIDChanging(value);
					this.SendPropertyChanging();
					this._ExportUserID = value;
					this.SendPropertyChanged("ExportUserID");
					this.OnExportUserIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Name="isUsed", Storage="_IsUsed", DbType="Bit")]
		public System.Nullable<bool> IsUsed
		{
			get
			{
				return this._IsUsed;
			}
			set
			{
				if ((this._IsUsed != value))
				{
					this.OnIsUsedChanging(value);
					this.SendPropertyChanging();
					this._IsUsed = value;
					this.SendPropertyChanged("IsUsed");
					this.OnIsUsedChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Name="isUsedByID", Storage="_IsUsedByID", DbType="BigInt")]
		public System.Nullable<long> IsUsedByID
		{
			get
			{
				return this._IsUsedByID;
			}
			set
			{
				if ((this._IsUsedByID != value))
				{
					this.OnIsUsedByIDChanging(value);
					this.SendPropertyChanging();
					this._IsUsedByID = value;
					this.SendPropertyChanged("IsUsedByID");
					this.OnIsUsedByIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Name="isApproved", Storage="_IsApproved", DbType="Bit")]
		public System.Nullable<bool> IsApproved
		{
			get
			{
				return this._IsApproved;
			}
			set
			{
				if ((this._IsApproved != value))
				{
					this.OnIsApprovedChanging(value);
					this.SendPropertyChanging();
					this._IsApproved = value;
					this.SendPropertyChanged("IsApproved");
					this.OnIsApprovedChanged();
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
					this.OnCustomXMLLocationChanging(value);
					this.SendPropertyChanging();
					this._CustomXMLLocation = value;
					this.SendPropertyChanged("CustomXMLLocation");
					this.OnCustomXMLLocationChanged();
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
					this.OnInvoiceTypeChanging(value);
					this.SendPropertyChanging();
					this._InvoiceType = value;
					this.SendPropertyChanged("InvoiceType");
					this.OnInvoiceTypeChanged();
				}
			}
		}
		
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
					this.OnDAIngelezenChanging(value);
					this.SendPropertyChanging();
					this._DAIngelezen = value;
					this.SendPropertyChanged("DAIngelezen");
					this.OnDAIngelezenChanged();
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
					this.OnFAIngelezenChanging(value);
					this.SendPropertyChanging();
					this._FAIngelezen = value;
					this.SendPropertyChanged("FAIngelezen");
					this.OnFAIngelezenChanged();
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
					this.OnKingPDFLocationChanging(value);
					this.SendPropertyChanging();
					this._KingPDFLocation = value;
					this.SendPropertyChanged("KingPDFLocation");
					this.OnKingPDFLocationChanged();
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
					this.OnDAExternIDChanging(value);
					this.SendPropertyChanging();
					this._DAExternID = value;
					this.SendPropertyChanged("DAExternID");
					this.OnDAExternIDChanged();
				}
			}
		}
		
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
					this.OnBlockInKingChanging(value);
					this.SendPropertyChanging();
					this._BlockInKing = value;
					this.SendPropertyChanged("BlockInKing");
					this.OnBlockInKingChanged();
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
					this.OnMatchNumberTypeChanging(value);
					this.SendPropertyChanging();
					this._MatchNumberType = value;
					this.SendPropertyChanged("MatchNumberType");
					this.OnMatchNumberTypeChanged();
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
					this.OnInvoiceCostBookingDateChanging(value);
					this.SendPropertyChanging();
					this._InvoiceCostBookingDate = value;
					this.SendPropertyChanged("InvoiceCostBookingDate");
					this.OnInvoiceCostBookingDateChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Name="isReadyForExport", Storage="_IsReadyForExport", DbType="Bit")]
		public System.Nullable<bool> IsReadyForExport
		{
			get
			{
				return this._IsReadyForExport;
			}
			set
			{
				if ((this._IsReadyForExport != value))
				{
					this.OnIsReadyForExportChanging(value);
					this.SendPropertyChanging();
					this._IsReadyForExport = value;
					this.SendPropertyChanged("IsReadyForExport");
					this.OnIsReadyForExportChanged();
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
					this.OnItemNumberChanging(value);
					this.SendPropertyChanging();
					this._ItemNumber = value;
					this.SendPropertyChanged("ItemNumber");
					this.OnItemNumberChanged();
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
					this.OnCurrencyCodeChanging(value);
					this.SendPropertyChanging();
					this._CurrencyCode = value;
					this.SendPropertyChanged("CurrencyCode");
					this.OnCurrencyCodeChanged();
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
					this.OnJournalrowReferenceNumberChanging(value);
					this.SendPropertyChanging();
					this._JournalrowReferenceNumber = value;
					this.SendPropertyChanged("JournalrowReferenceNumber");
					this.OnJournalrowReferenceNumberChanged();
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
					this.OnNotSureAboutVATCodeChanging(value);
					this.SendPropertyChanging();
					this._NotSureAboutVATCode = value;
					this.SendPropertyChanged("NotSureAboutVATCode");
					this.OnNotSureAboutVATCodeChanged();
				}
			}
		}
		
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
					this.OnTemporaryPDFLocationChanging(value);
					this.SendPropertyChanging();
					this._TemporaryPDFLocation = value;
					this.SendPropertyChanged("TemporaryPDFLocation");
					this.OnTemporaryPDFLocationChanged();
				}
			}
		}
		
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
					this.OnProcessorQuestionChanging(value);
					this.SendPropertyChanging();
					this._ProcessorQuestion = value;
					this.SendPropertyChanged("ProcessorQuestion");
					this.OnProcessorQuestionChanged();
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
					this.OnUBLLocationChanging(value);
					this.SendPropertyChanging();
					this._UBLLocation = value;
					this.SendPropertyChanged("UBLLocation");
					this.OnUBLLocationChanged();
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
					this.OnBlockInKingCommentsChanging(value);
					this.SendPropertyChanging();
					this._BlockInKingComments = value;
					this.SendPropertyChanged("BlockInKingComments");
					this.OnBlockInKingCommentsChanged();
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
					this.OnExcelLocationChanging(value);
					this.SendPropertyChanging();
					this._ExcelLocation = value;
					this.SendPropertyChanged("ExcelLocation");
					this.OnExcelLocationChanged();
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
					this.OnDirectDebitInvoiceChanging(value);
					this.SendPropertyChanging();
					this._DirectDebitInvoice = value;
					this.SendPropertyChanged("DirectDebitInvoice");
					this.OnDirectDebitInvoiceChanged();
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
					this.OnWarehouseCreditorNumberChanging(value);
					this.SendPropertyChanging();
					this._WarehouseCreditorNumber = value;
					this.SendPropertyChanged("WarehouseCreditorNumber");
					this.OnWarehouseCreditorNumberChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Total", DbType="Decimal(18,2)")]
		public System.Nullable<decimal> Total
		{
			get
			{
				return this._Total;
			}
			set
			{
				if ((this._Total != value))
				{
					this.OnTotalChanging(value);
					this.SendPropertyChanging();
					this._Total = value;
					this.SendPropertyChanged("Total");
					this.OnTotalChanged();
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
					this.OnVATTarriffChanging(value);
					this.SendPropertyChanging();
					this._VATTarriff = value;
					this.SendPropertyChanged("VATTarriff");
					this.OnVATTarriffChanged();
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
					this.OnVATTotalChanging(value);
					this.SendPropertyChanging();
					this._VATTotal = value;
					this.SendPropertyChanged("VATTotal");
					this.OnVATTotalChanged();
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
					this.OnEditedByApproverIDChanging(value);
					this.SendPropertyChanging();
					this._EditedByApproverID = value;
					this.SendPropertyChanged("EditedByApproverID");
					this.OnEditedByApproverIDChanged();
				}
			}
		}
		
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
					this.OnEditedFieldsChanging(value);
					this.SendPropertyChanging();
					this._EditedFields = value;
					this.SendPropertyChanged("EditedFields");
					this.OnEditedFieldsChanged();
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
					this.OnCustomPaymentConditionTypeChanging(value);
					this.SendPropertyChanging();
					this._CustomPaymentConditionType = value;
					this.SendPropertyChanged("CustomPaymentConditionType");
					this.OnCustomPaymentConditionTypeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="FK_ApproveInvoices_InvoiceID", Storage="_ApproveInvoices", ThisKey="ID", OtherKey="InvoiceID", DeleteRule="CASCADE")]
		public EntitySet<ApproveInvoices> ApproveInvoices
		{
			get
			{
				return this._ApproveInvoices;
			}
			set
			{
				this._ApproveInvoices.Assign(value);
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="SplitScannedInvoices", Storage="_SplitInvoiceTotals", ThisKey="ID", OtherKey="ScannedInvoiceID", DeleteRule="CASCADE")]
		public EntitySet<SplitInvoiceTotals> SplitInvoiceTotals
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
		
		public event global::System.ComponentModel.PropertyChangingEventHandler PropertyChanging;
		
		public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
		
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

		#region ignore
		partial void OnCreated();
		
		partial void OnIDChanged();
		
		partial void OnIDChanging(long value);
		
		partial void OnPDFLocationChanged();
		
		partial void OnPDFLocationChanging(string value);
		
		partial void OnVATNumberChanged();
		
		partial void OnVATNumberChanging(string value);
		
		partial void OnCreditorNumberChanged();
		
		partial void OnCreditorNumberChanging(string value);
		
		partial void OnCustomerNameChanged();
		
		partial void OnCustomerNameChanging(string value);
		
		partial void OnExternalCustomerIDChanged();
		
		partial void OnExternalCustomerIDChanging(string value);
		
		partial void OnExternalInvoiceIDChanged();
		
		partial void OnExternalInvoiceIDChanging(string value);
		
		partial void OnInvoiceDateChanged();
		
		partial void OnInvoiceDateChanging(string value);
		
		partial void OnInvoiceTotalChanged();
		
		partial void OnInvoiceTotalChanging(string value);
		
		partial void OnInvoiceVATTarriffChanged();
		
		partial void OnInvoiceVATTarriffChanging(string value);
		
		partial void OnKingVATCodeChanged();
		
		partial void OnKingVATCodeChanging(string value);
		
		partial void OnInvoiceVATTotalChanged();
		
		partial void OnInvoiceVATTotalChanging(string value);
		
		partial void OnLedgerNumberChanged();
		
		partial void OnLedgerNumberChanging(string value);
		
		partial void OnSkipInvoiceChanged();
		
		partial void OnSkipInvoiceChanging(System.Nullable<bool> value);
		
		partial void OnInvoiceDescriptionChanged();
		
		partial void OnInvoiceDescriptionChanging(string value);
		
		partial void OnPaymentDescriptionChanged();
		
		partial void OnPaymentDescriptionChanging(string value);
		
		partial void OnUseMiscCreditorChanged();
		
		partial void OnUseMiscCreditorChanging(System.Nullable<bool> value);
		
		partial void OnJournalRowDescriptionChanged();
		
		partial void OnJournalRowDescriptionChanging(string value);
		
		partial void OnFactuurStatusChanged();
		
		partial void OnFactuurStatusChanging(System.Nullable<int> value);
		
		partial void OnKingConfigIDChanged();
		
		partial void OnKingConfigIDChanging(System.Nullable<long> value);
		
		partial void OnInvoiceBookingDateChanged();
		
		partial void OnInvoiceBookingDateChanging(string value);
		
		partial void OnInvoiceDueDateChanged();
		
		partial void OnInvoiceDueDateChanging(string value);
		
		partial void OnImportUserIDChanged();
		
		partial void OnImportUserIDChanging(System.Nullable<long> value);
		
		partial void OnEditUserIDChanged();
		
		partial void OnEditUserIDChanging(System.Nullable<long> value);
		
		partial void OnApproveUserIDChanged();
		
		partial void OnApproveUserIDChanging(System.Nullable<long> value);
		
		partial void OnExportUserIDChanged();
		
		partial void OnExportUserIDChanging(System.Nullable<long> value);
		
		partial void OnIsUsedChanged();
		
		partial void OnIsUsedChanging(System.Nullable<bool> value);
		
		partial void OnIsUsedByIDChanged();
		
		partial void OnIsUsedByIDChanging(System.Nullable<long> value);
		
		partial void OnIsApprovedChanged();
		
		partial void OnIsApprovedChanging(System.Nullable<bool> value);
		
		partial void OnCustomXMLLocationChanged();
		
		partial void OnCustomXMLLocationChanging(string value);
		
		partial void OnInvoiceTypeChanged();
		
		partial void OnInvoiceTypeChanging(string value);
		
		partial void OnDAIngelezenChanged();
		
		partial void OnDAIngelezenChanging(string value);
		
		partial void OnFAIngelezenChanged();
		
		partial void OnFAIngelezenChanging(string value);
		
		partial void OnKingPDFLocationChanged();
		
		partial void OnKingPDFLocationChanging(string value);
		
		partial void OnDAExternIDChanged();
		
		partial void OnDAExternIDChanging(string value);
		
		partial void OnBlockInKingChanged();
		
		partial void OnBlockInKingChanging(System.Nullable<bool> value);
		
		partial void OnMatchNumberTypeChanged();
		
		partial void OnMatchNumberTypeChanging(System.Nullable<int> value);
		
		partial void OnInvoiceCostBookingDateChanged();
		
		partial void OnInvoiceCostBookingDateChanging(string value);
		
		partial void OnIsReadyForExportChanged();
		
		partial void OnIsReadyForExportChanging(System.Nullable<bool> value);
		
		partial void OnItemNumberChanged();
		
		partial void OnItemNumberChanging(string value);
		
		partial void OnCurrencyCodeChanged();
		
		partial void OnCurrencyCodeChanging(string value);
		
		partial void OnJournalrowReferenceNumberChanged();
		
		partial void OnJournalrowReferenceNumberChanging(string value);
		
		partial void OnNotSureAboutVATCodeChanged();
		
		partial void OnNotSureAboutVATCodeChanging(System.Nullable<bool> value);
		
		partial void OnTemporaryPDFLocationChanged();
		
		partial void OnTemporaryPDFLocationChanging(string value);
		
		partial void OnProcessorQuestionChanged();
		
		partial void OnProcessorQuestionChanging(string value);
		
		partial void OnUBLLocationChanged();
		
		partial void OnUBLLocationChanging(string value);
		
		partial void OnBlockInKingCommentsChanged();
		
		partial void OnBlockInKingCommentsChanging(string value);
		
		partial void OnExcelLocationChanged();
		
		partial void OnExcelLocationChanging(string value);
		
		partial void OnDirectDebitInvoiceChanged();
		
		partial void OnDirectDebitInvoiceChanging(System.Nullable<bool> value);
		
		partial void OnWarehouseCreditorNumberChanged();
		
		partial void OnWarehouseCreditorNumberChanging(string value);
		
		partial void OnTotalChanged();
		
		partial void OnTotalChanging(System.Nullable<decimal> value);
		
		partial void OnVATTarriffChanged();
		
		partial void OnVATTarriffChanging(System.Nullable<decimal> value);
		
		partial void OnVATTotalChanged();
		
		partial void OnVATTotalChanging(System.Nullable<decimal> value);
		
		partial void OnEditedByApproverIDChanged();
		
		partial void OnEditedByApproverIDChanging(System.Nullable<long> value);
		
		partial void OnEditedFieldsChanged();
		
		partial void OnEditedFieldsChanging(string value);
		
		partial void OnCustomPaymentConditionTypeChanged();
		
		partial void OnCustomPaymentConditionTypeChanging(System.Nullable<int> value);
		#endregion
		
		private void attach_ApproveInvoices(ApproveInvoices entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoices = this;
		}
		
		private void detach_ApproveInvoices(ApproveInvoices entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoices = null;
		}
		
		private void attach_SplitInvoiceTotals(SplitInvoiceTotals entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoices = this;
		}
		
		private void detach_SplitInvoiceTotals(SplitInvoiceTotals entity)
		{
			this.SendPropertyChanging();
			entity.BatchScannedInvoices = null;
		}
	}
}
#pragma warning restore 1591
