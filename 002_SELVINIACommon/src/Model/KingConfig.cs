/*
 * Holds one administration's settings as a bindable model. Each setting property stores its value
 * and calls OnPropertyChanged, and some setters also pass a value to IsNameValid or write to the
 * shared ConfigValidation singleton or read the SELVINIALicense singleton. GetAdminKingConfigByID,
 * CreateAdminConfiguration and GetActiveAdminKingConfigs build new instances from
 * DAL.KingConfigDAL records through these setters, so the order of assignments decides what each
 * check sees. SaveConfiguration copies the other way, onto a fresh DAL.KingConfigDAL, while static
 * helpers write single counters or flags straight through the data layer. The z_ flags and the
 * import counts are never loaded or saved here.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using SELVINIA.Model;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// Setting properties come in two setter styles. The earlier ones call OnPropertyChanged on
    /// every assignment. From WorkflowCommentRequired onward, setters return early when the new
    /// value equals the stored one, so reassigning an unchanged value there neither notifies nor
    /// revalidates. Several setters call IsNameValid with a value other than their own, or call it
    /// before notifying instead of after, so read each setter before assuming what it checks.
    /// </summary>
    public class KingConfig : ObjectBase
    {
        #region Fields

        public IWebservice WebService;
        #endregion

        #region Checkbox fields for settings

        /// <summary>
        /// Backing fields for the z_ properties in the Checkboxes settings region. As plain bool
        /// fields they start false on a new instance. No method in this class copies them to or
        /// from DAL.KingConfigDAL, so their state lasts only as long as the instance.
        /// </summary>
        private bool _z_CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox;
        private bool _z_EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox;
        private bool _z_WorkflowTemporaryPDFLocationTextBoxCheckBox;
        private bool _z_SplitRowsVATIncludedCheckBoxCheckBox;
        private bool _z_SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox;
        private bool _z_GAccountDefaultDescriptionTextBoxCheckBox;
        private bool _z_GAccountVRNameComboBoxCheckBox;
        private bool _z_GAccountPercentageVRNameComboBoxCheckBox;
        private bool _z_ProcessGAccountsCheckBoxCheckBox;
        private bool _z_ProcessUBLInvoicesCheckBoxCheckBox;
        private bool _z_PaymentDiscountDefaultDescriptionTextBoxCheckBox;
        private bool _z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox;
        private bool _z_ProcessPaymentDiscountsCheckBoxCheckBox;
        /// <summary>
        /// This flag and the next one back properties whose names carry no CheckBox suffix:
        /// z_KingWebserviceLocation and z_AllowBlockInvoices.
        /// </summary>
        private bool _z_KingWebserviceLocation;
        private bool _z_AllowBlockInvoices;
        private bool _z_CustomDev_PDFLocation1TextBoxCheckBox;
        private bool _z_CustomDev_XMLLocation1TextBoxCheckBox;
        private bool _z_KingJobFoutLogDebtorsTextBoxCheckBox;
        private bool _z_KingJobNumberExportDebtorsTextBoxCheckBox;
        private bool _z_KingJobFoutLogCreditorsTextBoxCheckBox;
        private bool _z_KingJobNumberExportCreditorsTextBoxCheckBox;
        private bool _z_KingJobFoutlogDigitaalArchiefTextBoxCheckBox;
        private bool _z_KingJobNummerDigitaalArchiefTextBoxCheckBox;
        private bool _z_KingJobFoutlogJournaalTextBoxCheckBox;
        private bool _z_KingJobNummerJournaalpostenTextBoxCheckBox;
        private bool _z_ArchiefstukOpmerkingveldTextBoxCheckBox;
        private bool _z_UseSystemDateCheckBoxCheckBox;
        private bool _z_CustomPaymentDescriptionTextBoxCheckBox;
        private bool _z_CustomJournalRowDescriptionTextBoxCheckBox;
        private bool _z_CustomDescriptionTextBoxCheckBox;
        private bool _z_CustomBoekingsgangDescriptionTextBoxCheckBox;
        private bool _z_DefaultTegenrekeningSalesInvoiceTextBoxCheckBox;
        private bool _z_SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox;
        private bool _z_DefaultMiscCreditorSalesInvoiceTextBoxCheckBox;
        private bool _z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox;
        private bool _z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox;
        private bool _z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox;
        private bool _z_DefaultTegenrekeningTextBoxCheckBox;
        private bool _z_SetDefaultTegenrekeningCheckBoxCheckBox;
        private bool _z_SetMiscCreditorTextBoxCheckBox;
        private bool _z_LocatiePDFScanBestandenTextBoxCheckBox;
        private bool _z_KingDigitaalArchiefCodeTextBoxCheckBox;
        private bool _z_KingDagboekCodeTextBoxCheckBox;
        private bool _z_AllowNewRelationsCheckBoxCheckBox;
        private bool _z_ProcessSalesInvoicesCheckBoxCheckBox;
        /// <summary>
        /// These two back z_OwnVATIDCheckBox and z_AdministratieCodeCheckBox, which have a single
        /// CheckBox suffix unlike most of their neighbours.
        /// </summary>
        private bool _z_OwnVATIDCheckBox;
        private bool _z_AdministratieCodeCheckBox;
        private bool _z_KingJobNumberExportLedgersTextBoxCheckBox;
        private bool _z_KingJobFoutLogLedgersTextBoxCheckBox;
        private bool _z_KingJobNumberExportProjectMutationTextBoxCheckBox;
        private bool _z_WorkflowMaxDaysTextBoxCheckBox;
        private bool _z_WorkflowOverruleStatusCheckBoxCheckBox;
        private bool _z_WorkflowKeepBlockWhenApprovedCheckBoxCheckBox;
        private bool _z_EnableWorkflowCheckBoxCheckBox;
        private bool _z_ExportAsOneBGCheckBoxCheckBox;
        private bool _z_ManualItemNumberCheckBoxCheckBox;
        private bool _z_ManualItemNumberSalesInvoicesCheckBoxCheckBox;
        private bool _z_ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox;
        private bool _z_SalesInvoiceStripKingNumberCheckBoxCheckBox;
        private bool _z_NoneVATCompanyCheckBoxCheckBox;
        private bool _z_ArchiveJobNumberComboBoxCheckBox;
        private bool _z_JournalJobNumberComboBoxCheckBox;
        private bool _z_CreditorJobNumberComboBoxCheckBox;
        private bool _z_DebtorJobNumberComboBoxCheckBox;
        private bool _z_LedgerJobNumberComboBoxCheckBox;
        private bool _z_ProjectMutationJobNumberComboBoxCheckBox;
        private bool _z_UBLInvoiceLocationTextBoxCheckBox;
        private bool _z_UBLSalesInvoiceLocationTextBoxCheckBox;
        private bool _z_InvoiceSharingUserTextBoxCheckBox;
        private bool _z_InvoiceSharingPasswordTextBoxCheckBox;
        private bool _z_InvoiceSharingApiKeyTextBoxCheckBox;
        private bool _z_Go2UBLKvKTextBoxCheckBox;
        private bool _z_Go2UBLAccountTextBoxCheckBox;
        private bool _z_Go2UBLPasswordTextBoxCheckBox;
        private bool _z_StoreCoveUserTextBoxCheckBox;
        private bool _z_StoreCovePasswordTextBoxCheckBox;
        private bool _z_StoreCoveApiKeyTextBoxCheckBox;
        private bool _z_PortalInvoiceHotFolderLocationTextBoxCheckBox;
        private bool _z_PortalSalesInvoiceHotFolderLocationTextBoxCheckBox;
        private bool _z_PortalInternetbankingLocationTextBoxCheckBox;
        private bool _z_EnableOrderMatchingCheckBoxCheckBox;
        private bool _z_EnableLedgerMatchingCheckBoxCheckBox;
        private bool _z_LedgerMatchingLedgernumberTextBoxCheckBox;
        private bool _z_LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox;
        private bool _z_EnableProjectMutationsCheckBoxCheckBox;
        private bool _z_WorkflowCommentRequiredComboBoxCheckBox;
        private bool _z_HideReferenceWhenBookingMadeCheckBoxCheckBox;
        private bool _z_WarehouseDifferenceNotAllowedCheckBoxCheckBox;
        private bool _z_WarehouseDifferenceLimitTextBoxCheckBox;
        /// <summary>
        /// Backs z_ProjectKingDagboekCodeTextBoxCheckBox, the last property in the Checkboxes
        /// settings region.
        /// </summary>
        private bool _z_ProjectKingDagboekCodeTextBoxCheckBox;
        private bool _z_WebserviceVersionComboBoxCheckBox;
        private bool _z_WebserviceProtocolComboBoxCheckBox;
        private bool _z_PasswordOspTextBoxCheckBox;
        private bool _z_PasswordRemoveInvoiceTextBoxCheckBox;
        private bool _z_PasswordTestTextBoxCheckBox;
        private bool _z_WarehouseEnterQuantitiesCheckBoxCheckBox;
        private bool _z_TempPDFLocationSELVINIAServerTextBoxCheckBox;
        private bool _z_EditInvoiceInKingCheckBoxCheckBox;
        private bool _z_EditApproversInDashboardCheckBoxCheckBox;
        private bool _z_ShowWorkflowRemarksCheckBoxCheckBox;
        private bool _z_AllowedToForwardInvoiceCheckBoxCheckBox;
        private bool _z_SkipZeroSplitRowCheckBoxCheckBox;
        private bool _z_RequireMinimumOneApproverCheckBoxCheckBox;
        private bool _z_ApproverCanAccessDashboardCheckBoxCheckBox;
        private bool _z_WarehouseKingDagboekCodeTextBoxCheckBox;
        private bool _z_WarehouseReceiptMonthsTextBoxCheckBox;
        private bool _z_CustomDev_AdmiCodeTextBoxCheckBox;
        private bool _z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox;
        private bool _z_ExportInDateOrderCheckBoxCheckBox;
        private bool _z_UseWarehouseReceiptDateCheckBoxCheckBox;
        private bool _z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox;
        private bool _z_WarnForRequiredFieldsCheckBoxCheckBox;
        private bool _z_WarnForIBANRequiredCheckBoxCheckBox;
        private bool _z_WarnForVATRequiredCheckBoxCheckBox;
        private bool _z_WarnForCompanyRequiredCheckBoxCheckBox;
        private bool _z_HideInvoiceBookingDateFieldCheckBoxCheckBox;
        private bool _z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox;
        private bool _z_PriceDiffLedgerNumberTextBoxCheckBox;
        #endregion

        #region Candidates for separate object

        /// <summary>
        /// Plain auto-property. None of the load or save methods in this class sets or reads it, so
        /// it stays at its initial value unless a caller assigns it.
        /// </summary>
        public WarehouseReceiptSetting WarehouseReceiptSettings { get; set; }
        public bool IsActivated { get; set; }

        /// <summary>
        /// The Boolean? fields in this block start as null, not false. A [DefaultValue] attribute
        /// on the matching property does not assign anything by itself. Code in this class tests
        /// these flags with == true, so an unset flag behaves as off.
        /// </summary>
        private Boolean? _allowBlockInvoices;
        private Boolean? _allowNewRelations;
        /// <summary>
        /// These strings back the older job-number settings. GetAdminKingConfigByID can parse them
        /// to fill the newer ArchiveJobNumber, JournalJobNumber, CreditorJobNumber, DebtorJobNumber
        /// and LedgerJobNumber when those are empty.
        /// </summary>
        private string _kingJobFoutLogDebtors;
        private string _kingJobNumberExportDebtors;
        private string _kingJobFoutLogCreditors;
        private string _kingJobNumberExportCreditors;
        private Boolean? _processSalesInvoices;
        private string _defaultTegenrekeningSalesInvoice;
        private Boolean? _setDefaultTegenrekeningSalesInvoice;
        private string _defaultMiscCreditorSalesInvoice;
        private Boolean? _useSystemDate;
        private string _setMiscCreditor;
        private Boolean? _setDefaultTegenrekening;
        /// <summary>
        /// BTWHulprekeningCrediteur and BTWHulprekeningCrediteurSalesInvoice are not copied by
        /// SaveConfiguration or by any loader here. Their value comes only from callers, and it is
        /// null until one assigns it, whatever the property's DefaultValue attribute says.
        /// </summary>
        private Boolean? _BTWHulprekeningCrediteur;
        private Boolean? _BTWHulprekeningCrediteurSalesInvoice;
        /// <summary>
        /// Backs LocatieKingjobexe. No loader or SaveConfiguration copies that property, but
        /// AreFieldsValid raises a notification for it.
        /// </summary>
        private string _locatieKingjobexe;
        private string _kingWebserviceLocation;
        private string _kingDigitaalArchiefsoortCodeSalesInvoice;
        private string _locatiePDFScanBestandenVerkoopfacturen;
        private string _kingDagboekCodeVerkoopfacturen;
        /// <summary>
        /// An int cannot express unset, so a new instance reads 0 here. CreateAdminConfiguration
        /// copies that 0 into its result from the blank instance.
        /// </summary>
        private int _WorkflowMaxDays;
        private Boolean? _WorkflowOverruleStatus;
        private Boolean? _WorkflowKeepBlockWhenApproved;
        private Boolean? _EnableWorkflow;
        private Boolean? _ExportAsOneBG;
        /// <summary>
        /// Six job-number strings. GetAdminKingConfigByID may fill five of them from the older
        /// numeric fields, formatted to at least three digits. ProjectMutationJobNumber has no such
        /// fallback and keeps whatever the record holds.
        /// </summary>
        private string _ArchiveJobNumber;
        private string _JournalJobNumber;
        private string _CreditorJobNumber;
        private string _DebtorJobNumber;
        private string _LedgerJobNumber;
        private string _ProjectMutationJobNumber;
        /// <summary>
        /// ProjectCostLedgerNumber is neither loaded nor saved by the methods in this class.
        /// </summary>
        private string _ProjectCostLedgerNumber;
        private string _ProjectKingDagboekCode;
        /// <summary>
        /// Kept as a string. Its setter passes the raw text to IsNameValid without parsing it as a
        /// number.
        /// </summary>
        private string _KingWebservicePort;
        private string _AdmiDescription;
        private Boolean? _CalcPaymentDiscountOnTaxIncluded;
        private string _workflowTemporaryPDFLocation;
        private Boolean? _EnableWorkflowTemporaryPDFLocation;
        private Boolean? _splitRowsVATIncluded;
        private Boolean? _splitRowsVATIncludedSalesInvoices;
        private string _gAccountDefaultDescription;
        private string _gAccountVRName;
        private string _GAccountPercentageVRName;
        private Boolean? _processGAccounts;
        private Boolean? _processUBLInvoices;
        private string _paymentDiscountDefaultDescription;
        private string _paymentCreditReductionDefaultDescription;
        private Boolean? _processPaymentDiscounts;
        private Boolean? _EnableOrderMatching;
        private Boolean? _EnableLedgerMatching;
        private Boolean? _EnableProjectMutations;
        private string _UBLInvoiceLocation;
        private string _UBLSalesInvoiceLocation;
        private string _InvoiceSharingUser;
        private string _InvoiceSharingPassword;
        private string _InvoiceSharingApiKey;
        private string _Go2UBLKvK;
        private string _Go2UBLAccount;
        private string _Go2UBLPassword;
        private string _StoreCoveUser;
        private string _StoreCovePassword;
        private string _StoreCoveApiKey;
        private string _PortalInvoiceHotFolderLocation;
        private string _PortalSalesInvoiceHotFolderLocation;
        private string _PortalInternetbankingLocation;
        private string _LedgerMatchingLedgernumber;
        private string _LedgerMatchingLedgernumberSalesInvoice;
        private string _WorkflowCommentRequired;
        private Boolean? _HideReferenceWhenBookingMade;
        private Boolean? _WarehouseDifferenceNotAllowed;
        /// <summary>
        /// Nullable decimal. The setter's equality guard compares numeric values, so null equals
        /// null and 1.0m equals 1.00m.
        /// </summary>
        private decimal? _WarehouseDifferenceLimit;
        private string _WebserviceVersion;
        private string _WebserviceProtocol;
        private string _PasswordOsp;
        private string _PasswordRemoveInvoice;
        private string _PasswordTest;
        private Boolean? _WarehouseEnterQuantities;
        private string _TempPDFLocationSELVINIAServer;
        private Boolean? _AllowedToForwardInvoice;
        private Boolean? _ShowWorkflowRemarks;
        private Boolean? _EditInvoiceInKing;
        private Boolean? _EditApproversInDashboard;
        private Boolean? _SkipZeroSplitRow;
        private Boolean? _RequireMinimumOneApprover;
        private Boolean? _ApproverCanAccessDashboard;
        private string _WarehouseKingDagboekCode;
        /// <summary>
        /// Like _WorkflowMaxDays, this int starts at 0 and cannot mark an unset value.
        /// </summary>
        private int _WarehouseReceiptMonths;
        /// <summary>
        /// Backs WarehouseBTWHulprekeningCrediteur, which no load or save method in this class
        /// copies.
        /// </summary>
        private Boolean? _WarehouseBTWHulprekeningCrediteur;
        private string _CustomDev_AdmiCode;
        private string _CustomDev_VRBuyingLedgerNumber;
        private Boolean? _ExportInDateOrder;
        private Boolean? _UseWarehouseReceiptDate;
        private Boolean? _WarehouseReceiptNumberInDescription;
        private Boolean? _WarnForRequiredFields;
        private Boolean? _WarnForIBANRequired;
        private Boolean? _WarnForVATRequired;
        private Boolean? _WarnForCompanyRequired;
        private Boolean? _HideInvoiceBookingDateField;
        private Boolean? _HideInvoiceCostBookingDateField;
        private string _PriceDiffLedgerNumber;
        /// <summary>
        /// A non-nullable bool. Among the loaders, only GetActiveAdminKingConfigs assigns the
        /// matching property, and SetAnonimizeLogging does not touch it.
        /// </summary>
        private bool _AnonimizeLogging;
        /// <summary>
        /// Backs ODBCFound. It is a string rather than a flag, so callers decide what text it
        /// holds.
        /// </summary>
        private string _ODBCFound;

        #region Navigation lists

        /// <summary>
        /// No member of this class assigns these collections, so they stay null on a new instance
        /// until a caller sets them.
        /// </summary>
        public FullyObservableCollection<Creditor> CreditorCollection { get; set; }
        public FullyObservableCollection<Debtor> DebtorCollection { get; set; }
        public FullyObservableCollection<Ledger> LedgerCollection { get; set; }
        public FullyObservableCollection<KingVrijeRubriek> KingVrijeRubriekCollection { get; set; }
        public FullyObservableCollection<KingJob> ArchiveJobCollection { get; set; }
        public FullyObservableCollection<KingJob> JournalJobCollection { get; set; }
        public FullyObservableCollection<KingJob> CreditorJobCollection { get; set; }
        public FullyObservableCollection<KingJob> DebtorJobCollection { get; set; }
        public FullyObservableCollection<KingJob> LedgerJobCollection { get; set; }
        public FullyObservableCollection<KingJob> ProjectMutationJobCollection { get; set; }
        public FullyObservableCollection<KingConfigUserRight> KingConfigUserRightCollection { get; set; }

        #endregion

        #endregion

        #region General

        #region Error handling

        /// <summary>
        /// Plain auto-properties with no change notification. A bound view does not see updates
        /// unless it reads them again.
        /// </summary>
        public string ErrorNotification { get; set; }
        public string ErrorType { get; set; }

        #endregion

        #region Csv file checks

        /// <summary>
        /// Plain auto-properties. Unlike ArchiveJobFilename and JournalJobFilename further down,
        /// they neither notify nor call IsNameValid.
        /// </summary>
        public string CreditorJobFilename { get; set; }
        public string DebtorJobFilename { get; set; }
        public string LedgerJobFilename { get; set; }
        public string ProjectMutationJobFilename { get; set; }

        #endregion

        #region Suggestions

        /// <summary>
        /// Instance method that ignores this instance. It passes the ID straight through and
        /// returns the data layer's answer. There is no try/catch, so any exception reaches the
        /// caller.
        /// </summary>
        public bool DeleteConfigurationByID(long kingconfigid)
        {
            return DAL.KingConfigDAL.DeleteConfigurationByID(kingconfigid);
        }

        /// <summary>
        /// Copies every setting onto a new data-layer object and saves it. The caller's
        /// customconfig is ignored for the default record, which is always saved with
        /// UseCustomConfig false. Exceptions are written to the console and rethrown, so the caller
        /// does not take a failed save for a saved one.
        /// </summary>
        public void SaveConfiguration(KingConfig kingconfig, bool customconfig)
        {
            try
            {
                // A fresh data-layer object is filled for every save. Any setting not assigned
                // below is sent as a new DAL.KingConfigDAL holds it: OwnVATID, LocatieKingjobexe,
                // BTWHulprekeningCrediteur, CustomDev, ProjectCostLedgerNumber and
                // AnonimizeLogging are among those not assigned. A new setting must be added here,
                // and to the loaders, to survive a save and reload.
                DAL.KingConfigDAL kc = new DAL.KingConfigDAL();
                kc.Actief = kingconfig.Actief;
                kc.AdmiDescription = kingconfig.AdmiDescription;
                kc.AdministratieCode = kingconfig.AdministratieCode;
                kc.AllowNewRelations = kingconfig.AllowNewRelations;
                kc.ArchiefstukOpmerkingveld = kingconfig.ArchiefstukOpmerkingveld;
                kc.CustomBoekingsgangDescription = kingconfig.CustomBoekingsgangDescription;
                kc.CustomDescription = kingconfig.CustomDescription;
                kc.CustomDev_PDFLocation1 = kingconfig.CustomDev_PDFLocation1;
                kc.CustomDev_XMLLocation1 = kingconfig.CustomDev_XMLLocation1;
                kc.CustomJournalRowDescription = kingconfig.CustomJournalRowDescription;
                kc.CustomPaymentDescription = kingconfig.CustomPaymentDescription;
                kc.DefaultMiscCreditorSalesInvoice = kingconfig.DefaultMiscCreditorSalesInvoice;
                kc.DefaultTegenrekening = kingconfig.DefaultTegenrekening;
                // The ID is copied as is. This method does not check it, so a KingConfig whose ID
                // was never set carries 0.
                kc.ID = kingconfig.ID;
                kc.KingDagboekCode = kingconfig.KingDagboekCode;
                kc.KingDagboekCodeVerkoopfacturen = kingconfig.KingDagboekCodeVerkoopfacturen;
                kc.KingDigitaalArchiefCode = kingconfig.KingDigitaalArchiefCode;
                kc.KingDigitaalArchiefsoortCodeSalesInvoice = kingconfig.KingDigitaalArchiefsoortCodeSalesInvoice;
                kc.KingJobFoutLogCreditors = kingconfig.KingJobFoutLogCreditors;
                kc.KingJobFoutLogDebtors = kingconfig.KingJobFoutLogDebtors;
                kc.KingJobFoutlogDigitaalArchief = kingconfig.KingJobFoutlogDigitaalArchief;
                kc.KingJobFoutlogJournaal = kingconfig.KingJobFoutlogJournaal;
                kc.KingJobFoutLogLedgers = kingconfig.KingJobFoutLogLedgers;
                kc.KingJobNumberExportCreditors = kingconfig.KingJobNumberExportCreditors;
                kc.KingJobNumberExportDebtors = kingconfig.KingJobNumberExportDebtors;
                kc.KingJobNummerDigitaalArchief = kingconfig.KingJobNummerDigitaalArchief;
                kc.KingJobNummerJournaalposten = kingconfig.KingJobNummerJournaalposten;
                kc.KingJobNumberExportLedgers = kingconfig.KingJobNumberExportLedgers;
                // The four Last*ID counters and LastInvoicePortalSync are taken from the instance
                // as well. An instance loaded before a SaveLastInvoiceID call therefore still
                // carries the counter it held when it was loaded, and that value is the one sent
                // here.
                kc.LastInvoiceID = kingconfig.LastInvoiceID;
                kc.LastSalesInvoiceID = kingconfig.LastSalesInvoiceID;
                kc.LastUBLInvoiceID = kingconfig.LastUBLInvoiceID;
                kc.LastUBLSalesInvoiceID = kingconfig.LastUBLSalesInvoiceID;
                kc.LocatiePDFScanBestanden = kingconfig.LocatiePDFScanBestanden;
                kc.LocatiePDFScanBestandenVerkoopfacturen = kingconfig.LocatiePDFScanBestandenVerkoopfacturen;
                kc.ProcessSalesInvoices = kingconfig.ProcessSalesInvoices;
                kc.SetDefaultTegenrekening = kingconfig.SetDefaultTegenrekening;
                kc.SetDefaultTegenrekeningSalesInvoice = kingconfig.SetDefaultTegenrekeningSalesInvoice;
                kc.DefaultTegenrekeningSalesInvoice = kingconfig.DefaultTegenrekeningSalesInvoice;
                kc.SetMiscCreditor = kingconfig.SetMiscCreditor;
                kc.UseSystemDate = kingconfig.UseSystemDate;
                kc.AllowBlockInvoices = kingconfig.AllowBlockInvoices;
                kc.KingWebserviceLocation = kingconfig.KingWebserviceLocation;
                // IsEnabled is copied directly. Unlike IsDefault and UseCustomConfig, it gets no
                // special handling below.
                kc.IsEnabled = kingconfig.IsEnabled;
                kc.WorkflowKeepBlockWhenApproved = kingconfig.WorkflowKeepBlockWhenApproved;
                kc.WorkflowMaxDays = kingconfig.WorkflowMaxDays;
                kc.WorkflowOverruleStatus = kingconfig.WorkflowOverruleStatus;
                kc.EnableWorkflow = kingconfig.EnableWorkflow;
                kc.ExportAsOneBG = kingconfig.ExportAsOneBG;
                kc.ManualItemNumber = kingconfig.ManualItemNumber;
                kc.ManualItemNumberSalesInvoices = kingconfig.ManualItemNumberSalesInvoices;
                kc.ManualItemNumberISExternalInvoiceID = kingconfig.ManualItemNumberISExternalInvoiceID;
                kc.SalesInvoiceStripKingNumber = kingconfig.SalesInvoiceStripKingNumber;
                kc.NoneVATCompany = kingconfig.NoneVATCompany;
                kc.ArchiveJobNumber = kingconfig.ArchiveJobNumber;
                kc.JournalJobNumber = kingconfig.JournalJobNumber;
                kc.CreditorJobNumber = kingconfig.CreditorJobNumber;
                kc.DebtorJobNumber = kingconfig.DebtorJobNumber;
                kc.LedgerJobNumber = kingconfig.LedgerJobNumber;
                kc.ProjectMutationJobNumber = kingconfig.ProjectMutationJobNumber;
                kc.KingWebservicePort = kingconfig.KingWebservicePort;
                kc.ProcessPaymentDiscounts = kingconfig.ProcessPaymentDiscounts;
                kc.PaymentDiscountDefaultDescription = kingconfig.PaymentDiscountDefaultDescription;
                kc.PaymentCreditReductionDefaultDescription = kingconfig.PaymentCreditReductionDefaultDescription;
                kc.ProcessGAccounts = kingconfig.ProcessGAccounts;
                kc.ProcessUBLInvoices = kingconfig.ProcessUBLInvoices;
                kc.GAccountVRName = kingconfig.GAccountVRName;
                kc.GAccountPercentageVRName = kingconfig.GAccountPercentageVRName;
                kc.GAccountDefaultDescription = kingconfig.GAccountDefaultDescription;
                kc.SplitRowsVATIncluded = kingconfig.SplitRowsVATIncluded;
                kc.SplitRowsVATIncludedSalesInvoices = kingconfig.SplitRowsVATIncludedSalesInvoices;
                kc.EnableWorkflowTemporaryPDFLocation = kingconfig.EnableWorkflowTemporaryPDFLocation;
                kc.WorkflowTemporaryPDFLocation = kingconfig.WorkflowTemporaryPDFLocation;
                kc.CalcPaymentDiscountOnTaxIncluded = kingconfig.CalcPaymentDiscountOnTaxIncluded;
                kc.LastInvoicePortalSync = kingconfig.LastInvoicePortalSync;
                kc.UBLInvoiceLocation = kingconfig.UBLInvoiceLocation;
                kc.UBLSalesInvoiceLocation = kingconfig.UBLSalesInvoiceLocation;
                kc.InvoiceSharingUser = kingconfig.InvoiceSharingUser;
                kc.InvoiceSharingPassword = kingconfig.InvoiceSharingPassword;
                kc.InvoiceSharingApiKey = kingconfig.InvoiceSharingApiKey;
                kc.Go2UBLAccount = kingconfig.Go2UBLAccount;
                kc.Go2UBLKvK = kingconfig.Go2UBLKvK;
                kc.Go2UBLPassword = kingconfig.Go2UBLPassword;
                kc.StoreCoveUser = kingconfig.StoreCoveUser;
                kc.StoreCovePassword = kingconfig.StoreCovePassword;
                kc.StoreCoveApiKey = kingconfig.StoreCoveApiKey;
                kc.PortalInvoiceHotFolderLocation = kingconfig.PortalInvoiceHotFolderLocation;
                kc.PortalSalesInvoiceHotFolderLocation = kingconfig.PortalSalesInvoiceHotFolderLocation;
                kc.PortalInternetbankingLocation = kingconfig.PortalInternetbankingLocation;
                kc.EnableOrderMatching = kingconfig.EnableOrderMatching;
                kc.EnableLedgerMatching = kingconfig.EnableLedgerMatching;
                kc.EnableProjectMutations = kingconfig.EnableProjectMutations;
                kc.LedgerMatchingLedgernumber = kingconfig.LedgerMatchingLedgernumber;
                kc.LedgerMatchingLedgernumberSalesInvoice = kingconfig.LedgerMatchingLedgernumberSalesInvoice;
                kc.WorkflowCommentRequired = kingconfig.WorkflowCommentRequired;
                kc.HideReferenceWhenBookingMade = kingconfig.HideReferenceWhenBookingMade;
                kc.WarehouseDifferenceNotAllowed = kingconfig.WarehouseDifferenceNotAllowed;
                kc.WarehouseDifferenceLimit = kingconfig.WarehouseDifferenceLimit;
                kc.WarehouseEnterQuantities = kingconfig.WarehouseEnterQuantities;
                kc.WebserviceVersion = kingconfig.WebserviceVersion;
                kc.WebserviceProtocol = kingconfig.WebserviceProtocol;
                kc.PasswordOsp = kingconfig.PasswordOsp;
                kc.PasswordRemoveInvoice = kingconfig.PasswordRemoveInvoice;
                kc.PasswordTest = kingconfig.PasswordTest;
                kc.TempPDFLocationSELVINIAServer = kingconfig.TempPDFLocationSELVINIAServer;
                kc.AllowedToForwardInvoice = kingconfig.AllowedToForwardInvoice;
                kc.ShowWorkflowRemarks = kingconfig.ShowWorkflowRemarks;
                kc.EditInvoiceInKing = kingconfig.EditInvoiceInKing;
                kc.EditApproversInDashboard = kingconfig.EditApproversInDashboard;
                kc.SkipZeroSplitRow = kingconfig.SkipZeroSplitRow;
                kc.RequireMinimumOneApprover = kingconfig.RequireMinimumOneApprover;
                kc.ApproverCanAccessDashboard = kingconfig.ApproverCanAccessDashboard;
                kc.WarehouseKingDagboekCode = kingconfig.WarehouseKingDagboekCode;
                kc.WarehouseReceiptMonths = kingconfig.WarehouseReceiptMonths;
                kc.CustomDev_AdmiCode = kingconfig.CustomDev_AdmiCode;
                kc.CustomDev_VRBuyingLedgerNumber = kingconfig.CustomDev_VRBuyingLedgerNumber;
                kc.ExportInDateOrder = kingconfig.ExportInDateOrder;
                kc.UseWarehouseReceiptDate = kingconfig.UseWarehouseReceiptDate;
                kc.WarehouseReceiptNumberInDescription = kingconfig.WarehouseReceiptNumberInDescription;
                kc.WarnForRequiredFields = kingconfig.WarnForRequiredFields;
                kc.WarnForIBANRequired = kingconfig.WarnForIBANRequired;
                kc.WarnForVATRequired = kingconfig.WarnForVATRequired;
                kc.WarnForCompanyRequired = kingconfig.WarnForCompanyRequired;
                kc.HideInvoiceBookingDateField = kingconfig.HideInvoiceBookingDateField;
                kc.HideInvoiceCostBookingDateField = kingconfig.HideInvoiceCostBookingDateField;
                kc.PriceDiffLedgerNumber = kingconfig.PriceDiffLedgerNumber;
                kc.ProjectKingDagboekCode = kingconfig.ProjectKingDagboekCode;

                // Only an IsDefault of exactly true takes this branch; null and false both count
                // as non-default. Example: IsDefault null with customconfig true saves IsDefault
                // false and UseCustomConfig true. IsDefault true with customconfig true saves
                // IsDefault true and UseCustomConfig false.
                if (kingconfig.IsDefault == true)
                {
                    kc.IsDefault = true;
                    kc.UseCustomConfig = false;
                }
                else
                {
                    // Non-default records take UseCustomConfig from the argument, not from
                    // kingconfig.UseCustomConfig, so the instance's own value never reaches the
                    // save.
                    kc.IsDefault = false;
                    kc.UseCustomConfig = customconfig;
                }
                // The static data-layer call performs the write. Anything it throws lands in the
                // catch below.
                DAL.KingConfigDAL.SaveConfiguration(kc);
            }
            catch (Exception ex)
            {
                // Only the message goes to the console. The bare throw that follows keeps the
                // original stack trace for the caller.
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Exceptions are written to the console and rethrown, so the caller learns that the
        /// stored ID is unchanged. The same holds for the other Save*ID methods.
        /// </summary>
        public static void SaveLastInvoiceID(long KingConfigID, int LastInvoiceID)
        {
            try
            {
                // The parameter is an int, while the model's LastInvoiceID is a long?, so callers
                // pass a narrowed value.
                DAL.KingConfigDAL.SaveLastInvoiceID(KingConfigID, LastInvoiceID);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// The same pattern for the sales-invoice counter. Only the KingConfigID and this number
        /// are handed to the data layer; no other settings travel with it.
        /// </summary>
        public static void SaveLastSalesInvoiceID(long KingConfigID, int LastSalesInvoiceID)
        {
            try
            {
                // A failure is logged and rethrown, as in SaveLastInvoiceID.
                DAL.KingConfigDAL.SaveLastSalesInvoiceID(KingConfigID, LastSalesInvoiceID);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Counterpart for the UBL purchase-invoice counter. It takes an int like its siblings and
        /// rethrows on failure.
        /// </summary>
        public static void SaveLastUBLInvoiceID(long KingConfigID, int LastUBLInvoiceID)
        {
            try
            {
                DAL.KingConfigDAL.SaveLastUBLInvoiceID(KingConfigID, LastUBLInvoiceID);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Counterpart for the UBL sales-invoice counter. It also rethrows, so a caller that
        /// advances its own counter only after this call returns never gets ahead of the stored
        /// value.
        /// </summary>
        public static void SaveLastUBLSalesInvoiceID(long KingConfigID, int LastUBLSalesInvoiceID)
        {
            try
            {
                DAL.KingConfigDAL.SaveLastUBLSalesInvoiceID(KingConfigID, LastUBLSalesInvoiceID);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Unlike the Save*ID methods, a failure here is written to the console and swallowed. The
        /// caller cannot tell that the sync time was not stored, and a later
        /// GetLastInvoicePortalSync returns whatever the store still holds.
        /// </summary>
        public static void SaveLastInvoicePortalSync(long KingConfigID, DateTime LastInvoicePortalSync)
        {
            try
            {
                DAL.KingConfigDAL.SaveLastInvoicePortalSync(KingConfigID, LastInvoicePortalSync);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                // Ends the void method without rethrowing, so the exception stops here.
                return;
            }
        }

        /// <summary>
        /// A failed read yields DateTime.MinValue, the earliest DateTime, and here it cannot be
        /// told apart from a stored MinValue. The exception itself is only written to the console.
        /// </summary>
        public DateTime GetLastInvoicePortalSync(long KingConfigID)
        {
            try
            {
                return DAL.KingConfigDAL.GetLastInvoicePortalSync(KingConfigID);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                // MinValue is returned only from the catch. A successful read returns the stored
                // value unchanged.
                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// The two values go straight to the data layer. This instance's ImportInProgress and
        /// ImportStartDateTime properties are not updated, and failures are logged and swallowed
        /// like SaveLastInvoicePortalSync.
        /// </summary>
        public static void SaveImportInProgressStatus(long KingConfigID, bool ImportInProgress, DateTime ImportStartDateTime)
        {
            try
            {
                DAL.KingConfigDAL.SaveImportInProgressStatus(KingConfigID, ImportInProgress, ImportStartDateTime);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                return;
            }
        }

        /// <summary>
        /// There is no try/catch, so a data-layer exception reaches the caller. The ID comes
        /// entirely from the data layer, whether it finds an existing default record or creates
        /// one.
        /// </summary>
        public long CreateOrGetDefaultConfigurationID()
        {
            long DefaultConfigID = 0;
            // The 0 initializer on the line above is always replaced once this call returns.
            DefaultConfigID = DAL.KingConfigDAL.CreateOrGetDefaultConfigurationID();
            return DefaultConfigID;
        }

        /// <summary>
        /// Asks the data layer to create an administration from the default record and maps the
        /// result. If the data layer returns null or throws, the caller gets a blank instance with
        /// ID 0. The exception is only written to the console.
        /// </summary>
        public KingConfig CreateAdminConfiguration(long DefaultConfigID, string Administratiecode)
        {
            // Inside this method the name KingConfig means this local variable wherever an
            // expression is expected, and the type after new. Renaming either affects which one
            // each line uses.
            KingConfig KingConfig = new KingConfig();
            try
            {
                // The default record's ID and the new administration code go to the data layer.
                // What the new record inherits is decided there, not here.
                DAL.KingConfigDAL kingconfigDAL = DAL.KingConfigDAL.CreateAdminConfiguration(DefaultConfigID, Administratiecode);
                if (kingconfigDAL != null)
                {
                    // The first, untouched instance is kept as emptyKingConfig so the block below
                    // can copy the values a freshly constructed KingConfig holds. The settings
                    // copied from it therefore never come from kingconfigDAL.
                    KingConfig emptyKingConfig = KingConfig;
                    // A second instance receives the mapped values. From here on, an exception
                    // leaves this partly filled instance as the return value.
                    KingConfig = new KingConfig();
                    // Each assignment runs the property setter, so validation, singleton writes
                    // and notifications fire in this exact order. AdministratieCode is set early,
                    // so later setters that pass AdministratieCode to IsNameValid already see it.
                    KingConfig.ID = kingconfigDAL.ID;
                    KingConfig.Actief = kingconfigDAL.Actief;
                    KingConfig.AdmiDescription = kingconfigDAL.AdmiDescription;
                    KingConfig.AdministratieCode = kingconfigDAL.AdministratieCode;
                    KingConfig.ArchiefstukOpmerkingveld = kingconfigDAL.ArchiefstukOpmerkingveld;
                    KingConfig.CustomBoekingsgangDescription = kingconfigDAL.CustomBoekingsgangDescription;
                    KingConfig.CustomDescription = kingconfigDAL.CustomDescription;
                    KingConfig.CustomJournalRowDescription = kingconfigDAL.CustomJournalRowDescription;
                    KingConfig.CustomPaymentDescription = kingconfigDAL.CustomPaymentDescription;
                    KingConfig.DefaultTegenrekening = kingconfigDAL.DefaultTegenrekening;
                    KingConfig.KingDagboekCode = kingconfigDAL.KingDagboekCode;
                    KingConfig.KingDigitaalArchiefCode = kingconfigDAL.KingDigitaalArchiefCode;
                    KingConfig.KingJobNummerDigitaalArchief = kingconfigDAL.KingJobNummerDigitaalArchief;
                    KingConfig.KingJobNummerJournaalposten = kingconfigDAL.KingJobNummerJournaalposten;
                    KingConfig.LocatiePDFScanBestanden = kingconfigDAL.LocatiePDFScanBestanden;
                    KingConfig.SetDefaultTegenrekening = kingconfigDAL.SetDefaultTegenrekening;
                    KingConfig.SetMiscCreditor = kingconfigDAL.SetMiscCreditor;
                    KingConfig.UseSystemDate = kingconfigDAL.UseSystemDate;
                    KingConfig.ImportInProgress = kingconfigDAL.ImportInProgress;
                    KingConfig.ImportStartDateTime = kingconfigDAL.ImportStartDateTime;
                    KingConfig.CustomDev_PDFLocation1 = kingconfigDAL.CustomDev_PDFLocation1;
                    KingConfig.CustomDev_XMLLocation1 = kingconfigDAL.CustomDev_XMLLocation1;
                    KingConfig.KingDagboekCodeVerkoopfacturen = kingconfigDAL.KingDagboekCodeVerkoopfacturen;
                    KingConfig.LocatiePDFScanBestandenVerkoopfacturen = kingconfigDAL.LocatiePDFScanBestandenVerkoopfacturen;
                    KingConfig.DefaultMiscCreditorSalesInvoice = kingconfigDAL.DefaultMiscCreditorSalesInvoice;
                    KingConfig.SetDefaultTegenrekeningSalesInvoice = kingconfigDAL.SetDefaultTegenrekeningSalesInvoice;
                    KingConfig.DefaultTegenrekeningSalesInvoice = kingconfigDAL.DefaultTegenrekeningSalesInvoice;
                    // The three sales-invoice fields above were assigned while
                    // ProcessSalesInvoices was still unset, so their own conditional checks
                    // skipped IsNameValid. This setter then calls IsNameValid for all three with
                    // the values just loaded.
                    KingConfig.ProcessSalesInvoices = kingconfigDAL.ProcessSalesInvoices;
                    KingConfig.KingDigitaalArchiefsoortCodeSalesInvoice = kingconfigDAL.KingDigitaalArchiefsoortCodeSalesInvoice;
                    KingConfig.KingJobNumberExportCreditors = kingconfigDAL.KingJobNumberExportCreditors;
                    KingConfig.KingJobNumberExportDebtors = kingconfigDAL.KingJobNumberExportDebtors;
                    KingConfig.AllowNewRelations = kingconfigDAL.AllowNewRelations;
                    // IsDefault is taken from the record, so a newly created administration
                    // reports whatever the data layer stored there.
                    KingConfig.IsDefault = kingconfigDAL.IsDefault;
                    // Forced to true whatever the record holds, so the returned instance always
                    // reports a custom configuration.
                    KingConfig.UseCustomConfig = true;
                    // When the loaded value is non-null, this setter writes it into the
                    // process-wide ConfigValidation singleton and reassigns KingWebserviceLocation
                    // and KingWebservicePort to themselves. At this point both are still unset on
                    // the new instance. KingWebserviceLocation is validated again on the next line
                    // with its loaded value.
                    KingConfig.AllowBlockInvoices = kingconfigDAL.AllowBlockInvoices;
                    // Loaded after AllowBlockInvoices, so its IsNameValid call runs with the
                    // block-invoice mode just written to ConfigValidation.
                    KingConfig.KingWebserviceLocation = kingconfigDAL.KingWebserviceLocation;
                    KingConfig.IsEnabled = kingconfigDAL.IsEnabled;
                    KingConfig.KingJobNumberExportLedgers = kingconfigDAL.KingJobNumberExportLedgers;
                    // From here on every setting comes from emptyKingConfig, not from
                    // kingconfigDAL. The result carries no workflow, webservice, portal or
                    // warehouse values from the record, even if the data layer filled them.
                    KingConfig.WorkflowKeepBlockWhenApproved = emptyKingConfig.WorkflowKeepBlockWhenApproved;
                    KingConfig.WorkflowMaxDays = emptyKingConfig.WorkflowMaxDays;
                    KingConfig.WorkflowOverruleStatus = emptyKingConfig.WorkflowOverruleStatus;
                    KingConfig.EnableWorkflow = emptyKingConfig.EnableWorkflow;
                    KingConfig.ExportAsOneBG = emptyKingConfig.ExportAsOneBG;
                    KingConfig.ManualItemNumber = emptyKingConfig.ManualItemNumber;
                    KingConfig.ManualItemNumberSalesInvoices = emptyKingConfig.ManualItemNumberSalesInvoices;
                    KingConfig.ManualItemNumberISExternalInvoiceID = emptyKingConfig.ManualItemNumberISExternalInvoiceID;
                    KingConfig.SalesInvoiceStripKingNumber = emptyKingConfig.SalesInvoiceStripKingNumber;
                    KingConfig.NoneVATCompany = emptyKingConfig.NoneVATCompany;
                    KingConfig.ArchiveJobNumber = emptyKingConfig.ArchiveJobNumber;
                    KingConfig.JournalJobNumber = emptyKingConfig.JournalJobNumber;
                    KingConfig.CreditorJobNumber = emptyKingConfig.CreditorJobNumber;
                    KingConfig.DebtorJobNumber = emptyKingConfig.DebtorJobNumber;
                    KingConfig.LedgerJobNumber = emptyKingConfig.LedgerJobNumber;
                    KingConfig.ProjectMutationJobNumber = emptyKingConfig.ProjectMutationJobNumber;
                    // Reassigns the blank port. Its setter still calls IsNameValid, now with the
                    // blank instance's value.
                    KingConfig.KingWebservicePort = emptyKingConfig.KingWebservicePort;
                    KingConfig.ProcessPaymentDiscounts = emptyKingConfig.ProcessPaymentDiscounts;
                    KingConfig.PaymentDiscountDefaultDescription = emptyKingConfig.PaymentDiscountDefaultDescription;
                    KingConfig.PaymentCreditReductionDefaultDescription = emptyKingConfig.PaymentCreditReductionDefaultDescription;
                    // With the blank instance's null, the setter's value != null guard skips the
                    // ConfigValidation write, so the singleton keeps its previous value.
                    KingConfig.ProcessGAccounts = emptyKingConfig.ProcessGAccounts;
                    // Null here skips both the ConfigValidation write and the license branch,
                    // because that branch requires ProcessUBLInvoices == true.
                    KingConfig.ProcessUBLInvoices = emptyKingConfig.ProcessUBLInvoices;
                    KingConfig.GAccountVRName = emptyKingConfig.GAccountVRName;
                    KingConfig.GAccountPercentageVRName = emptyKingConfig.GAccountPercentageVRName;
                    KingConfig.GAccountDefaultDescription = emptyKingConfig.GAccountDefaultDescription;
                    KingConfig.SplitRowsVATIncluded = emptyKingConfig.SplitRowsVATIncluded;
                    KingConfig.SplitRowsVATIncludedSalesInvoices = emptyKingConfig.SplitRowsVATIncludedSalesInvoices;
                    KingConfig.EnableWorkflowTemporaryPDFLocation = emptyKingConfig.EnableWorkflowTemporaryPDFLocation;
                    KingConfig.WorkflowTemporaryPDFLocation = emptyKingConfig.WorkflowTemporaryPDFLocation;
                    KingConfig.CalcPaymentDiscountOnTaxIncluded = emptyKingConfig.CalcPaymentDiscountOnTaxIncluded;
                    KingConfig.UBLInvoiceLocation = emptyKingConfig.UBLInvoiceLocation;
                    KingConfig.UBLSalesInvoiceLocation = emptyKingConfig.UBLSalesInvoiceLocation;
                    // Because ProcessUBLInvoices is not true here, InvoiceSharingAccountAlreadySet
                    // and IsNameValid both receive false as their last flag.
                    KingConfig.InvoiceSharingUser = emptyKingConfig.InvoiceSharingUser;
                    KingConfig.InvoiceSharingPassword = emptyKingConfig.InvoiceSharingPassword;
                    KingConfig.InvoiceSharingApiKey = emptyKingConfig.InvoiceSharingApiKey;
                    KingConfig.Go2UBLAccount = emptyKingConfig.Go2UBLAccount;
                    KingConfig.Go2UBLKvK = emptyKingConfig.Go2UBLKvK;
                    // As with InvoiceSharingUser, the flag passed by the Go2UBLAccount setter is
                    // false at this point, since ProcessUBLInvoices was left unset.
                    KingConfig.Go2UBLPassword = emptyKingConfig.Go2UBLPassword;
                    KingConfig.StoreCoveUser = emptyKingConfig.StoreCoveUser;
                    KingConfig.StoreCovePassword = emptyKingConfig.StoreCovePassword;
                    KingConfig.StoreCoveApiKey = emptyKingConfig.StoreCoveApiKey;
                    KingConfig.PortalInvoiceHotFolderLocation = emptyKingConfig.PortalInvoiceHotFolderLocation;
                    KingConfig.PortalSalesInvoiceHotFolderLocation = emptyKingConfig.PortalSalesInvoiceHotFolderLocation;
                    KingConfig.PortalInternetbankingLocation = emptyKingConfig.PortalInternetbankingLocation;
                    KingConfig.EnableOrderMatching = emptyKingConfig.EnableOrderMatching;
                    KingConfig.EnableLedgerMatching = emptyKingConfig.EnableLedgerMatching;
                    KingConfig.LedgerMatchingLedgernumber = emptyKingConfig.LedgerMatchingLedgernumber;
                    KingConfig.LedgerMatchingLedgernumberSalesInvoice = emptyKingConfig.LedgerMatchingLedgernumberSalesInvoice;
                    KingConfig.EnableProjectMutations = emptyKingConfig.EnableProjectMutations;
                    // From this setting on, the setters return early when the value is unchanged.
                    // Copying blank values onto a fresh instance therefore assigns nothing and
                    // raises no notifications for these properties.
                    KingConfig.WorkflowCommentRequired = emptyKingConfig.WorkflowCommentRequired;
                    KingConfig.HideReferenceWhenBookingMade = emptyKingConfig.HideReferenceWhenBookingMade;
                    KingConfig.WarehouseDifferenceNotAllowed = emptyKingConfig.WarehouseDifferenceNotAllowed;
                    KingConfig.WarehouseDifferenceLimit = emptyKingConfig.WarehouseDifferenceLimit;
                    KingConfig.WarehouseEnterQuantities = emptyKingConfig.WarehouseEnterQuantities;
                    // Null assigned over null hits the equality guard and returns at once.
                    // WebserviceVersion stays null on the result rather than getting the V1
                    // default that GetAdminKingConfigByID gives the DEFAULT record.
                    KingConfig.WebserviceVersion = emptyKingConfig.WebserviceVersion;
                    KingConfig.WebserviceProtocol = emptyKingConfig.WebserviceProtocol;
                    // The three password setters also return early on null over null, so none of
                    // their IsNameValid branches run for a newly created administration.
                    KingConfig.PasswordOsp = emptyKingConfig.PasswordOsp;
                    KingConfig.PasswordRemoveInvoice = emptyKingConfig.PasswordRemoveInvoice;
                    KingConfig.PasswordTest = emptyKingConfig.PasswordTest;
                    KingConfig.TempPDFLocationSELVINIAServer = emptyKingConfig.TempPDFLocationSELVINIAServer;
                    KingConfig.AllowedToForwardInvoice = emptyKingConfig.AllowedToForwardInvoice;
                    KingConfig.ShowWorkflowRemarks = emptyKingConfig.ShowWorkflowRemarks;
                    KingConfig.EditInvoiceInKing = emptyKingConfig.EditInvoiceInKing;
                    KingConfig.EditApproversInDashboard = emptyKingConfig.EditApproversInDashboard;
                    KingConfig.SkipZeroSplitRow = emptyKingConfig.SkipZeroSplitRow;
                    KingConfig.RequireMinimumOneApprover = emptyKingConfig.RequireMinimumOneApprover;
                    KingConfig.ApproverCanAccessDashboard = emptyKingConfig.ApproverCanAccessDashboard;
                    KingConfig.WarehouseKingDagboekCode = emptyKingConfig.WarehouseKingDagboekCode;
                    // 0 over 0 returns early, so WarehouseReceiptMonths raises no notification
                    // here.
                    KingConfig.WarehouseReceiptMonths = emptyKingConfig.WarehouseReceiptMonths;
                    KingConfig.CustomDev_AdmiCode = emptyKingConfig.CustomDev_AdmiCode;
                    KingConfig.CustomDev_VRBuyingLedgerNumber = emptyKingConfig.CustomDev_VRBuyingLedgerNumber;
                    KingConfig.ExportInDateOrder = emptyKingConfig.ExportInDateOrder;
                    KingConfig.UseWarehouseReceiptDate = emptyKingConfig.UseWarehouseReceiptDate;
                    KingConfig.WarehouseReceiptNumberInDescription = emptyKingConfig.WarehouseReceiptNumberInDescription;
                    KingConfig.WarnForRequiredFields = emptyKingConfig.WarnForRequiredFields;
                    KingConfig.WarnForIBANRequired = emptyKingConfig.WarnForIBANRequired;
                    KingConfig.WarnForVATRequired = emptyKingConfig.WarnForVATRequired;
                    KingConfig.WarnForCompanyRequired = emptyKingConfig.WarnForCompanyRequired;
                    KingConfig.HideInvoiceBookingDateField = emptyKingConfig.HideInvoiceBookingDateField;
                    KingConfig.HideInvoiceCostBookingDateField = emptyKingConfig.HideInvoiceCostBookingDateField;
                    KingConfig.PriceDiffLedgerNumber = emptyKingConfig.PriceDiffLedgerNumber;
                    KingConfig.ProjectKingDagboekCode = emptyKingConfig.ProjectKingDagboekCode;
                }
            }
            catch (Exception ex)
            {
                // Logged and swallowed. Depending on where the exception occurred, the returned
                // object is the blank first instance or the partly filled second one.
                Console.WriteLine(ex.Message);
            }
            // The result is never null: either the blank instance or the mapped one.
            return KingConfig;
        }

        /// <summary>
        /// Returns lightweight instances for an overview. Only the settings in the initializer
        /// below are filled; all others keep their initial values. On any exception the result is
        /// the empty list, since the assignment happens only after ToList completes.
        /// </summary>
        public List<KingConfig> GetActiveAdminKingConfigs(long userid)
        {
            // Starts empty so the method never returns null.
            List<KingConfig> lKingConfig = new List<KingConfig>();
            try
            {
                // Each row's setters run as its instance is built. The ProcessUBLInvoices setter
                // writes ConfigValidation, so after this call that singleton holds the value from
                // the last row whose ProcessUBLInvoices was non-null. CustomDev is set before the
                // two CustomDev locations, so their CustomDev-dependent checks see the loaded
                // value. GetValueOrDefault turns a null counter into 0.
                lKingConfig =
                    DAL.KingConfigDAL.GetActiveAdminKingConfigs(userid).Select(
                        x =>
                            new KingConfig
                            {
                                ID = x.ID,
                                Actief = x.Actief,
                                AdmiDescription = x.AdmiDescription,
                                AdministratieCode = x.AdministratieCode,
                                CustomDev = x.CustomDev,
                                CustomDev_PDFLocation1 = x.CustomDev_PDFLocation1,
                                CustomDev_XMLLocation1 = x.CustomDev_XMLLocation1,
                                LocatiePDFScanBestanden = x.LocatiePDFScanBestanden,
                                LocatiePDFScanBestandenVerkoopfacturen = x.LocatiePDFScanBestandenVerkoopfacturen,
                                LastInvoiceID = x.LastInvoiceID.GetValueOrDefault(),
                                LastSalesInvoiceID = x.LastSalesInvoiceID.GetValueOrDefault(),
                                LastUBLInvoiceID = x.LastUBLInvoiceID.GetValueOrDefault(),
                                LastUBLSalesInvoiceID = x.LastUBLSalesInvoiceID.GetValueOrDefault(),
                                IsDefault = x.IsDefault,
                                UseCustomConfig = x.UseCustomConfig,
                                IsEnabled = x.IsEnabled,
                                ProcessSalesInvoices = x.ProcessSalesInvoices,
                                EnableWorkflow = x.EnableWorkflow,
                                LastInvoicePortalSync = x.LastInvoicePortalSync,
                                ProcessUBLInvoices = x.ProcessUBLInvoices,
                                UBLInvoiceLocation = x.UBLInvoiceLocation,
                                UBLSalesInvoiceLocation = x.UBLSalesInvoiceLocation,
                                InvoiceSharingApiKey = x.InvoiceSharingApiKey,
                                InvoiceSharingUser = x.InvoiceSharingUser,
                                InvoiceSharingPassword = x.InvoiceSharingPassword,
                                Go2UBLAccount = x.Go2UBLAccount,
                                Go2UBLKvK = x.Go2UBLKvK,
                                Go2UBLPassword = x.Go2UBLPassword,
                                StoreCoveUser = x.StoreCoveUser,
                                StoreCovePassword = x.StoreCovePassword,
                                StoreCoveApiKey = x.StoreCoveApiKey,
                                PortalInvoiceHotFolderLocation = x.PortalInvoiceHotFolderLocation,
                                PortalSalesInvoiceHotFolderLocation = x.PortalSalesInvoiceHotFolderLocation,
                                PortalInternetbankingLocation = x.PortalInternetbankingLocation,
                                TempPDFLocationSELVINIAServer = x.TempPDFLocationSELVINIAServer,
                                AnonimizeLogging = x.AnonimizeLogging
                            }).ToList();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            // Either the fully mapped list or the empty one; a partial list is never returned.
            return lKingConfig;
        }

        /// <summary>
        /// Always returns true. That includes a skipped blank description and a data-layer call
        /// that throws. Example: AdmiDescription "   " skips the call and still returns true. The
        /// instance property AdmiDescription is not touched.
        /// </summary>
        public static bool UpdateKingAdmiDescription(long KingConfigID, string AdmiDescription)
        {
            // Null, empty and whitespace-only descriptions are never sent, so this method cannot
            // clear a stored description.
            if (!String.IsNullOrWhiteSpace(AdmiDescription))
            {
                try
                {
                    // Any exception thrown by this call is discarded by the empty catch below.
                    DAL.KingConfigDAL.UpdateKingAdmiDescriptionAsync(KingConfigID, AdmiDescription);
                }
                catch (Exception)
                {
                }
            }
            // This return does not depend on the branch above, so callers cannot use it to detect
            // a failed update.
            return true;
        }

        /// <summary>
        /// Returns false only when the data-layer call throws. Skipped input still returns true.
        /// Example: JobNumber "" makes no call and returns true, while a throwing call returns
        /// false.
        /// </summary>
        public static bool UpdateKingJobNumber(long KingConfigID, Enums.Enums.KingJobType JobType, string JobNumber)
        {
            // Both the text GetDescription returns for JobType and the job number must be
            // non-blank. Otherwise nothing is written.
            if (!String.IsNullOrWhiteSpace(JobType.GetDescription()) && !String.IsNullOrWhiteSpace(JobNumber))
            {
                try
                {
                    DAL.KingConfigDAL.UpdateKingJobNumberAsync(KingConfigID, JobType, JobNumber);
                }
                catch (Exception)
                {
                    // The exception is discarded without logging. False is the only sign of the
                    // failure.
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Loads one configuration with every mapped setting. It then fills empty job numbers from
        /// the older fields, and gives the DEFAULT record webservice defaults. Every exception is
        /// swallowed, so the caller cannot tell a failed load from a missing record except by a
        /// blank result with ID 0.
        /// </summary>
        public KingConfig GetAdminKingConfigByID(long KingConfigID)
        {
            // Returned unchanged when the record is null or the load throws before the mapping
            // completes.
            KingConfig KingConfig = new KingConfig();

            try
            {
                // The only data-layer read here; everything below works on its result.
                DAL.KingConfigDAL kingconfigDAL = DAL.KingConfigDAL.GetAdminKingConfig(KingConfigID);
                // A null record skips both the mapping and the fallbacks, so the blank instance is
                // returned.
                if (kingconfigDAL != null)
                {
                    // Setters run in initializer order, and KingConfig gets the new object only
                    // after all of them finish, so a throwing setter leaves the blank instance.
                    // AdministratieCode comes before InvoiceSharingUser and Go2UBLAccount, and
                    // CustomDev before its locations. The sales fields come before
                    // ProcessSalesInvoices, AllowBlockInvoices before KingWebserviceLocation, and
                    // WebserviceVersion before the passwords. UseCustomConfig is not copied onto
                    // the result.
                    KingConfig = new KingConfig
                    {
                        ID = kingconfigDAL.ID,
                        Actief = kingconfigDAL.Actief,
                        AdmiDescription = kingconfigDAL.AdmiDescription,
                        AdministratieCode = kingconfigDAL.AdministratieCode,
                        ArchiefstukOpmerkingveld = kingconfigDAL.ArchiefstukOpmerkingveld,
                        CustomBoekingsgangDescription = kingconfigDAL.CustomBoekingsgangDescription,
                        CustomDescription = kingconfigDAL.CustomDescription,
                        CustomJournalRowDescription = kingconfigDAL.CustomJournalRowDescription,
                        CustomPaymentDescription = kingconfigDAL.CustomPaymentDescription,
                        DefaultTegenrekening = kingconfigDAL.DefaultTegenrekening,
                        KingDagboekCode = kingconfigDAL.KingDagboekCode,
                        KingDigitaalArchiefCode = kingconfigDAL.KingDigitaalArchiefCode,
                        KingJobNummerDigitaalArchief = kingconfigDAL.KingJobNummerDigitaalArchief,
                        KingJobNummerJournaalposten = kingconfigDAL.KingJobNummerJournaalposten,
                        LocatiePDFScanBestanden = kingconfigDAL.LocatiePDFScanBestanden,
                        SetDefaultTegenrekening = kingconfigDAL.SetDefaultTegenrekening,
                        SetMiscCreditor = kingconfigDAL.SetMiscCreditor,
                        UseSystemDate = kingconfigDAL.UseSystemDate,
                        ImportInProgress = kingconfigDAL.ImportInProgress,
                        ImportStartDateTime = kingconfigDAL.ImportStartDateTime,
                        CustomDev = kingconfigDAL.CustomDev,
                        CustomDev_PDFLocation1 = kingconfigDAL.CustomDev_PDFLocation1,
                        CustomDev_XMLLocation1 = kingconfigDAL.CustomDev_XMLLocation1,
                        KingDagboekCodeVerkoopfacturen = kingconfigDAL.KingDagboekCodeVerkoopfacturen,
                        LocatiePDFScanBestandenVerkoopfacturen = kingconfigDAL.LocatiePDFScanBestandenVerkoopfacturen,
                        DefaultMiscCreditorSalesInvoice = kingconfigDAL.DefaultMiscCreditorSalesInvoice,
                        SetDefaultTegenrekeningSalesInvoice = kingconfigDAL.SetDefaultTegenrekeningSalesInvoice,
                        DefaultTegenrekeningSalesInvoice = kingconfigDAL.DefaultTegenrekeningSalesInvoice,
                        ProcessSalesInvoices = kingconfigDAL.ProcessSalesInvoices,
                        KingDigitaalArchiefsoortCodeSalesInvoice = kingconfigDAL.KingDigitaalArchiefsoortCodeSalesInvoice,
                        KingJobNumberExportCreditors = kingconfigDAL.KingJobNumberExportCreditors,
                        KingJobNumberExportDebtors = kingconfigDAL.KingJobNumberExportDebtors,
                        AllowNewRelations = kingconfigDAL.AllowNewRelations,
                        LastInvoiceID = kingconfigDAL.LastInvoiceID.GetValueOrDefault(),
                        LastSalesInvoiceID = kingconfigDAL.LastSalesInvoiceID.GetValueOrDefault(),
                        LastUBLInvoiceID = kingconfigDAL.LastUBLInvoiceID.GetValueOrDefault(),
                        LastUBLSalesInvoiceID = kingconfigDAL.LastUBLSalesInvoiceID.GetValueOrDefault(),
                        IsDefault = kingconfigDAL.IsDefault,
                        AllowBlockInvoices = kingconfigDAL.AllowBlockInvoices,
                        KingWebserviceLocation = kingconfigDAL.KingWebserviceLocation,
                        IsEnabled = kingconfigDAL.IsEnabled,
                        KingJobNumberExportLedgers = kingconfigDAL.KingJobNumberExportLedgers,
                        WorkflowKeepBlockWhenApproved = kingconfigDAL.WorkflowKeepBlockWhenApproved,
                        WorkflowMaxDays = kingconfigDAL.WorkflowMaxDays,
                        WorkflowOverruleStatus = kingconfigDAL.WorkflowOverruleStatus,
                        EnableWorkflow = kingconfigDAL.EnableWorkflow,
                        ExportAsOneBG = kingconfigDAL.ExportAsOneBG,
                        ManualItemNumber = kingconfigDAL.ManualItemNumber,
                        ManualItemNumberSalesInvoices = kingconfigDAL.ManualItemNumberSalesInvoices,
                        ManualItemNumberISExternalInvoiceID = kingconfigDAL.ManualItemNumberISExternalInvoiceID,
                        SalesInvoiceStripKingNumber = kingconfigDAL.SalesInvoiceStripKingNumber,
                        NoneVATCompany = kingconfigDAL.NoneVATCompany,
                        ArchiveJobNumber = kingconfigDAL.ArchiveJobNumber,
                        JournalJobNumber = kingconfigDAL.JournalJobNumber,
                        CreditorJobNumber = kingconfigDAL.CreditorJobNumber,
                        DebtorJobNumber = kingconfigDAL.DebtorJobNumber,
                        LedgerJobNumber = kingconfigDAL.LedgerJobNumber,
                        ProjectMutationJobNumber = kingconfigDAL.ProjectMutationJobNumber,
                        KingWebservicePort = kingconfigDAL.KingWebservicePort,
                        ProcessPaymentDiscounts = kingconfigDAL.ProcessPaymentDiscounts,
                        PaymentDiscountDefaultDescription = kingconfigDAL.PaymentDiscountDefaultDescription,
                        PaymentCreditReductionDefaultDescription = kingconfigDAL.PaymentCreditReductionDefaultDescription,
                        ProcessGAccounts = kingconfigDAL.ProcessGAccounts,
                        ProcessUBLInvoices = kingconfigDAL.ProcessUBLInvoices,
                        GAccountVRName = kingconfigDAL.GAccountVRName,
                        GAccountPercentageVRName = kingconfigDAL.GAccountPercentageVRName,
                        GAccountDefaultDescription = kingconfigDAL.GAccountDefaultDescription,
                        SplitRowsVATIncluded = kingconfigDAL.SplitRowsVATIncluded,
                        SplitRowsVATIncludedSalesInvoices = kingconfigDAL.SplitRowsVATIncludedSalesInvoices,
                        EnableWorkflowTemporaryPDFLocation = kingconfigDAL.EnableWorkflowTemporaryPDFLocation,
                        WorkflowTemporaryPDFLocation = kingconfigDAL.WorkflowTemporaryPDFLocation,
                        CalcPaymentDiscountOnTaxIncluded = kingconfigDAL.CalcPaymentDiscountOnTaxIncluded,
                        LastInvoicePortalSync = kingconfigDAL.LastInvoicePortalSync,
                        UBLInvoiceLocation = kingconfigDAL.UBLInvoiceLocation,
                        UBLSalesInvoiceLocation = kingconfigDAL.UBLSalesInvoiceLocation,
                        InvoiceSharingUser = kingconfigDAL.InvoiceSharingUser,
                        InvoiceSharingPassword = kingconfigDAL.InvoiceSharingPassword,
                        InvoiceSharingApiKey = kingconfigDAL.InvoiceSharingApiKey,
                        Go2UBLAccount = kingconfigDAL.Go2UBLAccount,
                        Go2UBLKvK = kingconfigDAL.Go2UBLKvK,
                        Go2UBLPassword = kingconfigDAL.Go2UBLPassword,
                        StoreCoveUser = kingconfigDAL.StoreCoveUser,
                        StoreCovePassword = kingconfigDAL.StoreCovePassword,
                        StoreCoveApiKey = kingconfigDAL.StoreCoveApiKey,
                        PortalInvoiceHotFolderLocation = kingconfigDAL.PortalInvoiceHotFolderLocation,
                        PortalSalesInvoiceHotFolderLocation = kingconfigDAL.PortalSalesInvoiceHotFolderLocation,
                        PortalInternetbankingLocation = kingconfigDAL.PortalInternetbankingLocation,
                        EnableOrderMatching = kingconfigDAL.EnableOrderMatching,
                        EnableLedgerMatching = kingconfigDAL.EnableLedgerMatching,
                        EnableProjectMutations = kingconfigDAL.EnableProjectMutations,
                        LedgerMatchingLedgernumber = kingconfigDAL.LedgerMatchingLedgernumber,
                        LedgerMatchingLedgernumberSalesInvoice = kingconfigDAL.LedgerMatchingLedgernumberSalesInvoice,
                        WorkflowCommentRequired = kingconfigDAL.WorkflowCommentRequired,
                        HideReferenceWhenBookingMade = kingconfigDAL.HideReferenceWhenBookingMade,
                        WarehouseDifferenceNotAllowed = kingconfigDAL.WarehouseDifferenceNotAllowed,
                        WarehouseDifferenceLimit = kingconfigDAL.WarehouseDifferenceLimit,
                        WarehouseEnterQuantities = kingconfigDAL.WarehouseEnterQuantities,
                        WebserviceVersion = kingconfigDAL.WebserviceVersion,
                        WebserviceProtocol = kingconfigDAL.WebserviceProtocol,
                        PasswordOsp = kingconfigDAL.PasswordOsp,
                        PasswordRemoveInvoice = kingconfigDAL.PasswordRemoveInvoice,
                        PasswordTest = kingconfigDAL.PasswordTest,
                        TempPDFLocationSELVINIAServer = kingconfigDAL.TempPDFLocationSELVINIAServer,
                        AllowedToForwardInvoice = kingconfigDAL.AllowedToForwardInvoice,
                        ShowWorkflowRemarks = kingconfigDAL.ShowWorkflowRemarks,
                        EditInvoiceInKing = kingconfigDAL.EditInvoiceInKing,
                        EditApproversInDashboard = kingconfigDAL.EditApproversInDashboard,
                        SkipZeroSplitRow = kingconfigDAL.SkipZeroSplitRow,
                        RequireMinimumOneApprover = kingconfigDAL.RequireMinimumOneApprover,
                        ApproverCanAccessDashboard = kingconfigDAL.ApproverCanAccessDashboard,
                        WarehouseKingDagboekCode = kingconfigDAL.WarehouseKingDagboekCode,
                        WarehouseReceiptMonths = kingconfigDAL.WarehouseReceiptMonths,
                        CustomDev_AdmiCode = kingconfigDAL.CustomDev_AdmiCode,
                        CustomDev_VRBuyingLedgerNumber = kingconfigDAL.CustomDev_VRBuyingLedgerNumber,
                        ExportInDateOrder = kingconfigDAL.ExportInDateOrder,
                        UseWarehouseReceiptDate = kingconfigDAL.UseWarehouseReceiptDate,
                        WarehouseReceiptNumberInDescription = kingconfigDAL.WarehouseReceiptNumberInDescription,
                        WarnForRequiredFields = kingconfigDAL.WarnForRequiredFields,
                        WarnForIBANRequired = kingconfigDAL.WarnForIBANRequired,
                        WarnForVATRequired = kingconfigDAL.WarnForVATRequired,
                        WarnForCompanyRequired = kingconfigDAL.WarnForCompanyRequired,
                        HideInvoiceBookingDateField = kingconfigDAL.HideInvoiceBookingDateField,
                        HideInvoiceCostBookingDateField = kingconfigDAL.HideInvoiceCostBookingDateField,
                        PriceDiffLedgerNumber = kingconfigDAL.PriceDiffLedgerNumber,
                        ProjectKingDagboekCode = kingconfigDAL.ProjectKingDagboekCode
                    };

                    // The fallback applies to the record whose code is exactly "DEFAULT" and to
                    // records whose UseCustomConfig is exactly true. Other administrations keep
                    // their job numbers as stored, null included. The condition reads
                    // kingconfigDAL, because the result has no UseCustomConfig value.
                    if ((kingconfigDAL.AdministratieCode == "DEFAULT") || (kingconfigDAL.UseCustomConfig == true))
                    {
                        // Only null and the exact text "0" count as empty. Values such as "", "00"
                        // or "000" are kept as they are.
                        if ((KingConfig.ArchiveJobNumber == null) || (KingConfig.ArchiveJobNumber == "0"))
                        {
                            // The older field must hold non-blank text, otherwise ArchiveJobNumber
                            // stays null or "0".
                            if (!String.IsNullOrWhiteSpace(KingConfig.KingJobNummerDigitaalArchief))
                            {
                                // Convert.ToInt32 accepts surrounding whitespace and a sign. "D3"
                                // pads to at least three digits: " 5 " becomes "005" and 1234
                                // stays "1234". Text that is not a number throws, and the empty
                                // catch below then skips the remaining fallbacks and the DEFAULT
                                // webservice defaults. The ArchiveJobNumber setter also calls
                                // IsNameValid with the new text.
                                KingConfig.ArchiveJobNumber = Convert.ToInt32(KingConfig.KingJobNummerDigitaalArchief).ToString("D3");
                            }
                        }

                        // Same rule for the journal job: null or "0" is replaced from
                        // KingJobNummerJournaalposten.
                        if ((KingConfig.JournalJobNumber == null) || (KingConfig.JournalJobNumber == "0"))
                        {
                            if (!String.IsNullOrWhiteSpace(KingConfig.KingJobNummerJournaalposten))
                            {
                                // Example: KingJobNummerJournaalposten "42" gives "042". The
                                // JournalJobNumber setter then notifies and calls IsNameValid.
                                KingConfig.JournalJobNumber = Convert.ToInt32(KingConfig.KingJobNummerJournaalposten).ToString("D3");
                            }
                        }

                        // Creditor export job: null or "0" is replaced from
                        // KingJobNumberExportCreditors.
                        if ((KingConfig.CreditorJobNumber == null) || (KingConfig.CreditorJobNumber == "0"))
                        {
                            if (!String.IsNullOrWhiteSpace(KingConfig.KingJobNumberExportCreditors))
                            {
                                // Example: "7" becomes "007". CreditorJobNumber's setter only
                                // notifies; it makes no IsNameValid call.
                                KingConfig.CreditorJobNumber = Convert.ToInt32(KingConfig.KingJobNumberExportCreditors).ToString("D3");
                            }
                        }

                        // Debtor export job: null or "0" is replaced from
                        // KingJobNumberExportDebtors.
                        if ((KingConfig.DebtorJobNumber == null) || (KingConfig.DebtorJobNumber == "0"))
                        {
                            if (!String.IsNullOrWhiteSpace(KingConfig.KingJobNumberExportDebtors))
                            {
                                // A value too large for an int, such as "99999999999", throws
                                // OverflowException. It is swallowed below like a format error.
                                KingConfig.DebtorJobNumber = Convert.ToInt32(KingConfig.KingJobNumberExportDebtors).ToString("D3");
                            }
                        }

                        // Ledger export job: the last of the five fallbacks, fed by
                        // KingJobNumberExportLedgers.
                        if ((KingConfig.LedgerJobNumber == null) || (KingConfig.LedgerJobNumber == "0"))
                        {
                            if (!String.IsNullOrWhiteSpace(KingConfig.KingJobNumberExportLedgers))
                            {
                                // Example: "12" becomes "012". An exception in any earlier
                                // fallback means this line never runs.
                                KingConfig.LedgerJobNumber = Convert.ToInt32(KingConfig.KingJobNumberExportLedgers).ToString("D3");
                            }
                        }
                    }

                    // Only the record with the exact code "DEFAULT" gets webservice defaults.
                    // Other administrations keep blank values.
                    if (kingconfigDAL.AdministratieCode == "DEFAULT")
                    {
                        // The password setters ran during the initializer while WebserviceVersion
                        // still held the stored blank. A blank version makes them take the non-V2
                        // branch, and filling in V1 here does not rerun them.
                        if (string.IsNullOrWhiteSpace(KingConfig.WebserviceVersion)) { KingConfig.WebserviceVersion = "V1"; }
                        if (string.IsNullOrWhiteSpace(KingConfig.WebserviceProtocol)) { KingConfig.WebserviceProtocol = "http://"; }
                    }
                }
            }
            catch (Exception)
            {
            }
            // The instance returned is either blank, or mapped with the fallbacks applied up to
            // the point where an exception occurred.
            return KingConfig;
        }

        #endregion

        #endregion

        #region Main

        /// <summary>
        /// The record key. Loaders copy it, SaveConfiguration sends it back, and the blank instance
        /// returned on failure carries 0.
        /// </summary>
        public long ID { get; set; }
        /// <summary>
        /// A plain auto-property with no notification. Every loader and SaveConfiguration copy it.
        /// </summary>
        public Boolean? Actief { get; set; }

        /// <summary>
        /// Unlike the plain ODBCConnectionString below, this property notifies on every assignment.
        /// </summary>
        public string ODBCFound
        {
            get { return _ODBCFound; }
            set
            {
                _ODBCFound = value;
                OnPropertyChanged("ODBCFound");
            }
        }

        /// <summary>
        /// Neither loaded nor saved by the methods in this class.
        /// </summary>
        public string ODBCConnectionString { get; set; }

        /// <summary>
        /// Performs no check itself and always returns true. It only calls OnPropertyChanged for
        /// six property names, so anything listening for those names is prompted to read them
        /// again.
        /// </summary>
        public Boolean AreFieldsValid() 
        {
            // Three location properties are notified. LocatieKingjobexe is never loaded here, so a
            // listener sees whatever a caller last set.
            OnPropertyChanged("LocatieKingjobexe");
            OnPropertyChanged("LocatiePDFScanBestandenVerkoopfacturen");
            OnPropertyChanged("LocatiePDFScanBestanden");

            OnPropertyChanged("ArchiveJobNumber");
            OnPropertyChanged("ArchiveJobFilename");

            OnPropertyChanged("JournalJobNumber");
            OnPropertyChanged("JournalJobFilename");

            // Independent of every property value. Callers cannot use the result to gate a save.
            return true; 
        }

        #endregion
        #region Settings
        #region (5) Algemeen

        /// <summary>
        /// The attribute does not initialize the field. The bool starts false because it is a bool.
        /// </summary>
        [DefaultValue(false)]
        private bool _isDirty;
        public bool isDirty
        {
            get { return _isDirty; }
            set { _isDirty = value; }
        }

        private string _administratieCode;
        /// <summary>
        /// Notifies before validating. The InvoiceSharingUser and Go2UBLAccount setters also pass
        /// AdministratieCode to their checks, but changing AdministratieCode later does not rerun
        /// those checks.
        /// </summary>
        public string AdministratieCode { get { return _administratieCode; } set { _administratieCode = value; OnPropertyChanged("AdministratieCode"); IsNameValid("AdministratieCode", value, false); } }
        private string _archiefstukOpmerkingveld;
        public string ArchiefstukOpmerkingveld { get { return _archiefstukOpmerkingveld; } set { _archiefstukOpmerkingveld = value; OnPropertyChanged("ArchiefstukOpmerkingveld"); IsNameValid("ArchiefstukOpmerkingveld", value, false); } }
        /// <summary>
        /// Despite DefaultValue(true), the property reads null until something assigns it. No
        /// loader in this class does.
        /// </summary>
        [DefaultValue(true)]
        public Boolean? BTWHulprekeningCrediteur { get { return _BTWHulprekeningCrediteur; } set { _BTWHulprekeningCrediteur = value; OnPropertyChanged("BTWHulprekeningCrediteur"); } }
        [DefaultValue(true)]
        public Boolean? BTWHulprekeningCrediteurSalesInvoice { get { return _BTWHulprekeningCrediteurSalesInvoice; } set { _BTWHulprekeningCrediteurSalesInvoice = value; OnPropertyChanged("BTWHulprekeningCrediteurSalesInvoice"); } }
        private string _customBoekingsgangDescription;
        /// <summary>
        /// Like the other description setters here, it calls IsNameValid after notifying and gives
        /// false as the third argument.
        /// </summary>
        public string CustomBoekingsgangDescription { get { return _customBoekingsgangDescription; } set { _customBoekingsgangDescription = value; OnPropertyChanged("CustomBoekingsgangDescription"); IsNameValid("CustomBoekingsgangDescription", value, false); } }
        private string _customDescription;
        public string CustomDescription { get { return _customDescription; } set { _customDescription = value; OnPropertyChanged("CustomDescription"); IsNameValid("CustomDescription", value, false); } }
        private string _customJournalRowDescription;
        public string CustomJournalRowDescription { get { return _customJournalRowDescription; } set { _customJournalRowDescription = value; OnPropertyChanged("CustomJournalRowDescription"); IsNameValid("CustomJournalRowDescription", value, false); } }
        private Boolean? _ManualItemNumber;
        /// <summary>
        /// The ManualItemNumber flags and NoneVATCompany below only store and notify. They are
        /// loaded by GetAdminKingConfigByID and saved by SaveConfiguration, but
        /// CreateAdminConfiguration takes them from the blank instance.
        /// </summary>
        public Boolean? ManualItemNumber { get { return _ManualItemNumber; } set { _ManualItemNumber = value; OnPropertyChanged("ManualItemNumber"); } }
        private Boolean? _ManualItemNumberSalesInvoices;
        public Boolean? ManualItemNumberSalesInvoices { get { return _ManualItemNumberSalesInvoices; } set { _ManualItemNumberSalesInvoices = value; OnPropertyChanged("ManualItemNumberSalesInvoices"); } }
        private Boolean? _ManualItemNumberISExternalInvoiceID;
        public Boolean? ManualItemNumberISExternalInvoiceID { get { return _ManualItemNumberISExternalInvoiceID; } set { _ManualItemNumberISExternalInvoiceID = value; OnPropertyChanged("ManualItemNumberISExternalInvoiceID"); } }
        private Boolean? _SalesInvoiceStripKingNumber;
        public Boolean? SalesInvoiceStripKingNumber { get { return _SalesInvoiceStripKingNumber; } set { _SalesInvoiceStripKingNumber = value; OnPropertyChanged("SalesInvoiceStripKingNumber"); } }
        private Boolean? _NoneVATCompany;
        public Boolean? NoneVATCompany { get { return _NoneVATCompany; } set { _NoneVATCompany = value; OnPropertyChanged("NoneVATCompany"); } }
        private string _customPaymentDescription;
        public string CustomPaymentDescription { get { return _customPaymentDescription; } set { _customPaymentDescription = value; OnPropertyChanged("CustomPaymentDescription"); IsNameValid("CustomPaymentDescription", value, false); } }
        private string _defaultTegenrekening;
        /// <summary>
        /// Stores and notifies only. Unlike KingDagboekCode it makes no IsNameValid call, so a
        /// blank value is not checked here.
        /// </summary>
        public string DefaultTegenrekening { get { return _defaultTegenrekening; } set { _defaultTegenrekening = value; OnPropertyChanged("DefaultTegenrekening"); } }
        private string _kingDagboekCode;
        /// <summary>
        /// Called on every assignment, including repeated assignments of the same value, because
        /// this setter has no equality guard.
        /// </summary>
        public string KingDagboekCode { get { return _kingDagboekCode; } set { _kingDagboekCode = value; OnPropertyChanged("KingDagboekCode"); IsNameValid("KingDagboekCode", value, false); } }
        private string _kingDigitaalArchiefCode;
        public string KingDigitaalArchiefCode { get { return _kingDigitaalArchiefCode; } set { _kingDigitaalArchiefCode = value; OnPropertyChanged("KingDigitaalArchiefCode"); IsNameValid("KingDigitaalArchiefCode", value, false); } }
        private string _kingJobFoutlogDigitaalArchief;
        /// <summary>
        /// The Foutlog paths only store and notify, and CreateAdminConfiguration does not map them.
        /// </summary>
        public string KingJobFoutlogDigitaalArchief { get { return _kingJobFoutlogDigitaalArchief; } set { _kingJobFoutlogDigitaalArchief = value; OnPropertyChanged("KingJobFoutlogDigitaalArchief"); } }
        private string _kingJobFoutlogJournaal;
        public string KingJobFoutlogJournaal { get { return _kingJobFoutlogJournaal; } set { _kingJobFoutlogJournaal = value; OnPropertyChanged("KingJobFoutlogJournaal"); } }
        private string _kingJobNummerDigitaalArchief;
        public string KingJobNummerDigitaalArchief { get { return _kingJobNummerDigitaalArchief; } set { _kingJobNummerDigitaalArchief = value; OnPropertyChanged("KingJobNummerDigitaalArchief"); } }
        private string _kingJobNummerJournaalposten;
        public string KingJobNummerJournaalposten { get { return _kingJobNummerJournaalposten; } set { _kingJobNummerJournaalposten = value; OnPropertyChanged("KingJobNummerJournaalposten"); } }
        /// <summary>
        /// Validated on every assignment, but no loader or SaveConfiguration copies it, so its
        /// value comes only from callers.
        /// </summary>
        public string LocatieKingjobexe { get { return _locatieKingjobexe; } set { _locatieKingjobexe = value; OnPropertyChanged("LocatieKingjobexe"); IsNameValid("LocatieKingjobexe", value, false); } }
        private string _locatiePDFScanBestanden;
        public string LocatiePDFScanBestanden { get { return _locatiePDFScanBestanden; } set { _locatiePDFScanBestanden = value; OnPropertyChanged("LocatiePDFScanBestanden"); IsNameValid("LocatiePDFScanBestanden", value, false); } }
        // Eigen BTW ID
        private string _ownVATID;
        /// <summary>
        /// Validated like AdministratieCode, yet absent from SaveConfiguration and the loaders.
        /// </summary>
        public string OwnVATID { get { return _ownVATID; } set { _ownVATID = value; OnPropertyChanged("OwnVATID"); IsNameValid("OwnVATID", value, false); } }
        /// <summary>
        /// DefaultValue(false) has no effect on the field, which starts null.
        /// </summary>
        [DefaultValue(false)]
        public Boolean? SetDefaultTegenrekening { get { return _setDefaultTegenrekening; } set { _setDefaultTegenrekening = value; OnPropertyChanged("SetDefaultTegenrekening"); } }
        /// <summary>
        /// Despite the Set prefix, this is a plain string setting that only stores and notifies.
        /// </summary>
        public string SetMiscCreditor { get { return _setMiscCreditor; } set { _setMiscCreditor = value; OnPropertyChanged("SetMiscCreditor"); } }
        [DefaultValue(false)]
        public Boolean? UseSystemDate { get { return _useSystemDate; } set { _useSystemDate = value; OnPropertyChanged("UseSystemDate"); } }

        /// <summary>
        /// Plain auto-properties filled by CreateAdminConfiguration and GetAdminKingConfigByID.
        /// They are written to the store only through the static SaveImportInProgressStatus, never
        /// by SaveConfiguration.
        /// </summary>
        public Boolean? ImportInProgress { get; set; }
        public DateTime ImportStartDateTime { get; set; }
        /// <summary>
        /// Plain auto-property that must be set before CustomDev_PDFLocation1 and
        /// CustomDev_XMLLocation1 for those setters to see it. GetActiveAdminKingConfigs and
        /// GetAdminKingConfigByID load it; CreateAdminConfiguration and SaveConfiguration do not
        /// copy it.
        /// </summary>
        public string CustomDev { get; set; }

        private string _customDev_PDFLocation1;
        /// <summary>
        /// IsNameValid runs only when CustomDev equals one specific literal. For any other value,
        /// null included, the location is stored and notified but not checked.
        /// </summary>
        public string CustomDev_PDFLocation1 { get { return _customDev_PDFLocation1; } set { _customDev_PDFLocation1 = value; OnPropertyChanged("CustomDev_PDFLocation1"); if (CustomDev == "Jaguar_2013_19_04") { IsNameValid("CustomDev_PDFLocation1", value, false); } } }
        private string _customDev_XMLLocation1;
        /// <summary>
        /// Same CustomDev condition as the PDF location above. Changing CustomDev afterwards does
        /// not rerun this check.
        /// </summary>
        public string CustomDev_XMLLocation1 { get { return _customDev_XMLLocation1; } set { _customDev_XMLLocation1 = value; OnPropertyChanged("CustomDev_XMLLocation1"); if (CustomDev == "Jaguar_2013_19_04") { IsNameValid("CustomDev_XMLLocation1", value, false); } } }
        /// <summary>
        /// The check needs ProcessSalesInvoices exactly true and the SalesInvoicesLicense flag of
        /// the SELVINIALicense singleton, read on every assignment. Example: with
        /// ProcessSalesInvoices null the value is stored without IsNameValid.
        /// </summary>
        public string KingDagboekCodeVerkoopfacturen { get { return _kingDagboekCodeVerkoopfacturen; } set { _kingDagboekCodeVerkoopfacturen = value; OnPropertyChanged("KingDagboekCodeVerkoopfacturen"); if (this.ProcessSalesInvoices == true && SELVINIA.Common.Singletons.SELVINIALicense.Instance.SalesInvoicesLicense) { IsNameValid("KingDagboekCodeVerkoopfacturen", value, false); } } }
        public string LocatiePDFScanBestandenVerkoopfacturen { get { return _locatiePDFScanBestandenVerkoopfacturen; } set { _locatiePDFScanBestandenVerkoopfacturen = value; OnPropertyChanged("LocatiePDFScanBestandenVerkoopfacturen"); if (this.ProcessSalesInvoices == true && SELVINIA.Common.Singletons.SELVINIALicense.Instance.SalesInvoicesLicense) { IsNameValid("LocatiePDFScanBestandenVerkoopfacturen", value, false); } } }
        /// <summary>
        /// Only stores and notifies. It is never validated, whatever ProcessSalesInvoices holds.
        /// </summary>
        public string DefaultMiscCreditorSalesInvoice { get { return _defaultMiscCreditorSalesInvoice; } set { _defaultMiscCreditorSalesInvoice = value; OnPropertyChanged("DefaultMiscCreditorSalesInvoice"); } }
        [DefaultValue(false)]
        public Boolean? SetDefaultTegenrekeningSalesInvoice { get { return _setDefaultTegenrekeningSalesInvoice; } set { _setDefaultTegenrekeningSalesInvoice = value; OnPropertyChanged("SetDefaultTegenrekeningSalesInvoice"); } }
        public string DefaultTegenrekeningSalesInvoice { get { return _defaultTegenrekeningSalesInvoice; } set { _defaultTegenrekeningSalesInvoice = value; OnPropertyChanged("DefaultTegenrekeningSalesInvoice"); } }
        /// <summary>
        /// Every assignment, true, false or null, calls IsNameValid for the three sales-invoice
        /// fields. It does so without the license check those fields apply in their own setters.
        /// Example: setting false still passes all three current values to IsNameValid.
        /// </summary>
        [DefaultValue(false)]
        public Boolean? ProcessSalesInvoices { get { return _processSalesInvoices; } set { _processSalesInvoices = value; OnPropertyChanged("ProcessSalesInvoices"); IsNameValid("KingDagboekCodeVerkoopfacturen", this.KingDagboekCodeVerkoopfacturen, false); IsNameValid("KingDigitaalArchiefsoortCodeSalesInvoice", this.KingDigitaalArchiefsoortCodeSalesInvoice, false); IsNameValid("LocatiePDFScanBestandenVerkoopfacturen", this.LocatiePDFScanBestandenVerkoopfacturen, false); } }
        public string KingDigitaalArchiefsoortCodeSalesInvoice { get { return _kingDigitaalArchiefsoortCodeSalesInvoice; } set { _kingDigitaalArchiefsoortCodeSalesInvoice = value; OnPropertyChanged("KingDigitaalArchiefsoortCodeSalesInvoice"); if (this.ProcessSalesInvoices == true && SELVINIA.Common.Singletons.SELVINIALicense.Instance.SalesInvoicesLicense) { IsNameValid("KingDigitaalArchiefsoortCodeSalesInvoice", value, false); } } }
        /// <summary>
        /// These export numbers feed the CreditorJobNumber and DebtorJobNumber fallback in
        /// GetAdminKingConfigByID, which needs text Convert.ToInt32 can parse.
        /// </summary>
        public string KingJobNumberExportCreditors { get { return _kingJobNumberExportCreditors; } set { _kingJobNumberExportCreditors = value; OnPropertyChanged("KingJobNumberExportCreditors"); } }
        public string KingJobFoutLogCreditors { get { return _kingJobFoutLogCreditors; } set { _kingJobFoutLogCreditors = value; OnPropertyChanged("KingJobFoutLogCreditors"); } }
        public string KingJobNumberExportDebtors { get { return _kingJobNumberExportDebtors; } set { _kingJobNumberExportDebtors = value; OnPropertyChanged("KingJobNumberExportDebtors"); } }
        public string KingJobFoutLogDebtors { get { return _kingJobFoutLogDebtors; } set { _kingJobFoutLogDebtors = value; OnPropertyChanged("KingJobFoutLogDebtors"); } }
        /// <summary>
        /// Feeds the LedgerJobNumber fallback. It is the last field CreateAdminConfiguration takes
        /// from the record.
        /// </summary>
        private string _KingJobNumberExportLedgers;
        public string KingJobNumberExportLedgers { get { return _KingJobNumberExportLedgers; } set { _KingJobNumberExportLedgers = value; OnPropertyChanged("KingJobNumberExportLedgers"); } }
        private string _KingJobFoutLogLedgers;
        public string KingJobFoutLogLedgers { get { return _KingJobFoutLogLedgers; } set { _KingJobFoutLogLedgers = value; OnPropertyChanged("KingJobFoutLogLedgers"); } }
        /// <summary>
        /// Not loaded or saved by any method in this class.
        /// </summary>
        private string _KingJobFoutLogProjectMutations;
        public string KingJobFoutLogProjectMutations { get { return _KingJobFoutLogProjectMutations; } set { _KingJobFoutLogProjectMutations = value; OnPropertyChanged("KingJobFoutLogProjectMutations"); } }
        /// <summary>
        /// Declared Boolean? with DefaultValue(false), but it reads null until assigned.
        /// </summary>
        [DefaultValue(false)]
        public Boolean? AllowNewRelations { get { return _allowNewRelations; } set { _allowNewRelations = value; OnPropertyChanged("AllowNewRelations"); } }
        /// <summary>
        /// No range check, so negative values and 0 are stored as given.
        /// </summary>
        public int WorkflowMaxDays { get { return _WorkflowMaxDays; } set { _WorkflowMaxDays = value; OnPropertyChanged("WorkflowMaxDays"); } }
        public Boolean? WorkflowOverruleStatus { get { return _WorkflowOverruleStatus; } set { _WorkflowOverruleStatus = value; OnPropertyChanged("WorkflowOverruleStatus"); } }
        public Boolean? WorkflowKeepBlockWhenApproved { get { return _WorkflowKeepBlockWhenApproved; } set { _WorkflowKeepBlockWhenApproved = value; OnPropertyChanged("WorkflowKeepBlockWhenApproved"); } }
        public Boolean? EnableWorkflow { get { return _EnableWorkflow; } set { _EnableWorkflow = value; OnPropertyChanged("EnableWorkflow"); } }
        public Boolean? ExportAsOneBG { get { return _ExportAsOneBG; } set { _ExportAsOneBG = value; OnPropertyChanged("ExportAsOneBG"); } }

        /// <summary>
        /// Plain long? auto-properties with no notification. The loaders use GetValueOrDefault, so
        /// a null counter in the record arrives as 0, not null.
        /// </summary>
        public long? LastInvoiceID { get; set; }
        public long? LastSalesInvoiceID { get; set; }
        public long? LastUBLInvoiceID { get; set; }
        public long? LastUBLSalesInvoiceID { get; set; }
        /// <summary>
        /// Copied by the full loaders and saved back by SaveConfiguration. The static
        /// SaveLastInvoicePortalSync writes it without touching this property.
        /// </summary>
        public DateTime? LastInvoicePortalSync { get; set; }
        /// <summary>
        /// SaveConfiguration tests this with == true, so null behaves as non-default there.
        /// </summary>
        public Boolean? IsDefault { get; set; }
        public Boolean? IsEnabled { get; set; }
        /// <summary>
        /// SaveConfiguration overrides this value rather than reading it. GetAdminKingConfigByID
        /// reads the record's flag for its fallback but never sets this property, and
        /// CreateAdminConfiguration forces it to true.
        /// </summary>
        public Boolean? UseCustomConfig { get; set; }

        /// <summary>
        /// A null value only stores and notifies. A non-null value is written to the process-wide
        /// ConfigValidation singleton, then KingWebserviceLocation and KingWebservicePort are
        /// reassigned to themselves so their IsNameValid calls run again. Every instance that loads
        /// a non-null value overwrites the singleton.
        /// </summary>
        [DefaultValue(false)]
        public Boolean? AllowBlockInvoices { get { return _allowBlockInvoices; } set { _allowBlockInvoices = value; OnPropertyChanged("AllowBlockInvoices"); if (value != null) { SELVINIA.Common.Singletons.ConfigValidation.Instance.AllowBlockInvoices = Convert.ToBoolean(value); KingWebserviceLocation = KingWebserviceLocation; KingWebservicePort = KingWebservicePort; } } }
        /// <summary>
        /// Validates before notifying, the reverse of most setters, and has no equality guard. The
        /// self-assignment in AllowBlockInvoices relies on that to force a new check.
        /// </summary>
        public string KingWebserviceLocation { get { return _kingWebserviceLocation; } set { _kingWebserviceLocation = value; IsNameValid("KingWebserviceLocation", value, false); OnPropertyChanged("KingWebserviceLocation"); } }

        /// <summary>
        /// ArchiveJobNumber and JournalJobNumber call IsNameValid. ArchiveJobNumber validates
        /// before notifying and JournalJobNumber after.
        /// </summary>
        public string ArchiveJobNumber { get { return _ArchiveJobNumber; } set { _ArchiveJobNumber = value; IsNameValid("ArchiveJobNumber", value, false); OnPropertyChanged("ArchiveJobNumber"); } }
        public string JournalJobNumber { get { return _JournalJobNumber; } set { _JournalJobNumber = value; OnPropertyChanged("JournalJobNumber"); IsNameValid("JournalJobNumber", value, false); } }
        /// <summary>
        /// The creditor, debtor, ledger and project-mutation job numbers only store and notify. No
        /// check runs on them here.
        /// </summary>
        public string CreditorJobNumber { get { return _CreditorJobNumber; } set { _CreditorJobNumber = value; OnPropertyChanged("CreditorJobNumber"); } }
        public string DebtorJobNumber { get { return _DebtorJobNumber; } set { _DebtorJobNumber = value; OnPropertyChanged("DebtorJobNumber"); } }
        public string LedgerJobNumber { get { return _LedgerJobNumber; } set { _LedgerJobNumber = value; OnPropertyChanged("LedgerJobNumber"); } }
        public string ProjectMutationJobNumber { get { return _ProjectMutationJobNumber; } set { _ProjectMutationJobNumber = value; OnPropertyChanged("ProjectMutationJobNumber"); } }
        /// <summary>
        /// Not part of any load or save mapping in this class.
        /// </summary>
        public string ProjectCostLedgerNumber { get { return _ProjectCostLedgerNumber; } set { _ProjectCostLedgerNumber = value; OnPropertyChanged("ProjectCostLedgerNumber"); } }

        /// <summary>
        /// Also reassigned to itself by the AllowBlockInvoices setter, which is what reruns this
        /// check when the block mode changes.
        /// </summary>
        public string KingWebservicePort { get { return _KingWebservicePort; } set { _KingWebservicePort = value; IsNameValid("KingWebservicePort", value, false); OnPropertyChanged("KingWebservicePort"); } }

        /// <summary>
        /// The static UpdateKingAdmiDescription writes the description straight to the store and
        /// leaves this property unchanged.
        /// </summary>
        public string AdmiDescription { get { return _AdmiDescription; } set { _AdmiDescription = value; OnPropertyChanged("AdmiDescription"); } }

        /// <summary>
        /// A plain auto-property; no method here fills it.
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// Plain flags with no notification, set and read only by callers.
        /// </summary>
        public bool MissingConfigForNewCreditor { get; set; }
        public bool MissingConfigForNewDebtor { get; set; }
        public bool MissingConfigForNewLedger { get; set; }
        public bool MissingConfigForNewProjectMutation { get; set; }

        private string _ArchiveJobFilename;
        /// <summary>
        /// Notified by AreFieldsValid and validated on assignment. It is neither loaded nor saved
        /// here.
        /// </summary>
        public string ArchiveJobFilename
        {
            get { return _ArchiveJobFilename; }
            set
            {
                _ArchiveJobFilename = value;
                OnPropertyChanged("ArchiveJobFilename");
                IsNameValid("ArchiveJobFilename", value, false);
            }
        }

        private string _JournalJobFilename;
        /// <summary>
        /// Mirrors ArchiveJobFilename: it notifies first, then calls IsNameValid.
        /// </summary>
        public string JournalJobFilename
        {
            get { return _JournalJobFilename; }
            set
            {
                _JournalJobFilename = value;
                OnPropertyChanged("JournalJobFilename");
                IsNameValid("JournalJobFilename", value, false);
            }
        }

        #endregion
        #region (25) Betalingsvoorstellen
        /// <summary>
        /// The payment-discount settings only store and notify. CreateAdminConfiguration takes them
        /// from the blank instance.
        /// </summary>
        public Boolean? ProcessPaymentDiscounts { get { return _processPaymentDiscounts; } set { _processPaymentDiscounts = value; OnPropertyChanged("ProcessPaymentDiscounts"); } }
        public string PaymentDiscountDefaultDescription { get { return _paymentDiscountDefaultDescription; } set { _paymentDiscountDefaultDescription = value; OnPropertyChanged("PaymentDiscountDefaultDescription"); } }
        public string PaymentCreditReductionDefaultDescription { get { return _paymentCreditReductionDefaultDescription; } set { _paymentCreditReductionDefaultDescription = value; OnPropertyChanged("PaymentCreditReductionDefaultDescription"); } }
        #endregion
        #region (30) G-Rekeningen
        /// <summary>
        /// A non-null value is also written to ConfigValidation.ProcessGAccount, so the last
        /// instance to load a non-null value sets the shared flag.
        /// </summary>
        public Boolean? ProcessGAccounts { get { return _processGAccounts; } set { _processGAccounts = value; OnPropertyChanged("ProcessGAccounts"); if (value != null) { SELVINIA.Common.Singletons.ConfigValidation.Instance.ProcessGAccount = Convert.ToBoolean(value); } } }
        /// <summary>
        /// Validates before notifying. The percentage name below does the same.
        /// </summary>
        public string GAccountVRName { get { return _gAccountVRName; } set { _gAccountVRName = value; IsNameValid("GAccountVRName", value, false); OnPropertyChanged("GAccountVRName"); } }
        public string GAccountPercentageVRName { get { return _GAccountPercentageVRName; } set { _GAccountPercentageVRName = value; IsNameValid("GAccountPercentageVRName", value, false); OnPropertyChanged("GAccountPercentageVRName"); } }
        /// <summary>
        /// Unlike the two names above, the default description is stored without IsNameValid.
        /// </summary>
        public string GAccountDefaultDescription { get { return _gAccountDefaultDescription; } set { _gAccountDefaultDescription = value; OnPropertyChanged("GAccountDefaultDescription"); } }
        #endregion
        #region (35) Registratieregels

        /// <summary>
        /// A non-null value goes to ConfigValidation. When the InvoicePortalLicense flag is set and
        /// the value is exactly true, Go2UBLAccount and InvoiceSharingUser are reassigned to
        /// themselves, so their duplicate-account checks and IsNameValid run again with their flag
        /// now true. Example: false to true under the license reruns both.
        /// </summary>
        public Boolean? ProcessUBLInvoices { get { return _processUBLInvoices; } set { _processUBLInvoices = value; OnPropertyChanged("ProcessUBLInvoices"); if (value != null) { SELVINIA.Common.Singletons.ConfigValidation.Instance.ProcessUBLInvoices = Convert.ToBoolean(value); } if (SELVINIA.Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense && this.ProcessUBLInvoices == true) { this.Go2UBLAccount = this.Go2UBLAccount; this.InvoiceSharingUser = this.InvoiceSharingUser; } } }
        /// <summary>
        /// DefaultValue(true) here and on the sales-invoice variant does not set the field, which
        /// reads null until assigned.
        /// </summary>
        [DefaultValue(true)]
        public Boolean? SplitRowsVATIncluded { get { return _splitRowsVATIncluded; } set { _splitRowsVATIncluded = value; OnPropertyChanged("SplitRowsVATIncluded"); } }
        [DefaultValue(true)]
        public Boolean? SplitRowsVATIncludedSalesInvoices { get { return _splitRowsVATIncludedSalesInvoices; } set { _splitRowsVATIncludedSalesInvoices = value; OnPropertyChanged("SplitRowsVATIncludedSalesInvoices"); } }
        /// <summary>
        /// Only stores and notifies. Nothing here ties it to EnableWorkflowTemporaryPDFLocation.
        /// </summary>
        public string WorkflowTemporaryPDFLocation { get { return _workflowTemporaryPDFLocation; } set { _workflowTemporaryPDFLocation = value; OnPropertyChanged("WorkflowTemporaryPDFLocation"); } }
        public Boolean? EnableWorkflowTemporaryPDFLocation { get { return _EnableWorkflowTemporaryPDFLocation; } set { _EnableWorkflowTemporaryPDFLocation = value; OnPropertyChanged("EnableWorkflowTemporaryPDFLocation"); } }
        /// <summary>
        /// Copied by SaveConfiguration and GetAdminKingConfigByID. CreateAdminConfiguration resets
        /// it from the blank instance.
        /// </summary>
        public Boolean? CalcPaymentDiscountOnTaxIncluded { get { return _CalcPaymentDiscountOnTaxIncluded; } set { _CalcPaymentDiscountOnTaxIncluded = value; OnPropertyChanged("CalcPaymentDiscountOnTaxIncluded"); } }

        #endregion
        #region (45) Archiefmap

        /// <summary>
        /// The UBL locations and the portal credentials below only store and notify, except for
        /// InvoiceSharingUser and Go2UBLAccount.
        /// </summary>
        public string UBLInvoiceLocation { get { return _UBLInvoiceLocation; } set { _UBLInvoiceLocation = value; OnPropertyChanged("UBLInvoiceLocation"); } }
        public string UBLSalesInvoiceLocation { get { return _UBLSalesInvoiceLocation; } set { _UBLSalesInvoiceLocation = value; OnPropertyChanged("UBLSalesInvoiceLocation"); } }
        /// <summary>
        /// Calls InvoiceSharingAccountAlreadySet with AdministratieCode, the new value and a flag,
        /// then IsNameValid with AdministratieCode rather than the user name. The flag is true only
        /// when the InvoicePortalLicense flag is set and ProcessUBLInvoices is exactly true. Both
        /// calls run before the notification.
        /// </summary>
        public string InvoiceSharingUser { get { return _InvoiceSharingUser; } set { _InvoiceSharingUser = value; InvoiceSharingAccountAlreadySet(AdministratieCode, value, (SELVINIA.Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense && this.ProcessUBLInvoices == true ? true : false)); IsNameValid("InvoiceSharingUser", AdministratieCode, false, (SELVINIA.Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense && this.ProcessUBLInvoices == true ? true : false)); OnPropertyChanged("InvoiceSharingUser"); } }
        /// <summary>
        /// Stored and notified only. No check ties it to InvoiceSharingUser.
        /// </summary>
        public string InvoiceSharingPassword { get { return _InvoiceSharingPassword; } set { _InvoiceSharingPassword = value; OnPropertyChanged("InvoiceSharingPassword"); } }
        public string InvoiceSharingApiKey { get { return _InvoiceSharingApiKey; } set { _InvoiceSharingApiKey = value; OnPropertyChanged("InvoiceSharingApiKey"); } }
        public string Go2UBLKvK { get { return _Go2UBLKvK; } set { _Go2UBLKvK = value; OnPropertyChanged("Go2UBLKvK"); } }
        /// <summary>
        /// Same shape as InvoiceSharingUser, using Go2UBLAzureADAccountAlreadySet.
        /// AdministratieCode should therefore be set first.
        /// </summary>
        public string Go2UBLAccount { get { return _Go2UBLAccount; } set { _Go2UBLAccount = value; Go2UBLAzureADAccountAlreadySet(AdministratieCode, value, (SELVINIA.Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense && this.ProcessUBLInvoices == true ? true : false)); IsNameValid("Go2UBLAccount", AdministratieCode, false, (SELVINIA.Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense == true && this.ProcessUBLInvoices == true ? true : false)); OnPropertyChanged("Go2UBLAccount"); } }
        public string Go2UBLPassword { get { return _Go2UBLPassword; } set { _Go2UBLPassword = value; OnPropertyChanged("Go2UBLPassword"); } }
        /// <summary>
        /// The StoreCove user, password and API key only store and notify. No duplicate check or
        /// validation runs for them.
        /// </summary>
        public string StoreCoveUser { get { return _StoreCoveUser; } set { _StoreCoveUser = value; OnPropertyChanged("StoreCoveUser"); } }
        public string StoreCovePassword { get { return _StoreCovePassword; } set { _StoreCovePassword = value; OnPropertyChanged("StoreCovePassword"); } }
        public string StoreCoveApiKey { get { return _StoreCoveApiKey; } set { _StoreCoveApiKey = value; OnPropertyChanged("StoreCoveApiKey"); } }
        /// <summary>
        /// These three locations are mapped by every loader, including the overview list in
        /// GetActiveAdminKingConfigs.
        /// </summary>
        public string PortalInvoiceHotFolderLocation { get { return _PortalInvoiceHotFolderLocation; } set { _PortalInvoiceHotFolderLocation = value; OnPropertyChanged("PortalInvoiceHotFolderLocation"); } }
        public string PortalSalesInvoiceHotFolderLocation { get { return _PortalSalesInvoiceHotFolderLocation; } set { _PortalSalesInvoiceHotFolderLocation = value; OnPropertyChanged("PortalSalesInvoiceHotFolderLocation"); } }
        public string PortalInternetbankingLocation { get { return _PortalInternetbankingLocation; } set { _PortalInternetbankingLocation = value; OnPropertyChanged("PortalInternetbankingLocation"); } }
        /// <summary>
        /// The matching flags and ledger numbers only store and notify. Nothing here requires a
        /// ledger number when ledger matching is on.
        /// </summary>
        public Boolean? EnableOrderMatching { get { return _EnableOrderMatching; } set { _EnableOrderMatching = value; OnPropertyChanged("EnableOrderMatching"); } }
        public Boolean? EnableLedgerMatching { get { return _EnableLedgerMatching; } set { _EnableLedgerMatching = value; OnPropertyChanged("EnableLedgerMatching"); } }
        /// <summary>
        /// Stored as text without validation. The sales-invoice variant follows the same rule.
        /// </summary>
        public string LedgerMatchingLedgernumber { get { return _LedgerMatchingLedgernumber; } set { _LedgerMatchingLedgernumber = value; OnPropertyChanged("LedgerMatchingLedgernumber"); } }
        public string LedgerMatchingLedgernumberSalesInvoice { get { return _LedgerMatchingLedgernumberSalesInvoice; } set { _LedgerMatchingLedgernumberSalesInvoice = value; OnPropertyChanged("LedgerMatchingLedgernumberSalesInvoice"); } }
        public Boolean? EnableProjectMutations { get { return _EnableProjectMutations; } set { _EnableProjectMutations = value; OnPropertyChanged("EnableProjectMutations"); } }
        /// <summary>
        /// The first setter with an equality guard. Reassigning the same string, compared by value,
        /// neither stores nor notifies.
        /// </summary>
        public string WorkflowCommentRequired
        {
            get { return _WorkflowCommentRequired; }
            set
            {
                // An ordinal string comparison, so "Yes" and "yes" count as different and both
                // assignments notify.
                if (_WorkflowCommentRequired == value)
                    return;
                _WorkflowCommentRequired = value;
                OnPropertyChanged("WorkflowCommentRequired");
            }
        }
        
        public Boolean? HideReferenceWhenBookingMade { get { return _HideReferenceWhenBookingMade; } set { _HideReferenceWhenBookingMade = value; OnPropertyChanged("HideReferenceWhenBookingMade"); } }
        
        /// <summary>
        /// The lifted equality on Boolean? treats null as equal only to null. Null to false
        /// therefore counts as a change and notifies.
        /// </summary>
        public Boolean? WarehouseDifferenceNotAllowed
        {
            get { return _WarehouseDifferenceNotAllowed; }
            set
            {
                // The early return skips the notification only; the value stored is the same
                // either way.
                if (_WarehouseDifferenceNotAllowed == value)
                    return;
                _WarehouseDifferenceNotAllowed = value;
                OnPropertyChanged("WarehouseDifferenceNotAllowed");                
            }
        }

        /// <summary>
        /// decimal equality compares numeric values. Assigning 1.00m over 1.0m returns early, so
        /// the stored scale stays 1.0m.
        /// </summary>
        public decimal? WarehouseDifferenceLimit
        {
            get { return _WarehouseDifferenceLimit; }
            set
            {
                // A null limit is allowed. Nothing here requires a limit when
                // WarehouseDifferenceNotAllowed is set.
                if (_WarehouseDifferenceLimit == value)
                    return;
                _WarehouseDifferenceLimit = value;
                OnPropertyChanged("WarehouseDifferenceLimit");
            }
        }

        /// <summary>
        /// Guarded like the other warehouse settings; it is loaded by GetAdminKingConfigByID and
        /// saved by SaveConfiguration.
        /// </summary>
        public Boolean? WarehouseEnterQuantities
        {
            get { return _WarehouseEnterQuantities; }
            set
            {
                if (_WarehouseEnterQuantities == value)
                    return;
                _WarehouseEnterQuantities = value;
                OnPropertyChanged("WarehouseEnterQuantities");
            }
        }

        /// <summary>
        /// Also mapped by GetActiveAdminKingConfigs. It is the only guarded setting that reaches
        /// that overview list.
        /// </summary>
        public string TempPDFLocationSELVINIAServer
        {
            get { return _TempPDFLocationSELVINIAServer; }
            set
            {
                if (_TempPDFLocationSELVINIAServer == value)
                    return;
                _TempPDFLocationSELVINIAServer = value;
                OnPropertyChanged("TempPDFLocationSELVINIAServer");
            }
        }

        // Webservice versie V1 of V2
        public string WebserviceVersion
        {
            get { return _WebserviceVersion; }
            set
            {
                // Changing the version does not rerun the password checks. Passwords assigned
                // earlier keep the result computed under the old version until they are assigned a
                // different value.
                if (_WebserviceVersion == value)
                    return;
                _WebserviceVersion = value;
                OnPropertyChanged("WebserviceVersion");
            }
        }
        // Webservice protocol http:// of https://
        public string WebserviceProtocol
        {
            get { return _WebserviceProtocol; }
            set
            {
                if (_WebserviceProtocol == value)
                    return;
                _WebserviceProtocol = value;
                OnPropertyChanged("WebserviceProtocol");
            }
        }

        // Webservice toegang password Openstaande posten
        public string PasswordOsp
        {
            get { return _PasswordOsp; }
            set
            {
                // A repeated assignment returns before IsNameValid, so the same password is not
                // rechecked after a version change.
                if (_PasswordOsp == value)
                    return;
                _PasswordOsp = value;
                // Only the exact text "V2" takes the checking branch. Null, "V1" and "v2" all take
                // the else branch.
                if (WebserviceVersion == "V2")
                {
                    IsNameValid("PasswordOsp", value, false); // PasswordOsp moet een waarde hebben
                }
                else
                {
                    // In the else branch the literal "V1" is passed as both the checked value and
                    // the fifth argument, with false as the fourth. The password's own value is
                    // not passed to IsNameValid.
                    string x = "V1";
                    IsNameValid("PasswordOsp", x, false, false, x); // PasswordOsp is niet nodig bij V1
                }
                OnPropertyChanged("PasswordOsp");
            }
        }

        // Webservice toegang password Verwijder Openstaande Post
        public string PasswordRemoveInvoice
        {
            get { return _PasswordRemoveInvoice; }
            set
            {
                // Same guard as PasswordOsp: an unchanged value skips the version-dependent check
                // below.
                if (_PasswordRemoveInvoice == value)
                    return;
                _PasswordRemoveInvoice = value;
                // Under "V2" the password itself is passed to IsNameValid; under any other version
                // the fixed text is passed instead.
                if (WebserviceVersion == "V2")
                {
                    IsNameValid("PasswordRemoveInvoice", value, false);
                }
                else
                {
                    // The same fixed argument pattern as PasswordOsp's non-V2 branch.
                    string x = "V1";
                    IsNameValid("PasswordRemoveInvoice", x, false, false, x);
                }
                OnPropertyChanged("PasswordRemoveInvoice");
            }
        }

        // Webservice toegang test password
        public string PasswordTest
        {
            get { return _PasswordTest; }
            set
            {
                // Last of the three webservice passwords. It follows the same guard and version
                // rule.
                if (_PasswordTest == value)
                    return;
                _PasswordTest = value;
                // Example: with WebserviceVersion null, setting PasswordTest to "" passes "V1" to
                // IsNameValid, not "".
                if (WebserviceVersion == "V2")
                {
                    IsNameValid("PasswordTest", value, false); // PasswordTest moet een waarde hebben
                }
                else
                {
                    // The fourth argument here is false, unlike the InvoiceSharingUser and
                    // Go2UBLAccount calls, which pass the license-based flag.
                    string x = "V1";
                    IsNameValid("PasswordTest", x, false, false, x); // PasswordTest is niet nodig bij V1
                }
                OnPropertyChanged("PasswordTest");
            }
        }

        /// <summary>
        /// This flag and the workflow flags below are guarded setters that only store and notify.
        /// CreateAdminConfiguration resets all of them from the blank instance.
        /// </summary>
        public Boolean? AllowedToForwardInvoice
        {
            get { return _AllowedToForwardInvoice; }
            set
            {
                if (_AllowedToForwardInvoice == value)
                    return;
                _AllowedToForwardInvoice = value;
                OnPropertyChanged("AllowedToForwardInvoice");
            }
        }

        /// <summary>
        /// Null to true and true to null both count as changes under the lifted equality.
        /// </summary>
        public Boolean? ShowWorkflowRemarks
        {
            get { return _ShowWorkflowRemarks; }
            set
            {
                if (_ShowWorkflowRemarks == value)
                    return;
                _ShowWorkflowRemarks = value;
                OnPropertyChanged("ShowWorkflowRemarks");
            }
        }

        /// <summary>
        /// Stored and notified only. Nothing in this class acts on it.
        /// </summary>
        public Boolean? EditInvoiceInKing
        {
            get { return _EditInvoiceInKing; }
            set
            {
                if (_EditInvoiceInKing == value)
                    return;
                _EditInvoiceInKing = value;
                OnPropertyChanged("EditInvoiceInKing");
            }
        }

        /// <summary>
        /// Loaded by GetAdminKingConfigByID and saved by SaveConfiguration, like its neighbours.
        /// </summary>
        public Boolean? EditApproversInDashboard
        {
            get { return _EditApproversInDashboard; }
            set
            {
                if (_EditApproversInDashboard == value)
                    return;
                _EditApproversInDashboard = value;
                OnPropertyChanged("EditApproversInDashboard");
            }
        }

        /// <summary>
        /// Stored and notified only. The flag is not consulted by any method here.
        /// </summary>
        public Boolean? SkipZeroSplitRow
        {
            get { return _SkipZeroSplitRow; }
            set
            {
                if (_SkipZeroSplitRow == value)
                    return;
                _SkipZeroSplitRow = value;
                OnPropertyChanged("SkipZeroSplitRow");
            }
        }

        /// <summary>
        /// Only stores the flag. Nothing in this class counts approvers.
        /// </summary>
        public Boolean? RequireMinimumOneApprover
        {
            get { return _RequireMinimumOneApprover; }
            set
            {
                if (_RequireMinimumOneApprover == value)
                    return;
                _RequireMinimumOneApprover = value;
                OnPropertyChanged("RequireMinimumOneApprover");
            }
        }

        /// <summary>
        /// Guarded setter; an unchanged value is ignored.
        /// </summary>
        public Boolean? ApproverCanAccessDashboard
        {
            get { return _ApproverCanAccessDashboard; }
            set
            {
                if (_ApproverCanAccessDashboard == value)
                    return;
                _ApproverCanAccessDashboard = value;
                OnPropertyChanged("ApproverCanAccessDashboard");
            }
        }

        /// <summary>
        /// Unlike KingDagboekCode, this setter makes no IsNameValid call, so a blank value goes
        /// unchecked.
        /// </summary>
        public string WarehouseKingDagboekCode
        {
            get { return _WarehouseKingDagboekCode; }
            set
            {
                if (_WarehouseKingDagboekCode == value)
                    return;
                _WarehouseKingDagboekCode = value;
                OnPropertyChanged("WarehouseKingDagboekCode");
            }
        }

        /// <summary>
        /// Also unvalidated. It is the last setting each full loader and SaveConfiguration copy.
        /// </summary>
        public string ProjectKingDagboekCode
        {
            get { return _ProjectKingDagboekCode; }
            set
            {
                if (_ProjectKingDagboekCode == value)
                    return;
                _ProjectKingDagboekCode = value;
                OnPropertyChanged("ProjectKingDagboekCode");
            }
        }

        /// <summary>
        /// 0 assigned over 0 returns early, so a new instance gets no notification for its initial
        /// value.
        /// </summary>
        public int WarehouseReceiptMonths 
        {
            get { return _WarehouseReceiptMonths; }
            set
            {
                if (_WarehouseReceiptMonths == value)
                    return;
                _WarehouseReceiptMonths = value;
                OnPropertyChanged("WarehouseReceiptMonths");
            }
        }

        /// <summary>
        /// Guarded but never loaded or saved here, so it stays null unless a caller sets it.
        /// </summary>
        public Boolean? WarehouseBTWHulprekeningCrediteur 
        {
            get { return _WarehouseBTWHulprekeningCrediteur; }
            set
            {
                if (_WarehouseBTWHulprekeningCrediteur == value)
                    return;
                _WarehouseBTWHulprekeningCrediteur = value;
                OnPropertyChanged("WarehouseBTWHulprekeningCrediteur");
            }
        }

        /// <summary>
        /// Unlike CustomDev_PDFLocation1, this setter does not depend on CustomDev and performs no
        /// check.
        /// </summary>
        public string CustomDev_AdmiCode
        {
            get { return _CustomDev_AdmiCode; }
            set
            {
                if (_CustomDev_AdmiCode == value)
                    return;
                _CustomDev_AdmiCode = value;
                OnPropertyChanged("CustomDev_AdmiCode");
            }
        }

        /// <summary>
        /// Stored as text; it is not checked against the ledger collection.
        /// </summary>
        public string CustomDev_VRBuyingLedgerNumber
        {
            get { return _CustomDev_VRBuyingLedgerNumber; }
            set
            {
                if (_CustomDev_VRBuyingLedgerNumber == value)
                    return;
                _CustomDev_VRBuyingLedgerNumber = value;
                OnPropertyChanged("CustomDev_VRBuyingLedgerNumber");
            }
        }

        /// <summary>
        /// Guarded flag that is loaded and saved. CreateAdminConfiguration starts it from the blank
        /// instance.
        /// </summary>
        public Boolean? ExportInDateOrder
        {
            get { return _ExportInDateOrder; }
            set
            {
                if (_ExportInDateOrder == value)
                    return;
                _ExportInDateOrder = value;
                OnPropertyChanged("ExportInDateOrder");
            }
        }

        /// <summary>
        /// This flag and WarehouseReceiptNumberInDescription store and notify only.
        /// </summary>
        public Boolean? UseWarehouseReceiptDate
        {
            get { return _UseWarehouseReceiptDate; }
            set
            {
                if (_UseWarehouseReceiptDate == value)
                    return;
                _UseWarehouseReceiptDate = value;
                OnPropertyChanged("UseWarehouseReceiptDate");
            }
        }

        public Boolean? WarehouseReceiptNumberInDescription
        {
            get { return _WarehouseReceiptNumberInDescription; }
            set
            {
                if (_WarehouseReceiptNumberInDescription == value)
                    return;
                _WarehouseReceiptNumberInDescription = value;
                OnPropertyChanged("WarehouseReceiptNumberInDescription");
            }
        }

        /// <summary>
        /// The four WarnFor flags only store and notify. Nothing here enforces the fields they
        /// name.
        /// </summary>
        public Boolean? WarnForRequiredFields
        {
            get { return _WarnForRequiredFields; }
            set
            {
                if (_WarnForRequiredFields == value)
                    return;
                _WarnForRequiredFields = value;
                OnPropertyChanged("WarnForRequiredFields");
            }
        }

        public Boolean? WarnForIBANRequired
        {
            get { return _WarnForIBANRequired; }
            set
            {
                if (_WarnForIBANRequired == value)
                    return;
                _WarnForIBANRequired = value;
                OnPropertyChanged("WarnForIBANRequired");
            }
        }

        public Boolean? WarnForVATRequired
        {
            get { return _WarnForVATRequired; }
            set
            {
                if (_WarnForVATRequired == value)
                    return;
                _WarnForVATRequired = value;
                OnPropertyChanged("WarnForVATRequired");
            }
        }

        /// <summary>
        /// Last of the WarnFor flags. Like the others, it is reset by CreateAdminConfiguration.
        /// </summary>
        public Boolean? WarnForCompanyRequired
        {
            get { return _WarnForCompanyRequired; }
            set
            {
                if (_WarnForCompanyRequired == value)
                    return;
                _WarnForCompanyRequired = value;
                OnPropertyChanged("WarnForCompanyRequired");
            }
        }
        /// <summary>
        /// The two Hide flags are guarded setters that are loaded and saved like the other workflow
        /// options.
        /// </summary>
        public Boolean? HideInvoiceBookingDateField
        {
            get { return _HideInvoiceBookingDateField; }
            set
            {
                if (_HideInvoiceBookingDateField == value)
                    return;
                _HideInvoiceBookingDateField = value;
                OnPropertyChanged("HideInvoiceBookingDateField");
            }
        }
        /// <summary>
        /// Independent of HideInvoiceBookingDateField. Nothing here links the two.
        /// </summary>
        public Boolean? HideInvoiceCostBookingDateField 
        {
            get { return _HideInvoiceCostBookingDateField; }
            set
            {
                if (_HideInvoiceCostBookingDateField == value)
                    return;
                _HideInvoiceCostBookingDateField = value;
                OnPropertyChanged("HideInvoiceCostBookingDateField");
            }
        }

        /// <summary>
        /// Stored as text with no validation. It is loaded by GetAdminKingConfigByID and sent by
        /// SaveConfiguration.
        /// </summary>
        public string PriceDiffLedgerNumber
        {
            get { return _PriceDiffLedgerNumber; }
            set
            {
                if (_PriceDiffLedgerNumber == value)
                    return;
                _PriceDiffLedgerNumber = value;
                OnPropertyChanged("PriceDiffLedgerNumber");
            }
        }

        /// <summary>
        /// Only GetActiveAdminKingConfigs assigns this among the loaders, and SaveConfiguration
        /// does not send it. SetAnonimizeLogging writes the store without updating this property.
        /// </summary>
        public bool AnonimizeLogging
        {
            get { return _AnonimizeLogging; }
            set
            {
                if (_AnonimizeLogging == value)
                    return;
                _AnonimizeLogging = value;
                OnPropertyChanged("AnonimizeLogging");
            }
        }

        #endregion
        #endregion
        #region Checkboxes settings

        /// <summary>
        /// Every z_ setter from here up to z_ProjectMutationJobNumberComboBoxCheckBox notifies on
        /// every assignment, even when the value is unchanged. Setting a z_ flag never changes the
        /// setting property it appears beside.
        /// </summary>
        public bool z_AdministratieCodeCheckBox
        {
            get
            {
                return this._z_AdministratieCodeCheckBox;
            }
            set
            {
                this._z_AdministratieCodeCheckBox = value;
                this.OnPropertyChanged("z_AdministratieCodeCheckBox");
            }
        }

        /// <summary>
        /// Stores and notifies only. It does not touch OwnVATID or its IsNameValid call.
        /// </summary>
        public bool z_OwnVATIDCheckBox
        {
            get
            {
                return this._z_OwnVATIDCheckBox;
            }
            set
            {
                this._z_OwnVATIDCheckBox = value;
                this.OnPropertyChanged("z_OwnVATIDCheckBox");
            }
        }

        /// <summary>
        /// Independent of ProcessSalesInvoices. Setting it neither changes that setting nor reruns
        /// the sales-invoice checks.
        /// </summary>
        public bool z_ProcessSalesInvoicesCheckBoxCheckBox
        {
            get
            {
                return this._z_ProcessSalesInvoicesCheckBoxCheckBox;
            }
            set
            {
                this._z_ProcessSalesInvoicesCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ProcessSalesInvoicesCheckBoxCheckBox");
            }
        }

        public bool z_AllowNewRelationsCheckBoxCheckBox
        {
            get
            {
                return this._z_AllowNewRelationsCheckBoxCheckBox;
            }
            set
            {
                this._z_AllowNewRelationsCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_AllowNewRelationsCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// These flags for the booking-code and archive settings carry no validation of their own.
        /// </summary>
        public bool z_KingDagboekCodeTextBoxCheckBox
        {
            get
            {
                return this._z_KingDagboekCodeTextBoxCheckBox;
            }
            set
            {
                this._z_KingDagboekCodeTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingDagboekCodeTextBoxCheckBox");
            }
        }

        public bool z_KingDigitaalArchiefCodeTextBoxCheckBox
        {
            get
            {
                return this._z_KingDigitaalArchiefCodeTextBoxCheckBox;
            }
            set
            {
                this._z_KingDigitaalArchiefCodeTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingDigitaalArchiefCodeTextBoxCheckBox");
            }
        }

        public bool z_LocatiePDFScanBestandenTextBoxCheckBox
        {
            get
            {
                return this._z_LocatiePDFScanBestandenTextBoxCheckBox;
            }
            set
            {
                this._z_LocatiePDFScanBestandenTextBoxCheckBox = value;
                this.OnPropertyChanged("z_LocatiePDFScanBestandenTextBoxCheckBox");
            }
        }

        /// <summary>
        /// A plain flag. It is not tied in code to the SetMiscCreditor string.
        /// </summary>
        public bool z_SetMiscCreditorTextBoxCheckBox
        {
            get
            {
                return this._z_SetMiscCreditorTextBoxCheckBox;
            }
            set
            {
                this._z_SetMiscCreditorTextBoxCheckBox = value;
                this.OnPropertyChanged("z_SetMiscCreditorTextBoxCheckBox");
            }
        }

        public bool z_SetDefaultTegenrekeningCheckBoxCheckBox
        {
            get
            {
                return this._z_SetDefaultTegenrekeningCheckBoxCheckBox;
            }
            set
            {
                this._z_SetDefaultTegenrekeningCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_SetDefaultTegenrekeningCheckBoxCheckBox");
            }
        }

        public bool z_DefaultTegenrekeningTextBoxCheckBox
        {
            get
            {
                return this._z_DefaultTegenrekeningTextBoxCheckBox;
            }
            set
            {
                this._z_DefaultTegenrekeningTextBoxCheckBox = value;
                this.OnPropertyChanged("z_DefaultTegenrekeningTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The sales-invoice flags here do not consult the SalesInvoicesLicense flag, unlike the
        /// setters of the related settings.
        /// </summary>
        public bool z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox
        {
            get
            {
                return this._z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox;
            }
            set
            {
                this._z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox");
            }
        }

        public bool z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox
        {
            get
            {
                return this._z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox;
            }
            set
            {
                this._z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox");
            }
        }

        public bool z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox
        {
            get
            {
                return this._z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox;
            }
            set
            {
                this._z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox = value;
                this.OnPropertyChanged("z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox");
            }
        }

        public bool z_DefaultMiscCreditorSalesInvoiceTextBoxCheckBox
        {
            get
            {
                return this._z_DefaultMiscCreditorSalesInvoiceTextBoxCheckBox;
            }
            set
            {
                this._z_DefaultMiscCreditorSalesInvoiceTextBoxCheckBox = value;
                this.OnPropertyChanged("z_DefaultMiscCreditorSalesInvoiceTextBoxCheckBox");
            }
        }

        public bool z_SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox
        {
            get
            {
                return this._z_SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox;
            }
            set
            {
                this._z_SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox");
            }
        }

        public bool z_DefaultTegenrekeningSalesInvoiceTextBoxCheckBox
        {
            get
            {
                return this._z_DefaultTegenrekeningSalesInvoiceTextBoxCheckBox;
            }
            set
            {
                this._z_DefaultTegenrekeningSalesInvoiceTextBoxCheckBox = value;
                this.OnPropertyChanged("z_DefaultTegenrekeningSalesInvoiceTextBoxCheckBox");
            }
        }

        public bool z_CustomBoekingsgangDescriptionTextBoxCheckBox
        {
            get
            {
                return this._z_CustomBoekingsgangDescriptionTextBoxCheckBox;
            }
            set
            {
                this._z_CustomBoekingsgangDescriptionTextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomBoekingsgangDescriptionTextBoxCheckBox");
            }
        }

        public bool z_CustomDescriptionTextBoxCheckBox
        {
            get
            {
                return this._z_CustomDescriptionTextBoxCheckBox;
            }
            set
            {
                this._z_CustomDescriptionTextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomDescriptionTextBoxCheckBox");
            }
        }

        public bool z_CustomJournalRowDescriptionTextBoxCheckBox
        {
            get
            {
                return this._z_CustomJournalRowDescriptionTextBoxCheckBox;
            }
            set
            {
                this._z_CustomJournalRowDescriptionTextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomJournalRowDescriptionTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The ManualItemNumber flags notify on every assignment, like the rest of this first
        /// group.
        /// </summary>
        public bool z_ManualItemNumberCheckBoxCheckBox
        {
            get
            {
                return this._z_ManualItemNumberCheckBoxCheckBox;
            }
            set
            {
                this._z_ManualItemNumberCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ManualItemNumberCheckBoxCheckBox");
            }
        }

        public bool z_ManualItemNumberSalesInvoicesCheckBoxCheckBox
        {
            get
            {
                return this._z_ManualItemNumberSalesInvoicesCheckBoxCheckBox;
            }
            set
            {
                this._z_ManualItemNumberSalesInvoicesCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ManualItemNumberSalesInvoicesCheckBoxCheckBox");
            }
        }

        public bool z_ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox
        {
            get
            {
                return this._z_ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox;
            }
            set
            {
                this._z_ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox");
            }
        }

        public bool z_SalesInvoiceStripKingNumberCheckBoxCheckBox
        {
            get
            {
                return this._z_SalesInvoiceStripKingNumberCheckBoxCheckBox;
            }
            set
            {
                this._z_SalesInvoiceStripKingNumberCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_SalesInvoiceStripKingNumberCheckBoxCheckBox");
            }
        }

        public bool z_NoneVATCompanyCheckBoxCheckBox
        {
            get
            {
                return this._z_NoneVATCompanyCheckBoxCheckBox;
            }
            set
            {
                this._z_NoneVATCompanyCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_NoneVATCompanyCheckBoxCheckBox");
            }
        }

        public bool z_CustomPaymentDescriptionTextBoxCheckBox
        {
            get
            {
                return this._z_CustomPaymentDescriptionTextBoxCheckBox;
            }
            set
            {
                this._z_CustomPaymentDescriptionTextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomPaymentDescriptionTextBoxCheckBox");
            }
        }

        /// <summary>
        /// Stored on the instance only; no loader resets it.
        /// </summary>
        public bool z_UseSystemDateCheckBoxCheckBox
        {
            get
            {
                return this._z_UseSystemDateCheckBoxCheckBox;
            }
            set
            {
                this._z_UseSystemDateCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_UseSystemDateCheckBoxCheckBox");
            }
        }

        public bool z_ArchiefstukOpmerkingveldTextBoxCheckBox
        {
            get
            {
                return this._z_ArchiefstukOpmerkingveldTextBoxCheckBox;
            }
            set
            {
                this._z_ArchiefstukOpmerkingveldTextBoxCheckBox = value;
                this.OnPropertyChanged("z_ArchiefstukOpmerkingveldTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The flags beside the older job-number and Foutlog settings are plain flags. They do not
        /// affect the job-number fallback in GetAdminKingConfigByID.
        /// </summary>
        public bool z_KingJobNummerJournaalpostenTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobNummerJournaalpostenTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobNummerJournaalpostenTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobNummerJournaalpostenTextBoxCheckBox");
            }
        }

        public bool z_KingJobFoutlogJournaalTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobFoutlogJournaalTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobFoutlogJournaalTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobFoutlogJournaalTextBoxCheckBox");
            }
        }

        public bool z_KingJobNummerDigitaalArchiefTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobNummerDigitaalArchiefTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobNummerDigitaalArchiefTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobNummerDigitaalArchiefTextBoxCheckBox");
            }
        }

        public bool z_KingJobFoutlogDigitaalArchiefTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobFoutlogDigitaalArchiefTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobFoutlogDigitaalArchiefTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobFoutlogDigitaalArchiefTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The creditor, debtor and ledger export flags follow the same unguarded pattern.
        /// </summary>
        public bool z_KingJobNumberExportCreditorsTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobNumberExportCreditorsTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobNumberExportCreditorsTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobNumberExportCreditorsTextBoxCheckBox");
            }
        }

        public bool z_KingJobFoutLogCreditorsTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobFoutLogCreditorsTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobFoutLogCreditorsTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobFoutLogCreditorsTextBoxCheckBox");
            }
        }

        public bool z_KingJobNumberExportDebtorsTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobNumberExportDebtorsTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobNumberExportDebtorsTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobNumberExportDebtorsTextBoxCheckBox");
            }
        }

        public bool z_KingJobFoutLogDebtorsTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobFoutLogDebtorsTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobFoutLogDebtorsTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobFoutLogDebtorsTextBoxCheckBox");
            }
        }

        public bool z_KingJobNumberExportLedgersTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobNumberExportLedgersTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobNumberExportLedgersTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobNumberExportLedgersTextBoxCheckBox");
            }
        }

        public bool z_KingJobFoutLogLedgersTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobFoutLogLedgersTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobFoutLogLedgersTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobFoutLogLedgersTextBoxCheckBox");
            }
        }

        public bool z_KingJobNumberExportProjectMutationTextBoxCheckBox
        {
            get
            {
                return this._z_KingJobNumberExportProjectMutationTextBoxCheckBox;
            }
            set
            {
                this._z_KingJobNumberExportProjectMutationTextBoxCheckBox = value;
                this.OnPropertyChanged("z_KingJobNumberExportProjectMutationTextBoxCheckBox");
            }
        }


        /// <summary>
        /// No CustomDev condition applies here, unlike the CustomDev location setters.
        /// </summary>
        public bool z_CustomDev_XMLLocation1TextBoxCheckBox
        {
            get
            {
                return this._z_CustomDev_XMLLocation1TextBoxCheckBox;
            }
            set
            {
                this._z_CustomDev_XMLLocation1TextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomDev_XMLLocation1TextBoxCheckBox");
            }
        }

        public bool z_CustomDev_PDFLocation1TextBoxCheckBox
        {
            get
            {
                return this._z_CustomDev_PDFLocation1TextBoxCheckBox;
            }
            set
            {
                this._z_CustomDev_PDFLocation1TextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomDev_PDFLocation1TextBoxCheckBox");
            }
        }

        /// <summary>
        /// Unlike AllowBlockInvoices, this flag never writes the ConfigValidation singleton.
        /// </summary>
        public bool z_AllowBlockInvoices
        {
            get
            {
                return this._z_AllowBlockInvoices;
            }
            set
            {
                this._z_AllowBlockInvoices = value;
                this.OnPropertyChanged("z_AllowBlockInvoices");
            }
        }

        /// <summary>
        /// A plain flag. Setting it does not revalidate KingWebserviceLocation.
        /// </summary>
        public bool z_KingWebserviceLocation
        {
            get
            {
                return this._z_KingWebserviceLocation;
            }
            set
            {
                this._z_KingWebserviceLocation = value;
                this.OnPropertyChanged("z_KingWebserviceLocation");
            }
        }

        /// <summary>
        /// The workflow flags notify on every assignment, even for an unchanged value.
        /// </summary>
        public bool z_WorkflowMaxDaysTextBoxCheckBox
        {
            get
            {
                return this._z_WorkflowMaxDaysTextBoxCheckBox;
            }
            set
            {
                this._z_WorkflowMaxDaysTextBoxCheckBox = value;
                this.OnPropertyChanged("z_WorkflowMaxDaysTextBoxCheckBox");
            }
        }

        public bool z_WorkflowOverruleStatusCheckBoxCheckBox
        {
            get
            {
                return this._z_WorkflowOverruleStatusCheckBoxCheckBox;
            }
            set
            {
                this._z_WorkflowOverruleStatusCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WorkflowOverruleStatusCheckBoxCheckBox");
            }
        }

        public bool z_WorkflowKeepBlockWhenApprovedCheckBoxCheckBox
        {
            get
            {
                return this._z_WorkflowKeepBlockWhenApprovedCheckBoxCheckBox;
            }
            set
            {
                this._z_WorkflowKeepBlockWhenApprovedCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WorkflowKeepBlockWhenApprovedCheckBoxCheckBox");
            }
        }

        public bool z_EnableWorkflowCheckBoxCheckBox
        {
            get
            {
                return this._z_EnableWorkflowCheckBoxCheckBox;
            }
            set
            {
                this._z_EnableWorkflowCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_EnableWorkflowCheckBoxCheckBox");
            }
        }

        public bool z_ExportAsOneBGCheckBoxCheckBox
        {
            get
            {
                return this._z_ExportAsOneBGCheckBoxCheckBox;
            }
            set
            {
                this._z_ExportAsOneBGCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ExportAsOneBGCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// The six job-number flags are independent of the job-number strings and of the KingJob
        /// collections.
        /// </summary>
        public bool z_ArchiveJobNumberComboBoxCheckBox
        {
            get
            {
                return this._z_ArchiveJobNumberComboBoxCheckBox;
            }
            set
            {
                this._z_ArchiveJobNumberComboBoxCheckBox = value;
                this.OnPropertyChanged("z_ArchiveJobNumberComboBoxCheckBox");
            }
        }

        public bool z_JournalJobNumberComboBoxCheckBox
        {
            get
            {
                return this._z_JournalJobNumberComboBoxCheckBox;
            }
            set
            {
                this._z_JournalJobNumberComboBoxCheckBox = value;
                this.OnPropertyChanged("z_JournalJobNumberComboBoxCheckBox");
            }
        }

        public bool z_CreditorJobNumberComboBoxCheckBox
        {
            get
            {
                return this._z_CreditorJobNumberComboBoxCheckBox;
            }
            set
            {
                this._z_CreditorJobNumberComboBoxCheckBox = value;
                this.OnPropertyChanged("z_CreditorJobNumberComboBoxCheckBox");
            }
        }

        public bool z_DebtorJobNumberComboBoxCheckBox
        {
            get
            {
                return this._z_DebtorJobNumberComboBoxCheckBox;
            }
            set
            {
                this._z_DebtorJobNumberComboBoxCheckBox = value;
                this.OnPropertyChanged("z_DebtorJobNumberComboBoxCheckBox");
            }
        }

        public bool z_LedgerJobNumberComboBoxCheckBox
        {
            get
            {
                return this._z_LedgerJobNumberComboBoxCheckBox;
            }
            set
            {
                this._z_LedgerJobNumberComboBoxCheckBox = value;
                this.OnPropertyChanged("z_LedgerJobNumberComboBoxCheckBox");
            }
        }

        public bool z_ProjectMutationJobNumberComboBoxCheckBox
        {
            get
            {
                return this._z_ProjectMutationJobNumberComboBoxCheckBox;
            }
            set
            {
                this._z_ProjectMutationJobNumberComboBoxCheckBox = value;
                this.OnPropertyChanged("z_ProjectMutationJobNumberComboBoxCheckBox");
            }
        }

        /// <summary>
        /// The payment-discount flags are unguarded and never persisted here.
        /// </summary>
        public bool z_ProcessPaymentDiscountsCheckBoxCheckBox
        {
            get
            {
                return this._z_ProcessPaymentDiscountsCheckBoxCheckBox;
            }
            set
            {
                this._z_ProcessPaymentDiscountsCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ProcessPaymentDiscountsCheckBoxCheckBox");
            }
        }

        public bool z_PaymentDiscountDefaultDescriptionTextBoxCheckBox
        {
            get
            {
                return this._z_PaymentDiscountDefaultDescriptionTextBoxCheckBox;
            }
            set
            {
                this._z_PaymentDiscountDefaultDescriptionTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PaymentDiscountDefaultDescriptionTextBoxCheckBox");
            }
        }

        public bool z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox
        {
            get
            {
                return this._z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox;
            }
            set
            {
                this._z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox");
            }
        }

        /// <summary>
        /// A plain flag. It does not rerun the Go2UBL and InvoiceSharing checks that the
        /// ProcessUBLInvoices setter triggers.
        /// </summary>
        public bool z_ProcessUBLInvoicesCheckBoxCheckBox
        {
            get
            {
                return this._z_ProcessUBLInvoicesCheckBoxCheckBox;
            }
            set
            {
                this._z_ProcessUBLInvoicesCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ProcessUBLInvoicesCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// Unlike ProcessGAccounts, this flag never writes ConfigValidation.
        /// </summary>
        public bool z_ProcessGAccountsCheckBoxCheckBox
        {
            get
            {
                return this._z_ProcessGAccountsCheckBoxCheckBox;
            }
            set
            {
                this._z_ProcessGAccountsCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ProcessGAccountsCheckBoxCheckBox");
            }
        }

        public bool z_GAccountVRNameComboBoxCheckBox
        {
            get
            {
                return this._z_GAccountVRNameComboBoxCheckBox;
            }
            set
            {
                this._z_GAccountVRNameComboBoxCheckBox = value;
                this.OnPropertyChanged("z_GAccountVRNameComboBoxCheckBox");
            }
        }

        public bool z_GAccountPercentageVRNameComboBoxCheckBox
        {
            get
            {
                return this._z_GAccountPercentageVRNameComboBoxCheckBox;
            }
            set
            {
                this._z_GAccountPercentageVRNameComboBoxCheckBox = value;
                this.OnPropertyChanged("z_GAccountPercentageVRNameComboBoxCheckBox");
            }
        }

        public bool z_GAccountDefaultDescriptionTextBoxCheckBox
        {
            get
            {
                return this._z_GAccountDefaultDescriptionTextBoxCheckBox;
            }
            set
            {
                this._z_GAccountDefaultDescriptionTextBoxCheckBox = value;
                this.OnPropertyChanged("z_GAccountDefaultDescriptionTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The split-row and temporary-PDF flags follow the same unguarded pattern.
        /// </summary>
        public bool z_SplitRowsVATIncludedCheckBoxCheckBox
        {
            get
            {
                return this._z_SplitRowsVATIncludedCheckBoxCheckBox;
            }
            set
            {
                this._z_SplitRowsVATIncludedCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_SplitRowsVATIncludedCheckBoxCheckBox");
            }
        }

        public bool z_SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox
        {
            get
            {
                return this._z_SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox;
            }
            set
            {
                this._z_SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox");
            }
        }

        public bool z_WorkflowTemporaryPDFLocationTextBoxCheckBox
        {
            get
            {
                return this._z_WorkflowTemporaryPDFLocationTextBoxCheckBox;
            }
            set
            {
                this._z_WorkflowTemporaryPDFLocationTextBoxCheckBox = value;
                this.OnPropertyChanged("z_WorkflowTemporaryPDFLocationTextBoxCheckBox");
            }
        }

        public bool z_EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox
        {
            get
            {
                return this._z_EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox;
            }
            set
            {
                this._z_EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox");
            }
        }

        public bool z_CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox
        {
            get
            {
                return this._z_CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox;
            }
            set
            {
                this._z_CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// The UBL location flags store and notify only.
        /// </summary>
        public bool z_UBLInvoiceLocationTextBoxCheckBox
        {
            get
            {
                return this._z_UBLInvoiceLocationTextBoxCheckBox;
            }
            set
            {
                this._z_UBLInvoiceLocationTextBoxCheckBox = value;
                this.OnPropertyChanged("z_UBLInvoiceLocationTextBoxCheckBox");
            }
        }

        public bool z_UBLSalesInvoiceLocationTextBoxCheckBox
        {
            get
            {
                return this._z_UBLSalesInvoiceLocationTextBoxCheckBox;
            }
            set
            {
                this._z_UBLSalesInvoiceLocationTextBoxCheckBox = value;
                this.OnPropertyChanged("z_UBLSalesInvoiceLocationTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The credential flags for the invoice-sharing and UBL accounts are plain. Setting them
        /// runs no duplicate-account check.
        /// </summary>
        public bool z_InvoiceSharingUserTextBoxCheckBox
        {
            get
            {
                return this._z_InvoiceSharingUserTextBoxCheckBox;
            }
            set
            {
                this._z_InvoiceSharingUserTextBoxCheckBox = value;
                this.OnPropertyChanged("z_InvoiceSharingUserTextBoxCheckBox");
            }
        }

        public bool z_InvoiceSharingPasswordTextBoxCheckBox
        {
            get
            {
                return this._z_InvoiceSharingPasswordTextBoxCheckBox;
            }
            set
            {
                this._z_InvoiceSharingPasswordTextBoxCheckBox = value;
                this.OnPropertyChanged("z_InvoiceSharingPasswordTextBoxCheckBox");
            }
        }

        public bool z_InvoiceSharingApiKeyTextBoxCheckBox
        {
            get
            {
                return this._z_InvoiceSharingApiKeyTextBoxCheckBox;
            }
            set
            {
                this._z_InvoiceSharingApiKeyTextBoxCheckBox = value;
                this.OnPropertyChanged("z_InvoiceSharingApiKeyTextBoxCheckBox");
            }
        }

        public bool z_Go2UBLKvKTextBoxCheckBox
        {
            get
            {
                return this._z_Go2UBLKvKTextBoxCheckBox;
            }
            set
            {
                this._z_Go2UBLKvKTextBoxCheckBox = value;
                this.OnPropertyChanged("z_Go2UBLKvKTextBoxCheckBox");
            }
        }

        /// <summary>
        /// Independent of Go2UBLAzureADAccountAlreadySet. Only the Go2UBLAccount setting calls it.
        /// </summary>
        public bool z_Go2UBLAccountTextBoxCheckBox
        {
            get
            {
                return this._z_Go2UBLAccountTextBoxCheckBox;
            }
            set
            {
                this._z_Go2UBLAccountTextBoxCheckBox = value;
                this.OnPropertyChanged("z_Go2UBLAccountTextBoxCheckBox");
            }
        }

        public bool z_Go2UBLPasswordTextBoxCheckBox
        {
            get
            {
                return this._z_Go2UBLPasswordTextBoxCheckBox;
            }
            set
            {
                this._z_Go2UBLPasswordTextBoxCheckBox = value;
                this.OnPropertyChanged("z_Go2UBLPasswordTextBoxCheckBox");
            }
        }

        public bool z_StoreCoveUserTextBoxCheckBox
        {
            get
            {
                return this._z_StoreCoveUserTextBoxCheckBox;
            }
            set
            {
                this._z_StoreCoveUserTextBoxCheckBox = value;
                this.OnPropertyChanged("z_StoreCoveUserTextBoxCheckBox");
            }
        }

        public bool z_StoreCovePasswordTextBoxCheckBox
        {
            get
            {
                return this._z_StoreCovePasswordTextBoxCheckBox;
            }
            set
            {
                this._z_StoreCovePasswordTextBoxCheckBox = value;
                this.OnPropertyChanged("z_StoreCovePasswordTextBoxCheckBox");
            }
        }

        public bool z_StoreCoveApiKeyTextBoxCheckBox
        {
            get
            {
                return this._z_StoreCoveApiKeyTextBoxCheckBox;
            }
            set
            {
                this._z_StoreCoveApiKeyTextBoxCheckBox = value;
                this.OnPropertyChanged("z_StoreCoveApiKeyTextBoxCheckBox");
            }
        }

        public bool z_PortalInvoiceHotFolderLocationTextBoxCheckBox
        {
            get
            {
                return this._z_PortalInvoiceHotFolderLocationTextBoxCheckBox;
            }
            set
            {
                this._z_PortalInvoiceHotFolderLocationTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PortalInvoiceHotFolderLocationTextBoxCheckBox");
            }
        }

        public bool z_PortalSalesInvoiceHotFolderLocationTextBoxCheckBox
        {
            get
            {
                return this._z_PortalSalesInvoiceHotFolderLocationTextBoxCheckBox;
            }
            set
            {
                this._z_PortalSalesInvoiceHotFolderLocationTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PortalSalesInvoiceHotFolderLocationTextBoxCheckBox");
            }
        }

        public bool z_PortalInternetbankingLocationTextBoxCheckBox
        {
            get
            {
                return this._z_PortalInternetbankingLocationTextBoxCheckBox;
            }
            set
            {
                this._z_PortalInternetbankingLocationTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PortalInternetbankingLocationTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The matching and project-mutation flags are the last unguarded ones.
        /// </summary>
        public bool z_EnableOrderMatchingCheckBoxCheckBox
        {
            get
            {
                return this._z_EnableOrderMatchingCheckBoxCheckBox;
            }
            set
            {
                this._z_EnableOrderMatchingCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_EnableOrderMatchingCheckBoxCheckBox");
            }
        }

        public bool z_EnableLedgerMatchingCheckBoxCheckBox
        {
            get
            {
                return this._z_EnableLedgerMatchingCheckBoxCheckBox;
            }
            set
            {
                this._z_EnableLedgerMatchingCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_EnableLedgerMatchingCheckBoxCheckBox");
            }
        }

        public bool z_LedgerMatchingLedgernumberTextBoxCheckBox
        {
            get
            {
                return this._z_LedgerMatchingLedgernumberTextBoxCheckBox;
            }
            set
            {
                this._z_LedgerMatchingLedgernumberTextBoxCheckBox = value;
                this.OnPropertyChanged("z_LedgerMatchingLedgernumberTextBoxCheckBox");
            }
        }

        public bool z_LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox
        {
            get
            {
                return this._z_LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox;
            }
            set
            {
                this._z_LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox = value;
                this.OnPropertyChanged("z_LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox");
            }
        }

        public bool z_EnableProjectMutationsCheckBoxCheckBox
        {
            get
            {
                return this._z_EnableProjectMutationsCheckBoxCheckBox;
            }
            set
            {
                this._z_EnableProjectMutationsCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_EnableProjectMutationsCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// From this flag to the end, setters return early when the value is unchanged. Example:
        /// assigning true twice raises one notification, not two.
        /// </summary>
        public bool z_WorkflowCommentRequiredComboBoxCheckBox
        {
            get
            {
                return this._z_WorkflowCommentRequiredComboBoxCheckBox;
            }
            set
            {
                // Compares bools, so only a real change reaches the assignment and the
                // notification.
                if (_z_WorkflowCommentRequiredComboBoxCheckBox == value)
                    return;
                _z_WorkflowCommentRequiredComboBoxCheckBox = value;
                this.OnPropertyChanged("z_WorkflowCommentRequiredComboBoxCheckBox");
            }
        }

        public bool z_HideReferenceWhenBookingMadeCheckBoxCheckBox
        {
            get
            {
                return this._z_HideReferenceWhenBookingMadeCheckBoxCheckBox;
            }
            set
            {
                if (_z_HideReferenceWhenBookingMadeCheckBoxCheckBox == value)
                    return;
                _z_HideReferenceWhenBookingMadeCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_HideReferenceWhenBookingMadeCheckBoxCheckBox");
            }
        }

        public bool z_WarehouseDifferenceNotAllowedCheckBoxCheckBox
        {
            get
            {
                return this._z_WarehouseDifferenceNotAllowedCheckBoxCheckBox;
            }
            set
            {
                if (_z_WarehouseDifferenceNotAllowedCheckBoxCheckBox == value)
                    return;
                _z_WarehouseDifferenceNotAllowedCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WarehouseDifferenceNotAllowedCheckBoxCheckBox");
            }
        }

        public bool z_WarehouseDifferenceLimitTextBoxCheckBox
        {
            get
            {
                return this._z_WarehouseDifferenceLimitTextBoxCheckBox;
            }
            set
            {
                if (_z_WarehouseDifferenceLimitTextBoxCheckBox == value)
                    return;
                _z_WarehouseDifferenceLimitTextBoxCheckBox = value;
                this.OnPropertyChanged("z_WarehouseDifferenceLimitTextBoxCheckBox");
            }
        }

        public bool z_WarehouseEnterQuantitiesCheckBoxCheckBox
        {
            get
            {
                return this._z_WarehouseEnterQuantitiesCheckBoxCheckBox;
            }
            set
            {
                if (_z_WarehouseEnterQuantitiesCheckBoxCheckBox == value)
                    return;
                _z_WarehouseEnterQuantitiesCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WarehouseEnterQuantitiesCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// Not consulted by the password setters. Only the WebserviceVersion string decides their
        /// branch.
        /// </summary>
        public bool z_WebserviceVersionComboBoxCheckBox
        {
            get
            {
                return this._z_WebserviceVersionComboBoxCheckBox;
            }
            set
            {
                if (_z_WebserviceVersionComboBoxCheckBox == value)
                    return;
                _z_WebserviceVersionComboBoxCheckBox = value;
                this.OnPropertyChanged("z_WebserviceVersionComboBoxCheckBox");
            }
        }

        public bool z_WebserviceProtocolComboBoxCheckBox
        {
            get
            {
                return this._z_WebserviceProtocolComboBoxCheckBox;
            }
            set
            {
                if (_z_WebserviceProtocolComboBoxCheckBox == value)
                    return;
                _z_WebserviceProtocolComboBoxCheckBox = value;
                this.OnPropertyChanged("z_WebserviceProtocolComboBoxCheckBox");
            }
        }

        /// <summary>
        /// The password flags are guarded and, like all z_ flags, never passed to IsNameValid.
        /// </summary>
        public bool z_PasswordOspTextBoxCheckBox
        {
            get
            {
                return this._z_PasswordOspTextBoxCheckBox;
            }
            set
            {
                if (_z_PasswordOspTextBoxCheckBox == value)
                    return;
                _z_PasswordOspTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PasswordOspTextBoxCheckBox");
            }
        }

        public bool z_PasswordRemoveInvoiceTextBoxCheckBox
        {
            get
            {
                return this._z_PasswordRemoveInvoiceTextBoxCheckBox;
            }
            set
            {
                if (_z_PasswordRemoveInvoiceTextBoxCheckBox == value)
                    return;
                _z_PasswordRemoveInvoiceTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PasswordRemoveInvoiceTextBoxCheckBox");
            }
        }

        public bool z_PasswordTestTextBoxCheckBox
        {
            get
            {
                return this._z_PasswordTestTextBoxCheckBox;
            }
            set
            {
                if (_z_PasswordTestTextBoxCheckBox == value)
                    return;
                _z_PasswordTestTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PasswordTestTextBoxCheckBox");
            }
        }

        /// <summary>
        /// Guarded flag for the temporary PDF location setting; it stays on this instance only.
        /// </summary>
        public bool z_TempPDFLocationSELVINIAServerTextBoxCheckBox
        {
            get
            {
                return this._z_TempPDFLocationSELVINIAServerTextBoxCheckBox;
            }
            set
            {
                if (_z_TempPDFLocationSELVINIAServerTextBoxCheckBox == value)
                    return;
                _z_TempPDFLocationSELVINIAServerTextBoxCheckBox = value;
                this.OnPropertyChanged("z_TempPDFLocationSELVINIAServerTextBoxCheckBox");
            }
        }

        public bool z_EditInvoiceInKingCheckBoxCheckBox
        {
            get
            {
                return this._z_EditInvoiceInKingCheckBoxCheckBox;
            }
            set
            {
                if (_z_EditInvoiceInKingCheckBoxCheckBox == value)
                    return;
                _z_EditInvoiceInKingCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_EditInvoiceInKingCheckBoxCheckBox");
            }
        }

        public bool z_EditApproversInDashboardCheckBoxCheckBox
        {
            get
            {
                return this._z_EditApproversInDashboardCheckBoxCheckBox;
            }
            set
            {
                if (_z_EditApproversInDashboardCheckBoxCheckBox == value)
                    return;
                _z_EditApproversInDashboardCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_EditApproversInDashboardCheckBoxCheckBox");
            }
        }

        public bool z_ShowWorkflowRemarksCheckBoxCheckBox
        {
            get
            {
                return this._z_ShowWorkflowRemarksCheckBoxCheckBox;
            }
            set
            {
                if (_z_ShowWorkflowRemarksCheckBoxCheckBox == value)
                    return;
                _z_ShowWorkflowRemarksCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ShowWorkflowRemarksCheckBoxCheckBox");
            }
        }

        public bool z_AllowedToForwardInvoiceCheckBoxCheckBox
        {
            get
            {
                return this._z_AllowedToForwardInvoiceCheckBoxCheckBox;
            }
            set
            {
                if (_z_AllowedToForwardInvoiceCheckBoxCheckBox == value)
                    return;
                _z_AllowedToForwardInvoiceCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_AllowedToForwardInvoiceCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// The approval-related flags follow the same guarded pattern.
        /// </summary>
        public bool z_SkipZeroSplitRowCheckBoxCheckBox
        {
            get
            {
                return this._z_SkipZeroSplitRowCheckBoxCheckBox;
            }
            set
            {
                if (_z_SkipZeroSplitRowCheckBoxCheckBox == value)
                    return;
                _z_SkipZeroSplitRowCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_SkipZeroSplitRowCheckBoxCheckBox");
            }
        }

        public bool z_RequireMinimumOneApproverCheckBoxCheckBox
        {
            get
            {
                return this._z_RequireMinimumOneApproverCheckBoxCheckBox;
            }
            set
            {
                if (_z_RequireMinimumOneApproverCheckBoxCheckBox == value)
                    return;
                _z_RequireMinimumOneApproverCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_RequireMinimumOneApproverCheckBoxCheckBox");
            }
        }

        public bool z_ApproverCanAccessDashboardCheckBoxCheckBox
        {
            get
            {
                return this._z_ApproverCanAccessDashboardCheckBoxCheckBox;
            }
            set
            {
                if (_z_ApproverCanAccessDashboardCheckBoxCheckBox == value)
                    return;
                _z_ApproverCanAccessDashboardCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ApproverCanAccessDashboardCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// The warehouse flags are guarded plain flags with no link to the warehouse settings.
        /// </summary>
        public bool z_WarehouseKingDagboekCodeTextBoxCheckBox
        {
            get
            {
                return this._z_WarehouseKingDagboekCodeTextBoxCheckBox;
            }
            set
            {
                if (_z_WarehouseKingDagboekCodeTextBoxCheckBox == value)
                    return;
                _z_WarehouseKingDagboekCodeTextBoxCheckBox = value;
                this.OnPropertyChanged("z_WarehouseKingDagboekCodeTextBoxCheckBox");
            }
        }

        public bool z_WarehouseReceiptMonthsTextBoxCheckBox
        {
            get
            {
                return this._z_WarehouseReceiptMonthsTextBoxCheckBox;
            }
            set
            {
                if (_z_WarehouseReceiptMonthsTextBoxCheckBox == value)
                    return;
                _z_WarehouseReceiptMonthsTextBoxCheckBox = value;
                this.OnPropertyChanged("z_WarehouseReceiptMonthsTextBoxCheckBox");
            }
        }

        public bool z_CustomDev_AdmiCodeTextBoxCheckBox
        {
            get
            {
                return this._z_CustomDev_AdmiCodeTextBoxCheckBox;
            }
            set
            {
                if (_z_CustomDev_AdmiCodeTextBoxCheckBox == value)
                    return;
                _z_CustomDev_AdmiCodeTextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomDev_AdmiCodeTextBoxCheckBox");
            }
        }

        public bool z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox
        {
            get
            {
                return this._z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox;
            }
            set
            {
                if (_z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox == value)
                    return;
                _z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox = value;
                this.OnPropertyChanged("z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The export-order and warehouse-receipt flags store and notify only.
        /// </summary>
        public bool z_ExportInDateOrderCheckBoxCheckBox
        {
            get
            {
                return this._z_ExportInDateOrderCheckBoxCheckBox;
            }
            set
            {
                if (_z_ExportInDateOrderCheckBoxCheckBox == value)
                    return;
                _z_ExportInDateOrderCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_ExportInDateOrderCheckBoxCheckBox");
            }
        }

        public bool z_UseWarehouseReceiptDateCheckBoxCheckBox
        {
            get
            {
                return this._z_UseWarehouseReceiptDateCheckBoxCheckBox;
            }
            set
            {
                if (_z_UseWarehouseReceiptDateCheckBoxCheckBox == value)
                    return;
                _z_UseWarehouseReceiptDateCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_UseWarehouseReceiptDateCheckBoxCheckBox");
            }
        }

        public bool z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox
        {
            get
            {
                return this._z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox;
            }
            set
            {
                if (_z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox == value)
                    return;
                _z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// The WarnFor flags mirror their settings by name only; nothing in code connects them.
        /// </summary>
        public bool z_WarnForRequiredFieldsCheckBoxCheckBox
        {
            get
            {
                return this._z_WarnForRequiredFieldsCheckBoxCheckBox;
            }
            set
            {
                if (_z_WarnForRequiredFieldsCheckBoxCheckBox == value)
                    return;
                _z_WarnForRequiredFieldsCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WarnForRequiredFieldsCheckBoxCheckBox");
            }
        }

        public bool z_WarnForIBANRequiredCheckBoxCheckBox
        {
            get
            {
                return this._z_WarnForIBANRequiredCheckBoxCheckBox;
            }
            set
            {
                if (_z_WarnForIBANRequiredCheckBoxCheckBox == value)
                    return;
                _z_WarnForIBANRequiredCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WarnForIBANRequiredCheckBoxCheckBox");
            }
        }

        public bool z_WarnForVATRequiredCheckBoxCheckBox
        {
            get
            {
                return this._z_WarnForVATRequiredCheckBoxCheckBox;
            }
            set
            {
                if (_z_WarnForVATRequiredCheckBoxCheckBox == value)
                    return;
                _z_WarnForVATRequiredCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WarnForVATRequiredCheckBoxCheckBox");
            }
        }

        public bool z_WarnForCompanyRequiredCheckBoxCheckBox
        {
            get
            {
                return this._z_WarnForCompanyRequiredCheckBoxCheckBox;
            }
            set
            {
                if (_z_WarnForCompanyRequiredCheckBoxCheckBox == value)
                    return;
                _z_WarnForCompanyRequiredCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_WarnForCompanyRequiredCheckBoxCheckBox");
            }
        }

        /// <summary>
        /// The Hide flags follow the guarded pattern.
        /// </summary>
        public bool z_HideInvoiceBookingDateFieldCheckBoxCheckBox
        {
            get
            {
                return this._z_HideInvoiceBookingDateFieldCheckBoxCheckBox;
            }
            set
            {
                if (_z_HideInvoiceBookingDateFieldCheckBoxCheckBox == value)
                    return;
                _z_HideInvoiceBookingDateFieldCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_HideInvoiceBookingDateFieldCheckBoxCheckBox");
            }
        }

        public bool z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox
        {
            get
            {
                return this._z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox;
            }
            set
            {
                if (_z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox == value)
                    return;
                _z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox = value;
                this.OnPropertyChanged("z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox");
            }
        }

        public bool z_PriceDiffLedgerNumberTextBoxCheckBox
        {
            get
            {
                return this._z_PriceDiffLedgerNumberTextBoxCheckBox;
            }
            set
            {
                if (_z_PriceDiffLedgerNumberTextBoxCheckBox == value)
                    return;
                _z_PriceDiffLedgerNumberTextBoxCheckBox = value;
                this.OnPropertyChanged("z_PriceDiffLedgerNumberTextBoxCheckBox");
            }
        }

        /// <summary>
        /// The last flag. A new flag needs both a backing field in the Checkbox fields region and a
        /// property here.
        /// </summary>
        public bool z_ProjectKingDagboekCodeTextBoxCheckBox
        {
            get
            {
                return this._z_ProjectKingDagboekCodeTextBoxCheckBox;
            }
            set
            {
                if (_z_ProjectKingDagboekCodeTextBoxCheckBox == value)
                    return;
                _z_ProjectKingDagboekCodeTextBoxCheckBox = value;
                this.OnPropertyChanged("z_ProjectKingDagboekCodeTextBoxCheckBox");
            }
        }

        #endregion

        #region InvoiceImport files
        /// <summary>
        /// Counts held as strings. Any of them may be the literal "Fout", which TotalToProcess maps
        /// to 0 for these five.
        /// </summary>
        public string ToProcessInvoices { get; set; }
        public string ToProcessSalesInvoices { get; set; }
        public string ToProcessUBLInvoices { get; set; }
        public string ToProcessUBLSalesInvoices { get; set; }
        /// <summary>
        /// Treated like the other four counts in TotalToProcess, including the "Fout" mapping.
        /// </summary>
        public string ToProcessZENNEDEXInvoices { get; set; }
        public string ToApproveInvoices { get; set; }
        /// <summary>
        /// The five Available counts are converted directly, without the "Fout" mapping, so that
        /// text here makes TotalToProcess throw.
        /// </summary>
        public string ToProcessInvoicesAvailable { get; set; }
        public string ToProcessSalesInvoicesAvailable { get; set; }
        public string ToProcessUBLInvoicesAvailable { get; set; }
        public string ToProcessUBLSalesInvoicesAvailable { get; set; }
        public string ToProcessZENNEDEXInvoicesAvailable { get; set; }

        /// <summary>
        /// Sums the ten counts. Example: ToProcessInvoices "3", ToProcessSalesInvoices "Fout",
        /// ToProcessInvoicesAvailable "2" and the rest null gives 3 + 0 + 2 = 5.
        /// </summary>
        public int TotalToProcess
        {
            get
            {
                // Convert.ToInt32 turns a null string into 0, but non-numeric text throws
                // FormatException out of this getter. The ternary only shields the first five
                // counts from the literal "Fout".
                return
                    Convert.ToInt32((ToProcessInvoices == "Fout" ? "0" : ToProcessInvoices)) +
                    Convert.ToInt32((ToProcessSalesInvoices == "Fout" ? "0" : ToProcessSalesInvoices)) +
                    Convert.ToInt32((ToProcessUBLInvoices == "Fout" ? "0" : ToProcessUBLInvoices)) +
                    Convert.ToInt32((ToProcessUBLSalesInvoices == "Fout" ? "0" : ToProcessUBLSalesInvoices)) +
                    Convert.ToInt32((ToProcessZENNEDEXInvoices == "Fout" ? "0" : ToProcessZENNEDEXInvoices)) +
                    Convert.ToInt32(ToProcessInvoicesAvailable) +
                    Convert.ToInt32(ToProcessSalesInvoicesAvailable) +
                    Convert.ToInt32(ToProcessUBLInvoicesAvailable) +
                    Convert.ToInt32(ToProcessUBLSalesInvoicesAvailable) +
                    Convert.ToInt32(ToProcessZENNEDEXInvoicesAvailable);
            }
        }

        /// <summary>
        /// A null ToApproveInvoices gives 0. Non-numeric text, "Fout" included, throws from the
        /// getter, because no mapping applies here.
        /// </summary>
        public int TotalToApprove
        {
            get
            {
                // Whitespace around the number is accepted; a value beyond int range throws
                // OverflowException.
                return Convert.ToInt32(ToApproveInvoices);
            }
        }

        #endregion

        /// <summary>
        /// Instance method that ignores this instance. It returns false only when the data-layer
        /// call throws.
        /// </summary>
        public bool SetExtraFunctionalityCode(string FunctionalityCode)
        {
            try
            {
                DAL.KingConfigDAL.SetExtraFunctionalityCode(FunctionalityCode);
            }
            catch (Exception)
            {
                // The exception is discarded without logging; false is the caller's only signal.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns an empty string on any exception, so a failed read looks the same as an empty
        /// stored code.
        /// </summary>
        public string GetExtraFunctionalityCode()
        {
            try
            {
                return DAL.KingConfigDAL.GetExtraFunctionalityCode();
            }
            catch (Exception)
            {
                // No logging on this path either.
                return "";
            }
        }

        /// <summary>
        /// No KingConfigID is passed, so which records change is up to the data layer. This
        /// instance's AnonimizeLogging property is left as it was.
        /// </summary>
        public bool SetAnonimizeLogging(bool AnonimizeLogging)
        {
            try
            {
                // A true result only means this call did not throw.
                DAL.KingConfigDAL.SetAnonimizeLogging(AnonimizeLogging);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

    }
}
