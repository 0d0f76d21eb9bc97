/*
 * Maps one row of the SplitInvoiceTotals table for LINQ to SQL, holding the column values and the
 * parent BatchScannedInvoice of one split line. Every column property setter runs the same
 * sequence: compare with the stored value, call a partial Changing hook, raise PropertyChanging,
 * store the value, raise PropertyChanged, then call a partial Changed hook. The
 * BatchScannedInvoice property keeps the ScannedInvoiceID key and the parent's SplitInvoiceTotals
 * collection in step with the reference. Once that reference is loaded or assigned, the
 * ScannedInvoiceID setter refuses direct changes. The INotifyPropertyChanging and
 * INotifyPropertyChanged events let a DataContext track which rows changed before SubmitChanges.
 */
using System;
using System.Data.Linq;
using System.Data.Linq.Mapping;
using System.ComponentModel;

namespace SQL
{
	#pragma warning disable 1591
	[global::System.Data.Linq.Mapping.TableAttribute(Name="SplitInvoiceTotals")]
	public partial class SplitInvoiceTotal : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		/// <summary>
		/// One shared instance is raised for every PropertyChanging notification, so handlers of
		/// that event learn which object is changing but get no property name from these arguments.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		/// <summary>
		/// LineVATTarriff, LineVATTotal and LineTotal are stored as strings, beside the decimal
		/// Total, VATTariff and VATTotal. Nothing in this class converts one form into the other.
		/// </summary>
		private string _LineVATTarriff;
		
		private string _KingVATCode;
		
		private string _LineVATTotal;
		
		private string _LineLedgerNumber;
		
		/// <summary>
		/// Foreign key mirrored by _BatchScannedInvoice. The association setter writes this field
		/// directly, so that path skips the ScannedInvoiceID hooks and notifications.
		/// </summary>
		private long _ScannedInvoiceID;
		
		/// <summary>
		/// Filled by the database on insert. It stays 0 for a new instance until it is submitted.
		/// </summary>
		private long _ID;
		
		private string _LineTotal;
		
		private bool _VATIncluded;
		
		private string _RowDescription;
		
		/// <summary>
		/// Nullable columns such as this one have three states, and the setters treat null as
		/// distinct from false.
		/// </summary>
		private System.Nullable<bool> _RememberForThisCreditor;
		
		private string _RowBookingDate;
		
		private string _LineType;
		
		private string _LineCurrencyCode;
		
		private string _LineInvoiceReference;
		
		private System.Nullable<decimal> _Total;
		
		private System.Nullable<decimal> _VATTariff;
		
		private System.Nullable<decimal> _VATTotal;
		
		private string _EditedSplitRow;
		
		private System.Nullable<long> _EditedByApproverID;
		
		private string _ProjectCode;
		
		private string _SubProjectCode;
		
		private string _ProjectTariffCode;
		
		private string _ProjectDescription;
		
		private string _ProjectCategories;

		private System.Nullable<bool> _DirectCost;

		private string _LedgerBeforeDirectCost;

		private string _ProjectMutationNumber;
		
		/// <summary>
		/// Holds the parent row, either loaded lazily or assigned in code. Its
		/// HasLoadedOrAssignedValue flag decides whether ScannedInvoiceID may still be set
		/// directly.
		/// </summary>
		private EntityRef<BatchScannedInvoice> _BatchScannedInvoice;

		public SplitInvoiceTotal()
		{
			// Starts with no parent loaded or assigned, so ScannedInvoiceID can be set freely
			// until BatchScannedInvoice is assigned. OnCreated runs after this, so a partial
			// implementation sees the empty reference.
			this._BatchScannedInvoice = default(EntityRef<BatchScannedInvoice>);
			OnCreated();
		}
		
		/// <summary>
		/// Storage names the backing field, so LINQ to SQL can fill the field directly when it
		/// loads a row. Loading then raises no hooks or events.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LineVATTarriff", DbType="NVarChar(9)")]
		public string LineVATTarriff
		{
			get
			{
				return this._LineVATTarriff;
			}
			set
			{
				// Assigning the value already stored does nothing: no hooks run and no events
				// fire, so the entity is not reported as modified. For strings, != compares
				// contents, not references.
				if ((this._LineVATTarriff != value))
				{
					// The Changing hook runs first, so a partial implementation can inspect or
					// reject the new value before anything is notified. PropertyChanging then
					// fires while the old value is still stored, which lets a tracker capture the
					// original.
					this.OnLineVATTarriffChanging(value);
					this.SendPropertyChanging();
					this._LineVATTarriff = value;
					this.SendPropertyChanged("LineVATTarriff");
					this.OnLineVATTarriffChanged();
				}
			}
		}
		
