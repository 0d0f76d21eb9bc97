/*
 * An observable invoice model whose property setters do more than store a value. While
 * DoNotPerformKingChecks is false, the setters call the inherited IsNameValid, IsDateValid and
 * IsDecimalValid validators. While UserIsEditing is also true, they query KingDatabase and update
 * dependent fields: a creditor number fills the names, ledger, currency, descriptions, due date
 * and duplicate flags; an invoice date fills the booking and due dates; a VAT code fills the
 * tariff, which fills the VAT total. Setters often flip these two flags for a moment, restore
 * them, and assign a property to itself to re-run its setter, and that order keeps the duplicate
 * flags and their source fields from calling each other without end. The loaders set UserIsEditing
 * false and DoNotPerformKingChecks true first in their object initializers, so stored values load
 * without lookups. Save and update copy the model onto InvoiceDAL with shortened text and dates
 * stored as text, and the loaders parse them back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.Linq.Mapping;
using System.Data.Linq;
using System.ComponentModel;
using System.Data.Linq.SqlClient;
using SELVINIA.Common.Singletons;
using SELVINIA.Enums;
using DevExpress.Mvvm;
using SELVINIA.Helpers;
using SELVINIA.DAL;
using System.Windows;
using Newtonsoft.Json;
using System.Text.RegularExpressions;
using log4net;

namespace SELVINIA.Common.Model
{
    using Enums = SELVINIA.Enums.Enums;

  /// <summary>
  /// The instance methods near the end (SaveInvoice, UpdateInvoice, GetInvoiceByID and the others)
  /// take or return other Invoice objects and read none of this instance's fields, so any Invoice
  /// can serve as the caller. The validators and OnPropertyChanged called throughout are not
  /// declared here and come from ObjectBase.
  /// </summary>
  public class Invoice : ObjectBase
    {
        /// <summary>
        /// One logger shared by every Invoice. Each catch block below writes to it only when
        /// Logging.IsErrorLoggingEnabled() returns true, so with error logging off those failures
        /// leave no trace from this class.
        /// </summary>
        static ILog _logger = LogManager.GetLogger("Invoice");
        /// <summary>
        /// Filled only by the protected constructor below.
        /// </summary>
        private readonly Invoice _invoice;


        /// <summary>
        /// These flags start false like any C# bool field. isInvoiceAlreadyUsed is set by the
        /// CheckInvoiceDouble lookups in the setters below and isItemNumberAlreadyUsed by
        /// CheckItemNumberDouble in ItemNumber. The CurrentBatch flags change only through their
        /// public setters.
        /// </summary>
        [DefaultValue(false)]
        private bool _isInvoiceAlreadyUsed;
        [DefaultValue(false)]
        private bool _isItemNumberAlreadyUsed;
        [DefaultValue(false)]
        private bool _isInvoiceAlreadyUsedCurrentBatch;
        [DefaultValue(false)]
        private bool _isItemNumberAlreadyUsedCurrentBatch;
        [DefaultValue(false)]
        private bool _isJournalRowReferenceAlreadyUsedCurrentBatch;
        /// <summary>
        /// Filled from KingDatabase.IsCreditorLedgerBlocked when a creditor number is entered while
        /// the user edits.
        /// </summary>
        [DefaultValue(false)]
        private bool _IsCreditorLedgerBlocked;
        /// <summary>
        /// Set by the InvoiceDate setter: true when the invoice date lies more than one month ahead
        /// of now or in a year other than the current one.
        /// </summary>
        [DefaultValue(false)]
        private bool _isInvoiceDateNotThisYear;
        /// <summary>
        /// Backs isDirty, a plain flag whose setter raises no notification and starts no checks.
        /// </summary>
        [DefaultValue(false)]
        private bool _isDirty;
        /// <summary>
        /// Backs UserIsEditing, the second gate next to DoNotPerformKingChecks. Most cascades that
        /// query KingDatabase or rewrite other fields run only while it is true.
        /// </summary>
        [DefaultValue(false)]
        private bool _UserIsEditing;
        /// <summary>
        /// Created empty by the public constructor and left null by the protected one.
        /// </summary>
        private FullyObservableCollection<WorkflowApproveInvoice> _approveInvoiceCollection;
        private string _CreditorNumber;
        private string _WarehouseCreditorNumber;
        private string _ExternalCustomerID;
        private string _CustomerName;
        private string _CompanyShortCode;
        private string _ExternalInvoiceID;
        /// <summary>
        /// Nullable status. CheckPaymentCondition treats null like any status other than
        /// Geannuleerd. SaveInvoice and UpdateInvoice cast it to the non-nullable enum, and that
        /// cast throws InvalidOperationException when it is null.
        /// </summary>
        private Nullable<Enums.InvoiceStatus> _FactuurStatus;
        private DateTime _InvoiceBookingDate;
        private DateTime _InvoiceCostBookingDate;
        private DateTime _InvoiceDate;
        private DateTime _InvoiceDueDate;
        private string _InvoiceDescription;
        /// <summary>
        /// The setters round these three amounts to two decimals with MidpointRounding.AwayFromZero
        /// and keep null as null.
        /// </summary>
        private Nullable<decimal> _InvoiceTotal;
        private Nullable<decimal> _InvoiceVATTarriff;
        private Nullable<decimal> _InvoiceVATTotal;
        private string _JournalRowDescription;
        private string _ItemNumber;
        private Nullable<long> _KingConfigID;
        private string _KingVATCode;
        private string _LedgerNumber;
        private string _PaymentDescription;
        [DefaultValue("Onbekend")]
        private string _PDFLocation;
        private string _CurrencyCode;
        [DefaultValue(false)]
        private bool _SkipInvoice;
        [DefaultValue(false)]
        private bool _SplitRows;
        [DefaultValue(false)]
        private bool _UseMiscCreditor;
        [DefaultValue(false)]
        private bool _BlockInKing;
        private string _BlockInKingComments;
        private string _VATNumber;
        private Nullable<long> _importUserID;
        private Nullable<long> _editUserID;
        private Nullable<long> _approveUserID;
        private Nullable<long> _exportUserID;
        private bool _isUsed;
        private Nullable<long> _isUsedByID;
        private bool _isApproved;
        private string _customXMLLocation;
        private string _invoiceType;
        private string _DAingelezen;
        private string _DAExternID;
        private string _FAingelezen;
        private bool _ConfirmedBlockedInKing;
        private bool _UploadedToPortal;
        private string _KingPDFLocation;
        private int _MatchNumberType;
        /// <summary>
        /// Holds the condition loaded by the last CheckPaymentCondition call. The CreditorNumber
        /// setter reads its PaymentDue and SpecialPaymentDue for the due date, which is why it
        /// calls CheckPaymentCondition first. For a cancelled invoice the field keeps whatever it
        /// held before.
        /// </summary>
        PaymentCondition CreditorPaymentCondition = new PaymentCondition();
        private Int64 _ApproveInvoiceID;
        private string _OriginalApprovalStatus;
        private string _ApprovalStatus;
        private DateTime _approvebeforedate;
        private string _KingAdministratieCode;
        private bool _SendToKing;
        private bool _isReadyForExport;
        /// <summary>
        /// Backs DoNotPerformKingChecks. It starts false, so a newly constructed Invoice runs
        /// lookups and validation on every assignment until a caller sets it to true.
        /// </summary>
        [DefaultValue(false)]
        private bool _donotperformkingchecks;
        private string _GeneratedExternalID;
        private string _JournalrowReferenceNumber;
        [DefaultValue(false)]
        private bool _NotSureAboutVATCode;
        /// <summary>
        /// The discount and credit reduction setup flags exclude each other through their setters:
        /// setting either one to true clears the other.
        /// </summary>
        [DefaultValue(false)]
        private bool _PaymentDiscountSetupForThisCreditor;
        private string _PaymentDiscountLedgerNumber;
        private string _PaymentDiscountLedgerName;
        private decimal _PaymentDiscountPercentage;
        private bool _PaymentDiscountApplied;
        private DateTime _PaymentDiscountDueDate;
        [DefaultValue(false)]
        private bool _PaymentCreditReductionSetupForThisCreditor;
        private bool _PaymentCreditReductionApplied;
        /// <summary>
        /// Backing field of PaymentCreditReductionDueDate.
        /// </summary>
        private DateTime _PaymentCreditReductionNotAppliedDueDate;
        private string _PaymentCreditReductionLedgerNumber;
        private string _PaymentCreditReductionLedgerName;
        private decimal _PaymentCreditReductionPercentage;
        /// <summary>
        /// The G account fields are reset and filled by CheckGAAccountForCreditor.
        /// </summary>
        [DefaultValue(false)]
        private bool _GAccountSetupForThisCreditor;
        private decimal _GAccountPercentage;
        private bool _GAccountApplied;
        private string _GAccountCreditorNumber;
        private bool _WarehouseReceiptMatched;
        private string _TemporaryPDFLocation;
        private string _ProcessorQuestion;
        private string _UBLLocation;
        private string _ExcelLocation;
        private bool _DirectDebitInvoice;
        /// <summary>
        /// Chooses how due dates are calculated while the enterprise license and the Dalvotor
        /// custom development are both active. In the InvoiceDate and CustomPaymentConditionType
        /// setters, KingDefault keeps the creditor's own payment condition.
        /// </summary>
        private PaymentConditionDalvotor.DalvotorPaymentConditionType _CustomPaymentConditionType;
        /// <summary>
        /// Stays null until assigned; neither constructor creates it.
        /// </summary>
        private FullyObservableCollection<SplitInvoiceRow> _splitcollection;
        #region "Constructor"
        /// <summary>
        /// Used for new invoices and by the loaders. All flags, DoNotPerformKingChecks included,
        /// start false, so assignments made after construction run the full checks unless a caller
        /// switches them off first.
        /// </summary>
        public Invoice()
        {
            ApproveInvoiceCollection = new FullyObservableCollection<WorkflowApproveInvoice>();
        }

        /// <summary>
        /// Stores the reference to the given invoice in _invoice and copies no field values. Unlike
        /// the public constructor, it leaves ApproveInvoiceCollection null.
        /// </summary>
        protected Invoice(Invoice invoice)
        {
            _invoice = invoice;
        }
        #endregion
        #region "Validators"
        /// <summary>
        /// Re-runs the validators over the current values in one pass. SkipInvoice goes to every
        /// validator and SplitRows to all but the date ones, so the SkipInvoice and SplitRows
        /// setters call this when they change. The flag fields are passed as the text
        /// Convert.ToString gives for a bool, "True" or "False". Nothing runs while
        /// DoNotPerformKingChecks is true.
        /// </summary>
        private void AreFieldsValid()
        {
            if (DoNotPerformKingChecks == false)
            {
                IsNameValid("CreditorNumber", CreditorNumber, SkipInvoice, SplitRows, null);
                IsNameValid("ExternalInvoiceID", ExternalInvoiceID, SkipInvoice, SplitRows, null);
                IsDateValid("InvoiceDate", InvoiceDate, SkipInvoice, null);
                IsDateValid("InvoiceBookingDate", InvoiceBookingDate, SkipInvoice, null);
                IsDateValid("InvoiceCostBookingDate", InvoiceCostBookingDate, SkipInvoice, null);
                IsDateValid("InvoiceDueDate", InvoiceDueDate, SkipInvoice, null);
                IsNameValid("InvoiceDescription", InvoiceDescription, SkipInvoice, SplitRows, null);
                IsDecimalValid("InvoiceVATTarriff", InvoiceVATTarriff, SkipInvoice, SplitRows);
                IsDecimalValid("InvoiceVATTotal", InvoiceVATTotal, SkipInvoice, SplitRows);
                IsNameValid("JournalRowDescription", JournalRowDescription, SkipInvoice, SplitRows, null);
                IsNameValid("ItemNumber", ItemNumber, SkipInvoice, SplitRows, null);
                IsNameValid("KingVATCode", KingVATCode, SkipInvoice, SplitRows, null);
                // The ledger check receives the configured matching ledger as its last argument
                // only when a journal row reference is present, the same rule the LedgerNumber
                // setter applies. ImportSalesInvoice and GMB imports use the sales setting, and
                // all others use the purchase setting.
                if (string.IsNullOrWhiteSpace(this.JournalrowReferenceNumber) == false)
                {
                    if (ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMB)
                    {
                        IsNameValid("LedgerNumber", LedgerNumber, SkipInvoice, SplitRows, KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice);
                    }
                    else
                    {
                        IsNameValid("LedgerNumber", LedgerNumber, SkipInvoice, SplitRows, KingConfigSingleton.Instance.LedgerMatchingLedgernumber);

                    }
                }
                else
                {
                    IsNameValid("LedgerNumber", LedgerNumber, SkipInvoice, SplitRows, null);
                }
                IsNameValid("PaymentDescription", PaymentDescription, SkipInvoice, SplitRows, null);
                IsNameValid("VATNumber", VATNumber, SkipInvoice, SplitRows, null);
                IsNameValid("isInvoiceAlreadyUsed", Convert.ToString(isInvoiceAlreadyUsed), SkipInvoice, SplitRows, null);
                IsNameValid("isItemNumberAlreadyUsed", Convert.ToString(isItemNumberAlreadyUsed), SkipInvoice, SplitRows, null);
                IsNameValid("isJournalRowReferenceAlreadyUsedCurrentBatch", Convert.ToString(isJournalRowReferenceAlreadyUsedCurrentBatch), SkipInvoice, SplitRows, null);
                IsNameValid("CurrencyCode", CurrencyCode, SkipInvoice, SplitRows, null);
            }
        }
        #endregion

        #region "PrivateFields"

        /// <summary>
        /// Duplicate-invoice flag. Its setter assigns ExternalInvoiceID to itself so that field's
        /// validation and notification run again with the new flag value.
        /// </summary>
        public bool isInvoiceAlreadyUsed
        {
            get
            {
                return _isInvoiceAlreadyUsed;
            }
            set
            {
                _isInvoiceAlreadyUsed = value;
                if (DoNotPerformKingChecks == false)
                {
                    IsNameValid("isInvoiceAlreadyUsed", Convert.ToString(value), SkipInvoice, SplitRows, null);
                }
                // The self-assignment must run with UserIsEditing false. Otherwise the
                // ExternalInvoiceID setter would repeat the CheckInvoiceDouble lookup and assign
                // this property again, looping without end. When the caller was editing, the flag
                // is switched off for this one call and then set back to true.
                if (UserIsEditing == false)
                    ExternalInvoiceID = ExternalInvoiceID;
                else
                {
                    UserIsEditing = false;
                    ExternalInvoiceID = ExternalInvoiceID;
                    UserIsEditing = true;
                }
                OnPropertyChanged("isInvoiceAlreadyUsed");
            }
        }
        /// <summary>
        /// Same pattern for the item number. The ItemNumber self-assignment with UserIsEditing
        /// false skips the CheckItemNumberDouble lookup that would set this flag again.
        /// </summary>
        public bool isItemNumberAlreadyUsed
        {
            get
            {
                return _isItemNumberAlreadyUsed;
            }
            set
            {
                _isItemNumberAlreadyUsed = value;
                if (DoNotPerformKingChecks == false)
                {
                    IsNameValid("isItemNumberAlreadyUsed", Convert.ToString(value), SkipInvoice, SplitRows, null);
                }
                if (UserIsEditing == false)
                    ItemNumber = ItemNumber;
                else
                {
                    UserIsEditing = false;
                    ItemNumber = ItemNumber;
                    UserIsEditing = true;
                }
                OnPropertyChanged("isItemNumberAlreadyUsed");
            }
        }
        /// <summary>
        /// Batch-level duplicate flag. It uses the same ExternalInvoiceID self-assignment as
        /// isInvoiceAlreadyUsed, including the UserIsEditing switch that keeps the
        /// ExternalInvoiceID setter from running its own duplicate lookup.
        /// </summary>
        public bool isInvoiceAlreadyUsedCurrentBatch
        {
            get
            {
                return _isInvoiceAlreadyUsedCurrentBatch;
            }
            set
            {
                _isInvoiceAlreadyUsedCurrentBatch = value;
                if (DoNotPerformKingChecks == false)
                {
                    IsNameValid("isInvoiceAlreadyUsedCurrentBatch", Convert.ToString(value), SkipInvoice, SplitRows, null);
                }
                if (UserIsEditing == false)
                    ExternalInvoiceID = ExternalInvoiceID;
                else
                {
                    UserIsEditing = false;
                    ExternalInvoiceID = ExternalInvoiceID;
                    UserIsEditing = true;
                }
                OnPropertyChanged("isInvoiceAlreadyUsedCurrentBatch");
            }
        }
        /// <summary>
        /// Batch-level item number flag. Its ItemNumber self-assignment runs with UserIsEditing
        /// false for the same reason as in isItemNumberAlreadyUsed.
        /// </summary>
        public bool isItemNumberAlreadyUsedCurrentBatch
        {
            get
            {
                return _isItemNumberAlreadyUsedCurrentBatch;
            }
            set
            {
                _isItemNumberAlreadyUsedCurrentBatch = value;
                if (DoNotPerformKingChecks == false)
                {
                    IsNameValid("isItemNumberAlreadyUsedCurrentBatch", Convert.ToString(value), SkipInvoice, SplitRows, null);
                }
                if (UserIsEditing == false)
                    ItemNumber = ItemNumber;
                else
                {
                    UserIsEditing = false;
                    ItemNumber = ItemNumber;
                    UserIsEditing = true;
                }
                OnPropertyChanged("isItemNumberAlreadyUsedCurrentBatch");
            }
        }

        public bool isJournalRowReferenceAlreadyUsedCurrentBatch
        {
            get
            {
                return _isJournalRowReferenceAlreadyUsedCurrentBatch;
            }
            set
            {
                _isJournalRowReferenceAlreadyUsedCurrentBatch = value;
                if (DoNotPerformKingChecks == false)
                {
                    IsNameValid("isJournalRowReferenceAlreadyUsedCurrentBatch", Convert.ToString(value), SkipInvoice, SplitRows, null);
                }
                // With UserIsEditing false, the JournalrowReferenceNumber setter leaves
                // CurrentInvoiceSingleton and LedgerNumber untouched, so only the notification for
                // the reference repeats.
                if (UserIsEditing == false)
                    JournalrowReferenceNumber = JournalrowReferenceNumber;
                else
                {
                    UserIsEditing = false;
                    JournalrowReferenceNumber = JournalrowReferenceNumber;
                    UserIsEditing = true;
                }
                OnPropertyChanged("isJournalRowReferenceAlreadyUsedCurrentBatch");
            }
        }

        /// <summary>
        /// Validated as text like the duplicate flags, but it re-runs no other setter.
        /// </summary>
        public bool IsCreditorLedgerBlocked
        {
            get
            {
                return _IsCreditorLedgerBlocked;
            }
            set
            {
                _IsCreditorLedgerBlocked = value;
                if (DoNotPerformKingChecks == false)
                {
                    IsNameValid("IsCreditorLedgerBlocked", Convert.ToString(value), SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("IsCreditorLedgerBlocked");
            }
        }

        public bool isInvoiceDateNotThisYear
        {
            get
            {
                return _isInvoiceDateNotThisYear;
            }
            set
            {
                _isInvoiceDateNotThisYear = value;
                OnPropertyChanged("isInvoiceDateNotThisYear");
            }
        }
        /// <summary>
        /// A plain marker; the setter raises no notification.
        /// </summary>
        public bool isDirty
        {
            get
            {
                return _isDirty;
            }
            set
            {
                _isDirty = value;
            }
        }
        /// <summary>
        /// Only stores the value. Switching editing on or off raises no notification and re-runs no
        /// cascade. Many setters below flip it for a moment and then restore the saved value.
        /// </summary>
        public bool UserIsEditing
        {
            get
            {
                return _UserIsEditing;
            }
            set
            {
                _UserIsEditing = value;
            }
        }
        #endregion
        #region "Public Functions"

        /// <summary>
        /// Database key, 0 on a new instance. The loaders fill it, UpdateInvoice writes by it, and
        /// ApproveInvoiceGUID reads approval rows by it.
        /// </summary>
        public Int64 ID { get; set; }
        /// <summary>
        /// Plain auto-property, null until assigned, with no notification.
        /// </summary>
        public List<WarehouseReceipt> WarehouseReceipts { get; set; }
        public FullyObservableCollection<WorkflowApproveInvoice> ApproveInvoiceCollection
        {
            get { return _approveInvoiceCollection; }
            set
            {
                _approveInvoiceCollection = value;
                OnPropertyChanged("ApproveInvoiceCollection");
            }
        }



        /// <summary>
        /// Reloads the payment condition for the current CreditorNumber and invoice date into
        /// CreditorPaymentCondition and copies its discount or credit reduction terms onto this
        /// invoice. All discount and credit reduction fields are cleared first, so a creditor
        /// without a setup ends with zero percentages, null ledgers and MinValue dates. Invoices in
        /// the Geannuleerd status are left unchanged.
        /// </summary>
        public void CheckPaymentCondition()
        {
            if (FactuurStatus != Enums.InvoiceStatus.Geannuleerd)
            {
                // These fields are cleared through their setters. PaymentDiscountDueDate's setter
                // queries the payment condition again and may move InvoiceDueDate earlier when a
                // discount is applied and checks are on.
                PaymentDiscountDueDate = DateTime.MinValue;
                PaymentDiscountPercentage = 0;
                PaymentDiscountLedgerName = null;
                PaymentDiscountLedgerNumber = null;
                PaymentDiscountSetupForThisCreditor = false;

                PaymentCreditReductionDueDate = DateTime.MinValue;
                PaymentCreditReductionPercentage = 0;
                PaymentCreditReductionLedgerName = null;
                PaymentCreditReductionLedgerNumber = null;
                PaymentCreditReductionSetupForThisCreditor = false;

                CreditorPaymentCondition = KingDatabase.GetCreditorPaymentCondition(CreditorNumber, _InvoiceDate);
                // This sets DirectDebitInvoice to true only; the method does not clear it when the
                // condition has no direct debit setup.
                if (CreditorPaymentCondition.PaymentDirectDebitSetup == true && KingConfigSingleton.Instance.AllowBlockInvoices == true)
                {
                    DirectDebitInvoice = true;
                }
                // Both terms copy the same Percentage, LedgerName, LedgerNumber and
                // SpecialPaymentDue. If a condition reports both setups, the credit reduction
                // block runs last and its setter clears PaymentDiscountSetupForThisCreditor, so
                // only the credit reduction stays marked as set up.
                if (SELVINIALicense.Instance.PaymentDiscountLicense == true && KingConfigSingleton.Instance.ProcessPaymentDiscounts == true)
                {
                    if (CreditorPaymentCondition.PaymentDiscountSetup == true)
                    {
                        PaymentDiscountDueDate = CreditorPaymentCondition.SpecialPaymentDue;
                        PaymentDiscountPercentage = CreditorPaymentCondition.Percentage;
                        PaymentDiscountLedgerName = CreditorPaymentCondition.LedgerName;
                        PaymentDiscountLedgerNumber = CreditorPaymentCondition.LedgerNumber;
                        PaymentDiscountSetupForThisCreditor = true;
                    }
                    if (CreditorPaymentCondition.PaymentCreditReductionSetup == true)
                    {
                        PaymentCreditReductionDueDate = CreditorPaymentCondition.SpecialPaymentDue;
                        PaymentCreditReductionPercentage = CreditorPaymentCondition.Percentage;
                        PaymentCreditReductionLedgerName = CreditorPaymentCondition.LedgerName;
                        PaymentCreditReductionLedgerNumber = CreditorPaymentCondition.LedgerNumber;
                        PaymentCreditReductionSetupForThisCreditor = true;
                    }
                }
            }
        }
        /// <summary>
        /// Looks up whether the creditor has a G account under the configured GAccountVRName and,
        /// if so, its percentage under GAccountPercentageVRName. All three G account fields are
        /// reset first. They are filled only when the license flag and ProcessGAccounts are both on
        /// and both lookups return non-empty text.
        /// </summary>
        public void CheckGAAccountForCreditor()
        {
            GAccountSetupForThisCreditor = false;
            GAccountCreditorNumber = null;
            GAccountPercentage = 0;
            if (SELVINIALicense.Instance.GAccountLicense == true && KingConfigSingleton.Instance.ProcessGAccounts == true)
            {
                string Creditor = KingDatabase.IsGAccountSetupForThisCreditor(CreditorNumber, KingConfigSingleton.Instance.GAccountVRName);
                if (string.IsNullOrEmpty(Creditor) == false)
                {
                    var Percentage = KingDatabase.IsGAccountPercentageSetupForThisCreditor(CreditorNumber, KingConfigSingleton.Instance.GAccountPercentageVRName);
                    if (!string.IsNullOrEmpty(Percentage))
                    {
                        GAccountCreditorNumber = Creditor;
                        // Convert.ToDecimal parses the returned text with the current culture and
                        // throws FormatException on text that is not a number. There is no catch
                        // here, so the exception reaches the caller, for example the
                        // CreditorNumber setter.
                        GAccountPercentage = Convert.ToDecimal(Percentage);
                        GAccountSetupForThisCreditor = true;
                    }
                }
            }
        }
        /// <summary>
        /// Public entry for the duplicate-invoice lookup. DateTime.ToString never returns an empty
        /// string, so the creditor number and the external invoice ID decide whether the lookup
        /// runs. The result goes through the isInvoiceAlreadyUsed setter, and CheckForCreditBoeking
        /// supplies the last argument from the current import type.
        /// </summary>
        public void CheckInvoiceAlreadyUsed()
        {
            if (!string.IsNullOrEmpty(InvoiceDate.ToString()) && CreditorNumber != null && !string.IsNullOrEmpty(CreditorNumber) && ExternalInvoiceID != null && !string.IsNullOrEmpty(ExternalInvoiceID))
            {
                isInvoiceAlreadyUsed = KingDatabase.CheckInvoiceDouble(InvoiceDate.ToString(), ExternalInvoiceID, CreditorNumber, this.CheckForCreditBoeking());
            }
        }
        /// <summary>
        /// The creditor number drives the largest cascade in the class. With DoNotPerformKingChecks
        /// false it reloads the payment condition, company name, short code and G account. With
        /// UserIsEditing also true it further sets the ledger, currency, generated descriptions,
        /// due date, duplicate flag and ledger-blocked flag. Both gate flags are saved on entry and
        /// restored at the end, so the caller sees them unchanged.
        /// </summary>
        public string CreditorNumber
        {
            get { return _CreditorNumber; }
            set
            {
                // Non-blank values are trimmed. Null, empty and whitespace-only values are stored
                // as given.
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _CreditorNumber = value.Trim();
                }
                else
                {
                    _CreditorNumber = value;
                }

                // Remembered for the restore at the end, because the steps below set the flag true
                // and false several times.
                bool _DoNotPerformKingCheckswasalreadytrue = DoNotPerformKingChecks;
                if (!DoNotPerformKingChecks)
                {
                    // Runs before anything reads CreditorPaymentCondition, which the due-date
                    // steps further down depend on.
                    CheckPaymentCondition();
                    // With checks off, the CustomerName and CompanyShortCode setters below store
                    // their values without calling GenerateAutoDescriptions or the validators. The
                    // descriptions are generated once, later in this setter.
                    DoNotPerformKingChecks = true;

                    bool original = UserIsEditing;
                    UserIsEditing = false;
                    // These two lookups use value as passed in; the stored CreditorNumber is its
                    // trimmed form.
                    CustomerName = KingDatabase.GetCompanyName(value);
                    CompanyShortCode = KingDatabase.GetCompanyShortCode(value);

                    UserIsEditing = original;
                    if (UserIsEditing == true)
                    {
                        try
                        {
                            // Checks are switched on only around the LedgerNumber assignment so
                            // its setter validates the new ledger. They are switched off again
                            // before the currency code is set.
                            if ((!string.IsNullOrWhiteSpace(value)))
                            {
                                DoNotPerformKingChecks = false;
                                string ledgerNumberInConfig = "";
                                if (ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMB)
                                {
                                    ledgerNumberInConfig = KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice;
                                }
                                else
                                {
                                    ledgerNumberInConfig = KingConfigSingleton.Instance.LedgerMatchingLedgernumber;
                                }
                                // With a journal row reference present and a matching ledger
                                // configured, LedgerNumber becomes that configured ledger. If
                                // either one is blank, the creditor's default ledger from
                                // KingDatabase is used.
                                if (string.IsNullOrWhiteSpace(JournalrowReferenceNumber) || string.IsNullOrWhiteSpace(ledgerNumberInConfig))
                                {
                                    LedgerNumber = KingDatabase.GetDefaultLedgerNumber(CreditorNumber);
                                }
                                else
                                {
                                    LedgerNumber = ledgerNumberInConfig;
                                }
                                DoNotPerformKingChecks = true;
                                // Sales and GMB imports use the debtor currency and all others the
                                // creditor currency. CurrencyCode validates whenever UserIsEditing
                                // is true, so it is checked here even though
                                // DoNotPerformKingChecks is on.
                                if (ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMB)
                                {
                                    CurrencyCode = KingDatabase.GetDefaultCurrencyCode("DEB", CreditorNumber);
                                }
                                else
                                {
                                    CurrencyCode = KingDatabase.GetDefaultCurrencyCode("CRED", CreditorNumber);
                                }

                            }
                        }
                        catch (Exception ex)
                        {
                            // A failing lookup is logged when error logging is on, and the steps
                            // after the catch still run.
                            if (Logging.IsErrorLoggingEnabled())
                            {
                                _logger.Error("CreditorNumber - UserIsEditing", ex);
                            }
                        }
                        // Both gates are opened so that description generation and the
                        // InvoiceDueDate setter's validation take effect.
                        UserIsEditing = true;
                        DoNotPerformKingChecks = false;
                        GenerateAutoDescriptions();

                        // The due date is set in three steps. It starts with the creditor's normal
                        // due date. The special date replaces it when a discount or credit
                        // reduction is already applied. The Dalvotor calculation replaces it in
                        // turn when that custom development is active under the enterprise
                        // license.
                        InvoiceDueDate = CreditorPaymentCondition.PaymentDue;
                        if ((SELVINIALicense.Instance.PaymentDiscountLicense == true && KingConfigSingleton.Instance.ProcessPaymentDiscounts == true) && (this.PaymentDiscountApplied||this.PaymentCreditReductionApplied))
                        {
                            InvoiceDueDate = CreditorPaymentCondition.SpecialPaymentDue;
                        }

                        if (SELVINIALicense.Instance.EnterpriseLicense == true && CustomDevSingleton.Instance.IsDalvotorCustomDevActive() == true)
                        {
                            InvoiceDueDate = PaymentConditionDalvotor.CalculateDueDate(InvoiceDate, CustomPaymentConditionType);
                        }


                        // UserIsEditing is off during the duplicate check so the ExternalInvoiceID
                        // self-assignment in the isInvoiceAlreadyUsed setter does not start a
                        // second lookup.
                        UserIsEditing = false;
                        isInvoiceAlreadyUsed = KingDatabase.CheckInvoiceDouble(InvoiceDate.ToString(), ExternalInvoiceID, CreditorNumber, this.CheckForCreditBoeking());
                        IsCreditorLedgerBlocked = KingDatabase.IsCreditorLedgerBlocked(CreditorNumber);
                        DoNotPerformKingChecks = true;
                    }
                    // Runs whenever checks were on at entry, whether or not the user is editing.
                    CheckGAAccountForCreditor();
                    // Both gates go back to the values they had on entry.
                    DoNotPerformKingChecks = _DoNotPerformKingCheckswasalreadytrue;
                    UserIsEditing = original;
                }
                
                // Checked after the restore, so validation runs only when the caller had checks
                // on.
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("CreditorNumber", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("CreditorNumber");
            }
        }

        /// <summary>
        /// Trimmed like the other text fields, with no lookup or validation.
        /// </summary>
        public string WarehouseCreditorNumber
        {
            get { return _WarehouseCreditorNumber; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _WarehouseCreditorNumber = value.Trim();
                }
                else
                {
                    _WarehouseCreditorNumber = value;
                }
                OnPropertyChanged("WarehouseCreditorNumber");
            }
        }

        /// <summary>
        /// The customer ID fills the &lt;klantnummer&gt; placeholder, so the descriptions are
        /// regenerated when checks are on; GenerateAutoDescriptions also requires UserIsEditing.
        /// </summary>
        public string ExternalCustomerID
        {
            get { return _ExternalCustomerID; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _ExternalCustomerID = value.Trim();
                }
                else
                {
                    _ExternalCustomerID = value;
                }
                if (DoNotPerformKingChecks == false)
                {
                    GenerateAutoDescriptions();
                }
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("ExternalCustomerID", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("ExternalCustomerID");
            }
        }
        /// <summary>
        /// Fills the &lt;bedrijfsnaam&gt; placeholder. The CreditorNumber cascade sets it with
        /// checks off, which skips regeneration and validation there.
        /// </summary>
        public string CustomerName
        {
            get { return _CustomerName; }
            set 
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _CustomerName = value.Trim();
                }
                else
                {
                    _CustomerName = value;
                }
                if (DoNotPerformKingChecks == false)
                {
                    GenerateAutoDescriptions();
                }
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("CustomerName", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("CustomerName");
            }
        }
        /// <summary>
        /// Fills the &lt;zoekcode&gt; placeholder. Unlike CustomerName, it is not validated.
        /// </summary>
        public string CompanyShortCode
        {
            get { return _CompanyShortCode; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _CompanyShortCode = value.Trim();
                }
                else
                {
                    _CompanyShortCode = value;
                }


                if (DoNotPerformKingChecks == false)
                {
                    GenerateAutoDescriptions();
                }
                OnPropertyChanged("CompanyShortCode");
            }
        }


        /// <summary>
        /// Builds InvoiceDescription, JournalRowDescription and PaymentDescription from the
        /// templates in KingConfigSingleton by replacing placeholder tokens with this invoice's
        /// values. It does nothing unless UserIsEditing is true. A template of exactly one space
        /// switches its description off. Every exception, including one from a null template, is
        /// caught and ignored, so descriptions written before the failing step keep their new
        /// values and later ones keep their old values.
        /// </summary>
        public void GenerateAutoDescriptions()
        {
            if (UserIsEditing == true)
            {
                try
                {
                    string invoicedescconfig = KingConfigSingleton.Instance.CustomDescription;
                    string journalrowdescconfig = KingConfigSingleton.Instance.CustomJournalRowDescription;
                    var paymentdescconfig = KingConfigSingleton.Instance.CustomPaymentDescription;
                    // The invoice description is generated only when neither the invoice nor the
                    // journal row template is a single space, and only if the invoice template
                    // contains at least one known token. A template without tokens never
                    // overwrites a typed description.
                    if (invoicedescconfig != " " && journalrowdescconfig != " ")
                    {
                        if (invoicedescconfig.Contains("<bedrijfsnaam>") || invoicedescconfig.Contains("<zoekcode>") || invoicedescconfig.Contains("<crediteurnummer>") || invoicedescconfig.Contains("<klantnummer>") || invoicedescconfig.Contains("<factuurnummer>") || invoicedescconfig.Contains("<leeg>"))
                        {
                            // Example: the template "<zoekcode> - <factuurnummer>" with
                            // CompanyShortCode "ABC" and ExternalInvoiceID "77" gives "ABC - 77".
                            // A null value removes its token, because String.Replace treats a null
                            // replacement as empty, and <leeg> is always removed. The setter trims
                            // the result and may copy it into JournalRowDescription, which the
                            // next block then overwrites.
                            InvoiceDescription = invoicedescconfig.Replace("<bedrijfsnaam>", CustomerName).Replace("<zoekcode>", CompanyShortCode).Replace("<crediteurnummer>", CreditorNumber).Replace("<klantnummer>", ExternalCustomerID).Replace("<factuurnummer>", ExternalInvoiceID).Replace("<leeg>", "");
                        }
                    }
                    if (journalrowdescconfig != " ")
                    {
                        // The journal row template also accepts <boekstukomschrijving>, which is
                        // filled with the InvoiceDescription generated just above, so this block
                        // must stay after that one.
                        if (journalrowdescconfig.Contains("<bedrijfsnaam>") || journalrowdescconfig.Contains("<zoekcode>") || journalrowdescconfig.Contains("<crediteurnummer>") || journalrowdescconfig.Contains("<klantnummer>") || journalrowdescconfig.Contains("<factuurnummer>") || journalrowdescconfig.Contains("<boekstukomschrijving>") || journalrowdescconfig.Contains("<leeg>"))
                        {
                            JournalRowDescription = journalrowdescconfig.Replace("<bedrijfsnaam>", CustomerName).Replace("<zoekcode>", CompanyShortCode).Replace("<crediteurnummer>", CreditorNumber).Replace("<klantnummer>", ExternalCustomerID).Replace("<factuurnummer>", ExternalInvoiceID).Replace("<boekstukomschrijving>", InvoiceDescription).Replace("<leeg>", "");
                        }
                    }
                    // The payment description is rebuilt whenever its template is not a single
                    // space, even if the template has no tokens, so a fixed template text replaces
                    // anything typed.
                    if (paymentdescconfig != " ")
                    {
                        PaymentDescription = paymentdescconfig.Replace("<bedrijfsnaam>", CustomerName).Replace("<zoekcode>", CompanyShortCode).Replace("<crediteurnummer>", CreditorNumber).Replace("<klantnummer>", ExternalCustomerID).Replace("<factuurnummer>", ExternalInvoiceID).Replace("<boekstukomschrijving>", InvoiceDescription).Replace("<leeg>", "");
                    }
                }
                catch (Exception)
                {

                }
            }
        }
        /// <summary>
        /// When checks are on, the invoice number regenerates the descriptions. When the user is
        /// also editing, it re-runs the duplicate lookup. For sales and GMB imports configured to
        /// take the item number from the invoice number, it also copies the number to ItemNumber.
        /// </summary>
        public string ExternalInvoiceID
        {
            get { return _ExternalInvoiceID; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _ExternalInvoiceID = value.Trim();
                }
                else
                {
                    _ExternalInvoiceID = value;
                }
                  if (DoNotPerformKingChecks == false)
                    {
                        GenerateAutoDescriptions();
                        if (UserIsEditing == true)
                        {
                            if (!string.IsNullOrEmpty(InvoiceDate.ToString()) && CreditorNumber != null && !string.IsNullOrEmpty(CreditorNumber) && ExternalInvoiceID != null && !string.IsNullOrEmpty(ExternalInvoiceID))
                            {
                                isInvoiceAlreadyUsed = KingDatabase.CheckInvoiceDouble(InvoiceDate.ToString(), ExternalInvoiceID, CreditorNumber, this.CheckForCreditBoeking());
                            }
                            if ((ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMB) && KingConfigSingleton.Instance.ManualItemNumberSalesInvoices == true && KingConfigSingleton.Instance.ManualItemNumberISExternalInvoiceID == true && ExternalInvoiceID != null)
                            {
                                // Only digits and spaces are copied. "1001 7" becomes the item
                                // number, trimmed by its setter, while "INV-7" sets it to an empty
                                // string. Assigning ItemNumber then runs that setter's own
                                // duplicate check.
                                if (Regex.IsMatch(ExternalInvoiceID, "^[0-9 ]+$"))
                                {
                                    ItemNumber = ExternalInvoiceID;
                                }
                                else
                                {
                                    ItemNumber = "";
                                }
                            }
                        }
                    }
                    if (!DoNotPerformKingChecks)
                    {
                        IsNameValid("ExternalInvoiceID", value, SkipInvoice, SplitRows, null);
                    }
                    OnPropertyChanged("ExternalInvoiceID");
            }
        }
        /// <summary>
        /// UpdateInvoice chooses its save path from this status, using UpdateInvoiceValidation when
        /// it is Valideren.
        /// </summary>
        public Nullable<Enums.InvoiceStatus> FactuurStatus
        {
            get { return _FactuurStatus; }
            set
            {
                _FactuurStatus = value;
                OnPropertyChanged("FactuurStatus");
            }
        }
        /// <summary>
        /// While checks are on and the user edits a booking date other than MinValue, the cost
        /// booking date follows it.
        /// </summary>
        public DateTime InvoiceBookingDate
        {
            get { return _InvoiceBookingDate; }
            set
            {
                _InvoiceBookingDate = value;
                if (DoNotPerformKingChecks == false)
                {
                    if (InvoiceBookingDate != DateTime.MinValue && UserIsEditing == true)
                    {
                        // With UseSystemDate, the cost booking date is filled only when it is
                        // still empty, and then with today's date. Formatting as dd-MM-yyyy and
                        // parsing back drops the time of day, and the parse uses the current
                        // culture. Without UseSystemDate, the cost booking date copies the booking
                        // date.
                        if (KingConfigSingleton.Instance.UseSystemDate == true)
                        {
                            if (InvoiceCostBookingDate == DateTime.MinValue)
                                InvoiceCostBookingDate = Convert.ToDateTime(System.DateTime.Now.ToString("dd-MM-yyyy"));
                        }
                        else
                        {
                            InvoiceCostBookingDate = value;
                        }
                    }
                }
                if (!DoNotPerformKingChecks)
                {
                    IsDateValid("InvoiceBookingDate", value, SkipInvoice, null);
                }
                OnPropertyChanged("InvoiceBookingDate");
            }
        }
        /// <summary>
        /// No cascade; only validation while checks are on.
        /// </summary>
        public DateTime InvoiceCostBookingDate
        {
            get { return _InvoiceCostBookingDate; }
            set
            {
                _InvoiceCostBookingDate = value;
                if (!DoNotPerformKingChecks)
                {
                    IsDateValid("InvoiceCostBookingDate", value, SkipInvoice, null);
                }
                OnPropertyChanged("InvoiceCostBookingDate");
            }
        }
        /// <summary>
        /// The invoice date feeds the booking dates, the due date, the discount dates, the
        /// this-year flag, the duplicate check and the item number check. Everything in the outer
        /// block needs DoNotPerformKingChecks false. The booking and due date part also needs
        /// UserIsEditing and a date other than MinValue.
        /// </summary>
        public DateTime InvoiceDate
        {
            get { return _InvoiceDate; }
            set
            {
                _InvoiceDate = value;
                if (DoNotPerformKingChecks == false)
                {
                    if (InvoiceDate != DateTime.MinValue && UserIsEditing == true)
                    {
                        // Setting InvoiceBookingDate runs that setter, which fills or copies
                        // InvoiceCostBookingDate, so one date edit can change three dates.
                        if (KingConfigSingleton.Instance.UseSystemDate == true)
                        {
                            if (InvoiceBookingDate == DateTime.MinValue)
                                InvoiceBookingDate = Convert.ToDateTime(System.DateTime.Now.ToString("dd-MM-yyyy"));
                        }
                        else
                        {
                            InvoiceBookingDate = value;
                        }

                        // The payment condition is fetched again here instead of reading
                        // CreditorPaymentCondition, so its due dates are based on the new invoice
                        // date.
                        PaymentCondition paymentCondition = KingDatabase.GetCreditorPaymentCondition(CreditorNumber, _InvoiceDate);
                        InvoiceDueDate = paymentCondition.PaymentDue;
                        // Discount dates are updated only for terms that are set up. An applied
                        // discount or credit reduction then replaces the normal due date with the
                        // special one.
                        if (KingConfigSingleton.Instance.ProcessPaymentDiscounts == true)
                        {
                            if (PaymentDiscountSetupForThisCreditor == true)
                            {
                                PaymentDiscountDueDate = paymentCondition.SpecialPaymentDue;
                            }
                            if (PaymentCreditReductionSetupForThisCreditor == true)
                            {
                                PaymentCreditReductionDueDate = paymentCondition.SpecialPaymentDue;
                            }
                            if (PaymentDiscountApplied == true || PaymentCreditReductionApplied == true)
                            {
                                InvoiceDueDate = paymentCondition.SpecialPaymentDue;

                            }
                        }

                        // When the Dalvotor custom development is active with a condition type
                        // other than KingDefault, its calculated due date replaces the result
                        // above.
                        if (SELVINIALicense.Instance.EnterpriseLicense == true && CustomDevSingleton.Instance.IsDalvotorCustomDevActive() == true && CustomPaymentConditionType != PaymentConditionDalvotor.DalvotorPaymentConditionType.KingDefault)
                        {
                            InvoiceDueDate = PaymentConditionDalvotor.CalculateDueDate(InvoiceDate, CustomPaymentConditionType);
                        }

                    }
                    // Example: with today in March, an invoice dated in the previous year sets the
                    // flag, and so does one dated in May, more than a month ahead. A date in late
                    // March or early April of this year clears it.
                    if ((_InvoiceDate > System.DateTime.Now.AddMonths(1) || _InvoiceDate.Year != System.DateTime.Now.Year) && string.IsNullOrWhiteSpace(Convert.ToString(_InvoiceDate)) == false)
                    {
                        isInvoiceDateNotThisYear = true;
                    }
                    else
                    {
                        isInvoiceDateNotThisYear = false;
                    }
                    // Runs whenever checks are on, not only while the user edits, so assigning a
                    // date with checks on also queries for duplicates.
                    if (!string.IsNullOrWhiteSpace(InvoiceDate.ToString()) && !string.IsNullOrWhiteSpace(CreditorNumber) && !string.IsNullOrWhiteSpace(ExternalInvoiceID))
                    {
                        isInvoiceAlreadyUsed = KingDatabase.CheckInvoiceDouble(InvoiceDate.ToString(), ExternalInvoiceID, CreditorNumber, this.CheckForCreditBoeking());
                    }
                    // Assigning ItemNumber to itself re-runs its duplicate check, which depends on
                    // InvoiceDate.
                    if (!string.IsNullOrWhiteSpace(InvoiceDate.ToString()))
                    {
                        ItemNumber = ItemNumber;
                    }
                }
                if (!DoNotPerformKingChecks)
                {
                    IsDateValid("InvoiceDate", value, SkipInvoice, null);
                }
                OnPropertyChanged("InvoiceDate");
            }
        }
        /// <summary>
        /// The validator receives the invoice date as text as its extra argument, where the other
        /// date checks pass null.
        /// </summary>
        public DateTime InvoiceDueDate
        {
            get { return _InvoiceDueDate; }
            set
            {
                _InvoiceDueDate = value;
                if (!DoNotPerformKingChecks)
                {
                    IsDateValid("InvoiceDueDate", value, SkipInvoice, InvoiceDate.ToString());
                }
                OnPropertyChanged("InvoiceDueDate");
            }
        }
        public string InvoiceDescription
        {
            get { return _InvoiceDescription; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _InvoiceDescription = value.Trim();
                }
                else
                {
                    _InvoiceDescription = value;
                }


                // When the journal row template uses <boekstukomschrijving>, an edited invoice
                // description is copied into JournalRowDescription as it stands, not merged into
                // the template.
                if (DoNotPerformKingChecks == false && UserIsEditing==true)
                {
                    string journalrowdescconfig = KingConfigSingleton.Instance.CustomJournalRowDescription;

                    if (!String.IsNullOrWhiteSpace(journalrowdescconfig) && journalrowdescconfig!=" " && journalrowdescconfig.Contains("<boekstukomschrijving>"))
                    {
                        JournalRowDescription = InvoiceDescription;
                    }
                }
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("InvoiceDescription", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("InvoiceDescription");
            }
        }
        public Nullable<decimal> InvoiceTotal
        {
            get { return _InvoiceTotal; }
            set
            {
                // Example: 10.125 is stored as 10.13 and -10.125 as -10.13.
                if (value != null)
                {
                    value = Decimal.Round(value.GetValueOrDefault(), 2, MidpointRounding.AwayFromZero);
                }
                _InvoiceTotal = value;
                // Unlike the other money fields, this validation runs even while
                // DoNotPerformKingChecks is true, so loaded invoices validate their total too.
                IsDecimalValid("InvoiceTotal", value, SkipInvoice, SplitRows);
                OnPropertyChanged("InvoiceTotal");
                // The VAT total is recomputed from the stored tariff after the notification, and
                // only while checks are on and the user edits.
                if (DoNotPerformKingChecks == false && UserIsEditing == true)
                {
                    InvoiceVATTotal = CalculateNewLineVATTotal(InvoiceVATTarriff, InvoiceTotal);
                }
            }
        }
        /// <summary>
        /// Non-nullable form for sorting; a null total sorts as 0.
        /// </summary>
        public decimal InvoiceTotalForSorting
        {
            get
            {
                try
                {
                    return InvoiceTotal ?? 0;
                }
                catch (Exception)
                {
                    return new decimal();
                }
            }
        }
        public Nullable<decimal> InvoiceVATTarriff
        {
            get { return _InvoiceVATTarriff; }
            set
            {
                if (value != null)
                {
                    value = Decimal.Round(value.GetValueOrDefault(), 2, MidpointRounding.AwayFromZero);
                }
                _InvoiceVATTarriff = value;
                if (!DoNotPerformKingChecks)
                {
                    IsDecimalValid("InvoiceVATTarriff", value, SkipInvoice, SplitRows);
                }
                OnPropertyChanged("InvoiceVATTarriff");
                // Recomputes the VAT total whenever the user edits, even while
                // DoNotPerformKingChecks is true. KingVATCode also reaches this setter through its
                // tariff lookup.
                if (UserIsEditing == true)
                {
                    InvoiceVATTotal = CalculateNewLineVATTotal(InvoiceVATTarriff, InvoiceTotal);
                }
            }
        }
        /// <summary>
        /// No further cascade. The rounding gives the same two decimals as
        /// CalculateNewLineVATTotal.
        /// </summary>
        public Nullable<decimal> InvoiceVATTotal
        {
            get { return _InvoiceVATTotal; }
            set
            {
                if (value != null)
                {
                    value = Decimal.Round(value.GetValueOrDefault(), 2, MidpointRounding.AwayFromZero);
                }
                _InvoiceVATTotal = value;
                if (!DoNotPerformKingChecks)
                {
                    IsDecimalValid("InvoiceVATTotal", value, SkipInvoice, SplitRows);
                }
                OnPropertyChanged("InvoiceVATTotal");
            }
        }
        public string JournalRowDescription
        {
            get { return _JournalRowDescription; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _JournalRowDescription = value.Trim();
                }
                else
                {
                    _JournalRowDescription = value;
                }
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("JournalRowDescription", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("JournalRowDescription");
            }
        }
        /// <summary>
        /// Item numbers are checked only for imports that take a manual item number. Purchase
        /// imports (ImportInvoice, GMBSkipBarcode) with ManualItemNumber check against
        /// KingDagboekCode. Sales imports (ImportSalesInvoice, GMB) with
        /// ManualItemNumberSalesInvoices check against KingDagboekCodeVerkoopfacturen. Other
        /// imports only store and notify, with no validation.
        /// </summary>
        public string ItemNumber
        {
            get { return _ItemNumber; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _ItemNumber = value.Trim();
                }
                else
                {
                    _ItemNumber = value;
                }
                if ((ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMBSkipBarcode) && KingConfigSingleton.Instance.ManualItemNumber == true)
                {
                    // A blank item number skips the lookup. Setting isItemNumberAlreadyUsed
                    // assigns ItemNumber again with UserIsEditing off, which ends the chain after
                    // one lookup.
                    if (!DoNotPerformKingChecks && UserIsEditing == true && !String.IsNullOrWhiteSpace(ItemNumber))
                    {
                        isItemNumberAlreadyUsed = KingDatabase.CheckItemNumberDouble(InvoiceDate, ItemNumber, KingConfigSingleton.Instance.KingDagboekCode);
                    }
                    if (!DoNotPerformKingChecks)
                    {
                        IsNameValid("ItemNumber", value, SkipInvoice, SplitRows, null);
                    }
                    OnPropertyChanged("ItemNumber");
                }
                else if ((ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMB) && KingConfigSingleton.Instance.ManualItemNumberSalesInvoices == true)
                {
                    if (!DoNotPerformKingChecks && UserIsEditing == true && !String.IsNullOrWhiteSpace(ItemNumber))
                    {
                        isItemNumberAlreadyUsed = KingDatabase.CheckItemNumberDouble(InvoiceDate, ItemNumber, KingConfigSingleton.Instance.KingDagboekCodeVerkoopfacturen);
                    }
                    if (!DoNotPerformKingChecks)
                    {
                        IsNameValid("ItemNumber", value, SkipInvoice, SplitRows, null);
                    }
                    OnPropertyChanged("ItemNumber");
                }
                else
                {
                    OnPropertyChanged("ItemNumber");
                }
            }
        }
        public Nullable<long> KingConfigID
        {
            get { return _KingConfigID; }
            set
            {
                _KingConfigID = value;
                OnPropertyChanged("KingConfigID");
            }
        }
        /// <summary>
        /// The VAT code is stored untrimmed. It is validated and notified first, and only after
        /// that is its percentage looked up.
        /// </summary>
        public string KingVATCode
        {
            get { return _KingVATCode; }
            set
            {
                _KingVATCode = value;


                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("KingVATCode", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("KingVATCode");
                if (DoNotPerformKingChecks == false)
                {
                    // The tariff setter rounds the percentage and, while the user edits,
                    // recomputes InvoiceVATTotal from it, so one code change can update two more
                    // fields.
                    InvoiceVATTarriff = KingDatabase.GetPercentage(_KingVATCode);
                }
            }
        }
        /// <summary>
        /// Not trimmed. The validation uses the configured matching ledger as its extra argument
        /// when a journal row reference exists, with the sales or purchase setting chosen by import
        /// type, and null otherwise. AreFieldsValid uses the same rule.
        /// </summary>
        public string LedgerNumber
        {
            get { return _LedgerNumber; }
            set
            {
                _LedgerNumber = value;
                if (!DoNotPerformKingChecks)
                {
                    if (string.IsNullOrWhiteSpace(JournalrowReferenceNumber) == false)
                    {
                        if (ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMB)
                        {
                            IsNameValid("LedgerNumber", LedgerNumber, SkipInvoice, SplitRows, KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice);
                        }
                        else
                        {
                            IsNameValid("LedgerNumber", LedgerNumber, SkipInvoice, SplitRows, KingConfigSingleton.Instance.LedgerMatchingLedgernumber);
                        }
                    }
                    else
                    {
                        IsNameValid("LedgerNumber", value, SkipInvoice, SplitRows, null);
                    }
                }
                OnPropertyChanged("LedgerNumber");
            }
        }
        public string PaymentDescription
        {
            get { return _PaymentDescription; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _PaymentDescription = value.Trim();
                }
                else
                {
                    _PaymentDescription = value;
                }
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("PaymentDescription", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("PaymentDescription");
            }
        }
        public string PDFLocation
        {
            get { return _PDFLocation; }
            set
            {
                _PDFLocation = value;
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("PDFLocation", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("PDFLocation");
            }
        }
        /// <summary>
        /// Validation here depends on UserIsEditing rather than DoNotPerformKingChecks, so the
        /// currency set in the CreditorNumber cascade is checked even though checks are off at that
        /// point.
        /// </summary>
        public string CurrencyCode
        {
            get { return _CurrencyCode; }
            set
            {
                _CurrencyCode = value;
                if (UserIsEditing == true)
                {
                    IsNameValid("CurrencyCode", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("CurrencyCode");
            }
        }
        /// <summary>
        /// Skipping changes every validator's input, so with checks on all fields are revalidated
        /// and their notifications raised again.
        /// </summary>
        public bool SkipInvoice
        {
            get { return _SkipInvoice; }
            set
            {
                _SkipInvoice = value;
                OnPropertyChanged("SkipInvoice");
                if (!DoNotPerformKingChecks)
                {
                    // Revalidation comes before the notifications, so anything reacting to them
                    // sees the new validation state.
                    AreFieldsValid();
                    // UserIsEditing is saved here and restored afterwards.
                    bool _UserIsEditingwasalreadytrue = UserIsEditing;
                    UserIsEditing = false;
                    OnPropertyChanged("CreditorNumber");
                    OnPropertyChanged("CustomerName");
                    OnPropertyChanged("ExternalInvoiceID");
                    OnPropertyChanged("InvoiceDate");
                    OnPropertyChanged("InvoiceBookingDate");
                    OnPropertyChanged("InvoiceCostBookingDate");
                    OnPropertyChanged("InvoiceDueDate");
                    OnPropertyChanged("InvoiceDescription");
                    OnPropertyChanged("InvoiceTotal");
                    OnPropertyChanged("InvoiceVATTarriff");
                    OnPropertyChanged("InvoiceVATTotal");
                    OnPropertyChanged("JournalRowDescription");
                    OnPropertyChanged("ItemNumber");
                    OnPropertyChanged("KingVATCode");
                    OnPropertyChanged("LedgerNumber");
                    OnPropertyChanged("PaymentDescription");
                    OnPropertyChanged("VATNumber");
                    OnPropertyChanged("isInvoiceAlreadyUsed");
                    OnPropertyChanged("CurrencyCode");
                    UserIsEditing = _UserIsEditingwasalreadytrue;

                }
            }
        }
        public bool SplitRows
        {
            get { return _SplitRows; }
            set
            {
                _SplitRows = value;
                OnPropertyChanged("SplitRows");
                // AreFieldsValid returns early while checks are off. Only SplitRows and
                // KingVATCode are announced again here, not the full list that SkipInvoice raises.
                AreFieldsValid();
                OnPropertyChanged("KingVATCode");
            }
        }
        public bool UseMiscCreditor
        {
            get { return _UseMiscCreditor; }
            set
            {
                _UseMiscCreditor = value;
                OnPropertyChanged("UseMiscCreditor");
            }
        }
        public bool BlockInKing
        {
            get { return _BlockInKing; }
            set
            {
                _BlockInKing = value;
                OnPropertyChanged("BlockInKing");
            }
        }
        public string BlockInKingComments
        {
            get { return _BlockInKingComments; }
            set
            {
                _BlockInKingComments = value;
                OnPropertyChanged("BlockInKingComments");
            }
        }
        /// <summary>
        /// MatchNumberType decides how a creditor is found from this field: the Btw, Kvk or IBAN
        /// match type. Matching runs only while checks are on and the user edits a non-blank value.
        /// </summary>
        public string VATNumber
        {
            get { return _VATNumber; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    _VATNumber = value.Trim();
                }
                else
                {
                    _VATNumber = value;
                }
                if (!DoNotPerformKingChecks)
                {
                    if (UserIsEditing == true)
                    {
                        // Btw lookups strip dots, hyphens, underscores and spaces and upper-case
                        // only the letter b, so "NL12.34-56 b01" is looked up as "NL123456B01".
                        // Kvk and IBAN lookups use the trimmed value unchanged. Whatever the
                        // lookup returns, even null or empty, is assigned through the
                        // CreditorNumber setter and its full cascade.
                        if (!String.IsNullOrWhiteSpace(VATNumber) && MatchNumberType == Convert.ToInt32(Enums.MatchNumberType.Btw))
                        {
                            CreditorNumber = KingDatabase.CheckVATNumberExists(_VATNumber.Replace(".", "").Replace("-", "").Replace("_", "").Replace(" ", "").Replace("b", "B"));
                        }

                        if (!String.IsNullOrWhiteSpace(VATNumber) && MatchNumberType == Convert.ToInt32(Enums.MatchNumberType.Kvk))
                        {
                            CreditorNumber = KingDatabase.GetCreditorBasedOnKvkNumber(_VATNumber);
                        }

                        if (!String.IsNullOrWhiteSpace(VATNumber) && MatchNumberType == Convert.ToInt32(Enums.MatchNumberType.IBAN))
                        {
                            CreditorNumber = KingDatabase.FindCreditorBasedOnIBAN(_VATNumber);
                        }
                    }
                }
                if (!DoNotPerformKingChecks)
                {
                    IsNameValid("VATNumber", value, SkipInvoice, SplitRows, null);
                }
                OnPropertyChanged("VATNumber");

            }
        }
        /// <summary>
        /// The four user IDs are plain notifying properties; SaveInvoice and UpdateInvoice persist
        /// all of them.
        /// </summary>
        public Nullable<long> ImportUserID
        {
            get { return _importUserID; }
            set
            {
                _importUserID = value;
                OnPropertyChanged("ImportUserID");
            }
        }
        public Nullable<long> EditUserID
        {
            get { return _editUserID; }
            set
            {
                _editUserID = value;
                OnPropertyChanged("EditUserID");
            }
        }
        public Nullable<long> ApproveUserID
        {
            get { return _approveUserID; }
            set
            {
                _approveUserID = value;
                OnPropertyChanged("ApproveUserID");
            }
        }
        public Nullable<long> ExportUserID
        {
            get { return _exportUserID; }
            set
            {
                _exportUserID = value;
                OnPropertyChanged("ExportUserID");
            }
        }
        /// <summary>
        /// In-use marker, paired with isUsedByID. UpdateInvoice persists both and
        /// UpdateInvoiceInUseStatus writes them directly; SaveInvoice writes neither.
        /// </summary>
        public bool isUsed
        {
            get { return _isUsed; }
            set
            {
                _isUsed = value;
                OnPropertyChanged("isUsed");
            }
        }
        public Nullable<long> isUsedByID
        {
            get { return _isUsedByID; }
            set
            {
                _isUsedByID = value;
                OnPropertyChanged("isUsedByID");
            }
        }
        public bool isApproved
        {
            get { return _isApproved; }
            set
            {
                _isApproved = value;
                OnPropertyChanged("isApproved");
            }
        }
        public string CustomXMLLocation
        {
            get { return _customXMLLocation; }
            set
            {
                _customXMLLocation = value;
                OnPropertyChanged("CustomXMLLocation");
            }
        }
        public string InvoiceType
        {
            get { return _invoiceType; }
            set
            {
                _invoiceType = value;
                OnPropertyChanged("InvoiceType");
            }
        }
        public string DAingelezen
        {
            get { return _DAingelezen; }
            set
            {
                _DAingelezen = value;
                OnPropertyChanged("DAingelezen");
            }
        }
        public string DAExternID
        {
            get { return _DAExternID; }
            set
            {
                _DAExternID = value;
                OnPropertyChanged("DAExternID");
            }
        }
        public string FAingelezen
        {
            get { return _FAingelezen; }
            set
            {
                _FAingelezen = value;
                OnPropertyChanged("FAingelezen");
            }
        }
        public bool ConfirmedBlockedInKing
        {
            get { return _ConfirmedBlockedInKing; }
            set
            {
                _ConfirmedBlockedInKing = value;
                OnPropertyChanged("ConfirmedBlockedInKing");
            }
        }
        public bool UploadedToPortal
        {
            get { return _UploadedToPortal; }
            set
            {
                _UploadedToPortal = value;
                OnPropertyChanged("UploadedToPortal");
            }
        }
        public string KingPDFLocation
        {
            get { return _KingPDFLocation; }
            set
            {
                _KingPDFLocation = value;
                OnPropertyChanged("KingPDFLocation");
            }
        }
        /// <summary>
        /// Compared as an int against the Enums.MatchNumberType values in the VATNumber setter.
        /// Changing it does not re-run the match for the current VATNumber.
        /// </summary>
        public int MatchNumberType
        {
            get { return _MatchNumberType; }
            set
            {
                _MatchNumberType = value;
                OnPropertyChanged("MatchNumberType");
            }
        }
        public Int64 ApproveInvoiceID
        {
            get { return _ApproveInvoiceID; }
            set
            {
                _ApproveInvoiceID = value;
                OnPropertyChanged("ApproveInvoiceID");
            }
        }
        /// <summary>
        /// The invoice portal's GUID of this invoice, which all its approval rows share once it is
        /// synced with the portal. Read from those rows; null while none of them has one.
        /// </summary>
        public string ApproveInvoiceGUID
        {
            // Each read queries WorkflowApproveInvoiceDAL again; nothing is cached, so binding to
            // this property costs one database call per read.
            get { return WorkflowApproveInvoiceDAL.GetApproveInvoicesByInvoiceID(ID, false, false, 0, false).Select(x => x.ApproveInvoiceGUID).FirstOrDefault(guid => !string.IsNullOrWhiteSpace(guid)); }
        }
        public string OriginalApprovalStatus
        {
            get { return _OriginalApprovalStatus; }
            set
            {
                _OriginalApprovalStatus = value;
                OnPropertyChanged("OriginalApprovalStatus");
            }
        }
        public string ApprovalStatus
        {
            get { return _ApprovalStatus; }
            set
            {
                _ApprovalStatus = value;
                OnPropertyChanged("ApprovalStatus");
            }
        }
        public DateTime ApproveBeforeDate
        {
            get { return _approvebeforedate; }
            set
            {
                _approvebeforedate = value;
                OnPropertyChanged("ApproveBeforeDate");
            }
        }
        public string KingAdministratieCode
        {
            get { return _KingAdministratieCode; }
            set
            {
                _KingAdministratieCode = value;
                OnPropertyChanged("KingAdministratieCode");
            }
        }

        public bool SendToKing
        {
            get { return _SendToKing; }
            set
            {
                _SendToKing = value;
                OnPropertyChanged("SendToKing");
            }
        }

        public bool isReadyForExport
        {
            get { return _isReadyForExport; }
            set
            {
                _isReadyForExport = value;
                OnPropertyChanged("isReadyForExport");
            }
        }

        /// <summary>
        /// Master switch for lookups, cascades and most validation in the setters. The loaders set
        /// it to true, and it stays true on the loaded objects until a caller clears it.
        /// </summary>
        public bool DoNotPerformKingChecks
        {
            get { return _donotperformkingchecks; }
            set
            {
                _donotperformkingchecks = value;
                OnPropertyChanged("DoNotPerformKingChecks");
            }
        }

        public string GeneratedExternalID
        {
            get
            {
                return _GeneratedExternalID;
            }
            set
            {
                _GeneratedExternalID = value;
                OnPropertyChanged("GeneratedExternalID");
            }
        }
        public List<FoundInvoiceVATRow> FoundInvoiceVATRows { get; set; }

        /// <summary>
        /// Not trimmed. When the user edits the reference with checks on, the value is also written
        /// to CurrentInvoiceSingleton and the ledger is updated.
        /// </summary>
        public string JournalrowReferenceNumber
        {
            get { return _JournalrowReferenceNumber; }
            set
            {
                _JournalrowReferenceNumber = value;
                if (DoNotPerformKingChecks == false)
                {
                    if (UserIsEditing == true)
                    {
                        CurrentInvoiceSingleton.Instance.JournalrowReferenceNumber = value;
                        string ledgerNumberInConfig="";
                        if (ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMB)
                        {
                            ledgerNumberInConfig = KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice;
                        }
                        else
                        {
                            ledgerNumberInConfig = KingConfigSingleton.Instance.LedgerMatchingLedgernumber;
                        }
                        if(!string.IsNullOrWhiteSpace(value)  && !string.IsNullOrWhiteSpace(ledgerNumberInConfig))
                        {
                            // A non-blank reference with a configured matching ledger switches the
                            // ledger to that configured one.
                            LedgerNumber = ledgerNumberInConfig;
                        }
                        else
                        {
                            // Otherwise the ledger is assigned to itself so its setter revalidates
                            // it under the rule for the new reference state.
                            LedgerNumber = LedgerNumber;
                        }
                    }
                }
                OnPropertyChanged("JournalrowReferenceNumber");
            }
        }

        public bool NotSureAboutVATCode
        {
            get { return _NotSureAboutVATCode; }
            set
            {
                _NotSureAboutVATCode = value;
                OnPropertyChanged("NotSureAboutVATCode");
            }
        }


        /// <summary>
        /// PAYMENT DISCOUNTS PROPERTIES
        /// </summary>
        public bool PaymentDiscountSetupForThisCreditor
        {
            get { return _PaymentDiscountSetupForThisCreditor; }
            set
            {
                // Turning this on turns credit reduction off, and the credit reduction setter does
                // the reverse. Because the other flag is only set to false, neither call recurses
                // further.
                _PaymentDiscountSetupForThisCreditor = value;
                if (value == true)
                {
                    PaymentCreditReductionSetupForThisCreditor = false;
                }
                OnPropertyChanged("PaymentDiscountSetupForThisCreditor");
            }
        }

        public string PaymentDiscountLedgerNumber
        {
            get { return _PaymentDiscountLedgerNumber; }
            set
            {
                _PaymentDiscountLedgerNumber = value;

                OnPropertyChanged("PaymentDiscountLedgerNumber");
            }
        }


        public string PaymentDiscountLedgerName
        {
            get { return _PaymentDiscountLedgerName; }
            set
            {
                _PaymentDiscountLedgerName = value;

                OnPropertyChanged("PaymentDiscountLedgerName");
            }
        }

        public decimal PaymentDiscountPercentage
        {
            get { return _PaymentDiscountPercentage; }
            set
            {
                _PaymentDiscountPercentage = value;
                OnPropertyChanged("PaymentDiscountPercentage");

            }
        }

        /// <summary>
        /// Applying a discount can only move the due date earlier. With the special date on day 10
        /// and the due date on day 30, the due date becomes day 10; a due date already before day
        /// 10 stays. Clearing the flag does not restore the earlier date. The condition is read
        /// from KingDatabase again on each call.
        /// </summary>
        public bool PaymentDiscountApplied
        {
            get { return _PaymentDiscountApplied; }
            set
            {
                _PaymentDiscountApplied = value;
                if (DoNotPerformKingChecks == false && KingConfigSingleton.Instance.ProcessPaymentDiscounts == true && value == true)
                {
                    DateTime PaymentDueDate = KingDatabase.GetCreditorPaymentCondition(CreditorNumber, _InvoiceDate).SpecialPaymentDue;
                    if (InvoiceDueDate >= PaymentDueDate)
                    {
                        InvoiceDueDate = PaymentDueDate;
                    }
                }
                OnPropertyChanged("PaymentDiscountApplied");
            }
        }

        /// <summary>
        /// Repeats the pull-forward whenever this date changes while a discount is applied, for
        /// example from CheckPaymentCondition or the InvoiceDate setter. The comparison uses the
        /// special date from the database, not the value just stored.
        /// </summary>
        public DateTime PaymentDiscountDueDate
        {
            get { return _PaymentDiscountDueDate; }
            set
            {
                _PaymentDiscountDueDate = value;
                if (DoNotPerformKingChecks == false && KingConfigSingleton.Instance.ProcessPaymentDiscounts == true && PaymentDiscountApplied == true)
                {
                    DateTime PaymentDueDate = KingDatabase.GetCreditorPaymentCondition(CreditorNumber, _InvoiceDate).SpecialPaymentDue;
                    if (InvoiceDueDate >= PaymentDueDate)
                    {
                        InvoiceDueDate = PaymentDueDate;
                    }
                }
                OnPropertyChanged("PaymentDiscountDueDate");

            }
        }

        /// <summary>
        /// PAYMENT CREDIT REDUCTION PROPERTIES
        /// </summary>
        public bool PaymentCreditReductionSetupForThisCreditor
        {
            get { return _PaymentCreditReductionSetupForThisCreditor; }
            set
            {
                // Turning credit reduction on clears PaymentDiscountSetupForThisCreditor, so
                // CheckPaymentCondition ends with at most one of the two marked as set up.
                _PaymentCreditReductionSetupForThisCreditor = value;
                if (value == true)
                {
                    PaymentDiscountSetupForThisCreditor = false;
                }
                OnPropertyChanged("PaymentCreditReductionSetupForThisCreditor");
            }
        }

        /// <summary>
        /// The counterpart of PaymentDiscountApplied: an applied credit reduction can only push the
        /// due date later, up to the special date. With the special date on day 30 and the due date
        /// on day 14, the due date becomes day 30; a due date after day 30 stays.
        /// </summary>
        public bool PaymentCreditReductionApplied
        {
            get { return _PaymentCreditReductionApplied; }
            set
            {
                _PaymentCreditReductionApplied = value;
                if (DoNotPerformKingChecks == false && KingConfigSingleton.Instance.ProcessPaymentDiscounts == true && value == true)
                {
                    DateTime PaymentDueDate = KingDatabase.GetCreditorPaymentCondition(CreditorNumber, _InvoiceDate).SpecialPaymentDue;
                    if (InvoiceDueDate <= PaymentDueDate)
                    {
                        InvoiceDueDate = PaymentDueDate;
                    }
                }
                OnPropertyChanged("PaymentCreditReductionApplied");
            }
        }

        /// <summary>
        /// Reads and writes _PaymentCreditReductionNotAppliedDueDate. As with
        /// PaymentDiscountDueDate, a change while the reduction is applied repeats the push-back
        /// using the special date read from the database.
        /// </summary>
        public DateTime PaymentCreditReductionDueDate
        {
            get { return _PaymentCreditReductionNotAppliedDueDate; }
            set
            {
                _PaymentCreditReductionNotAppliedDueDate = value;
                if (DoNotPerformKingChecks == false && KingConfigSingleton.Instance.ProcessPaymentDiscounts == true && PaymentCreditReductionApplied == true)
                {
                    DateTime PaymentDueDate = KingDatabase.GetCreditorPaymentCondition(CreditorNumber, _InvoiceDate).SpecialPaymentDue;
                    if (InvoiceDueDate <= PaymentDueDate)
                    {
                        InvoiceDueDate = PaymentDueDate;
                    }
                }
                OnPropertyChanged("PaymentCreditReductionDueDate");

            }
        }

        public string PaymentCreditReductionLedgerNumber
        {
            get { return _PaymentCreditReductionLedgerNumber; }
            set
            {
                _PaymentCreditReductionLedgerNumber = value;

                OnPropertyChanged("PaymentCreditReductionLedgerNumber");
            }
        }


        public string PaymentCreditReductionLedgerName
        {
            get { return _PaymentCreditReductionLedgerName; }
            set
            {
                _PaymentCreditReductionLedgerName = value;

                OnPropertyChanged("PaymentCreditReductionLedgerName");
            }
        }

        public decimal PaymentCreditReductionPercentage
        {
            get { return _PaymentCreditReductionPercentage; }
            set
            {
                _PaymentCreditReductionPercentage = value;
                OnPropertyChanged("PaymentCreditReductionPercentage");

            }
        }
        /// <summary>
        /// Set by CheckGAAccountForCreditor; GAccountApplied is not touched by that method.
        /// </summary>
        public bool GAccountSetupForThisCreditor
        {
            get { return _GAccountSetupForThisCreditor; }
            set
            {
                _GAccountSetupForThisCreditor = value;
                OnPropertyChanged("GAccountSetupForThisCreditor");
            }
        }
        public decimal GAccountPercentage
        {
            get { return _GAccountPercentage; }
            set
            {
                _GAccountPercentage = value;
                OnPropertyChanged("GAccountPercentage");

            }
        }
        public bool GAccountApplied
        {
            get { return _GAccountApplied; }
            set
            {
                _GAccountApplied = value;
                OnPropertyChanged("GAccountApplied");
            }
        }
        public string GAccountCreditorNumber
        {
            get { return _GAccountCreditorNumber; }
            set
            {
                _GAccountCreditorNumber = value;

                OnPropertyChanged("GAccountCreditorNumber");
            }
        }
        /// <summary>
        /// Copied into CurrentInvoiceSingleton only while the user edits, so loading a stored value
        /// leaves the shared instance alone.
        /// </summary>
        public bool WarehouseReceiptMatched
        {
            get { return _WarehouseReceiptMatched; }
            set
            {
                _WarehouseReceiptMatched = value;
                if (UserIsEditing == true)
                {
                    CurrentInvoiceSingleton.Instance.WarehouseReceiptMatched = value;
                }
                OnPropertyChanged("WarehouseReceiptMatched");
            }
        }
        public string TemporaryPDFLocation
        {
            get { return _TemporaryPDFLocation; }
            set
            {
                _TemporaryPDFLocation = value;
                OnPropertyChanged("TemporaryPDFLocation");
            }
        }
        public string ProcessorQuestion
        {
            get { return _ProcessorQuestion; }
            set
            {
                _ProcessorQuestion = value;
                OnPropertyChanged("ProcessorQuestion");
            }
        }
        public string UBLLocation
        {
            get { return _UBLLocation; }
            set
            {
                _UBLLocation = value;
                OnPropertyChanged("UBLLocation");
            }
        }
        public string ExcelLocation
        {
            get { return _ExcelLocation; }
            set
            {
                _ExcelLocation = value;
                OnPropertyChanged("ExcelLocation");
            }
        }

        public bool DirectDebitInvoice
        {
            get { return _DirectDebitInvoice; }
            set
            {
                _DirectDebitInvoice = value;
                OnPropertyChanged("DirectDebitInvoice");
            }
        }

        /// <summary>
        /// Switching back to KingDefault assigns InvoiceDate to itself, so the InvoiceDate setter
        /// recomputes the due date from the creditor's payment condition; any other type calculates
        /// the due date directly. Both paths need checks on, user editing, an invoice date other
        /// than MinValue, the enterprise license and the active Dalvotor custom development.
        /// </summary>
        public PaymentConditionDalvotor.DalvotorPaymentConditionType CustomPaymentConditionType
        {
            get { return _CustomPaymentConditionType; }
            set
            {
                _CustomPaymentConditionType = value;
                if (DoNotPerformKingChecks == false)
                {
                    if (SELVINIALicense.Instance.EnterpriseLicense == true && CustomDevSingleton.Instance.IsDalvotorCustomDevActive() == true)
                    {
                        if (InvoiceDate != DateTime.MinValue && UserIsEditing == true && CustomPaymentConditionType == PaymentConditionDalvotor.DalvotorPaymentConditionType.KingDefault)
                        {
                            InvoiceDate = InvoiceDate;
                        }
                        else if (InvoiceDate != DateTime.MinValue && UserIsEditing == true && CustomPaymentConditionType != PaymentConditionDalvotor.DalvotorPaymentConditionType.KingDefault)
                        {
                            InvoiceDueDate = PaymentConditionDalvotor.CalculateDueDate(InvoiceDate, CustomPaymentConditionType);
                        }
                    }
                }
                OnPropertyChanged("CustomPaymentConditionType");
            }
        }
        public FullyObservableCollection<SplitInvoiceRow> SplitCollection
        {
            get { return _splitcollection; }
            set
            {
                _splitcollection = value;
                OnPropertyChanged("SplitCollection");
            }
        }
        /// <summary>
        /// Approver fields are plain auto-properties without notifications. UpdateInvoice sets
        /// ApproverEdited from TrackChangesByApprover, and the loaders here do not fill any of
        /// them.
        /// </summary>
        public bool ContainsApproverComments
        {
            get;
            set;
        }
        public bool ApproverEdited
        {
            get;
            set;
        }
        public Int64 EditedByApproverID
        {
            get;
            set;
        }
        public string EditedFields
        {
            get;
            set;
        }
        public bool ShownApproverEditedNotification
        {
            get;
            set;
        }
        #endregion

        #region "Private Functions"
        #endregion
        #region "Functions"

        /// <summary>
        /// Static and shared by every invoice. When true, CalculateNewLineVATTotal treats totals as
        /// including VAT, and changing it affects all later recalculations in every instance.
        /// </summary>
        public static bool VATIncluded = true;

        /// <summary>
        /// Copies the given invoice, not this one, onto a new InvoiceDAL and passes it to
        /// InvoiceDAL.SaveInvoice, returning that call's result, or 0 for a null invoice. ID,
        /// isUsed and isUsedByID are not copied. Dates are stored as Convert.ToString text in the
        /// current culture, which the loaders parse back with Convert.ToDateTime.
        /// </summary>
        public Int64 SaveInvoice(Invoice newinvoice)
        {
            InvoiceDAL insertingInvoice = new InvoiceDAL();
            if (newinvoice != null)
            {
                insertingInvoice.FactuurStatus = (Enums.InvoiceStatus)newinvoice.FactuurStatus;
                // Each text field goes through Left with its own limit: 20 for the creditor and
                // ledger, 100 for names and IDs, 200 for descriptions, 30 for dates, 40 for the
                // VAT number, 8 for the VAT code and 3 for the currency. Locations, item number,
                // reference and comments are copied without Left.
                insertingInvoice.CreditorNumber = newinvoice.CreditorNumber.Left(20);
                insertingInvoice.CustomerName = newinvoice.CustomerName.Left(100);
                insertingInvoice.ExternalCustomerID = newinvoice.ExternalCustomerID.Left(100);
                insertingInvoice.ExternalInvoiceID = newinvoice.ExternalInvoiceID.Left(100);
                insertingInvoice.InvoiceBookingDate = Convert.ToString(newinvoice.InvoiceBookingDate).Left(30);
                insertingInvoice.InvoiceCostBookingDate = Convert.ToString(newinvoice.InvoiceCostBookingDate).Left(30);
                insertingInvoice.InvoiceDate = Convert.ToString(newinvoice.InvoiceDate).Left(30);
                insertingInvoice.InvoiceDescription = newinvoice.InvoiceDescription.Left(200);
                insertingInvoice.InvoiceDueDate = Convert.ToString(newinvoice.InvoiceDueDate).Left(30);
                insertingInvoice.InvoiceTotal = newinvoice.InvoiceTotal;
                insertingInvoice.InvoiceVATTarriff = newinvoice.InvoiceVATTarriff;
                insertingInvoice.InvoiceVATTotal = newinvoice.InvoiceVATTotal;
                insertingInvoice.JournalRowDescription = newinvoice.JournalRowDescription.Left(200);
                insertingInvoice.KingConfigID = newinvoice.KingConfigID;
                insertingInvoice.KingVATCode = newinvoice.KingVATCode.Left(8);
                insertingInvoice.LedgerNumber = newinvoice.LedgerNumber.Left(20);
                insertingInvoice.PaymentDescription = newinvoice.PaymentDescription.Left(200);
                insertingInvoice.PDFLocation = newinvoice.PDFLocation;
                insertingInvoice.SkipInvoice = newinvoice.SkipInvoice;
                insertingInvoice.UseMiscCreditor = newinvoice.UseMiscCreditor;
                insertingInvoice.VATNumber = newinvoice.VATNumber.Left(40);
                insertingInvoice.CurrencyCode = newinvoice.CurrencyCode.Left(3);
                insertingInvoice.ImportUserID = newinvoice.ImportUserID;
                insertingInvoice.EditUserID = newinvoice.EditUserID;
                insertingInvoice.ExportUserID = newinvoice.ExportUserID;
                insertingInvoice.ApproveUserID = newinvoice.ApproveUserID;
                insertingInvoice.isApproved = newinvoice.isApproved;
                insertingInvoice.CustomXMLLocation = newinvoice.CustomXMLLocation;
                insertingInvoice.InvoiceType = newinvoice.InvoiceType;
                insertingInvoice.DAIngelezen = newinvoice.DAingelezen;
                insertingInvoice.DAExternID = newinvoice.DAExternID;
                insertingInvoice.FAIngelezen = newinvoice.FAingelezen;
                insertingInvoice.KingPDFLocation = newinvoice.KingPDFLocation;
                insertingInvoice.BlockInKing = newinvoice.BlockInKing;
                insertingInvoice.BlockInKingComments = newinvoice.BlockInKingComments;
                insertingInvoice.MatchNumberType = newinvoice.MatchNumberType;
                insertingInvoice.ItemNumber = newinvoice.ItemNumber;
                insertingInvoice.JournalrowReferenceNumber = newinvoice.JournalrowReferenceNumber;
                insertingInvoice.NotSureAboutVATCode = newinvoice.NotSureAboutVATCode;
                insertingInvoice.TemporaryPDFLocation = newinvoice.TemporaryPDFLocation;
                insertingInvoice.ProcessorQuestion = newinvoice.ProcessorQuestion;
                insertingInvoice.UBLLocation = newinvoice.UBLLocation;
                insertingInvoice.ExcelLocation = newinvoice.ExcelLocation;
                insertingInvoice.DirectDebitInvoice = newinvoice.DirectDebitInvoice;
                insertingInvoice.WarehouseCreditorNumber = newinvoice.WarehouseCreditorNumber;
                insertingInvoice.CustomPaymentConditionType = (Int32)newinvoice.CustomPaymentConditionType;
                insertingInvoice.isReadyForExport = newinvoice.isReadyForExport;
                return InvoiceDAL.SaveInvoice(insertingInvoice);
            }
            return 0;
        }
        /// <summary>
        /// Copies the given invoice onto an InvoiceDAL with its ID and the in-use fields that
        /// SaveInvoice leaves out, then writes it back. The approver comparison runs before the
        /// write because it compares the new values with the row still stored. The same object is
        /// returned, possibly with ApproverEdited updated.
        /// </summary>
        public Invoice UpdateInvoice(Invoice updatedinvoice, bool UserEdited, bool SkipSavingLedgerNumber, bool TrackApproverChanges, Int64 EditedByApproverID)
        {
            InvoiceDAL changingInvoice = new InvoiceDAL();
            if (updatedinvoice != null)
            {
                changingInvoice.ID = updatedinvoice.ID;
                changingInvoice.FactuurStatus = (Enums.InvoiceStatus)updatedinvoice.FactuurStatus;
                changingInvoice.CreditorNumber = updatedinvoice.CreditorNumber.Left(20);
                changingInvoice.CustomerName = updatedinvoice.CustomerName.Left(100);
                changingInvoice.ExternalCustomerID = updatedinvoice.ExternalCustomerID.Left(100);
                changingInvoice.ExternalInvoiceID = updatedinvoice.ExternalInvoiceID.Left(100);
                changingInvoice.InvoiceBookingDate = Convert.ToString(updatedinvoice.InvoiceBookingDate).Left(30);
                changingInvoice.InvoiceCostBookingDate = Convert.ToString(updatedinvoice.InvoiceCostBookingDate).Left(30);
                changingInvoice.InvoiceDate = Convert.ToString(updatedinvoice.InvoiceDate).Left(30);
                changingInvoice.InvoiceDescription = updatedinvoice.InvoiceDescription.Left(200);
                changingInvoice.InvoiceDueDate = Convert.ToString(updatedinvoice.InvoiceDueDate).Left(30);
                changingInvoice.InvoiceTotal = updatedinvoice.InvoiceTotal;
                changingInvoice.InvoiceVATTarriff = updatedinvoice.InvoiceVATTarriff;
                changingInvoice.InvoiceVATTotal = updatedinvoice.InvoiceVATTotal;
                changingInvoice.JournalRowDescription = updatedinvoice.JournalRowDescription.Left(200);
                changingInvoice.KingConfigID = updatedinvoice.KingConfigID;
                changingInvoice.KingVATCode = updatedinvoice.KingVATCode.Left(8);
                changingInvoice.LedgerNumber = updatedinvoice.LedgerNumber.Left(20);
                changingInvoice.PaymentDescription = updatedinvoice.PaymentDescription.Left(200);
                changingInvoice.PDFLocation = updatedinvoice.PDFLocation;
                changingInvoice.SkipInvoice = updatedinvoice.SkipInvoice;
                changingInvoice.UseMiscCreditor = updatedinvoice.UseMiscCreditor;
                changingInvoice.VATNumber = updatedinvoice.VATNumber.Left(40);
                changingInvoice.CurrencyCode = updatedinvoice.CurrencyCode.Left(3);
                changingInvoice.ImportUserID = updatedinvoice.ImportUserID;
                changingInvoice.EditUserID = updatedinvoice.EditUserID;
                changingInvoice.ExportUserID = updatedinvoice.ExportUserID;
                changingInvoice.ApproveUserID = updatedinvoice.ApproveUserID;
                changingInvoice.isApproved = updatedinvoice.isApproved;
                changingInvoice.CustomXMLLocation = updatedinvoice.CustomXMLLocation;
                changingInvoice.InvoiceType = updatedinvoice.InvoiceType;
                changingInvoice.DAIngelezen = updatedinvoice.DAingelezen;
                changingInvoice.DAExternID = updatedinvoice.DAExternID;
                changingInvoice.FAIngelezen = updatedinvoice.FAingelezen;
                changingInvoice.KingPDFLocation = updatedinvoice.KingPDFLocation;
                changingInvoice.BlockInKing = updatedinvoice.BlockInKing;
                changingInvoice.BlockInKingComments = updatedinvoice.BlockInKingComments;
                changingInvoice.MatchNumberType = updatedinvoice.MatchNumberType;
                changingInvoice.isReadyForExport = updatedinvoice.isReadyForExport;
                changingInvoice.ItemNumber = updatedinvoice.ItemNumber;
                changingInvoice.JournalrowReferenceNumber = updatedinvoice.JournalrowReferenceNumber;
                changingInvoice.NotSureAboutVATCode = updatedinvoice.NotSureAboutVATCode;
                changingInvoice.TemporaryPDFLocation = updatedinvoice.TemporaryPDFLocation;
                changingInvoice.ProcessorQuestion = updatedinvoice.ProcessorQuestion;
                changingInvoice.UBLLocation = updatedinvoice.UBLLocation;
                changingInvoice.ExcelLocation = updatedinvoice.ExcelLocation;
                changingInvoice.DirectDebitInvoice = updatedinvoice.DirectDebitInvoice;
                changingInvoice.WarehouseCreditorNumber = updatedinvoice.WarehouseCreditorNumber;
                changingInvoice.CustomPaymentConditionType = (Int32)updatedinvoice.CustomPaymentConditionType;
                changingInvoice.isUsed = updatedinvoice.isUsed;
                changingInvoice.isUsedByID = updatedinvoice.isUsedByID;
                // Tracking needs both the flag and a non-zero approver ID. ApproverEdited is
                // assigned only here, so otherwise it keeps its previous value.
                if (TrackApproverChanges == true && EditedByApproverID != 0)
                {
                    updatedinvoice.ApproverEdited = this.TrackChangesByApprover(changingInvoice, EditedByApproverID);
                }
                // Invoices in the Valideren status take UpdateInvoiceValidation, which receives no
                // SkipSavingLedgerNumber argument.
                if (changingInvoice.FactuurStatus == Enums.InvoiceStatus.Valideren)
                {
                    InvoiceDAL.UpdateInvoiceValidation(changingInvoice, UserEdited);
                }
                else
                {
                    InvoiceDAL.UpdateInvoice(changingInvoice, UserEdited, SkipSavingLedgerNumber);
                }
            }
            return updatedinvoice;
        }

        public bool UpdateInvoiceStatus(Int64 InvoiceID, Int32 InvoiceStatus)
        {
            return InvoiceDAL.UpdateInvoiceStatus(InvoiceID, InvoiceStatus);
        }
        /// <summary>
        /// Returns an empty list when the query throws, after logging if enabled, because the
        /// assignment never completes.
        /// </summary>
        public List<Invoice> GetInvoicesByKingConfigID(int KingConfigID, string InvoiceType, string SELVINIAVersionType)
        {
            List<Invoice> returnlist = new List<Invoice>();
            try
            {
                // Object initializers assign in the order written, so UserIsEditing false and
                // DoNotPerformKingChecks true are set before any other value. The remaining
                // setters then only trim, round and notify, although InvoiceTotal still validates.
                // Convert.ToDateTime turns a null date string into DateTime.MinValue and parses
                // other text with the current culture. The loaded objects keep checks switched
                // off.
                returnlist = InvoiceDAL.GetInvoicesByKingConfigID(KingConfigID, InvoiceType, SELVINIAVersionType).Select(x => new Invoice()
                {
                    ID = x.ID,
                    UserIsEditing = false,
                    DoNotPerformKingChecks=true,
                    FactuurStatus = (Enums.InvoiceStatus)x.FactuurStatus,
                    CreditorNumber = x.CreditorNumber,
                    CustomerName = x.CustomerName,
                    ExternalCustomerID = x.ExternalCustomerID,
                    ExternalInvoiceID = x.ExternalInvoiceID,
                    InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                    InvoiceCostBookingDate = Convert.ToDateTime(x.InvoiceCostBookingDate),
                    InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                    InvoiceDescription = x.InvoiceDescription,
                    InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                    InvoiceTotal = x.InvoiceTotal,
                    InvoiceVATTarriff = x.InvoiceVATTarriff,
                    InvoiceVATTotal = x.InvoiceVATTotal,
                    JournalRowDescription = x.JournalRowDescription,
                    KingConfigID = x.KingConfigID,
                    KingVATCode = x.KingVATCode,
                    LedgerNumber = x.LedgerNumber,
                    PaymentDescription = x.PaymentDescription,
                    PDFLocation = x.PDFLocation,
                    SkipInvoice = x.SkipInvoice != null ? (Boolean)x.SkipInvoice : false,
                    UseMiscCreditor = x.UseMiscCreditor != null ? (Boolean)x.UseMiscCreditor : false,
                    VATNumber = x.VATNumber,
                    ImportUserID = x.ImportUserID,
                    EditUserID = x.EditUserID,
                    ApproveUserID = x.ApproveUserID,
                    isUsed = x.isUsed != null ? (Boolean)x.isUsed : false,
                    isUsedByID = x.isUsedByID,
                    isApproved = x.isApproved != null ? (Boolean)x.isApproved : false,
                    CustomXMLLocation = x.CustomXMLLocation,
                    InvoiceType = x.InvoiceType,
                    DAingelezen = x.DAIngelezen,
                    DAExternID = x.DAExternID,
                    FAingelezen = x.FAIngelezen,
                    KingPDFLocation = x.KingPDFLocation,
                    BlockInKing = x.BlockInKing != null ? (Boolean)x.BlockInKing : false,
                    BlockInKingComments = x.BlockInKingComments,
                    MatchNumberType = x.MatchNumberType,
                    isReadyForExport = x.isReadyForExport != null ? (Boolean)x.isReadyForExport : false,
                    ItemNumber = x.ItemNumber,
                    JournalrowReferenceNumber = x.JournalrowReferenceNumber,
                    CurrencyCode = x.CurrencyCode,
                    NotSureAboutVATCode = x.NotSureAboutVATCode != null ? (Boolean)x.NotSureAboutVATCode : false,
                    TemporaryPDFLocation = x.TemporaryPDFLocation,
                    ProcessorQuestion = x.ProcessorQuestion,
                    UBLLocation = x.UBLLocation,
                    ExcelLocation = x.ExcelLocation,
                    DirectDebitInvoice = x.DirectDebitInvoice != null ? (Boolean)x.DirectDebitInvoice : false,
                    WarehouseCreditorNumber = x.WarehouseCreditorNumber,
                    CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
                }).ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                {
                    _logger.Error("GetInvoicesByKingConfigID", ex);
                }
            }

            return returnlist;
        }

        /// <summary>
        /// Uses the same mapping for one row. The result depends on the case: the matching invoice
        /// when a row is found; null when the query returns no rows, because FirstOrDefault yields
        /// null; and the blank Invoice created below, with checks on, when an exception occurs.
        /// </summary>
        public Invoice GetInvoiceByID(Int64 InvoiceID)
        {
            Invoice invoice = new Invoice();
            try
            {
                invoice =
               InvoiceDAL.GetInvoiceByID(InvoiceID).Select(x => new Invoice()
               {
                   ID = x.ID,
                   UserIsEditing = false,
                   DoNotPerformKingChecks = true,
                   FactuurStatus = (Enums.InvoiceStatus)x.FactuurStatus,
                   CreditorNumber = x.CreditorNumber,
                   CustomerName = x.CustomerName,
                   ExternalCustomerID = x.ExternalCustomerID,
                   ExternalInvoiceID = x.ExternalInvoiceID,
                   InvoiceBookingDate = Convert.ToDateTime(x.InvoiceBookingDate),
                   InvoiceCostBookingDate = Convert.ToDateTime(x.InvoiceCostBookingDate),
                   InvoiceDate = Convert.ToDateTime(x.InvoiceDate),
                   InvoiceDescription = x.InvoiceDescription,
                   InvoiceDueDate = Convert.ToDateTime(x.InvoiceDueDate),
                   InvoiceTotal = x.InvoiceTotal,
                   InvoiceVATTarriff = x.InvoiceVATTarriff,
                   InvoiceVATTotal = x.InvoiceVATTotal,
                   JournalRowDescription = x.JournalRowDescription,
                   KingConfigID = x.KingConfigID,
                   KingVATCode = x.KingVATCode,
                   LedgerNumber = x.LedgerNumber,
                   PaymentDescription = x.PaymentDescription,
                   PDFLocation = x.PDFLocation,
                   SkipInvoice = x.SkipInvoice != null ? (Boolean)x.SkipInvoice : false,
                   UseMiscCreditor = x.UseMiscCreditor != null ? (Boolean)x.UseMiscCreditor : false,
                   VATNumber = x.VATNumber,
                   ImportUserID = x.ImportUserID,
                   EditUserID = x.EditUserID,
                   ApproveUserID = x.ApproveUserID,
                   isUsed = x.isUsed != null ? (Boolean)x.isUsed : false,
                   isUsedByID = x.isUsedByID,
                   isApproved = x.isApproved != null ? (Boolean)x.isApproved : false,
                   CustomXMLLocation = x.CustomXMLLocation,
                   InvoiceType = x.InvoiceType,
                   DAingelezen = x.DAIngelezen,
                   DAExternID = x.DAExternID,
                   FAingelezen = x.FAIngelezen,
                   KingPDFLocation = x.KingPDFLocation,
                   BlockInKing = x.BlockInKing != null ? (Boolean)x.BlockInKing : false,
                   BlockInKingComments = x.BlockInKingComments,
                   MatchNumberType = x.MatchNumberType,
                   isReadyForExport = x.isReadyForExport != null ? (Boolean)x.isReadyForExport : false,
                   ItemNumber = x.ItemNumber,
                   JournalrowReferenceNumber = x.JournalrowReferenceNumber,
                   CurrencyCode = x.CurrencyCode,
                   NotSureAboutVATCode = x.NotSureAboutVATCode != null ? (Boolean)x.NotSureAboutVATCode : false,
                   TemporaryPDFLocation = x.TemporaryPDFLocation,
                   ProcessorQuestion = x.ProcessorQuestion,
                   UBLLocation = x.UBLLocation,
                   ExcelLocation = x.ExcelLocation,
                   DirectDebitInvoice = x.DirectDebitInvoice != null ? (Boolean)x.DirectDebitInvoice : false,
                   WarehouseCreditorNumber = x.WarehouseCreditorNumber,
                   CustomPaymentConditionType = (PaymentConditionDalvotor.DalvotorPaymentConditionType)x.CustomPaymentConditionType
               }).FirstOrDefault();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                {
                    _logger.Error("GetInvoiceByID", ex);
                }
            }
            return invoice;
        }

        public int GetInvoiceStatusByID(Int64 InvoiceID)
        {
            return InvoiceDAL.GetInvoiceStatusByID(InvoiceID);
        }

        public List<ToProcessCount> GetInvoiceCountGroupedByTypeAndKingConfigID(bool CountCustomDev)
        {
            List<ToProcessCount> returnlist = new List<ToProcessCount>();
            // Counts only for the logged-in user. There is no catch here, so database errors reach
            // the caller.
            returnlist = InvoiceDAL.GetInvoiceCountGroupedByTypeAndKingConfigID(LoggedInUser.Instance.UserID, CountCustomDev).Select(x => new ToProcessCount()
            {
                Invoices = x.Invoices,
                ZENNEDEXInvoices = x.ZENNEDEXInvoices,
                KingConfigID = x.KingConfigID,
                Salesinvoices = x.Salesinvoices,
                UBLInvoices = x.UBLInvoices,
                UBLSalesInvoices = x.UBLSalesInvoices
            }).ToList();
            return returnlist;
        }



        /// <summary>
        /// Derives the VAT amount from a total and a tariff in percent, rounded to two decimals
        /// away from zero. It returns null when either input is null or the calculation throws.
        /// Example with tariff 21 and total 100: with VATIncluded the total contains the VAT, so
        /// 100 / 121 × 21 = 17.355... gives 17.36; without it, 100 × 0.21 gives 21.00.
        /// </summary>
        public static Nullable<decimal> CalculateNewLineVATTotal(Nullable<decimal> InvoiceVATTarriff, Nullable<decimal> InvoiceTotal)
        {

            try
            {
                if ((InvoiceVATTarriff != null) && (InvoiceTotal != null))
                {
                    if (VATIncluded == true)
                    {
                        // A tariff of -100 divides by zero. That exception is caught here, logged
                        // if enabled, and turned into null.
                        return Decimal.Round((InvoiceTotal.GetValueOrDefault() / (Convert.ToDecimal(100) + InvoiceVATTarriff.GetValueOrDefault()) * InvoiceVATTarriff.GetValueOrDefault()), 2, MidpointRounding.AwayFromZero);
                    }
                    else
                    {
                        return Decimal.Round((InvoiceTotal.GetValueOrDefault() * (InvoiceVATTarriff.GetValueOrDefault() / Convert.ToDecimal(100))), 2, MidpointRounding.AwayFromZero);
                    }
                }
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                {
                    _logger.Error("CalculateNewLineVATTotal", ex);
                }
            }
            return null;
        }
        /// <summary>
        /// True for purchase (PDF and UBL), barcode-less and split imports. It is passed to the
        /// duplicate check as the credit-booking flag.
        /// </summary>
        private bool CheckForCreditBoeking()
        {
            if (ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportUBLInvoice || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.GMBSkipBarcode || ProcessType.Instance.ImportProcessType == Enums.ImportProcessType.ImportSplitFacturen)
                return true;
            else
                return false;
        }
        /// <summary>
        /// Returns false instead of throwing when the delete fails, logging the error if enabled.
        /// </summary>
        public bool DeleteInvoiceByID(Int64 invoiceid)
        {
            try
            {
                InvoiceDAL.DeleteInvoiceByID(invoiceid);
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                    _logger.Error("DeleteInvoiceByID", ex);
                return false;
            }
            return true;
        }

        public static List<Invoice> GetInUseInvoiceIDList()
        {
            List<Invoice> returnlist = new List<Invoice>();

            try
            {
                // Builds light Invoice objects that hold only ID and the in-use fields, with
                // checks off; every other property keeps its default.
                returnlist =
                    InvoiceDAL.GetInUseInvoiceIDList().Select(x => new Invoice()
                    {
                        ID = x.ID,
                        UserIsEditing = false,
                        DoNotPerformKingChecks = true,
                        isUsed = x.isUsed != null ? (Boolean)x.isUsed : false,
                        isUsedByID = x.isUsedByID
                    }).ToList();
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                {
                    _logger.Error("GetInUseInvoiceIDList", ex);
                }
            }

            return returnlist;
        }

        /// <summary>
        /// Pass-through that writes the in-use marker directly, without loading the invoice.
        /// </summary>
        public static bool UpdateInvoiceInUseStatus(Int64 InvoiceID, bool isUsed, Int64 isUsedByID)
        {
            return InvoiceDAL.UpdateInvoiceInUseStatus(InvoiceID, isUsed, isUsedByID);
        }
        public static bool SetInvoiceEditByApprover(Int64 InvoiceID, Int64 EditedByApproverID, string EditedFields)
        {
            return InvoiceDAL.SetInvoiceEditByApprover(InvoiceID, EditedByApproverID, EditedFields);
        }

        /// <summary>
        /// Compares the stored row with the new values. Each difference, tagged with the approver's
        /// name, is appended to the JSON list already in EditedFields, and the combined list is
        /// saved, so the history grows across edits. Returns false when no row is stored or nothing
        /// differs.
        /// </summary>
        private bool TrackChangesByApprover(InvoiceDAL changedinvoice, Int64 EditedByApproverID)
        {
            InvoiceDAL currentinvoice = InvoiceDAL.GetInvoiceByID(changedinvoice.ID).FirstOrDefault();
            if (currentinvoice != null)
            {
                // ComparePropertyValues runs on InvoiceDAL objects, so only fields copied into
                // changingInvoice by UpdateInvoice take part in the comparison.
                List<Changes> changes = currentinvoice.ComparePropertyValues<InvoiceDAL>(changedinvoice);
                if (changes.Any())
                {
                    List<Changes> editedfields = new List<Changes>();
                    if (currentinvoice.EditedFields != null)
                    {
                        editedfields = JsonConvert.DeserializeObject<List<Changes>>(currentinvoice.EditedFields);
                    }
                    foreach (Changes changedfield in changes)
                    {
                        // The approver is looked up once per changed field.
                        changedfield.ApproverName = WorkflowApprover.GetWorkflowApproverByID(EditedByApproverID).WorkflowApproverName;
                        editedfields.Add(changedfield);
                    }
                    string jsonstring = JsonConvert.SerializeObject(editedfields);
                    if (jsonstring != "[]")
                    {
                        InvoiceDAL.SetInvoiceEditByApprover(changedinvoice.ID, EditedByApproverID, jsonstring);
                        return true;
                    }
                }
            }
            return false;
        }
        #endregion
    }
}