		/// <summary>
		/// NOT NULL and CanBeNull=false describe the column only. The setter itself accepts null,
		/// so a missing value shows up only when changes are submitted.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingVATCode", DbType="NVarChar(8) NOT NULL", CanBeNull=false)]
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LineVATTotal", DbType="NVarChar(17)")]
		public string LineVATTotal
		{
			get
			{
				return this._LineVATTotal;
			}
			set
			{
				if ((this._LineVATTotal != value))
				{
					this.OnLineVATTotalChanging(value);
					this.SendPropertyChanging();
					this._LineVATTotal = value;
					this.SendPropertyChanged("LineVATTotal");
					this.OnLineVATTotalChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LineLedgerNumber", DbType="NVarChar(20) NOT NULL", CanBeNull=false)]
		public string LineLedgerNumber
		{
			get
			{
				return this._LineLedgerNumber;
			}
			set
			{
				if ((this._LineLedgerNumber != value))
				{
					this.OnLineLedgerNumberChanging(value);
					this.SendPropertyChanging();
					this._LineLedgerNumber = value;
					this.SendPropertyChanged("LineLedgerNumber");
					this.OnLineLedgerNumberChanged();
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
					// A loaded or assigned parent reference would disagree with a new key, so this
					// throws. Once the parent is set, the key must be changed through the
					// BatchScannedInvoice property instead.
					if (this._BatchScannedInvoice.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.OnScannedInvoiceIDChanging(value);
					this.SendPropertyChanging();
					this._ScannedInvoiceID = value;
					this.SendPropertyChanged("ScannedInvoiceID");
					this.OnScannedInvoiceIDChanged();
				}
			}
		}
		
		/// <summary>
		/// AutoSync.OnInsert copies the identity generated by the database back into this property
		/// after the row is inserted.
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
					this.OnIDChanging(value);
					this.SendPropertyChanging();
					this._ID = value;
					this.SendPropertyChanged("ID");
					this.OnIDChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LineTotal", DbType="NVarChar(17)")]
		public string LineTotal
		{
			get
			{
				return this._LineTotal;
			}
			set
			{
				if ((this._LineTotal != value))
				{
					this.OnLineTotalChanging(value);
					this.SendPropertyChanging();
					this._LineTotal = value;
					this.SendPropertyChanged("LineTotal");
					this.OnLineTotalChanged();
				}
			}
		}
		
		/// <summary>
		/// Not nullable, so a new instance starts as false until it is set.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_VATIncluded", DbType="Bit NOT NULL")]
		public bool VATIncluded
		{
			get
			{
				return this._VATIncluded;
			}
			set
			{
				if ((this._VATIncluded != value))
				{
					this.OnVATIncludedChanging(value);
					this.SendPropertyChanging();
					this._VATIncluded = value;
					this.SendPropertyChanged("VATIncluded");
					this.OnVATIncludedChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_RowDescription", DbType="NVarChar(200)")]
		public string RowDescription
		{
			get
			{
				return this._RowDescription;
			}
			set
			{
				if ((this._RowDescription != value))
				{
					this.OnRowDescriptionChanging(value);
					this.SendPropertyChanging();
					this._RowDescription = value;
					this.SendPropertyChanged("RowDescription");
					this.OnRowDescriptionChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_RememberForThisCreditor", DbType="Bit")]
		public System.Nullable<bool> RememberForThisCreditor
		{
			get
			{
				return this._RememberForThisCreditor;
			}
			set
			{
				// Nullable comparison: null against false counts as a change, but null against
				// null does not.
				if ((this._RememberForThisCreditor != value))
				{
					this.OnRememberForThisCreditorChanging(value);
					this.SendPropertyChanging();
					this._RememberForThisCreditor = value;
					this.SendPropertyChanged("RememberForThisCreditor");
					this.OnRememberForThisCreditorChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_RowBookingDate", DbType="NVarChar(30)")]
		public string RowBookingDate
		{
			get
			{
				return this._RowBookingDate;
			}
			set
			{
				if ((this._RowBookingDate != value))
				{
					this.OnRowBookingDateChanging(value);
					this.SendPropertyChanging();
					this._RowBookingDate = value;
					this.SendPropertyChanged("RowBookingDate");
					this.OnRowBookingDateChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LineType", DbType="NVarChar(10)")]
		public string LineType
		{
			get
			{
				return this._LineType;
			}
			set
			{
				if ((this._LineType != value))
				{
					this.OnLineTypeChanging(value);
					this.SendPropertyChanging();
					this._LineType = value;
					this.SendPropertyChanged("LineType");
					this.OnLineTypeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LineCurrencyCode", DbType="NVarChar(30)")]
		public string LineCurrencyCode
		{
			get
			{
				return this._LineCurrencyCode;
			}
			set
			{
				if ((this._LineCurrencyCode != value))
				{
					this.OnLineCurrencyCodeChanging(value);
					this.SendPropertyChanging();
					this._LineCurrencyCode = value;
					this.SendPropertyChanged("LineCurrencyCode");
					this.OnLineCurrencyCodeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LineInvoiceReference", DbType="NVarChar(40)")]
		public string LineInvoiceReference
		{
			get
			{
				return this._LineInvoiceReference;
			}
			set
			{
				if ((this._LineInvoiceReference != value))
				{
					this.OnLineInvoiceReferenceChanging(value);
					this.SendPropertyChanging();
					this._LineInvoiceReference = value;
					this.SendPropertyChanged("LineInvoiceReference");
					this.OnLineInvoiceReferenceChanged();
				}
			}
		}
		
		/// <summary>
		/// The Decimal(18,2) columns keep two decimal places in the database. The setter does no
		/// rounding of its own.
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
				// Decimal equality ignores scale: with 1.0m stored, assigning 1.00m compares
				// equal. No event fires and the stored 1.0m is kept.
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_VATTariff", DbType="Decimal(18,2)")]
		public System.Nullable<decimal> VATTariff
		{
			get
			{
				return this._VATTariff;
			}
			set
			{
				if ((this._VATTariff != value))
				{
					this.OnVATTariffChanging(value);
					this.SendPropertyChanging();
					this._VATTariff = value;
					this.SendPropertyChanged("VATTariff");
					this.OnVATTariffChanged();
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
		
		/// <summary>
		/// The NVarChar lengths in these attributes are not checked by the setters. An over-long
		/// string is only caught when changes are submitted.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_EditedSplitRow", DbType="NVarChar(4000)")]
		public string EditedSplitRow
		{
			get
			{
				return this._EditedSplitRow;
			}
			set
			{
				if ((this._EditedSplitRow != value))
				{
					this.OnEditedSplitRowChanging(value);
					this.SendPropertyChanging();
					this._EditedSplitRow = value;
					this.SendPropertyChanged("EditedSplitRow");
					this.OnEditedSplitRowChanged();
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectCode", DbType="NVarChar(10)")]
		public string ProjectCode
		{
			get
			{
				return this._ProjectCode;
			}
			set
			{
				if ((this._ProjectCode != value))
				{
					this.OnProjectCodeChanging(value);
					this.SendPropertyChanging();
					this._ProjectCode = value;
					this.SendPropertyChanged("ProjectCode");
					this.OnProjectCodeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SubProjectCode", DbType="NVarChar(40)")]
		public string SubProjectCode
		{
			get
			{
				return this._SubProjectCode;
			}
			set
			{
				if ((this._SubProjectCode != value))
				{
					this.OnSubProjectCodeChanging(value);
					this.SendPropertyChanging();
					this._SubProjectCode = value;
					this.SendPropertyChanged("SubProjectCode");
					this.OnSubProjectCodeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectTariffCode", DbType="NVarChar(20)")]
		public string ProjectTariffCode
		{
			get
			{
				return this._ProjectTariffCode;
			}
			set
			{
				if ((this._ProjectTariffCode != value))
				{
					this.OnProjectTariffCodeChanging(value);
					this.SendPropertyChanging();
					this._ProjectTariffCode = value;
					this.SendPropertyChanged("ProjectTariffCode");
					this.OnProjectTariffCodeChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectDescription", DbType="NVarChar(4000)")]
		public string ProjectDescription
		{
			get
			{
				return this._ProjectDescription;
			}
			set
			{
				if ((this._ProjectDescription != value))
				{
					this.OnProjectDescriptionChanging(value);
					this.SendPropertyChanging();
					this._ProjectDescription = value;
					this.SendPropertyChanged("ProjectDescription");
					this.OnProjectDescriptionChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectCategories", DbType="NVarChar(4000)")]
		public string ProjectCategories
		{
			get
			{
				return this._ProjectCategories;
			}
			set
			{
				if ((this._ProjectCategories != value))
				{
					this.OnProjectCategoriesChanging(value);
					this.SendPropertyChanging();
					this._ProjectCategories = value;
					this.SendPropertyChanged("ProjectCategories");
					this.OnProjectCategoriesChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_DirectCost", DbType="Bit")]
		public System.Nullable<bool> DirectCost
		{
			get
			{
				return this._DirectCost;
			}
			set
			{
				if ((this._DirectCost != value))
				{
					this.OnDirectCostChanging(value);
					this.SendPropertyChanging();
					this._DirectCost = value;
					this.SendPropertyChanged("DirectCost");
					this.OnDirectCostChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LedgerBeforeDirectCost", DbType="NVarChar(28)")]
		public string LedgerBeforeDirectCost
		{
			get
			{
				return this._LedgerBeforeDirectCost;
			}
			set
			{
				if ((this._LedgerBeforeDirectCost != value))
				{
					this.OnLedgerBeforeDirectCostChanging(value);
					this.SendPropertyChanging();
					this._LedgerBeforeDirectCost = value;
					this.SendPropertyChanged("LedgerBeforeDirectCost");
					this.OnLedgerBeforeDirectCostChanged();
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ProjectMutationNumber", DbType="NVarChar(10)")]
		public string ProjectMutationNumber
		{
			get
			{
				return this._ProjectMutationNumber;
			}
			set
			{
				if ((this._ProjectMutationNumber != value))
				{
					this.OnProjectMutationNumberChanging(value);
					this.SendPropertyChanging();
					this._ProjectMutationNumber = value;
					this.SendPropertyChanged("ProjectMutationNumber");
					this.OnProjectMutationNumberChanged();
				}
			}
		}
		
		/// <summary>
		/// Links ScannedInvoiceID to the parent's ID. With DeleteOnNull=true, setting this property
		/// to null and submitting deletes this row instead of leaving it without a parent.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="BatchScannedInvoice_SplitInvoiceTotal", Storage="_BatchScannedInvoice", ThisKey="ScannedInvoiceID", OtherKey="ID", IsForeignKey=true, DeleteOnNull=true, DeleteRule="CASCADE")]
		public BatchScannedInvoice BatchScannedInvoice
		{
			get
			{
				return this._BatchScannedInvoice.Entity;
			}
			set
			{
				BatchScannedInvoice previousValue = this._BatchScannedInvoice.Entity;
				// This also passes when nothing was ever loaded or assigned. For example,
				// assigning null to a new instance still runs the body: it marks the reference as
				// assigned and sets the key to 0.
				if (((previousValue != value) 
							|| (this._BatchScannedInvoice.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					// The reference is cleared before leaving the old parent's collection. If that
					// removal calls back into this setter with null, it finds null already stored
					// with an assigned value, so it does nothing.
					if ((previousValue != null))
					{
						this._BatchScannedInvoice.Entity = null;
						previousValue.SplitInvoiceTotals.Remove(this);
					}
					// The new parent is stored before this row is added to its collection. A
					// callback that assigns the same parent again then finds previousValue equal
					// and returns.
					this._BatchScannedInvoice.Entity = value;
					if ((value != null))
					{
						value.SplitInvoiceTotals.Add(this);
						// The key is written to the field, not through the ScannedInvoiceID
						// property, whose setter would throw now that the reference is assigned.
						// For a parent with ID 42 the key becomes 42. A parent that has not been
						// inserted yet still has ID 0, so the key is 0 for now.
						this._ScannedInvoiceID = value.ID;
					}
					else
					{
						// With no parent, the key falls back to 0.
						this._ScannedInvoiceID = default(long);
					}
					// Only "BatchScannedInvoice" is announced. Listeners get no PropertyChanged
					// for the ScannedInvoiceID that changed with it.
					this.SendPropertyChanged("BatchScannedInvoice");
				}
			}
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		/// <summary>
		/// Virtual, so a subclass can change how notifications go out. The null check skips the
		/// call when nothing is subscribed.
		/// </summary>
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
				// Unlike the changing event, each changed event gets new arguments carrying the
				// property name.
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		#region Extensibility Method Declarations
		/// <summary>
		/// Partial methods with no implementation in another part of the class are removed together
		/// with their calls. LINQ to SQL calls OnLoaded after it builds an entity from a row and
		/// OnValidate during SubmitChanges, and the constructor calls OnCreated.
		/// </summary>
		partial void OnLoaded();
		partial void OnValidate(System.Data.Linq.ChangeAction action);
		partial void OnCreated();
		/// <summary>
		/// Each Changing hook receives the incoming value while the field still holds the old one.
		/// The matching Changed hook takes no arguments and runs after PropertyChanged.
		/// </summary>
		partial void OnLineVATTarriffChanging(string value);
		partial void OnLineVATTarriffChanged();
		partial void OnKingVATCodeChanging(string value);
		partial void OnKingVATCodeChanged();
		partial void OnLineVATTotalChanging(string value);
		partial void OnLineVATTotalChanged();
		partial void OnLineLedgerNumberChanging(string value);
		partial void OnLineLedgerNumberChanged();
		partial void OnScannedInvoiceIDChanging(long value);
		partial void OnScannedInvoiceIDChanged();
		partial void OnIDChanging(long value);
		partial void OnIDChanged();
		partial void OnLineTotalChanging(string value);
		partial void OnLineTotalChanged();
		partial void OnVATIncludedChanging(bool value);
		partial void OnVATIncludedChanged();
		partial void OnRowDescriptionChanging(string value);
		partial void OnRowDescriptionChanged();
		partial void OnRememberForThisCreditorChanging(System.Nullable<bool> value);
		partial void OnRememberForThisCreditorChanged();
		partial void OnRowBookingDateChanging(string value);
		partial void OnRowBookingDateChanged();
		partial void OnLineTypeChanging(string value);
		partial void OnLineTypeChanged();
		partial void OnLineCurrencyCodeChanging(string value);
		partial void OnLineCurrencyCodeChanged();
		partial void OnLineInvoiceReferenceChanging(string value);
		partial void OnLineInvoiceReferenceChanged();
		partial void OnTotalChanging(System.Nullable<decimal> value);
		partial void OnTotalChanged();
		partial void OnVATTariffChanging(System.Nullable<decimal> value);
		partial void OnVATTariffChanged();
		partial void OnVATTotalChanging(System.Nullable<decimal> value);
		partial void OnVATTotalChanged();
		partial void OnEditedSplitRowChanging(string value);
		partial void OnEditedSplitRowChanged();
		partial void OnEditedByApproverIDChanging(System.Nullable<long> value);
		partial void OnEditedByApproverIDChanged();
		partial void OnProjectCodeChanging(string value);
		partial void OnProjectCodeChanged();
		partial void OnSubProjectCodeChanging(string value);
		partial void OnSubProjectCodeChanged();
		partial void OnProjectTariffCodeChanging(string value);
		partial void OnProjectTariffCodeChanged();
		partial void OnProjectDescriptionChanging(string value);
		partial void OnProjectDescriptionChanged();
		partial void OnProjectCategoriesChanging(string value);
		partial void OnProjectCategoriesChanged();
		partial void OnDirectCostChanging(System.Nullable<bool> value);
		partial void OnDirectCostChanged();
		partial void OnLedgerBeforeDirectCostChanging(string value);
		partial void OnLedgerBeforeDirectCostChanged();
		partial void OnProjectMutationNumberChanging(string value);
		partial void OnProjectMutationNumberChanged();
		#endregion
	}
	#pragma warning restore 1591
}
